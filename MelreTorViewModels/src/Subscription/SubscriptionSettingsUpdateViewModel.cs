/*
 * Sets one setting, by name and string value, on one subscription.
 */
namespace MelreTor.ViewModels.Subscription
{
    public class SubscriptionSettingsUpdateViewModel
    {
        public int SubscriptionId { get; set; }
        public string SettingName { get; set; }
        public string SettingValue { get; set; }
    }
}
