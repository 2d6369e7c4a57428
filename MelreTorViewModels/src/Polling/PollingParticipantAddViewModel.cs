/*
 * Input for adding a participant to a polling session. Only the session id and participant name
 * are marked required. The participant key and the two unique ids may be left empty.
 */
using System.ComponentModel.DataAnnotations;

namespace MelreTor.ViewModels.Polling
{
    public class PollingParticipantAddViewModel
    {
        [Required]
        public int PollingDataId { get; set; }
        public string ParticipantKey { get; set; }
        [Required]
        public string ParticipantName { get; set; }
        public string UniqueId { get; set; }
        public string ParticipantUniqueId { get; set; }
    }
}
