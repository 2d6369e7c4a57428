/*
 * Carries a text message for one polling session, identified by PollingDataId. Both members are
 * marked required.
 */
using System.ComponentModel.DataAnnotations;
using System.Web;

namespace MelreTor.ViewModels.Polling
{
    public class PollingMessageViewModel
    {
        [Required]
        public int PollingDataId { get; set; }

        [Required]
        public string Text { get; set; }
    }
}
