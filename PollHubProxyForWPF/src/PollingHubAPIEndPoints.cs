/*
 * Holds the relative route strings for the polling hub operations, such as ending or checking a
 * session, saving participants and reading slide responses or joined participants.
 */
namespace PollHubProxyForWPF
{
    public class PollingHubAPIEndPoints
    {
        /// <summary>
        /// Being const, each route is copied into calling assemblies at compile time, so a changed
        /// value reaches callers only after they are rebuilt.
        /// </summary>
        public const string EndPollingSession = "pollinghub/EndOnGoingPollingSession";
        public const string IsSessionRunning = "pollinghub/IsPollingSessionRunning";
        public const string GetRunningSessionDetails = "pollinghub/GetRunningPollingSessionDetail";
        public const string SaveNewParticipantData = "pollinghub/SaveNewParticipantDataInParticipantList";
        public const string SaveRunningPollingSessionDetails = "pollinghub/SaveRunningPollingSessionDetail";
        public const string GetPollingViewModel = "pollinghub/GetPollingViewModel";
        public const string GetCurrentSlideResponses = "pollinghub/GetCurrentSlideResponses";
        public const string GetCurrentSlideResponsesWithTimestamp = "pollinghub/GetCurrentSlideResponsesWithTimestamp";
        public const string GetJoinedParticipantInfo = "pollinghub/GetJoinedParticipantInfo";
    }
}
