' This part of the AppScreen window holds the election screen's settings and connects the operator
' poll hub proxy's events to the UI. Vote add and remove events, and participant join and leave
' events, are packed into batch operations and queued through EnqueueResponseOperation and
' EnqueueParticipantOperation instead of being applied on the spot. Most other hub events are
' posted to the window's Dispatcher with BeginInvoke, so their UI work runs later on the
' dispatcher thread. At join time two concurrent maps record each polling participant id's unique
' id and keypad serial number, so a later leave event that carries only the polling id can still
' be resolved. Many handlers act only when AppStateModel.PollingAppType is ElectionsTownvote, and
' the hub handlers report exceptions through HandleExceptionOnUiThread with a context label.
Imports System.Collections.Concurrent
Imports System.Threading
Imports System.Windows.Threading
Imports ElectionAppControlLibrary
Imports LoggingLibrary
Imports MelreTor.ViewModels.PollingHub
Imports EZVOTEConnect.DorravoCloudVoteEnums
Imports Newtonsoft.Json
Imports PollHubProxyForWPF
Imports PollHubProxyForWPF.ViewModel
Imports PollModels

Namespace MelvoZa
''' <summary>
''' Interaction logic for AppScreen.xaml
''' </summary>
Partial Public Class AppScreen
    Inherits System.Windows.Window
    Implements System.IDisposable

    ' Private Declares
    Private Const ResponseOperationAdd As String = "ADD"
    ''' <summary>
    ''' These values tag ResponseBatchOp.Type: ADD comes from SaveVoteEvent, REMOVE from
    ''' RemoveVoteEvent and REMOVE_ALL from RemoveAllVotesEvent.
    ''' </summary>
    Private Const ResponseOperationRemove As String = "REMOVE"
    Private Const ResponseOperationRemoveAll As String = "REMOVE_ALL"

    ''' <summary>
    ''' TownVoteParticipantJoined fills this map and TownVoteParticipantLeft reads it. It is
    ''' concurrent because hub events may arrive on threads other than the UI thread. Because TryAdd
    ''' keeps the first value stored for a key, a second join under the same polling id does not
    ''' replace the unique id.
    ''' </summary>
    Private _PollingIdToUniqueIdMap As New ConcurrentDictionary(Of Integer, String)
    ''' <summary>
    ''' An entry is added only when the join data holds a non-empty KeypadSerialNumber, so a polling
    ''' id can appear in the unique-id map without appearing here.
    ''' </summary>
    Private _PollingIdToSnMap As New ConcurrentDictionary(Of Integer, String)

    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to this proxy's events. Assigning a different
    ''' proxy instance moves every handler to the new instance automatically.
    ''' </summary>
    Private WithEvents OperatorPollHubProxy As PollHubProxyForWPF.PollHubProxy

    Private _ReportTypeList As New List(Of ReportType)
    Private _SortingOnlineColumn As String
    Private _SortingOfflineColumn As String
    Private _SortOfflineDirection As System.ComponentModel.ListSortDirection
    Private _SortOnlineDirection As System.ComponentModel.ListSortDirection
    Private _IsOnlineTab As Boolean
    Private _OfflineSupport As Boolean
    Private _SortingEnabled As Boolean
    Private _IsProjectorViewEnabled As Boolean
    Private _IsWebProjectorAllowed As Boolean
    Private Shared _KeypadSN As String

    Private ElectionParticipantListViewModel As ElectionAppControlLibrary.ElectionParticipantListViewModel
    Private MyActiveElectionAppUserControl As ElectionAppControlLibrary.ElectionAppUserControl
    Private CurrentPreVoteVM As PreVoteViewModel


#Region "Election Public Declares"
    Public Property ReportTypeList As List(Of ReportType)
        Get
            Return _ReportTypeList
        End Get
        Set(value As List(Of ReportType))
            _ReportTypeList = value
        End Set
    End Property

    Public Property SortingOnlineColumn As String
        Get
            Return _SortingOnlineColumn
        End Get
        Set(value As String)
            _SortingOnlineColumn = value
        End Set
    End Property

    Public Property SortingOfflineColumn As String
        Get
            Return _SortingOfflineColumn
        End Get
        Set(value As String)
            _SortingOfflineColumn = value
        End Set
    End Property

    Public Property SortOfflineDirection As System.ComponentModel.ListSortDirection
        Get
            Return _SortOfflineDirection
        End Get
        Set(value As System.ComponentModel.ListSortDirection)
            _SortOfflineDirection = value
        End Set
    End Property

    Public Property SortOnlineDirection As System.ComponentModel.ListSortDirection
        Get
            Return _SortOnlineDirection
        End Get
        Set(value As System.ComponentModel.ListSortDirection)
            _SortOnlineDirection = value
        End Set
    End Property

    Public Property IsOnlineTab As Boolean
        Get
            Return _IsOnlineTab
        End Get
        Set(value As Boolean)
            _IsOnlineTab = value
        End Set
    End Property

    Public Property OfflineSupport As Boolean
        Get
            Return _OfflineSupport
        End Get
        Set(value As Boolean)
            _OfflineSupport = value
        End Set
    End Property

    Public Property SortingEnabled As Boolean
        Get
            Return _SortingEnabled
        End Get
        Set(value As Boolean)
            _SortingEnabled = value
        End Set
    End Property
#End Region

#Region "Property Change Notification"

    ''' <summary>
    ''' The setter clears the reviewing and previewing flags before it stores the new value, so
    ''' switching the projector view on or off always leaves the election control out of review and
    ''' preview mode. If MyElectionAppUserControl is Nothing, the clearing is skipped, but
    ''' SetProjectorEnabled still runs.
    ''' </summary>
    Public Property IsProjectorViewEnabled As Boolean
        Get
            Return _IsProjectorViewEnabled
        End Get

        Set(IsEnabled As Boolean)
            If MyElectionAppUserControl IsNot Nothing Then
                MyElectionAppUserControl.IsReviewing = False
                MyElectionAppUserControl.IsPreviewing = False
            End If
            _IsProjectorViewEnabled = IsEnabled
            SetProjectorEnabled(IsEnabled)
        End Set

    End Property

    Public Property IsWebProjectorAllowed As Boolean
        Get
            Return _IsWebProjectorAllowed
        End Get

        Set(value As Boolean)
            _IsWebProjectorAllowed = value
        End Set
    End Property
#End Region

#Region "HubProxy"
    ''' <summary>
    ''' The vote is queued only in Townvote mode and is dropped in every other mode. The hub
    ''' timestamp travels with the ADD operation, so the queued vote keeps the time at which it was
    ''' saved.
    ''' </summary>
    Public Sub HubSaveVote(participantKey As String, ans As Integer, timeStamp As DateTime) Handles OperatorPollHubProxy.SaveVoteEvent
        Try
            If AppStateModel.PollingAppType = PollingAppType.ElectionsTownvote Then
                EnqueueResponseOperation(New ResponseBatchOp With {.Type = ResponseOperationAdd, .ParticipantKey = participantKey, .AnswerOrdinal = ans, .TimeStamp = timeStamp})
            End If
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "HubSaveVote")
        End Try
    End Sub

    ''' <summary>
    ''' This handles the removal of a single answer. The answer ordinal is queued with the operation
    ''' so that only that choice is removed for the participant.
    ''' </summary>
    Public Sub HubRemoveVote(participantKey As String, ans As Integer) Handles OperatorPollHubProxy.RemoveVoteEvent
        Try
            If AppStateModel.PollingAppType = PollingAppType.ElectionsTownvote Then
                EnqueueResponseOperation(New ResponseBatchOp With {.Type = ResponseOperationRemove, .ParticipantKey = participantKey, .AnswerOrdinal = ans})
            End If
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "HubRemoveVote")
        End Try
    End Sub


    ''' <summary>
    ''' This overload has the same name as the single-answer handler but is bound to
    ''' RemoveAllVotesEvent by its Handles clause. It queues REMOVE_ALL with no answer ordinal.
    ''' </summary>
    Public Sub HubRemoveVote(participantKey As String) Handles OperatorPollHubProxy.RemoveAllVotesEvent
        Try
            If AppStateModel.PollingAppType = PollingAppType.ElectionsTownvote Then
                EnqueueResponseOperation(New ResponseBatchOp With {.Type = ResponseOperationRemoveAll, .ParticipantKey = participantKey})
            End If
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "HubRemoveVote")
        End Try
    End Sub

    ''' <summary>
    ''' The call goes directly to the active election control and is not queued. If that control is
    ''' Nothing, the resulting exception is caught and reported like any other.
    ''' </summary>
    Public Sub RemoveOnlineResponse(participantKey As String, ans As Integer)
        Try
            MyActiveElectionAppUserControl.OnlineResponseRemoved(participantKey, ans)
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "RemoveOnlineResponse")
        End Try
    End Sub

    ''' <summary>
    ''' The same polling data id is pushed to every election control that
    ''' GetAllElectionAppUserControls returns, so inactive controls also carry the session id.
    ''' </summary>
    Public Sub SetSessionPollingDataId(_pollingDataId As String)
        Try
            Dim allAppUserControls As List(Of ElectionAppUserControl) = GetAllElectionAppUserControls()
            allAppUserControls.ForEach(Sub(appUserCtrl) appUserCtrl.PollingDataId = _pollingDataId)
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "SetSessionPollingDataId")
        End Try
    End Sub

    Public Sub RemoveOnlineResponses(participantKey As String)
        Try
            MyActiveElectionAppUserControl.OnlineResponsesRemoved(participantKey)
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "RemoveOnlineResponses")
        End Try
    End Sub

    ''' <summary>
    ''' BeginInvoke returns at once, so this Try covers only the scheduling step. An exception
    ''' raised inside HandleHubJoinParticipantToPollingSessionComplete is not caught here.
    ''' </summary>
    Public Sub OnJoinParticipantToPollingSessionComplete() Handles OperatorPollHubProxy.OnJoinParticipantToPollingSessionComplete
        Try
            Me.Dispatcher.BeginInvoke(New ThreadStart(AddressOf HandleHubJoinParticipantToPollingSessionComplete), System.Windows.Threading.DispatcherPriority.Normal)
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "OnJoinParticipantToPollingSessionComplete")
        End Try
    End Sub

    ''' <summary>
    ''' ParameterizedThreadStart passes the session header to the handler as an Object argument when
    ''' the dispatcher runs it at Normal priority.
    ''' </summary>
    Public Sub OnKeypadHubPollingSessionHeaderChanged(targetPollingSessionHeader As SessionHeader) Handles OperatorPollHubProxy.OnPollingSessionHeaderChanged
        Try
            Me.Dispatcher.BeginInvoke(New ParameterizedThreadStart(AddressOf HandleKeypadHubPollingSessionHeaderChanged), System.Windows.Threading.DispatcherPriority.Normal, targetPollingSessionHeader)
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "OnKeypadPollingSessionHeaderChanged")
        End Try
    End Sub

    ''' <summary>
    ''' When Adhoc Slide Added in running Election Question
    ''' </summary>
    ''' <param name="slide"></param>
    ''' <remarks></remarks>
    Public Sub OnAdhocSlideAdded(slide As TemplateSlideViewModel) Handles OperatorPollHubProxy.AdhocSlideAddedEvent
        ' This runs only in Townvote mode. It sends the current group block list to the hub, posts
        ' the hiding of both long-operation popups to the dispatcher, and then reapplies
        ' participant state for the newly added slide. The state loops run on the calling thread
        ' rather than through the dispatcher.
        Dim sourceRow As DataRow
        Try
            If AppStateModel.PollingAppType = PollingAppType.ElectionsTownvote Then
                UpdateBlockedGroupParticipants(ElectionAppUserControl.BlockedGroupParticipants)
                Me.Dispatcher.BeginInvoke(New VoidNoArgDelegate(Sub()
                                                                    HideLongOperationPopup()
                                                                End Sub))
                Me.Dispatcher.BeginInvoke(New VoidNoArgDelegate(Sub()
                                                                    OperatorPanel.HideLongOperationPopup()
                                                                End Sub))

                If MyActiveElectionAppUserControl.MyParticipants.Count > 0 Then
                    If OperatorPanel.JoinedParticipants.Rows.Count > 0 Then
                        ' Column 1 of each JoinedParticipants row is passed as the participant
                        ' identifier. This loop runs only when the active control already has
                        ' participants.
                        For Each sourceRow In OperatorPanel.JoinedParticipants.Rows
                            MyActiveElectionAppUserControl.SetParticipantState(sourceRow.ItemArray(1))
                        Next
                    End If

                End If

                If CurrentPreVoteVM IsNot Nothing AndAlso CurrentPreVoteVM.AllParticipantsList.Count > 0 Then
                    If OperatorPanel.JoinedParticipants.Rows.Count > 0 Then
                        For Each participantRow As DataRow In OperatorPanel.JoinedParticipants.Rows
                            ' The pre-vote check is made again for each row. If the current
                            ' election question is not a pre-vote question, the loop visits every
                            ' row without changing anything.
                            If MyElectionMainAppUserControl.QuestionViewModel._currentElectionQuestion.IsPreVote Then
                                CurrentPreVoteVM.SetParticipantState(participantRow.ItemArray(1))
                            End If
                        Next
                    End If


                End If
            End If
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "OnAdhocSlideAdded")
        End Try
    End Sub

    ''' <summary>
    ''' The hub call is posted to the dispatcher instead of being made directly. This method has no
    ''' Try of its own, so callers get no error from it and any failure happens later on the
    ''' dispatcher thread.
    ''' </summary>
    Public Sub UpdateBlockedGroupParticipants(blockedParticipants As List(Of String))
        Me.Dispatcher.BeginInvoke(New VoidNoArgDelegate(Sub()
                                                            OperatorPollHubProxy.UpdateBlockedParticipants(blockedParticipants, CommonComponents.MyCloudCredential.JoinAccessKey)
                                                        End Sub))
    End Sub

    ''' <summary>
    ''' The null-conditional call does nothing if OperatorPanel has not been created, so a late
    ''' request that arrives before the panel exists is ignored.
    ''' </summary>
    Public Sub TownVoteLateParticipantRequest(vpvm As ValidateParticipantViewModel) Handles OperatorPollHubProxy.LateParticipantApprovalRequest
        Try
            If AppStateModel.PollingAppType = PollingAppType.ElectionsTownvote Then
                Me.Dispatcher.BeginInvoke(New VoidNoArgDelegate(Sub()
                                                                    OperatorPanel?.AddLateParticipant(vpvm)
                                                                End Sub))
            End If
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "TownVoteLateParticipantRequest")
        End Try
    End Sub

    Public Sub TownVoteLatecomerApproved(hashString As String) Handles OperatorPollHubProxy.NewLatecomerApproved
        Try
            Me.Dispatcher.BeginInvoke(New VoidNoArgDelegate(Sub()
                                                                OperatorPanel?.ApproveLatecomer(hashString)
                                                            End Sub))
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "TownVoteLatecomerApproved")
        End Try
    End Sub

    ''' <summary>
    ''' Each active participant passes through the same path as a live join. ParticipantDataList is
    ''' passed as Nothing. When an entry's ParticipantData is Nothing, the join handler makes one
    ''' API lookup for that participant.
    ''' </summary>
    Public Sub PopulateActiveParticipantsEvent_Handler(activeParticipantViewModels As List(Of ActiveParticipantViewModel)) Handles OperatorPollHubProxy.PopulateActiveParticipantsEvent
        Try
            For Each activeParticipantViewModel In activeParticipantViewModels
                TownVoteParticipantJoined(activeParticipantViewModel.ParticipantId, Nothing, activeParticipantViewModel.HasCompleted, activeParticipantViewModel.ParticipantData)
            Next
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "PopulateActiveParticipantsEvent_Handler")
        End Try
    End Sub

    ''' <summary>
    ''' Join data comes either from the event or, when the event carries none, from
    ''' GetPLJoinedParticipantInfo, whose "message" entry is deserialized as a JSON list. The first
    ''' entry's ParticipantUniqueId identifies the participant, and the method exits silently when
    ''' there is no entry or that id is empty. The two blocked flags are worked out separately, and
    ''' the assembled data is queued as a JOIN operation.
    ''' </summary>
    Public Sub TownVoteParticipantJoined(pollingParticipantId As Integer, participantDataList As List(Of PollHubProxyForWPF.ParticipantData), finished As Boolean, GetPLJoinSessionDataVM As List(Of PollHubProxyForWPF.GetPLJoinSessionDataVM)) Handles OperatorPollHubProxy.NewParticipantJoined
        Try

            If AppStateModel.PollingAppType = PollingAppType.ElectionsTownvote Then
                Dim gpljsdvList As New List(Of GetPLJoinSessionDataViewModel)()
                If GetPLJoinSessionDataVM Is Nothing Then
                    Dim ParticipantInfoAPIResult As Dictionary(Of String, Object) = PollingHubService.GetPLJoinedParticipantInfo(pollingParticipantId.ToString, MyCloudCredential.JoinAccessKey)
                    gpljsdvList = JsonConvert.DeserializeObject(Of List(Of GetPLJoinSessionDataViewModel))(ParticipantInfoAPIResult("message").ToString())
                Else
                    gpljsdvList = GetPLJoinSessionDataVM.Select(Of GetPLJoinSessionDataViewModel)(Function(x) New GetPLJoinSessionDataViewModel() With {
                                            .ParticipantUniqueId = x.ParticipantUniqueId,
                                            .Key = x.Key,
                                            .Value = x.Value
                                            }).ToList()
                End If

                Dim gpljsdvPL As GetPLJoinSessionDataViewModel = gpljsdvList.FirstOrDefault()
                ' Returning at this point means no map entry is recorded, so a later leave event
                ' for this polling id is only logged.
                If gpljsdvPL Is Nothing OrElse String.IsNullOrEmpty(gpljsdvPL.ParticipantUniqueId) Then Exit Sub

                Dim uniqueId As String = gpljsdvPL.ParticipantUniqueId
                _PollingIdToUniqueIdMap.TryAdd(pollingParticipantId, uniqueId)

                Dim keypadSerialNumber As String = gpljsdvList.FirstOrDefault(Function(x) x.Key = "KeypadSerialNumber")?.Value
                If Not String.IsNullOrEmpty(keypadSerialNumber) Then
                    _PollingIdToSnMap.TryAdd(pollingParticipantId, keypadSerialNumber)
                End If

                Dim blocked As Boolean = False
                ' Group blocking is checked only while the active control is polling. Outside
                ' polling, IsGroupBlocked is always False.
                If MyActiveElectionAppUserControl.IsPolling Then
                    blocked = ElectionAppUserControl.BlockedGroupParticipants.Contains(uniqueId)
                End If

                ' This receives the raw event data, which is Nothing when the data was fetched
                ' from the API.
                Dim onlineParticipantListViewModel As Dictionary(Of String, String) = ElectionParticipantListViewModel.GetOnlineParticipantData(uniqueId, GetPLJoinSessionDataVM)
                If onlineParticipantListViewModel IsNot Nothing Then
                    For Each kvpParticipant In onlineParticipantListViewModel
                        ' Keys that are already present in the join data take priority. For
                        ' example, if the join data has Name and KeypadSerialNumber and the online
                        ' data has Name and Email, only Email is added.
                        If Not gpljsdvList.Any(Function(gpljsdv) gpljsdv.Key = kvpParticipant.Key) Then
                            gpljsdvList.Add(New GetPLJoinSessionDataViewModel With {.Key = kvpParticipant.Key, .Value = kvpParticipant.Value})
                        End If
                    Next
                End If
                Dim IsBlockedUser = ElectionAppUserControl.BlockedParticipants.Contains(uniqueId)

                EnqueueParticipantOperation(New ParticipantBatchOp With {.Type = "JOIN",
                                                                         .JoinData = gpljsdvList,
                                                                         .IsBlocked = IsBlockedUser,
                                                                         .IsGroupBlocked = blocked,
                                                                         .PollingId = pollingParticipantId})
            End If
        Catch ex As Exception
            ' The label is built by joining the id directly to the text, so polling id 42 produces
            ' "42PollingParticipantId get".
            HandleExceptionOnUiThread(ex, pollingParticipantId.ToString() & "PollingParticipantId get")
        End Try
    End Sub

    Public Sub TownVoteParticipantReject(hashString As String) Handles OperatorPollHubProxy.NewParticipantReject
        Try
            Me.Dispatcher.BeginInvoke(New VoidNoArgDelegate(Sub()
                                                                OperatorPanel?.RemoveLateParticipant(hashString)
                                                            End Sub))
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "TownVoteParticipantReject")
        End Try
    End Sub

    ''' <summary>
    ''' This is Shared, so one value is shared by all AppScreen instances rather than held per
    ''' window.
    ''' </summary>
    Public Shared Property KeypadSN As String
        Get
            Return _KeypadSN
        End Get
        Set(value As String)
            _KeypadSN = value
        End Set
    End Property

#End Region
    ''' <summary>
    ''' When the polling id is missing from the map, TryGetValue sets uniqueId to Nothing.
    ''' String.IsNullOrEmpty is then True, so after the log entry no LEAVE operation is queued.
    ''' </summary>
    Public Sub TownVoteParticipantLeft(pollingParticipantId As Integer) Handles OperatorPollHubProxy.ParticipantLeft
        Try
            Dim uniqueId As String = ""
            Dim keypadSerialNumber As String = ""
            If _PollingIdToUniqueIdMap.TryGetValue(pollingParticipantId, uniqueId) Then
                _PollingIdToSnMap.TryGetValue(pollingParticipantId, keypadSerialNumber)
            Else
                _Loger.LogInformation("ParticipantLeaveMappingMissing()", " PollingParticipantId : " & pollingParticipantId)
            End If
            If Not String.IsNullOrEmpty(uniqueId) Then
                EnqueueParticipantOperation(New ParticipantBatchOp With {.Type = "LEAVE", .LeaveId = uniqueId, .PollingId = pollingParticipantId})
            End If

        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "TownVoteParticipantLeft")
        End Try
    End Sub

End Class
End Namespace
