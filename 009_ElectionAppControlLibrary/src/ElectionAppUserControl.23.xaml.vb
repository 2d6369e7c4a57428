Imports PollModels
Imports System.ComponentModel
Imports CloudVoteAPIClientLibrary
Imports Newtonsoft.Json
Imports System.Text.RegularExpressions
Imports CloudVoteAPIViewModels.ViewModels
Imports System.Windows.Threading
Imports System.Threading.Tasks
Imports HardwarePollingManager
Imports System.Data

Partial Public Class ElectionAppUserControl

#Region "Election App-User"
    ''' <summary>
    ''' This will clear any response from the last voting interval and starts recording responses
    ''' for the new voting session.  
    ''' </summary>
    Private Async Function RecordNewResponses() As Task


        Try
            Dim olstUpdateParticipants As New System.ComponentModel.BindingList(Of PollModels.Response)
            ' Default to the cloud participant collection so offline walk-ins without hardware easy accounts
            ' can still display descriptors and weights in the vote summary once the active clicker layer is
            ' unavailable or no longer contains that identity.
            Dim activeParticipants = Me.MyParticipants.Where(
                Function(p) (p.ActiveState = GridParticipant.ActiveStateEnumeration.Active OrElse
                            p.ActiveState = GridParticipant.ActiveStateEnumeration.Undefined) AndAlso
                            p.IsOnlineParticipant).ToList()
            ' GroupBy before ToDictionary keeps only the first active online participant for each
            ' keypad ID, so two participants sharing a keypad ID do not throw on a duplicate key.
            ' Null entries are dropped first.
            Dim activePaticipantsByKPID As Dictionary(Of Integer, GridParticipant) =
                activeParticipants.Where(Function(p) p IsNot Nothing).GroupBy(Function(p) p.KeypadID).ToDictionary(Function(group) group.Key, Function(group) group.First())
            ' This map is built from every participant, not only the active ones. Blank or
            ' non-numeric serial numbers are skipped, and on a duplicate serial the first
            ' participant wins.
            Dim activeParticipantsBySerialNumber As New Dictionary(Of Integer, GridParticipant)()
            For Each participant As GridParticipant In Me.MyParticipants
                If participant Is Nothing OrElse String.IsNullOrWhiteSpace(participant.KeypadSerialNumber) Then
                    Continue For
                End If

                Dim participantSerial As Integer
                If Integer.TryParse(participant.KeypadSerialNumber, participantSerial) AndAlso Not activeParticipantsBySerialNumber.ContainsKey(participantSerial) Then
                    activeParticipantsBySerialNumber.Add(participantSerial, participant)
                End If
            Next

            Dim pollingManager = Me.MyHardwarePollingManager
            ' Without a polling manager nothing is recorded and the previous response lists are
            ' left as they were.
            If pollingManager Is Nothing Then Exit Function

            Dim isDemoMode As Boolean = pollingManager.DemoMode
            Dim isAnswerPoll As Boolean = Me.CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid
            Dim demoVotesCount = Me.DemoVotesCount

            ' Hardware polling runs on a thread-pool thread so the caller is not blocked.
            ' DemoMode, the grid type and the demo count are read beforehand, but
            ' MultipleVotesReset is read inside the lambda on the pool thread.
            Dim responses As List(Of HardwarePollingManager.Response) = Await Task.Run(Function()
                                                                                           Return pollingManager.RecordNewResponses(
                                                                                               isDemoMode,
                                                                                               Me.MultipleVotesReset,
                                                                                               isAnswerPoll, demoVotesCount)
                                                                                       End Function)
            SyncLock Me._PollingResponses
                Me._PollingResponses = New BindingList(Of HardwarePollingManager.Response)(responses)
            End SyncLock

            ' Offline/my read responses (Keypad/Easy) are immediately processed as
            ' cloud responses. In response processing, we are creating a JSON prop and firing that json
            ' When we fire that JSON to server, if there is respose of the cloud walk in user, server incrments the 
            ' display participant there by keeping my read and cloud response in sync. 
            If Me.OfflineSupport AndAlso Me.IsHybrid AndAlso Not Me.MyHardwarePollingManager.DemoMode Then
                ' Only responses whose keypad ID matches an active online participant produce an
                ' operation. The whole batch is applied once after the loop.
                Dim offlineOperations As New List(Of OnlineResponseOperation)
                For Each response As HardwarePollingManager.Response In responses
                    Dim responseParticipant As GridParticipant = Nothing
                    activePaticipantsByKPID.TryGetValue(response.KeypadID, responseParticipant)
                    If responseParticipant IsNot Nothing Then
                        offlineOperations.Add(New OnlineResponseOperation() With {
                            .OperationType = OnlineResponseOperationType.AddResponse,
                            .ParticipantKey = responseParticipant.KeypadSerialNumber,
                            .AnswerOrdinal = response.SelectedAnswerOrdinal,
                            .LogSuffix = "(Keypad)"
                        })
                        ' When connected, each response is sent to the hub at once. When not, it
                        ' is held in LastOfflineResponses instead.
                        If Me.IsInternetConnceted Then
                            Dim resonseVM As New PollHubProxyForWPF.ClickerParticipantResponseViewModel() With {
                                  .AccessKey = Me.MyLocalCredential.JoinAccessKey,
                                  .ParticipantUniqueId = responseParticipant.KeypadSerialNumber,
                                  .AnswerOrdinal = response.SelectedAnswerOrdinal,
                                  .WeightedResponse = responseParticipant.Weight,
                                  .Timestamp = Date.UtcNow
                              }

                            Me.CloudVoteProHubProxy.SendClickerParticipantResponse(resonseVM)
                            Me.LastOfflineResponses.Clear()
                        Else
                            ' RemoveAll before Add keeps at most one held response per serial
                            ' number, so the newest answer replaces an older one.
                            Me.LastOfflineResponses.RemoveAll(Function(r) r.KeypadSerialNumber = responseParticipant.KeypadSerialNumber)
                            Me.LastOfflineResponses.Add(New OfflineResponseData() With {
                                .KeypadSerialNumber = responseParticipant.KeypadSerialNumber,
                                .SelectedAnswerOrdinal = response.SelectedAnswerOrdinal,
                                .WeightedResponse = responseParticipant.Weight,
                                .TimeStamp = Date.UtcNow
                            })
                        End If

                    End If
                Next

                If offlineOperations.Count > 0 Then
                    Me.ApplyOnlineResponseBatch(offlineOperations)
                End If
            End If

            ' Skip the Online participant keypadIds before update otherwise false vote is added
            Dim onlineClickerKeypadIds As HashSet(Of Integer) = Nothing
            If Me.OfflineSupport AndAlso Me.IsHybrid AndAlso Not isDemoMode Then
                ' The set is only built in hybrid, offline-support, non-demo mode, and only from
                ' keypad IDs above zero. Otherwise it stays Nothing and no response is skipped
                ' below.
                onlineClickerKeypadIds = New HashSet(Of Integer)(
                    Me.MyParticipants.
                    Where(Function(p) p IsNot Nothing AndAlso p.IsOnlineParticipant AndAlso p.KeypadID > 0).
                    Select(Function(p) p.KeypadID))
            End If

            'now populate the new responses to the right answer tag in the MyAnswerList
            For Each behr As HardwarePollingManager.Response In responses
                ' A keypad blocked either individually or through its group is skipped. Both lists
                ' are checked because Or does not short-circuit.
                If Me.BlockedParticipants.Contains(behr.KeypadID) Or Me.BlockedGroupParticipants.Contains(behr.KeypadID) Then
                    Continue For 'this participant is blocked from voting
                End If

                If onlineClickerKeypadIds IsNot Nothing AndAlso onlineClickerKeypadIds.Contains(behr.KeypadID) Then
                    Continue For ' This is one of the Onine clickers participant that should not be called at the recording response.
                End If


                ' The local available participants list will contain participants who are available to vote.  Participants who logged and are enabled
                ' but are not present do not appear on this list.  This is will be null if these participants are not permited to vote (Must also check
                ' if the Restrictive List Mode is checked.
                Dim PresentParticipant As GridParticipant = Nothing 'we are only interested in participants who are present

                ' Offline sessions and hybrid sessions look the participant up for hardware responses;
                ' a response without a selected answer is not looked up.
                If (Not Me.OnlineSession Or Me.IsHybrid) AndAlso behr.SelectedAnswerOrdinal <> 0 Then
                    ' When no lookup happens (an answer ordinal of 0, or an online-only session),
                    ' PresentParticipant stays Nothing. Restrictive list mode then drops that
                    ' response.
                    activeParticipantsBySerialNumber.TryGetValue(behr.KeypadID, PresentParticipant)
                End If

                'If it is a restrictive participant mode active, skip people not on the list
                If Me.RestrictiveListModeChecked AndAlso PresentParticipant Is Nothing Then Continue For

                'whether or not the user entered a value that is within the bounds of the number of answers
                If behr.SelectedAnswerOrdinal = 1 OrElse
                    behr.SelectedAnswerOrdinal = 2 OrElse
                    behr.SelectedAnswerOrdinal = 3 OrElse
                    behr.SelectedAnswerOrdinal = 4 OrElse
                    behr.SelectedAnswerOrdinal = 5 OrElse
                    behr.SelectedAnswerOrdinal = 6 OrElse
                    behr.SelectedAnswerOrdinal = 7 OrElse
                    behr.SelectedAnswerOrdinal = 8 OrElse
                    behr.SelectedAnswerOrdinal = 9 OrElse
                    behr.SelectedAnswerOrdinal = 10 OrElse
                    behr.SelectedAnswerOrdinal <= Me.MyAnswersList.Count Then

                    ' RecordedDateTime uses local time, while the timestamps sent to the hub and
                    ' held offline use UTC.
                    Dim oResponse As New PollModels.Response With {
                   .SelectedAnswerOrdinal = behr.SelectedAnswerOrdinal,
                   .ParticipantKey = behr.KeypadSerialNumber,
                   .KeypadID = behr.KeypadID,
                   .RecordedDateTime = Now
               }
                    'Keep track of the responses for this poll who have the 'KeypadId, AnswerOrdinal' not already present
                    ' we have to make sure that the response history is not null
                    ' develop a "clean" space for local participants to create their first answer choice.
                    If Not Me.ResponseHistory.ContainsKey(behr.KeypadID) Then
                        ' The first response from a keypad creates its history list, and that
                        ' response starts with an empty list of its own.
                        Me.ResponseHistory.Item(behr.KeypadID) = New List(Of Integer)
                        oResponse.ResponseHistory = New List(Of Integer)
                    End If

                    ' find the "key-pair" value for a particular participant
                    ' KeypadID = Key
                    ' SelectedAnswerOrdinal = Value(s)
                    If Not Me.ResponseHistory.Item(behr.KeypadID).Contains(behr.SelectedAnswerOrdinal) Then
                        ' An ordinal already in the history is not added again, and in that case
                        ' the response's own ResponseHistory is not assigned here. For example,
                        ' keypad 12 answering 2, then 3, then 2 leaves the history as 2, 3.
                        Me.ResponseHistory.Item(behr.KeypadID).Add(behr.SelectedAnswerOrdinal)
                        oResponse.ResponseHistory = Me.ResponseHistory.Item(behr.KeypadID)
                    End If

                    olstUpdateParticipants.Add(oResponse)
                End If
            Next

            'skip this processing everythign if the response collection is null or empty
            If olstUpdateParticipants.Count > 0 Then
                Dim latestResponses As List(Of PollModels.Response) = Nothing
                ' The data manager writes and the snapshot are taken together under
                ' onlineVoteLock, so any other holder of that lock cannot interleave between them.
                ' Local persistence runs after the lock is released.
                SyncLock onlineVoteLock
                    If Me.CurrentMultiVoteSettings.IsEnabled Then
                        For Each r As PollModels.Response In olstUpdateParticipants
                            ' The VoteOverwrite rule of the current question is applied to every
                            ' response in this batch.
                            Me.MyMultiVoteDataManager.AddResponse(_ActivePollSlideOrdinal, r, QuestionViewModel.currentQuestion.VotingRule.VoteOverwrite, False, "")

                        Next

                    Else
                        For Each r As PollModels.Response In olstUpdateParticipants
                            Me.MySingleVoteDataManager.AddResponse(_ActivePollSlideOrdinal, r, QuestionViewModel.currentQuestion.VotingRule.VoteOverwrite, "")
                        Next
                    End If

                    latestResponses = Me.GetResponsesSnapshotForLocalPersistence()
                End SyncLock

                Me.UpdateResponsesLocally(latestResponses)
            End If
        Catch ex As Exception
            ' Any failure, including one from the background poll, ends this batch here and is
            ' handed to HandleException.
            Me.HandleException(ex, "RecordNewResponses()", False)
        End Try

    End Function



