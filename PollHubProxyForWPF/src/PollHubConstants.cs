using System;
using System.Linq;
using MelreTor.ViewModels.Subscription;

namespace PollHubProxyForWPF
{
    /// <summary>
    /// Where the polling hub is: the keys of its addresses in the program's appConfig.xml (the
    /// settings file beside the program, as the notification hub's address is kept).
    /// </summary>
    public static class PollHubConstants
    {
        /// <summary>The SignalR hub, e.g. http://host/pollingHub.</summary>
        public const string PollingHubConnectionURLKey = "PollingHubConnectionURL";

        /// <summary>The base address of the "pollinghub/..." REST routes (PollingHubAPIEndPoints).</summary>
        public const string PollingHubServiceURLKey = "PollingHubServiceURL";

        internal static readonly string DefaultAppConfigXMLFilePath = AppDomain.CurrentDomain.BaseDirectory + "appConfig.xml";

        /// <summary>
        /// The value of one setting of appConfig.xml, or an empty string when the file or key is
        /// missing.
        /// </summary>
        internal static string ReadSetting(string appConfigXMLFilePath, string key)
        {
            var settings = new ObjectSerializer().DeserializeFromFile<SubscriptionSettingsGetViewModel>(appConfigXMLFilePath)?.Settings;
            return settings?.FirstOrDefault(s => s.Key == key)?.Value ?? string.Empty;
        }
    }
}
