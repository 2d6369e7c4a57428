' Runs the question lifecycle for a poll slide: it saves voting rules and committed responses to
' the local poll service, clears hardware responses after a close, and captures or restores
' closed-poll results as QuestionState snapshots for review. Snapshot capture and restore are
' split by grid type: the answers grid uses one pair of methods, and the participant and group
' grids use the other. The restore methods set _IsApplyingReviewQuestionState while they load
' fields, so RefreshPollState returns early until the whole snapshot is in place. Most steps read
' the shared _ActivePollSlideOrdinal, CurrentTopicVotingRule and _SessionVotingRule.
Imports PollModels
Imports PollModels.VotingRule
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports CloudVoteAPIViewModels
Imports System.Runtime.CompilerServices
Imports System.Diagnostics.Tracing
Imports HardwarePollingManager
Imports PollDataStore
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.Collections.ObjectModel

Partial Public Class ElectionAppUserControl
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Builds a multi-line block with the title, counts, status, rule, motion and second, notes and
    ''' anonymity, then writes it through LogInformation. The ordinal comes in as a parameter, so
    ''' the caller decides which slide is labelled. Exceptions go back to the caller.
    ''' </summary>
    Private Sub LogPollingStatus(PollSlideOrdinal As Integer)
        Try
            Dim logContents = String.Empty
            logContents &= "Polling " & PollingStatusText & Environment.NewLine
            logContents &= "Polling Ordinal : " & PollSlideOrdinal & Environment.NewLine
            logContents &= "Topic Title : " & Me.VoteTitle & Environment.NewLine
            logContents &= "Total Participants : " & Me.TotalNumberOfParticipants & Environment.NewLine
            logContents &= "Votes Received : " & Me.TotalVoteCount & Environment.NewLine
            logContents &= "Status : " & Me.StatusText & Environment.NewLine
            logContents &= "Voting Rule : " & Me.VotingRule & Environment.NewLine
            logContents &= "Ignore Non-Voter : " & GetIgnoreNonVoters() & Environment.NewLine
            logContents &= "Motion Person : " & motion & ", Second Person : " & Second & Environment.NewLine
            logContents &= "Notes : " & notes & Environment.NewLine
            logContents &= "IsAnonymous mode : " & IsAnonymous & Environment.NewLine
            LogInformation("LogPollingEndStatus()", logContents)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Leaves resume mode by clearing the flag, the previous responses and the history. The event
    ''' is raised last, so handlers see the cleared state.
    ''' </summary>
    Private Sub ResetResumeSessionValues()
        Me.ResumeSession = False
        _PreviousPollingResponses = Nothing
        Me.ResponseHistory.Clear()
        RaiseEvent ResponseMonitoringResetEvent()
    End Sub
    ''' <summary>
    ''' Builds the rule from the current UI selections and the topic's custom sub-rule flag, then
    ''' stores it at ordinal 0. SavePollVotingRule stores the same rule at the active slide ordinal
    ''' instead.
    ''' </summary>
    Private Sub SaveActivePollVotingRule()
        Dim VotingRule As PollModels.VotingRule = New PollModels.VotingRule()
        VotingRule.IgnoreNonVoters = GetIgnoreNonVoters()
        VotingRule.DefinedPassPercentage = GetUserDefinedPassPercentage()
        VotingRule.IsCustomSubRulePercent = Me.CurrentTopicVotingRule.IsCustomSubRulePercent
        VotingRule.Rule = GetSelectedVotingRuleType()
        _MyLocalPollService.SetActivePollVotingRule(MyLocalCredential, _MyPollingSession.SessionKey, VotingRule, ordinal:=0)
    End Sub

    Private Sub SavePollVotingRule()
        Dim VotingRule As PollModels.VotingRule = New PollModels.VotingRule()
        VotingRule.IgnoreNonVoters = GetIgnoreNonVoters()
        VotingRule.DefinedPassPercentage = GetUserDefinedPassPercentage()
        VotingRule.IsCustomSubRulePercent = Me.CurrentTopicVotingRule.IsCustomSubRulePercent
        VotingRule.Rule = GetSelectedVotingRuleType()
        ' Keyed by the active slide ordinal, so each slide keeps its own rule in the service.
        _MyLocalPollService.SetActivePollVotingRule(MyLocalCredential, _MyPollingSession.SessionKey, VotingRule, ordinal:=_ActivePollSlideOrdinal)
    End Sub

    ''' <summary>
    ''' Builds a question from the current title and grid settings. The topic rule is cloned, so
    ''' later edits to CurrentTopicVotingRule do not change the returned question.
    ''' </summary>
    Public Function CreateAdhocPollQuestion()
        Dim electionQuestion As New ElectionQuestion
        electionQuestion.Title = VoteTitle
        electionQuestion.VotingRule = Me.CurrentTopicVotingRule.Clone()
        electionQuestion.GridSettings = _CurrentQuestionGridSettings
        Return electionQuestion
    End Function
    ''' <summary>
    ''' Records the active slide's responses in the local poll service and commits them. Returns
    ''' True on success, or False after HandleException logs the failure. The data managers are read
    ''' under onlineVoteLock, and their output is copied with ToList, so the service calls run
    ''' outside the lock on a stable list.
    ''' </summary>
    Private Function CommitResponsesToDataStore() As Boolean
        Try


            ' Multi-vote path: the manager commits its own responses for the slide before they are
            ' read back. They are then recorded as a multi-slide poll, and the service commit is
            ' flagged True.
            If CurrentMultiVoteSettings IsNot Nothing AndAlso CurrentMultiVoteSettings.IsEnabled Then
                 Dim pollResponses As List(Of PollModels.Response)
                SyncLock onlineVoteLock
                    MyMultiVoteDataManager.CommitResponses(_ActivePollSlideOrdinal)
                    pollResponses = MyMultiVoteDataManager.GetResponses(SlideOrdinal:=_ActivePollSlideOrdinal).ToList()
                End SyncLock
                _MyLocalPollService.RecordResponsesForMultiSlidePoll(MyLocalCredential, _MyPollingSession.SessionKey, _ActivePollSlideOrdinal, pollResponses, Session.SessionState.Opened)
                _MyLocalPollService.CommitResponses(MyLocalCredential, _MyPollingSession.SessionKey, True)
            Else
                ' Single-vote path: the copied responses are wrapped in the BindingList type that
                ' RecordResponsesForPollOrdinal takes, and the commit is flagged False.
                Dim pollResponses As List(Of PollModels.Response)
                Dim responses As BindingList(Of PollModels.Response)
                SyncLock onlineVoteLock
                    pollResponses = MySingleVoteDataManager.GetResponses(_ActivePollSlideOrdinal).ToList()
                End SyncLock
                responses = New BindingList(Of PollModels.Response)(pollResponses)
                _MyLocalPollService.RecordResponsesForPollOrdinal(MyLocalCredential, _MyPollingSession.SessionKey, _ActivePollSlideOrdinal, responses, Session.SessionState.Opened)
                _MyLocalPollService.CommitResponses(MyLocalCredential, _MyPollingSession.SessionKey, False)
            End If
            Return True
        Catch ex As Exception
            HandleException(ex, "CommitResponsesToDataStore()", False)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Does nothing when there is no hardware manager, or when the session is online and not
    ''' hybrid. Hybrid and offline sessions have their hardware responses cleared and the duration
    ''' logged. Errors are logged, not rethrown.
    ''' </summary>
    Private Sub ClearHardwareResponsesAfterPollClose()
        Try
            If MyHardwarePollingManager Is Nothing Then
                Return
            End If
            
            If OnlineSession AndAlso Not IsHybrid Then
                Return
            End If
            
            Dim clearTimer = Stopwatch.StartNew()
            MyHardwarePollingManager.ClearAllResponses()
            clearTimer.Stop()
            
            LogInformation("ClearHardwareResponsesAfterPollClose()", $"Hardware responses cleared after poll close. DurationMs: {clearTimer.ElapsedMilliseconds}, IsHybrid: {IsHybrid}, OnlineSession: {OnlineSession}")
        Catch ex As Exception
            HandleException(ex, "ClearHardwareResponsesAfterPollClose()", False)
        End Try
    End Sub
    Private Function GetAnswerGridPolledQuestionState() As QuestionState
        ' Creates a default session rule once and keeps it in the field, so the Clone below never
        ' runs on Nothing. GetCurrentPolledQuestionState uses ?.Clone instead and can store
        ' Nothing.
        If _SessionVotingRule Is Nothing Then
            _SessionVotingRule = New VotingRule With {
                .DefinedPassPercentag = 50,
                .IgnoreNonVoters = True,
                .Rule = VotingRuleEnum.SessionRule
            }
        End If

        Dim state = New QuestionState()
        ' A failure part-way is logged, and the partly filled state is still returned. Fields
        ' after the failing step keep their defaults.
        Try
            ' Get current totals
            state.TotalVoteCount = TotalVoteCount
            state.StatusText = StatusText
            state.VotingRule = Me.VotingRule
            state.Count3rdAnswerVote = Count3rdAnswerVote

            state.ResultsDisplayIndex = ResultsDisplaySelectedIndex
            state.PollSlideOrdinal = _ActivePollSlideOrdinal
            ' Save Topic and Session Rules (voting rules, bubbles to the session level, topic level)
            state.SessionVotingRule = _SessionVotingRule.Clone()
            state.TopicVotingRule = Me.CurrentTopicVotingRule.Clone()

            ' Save scoring mode for the poll
            state.Force100Percent = Force100Percent
            state.BlockingEnabled = Me.BlockingEnabled

            state.isScreenShotSaved = ScreenShotSavingEnabled

            ' Each answer is cloned, so later vote updates to MyAnswersList cannot change the
            ' saved result.
            state.Answers = New ObservableCollection(Of ElectionAnswer)(MyAnswersList.Select(Function(answer) DirectCast(answer.Clone(), ElectionAnswer)).ToList())

            'Save Answers Grid Participants
            For Each participant In MyParticipants
                state.DisplayParticipants.Add(New GridParticipantSnapshot(participant))
            Next

        Catch ex As Exception
            HandleException(ex, "GetAnswerGridPolledQuestionState()", False)
        End Try

        Return state
    End Function

    ''' <summary>
    ''' Restores an answers-grid snapshot for review. The flag is set first, so any RefreshPollState
    ''' call during loading returns early. It is cleared just before RefreshReviewPollState does the
    ''' single recalculation. The Finally block clears it again, so an exception cannot leave
    ''' refreshes suppressed.
    ''' </summary>
    Public Sub SetupAnswerGridPolledQuestionState(ByRef state As QuestionState, ByRef title As String)

        Try
            ' Load state
            _ReviewQuestionState = state
            _IsApplyingReviewQuestionState = True
            Me.ReviewPollSlideOrdinal = state.PollSlideOrdinal
            Me.ResultsDisplaySelectedIndex = state.ResultsDisplayIndex
            OpenPollingView.Visibility = Visibility.Collapsed

            ' Reflects whether votes existed while the fields load. It is forced to True once
            ' participants are set.
            Me.IsPreloadResultShown = state.TotalVoteCount > 0
            Me.TotalVoteCount = state.TotalVoteCount
            Me.StatusText = state.StatusText

            Me.VotingRule = state.VotingRule
            Me.Count3rdAnswerVote = state.Count3rdAnswerVote

            ' Load Voting Rules
            Me.CurrentTopicVotingRule = state.TopicVotingRule.Clone()
            _SessionVotingRule = state.SessionVotingRule.Clone()

            ' Load Scoring Mode Force100Percent for the Poll
            Me.Force100Percent = state.Force100Percent

            ' Answers are cloned back into the grid before the grid settings are reapplied to
            ' them.
            MyAnswersList = ElectionAnswer.CloneCollection(state.Answers)
            ApplyAnswerGridSettings()

            ' Load Participants
            Dim gridParticipants As New List(Of GridParticipant)
            For Each snapshotParticipant In state.DisplayParticipants
                gridParticipants.Add(snapshotParticipant.ToGridParticipant())
            Next
            SetParticipants(gridParticipants, True)
            Me.VoteTitle = title
            Me.IsReviewing = True
            ' Marks the control as reviewing a preloaded result. RefreshPollState uses IsReviewing
            ' to send later refreshes to RefreshReviewPollState.
            _PollType = PollingType.Preload
            Me.IsPreloadResultShown = True
            Me.BlockingEnabled = state.BlockingEnabled
            _IsApplyingReviewQuestionState = False
            RefreshReviewPollState()
        Catch ex As Exception
            HandleException(ex, "SetupAnswerGridPolledQuestionState()", False)
        Finally
            _IsApplyingReviewQuestionState = False
        End Try
    End Sub
    ''' <summary>
    ''' Captures a participant-grid result: yes, no and abstain counts, rules, ordinal, online flag
    ''' and displayed participants. For the groups grid it also captures each group. Failures are
    ''' logged, and the partial state is still returned.
    ''' </summary>
    Private Function GetCurrentPolledQuestionState() As QuestionState
        Dim state As New QuestionState
        Try
            ' Save current totals
            state.YesResultsCount = Me.YesResultsCount
            state.NoResultsCount = Me.NoResultsCount
            state.AbstainResultsCount = Me.AbstainResultsCount
            state.TotalVoteCount = Me.TotalVoteCount
            state.StatusText = StatusText
            state.VotingRule = Me.VotingRule
            state.ResultsDisplayIndex = ResultsDisplaySelectedIndex

            ' Save Topic and Session Rules (voting rules, bubbles to the session level, topic level)
            state.SessionVotingRule = _SessionVotingRule?.Clone()
            state.TopicVotingRule = Me.CurrentTopicVotingRule.Clone()
            state.PollSlideOrdinal = _ActivePollSlideOrdinal
            
            state.isScreenShotSaved = ScreenShotSavingEnabled

            ' Hybrid sessions are recorded as online as well.
            state.IsOnline = OnlineSession OrElse IsHybrid
            ' Save displayed participants
            For Each participant In MyParticipants
                state.DisplayParticipants.Add(New GridParticipantSnapshot(participant))
            Next
            ' Groups are captured only for the groups grid. Each colour is stored as its
            ' Color.ToString text, for example "#FFFF0000" for opaque red, and ColorConverter
            ' parses it back on restore.
            If Me.CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantGroupsGrid Then
                For Each group In ParticipantGroupsDic
                    Dim groupSnapshot As New ParticipantGroupSnapshot With {
                        .HeaderText = group.HeaderText,
                        .GroupColor = group.GroupColor?.Color.ToString()
                    }
                    For Each item In group.GroupItems
                        groupSnapshot.GroupItems.Add(New GridParticipantSnapshot(item))
                    Next
                    state.ParticipantGroups.Add(groupSnapshot)
                Next
            End If
            state.AllowedGroups = Me.AllowedGroups
            state.BlockingEnabled = Me.BlockingEnabled
        Catch ex As Exception
            HandleException(ex, "GetCurrentPolledQuestionState()", False)
        End Try
        Return state
    End Function

    ''' <summary>
    ''' The answers grid gets the answer snapshot, and every other grid type gets the participant
    ''' snapshot. RenderClosedPollQuestionState makes the same split, so the grid type must match
    ''' between capture and render.
    ''' </summary>
    Private Function GetClosedPollQuestionState() As QuestionState
        If Me.CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Then
            Return GetAnswerGridPolledQuestionState()
        End If
        Return GetCurrentPolledQuestionState()
    End Function

    ''' <summary>
    ''' A Nothing state is ignored, and restore errors are logged rather than rethrown.
    ''' </summary>
    Private Sub RenderClosedPollQuestionState(state As QuestionState)
        Try
            If state Is Nothing Then
                Return
            End If

            If Me.CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Then
                ' The parentheses make VoteTitle an expression, so the ByRef parameter cannot
                ' write back into the property.
                SetupAnswerGridPolledQuestionState(state, (VoteTitle))
            Else
                SetupPolledQuestionState(state, VoteTitle)
            End If
        Catch ex As Exception
            HandleException(ex, "RenderClosedPollQuestionState()", False)
        End Try
    End Sub
    ''' <summary>
    ''' True when at least one answer has IsWinner set. An empty list gives False.
    ''' </summary>
    Public Function IsWinnerExists(answers As List(Of ElectionAnswer)) As Boolean
        Return answers.Exists(Function(w) w.IsWinner = True)
    End Function
    ''' <summary>
    ''' Restores a participant-grid snapshot with the same flag handling as the answers-grid
    ''' restore, then ends with one CalculatePollStatus call.
    ''' </summary>
    Public Sub SetupPolledQuestionState(state As QuestionState, title As String)
        Try
            ' Load state
            _ReviewQuestionState = state
            _IsApplyingReviewQuestionState = True
            Me.ReviewPollSlideOrdinal = state.PollSlideOrdinal
            Me.ResultsDisplaySelectedIndex = state.ResultsDisplayIndex
            OpenPollingView.Visibility = Visibility.Collapsed
            Me.YesResultsCount = state.YesResultsCount
            Me.NoResultsCount = state.NoResultsCount
            Me.AbstainResultsCount = state.AbstainResultsCount
            Me.TotalVoteCount = state.TotalVoteCount
            Me.StatusText = state.StatusText
            Me.CurrentTopicVotingRule = state.TopicVotingRule.Clone()
            _SessionVotingRule = state.SessionVotingRule?.Clone()
            ' True when any saved answer's text contains the status text just restored. That
            ' result, together with the status text, picks the status bar colour.
            Dim isScreenShot As Boolean = state.Answers IsNot Nothing AndAlso state.Answers.Any(Function(a) a.AnswerText.Contains(StatusText))
            UpdateStatusBarColor(StatusText, isScreenShot)
            Me.VotingRule = state.VotingRule
            ' Load Participants
            Dim gridParticipants As New List(Of GridParticipant)
            For Each snapshotParticipant In state.DisplayParticipants
                gridParticipants.Add(snapshotParticipant.ToGridParticipant())
            Next
            SetParticipants(gridParticipants, True)
            ' Groups are rebuilt only when more than one was saved. With zero or one, the grid
            ' type is left as it is and only the participant paging is reset.
            If state.ParticipantGroups.Count > 1 Then
                Me.CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantGroupsGrid
                Dim groupsList As New ObservableCollection(Of ParticipantGroupModel)
                For Each snapshotGroup In state.ParticipantGroups
                    ' Each group is rebuilt from its snapshot. A blank colour string gives a
                    ' Nothing brush; otherwise the string is parsed back into a SolidColorBrush.
                    Dim surrogate As New ParticipantGroupModel With {
                        .HeaderText = snapshotGroup.HeaderText,
                        .GroupColor = If(Not String.IsNullOrWhiteSpace(snapshotGroup.GroupColor), New System.Windows.Media.SolidColorBrush(DirectCast(System.Windows.Media.ColorConverter.ConvertFromString(snapshotGroup.GroupColor), System.Windows.Media.Color)), CType(Nothing, System.Windows.Media.SolidColorBrush))
                    }
                    For Each snapshotParticipant In snapshotGroup.GroupItems
                        surrogate.GroupItems.Add(snapshotParticipant.ToGridParticipant())
                    Next
                    groupsList.Add(surrogate)
                Next
                SetGroups(groupsList)
            Else
                ResetParticipantGridPageSettings()
            End If

            Me.VoteTitle = title
            Me.IsReviewing = True
            _PollType = PollingType.Preload
            Me.IsPreloadResultShown = True
            Me.AllowedGroups = state.AllowedGroups
            Me.BlockingEnabled = state.BlockingEnabled
            _IsApplyingReviewQuestionState = False
            CalculatePollStatus()
        Catch ex As Exception
            HandleException(ex, "SetupPolledQuestionState()", False)
        Finally
            _IsApplyingReviewQuestionState = False
        End Try
    End Sub
    ''' <summary>
    ''' Debounces report saves on a 2-second DispatcherTimer, which is created on the first call.
    ''' Each call restarts the timer, so calls at 0s, 1s and 1.5s give one save at about 3.5s. The
    ''' Tick handler stops the timer before saving, so each burst saves once.
    ''' </summary>
    Private Sub ScheduleSaveParticipantsForReports()
        If _saveDebounceTimer Is Nothing Then
            _saveDebounceTimer = New DispatcherTimer()
            _saveDebounceTimer.Interval = TimeSpan.FromSeconds(2)
            AddHandler _saveDebounceTimer.Tick,
                Sub(s, e)
                    _saveDebounceTimer.Stop()
                    SaveParticipantsForReports()
                End Sub
        End If

        _saveDebounceTimer.Stop()
        _saveDebounceTimer.Start()
    End Sub
    ''' <summary>
    ''' Returns a getter for the named GridParticipant property. It is built by reflection once per
    ''' name and kept in the shared cache. An unknown name caches a getter that returns Nothing for
    ''' every participant.
    ''' </summary>
    Private Shared Function GetSortDelegate(propertyName As String) As Func(Of GridParticipant, Object)
        Dim sortDelegate As Func(Of GridParticipant, Object) = Nothing
        If Not _sortDelegateCache.TryGetValue(propertyName, sortDelegate) Then
            Dim prop = GetType(GridParticipant).GetProperty(propertyName)
            sortDelegate = If(prop Is Nothing, Function(p As GridParticipant) Nothing, Function(p As GridParticipant) prop.GetValue(p, Nothing))
            _sortDelegateCache(propertyName) = sortDelegate
        End If
        Return sortDelegate
    End Function

    ''' <summary>
    ''' Registers participants with the session named by targetSessionKey. It uses the given
    ''' snapshot if there is one, otherwise a copy of MyParticipants. The service is called only
    ''' when at least one participant was built, and errors are logged.
    ''' </summary>
    Private Sub SaveParticipantsInfo(targetSessionKey As String, Optional participantsSnapshot As List(Of GridParticipant) = Nothing)
        Try
            If _MyLocalPollService Is Nothing Then Return
            Dim currentParticipants As BindingList(Of PollModels.Participant) = _MyLocalPollService.GetPollingSessionParticipants(MyLocalCredential, targetSessionKey)
            Dim newParticipants As New List(Of PollModels.Participant)()
            Dim sourceParticipants As List(Of GridParticipant) = If(participantsSnapshot, MyParticipants.ToList())

            For Each participant In sourceParticipants
                ' In an online session every participant in the source list is included.
                If Not currentParticipants.Equals(participant) OrElse OnlineSession Then
                    Dim newParticipant As PollModels.Participant = New PollModels.Participant()
                    ' Keypad serials are left-padded with zeros to the key length. For example,
                    ' "123" with a length of 6 becomes "000123".
                    newParticipant.ParticipantKey = participant.KeypadSerialNumber.PadLeft(LengthOfParticipantKey, "0"c)
                    newParticipant.Tag = "-1"
                    newParticipant.Weight = participant.Weight
                    newParticipant.FirstName = participant.FirstName
                    newParticipant.LastName = participant.LastName
                    newParticipant.FN = participant.FN
                    newParticipant.LN = participant.LN
                    newParticipant.Descriptors = participant.Descriptors
                    newParticipants.Add(newParticipant)
                End If
            Next

            If newParticipants.Any() Then
                _MyLocalPollService.RegisterParticipantsToPollingSession(MyLocalCredential, currentParticipants.ToList(), newParticipants, targetSessionKey)
            End If
        Catch ex As Exception
            HandleException(ex, "SaveParticipantsInfo()", False)
        End Try
    End Sub
    ''' <summary>
    ''' Hides the close-confirmation view and returns the control to polling mode.
    ''' </summary>
    Private Sub OnCancelClosePolling()
        Me.ClosePollingView.Visibility = Visibility.Collapsed
        UIMode = UIModeEnumeration.PollingMode
    End Sub
    ''' <summary>
    ''' Switches between counts and percentages and keeps the weighting choice: WeightedAbsolute and
    ''' WeightedPercent swap, as do Numeric and Percent. Any other value is left unchanged.
    ''' </summary>
    Private Sub TogglePercentResultsType()
        Try
            Select Case DefaultResultType
                Case ResultsTypeEnumeration.WeightedAbsolute
                    DefaultResultType = ResultsTypeEnumeration.WeightedPercent
                Case ResultsTypeEnumeration.WeightedPercent
                    DefaultResultType = ResultsTypeEnumeration.WeightedAbsolute
                Case ResultsTypeEnumeration.Numeric
                    DefaultResultType = ResultsTypeEnumeration.Percent
                Case ResultsTypeEnumeration.Percent
                    DefaultResultType = ResultsTypeEnumeration.Numeric
            End Select

            ' The enum value doubles as the results display index. A refresh runs only when not
            ' polling, and then ResultType is updated.
            ResultsDisplaySelectedIndex = DefaultResultType

            If IsPolling = False Then
                RefreshPollState()
            End If
            SetResultsType()
        Catch ex As Exception
            HandleException(ex, "TogglePercentResultsType()", False)
        End Try
    End Sub
    ''' <summary>
    ''' Switches weighting on or off and keeps count versus percent: Numeric and WeightedAbsolute
    ''' swap, as do Percent and WeightedPercent. Combined with the percent toggle, this moves across
    ''' all four result types; for example, Percent goes to WeightedPercent and then to
    ''' WeightedAbsolute.
    ''' </summary>
    Private Sub ToggleWeightedResultsType()
        Try
            Select Case DefaultResultType
                Case ResultsTypeEnumeration.Numeric
                    DefaultResultType = ResultsTypeEnumeration.WeightedAbsolute
                Case ResultsTypeEnumeration.Percent
                    DefaultResultType = ResultsTypeEnumeration.WeightedPercent
                Case ResultsTypeEnumeration.WeightedAbsolute
                    DefaultResultType = ResultsTypeEnumeration.Numeric
                Case ResultsTypeEnumeration.WeightedPercent
                    DefaultResultType = ResultsTypeEnumeration.Percent
            End Select

            ResultsDisplaySelectedIndex = DefaultResultType

            If IsPolling = False Then
                RefreshPollState()
            End If
            SetResultsType()
        Catch ex As Exception
            HandleException(ex, "ToggleWeightedResultsType()", False)
        End Try
    End Sub
    ''' <summary>
    ''' Recalculates the displayed results. Nothing happens while previewing or while a snapshot is
    ''' being applied. Review mode is handed to RefreshReviewPollState.
    ''' </summary>
    Public Sub RefreshPollState()
        Try
            If IsPreviewing Then
                Return
            End If
            If _IsApplyingReviewQuestionState Then
                Return
            End If
            If IsReviewing Then
                RefreshReviewPollState()
                Return
            End If

            ' Answer-style grids use the answer-grid calculations: the poll status once preload
            ' results are shown, otherwise the running response summary.
            If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid OrElse CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid Then
                Dim slideOrdinal = If(IsReviewing, ReviewPollSlideOrdinal, _ActivePollSlideOrdinal)
                If IsPreloadResultShown Then
                    CalculatePollStatusForAnswerGrid(slideOrdinal)
                Else
                    CalculateResponseSummaryForAnswerGrid(slideOrdinal)
                End If
            Else
                ' Other grids first reconcile participant votes with the canonical responses. When
                ' the result reports a positive UnmappedResponses count, its canonical summary is
                ' applied after the calculation, so the calculation cannot overwrite those
                ' counters.
                Dim reconcileResult = ReconcileParticipantVoteProjectionFromCanonicalResponses("RefreshPollState")
                If IsPreloadResultShown Then
                    CalculatePollStatus()
                Else
                    CalculateResponseSummary()
                End If
                SetResultsType()
                If reconcileResult IsNot Nothing AndAlso reconcileResult.UnmappedResponses > 0 Then
                    ApplyCanonicalVoteSummaryToResultCounters(reconcileResult.CanonicalSummary)
                End If
                ' Raised last, so listeners receive the participants after reconciliation and
                ' calculation.
                RaiseEvent UpdateGridParticipantsEvent(DisplayParticipants)
            End If
        Catch ex As Exception
            HandleException(ex, "RefreshPollState", False)
        End Try
    End Sub

    Private Sub SetResultsType()
        ResultType = DefaultResultType
    End Sub

    ''' <summary>
    ''' Returns at once on Nothing or when a restore is already running, which blocks re-entry from
    ''' updates triggered inside it. Answers are replaced only when the snapshot has at least one,
    ''' and rules only when they are not Nothing, so missing parts keep their current values. The
    ''' display result is updated before the review status is rebuilt from it. The guard is cleared
    ''' in Finally.
    ''' </summary>
    Private Sub RestoreAnswerGridReviewSnapshot(state As QuestionState)
        If state Is Nothing OrElse _IsRestoringAnswerGridReviewSnapshot Then Return

        Try
            _IsRestoringAnswerGridReviewSnapshot = True

            If state.Answers IsNot Nothing AndAlso state.Answers.Count > 0 Then
                MyAnswersList = ElectionAnswer.CloneCollection(state.Answers)
                ApplyAnswerGridSettings()
            End If

            Me.TotalVoteCount = state.TotalVoteCount
            Me.StatusText = state.StatusText
            Me.VotingRule = state.VotingRule

            If state.TopicVotingRule IsNot Nothing Then
                Me.CurrentTopicVotingRule = state.TopicVotingRule.Clone()
            End If
            If state.SessionVotingRule IsNot Nothing Then
                _SessionVotingRule = state.SessionVotingRule.Clone()
            End If

            Me.Force100Percent = state.Force100Percent
            Me.BlockingEnabled = state.BlockingEnabled

            UpdateAnswerGridDisplayResult()

            UpdateAnswerGridReviewStatusFromCurrentSnapshot()
        Finally
            _IsRestoringAnswerGridReviewSnapshot = False
        End Try
    End Sub
End Class
