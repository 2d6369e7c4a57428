// A stand-in for the cloud's live polling hub (not the real service). The operator's desktop program
// (PollHubProxyForWPF.PollHubProxy) drives a session by its join access key; web participants join,
// vote and leave; the hub relays between them and keeps each session's state in SessionStore.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.Json;
using System.Threading.Tasks;
using Microsoft.AspNetCore.SignalR;

namespace PollHubServer
{
    public class PollingHub : Hub
    {
        private readonly SessionStore _store;

        public PollingHub(SessionStore store) { _store = store; }

        private static string All(string k) => "s:" + k;
        private static string Op(string k) => "op:" + k;
        private static string Pt(string k) => "pt:" + k;

        private PollingSession Running(string joinKey)
        {
            var s = _store.Find(joinKey);
            if (s == null || !s.Active) throw new HubException("No polling session is active for this access key.");
            return s;
        }

        private async Task JoinAsOperator(string joinKey)
        {
            await Groups.AddToGroupAsync(Context.ConnectionId, All(joinKey));
            await Groups.AddToGroupAsync(Context.ConnectionId, Op(joinKey));
        }

        private static string Str(JsonElement e, string name)
        {
            if (e.ValueKind != JsonValueKind.Object) return null;
            foreach (var p in e.EnumerateObject())
                if (string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase)) return p.Value.ValueKind == JsonValueKind.String ? p.Value.GetString() : p.Value.GetRawText();
            return null;
        }

        /// <summary>
        /// The current slide's answer count, from the slides the cloud API posted for the running
        /// polling (the nth slide shown is poll ordinal n); 0 when it posted none.
        /// </summary>
        private static int AnswerCount(PollingSession s)
        {
            if (s.Detail.ValueKind != JsonValueKind.Object || Str(s.Detail, "PollingDataId") != Str(s.Settings, "PollingDataId")) return 0;
            return s.Detail.GetProperty("PolledSlides").EnumerateArray()
                .Where(x => x.GetProperty("PollOrdinal").GetInt32() == s.SlideNumber).Select(x => x.GetProperty("PollAnswerCount").GetInt32()).FirstOrDefault();
        }

        // ---- Operator ---------------------------------------------------------------------------

        public async Task ActivatePollingSession(string joinKey, string pollingSessionKey)
        {
            var s = _store.GetOrAdd(joinKey);
            lock (s) { s.Active = true; s.PollingSessionKey = pollingSessionKey; }
            await JoinAsOperator(joinKey);
            await Clients.Caller.SendAsync("ActivatePollingSessionComplete");
            await Clients.Caller.SendAsync("BlockedParticipantsFetched", s.Blocked.ToList());
        }

        public async Task DeactivatePollingSession(string joinKey)
        {
            var s = _store.Find(joinKey);
            _store.Remove(joinKey);
            if (s != null) await Clients.Group(Pt(joinKey)).SendAsync("SessionEnded");
            await Clients.Caller.SendAsync("DeactivatePollingSessionComplete");
        }

        public async Task InitializeSlideshow(JsonElement pollingViewModel)
        {
            // Starting a slideshow opens its session: the program sends no activation first. The
            // slideshow it already runs (the same polling data, sent again after a reconnect) keeps
            // its slide, polling and responses.
            var joinKey = Str(pollingViewModel, "AccessKey");
            var s = _store.GetOrAdd(joinKey);
            lock (s)
            {
                var running = s.Running && Str(s.Settings, "PollingDataId") == Str(pollingViewModel, "PollingDataId");
                s.Active = true; s.Settings = pollingViewModel; s.Running = true;
                // A new slideshow stands before its first slide, as the presenter's slide ordinal 0 does.
                if (!running) { s.SlideNumber = 0; s.PollingOpen = false; s.Responses.Clear(); s.SlideVote = default; }
            }
            await JoinAsOperator(joinKey);
            await Clients.Group(All(joinKey)).SendAsync("StartSlideshow");
        }

        public async Task RefreshSlideshow(JsonElement pollingViewModel)
        {
            var joinKey = Str(pollingViewModel, "AccessKey");
            var s = Running(joinKey);
            lock (s) { s.Settings = pollingViewModel; s.Running = true; }
            await JoinAsOperator(joinKey);
        }

