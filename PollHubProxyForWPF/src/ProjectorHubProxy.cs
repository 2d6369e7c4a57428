using System;

namespace PollHubProxyForWPF
{
    /// <summary>
    /// The operator's display updates for the session's participants and web projectors (grid,
    /// topic, results, template and town vote settings). The hub keeps the latest of each kind and
    /// relays it under the same name.
    /// </summary>
    public class ProjectorHubProxy
    {
        internal const string HubMethod = "RelayToParticipants";

        private readonly Action<string, object[]> _send;
        private readonly Func<string> _joinAccessKey;

        internal ProjectorHubProxy(Action<string, object[]> send, Func<string> joinAccessKey)
        {
            _send = send;
            _joinAccessKey = joinAccessKey;
        }

        internal void Update(string name, params object[] args) => UpdateSession(_joinAccessKey(), name, args);

        internal void UpdateSession(string joinAccessKey, string name, params object[] args) =>
            _send(HubMethod, new object[] { joinAccessKey, name, args });
    }
}