#End Region


#Region "Event Handlers"


    Private Sub ScheduleVoteSummaryRefresh(Optional ByVal manualClose As Boolean = False)
        ' BeginInvoke queues the call on the UI thread without blocking the caller. The re-entry
        ' then passes CheckAccess and computes the summary.
        If Not Me.Dispatcher.CheckAccess() Then
            Me.Dispatcher.BeginInvoke(New Action(Sub() Me.ScheduleVoteSummaryRefresh(manualClose)))
            Return
        End If

        Me.CalculateResponseSummary(manualClose)
    End Sub

#End Region

    Private Sub SortParticipants(ByVal propertyKey As String)
        Select Case propertyKey
            Case ElectionAppUserControl.PropertyNames.Email,
                 ElectionAppUserControl.PropertyNames.FirstName,
                 ElectionAppUserControl.PropertyNames.LastName,
                 ElectionAppUserControl.PropertyNames.DisplayName,
                 ElectionAppUserControl.PropertyNames.FullName,
                 ElectionAppUserControl.PropertyNames.KeypadSerialNumber
                ' Known participant fields go through GetParticipantDescriptorSortValue with a
                ' Char.MaxValue fallback. Any other key is treated as a descriptor name. OrderBy
                ' is stable, so ties keep their MyParticipants order.
                Me.SortedParticipants = Me.MyParticipants.OrderBy(Function(p As GridParticipant)
                                                                      Return Me.GetParticipantDescriptorSortValue(p, propertyKey, Char.MaxValue.ToString())
                                                                  End Function).ToList
            Case Else
                Me.SortedParticipants = Me.MyParticipants.OrderBy(Function(p As GridParticipant)
                                                                      If p.Descriptors Is Nothing OrElse
                                                       Not p.Descriptors.ContainsKey(propertyKey) OrElse
                                                       String.IsNullOrEmpty(p.Descriptors.Item(propertyKey)) Then
                                                                          ' A participant with no descriptors, no entry for
                                                                          ' the key, or an empty value gets this shared
                                                                          ' fallback key instead of failing on the missing
                                                                          ' entry.
                                                                          Return Char.MaxValue.ToString()
                                                                      End If
                                                                      Return p.Descriptors.Item(propertyKey)
                                                                  End Function).ToList
        End Select
    End Sub

    ''' <summary>
    ''' Returns the display participant with the given participant key
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function GetDisplayParticipant(ByVal participantKey As String) As GridParticipant
        ' This returns Nothing when no display participant has that serial number. If several
        ' match, the first one wins.
        Dim returnVal As GridParticipant = Me.DisplayParticipants.FirstOrDefault(Function(p) p.KeypadSerialNumber = participantKey)
        Return returnVal
    End Function

    ''' <summary>
    ''' Synchronize the MyParticipants and DisplayParticipants lists
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SynchronizeParticipantsToDisplay(ByVal participantsToDisplay As List(Of GridParticipant), Optional ByVal beGentle As Boolean = True)
        'the idea here is that we are passed a list of CURRENTLY logged in participants which we load completely.  If the shortcut "CAP" is enabled or a poll is in progress
        'simply clear everything and load the list.  Otherwise, we need to synch the logged in participants with the collection of participants we have loaded


        'this is to avoid clearing everyone off the list and re-adding them all just to select the same primary keys
        If Me.MyHardwarePollingManager.SinglePersonVotingMode Then Exit Sub 'only one person can vote at a time so do nothing
        ' In the gentle path, when a shortcut was taken or a poll is active or prepared, only the
        ' display collection is rebuilt and participantsToDisplay is not used. Passing beGentle as
        ' False always forces the full reload.
        If beGentle AndAlso
           (Me.ShortCutActionTaken Or
            Me.CurrentActivePoll IsNot Nothing OrElse
            Me.CurrentPreparedPoll IsNot Nothing) Then

            Me.InitializeDisplayParticipantCollection(True, True) 'remember that this will only reinitialize the display collection and not the master collection

        Else
            'else clear the collections and load the logged in participants again
            Me.DisplayParticipants.RaiseListChangedEvents = False
            Me.MyParticipants.Clear()
            Me.DisplayParticipants.Clear()
            For Each oParticipant As GridParticipant In participantsToDisplay
                Me.MyParticipants.Add(oParticipant)
            Next
            Me.DisplayParticipants.RaiseListChangedEvents = True
            Me.DisplayParticipants.ResetBindings()

        End If

        ' The flag is cleared on both paths, after the check that reads it. The early exit in
        ' single-person voting mode leaves it set.
        Me.ShortCutActionTaken = False 'do this after making decisions above to avoid reseting members participants if we don't have to

    End Sub

End Class
