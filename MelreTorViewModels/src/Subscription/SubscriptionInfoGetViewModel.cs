/*
 * Minimal subscription listing entry: id and name.
 */
namespace MelreTor.ViewModels.Subscription
{
    public class SubscriptionInfoGetViewModel
    {
        public int SubscriptionId { get; set; }
        public string Name { get; set; }
    }
}
