' Runs the periodic polling view refresh and the final vote settlement before a poll closes. The
' shared flag _PollingViewUpdateInProgress lets only one update run at a time: timer ticks drop
' out when it is set, while the close path waits for it to clear. Each update takes the hybrid,
' online or offline path, then raises ResponseMonitoringEvent. On close, queued responses and UI
' updates are flushed, one forced update runs, the timer stops, and counts are rebuilt from
' canonical responses. Exceptions and information are logged on background tasks.
Imports System.ComponentModel
Imports System.Media
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Security
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports CloudVoteAPIViewModels
Imports Newtonsoft.Json
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading
Imports CloudVoteAPIClientLibrary
Imports CloudVotePathsLocator
Imports LoggingLibrary
Imports PollDataStore
Imports PollHubProxyForWPF
Imports PollModels
Imports Xceed.Wpf.Toolkit
Imports Xceed.Wpf.Toolkit.PropertyGrid

Partial Public Class ElectionAppUserControl

    Inherits UserControl
    Implements INotifyPropertyChanged

#Region "Private Classes"
    Private Class OnlineVoteUiUpdate
        Public Property TargetParticipant As GridParticipant
        Public Property GroupParticipant As GridParticipant
        Public Property SelectedAnswerOrdinal As Integer
        Public Property IsAnswerGrid As Boolean
        Public Property UpdateGroupParticipant As Boolean
        Public Property IsRemoval As Boolean
    End Class

#End Region

#Region "Utility"

    ''' <summary>
    ''' Waits for any in-flight polling view update to finish.
    ''' </summary>
    Private Async Function WaitForPollingViewUpdateIdleAsync() As Task
        ' CompareExchange with 0 and 0 is an atomic read that never changes the flag; this polls
        ' every 25 ms with no timeout.
        Do While Interlocked.CompareExchange(_PollingViewUpdateInProgress, 0, 0) = 1
            Await Task.Delay(25)
        Loop
    End Function

    ''' <summary>
    ''' Runs one polling view update for a hybrid, online or offline session.
    ''' When skipIfBusy is False, waits for any running update to finish first.
    ''' </summary>
    Private Async Function ProcessPollingViewUpdateTimerTick(Optional ByVal skipIfBusy As Boolean = True) As Task
        If skipIfBusy Then
            ' Exchange claims the flag and returns its old value; an old value of 1 means another
            ' update is running, so this tick is dropped, not queued.
            If Interlocked.Exchange(_PollingViewUpdateInProgress, 1) = 1 Then
                Exit Function
            End If
        Else
            ' The forced path keeps trying to claim the flag every 25 ms, so it runs only after
            ' the current update ends.
            Do While Interlocked.Exchange(_PollingViewUpdateInProgress, 1) = 1
                Await Task.Delay(25)
            Loop
        End If

        Try
            ' Hybrid is tested first, so a session that is both hybrid and online takes the hybrid
            ' path.
            If IsHybrid Then
                Await HandleHybridPolling()
            ElseIf OnlineSession Then
                HandleOnlineSessionPolling()
            Else
                Await HandleOfflinePolling()
            End If

            ' Raised only when the update above did not throw.
            RaiseEvent ResponseMonitoringEvent(CStr(ConflictingVoters), CStr(ConflictingVotes), ThresholdValue)

        Catch ex As Exception
            ' The exception is logged and swallowed, so the caller's await completes normally and
            ' later ticks keep running.
            HandleException(ex, "PollingViewUpdateTimer_Tick()", True)
        Finally
            ' Releasing the flag in Finally keeps a failed update from blocking every later tick
            ' and the wait before close.
            Interlocked.Exchange(_PollingViewUpdateInProgress, 0)
        End Try
    End Function

    Private Async Function HandleHybridPolling() As Task
        ' New responses are recorded first so the summary or view below includes them.
        Await RecordNewResponses()

        If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Then
            ' An early exit here also skips the flag reset and the count event below.
            If ResponseNotAdded() Then Exit Function

            CalculateResponseSummaryForAnswerGrid(_ActivePollSlideOrdinal)
        Else
            If ResponseAddedOrDemoMode() Then
                UpdatePollingView()
            End If
        End If

        ResetResponseFlags()
        RaiseVotesCountUpdated()
    End Function

    ''' <summary>
    ''' Logs exceptions
    ''' </summary>
    ''' <param name="TargetException"></param>
    ''' <param name="ContextMessage"></param>
    Private Async Sub HandleException(ByVal TargetException As Exception, ByVal ContextMessage As String, IsFatal As Boolean)
        'Log the exception
        If TargetException IsNot Nothing Then
            Try
                If Application.Current IsNot Nothing AndAlso Application.Current.Dispatcher IsNot Nothing Then
                    ' The cursor reset is queued on the UI thread; its errors are ignored so
                    ' logging still happens.
                    Application.Current.Dispatcher.BeginInvoke(Sub()
                                                                   Try
                                                                       Mouse.OverrideCursor = Nothing
                                                                   Catch ex As Exception
                                                                   End Try
                                                               End Sub)
                End If
            Catch
            End Try

            Try
                ' Logging runs on the thread pool; as an Async Sub, callers cannot await it and
                ' continue at once.
                Await Task.Run(
                    Sub()
                        _Loger.LogException(TypeName(Me) & ": " & ContextMessage, TargetException)
                    End Sub)
            Catch
            End Try
        End If
    End Sub

    Private Async Sub LogInformation(methodName As String, message As String)
        ' Fire-and-forget: the caller resumes before the entry is written.
        Await Task.Run(
            Sub()
                _Loger.LogInformation(methodName, message)
            End Sub)
    End Sub

