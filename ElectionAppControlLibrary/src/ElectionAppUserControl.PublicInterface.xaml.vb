' Provides the control's public surface for a voting grid: display-setting properties, injection
' of the poll session, data managers and polling state, hub connection handling, and the read
' paths over recorded responses. Responses from earlier polling, custom entries or offline queues
' go into the single-vote or the multi-vote data manager, chosen by
' CurrentMultiVoteSettings.IsEnabled. Those writes and the snapshots taken after them happen under
' onlineVoteLock, and the RecordResponsesLocally event is raised after the lock is released.
' Participant regrouping by answer is either applied at once on the UI thread or debounced through
' a background-priority DispatcherTimer, and it only reorders DisplayParticipants when the
' computed order differs.
Imports System.ComponentModel
Imports System.Windows
Imports PollModels
Imports PollDataStore.InMenoryDataManagement

Partial Public Class ElectionAppUserControl
    Inherits System.Windows.Controls.UserControl
    Implements INotifyPropertyChanged
#Region "Properties"

    ''' <summary>
    ''' Setting this to True is overridden to False when IsNameExist is False, so the stored value
    ''' can differ from the value assigned.
    ''' </summary>
    Public Property ShowNames() As Boolean
        Get
            Return _ShowNames
        End Get
        Set(ByVal value As Boolean)
            _ShowNames = value
            If Not IsNameExist Then _ShowNames = False
            NotifyPropertyChanged("ShowNames")
            NotifyPropertyChanged("IsNameExist")
            ' VotingGridSettingsUpdated is raised only when both UpdateSettingsLocally and
            ' RestrictIndividualEvent are True; each setting setter below uses the same gate.
            If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then
                RaiseEvent VotingGridSettingsUpdated()
            End If

            ' Runs whenever the stored value ends up False, including when a True was forced off
            ' because no names exist.
            If Not _ShowNames Then
                ShowNamesCheckBox_Unchecked()
            End If
        End Set
    End Property

    Public Property DelaySubtotal() As Boolean
        Get
            Return _DelaySubtotal
        End Get
        Set(ByVal value As Boolean)
            _DelaySubtotal = value
            NotifyPropertyChanged("DelaySubtotal")
            If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then
                RaiseEvent VotingGridSettingsUpdated()
            End If
        End Set
    End Property

    ''' <summary>
    ''' ShowIndicator has no setter path of its own here; it is kept as the inverse of ShowAvatar,
    ''' so both notifications are raised.
    ''' </summary>
    Public Property ShowAvatar() As Boolean
        Get
            Return _ShowAvatar
        End Get
        Set(ByVal value As Boolean)
            _ShowAvatar = value
            _ShowIndicator = Not ShowAvatar
            NotifyPropertyChanged("ShowAvatar")
            NotifyPropertyChanged("ShowIndicator")
            If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then
                RaiseEvent VotingGridSettingsUpdated()
            End If
        End Set
    End Property

    Public Property ShowKeypadID() As Boolean
        Get
            Return _ShowKeypadID
        End Get
        Set(ByVal value As Boolean)
            _ShowKeypadID = value
            NotifyPropertyChanged("ShowKeypadID")
            If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then
                RaiseEvent VotingGridSettingsUpdated()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Resizes named layout elements directly, so TopTitleBar must already have at least two column
    ''' definitions when this is set.
    ''' </summary>
    Public Property ShowTotal() As Boolean
        Get
            Return _ShowTotal
        End Get
        Set(ByVal value As Boolean)
            _ShowTotal = value
            If value = False Then
                ' Collapsing column 0 to zero width and dropping the panel's minimum width hides
                ' the totals area entirely.
                Me.TopTitleBar.ColumnDefinitions(0).Width = New GridLength(0)
                Me.TotalResultsPanel.MinWidth = 0
            Else
                ' Restores column 0 by copying the width of column 1, so the totals column matches
                ' its neighbour rather than a fixed size.
                Me.TopTitleBar.ColumnDefinitions(0).Width = Me.TopTitleBar.ColumnDefinitions(1).Width
                Me.TotalResultsPanel.MinWidth = 40
            End If
            NotifyPropertyChanged("ShowTotal")
            If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then
                RaiseEvent VotingGridSettingsUpdated()
            End If
        End Set
    End Property

    Public Property ShowSubtotal() As Boolean
        Get
            Return _ShowSubtotal
        End Get
        Set(ByVal value As Boolean)
            _ShowSubtotal = value
            NotifyPropertyChanged("ShowSubtotal")
            If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then
                RaiseEvent VotingGridSettingsUpdated()
            End If
        End Set
    End Property

    Public Property ShowHeader() As Boolean
        Get
            Return _ShowHeader
        End Get
        Set(ByVal value As Boolean)
            _ShowHeader = value
            NotifyPropertyChanged("ShowHeader")
            If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then
                RaiseEvent VotingGridSettingsUpdated()
            End If
        End Set
    End Property

    Public Property BlockingEnabled() As Boolean
        Get
            Return _BlockingEnabled
        End Get
        Set(ByVal value As Boolean)
            ' AllowedGroupsStr depends on this flag, so its change is announced as well.
            _BlockingEnabled = value
            NotifyPropertyChanged("BlockingEnabled")
            NotifyPropertyChanged("AllowedGroupsStr")
        End Set
    End Property

    ''' <summary>
    ''' An empty or missing AllowedGroups produces a blocking message whatever BlockingEnabled is,
    ''' worded in past tense while reviewing. With groups present and blocking off, the result is an
    ''' empty string.
    ''' </summary>
    Public ReadOnly Property AllowedGroupsStr As String
        Get
            If AllowedGroups Is Nothing OrElse AllowedGroups.Count = 0 Then
                If IsReviewing Then
                    Return "All categories were blocked, so no votes were collected."
                Else
                    Return "All categories are being blocked from voting. Unblock some to be able to collect votes."
                End If
            End If

            Dim result = String.Empty
            If BlockingEnabled AndAlso AllowedGroups.Count > 0 Then
                ' For groups A, B and C this yields "Only A, B and C are allowed to vote."; for
                ' just A it yields "Only A is allowed to vote."
                If AllowedGroups.Count > 1 Then
                    result = String.Join(", ", AllowedGroups.Take(AllowedGroups.Count - 1))
                    result &= " and " & AllowedGroups.Last & " are"
                Else
                    result &= AllowedGroups.First & " is"
                End If
                result = String.Format("Only {0} allowed to vote.", result)
            End If
            Return result
        End Get
    End Property

#End Region

#Region "Public Interface"

    Public Property FlushPendingResponseOperationsAsync As Func(Of Task)

    ''' <summary>
    ''' True once a local poll service has been assigned.
    ''' </summary>
    Function IsPollServiceInitialized()
        Return _MyLocalPollService IsNot Nothing
    End Function

    ''' <summary>
    ''' Only the session and the active slide ordinal are stored; PolledCount becomes the ordinal
    ''' that the data managers are read and written against.
    ''' </summary>
    Public Sub SetPollingSession(ByVal pollSession As Session, localCredentials As Credential, Optional PolledCount As Integer = 0)
        Try

            _MyPollingSession = pollSession
            _ActivePollSlideOrdinal = PolledCount


        Catch ex As Exception
            HandleException(ex, "SetPollingSession()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Both managers must be set before any response is recorded, because recording and snapshot
    ''' methods pick one of them without a null check in the write paths.
    ''' </summary>
    Public Sub SetDataManagers(ByRef singleVoteManager As SingleVoteDataManager, ByRef MultiVoteManager As MultiVoteDataManager)
        MyMultiVoteDataManager = MultiVoteManager
        MySingleVoteDataManager = singleVoteManager
    End Sub

    Public Sub SetPollingState(ByRef _IsReviewing As Boolean, ByRef _IsPreviewing As Boolean, ByRef _IsPolling As Boolean)
        IsReviewing = _IsReviewing
        IsPreviewing = _IsPreviewing
        IsPolling = _IsPolling
    End Sub

    Public Sub UpdateTopicsThirdAnswerSettings(_Enable3rdAnswerOption As Boolean, _Count3rdAnswerVote As Boolean)
        Enable3rdAnswerOption = _Enable3rdAnswerOption
        Count3rdAnswerVote = _Count3rdAnswerVote
    End Sub

    ''' <summary>
    ''' Hiding also clears HasSummaryData, so a later SetGroupVoteSummaryEnabled(True) will not
    ''' reshow the summary until new summary data arrives.
    ''' </summary>
    Public Sub SetPollingSummaryVisibilty(ByRef _IsVisible As Boolean)
        If GroupVoteSummaryViewModel IsNot Nothing Then
            GroupVoteSummaryViewModel.IsVisible = _IsVisible

            If Not _IsVisible Then GroupVoteSummaryViewModel.HasSummaryData = False
        End If
    End Sub

    ''' <summary>
    ''' Enabling only reveals the summary when it already has data; disabling closes it through the
    ''' view model.
    ''' </summary>
    Public Sub SetGroupVoteSummaryEnabled(isEnabled As Boolean)
        If GroupVoteSummaryViewModel Is Nothing Then Return

        If isEnabled Then
            If GroupVoteSummaryViewModel.HasSummaryData Then GroupVoteSummaryViewModel.IsVisible = True
        Else
            GroupVoteSummaryViewModel.CloseSummary()
        End If
    End Sub


    ''' <summary>
    ''' Missing sidebar settings count as permission to show the summary.
    ''' </summary>
    Private Function ShouldShowGroupVoteSummary() As Boolean
        Return MainLayout.SideBarSettings Is Nothing OrElse MainLayout.SideBarSettings.ShowSummary
    End Function

    Public Sub SetSessionType(ByRef _IsHybrid As Boolean)
        IsHybrid = _IsHybrid
    End Sub

    Public Function getSingleVoteManager()
        Return MySingleVoteDataManager
    End Function

    Public Function getMultiVoteManager()
        Return MyMultiVoteDataManager
    End Function
    Public Function getActiveOrdinal()
        Return _ActivePollSlideOrdinal
    End Function

    ''' <summary>
    ''' Stored only; the responses are not applied until RecordPreviousPollingResponses is called.
    ''' </summary>
    Public Sub SetPreviousPollingResponses(ByVal responses As List(Of Response))
        Try
            _PreviousPollingResponses = responses
        Catch ex As Exception
            HandleException(ex, "SetPreviousPollingResponses()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Replays the stored earlier responses into the active manager for the current slide, using
    ''' the current question's overwrite rule, which requires QuestionViewModel.currentQuestion to
    ''' be set.
    ''' </summary>
    Public Sub RecordPreviousPollingResponses()
        Try
            If _PreviousPollingResponses Is Nothing OrElse _PreviousPollingResponses.Count <= 0 Then Return

            ' The snapshot is taken inside the lock so it reflects exactly the writes just made,
            ' and the event is raised outside it so handlers never run while onlineVoteLock is
            ' held.
            Dim responseSnapshot As List(Of Response) = Nothing
            SyncLock onlineVoteLock
                If CurrentMultiVoteSettings IsNot Nothing AndAlso CurrentMultiVoteSettings.IsEnabled Then
                    For Each _previousRes In _PreviousPollingResponses
                        MyMultiVoteDataManager.AddResponse(_ActivePollSlideOrdinal, _previousRes, QuestionViewModel.currentQuestion.VotingRule.VoteOverwrite, False, "")
                    Next
                Else
                    For Each _previousRes In _PreviousPollingResponses
                        MySingleVoteDataManager.AddResponse(_ActivePollSlideOrdinal, _previousRes, QuestionViewModel.currentQuestion.VotingRule.VoteOverwrite, "")
                    Next
                End If
                responseSnapshot = GetResponsesSnapshotForLocalPersistence()
            End SyncLock
            UpdateResponsesLocally(responseSnapshot)
        Catch ex As Exception
            HandleException(ex, "RecordPreviousPollingResponses()", False)
        End Try
    End Sub
    Public Property IsInternetConnceted As Boolean
        Get
            Return _IsInternetConnceted
        End Get
        Set(value As Boolean)
            _IsInternetConnceted = value
        End Set
    End Property
    ''' <summary>
    ''' Resends every queued offline response through the hub proxy stored by HubConnected, using
    ''' the local credential's join access key; ClickerParticipantResponseVM ends up holding the
    ''' last one sent.
    ''' </summary>
    Public Sub HubReconnected()

        If LastOfflineResponses IsNot Nothing Then
            For Each item In LastOfflineResponses
                'send remaining responses
                Me.ClickerParticipantResponseVM = New PollHubProxyForWPF.ClickerParticipantResponseViewModel() With {.AccessKey = MyLocalCredential.JoinAccessKey,
                    .ParticipantUniqueId = item.KeypadSerialNumber,
                    .AnswerOrdinal = item.SelectedAnswerOrdinal,
                    .WeightedResponse = CDbl(item.WeightedResponse),
                    .Timestamp = item.TimeStamp}
                CloudVoteProHubProxy.SendClickerParticipantResponse(Me.ClickerParticipantResponseVM)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Keeps the proxy for later resends in HubReconnected and marks the connection as up.
    ''' </summary>
    Public Sub HubConnected(ByRef OperatorPollHubProxy As PollHubProxyForWPF.PollHubProxy)
        CloudVoteProHubProxy = OperatorPollHubProxy
        IsInternetConnceted = True
    End Sub
    Public Sub HubDisconnect()
        IsInternetConnceted = False
    End Sub
    ''' <summary>
    ''' Builds a response for a keypad, using the keypad ID as both participant key and keypad ID,
    ''' stamped with the current local time.
    ''' </summary>
    Private Sub AddCustomResponses(SelectedAnswerOrdinal As Integer, KeypadID As Integer)
        Dim newRes = New Response() With {.SelectedAnswerOrdinal = SelectedAnswerOrdinal,
                                        .ParticipantKey = KeypadID,
                                        .KeypadID = KeypadID,
                                        .RecordedDateTime = Now}
        Dim responseSnapshot As List(Of Response) = Nothing
        ' Same locking pattern as RecordPreviousPollingResponses: write and snapshot under the
        ' lock, persist after releasing it.
        SyncLock onlineVoteLock
            If CurrentMultiVoteSettings IsNot Nothing AndAlso CurrentMultiVoteSettings.IsEnabled Then
                MyMultiVoteDataManager.AddResponse(_ActivePollSlideOrdinal, newRes, QuestionViewModel.currentQuestion.VotingRule.VoteOverwrite, False, "")
            Else
                MySingleVoteDataManager.AddResponse(_ActivePollSlideOrdinal, newRes, QuestionViewModel.currentQuestion.VotingRule.VoteOverwrite, "")
            End If
            responseSnapshot = GetResponsesSnapshotForLocalPersistence()
        End SyncLock
        UpdateResponsesLocally(responseSnapshot)
    End Sub

    ''' <summary>
    ''' Immediate mode applies grouping synchronously, blocking a background caller through
    ''' Dispatcher.Invoke until it finishes. Otherwise the request is posted with BeginInvoke and
    ''' debounced, so the caller does not wait.
    ''' </summary>
    Private Sub CheckAnswersGrouping(Optional immediate As Boolean = False)
        If immediate Then
            If Me.Dispatcher.CheckAccess() Then
                ApplyAnswersGrouping()
            Else
                Me.Dispatcher.Invoke(New Action(Sub() ApplyAnswersGrouping()))
            End If
        Else
            If Me.Dispatcher.CheckAccess() Then
                ScheduleAnswersGrouping()
            Else
                Me.Dispatcher.BeginInvoke(Sub() ScheduleAnswersGrouping())
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns without scheduling when grouping is off, the participant list is empty, or the grid
    ''' is either answers grid type.
    ''' </summary>
    Private Sub ScheduleAnswersGrouping()
        Dim groupingEligible = (CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid) Or (CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid)
        If Not GroupAnswers OrElse DisplayParticipants.Count = 0 OrElse groupingEligible Then Return

        ' The timer is created once, on first use, at Background priority so regrouping yields to
        ' input and rendering.
        If _AnswerGroupingTimer Is Nothing Then
            _AnswerGroupingTimer = New System.Windows.Threading.DispatcherTimer(System.Windows.Threading.DispatcherPriority.Background)
            _AnswerGroupingTimer.Interval = TimeSpan.FromMilliseconds(AnswerGroupingDebounceMs)
            AddHandler _AnswerGroupingTimer.Tick, AddressOf AnswerGroupingTimer_Tick
        End If

        ' Stopping and restarting the timer on every call pushes the tick back, so a burst of
        ' calls closer together than AnswerGroupingDebounceMs collapses into a single regroup
        ' after the last one.
        _AnswerGroupingPending = True
        _AnswerGroupingTimer.Stop()
        _AnswerGroupingTimer.Start()
    End Sub

    Private Sub AnswerGroupingTimer_Tick(sender As Object, e As EventArgs)
        ' Stopping first makes the timer one-shot; the pending flag guards against a tick arriving
        ' with no request outstanding.
        _AnswerGroupingTimer.Stop()
        If Not _AnswerGroupingPending Then Return

        _AnswerGroupingPending = False
        ApplyAnswersGrouping()
    End Sub

    ''' <summary>
    ''' Groups DisplayParticipants by response state and rebuilds the list in the order Abstain, No,
    ''' Yes, NotSet, keeping each participant's relative order within its state.
    ''' </summary>
    Private Sub ApplyAnswersGrouping()
        Dim groupingEligible = (CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid) Or (CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid)
        If Not GroupAnswers OrElse DisplayParticipants.Count = 0 OrElse groupingEligible Then Return

        Dim answersGrouped = DisplayParticipants.GroupBy(Function(p) p.ResponseState).ToDictionary(Of GridParticipant.ResponseStateEnumeration, List(Of GridParticipant))(Function(g) g.Key, Function(g) g.ToList())
        ' When no participant is in Abstain, No or Yes, there is nothing to group by, so the list
        ' is left alone.
        If Not ((answersGrouped.ContainsKey(GridParticipant.ResponseStateEnumeration.Abstain) AndAlso answersGrouped(GridParticipant.ResponseStateEnumeration.Abstain).Count > 0) OrElse (answersGrouped.ContainsKey(GridParticipant.ResponseStateEnumeration.No) AndAlso answersGrouped(GridParticipant.ResponseStateEnumeration.No).Count > 0) OrElse (answersGrouped.ContainsKey(GridParticipant.ResponseStateEnumeration.Yes) AndAlso answersGrouped(GridParticipant.ResponseStateEnumeration.Yes).Count > 0)) Then Return

        Dim groupedList As New List(Of GridParticipant)
        For Each stateKey As GridParticipant.ResponseStateEnumeration In {GridParticipant.ResponseStateEnumeration.Abstain, GridParticipant.ResponseStateEnumeration.No, GridParticipant.ResponseStateEnumeration.Yes, GridParticipant.ResponseStateEnumeration.NotSet}
            If answersGrouped.ContainsKey(stateKey) Then
                groupedList.AddRange(answersGrouped(stateKey))
            End If
        Next

        ' Compares by reference position so an already grouped list causes no collection changes.
        ' For example, [Yes1, NotSet1, No1] becomes [No1, Yes1, NotSet1], which differs at index
        ' 0.
        Dim orderChanged = Not (DisplayParticipants.Count = groupedList.Count)
        If Not orderChanged Then
            For i = 0 To groupedList.Count - 1
                If Not Object.ReferenceEquals(DisplayParticipants(i), groupedList(i)) Then
                    orderChanged = True
                    Exit For
                End If
            Next
        End If

        If Not orderChanged Then Return

        Dim applyOrder As Action = Sub()
                                       PreserveSelection(Sub()
                                                             If Me.CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid Then
                                                                 SwitchGridType(ElectionAppEnums.VotingGridTypeEnum.AnswersGrid, [raiseEvent]:=False)
                                                             End If
                                                             ' Removing and re-adding each item in grouped order
                                                             ' moves it to the end, so after the loop the
                                                             ' collection's order matches groupedList while the
                                                             ' same instances stay in it.
                                                             For Each item In groupedList
                                                                 DisplayParticipants.Remove(item)
                                                                 DisplayParticipants.Add(item)
                                                             Next
                                                         End Sub)
                                   End Sub

        ' The reorder touches a UI-bound collection, so it runs on the application dispatcher,
        ' directly when already there or posted otherwise.
        If Application.Current.Dispatcher.CheckAccess() Then
            applyOrder()
        Else
            Application.Current.Dispatcher.BeginInvoke(applyOrder)
        End If
    End Sub

    ''' <summary>
    ''' Callers in this file hold onlineVoteLock while calling this. Each non-null response is
    ''' cloned so handlers of RecordResponsesLocally receive objects separate from the ones the
    ''' managers keep; a null response list yields an empty snapshot.
    ''' </summary>
    Private Function GetResponsesSnapshotForLocalPersistence() As List(Of Response)
        Dim responses As List(Of Response)
        If CurrentMultiVoteSettings IsNot Nothing AndAlso CurrentMultiVoteSettings.IsEnabled Then
            responses = MyMultiVoteDataManager.GetResponses(_ActivePollSlideOrdinal)
        Else
            responses = MySingleVoteDataManager.GetResponses(_ActivePollSlideOrdinal)
        End If

        If responses Is Nothing Then Return New List(Of Response)

        Dim snapshot As New List(Of Response)(responses.Count)
        For Each response As Response In responses
            If response Is Nothing Then Continue For
            snapshot.Add(CloneResponseForLocalPersistence(response))
        Next

        Return snapshot
    End Function

    ''' <summary>
    ''' Only the listed properties are carried over, and ResponseHistory gets its own list so
    ''' changes to the original history do not show in the clone.
    ''' </summary>
    Private Function CloneResponseForLocalPersistence(response As Response) As Response
        Return New Response() With {
            .Id = response.Id,
            .SessionKey = response.SessionKey,
            .PollID = response.PollID,
            .ParticipantKey = response.ParticipantKey,
            .SelectedAnswerOrdinal = response.SelectedAnswerOrdinal,
            .KeypadID = response.KeypadID,
            .ResponseHistory = If(response.ResponseHistory IsNot Nothing,
                                  New List(Of Integer)(response.ResponseHistory),
                                  Nothing),
            .RecordedDateTime = response.RecordedDateTime,
            .VideoTime = response.VideoTime,
            .GroupName = response.GroupName
        }
    End Function

    ''' <summary>
    ''' When no snapshot is passed, one is built here without taking onlineVoteLock; the callers in
    ''' this file pass the snapshot they took under the lock.
    ''' </summary>
    Private Sub UpdateResponsesLocally(Optional responses As List(Of Response) = Nothing)
        Try
            Dim snapshot = If(responses, GetResponsesSnapshotForLocalPersistence())
            RaiseEvent RecordResponsesLocally(snapshot)
        Catch ex As Exception
            HandleException(ex, "UpdateResponsesLocally()", False)
        End Try
    End Sub
    Private Function IsAnswerGridType() As Boolean
        Return CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid OrElse CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid
    End Function

    ''' <summary>
    ''' Returns a new list over the manager's response objects for the active slide, read under the
    ''' lock. A missing manager or any exception gives an empty list.
    ''' </summary>
    Private Function GetCanonicalResponsesSnapshot() As List(Of Response)
        Try
            SyncLock onlineVoteLock
                If CurrentMultiVoteSettings IsNot Nothing AndAlso CurrentMultiVoteSettings.IsEnabled Then
                    If MyMultiVoteDataManager Is Nothing Then Return New List(Of Response)
                    Return MyMultiVoteDataManager.GetResponses(_ActivePollSlideOrdinal).ToList
                End If

                If MySingleVoteDataManager Is Nothing Then Return New List(Of Response)
                Return MySingleVoteDataManager.GetResponses(_ActivePollSlideOrdinal).ToList
            End SyncLock
        Catch ex As Exception
            HandleException(ex, "GetCanonicalResponsesSnapshot()", False)
        End Try
        Return New List(Of Response)
    End Function

    ''' <summary>
    ''' Counts responses by ordinal: 1 is Yes, 2 is No, 3 is Abstain. Ordinals of zero or less are
    ''' skipped entirely, while higher ordinals count toward Total only. For ordinals [1, 1, 2, 0,
    ''' 4] the result is Total 4, Yes 2, No 1, Abstain 0.
    ''' </summary>
    Private Function GetCanonicalVoteSummary(Optional responses As List(Of Response) = Nothing) As CanonicalVoteSummary
        Dim summary As New CanonicalVoteSummary()
        Dim snapshot = If(responses, GetCanonicalResponsesSnapshot())

        For Each response In snapshot
            If response Is Nothing OrElse response.SelectedAnswerOrdinal <= 0 Then Continue For

            summary.Total += 1
            Select Case response.SelectedAnswerOrdinal
                Case 1
                    summary.Yes += 1
                Case 2
                    summary.No += 1
                Case 3
                    summary.Abstain += 1
            End Select
        Next

        Return summary
    End Function

    ''' <summary>
    ''' Reads a given slide rather than the active one, so callers can build answer grids for any
    ''' slide.
    ''' </summary>
    Private Function GetAnswerGridCanonicalResponsesSnapshot(pollSlideOrdinal As Integer, applyFixedVoteFilter As Boolean) As List(Of Response)
        Try
            SyncLock onlineVoteLock
                If CurrentMultiVoteSettings IsNot Nothing AndAlso CurrentMultiVoteSettings.IsEnabled Then
                    If MyMultiVoteDataManager Is Nothing Then Return New List(Of Response)

                    ' Outside live polling, when fixed votes are required and the caller asks for
                    ' the filter, the slide's response dictionary is passed to
                    ' RemoveResponsesNotEqualToMaxResponse with MaxVotes before the responses are
                    ' read.
                    If applyFixedVoteFilter AndAlso CurrentMultiVoteSettings.IsFixedVotesRequired AndAlso Not IsPolling Then
                        Dim responseDict = MyMultiVoteDataManager.GetResponseDictionary(pollSlideOrdinal)
                        RemoveResponsesNotEqualToMaxResponse(responseDict, CurrentMultiVoteSettings.MaxVotes)
                    End If

                    ' A null result from the manager is turned into an empty list, so callers
                    ' always get a list.
                    Return If(MyMultiVoteDataManager.GetResponses(pollSlideOrdinal), New List(Of Response)).ToList
                End If

                If MySingleVoteDataManager Is Nothing Then Return New List(Of Response)
                Return If(MySingleVoteDataManager.GetResponses(pollSlideOrdinal), New List(Of Response)).ToList
            End SyncLock
        Catch ex As Exception
            HandleException(ex, "GetAnswerGridCanonicalResponsesSnapshot()", False)
        End Try
        Return New List(Of Response)
    End Function
#End Region
End Class
