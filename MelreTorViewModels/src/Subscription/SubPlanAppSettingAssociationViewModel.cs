/*
 * One app setting bound to a subscription plan, with the setting's id, title, type id and its
 * value as text.
 */
namespace MelreTor.ViewModels.Subscription
{
    public class SubPlanAppSettingAssociationViewModel
    {
        public int SubPlanAppSettingAssociationId { get; set; }
        public int SubscriptionPlanId { get; set; }
        public int AppSettingId { get; set; }
        public string AppSettingTitle { get; set; }
        public int AppSettingTypeId { get; set; }
        public string Value { get; set; }

    }
}