#End Region

#Region "Polling"

    ''' <summary>
    ''' Settles the vote state before the poll is closed.
    '''
    ''' Behavior:
    ''' 1. Wait for any in-flight polling view update to finish.
    ''' 2. Flush pending response operations and keypad vote updates.
    ''' 3. Run one final polling view update, then stop the timer.
    ''' 4. Reconcile the vote projection from the canonical responses and apply it.
    ''' </summary>
    Private Async Function FinalizeVoteStateBeforeCloseAsync() As Task(Of VoteProjectionReconciliationResult)
        Await WaitForPollingViewUpdateIdleAsync()

        If FlushPendingResponseOperationsAsync IsNot Nothing Then
            Await FlushPendingResponseOperationsAsync.Invoke()
        End If

        ' Keypad updates are flushed again after the final tick, which may queue more.
        FlushPendingOfflineKeypadVoteUiUpdates()

        If PollingViewUpdateTimer IsNot Nothing Then
            ' False forces this last update to wait for the flag rather than be skipped.
            Await ProcessPollingViewUpdateTimerTick(False)
            ' Stopping only after the final update means no tick can change counts after
            ' reconciliation.
            PollingViewUpdateTimer.Stop()
        End If

        FlushPendingOnlineVoteUiUpdates()
        FlushPendingOfflineKeypadVoteUiUpdates()

        Dim reconciliation As VoteProjectionReconciliationResult =
            ReconcileParticipantVoteProjectionFromCanonicalResponses("Close")

        ' Answer grids take their projection per slide; other grids rebuild status, counters, rule
        ' result and results type from the canonical summary.
        If IsAnswerGridType() Then
            ApplyCanonicalAnswerGridProjection(_ActivePollSlideOrdinal)
        Else
            CalculatePollStatus()
            ApplyCanonicalVoteSummaryToResultCounters(reconciliation.CanonicalSummary)
            VotingRuleResult()
            SetResultsType()
            RaiseVotesCountUpdated()
        End If

        Return reconciliation
    End Function

    Private Async Sub PollingViewUpdateTimer_Tick(sender As Object, e As EventArgs) Handles PollingViewUpdateTimer.Tick
        ' True lets an overlapping tick be dropped instead of stacking up.
        Await ProcessPollingViewUpdateTimerTick(True)
    End Sub

#End Region

End Class
