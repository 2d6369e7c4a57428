/*
 * Links one tag to one polling record by their integer ids.
 */
using System.ComponentModel.DataAnnotations;

namespace MelreTor.ViewModels.Polling
{
    public class AddPollingDataTagViewModel
    {
        [Required]
        public int PollingDataId { get; set; }
        [Required]
        public int TagId { get; set; }
        /// <summary>
        /// Nullable, so a request may leave the creator out.
        /// </summary>
        public int? CreatedById { get; set; }
    }
}
