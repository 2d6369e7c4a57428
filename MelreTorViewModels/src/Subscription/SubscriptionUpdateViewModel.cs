/*
 * Input for editing a subscription found by SubscriptionId. Unlike the create model, Password is
 * optional, and SubscriptionKey, WebAppIdentifier and SubscriptionTypeId are absent.
 */
using System;
using System.ComponentModel.DataAnnotations;

namespace MelreTor.ViewModels.Subscription
{
    public class SubscriptionUpdateViewModel
    {
        [Required]
        public int SubscriptionId { get; set; }
        [Required]
        public DateTime ExpirationDate { get; set; }
        [Required]
        public int MaximumParticipants { get; set; }
        [Required]
        public bool PushContentToParticipants { get; set; }
        [Required]
        public int MaxAnswersPerSlide { get; set; }
        public string BrandLogo { get; set; }
        public string BrandColor { get; set; }
        [Required]
        public string AccessKey { get; set; }
        /// <summary>
        /// Not [Required], so an update may leave it null.
        /// </summary>
        public string Password { get; set; }
        /// <summary>
        /// EmailAddress passes null, so Required is what rejects a missing address.
        /// </summary>
        [Required, EmailAddress]
        public string PrimaryEmail { get; set; }
        public bool IsVerified { get; set; }
        [Required]
        public string Timezone { get; set; }
        public string AccessKeyNew { get; set; }
    }
}
