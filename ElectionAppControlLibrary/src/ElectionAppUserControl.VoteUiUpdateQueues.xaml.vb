' Collects vote updates from keypad hardware and from online sources into two locked queues and
' applies them on the WPF dispatcher in capped batches, so a burst of votes turns into a few grid
' and summary refreshes rather than one per vote. Keypad votes pass through
' OnKeypadResponseReceived, QueueOfflineKeypadVoteUiUpdate, a one-shot DispatcherTimer and
' ApplyPendingOfflineKeypadVoteUiUpdates, which rebuilds the summary directly. Online updates go
' through the parallel queue and timer, and their summary refresh is debounced by a third timer.
' Each queue pairs its list with a "scheduled" flag under the same lock, so only the enqueue that
' sets the flag starts the timer. The Flush methods drain a queue completely on the UI thread, and
' two paging helpers at the top resize the participant grid page.
Option Explicit On

Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports CloudVoteAPIViewModels
Imports HardwarePollingManager
Imports LoggingLibrary
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports PollDataStore
Imports PollHubProxyForWPF
Imports PollModels
Imports PollServiceLibrary
Imports Xceed.Wpf.Toolkit.Primitives


Partial Public Class ElectionAppUserControl
    Inherits System.Windows.Controls.UserControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Page size is the grid's cell count, so 4 rows by 5 columns shows 20 participants, starting
    ''' again from the first page. Unlike UpdateParticipantGridPage, this also runs when IsNoGrid is
    ''' set.
    ''' </summary>
    Public Sub ResetParticipantGridPageSettings()
        Try
            ' The topic text index is refreshed from the sidebar settings even when no grid mode
            ' applies and nothing below runs.
            TopicTextSelectedIndex = GetVotingGridSidebarSettings().TopicText
            If IsNoGrid OrElse UseParticipantGrid OrElse UseParticipantAnswerGrid Then
                TotalNumberOfParticipants = MyParticipants.Count
                NumberOfParticipantsToDisplay = CInt(CDbl(RowCount) * CDbl(ColumnCount))
                DisplayFirstPageOfParticipants()
            End If
        Catch ex As Exception
            HandleException(ex, "ResetParticipantGridPageSettings()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the current page by reloading from FirstParticipantOrdinalToDisplay with the
    ''' recomputed page size. It acts only in the two participant grid modes, not in the no-grid
    ''' case.
    ''' </summary>
    Public Sub UpdateParticipantGridPage()
        Try
            TopicTextSelectedIndex = GetVotingGridSidebarSettings().TopicText
            If UseParticipantGrid OrElse UseParticipantAnswerGrid Then
                TotalNumberOfParticipants = MyParticipants.Count
                NumberOfParticipantsToDisplay = CInt(CDbl(RowCount) * CDbl(ColumnCount))
                LoadParticipantView(FirstParticipantOrdinalToDisplay, NumberOfParticipantsToDisplay, False)
            End If
        Catch ex As Exception
            HandleException(ex, "ResetParticipantGridPageSettings()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Hardware callback that filters out votes the UI should not show. It drops null responses,
    ''' votes arriving when polling is off or closing, votes in an online session that is not
    ''' hybrid, and non-positive answer ordinals. It then enqueues the vote rather than touching the
    ''' grid.
    ''' </summary>
    Private Sub OnKeypadResponseReceived(HardwareResponse As HardwarePollingManager.Response)
        Try
            If HardwareResponse Is Nothing OrElse Not IsPolling OrElse _ClosePollingInProgress = 1 Then
                Exit Sub
            End If

            If OnlineSession AndAlso Not IsHybrid Then
                Exit Sub
            End If

            ' A second check for non-positive ordinals runs again when the batch is applied, so
            ' both stages reject them.
            If HardwareResponse.SelectedAnswerOrdinal <= 0 Then
                Exit Sub
            End If

            ' Only the serial number, keypad ID and ordinal are copied into the queue item. The
            ' grid is changed later on the dispatcher by ApplyPendingOfflineKeypadVoteUiUpdates.
            QueueOfflineKeypadVoteUiUpdate(
                New OfflineKeypadVoteUiUpdate With {
                    .KeypadSerialNumber = HardwareResponse.KeypadSerialNumber,
                    .KeypadID = HardwareResponse.KeypadID,
                    .SelectedAnswerOrdinal = HardwareResponse.SelectedAnswerOrdinal
                })
        Catch ex As Exception
            HandleException(ex, "OnKeypadResponseReceived()", False)
        End Try

    End Sub

    Private Sub QueueOfflineKeypadVoteUiUpdate(update As OfflineKeypadVoteUiUpdate)
        If update Is Nothing Then
            Return
        End If

        ' Polling state is checked again here, so a vote queued after closing has begun is dropped
        ' instead of being held for the timer.
        If Not IsPolling OrElse _ClosePollingInProgress = 1 Then
            Return
        End If

        Dim shouldScheduleProcessing As Boolean = False
        ' The list and the flag change together under one lock. The flag stays true from the first
        ' enqueue until a drain empties the queue, so 50 votes arriving before a tick cause one
        ' schedule call and 50 queued items.
        SyncLock offlineKeypadVoteUiUpdateLock
            _PendingOfflineKeypadVoteUiUpdates.Add(update)
            If Not _OfflineKeypadVoteUiUpdateScheduled Then
                _OfflineKeypadVoteUiUpdateScheduled = True
                shouldScheduleProcessing = True
            End If
        End SyncLock

        ' Scheduling happens after the lock is released, so the dispatcher call never runs while
        ' the lock is held.
        If shouldScheduleProcessing Then
            ScheduleOfflineKeypadVoteUiUpdateProcessing()
        End If
    End Sub

    ''' <summary>
    ''' A DispatcherTimer ticks on the dispatcher of the thread that created it, so calls from other
    ''' threads post themselves back to the UI dispatcher asynchronously. Without an Application,
    ''' nothing is scheduled.
    ''' </summary>
    Private Sub ScheduleOfflineKeypadVoteUiUpdateProcessing()
        If Application.Current Is Nothing Then
            Exit Sub
        End If

        If Not Application.Current.Dispatcher.CheckAccess() Then
            Application.Current.Dispatcher.BeginInvoke(Sub()
                                                           ScheduleOfflineKeypadVoteUiUpdateProcessing()
                                                       End Sub)
            Exit Sub
        End If

        ' The timer is created once and gets its handler once. Background priority lets input and
        ' rendering run before the ticks.
        If _OfflineKeypadVoteUiUpdateTimer Is Nothing Then
            _OfflineKeypadVoteUiUpdateTimer = New DispatcherTimer(DispatcherPriority.Background)
            _OfflineKeypadVoteUiUpdateTimer.Interval = TimeSpan.FromMilliseconds(OfflineKeypadVoteUiUpdateIntervalMs)
            AddHandler _OfflineKeypadVoteUiUpdateTimer.Tick, AddressOf OfflineKeypadVoteUiUpdateTimer_Tick
        End If

        ' Stop followed by Start restarts the countdown, so the next tick comes one full interval
        ' after this call.
        _OfflineKeypadVoteUiUpdateTimer.Stop()
        _OfflineKeypadVoteUiUpdateTimer.Start()
    End Sub

    ''' <summary>
    ''' The timer is stopped on every tick so it fires once per schedule call.
    ''' ApplyPendingOfflineKeypadVoteUiUpdates decides whether to schedule another tick.
    ''' </summary>
    Private Sub OfflineKeypadVoteUiUpdateTimer_Tick(sender As Object, e As EventArgs)
        _OfflineKeypadVoteUiUpdateTimer.Stop()
        ApplyPendingOfflineKeypadVoteUiUpdates(MaxOfflineKeypadVoteUiUpdatesPerTick)
    End Sub

    ''' <summary>
    ''' Takes up to maxUpdates items from the front of the queue in arrival order and sets the
    ''' scheduled flag to whether any remain. For example, with 120 pending and a cap of 50, 50 are
    ''' taken and 70 stay. The flag stays true, so new votes only append, and a new tick is
    ''' scheduled at the end.
    ''' </summary>
    Private Sub ApplyPendingOfflineKeypadVoteUiUpdates(Optional maxUpdates As Integer = MaxOfflineKeypadVoteUiUpdatesPerTick)
        Dim updates As List(Of OfflineKeypadVoteUiUpdate)
        Dim hasMoreUpdates As Boolean

        SyncLock offlineKeypadVoteUiUpdateLock
            Dim updateCount As Integer = Math.Min(maxUpdates, _PendingOfflineKeypadVoteUiUpdates.Count)
            updates = _PendingOfflineKeypadVoteUiUpdates.Take(updateCount).ToList()
            If updateCount > 0 Then
                _PendingOfflineKeypadVoteUiUpdates.RemoveRange(0, updateCount)
            End If
            hasMoreUpdates = _PendingOfflineKeypadVoteUiUpdates.Count > 0
            _OfflineKeypadVoteUiUpdateScheduled = hasMoreUpdates
        End SyncLock

        ' Taken items have already left the queue, so if there is no participant list this batch
        ' is discarded.
        If updates.Count = 0 OrElse MyParticipants Is Nothing Then
            Return
        End If

        ' Lookup maps are built once per batch rather than once per vote. The group map exists
        ' only for the participant groups grid.
        Dim participantProjectionMap = BuildParticipantVoteProjectionMap(MyParticipants)
        Dim groupProjectionMap As Dictionary(Of String, GridParticipant) = Nothing
        If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantGroupsGrid AndAlso ParticipantGroupsDic IsNot Nothing Then
            groupProjectionMap = BuildGroupParticipantVoteProjectionMap()
        End If

        Dim isAnswerGrid As Boolean = IsAnswerGridType()
        Dim shouldGroupAnswers As Boolean = False
        Dim hasProjectionChangedOnline As Boolean = False
        Dim hybridOnlineKeypadIDs As HashSet(Of Integer) = Nothing

        ' In hybrid offline-support mode, collects the keypad IDs owned by online participants.
        ' Keypad votes from those IDs are skipped in the loop below.
        If IsOfflineSupportHybrid() Then
            hybridOnlineKeypadIDs = New HashSet(Of Integer)(
                MyParticipants _
                    .Where(Function(p) p IsNot Nothing AndAlso p.IsOnlineParticipant AndAlso p.KeypadID > 0) _
                    .Select(Function(p) p.KeypadID))
        End If

        For Each update In updates
            ' Skips empty items, non-positive ordinals, blocked keypad IDs and keypads owned by
            ' online participants in hybrid mode.
            If update Is Nothing OrElse update.SelectedAnswerOrdinal <= 0 OrElse
                    IsOfflineKeypadVoteBlocked(update) OrElse
                    (hybridOnlineKeypadIDs IsNot Nothing AndAlso hybridOnlineKeypadIDs.Contains(update.KeypadID)) Then
                Continue For
            End If

            Dim response As PollModels.Response = CreateResponseFromOfflineKeypadVoteUiUpdate(update)
            Dim targetParticipant As GridParticipant = Nothing
            ' A vote whose participant is not found still reaches the group check when restrictive
            ' list mode is off. With restrictive mode on, an unmatched vote is ignored entirely,
            ' including for groups.
            If TryFindParticipantForResponse(response, participantProjectionMap, targetParticipant) OrElse Not RestrictiveListModeChecked Then
                If targetParticipant IsNot Nothing Then
                    ApplyResponseToParticipantProjection(targetParticipant, response, isAnswerGrid)
                    hasProjectionChangedOnline = True
                    ' Answer grids never trigger answer grouping, and grouping is run once after
                    ' the batch rather than once per vote.
                    shouldGroupAnswers = shouldGroupAnswers OrElse (GroupAnswers AndAlso Not isAnswerGrid)
                End If

                If groupProjectionMap IsNot Nothing Then
                    Dim groupParticipant As GridParticipant = Nothing
                    If TryFindParticipantForResponse(response, groupProjectionMap, groupParticipant) Then
                        ApplyResponseToParticipantProjection(groupParticipant, response, False)
                        hasProjectionChangedOnline = True
                    End If
                End If
            End If
        Next

        If shouldGroupAnswers Then
            CheckAnswersGrouping(False)
        End If

        If hasProjectionChangedOnline Then
            RefreshVoteSummaryAfterOfflineKeypadUiBatch()
        End If

        ' Leftover items beyond the cap get another timer interval, which keeps each tick's work
        ' bounded.
        If hasMoreUpdates Then
            ScheduleOfflineKeypadVoteUiUpdateProcessing()
        End If
    End Sub

    ''' <summary>
    ''' The participant key prefers the serial number and falls back to the keypad ID text, so a
    ''' blank serial with ID 17 gives the key "17". The recorded time is local Now, taken when the
    ''' batch is applied, not when the keypad sent the vote.
    ''' </summary>
    Private Function CreateResponseFromOfflineKeypadVoteUiUpdate(update As OfflineKeypadVoteUiUpdate) As PollModels.Response
        Dim participantKey = If(String.IsNullOrWhiteSpace(update.KeypadSerialNumber), update.KeypadID.ToString(), update.KeypadSerialNumber)
        Return New PollModels.Response With {
            .ParticipantKey = participantKey,
            .KeypadID = CStr(update.KeypadID),
            .SelectedAnswerOrdinal = update.SelectedAnswerOrdinal,
            .RecordedDateTime = Now
        }
    End Function

    ''' <summary>
    ''' Both the participant and the group block lists are checked, so a keypad blocked in either
    ''' one is ignored.
    ''' </summary>
    Private Function IsOfflineKeypadVoteBlocked(update As OfflineKeypadVoteUiUpdate) As Boolean
        If update Is Nothing Then
            Return True
        End If

        Return ContainsOfflineKeypadKey(BlockedParticipants, update) OrElse ContainsOfflineKeypadKey(BlockedGroupParticipants, update)
    End Function

    ''' <summary>
    ''' Matching uses the keypad ID text only, not the serial number, and ignores case, so a blocked
    ''' entry "42" matches KeypadID 42.
    ''' </summary>
    Private Function ContainsOfflineKeypadKey(keys As IEnumerable(Of String), update As OfflineKeypadVoteUiUpdate) As Boolean
        If keys Is Nothing OrElse update Is Nothing Then
            Return False
        End If

        Dim keypadIdText As String = update.KeypadID.ToString()
        Return keys.Any(Function(key) String.Equals(key, keypadIdText, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Skipped while previewing. Answer grids rebuild the summary from the projection unless
    ''' multi-vote is enabled. Other grids recompute either the poll status or the response summary,
    ''' then the results type. The grid participants event is raised in every case that gets past
    ''' the preview check without an exception.
    ''' </summary>
    Private Sub RefreshVoteSummaryAfterOfflineKeypadUiBatch()
        Try
            If IsPreviewing Then
                Exit Sub
            End If

            If IsAnswerGridType() Then
                If CurrentMultiVoteSettings Is Nothing OrElse Not CurrentMultiVoteSettings.IsEnabled Then
                    RefreshAnswerGridSummaryFromParticipantProjection()
                End If
            Else
                If IsPreloadResultShown Then
                    CalculatePollStatus()
                Else
                    CalculateResponseSummary()
                End If
                SetResultsType()
            End If

            RaiseEvent UpdateGridParticipantsEvent(DisplayParticipants)
        Catch ex As Exception
            HandleException(ex, "RefreshVoteSummaryAfterOfflineKeypadUiBatch", False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the answer grid results from each participant's projected selection, not from
    ''' stored responses. Participants without a positive selection are left out.
    ''' </summary>
    Private Sub RefreshAnswerGridSummaryFromParticipantProjection()
        If MyParticipants Is Nothing OrElse MyAnswersList Is Nothing OrElse MyAnswersList.Count = 0 Then
            Exit Sub
        End If

        Dim responseList As New List(Of PollModels.Response)()
        For Each participant In MyParticipants
            If participant Is Nothing OrElse participant.SelectedAnswerOrdinal <= 0 Then
                Continue For
            End If

            Dim keypadID As Integer = participant.KeypadID
            If keypadID <= 0 Then
                ' TryParse leaves 0 when the serial is not numeric, so such a participant is
                ' recorded with keypad ID "0".
                Integer.TryParse(participant.KeypadSerialNumber, keypadID)
            End If

            responseList.Add(
                New PollModels.Response With {
                    .ParticipantKey = participant.KeypadSerialNumber,
                    .KeypadID = CStr(keypadID),
                    .SelectedAnswerOrdinal = participant.SelectedAnswerOrdinal
                })
        Next

        ' Result types other than these four skip recalculation and only refresh the displayed
        ' result.
        Select Case DefaultResultType
            Case ResultsTypeEnumeration.Numeric, ResultsTypeEnumeration.Percent
                Dim responsePerAnswer As List(Of Decimal) = VotingResultsManager.GetResponsePerAnswer(responseList, MyAnswersList.Count)
                ProcessNumericOrPercentResults(responseList, responsePerAnswer)

            Case ResultsTypeEnumeration.WeightedAbsolute, ResultsTypeEnumeration.WeightedPercent
                ' Weights are keyed by serial number ignoring case. Blank serials are skipped, and
                ' for duplicate serials the first participant's weight is kept.
                Dim weightsByKeypadSerial As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)
                For Each participant In MyParticipants
                    If participant Is Nothing OrElse String.IsNullOrWhiteSpace(participant.KeypadSerialNumber) OrElse weightsByKeypadSerial.ContainsKey(participant.KeypadSerialNumber) Then
                        Continue For
                    End If
                    weightsByKeypadSerial.Add(participant.KeypadSerialNumber, participant.Weight)
                Next
                Dim responseWeightList As List(Of Decimal) = VotingResultsManager.GetWeightedResponsePerAnswer(responseList, weightsByKeypadSerial, MyAnswersList.Count)
                ' The total is the weight of participants who have not voted plus all weighted
                ' responses. For example, unvoted weights 2 and 3 plus response weights summing to
                ' 10 give 15.
                _TotalParticipantResponseWeight = MyParticipants.Where(Function(p) p.HasParticipantVoted = False).Sum(Function(p) p.Weight) + responseWeightList.Sum()
                ProcessWeightedResults(responseList, responseWeightList)
        End Select

        UpdateAnswerGridDisplayResult()
    End Sub

    ''' <summary>
    ''' Drains the queue completely and synchronously. Invoke blocks the caller until the work is
    ''' done on the UI thread. The timer is stopped so no tick competes with the drain.
    ''' </summary>
    Private Sub FlushPendingOfflineKeypadVoteUiUpdates()
        If Application.Current IsNot Nothing AndAlso Not Application.Current.Dispatcher.CheckAccess() Then
            Application.Current.Dispatcher.Invoke(Sub()
                                                       FlushPendingOfflineKeypadVoteUiUpdates()
                                                   End Sub)
            Exit Sub
        End If

        If _OfflineKeypadVoteUiUpdateTimer IsNot Nothing Then
            _OfflineKeypadVoteUiUpdateTimer.Stop()
        End If

        ' The flag is set while items remain so concurrent enqueues do not start the timer. The
        ' loop repeats because votes can arrive while a batch is being applied.
        Do
            Dim pendingCount As Integer
            SyncLock offlineKeypadVoteUiUpdateLock
                pendingCount = _PendingOfflineKeypadVoteUiUpdates.Count
                If pendingCount > 0 Then
                    _OfflineKeypadVoteUiUpdateScheduled = True
                End If
            End SyncLock

            If pendingCount = 0 Then
                Exit Do
            End If

            ApplyPendingOfflineKeypadVoteUiUpdates(Integer.MaxValue)
        Loop
    End Sub

    ''' <summary>
    ''' Unlike the keypad queue, this does no null or polling check, so every update is enqueued.
    ''' </summary>
    Private Sub QueueOnlineVoteUiUpdate(update As OnlineVoteUiUpdate)
        Dim shouldScheduleProcessing As Boolean = False
        SyncLock onlineVoteUiUpdateLock
            _PendingOnlineVoteUiUpdates.Add(update)
            If Not _OnlineVoteUiUpdateScheduled Then
                _OnlineVoteUiUpdateScheduled = True
                shouldScheduleProcessing = True
            End If
        End SyncLock

        If shouldScheduleProcessing Then
            ScheduleOnlineVoteUiUpdateProcessing()
        End If
    End Sub

    ''' <summary>
    ''' Same marshal-and-restart pattern as the keypad timer, but without a check that an
    ''' Application exists.
    ''' </summary>
    Private Sub ScheduleOnlineVoteUiUpdateProcessing()
        If Not Application.Current.Dispatcher.CheckAccess() Then
            Application.Current.Dispatcher.BeginInvoke(Sub()
                                                           ScheduleOnlineVoteUiUpdateProcessing()
                                                       End Sub)
            Exit Sub
        End If

        If _OnlineVoteUiUpdateTimer Is Nothing Then
            _OnlineVoteUiUpdateTimer = New DispatcherTimer(DispatcherPriority.Background)
            _OnlineVoteUiUpdateTimer.Interval = TimeSpan.FromMilliseconds(OnlineVoteUiUpdateIntervalMs)
            AddHandler _OnlineVoteUiUpdateTimer.Tick, AddressOf OnlineVoteUiUpdateTimer_Tick
        End If

        _OnlineVoteUiUpdateTimer.Stop()
        _OnlineVoteUiUpdateTimer.Start()
    End Sub

    Private Sub OnlineVoteUiUpdateTimer_Tick(sender As Object, e As EventArgs)
        _OnlineVoteUiUpdateTimer.Stop()
        ApplyPendingOnlineVoteUiUpdates(MaxOnlineVoteUiUpdatesPerTick)
    End Sub

    ''' <summary>
    ''' Writes each update straight into the target participant and, when flagged, its group
    ''' participant. Answer grids set the ordinal and the voted flag. Other grids set ResponseState
    ''' and clear the ordinal only on removal. The summary is then refreshed through the debounce
    ''' timer.
    ''' </summary>
    Private Sub ApplyPendingOnlineVoteUiUpdates(Optional maxUpdates As Integer = MaxOnlineVoteUiUpdatesPerTick)
        Dim updates As List(Of OnlineVoteUiUpdate)
        Dim hasMoreUpdates As Boolean

        SyncLock onlineVoteUiUpdateLock
            Dim updateCount As Integer = Math.Min(maxUpdates, _PendingOnlineVoteUiUpdates.Count)
            updates = _PendingOnlineVoteUiUpdates.Take(updateCount).ToList()
            If updateCount > 0 Then
                _PendingOnlineVoteUiUpdates.RemoveRange(0, updateCount)
            End If
            hasMoreUpdates = _PendingOnlineVoteUiUpdates.Count > 0
            _OnlineVoteUiUpdateScheduled = hasMoreUpdates
        End SyncLock

        If updates.Count = 0 Then
            Exit Sub
        End If

        Dim shouldGroupAnswers As Boolean = False
        For Each update In updates
            If update.TargetParticipant IsNot Nothing Then
                If update.IsAnswerGrid Then
                    If update.IsRemoval Then
                        update.TargetParticipant.SelectedAnswerOrdinal = 0
                        update.TargetParticipant.HasParticipantVoted = False
                    Else
                        update.TargetParticipant.SelectedAnswerOrdinal = update.SelectedAnswerOrdinal
                        ' The voted flag follows the ordinal, so an update with ordinal 0 marks
                        ' the participant as not voted.
                        update.TargetParticipant.HasParticipantVoted = update.SelectedAnswerOrdinal > 0
                    End If
                Else
                    If update.IsRemoval Then
                        update.TargetParticipant.ResponseState = GridParticipant.ResponseStateEnumeration.NotResponded
                        update.TargetParticipant.SelectedAnswerOrdinal = 0
                    Else
                        ' For non-removal updates in these grids, only the response state changes
                        ' and SelectedAnswerOrdinal keeps its previous value.
                        update.TargetParticipant.ResponseState = GetResponseState(update.SelectedAnswerOrdinal)
                    End If
                    shouldGroupAnswers = shouldGroupAnswers OrElse GroupAnswers
                End If
            End If

            If update.UpdateGroupParticipant AndAlso update.GroupParticipant IsNot Nothing Then
                If update.IsRemoval Then
                    update.GroupParticipant.ResponseState = GridParticipant.ResponseStateEnumeration.NotResponded
                    update.GroupParticipant.SelectedAnswerOrdinal = 0
                Else
                    update.GroupParticipant.ResponseState = GetResponseState(update.SelectedAnswerOrdinal)
                End If
            End If
        Next

        If shouldGroupAnswers Then
            CheckAnswersGrouping(False)
        End If

        If updates.Count > 0 Then
            ScheduleVoteSummaryRefresh(False)
        End If

        If hasMoreUpdates Then
            ScheduleOnlineVoteUiUpdateProcessing()
        End If
    End Sub

    ''' <summary>
    ''' After draining everything, the summary refresh runs immediately instead of waiting for the
    ''' debounce timer, so results reflect every queued update when this returns.
    ''' </summary>
    Private Sub FlushPendingOnlineVoteUiUpdates()
        If Not Application.Current.Dispatcher.CheckAccess() Then
            Application.Current.Dispatcher.Invoke(Sub()
                                                      FlushPendingOnlineVoteUiUpdates()
                                                  End Sub)
            Exit Sub
        End If

        If _OnlineVoteUiUpdateTimer IsNot Nothing Then
            _OnlineVoteUiUpdateTimer.Stop()
        End If

        Do
            Dim pendingCount As Integer
            SyncLock onlineVoteUiUpdateLock
                pendingCount = _PendingOnlineVoteUiUpdates.Count
                If pendingCount > 0 Then
                    _OnlineVoteUiUpdateScheduled = True
                End If
            End SyncLock

            If pendingCount = 0 Then
                Exit Do
            End If

            ApplyPendingOnlineVoteUiUpdates(Integer.MaxValue)
        Loop

        ScheduleVoteSummaryRefresh(True)
    End Sub

    ''' <summary>
    ''' An immediate call cancels any pending debounced refresh and runs it now. Otherwise each call
    ''' marks a refresh as pending and restarts the countdown, so batches arriving closer together
    ''' than the debounce interval keep postponing the refresh until they pause.
    ''' </summary>
    Private Sub ScheduleVoteSummaryRefresh(Optional immediate As Boolean = False)
        If Not Application.Current.Dispatcher.CheckAccess() Then
            Application.Current.Dispatcher.BeginInvoke(Sub()
                                                           ScheduleVoteSummaryRefresh(immediate)
                                                       End Sub)
            Exit Sub
        End If

        If immediate Then
            _VoteSummaryRefreshPending = False
            If _VoteSummaryRefreshTimer IsNot Nothing Then
                _VoteSummaryRefreshTimer.Stop()
            End If
            RefreshVoteSummaryAfterOnlineVoteBatch()
            Exit Sub
        End If

        _VoteSummaryRefreshPending = True
        If _VoteSummaryRefreshTimer Is Nothing Then
            _VoteSummaryRefreshTimer = New DispatcherTimer(DispatcherPriority.Background)
            _VoteSummaryRefreshTimer.Interval = TimeSpan.FromMilliseconds(VoteSummaryRefreshDebounceMs)
            AddHandler _VoteSummaryRefreshTimer.Tick, AddressOf VoteSummaryRefreshTimer_Tick
        End If

        _VoteSummaryRefreshTimer.Stop()
        _VoteSummaryRefreshTimer.Start()
    End Sub

    ''' <summary>
    ''' The pending flag makes a tick that follows an immediate refresh do nothing.
    ''' </summary>
    Private Sub VoteSummaryRefreshTimer_Tick(sender As Object, e As EventArgs)
        _VoteSummaryRefreshTimer.Stop()

        If _VoteSummaryRefreshPending Then
            _VoteSummaryRefreshPending = False
            RefreshVoteSummaryAfterOnlineVoteBatch()
        End If
    End Sub

    ''' <summary>
    ''' Answer grids recalculate for the slide being reviewed, or otherwise the active slide. Other
    ''' grids first reconcile the projection with the canonical responses and then recompute. If
    ''' some responses could not be mapped to participants, the result counters are then set from
    ''' the canonical summary.
    ''' </summary>
    Private Sub RefreshVoteSummaryAfterOnlineVoteBatch()
        Try
            If IsPreviewing Then
                Exit Sub
            End If

            If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid OrElse CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid Then
                Dim pollSlideOrdinal As Integer = If(IsReviewing, ReviewPollSlideOrdinal, _ActivePollSlideOrdinal)
                If IsPreloadResultShown Then
                    CalculatePollStatusForAnswerGrid(pollSlideOrdinal)
                Else
                    CalculateResponseSummaryForAnswerGrid(pollSlideOrdinal)
                End If
            Else
                Dim reconciliationResult = ReconcileParticipantVoteProjectionFromCanonicalResponses("OnlineVoteBatchRefresh")
                If IsPreloadResultShown Then
                    CalculatePollStatus()
                Else
                    CalculateResponseSummary()
                End If
                SetResultsType()

                If reconciliationResult IsNot Nothing AndAlso reconciliationResult.UnmappedResponses > 0 Then
                    ApplyCanonicalVoteSummaryToResultCounters(reconciliationResult.CanonicalSummary)
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "RefreshVoteSummaryAfterOnlineVoteBatch", False)
        End Try
    End Sub

End Class
