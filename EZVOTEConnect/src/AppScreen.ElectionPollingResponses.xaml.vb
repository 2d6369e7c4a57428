' Sets up the local side of a single-question poll for the application window and saves voting
' responses in the background. PollSingleInitiatedEvent_ElectionPolling prepares the question,
' voting rules, blocked groups, grid type and anonymity on whichever election control is active
' (the projector voting grid or the main one). It then wires event handlers so the controls call
' back into this window when polling opens, closes or changes. Responses go through one background
' worker: callers queue the latest full list, the worker saves only the newest pending snapshot,
' and flush or discard waits for it to go idle. A shared lock, a version counter and interlocked
' flags coordinate callers with that worker.
Imports System.Threading
Imports System.Windows.Forms
Imports CloudVoteAPIViewModels.DTOModels
Imports ElectionAppControlLibrary
Imports ElectionAppControlLibrary.ElectionAppUserControl
Imports ElectionAppControlLibrary.ElectionAppEnums
Imports ElectionAppControlLibrary.Models
Imports LoggingLibrary
Imports Microsoft.Win32
Imports PollModels
Imports PollServiceLibrary
Imports SubscriptionModels
Imports System.Windows

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Window


#Region "Settings Variables"


#End Region


    ''' <summary>
    ''' Prepares a non-hybrid poll for the question at questionIndex and leaves it in preload state.
    ''' Hybrid sessions get only the shared status and grid setup and are then handed to
    ''' InitiateHybridElectionPolling. Any exception is logged through HandleException, so a failure
    ''' partway leaves whatever state was already set.
    ''' </summary>
    Private Sub PollSingleInitiatedEvent_ElectionPolling(questionIndex As Integer, SessionVotingRule As ElectionAppControlLibrary.VotingRule, AnonymousPoll As Boolean, NoGridLayout As List(Of String))
        Try
            Dim IsXFirstSelected = False
            ' Summary visibility and polling state are reset before anything else, so the previous
            ' question's summary or end state does not carry into this setup.
            SetPollingSummaryVisibilty(IsXFirstSelected)
            Dim isSummaryDisplayed = False
            Dim CanEndPolling = True
            Dim PollingSessionStarted = False
            SetPollingState(isSummaryDisplayed, CanEndPolling, PollingSessionStarted)
            Dim SessionPollingQuestion = MyElectionMainAppUserControl.QuestionViewModel.QuestionList(questionIndex)
            UpdateTopicsThirdAnswerSettings(SessionPollingQuestion.Enable3rdAnswerOption, SessionPollingQuestion.Count3rdAnswerVote)
            Dim Questionstatus = GetEnumDescription(SessionPollingQuestion.Status)
            UpdatePollingStatusText(Questionstatus)
            'to show empty page on the projector screen - status.status would be already preload when preloading poling session.
            If IsWebProjectorAllowed Then
                OperatorPollHubProxy.ShowHoldingSlide(False)
            End If
            SetCurrentGrid(SessionPollingQuestion)
            ' Hybrid sessions take only the steps above; everything after this point is skipped
            ' for them.
            If MyElectionMainAppUserControl.QuestionViewModel.HybridSession Then
                InitiateHybridElectionPolling(questionIndex, SessionVotingRule, AnonymousPoll, NoGridLayout)
                Exit Sub
            End If


            'to close prev voteGrid window if it's showing on projector screen
            VotingGrid?.Close()

            ' Records whether the projector view was enabled when this poll was prepared.
            IsLastPollingSessionOnProjectorScreen = IsProjectorViewEnabled

            Dim FilteredParticipantList As List(Of PollModels.GridParticipant) = ElectionParticipantListViewModel.GetParticipantList()
            ' Outside a pre-vote the motion and second names are cleared on the question itself,
            ' so the SetPreVoteDetails fallback further down passes empty names.
            If SessionPollingQuestion.IsPreVote = False Then
                SessionPollingQuestion.motionPerson = ""
                SessionPollingQuestion.secondPerson = ""
            End If
            MyActiveElectionAppUserControl.CurrentMultiVoteSettings = SessionPollingQuestion.MultiVoteSettings
            MyActiveElectionAppUserControl.ShowSidebar = False
            MyActiveElectionAppUserControl.SetGridSettings(SessionPollingQuestion.GridSettings())

            ' The question's overwrite setting always wins and is written into the caller's
            ' session rule object. When the question follows the session rule, its own rule is
            ' replaced by a clone of the session rule. Rule is then set back to SessionRule
            ' because the clone carries whatever Rule value the session rule has.
            SessionVotingRule.VoteOverwrite = SessionPollingQuestion.VotingRule.VoteOverwrite
            If (SessionPollingQuestion.VotingRule.Rule = ElectionAppUserControl.VotingRuleEnum.SessionRule) Then
                SessionPollingQuestion.VotingRule = SessionVotingRule.Clone()
                SessionPollingQuestion.VotingRule.Rule = ElectionAppUserControl.VotingRuleEnum.SessionRule
            End If
            ' Every control below receives the same pair of clones, so changes those controls make
            ' do not reach SessionVotingRule or the question's rule. The live objects are passed
            ' only at the end of the method.
            Dim tempSessionRule = SessionVotingRule.Clone()
            Dim tempTopicRule = SessionPollingQuestion.VotingRule.Clone()
            OperatorPanelViewModel?.MyActiveElectionAppUserControl.SetVotingRules(tempSessionRule, tempTopicRule)
            OperatorPanel.ElectionAppUserControl.SetVotingRules(tempSessionRule, tempTopicRule)
            VotingGrid.VotingGridElectionAppUserControl.SetVotingRules(tempSessionRule, tempTopicRule)
            MyElectionAppUserControl.SetVotingRules(tempSessionRule, tempTopicRule)
            MyActiveElectionAppUserControl.SetVotingRules(tempSessionRule, tempTopicRule)
            Dim BlockedList As List(Of String)
            Dim AllowedList As List(Of String)
            ' Online sessions filter by the question's online groups and category field; offline
            ' sessions use the offline groups with an empty field.
            If ElectionParticipantListViewModel.OnlineSession Then
                BlockedList = ElectionParticipantListViewModel.GetBlockedList(SessionPollingQuestion.OnlineBlockedGroups, SessionPollingQuestion.OnlineCategoryField)
                AllowedList = ElectionParticipantListViewModel.GetAllowedGroups(SessionPollingQuestion.OnlineBlockedGroups, SessionPollingQuestion.OnlineCategoryField)
            Else
                BlockedList = ElectionParticipantListViewModel.GetBlockedList(SessionPollingQuestion.BlockedGroups, "")
                AllowedList = ElectionParticipantListViewModel.GetAllowedGroups(SessionPollingQuestion.BlockedGroups, "")
            End If

            ' In projector mode the voting grid's control becomes the active control, so every
            ' later step that targets MyActiveElectionAppUserControl configures the projector
            ' grid.
            If IsProjectorViewEnabled Then
                MyActiveElectionAppUserControl = VotingGrid.VotingGridElectionAppUserControl
                VotingGrid.Visibility = Visibility.Visible
                VotingGrid.VotingGridElectionAppUserControl.IsProjectorScreen = True
                VotingGrid.VotingGridElectionAppUserControl.SetupTitleBarVisibility()
                VotingGrid.VotingGridElectionAppUserControl.ForcedHideParticipantResponse = False
                ' Each handler is removed before it is added. RemoveHandler of a delegate that is
                ' not attached does nothing, so repeated polls end with one subscription rather
                ' than one per call.
                RemoveHandler VotingGrid.VotingGridElectionAppUserControl.PollingOpened, AddressOf MyElectionMainAppUserControl.QuestionViewModel.SetQuestionPollingInProgress
                AddHandler VotingGrid.VotingGridElectionAppUserControl.PollingOpened, AddressOf MyElectionMainAppUserControl.QuestionViewModel.SetQuestionPollingInProgress
                RemoveHandler VotingGrid.VotingGridElectionAppUserControl.ProjectorScreenBaseDetectionComplete, AddressOf ShowOpenPollingPopUp
                AddHandler VotingGrid.VotingGridElectionAppUserControl.ProjectorScreenBaseDetectionComplete, AddressOf ShowOpenPollingPopUp

                RemoveHandler MyElectionMainAppUserControl.OpenVote, AddressOf OpenVoteinProjectorScreen
                AddHandler MyElectionMainAppUserControl.OpenVote, AddressOf OpenVoteinProjectorScreen

                RemoveHandler MyElectionMainAppUserControl.ResetVotingQuestion, AddressOf MyElectionMainAppUserControl.QuestionViewModel.ResetVotingQuestion
                AddHandler MyElectionMainAppUserControl.ResetVotingQuestion, AddressOf MyElectionMainAppUserControl.QuestionViewModel.ResetVotingQuestion

                RemoveHandler MyElectionMainAppUserControl.ClearResponses, AddressOf VotingGrid.VotingGridElectionAppUserControl.ResetCurrentPollingSession
                AddHandler MyElectionMainAppUserControl.ClearResponses, AddressOf VotingGrid.VotingGridElectionAppUserControl.ResetCurrentPollingSession

                RemoveHandler MyElectionAppUserControl.VotingGridSettingsUpdated, AddressOf ApplyVotingGridSettingToVotingGridScreen
                AddHandler MyElectionAppUserControl.VotingGridSettingsUpdated, AddressOf ApplyVotingGridSettingToVotingGridScreen

                RemoveHandler MyElectionMainAppUserControl.QuestionViewModel.PollStopEvent, AddressOf StopPolling
                AddHandler MyElectionMainAppUserControl.QuestionViewModel.PollStopEvent, AddressOf StopPolling

                RemoveHandler MyElectionMainAppUserControl.QuestionViewModel.PollPauseEvent, AddressOf PausePolling
                AddHandler MyElectionMainAppUserControl.QuestionViewModel.PollPauseEvent, AddressOf PausePolling

                RemoveHandler VotingGrid.VotingGridElectionAppUserControl.UpdateParticipantCountsEvent, AddressOf UpdateParticipantCounts_Handler
                AddHandler VotingGrid.VotingGridElectionAppUserControl.UpdateParticipantCountsEvent, AddressOf UpdateParticipantCounts_Handler

                RemoveHandler MyElectionMainAppUserControl.QuestionViewModel.PollResumeEvent, AddressOf ResumePolling
                AddHandler MyElectionMainAppUserControl.QuestionViewModel.PollResumeEvent, AddressOf ResumePolling

                ''resetting the layout settings to the initial grid layout after stopped on control grid
                ''Things changes while using Ez Vote should be off when setting up for linx support
                MyElectionAppUserControl.SetGridSettings(SessionPollingQuestion.GridSettings)
                MyElectionAppUserControl.NoGridLayout = SessionPollingQuestion.NoGridLayout

                MyElectionAppUserControl.CurrentMultiVoteSettings = SessionPollingQuestion.MultiVoteSettings
                ' IsNameExist is computed by the now-active projector control against the filtered
                ' participant list.
                MyElectionAppUserControl.IsNameExist = MyActiveElectionAppUserControl.IsParticipantExist(FilteredParticipantList)
            Else
                ' Without the projector, the main control is hidden and MyElectionAppUserControl
                ' shows its preload view. Its sidebar appears unless it is set not to show on
                ' start.
                Me.MyElectionMainAppUserControl.Visibility = Visibility.Collapsed
                MyElectionAppUserControl.SetupControlsVisibility()
                MyElectionAppUserControl.ShowOpenPollingView_Preload()
                MyElectionAppUserControl.ShowSidebar = Not MyElectionAppUserControl.DontShowSidebarOnStart
            End If
            ' Any participant still waiting to sync marks the active control as not synced.
            If ElectionParticipantListViewModel.participantsToSync.Count > 0 Then
                MyActiveElectionAppUserControl.isParticipantsSynced = False
            Else
                MyActiveElectionAppUserControl.isParticipantsSynced = True
            End If
            ElectionAppUserControl.BlockedGroupParticipants = BlockedList
            MyActiveElectionAppUserControl.AllowedGroups = AllowedList
            MyActiveElectionAppUserControl.BlockingEnabled = SessionPollingQuestion.BlockingEnabled
            RefreshParticipants(FilteredParticipantList, True)
            setCurrentQuestionGridHandler(SessionPollingQuestion.GridSettings.Rows, SessionPollingQuestion.GridSettings.Cols)
            MyElectionMainAppUserControl.ElectionParticipantListViewModel.SortOfflineParticipantsOnStart()

            ' The active control is left in preload mode and the vote is not opened here. In
            ' projector mode the OpenVote event reaches OpenVoteinProjectorScreen for that step.
            MyActiveElectionAppUserControl.SetPollType(ElectionAppUserControl.PollingType.Preload)
            Dim sideBarSettings = MyElectionAppUserControl.GetVotingGridSidebarSettings()
            ' Vote data managers are taken from MyElectionAppUserControl even when the projector
            ' control is active.
            Dim SingleVoteDataManager As PollDataStore.InMenoryDataManagement.SingleVoteDataManager = MyElectionAppUserControl.getSingleVoteManager()
            Dim MultiVoteDataManager As PollDataStore.InMenoryDataManagement.MultiVoteDataManager = MyElectionAppUserControl.getMultiVoteManager()
            SetDataManagers(SingleVoteDataManager, MultiVoteDataManager)
            MyActiveElectionAppUserControl.ApplyVotingGridSidebarSettings(sideBarSettings)
            MyActiveElectionAppUserControl.SessionName = MyElectionMainAppUserControl.TownVoteSessionName
            'Set Answers
            Dim ClassicVoteSettings = MyElectionMainAppUserControl.GetAnswerOptionSettings()
            MyActiveElectionAppUserControl.SetCustomAnswerText(ClassicVoteSettings)
            ' Answer grids take the question's answers. Otherwise online sessions are grouped by
            ' the question's online grouping field, skipped when that field is empty. This check
            ' comes before the ParticipantGroupsGrid test, so an online session never uses the
            ' fixed Offline_Grouping field.
            If SessionPollingQuestion.VotingGridType = VotingGridTypeEnum.AnswersGrid Then
                MyActiveElectionAppUserControl.SetAnswers(SessionPollingQuestion.Answers, True)
                MyActiveElectionAppUserControl.ApplyAnswerGridSettings()
            ElseIf MyActiveElectionAppUserControl.OnlineSession Then
                GroupingField = SessionPollingQuestion.OnlineParticipantGridGroupingField
                If Not String.IsNullOrEmpty(GroupingField) Then
                    Dim ParticipantGroups = ElectionParticipantListViewModel.GetParticipantGroupOnlineViewModels(GroupingField)
                    MyActiveElectionAppUserControl.SetGroups(ParticipantGroups)
                End If
            ElseIf SessionPollingQuestion.VotingGridType = VotingGridTypeEnum.ParticipantGroupsGrid Then

                GroupingField = "Offline_Grouping"
                Dim ParticipantGroups = ElectionParticipantListViewModel.GetParticipantGroupOflineViewModels(GroupingField)
                MyActiveElectionAppUserControl.SetGroups(ParticipantGroups)
            End If
            If SessionPollingQuestion.VotingGridType = VotingGridTypeEnum.NoGrid Then
                MyActiveElectionAppUserControl.ApplyNoGridSettings(NoGridLayout)
            End If
            ' An anonymous poll turns any grid other than the answers grid into a no-grid view and
            ' hides names on both controls. For example, a ParticipantsGrid question polled
            ' anonymously shows no participant names.
            If AnonymousPoll Then
                If SessionPollingQuestion.VotingGridType <> VotingGridTypeEnum.AnswersGrid Then
                    'Don't change to empty grid if its pre-set answers
                    MyActiveElectionAppUserControl.CurrentGridType = VotingGridTypeEnum.NoGrid
                    MyActiveElectionAppUserControl.ApplyNoGridSettings(NoGridLayout)
                End If
                MyActiveElectionAppUserControl.SetGridNamesDisplayMode(False)
                OperatorPanel.IsAnonymousSession = True
                MyElectionAppUserControl.SetGridNamesDisplayMode(False)

            Else
                MyActiveElectionAppUserControl.IsAnonymous = False
                OperatorPanel.IsAnonymousSession = False
            End If

            'Remove handlers first to prevent multiple subscriptions
            RemoveHandler MyActiveElectionAppUserControl.StartPreloadQuestionPolling, AddressOf StartPreloadQuestionPolling_Handler
            AddHandler MyActiveElectionAppUserControl.StartPreloadQuestionPolling, AddressOf StartPreloadQuestionPolling_Handler
            RemoveHandler MyActiveElectionAppUserControl.ElectionAppControlClosed, AddressOf ElectionAppControlClosed_Handler
            AddHandler MyActiveElectionAppUserControl.ElectionAppControlClosed, AddressOf ElectionAppControlClosed_Handler
            RemoveHandler MyActiveElectionAppUserControl.PollingOpened, AddressOf SetQuestionPollingInProgress
            AddHandler MyActiveElectionAppUserControl.PollingOpened, AddressOf SetQuestionPollingInProgress
            RemoveHandler MyActiveElectionAppUserControl.SaveQuestionStateOnClosePoll, AddressOf SaveQuestionStateOnClosePoll
            AddHandler MyActiveElectionAppUserControl.SaveQuestionStateOnClosePoll, AddressOf SaveQuestionStateOnClosePoll
            'you cannot remove handlers with lambda non if you ever did addhandler before then do not addhandler in initialize
            RemoveHandler MyActiveElectionAppUserControl.VotesCountUpdated, AddressOf OperatorPanelViewModel.SetVotesCount
            AddHandler MyActiveElectionAppUserControl.VotesCountUpdated, AddressOf OperatorPanelViewModel.SetVotesCount
            RemoveHandler MyActiveElectionAppUserControl.ResponseMonitoringEvent, AddressOf OperatorPanelViewModel.ResponseBoxDataMonitoring
            AddHandler MyActiveElectionAppUserControl.ResponseMonitoringEvent, AddressOf OperatorPanelViewModel.ResponseBoxDataMonitoring
            RemoveHandler MyActiveElectionAppUserControl.UpdateTipsCount, AddressOf TipsCountUpdated
            AddHandler MyActiveElectionAppUserControl.UpdateTipsCount, AddressOf TipsCountUpdated
            OperatorPanel.IsOnlineSpeakerQueue = False
            OperatorPanel.ShowCloseConfirmation = MyElectionMainAppUserControl.ShowOperatorPanelOnPoll
            InitializeElectionPolling()
            MyActiveElectionAppUserControl.SaveParticipantsForReports()
            MyActiveElectionAppUserControl.SetPollQuestionText(SessionPollingQuestion.Title)
            ' Passes True only when the status text read at the top of the method is exactly "In
            ' Progress".
            UpdateOperatorPanelViewBeforePollingStart(Questionstatus = "In Progress")

            MyElectionAppUserControl.tipCount = MyElectionMainAppUserControl.TipCount
            Dim mainSidebarSettings = MyElectionMainAppUserControl.GetMainSidebarSettings()
            MyElectionAppUserControl.ShowTips = mainSidebarSettings.ShowTips
            ' An open pre-vote view for this same question supplies its current motion, second and
            ' notes; otherwise the values stored on the question are used.
            If CurrentPreVoteVM IsNot Nothing AndAlso CurrentPreVoteVM.index = questionIndex Then
                MyActiveElectionAppUserControl.SetPreVoteDetails(CurrentPreVoteVM.MotionSelectedItem, CurrentPreVoteVM.SecondSelectedItem, CurrentPreVoteVM.Notes)

            Else
                MyActiveElectionAppUserControl.SetPreVoteDetails(SessionPollingQuestion.motionPerson, SessionPollingQuestion.secondPerson, SessionPollingQuestion.notes)
            End If

            If SessionPollingQuestion.VotingGridType = VotingGridTypeEnum.ParticipantsGrid OrElse SessionPollingQuestion.VotingGridType = VotingGridTypeEnum.NoGrid Then
                MyActiveElectionAppUserControl.SetParticipantListBoxSourceForParticipantGrid()
                OperatorPanel.ElectionAppUserControl.SetParticipantListBoxSourceForParticipantGrid()
            End If
            UpdateNoGridFont()
            ' Ends by giving the active control the live rule objects rather than the clones
            ' handed out above.
            MyActiveElectionAppUserControl.SetVotingRules(SessionVotingRule, SessionPollingQuestion.VotingRule)
        Catch ex As Exception
            HandleException(ex, "PollSingleInitiatedEvent_ElectionPolling()")
        End Try
    End Sub
    ''' <summary>
    ''' Assigns the same two rule instances to every control returned by
    ''' GetAllElectionAppUserControls, so all of them hold shared references. A later change to
    ''' either rule object is seen by every control. Unlike the clones used in
    ''' PollSingleInitiatedEvent_ElectionPolling, nothing is copied here.
    ''' </summary>
    Sub SetCurrentTopicVotingRule(ByVal SessionVotingRule As ElectionAppControlLibrary.VotingRule, ByVal TopicVotingRule As ElectionAppControlLibrary.VotingRule)
        Try

            Dim AllElectionAppUserControls = GetAllElectionAppUserControls()
            For Each appCtrl In AllElectionAppUserControls
                appCtrl._SessionVotingRule = SessionVotingRule
                appCtrl.CurrentTopicVotingRule = TopicVotingRule
            Next
        Catch ex As Exception
            HandleException(ex, "SetCurrentTopicVotingRule")
        End Try
    End Sub
    ''' <summary>
    ''' Counts down the remaining tips each time the active control raises UpdateTipsCount. A
    ''' positive count drops by one. At zero it drops to -1 and tips are hidden, and a negative
    ''' count is left unchanged. For example, 1 becomes 0 with tips still shown, and the next call
    ''' gives -1 with ShowTips False. The result is written to both controls and reapplied through
    ''' the sidebar settings and MainSideBarSettingsChangedHandler.
    ''' </summary>
    Private Sub TipsCountUpdated()
        Dim TipCount = MyElectionMainAppUserControl.GetMainSidebarSettings()
        If TipCount.TipsCount > 0 Then
            TipCount.TipsCount -= 1
        ElseIf TipCount.TipsCount = 0 Then
            TipCount.TipsCount -= 1
            TipCount.ShowTips = False
            MyElectionAppUserControl.ShowTips = TipCount.ShowTips
        End If
        MyElectionMainAppUserControl.TipCount = TipCount.TipsCount
        MyElectionAppUserControl.tipCount = TipCount.TipsCount
        MyElectionMainAppUserControl.ApplyMainSidebarSettings(TipCount)
        MainSideBarSettingsChangedHandler(TipCount)
    End Sub

    ''' <summary>
    ''' Saves responses locally through the background queue, so the caller does not wait for the
    ''' write.
    ''' </summary>
    Private Sub RecordResponsesLocally(responses As List(Of PollModels.Response))
        QueuePollingResponsesSave(responses)
    End Sub

    ''' <summary>
    ''' Each call replaces any snapshot not yet saved, so only the newest list is written. For
    ''' example, three calls before the worker wakes produce one save of the third list, with the
    ''' version three higher than before. A Nothing list is ignored.
    ''' </summary>
    Private Sub QueuePollingResponsesSave(responses As List(Of PollModels.Response))
        Try
            If responses Is Nothing Then
                Exit Sub
            End If

            ' Copies the list so later changes by the caller do not alter what the worker saves;
            ' the Response objects themselves are shared, not copied.
            Dim responsesSnapshot = New List(Of PollModels.Response)(responses)
            SyncLock _PollingResponsesPersistenceLock
                ' The version rises on every queue call; a discard records it so that snapshots
                ' queued before the discard can be dropped.
                _PollingResponsesSaveVersion += 1
                _PendingPollingResponsesSnapshot = responsesSnapshot
            End SyncLock

            ' The worker is started on the first queue call and then signalled to wake.
            StartPollingResponsesSaveWorker()
            SignalPollingResponsesSaveWorker()
        Catch ex As Exception
            HandleException(ex, "QueuePollingResponsesSave")
        End Try
    End Sub

    Private Sub StartPollingResponsesSaveWorker()
        Try
            ' CompareExchange moves the started flag from 0 to 1 atomically, so only the caller
            ' that wins that change launches a worker.
            If Interlocked.CompareExchange(_PollingResponsesSaveWorkerStarted, 1, 0) = 0 Then
                Task.Run(Sub() ProcessPollingResponsesSaveQueue())
            End If
        Catch ex As Exception
            HandleException(ex, "StartPollingResponsesSaveWorker")
        End Try
    End Sub

    Private Sub SignalPollingResponsesSaveWorker()
        Try
            ' Only the call that moves the signaled flag from 0 to 1 releases the semaphore, so
            ' many queue calls while the worker is busy add at most one pending wake-up. The
            ' worker clears the flag right after waking, so a later call signals again. A
            ' SemaphoreFullException means a wake-up is already pending and is ignored.
            If Interlocked.Exchange(_PollingResponsesSaveSignaled, 1) = 0 Then
                _PollingResponsesSaveSignal.Release()
            End If
        Catch ex As SemaphoreFullException
        Catch ex As Exception
            HandleException(ex, "SignalPollingResponsesSaveWorker")
        End Try
    End Sub

    ''' <summary>
    ''' Worker loop: sleeps on the semaphore, then drains pending snapshots until none is left, and
    ''' repeats until the stopping flag reads 1. An exception in one pass is logged and the worker
    ''' goes back to waiting instead of ending. A snapshot it had already taken when the exception
    ''' came is not requeued.
    ''' </summary>
    Private Sub ProcessPollingResponsesSaveQueue()
        Do
            Try
                _PollingResponsesSaveSignal.Wait()
                ' Clearing the flag after waking, not before, lets a queue call that arrives
                ' during the drain release the semaphore again, so its snapshot is picked up on
                ' the next pass.
                Interlocked.Exchange(_PollingResponsesSaveSignaled, 0)

                ' CompareExchange with 0 and 0 is used as an atomic read of the stopping flag.
                If Interlocked.CompareExchange(_PollingResponsesSaveWorkerStopping, 0, 0) = 1 Then
                    Exit Do
                End If

                Do
                    Dim responsesToPersist As List(Of PollModels.Response) = Nothing
                    Dim snapshotVersion As Long = 0
                    Dim perfTimer = Stopwatch.StartNew()

                    ' In-progress is set before the pending slot is emptied, so a flush that finds
                    ' no pending snapshot still sees the save as running. There is no moment when
                    ' both look idle while data is in hand.
                    Interlocked.Exchange(_PollingResponsesSaveInProgress, 1)
                    Try
                        SyncLock _PollingResponsesPersistenceLock
                            If _PendingPollingResponsesSnapshot Is Nothing Then
                                ' Exit Do leaves only the inner drain loop; the Finally still
                                ' clears the in-progress flag.
                                Exit Do
                            End If

                            responsesToPersist = _PendingPollingResponsesSnapshot
                            snapshotVersion = _PollingResponsesSaveVersion
                            _PendingPollingResponsesSnapshot = Nothing
                        End SyncLock

                        ' A snapshot whose version is at or below the discard version was queued
                        ' before a discard and is dropped. For example, if queue calls reached
                        ' version 7 and a discard recorded 7, a snapshot read as version 7 is
                        ' skipped and version 8 is saved. Continue Do jumps to the loop condition,
                        ' skipping the log line.
                        If responsesToPersist Is Nothing OrElse snapshotVersion <= Interlocked.Read(_PollingResponsesDiscardVersion) Then
                            Continue Do
                        End If

                        _ElectionAppStateManager.SavePollingResponses(responsesToPersist)
                    Finally
                        Interlocked.Exchange(_PollingResponsesSaveInProgress, 0)
                    End Try

                    perfTimer.Stop()
                    _LogerTest.LogInformation("PollingResponsesSaveWorker", $"Saved: {responsesToPersist.Count}, Version: {snapshotVersion}, DurationMs: {perfTimer.ElapsedMilliseconds}")
                Loop While Interlocked.CompareExchange(_PollingResponsesSaveWorkerStopping, 0, 0) = 0
            Catch ex As Exception
                ' Clears in-progress for failures outside the inner Try as well, so a flush does
                ' not wait out its full timeout.
                Interlocked.Exchange(_PollingResponsesSaveInProgress, 0)
                HandleException(ex, "ProcessPollingResponsesSaveQueue")
            End Try
        Loop While Interlocked.CompareExchange(_PollingResponsesSaveWorkerStopping, 0, 0) = 0
    End Sub

    ''' <summary>
    ''' Waits for the worker to go idle, either after pushing out the pending responses or, with
    ''' discardPending, after dropping them. It checks and then sleeps 25 ms on the calling thread
    ''' until no snapshot is pending and no save runs, or until PollingResponsesSaveFlushTimeoutMs
    ''' has passed.
    ''' </summary>
    Private Sub FlushPollingResponsesSaveQueue(discardPending As Boolean)
        Try
            If discardPending Then
                SyncLock _PollingResponsesPersistenceLock
                    ' The pending snapshot is dropped and the current version recorded under the
                    ' same lock used for queueing. Any snapshot the worker already took with that
                    ' version or lower is then skipped at its version check.
                    _PendingPollingResponsesSnapshot = Nothing
                    Interlocked.Exchange(_PollingResponsesDiscardVersion, _PollingResponsesSaveVersion)
                End SyncLock
            Else
                ' Without discard, the worker is started if needed and woken, so the pending
                ' snapshot is saved during the wait below.
                StartPollingResponsesSaveWorker()
                SignalPollingResponsesSaveWorker()
            End If

            Dim perfTimer = Stopwatch.StartNew()
            Do
                Dim pendingExists As Boolean
                SyncLock _PollingResponsesPersistenceLock
                    pendingExists = _PendingPollingResponsesSnapshot IsNot Nothing
                End SyncLock

                If Not pendingExists AndAlso Interlocked.CompareExchange(_PollingResponsesSaveInProgress, 0, 0) = 0 Then
                    Exit Do
                End If

                Thread.Sleep(25)
            Loop While perfTimer.ElapsedMilliseconds < PollingResponsesSaveFlushTimeoutMs

            ' Only a save still running at timeout is logged; a snapshot still pending at that
            ' point is not reported.
            If Interlocked.CompareExchange(_PollingResponsesSaveInProgress, 0, 0) <> 0 Then
                _LogerTest.LogInformation("FlushPollingResponsesSaveQueue", $"Timed out. DiscardPending={discardPending}, DurationMs={perfTimer.ElapsedMilliseconds}")
            End If
        Catch ex As Exception
            HandleException(ex, "FlushPollingResponsesSaveQueue")
        End Try
    End Sub

    ''' <summary>
    ''' The queue is flushed with discard first so that, within the flush timeout, no save is
    ''' running when the stored responses are discarded.
    ''' </summary>
    Private Sub DiscardLocallyRecordedResponses()
        FlushPollingResponsesSaveQueue(True)
        _ElectionAppStateManager.DiscardPollingResponses()
    End Sub

