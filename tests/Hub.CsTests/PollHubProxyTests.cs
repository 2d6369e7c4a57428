/*
 * Integration tests of PollHubProxy, the operator side, against the hub process that HubServer
 * runs. Web participants are bare SignalR HubConnections that call hub methods by name. xUnit
 * shares one HubServer fixture across the class but builds a new instance per test, so each test
 * gets its own temp folder, appConfig.xml and join key, and tests on the shared hub stay apart.
 * Every event a test awaits is turned into a task by Expect before the call that triggers it, then
 * Wait blocks with a timeout. Everything registered in _open is undone in Dispose. Two tests also
 * start the cloud API server, which is told the hub's address.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using MelreTor.ViewModels.Setting;
using MelreTor.ViewModels.Subscription;
using Template = MelreTor.ViewModels.Template;
using Microsoft.AspNetCore.SignalR.Client;
using Microsoft.Extensions.DependencyInjection;
using PollHubProxyForWPF;
using PollModels;
using Xunit;

namespace Hub.CsTests
{
    /// <summary>
    /// PollHubProxy against the replacement hub, with the hub's addresses in an appConfig.xml as the
    /// program keeps them. Web participants are plain SignalR connections.
    /// </summary>
    public class PollHubProxyTests : IClassFixture<HubServer>, IDisposable
    {
        private readonly HubServer _server;
        /// <summary>
        /// A fresh GUID per test instance keeps the appConfig.xml of parallel or later tests apart.
        /// </summary>
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "HubCsTests_" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// "JK" plus eight hex digits. Participants join with this key, and the hub keys its
        /// session by it.
        /// </summary>
        private readonly string _joinKey = "JK" + Guid.NewGuid().ToString("N").Substring(0, 8);
        /// <summary>
        /// Filled by Connect and Participant, and emptied in Dispose in the order added, before the
        /// temp folder is deleted.
        /// </summary>
        private readonly List<IDisposable> _open = new List<IDisposable>();

        public PollHubProxyTests(HubServer server)
        {
            _server = server;
            Directory.CreateDirectory(_folder);
        }

        public void Dispose()
        {
            _open.ForEach(d => d.Dispose());
            Directory.Delete(_folder, true);
        }

        private string WriteAppConfig(HubServer server)
        {
            var path = Path.Combine(_folder, "appConfig.xml");
            new ObjectSerializer().SerializeToFile(new SubscriptionSettingsGetViewModel
            {
                Settings = new List<SettingGetViewModel>
                {
                    new SettingGetViewModel { Key = PollHubConstants.PollingHubConnectionURLKey, Value = server.Url + "pollingHub" },
                    new SettingGetViewModel { Key = PollHubConstants.PollingHubServiceURLKey, Value = server.Url },
                },
            }, path);
            return path;
        }

        /// <summary>
        /// A new Credential on every read, always carrying this test's join key and a limit of 50
        /// participants.
        /// </summary>
        private Credential Credential => new Credential { JoinAccessKey = _joinKey, MaxParticipants = 50 };

        private PollHubProxy Connect(HubServer server)
        {
            // The config path must be set before InitializeHubConnection, which connects using the
            // addresses in that file.
            var proxy = new PollHubProxy { AppConfigXMLFilePath = WriteAppConfig(server) };
            proxy.InitializeHubConnection();
            // At cleanup the proxy is not disposed; only _Retry is cleared.
            // LostConnectionIsRetriedAndRestored clears the same flag to get a plain disconnect
            // instead of retries.
            _open.Add(new Disposer(() => proxy._Retry = false));
            return proxy;
        }

        /// <summary>An operator whose session is active and whose slideshow has started.</summary>
        private PollHubProxy StartSession()
        {
            var proxy = Connect(_server);
            // Subscribed before the two calls so the event cannot fire before anyone listens.
            var started = Expect<bool>(h => proxy.OnStartSlideshow += () => h(true));
            proxy.ActivatePollingSession(Credential, "0");
            proxy.InitializeSlideshow(Credential, "17", 42, true);
            Wait(started);
            return proxy;
        }

        private HubConnection Participant(HubServer server)
        {
            // Participants use the Newtonsoft JSON protocol, so the hub must accept it.
            var c = new HubConnectionBuilder().WithUrl(server.Url + "pollingHub").AddNewtonsoftJsonProtocol().Build();
            // Blocks until connected. The connection is disposed, again blocking, in the test's
            // Dispose.
            c.StartAsync().Wait();
            _open.Add(new Disposer(() => c.DisposeAsync().AsTask().Wait()));
            return c;
        }

        /// <summary>
        /// Returns the hub's integer participant id. The join data is one Name entry, e.g. "Name of
        /// P-1", which later tests find again in the operator's views.
        /// </summary>
        private int Join(HubConnection participant, string uniqueId) =>
            participant.InvokeAsync<int>("JoinPollingSession", _joinKey,
                new List<GetPLJoinSessionDataVM> { new GetPLJoinSessionDataVM { ParticipantUniqueId = uniqueId, Key = "Name", Value = "Name of " + uniqueId } }).Result;

        private static Task<T> Expect<T>(Action<Action<T>> subscribe)
        {
            // RunContinuationsAsynchronously keeps the test's continuation off the thread that
            // raises the proxy's event.
            var tcs = new TaskCompletionSource<T>(TaskCreationOptions.RunContinuationsAsynchronously);
            // TrySetResult keeps only the first value; later raisings are ignored. The handler
            // stays subscribed for the rest of the test, so tests expecting a second raising call
            // Expect again.
            subscribe(v => tcs.TrySetResult(v));
            return tcs.Task;
        }

        private static T Wait<T>(Task<T> task, int seconds = 30)
        {
            // Fails the test with this message if the task does not finish within the timeout, 30
            // seconds unless given.
            Assert.True(task.Wait(TimeSpan.FromSeconds(seconds)), "The hub did not answer in time.");
            return task.Result;
        }

        private sealed class Disposer : IDisposable
        {
            /// <summary>
            /// Lets any cleanup action be queued in _open alongside real disposables.
            /// </summary>
            private readonly Action _dispose;
            public Disposer(Action dispose) { _dispose = dispose; }
            public void Dispose() => _dispose();
        }

        [Fact]
        public void ActivatingASessionStartsItOnTheHub()
        {
            var proxy = Connect(_server);
            Assert.Equal(HubConnectionState.Connected, proxy.HubState);
            var activated = Expect<bool>(h => proxy.OnActivatePollingSessionComplete += () => h(true));
            var started = Expect<bool>(h => proxy.OnStartSlideshow += () => h(true));
            // A service reading the same appConfig.xml asks the hub directly, so the session check
            // does not go through the proxy.
            var service = new PollingHubService { AppConfigXMLFilePath = proxy.AppConfigXMLFilePath };
            // Checked before activation so the later true comes from this test's calls.
            Assert.False(service.IsSessionRunning(_joinKey));

            proxy.ActivatePollingSession(Credential, "0");
            proxy.InitializeSlideshow(Credential, "17", 42, true);

            Wait(activated);
            Wait(started);
            // The proxy takes the access key from the hub's activation reply.
            Assert.Equal(_joinKey, proxy.PollingViewModel.AccessKey);
            Assert.True(service.IsSessionRunning(_joinKey));
        }

        [Fact]
        public void ParticipantJoinsAndVotesAndTheOperatorSeesIt()
        {
            var proxy = StartSession();
            // Only the last argument, the join data, is passed on; its first entry must be the
            // participant just joined.
            var joined = Expect<List<GetPLJoinSessionDataVM>>(h => proxy.NewParticipantJoined += (id, data, finished, joinData) => h(joinData));
            var pollStarted = Expect<MelreTor.ViewModels.PollingHub.SlideVoteViewModel>(h => proxy.OnPollStart += h);
            var vote = Expect<Tuple<string, int>>(h => proxy.SaveVoteEvent += (key, ans, at) => h(Tuple.Create(key, ans)));
            var count = Expect<Tuple<int, bool>>(h => proxy.OnUpdateResponseCount += (n, overrideTotal) => h(Tuple.Create(n, overrideTotal)));

            var participant = Participant(_server);
            var participantId = Join(participant, "P-1");
            Assert.Equal("P-1", Wait(joined)[0].ParticipantUniqueId);
            // OpenPolling is what raises OnPollStart. SubmitResponse is sent only after that.
            proxy.SetSlideShowState(Session.SlideShowStateEnumeration.OpenPolling, true, null, "");
            Wait(pollStarted);
            // Answer 2 from participant P-1, sent with the hub's participant id.
            participant.InvokeAsync("SubmitResponse", _joinKey, participantId, 2).Wait();

            // SaveVoteEvent reports the unique id P-1, not the integer id, together with the
            // answer.
            Assert.Equal(Tuple.Create("P-1", 2), Wait(vote));
            // One response so far; the second value, false, is the flag the handler names
            // overrideTotal.
            Assert.Equal(Tuple.Create(1, false), Wait(count));
            var service = new PollingHubService { AppConfigXMLFilePath = proxy.AppConfigXMLFilePath };
            // Responses are keyed by unique id, each holding a list of answers: here the single
            // answer 2.
            Assert.Equal(new List<int> { 2 }, service.GetCurrentSlideResponses(_joinKey)["P-1"]);
            // This call takes the integer id as a string; the "message" entry must contain the
            // join data's name.
            Assert.Contains("Name of P-1", service.GetPLJoinedParticipantInfo(participantId.ToString(), _joinKey)["message"].ToString());
        }

        [Fact]
        public void NextAndPreviousSlideAreAnnounced()
        {
            var proxy = StartSession();
            // The event's delegate has a ref string parameter, so the lambda must spell out (ref
            // string url).
            var next = Expect<string>(h => proxy.OnNextSlide += (ref string url) => h(url));
            var prev = Expect<string>(h => proxy.OnPrevSlide += (ref string url) => h(url));

            proxy.SetSlideShowState(Session.SlideShowStateEnumeration.Play, true, null, "");
            Assert.EndsWith("/slides/1", Wait(next));
            // A new Expect is needed for the second Play because the task from the first already
            // holds /slides/1.
            var second = Expect<string>(h => proxy.OnNextSlide += (ref string url) => h(url));
            proxy.SetSlideShowState(Session.SlideShowStateEnumeration.Play, true, null, "");
            Assert.EndsWith("/slides/2", Wait(second));
            // Play with false steps back: from slide 2 to slide 1, which raises OnPrevSlide.
            proxy.SetSlideShowState(Session.SlideShowStateEnumeration.Play, false, null, "");
            Assert.EndsWith("/slides/1", Wait(prev));
        }

        /// <summary>The cloud API stand-in, told where the hub is.</summary>
        private HubServer CloudApi() => new HubServer("CloudApiServer", port => $"--urls http://127.0.0.1:{port} --test-hooks --hub {_server.Url}");

        /// <summary>A client of the cloud API signed in to a subscription whose join access key is the test's.</summary>
        private CloudVoteAPIClientLibrary.CloudVoteAPIClient SignIn(HubServer api, out Credential credential)
        {
            // The client below is built without settings, so the API address goes into
            // appConfig.xml in the test's base directory under MelreTorBaseURL beforehand.
            new ObjectSerializer().SerializeToFile(new SubscriptionSettingsGetViewModel { Settings = new List<SettingGetViewModel> {
                new SettingGetViewModel { Key = "MelreTorBaseURL", Value = api.Url } } }, AppDomain.CurrentDomain.BaseDirectory + "appConfig.xml");
            // Creates an account whose subscription's AccessKeyNew is this test's join key.
            // EnsureSuccessStatusCode fails the test on any non-2xx reply.
            using (var http = new System.Net.Http.HttpClient())
                http.PostAsync(api.Url + "test-hooks/account", new System.Net.Http.StringContent("{\"AccessKey\":\"hub@example.org\",\"Password\":\"pw\",\"Subscription\":" +
                    "{\"SubscriptionKey\":\"S\",\"ExpirationDate\":\"2030-01-31T00:00:00\",\"AccessKeyNew\":\"" + _joinKey + "\"}}", System.Text.Encoding.UTF8, "application/json")).Result.EnsureSuccessStatusCode();
            var client = new CloudVoteAPIClientLibrary.CloudVoteAPIClient();
            // Only the join access key from the sign-in is kept, so the credential matches the one
            // the hub session uses.
            credential = new Credential { JoinAccessKey = client.AuthenticateSessionAdminUsingAccessKey("hub@example.org", "pw").JoinAccessKey };
            return client;
        }

        /// <summary>
        /// A mobile polling start as the presenter makes it: the cloud API starts the polling of a
        /// template (the stand-in, told where the hub is, passes its slides on), the slideshow starts
        /// on the hub, the first slide is shown and polled; keypads open with that slide's answers.
        /// </summary>
        [Fact]
        public void PollStartCarriesTheSlidesAnswerCount()
        {
            using (var api = CloudApi())
            {
                var client = SignIn(api, out var credential);
                // Answer ordinals are 1-based: Slide(1, "A", "B", "C") gives ordinals 1, 2 and 3.
                Template.SlideViewModel Slide(int ordinal, params string[] answers) => new Template.SlideViewModel { SlideOrdinal = ordinal, Questions = new List<Template.QuestionViewModel> {
                    new Template.QuestionViewModel { Answers = answers.Select((a, i) => new Template.AnswerViewModel { AnswerOrdinal = i + 1, AnswerText = a }).ToList() } } };
                var template = new Template.TemplateUploadViewModel { TemplateName = "Deck", Slides = new List<Template.SlideViewModel> { Slide(1, "A", "B", "C"), Slide(2, "Yes", "No") } };
                var templateId = client.UploadTemplate(ref template);
                var accessKey = credential.JoinAccessKey;
                // The API starts polling this template; its PollingDataId is handed to the
                // slideshow below.
                var polling = client.StartPolling(ref templateId, ref accessKey);

                var proxy = Connect(_server);
                var started = Expect<bool>(h => proxy.OnStartSlideshow += () => h(true));
                var shown = Expect<string>(h => proxy.OnNextSlide += (ref string url) => h(url));
                var pollStarted = Expect<MelreTor.ViewModels.PollingHub.SlideVoteViewModel>(h => proxy.OnPollStart += h);
                var settings = client.GetTemplateSettings(templateId);
                // The template's settings supply the chart flag and are passed through as well.
                proxy.InitializeSlideshowForTownVote(credential, templateId.ToString(), polling.PollingDataId, settings.ShowChart, settings, null, false);
                Wait(started);
                // Play moves to the first slide, which must be shown before polling opens on it.
                proxy.SetSlideShowState(Session.SlideShowStateEnumeration.Play, true, null, credential.JoinAccessKey);
                Wait(shown);
                proxy.SetSlideShowState(Session.SlideShowStateEnumeration.OpenPolling, true, null, credential.JoinAccessKey);
                // Slide 1 has three answers, A, B and C, so keypads open with 3 options.
                Assert.Equal(3, Wait(pollStarted).AnswerOptions);
            }
        }

        /// <summary>
        /// An online TownVote poll as the presenter opens it: the session's empty template is polled,
        /// each topic is added as an ad hoc slide, then the hub is moved to it (Play) and polling
        /// opens. The cloud API stand-in tells the hub of the slide, and the hub the operator.
        /// </summary>
        [Fact]
        public void AdhocTownVoteSlideIsAnnouncedAndPolledWithItsAnswerCount()
        {
            using (var api = CloudApi())
            {
                var client = SignIn(api, out var credential);
                // An empty template: every slide of this poll is added ad hoc below.
                var template = new Template.TemplateUploadViewModel { TemplateName = "Question", Slides = new List<Template.SlideViewModel>() };
                var templateId = client.UploadTemplate(ref template);
                var accessKey = credential.JoinAccessKey;
                var polling = client.StartPolling(ref templateId, ref accessKey);
                var proxy = Connect(_server);
                var started = Expect<bool>(h => proxy.OnStartSlideshow += () => h(true));
                proxy.InitializeSlideshowForTownVote(credential, templateId.ToString(), polling.PollingDataId, true, client.GetSubscriptionTemplateSettings(), null, false);
                Wait(started);

                // Two topics, with 3 and 2 answers. Each round has its own Expect tasks, because
                // earlier ones stay completed with the first topic's values.
                foreach (var answers in new[] { new[] { "For", "Against", "Abstain" }, new[] { "Yes", "No" } })
                {
                    var added = Expect<MelreTor.ViewModels.PollingHub.TemplateSlideViewModel>(h => proxy.AdhocSlideAddedEvent += h);
                    var pollStarted = Expect<MelreTor.ViewModels.PollingHub.SlideVoteViewModel>(h => proxy.OnPollStart += h);
                    // Adding the slide through the API makes the API tell the hub, which raises
                    // AdhocSlideAddedEvent on the proxy.
                    client.AdhocSlide(new Template.SlideViewModel { TemplateId = templateId, SlideType = "Question", Questions = new List<Template.QuestionViewModel> {
                        new Template.QuestionViewModel { Text = "Topic", Answers = answers.Select((a, i) => new Template.AnswerViewModel { AnswerOrdinal = i + 1, AnswerText = a }).ToList() } } });
                    // Play moves the hub onto the slide just added; only then does OpenPolling
                    // poll it.
                    proxy.SetSlideShowState(Session.SlideShowStateEnumeration.Play, true, null, credential.JoinAccessKey);
                    proxy.SetSlideShowState(Session.SlideShowStateEnumeration.OpenPolling, true, null, credential.JoinAccessKey);
                    // Both waits come after the calls; the events are not lost because Expect
                    // subscribed before them.
                    Assert.Equal(answers.Length, Wait(added).Questions.Single().Answers.Count);
                    Assert.Equal(answers.Length, Wait(pollStarted).AnswerOptions);
                }
            }
        }

        [Fact]
        public void ClosingPollingReportsResponsesPerAnswer()
        {
            var proxy = StartSession();
            var pollStarted = Expect<bool>(h => proxy.OnPollStart += v => h(true));
            var closed = Expect<Dictionary<int, int>>(h => proxy.OnClosePolling += h);
            var votes = 0;
            // The counter is raised with Interlocked because the two votes' events may arrive on
            // different threads. The task completes on the second vote.
            var bothVotes = Expect<bool>(h => proxy.SaveVoteEvent += (key, ans, at) => { if (System.Threading.Interlocked.Increment(ref votes) == 2) h(true); });
            var first = Participant(_server);
            var second = Participant(_server);
            var firstId = Join(first, "P-1");
            var secondId = Join(second, "P-2");

            proxy.SetSlideShowState(Session.SlideShowStateEnumeration.OpenPolling, true, null, "");
            Wait(pollStarted);
            first.InvokeAsync("SubmitResponse", _joinKey, firstId, 1).Wait();
            second.InvokeAsync("SubmitResponse", _joinKey, secondId, 1).Wait();
            Wait(bothVotes);
            // A keypad response from KP-9 for answer 2, sent through the proxy rather than a web
            // participant.
            proxy.SendClickerParticipantResponse(new ClickerParticipantResponseViewModel { AccessKey = _joinKey, ParticipantUniqueId = "KP-9", AnswerOrdinal = 2, Timestamp = DateTime.UtcNow });
            // Stopped closes polling. The dictionary adds 2 responses for answer 3 from outside
            // the hub.
            proxy.SetSlideShowState(Session.SlideShowStateEnumeration.Stopped, false, new Dictionary<int, double> { { 3, 2 } }, _joinKey);

            // Expected {1: 2, 2: 1, 3: 2}: two web votes for answer 1, the keypad's answer 2, and
            // the 2 passed for answer 3.
            Assert.Equal(new Dictionary<int, int> { { 1, 2 }, { 2, 1 }, { 3, 2 } }, Wait(closed));
        }

        /// <summary>
        /// The hub stays away until the proxy's retries give up: OnDisconnected's handler reads the
        /// proxy as the presenter's does (Connected with _Retry, so it offers to reconnect); the
        /// operator's Reconnect finds it Disconnected, connects anew and starts the slideshow again,
        /// which the hub takes as the one it runs.
        /// </summary>
        [Fact]
        public void LostHubIsOfferedForReconnectAndTheSlideshowGoesOn()
        {
            // A hub of its own, since this test stops it; the fixture's hub serves the other
            // tests.
            using (var server = new HubServer())
            {
                var proxy = Connect(server);
                var started = Expect<bool>(h => proxy.OnStartSlideshow += () => h(true));
                proxy.InitializeSlideshow(Credential, "17", 42, true);
                Wait(started);
                var next = Expect<string>(h => proxy.OnNextSlide += (ref string url) => h(url));
                proxy.SetSlideShowState(Session.SlideShowStateEnumeration.Play, true, null, "");
                Assert.EndsWith("/slides/1", Wait(next));
                // Records HubState and _Retry at the moment OnDisconnected is raised, as the
                // presenter's handler would see them.
                var lost = Expect<Tuple<HubConnectionState, bool>>(h => proxy.OnDisconnected += () => h(Tuple.Create(proxy.HubState, proxy._Retry)));

                server.Stop();
                // Up to 180 seconds, because the proxy first runs through its retries. At that
                // moment the state still reads Connected, with _Retry on.
                Assert.Equal(Tuple.Create(HubConnectionState.Connected, true), Wait(lost, 180));
                // By the time the handler has run, the connection reads Disconnected.
                Assert.Equal(HubConnectionState.Disconnected, proxy.HubState);

                // Same port as before, so the appConfig.xml written by Connect still points at it.
                server.Start();
                proxy.InitializeHubConnection();
                Assert.Equal(HubConnectionState.Connected, proxy.HubState);
                var restarted = Expect<bool>(h => proxy.OnStartSlideshow += () => h(true));
                proxy.InitializeSlideshow(Credential, "17", 42, true);
                Wait(restarted);
                var again = Expect<string>(h => proxy.OnNextSlide += (ref string url) => h(url));
                proxy.SetSlideShowState(Session.SlideShowStateEnumeration.Play, true, null, "");
                // The restarted slideshow begins again at slide 1.
                Assert.EndsWith("/slides/1", Wait(again));
            }
        }

        /// <summary>
        /// What the presenter builds the operator panel's rows from: an inactive participant's row
        /// (polling id and unique id from its data, blocked by unique id) and a latecomer's row,
        /// whose hash the hub names again when it is approved.
        /// </summary>
        [Fact]
        public void OperatorPanelRowsComeFromTheSessionsParticipants()
        {
            var proxy = StartSession();
            var joined = Expect<int>(h => proxy.NewParticipantJoined += (id, data, finished, joinData) => h(id));
            var left = Expect<int>(h => proxy.ParticipantLeft += h);
            var leaving = Participant(_server);
            var leavingId = Join(leaving, "P-1");
            Wait(joined);
            // Stopping the connection is how a participant leaves. ParticipantLeft gives the same
            // integer id Join returned.
            leaving.StopAsync().Wait();
            Assert.Equal(leavingId, Wait(left));

            var inactive = Expect<Dictionary<int, List<GetPLJoinSessionDataVM>>>(h => proxy.AddInactiveParticipant += h);
            var blocked = Expect<List<string>>(h => proxy.BlockedParticipantsFetched += h);
            // P-1 is blocked by unique id before the session state is requested, so the fetched
            // blocked list includes it.
            proxy.UpdateBlockedParticipants(new List<string> { "P-1" }, _joinKey);
            proxy.GetSessionState(_joinKey);
            // Inactive participants are keyed by polling participant id, with exactly one
            // join-data row for P-1.
            var row = Assert.Single(Wait(inactive)[leavingId]);
            Assert.Equal(Tuple.Create(leavingId, "P-1", "Name of P-1"), Tuple.Create(row.PollingParticipantId, row.ParticipantUniqueId, row.Value));
            Assert.Contains(row.ParticipantUniqueId, Wait(blocked));

            var request = Expect<ValidateParticipantViewModel>(h => proxy.LateParticipantApprovalRequest += h);
            var pollStarted = Expect<bool>(h => proxy.OnPollStart += v => h(true));
            // With polling open, a new join arrives as LateParticipantApprovalRequest; the earlier
            // join in this test came through NewParticipantJoined.
            proxy.SetSlideShowState(Session.SlideShowStateEnumeration.OpenPolling, true, null, "");
            Wait(pollStarted);
            Join(Participant(_server), "P-2");
            var late = Wait(request);
            Assert.Equal("Name of P-2", Assert.Single(late.ParticipantData).Value);
            var approved = Expect<string>(h => proxy.NewLatecomerApproved += h);
            var errors = new List<string>();
            // Collects every error the proxy reports. The second approval below must add none.
            proxy.OnException += errors.Add;
            proxy.ApproveParticipant(late);
            Assert.Equal(late.HashString, Wait(approved));
            // The panel's ApproveLatecomer approves it once more.
            var header = Expect<SessionHeader>(h => proxy.OnPollingSessionHeaderChanged += h);
            proxy.ApproveParticipant(late);
            proxy.GetSlideShowState(Credential);
            Wait(header);
            Assert.Empty(errors);
        }

        [Fact]
        public void LostConnectionIsRetriedAndRestored()
        {
            using (var server = new HubServer())
            {
                var proxy = Connect(server);
                // RetryAttemptCount carries the attempt number; the first one after the hub stops
                // is 1.
                var retrying = Expect<int>(h => proxy.RetryAttemptCount += h);
                var reconnected = Expect<bool>(h => proxy.OnReconnected += () => h(true));

                server.Stop();
                Assert.Equal(1, Wait(retrying));
                server.Start();
                Wait(reconnected);
                Assert.Equal(HubConnectionState.Connected, proxy.HubState);

                var disconnected = Expect<bool>(h => proxy.OnDisconnected += () => h(true));
                // With _Retry off, stopping the hub ends in OnDisconnected and Disconnected
                // instead of retries.
                proxy._Retry = false;
                server.Stop();
                Wait(disconnected);
                Assert.Equal(HubConnectionState.Disconnected, proxy.HubState);
            }
        }
    }
}
