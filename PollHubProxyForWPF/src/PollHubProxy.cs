/*
 * Keeps one SignalR connection to the polling hub. InitializeHubConnection reads the hub address
 * from appConfig.xml, binds hub message names to C# events and blocks until the connection starts;
 * the session, slideshow, response and display methods turn calls into hub commands. Commands go
 * through Send, which ProjectorHubProxy is also given: it chains each behind the previous one, so
 * the hub receives them in call order while callers never wait. The join access key stored by
 * activate, join and initialize calls serves commands that take no key. Later connection changes
 * and command failures arrive only as events.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;
using System.Threading.Tasks;
using MelreTor.ViewModels.PollingHub;
using MelreTor.ViewModels.Setting;
using MelreTor.ViewModels.Template;
using Microsoft.AspNetCore.SignalR.Client;
using Microsoft.Extensions.DependencyInjection;
using PollHubProxyForWPF.Models;
using PollModels;

namespace PollHubProxyForWPF
{
    /// <summary>
    /// The URL is passed by ref, so in a multicast chain each handler sees any replacement an
    /// earlier handler made.
    /// </summary>
    public delegate void SlideChangedEventHandler(ref string nextSlideUrl);

    /// <summary>
    /// Parameter order follows the NewParticipantJoined hub message, which On binds by position; a
    /// change here needs the same change in RegisterHubMessages' type arguments.
    /// </summary>
    public delegate void NewParticipantJoinedEventHandler(int pollingParticipantId, List<ParticipantData> participantDataList, bool finished, List<GetPLJoinSessionDataVM> joinSessionData);

    /// <summary>
    /// The operator's live connection to the cloud polling hub (ASP.NET Core SignalR). Commands are
    /// sent in the order they are called, without waiting; what the hub answers or relays from
    /// participants arrives as events, on the connection's threads. The hub address is the
    /// PollingHubConnectionURL setting of appConfig.xml.
    /// </summary>
    public class PollHubProxy
    {
        /// <summary>
        /// Upper bound on reconnect attempts after a drop; once PreviousRetryCount reaches it,
        /// RetryPolicy returns null, reconnecting stops and the Closed handler runs.
        /// </summary>
        private const int MaxRetryAttempts = 10;
        /// <summary>
        /// Wait before each attempt, indexed by the attempts already made and clamped to the last
        /// entry, so the waits run 0, 2, 5, 10, 10, 10 seconds and so on.
        /// </summary>
        private static readonly int[] RetryDelaySeconds = { 0, 2, 5, 10 };
        /// <summary>
        /// A command whose round trip takes longer than this raises OnConnectionSlow, whether the
        /// command succeeded or failed.
        /// </summary>
        private static readonly TimeSpan SlowInvocation = TimeSpan.FromSeconds(5);

        /// <summary>
        /// Read only when InitializeHubConnection builds a connection, so a change applies to the
        /// next connection, not the one already open.
        /// </summary>
        public string AppConfigXMLFilePath = PollHubConstants.DefaultAppConfigXMLFilePath;

        /// <summary>Whether a lost connection is retried.</summary>
        public bool _Retry = true;

        /// <summary>
        /// Null until InitializeHubConnection runs; a command sent before then throws inside
        /// InvokeAsync and comes back as OnException, not to the caller.
        /// </summary>
        private HubConnection _connection;
        /// <summary>
        /// Key from the last activate, join or slideshow initialization. Keyless commands read it
        /// when they are called, and ProjectorHubProxy gets a lambda over it rather than a copy.
        /// </summary>
        private string _joinAccessKey;
        /// <summary>
        /// Tail of the command chain. It starts as a completed task, so the first command's
        /// continuation can run at once.
        /// </summary>
        private Task _lastSend = Task.FromResult(0);
        /// <summary>
        /// Guards the read-and-replace of _lastSend, so two threads sending together cannot both
        /// chain onto the same tail and run side by side.
        /// </summary>
        private readonly object _sendLock = new object();
        private readonly ProjectorHubProxy _projector;
        /// <summary>
        /// ThreadLocal rather than a plain flag: other threads may read HubState while
        /// OnDisconnected's handlers run, and only the raising thread must see true.
        /// </summary>
        private readonly ThreadLocal<bool> _raisingDisconnected = new ThreadLocal<bool>();

        public PollHubProxy()
        {
            // ProjectorHubProxy receives Send itself and a lambda for the key, because
            // _joinAccessKey is still null here and changes with each session.
            _projector = new ProjectorHubProxy(Send, () => _joinAccessKey);
        }

        /// <summary>
        /// The connection's state. OnDisconnected's handlers, on the thread that raises it, still
        /// read Connected, the state the connection was lost in; any other thread (such as the one
        /// that answers their reconnect prompt) reads Disconnected, so a new InitializeHubConnection
        /// can be made.
        /// </summary>
        public HubConnectionState HubState =>
            _raisingDisconnected.Value ? HubConnectionState.Connected : _connection?.State ?? HubConnectionState.Disconnected;

        /// <summary>The session's settings as last sent with InitializeSlideshow.</summary>
        public PollingViewModel PollingViewModel { get; private set; }

#region Events
        public event Action OnActivatePollingSessionComplete;
        public event Action OnDeactivatePollingSessionComplete;
        public event Action OnJoinParticipantToPollingSessionComplete;
        public event Action OnSaveMetadataToPollingSessionComplete;
        public event Action<Participant> OnRegisterParticipantToActivePollingSessionComplete;
        public event Action OnStartSlideshow;
        public event Action SendTemplateSettingsEvent;
        public event Action<SessionHeader> OnPollingSessionHeaderChanged;
        public event SlideChangedEventHandler OnNextSlide;
        public event SlideChangedEventHandler OnPrevSlide;
        public event Action<SlideVoteViewModel> OnPollStart;
        public event Action<Dictionary<int, int>> OnClosePolling;
        public event Action<int, bool> OnUpdateResponseCount;
        public event Action<TemplateSlideViewModel> AdhocSlideAddedEvent;
        public event Action<string, int, DateTime> SaveVoteEvent;
        public event Action<string, int> RemoveVoteEvent;
        public event Action<string> RemoveAllVotesEvent;
        public event Action<List<string>> BlockedParticipantsFetched;
        public event Action<ValidateParticipantViewModel> LateParticipantApprovalRequest;
        public event Action<string> NewLatecomerApproved;
        public event Action<string> NewParticipantReject;
        public event NewParticipantJoinedEventHandler NewParticipantJoined;
        public event Action<int> ParticipantLeft;
        public event Action<Dictionary<int, List<GetPLJoinSessionDataVM>>> AddInactiveParticipant;
        public event Action<List<ActiveParticipantViewModel>> PopulateActiveParticipantsEvent;

        public event Action OnConnectionSlow;
        public event Action OnReconnected;
        /// <summary>
        /// Raised from the Closed handler after OnConnectionStateChanged, whether the connection
        /// was stopped or RetryPolicy gave up.
        /// </summary>
        public event Action OnDisconnected;
        /// <summary>
        /// Gets start failures and the causes of drops and closes; a drop or close without an
        /// exception does not raise it.
        /// </summary>
        public event Action<Exception> OnConnectionError;
        /// <summary>The new state, a HubConnectionState value.</summary>
        public event Action<int> OnConnectionStateChanged;
        /// <summary>A command the hub refused or that could not be sent.</summary>
        public event Action<string> OnException;
        /// <summary>The number of the reconnect attempt about to be made.</summary>
        public event Action<int> RetryAttemptCount;
#endregion

        /// <summary>
        /// Connects to the hub, and waits until it is connected. A failure raises OnConnectionError
        /// and is thrown.
        /// </summary>
        public void InitializeHubConnection()
        {
            // Read on each call, so an edit to appConfig.xml applies to the next
            // InitializeHubConnection; a missing file or key yields an empty address.
            var url = PollHubConstants.ReadSetting(AppConfigXMLFilePath, PollHubConstants.PollingHubConnectionURLKey);
            // Each call builds a fresh connection. The retry policy keeps a reference to this
            // proxy so it can read _Retry at every attempt.
            _connection = new HubConnectionBuilder()
                .WithUrl(url)
                .AddNewtonsoftJsonProtocol()
                .WithAutomaticReconnect(new RetryPolicy(this))
                .Build();
            // Handlers are bound before StartAsync, so messages the hub sends right after the
            // connection opens already have a listener.
            RegisterHubMessages(_connection);
            _connection.Reconnecting += ex =>
            {
                if (ex != null) OnConnectionError?.Invoke(ex);
                OnConnectionStateChanged?.Invoke((int)HubConnectionState.Reconnecting);
                return Task.FromResult(0);
            };
            // On success the state event fires first, then OnReconnected; the new connection id is
            // not used.
            _connection.Reconnected += connectionId =>
            {
                OnConnectionStateChanged?.Invoke((int)HubConnectionState.Connected);
                OnReconnected?.Invoke();
                return Task.FromResult(0);
            };
            // Runs when the connection ends without reconnecting: after a stop, or after
            // reconnecting stops once RetryPolicy returns null.
            _connection.Closed += ex =>
            {
                if (ex != null) OnConnectionError?.Invoke(ex);
                OnConnectionStateChanged?.Invoke((int)HubConnectionState.Disconnected);
                // Set only around OnDisconnected so its handlers read HubState as Connected. The
                // finally clears it even if a handler throws; otherwise the flag would stay true
                // for later work on this thread.
                _raisingDisconnected.Value = true;
                try { OnDisconnected?.Invoke(); }
                finally { _raisingDisconnected.Value = false; }
                return Task.FromResult(0);
            };
            try
            {
                // Synchronous wait: the caller blocks until the hub accepts or refuses the
                // connection.
                _connection.StartAsync().GetAwaiter().GetResult();
            }
            catch (Exception ex)
            {
                OnConnectionError?.Invoke(ex);
                throw;
            }
            // HubConnection raises no event for a successful start, so Connected is announced
            // here, and only after StartAsync returned.
            OnConnectionStateChanged?.Invoke((int)HubConnectionState.Connected);
        }

        /// <summary>
        /// The type arguments of each On call must match the number and types of arguments the hub
        /// sends with that message, or the message does not bind.
        /// </summary>
        private void RegisterHubMessages(HubConnection c)
        {
            c.On("ActivatePollingSessionComplete", () => OnActivatePollingSessionComplete?.Invoke());
            c.On("DeactivatePollingSessionComplete", () => OnDeactivatePollingSessionComplete?.Invoke());
            c.On("JoinParticipantToPollingSessionComplete", () => OnJoinParticipantToPollingSessionComplete?.Invoke());
            c.On("SaveMetadataToPollingSessionComplete", () => OnSaveMetadataToPollingSessionComplete?.Invoke());
            c.On<Participant>("RegisterParticipantToActivePollingSessionComplete", p => OnRegisterParticipantToActivePollingSessionComplete?.Invoke(p));
            c.On("StartSlideshow", () => OnStartSlideshow?.Invoke());
            c.On("SendTemplateSettings", () => SendTemplateSettingsEvent?.Invoke());
            c.On<SessionHeader>("PollingSessionHeaderChanged", h => OnPollingSessionHeaderChanged?.Invoke(h));
            c.On<string>("NextSlide", url => OnNextSlide?.Invoke(ref url));
            c.On<string>("PrevSlide", url => OnPrevSlide?.Invoke(ref url));
            c.On<SlideVoteViewModel>("PollStart", v => OnPollStart?.Invoke(v));
            c.On<Dictionary<int, int>>("ClosePolling", r => OnClosePolling?.Invoke(r));
            c.On<int, bool>("UpdateResponseCount", (n, overrideTotal) => OnUpdateResponseCount?.Invoke(n, overrideTotal));
            c.On<TemplateSlideViewModel>("AdhocSlideAdded", s => AdhocSlideAddedEvent?.Invoke(s));
            c.On<string, int, DateTime>("SaveVote", (key, ans, at) => SaveVoteEvent?.Invoke(key, ans, at));
            c.On<string, int>("RemoveVote", (key, ans) => RemoveVoteEvent?.Invoke(key, ans));
            c.On<string>("RemoveAllVotes", key => RemoveAllVotesEvent?.Invoke(key));
            c.On<List<string>>("BlockedParticipantsFetched", b => BlockedParticipantsFetched?.Invoke(b));
            c.On<ValidateParticipantViewModel>("LateParticipantApprovalRequest", v => LateParticipantApprovalRequest?.Invoke(v));
            c.On<string>("NewLatecomerApproved", h => NewLatecomerApproved?.Invoke(h));
            c.On<string>("NewParticipantReject", h => NewParticipantReject?.Invoke(h));
            c.On<int, List<ParticipantData>, bool, List<GetPLJoinSessionDataVM>>("NewParticipantJoined",
                (id, data, finished, joinData) => NewParticipantJoined?.Invoke(id, data, finished, joinData));
            c.On<int>("ParticipantLeft", id => ParticipantLeft?.Invoke(id));
            c.On<Dictionary<int, List<GetPLJoinSessionDataVM>>>("AddInactiveParticipant", p => AddInactiveParticipant?.Invoke(p));
            c.On<List<ActiveParticipantViewModel>>("PopulateActiveParticipants", p => PopulateActiveParticipantsEvent?.Invoke(p));
        }

        /// <summary>Queues a hub command behind the ones sent before it.</summary>
        private void Send(string method, params object[] args)
        {
            // Each command is a continuation of the previous one's task, and Unwrap makes the new
            // tail finish only when InvokeAsync's task does, so command n+1 starts after command
            // n's round trip. ContinueWith runs whatever the previous outcome was, and InvokeAsync
            // catches its own errors, so one failure never stops the chain.
            lock (_sendLock)
                _lastSend = _lastSend.ContinueWith(_ => InvokeAsync(method, args)).Unwrap();
        }

        /// <summary>
        /// Errors are reported through OnException and never thrown, so the caller of the public
        /// method that queued the command never sees them.
        /// </summary>
        private async Task InvokeAsync(string method, object[] args)
        {
            // Timing starts when this command begins, after earlier ones have finished, so time
            // spent queued is not counted toward SlowInvocation.
            var watch = Stopwatch.StartNew();
            try
            {
                // ConfigureAwait(false) keeps the rest of this method off the caller's
                // synchronization context, so a busy UI thread cannot stall the queue.
                await _connection.InvokeCoreAsync(method, args).ConfigureAwait(false);
            }
            catch (Exception ex)
            {
                OnException?.Invoke(ex.Message);
            }
            // Raised beside the queue: the next command is not held while the handlers run.
            if (watch.Elapsed > SlowInvocation) _ = Task.Run(() => OnConnectionSlow?.Invoke());
        }

        /// <summary>
        /// Supplies the delays for WithAutomaticReconnect. Because it reads _Retry from the owner
        /// at each attempt, setting _Retry to false stops a reconnect run at its next attempt.
        /// </summary>
        private class RetryPolicy : IRetryPolicy
        {
            private readonly PollHubProxy _owner;

            public RetryPolicy(PollHubProxy owner) { _owner = owner; }

            public TimeSpan? NextRetryDelay(RetryContext retryContext)
            {
                // Returning null ends reconnecting: at once if _Retry is false, or after ten
                // failed attempts, when PreviousRetryCount is 10.
                if (!_owner._Retry || retryContext.PreviousRetryCount >= MaxRetryAttempts) return null;
                // PreviousRetryCount counts from zero, so the first attempt is reported as 1 and
                // the tenth as 10.
                _owner.RetryAttemptCount?.Invoke((int)retryContext.PreviousRetryCount + 1);
                // Example: a PreviousRetryCount of 1 gives index 1 and a 2-second wait; 7 is
                // clamped to index 3 and waits 10 seconds.
                return TimeSpan.FromSeconds(RetryDelaySeconds[Math.Min(retryContext.PreviousRetryCount, RetryDelaySeconds.Length - 1)]);
            }
        }

#region Session
        /// <summary>
        /// The key is stored before sending, so commands that take no key can use it even before
        /// ActivatePollingSessionComplete arrives.
        /// </summary>
        public void ActivatePollingSession(Credential credential, string pollingSessionKey)
        {
            _joinAccessKey = credential.JoinAccessKey;
            Send("ActivatePollingSession", credential.JoinAccessKey, pollingSessionKey);
        }

        public void DeactivatePollingSession(string joinAccessKey) => Send("DeactivatePollingSession", joinAccessKey);

        /// <summary>Joins the operator to a session that is already polling.</summary>
        public void JoinSlideshow(string joinAccessKey, string pollingToken, int pollingDataId, int participantId)
        {
            _joinAccessKey = joinAccessKey;
            Send("JoinSlideshow", joinAccessKey, pollingToken, pollingDataId, participantId);
        }

        public void SaveMetadataToPollingSession(Credential credential, string pollingSessionKey, IEnumerable metadataKeyValuePairs) =>
            Send("SaveMetadataToPollingSession", credential.JoinAccessKey, pollingSessionKey, metadataKeyValuePairs);

        public void RegisterParticipantToActivePollingSession(Credential credential, Participant participant) =>
            Send("RegisterParticipantToActivePollingSession", credential.JoinAccessKey, participant);

        /// <summary>Asks for the session's participants (active, inactive) and blocked participants.</summary>
        public void GetSessionState(string joinAccessKey) => Send("GetSessionState", joinAccessKey);

        /// <summary>Asks for the session header (slide, state); it arrives as OnPollingSessionHeaderChanged.</summary>
        public void GetSlideShowState(Credential credential) => Send("GetSlideShowState", credential.JoinAccessKey);
#endregion

#region Slideshow
        /// <summary>
        /// Builds session settings from scratch and stores the credential's key as the default.
        /// TemplateId comes from TryParse with its result ignored: "42" gives 42, and a key that is
        /// not a number gives 0.
        /// </summary>
        private PollingViewModel NewPollingViewModel(Credential credential, string templateSessionKey, int pollingDataId, bool showChart)
        {
            _joinAccessKey = credential.JoinAccessKey;
            int.TryParse(templateSessionKey, out var templateId);
            return new PollingViewModel
            {
                AccessKey = credential.JoinAccessKey,
                PollingDataId = pollingDataId,
                TemplateId = templateId,
                MaximumParticipants = credential.MaxParticipants,
                ShowChart = showChart,
                SlideNumber = 1,
                ParticipantGroupColumnNames = new List<string>(),
            };
        }

        public void InitializeSlideshow(Credential credential, string templateSessionKey, int pollingDataId, bool showChart)
        {
            PollingViewModel = NewPollingViewModel(credential, templateSessionKey, pollingDataId, showChart);
            Send("InitializeSlideshow", PollingViewModel);
        }

        public void InitializeSlideshowForTownVote(Credential credential, string templateSessionKey, int pollingDataId, bool showChart,
            TemplateSettings templateSettings, List<string> participantGroupColumnNames, bool isWebProjectorAllowed)
        {
            var settings = NewPollingViewModel(credential, templateSessionKey, pollingDataId, showChart);
            // A null column list is sent as an empty one, and a null templateSettings leaves
            // keep-alive and vote removal at their defaults.
            settings.ParticipantGroupColumnNames = participantGroupColumnNames ?? new List<string>();
            settings.IsWebProjectorAllowed = isWebProjectorAllowed;
            if (templateSettings != null)
            {
                settings.KeepAlive = templateSettings.KeepAlive;
                settings.KeepAliveTimeoutDays = templateSettings.KeepAliveTimeoutDays;
                settings.CanParticipantRemoveVote = templateSettings.RemoveVote;
            }
            PollingViewModel = settings;
            Send("InitializeSlideshow", PollingViewModel);
        }

        /// <summary>After a reconnect: joins the running session again, keeping its slide and responses.</summary>
        public void RefreshSlideshowForTownVote(Credential credential, string templateSessionKey, int pollingDataId, bool showChart)
        {
            // The stored settings win when present, so the other arguments matter only before any
            // initialize call. Only ShowChart is updated, and it is set on the stored object
            // itself.
            var settings = PollingViewModel ?? NewPollingViewModel(credential, templateSessionKey, pollingDataId, showChart);
            settings.ShowChart = showChart;
            PollingViewModel = settings;
            Send("RefreshSlideshow", PollingViewModel);
        }

        /// <summary>
        /// Play shows the next slide (showNextSlide) or the previous one; OpenPolling opens polling
        /// on the current slide; ClosePolling or Stopped closes it, adding the desktop's responses
        /// per answer to the online ones. OnNextSlide / OnPrevSlide / OnPollStart / OnClosePolling
        /// follow.
        /// </summary>
        public void SetSlideShowState(Session.SlideShowStateEnumeration state, bool showNextSlide, Dictionary<int, double> desktopResponses, string joinAccessKey)
        {
            string action;
            switch (state)
            {
                // Play is a move: showNextSlide chooses the NextSlide or PrevSlide action.
                case Session.SlideShowStateEnumeration.Play: action = showNextSlide ? "NextSlide" : "PrevSlide"; break;
                case Session.SlideShowStateEnumeration.OpenPolling: action = "OpenPolling"; break;
                case Session.SlideShowStateEnumeration.ClosePolling:
                case Session.SlideShowStateEnumeration.Stopped: action = "ClosePolling"; break;
                default: action = ""; break;
            }
            // A null or empty key falls back to the stored one. The state goes as its integer
            // value, so renumbering the enumeration changes what is sent.
            Send("SetSlideShowState", string.IsNullOrEmpty(joinAccessKey) ? _joinAccessKey : joinAccessKey, (int)state, action, desktopResponses);
        }
#endregion

#region Responses and participants
        /// <summary>A desktop keypad's response, keyed by its polling participant id.</summary>
        public void RegisterVotingResponse(Credential credential, ParticipantPollingViewModel response)
        {
            // Only a null or empty key is filled in, and it is written into the caller's object,
            // which keeps it after the call.
            if (string.IsNullOrEmpty(response.AccessKey)) response.AccessKey = credential.JoinAccessKey;
            Send("RegisterVotingResponse", response);
        }

        public void SendClickerParticipantResponse(ClickerParticipantResponseViewModel response) => Send("SendClickerParticipantResponse", response);

        /// <summary>Clears a participant's votes on the current slide (speaker queue).</summary>
        public void RemoveParticipantVoteForSpeakerQueue(string participantKey) => Send("RemoveParticipantVoteForSpeakerQueue", _joinAccessKey, participantKey);

        /// <summary>
        /// On the wire the key comes first, then the participant id, the reverse of this method's
        /// parameters; UpdateBlockedParticipants does the same.
        /// </summary>
        public void RemovePollingParticipant(string participantUniqueId, string joinAccessKey) => Send("RemovePollingParticipant", joinAccessKey, participantUniqueId);

        /// <summary>Admits a late participant; NewLatecomerApproved and NewParticipantJoined follow.</summary>
        public void ApproveParticipant(ValidateParticipantViewModel participant) => Send("ApproveParticipant", _joinAccessKey, participant);

        public void UpdateBlockedParticipants(List<string> blockedParticipants, string joinAccessKey) => Send("UpdateBlockedParticipants", joinAccessKey, blockedParticipants);
#endregion

#region Participant and projector displays
        /// <summary>
        /// Settings updates pass their key explicitly, together with the method's own name via
        /// nameof, so renaming one of these methods changes the name ProjectorHubProxy receives.
        /// </summary>
        public void SetTemplateSettings(TemplateSettingsViewModel settings, string joinAccessKey) => _projector.UpdateSession(joinAccessKey, nameof(SetTemplateSettings), settings);
        public void TransferTemplateSettings(TemplateSettingsViewModel settings, string joinAccessKey) => _projector.UpdateSession(joinAccessKey, nameof(TransferTemplateSettings), settings);
        public void TransferTownVoteSettings(TownVoteSettingsViewModel settings, string joinAccessKey) => _projector.UpdateSession(joinAccessKey, nameof(TransferTownVoteSettings), settings);
        /// <summary>
        /// These display updates pass no key; each sends its own method name via nameof together
        /// with its arguments.
        /// </summary>
        public void ShowHoldingSlide(bool show) => _projector.Update(nameof(ShowHoldingSlide), show);
        public void UpdateGridSettings(GridSettings settings) => _projector.Update(nameof(UpdateGridSettings), settings);
        public void UpdateGridResultsDisplay(int resultsDisplay) => _projector.Update(nameof(UpdateGridResultsDisplay), resultsDisplay);
        public void UpdateGridSize(int rows, int cols) => _projector.Update(nameof(UpdateGridSize), rows, cols);
        public void UpdateGridPage(int pageNumber, int totalPages) => _projector.Update(nameof(UpdateGridPage), pageNumber, totalPages);
        public void UpdateGridCounters(string votesCount, string yesVoteCount, string noVoteCount, string abstainVoteCount) =>
            _projector.Update(nameof(UpdateGridCounters), votesCount, yesVoteCount, noVoteCount, abstainVoteCount);
        public void UpdateGridParticipants(IEnumerable gridParticipants) => _projector.Update(nameof(UpdateGridParticipants), gridParticipants);
        public void UpdateGridParticipantsCount(int activeCount, int inactiveCount) => _projector.Update(nameof(UpdateGridParticipantsCount), activeCount, inactiveCount);
        public void UpdateGridType(string gridType) => _projector.Update(nameof(UpdateGridType), gridType);
        /// <summary>
        /// Sends the whole question, answers and voting rule included, not only its text.
        /// </summary>
        public void UpdateTopicSettings(MelreTor.ViewModels.Template.QuestionViewModel topic) => _projector.Update(nameof(UpdateTopicSettings), topic);
        public void UpdateResultDisplayAndChart(int index, Dictionary<int, double> responses) => _projector.Update(nameof(UpdateResultDisplayAndChart), index, responses);
        public void UpdateResultStatus(string status) => _projector.Update(nameof(UpdateResultStatus), status);
        public void UpdateShowChartValue(bool showChart) => _projector.Update(nameof(UpdateShowChartValue), showChart);
#endregion
    }
}