        public async Task JoinSlideshow(string joinKey, string token, int pollingDataId, int participantId)
        {
            Running(joinKey);
            await JoinAsOperator(joinKey);
            await Clients.Caller.SendAsync("JoinParticipantToPollingSessionComplete");
        }

        public async Task GetSessionState(string joinKey)
        {
            var s = Running(joinKey);
            List<object> active; Dictionary<int, List<JoinData>> inactive; List<string> blocked;
            lock (s)
            {
                active = s.Participants.Values.Where(p => p.Active && !p.Pending)
                    .Select(p => (object)new { ParticipantId = p.Id, HasCompleted = s.Responses.ContainsKey(p.UniqueId), ParticipantData = p.Data }).ToList();
                inactive = s.Participants.Values.Where(p => !p.Active).ToDictionary(p => p.Id, p => p.Data);
                blocked = s.Blocked.ToList();
            }
            await Clients.Caller.SendAsync("PopulateActiveParticipants", active);
            if (inactive.Count > 0) await Clients.Caller.SendAsync("AddInactiveParticipant", inactive);
            await Clients.Caller.SendAsync("BlockedParticipantsFetched", blocked);
        }

        public async Task GetSlideShowState(string joinKey)
        {
            var s = Running(joinKey);
            object header;
            lock (s)
                header = new
                {
                    ActivePollSlideOrdinal = s.SlideNumber,
                    ActivePollingDataId = Str(s.Settings, "PollingDataId"),
                    ActivePollingToken = Str(s.Settings, "Token"),
                    SlideShowState = s.SlideShowState,
                };
            await Clients.Caller.SendAsync("PollingSessionHeaderChanged", header);
        }

        /// <summary>
        /// The operator's slideshow command: NextSlide / PrevSlide moves the slide, OpenPolling opens
        /// polling on the current slide, ClosePolling closes it and reports the responses per answer,
        /// desktop responses included. The state value is kept for GetSlideShowState.
        /// </summary>
        public async Task SetSlideShowState(string joinKey, int state, string action, Dictionary<int, double> desktopResponses)
        {
            var s = Running(joinKey);
            object arg = null;
            lock (s)
            {
                s.SlideShowState = state;
                switch (action)
                {
                    case "NextSlide":
                    case "PrevSlide":
                        s.SlideNumber = action == "NextSlide" ? s.SlideNumber + 1 : Math.Max(1, s.SlideNumber - 1);
                        s.PollingOpen = false;
                        s.Responses.Clear();
                        arg = $"{joinKey}/slides/{s.SlideNumber}";
                        break;
                    case "OpenPolling":
                        s.PollingOpen = true;
                        s.Responses.Clear();
                        action = "PollStart";
                        arg = s.SlideVote.ValueKind == JsonValueKind.Object ? s.SlideVote : new { AnswerOptions = AnswerCount(s) };
                        break;
                    case "ClosePolling":
                        s.PollingOpen = false;
                        arg = s.CountPerAnswer(desktopResponses);
                        break;
                    default:
                        return;
                }
            }
            await Clients.Group(All(joinKey)).SendAsync(action, arg);
        }

        public async Task SaveMetadataToPollingSession(string joinKey, string sessionKey, JsonElement pairs)
        {
            var s = Running(joinKey);
            lock (s) s.Metadata = pairs;
            await Clients.Caller.SendAsync("SaveMetadataToPollingSessionComplete");
        }

        public async Task RegisterParticipantToActivePollingSession(string joinKey, JsonElement participant)
        {
            var s = Running(joinKey);
            lock (s) s.Registered.Add(participant);
            await Clients.Caller.SendAsync("RegisterParticipantToActivePollingSessionComplete", participant);
        }

        /// <summary>A keypad response from the desktop, keyed by its polling participant id.</summary>
        public Task RegisterVotingResponse(JsonElement response)
        {
            var joinKey = Str(response, "AccessKey");
            var s = Running(joinKey);
            lock (s)
            {
                if (!s.PollingOpen) throw new HubException("Polling is closed.");
                s.AddResponse(Str(response, "PollingParticipantId"), int.Parse(Str(response, "AnswerOrdinal")), DateTime.UtcNow);
            }
            return Clients.Group(Pt(joinKey)).SendAsync("UpdateResponseCount", 1, false);
        }

