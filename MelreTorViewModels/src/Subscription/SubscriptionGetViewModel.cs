/*
 * Read shape of a subscription: every field of the create model except Password, plus ids, special
 * name, optional parent, timeline flag and plan id.
 */
using System;

namespace MelreTor.ViewModels.Subscription
{
    public class SubscriptionGetViewModel
    {

        public int SubscriptionId { get; set; }
        public string UserId { get; set; }
        public string SubscriptionKey { get; set; }
        public DateTime ExpirationDate { get; set; }
        public int MaximumParticipants { get; set; }
        public bool PushContentToParticipants { get; set; }
        public int MaxAnswersPerSlide { get; set; }
        public string BrandLogo { get; set; }
        public string BrandColor { get; set; }
        public string AccessKey { get; set; }
        public string AccessKeyNew { get; set; }
        public string PrimaryEmail { get; set; }
        /// <summary>
        /// Boolean is the same type as bool.
        /// </summary>
        public Boolean IsVerified { get; set; }
        public string Timezone { get; set; }
        public int WebAppIdentifier { get; set; }
        public string SpecialName { get; set; }
        public int SubscriptionTypeId { get; set; }
        /// <summary>
        /// The only nullable id here, so a subscription can carry no parent.
        /// </summary>
        public int? ParentId { get; set; }
        public Boolean EnableTimeline { get; set; }
        public int SubscriptionPlanId { get; set; }

    }
}
