' Batches participant join and leave updates and online response updates so that bursts of
' incoming events are applied in chunks. It also runs a memory cleanup between votes and shows a
' Caps Lock balloon near the participant tag box. Participant operations go into a concurrent
' queue that a background-priority dispatcher timer drains on the UI thread, up to
' MaxParticipantOpsPerTick per tick. Each tick updates the active election control, the prevote
' view model, the operator panel and the participant grid, then debounces a town vote settings
' transfer until the queue is empty. Response operations use a separate queue drained by one
' thread-pool worker that a SemaphoreSlim wakes, in batches limited by count and by a time budget.
' Memory cleanup refuses to run while a vote, a prevote or a session resume is active, purges
' slides and question states except one kept ordinal, and may force a garbage collection.
Imports System.Collections.Concurrent
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Threading
Imports PollDataStore
Imports CloudVoteAPIViewModels
Imports ElectionAppControlLibrary
Imports ElectionAppControlLibrary.ElectionAppUserControl
Imports CloudVoteAPIClientLibrary
Imports PollModels
Imports PollModels.ExceptionModels
Imports ProxyAwareComponents

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Window
    Implements IComponentConnector, IDisposable

#Region "Participant Batch Queue"

    ''' <summary>
    ''' One queued participant change, copied by value into and out of the queue. Type selects which
    ''' fields are read: JOIN uses JoinData and the two block flags, and LEAVE uses LeaveId and
    ''' PollingId. For a join, the tick reads only JoinData(0) to get the participant key.
    ''' </summary>
    Private Structure ParticipantBatchOp
        Public Type As String ' "JOIN" or "LEAVE"
        Public JoinData As List(Of GetPLJoinSessionDataViewModel) ' For JOIN
        Public LeaveId As String ' For LEAVE
        Public IsBlocked As Boolean
        Public IsGroupBlocked As Boolean
        Public PollingId As String
    End Structure

    ''' <summary>
    ''' Any thread may fill this queue through EnqueueParticipantOperation. Only the tick handler,
    ''' the flush helper and the count helper read from it.
    ''' </summary>
    Private _ParticipantOpQueue As New ConcurrentQueue(Of ParticipantBatchOp)
    Private _ParticipantBatchTimer As DispatcherTimer
    ''' <summary>
    ''' Set for the whole run of OnParticipantBatchTick. A call that arrives while it is set returns
    ''' without dequeuing anything, and this includes direct calls from
    ''' TryFlushParticipantOpQueueBeforeCleanup.
    ''' </summary>
    Private _ParticipantBatchProcessing As Boolean
    ''' <summary>
    ''' Creates and starts the timer only once. Several enqueues may post this method before the
    ''' first post runs, and the Nothing check makes the extra posts do nothing. Because the timer
    ''' is created on the dispatcher, its Tick runs on the UI thread, and Background priority lets
    ''' input and rendering go first.
    ''' </summary>
    Private Sub InitializeParticipantBatchTimer()
        If _ParticipantBatchTimer Is Nothing Then
            _ParticipantBatchTimer = New DispatcherTimer(DispatcherPriority.Background)
            _ParticipantBatchTimer.Interval = TimeSpan.FromMilliseconds(ParticipantBatchIntervalMs)
            AddHandler _ParticipantBatchTimer.Tick, AddressOf OnParticipantBatchTick
            _ParticipantBatchTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Returns -1 only when reading Count throws. Callers test for a value above zero, so -1 counts
    ''' as nothing pending.
    ''' </summary>
    Private Function GetParticipantOpQueueCount() As Integer
        Try
            Return _ParticipantOpQueue.Count
        Catch ex As Exception
            HandleException(ex, NameOf(GetParticipantOpQueueCount))
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Calls the tick handler directly until the queue is empty or maxBatches calls have been made.
    ''' Each call applies at most MaxParticipantOpsPerTick operations. If that limit were 50 and 170
    ''' operations were queued, three calls would leave 20. Returns the number still queued
    ''' afterwards.
    ''' </summary>
    Private Function TryFlushParticipantOpQueueBeforeCleanup(maxBatches As Integer) As Integer
        Dim processedBatches As Integer = 0
        While Not _ParticipantOpQueue.IsEmpty AndAlso processedBatches < maxBatches
            OnParticipantBatchTick(Nothing, EventArgs.Empty)
            processedBatches += 1
        End While

        Return GetParticipantOpQueueCount()
    End Function

    ''' <summary>
    ''' Guards RunVotingMemoryCleanup against re-entry. The Finally block there clears it on every
    ''' path that sets it.
    ''' </summary>
    Private _VotingMemoryCleanupInProgress As Boolean

    ''' <summary>
    ''' Only AutoQuestionClosed flushes pending participant batches. Only ManualRequest refuses to
    ''' run while batches are pending, and it always goes on to the GC threshold check. TimerExpired
    ''' has no special case here.
    ''' </summary>
    Private Enum VotingMemoryCleanupTrigger
        AutoQuestionClosed
        ManualRequest
        TimerExpired
    End Enum

    ''' <summary>
    ''' SkippedReason holds either the blocker text or an exception message. Both memory figures
    ''' come from GC.GetTotalMemory(False), which reads the heap size without forcing a collection.
    ''' </summary>
    Private Class VotingMemoryCleanupResult
        Public Property Trigger As VotingMemoryCleanupTrigger
        Public Property Succeeded As Boolean
        Public Property SkippedReason As String = String.Empty
        Public Property SingleVoteSlidesPurged As Integer
        Public Property MultiVoteSlidesPurged As Integer
        Public Property QuestionStatesUnloaded As Integer
        Public Property ParticipantQueuePending As Integer
        Public Property MemoryBeforeBytes As Long
        Public Property MemoryAfterBytes As Long
        Public Property ForcedGc As Boolean
    End Class

    ''' <summary>
    ''' The steps run in this order: re-entry check, blocker check, pending-queue handling, slide
    ''' purge, question state unload and save, memory measurement, optional forced GC, then logging.
    ''' keepPollSlideOrdinal is spared from both purging and unloading, and it is -1 when no
    ''' question could be chosen.
    ''' </summary>
    Private Function RunVotingMemoryCleanup(trigger As VotingMemoryCleanupTrigger,
                                            keepPollSlideOrdinal As Integer,
                                            Optional showFeedback As Boolean = False) As VotingMemoryCleanupResult
        Dim result As New VotingMemoryCleanupResult() With {
            .Trigger = trigger,
            .MemoryBeforeBytes = GC.GetTotalMemory(False)}

        If _VotingMemoryCleanupInProgress Then
            Return SkipVotingMemoryCleanup(result, "Memory cleanup is already running.", showFeedback)
        End If

        Dim blocker As String = GetVotingMemoryCleanupBlocker()
        If Not String.IsNullOrEmpty(blocker) Then
            Return SkipVotingMemoryCleanup(result, blocker, showFeedback)
        End If

        ' The flag is set only after the skip checks pass, so the two early skips above never
        ' leave it set. The Finally block also clears it after the early Return for the manual
        ' case below.
        _VotingMemoryCleanupInProgress = True
        Try
            result.ParticipantQueuePending = GetParticipantOpQueueCount()
            ' For automatic cleanup, up to three batches are applied first so that pending
            ' participant changes land before data is purged. The count that still remains is
            ' recorded for the log.
            If trigger = VotingMemoryCleanupTrigger.AutoQuestionClosed AndAlso result.ParticipantQueuePending > 0 Then
                result.ParticipantQueuePending = TryFlushParticipantOpQueueBeforeCleanup(3)
            End If

            ' A manual request stops here while any participant operation remains queued. The
            ' other triggers continue anyway. A count of -1 from a failed read does not stop the
            ' request.
            If trigger = VotingMemoryCleanupTrigger.ManualRequest AndAlso result.ParticipantQueuePending > 0 Then
                Return SkipVotingMemoryCleanup(
                    result,
                    "Cleanup is available after participant updates finish processing.",
                    showFeedback)
            End If

            ' Each data manager purges every historical slide except the kept ordinal and returns
            ' how many it removed. A missing manager leaves its count at zero.
            If MyActiveElectionAppUserControl IsNot Nothing Then
                If MyActiveElectionAppUserControl.MySingleVoteDataManager IsNot Nothing Then
                    result.SingleVoteSlidesPurged = MyActiveElectionAppUserControl.MySingleVoteDataManager.
                        PurgeHistoricalSlides(keepPollSlideOrdinal)
                End If

                If MyActiveElectionAppUserControl.MyMultiVoteDataManager IsNot Nothing Then
                    result.MultiVoteSlidesPurged = MyActiveElectionAppUserControl.MyMultiVoteDataManager.
                        PurgeHistoricalSlides(keepPollSlideOrdinal)
                End If
            End If

            If _ElectionAppStateManager IsNot Nothing AndAlso
               MyElectionMainAppUserControl IsNot Nothing AndAlso
               MyElectionMainAppUserControl.QuestionViewModel IsNot Nothing Then
                ' Question states are unloaded for every question outside the one-element keep
                ' set. The whole question list is then saved.
                result.QuestionStatesUnloaded = _ElectionAppStateManager.UnloadQuestionStates(
                    MyElectionMainAppUserControl.QuestionViewModel.QuestionList,
                    New HashSet(Of Integer) From {keepPollSlideOrdinal},
                    False)
                _ElectionAppStateManager.SaveQuestionsState(
                    MyElectionMainAppUserControl.QuestionViewModel.QuestionList.ToList())
            End If

            ' Memory is measured before any forced collection so the threshold test sees the heap
            ' size right after purging.
            result.MemoryAfterBytes = GC.GetTotalMemory(False)
            If ShouldForceGcAfterVotingCleanup(trigger, result) Then
                ' A generation 2 collection in Optimized mode lets the runtime skip the work if it
                ' judges it not worthwhile. Pending finalizers are then waited for, so the second
                ' measurement includes what they freed.
                GC.Collect(2, GCCollectionMode.Optimized)
                GC.WaitForPendingFinalizers()
                result.ForcedGc = True
                result.MemoryAfterBytes = GC.GetTotalMemory(False)
            End If

            ' A successful run logs with the real keep ordinal, while skipped runs log -1.
            result.Succeeded = True
            LogVotingMemoryCleanupResult(result, keepPollSlideOrdinal)

            If showFeedback Then
                ShowToastMessage("Memory cleanup completed.", "Memory Cleanup", 2000)
            End If
        Catch ex As Exception
            ' On failure, Succeeded stays False and the exception message is recorded as the
            ' reason, so the result still reaches the caller.
            result.SkippedReason = ex.Message
            HandleException(ex, NameOf(RunVotingMemoryCleanup))
            If showFeedback Then
                ShowToastMessage("Memory cleanup could not be completed.", "Memory Cleanup", 3000)
            End If
        Finally
            _VotingMemoryCleanupInProgress = False
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Runs the checks in order and returns the first matching message: session resume in progress,
    ''' visible prevote control, active control polling, current question in prevote, view model
    ''' polling, any question in progress, and session state polling. An empty string means cleanup
    ''' may run.
    ''' </summary>
    Private Function GetVotingMemoryCleanupBlocker() As String
        If ResumeSessionActionState = DorravoCloudVoteEnums.ResumeSessionActionState.Resuming Then
            Return "Cleanup is not available while session restore is in progress."
        End If

        If MyPreVoteElectionApp IsNot Nothing AndAlso MyPreVoteElectionApp.Visibility = Visibility.Visible Then
            Return "Cleanup is not available while prevote is active."
        End If

        If MyActiveElectionAppUserControl IsNot Nothing AndAlso MyActiveElectionAppUserControl.IsPolling Then
            Return "Cleanup is available after the vote is closed."
        End If

        If MyElectionMainAppUserControl IsNot Nothing AndAlso MyElectionMainAppUserControl.QuestionViewModel IsNot Nothing Then
            With MyElectionMainAppUserControl.QuestionViewModel
                If ._currentElectionQuestion IsNot Nothing AndAlso ._currentElectionQuestion.IsPreVote Then
                    Return "Cleanup is not available while prevote is active."
                End If

                If .IsPolling Then
                    Return "Cleanup is available after the vote is closed."
                End If

                ' A single question that has PollingInProgress set or an InProgress status is
                ' enough to block cleanup.
                If .QuestionList IsNot Nothing AndAlso
                   .QuestionList.Any(Function(q) q.PollingInProgress OrElse q.Status = ElectionAppControlLibrary.ElectionAppEnums.VotingStatus.InProgress) Then
                    Return "Cleanup is available after the vote is closed."
                End If
            End With
        End If

        If _SessionState IsNot Nothing AndAlso _SessionState.IsPollingProgress Then
            Return "Cleanup is available after the vote is closed."
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Marks the result as skipped, records the after-memory without collecting, and logs with
    ''' ordinal -1 whatever ordinal was requested. When feedback is on, the reason is shown as a
    ''' 3-second toast.
    ''' </summary>
    Private Function SkipVotingMemoryCleanup(result As VotingMemoryCleanupResult,
                                             reason As String,
                                             showFeedback As Boolean) As VotingMemoryCleanupResult
        result.Succeeded = False
        result.SkippedReason = reason
        result.MemoryAfterBytes = GC.GetTotalMemory(False)
        LogVotingMemoryCleanupResult(result, -1)

        If showFeedback Then
            ShowToastMessage(reason, "Memory Cleanup", 3000)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Automatic triggers that purged and unloaded nothing never force a collection. A manual
    ''' request, or any run that removed something, forces one only when the measured heap is at or
    ''' above VotingMemoryCleanupGcThresholdBytes. For example, a manual run that purged nothing but
    ''' is above the threshold collects, while an automatic run that purged two slides but is below
    ''' the threshold does not.
    ''' </summary>
    Private Function ShouldForceGcAfterVotingCleanup(trigger As VotingMemoryCleanupTrigger,
                                                     result As VotingMemoryCleanupResult) As Boolean
        If result.SingleVoteSlidesPurged + result.MultiVoteSlidesPurged <= 0 AndAlso
           result.QuestionStatesUnloaded <= 0 AndAlso
           trigger <> VotingMemoryCleanupTrigger.ManualRequest Then
            Return False
        End If

        Return result.MemoryAfterBytes >= VotingMemoryCleanupGcThresholdBytes
    End Function

    ''' <summary>
    ''' Failures are handled here. If they propagated, the cleanup's own Catch would record a
    ''' finished cleanup as failed.
    ''' </summary>
    Private Sub LogVotingMemoryCleanupResult(result As VotingMemoryCleanupResult, keepPollSlideOrdinal As Integer)
        Try
            Dim statusText As String = If(result.Succeeded, "Completed", "Skipped")

            _Loger.LogInformation("VotingMemoryCleanup",
                    $"{statusText}; Trigger={result.Trigger}; KeepOrdinal={keepPollSlideOrdinal}; " &
                    $"SinglePurged={result.SingleVoteSlidesPurged}; MultiPurged={result.MultiVoteSlidesPurged}; " &
                    $"QuestionStatesUnloaded={result.QuestionStatesUnloaded}; " &
                    $"ParticipantQueuePending={result.ParticipantQueuePending}; ForcedGc={result.ForcedGc}; " &
                    $"MemoryBeforeMB={BytesToMb(result.MemoryBeforeBytes)}; MemoryAfterMB={BytesToMb(result.MemoryAfterBytes)}; " &
                    $"Reason={result.SkippedReason}")
        Catch ex As Exception
            HandleException(ex, NameOf(LogVotingMemoryCleanupResult))
        End Try
    End Sub

    ''' <summary>
    ''' Converts bytes to binary megabytes rounded to two decimals: 157286400 bytes becomes 150.
    ''' ToString uses the current culture's decimal separator.
    ''' </summary>
    Private Function BytesToMb(bytes As Long) As String
        Return Math.Round(bytes / 1024.0 / 1024.0, 2).ToString()
    End Function

    ''' <summary>
    ''' Manual cleanup always shows toast feedback for both success and skip.
    ''' </summary>
    Private Sub ManualMemoryCleanupRequested_Handler()
        Dim keepPollSlideOrdinal As Integer = GetMemoryCleanupKeepPollSlideOrdinal()
        RunVotingMemoryCleanup(VotingMemoryCleanupTrigger.ManualRequest, keepPollSlideOrdinal, True)
    End Sub

    ''' <summary>
    ''' Chooses the ordinal to keep in this order: the current question's ordinal if it is
    ''' non-negative, then the first selected question with a non-negative ordinal, then the highest
    ''' non-negative ordinal in the list. With ordinals 0, 3 and 5, no current question and nothing
    ''' selected, the result is 5. It returns -1 when nothing qualifies or an exception occurs.
    ''' </summary>
    Private Function GetMemoryCleanupKeepPollSlideOrdinal() As Integer
        Try
            If MyElectionMainAppUserControl Is Nothing OrElse
               MyElectionMainAppUserControl.QuestionViewModel Is Nothing Then
                Return -1
            End If

            With MyElectionMainAppUserControl.QuestionViewModel
                If ._currentElectionQuestion IsNot Nothing AndAlso
                   ._currentElectionQuestion.GetQuestionStateOrdinal() >= 0 Then
                    Return ._currentElectionQuestion.GetQuestionStateOrdinal()
                End If

                If .QuestionList IsNot Nothing Then
                    Dim selectedOrderedQuestions As ElectionQuestion =
                        .QuestionList.
                            FirstOrDefault(Function(q) q.IsSelected AndAlso q.GetQuestionStateOrdinal() >= 0)
                    If selectedOrderedQuestions IsNot Nothing Then
                        Return selectedOrderedQuestions.GetQuestionStateOrdinal()
                    End If

                    Dim latestOrderedQuestions As ElectionQuestion =
                        .QuestionList.
                            Where(Function(q) q.GetQuestionStateOrdinal() >= 0).
                            OrderByDescending(Function(q) q.GetQuestionStateOrdinal()).
                            FirstOrDefault()
                    If latestOrderedQuestions IsNot Nothing Then
                        Return latestOrderedQuestions.GetQuestionStateOrdinal()
                    End If
                End If
            End With
        Catch ex As Exception
            HandleException(ex, NameOf(GetMemoryCleanupKeepPollSlideOrdinal))
        End Try

        Return -1
    End Function

    ''' <summary>
    ''' Returns True when the question already holds a state or the state manager loads one. When
    ''' the manager is Nothing, the null-conditional call yields Nothing and the code falls through
    ''' to the log and toast. A Nothing question returns False without a toast.
    ''' </summary>
    Private Function EnsureQuestionStateLoaded(question As ElectionQuestion,
                                               caller As String) As Boolean
        Try
            If question Is Nothing Then
                Return False
            End If

            If question.QuestionState IsNot Nothing Then
                Return True
            End If

            If _ElectionAppStateManager?.LoadQuestionState(question) IsNot Nothing Then
                Return True
            End If

            _Loger.LogInformation("QuestionStateLoad",
                $"Missing state; QuestionId={question.Id}; Title={question.Title}; Caller={caller}")
            ShowToastMessage("This topic state could not be restored.", "Memory Cleanup", 3000)
        Catch ex As Exception
            HandleException(ex, caller)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Timer tick handler.
    ''' Dequeues participant updates in batch and applies them.
    ''' </summary>
    Private Sub OnParticipantBatchTick(sender As Object, e As EventArgs)
        ' Blocks re-entry. The Finally block clears the flag even after the early Return for an
        ' empty queue.
        If _ParticipantBatchProcessing Then Return
        _ParticipantBatchProcessing = True

        Try
            If _ParticipantOpQueue.IsEmpty Then
                Return
            End If

            ' Each join keeps its block flags next to its data so the operator panel and the grid
            ' receive them together.
            Dim joinOps As New List(Of ValueTuple(Of List(Of GetPLJoinSessionDataViewModel), Boolean, Boolean))
            Dim leaveIds As New List(Of String)
            ' The last operation wins for each key within one tick. A join followed by a leave for
            ' the same participant ends as 2, so only the final state is applied.
            Dim participantStateOps As New Dictionary(Of String, Integer) ' 1=Join, 2=Leave

            Dim participantOp As ParticipantBatchOp = Nothing
            ' At most MaxParticipantOpsPerTick operations are taken per tick. The rest wait for
            ' later ticks so that one tick does not hold the UI thread for long.
            For i As Integer = 0 To MaxParticipantOpsPerTick - 1
                If _ParticipantOpQueue.TryDequeue(participantOp) Then
                    If participantOp.Type = "JOIN" Then
                        joinOps.Add(New ValueTuple(Of List(Of GetPLJoinSessionDataViewModel), Boolean, Boolean)(
                            participantOp.JoinData, participantOp.IsBlocked, participantOp.IsGroupBlocked))
                        Try
                            ' An empty JoinData list throws here and the exception is handled. The
                            ' join still goes to joinOps, but the state map does not get an entry
                            ' for it.
                            Dim sn As String = participantOp.JoinData(0).ParticipantUniqueId
                            participantStateOps(sn) = 1
                        Catch ex As Exception
                            HandleException(ex, "BatchJoinSideEffects")
                        End Try
                    ElseIf participantOp.Type = "LEAVE" Then
                        leaveIds.Add(participantOp.LeaveId)
                        Try
                            ' Leave state changes are recorded only for the town vote app type.
                            ' GetOrAdd stores and returns an empty string for an unknown polling
                            ' id, which sends the code to the LeaveId fallback.
                            If AppStateModel.PollingAppType = DorravoCloudVoteEnums.PollingAppType.ElectionsTownvote Then
                                Dim participantSn As String = _PollingIdToSnMap.GetOrAdd(participantOp.PollingId, String.Empty)
                                If String.IsNullOrEmpty(participantSn) Then
                                    participantSn = participantOp.LeaveId
                                End If
                                If Not String.IsNullOrEmpty(participantSn) Then
                                    participantStateOps(participantSn) = 2
                                End If
                            End If
                        Catch ex As Exception
                            HandleException(ex, "BatchLeaveSideEffects")
                        End Try
                    End If
                Else
                    Exit For
                End If
            Next

            ' Update all participants' IsJoined
            If participantStateOps.Count > 0 Then
                Try
                    ' Active-control participants are updated only when that control has any. The
                    ' prevote view model is updated only while the current question is a prevote.
                    If MyActiveElectionAppUserControl.MyParticipants.Count > 0 Then
                        MyActiveElectionAppUserControl.BatchSetParticipantState(participantStateOps)
                    End If

                    If MyElectionMainAppUserControl.QuestionViewModel._currentElectionQuestion IsNot Nothing AndAlso MyElectionMainAppUserControl.QuestionViewModel._currentElectionQuestion.IsPreVote Then
                        CurrentPreVoteVM.BatchSetParticipantState(participantStateOps)
                    End If


                Catch ex As Exception
                    HandleException(ex, "BatchApplyUpdates")
                End Try
            End If

            ' Apply ops to Operator's Panel
            If joinOps.Count > 0 OrElse leaveIds.Count > 0 Then
                ' The operator panel receives every join and every leave id, whatever the app
                ' type.
                If OperatorPanel IsNot Nothing Then
                    OperatorPanel.BatchUpdateParticipants(joinOps, leaveIds)
                End If
            End If

            ' Update participant grid (show all participant items)
            If joinOps.Count > 0 OrElse participantStateOps.Count > 0 Then
                ' leaveIds are not passed to the grid. A leave reaches the grid only through
                ' participantStateOps.
                BatchUpdateParticipantGrid(participantStateOps, joinOps)
            End If

            If joinOps.Count > 0 Then
                ' Joins restart the debounce, so the settings transfer runs once after the join
                ' bursts end.
                ScheduleTownVoteSettingsTransfer()
            End If
            Return

        Catch ex As Exception
            HandleException(ex, NameOf(OnParticipantBatchTick))
        Finally
            _ParticipantBatchProcessing = False
        End Try
    End Sub

    ''' <summary>
    ''' Callable from any thread. The first enqueue posts timer creation to the dispatcher so the
    ''' timer belongs to the UI thread. The check here is not locked, and
    ''' InitializeParticipantBatchTimer checks again.
    ''' </summary>
    Private Sub EnqueueParticipantOperation(operation As ParticipantBatchOp)
        _ParticipantOpQueue.Enqueue(operation)

        ' Lazy init timer on first enqueue
        If _ParticipantBatchTimer Is Nothing Then
            Me.Dispatcher.BeginInvoke(New Action(Sub() InitializeParticipantBatchTimer()))
        End If
    End Sub

    ''' <summary>
    ''' Marshals itself onto the UI thread, creates the one-shot timer on first use, and restarts it
    ''' on every call. The transfer therefore waits TownVoteSettingsTransferDebounceMs after the
    ''' most recent call.
    ''' </summary>
    Private Sub ScheduleTownVoteSettingsTransfer()
        If Not Me.Dispatcher.CheckAccess() Then
            Me.Dispatcher.BeginInvoke(New Action(Sub() ScheduleTownVoteSettingsTransfer()))
            Return
        End If

        If _TownVoteSettingsTransferTimer Is Nothing Then
            _TownVoteSettingsTransferTimer = New DispatcherTimer(DispatcherPriority.Background)
            _TownVoteSettingsTransferTimer.Interval = TimeSpan.FromMilliseconds(TownVoteSettingsTransferDebounceMs)
            AddHandler _TownVoteSettingsTransferTimer.Tick, AddressOf TownVoteSettingsTransferTimer_Tick
        End If

        _TownVoteSettingsTransferPending = True
        _TownVoteSettingsTransferTimer.Stop()
        _TownVoteSettingsTransferTimer.Start()
    End Sub

    ''' <summary>
    ''' Stops the timer so it fires once per restart. While participant operations are still queued
    ''' it restarts and waits again, so joins over three ticks in a row produce one transfer after
    ''' the queue drains.
    ''' </summary>
    Private Sub TownVoteSettingsTransferTimer_Tick(sender As Object, e As EventArgs)
        _TownVoteSettingsTransferTimer.Stop()

        If Not _TownVoteSettingsTransferPending Then Return

        If Not _ParticipantOpQueue.IsEmpty Then
            _TownVoteSettingsTransferTimer.Start()
            Return
        End If

        _TownVoteSettingsTransferPending = False
        TransferTownVoteSettingsToParticipant()
    End Sub

