/*
 * Carries only an access key for creating a subscription.
 */
namespace MelreTor.ViewModels.Subscription
{
    public class AdhocSubscriptionCreateViewModel
    {
        public string AccessKey { get; set; }
    }
}
