' Drives ad hoc election polling and trivia polling for the main window, moving state between the
' main question control, the active voting control, an optional projector voting grid and the
' operator panel. Ad hoc setup subscribes handlers, resets participants and blocking, sets voting
' rules, takes either the projector or the local display path, and then mirrors everything into
' the operator panel through the summary and grid update methods. The poll-start and poll-closed
' handlers share _SessionState: start marks a poll in progress and saves settings, and close
' records the result, sets the has-polled flags and clears the in-progress mark. Trivia setup
' shows its view, initializes the game control and its timer, and later confirms base detection.
Imports System.Windows
Imports ElectionAppControlLibrary

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Window

    ''' <summary>
    ''' Session state shared by the start and close handlers. Start sets IsAnonymous, Type and
    ''' IsPollingProgress = True; close sets HasPolled and PolledSessionType once and resets
    ''' IsPollingProgress. Both hand it to SetSessionState and UpdateCurrentSessionState after
    ''' changing it.
    ''' </summary>
    Private _SessionState As ElectionAppControlLibrary.PollingSessionState




#Region "Election Adhoc Polling"

#Region "Start Polling"

    ''' <summary>
    ''' Returns from the voting control to the main control. Preview flags on both controls are
    ''' cleared only when a topic preview was active, so a normal close leaves IsPreviewGridShown
    ''' alone. The question list is then reopened.
    ''' </summary>
    Private Sub ElectionAppControlClosed_Handler()
        Try
            MyElectionMainAppUserControl.Visibility = Visibility.Visible
            MyElectionAppUserControl.Visibility = Visibility.Hidden
            If MyElectionMainAppUserControl.IsPreviewingTopic Then
                MyElectionMainAppUserControl.IsPreviewingTopic = False
                MyElectionAppUserControl.IsPreviewGridShown = False
            End If
            MyElectionMainAppUserControl.OpenQuestionList()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Prepares the active voting control for an ad hoc poll, then pushes the result into the
    ''' operator panel. Order matters: the grid type is set before participants are refreshed and
    ''' before grid settings are read by type, and the operator panel is synced last, after the
    ''' projector or local branch has finished configuring the controls.
    ''' </summary>
    Private Sub InitlizeElectionAdhocPolling(ByVal SessionVotingRule As VotingRule)
        Try
            ' The participant list is read before any control state changes and is passed to
            ' RefreshParticipants below.
            Dim CurrentParticipantGridItems = ElectionParticipantListViewModel.GetParticipantList
            ' Records whether this poll runs on the projector, so later code can tell where the
            ' last polling session was shown.
            IsLastPollingSessionOnProjectorScreen = IsProjectorViewEnabled
            ' Fixed secondary rule: a 51% custom pass threshold that counts non-voters. It is
            ' passed together with the session rule to SetVotingRules.
            Dim SecondaryVotingRule As VotingRule = New VotingRule With {
                .DefinedPassPercentag = 51,
                .IgnoreNonVoters = False,
                .Rule = ElectionAppUserControl.VotingRuleEnum.Custom
            }

            ' Each subscription is removed before it is added, so calling this setup once per poll
            ' leaves one handler per event. Without the removal, each new poll would add another
            ' copy, and every raised event would run the handler several times.
            RemoveHandler MyActiveElectionAppUserControl.ElectionAppControlClosed, AddressOf ElectionAppControlClosed_Handler
            AddHandler MyActiveElectionAppUserControl.ElectionAppControlClosed, AddressOf ElectionAppControlClosed_Handler
            RemoveHandler MyActiveElectionAppUserControl.VotesCountUpdated, AddressOf OperatorPanelViewModel.SetVotesCount
            AddHandler MyActiveElectionAppUserControl.VotesCountUpdated, AddressOf OperatorPanelViewModel.SetVotesCount

            RemoveHandler MyActiveElectionAppUserControl.ResponseMonitoringEvent, AddressOf OperatorPanelViewModel.ResponseBoxDataMonitoring
            AddHandler MyActiveElectionAppUserControl.ResponseMonitoringEvent, AddressOf OperatorPanelViewModel.ResponseBoxDataMonitoring

            ' Set before RefreshParticipants and before GetLastGridSettings, which reads
            ' CurrentGridType to choose the stored Participants-grid settings.
            MyActiveElectionAppUserControl.CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid
            RefreshParticipants(CurrentParticipantGridItems, True)
            MyActiveElectionAppUserControl.SetPollType(ElectionAppUserControl.PollingType.Adhoc)
            ' Clears blocked participants on the shared type-level list, clears allowed groups and
            ' turns off blocking, so nothing left from a previous poll carries into this ad hoc
            ' poll.
            ElectionAppUserControl.BlockedParticipants.Clear()
            MyActiveElectionAppUserControl.AllowedGroups.Clear()
            MyActiveElectionAppUserControl.BlockingEnabled = False

            InitializeElectionPolling()

            MyElectionMainAppUserControl.ActiveAdhocPolling()

            MyActiveElectionAppUserControl.SetCustomAnswerText(MyElectionMainAppUserControl.GetAnswerOptionSettings())

            MyActiveElectionAppUserControl.SetVotingRules(SessionVotingRule, SecondaryVotingRule)
            ' A new MultiVoteSettings instance replaces any multi-vote configuration left from an
            ' earlier poll.
            MyActiveElectionAppUserControl.CurrentMultiVoteSettings = New MultiVoteSettings
            MyActiveElectionAppUserControl.SetGridSettings(MyElectionMainAppUserControl.GetLastGridSettings(MyActiveElectionAppUserControl.CurrentGridType))
            MyActiveElectionAppUserControl.IsReviewing = False
            MyActiveElectionAppUserControl.SessionName = MyElectionMainAppUserControl.TownVoteSessionName

            ' Projector path: hooks the projector grid's base-detection event and the question
            ' view model's stop, pause and resume events, then configures the projector grid with
            ' the local sidebar and answer text. Local path: closes the projector grid, shows the
            ' sidebar unless it is set not to show on start, and hides the main control so the
            ' voting control is shown instead.
            If IsProjectorViewEnabled Then
                RemoveHandler Me.VotingGrid.VotingGridElectionAppUserControl.ProjectorScreenBaseDetectionComplete, AddressOf ShowOpenPollingPopUp
                AddHandler Me.VotingGrid.VotingGridElectionAppUserControl.ProjectorScreenBaseDetectionComplete, AddressOf ShowOpenPollingPopUp
                RemoveHandler MyElectionMainAppUserControl.QuestionViewModel.PollStopEvent, AddressOf StopPolling
                AddHandler MyElectionMainAppUserControl.QuestionViewModel.PollStopEvent, AddressOf StopPolling
                RemoveHandler MyElectionMainAppUserControl.QuestionViewModel.PollPauseEvent, AddressOf PausePolling
                AddHandler MyElectionMainAppUserControl.QuestionViewModel.PollPauseEvent, AddressOf PausePolling
                RemoveHandler MyElectionMainAppUserControl.QuestionViewModel.PollResumeEvent, AddressOf ResumePolling
                AddHandler MyElectionMainAppUserControl.QuestionViewModel.PollResumeEvent, AddressOf ResumePolling
                RemoveHandler MyElectionMainAppUserControl.OpenVote, AddressOf OpenVoteinProjectorScreen
                AddHandler MyElectionMainAppUserControl.OpenVote, AddressOf OpenVoteinProjectorScreen

                Me.VotingGrid.VotingGridElectionAppUserControl.IsProjectorScreen = True
                Dim voteGridSideBarSettings = MyElectionAppUserControl.GetVotingGridSidebarSettings()
                Me.VotingGrid.VotingGridElectionAppUserControl.ApplyVotingGridSidebarSettings(voteGridSideBarSettings)
                Me.VotingGrid.VotingGridElectionAppUserControl.SetupTitleBarVisibility()
                Me.VotingGrid.VotingGridElectionAppUserControl.ForcedHideParticipantResponse = False
                ' ActiveAdhocPolling is called a second time here, after the projector grid has
                ' been configured.
                MyElectionMainAppUserControl.ActiveAdhocPolling()
                Me.VotingGrid.VotingGridElectionAppUserControl.SetCustomAnswerText(MyElectionMainAppUserControl.GetAnswerOptionSettings())
            Else
                Me.VotingGrid.Close()
                MyElectionAppUserControl.ShowSidebar = Not MyElectionAppUserControl.DontShowSidebarOnStart
                MyElectionMainAppUserControl.Visibility = Visibility.Hidden
                MyElectionAppUserControl.SetupControlsVisibility()

            End If
            ' Runs after either branch with the default isInProgress = False. Unless a session is
            ' being resumed, the operator panel therefore starts out showing NotYetPolled.
            UpdateOperatorPanelViewBeforePollingStart()
            Me.Focus()

        Catch ex As Exception
            HandleException(ex, "InitlizeElectionAdhocPolling()")
        End Try

    End Sub

    ''' <summary>
    ''' Pause is shown on the operator panel as Stopped. The null-conditional skips the grid call
    ''' when no projector grid exists.
    ''' </summary>
    Private Sub PausePolling()
        OperatorPanelViewModel.SetPollingStatus(ElectionAppEnums.VotingStatus.Stopped)
        VotingGrid?.VotingGridElectionAppUserControl.OnPausePolling()

    End Sub

    ''' <summary>
    ''' Resume sets the status back to InProgress and tells the projector grid, if one exists, to
    ''' continue.
    ''' </summary>
    Private Sub ResumePolling()
        OperatorPanelViewModel.SetPollingStatus(ElectionAppEnums.VotingStatus.InProgress)
        VotingGrid?.VotingGridElectionAppUserControl.OnResumePolling()

    End Sub

    ''' <summary>
    ''' Triggered from the question view model's stop event on the projector path. It returns to the
    ''' question list, clears IsPolling, closes the poll on the projector grid and applies the same
    ''' SetPollingState(True, False, False) that the poll-closed handler uses.
    ''' </summary>
    Private Sub StopPolling()
        MyElectionMainAppUserControl.OpenQuestionList()
        MyElectionMainAppUserControl.QuestionViewModel.IsPolling = False
        VotingGrid?.VotingGridElectionAppUserControl.ClosePoll()
        SetPollingState(True, False, False)
    End Sub

    ''' <summary>
    ''' Raised when projector base detection completes. The open-polling prompt appears only if the
    ''' projector grid is not already polling and no session resume is running, so a resume
    ''' continues without asking.
    ''' </summary>
    Private Sub ShowOpenPollingPopUp(ByVal isAdHoc As Boolean)
        If Me.VotingGrid.VotingGridElectionAppUserControl.IsPolling = False AndAlso ResumeSessionActionState <> DorravoCloudVoteEnums.ResumeSessionActionState.Resuming Then
            MyElectionMainAppUserControl.ShowOpenPollingPopUp(isAdHoc)
            MyElectionMainAppUserControl.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Event entry point for an ad hoc poll request; it passes the session's voting rule on to the
    ''' setup routine.
    ''' </summary>
    Private Sub AdhocPollingInitiatedEvent_Handler(ByVal SessionVotingRule As VotingRule)
        Try
            InitlizeElectionAdhocPolling(SessionVotingRule)
        Catch ex As Exception
            HandleException(ex, "AdhocPollingInitiatedEvent_Handler()")
        End Try
    End Sub

    ''' <summary>
    ''' Runs when a preloaded question starts polling. It sets the session type and anonymity, marks
    ''' polling in progress, persists the settings and state, and then updates the operator panel
    ''' sources.
    ''' </summary>
    Private Sub StartPreloadQuestionPolling_Handler(IsOnlineSession As Boolean, IsAnonymousSession As Boolean)

        Try
            ' Pre-vote questions skip this SetPollingState call; every other question gets
            ' SetPollingState(False, False, True).
            If Not ElectionAppControlLibrary.QuestionViewModel.currentQuestion.IsPreVote Then
                SetPollingState(False, False, True)
            End If
            _SessionState.IsAnonymous = IsAnonymousSession
            ' Type is first Online or Offline from the flag, and Hybrid then overrides it.
            ' Example: IsOnlineSession = False with HybridSession = True gives Hybrid, while
            ' IsOnlineSession = True with HybridSession = False stays Online.
            If IsOnlineSession Then
                _SessionState.Type = SessionTypeEnum.Online
            Else
                _SessionState.Type = SessionTypeEnum.Offline
            End If
            If MyElectionMainAppUserControl.QuestionViewModel IsNot Nothing AndAlso MyElectionMainAppUserControl.QuestionViewModel.HybridSession Then
                _SessionState.Type = SessionTypeEnum.Hybrid
            End If

            ' A snapshot of all settings groups is collected so SaveState persists them together
            ' with the in-progress state.
            Dim mainsidebarSettings = MyElectionMainAppUserControl.GetMainSidebarSettings()
            Dim voteGridSideBarSettings = MyElectionAppUserControl.GetVotingGridSidebarSettings()
            Dim restoreSessionSettings = MyElectionMainAppUserControl.GetRestoreSessionSettings()
            Dim topicTypeGridSettings = MyElectionMainAppUserControl.GetTopicTypeGridSettings()
            Dim answerOptionSettings = MyElectionMainAppUserControl.GetAnswerOptionSettings()

            ' Set before SetSessionState and UpdateCurrentSessionState so the stored state shows
            ' an active poll. The poll-closed handler sets it back to False.
            _SessionState.IsPollingProgress = True
            SetSessionState(_SessionState)
            UpdateCurrentSessionState(_SessionState)
            _ElectionAppStateManager.SaveState(mainsidebarSettings, voteGridSideBarSettings, restoreSessionSettings, topicTypeGridSettings, answerOptionSettings)
            OperatorPanelViewModel.UpdateOperatorPanelViewOnPollingStart()
            ' Previous responses are recorded before the operator panel source is rebuilt from the
            ' current display participants.
            MyActiveElectionAppUserControl.RecordPreviousPollingResponses()
            ReSetOPanelSource(MyActiveElectionAppUserControl.DisplayParticipants)
            ' Only without a projector and with the answers grid does the operator panel rebuild
            ' its participant-answer source, using its own DisplayParticipants.
            If Not IsProjectorViewEnabled AndAlso MyActiveElectionAppUserControl.CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Then

                OperatorPanelViewModel.MyActiveElectionAppUserControl.ResetParticipantAnswerOPSource(OperatorPanel.ElectionAppUserControl.DisplayParticipants)

            End If
            UpdatePollingStatusText("In Progress")

        Catch ex As Exception
            HandleException(ex, "StartPreloadQuestionPolling_Handler()")
        End Try

    End Sub

    ''' <summary>
    ''' Syncs the operator panel before polling: summary first, then grid configuration, then the
    ''' stay-on-top setting. The panel is resized and shown only when ShowOperatorPanelOnPoll is
    ''' set.
    ''' </summary>
    Private Sub UpdateOperatorPanelViewBeforePollingStart(Optional isInProgress As Boolean = False)
        UpdatePollingSummaryView(isInProgress)

        UpdateVotingGridyView()
        Dim mainsidebarSettings = MyElectionMainAppUserControl.GetMainSidebarSettings()
        Dim stayonTop = mainsidebarSettings.StayOnTopForOperatorPanel
        OperatorPanel.SetWindowOnTop(stayonTop)

        If MyElectionMainAppUserControl.ShowOperatorPanelOnPoll Then
            MyElectionMainAppUserControl.ApplyTopicTypeGridSettings(_ElectionAppStateManager.GetTopicTypeGridSettings())
            ' The Participants-grid settings are read here, but they are used only in the
            ' answers-grid case below.
            Dim questionGridSettings As QuestionGridSettings = MyElectionMainAppUserControl?.GetLastGridSettings(ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid)

            ' The grid size source depends on the case. For the answers grid, the stored Rows ×
            ' Cols are used (4 rows and 5 cols give 20 participants per page). With a projector,
            ' the size is copied from the projector grid; otherwise it is copied from the local
            ' voting control. This test reads the local control's grid type, not the active
            ' control's.
            If MyElectionAppUserControl.CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Then

                OperatorPanel.ElectionAppUserControl.RowCount = questionGridSettings.Rows
                OperatorPanel.ElectionAppUserControl.ColumnCount = questionGridSettings.Cols
                OperatorPanel.ElectionAppUserControl.NumberOfParticipantsToDisplay = questionGridSettings.Rows * questionGridSettings.Cols
                OperatorPanel.Show()
            ElseIf IsProjectorViewEnabled Then
                OperatorPanel.ElectionAppUserControl.RowCount = VotingGrid.VotingGridElectionAppUserControl.RowCount
                OperatorPanel.ElectionAppUserControl.ColumnCount = VotingGrid.VotingGridElectionAppUserControl.ColumnCount
                OperatorPanel.ElectionAppUserControl.NumberOfParticipantsToDisplay = VotingGrid.VotingGridElectionAppUserControl.NumberOfParticipantsToDisplay
                OperatorPanel.Show()
            Else

                OperatorPanel.ElectionAppUserControl.RowCount = MyElectionAppUserControl.RowCount
                OperatorPanel.ElectionAppUserControl.ColumnCount = MyElectionAppUserControl.ColumnCount
                OperatorPanel.ElectionAppUserControl.NumberOfParticipantsToDisplay = MyElectionAppUserControl.NumberOfParticipantsToDisplay
                OperatorPanel.Show()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the operator panel for the answers grid: voter count, answer options and total
    ''' votes. Answer list references are shared with the operator panel and the local control only
    ''' while not reviewing, so a review keeps the references it already has.
    ''' </summary>
    Private Sub UpdatePollingSummaryViewForAnswerGrid()
        OperatorPanelViewModel.SetRegisteredVotersCount(MyActiveElectionAppUserControl.MyParticipants)

        OperatorPanelViewModel.SetAnswerGridOptions(MyActiveElectionAppUserControl.MyAnswersList)
        If Not MyActiveElectionAppUserControl.IsReviewing Then
            OperatorPanel.ElectionAppUserControl.SetAnswersReference(MyActiveElectionAppUserControl.MyAnswersList)
            MyElectionAppUserControl.SetAnswersReference(MyActiveElectionAppUserControl.MyAnswersList)
        End If

        OperatorPanelViewModel.PollingSummaryViewModel.TotalVotesReceived = MyActiveElectionAppUserControl.TotalVoteCount
        OperatorPanel.ElectionAppUserControl.TotalVoteCount = MyActiveElectionAppUserControl.TotalVoteCount
        MyElectionMainAppUserControl.ApplyTopicTypeGridSettings(_ElectionAppStateManager.GetTopicTypeGridSettings())
        Dim questionGridSettings As QuestionGridSettings = MyElectionMainAppUserControl?.GetLastGridSettings(ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid)

        ' Grid dimensions are changed only for the answers grid. Example: stored settings of 3
        ' rows and 4 cols show 12 participants per page.
        If MyElectionAppUserControl.CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Then

            OperatorPanel.ElectionAppUserControl.RowCount = questionGridSettings.Rows
            OperatorPanel.ElectionAppUserControl.ColumnCount = questionGridSettings.Cols
            OperatorPanel.ElectionAppUserControl.NumberOfParticipantsToDisplay = questionGridSettings.Rows * questionGridSettings.Cols
        End If


    End Sub

    ''' <summary>
    ''' Rebuilds the operator panel summary. The vote count is reset first, then voters,
    ''' participants, rule, result type and answer settings are applied. The response summaries are
    ''' recalculated only after these inputs are set, and the status is chosen last.
    ''' </summary>
    Private Sub UpdatePollingSummaryView(Optional isInProgress As Boolean = False)

        OperatorPanelViewModel.ResetVotesCount()
        OperatorPanelViewModel.SetRegisteredVotersCount(MyActiveElectionAppUserControl.MyParticipants)
        OperatorPanel.ElectionAppUserControl.SetParticipantsReference(MyActiveElectionAppUserControl.MyParticipants)
        OperatorPanelViewModel.SetVotingRule(MyElectionAppUserControl.VotingRule)
        OperatorPanelViewModel.SetResultType(MyElectionAppUserControl.ResultsTypeString)

        Dim answerOptionSettings As AnswerOptionSettings
        answerOptionSettings = MyElectionMainAppUserControl.GetAnswerOptionSettings()
        ' Stored answer settings are overridden with the active control's third-answer flags, so
        ' the operator panel follows the live poll, not the saved defaults.
        answerOptionSettings.Enable3rdAnswer = MyActiveElectionAppUserControl.Enable3rdAnswerOption
        answerOptionSettings.Count3rdAnswerVote = MyActiveElectionAppUserControl.Count3rdAnswerVote

        OperatorPanelViewModel.SetAnswerOptionsSettings(answerOptionSettings)
        OperatorPanelViewModel.SetVotingGridType(MyActiveElectionAppUserControl.CurrentGridType)

        If MyActiveElectionAppUserControl.CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid OrElse MyActiveElectionAppUserControl.CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Then
            OperatorPanelViewModel.SetAnswerGridOptions(MyActiveElectionAppUserControl.MyAnswersList)
        End If
        MyActiveElectionAppUserControl.CalculateResponseSummary()
        OperatorPanel.ElectionAppUserControl.CalculateResponseSummary()
        ' The status is InProgress when a session is being resumed or the caller passes
        ' isInProgress = True, and NotYetPolled otherwise. The default call from setup, when not
        ' resuming, gives NotYetPolled.
        If (ResumeSessionActionState = DorravoCloudVoteEnums.ResumeSessionActionState.Resuming OrElse isInProgress = True) Then
            OperatorPanelViewModel.SetPollingStatus(ElectionAppEnums.VotingStatus.InProgress)
            UpdatePollingStatusText("In Progress")
        Else
            OperatorPanelViewModel.SetPollingStatus(ElectionAppEnums.VotingStatus.NotYetPolled)

        End If

    End Sub

    ''' <summary>
    ''' Copies the active voting control's configuration into the operator panel control: data
    ''' managers, answer text, third-answer flags, groups, blocking, poll type, participants and
    ''' sidebar. It then sorts if sorting is on, clears old results and resets paging. The last step
    ''' applies what the grid type needs: answer references for the answers grid, or the groups
    ''' dictionary for the groups grid.
    ''' </summary>
    Private Sub UpdateVotingGridyView()
        Try
            SetDataManagers(MyElectionAppUserControl.getSingleVoteManager(), MyElectionAppUserControl.getMultiVoteManager())
            OperatorPanel.ElectionAppUserControl.SetupTitleBarVisibility()
            Dim answerOptionSettings As AnswerOptionSettings
            answerOptionSettings = MyElectionMainAppUserControl.GetAnswerOptionSettings()
            answerOptionSettings.Enable3rdAnswer = MyActiveElectionAppUserControl.Enable3rdAnswerOption
            answerOptionSettings.Count3rdAnswerVote = MyActiveElectionAppUserControl.Count3rdAnswerVote
            OperatorPanel.ElectionAppUserControl.SetCustomAnswerText(answerOptionSettings)
            OperatorPanel.ElectionAppUserControl.ForcedHideParticipantResponse = False
            OperatorPanel.ElectionAppUserControl.Enable3rdAnswerOption = MyActiveElectionAppUserControl.Enable3rdAnswerOption
            OperatorPanel.ElectionAppUserControl.Count3rdAnswerVote = MyActiveElectionAppUserControl.Count3rdAnswerVote
            OperatorPanel.ElectionAppUserControl.AllowedGroups = MyActiveElectionAppUserControl.AllowedGroups
            OperatorPanel.ElectionAppUserControl.BlockingEnabled = MyActiveElectionAppUserControl.BlockingEnabled
            OperatorPanel.ElectionAppUserControl.SetPollType(ElectionAppUserControl.PollingType.Adhoc)
            ' The participant reference here comes from the local voting control, while
            ' UpdatePollingSummaryView uses the active control's participants.
            OperatorPanel.ElectionAppUserControl.SetParticipantsReference(MyElectionAppUserControl.MyParticipants)

            Dim voteGridSideBarSettings = MyElectionAppUserControl.GetVotingGridSidebarSettings()
            OperatorPanel.ElectionAppUserControl.ApplyVotingGridSidebarSettings(voteGridSideBarSettings)
            OperatorPanelViewModel.MainScreenActiveGridType = MyActiveElectionAppUserControl.CurrentGridType
            ' With sorting on, hybrid or online sessions use the online sort for the current tab;
            ' all other sessions use the offline sort.
            If SortingEnabled Then
                If MyActiveElectionAppUserControl.IsHybrid OrElse MyActiveElectionAppUserControl.OnlineSession Then

                    SortOnlineParticipantGrid(IsOnlineTab)
                Else
                    SortOfflineParticipantGrid()
                End If
            End If
            OperatorPanel.ElectionAppUserControl.DisplayParticipantsListBox()
            OperatorPanel.ElectionAppUserControl.SetPollQuestionText(MyActiveElectionAppUserControl.VoteTitle)
            OperatorPanel.ElectionAppUserControl.ClearPolledResults()
            OperatorPanel.ElectionAppUserControl.ResetParticipantGridPageSettings()
            ' On the projector path, the active control takes the local control's row and column
            ' counts and then resets its paging to match.
            If IsProjectorViewEnabled Then
                MyActiveElectionAppUserControl.SetRows = MyElectionAppUserControl.SetRows
                MyActiveElectionAppUserControl.SetCols = MyElectionAppUserControl.SetCols
                MyActiveElectionAppUserControl.ResetParticipantGridPageSettings()
            End If
            If MyActiveElectionAppUserControl.CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Then

                OperatorPanel.ElectionAppUserControl.SetAnswersReference(MyActiveElectionAppUserControl.MyAnswersList)
                OperatorPanel.ElectionAppUserControl.SetParticipantListBoxSourceForParticipantGrid()


            ElseIf MyActiveElectionAppUserControl.CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantGroupsGrid Then
                ' The groups dictionary is applied to both the active control and the operator
                ' panel so they show the same groups.
                MyActiveElectionAppUserControl.SetGroups(MyActiveElectionAppUserControl.ParticipantGroupsDic)
                OperatorPanel.ElectionAppUserControl.SetGroups(MyActiveElectionAppUserControl.ParticipantGroupsDic)
            End If

        Catch ex As Exception
            HandleException(ex, "UpdateVotingGridyView")
        End Try

    End Sub

    ''' <summary>
    ''' Acts only on the projector and when no online speaker queue is active. The voting question's
    ''' IsReviewing follows AutoPreview. Turning AutoPreview off hides the projector grid behind the
    ''' holding screen; turning it on does not show the grid again here.
    ''' </summary>
    Private Sub UpdateAutoPreviewEvent_Handler()
        If IsProjectorViewEnabled And Not MyElectionMainAppUserControl.IsOnlineSpeakerQueue Then
            If MyElectionMainAppUserControl.QuestionViewModel.VotingQuestion IsNot Nothing Then
                MyElectionMainAppUserControl.QuestionViewModel.VotingQuestion.IsReviewing = AutoPreview
            End If

            If AutoPreview = False Then
                VotingGrid.VotingGridElectionAppUserControl.Visibility = Visibility.Hidden
                VotingGrid.HoldingScreen.Visibility = Visibility.Visible
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finishes a question poll. It enables least-vote-getter removal on all controls, resets the
    ''' polling flags, saves the question state, records the pass or fail result, persists the
    ''' question list, resets the current question, updates _SessionState, runs memory cleanup and
    ''' sets the review ordinal. Any exception is passed to HandleException.
    ''' </summary>
    Private Sub ElectionQuestionPollingClosed_Handler(questionState As QuestionState, winner As String)
        Try
            For Each usercontrol In GetAllElectionAppUserControls()
                usercontrol.AllowLeastVoteGetterRemoval = True
            Next
            SetPollingState(True, False, False)
            ElectionParticipantListViewModel.IsPreviewOn = False
            MyElectionMainAppUserControl.QuestionViewModel.IsPolling = False

            MyElectionMainAppUserControl.QuestionViewModel.SaveQuestionState(questionState)

            OperatorPanelViewModel.DisplayDelayedResults()

            ' A result counts as polled when at least one vote arrived or the question is a
            ' re-vote. Example: 0 votes and no re-vote records the result with the flag False and
            ' shows NotYetPolled; 5 votes shows Passed or Failed based on IsPollPassed.
            If MyActiveElectionAppUserControl.TotalVoteCount > 0 OrElse MyElectionMainAppUserControl.QuestionViewModel.IsReVoting Then
                MyElectionMainAppUserControl.QuestionViewModel.SetPollingResult(MyActiveElectionAppUserControl.IsPollPassed, winner, True, MyActiveElectionAppUserControl.Enable3rdAnswerOption, MyActiveElectionAppUserControl.Count3rdAnswerVote)
                If MyActiveElectionAppUserControl.IsPollPassed Then
                    OperatorPanelViewModel.SetPollingStatus(ElectionAppEnums.VotingStatus.Passed)
                    OperatorPanel.ElectionAppUserControl.UpdateVotingStatusText(True)
                    MyActiveElectionAppUserControl.UpdateVotingStatusText(True)
                Else
                    OperatorPanelViewModel.SetPollingStatus(ElectionAppEnums.VotingStatus.Failed)
                    OperatorPanel.ElectionAppUserControl.UpdateVotingStatusText(False)
                    MyActiveElectionAppUserControl.UpdateVotingStatusText(False)
                End If
            Else
                MyElectionMainAppUserControl.QuestionViewModel.SetPollingResult(MyActiveElectionAppUserControl.IsPollPassed, winner, False, MyActiveElectionAppUserControl.Enable3rdAnswerOption, MyActiveElectionAppUserControl.Count3rdAnswerVote)
                OperatorPanelViewModel.SetPollingStatus(ElectionAppEnums.VotingStatus.NotYetPolled)
            End If
            OperatorPanel.ElectionAppUserControl.updatePollingStatusIndicator(False, False)
            ' The whole question list is saved after the result is recorded, so the saved data
            ' includes this question's outcome.
            _ElectionAppStateManager.SaveQuestionsState(MyElectionMainAppUserControl.QuestionViewModel.QuestionList.ToList)
            If IsWebProjectorAllowed Then
                OperatorPollHubProxy.UpdateResultStatus(questionState.StatusText)
            End If
            MyElectionMainAppUserControl.QuestionViewModel.ResetCurrentQuestion()

            ' HasPolled is set once, on the first close that has votes, and PolledSessionType
            ' keeps the session type from that moment. Example: a first poll with 0 votes changes
            ' nothing; a later Online poll with 3 votes sets HasPolled and Online, and later
            ' closes leave both unchanged.
            If Not _SessionState.HasPolled AndAlso questionState.TotalVoteCount > 0 Then
                _SessionState.HasPolled = True
                _SessionState.PolledSessionType = _SessionState.Type
            End If
            _SessionState.IsPollingProgress = False
            SetSessionState(_SessionState)
            UpdateCurrentSessionState(_SessionState)
            RunVotingMemoryCleanup(VotingMemoryCleanupTrigger.AutoQuestionClosed, questionState.PollSlideOrdinal, False)
            SetReviewOrdinal(questionState.PollSlideOrdinal)
            OperatorPanel.ElectionAppUserControl.IsPreloadResultShown = True
        Catch ex As Exception
            HandleException(ex, "ElectionQuestionPollingClosed_Handler")
        End Try
    End Sub

    ''' <summary>
    ''' Continues election setup once base detection is done. The long-operation popup is hidden
    ''' unless a session resume is running, the reconnect setting is copied from the presenter view
    ''' model, and the setup view is hidden. Pre-vote polling opens only when base initialization
    ''' was started for a pre-vote.
    ''' </summary>
    Private Sub ContinueWithElectionPollingInitialization()
        Try
            If ResumeSessionActionState <> DorravoCloudVoteEnums.ResumeSessionActionState.Resuming Then
                HideLongOperationPopup()
            End If

            MyActiveElectionAppUserControl.AllowReconnect = _PresenterViewModelObj.AllowReconnect
            MyElectionMainAppUserControl.AutoDetectBase_Completed()
            ElectionOperatorSetupView.Visibility = Visibility.Hidden
            If baseInitializingForPreVote Then
                OpenPreVotePolling()
            End If
        Catch ex As Exception
            HandleException(ex, "ContinueWithElectionPollingInitialization()")
        End Try

    End Sub

    ''' <summary>
    ''' Auto-save applies only when it is turned on and the voting control reports a session that
    ''' can be saved.
    ''' </summary>
    Private Function IsElectionAutoSaveSessionAllowed() As Boolean
        Return MyElectionMainAppUserControl.IsAutoSaveEnabled AndAlso MyElectionAppUserControl.IsSessionExistToSave
    End Function


#End Region ' Region "Start Polling"


#End Region 'Region "Election Adhoc Polling"

#Region "Trivia Polling"

    ''' <summary>
    ''' Shows the trivia operator view before initializing the trivia control.
    ''' </summary>
    Private Sub InitializeTriviaGame()
        Try
            TriviaOperatorView.Visibility = Visibility.Visible
            InitializeTriviaPolling()
        Catch ex As Exception
            HandleException(ex, "InitializeTriviaGame()")
        End Try
    End Sub

    Private Sub InitializeTriviaPolling()
        Try
            ' The game control gets the application info and computer objects first; its timer is
            ' initialized only after that call succeeds.
            MyTriviaGameAppUserControl.Initialize_app(My.Application.Info, My.Computer)
            MyTriviaGameAppUserControl.InitializeTimer()
        Catch ex As Exception
            HandleException(ex, "InitializeTriviaPolling()")
        End Try
    End Sub

    ''' <summary>
    ''' After the trivia control confirms base detection, the long-operation popup is hidden without
    ''' the resume check that the election path uses.
    ''' </summary>
    Private Sub ContinueWithTriviaPollingInitialization()
        Try
            MyTriviaGameAppUserControl.ConfirmBaseHasBeenDetected()
            HideLongOperationPopup()
        Catch ex As Exception
            HandleException(ex, "ContinueWithTriviaPollingInitialization()")
        End Try
    End Sub

#End Region ' Region "Trivia Polling"

End Class
End Namespace
