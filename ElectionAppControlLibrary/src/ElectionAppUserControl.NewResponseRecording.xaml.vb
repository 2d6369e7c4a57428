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
            Dim newResponses As New System.ComponentModel.BindingList(Of PollModels.Response)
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
            Dim activeParticipantsByKeypadID As Dictionary(Of Integer, GridParticipant) =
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
            ' The demo count is read beforehand; the polling manager applies its own DemoMode.
            Dim responses As List(Of HardwarePollingManager.Response) = Await Task.Run(Function()
                                                                                           Return pollingManager.GetAllResponsesForOpenPoll(demoVotesCount).ToList()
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
                    activeParticipantsByKeypadID.TryGetValue(response.KeypadID, responseParticipant)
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
                            Dim responseVM As New PollHubProxyForWPF.ClickerParticipantResponseViewModel() With {
                                  .AccessKey = Me.MyLocalCredential.JoinAccessKey,
                                  .ParticipantUniqueId = responseParticipant.KeypadSerialNumber,
                                  .AnswerOrdinal = response.SelectedAnswerOrdinal,
                                  .WeightedResponse = responseParticipant.Weight,
                                  .Timestamp = Date.UtcNow
                              }

                            Me.CloudVoteProHubProxy.SendClickerParticipantResponse(responseVM)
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
            For Each keypadResponse As HardwarePollingManager.Response In responses
                ' A keypad blocked either individually or through its group is skipped. Both lists
                ' are checked because Or does not short-circuit.
                If Me.BlockedParticipants.Contains(keypadResponse.KeypadID) Or Me.BlockedGroupParticipants.Contains(keypadResponse.KeypadID) Then
                    Continue For 'this participant is blocked from voting
                End If

                If onlineClickerKeypadIds IsNot Nothing AndAlso onlineClickerKeypadIds.Contains(keypadResponse.KeypadID) Then
                    Continue For ' This is one of the Onine clickers participant that should not be called at the recording response.
                End If


                ' The local available participants list will contain participants who are available to vote.  Participants who logged and are enabled
                ' but are not present do not appear on this list.  This is will be null if these participants are not permited to vote (Must also check
                ' if the Restrictive List Mode is checked.
                Dim PresentParticipant As GridParticipant = Nothing 'we are only interested in participants who are present

                ' Offline sessions and hybrid sessions look the participant up for hardware responses;
                ' a response without a selected answer is not looked up.
                If (Not Me.OnlineSession Or Me.IsHybrid) AndAlso keypadResponse.SelectedAnswerOrdinal <> 0 Then
                    ' When no lookup happens (an answer ordinal of 0, or an online-only session),
                    ' PresentParticipant stays Nothing. Restrictive list mode then drops that
                    ' response.
                    activeParticipantsBySerialNumber.TryGetValue(keypadResponse.KeypadID, PresentParticipant)
                End If

                'If it is a restrictive participant mode active, skip people not on the list
                If Me.RestrictiveListModeChecked AndAlso PresentParticipant Is Nothing Then Continue For

                'whether or not the user entered a value that is within the bounds of the number of answers
                If keypadResponse.SelectedAnswerOrdinal = 1 OrElse
                    keypadResponse.SelectedAnswerOrdinal = 2 OrElse
                    keypadResponse.SelectedAnswerOrdinal = 3 OrElse
                    keypadResponse.SelectedAnswerOrdinal = 4 OrElse
                    keypadResponse.SelectedAnswerOrdinal = 5 OrElse
                    keypadResponse.SelectedAnswerOrdinal = 6 OrElse
                    keypadResponse.SelectedAnswerOrdinal = 7 OrElse
                    keypadResponse.SelectedAnswerOrdinal = 8 OrElse
                    keypadResponse.SelectedAnswerOrdinal = 9 OrElse
                    keypadResponse.SelectedAnswerOrdinal = 10 OrElse
                    keypadResponse.SelectedAnswerOrdinal <= Me.MyAnswersList.Count Then

                    ' RecordedDateTime uses local time, while the timestamps sent to the hub and
                    ' held offline use UTC.
                    Dim oResponse As New PollModels.Response With {
                   .SelectedAnswerOrdinal = keypadResponse.SelectedAnswerOrdinal,
                   .ParticipantKey = keypadResponse.KeypadSerialNumber,
                   .KeypadID = keypadResponse.KeypadID,
                   .RecordedDateTime = Now
               }
                    'Keep track of the responses for this poll who have the 'KeypadId, AnswerOrdinal' not already present
                    ' we have to make sure that the response history is not null
                    ' develop a "clean" space for local participants to create their first answer choice.
                    If Not Me.ResponseHistory.ContainsKey(keypadResponse.KeypadID) Then
                        ' The first response from a keypad creates its history list, and that
                        ' response starts with an empty list of its own.
                        Me.ResponseHistory.Item(keypadResponse.KeypadID) = New List(Of Integer)
                        oResponse.ResponseHistory = New List(Of Integer)
                    End If

                    ' find the "key-pair" value for a particular participant
                    ' KeypadID = Key
                    ' SelectedAnswerOrdinal = Value(s)
                    If Not Me.ResponseHistory.Item(keypadResponse.KeypadID).Contains(keypadResponse.SelectedAnswerOrdinal) Then
                        ' An ordinal already in the history is not added again, and in that case
                        ' the response's own ResponseHistory is not assigned here. For example,
                        ' keypad 12 answering 2, then 3, then 2 leaves the history as 2, 3.
                        Me.ResponseHistory.Item(keypadResponse.KeypadID).Add(keypadResponse.SelectedAnswerOrdinal)
                        oResponse.ResponseHistory = Me.ResponseHistory.Item(keypadResponse.KeypadID)
                    End If

                    newResponses.Add(oResponse)
                End If
            Next

            'skip this processing everythign if the response collection is null or empty
            If newResponses.Count > 0 Then
                Dim latestResponses As List(Of PollModels.Response) = Nothing
                ' The data manager writes and the snapshot are taken together under
                ' onlineVoteLock, so any other holder of that lock cannot interleave between them.
                ' Local persistence runs after the lock is released.
                SyncLock onlineVoteLock
                    If Me.CurrentMultiVoteSettings IsNot Nothing AndAlso CurrentMultiVoteSettings.IsEnabled Then
                        For Each r As PollModels.Response In newResponses
                            ' The VoteOverwrite rule of the current question is applied to every
                            ' response in this batch.
                            Me.MyMultiVoteDataManager.AddResponse(_ActivePollSlideOrdinal, r, QuestionViewModel.currentQuestion.VotingRule.VoteOverwrite, False, "")

                        Next

                    Else
                        For Each r As PollModels.Response In newResponses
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



#End Region

    ''' <summary>
    ''' Returns the display participant with the given participant key
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function GetDisplayParticipant(ByVal participantKey As String) As GridParticipant
        ' This returns Nothing when no display participant has that serial number. If several
        ' match, the first one wins.
        Return Me.DisplayParticipants.FirstOrDefault(Function(p) p.KeypadSerialNumber = participantKey)
    End Function


End Class
