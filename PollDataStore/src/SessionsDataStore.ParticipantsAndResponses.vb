' Reads, writes, tallies and deletes poll participants and responses for a session, routing each
' call by DataStoreLocation between the repository in _Repo, the blob manager and the cloud API
' client. Responses are saved through the repository and tallied into per-answer counts. On commit
' they are handed to the repository's MoveCapturedResponsesToSpecificPoll with a target poll
' ordinal, and the poll is then stored back on the session before the session is closed and saved.
' Most members route exceptions to HandleException and return a default or partly built result,
' while the Remove methods let repository errors reach the caller. A one-time import copies
' sessions, responses and participants from a FileSystemRepository into the LiteDB repository,
' moves the app folder to a Backup folder, then copies each imported session's resource folder
' from that backup.
Imports System.IO
Imports System.Text.RegularExpressions
Imports CloudVotePathsLocator
Imports System.Environment
Imports MelreTor.ViewModels.Polling
Imports CloudVoteAPIClientLibrary
Imports PollModels
Imports AzureBlobLibrary
Imports System.ComponentModel
Imports OutcomesModels
Imports LiteDB
Imports Newtonsoft.Json


Partial Public Class SessionsDataStore
    Inherits GenericDataStore

    ''' <summary>
    ''' Returns the session's Active-state participants as a bindable list, reading blob storage in
    ''' cloud mode and the repository otherwise; the list starts empty so a failure in either branch
    ''' still yields a non-Nothing result.
    ''' </summary>
    Public Function GetParticipantsFromDataStore(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String) As BindingList(Of Participant)

        Dim MyParticipants As New BindingList(Of Participant)

        Try

            ' Cloud mode reads blob storage only and never consults _Repo for participants.
            If Me.DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
                MyParticipants = GetParticipantsFromCloudDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey)
            Else
                ' The local store returns only Active-state participants. On any error the caller
                ' gets an empty list.
                MyParticipants = New BindingList(Of Participant)(_Repo.GetParticipants(TargetSubscriptionKey, TargetAppID, TargetSessionKey, Session.SessionState.Active))
            End If

        Catch ex As Exception
            MyClass.HandleException("GetParticipantsFromDataStore()", ex)
        End Try

        Return MyParticipants

    End Function


    ''' <summary>
    ''' Builds the participant list from blob names: lists the blobs under the session's Active
    ''' participant folder, cuts a participant key out of each name at a fixed offset and length,
    ''' and deserializes one participant per key.
    ''' </summary>
    Private Function GetParticipantsFromCloudDataStore(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String) As BindingList(Of Participant)

        Dim MyParticipants As New BindingList(Of Participant)

        Try

            Dim TargetFolder As String = String.Empty

            ' The folder is the root-relative local path joined by a backslash to the participant
            ' folder name, and is passed as the folder to list inside the default root container.
            TargetFolder = LocalPathRelativeToRoot & "\" & DataStoreParticipantFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, Session.SessionState.Active)
            Dim lstBlobs As BindingList(Of BlobHeader) = MyBlobManager.GetBlobHeaders(MyBlobManager.DefaultAzureRootContainer, TargetFolder)
            ' Keys are taken in descending blob-name order, so participants are added in that
            ' order; a blob name shorter than the offset plus length makes Substring throw, which
            ' ends the whole listing through the handler below.
            Dim lstParticipantKeys As IEnumerable(Of String) = (From Response In lstBlobs Order By Response.BlobName Descending Select Response.BlobName.Substring(Txt_IndexToParticipantKey, Txt_LengthOfParticipantKey))
            For Each ParticipantKey As String In lstParticipantKeys
                ' A failure on one key stops the loop, and the caller receives only the
                ' participants added before it.
                MyParticipants.Add(DeserializeParticipantFromDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, ParticipantKey, Session.SessionState.Active))
            Next

        Catch ex As Exception
            MyClass.HandleException("GetParticipantsFromCloudDataStore()", ex)
        End Try

        Return MyParticipants

    End Function


    ''' <summary>
    ''' Stamps the response with the given time and saves it through the repository in both modes;
    ''' in cloud mode it also uploads the response's file to the poll's folder.
    ''' </summary>
    Public Sub SerializeResponseToDataStore(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionKey As String, TargetPollID As Integer, TargetResponse As Response, TargetResponseDateTime As DateTime,
                                            Optional State As Session.SessionState = Session.SessionState.Active)


        Try

            ' Set before saving so the repository copy carries the recorded time.
            TargetResponse.RecordedDateTime = TargetResponseDateTime

            ' Write to repository interface
            _Repo.SaveResponse(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetPollID, TargetResponse, State)


            ' The upload runs only after the repository save returned; if that save throws, no
            ' upload is attempted.
            If Me.DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
                UploadFileToCloudDataStore(ResponseToDataStoreFileName(TargetResponse), DataStoreResponsePollFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetPollID))
            End If

        Catch ex As Exception
            MyClass.HandleException("SerializeResponseToDataStore()", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Saves a batch of responses through the repository in one call, with State defaulting to
    ''' Active as in the single-response method.
    ''' </summary>
    Public Sub SaveResponses(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionKey As String, TargetPollID As Integer, TargetResponses As IEnumerable(Of Response),
                                            Optional State As Session.SessionState = Session.SessionState.Active)


        Try

            _Repo.SaveResponses(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetPollID, TargetResponses, State)


            If Me.DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
                Throw New NotImplementedException
            End If

        Catch ex As Exception
            MyClass.HandleException("SerializeResponseToDataStore()", ex)
        End Try

    End Sub


    ''' <summary>
    ''' Deletes one response through the repository in Local mode only; Cloud and any other location
    ''' do nothing. There is no handler here, so a repository exception reaches the caller.
    ''' </summary>
    Public Sub RemoveResponse(targetSubscriptionKey As String, targetAppId As Integer, targetSessionKey As String, targetResponse As Response, state As Session.SessionState)

        Select Case (Me.DataStoreLocation)
            Case DataStoreLocationEnumeration.Local
                _Repo.DeleteResponse(targetSubscriptionKey, targetAppId, targetSessionKey, targetResponse, state)
            Case DataStoreLocationEnumeration.Cloud
                ' nop
            Case Else
                ' nop
        End Select

    End Sub


    ''' <summary>
    ''' Deletes every response of one keypad in the given state, with the same Local-only rule and
    ''' no exception handling.
    ''' </summary>
    Public Sub RemoveResponses(targetSubscriptionKey As String, targetAppId As Integer, targetSessionKey As String, targetKeypadId As String, state As Session.SessionState)

        Select Case (Me.DataStoreLocation)
            Case DataStoreLocationEnumeration.Local
                _Repo.DeleteResponses(targetSubscriptionKey, targetAppId, targetSessionKey, targetKeypadId, state)
            Case DataStoreLocationEnumeration.Cloud
                ' nop
            Case Else
                ' nop
        End Select

    End Sub


    ''' <summary>
    ''' Removes the participant identified by keypad id in the given state; Local only, and
    ''' repository errors propagate.
    ''' </summary>
    Public Sub RemoveParticipant(targetSubscriptionKey As String, targetAppId As Integer, targetSessionKey As String, targetKeypadId As String, state As Session.SessionState)

        Select Case (Me.DataStoreLocation)
            Case DataStoreLocationEnumeration.Local
                _Repo.DeleteParticipant(targetSubscriptionKey, targetAppId, targetSessionKey, targetKeypadId, state)
            Case DataStoreLocationEnumeration.Cloud
                ' nop
            Case Else
                ' nop
        End Select

    End Sub

    ''' <summary>
    ''' Clears every participant of the session in the given state; Local only, and repository
    ''' errors propagate.
    ''' </summary>
    Public Sub RemoveAllParticipants(targetSubscriptionKey As String, targetAppId As Integer, targetSessionKey As String, state As Session.SessionState)

        Select Case (Me.DataStoreLocation)
            Case DataStoreLocationEnumeration.Local
                _Repo.DeleteAllParticipants(targetSubscriptionKey, targetAppId, targetSessionKey, state)
            Case DataStoreLocationEnumeration.Cloud
                ' nop
            Case Else
                ' nop
        End Select

    End Sub


    ''' <summary>
    ''' Closes the current poll by dispatching on location; a location other than Local or Cloud
    ''' matches no case and the call does nothing. isMultiVote reaches only the local path, where it
    ''' sizes the tally list.
    ''' </summary>
    Public Sub CommitResponses(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionKey As String, Optional isMultiVote As Boolean = False)

        Try
            Select Case MyClass.DataStoreLocation
                Case DataStoreLocationEnumeration.Local
                    Me.CommitResponsesToLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, isMultiVote)
                Case DataStoreLocationEnumeration.Cloud
                    CommitResponsesToCloudDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey)
            End Select
        Catch ex As Exception
            MyClass.HandleException("CommitResponses()", ex)
        End Try

    End Sub


    ''' <summary>
    ''' Returns per-answer counts for one poll, with index 0 holding answer 1. In Local mode the
    ''' pre-filled list is replaced by the local tally, so callers see the zero list only for other
    ''' locations, where the thrown exception is handled and the zeros are returned.
    ''' </summary>
    Public Function CalculatePollResponsesPerAnswerFromDataStore(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String,
                                                                 TargetPollID As Integer, TargetResponseCollectionType As Slide.ResponseCollectionTypeEnumeration, Optional IsMultiVote As Boolean = False) As BindingList(Of Integer)

        Dim MyResponsesPerAnswer As New BindingList(Of Integer)
        'Support up to 10 answers
        If IsMultiVote Then
            For i As Integer = 1 To 30
                MyResponsesPerAnswer.Add(0)
            Next
        Else
            For i As Integer = 1 To 10
                MyResponsesPerAnswer.Add(0)
            Next
        End If

        Try

            Select Case Me.DataStoreLocation
                Case DataStoreLocationEnumeration.Local
                    MyResponsesPerAnswer = CalculatePollResponsesPerAnswerFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetPollID, TargetResponseCollectionType, IsMultiVote)
                Case Else
                    Throw New Exception("Calculating poll responses per answer from Cloud datastore is not supported.")
            End Select

        Catch ex As Exception
            MyClass.HandleException("CalculatePollResponsesPerAnswerFromDataStore()", ex)
        End Try

        Return MyResponsesPerAnswer

    End Function


    ''' <summary>
    ''' Returns the responses for one poll ordinal. Local results are wrapped in a BindingList;
    ''' every non-Local location goes to the cloud reader, which does not receive State.
    ''' </summary>
    Public Function GetPollResponsesFromDataStore(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String,
                                                  TargetPollOrdinal As Integer, TargetResponseCollectionType As Slide.ResponseCollectionTypeEnumeration,
                                                  MustBeInParticipantList As Boolean, Optional State As Session.SessionState = Session.SessionState.Active) As BindingList(Of Response)

        Dim MyResponses As New BindingList(Of Response)

        Try

            Select Case Me.DataStoreLocation
                Case DataStoreLocationEnumeration.Local
                    Dim list As List(Of Response) = GetPollResponsesFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetPollOrdinal,
                                                                                       TargetResponseCollectionType, MustBeInParticipantList, State)
                    MyResponses = New BindingList(Of Response)(list)
                Case Else
                    MyResponses = GetPollResponsesFromCloudDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetPollOrdinal,
                                                                                         TargetResponseCollectionType, MustBeInParticipantList)
            End Select

        Catch ex As Exception
            MyClass.HandleException("GetPollResponsesFromDataStore()", ex)
        End Try

        Return MyResponses

    End Function


    ''' <summary>
    '''  This function is used to retrieve poll response count from Cloud
    ''' </summary>
    ''' <param name="pollingDataid"></param>
    ''' <returns></returns>
    Public Function GetPollResponsesCountFromCloud(pollingDataid As Integer) As Integer

        ' Sums the ParticipantsResponse counts across every polled slide of the polling data; an
        ' exception from the API call leaves the sum at 0, and a failure partway through the loop
        ' returns the partial sum.
        Dim responseCount As Integer = 0
        Dim pollingDataDetails As PollingDataDetailsViewModel
        Try
            '  Get the polling data details from API
            pollingDataDetails = _CloudVoteAPIClientObj.GetPollingDataDetails(pollingDataid)
            For Each slideDetail As PolledSlideDetailViewModel In pollingDataDetails.PolledSlides
                responseCount = responseCount + slideDetail.ParticipantsResponse.Count
            Next
        Catch ex As Exception
            MyClass.HandleException("GetPollResponsesFromDataStore()", ex)
        End Try
        Return responseCount
    End Function

    ''' <summary>
    ''' The subscription's polls in the cloud, one short entry each (name, dates, polling data id).
    ''' </summary>
    Public Function GetPollsInfoFromCloud() As List(Of PollingDataGetInfoViewModel)
        ' Starts as an empty list so an API exception yields an empty result rather than Nothing.
        Dim pollsInfo As New List(Of PollingDataGetInfoViewModel)
        Try
            pollsInfo = _CloudVoteAPIClientObj.GetPollsInfoByUserId()
        Catch ex As Exception
            MyClass.HandleException("GetPollsInfoFromCloud()", ex)
        End Try
        Return pollsInfo
    End Function

    ''' <summary>
    ''' The cloud poll with this polling data id as a session, or Nothing when the cloud holds none.
    ''' </summary>
    Public Function GetPollSessionFromCloud(pollingDataId As Integer) As Session
        Dim pollSession As Session = Nothing
        Try
            ' Only the "session" entry of the returned dictionary is used; a Nothing dictionary or
            ' a missing key leaves the result Nothing.
            Dim dicsession As Dictionary(Of String, Object) = _CloudVoteAPIClientObj.GetPollSession(pollingDataId)
            If dicsession IsNot Nothing AndAlso dicsession.ContainsKey("session") Then
                ' The entry is an Object converted on assignment; if it is not a Session the
                ' conversion throws, the handler runs, and Nothing is returned.
                pollSession = dicsession("session")
            End If
        Catch ex As Exception
            MyClass.HandleException("GetPollSessionFromCloud()", ex)
        End Try
        Return pollSession
    End Function

    ''' <summary>
    ''' This function is used to retrieve poll response count from Local
    ''' </summary>
    ''' <param name="TargetSubscriptionKey"></param>
    ''' <param name="TargetAppID"></param>
    ''' <param name="TargetSessionKey"></param>
    ''' <param name="TargetPollOrdinal"></param>
    ''' <param name="TargetResponseCollectionType"></param>
    ''' <param name="MustBeInParticipantList"></param>
    ''' <param name="State"></param>
    ''' <returns></returns>
    Public Function GetPollResponsesFromLocalDataStore(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String,
                                                  TargetPollOrdinal As Integer, TargetResponseCollectionType As Slide.ResponseCollectionTypeEnumeration,
                                                  MustBeInParticipantList As Boolean, State As Session.SessionState) As List(Of Response)

        ' Filled according to the collection type: AllResponses keeps the first response per
        ' keypad id in repository order, and LastOnly keeps all of them. For example, responses
        ' from keypads A, B, A give A and B under AllResponses and all three under LastOnly.
        Dim MyResponses As New List(Of Response)

        Try
            Dim MyResponse As Response
            Dim MyTimeStamp As String = String.Empty

            Dim responseList = _Repo.GetPollResponses(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetPollOrdinal, State)

            ' Each AllResponses check scans the list built so far, so that path grows with the
            ' square of the response count.
            For Each MyResponse In responseList
                Select Case TargetResponseCollectionType
                    Case Slide.ResponseCollectionTypeEnumeration.AllResponses
                        ' For the very last poll, we need to check to see if a response from this attendee exists ALREADY...
                        If Not MyResponses.Any(Function(r) r.KeypadID = MyResponse.KeypadID) Then
                            MyResponses.Add(MyResponse)
                        End If
                    Case Slide.ResponseCollectionTypeEnumeration.LastOnly
                        ' include any response, even a blank answer (response with timestamp of 1970) in the last count 100%
                        MyResponses.Add(MyResponse)
                End Select
            Next
        Catch ex As Exception
            MyClass.HandleException("GetPollResponsesFromLocalDataStore()", ex)
        End Try
        Return MyResponses
    End Function
    ''' <summary>
    ''' Tallies one poll's Active responses into a list indexed by answer ordinal minus one, growing
    ''' the list past its 10 or 30 preset slots whenever an ordinal exceeds its length.
    ''' </summary>
    Private Function CalculatePollResponsesPerAnswerFromLocalDataStore(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String,
                                                                       TargetPollID As Integer, TargetResponseCollectionType As Slide.ResponseCollectionTypeEnumeration, Optional IsMultiVote As Boolean = False) As BindingList(Of Integer)

        Dim MyResponsesPerAnswer As New BindingList(Of Integer)
        'Support up to 10 answers
        If IsMultiVote Then
            For i As Integer = 1 To 30
                MyResponsesPerAnswer.Add(0)
            Next
        Else
            For i As Integer = 1 To 10
                MyResponsesPerAnswer.Add(0)
            Next
        End If

        Try
            Dim MyResponse As Response
            Dim MyTimeStamp As String = String.Empty
            Dim targetParticipantFolder As String = String.Empty
            Dim targetResponseFile As String = String.Empty

            ' This always counts Active-state responses and never filters by the participant list.
            Dim MyResponseCollection As List(Of Response) = Me.GetPollResponsesFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey,
                                                                                                  TargetPollID, TargetResponseCollectionType, False, Session.SessionState.Active)

            For Each MyResponse In MyResponseCollection
                ' Example: a non-multi-vote list has 10 slots; a response with ordinal 12 adds two
                ' zeros so that index 11 exists, and the count goes there.
                While (MyResponsesPerAnswer.Count < MyResponse.SelectedAnswerOrdinal)
                    MyResponsesPerAnswer.Add(0)
                End While

                ' An ordinal of 0 or below gives an index under 0 and throws; the handler then
                ' returns the counts gathered up to that response.
                MyResponsesPerAnswer(MyResponse.SelectedAnswerOrdinal - 1) += 1
            Next

        Catch ex As Exception
            MyClass.HandleException("CalculatePollResponsesPerAnswerFromLocalDataStore()", ex)
        End Try

        Return MyResponsesPerAnswer

    End Function


    ''' <summary>
    ''' Closes the active poll of the stored polling session: captured responses are moved into a
    ''' poll ordinal, that poll's tallies are computed, the session is marked closed and saved, and
    ''' a summary is logged.
    ''' </summary>
    Private Sub CommitResponsesToLocalDataStore(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionKey As String, Optional isMultiVote As Boolean = False)

        Dim LogEntry As String = System.Environment.NewLine
        Try
            ' Changes below are made to this loaded copy and are written back only by
            ' SerializeSessionToDataStore further down.
            Dim TargetSession As Session = DeserializeSessionFromDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)

            ' LogEntry collects markers and values so the whole commit is logged as one entry at
            ' the end.
            LogEntry &= "TargetSession" & System.Environment.NewLine

            Dim movedCapturedResponsesToSpecPoll As Boolean = False
            LogEntry &= "movedCapturedResponsesToSpecPoll" & System.Environment.NewLine

            Dim NewPollAdded As Boolean = False
            LogEntry &= "NewPollAdded" & System.Environment.NewLine

            Dim newPolls As Integer = 0
            Try
                ' ActivePollSlideOrdinal is 1-based, so the active slide is at that value minus
                ' one, and its PollOrdinal is 0 when the slide has not been polled. If the lookup
                ' fails, the handler logs it and newPolls stays 0, which routes the commit to a
                ' new poll.
                newPolls = TargetSession.Slides.Item(TargetSession.ActivePollSlideOrdinal - 1).PollOrdinal
            Catch ex As Exception
                MyClass.HandleException("CommitResponsesToLocalDataStore()", ex)
            End Try


            ' A new poll takes the next ordinal, Polls.Count + 1, which keeps each ordinal one
            ' above its list index; an already-polled slide reuses its ordinal, so its captured
            ' responses go into that same poll.
            If newPolls = 0 Then
                movedCapturedResponsesToSpecPoll = _Repo.MoveCapturedResponsesToSpecificPoll(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSession.Polls.Count + 1)
            Else
                movedCapturedResponsesToSpecPoll = _Repo.MoveCapturedResponsesToSpecificPoll(TargetSubscriptionKey, TargetAppID, TargetSessionKey, newPolls)
            End If

            LogEntry &= "movedCapturedResponsesToSpecPoll : " & movedCapturedResponsesToSpecPoll & System.Environment.NewLine

            ' Poll records change only when the repository reports that responses were moved;
            ' otherwise the session is still closed and saved with its polls unchanged.
            If movedCapturedResponsesToSpecPoll Then

                If newPolls = 0 Then

                    ' Example: a session with 3 polls gets Poll 4, appended at index 3. The active
                    ' slide's PollOrdinal becomes 4, so a later commit on that slide updates poll
                    ' 4 instead of adding poll 5.
                    Dim TargetPoll As New Poll(TargetSession.Polls.Count + 1, False)

                    TargetPoll.PollDateTime = Now
                    TargetPoll.SlideOrdinal = TargetSession.ActivePollSlideOrdinal

                    For Each TargetSlide In TargetSession.Slides
                        If TargetSlide.SlideOrdinal = TargetSession.ActivePollSlideOrdinal Then
                            TargetPoll.PollAnswerCount = TargetSlide.Question.Answers.Count
                            ' This count runs after the move above, so the tally reads the
                            ' responses just filed under this poll ordinal.
                            TargetPoll.ResponsesPerAnswer = CalculatePollResponsesPerAnswerFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey,
                                                                                                              TargetPoll.PollOrdinal, TargetSlide.ResponseCollectionType, isMultiVote)
                            TargetSlide.PollOrdinal = TargetPoll.PollOrdinal
                        End If
                    Next

                    TargetSession.Polls.Add(TargetPoll)
                    NewPollAdded = True
                Else
                    ' Relies on poll ordinal N being stored at index N-1, as the append above
                    ' keeps it. The poll's time and tallies are refreshed, and its answer count is
                    ' left as it was.
                    TargetSession.Polls.Item(newPolls - 1).PollDateTime = Now
                    For Each TargetSlide In TargetSession.Slides
                        If TargetSlide.SlideOrdinal = TargetSession.ActivePollSlideOrdinal Then
                            TargetSession.Polls.Item(newPolls - 1).ResponsesPerAnswer = CalculatePollResponsesPerAnswerFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, newPolls, TargetSlide.ResponseCollectionType, isMultiVote)
                        End If
                    Next
                End If
            End If

            ' Polling and the slide show are closed whether or not any responses were moved.
            TargetSession.PollingState = Session.PollingStateEnumeration.Closed
            TargetSession.SlideShowState = Session.SlideShowStateEnumeration.Closed

            'Disables response counter in case admin has previously enabled it when voting is closed.
            'Needed before TargetSession is serialized to data store.
            'This does not regress CW logic which will still set Visibility (from Presenter) in the property when voting is closed
            TargetSession.AudienceView.IsResponseCounterVisible = False
            TargetSession.AudienceView.ResponseSummaryViewType = AudienceView.ResponseSummaryViewTypeEnumeration.Summary

            ' The save comes after the counter and summary settings so that the stored session
            ' holds them.
            SerializeSessionToDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSession, Session.SessionState.Active)
            LogEntry &= "SerializeSessionToDataStore : " & System.Environment.NewLine

            ' Index of the last poll, which after an append is the poll just added.
            Dim ActualPollingOrdinal As Integer = TargetSession.Polls.Count - 1

            LogEntry &= "Polling Ordinal : " & TargetSession.ActivePollSlideOrdinal & System.Environment.NewLine

            ' Re-reads the active slide by its 1-based ordinal; if the slide cannot be found, the
            ' exception skips the final log entry, though the session has already been saved.
            LogEntry &= "Topic Title : " & TargetSession.Slides.Item(TargetSession.ActivePollSlideOrdinal - 1).Question.QuestionText & System.Environment.NewLine

            ' Votes are read from the poll only when one was added here; when an existing poll was
            ' updated, the log shows 0.
            If NewPollAdded Then
                LogEntry &= "Votes Received : " & TargetSession.Polls.Item(ActualPollingOrdinal).TotalResponseCount() & System.Environment.NewLine
            Else
                LogEntry &= "Votes Received : 0" & System.Environment.NewLine
            End If

            LogEntry &= "Polling : " & TargetSession.PollingState.ToString & System.Environment.NewLine

            MyClass.LogInformation("CommitResponsesToLocalDataStore()", LogEntry)

        Catch ex As Exception
            MyClass.HandleException("CommitResponsesToLocalDataStore()", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Migrates one app's flat-file data into LiteDB in three steps. Sessions of five type and
    ''' state pairs are copied between the repositories, the app folder is moved to a Backup folder
    ''' under the subscription folder, and each imported session's resource folder is copied from
    ''' that backup into the LiteDB file area.
    ''' </summary>
    Public Sub ImportExistingDataToLiteDB(TargetSubscriptionKey As String, TargetAppID As String)
        Try
            ' _Repo must already be a LiteDBRepository; any other type makes DirectCast throw, the
            ' handler runs, and nothing is imported or moved.
            Dim liteDBRepo = DirectCast(_Repo, LiteDBRepository)
            Dim fileRepo As New FileSystemRepository

            ' Import existing session data from flat file system into LiteDB (via liteDBRepo)

            ' Import sessions by SessionType and SessionState
            ' lists of imported sessions per session type and state will be used to import resource files into LiteDB (Attached Files)
            Dim importedLiveSessions As List(Of String) = Me.ImportExistingSessionsToLiteDB(Session.SessionTypeEnumeration.TemplateSession, Session.SessionState.Active, TargetSubscriptionKey, TargetAppID, fileRepo, liteDBRepo)
            Dim importedLiveArchivedSessions As List(Of String) = Me.ImportExistingSessionsToLiteDB(Session.SessionTypeEnumeration.TemplateSession, Session.SessionState.Archived, TargetSubscriptionKey, TargetAppID, fileRepo, liteDBRepo)
            Dim importedCapturedSessions As List(Of String) = Me.ImportExistingSessionsToLiteDB(Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active, TargetSubscriptionKey, TargetAppID, fileRepo, liteDBRepo)
            Dim importedCapturedArchivedSessions As List(Of String) = Me.ImportExistingSessionsToLiteDB(Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Archived, TargetSubscriptionKey, TargetAppID, fileRepo, liteDBRepo)
            ' Template sessions are imported in Active and Archived states only, and polling
            ' sessions also in SoftDeleted. These ID lists drive the resource copy below, so
            ' both sets of calls must use the same type and state pairs.
            Dim importedCapturedDeletedSessions As List(Of String) = Me.ImportExistingSessionsToLiteDB(Session.SessionTypeEnumeration.PollingSession, Session.SessionState.SoftDeleted, TargetSubscriptionKey, TargetAppID, fileRepo, liteDBRepo)

            ' Import resource files (Attached Files) into LiteDB
            ' import files from backup folder

            ' point to file system (Progress, My Presentations... folder)
            Dim rootSystemPath As String = Me.SessionsDataStoreRootFolderName() & Me.DataStorePathDelimiter & Me.DataStoreSubscriptionFolderNamePrefix & TargetSubscriptionKey & Me.DataStorePathDelimiter
            ' Paths are built from the same root, subscription prefix and app prefix the data
            ' store uses, so backupFolder sits beside the app folder inside the subscription
            ' folder.
            Dim appFolder As String = rootSystemPath & Me.DataStoreAppFolderNamePrefix & TargetAppID

            ' make backup of app folder contents to import storage... and reopen based on session id to resource location to copy files
            Dim backupFolder As String = rootSystemPath & "Backup"

            ' This runs after all session imports and before the resource copy, because the copy
            ' reads only from backupFolder, using the id lists gathered above to find each
            ' session's folder.
            Me.TryMoveDirectory(appFolder, backupFolder)

            ' use session id list to copy resource files to LiteDB file based attachments

            Me.ImportExisitingSessionsResourcesFromBackup(Session.SessionTypeEnumeration.TemplateSession, Session.SessionState.Active, TargetSubscriptionKey, TargetAppID, importedLiveSessions, backupFolder)
            Me.ImportExisitingSessionsResourcesFromBackup(Session.SessionTypeEnumeration.TemplateSession, Session.SessionState.Archived, TargetSubscriptionKey, TargetAppID, importedLiveArchivedSessions, backupFolder)

            Me.ImportExisitingSessionsResourcesFromBackup(Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active, TargetSubscriptionKey, TargetAppID, importedCapturedSessions, backupFolder)
            Me.ImportExisitingSessionsResourcesFromBackup(Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Archived, TargetSubscriptionKey, TargetAppID, importedCapturedArchivedSessions, backupFolder)
            Me.ImportExisitingSessionsResourcesFromBackup(Session.SessionTypeEnumeration.PollingSession, Session.SessionState.SoftDeleted, TargetSubscriptionKey, TargetAppID, importedCapturedDeletedSessions, backupFolder)

        Catch ex As Exception
            MyClass.HandleException("ImportExistingDataToLiteDB()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Import Session Resources (files as Attached Files) into LiteDB BLOB storage
    ''' </summary>
    ''' <param name="sessionType"></param>
    ''' <param name="state"></param>
    ''' <param name="TargetSubscriptionKey"></param>
    ''' <param name="TargetAppID"></param>
    ''' <param name="sessions"></param>
    ''' <param name="backupFolder">Session resources from file storage (use LiteDB so this is where those files are read from)</param>
    Private Sub ImportExisitingSessionsResourcesFromBackup(sessionType As Session.SessionTypeEnumeration,
                                                           state As Session.SessionState,
                                                           TargetSubscriptionKey As String,
                                                           TargetAppID As String,
                                                           sessions As List(Of String),
                                                           backupFolder As String)
        ' For each session id, builds the LiteDB-side resource folder and the matching folder
        ' inside the backup, creates the target even when there is nothing to copy, and copies the
        ' backup folder over it with overwrite on.
        Try
            For Each importedSession As String In sessions
                ' for each imported session Id, check to see if actual resource files exist in storage
                Dim sessionResourceFolderAbsolutePath As String = GetSessionResourcesFolderAbsolutePath(TargetSubscriptionKey, TargetAppID, importedSession, sessionType, state)

                ' read from backup location
                Dim importedSessionResourceFolderAbsolutePath As String = backupFolder & Me.DataStorePathDelimiter & GetSessionFolderName(sessionType, state) & Me.DataStorePathDelimiter & DataStoreSessionFolderNamePrefix & importedSession & Me.DataStorePathDelimiter & DataStoreSessionResourcesFolderName

                ' create placeholder for resources in LiteDB file system
                My.Computer.FileSystem.CreateDirectory(sessionResourceFolderAbsolutePath)

                ' Sessions without a resources folder in the backup end up with an empty target
                ' folder.
                If Directory.Exists(importedSessionResourceFolderAbsolutePath) Then
                    My.Computer.FileSystem.CopyDirectory(importedSessionResourceFolderAbsolutePath, sessionResourceFolderAbsolutePath, True)
                End If
            Next

        Catch ex As Exception
            ' The try wraps the whole loop, so a failure on one session skips every session after
            ' it.
            MyClass.HandleException("ImportExisitingSessionsResourcesFromBackup()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Import Sessions and associated data (participants and polls/responses) from file based storage and save to LiteDB storage
    ''' </summary>
    ''' <param name="sessionType">session type (live or captured)</param>
    ''' <param name="state">state (live, archived, deleted)</param>
    ''' <param name="TargetSubscriptionKey"></param>
    ''' <param name="TargetAppID"></param>
    ''' <param name="fsRepo">file system repo pointing to file system repo</param>
    ''' <param name="liteDBRepo">LiteDB repo used to save imported session and related data </param>
    ''' <returns></returns>
    Private Function ImportExistingSessionsToLiteDB(sessionType As Session.SessionTypeEnumeration,
                                                    state As Session.SessionState,
                                                    TargetSubscriptionKey As String,
                                                    TargetAppID As String,
                                                    fsRepo As FileSystemRepository,
                                                    liteDBRepo As LiteDBRepository) As List(Of String)
        ' Returns the session ids listed by the file repository, including ids whose session could
        ' not be read; if the listing itself throws, an empty list is returned.
        Dim importedSessions As New List(Of String)
        Try
            importedSessions = fsRepo.GetSessionList(TargetSubscriptionKey, TargetAppID, sessionType, state)
            For Each importedSession As String In importedSessions
                Dim sessionData As Session = Nothing
                ' A read failure is swallowed and leaves sessionData Nothing, so that session is
                ' skipped here but stays in the returned list.
                Try
                    ' get session from file system storage
                    sessionData = fsRepo.GetSession(TargetSubscriptionKey, TargetAppID, importedSession, sessionType, state)
                Catch
                End Try
                ' The session is saved under its original id, with its LastModifiedDate and the
                ' same state it was read from.
                If sessionData IsNot Nothing Then
                    ' save session to liteDB storage
                    liteDBRepo.SaveSession(TargetSubscriptionKey, TargetAppID, importedSession, sessionData, sessionData.LastModifiedDate, state)

                    ' only for capture sessions, import participants and responses associated with polls (in addition to the session object)
                    If sessionType = Session.SessionTypeEnumeration.PollingSession Then
                        ' Responses are fetched per poll ordinal in the session's Polls list, so
                        ' responses under ordinals not listed there are not imported.
                        For Each sessionPoll As Poll In sessionData.Polls
                            Dim responses As List(Of Response) = Nothing
                            Try
                                ' get responses from file session storage
                                responses = fsRepo.GetPollResponses(TargetSubscriptionKey, TargetAppID, importedSession, sessionPoll.PollOrdinal, state)
                            Catch
                            End Try
                            ' Missing, unreadable or empty response sets are skipped.
                            ' CInt(TargetAppID) throws on a non-numeric id, which ends the whole
                            ' import through the outer handler.
                            If responses IsNot Nothing AndAlso responses.Count > 0 Then
                                ' save responses to liteDB storage
                                liteDBRepo.SaveResponses(TargetSubscriptionKey, CInt(TargetAppID), importedSession, sessionPoll.PollOrdinal, responses, state)
                            End If
                        Next

                        Dim participants As List(Of Participant) = Nothing
                        Try
                            ' get participants from file session storage
                            participants = fsRepo.GetParticipants(TargetSubscriptionKey, TargetAppID, importedSession, state)
                        Catch
                        End Try
                        ' Participants are read and saved once per session rather than per poll,
                        ' and only for polling sessions, so template sessions get no participants
                        ' or responses here.
                        If participants IsNot Nothing AndAlso participants.Count > 0 Then
                            ' save participants to liteDB storage
                            liteDBRepo.SaveParticipants(TargetSubscriptionKey, CInt(TargetAppID), importedSession, participants, participants)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            MyClass.HandleException("ImportExistingSessionsToLiteDB()", ex)
        End Try

        ' The full listed id list is returned even when the loop stopped early, and the resource
        ' copy uses it as given.
        Return importedSessions
    End Function


End Class
