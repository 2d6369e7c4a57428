/*
 * Same setting shape as SubPlanAppSettingAssociationViewModel, but tied to a user id string
 * instead of a subscription plan id.
 */
namespace MelreTor.ViewModels.Subscription
{
    public class SubcriptionAppSettingAssociationViewModel
    {
        public int SubscriptionAppSettingAssociationId { get; set; }
        public string UserId { get; set; }
        public int AppSettingId { get; set; }
        public string AppSettingTitle { get; set; }
        public int AppSettingTypeId { get; set; }
        public string Value { get; set; }

    }
}
