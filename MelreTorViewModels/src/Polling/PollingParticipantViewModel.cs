/*
 * Describes one polling participant by key, first and last name, and a unique id.
 */
namespace MelreTor.ViewModels.Polling
{
    public class PollingParticipantViewModel
    {
        public string ParticipantKey { get; set; }
        public string FirstName { get; set; }
        public string LastName { get; set; }        
        public string ParticipantUniqueId { get; set; }
    }
}
