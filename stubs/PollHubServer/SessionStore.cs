// A stand-in for the cloud poll hub's session store (not the real service): the live state of each
// polling session, kept in memory and keyed by the session's join access key.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Text.Json;

namespace PollHubServer
{
    public class JoinData
    {
        public int PollingParticipantId { get; set; }
        public string ParticipantUniqueId { get; set; }
        public string Key { get; set; }
        public string Value { get; set; }
    }

    public class TimedResponse
    {
        public int AnswerOrdinal { get; set; }
        public DateTime Timestamp { get; set; }
    }

    public class Participant
    {
        public int Id;
        public string UniqueId;
        public string ConnectionId;
        public bool Active;
        public bool Pending;
        public List<JoinData> Data = new List<JoinData>();
    }

    public class PollingSession
    {
        public string JoinKey;
        public bool Active;
        public bool Running;
        public string PollingSessionKey;
        public JsonElement Settings;
        public int SlideNumber;
        public int SlideShowState;
        public bool PollingOpen;
        public JsonElement SlideVote;
        /// <summary>The running polling's slides (PolledSlides: PollOrdinal, PollAnswerCount) as the cloud API posted them at its start.</summary>
        public JsonElement Detail;
        public int NextParticipantId = 1;
        public Dictionary<int, Participant> Participants = new Dictionary<int, Participant>();
        public List<string> Blocked = new List<string>();
        public Dictionary<string, List<TimedResponse>> Responses = new Dictionary<string, List<TimedResponse>>();
        public JsonElement Metadata;
        public List<JsonElement> Registered = new List<JsonElement>();
        public Dictionary<string, JsonElement[]> Relayed = new Dictionary<string, JsonElement[]>();

        public void AddResponse(string participantKey, int answerOrdinal, DateTime timestamp)
        {
            if (!Responses.TryGetValue(participantKey, out var list)) Responses[participantKey] = list = new List<TimedResponse>();
            list.Add(new TimedResponse { AnswerOrdinal = answerOrdinal, Timestamp = timestamp });
        }

        public Dictionary<int, int> CountPerAnswer(Dictionary<int, double> desktopResponses)
        {
            var counts = Responses.Values.SelectMany(l => l).GroupBy(r => r.AnswerOrdinal).ToDictionary(g => g.Key, g => g.Count());
            if (desktopResponses != null)
                foreach (var kv in desktopResponses)
                    counts[kv.Key] = (counts.TryGetValue(kv.Key, out var n) ? n : 0) + (int)Math.Round(kv.Value);
            return counts;
        }
    }

    public class SessionStore
    {
        private readonly ConcurrentDictionary<string, PollingSession> _sessions = new ConcurrentDictionary<string, PollingSession>(StringComparer.OrdinalIgnoreCase);

        public PollingSession GetOrAdd(string joinKey) => _sessions.GetOrAdd(joinKey, k => new PollingSession { JoinKey = k });

        public PollingSession Find(string joinKey) => joinKey != null && _sessions.TryGetValue(joinKey, out var s) ? s : null;

        public void Remove(string joinKey) => _sessions.TryRemove(joinKey, out _);

        public IEnumerable<PollingSession> All => _sessions.Values;
    }
}