        public Task SendClickerParticipantResponse(JsonElement response)
        {
            var joinKey = Str(response, "AccessKey");
            var s = Running(joinKey);
            lock (s)
            {
                if (!s.PollingOpen) throw new HubException("Polling is closed.");
                var ts = DateTime.TryParse(Str(response, "Timestamp"), out var t) ? t : DateTime.UtcNow;
                s.AddResponse(Str(response, "ParticipantUniqueId"), int.Parse(Str(response, "AnswerOrdinal")), ts);
            }
            return Clients.Group(Pt(joinKey)).SendAsync("UpdateResponseCount", 1, false);
        }

        public Task RemoveParticipantVoteForSpeakerQueue(string joinKey, string participantKey)
        {
            var s = Running(joinKey);
            lock (s) s.Responses.Remove(participantKey);
            return Clients.Group(All(joinKey)).SendAsync("RemoveAllVotes", participantKey);
        }

        public async Task RemovePollingParticipant(string joinKey, string participantUniqueId)
        {
            var s = Running(joinKey);
            Participant p;
            lock (s)
            {
                p = s.Participants.Values.FirstOrDefault(x => x.UniqueId == participantUniqueId);
                if (p == null) return;
                s.Participants.Remove(p.Id);
                s.Responses.Remove(p.UniqueId);
            }
            if (p.ConnectionId != null) await Clients.Client(p.ConnectionId).SendAsync("RemovedFromSession");
            await Clients.Group(Op(joinKey)).SendAsync("ParticipantLeft", p.Id);
        }

        public async Task ApproveParticipant(string joinKey, JsonElement validateParticipant)
        {
            var s = Running(joinKey);
            var hash = Str(validateParticipant, "HashString");
            Participant p;
            lock (s)
            {
                p = s.Participants.Values.FirstOrDefault(x => x.UniqueId == hash);
                if (p == null) throw new HubException("No late participant waits under that hash.");
                // One already admitted (an operator told of the approval approves it again) stays as it is.
                if (!p.Pending) return;
                p.Pending = false;
            }
            await Groups.AddToGroupAsync(p.ConnectionId, All(joinKey));
            await Groups.AddToGroupAsync(p.ConnectionId, Pt(joinKey));
            await Clients.Client(p.ConnectionId).SendAsync("Approved", p.Id);
            await Clients.Group(Op(joinKey)).SendAsync("NewLatecomerApproved", hash);
            await Clients.Group(Op(joinKey)).SendAsync("NewParticipantJoined", p.Id, null, false, p.Data);
        }

        public Task UpdateBlockedParticipants(string joinKey, List<string> blocked)
        {
            var s = Running(joinKey);
            lock (s) s.Blocked = blocked ?? new List<string>();
            return Clients.Group(Pt(joinKey)).SendAsync("BlockedParticipantsUpdated", s.Blocked);
        }

        /// <summary>
        /// Settings and display updates for participants and web projectors (template and town vote
        /// settings, grid, topic, results): the latest of each kind is kept and relayed.
        /// </summary>
        public Task RelayToParticipants(string joinKey, string name, JsonElement[] args)
        {
            var s = Running(joinKey);
            lock (s) s.Relayed[name] = args;
            return Clients.Group(Pt(joinKey)).SendCoreAsync(name, args.Cast<object>().ToArray());
        }

        // ---- Participants and web presenters ----------------------------------------------------

