using System;
using System.Collections.Generic;
using System.Net.Http;
using Newtonsoft.Json;
using PollHubProxyForWPF.Models;

namespace PollHubProxyForWPF
{
    /// <summary>
    /// The polling hub's REST routes (PollingHubAPIEndPoints) for the state of a running session,
    /// named by its join access key. The base address is the PollingHubServiceURL setting.
    /// </summary>
    public class PollingHubService
    {
        public string AppConfigXMLFilePath = PollHubConstants.DefaultAppConfigXMLFilePath;

        private static readonly HttpClient Client = new HttpClient();

        /// <summary>
        /// Reads a route's JSON answer; a route that knows no such session answers 404 and gives
        /// Nothing.
        /// </summary>
        private T Get<T>(string route, string query) where T : class
        {
            var baseUrl = PollHubConstants.ReadSetting(AppConfigXMLFilePath, PollHubConstants.PollingHubServiceURLKey);
            var uri = new Uri(new Uri(baseUrl.EndsWith("/") ? baseUrl : baseUrl + "/"), route + "?" + query);
            using (var response = Client.GetAsync(uri).GetAwaiter().GetResult())
            {
                if (response.StatusCode == System.Net.HttpStatusCode.NotFound) return null;
                response.EnsureSuccessStatusCode();
                return JsonConvert.DeserializeObject<T>(response.Content.ReadAsStringAsync().GetAwaiter().GetResult());
            }
        }

        private static string Key(string joinAccessKey) => "accessKey=" + Uri.EscapeDataString(joinAccessKey ?? "");

        public bool IsSessionRunning(string joinAccessKey) =>
            Get<object>(PollingHubAPIEndPoints.IsSessionRunning, Key(joinAccessKey)) is bool running && running;

        /// <summary>Each participant's answers on the current slide.</summary>
        public Dictionary<string, List<int>> GetCurrentSlideResponses(string joinAccessKey) =>
            Get<Dictionary<string, List<int>>>(PollingHubAPIEndPoints.GetCurrentSlideResponses, Key(joinAccessKey));

        public Dictionary<string, List<ResponseWithTimestampModel>> GetCurrentSlideResponsesWithTimeStamp(string joinAccessKey) =>
            Get<Dictionary<string, List<ResponseWithTimestampModel>>>(PollingHubAPIEndPoints.GetCurrentSlideResponsesWithTimestamp, Key(joinAccessKey));

        /// <summary>A joined participant's data; its "message" entry holds the list of key/value entries.</summary>
        public Dictionary<string, object> GetPLJoinedParticipantInfo(string pollingParticipantId, string joinAccessKey) =>
            Get<Dictionary<string, object>>(PollingHubAPIEndPoints.GetJoinedParticipantInfo,
                "pollingParticipantId=" + Uri.EscapeDataString(pollingParticipantId ?? "") + "&" + Key(joinAccessKey));
    }
}
