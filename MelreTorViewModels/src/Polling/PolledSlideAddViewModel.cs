/*
 * Places one slide, by SlideId and PollOrdinal, into a polling record; all three ints are marked
 * [Required].
 */
using System.ComponentModel.DataAnnotations;

namespace MelreTor.ViewModels.Polling
{
    public class PolledSlideAddViewModel
    {
        [Required]
        public int PollingDataId { get; set; }
        [Required]
        public int SlideId { get; set; }
        [Required]
        public int PollOrdinal { get; set; }
    }
}
