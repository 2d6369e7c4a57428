' Stores polling sessions, participants and responses in LiteDB files, one database per
' subscription key under the local cache root. Every interface method calls UpdateDBConnection
' first. It keeps the open database when the key is unchanged and otherwise disposes it and opens
' that subscription's file. So the db and repo fields are shared state that follows the most
' recent key. Sessions are looked up by their session key as document id, while participants and
' responses are found by SessionKey plus a participant key or PollID. Most failures are logged
' through HandleException and rethrown, but GetSession wraps them unlogged, IsSessionAvailable
' turns them into False, and ChangeSessionName returns quietly when the session load fails.
#Region "Imports"

Imports PollModels
Imports LiteDB
Imports LoggingLibrary
Imports CloudVotePathsLocator
#End Region

''' <summary>
''' LiteDB repository
''' </summary>
Public Class LiteDBRepository
    Implements IRepository


    ''' <summary>
    ''' Every data method first opens, through UpdateDBConnection, the database of the subscription
    ''' key it receives; the same key keeps the database that is already open.
    ''' </summary>
    Private ReadOnly _Logger As Logging
    Private _ConnectionString As String
    Private repo As LiteRepository
    Private db As LiteDatabase
    ''' <summary>
    ''' Read-only auto property, so the constructor assigns it through its backing field
    ''' _LocalCacheRootPath.
    ''' </summary>
    Private ReadOnly Property LocalCacheRootPath As String
#Region "Constants"
    Private Const DBNAME As String = "sessions.db"
    Private Const SESSION_KEY As String = "SessionKey"
    Private Const PARTICIPANT_KEY As String = "ParticipantKey"
    Private Const POLL_ID As String = "PollID"
    Private Const PRIMARY_KEY As String = "_id"
#End Region
    Public Sub New(logger As Logging)
        _Logger = logger
        ' A root such as C:\Cache becomes C:\Cache\v1, and each subscription gets a SubXXX folder
        ' beneath it.
        _LocalCacheRootPath = PathsLocator.GetFolderPath(PathsLocator.LocationNames.LocalCacheRoot) & "\v1"

        ' BsonMapper.Global is process-wide, so these settings affect every LiteDB mapping in the
        ' process, not just this repository. With EmptyStringToNull off, an empty string is stored
        ' as "" rather than null.
        BsonMapper.Global.EmptyStringToNull = False
        BsonMapper.Global.ResolveMember =
            Sub(Type, memberInfo, member)
                If member.DataType Is GetType(Date) Then
                    ' Date members are stored as the Int64 from ToBinary, which keeps the Date's
                    ' Kind. DeleteResponse relies on this when it compares RecordedDateTime
                    ' against ToBinary.
                    member.Serialize = Function(o, m) CDate(o).ToBinary
                    member.Deserialize = Function(v, m) Date.FromBinary(v)
                End If
            End Sub

    End Sub

    ''' <summary>
    ''' CallerMemberName fills in the calling method's name, for example "SaveResponse", for the log
    ''' entry. The exception is then rethrown, so callers still see the failure.
    ''' </summary>
    Public Sub HandleException(ex As Exception, <Runtime.CompilerServices.CallerMemberName> Optional CallerMessage As String = "")
        _Logger.LogException(CallerMessage, ex)
        Throw ex
    End Sub

    ''' <summary>
    ''' Lock object held by GetSessions while it runs its session query.
    ''' </summary>
    Private _LockObj As New Object

    Private lastSubscriptionKey As String
    ''' <summary>
    ''' On first use lastSubscriptionKey is Nothing, so the comparison is False and the database is
    ''' opened. A Nothing SubscriptionKey throws at Equals and is reported by the caller's catch.
    ''' </summary>
    Public Sub UpdateDBConnection(SubscriptionKey As String)
        If SubscriptionKey.Equals(lastSubscriptionKey) Then Exit Sub
        lastSubscriptionKey = SubscriptionKey
        ' The repository is disposed before the database it wraps, and both before opening the
        ' next file. The null-conditional calls cover the first call, when neither exists yet.
        repo?.Dispose()
        db?.Dispose()
        Dim subFolder = $"{LocalCacheRootPath}\Sub{SubscriptionKey}"
        ' Created before opening because LiteDB is given a file path inside this folder.
        If Not IO.Directory.Exists(subFolder) Then
            IO.Directory.CreateDirectory(subFolder)
        End If

        db = New LiteDatabase(ConnectionString(SubscriptionKey))
        repo = New LiteRepository(db)

        ' Indexes the SessionKey field of responses and participants, which the delete and query
        ' methods filter on. EnsureIndex runs each time a subscription's database is opened.
        repo.EnsureIndex(Of Response, String)(Function(r) r.SessionKey)
        repo.EnsureIndex(Of Participant, String)(Function(p) p.SessionKey)
    End Sub

    Private Function ConnectionString(subscriptionKey As String) As String
        ' For key ABC and root C:\Cache\v1 this yields Filename=C:\Cache\v1\SubABC\sessions.db.
        Return $"Filename={LocalCacheRootPath}\Sub{subscriptionKey}\{DBNAME}"
    End Function
    Public Sub DeleteAllParticipants(targetSubscriptionKey As String, targetAppID As Integer, targetSessionKey As String, state As Session.SessionState) Implements IRepository.DeleteAllParticipants
        Try
            UpdateDBConnection(targetSubscriptionKey)
            ' Removes every participant in the session, whatever the other arguments.
            repo.DeleteMany(Of Participant)(Query.EQ(SESSION_KEY, targetSessionKey))
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Public Sub DeleteParticipant(targetSubscriptionKey As String, targetAppID As Integer, targetSessionKey As String, participantKey As String, state As Session.SessionState) Implements IRepository.DeleteParticipant
        Try
            UpdateDBConnection(targetSubscriptionKey)
            repo.DeleteMany(Of Participant)(Query.And(Query.EQ(SESSION_KEY, targetSessionKey), Query.EQ(PARTICIPANT_KEY, participantKey)))
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Public Sub DeleteResponse(targetSubscriptionKey As String, targetAppID As Integer, targetSessionKey As String, targetResponse As Response, state As Session.SessionState) Implements IRepository.DeleteResponse
        Try
            UpdateDBConnection(targetSubscriptionKey)
            ' First tries the response's own Id. Delete returns False when no document has that
            ' Id, and then the response is matched by its field values instead.
            If repo.Delete(Of Response)(targetResponse.Id) = False Then
                ' The match needs the session, participant, keypad, answer ordinal and recorded
                ' time all to be equal. The time is compared in its ToBinary form, as stored.
                Dim dbResponse = repo.Query(Of Response).Where(Query.And({
                                                                         Query.EQ(SESSION_KEY, targetSessionKey),
                                                                         Query.EQ(PARTICIPANT_KEY, targetResponse.ParticipantKey),
                                                                         Query.EQ(NameOf(Response.KeypadID), targetResponse.KeypadID),
                                                                         Query.EQ(NameOf(Response.SelectedAnswerOrdinal), targetResponse.SelectedAnswerOrdinal),
                                                                         Query.EQ(NameOf(Response.RecordedDateTime), targetResponse.RecordedDateTime.ToBinary)
                                                                         })
                                                               ).FirstOrDefault
                If dbResponse IsNot Nothing Then
                    ' Only the first matching response is deleted, even if several share those
                    ' values.
                    repo.Delete(Of Response)(dbResponse.Id)
                End If

            End If
        Catch ex As Exception
            HandleException(ex)
        End Try


    End Sub

    Public Sub DeleteResponses(targetSubscriptionKey As String, targetAppID As Integer, targetSessionKey As String, participantKey As String, state As Session.SessionState) Implements IRepository.DeleteResponses
        Try
            UpdateDBConnection(targetSubscriptionKey)
            repo.DeleteMany(Of Response)(Query.And(Query.EQ(SESSION_KEY, targetSessionKey), Query.EQ(PARTICIPANT_KEY, participantKey)))
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


    Public Sub UpdateSessionState(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As Session.SessionTypeEnumeration, CurrentState As Session.SessionState, TargetState As Session.SessionState) Implements IRepository.UpdateSessionState
        Try
            UpdateDBConnection(TargetSubscriptionKey)
            ' The session key is the document id, so SingleById finds the session directly.
            Dim session = repo.SingleById(Of Session)(TargetSessionKey)
            If session IsNot Nothing Then
                ' Works as a compare-and-set: the state changes only if it is still CurrentState.
                ' A missing session or a different state leaves the data unchanged without error.
                If session.State = CurrentState Then
                    session.State = TargetState
                    repo.Update(session)
                End If
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


    Public Sub RenameSession(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionType As Session.SessionTypeEnumeration, SourceSessionKey As String, DestinationSessionKey As String, State As Session.SessionState) Implements IRepository.RenameSession
        Try
            UpdateDBConnection(TargetSubscriptionKey)
            Dim session = repo.SingleById(Of Session)(SourceSessionKey)
            ' The session key is the document id and cannot be changed in place. So the old
            ' document is removed and the session is written again under DestinationSessionKey.
            repo.Delete(Of Session)(SourceSessionKey)
            session.SessionKey = DestinationSessionKey
            repo.Upsert(session)

            ' Participants and responses carry the session key in their SessionKey field. These
            ' two updates repoint every row of the source session to the new key.
            Dim participants = db.GetCollection(Of Participant).UpdateMany(BsonExpression.Create($"{{{SESSION_KEY}: @0}}", New BsonValue(DestinationSessionKey)), Query.EQ(SESSION_KEY, SourceSessionKey))
            Dim responses = db.GetCollection(Of Response).UpdateMany(BsonExpression.Create($"{{{SESSION_KEY}: @0}}", New BsonValue(DestinationSessionKey)), Query.EQ(SESSION_KEY, SourceSessionKey))
        Catch ex As Exception
            HandleException(ex)
        End Try


    End Sub

    Public Sub ChangeSessionName(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionType As Session.SessionTypeEnumeration, SourceSessionKey As String, SessionName As String) Implements IRepository.ChangeSessionName
        Try
            UpdateDBConnection(TargetSubscriptionKey)
            Dim session As Session = Nothing
            Try
                session = repo.SingleById(Of Session)(SourceSessionKey)
            Catch ex As Exception
                ' If loading the session throws, the method ends without saving or logging.
                Exit Sub
            End Try
            session.SessionName = SessionName
            repo.Upsert(session)

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
    Public Sub UpdatePolledQuestionResult(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionType As Session.SessionTypeEnumeration, SourceSessionKey As String, TargetSlideOrdinal As Integer, ResultText As String) Implements IRepository.UpdatePolledQuestionResult
        Try
            UpdateDBConnection(TargetSubscriptionKey)
            Dim session = repo.SingleById(Of Session)(SourceSessionKey)
            If session Is Nothing Then Exit Sub
            ' Slide ordinals are 1-based. With 5 slides, ordinal 3 updates Slides(2), while 0 or 6
            ' changes nothing. The session is still upserted in those cases.
            If TargetSlideOrdinal >= 1 AndAlso TargetSlideOrdinal <= session.Slides.Count Then
                session.Slides(TargetSlideOrdinal - 1).Question.ResultStatus = ResultText
            End If
            repo.Upsert(session)

        Catch ex As Exception
            HandleException(ex)
        End Try

    End Sub

    Public Sub SaveParticipant(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionKey As String, TargetParticipant As Participant) Implements IRepository.SaveParticipant
        Try
            UpdateDBConnection(TargetSubscriptionKey)
            ' The session key is written onto the caller's object before saving.
            TargetParticipant.SessionKey = TargetSessionKey
            repo.Upsert(TargetParticipant)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Public Sub SaveParticipants(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionKey As String, CurrentParticipants As IEnumerable(Of Participant), TargetParticipants As IEnumerable(Of Participant)) Implements IRepository.SaveParticipants
        Try
            UpdateDBConnection(TargetSubscriptionKey)
            ' A lookup tolerates duplicate participant keys and yields an empty sequence for an
            ' unknown key, so no exception is raised for new participants.
            Dim CurrentParticipantsIndex = CurrentParticipants.ToLookup(Function(p) p.ParticipantKey)
            'need to process targetParticipants as individual items to avoid failure to save one failure to save all
            For Each targetParticipant In TargetParticipants
                targetParticipant.SessionKey = TargetSessionKey
                Dim currentParticipant = CurrentParticipantsIndex(targetParticipant.ParticipantKey)
                ' An existing participant whose weight is unchanged is not written at all.
                If currentParticipant.Any Then
                    If currentParticipant.Any(Function(p) p.Weight <> targetParticipant.Weight) Then 'weight has changed
                        ' Reuses the stored participant's Id so the upsert overwrites that
                        ' document instead of adding a second one for the same key.
                        targetParticipant.Id = currentParticipant.First().Id
                        repo.Upsert(targetParticipant)
                    End If
                Else
                    ' Participants with no current entry are inserted through Upsert.
                    repo.Upsert(targetParticipant)

                End If
            Next
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Public Sub SaveResponse(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionKey As String, TargetPollID As Integer, TargetResponse As Response, State As Session.SessionState) Implements IRepository.SaveResponse
        Try
            UpdateDBConnection(TargetSubscriptionKey)
            TargetResponse.SessionKey = TargetSessionKey
            ' Participant keys are normalised to seven characters: "42" becomes "0000042", and a
            ' key of seven or more characters is left as it is.
            TargetResponse.ParticipantKey = TargetResponse.ParticipantKey.PadLeft(7, "0"c)
            TargetResponse.PollID = TargetPollID
            repo.Upsert(TargetResponse)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


    Public Sub SaveResponses(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionKey As String, TargetPollID As Integer, TargetResponses As IEnumerable(Of Response), State As Session.SessionState) Implements IRepository.SaveResponses
        Try
            UpdateDBConnection(TargetSubscriptionKey)
            ' The caller's response objects are changed in place, then all of them are upserted in
            ' one call.
            For Each r In TargetResponses
                r.SessionKey = TargetSessionKey
                r.ParticipantKey = r.ParticipantKey.PadLeft(7, "0"c)
                r.PollID = TargetPollID
            Next
            repo.Upsert(Of Response)(TargetResponses)
        Catch ex As Exception
            HandleException(ex)
        End Try

    End Sub


    Public Sub SaveSession(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSession As Session, TargetLastModifiedDate As Date, State As Session.SessionState) Implements IRepository.SaveSession
        Try
            UpdateDBConnection(TargetSubscriptionKey)
            ' The passed date and state overwrite whatever the session object already held.
            TargetSession.LastModifiedDate = TargetLastModifiedDate
            TargetSession.State = State
            repo.Upsert(TargetSession)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
    Public Function GetParticipant(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetParticipantKey As String, State As Session.SessionState) As Participant Implements IRepository.GetParticipant
        Dim participant As Participant = Nothing
        Try
            UpdateDBConnection(TargetSubscriptionKey)
            ' Returns Nothing when no participant matches the session and key.
            participant = repo.FirstOrDefault(Of Participant)(Query.And(Query.EQ(SESSION_KEY, TargetSessionKey), Query.EQ(PARTICIPANT_KEY, TargetParticipantKey)))
        Catch ex As Exception
            HandleException(ex)
        End Try
        Return participant
    End Function
    Public Function GetSession(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As Session.SessionTypeEnumeration, State As Session.SessionState) As Session Implements IRepository.GetSession
        Dim session As Session = Nothing
        Try
            UpdateDBConnection(TargetSubscriptionKey)
            ' Returns Nothing when no session has this key.
            session = repo.SingleById(Of Session)(TargetSessionKey)
        Catch ex As Exception
            ' This failure is not logged. It is wrapped in a new exception with a fixed message
            ' and the original as InnerException.
            Throw New Exception("LiteDBRepository.DeserializeSessionFromLocalDataStore", ex)
        End Try
        Return session
    End Function

    Public Function GetParticipants(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, Optional State As Session.SessionState = Session.SessionState.Active) As List(Of Participant) Implements IRepository.GetParticipants
        Dim participants As List(Of Participant) = Nothing
        Try
            UpdateDBConnection(TargetSubscriptionKey)
            participants = repo.Query(Of Participant).Where(Query.EQ(SESSION_KEY, TargetSessionKey)).ToList

        Catch ex As Exception
            HandleException(ex)
        End Try
        Return participants
    End Function

    Public Function GetPollResponses(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetPollOrdinal As Integer, State As Session.SessionState) As List(Of Response) Implements IRepository.GetPollResponses
        Dim responses As New List(Of Response)
        Try
            UpdateDBConnection(TargetSubscriptionKey)
            ' The poll ordinal is compared against each response's PollID. Results are ordered
            ' newest first by RecordedDateTime.
            responses = repo.Query(Of Response).Where(Query.And(Query.EQ(SESSION_KEY, TargetSessionKey), Query.EQ(POLL_ID, TargetPollOrdinal))).OrderByDescending(Function(a) a.RecordedDateTime).ToList


        Catch ex As Exception
            HandleException(ex)
        End Try
        Return responses
    End Function

    Public Function GetSessions(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionType As Session.SessionTypeEnumeration, Optional State As Session.SessionState = Session.SessionState.Active) As List(Of Session) Implements IRepository.GetSessions
        Dim sessions As New List(Of Session)
        Try
            UpdateDBConnection(TargetSubscriptionKey)
            ' Calls to GetSessions on the same instance run their query one at a time.
            SyncLock _LockObj
                ' State defaults to Active, so omitting it returns only Active sessions, not
                ' sessions in every state.
                sessions = repo.Query(Of Session)().Where(Function(x) x.SessionType = TargetSessionType AndAlso x.State = State).ToList
            End SyncLock


        Catch ex As Exception
            HandleException(ex)
        End Try
        Return sessions
    End Function

    Public Function GetSessionList(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionType As Session.SessionTypeEnumeration, State As Session.SessionState) As List(Of String) Implements IRepository.GetSessionList
        Dim sessionList As List(Of String) = Nothing
        Try
            UpdateDBConnection(TargetSubscriptionKey)
            ' Returns only the session keys, filtered by session type and state.
            sessionList = repo.Query(Of Session).Where(Function(x) x.SessionType = TargetSessionType AndAlso x.State = State).Select(Function(s) s.SessionKey).ToList
        Catch ex As Exception
            HandleException(ex)
        End Try
        Return sessionList
    End Function

    Public Function IsSessionAvailable(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As Session.SessionTypeEnumeration, Optional State As Session.SessionState = Session.SessionState.Active) As Boolean Implements IRepository.IsSessionAvailable
        Try
            UpdateDBConnection(TargetSubscriptionKey)
            ' Checks only whether a session document has this key as its _id; session type and
            ' state are not checked. Any exception yields False instead of being logged.
            Return (db.GetCollection(Of Session).Exists(Query.EQ(PRIMARY_KEY, TargetSessionKey)))
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function MoveCapturedResponsesToSpecificPoll(TargetSubscriptionKey As String,
                                                        TargetAppID As Integer,
                                                        TargetSessionKey As String,
                                                        TargetPollID As Integer) As Boolean Implements IRepository.MoveCapturedResponsesToSpecificPoll
        Dim result As Boolean

        Try
            UpdateDBConnection(TargetSubscriptionKey)
            ' The update expression sets PollID, for example {PollID: 5} for poll 5, on every
            ' response in the session whose PollID is 0. Returns True when at least one response
            ' was changed.
            result = db.GetCollection(Of Response).UpdateMany($"{{{POLL_ID}: {TargetPollID}}}", Query.And(Query.EQ(SESSION_KEY, TargetSessionKey), Query.EQ(POLL_ID, 0))) > 0

        Catch ex As Exception
            HandleException(ex)
        End Try
        Return result
    End Function

End Class
