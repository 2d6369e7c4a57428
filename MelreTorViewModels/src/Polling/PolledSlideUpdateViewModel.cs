/*
 * Changes the answer count of one polled slide, found by PolledSlideId.
 */
using System.ComponentModel.DataAnnotations;

namespace MelreTor.ViewModels.Polling
{
    public class PolledSlideUpdateViewModel
    {
        [Required]
        public int PolledSlideId { get; set; }
        [Required]
        public int PollAnswerCount { get; set; }
    }
}