#End Region

#Region "Response Batch Queue"

    ''' <summary>
    ''' Type is compared with the ResponseOperationAdd, Remove and RemoveAll constants. Index,
    ''' MyQuestionState and IsActive are not read by the processing here.
    ''' </summary>
    Private Structure ResponseBatchOp
        Public Type As String ' ResponseOperationAdd/Remove/RemoveAll.
        Public Index As Integer
        Public MyQuestionState As PollModels.SingleVoteSlide
        Public ParticipantKey As String
        Public AnswerOrdinal As Integer
        Public IsActive As Boolean
        Public TimeStamp As String
    End Structure

    Private _ResponseOpQueue As New ConcurrentQueue(Of ResponseBatchOp)
    ''' <summary>
    ''' These are Integer flags holding 0 or 1 so that Interlocked can read and change them
    ''' atomically. _ResponseWorkerStarted allows only one worker, _ResponseWorkerStopping set to 1
    ''' ends the worker loop, and _ResponseBatchInProgress is 1 while a batch runs.
    ''' </summary>
    Private _ResponseWorkerStarted As Integer
    Private _ResponseWorkerStopping As Integer
    Private _ResponseBatchInProgress As Integer
    ''' <summary>
    ''' The semaphore starts at 0 with a maximum of 1, so at most one wake-up is pending at a time.
    ''' _ResponseQueueSignaled prevents a second Release, which would throw SemaphoreFullException.
    ''' </summary>
    Private _ResponseQueueSignal As New SemaphoreSlim(0, 1)
    Private _ResponseQueueSignaled As Integer


    ''' <summary>
    ''' Operations with a blank participant key are dropped. The worker is started before the
    ''' enqueue, and the signal comes after it, so a woken worker always finds the new item.
    ''' </summary>
    Private Sub EnqueueResponseOperation(operation As ResponseBatchOp)
        If String.IsNullOrWhiteSpace(operation.ParticipantKey) Then Return

        StartResponseWorker()
        _ResponseOpQueue.Enqueue(operation)
        SignalResponseWorker()

    End Sub

    Private Sub StartResponseWorker()
        Try
            ' Only the caller that changes the flag from 0 to 1 starts the thread-pool worker.
            ' Every later call does nothing.
            If Interlocked.CompareExchange(_ResponseWorkerStarted, 1, 0) = 0 Then
                Task.Run(Sub() ProcessResponseQueue())
            End If
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, NameOf(StartResponseWorker))
        End Try
    End Sub

    Private Sub SignalResponseWorker()
        Try
            ' Exchange returns the previous value, so only the change from 0 to 1 releases the
            ' semaphore.
            If Interlocked.Exchange(_ResponseQueueSignaled, 1) = 0 Then
                _ResponseQueueSignal.Release()
            End If
        Catch ex As SemaphoreFullException
            ' Signal flag is already set, or an older worker state is still draining the queue.
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, NameOf(SignalResponseWorker))
        End Try
    End Sub

    Private Sub ProcessResponseQueue()
        Do
            Try
                ' The flag is cleared after waking and before draining. An item enqueued during
                ' the drain is either picked up by this pass or signals again and causes another
                ' pass.
                _ResponseQueueSignal.Wait()
                Interlocked.Exchange(_ResponseQueueSignaled, 0)

                If Interlocked.CompareExchange(_ResponseWorkerStopping, 0, 0) = 1 Then Exit Do

                ' Drains batch after batch until a batch returns 0, the queue is empty, or
                ' stopping is requested. The outer Catch keeps the worker alive after an
                ' exception.
                Do
                    If ProcessResponseQueueBatch() = 0 Then Exit Do
                Loop While Not _ResponseOpQueue.IsEmpty AndAlso Interlocked.CompareExchange(_ResponseWorkerStopping, 0, 0) = 0
            Catch ex As Exception
                HandleExceptionOnUiThread(ex, NameOf(ProcessResponseQueue))
            End Try
        Loop While Interlocked.CompareExchange(_ResponseWorkerStopping, 0, 0) = 0
    End Sub

    ''' <summary>
    ''' Dequeues until MaxResponseOpsPerBatch items are taken or ResponseBatchTimeBudgetMs has
    ''' passed. The time budget covers only the dequeue loop, not the processing. Returns the number
    ''' processed, and returns 0 for an empty queue or an exception, which ends the caller's inner
    ''' loop.
    ''' </summary>
    Private Function ProcessResponseQueueBatch() As Integer
        Interlocked.Exchange(_ResponseBatchInProgress, 1)

        Try
            Dim responseOpsBatch As New List(Of ResponseBatchOp)
            Dim responseOp As ResponseBatchOp = Nothing
            Dim queueBefore As Integer = _ResponseOpQueue.Count
            Dim batchStopwatch As Stopwatch = Stopwatch.StartNew()

            While responseOpsBatch.Count < MaxResponseOpsPerBatch AndAlso batchStopwatch.ElapsedMilliseconds < ResponseBatchTimeBudgetMs AndAlso
                  _ResponseOpQueue.TryDequeue(responseOp)
                responseOpsBatch.Add(responseOp)
            End While

            If responseOpsBatch.Count = 0 Then Return 0

            Dim processStopwatch As Stopwatch = Stopwatch.StartNew()
            ' Runs on the thread-pool worker thread, not on the UI thread.
            ProcessResponseOperations(responseOpsBatch)
            processStopwatch.Stop()
            _LogerTest.LogInformation("ResponseQueueBatch",
                    $"Processed: {responseOpsBatch.Count}, QueueBefore: {queueBefore}, QueueAfter: {_ResponseOpQueue.Count}, DurationMs: {processStopwatch.ElapsedMilliseconds}")
            Return responseOpsBatch.Count

        Catch ex As Exception
            HandleExceptionOnUiThread(ex, NameOf(ProcessResponseQueueBatch))
            Return 0
        Finally
            Interlocked.Exchange(_ResponseBatchInProgress, 0)
        End Try
    End Function

    ''' <summary>
    ''' Operations are ignored unless the app type is town vote. In prepoll they go one at a time to
    ''' the prevote view model. Otherwise they are converted and applied to the active control as
    ''' one batch. If there is no active control, the batch is dropped.
    ''' </summary>
    Private Sub ProcessResponseOperations(operations As List(Of ResponseBatchOp))
        If operations Is Nothing OrElse operations.Count = 0 Then Return
        If AppStateModel.PollingAppType <> DorravoCloudVoteEnums.PollingAppType.ElectionsTownvote Then Return

        If isPollTypePrePoll Then
            ProcessPreVoteResponseOperations(operations)
        ElseIf MyActiveElectionAppUserControl IsNot Nothing Then

            Dim responseOperations As New List(Of ElectionAppControlLibrary.ElectionAppUserControl.OnlineResponseOperation)
            For Each responseOp As ResponseBatchOp In operations
                responseOperations.Add(ToOnlineResponseOperation(responseOp))
            Next
            MyActiveElectionAppUserControl.ApplyOnlineResponseBatch(responseOperations)
        End If
    End Sub

    ''' <summary>
    ''' Add passes the answer ordinal. Remove and RemoveAll both remove only the given participant's
    ''' response. Other type values are ignored.
    ''' </summary>
    Private Sub ProcessPreVoteResponseOperations(operations As List(Of ResponseBatchOp))
        If CurrentPreVoteVM Is Nothing Then Return

        For Each responseOp As ResponseBatchOp In operations
            Select Case responseOp.Type
                Case ResponseOperationAdd
                    CurrentPreVoteVM.OnlineResponseReceived(responseOp.ParticipantKey, responseOp.AnswerOrdinal)
                Case ResponseOperationRemove, ResponseOperationRemoveAll
                    CurrentPreVoteVM.OnlineResponseRemoved(responseOp.ParticipantKey)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Any type other than Remove or RemoveAll becomes AddResponse, so the default is add.
    ''' </summary>
    Private Function ToOnlineResponseOperation(operation As ResponseBatchOp) As ElectionAppControlLibrary.ElectionAppUserControl.OnlineResponseOperation
        Dim operationType As ElectionAppControlLibrary.ElectionAppUserControl.OnlineResponseOperationType =
            ElectionAppControlLibrary.ElectionAppUserControl.OnlineResponseOperationType.AddResponse

        Select Case operation.Type
            Case ResponseOperationRemove
                operationType = ElectionAppControlLibrary.ElectionAppUserControl.OnlineResponseOperationType.RemoveResponse
            Case ResponseOperationRemoveAll
                operationType = ElectionAppControlLibrary.ElectionAppUserControl.OnlineResponseOperationType.RemoveAllResponses
        End Select

        Return New ElectionAppControlLibrary.ElectionAppUserControl.OnlineResponseOperation() With {
            .OperationType = operationType,
            .ParticipantKey = operation.ParticipantKey,
            .AnswerOrdinal = operation.AnswerOrdinal,
            .TimeStamp = operation.TimeStamp
        }
    End Function

#End Region

#Region "Balloon"
    ''' <summary>
    ''' The shared constructor sets the shared fields once for all AppScreen instances.
    ''' BalloonVisFlag is shared, so its value is common to every window.
    ''' </summary>
    Shared Sub New()
        BalloonVisFlag = False
        KeypadSN = String.Empty

    End Sub

    Private Shared BalloonVisFlag As Boolean
    ''' <summary>
    ''' The last screen position computed for the tag box, in device-independent units.
    ''' </summary>
    Private _BalloonLocation As Point

    ''' <summary>
    ''' When Caps Lock is on, as read through Windows Forms, the balloon is placed 25 units below
    ''' the tag box's top-left corner and a 5-second hide timer is armed. Removing the handler
    ''' before adding it keeps a single Tick subscription across repeated calls. Focus returns to
    ''' the tag box in both branches.
    ''' </summary>
    Private Sub ShowHideBalloon()
        If System.Windows.Forms.Control.IsKeyLocked(System.Windows.Forms.Keys.Capital) Then
            If _HideBallonTimer Is Nothing Then
                _HideBallonTimer = New DispatcherTimer()
            End If
            _BalloonLocation = GetControlPosition(ParticipantTagTextBox)
            _Balloon.Left = _BalloonLocation.X
            _Balloon.Top = _BalloonLocation.Y + 25
            _Balloon.Show()
            BalloonVisFlag = True
            _HideBallonTimer.Interval = TimeSpan.FromMilliseconds(5000) '5 seconds timeout
            _HideBallonTimer.IsEnabled = True
            RemoveHandler _HideBallonTimer.Tick, AddressOf Timer_Tick
            AddHandler _HideBallonTimer.Tick, AddressOf Timer_Tick
            ParticipantTagTextBox.Focus()
        Else
            _Balloon.Hide()
            BalloonVisFlag = False
            ParticipantTagTextBox.Focus()
        End If
    End Sub

    ''' <summary>
    ''' PointToScreen returns device pixels, and TransformFromDevice converts them to WPF units for
    ''' Left and Top. At 150% scaling, (300,150) becomes (200,100). The control must be connected to
    ''' a presentation source.
    ''' </summary>
    Private Function GetControlPosition(ByVal myControl As Control) As Point
        Dim _Screenlocation As Point = myControl.PointToScreen(New Point(0, 0))
        Return PresentationSource.FromVisual(myControl).CompositionTarget.TransformFromDevice.Transform(_Screenlocation)
    End Function

    ''' <summary>
    ''' While the balloon is visible, it follows the window when the window moves. If Caps Lock has
    ''' been turned off in the meantime, this call hides it instead.
    ''' </summary>
    Private Sub Window_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        If BalloonVisFlag = True Then
            ShowHideBalloon()
        End If
    End Sub

    ''' <summary>
    ''' Hides the balloon on the first tick after it is shown. Later ticks find the flag False and
    ''' do nothing.
    ''' </summary>
    Private Sub Timer_Tick(sender As Object, e As EventArgs)
        If BalloonVisFlag = True Then
            _Balloon.Hide()
            BalloonVisFlag = False
        End If
    End Sub

#End Region

End Class
End Namespace