        /// <summary>
        /// Joins a participant with its data (key/value pairs; ParticipantUniqueId names it) and returns
        /// its polling participant id. One who joins while polling is open waits for the operator.
        /// </summary>
        public async Task<int> JoinPollingSession(string joinKey, List<JoinData> data)
        {
            var s = Running(joinKey);
            Participant p;
            lock (s)
            {
                var uniqueId = data?.Select(d => d.ParticipantUniqueId).FirstOrDefault(u => !string.IsNullOrEmpty(u)) ?? Context.ConnectionId;
                p = s.Participants.Values.FirstOrDefault(x => x.UniqueId == uniqueId);
                if (p == null)
                {
                    p = new Participant { Id = s.NextParticipantId++, UniqueId = uniqueId, Pending = s.PollingOpen };
                    s.Participants[p.Id] = p;
                }
                p.ConnectionId = Context.ConnectionId;
                p.Active = true;
                p.Data = (data ?? new List<JoinData>()).Select(d => new JoinData { PollingParticipantId = p.Id, ParticipantUniqueId = uniqueId, Key = d.Key, Value = d.Value }).ToList();
            }
            Context.Items["joinKey"] = joinKey;
            Context.Items["participantId"] = p.Id;
            if (p.Pending)
            {
                await Clients.Group(Op(joinKey)).SendAsync("LateParticipantApprovalRequest", new
                {
                    HashString = p.UniqueId,
                    ParticipantData = p.Data.Select(d => new { d.Key, d.Value }).ToList(),
                });
                return p.Id;
            }
            await Groups.AddToGroupAsync(Context.ConnectionId, All(joinKey));
            await Groups.AddToGroupAsync(Context.ConnectionId, Pt(joinKey));
            await Clients.Group(Op(joinKey)).SendAsync("NewParticipantJoined", p.Id, null, false, p.Data);
            return p.Id;
        }

        public async Task SubmitResponse(string joinKey, int participantId, int answerOrdinal)
        {
            var s = Running(joinKey);
            var now = DateTime.UtcNow;
            string key;
            lock (s)
            {
                if (!s.Participants.TryGetValue(participantId, out var p) || p.Pending) throw new HubException("Not a participant of this session.");
                if (s.Blocked.Contains(p.UniqueId)) throw new HubException("Participant is blocked.");
                if (!s.PollingOpen) throw new HubException("Polling is closed.");
                key = p.UniqueId;
                s.AddResponse(key, answerOrdinal, now);
            }
            await Clients.Group(Op(joinKey)).SendAsync("SaveVote", key, answerOrdinal, now);
            await Clients.Group(Op(joinKey)).SendAsync("UpdateResponseCount", 1, false);
        }

        public async Task RemoveResponse(string joinKey, int participantId, int answerOrdinal)
        {
            var s = Running(joinKey);
            string key;
            lock (s)
            {
                if (!s.Participants.TryGetValue(participantId, out var p) || !s.PollingOpen) return;
                key = p.UniqueId;
                if (!s.Responses.TryGetValue(key, out var list) || list.RemoveAll(r => r.AnswerOrdinal == answerOrdinal) == 0) return;
            }
            await Clients.Group(Op(joinKey)).SendAsync("RemoveVote", key, answerOrdinal);
        }

        public Task RequestTemplateSettings(string joinKey)
        {
            Running(joinKey);
            return Clients.Group(Op(joinKey)).SendAsync("SendTemplateSettings");
        }

        /// <summary>A web presenter adds an ad hoc slide; its vote settings serve the next poll start.</summary>
        public Task AddAdhocSlide(string joinKey, JsonElement templateSlide) => AdhocSlideAdded(Clients, Running(joinKey), templateSlide);

        /// <summary>
        /// An ad hoc slide (a web presenter's, or one the cloud API tells of): the operator and the
        /// participants learn of it, and its vote settings (AnswerOptions) serve the next poll start.
        /// </summary>
        internal static Task AdhocSlideAdded(IHubClients<IClientProxy> clients, PollingSession s, JsonElement templateSlide)
        {
            lock (s) s.SlideVote = templateSlide;
            return clients.Group(All(s.JoinKey)).SendAsync("AdhocSlideAdded", templateSlide);
        }

        public override async Task OnDisconnectedAsync(Exception exception)
        {
            if (Context.Items.TryGetValue("joinKey", out var k) && Context.Items.TryGetValue("participantId", out var id))
            {
                var s = _store.Find((string)k);
                if (s != null)
                {
                    lock (s) if (s.Participants.TryGetValue((int)id, out var p) && p.ConnectionId == Context.ConnectionId) p.Active = false;
                    await Clients.Group(Op((string)k)).SendAsync("ParticipantLeft", (int)id);
                }
            }
            await base.OnDisconnectedAsync(exception);
        }
    }
}