#Region "Handlers for SetupPollingControl"


    ''' <summary>
    ''' Handles the main control's OpenVote event in projector mode. It leaves review mode, switches
    ''' to polling and rebinds the vote data managers from MyElectionAppUserControl. It then opens
    ''' the vote on the active control, which the projector setup set to the voting grid's control,
    ''' and marks the operator panel as in progress.
    ''' </summary>
    Private Sub OpenVoteinProjectorScreen(IsAdhoc As Boolean, title As String)
        MyElectionAppUserControl.IsReviewing = False
        MyElectionAppUserControl.SetPollingMode()
        Dim SingleVoteDataManager As PollDataStore.InMenoryDataManagement.SingleVoteDataManager = MyElectionAppUserControl.getSingleVoteManager()
        Dim MultiVoteDataManager As PollDataStore.InMenoryDataManagement.MultiVoteDataManager = MyElectionAppUserControl.getMultiVoteManager()
        SetDataManagers(SingleVoteDataManager, MultiVoteDataManager)
        MyActiveElectionAppUserControl.OpenVote(IsAdhoc, title)
        OperatorPanelViewModel.SetPollingStatus(ElectionAppEnums.VotingStatus.InProgress)
    End Sub
    ''' <summary>
    ''' Marks the current question in progress and blocks the question list, then saves a copy of
    ''' the list so the stored state matches the new status.
    ''' </summary>
    Private Sub SetQuestionPollingInProgress()
        MyElectionMainAppUserControl.QuestionViewModel.SetQuestionPollingInProgress()
        MyElectionMainAppUserControl.QuestionViewModel.BlockQuestions()
        _ElectionAppStateManager.SaveQuestionsState(MyElectionMainAppUserControl.QuestionViewModel.QuestionList.ToList())
    End Sub
    ''' <summary>
    ''' Saves a copy of the current question list when the active control raises
    ''' SaveQuestionStateOnClosePoll.
    ''' </summary>
    Private Sub SaveQuestionStateOnClosePoll()
        _ElectionAppStateManager.SaveQuestionsState(MyElectionMainAppUserControl.QuestionViewModel.QuestionList.ToList())
    End Sub

    ''' <summary>
    ''' Toggles high contrast on the main voting control, then copies its multi-vote and sidebar
    ''' settings to the operator panel's control. The answers grid page is refreshed only when the
    ''' active control shows an answers grid.
    ''' </summary>
    Private Sub ApplyGridSettingsToOperatorView()
        MyElectionAppUserControl.ToggleToHighContrast()
        Dim sideBarSettings = MyElectionAppUserControl.GetVotingGridSidebarSettings()
        OperatorPanel.ElectionAppUserControl.CurrentMultiVoteSettings = MyElectionAppUserControl.CurrentMultiVoteSettings
        OperatorPanel.ElectionAppUserControl.ApplyVotingGridSidebarSettings(sideBarSettings)
        If MyActiveElectionAppUserControl.CurrentGridType = VotingGridTypeEnum.AnswersGrid Then
            OperatorPanel.ElectionAppUserControl.UpdateParticipantGridPage()
        End If
    End Sub
#End Region
End Class
End Namespace
