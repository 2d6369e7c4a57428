/*
 * Groups an access key and a polling token with the polling record and template ids for one
 * participant.
 */
namespace MelreTor.ViewModels.Polling
{
    public class ParticipantPollingViewModel
    {
        public string AccessKey { get; set; }
        public int PollingDataId { get; set; }
        public int TemplateId { get; set; }
        public string PollingToken { get; set; }
    }
}
