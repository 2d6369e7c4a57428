/*
 * Input for creating a subscription: key, expiry, limits, branding, credentials, contact email,
 * timezone and type.
 */
using System;
using System.ComponentModel.DataAnnotations;

namespace MelreTor.ViewModels.Subscription
{
    public class SubscriptionCreateViewModel
    {
        /// <summary>
        /// [Required] rejects null, empty and whitespace-only values on the string members; on the
        /// int, bool and DateTime members it cannot fail, since those are never null.
        /// </summary>
        [Required]
        public string SubscriptionKey { get; set; }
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
        [Required]
        public string Password { get; set; }
        public bool IsVerified { get; set; }
        /// <summary>
        /// EmailAddress lets null through and adds a format check, so it is Required that rejects a
        /// missing address.
        /// </summary>
        [Required,EmailAddress]
        public string PrimaryEmail { get; set; }
        [Required]
        public string Timezone { get; set; }
        public int WebAppIdentifier { get; set; }
        public string AccessKeyNew { get; set; }
        public int SubscriptionTypeId { get; set; }
    }
}
