' Exposes one service object through which presenter and participant code creates, runs, stores
' and reports on polling sessions. Nearly every public method takes a Credential, reads its
' SubscriptionKey and WebAppID, and forwards the call to one of two stores built in the
' constructor. Most session edits follow a read-modify-write cycle: deserialize a Session, change
' fields, serialize it back, and often deserialize again so the caller gets what storage holds.
' The session key "0" acts as the slot for the live polling session: ActivatePollingSession
' renames a session into it after DeactivatePollingSession renames the previous occupant back to
' its OriginalSessionKey, and several methods default to that key. Failures pass through
' HandleException, which always throws a wrapping exception, while the Remove* methods instead
' swallow errors and return False.
Imports System.ComponentModel
Imports PollModels
Imports PollDataStore
Imports SubscriptionModels
Imports OutcomesModels

''' <summary>
''' Holds no session state of its own beyond the two store references, so each call rereads what it
''' needs from storage and one instance can serve different credentials and sessions in turn.
''' </summary>
Public Class PollService
    Implements INotifyPropertyChanged

    ' *** DECLARATIONS FOR INTERFACE IMPLEMENTATIONS ***
    ' ... INotifyPropertyChanged inteface implementation ...
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raises PropertyChanged with this service as the sender and the given name as the changed
    ''' property.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ' *** PRIVATE DATA STORAGE AND ACCESS DECLARATIONS ***
    ' ... private data stores ...
    Private MySessionsDataStore As SessionsDataStore
    ''' <summary>
    ''' The two stores split the work: the sessions store serves sessions, participants, responses,
    ''' text messages, resource paths and per-session reports, while the reports store holds
    ''' cross-session reports, report headers for an empty session key and the responses-per-answer
    ''' report. Both are set once in a constructor and not reassigned anywhere in this class.
    ''' </summary>
    Private MyReportsDataStore As ReportsDataStore

    ' *** CONSTRUCTOR AND ACCESS METHODS ***
    Public Sub New(ByVal Repository As IRepository,
                   ByVal TargetStorageAccountName As String,
                   ByVal TargetStorageAccountKey As String,
                   ByVal DataStoreLocation As GenericDataStore.DataStoreLocationEnumeration,
                   ByVal DataStoreVersion As String,
                   ByVal isAutoProxy As Boolean,
                   Optional ByVal proxyAddress As String = "",
                   Optional ByVal port As String = "",
                   Optional ByVal username As String = "",
                   Optional ByVal passwd As String = "",
                   Optional ByVal useDefaultCreds As Boolean = True)
        ' Both stores are created inside one Try, so any failure, including an unsupported
        ' version, surfaces as "Unable to create service object." with the cause kept as the inner
        ' exception; a constructor that throws leaves no partly built instance for the caller.
        Try
            ' Only the exact string "v1" is accepted; "V1" or "v2" are rejected before either
            ' store is created.
            If DataStoreVersion <> "v1" Then Throw New System.Exception("Data model version (" & DataStoreVersion & ") not supported.")
            ' Only the sessions store receives the repository and the proxy and credential
            ' settings; the reports store below is built from the account, location and version
            ' alone.
            MySessionsDataStore = New SessionsDataStore(Repository, TargetStorageAccountName, TargetStorageAccountKey,
                                                        DataStoreLocation, DataStoreVersion, isAutoProxy,
                                                        proxyAddress, port, username, passwd, useDefaultCreds)
            MyReportsDataStore = New ReportsDataStore(TargetStorageAccountName, TargetStorageAccountKey,
                                                      DataStoreLocation, DataStoreVersion)
        Catch ex As Exception
            Throw New System.Exception("Unable to create service object.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Alternative constructor that takes a local cache root path instead of a repository; the path
    ''' goes to both stores, while the proxy settings again go only to the sessions store.
    ''' </summary>
    Public Sub New(ByVal TargetStorageAccountName As String, ByVal TargetStorageAccountKey As String,
                   ByVal DataStoreLocation As GenericDataStore.DataStoreLocationEnumeration,
                   ByVal DataStoreVersion As String,
                   ByVal LocalCacheRootPath As String,
                   ByVal isAutoProxy As Boolean,
                   Optional ByVal proxyAddress As String = "",
                   Optional ByVal port As String = "",
                   Optional ByVal username As String = "",
                   Optional ByVal passwd As String = "",
                   Optional ByVal useDefaultCreds As Boolean = True)
        Try
            ' Same version gate as the other constructor, checked before any store is built.
            If DataStoreVersion <> "v1" Then Throw New System.Exception("Data model version (" & DataStoreVersion & ") not supported.")
            MySessionsDataStore = New SessionsDataStore(TargetStorageAccountName, TargetStorageAccountKey,
                                                        DataStoreLocation, DataStoreVersion, LocalCacheRootPath, isAutoProxy,
                                                        proxyAddress, port, username, passwd, useDefaultCreds)
            MyReportsDataStore = New ReportsDataStore(TargetStorageAccountName, TargetStorageAccountKey,
                                                      DataStoreLocation, DataStoreVersion, LocalCacheRootPath)
        Catch ex As Exception
            Throw New System.Exception("Unable to create service object.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Generic pass-throughs to the sessions store for arbitrary data saved at a location and file
    ''' name. Unlike the session methods they do not wrap exceptions, so store errors reach the
    ''' caller exactly as raised.
    ''' </summary>
    Public Sub SaveDataToLocation(Of T)(ByVal data As T, ByVal location As String, ByVal fileName As String)
        MySessionsDataStore.SerializeDataToLocation(data, location, fileName)
    End Sub

    ''' <summary>
    ''' T must be the type that was saved at that location and file name; the conversion is done by
    ''' the store.
    ''' </summary>
    Public Function GetDataFromLocation(Of T)(ByVal location As String, ByVal fileName As String) As T
        Return MySessionsDataStore.DeSerializeDataFromLocation(Of T)(location, fileName)
    End Function

    ''' <summary>
    ''' Lets a caller test for saved data before calling GetDataFromLocation.
    ''' </summary>
    Public Function IsDataAvailable(ByVal location As String, ByVal fileName As String) As Boolean
        Return MySessionsDataStore.IsDataAvailable(location, fileName)
    End Function

    Public Sub RemoveData(ByVal location As String, ByVal fileName As String)
        MySessionsDataStore.RemoveData(location, fileName)
    End Sub

    ''' <summary>
    ''' Always throws: wraps TargetException in a new exception carrying Message. Callers use it to
    ''' leave a method from inside a Catch, so after a failure a method's default return value is
    ''' not returned; the caller gets an exception instead.
    ''' </summary>
    Private Sub HandleException(ByVal Message As String, ByVal TargetException As System.Exception)
        ' *** CALL THIS FROM WITHIN A CATCH BLOCK TO LOG AND/OR RETHROW THE EXCEPTION WITH THE SPECIFIED INFORMATION ***
        ' NOTE: CAN LOOK INSIDE EXCEPTION LIST AND EXTRACT MESSAGE DATA AND/OR INSPECT ERROR NUMBER HERE...
        Throw New System.Exception(Message, TargetException)
    End Sub

    ''' <summary>
    ''' Returns True when any message in the exception's inner-exception chain contains TargetText,
    ''' using a case-sensitive String.Contains; the whole chain is walked even after a match, and a
    ''' Nothing exception gives False.
    ''' </summary>
    Private Function ExceptionMessageContains(ByVal TargetException As System.Exception, ByVal TargetText As String) As Boolean
        Dim MessageContainsTargetText As Boolean = False
        Dim CurrentException As System.Exception = TargetException
        While Not CurrentException Is Nothing
            If CurrentException.Message.Contains(TargetText) Then MessageContainsTargetText = True
            CurrentException = CurrentException.InnerException
        End While
        Return MessageContainsTargetText
    End Function

    ' *** SESSION SYNCHRONIZATION METHODS ***

    Public Function JoinParticipantToPollingSession(ByVal TargetSubscriptionKey As String, ByVal TargetWebAppID As WebAppIdentifier.WebAppIDEnumeration, ByVal TargetSessionKey As String, ByVal TargetParticipant As Participant) As Credential
        ' ** NOTES:
        ' ... assumes targetsessionkey points to a polling session

        Dim TargetCredential As New Credential
        ' Joins one participant to a polling session and returns a participant credential. The
        ' session header is fetched first, then the participant record is read, created if absent,
        ' written and read back. TargetParticipantRecord starts as Nothing, which is how a failed
        ' lookup below is detected.
        Dim TargetParticipantRecord As Participant
        Dim TargetSessionHeader As SessionHeader
        Try
            ' The header is not used afterwards; any exception from this call goes straight to the
            ' outer handler, so no participant data is written and no credential is issued.
            TargetSessionHeader = MySessionsDataStore.GetSessionHeaderFromDataStore(TargetSubscriptionKey, TargetWebAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession)
            ' ... check if this participant is already registered in the system... 
            Try
                ' A failed read is swallowed on purpose: it leaves the record as Nothing, which
                ' the next block treats as a participant not yet registered.
                TargetParticipantRecord = MySessionsDataStore.DeserializeParticipantFromDataStore(TargetSubscriptionKey, TargetWebAppID, TargetSessionKey, TargetParticipant.ParticipantKey, Session.SessionState.Active)
            Catch ex As Exception
                ' ... no action necessary...
            End Try
            ' ... if not then register or re-register... this may update invitation email, tag...
            If TargetParticipantRecord Is Nothing Then
                ' Only key, invitation email and tag are copied for a new record; an existing
                ' record is written back unchanged, so this method does not update a registered
                ' participant's details, unlike RegisterParticipantToPollingSession.
                TargetParticipantRecord = New Participant(False)
                TargetParticipantRecord.ParticipantKey = TargetParticipant.ParticipantKey
                TargetParticipantRecord.InvitationEmail = TargetParticipant.InvitationEmail
                TargetParticipantRecord.Tag = TargetParticipant.Tag
            End If
            ' Written for both new and existing records, then re-read so the credential below
            ' takes the key as stored; if the re-read fails the outer handler throws and no
            ' credential is returned.
            MySessionsDataStore.SerializeParticipantToDataStore(TargetSubscriptionKey, TargetWebAppID, TargetSessionKey, TargetParticipantRecord)
            ' ... verify stored data...
            TargetParticipantRecord = MySessionsDataStore.DeserializeParticipantFromDataStore(TargetSubscriptionKey, TargetWebAppID, TargetSessionKey, TargetParticipantRecord.ParticipantKey, Session.SessionState.Active)
            ' ... by this point the participant should be a valid member of the polling session...
            TargetCredential.CredentialType = Credential.CredentialTypeEnumeration.ParticipantCredential
            TargetCredential.IsAuthenticated = True
            TargetCredential.AuthenticationDateTime = Now
            TargetCredential.SubscriptionKey = TargetSubscriptionKey
            TargetCredential.WebAppID = TargetWebAppID
            TargetCredential.SessionKey = TargetSessionKey
            ' The credential carries subscription, app, session and participant keys plus the
            ' authentication time; callers pass it back to the other methods, which read
            ' SubscriptionKey and WebAppID from it.
            TargetCredential.ParticipantKey = TargetParticipantRecord.ParticipantKey
        Catch ex As System.Exception
            HandleException("JoinParticipantToPollingSession()", ex)
        End Try
        ' On success the filled credential; any failure above has already thrown through
        ' HandleException, so a half-filled credential is not returned from a failed join.
        Return TargetCredential
    End Function

    ''' <summary>
    ''' Issues a credential for a whole group rather than one participant, so ParticipantKey is not
    ''' set. The credential is marked authenticated only when the stored header's SessionKey equals
    ''' the requested key; otherwise it comes back with none of the fields below set by this method.
    ''' </summary>
    Public Function JoinParticipantGroupToPollingSession(ByVal TargetSubscriptionKey As String, ByVal TargetWebAppID As WebAppIdentifier.WebAppIDEnumeration, ByVal TargetSessionKey As String) As Credential
        ' ** NOTES:
        ' ... assumes targetsessionkey points to a polling session

        Dim TargetCredential As New Credential
        Dim TargetSessionHeader As SessionHeader
        Try
            Try
                TargetSessionHeader = MySessionsDataStore.GetSessionHeaderFromDataStore(TargetSubscriptionKey, TargetWebAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession)
            Catch ex As System.Exception
                ' Any header lookup error is replaced by this one message, so callers see a single
                ' reason for a missing or unreadable polling session.
                Throw New System.Exception("Problem verifying existence of specified polling session.")
            End Try
            ' Exact, case-sensitive comparison of the stored header key with the requested key.
            If TargetSessionHeader.SessionKey = TargetSessionKey Then
                ' ... set up authenticated participant credential... 
                ' ... given the living in the mobile app in Xamarin world, the credential would be kept on the disk until replaced in
                '     authentication event sequence...
                TargetCredential.CredentialType = Credential.CredentialTypeEnumeration.ParticipantCredential
                TargetCredential.IsAuthenticated = True
                TargetCredential.AuthenticationDateTime = Now
                TargetCredential.SubscriptionKey = TargetSubscriptionKey
                TargetCredential.WebAppID = TargetWebAppID
                TargetCredential.SessionKey = TargetSessionKey
            End If
        Catch ex As System.Exception
            HandleException("JoinParticipantGroupToPollingSession()", ex)
        End Try
        Return TargetCredential
    End Function

    ' *** SESSION MANIPULATION METHODS DRIVEN BY PRESNET APPLICATION ***

    ' ... generic ...
    Public Function GetSessionHeaders(ByVal TargetCredential As Credential,
                                      ByVal TargetSessionType As Session.SessionTypeEnumeration,
                                      Optional ByVal State As Session.SessionState = Session.SessionState.Active) _
        As System.ComponentModel.BindingList(Of SessionHeader)
        ' Lists headers for every session of one type and state under the credential's
        ' subscription and app; State defaults to Active, so draft or unsynchronized sessions need
        ' an explicit argument.
        Dim TargetList As New System.ComponentModel.BindingList(Of SessionHeader)
        Try
            TargetList = MySessionsDataStore.GetSessionHeadersFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                                            TargetSessionType, State)
        Catch ex As System.Exception
            HandleException("GetSessionHeaders()", ex)
        End Try
        Return TargetList
    End Function

    ''' <summary>
    ''' Resolves the resources folder for the credential's own SessionKey in the Active state; the
    ''' template and polling variants further down take the key as a parameter instead.
    ''' </summary>
    Public Function GetSessionResourcesFolderAbsolutePath(ByVal TargetCredential As Credential, ByVal TargetSessionType As Session.SessionTypeEnumeration) As String
        Dim AbsolutePath As String = ""
        Try
            AbsolutePath = MySessionsDataStore.GetSessionResourcesFolderAbsolutePath(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                                           TargetCredential.SessionKey, TargetSessionType, Session.SessionState.Active)
        Catch ex As System.Exception
            HandleException("GetSessionResourcesFolderAbsolutePath()", ex)
        End Try
        Return AbsolutePath
    End Function

    ' -- master session methods --

    Public Function GetMasterSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As Session
        ' Fetches a master session, or creates one when TargetSessionKey is empty. Creation writes
        ' a new Session(True) under its own SessionKey, then the same read as for an existing key
        ' loads it back, so the returned object always comes from storage. The key parameter is
        ' ByVal, so the caller learns a newly created key only from the returned session's
        ' SessionKey.
        Dim TargetMasterSession As Session
        ' ... could move this to the mobile app...
        Try
            If TargetSessionKey = "" Then
                TargetMasterSession = New Session(True)
                TargetMasterSession.SessionType = Session.SessionTypeEnumeration.MasterSession
                ' Saved before the read below so that read can find a freshly created session;
                ' swapping the two steps would look up a key that has not been written yet.
                MySessionsDataStore.SerializeSessionToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                                TargetMasterSession.SessionKey, TargetMasterSession, Session.SessionState.Active)
                ' Reassigning the ByVal parameter only redirects the read below to the new key.
                TargetSessionKey = TargetMasterSession.SessionKey
            End If
            TargetMasterSession = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                                    TargetSessionKey, Session.SessionTypeEnumeration.MasterSession, Session.SessionState.Active)
        Catch ex As System.Exception
            HandleException("GetMasterSession()", ex)
        End Try
        Return TargetMasterSession
    End Function

    ''' <summary>
    ''' Saves the caller's session as Active under TargetSessionKey and returns a copy read back
    ''' from the store, so the caller receives what storage holds rather than its own instance. The
    ''' key argument, not the object's SessionKey, is what the store is given as the location.
    ''' </summary>
    Public Function PutMasterSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetSession As Session) As Session
        Dim TargetMasterSession As Session
        Try
            ' ... save updated data to session object... may add createdatetime export to JSON... may add lastupdatedatetime export to JSON...
            MySessionsDataStore.SerializeSessionToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                            TargetSessionKey, TargetSession, Session.SessionState.Active)
            TargetMasterSession = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                                    TargetSessionKey, Session.SessionTypeEnumeration.MasterSession, Session.SessionState.Active)
        Catch ex As System.Exception
            HandleException("PutMasterSession()", ex)
        End Try
        Return TargetMasterSession
    End Function

    ''' <summary>
    ''' Returns True after the store deletes the Active master session; a failed delete raises an
    ''' exception through HandleException rather than returning False.
    ''' </summary>
    Public Function DeleteLocalMasterSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As Boolean
        ' ** NOTES:
        ' 1) ASSUMES THAT CLOUD MASTER SESSION VERSION HAS ALREADY BEEN CREATED...
        ' 2) ALSO ASSUMES THAT INTERNAL CURRENT SESSION KEY IS SET AND REFERENCES A SESSION... 
        Dim OperationStatus As Boolean = False
        Try
            MySessionsDataStore.DeleteSession(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                              TargetSessionKey, Session.SessionTypeEnumeration.MasterSession, Session.SessionState.Active)
            OperationStatus = True
        Catch ex As Exception
            HandleException("Unable to delete Master Session.", ex)
        End Try
        Return OperationStatus
    End Function

    ' -- template session methods --

    Public Function IsActiveTemplateAvailable(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As Boolean
        ' No exception wrapping here, so store errors propagate as raised. The store call takes no
        ' state argument, unlike the typed lookups elsewhere.
        Return CBool(MySessionsDataStore.IsSessionAvailable(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                            TargetSessionKey, Session.SessionTypeEnumeration.TemplateSession))
    End Function

    ''' <summary>
    ''' Same create-if-empty pattern as GetMasterSession, but for a TemplateSession. The report
    ''' builders call this with a definition's template key, so an empty key there yields a fresh,
    ''' empty template rather than an error.
    ''' </summary>
    Public Function GetTemplateSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As Session
        Dim TargetTemplateSession As Session
        Try
            If TargetSessionKey = "" Then
                TargetTemplateSession = New Session(True)
                TargetTemplateSession.SessionType = Session.SessionTypeEnumeration.TemplateSession
                MySessionsDataStore.SerializeSessionToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                                TargetTemplateSession.SessionKey, TargetTemplateSession, Session.SessionState.Active)
                TargetSessionKey = TargetTemplateSession.SessionKey
            End If
            TargetTemplateSession = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                                    TargetSessionKey, Session.SessionTypeEnumeration.TemplateSession, Session.SessionState.Active)
        Catch ex As System.Exception
            HandleException("GetTemplateSession()", ex)
        End Try
        Return TargetTemplateSession
    End Function

    ''' <summary>
    ''' Unlike PutMasterSession and PutPollingSession, the state for both the write and the
    ''' read-back comes from TargetSession.State, so a template is saved into whichever state it
    ''' carries.
    ''' </summary>
    Public Function PutTemplateSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetSession As Session) As Session
        Dim TargetTemplateSession As Session
        Try
            ' ... save updated data to session object... may add createdatetime export to JSON... may add lastupdatedatetime export to JSON...
            MySessionsDataStore.SerializeSessionToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                            TargetSessionKey, TargetSession, TargetSession.State)
            TargetTemplateSession = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                                    TargetSessionKey, Session.SessionTypeEnumeration.TemplateSession, TargetSession.State)
        Catch ex As System.Exception
            HandleException("PutTemplateSession()", ex)
        End Try
        Return TargetTemplateSession
    End Function

    ''' <summary>
    ''' Delegates to the store with the TemplateSession type and no state argument; the subscription
    ''' key, app ID and session key decide which stored session is published.
    ''' </summary>
    Public Sub PublishPollingSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String)
        ' NOTES: 
        ' - not sure if it is necessary to provide access to source and destination data model version 
        '   ... for now will assume that data store object manages version...
        ' - ASSUME: TARGET SESSION IS CURRENTLY DIRTY AND AVAILABLE FOR PUBLICATION...
        Try
            MySessionsDataStore.PublishSessionToCloudDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey,
                                                         Session.SessionTypeEnumeration.TemplateSession)
        Catch ex As System.Exception
            HandleException("Unable to publish polling session.", ex)
        End Try
    End Sub

    Public Sub MoveTemplateSessionToCloudDrive(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String)
        Try
            ' Passes both SubscriptionId and SubscriptionKey from the credential. The session is
            ' taken from the Active state, and the two trailing False values fill the positions
            ' that MovePollingSessionToCloudDrive uses for keepLocalReports and
            ' DoNotKeepLocalReportsData.
            MySessionsDataStore.MoveSessionToCloudDataStore(TargetCredential.SubscriptionId, TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey,
                                                                Session.SessionTypeEnumeration.TemplateSession, Session.SessionState.Active, False, False)
        Catch ex As System.Exception
            HandleException("Unable to move template session to cloud drive.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Brings a session of any type and state back from cloud storage. A thread abort has its own
    ''' Catch only to give it a different message; both Catch clauses end in HandleException, so
    ''' both throw.
    ''' </summary>
    Public Sub MoveSessionFromCloudDrive(ByVal TargetCredential As Credential,
                                         ByVal TargetSessionKey As String,
                                         ByVal targetSessionType As Session.SessionTypeEnumeration,
                                         ByVal State As Session.SessionState)
        Try
            MySessionsDataStore.MoveSessionFromCloudDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, targetSessionType, State)
        Catch ex As Threading.ThreadAbortException
            HandleException("PollService.MoveSessionFromCloudDrive", ex)
        Catch ex As System.Exception
            HandleException("MoveSessionFromCloudDrive", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves a template session's resources folder in the given state, defaulting to Active.
    ''' </summary>
    Public Function GetTemplateSessionResourcesFolderAbsolutePath(ByVal TargetCredential As Credential,
                                                                  ByVal TargetSessionKey As String,
                                                                  ByVal FolderDelimiter As String,
                                                                  Optional ByVal State As Session.SessionState = Session.SessionState.Active) As String
        Dim AbsolutePath As String = String.Empty
        Try
            AbsolutePath = MySessionsDataStore.GetSessionResourcesFolderAbsolutePath(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                                                     TargetSessionKey, Session.SessionTypeEnumeration.TemplateSession, State)
        Catch ex As System.Exception
            HandleException("Unable to get Template Session Resources Folder Absolute Path.", ex)
        End Try
        Return AbsolutePath
    End Function

    ''' <summary>
    ''' Gets file path to video file inside data store upon given session key and slide ordinal
    ''' </summary>
    ''' <param name="slideOrdinal"></param>
    ''' <param name="sessionKey"></param>
    ''' <param name="targetCreds"></param>
    ''' <param name="videoExtension">Extension of video file.
    ''' Not using MEI to avoid dependency chain.
    ''' Hence, passing this argument to keep it generic </param>
    ''' <returns></returns>
    Public Function GetSlideVideoPath(slideOrdinal As Integer,
                                      sessionKey As String,
                                      targetCreds As Credential,
                                      videoExtension As String) As String

        ' Builds the expected video path as the template's resources folder plus "\Slide", the
        ' ordinal and the extension; ordinal 3 with ".mp4" gives "<folder>\Slide3.mp4", so
        ' videoExtension must include its leading dot. The path is returned whether or not the
        ' file exists; the Catch fires only when the folder lookup fails.
        Dim videoFilePath As String = String.Empty

        Try
            videoFilePath = GetTemplateSessionResourcesFolderAbsolutePath(targetCreds, sessionKey, "\", Session.SessionState.Active) + "\Slide" + slideOrdinal.ToString + videoExtension
        Catch ex As System.Exception
            HandleException("Video file doesn't exists against session " & sessionKey & " slide ordinal: " & slideOrdinal.ToString, ex)
        End Try

        Return videoFilePath

    End Function

    ' -- shared template session and polling session methods --

    Public Function ClearLocalTemplateSessions(ByVal TargetCredential As Credential) As Boolean
        ' Deletes every Active template session of the credential's subscription and app, one at a
        ' time. If a deletion fails part way, sessions deleted earlier stay deleted and the
        ' exception is rethrown, so a True result means the whole list was cleared.
        Dim OperationStatus As Boolean = False
        Dim TargetList As System.ComponentModel.BindingList(Of SessionHeader)
        Try
            TargetList = New System.ComponentModel.BindingList(Of SessionHeader)
            ' -- HACK: this routine works with active sessions and not draft.
            TargetList = MySessionsDataStore.GetSessionHeadersFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                                            Session.SessionTypeEnumeration.TemplateSession, Session.SessionState.Active)
            ' The header list is fetched in full before any deletion, so the loop enumerates a
            ' list that the deletions do not modify.
            For Each TargetSessionHeader As SessionHeader In TargetList
                MySessionsDataStore.DeleteSession(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                  TargetSessionHeader.SessionKey, Session.SessionTypeEnumeration.TemplateSession, Session.SessionState.Active)
            Next
            OperationStatus = True
        Catch ex As Exception
            HandleException("Unable to clear Template Sessions.", ex)
        End Try
        Return OperationStatus
    End Function

    ''' <summary>
    ''' Deletes a session of any type and state. The credential is passed ByRef but only read for
    ''' its subscription key and app ID.
    ''' </summary>
    Public Sub DeleteLocalSession(ByRef targetCredential As Credential,
                                  ByVal targetSessionKey As String,
                                  ByVal targetSessionType As Session.SessionTypeEnumeration,
                                  ByVal State As Session.SessionState)

        Try
            MySessionsDataStore.DeleteSession(targetCredential.SubscriptionKey,
                                              targetCredential.WebAppID,
                                              targetSessionKey,
                                              targetSessionType,
                                              State)
        Catch ex As System.Exception
            HandleException("DeleteLocalSession", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves a template between subscriptions. Only WebAppID is read from the credential; both
    ''' subscription keys come from the arguments, so neither has to be the credential's own
    ''' subscription.
    ''' </summary>
    Public Sub MoveTemplateSession(ByVal TargetCredential As Credential, ByVal SourceSubscriptionKey As String, ByVal DestinationSubscriptionKey As String, ByVal TargetSessionKey As String)
        Try
            MySessionsDataStore.MoveSessionInDataStore(SourceSubscriptionKey, DestinationSubscriptionKey, TargetCredential.WebAppID, Session.SessionTypeEnumeration.TemplateSession, TargetSessionKey)
        Catch ex As System.Exception
            HandleException("MoveTemplateSession()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies a template from one subscription and key to another; as in MoveTemplateSession, only
    ''' WebAppID is read from the credential.
    ''' </summary>
    Public Sub CopyTemplateSession(ByVal TargetCredential As Credential, ByVal SourceSubscriptionKey As String, ByVal DestinationSubscriptionKey As String, ByVal SourceSessionKey As String, ByVal DestinationSessionKey As String)
        ' *** ASSUMES SOURCE AND DESTINATION SESSIONS MATCH...
        Try
            MySessionsDataStore.CopySessionInDataStore(SourceSubscriptionKey, DestinationSubscriptionKey,
                                                  TargetCredential.WebAppID, Session.SessionTypeEnumeration.TemplateSession, SourceSessionKey, DestinationSessionKey)
        Catch ex As System.Exception
            HandleException("CopyTemplateSession()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Hands the session object, slide ordinal and image file path to the store to import one slide
    ''' background into a template, rethrowing any failure with a generic message.
    ''' </summary>
    Private Sub ImportTemplateSessionSlideBackgroundFile(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetSession As Session, ByVal TargetSlideOrdinal As Integer, ByVal TargetImageFilePath As String)
        Try
            MySessionsDataStore.ImportTemplateSessionSlideBackgroundFile(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, TargetSession, TargetSlideOrdinal, TargetImageFilePath)
        Catch ex As System.Exception
            HandleException("Unable to import slide backgrounds.", ex)
        End Try
    End Sub

    ' *** POLLING SESSION MANIPULATION METHODS DRIVEN BY PRESENTER APPLICATION ***

    Public Sub ChangePollingSessionName(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String, ByVal SessionName As String)
        Try
            ' Sets the stored name of an Active polling session located by type and key; loading
            ' and saving the session is left to the store.
            MySessionsDataStore.ChangeSessionNameInDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                             Session.SessionTypeEnumeration.PollingSession, TargetPollingSessionKey,
                                                             SessionName, Session.SessionState.Active)
        Catch ex As System.Exception
            HandleException("ChangePollingSessionName()", ex)
        End Try
    End Sub

    Public Sub UpdatePolledQuestionResult(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String, ByVal TargetSlideOrdinal As Integer, ByVal ResultText As String)
        Try
            ' Stores result text against one slide ordinal of an Active polling session; the store
            ' performs the read and write of the session.
            MySessionsDataStore.UpdatePolledQuestionResultInDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                             Session.SessionTypeEnumeration.PollingSession, TargetPollingSessionKey,
                                                                      TargetSlideOrdinal, ResultText, Session.SessionState.Active)
        Catch ex As System.Exception
            HandleException("ChangePollingSessionName()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the caller's session as Active under TargetSessionKey, then reads it back as a
    ''' PollingSession so the returned object is the stored one.
    ''' </summary>
    Public Function PutPollingSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetSession As Session) As Session
        Dim TargetPollingSession As Session
        Try
            MySessionsDataStore.SerializeSessionToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                            TargetSessionKey, TargetSession, Session.SessionState.Active)
            ' -- may not need to do this each time...
            TargetPollingSession = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                                     TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)
        Catch ex As System.Exception
            HandleException("PutPollingSession()", ex)
        End Try
        Return TargetPollingSession
    End Function

    ''' <summary>
    ''' Loads an Active polling session by key. Many methods below, including every report builder,
    ''' load sessions through this method and inherit its wrapped exception when the key is unknown.
    ''' </summary>
    Public Function GetPollingSession(ByVal TargetCredential As Credential,
                                      ByVal TargetSessionKey As String) As Session
        Dim TargetPollingSession As Session
        Try
            TargetPollingSession = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey,
                                                                                       TargetCredential.WebAppID,
                                                                                       TargetSessionKey,
                                                                                       Session.SessionTypeEnumeration.PollingSession,
                                                                                       Session.SessionState.Active)
        Catch ex As System.Exception
            HandleException("GetPollingSession()", ex)
        End Try
        Return TargetPollingSession
    End Function

    ''' <summary>
    ''' Builds a new polling session from a stored Active template. The template is loaded, a new
    ''' Session is derived from it with Session(True, template), resources are copied from the
    ''' template key to the new key, then the session is typed as polling, tagged with PollingApp,
    ''' saved and read back. An empty template key is rejected before any storage access.
    ''' </summary>
    Public Function CreatePollingSession(ByVal TargetCredential As Credential, ByVal TargetTemplateSessionKey As String, ByVal PollingApp As String) As Session
        Dim TargetPollingSession As New Session, TargetTemplateSession As Session
        Try
            ' ** VERIFY INPUT DATA...
            If TargetTemplateSessionKey = "" Then Throw New System.Exception("Specified Session Key can not be blank.")

            ' ** RECALL TEMPLATE AS BASIS FOR POLLING SESSION...
            TargetTemplateSession = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey,
                                                                                            TargetCredential.WebAppID,
                                                                                            TargetTemplateSessionKey, Session.SessionTypeEnumeration.TemplateSession,
                                                                                            Session.SessionState.Active)

            ' ** CREATE START OF NEW POLLING SESSION...
            TargetPollingSession = New Session(True, TargetTemplateSession)
            ' Polling always starts on slide 1 of the derived session.
            TargetPollingSession.ActivePollSlideOrdinal = 1
            ' The background URL is built for key "0", not the new session's key; "0" is the key
            ' ActivatePollingSession gives the live session, so the URL refers to whichever
            ' session occupies that slot.
            If MySessionsDataStore.DataStoreLocation = GenericDataStore.DataStoreLocationEnumeration.Cloud Then
                TargetPollingSession.ParticipantView.BackgroundImageURL = MySessionsDataStore.GetSessionResourceURL(TargetCredential.SubscriptionKey,
                                                                                                           TargetCredential.WebAppID,
                                                                                                           "0",
                                             Session.SessionTypeEnumeration.PollingSession, SessionsDataStore.ResourceTypeEnumeration.SlideBackgroundImage, 1)
            Else
                ' Stores other than Cloud get an empty background URL.
                TargetPollingSession.ParticipantView.BackgroundImageURL = ""
            End If
            ' Starts idle with the slide show hidden, so participants see nothing until ShowSlide
            ' or OpenPolling changes these states.
            TargetPollingSession.PollingState = Session.PollingStateEnumeration.Idle
            TargetPollingSession.SlideShowState = Session.SlideShowStateEnumeration.Hidden
            ' The destination is the new session's SessionKey, which exists from the constructor
            ' call above; the source is the template key checked at the start.
            MySessionsDataStore.CopyResourcesToPollingSession(TargetCredential.SubscriptionKey,
                                                              TargetCredential.WebAppID,
                                                              TargetTemplateSessionKey,
                                                              TargetPollingSession.SessionKey)
            ' ... e.g., update template session... save...
            TargetPollingSession.SessionType = Session.SessionTypeEnumeration.PollingSession
            TargetPollingSession.PollingState = Session.PollingStateEnumeration.Idle
            TargetPollingSession.DatePollStarted = Now
            ' The PollingApp value is recorded as a Tag name on the session;
            ' CreateAdHocPollingSession does the same.
            TargetPollingSession.Tags.Add(New Tag With {.Name = PollingApp})

            ' Saved as Active under the new key; the read below loads it back as a PollingSession
            ' so the caller gets the stored form.
            MySessionsDataStore.SerializeSessionToDataStore(TargetCredential.SubscriptionKey,
                                                            TargetCredential.WebAppID,
                                                            TargetPollingSession.SessionKey, TargetPollingSession, Session.SessionState.Active)

            ' ** VERIFY RESULTS...
            TargetPollingSession = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey,
                                                                                       TargetCredential.WebAppID,
                                                                                       TargetPollingSession.SessionKey,
                                                                                       Session.SessionTypeEnumeration.PollingSession,
                                                                                       Session.SessionState.Active)
            ' Fills the template key only on the returned object, after the save, so this method
            ' does not write it to storage; a later save of the returned session would persist it.
            If String.IsNullOrEmpty(TargetPollingSession.TemplateSessionKey) Then
                TargetPollingSession.TemplateSessionKey = TargetTemplateSessionKey
            End If
        Catch ex As System.Exception
            HandleException("CreatePollingSession()", ex)
        End Try
        Return TargetPollingSession
    End Function

    ''' <summary>
    ''' Creates a polling session without a template: no slides, no copied resources and no
    ''' background URL, so OpenAdHocPolling adds slides one at a time. PollingDataId defaults to
    ''' "0". The session is saved as Active and read back before being returned.
    ''' </summary>
    Public Function CreateAdHocPollingSession(ByVal TargetCredential As Credential, ByVal PollingApp As String, ByVal SessionName As String, Optional ByVal PollingDataId As String = "0") As Session
        Dim TargetPollingSession As New Session
        Try
            ' ** CREATE START OF NEW POLLING SESSION...
            TargetPollingSession = New Session(True)
            TargetPollingSession.SessionType = Session.SessionTypeEnumeration.PollingSession
            TargetPollingSession.SessionName = SessionName
            TargetPollingSession.ActivePollSlideOrdinal = 1
            TargetPollingSession.PollingDataId = PollingDataId
            TargetPollingSession.PollingState = Session.PollingStateEnumeration.Idle
            TargetPollingSession.DatePollStarted = Now
            TargetPollingSession.Tags.Add(New Tag With {.Name = PollingApp})

            MySessionsDataStore.SerializeSessionToDataStore(TargetCredential.SubscriptionKey,
                                                                TargetCredential.WebAppID,
                                                                TargetPollingSession.SessionKey, TargetPollingSession, Session.SessionState.Active)
            ' ** VERIFY RESULTS...
            TargetPollingSession = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey,
                                                                                       TargetCredential.WebAppID,
                                                                                       TargetPollingSession.SessionKey,
                                                                                       Session.SessionTypeEnumeration.PollingSession,
                                                                                       Session.SessionState.Active)
        Catch ex As System.Exception
            HandleException("CreateAdHocPollingSession()", ex)
        End Try
        Return TargetPollingSession
    End Function

    Public Sub ActivatePollingSession(ByVal TargetCredential As Credential, ByVal TargetPollingSessionKey As String)
        Try
            ' Deactivating key "0" first returns any current occupant of the live slot to its
            ' original key, so the rename below moves the target into a free "0" slot.
            DeactivatePollingSession(TargetCredential, "0")

            ' ... move active session to draft state (copy to draft state, rename original session, then delete original)...
            MySessionsDataStore.RenameSessionInDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                         Session.SessionTypeEnumeration.PollingSession, TargetPollingSessionKey,
                                                         "0", Session.SessionState.Active)
        Catch ex As System.Exception
            HandleException("ActivatePollingSession()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Read-modify-write of an Active polling session: each pair is applied in list order through
    ''' UpdateOrInsertMetadataKeyValuePair, then the whole session is saved. An empty list still
    ''' rewrites the session unchanged.
    ''' </summary>
    Public Sub SaveMetadataToPollingSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetMetadataKeyValuePairs As System.ComponentModel.BindingList(Of MetadataKeyValuePair))
        Try
            ' ** LOAD POLLING SESSION...
            Dim TargetPollingSession As Session
            TargetPollingSession = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey,
                                                                                       TargetCredential.WebAppID,
                                                                                       TargetSessionKey, Session.SessionTypeEnumeration.PollingSession,
                                                                                       Session.SessionState.Active)
            ' ** OVERWRITE METADATA IN POLLING SESSION...
            For Each KVP As MetadataKeyValuePair In TargetMetadataKeyValuePairs
                TargetPollingSession.UpdateOrInsertMetadataKeyValuePair(KVP)
            Next
            ' ** SAVE POLLING SESSION
            MySessionsDataStore.SerializeSessionToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                            TargetSessionKey, TargetPollingSession, Session.SessionState.Active)
        Catch ex As System.Exception
            HandleException("Unable to save metadata to polling session.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns session keys as strings for one type and state;
    ''' GetMetadataFromRecycledPollingSessions converts these keys with CInt, so it needs them
    ''' numeric.
    ''' </summary>
    Public Function GetSessionList(ByVal TargetCredential As Credential, ByVal type As Session.SessionTypeEnumeration, ByVal state As Session.SessionState) As List(Of String)
        Dim List As New List(Of String)
        Try
            List = MySessionsDataStore.GetSessionListFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, type, state)
        Catch ex As System.Exception
            HandleException("GetSessionList", ex)
        End Try
        Return List
    End Function

    ''' <summary>
    ''' For each unsynchronized polling session whose template may hold newer metadata, collects the
    ''' list of updated metadata view models the store computes. One inner list is returned per
    ''' qualifying session, and sessions yielding no items are left out, so an empty outer list
    ''' means nothing to update.
    ''' </summary>
    Public Function GetMetadataFromRecycledPollingSessions(ByVal TargetCredential As Credential) As List(Of List(Of MelreTor.ViewModels.Polling.AddPolledTemplateMetaDataViewModel))
        Dim List As New List(Of List(Of MelreTor.ViewModels.Polling.AddPolledTemplateMetaDataViewModel))
        Try

            Dim PollingSessionsList As List(Of String)
            ' -- polling session do not recycle on device, they remain on dut or cloud...
            PollingSessionsList = MySessionsDataStore.GetSessionListFromDataStore(TargetCredential.SubscriptionKey,
                                                                                      TargetCredential.WebAppID,
                                                                                      Session.SessionTypeEnumeration.PollingSession,
                                                                                      Session.SessionState.UnSynchronized)
            ' Each key is loaded separately and a failed load is swallowed, so one unreadable
            ' session is skipped rather than ending the scan.
            For Each sess In PollingSessionsList
                Dim TargetPollingSession As Session = Nothing
                Try
                    TargetPollingSession = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey,
                                                                                               TargetCredential.WebAppID,
                                                                                               sess, Session.SessionTypeEnumeration.PollingSession,
                                                                                               Session.SessionState.UnSynchronized)
                Catch ex As Exception
                End Try

                ' A session is used only if it loaded, reports IsSynced, has at least one metadata
                ' pair, has a SyncStatus other than Synchronized, and names a template; a session
                ' with IsSynced True and SyncStatus Synchronized is skipped at the fourth test.
                If TargetPollingSession Is Nothing Then Continue For
                If Not TargetPollingSession.IsSynced Then Continue For
                If TargetPollingSession.MetadataKeyValuePairs.Count = 0 Then Continue For
                ' now find the template agains this polling session, so we can update it's metadata
                ' in case if template has changed it's metadata
                ' sync status i.e. system lied off, connection was broken or data was not marked as synced yet
                If TargetPollingSession.SyncStatus = Session.SyncStatusEnumeration.Synchronized Then Continue For
                If String.IsNullOrEmpty(TargetPollingSession.TemplateSessionKey) Then Continue For

                ' The template is looked up in the local store only, by the polling session's
                ' TemplateSessionKey.
                Dim targetTemplateSession = MySessionsDataStore.FindSessionFromLocalDataStore(TargetCredential.SubscriptionKey,
                                                                                              TargetCredential.WebAppID,
                                                                                              TargetPollingSession.TemplateSessionKey,
                                                                                              Session.SessionTypeEnumeration.TemplateSession)

                ' CInt(sess) requires the session key to be a numeric string; a non-numeric key
                ' throws here, outside the per-session Try, which ends the whole scan through
                ' HandleException.
                Dim metaDataList = MySessionsDataStore.GetUpatedMetaDataViewModels(CInt(sess), TargetPollingSession, targetTemplateSession)
                ' Sessions for which the store returns nothing to update add no entry to the
                ' result.
                If metaDataList.Count > 0 Then List.Add(metaDataList)
            Next
        Catch ex As Exception
            HandleException("Unable to save metadata to polling session.", ex)
        End Try
        Return List
    End Function

    ''' <summary>
    ''' Adds or updates a participant in a polling session, defaulting to the live key "0". An
    ''' existing record is overwritten with the caller's tag, latecomer flag, weight, names, FN and
    ''' LN; the invitation email is taken only when the record is new.
    ''' </summary>
    Public Sub RegisterParticipantToPollingSession(ByVal TargetCredential As Credential, ByVal TargetParticipant As Participant, Optional sessionKey As String = "0")
        Try
            ' ** RETRIEVE POLLING SESSION PARTICIPANT, IF AVAILABLE...
            Dim TargetParticipantRecord As Participant
            Try
                ' A failed read is treated as a participant not yet in the session and leads to a
                ' new record below.
                TargetParticipantRecord = MySessionsDataStore.DeserializeParticipantFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, sessionKey, TargetParticipant.ParticipantKey, Session.SessionState.Active)
            Catch ex As Exception

            End Try
            ' ... if not available, create new participant entry... 
            If TargetParticipantRecord Is Nothing Then
                TargetParticipantRecord = New Participant(False)
                TargetParticipantRecord.ParticipantKey = TargetParticipant.ParticipantKey
                TargetParticipantRecord.InvitationEmail = TargetParticipant.InvitationEmail
            End If
            ' ... update record...
            ' ** CAN UPDATE EXISTING PARTICIPANT RECORD NOW WITH NEW INFO...
            TargetParticipantRecord.Tag = TargetParticipant.Tag
            TargetParticipantRecord.IsLatecomer = TargetParticipant.IsLatecomer
            TargetParticipantRecord.Weight = TargetParticipant.Weight
            TargetParticipantRecord.FirstName = TargetParticipant.FirstName
            TargetParticipantRecord.LastName = TargetParticipant.LastName
            TargetParticipantRecord.FN = TargetParticipant.FN
            TargetParticipantRecord.LN = TargetParticipant.LN
            ' ... save record...
            MySessionsDataStore.SerializeParticipantToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, sessionKey, TargetParticipantRecord)
        Catch ex As System.Exception
            HandleException("RegisterParticipantToActivePollingSession()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Passes both the current and the target participant lists to the store's SaveParticipants in
    ''' one call, for the given session key or "0".
    ''' </summary>
    Public Sub RegisterParticipantsToPollingSession(ByVal TargetCredential As Credential, ByVal CurrentParticipants As List(Of Participant), ByVal TargetParticipants As List(Of Participant), Optional sessionKey As String = "0")
        Try
            MySessionsDataStore.SaveParticipants(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, sessionKey, CurrentParticipants, TargetParticipants)
        Catch ex As System.Exception
            HandleException("RegisterParticipantToActivePollingSession()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Ends a polling session and returns its OriginalSessionKey, or an empty string when no
    ''' session is stored under the key. UpdateSessionPollingData first stores the participant count
    ''' on the session. The rename back to the original key happens only for key "0"; for any other
    ''' key the session stays under that key but its OriginalSessionKey is still returned.
    ''' </summary>
    Public Function DeactivatePollingSession(ByVal TargetCredential As Credential, Optional sessionKey As String = "0") As String
        Dim deactivatedSessionKey As String = ""
        ' ** WHEN A POLLING SESSION IS DEACTIVATED, IS THE RECORD OF THE SESSION REMOVED FROM THE APPLICATION FOLDER... RECORDS IN 
        ' SUBSCRIPTION FOLDER OF IT?...
        ' ** HOW MANY SESSIONS CAN BE ACTIVE AT ANY ONE TIME BY POLLING METHOD? ONE?...
        ' ** WILL WANT TO COMMIT SESSION INFO AS WELL...
        Dim CurrentPollingSession As Session
        Try
            Try
                ' Only the not-found messages from blob or file storage are tolerated, searched
                ' anywhere in the exception chain; they leave CurrentPollingSession as Nothing so
                ' the method returns "". Any other error is rethrown and reaches HandleException.
                CurrentPollingSession = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, sessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)
            Catch ex As Exception
                ' -- re-throw if not expected exception...
                If Not ExceptionMessageContains(ex, "specified blob does not exist") AndAlso Not ExceptionMessageContains(ex, "File does not exist") Then
                    Throw ex
                End If
            End Try
            If Not CurrentPollingSession Is Nothing Then
                ' Runs while the session is still under its current key, before the rename below
                ' moves it to another key.
                UpdateSessionPollingData(TargetCredential, CurrentPollingSession.SessionKey)
                If (sessionKey.Equals("0")) Then
                    ' Renaming the session back to its OriginalSessionKey frees key "0" for the
                    ' next activation.
                    MySessionsDataStore.RenameSessionInDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, Session.SessionTypeEnumeration.PollingSession, "0", CurrentPollingSession.OriginalSessionKey, Session.SessionState.Active)
                End If

                deactivatedSessionKey = CurrentPollingSession.OriginalSessionKey

            End If
        Catch ex As System.Exception
            HandleException("DeactivatePollingSession()", ex)
        End Try
        Return deactivatedSessionKey
    End Function

    ''' <summary>
    ''' Counts the participants stored for the session and saves that count in WebParticipantCount;
    ''' three stored participants give 3. The session is read and written in the Active state under
    ''' the same key, with no other field changed.
    ''' </summary>
    Public Sub UpdateSessionPollingData(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String)
        Try
            Dim targetSession As Session = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey,
                                                                                               TargetCredential.WebAppID,
                                                                                               TargetSessionKey,
                                                                                               Session.SessionTypeEnumeration.PollingSession,
                                                                                               Session.SessionState.Active)

            targetSession.WebParticipantCount = MySessionsDataStore.GetParticipantsFromDataStore(TargetCredential.SubscriptionKey,
                                                                                                 TargetCredential.WebAppID,
                                                                                                 TargetSessionKey).Count

            MySessionsDataStore.SerializeSessionToDataStore(TargetCredential.SubscriptionKey,
                                                            TargetCredential.WebAppID,
                                                            TargetSessionKey,
                                                            targetSession,
                                                            Session.SessionState.Active)

        Catch ex As System.Exception
            HandleException("Unable to update session polling data.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the session to a slide, sets the slide-show and polling states, refreshes the
    ''' background, and saves once at the end. TargetSlideOrdinal is 1-based: slide n is read from
    ''' Slides(n - 1).
    ''' </summary>
    Public Sub ShowSlide(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetSlideOrdinal As Integer, ByVal TargetSlideShowState As Session.SlideShowStateEnumeration)
        Try
            Dim TargetPollingSession As Session
            TargetPollingSession = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                                                       TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)
            ' ... update targetpollingsession ...
            TargetPollingSession.ActivePollSlideOrdinal = TargetSlideOrdinal
            ' Cleared first so a locator from the previous slide does not carry over to a slide
            ' without a media asset.
            TargetPollingSession.ActivePollSlideMediaAssetLocator = ""
            ' The Count check keeps ordinals past the end from indexing out of range: with 3
            ' slides, ordinal 4 fails the test and the locator stays empty. An ordinal of 0 or
            ' less passes the Count test and makes Slides(n - 1) throw, which reaches
            ' HandleException.
            If TargetPollingSession.Slides.Count >= TargetSlideOrdinal AndAlso TargetPollingSession.Slides(TargetSlideOrdinal - 1).MediaAssetKey <> "" Then
                ' ... GOES OUTSIDE PROGRAM FOR AMS DATA STORE...
                TargetPollingSession.ActivePollSlideMediaAssetLocator = MySessionsDataStore.GetMediaAssetLocator(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetPollingSession.Slides(TargetSlideOrdinal - 1).MediaAssetKey)
            End If

            ' Presenting and Hidden both reset polling to Idle, Closed closes polling, and any
            ' other state value leaves both SlideShowState and PollingState as stored.
            Select Case TargetSlideShowState
                Case Session.SlideShowStateEnumeration.Presenting
                    TargetPollingSession.SlideShowState = TargetSlideShowState
                    TargetPollingSession.PollingState = Session.PollingStateEnumeration.Idle
                Case Session.SlideShowStateEnumeration.Closed
                    TargetPollingSession.SlideShowState = TargetSlideShowState
                    TargetPollingSession.PollingState = Session.PollingStateEnumeration.Closed
                Case Session.SlideShowStateEnumeration.Hidden
                    TargetPollingSession.SlideShowState = TargetSlideShowState
                    TargetPollingSession.PollingState = Session.PollingStateEnumeration.Idle
                Case Else
            End Select
            ' Response counters and summaries are hidden whenever the slide changes, so results
            ' from the previous slide are not shown on the new one.
            TargetPollingSession.AudienceView.IsResponseCounterVisible = False
            TargetPollingSession.AudienceView.ResponseSummaryViewType = AudienceView.ResponseSummaryViewTypeEnumeration.None
            ' Only a Cloud store gets a slide background URL; other stores get an empty one.
            If MySessionsDataStore.DataStoreLocation = GenericDataStore.DataStoreLocationEnumeration.Cloud Then
                TargetPollingSession.ParticipantView.BackgroundImageURL = MySessionsDataStore.GetSessionResourceURL(TargetCredential.SubscriptionKey,
                                                                                                                    TargetCredential.WebAppID,
                                                                                                                    TargetSessionKey,
                                                Session.SessionTypeEnumeration.PollingSession,
                                                SessionsDataStore.ResourceTypeEnumeration.SlideBackgroundImage,
                                                TargetSlideOrdinal)
            Else
                TargetPollingSession.ParticipantView.BackgroundImageURL = ""
            End If
            ' Every change above is persisted in this one write.
            MySessionsDataStore.SerializeSessionToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                            TargetSessionKey, TargetPollingSession, Session.SessionState.Active)
        Catch ex As System.Exception
            HandleException("Unable to view slide.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens voting on a slide: sets the active ordinal, Open polling and Active slide show, hides
    ''' counters and summaries, and for a Cloud store points the background at that slide. The
    ''' ordinal is not checked against the slide list here.
    ''' </summary>
    Public Sub OpenPolling(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetPollingSlideOrdinal As Integer)
        Try
            ' -- find session...
            Dim TargetPollingSession As Session
            TargetPollingSession = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                                                       TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)
            ' -- update targetpollingsession ...
            TargetPollingSession.ActivePollSlideOrdinal = TargetPollingSlideOrdinal
            TargetPollingSession.PollingState = Session.PollingStateEnumeration.Open
            TargetPollingSession.SlideShowState = Session.SlideShowStateEnumeration.Active
            TargetPollingSession.AudienceView.IsResponseCounterVisible = False
            TargetPollingSession.AudienceView.ResponseSummaryViewType = AudienceView.ResponseSummaryViewTypeEnumeration.None
            ' Only a Cloud store gets a slide background URL.
            If MySessionsDataStore.DataStoreLocation = GenericDataStore.DataStoreLocationEnumeration.Cloud Then
                TargetPollingSession.ParticipantView.BackgroundImageURL = MySessionsDataStore.GetSessionResourceURL(TargetCredential.SubscriptionKey,
                                                                                                                    TargetCredential.WebAppID,
                                                                                                                    TargetSessionKey,
                                                    Session.SessionTypeEnumeration.PollingSession,
                                                    SessionsDataStore.ResourceTypeEnumeration.SlideBackgroundImage,
                                                    TargetPollingSlideOrdinal)
            Else
                TargetPollingSession.ParticipantView.BackgroundImageURL = ""
            End If
            MySessionsDataStore.SerializeSessionToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                            TargetSessionKey, TargetPollingSession, Session.SessionState.Active)

        Catch ex As System.Exception
            HandleException("Unable to open polling.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens voting on a new slide appended to the session and returns its ordinal. Uncommitted
    ''' responses are cleared first so votes left from an earlier ad hoc question are not counted on
    ''' the new one. Failures throw rather than returning 0.
    ''' </summary>
    Public Function OpenAdHocPolling(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetAnswerCount As Integer) As Integer
        ' ** ADD NEW EMPTY SLIDE TO POLLING SESSION...
        Dim TargetPollingSlideOrdinal As Integer = 0
        Try
            ' ** CLEAR PREVIOUS RESPONSES...
            MySessionsDataStore.ClearUncommittedResponses(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey)
            ' -- find session...
            Dim TargetPollingSession As Session
            TargetPollingSession =
                MySessionsDataStore.
                DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey,
                                                TargetCredential.WebAppID,
                                                TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)

            ' -- update targetpollingsession... add a new empty slide with the new slide ordinal and default answer options...
            TargetPollingSlideOrdinal = TargetPollingSession.Slides.Count + 1
            ' The new ordinal is one past the current slide count; a session with 5 slides gets
            ' slide 6, which relies on ordinals running 1..Count without gaps.
            Dim TargetNewSlide As New Slide
            TargetNewSlide.SlideOrdinal = TargetPollingSlideOrdinal
            ' An answer count of 0 means use the session default: the presenter view's
            ' DefaultAnswerCount when the count type is Fixed, otherwise 10. A negative count
            ' makes the loop below run zero times, leaving a slide with no answers.
            If TargetAnswerCount = 0 Then
                If TargetPollingSession.PresenterView.AnswerCountType = PresenterView.AnswerCountTypeEnumeration.Fixed Then
                    TargetAnswerCount = TargetPollingSession.PresenterView.DefaultAnswerCount
                Else
                    TargetAnswerCount = 10
                End If
            End If
            ' Answers are numbered 1..N with no text, so position AnswerOrdinal - 1 in a poll's
            ' ResponsesPerAnswer lines up with each answer, which is how the report builders index
            ' it.
            For iAnswerCtr As Integer = 1 To TargetAnswerCount
                Dim TargetNewAnswer As New Answer
                TargetNewAnswer.AnswerOrdinal = iAnswerCtr
                TargetNewSlide.Question.Answers.Add(TargetNewAnswer)
            Next
            ' The slide is added to the in-memory session only; nothing is stored until the single
            ' save at the end.
            TargetPollingSession.Slides.Add(TargetNewSlide)

            TargetPollingSession.ActivePollSlideOrdinal = TargetPollingSlideOrdinal
            TargetPollingSession.PollingState = Session.PollingStateEnumeration.Open
            TargetPollingSession.SlideShowState = Session.SlideShowStateEnumeration.Active
            TargetPollingSession.AudienceView.IsResponseCounterVisible = False
            TargetPollingSession.AudienceView.ResponseSummaryViewType = AudienceView.ResponseSummaryViewTypeEnumeration.None
            ' Unlike ShowSlide and OpenPolling there is no Cloud check here; the slide background
            ' URL is requested for every store location.
            TargetPollingSession.ParticipantView.BackgroundImageURL = MySessionsDataStore.GetSessionResourceURL(TargetCredential.SubscriptionKey,
                                                                                                              TargetCredential.WebAppID,
                                                                                                              TargetSessionKey,
                                                                             Session.SessionTypeEnumeration.PollingSession,
                                                                             SessionsDataStore.ResourceTypeEnumeration.SlideBackgroundImage,
                                                                             TargetPollingSlideOrdinal)

            ' When the store returns no slide background, the session background, ordinal 0, is
            ' used instead.
            If TargetPollingSession.ParticipantView.BackgroundImageURL = "" Then TargetPollingSession.ParticipantView.BackgroundImageURL =
                MySessionsDataStore.GetSessionResourceURL(TargetCredential.SubscriptionKey,
                                                          TargetCredential.WebAppID,
                                                          TargetSessionKey,
                                                          Session.SessionTypeEnumeration.PollingSession,
                                                          SessionsDataStore.ResourceTypeEnumeration.SessionBackgroundImage,
                                                          0)
            MySessionsDataStore.SerializeSessionToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                            TargetSessionKey, TargetPollingSession, Session.SessionState.Active)

        Catch ex As System.Exception
            HandleException("Unable to open ad hoc polling.", ex)
        End Try
        Return TargetPollingSlideOrdinal
    End Function

    ''' <summary>
    ''' Asks the store to commit the session's responses, passing isMultiVote through unchanged.
    ''' </summary>
    Public Sub CommitResponses(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, Optional ByVal isMultiVote As Boolean = False)
        Try
            MySessionsDataStore.CommitResponses(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, isMultiVote)
        Catch ex As System.Exception
            HandleException("Unable to close polling.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the session to Idle polling and a Hidden slide show without changing
    ''' ActivePollSlideOrdinal, and hides counters and summaries.
    ''' </summary>
    Public Sub ResetPollingToIdle(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String)
        Try
            Dim TargetPollingSession As Session
            TargetPollingSession =
                MySessionsDataStore.
                DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey,
                                                TargetCredential.WebAppID,
                                                TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)
            ' ... update targetpollingsession ...
            ' are we assuming that the active slide stays where it is... yes...
            TargetPollingSession.PollingState = Session.PollingStateEnumeration.Idle
            TargetPollingSession.SlideShowState = Session.SlideShowStateEnumeration.Hidden
            TargetPollingSession.AudienceView.IsResponseCounterVisible = False
            TargetPollingSession.AudienceView.ResponseSummaryViewType = AudienceView.ResponseSummaryViewTypeEnumeration.None
            If MySessionsDataStore.DataStoreLocation = GenericDataStore.DataStoreLocationEnumeration.Cloud Then
                ' When idle, a Cloud store shows the participant app image, ordinal 0, instead of a
                ' slide background.
                TargetPollingSession.ParticipantView.BackgroundImageURL = MySessionsDataStore.GetSessionResourceURL(TargetCredential.SubscriptionKey,
                                                                                                                    TargetCredential.WebAppID,
                                                                                                                    TargetSessionKey,
                                                Session.SessionTypeEnumeration.PollingSession, SessionsDataStore.ResourceTypeEnumeration.SessionBackgroundImage, 0)
            Else
                TargetPollingSession.ParticipantView.BackgroundImageURL = ""
            End If
            MySessionsDataStore.SerializeSessionToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                            TargetSessionKey, TargetPollingSession, Session.SessionState.Active)

        Catch ex As System.Exception
            HandleException("Unable to set polling to idle.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the session's audience view with a new one built from the caller's CSV form, so the
    ''' stored session holds its own instance rather than the caller's. Always returns Nothing;
    ''' failures throw.
    ''' </summary>
    Public Function SetAudienceView(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetAudienceView As AudienceView) As Object
        Try
            Dim TargetPollingSession As Session

            TargetPollingSession = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)
            ' ... update targetpollingsession ...
            TargetPollingSession.AudienceView = New AudienceView(TargetAudienceView.ToCSVString)
            MySessionsDataStore.SerializeSessionToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, TargetPollingSession, Session.SessionState.Active)

        Catch ex As System.Exception
            HandleException("Unable to set audience view.", ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same CSV round trip as SetAudienceView, applied to the presenter view; always returns
    ''' Nothing.
    ''' </summary>
    Public Function SetPresenterView(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetPresenterView As PresenterView) As Object
        Try
            Dim TargetPollingSession As Session

            TargetPollingSession = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)
            ' ... update targetpollingsession ...
            TargetPollingSession.PresenterView = New PresenterView(TargetPresenterView.ToCSVString)
            MySessionsDataStore.SerializeSessionToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, TargetPollingSession, Session.SessionState.Active)

        Catch ex As System.Exception
            HandleException("Unable to set presenter view.", ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads only the header of a polling session, without loading its slides.
    ''' </summary>
    Public Function GetPollingSessionHeader(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As SessionHeader
        Dim TargetSessionHeader As New SessionHeader
        Try
            TargetSessionHeader = MySessionsDataStore.GetSessionHeaderFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession)
        Catch ex As System.Exception
            HandleException("GetSessionHeader()", ex)
        End Try
        Return TargetSessionHeader
    End Function

    ''' <summary>
    ''' Read-modify-write of one flag on an Active polling session; always returns Nothing.
    ''' </summary>
    Public Function SetIsRemoteControlEnabled(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetIsRemoteControlEnabled As Boolean) As Object
        Try
            Dim TargetPollingSession As Session

            TargetPollingSession = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)
            ' ... update targetpollingsession ...
            TargetPollingSession.IsRemoteControlEnabled = TargetIsRemoteControlEnabled
            MySessionsDataStore.SerializeSessionToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, TargetPollingSession, Session.SessionState.Active)

        Catch ex As System.Exception
            HandleException("Unable to set IsRemoteControlEnabled.", ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets the voting rule on one slide. The value -10 means no ordinal was given, and the slide
    ''' under the active poll is used. Any other ordinal picks that slide instead, but an active
    ''' poll must still exist or nothing changes. The session is saved in every case.
    ''' </summary>
    Public Sub SetActivePollVotingRule(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetVotingRule As VotingRule, Optional ByVal ordinal As Integer = -10)
        Try
            Dim TargetPollingSession As Session
            TargetPollingSession = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey,
                                                                                       TargetCredential.WebAppID,
                                                                                       TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)
            ' The active poll is the first poll whose SlideOrdinal equals ActivePollSlideOrdinal;
            ' with ActivePollSlideOrdinal 3 and ordinal 5, a poll on slide 3 must exist and slide
            ' 5 receives the rule.
            Dim ActivePoll = (From poll In TargetPollingSession.Polls Where poll.SlideOrdinal = TargetPollingSession.ActivePollSlideOrdinal).FirstOrDefault
            If Not ActivePoll Is Nothing Then
                Dim TargetSlide = (From slide In TargetPollingSession.Slides Where slide.SlideOrdinal = ActivePoll.SlideOrdinal).FirstOrDefault
                If Not ordinal = -10 Then
                    TargetSlide = (From slide In TargetPollingSession.Slides Where slide.SlideOrdinal = ordinal).FirstOrDefault
                End If
                ' If the chosen ordinal matches no slide, no rule is set and the unchanged session
                ' is still saved.
                If Not TargetSlide Is Nothing Then TargetSlide.VotingRule = TargetVotingRule
            End If
            MySessionsDataStore.SerializeSessionToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, TargetPollingSession, Session.SessionState.Active)
        Catch ex As System.Exception
            HandleException("Unable to set voting rule.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Records an edited question text with the editor's name and initials on the slide at ordinal
    ''' and marks IsTopicResaved. Like SetActivePollVotingRule it requires a poll on the active
    ''' slide, but the edited slide is always the one given by ordinal.
    ''' </summary>
    Public Sub SaveEditorInfo(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal Editor As String, ByVal initials As String, ByVal newtopic As String, ByVal ordinal As Integer)
        Try
            Dim TargetPollingSession As Session
            TargetPollingSession = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey,
                                                                                       TargetCredential.WebAppID,
                                                                                       TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)
            Dim ActivePoll = (From poll In TargetPollingSession.Polls Where poll.SlideOrdinal = TargetPollingSession.ActivePollSlideOrdinal).FirstOrDefault
            If Not ActivePoll Is Nothing Then
                Dim TargetSlide = (From slide In TargetPollingSession.Slides Where slide.SlideOrdinal = ordinal).FirstOrDefault
                If Not TargetSlide Is Nothing Then
                    TargetSlide.initials = initials
                    TargetSlide.EditorName = Editor
                    TargetSlide.IsTopicResaved = True
                    TargetSlide.Question.QuestionText = newtopic
                End If
            End If
            MySessionsDataStore.SerializeSessionToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, TargetPollingSession, Session.SessionState.Active)
        Catch ex As System.Exception
            HandleException("Unable to set Editor info for topic edit.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the polling session's resources folder followed by "\Slide1.jpg" for the given
    ''' state; the path is assembled, not checked for an existing file.
    ''' </summary>
    Public Function GetFirstSlideImagePath(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, Optional ByVal State As Session.SessionState = Session.SessionState.Active) As String
        Dim Path As String
        Try
            Path = GetPollingSessionResourcesFolderAbsolutePath(TargetCredential, TargetSessionKey, "\", State) & "\Slide1.jpg"

        Catch ex As Exception
            Path = String.Empty
            HandleException("GetFirstSlideImagePath", ex)
        End Try
        Return Path
    End Function

    ''' <summary>
    ''' Resolves a polling session's resources folder in the given state, defaulting to Active.
    ''' </summary>
    Public Function GetPollingSessionResourcesFolderAbsolutePath(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal FolderDelimiter As String, Optional ByVal State As Session.SessionState = Session.SessionState.Active) As String
        Dim AbsolutePath As String = String.Empty
        Try
            AbsolutePath = MySessionsDataStore.GetSessionResourcesFolderAbsolutePath(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                                                     TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, State)
        Catch ex As System.Exception
            HandleException("Unable to get Polling Session Resources Folder Absolute Path.", ex)
        End Try
        Return AbsolutePath
    End Function

    ''' <summary>
    ''' Deletes the polling session, default key "0", when it has no committed responses across all
    ''' its polls, and reports whether it did. Nothing here wraps errors, but the calls it makes
    ''' wrap their own, so a missing session still throws.
    ''' </summary>
    Public Function DiscardEmptySessionData(ByRef TargetCredential As Credential, Optional sessionKey As String = "0") As Boolean
        Dim isDeleted As Boolean
        Dim session As Session = GetPollingSession(TargetCredential, sessionKey)
        ' Responses are gathered poll by poll from the session object; only the Committed
        ' collection counts, so uncommitted votes do not keep a session.
        Dim responses As BindingList(Of Response) = GetAllPollResponsesFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, session, Slide.ResponseCollectionTypeEnumeration.Committed, False)
        ' Zero committed responses is the only delete condition; a session with one response is
        ' kept and False is returned.
        If responses.Count < 1 Then
            DeleteLocalPollingSession(TargetCredential, sessionKey)
            isDeleted = True
        Else
            isDeleted = False
        End If
        Return isDeleted
    End Function

    ''' <summary>
    ''' Deletes whatever session sits under the live key "0", with no check for responses.
    ''' </summary>
    Public Sub DiscardCurrentSessionData(ByRef TargetCredential As Credential)
        DeleteLocalPollingSession(TargetCredential, "0")
    End Sub

    ''' <summary>
    ''' Deletes an Active polling session; True on success, otherwise an exception from
    ''' HandleException.
    ''' </summary>
    Public Function DeleteLocalPollingSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As Boolean
        ' ** ASSUMES ACTIVE...
        ' ** input param: sessionkey ... if so we can delete any session without caring about our data model...
        Dim OperationStatus As Boolean = False
        Try
            MySessionsDataStore.DeleteSession(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)
            OperationStatus = True
        Catch ex As Exception
            HandleException("Unable to delete Polling Session.", ex)
        End Try
        Return OperationStatus
    End Function

    ''' <summary>
    ''' Soft delete, its restore, archive and restore are passed straight to the store with no
    ''' wrapping, so store exceptions reach the caller as raised; none of them takes a state
    ''' argument.
    ''' </summary>
    Public Sub SoftDeleteSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetSessionType As Session.SessionTypeEnumeration)
        ' ** input param: sessionkey ... if so we can delete any session without caring about our data model...
        MySessionsDataStore.SoftDeleteSession(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, TargetSessionType)
    End Sub

    Public Sub RestoreSoftDeletedSesssion(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetSessionType As Session.SessionTypeEnumeration)
        ' ** input param: sessionkey ... if so we can delete any session without caring about our data model...
        MySessionsDataStore.RestoreSoftDeletedSesssion(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, TargetSessionType)
    End Sub

    Public Sub ArchiveSession(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetSessionType As Session.SessionTypeEnumeration)
        ' ** input param: sessionkey ... if so we can delete any session without caring about our data model...
        MySessionsDataStore.ArchiveSession(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, TargetSessionType)
    End Sub

    Public Sub RestoreSesssion(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetSessionType As Session.SessionTypeEnumeration)
        ' ** input param: sessionkey ... if so we can delete any session without caring about our data model...
        MySessionsDataStore.RestoreSession(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, TargetSessionType)
    End Sub

    ''' <summary>
    ''' Deletes a cloud polling session by its numeric polling data ID alone; no credential is
    ''' involved.
    ''' </summary>
    Public Function DeletePollingSessionFromCloud(ByVal pollingDataId As Integer) As Boolean
        Dim OperationStatus As Boolean = False
        Try
            MySessionsDataStore.DeletePollingSessionFromCloud(pollingDataId)
            OperationStatus = True
        Catch ex As Exception
            HandleException("DeletePollingSessionFromCloud", ex)
        End Try
        Return OperationStatus
    End Function

    ''' <summary>
    ''' This overload addresses a poll by ID, chooses the committed or uncommitted collection, and
    ''' passes the multi-vote flag through.
    ''' </summary>
    Public Function CalculatePollResponsesPerAnswerFromDataStore(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetPollID As Integer, ByVal TargetResponseCollectionType As Slide.ResponseCollectionTypeEnumeration, Optional ByVal IsMultiVote As Boolean = False) As System.ComponentModel.BindingList(Of Integer)
        Dim ResponseCounts As New System.ComponentModel.BindingList(Of Integer)
        Try
            ResponseCounts = MySessionsDataStore.CalculatePollResponsesPerAnswerFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey,
                                                                                                                               TargetPollID, TargetResponseCollectionType, IsMultiVote)
        Catch ex As System.Exception
            HandleException("Problem encountered calculating poll responses per answer.", ex)
        End Try
        Return ResponseCounts
    End Function

    ''' <summary>
    ''' Counts responses per answer for a slide ordinal, leaving the choice of collection to the
    ''' store.
    ''' </summary>
    Public Function CalculatePollResponsesPerAnswerFromDataStore(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetSlideOrdinal As Integer) As System.ComponentModel.BindingList(Of Integer)
        Dim ResponseCounts As New System.ComponentModel.BindingList(Of Integer)
        Try
            ResponseCounts = MySessionsDataStore.CalculatePollResponsesPerAnswerFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey,
                                                                                                                               TargetSlideOrdinal)
        Catch ex As System.Exception
            HandleException("Problem encountered calculating poll responses per answer.", ex)
        End Try
        Return ResponseCounts
    End Function

    ''' <summary>
    ''' Counts responses per answer for a slide, limited to the given participant keys, such as a
    ''' list from GetAnswerResponseParticipantKeys.
    ''' </summary>
    Public Function CalculatePollResponsesPerAnswerFromDataStore(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetSlideOrdinal As Integer, ByVal TargetParticipantKeys As System.ComponentModel.BindingList(Of String)) As System.ComponentModel.BindingList(Of Integer)
        Dim ResponseCounts As New System.ComponentModel.BindingList(Of Integer)
        Try
            ResponseCounts = MySessionsDataStore.CalculatePollResponsesPerAnswerFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, TargetSlideOrdinal, TargetParticipantKeys)
        Catch ex As System.Exception
            HandleException("Problem encountered calculating poll responses per answer.", ex)
        End Try
        Return ResponseCounts
    End Function

    ''' <summary>
    ''' Lists the keys of participants whose responses on one slide chose one answer ordinal.
    ''' </summary>
    Public Function GetAnswerResponseParticipantKeys(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetSlideOrdinal As Integer, ByVal TargetAnswerOrdinal As Integer) As System.ComponentModel.BindingList(Of String)
        Dim AnswerResponseParticipantKeys As New System.ComponentModel.BindingList(Of String)
        Try
            AnswerResponseParticipantKeys = MySessionsDataStore.GetAnswerResponseParticipantKeysFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, TargetSlideOrdinal, TargetAnswerOrdinal)
        Catch ex As System.Exception
            HandleException("Problem encountered getting participants per answer.", ex)
        End Try
        Return AnswerResponseParticipantKeys
    End Function

    ''' <summary>
    ''' Uploads a polling session in the given state; keepLocalReports and DoNotKeepLocalReportsData
    ''' are passed straight to the store.
    ''' </summary>
    Public Sub MovePollingSessionToCloudDrive(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, state As Session.SessionState, keepLocalReports As Boolean, Optional ByVal DoNotKeepLocalReportsData As Boolean = False)
        Try
            MySessionsDataStore.MoveSessionToCloudDataStore(TargetCredential.SubscriptionId, TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, state, keepLocalReports, DoNotKeepLocalReportsData)
        Catch ex As System.Exception
            ' Only the immediate inner exception is examined; when its message is the standard
            ' .NET text for a missing dictionary key, the failure is reported as a template
            ' missing on the cloud, and any other failure gets the generic message.
            If Not ex.InnerException Is Nothing AndAlso ex.InnerException.Message.Equals("The given key was not present in the dictionary.") Then
                HandleException("Unable to upload session. Could not find associated template on cloud.", ex)
            Else
                HandleException("Unable to move polling session to cloud drive.", ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' List overload: saves a batch of responses for one poll ordinal in the given state, Active by
    ''' default.
    ''' </summary>
    Public Sub RecordResponsesForMultiSlidePoll(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String,
                                                ByVal TargetPollOrdinal As Integer, ByVal TargetResponses As List(Of Response), Optional ByVal State As Session.SessionState = Session.SessionState.Active)
        Try
            MySessionsDataStore.SaveResponses(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, TargetPollOrdinal, TargetResponses, State)
        Catch ex As Exception
            ' An empty message is passed, so only the inner exception describes the failure.
            HandleException("", ex)
        End Try
    End Sub

    ''' <summary>
    ''' BindingList overload of the same save; the store call differs only in the list type.
    ''' </summary>
    Public Sub RecordResponsesForPollOrdinal(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetPollOrdinal As Integer, ByVal TargetResponses As System.ComponentModel.BindingList(Of Response), Optional ByVal State As Session.SessionState = Session.SessionState.Active)
        Try
            MySessionsDataStore.SaveResponses(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, TargetPollOrdinal, TargetResponses, State)
        Catch ex As System.Exception
            HandleException("Unable to record responses for specified poll.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Records responses one at a time through RecordResponse, all with the same poll ordinal,
    ''' default 0. A failure stops the loop, and responses already written stay written.
    ''' </summary>
    Public Sub RecordResponses(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetResponses As System.ComponentModel.BindingList(Of Response), Optional pollOrdinal As Integer = 0)
        Try
            For Each TargetResponse As Response In TargetResponses
                RecordResponse(TargetCredential, TargetSessionKey, TargetResponse, pollOrdinal)
            Next
        Catch ex As System.Exception
            HandleException("Unable to record responses.", ex)
        End Try
    End Sub

    Public Sub RecordResponse(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetResponse As Response, Optional pollOrdinal As Integer = 0)
        ' -- assumes this has been recorded against the next slide index in the polling session...
        Try
            ' Each response is stamped with the current local time and written to the Active
            ' session.
            MySessionsDataStore.SerializeResponseToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, pollOrdinal, TargetResponse, Now, Session.SessionState.Active)
        Catch ex As System.Exception
            HandleException("Unable to record response.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike most methods here, errors are swallowed: the result is True if the store call
    ''' returned and False if it threw, with no detail kept. Subscription key and app ID come as
    ''' arguments rather than from a credential.
    ''' </summary>
    Public Function RemoveResponse(targetSubscriptionKey As String,
                                 targetAppId As Integer,
                                 targetSessionKey As String,
                                 targetResponse As Response,
                                   state As Session.SessionState) As Boolean

        Dim removeStatus As Boolean = False

        Try

            MySessionsDataStore.RemoveResponse(targetSubscriptionKey,
                                                targetAppId,
                                                targetSessionKey,
                                                targetResponse,
                                                state)
            removeStatus = True
        Catch ex As Exception

        End Try


        Return removeStatus
    End Function

    ''' <summary>
    ''' Removes the responses of one keypad ID, with the same swallow-and-return-False handling as
    ''' RemoveResponse.
    ''' </summary>
    Public Function RemoveResponses(targetSubscriptionKey As String,
                                    targetAppId As Integer,
                                    targetSessionKey As String,
                                    targetKeypadId As String,
                                    state As Session.SessionState) As Boolean

        Dim removeStatus As Boolean = False

        Try

            MySessionsDataStore.RemoveResponses(targetSubscriptionKey,
                                                targetAppId,
                                                targetSessionKey,
                                                targetKeypadId,
                                                state)
            removeStatus = True
        Catch ex As Exception

        End Try


        Return removeStatus
    End Function

    ''' <summary>
    ''' Removes one participant by keypad ID; True or False exactly as in RemoveResponse.
    ''' </summary>
    Public Function RemoveParticipant(targetSubscriptionKey As String,
                                      targetAppId As Integer,
                                      targetSessionKey As String,
                                      targetKeypadId As String,
                                      state As Session.SessionState) As Boolean

        Dim removeStatus As Boolean = False

        Try

            MySessionsDataStore.RemoveParticipant(targetSubscriptionKey,
                                                targetAppId,
                                                targetSessionKey,
                                                targetKeypadId,
                                                state)
            removeStatus = True
        Catch ex As Exception

        End Try

        Return removeStatus

    End Function

    ''' <summary>
    ''' Removes every participant of the session in the given state; True or False exactly as in
    ''' RemoveResponse.
    ''' </summary>
    Public Function RemoveAllParticipants(targetSubscriptionKey As String,
                                   targetAppId As Integer,
                                   targetSessionKey As String,
                                   state As Session.SessionState) As Boolean

        Dim removeStatus As Boolean = False

        Try

            MySessionsDataStore.RemoveAllParticipants(targetSubscriptionKey,
                                                      targetAppId,
                                                      targetSessionKey,
                                                      state)
            removeStatus = True
        Catch ex As Exception

        End Try

        Return removeStatus

    End Function

    ' *** REPORT GENERATION AND MANIPULATION METHODS ***

    ' -- misc helpers...
    Public Sub ReCaclulateFilterTeamScores(ByVal LastPolledSlide As Slide)
    End Sub

    Public Sub LoadAllFilterTeamsParticipantSerialNumbers()
    End Sub

    ''' <summary>
    ''' Downloads the session's polling summary file from the cloud store and returns the local path
    ''' the store reports.
    ''' </summary>
    Public Function DownloadPollingResultsReportToLocalFile(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As String
        Dim FullFilePath As String = String.Empty
        Try
            FullFilePath = MySessionsDataStore.DownloadResourceFileFromCloudDataStore(TargetCredential.SubscriptionKey,
                                                                                      TargetCredential.WebAppID,
                                                                                      TargetSessionKey,
                                                                                      SessionsDataStore.ResourceTypeEnumeration.PollingSummaryFile)
        Catch ex As Exception
            HandleException("Unable to save polling results report as local file.", ex)
        End Try
        Return FullFilePath
    End Function

    ''' <summary>
    ''' Returns one poll's responses from the chosen committed or uncommitted collection in the
    ''' Active state; the subscription key and app ID are supplied directly rather than through a
    ''' credential.
    ''' </summary>
    Public Function GetPollResponsesFromDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetPollOrdinal As Integer, ByVal TargetResponseCollectionType As Slide.ResponseCollectionTypeEnumeration, ByVal MustBeInParticipantList As Boolean) As System.ComponentModel.BindingList(Of Response)
        Dim TargetResponses As New System.ComponentModel.BindingList(Of Response)
        Try
            TargetResponses = MySessionsDataStore.GetPollResponsesFromDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetPollOrdinal, TargetResponseCollectionType, False, Session.SessionState.Active)
        Catch ex As System.Exception
            HandleException("Unable to retrieve responses.", ex)
        End Try
        Return TargetResponses
    End Function

    ''' <summary>
    ''' Concatenates the responses of every poll in TargetSession.Polls, in poll order, into one
    ''' list; the session object supplies both the key and the poll ordinals, so only polls present
    ''' on that object are queried.
    ''' </summary>
    Public Function GetAllPollResponsesFromDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSession As Session, ByVal TargetResponseCollectionType As Slide.ResponseCollectionTypeEnumeration, ByVal MustBeInParticipantList As Boolean) As System.ComponentModel.BindingList(Of Response)
        Dim TargetResponses As New System.ComponentModel.BindingList(Of Response)
        Dim TargetPollResponses As System.ComponentModel.BindingList(Of Response) = Nothing
        Try
            For Each TargetPoll As Poll In TargetSession.Polls
                ' Each poll is queried by its PollOrdinal in the Active state.
                TargetPollResponses = MySessionsDataStore.GetPollResponsesFromDataStore(TargetSubscriptionKey, TargetAppID, TargetSession.SessionKey, TargetPoll.PollOrdinal, TargetResponseCollectionType, False, Session.SessionState.Active)
                For Each TargetResponse As Response In TargetPollResponses
                    TargetResponses.Add(TargetResponse)
                Next
                TargetPollResponses = Nothing
            Next
        Catch ex As System.Exception
            HandleException("GetAllPollResponsesFromDataStore", ex)
        End Try
        Return TargetResponses
    End Function


    ''' <summary>
    ''' Counts a cloud poll's responses by polling data ID alone.
    ''' </summary>
    Public Function GetAllPollResponsesCountFromCloud(pollingDataId As Integer) As Integer
        Dim responseCount As Integer = 0

        Try

            responseCount = MySessionsDataStore.GetPollResponsesCountFromCloud(pollingDataId)

        Catch ex As Exception
            HandleException("GetAllPollResponsesCountFromCloud", ex)
        End Try

        Return responseCount

    End Function

    ''' <summary>
    ''' The cloud polls that the list of sessions is searched and filtered over when a session is
    ''' resumed.
    ''' </summary>
    Public Function GetPollingSearchFilters() As List(Of MelreTor.ViewModels.Polling.PollingDataGetInfoViewModel)
        Dim pollsInfo As New List(Of MelreTor.ViewModels.Polling.PollingDataGetInfoViewModel)
        Try
            pollsInfo = MySessionsDataStore.GetPollsInfoFromCloud()
        Catch ex As Exception
            HandleException("GetPollingSearchFilters", ex)
        End Try
        Return pollsInfo
    End Function

    ''' <summary>
    ''' The cloud poll to resume, by its polling data id, with the caller's count of the
    ''' participants taking part. Nothing when the cloud holds no such poll.
    ''' </summary>
    Public Function GetSingleResumableCloudPoll(ByVal pollingDataId As Integer, ByVal totalParticipants As Integer) As Session
        Dim pollSession As Session = Nothing
        Try
            pollSession = MySessionsDataStore.GetPollSessionFromCloud(pollingDataId)
            ' The caller's participant count overwrites whatever the cloud copy held, and only
            ' when a poll was found.
            If pollSession IsNot Nothing Then pollSession.WebParticipantCount = totalParticipants
        Catch ex As Exception
            HandleException("GetSingleResumableCloudPoll", ex)
        End Try
        Return pollSession
    End Function

    ' -- get list of report headers based on session (no session key depends on available templates)...
    Public Function GetReportHeaders(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As BindingList(Of ReportHeader)
        Dim ReportHeaders As New BindingList(Of ReportHeader)
        Try
            ' An empty key asks the reports store for cross-session report headers; any other key
            ' asks the sessions store for that session's report headers.
            If TargetSessionKey = "" Then
                ReportHeaders = MyReportsDataStore.GetReportHeadersFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID)
            Else
                ReportHeaders = MySessionsDataStore.GetReportHeadersFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey)
            End If
        Catch ex As System.Exception
            HandleException("Problem getting report headers.", ex)
        End Try
        Return ReportHeaders
    End Function

    ' -- retrieve saved reports...
    Public Function GetResponsesPerAnswerReport(ByVal TargetCredential As Credential, ByVal TargetReportKey As String) As OutcomesModels.ResponsesPerAnswerReport
        Dim ReportData As ResponsesPerAnswerReport
        Try
            ' Loaded from the reports store by report key, where CreateResponsesPerAnswerReport
            ' and CreateMergedResponsesPerAnswerReport save this report type.
            ReportData = MyReportsDataStore.DeserializeResponsesPerAnswerReportFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID,
                                                                                             TargetReportKey)
        Catch ex As System.Exception
            HandleException("GetResponsesPerAnswerReport()", ex)
        End Try
        Return ReportData
    End Function

    Public Function GetParticipantResponseSummaryReport(ByVal TargetCredential As Credential, ByVal TargetReportKey As String) As OutcomesModels.ParticipantResponseSummaryReport
        Dim ReportData As ParticipantResponseSummaryReport
        Try
            ' Loaded from the sessions store using the credential's SessionKey, so the credential
            ' must name the session the report was built for;
            ' CreateParticipantResponseSummaryReport saves it under that session's key.
            ReportData = MySessionsDataStore.DeserializeParticipantResponseSummaryReportFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetCredential.SessionKey, TargetReportKey)
        Catch ex As System.Exception
            HandleException("GetParticipantResponseSummaryReport()", ex)
        End Try
        Return ReportData
    End Function

    Public Function GetWeightedCorrectPerSlideBySlideGroupReport(ByVal TargetCredential As Credential, ByVal TargetReportKey As String) As OutcomesModels.WeightedCorrectPerSlideBySlideGroupReport
        Dim ReportData As WeightedCorrectPerSlideBySlideGroupReport
        Try
            ' Also read through the credential's SessionKey, matching
            ' CreateWeightedCorrectPerSlideBySlideGroupReport, which saves under the session key
            ' it was given.
            ReportData = MySessionsDataStore.DeserializeWeightedCorrectPerSlideBySlideGroupReportFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetCredential.SessionKey, TargetReportKey)
        Catch ex As System.Exception
            HandleException("GetWeightedCorrectPerSlideBySlideGroupReport()", ex)
        End Try
        Return ReportData
    End Function

    Public Function GetSessionComparisonReport(ByVal TargetCredential As Credential, ByVal TargetReportKey As String) As OutcomesModels.SessionComparisonReport
        Dim ReportData As SessionComparisonReport
        Try
            ' Loaded from the reports store under the credential's subscription, where
            ' CreateSessionComparisonReport saves it.
            ReportData = MyReportsDataStore.DeserializeSessionComparisonReportFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetReportKey)
        Catch ex As System.Exception
            HandleException("GetSessionComparisonReport()", ex)
        End Try
        Return ReportData
    End Function

    Public Function GetQuestionComparisonReport(ByVal TargetCredential As Credential, ByVal TargetReportKey As String) As OutcomesModels.QuestionComparisonReport
        Dim ReportData As QuestionComparisonReport
        Try
            ' Read under the credential's SubscriptionKey; CreateMasterQuestionComparisonReport
            ' saves under the single polling subscription's key when its definition lists exactly
            ' one subscription, so that key is the one to read with then.
            ReportData = MyReportsDataStore.DeserializeQuestionComparisonReportFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetReportKey)
        Catch ex As System.Exception
            HandleException("GetQuestionComparisonReport()", ex)
        End Try
        Return ReportData
    End Function

    Public Function GetMasterQuestionMergeReport(ByVal TargetCredential As Credential, ByVal TargetReportKey As String) As OutcomesModels.MasterQuestionMergeReport
        Dim ReportData As MasterQuestionMergeReport
        Try
            ' Same subscription rule as the question comparison report: a merge report built from
            ' one polling subscription is saved under that subscription's key.
            ReportData = MyReportsDataStore.DeserializeMasterQuestionMergeReportFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetReportKey)
        Catch ex As System.Exception
            HandleException("GetMasterQuestionMergeReport()", ex)
        End Try
        Return ReportData
    End Function

    ' -- create reports...
    Public Function CreateResponsesPerAnswerReport(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As String
        ' Builds one summary per poll with one entry per answer of the polled slide, copying the
        ' answer's label, text and correctness and its count from the poll's ResponsesPerAnswer,
        ' then saves the report in the reports store and returns its new key.
        Dim NewReport As New ResponsesPerAnswerReport(True)
        Dim PollResponseSummary As OutcomesModels.PollResponseSummary, AnswerResponseSummary As OutcomesModels.AnswerResponseSummary
        Try
            ' ... retrieve session...
            Dim PollingSession As Session = GetPollingSession(TargetCredential, TargetSessionKey)
            ' ... otherwise pull data from the polling session...
            For Each TargetPoll In PollingSession.Polls

                PollResponseSummary = New OutcomesModels.PollResponseSummary
                PollResponseSummary.PollOrdinal = TargetPoll.PollOrdinal
                PollResponseSummary.QuestionOrdinal = TargetPoll.SlideOrdinal
                ' Slides are indexed by SlideOrdinal - 1, so the session's Slides list must hold
                ' slide n at position n - 1; a poll on slide 2 reads Slides(1).
                PollResponseSummary.QuestionText = PollingSession.Slides(TargetPoll.SlideOrdinal - 1).Question.QuestionText
                For Each TargetAnswer In PollingSession.Slides(TargetPoll.SlideOrdinal - 1).Question.Answers
                    AnswerResponseSummary = New OutcomesModels.AnswerResponseSummary
                    AnswerResponseSummary.AnswerOrdinal = TargetAnswer.AnswerOrdinal
                    AnswerResponseSummary.AnswerLabel = TargetAnswer.AnswerLabel
                    AnswerResponseSummary.AnswerText = TargetAnswer.AnswerText
                    AnswerResponseSummary.AnswerIsCorrect = TargetAnswer.AnswerIsCorrect
                    ' Counts are positional: answer ordinal 3 reads ResponsesPerAnswer(2). A poll
                    ' holding fewer counts than the slide has answers throws here and ends the
                    ' report.
                    AnswerResponseSummary.ResponseCount = TargetPoll.ResponsesPerAnswer.Item(TargetAnswer.AnswerOrdinal - 1)
                    PollResponseSummary.AnswerResponseSummaries.Add(AnswerResponseSummary)
                Next
                NewReport.PollResponseSummaries.Add(PollResponseSummary)
            Next

            ' ... report data is saved to storage... some user data is needed to complete the report... this is handled by update report method...
            If NewReport Is Nothing Then Throw New System.Exception("No report data was generated.")
            NewReport.ReportTitle = "Responses Per Answer"
            NewReport.ReportSubtitle = ""
            ' Saved under the report's own key, created with the report object, which is also the
            ' value this method returns.
            MyReportsDataStore.SerializeResponsesPerAnswerReportToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, NewReport.ReportKey, NewReport)
        Catch ex As System.Exception
            HandleException("Problem creating ResponsesPerAnswerReport.", ex)
        End Try
        Return NewReport.ReportKey
    End Function

    Public Sub CreateMergedResponsesPerAnswerReport(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String)
        ' Builds the same per-poll, per-answer structure as CreateResponsesPerAnswerReport and
        ' saves it to the reports store, but the new report key is not returned.
        Dim NewReport As New ResponsesPerAnswerReport(True)
        Dim PollResponseSummary As OutcomesModels.PollResponseSummary, AnswerResponseSummary As OutcomesModels.AnswerResponseSummary

        Try
            Dim PollingSession As Session = GetPollingSession(TargetCredential, TargetSessionKey)

            For Each TargetPoll In PollingSession.Polls

                PollResponseSummary = New OutcomesModels.PollResponseSummary
                PollResponseSummary.PollOrdinal = TargetPoll.PollOrdinal
                PollResponseSummary.QuestionOrdinal = TargetPoll.SlideOrdinal
                PollResponseSummary.QuestionText = PollingSession.Slides(TargetPoll.SlideOrdinal - 1).Question.QuestionText
                For Each TargetAnswer In PollingSession.Slides(TargetPoll.SlideOrdinal - 1).Question.Answers

                    AnswerResponseSummary = New OutcomesModels.AnswerResponseSummary
                    AnswerResponseSummary.AnswerOrdinal = TargetAnswer.AnswerOrdinal
                    AnswerResponseSummary.AnswerLabel = TargetAnswer.AnswerLabel
                    AnswerResponseSummary.AnswerText = TargetAnswer.AnswerText
                    AnswerResponseSummary.AnswerIsCorrect = TargetAnswer.AnswerIsCorrect
                    AnswerResponseSummary.ResponseCount = TargetPoll.ResponsesPerAnswer.Item(TargetAnswer.AnswerOrdinal - 1)
                    PollResponseSummary.AnswerResponseSummaries.Add(AnswerResponseSummary)

                Next
                NewReport.PollResponseSummaries.Add(PollResponseSummary)
            Next

            ' ... report data is saved to storage... some user data is needed to complete the report... this is handled by update report method...
            If NewReport Is Nothing Then Throw New System.Exception("No report data was generated.")
            NewReport.ReportTitle = "Responses Per Answer"
            NewReport.ReportSubtitle = ""
            MyReportsDataStore.SerializeResponsesPerAnswerReportToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, NewReport.ReportKey, NewReport)
        Catch ex As System.Exception
            HandleException("Problem creating MergedResponsesPerAnswerReport.", ex)
        End Try
    End Sub

    Public Sub CreateWeightedCorrectPerSlideBySlideGroupReport(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String)
        ' Builds one group per slide group of the polling session; within a group, each poll whose
        ' slide belongs to the group becomes a summary whose answers carry points, weight and the
        ' raw count. Saved to the sessions store under TargetSessionKey, which is where
        ' GetWeightedCorrectPerSlideBySlideGroupReport looks through the credential's SessionKey.
        Dim NewReport As New WeightedCorrectPerSlideBySlideGroupReport(True)
        Dim PollResponseSummaryGroup As OutcomesModels.PollResponseSummaryGroup, PollResponseSummary As OutcomesModels.PollResponseSummary, AnswerResponseSummary As OutcomesModels.AnswerResponseSummary
        Try
            Dim PollingSession As Session = GetPollingSession(TargetCredential, TargetSessionKey)

            For Each TargetSlideGroup In PollingSession.SlideGroups
                PollResponseSummaryGroup = New OutcomesModels.PollResponseSummaryGroup
                PollResponseSummaryGroup.Label = TargetSlideGroup.SlideGroupName

                ' Ordinals of the slides in this group are collected first; slides whose
                ' SlideGroupID matches no group appear in no summary.
                Dim SlideGroupSlideOrdinals As New BindingList(Of Integer)
                For Each x In PollingSession.Slides
                    If x.SlideGroupID = TargetSlideGroup.SlideGroupID Then
                        SlideGroupSlideOrdinals.Add(x.SlideOrdinal)
                    End If
                Next
                ' Polls are walked in session order and matched against the group's ordinals, so a
                ' slide polled twice gives two summaries and a group with no polls is still added,
                ' empty.
                For Each TargetPoll In PollingSession.Polls
                    For Each SlideOrdinal In SlideGroupSlideOrdinals
                        If TargetPoll.SlideOrdinal = SlideOrdinal Then
                            PollResponseSummary = New OutcomesModels.PollResponseSummary
                            PollResponseSummary.PollOrdinal = TargetPoll.PollOrdinal
                            PollResponseSummary.QuestionOrdinal = TargetPoll.SlideOrdinal
                            PollResponseSummary.QuestionText = PollingSession.Slides(TargetPoll.SlideOrdinal - 1).Question.QuestionText
                            For Each TargetAnswer In PollingSession.Slides(TargetPoll.SlideOrdinal - 1).Question.Answers
                                AnswerResponseSummary = New OutcomesModels.AnswerResponseSummary
                                AnswerResponseSummary.AnswerOrdinal = TargetAnswer.AnswerOrdinal
                                AnswerResponseSummary.AnswerLabel = TargetAnswer.AnswerLabel
                                AnswerResponseSummary.AnswerText = TargetAnswer.AnswerText
                                AnswerResponseSummary.AnswerIsCorrect = TargetAnswer.AnswerIsCorrect
                                AnswerResponseSummary.AnswerPoints = TargetAnswer.AnswerPoints
                                AnswerResponseSummary.AnswerWeight = TargetAnswer.AnswerWeight
                                ' Raw counts are stored; points and weight travel with each answer
                                ' so the report reader can apply them.
                                AnswerResponseSummary.ResponseCount = TargetPoll.ResponsesPerAnswer.Item(TargetAnswer.AnswerOrdinal - 1)
                                PollResponseSummary.AnswerResponseSummaries.Add(AnswerResponseSummary)
                            Next
                            PollResponseSummaryGroup.PollResponseSummaries.Add(PollResponseSummary)
                        End If
                    Next
                Next
                NewReport.PollResponseSummaryGroups.Add(PollResponseSummaryGroup)
            Next


            ' ... report data is saved to storage... some user data is needed to complete the report... this is handled by update report method...
            If NewReport Is Nothing Then Throw New System.Exception("No report data was generated.")
            MySessionsDataStore.SerializeWeightedCorrectPerSlideBySlideGroupReportToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, NewReport.ReportKey, NewReport)
        Catch ex As System.Exception
            HandleException("Problem creating WeightedCorrectPerSlideBySlideGroupReport.", ex)
        End Try
    End Sub

    Public Sub CreateSessionComparisonReport(ByVal TargetCredential As Credential, ByVal TargetSessionComparisonReportDefinition As SessionComparisonReportDefinition)
        ' Compares several polling sessions of one template, slide group by slide group. Each
        ' comparison is a template slide group, each series one of its answer groups with a
        ' default colour, and each comparison point one polling session, after an optional leading
        ' "All" point. Values are weighted response counts summed per answer group, then turned
        ' into fractions of the point's total.
        Dim NewReport As New SessionComparisonReport(True)
        Dim Comparison As OutcomesModels.Comparison, SeriesDefinition As OutcomesModels.SeriesDefinition, ComparisonPoint As OutcomesModels.ComparisonPoint
        Try
            ' The definition's template key must be set: an empty key makes GetTemplateSession
            ' create a new, empty template, which yields a report with no comparisons.
            Dim TemplateSession As Session = GetTemplateSession(TargetCredential, TargetSessionComparisonReportDefinition.TemplateSessionKey)

            For Each oTargetSlideGroup As SlideGroup In TemplateSession.SlideGroups
                Comparison = New OutcomesModels.Comparison
                Comparison.Label = oTargetSlideGroup.SlideGroupName
                Comparison.Tag = oTargetSlideGroup.SlideGroupID
                For Each oTargetAnswerGroup As AnswerGroup In oTargetSlideGroup.AnswerGroups
                    SeriesDefinition = New OutcomesModels.SeriesDefinition
                    ' Series ordinals run 1, 2, 3 within each comparison, and that ordinal picks
                    ' the colour; the third answer group gets red 100, green 200, blue 0 from
                    ' DefaultSeriesColorComponent.
                    SeriesDefinition.SeriesOrdinal = Comparison.SeriesDefinitions.Count + 1
                    SeriesDefinition.SeriesLabel = oTargetAnswerGroup.AnswerGroupName
                    SeriesDefinition.SeriesColorRed = DefaultSeriesColorComponent(SeriesDefinition.SeriesOrdinal, "Red")
                    SeriesDefinition.SeriesColorGreen = DefaultSeriesColorComponent(SeriesDefinition.SeriesOrdinal, "Green")
                    SeriesDefinition.SeriesColorBlue = DefaultSeriesColorComponent(SeriesDefinition.SeriesOrdinal, "Blue")
                    Comparison.SeriesDefinitions.Add(SeriesDefinition)
                Next

                ' The "All" point is added before any session point so it sits at index 0; the
                ' aggregation below adds into ComparisonPoints(0) on that basis.
                If TargetSessionComparisonReportDefinition.IncludeTotalComparisonPoint Then
                    ComparisonPoint = New OutcomesModels.ComparisonPoint
                    ComparisonPoint.ComparisonPointLabel = "All"
                    For Each oTargetSeriesDefinition As SeriesDefinition In Comparison.SeriesDefinitions
                        ComparisonPoint.SeriesPoints.Add(New OutcomesModels.SeriesPoint)
                    Next
                    Comparison.ComparisonPoints.Add(ComparisonPoint)
                End If

                NewReport.Comparisons.Add(Comparison)
            Next

            ' ... reorganize redundant data access...

            For Each oTargetComparisonPointDefinition As ComparisonPointDefinition In TargetSessionComparisonReportDefinition.ComparisonPointDefinitions
                ' Each comparison point definition names a polling session by key, loaded through
                ' GetPollingSession in the Active state.
                Dim TargetSession As Session = GetPollingSession(TargetCredential, oTargetComparisonPointDefinition.ComparisonPointKey)
                ' Only slides that belong to a group are audited; any text or answer-count
                ' difference ends the whole report with the session's name in the message.
                Dim TemplateMismatches As BindingList(Of String) = AuditSessionAgainstTemplate(TargetSession, TemplateSession, True)
                If TemplateMismatches.Count > 0 Then Throw New System.Exception("This session does not match template: " & TargetSession.SessionName)

                For Each oTargetComparison As OutcomesModels.Comparison In NewReport.Comparisons
                    ComparisonPoint = New OutcomesModels.ComparisonPoint
                    ComparisonPoint.ComparisonPointLabel = oTargetComparisonPointDefinition.ComparisonPointLabel
                    ' One empty series point per series, in series order, so index i lines up with
                    ' answer group i of the slide group.
                    For Each x In oTargetComparison.SeriesDefinitions
                        ComparisonPoint.SeriesPoints.Add(New OutcomesModels.SeriesPoint)
                    Next

                    For Each oTargetSlide As Slide In TemplateSession.Slides
                        If oTargetSlide.SlideGroupID = oTargetComparison.Tag Then
                            For Each oTargetPoll As Poll In TargetSession.Polls
                                If oTargetSlide.SlideOrdinal = oTargetPoll.SlideOrdinal Then
                                    ' calculate results...
                                    For Each oTargetAnswer As Answer In oTargetSlide.Question.Answers
                                        ' Weighted value for one answer in this session: its
                                        ' response count times its weight, held as an Integer; 4
                                        ' responses with weight 2 give 8.
                                        Dim ResponseCount As Integer = oTargetPoll.ResponseCountForAnswer(oTargetAnswer.AnswerOrdinal) * oTargetAnswer.AnswerWeight
                                        For Each oSlideGroup As SlideGroup In TemplateSession.SlideGroups
                                            If oSlideGroup.SlideGroupID = oTargetSlide.SlideGroupID Then
                                                ' The answer's group is found by its position among
                                                ' the slide group's answer groups, and that position
                                                ' is the series index; an answer whose AnswerGroupID
                                                ' matches none of them adds nothing.
                                                For iGroupCtr As Integer = 0 To oSlideGroup.AnswerGroups.Count - 1
                                                    If oSlideGroup.AnswerGroups(iGroupCtr).AnswerGroupID = oTargetAnswer.AnswerGroupID Then
                                                        ' aggregate data into answer group point data...
                                                        If ComparisonPoint.SeriesPoints.Count > iGroupCtr Then
                                                            ' With the series points pre-filled above, the index
                                                            ' normally exists; the Else branch only grows the
                                                            ' list when it does not.
                                                            ComparisonPoint.SeriesPoints(iGroupCtr).SeriesPointValueAbsolute += ResponseCount
                                                        Else
                                                            Dim SP As New OutcomesModels.SeriesPoint
                                                            SP.SeriesPointValueAbsolute = ResponseCount
                                                            ComparisonPoint.SeriesPoints.Add(SP)
                                                        End If
                                                        ' roll up data into the total comparison point...
                                                        If TargetSessionComparisonReportDefinition.IncludeTotalComparisonPoint Then
                                                            If oTargetComparison.ComparisonPoints(0).SeriesPoints.Count > iGroupCtr Then
                                                                ' The same value is also added to index 0, the
                                                                ' "All" point.
                                                                oTargetComparison.ComparisonPoints(0).SeriesPoints(iGroupCtr).SeriesPointValueAbsolute += ResponseCount
                                                            Else
                                                                Dim SP As New OutcomesModels.SeriesPoint
                                                                SP.SeriesPointValueAbsolute = ResponseCount
                                                                oTargetComparison.ComparisonPoints(0).SeriesPoints.Add(SP)
                                                            End If
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        Next
                                    Next
                                End If
                            Next
                        End If
                    Next
                    ' -- put comparison point record in proper report location...
                    oTargetComparison.ComparisonPoints.Add(ComparisonPoint)
                Next
            Next


            ' ... calculate final total and percentages for absolute data...
            For Each oTargetComparison As OutcomesModels.Comparison In NewReport.Comparisons
                ' Percentages are fractions of the point's total, not multiplied by 100: absolute
                ' values 8 and 2 give 0.8 and 0.2. A point whose total is 0 gets 0 for every
                ' series instead of a division by zero.
                For Each oTargetComparisonPoint As ComparisonPoint In oTargetComparison.ComparisonPoints
                    Dim TotalPointValueAbsolute As Single = 0.0F
                    For Each oTargetSeriesPoint As OutcomesModels.SeriesPoint In oTargetComparisonPoint.SeriesPoints
                        TotalPointValueAbsolute += oTargetSeriesPoint.SeriesPointValueAbsolute
                    Next
                    For Each oTargetSeriesPoint As OutcomesModels.SeriesPoint In oTargetComparisonPoint.SeriesPoints
                        If TotalPointValueAbsolute = 0 Then
                            oTargetSeriesPoint.SeriesPointValuePercent = 0
                        Else
                            oTargetSeriesPoint.SeriesPointValuePercent = oTargetSeriesPoint.SeriesPointValueAbsolute / TotalPointValueAbsolute
                        End If
                    Next
                Next
            Next
            ' .. report data is saved to storage... some user data is needed to complete the report... this is handled by update report method...
            If NewReport Is Nothing Then Throw New System.Exception("No report data was generated.")
            ' Title, subtitle, descriptor and note are copied from the definition; the report is
            ' then saved to the reports store under its own new key.
            NewReport.ReportTitle = TargetSessionComparisonReportDefinition.ReportTitle
            NewReport.ReportSubtitle = TargetSessionComparisonReportDefinition.ReportSubtitle
            NewReport.ReportDescriptor = TargetSessionComparisonReportDefinition.ReportDescriptor
            NewReport.ReportNote = TargetSessionComparisonReportDefinition.ReportNote
            MyReportsDataStore.SerializeSessionComparisonReportToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, NewReport.ReportKey, NewReport)
        Catch ex As System.Exception
            HandleException("Problem creating SessionComparisonReport.", ex)
        End Try
    End Sub

    Public Sub CreateQuestionComparisonReport(ByVal TargetCredential As Credential, ByVal TargetQuestionComparisonReportDefinition As QuestionComparisonReportDefinition)
        ' Compares answer-group totals question by question: each comparison is a template slide
        ' group, each comparison point one of that group's slides, with Tag set to the slide
        ' ordinal and the label to the question text, and each series point an answer group tagged
        ' with its AnswerGroupID. Responses from all listed polling sessions are summed into the
        ' same points, so sessions are merged rather than shown side by side.
        Dim NewReport As New QuestionComparisonReport(True)
        Dim Comparison As OutcomesModels.Comparison, SeriesDefinition As OutcomesModels.SeriesDefinition, ComparisonPoint As OutcomesModels.ComparisonPoint, SeriesPoint As OutcomesModels.SeriesPoint
        Try
            Dim TemplateSession As Session = GetTemplateSession(TargetCredential, TargetQuestionComparisonReportDefinition.TemplateSessionKey)

            For Each oTargetSlideGroup As SlideGroup In TemplateSession.SlideGroups
                Comparison = New OutcomesModels.Comparison
                Comparison.Label = oTargetSlideGroup.SlideGroupName
                Comparison.Tag = oTargetSlideGroup.SlideGroupID
                ' ... add series definitions...
                For Each oTargetAnswerGroup As AnswerGroup In oTargetSlideGroup.AnswerGroups
                    SeriesDefinition = New OutcomesModels.SeriesDefinition
                    SeriesDefinition.SeriesOrdinal = Comparison.SeriesDefinitions.Count + 1
                    SeriesDefinition.Tag = oTargetAnswerGroup.AnswerGroupID
                    SeriesDefinition.SeriesLabel = oTargetAnswerGroup.AnswerGroupName
                    SeriesDefinition.SeriesColorRed = DefaultSeriesColorComponent(SeriesDefinition.SeriesOrdinal, "Red")
                    SeriesDefinition.SeriesColorGreen = DefaultSeriesColorComponent(SeriesDefinition.SeriesOrdinal, "Green")
                    SeriesDefinition.SeriesColorBlue = DefaultSeriesColorComponent(SeriesDefinition.SeriesOrdinal, "Blue")
                    Comparison.SeriesDefinitions.Add(SeriesDefinition)
                Next
                ' ... create total data placeholder...
                If TargetQuestionComparisonReportDefinition.IncludeTotalComparisonPoint Then
                    ComparisonPoint = New OutcomesModels.ComparisonPoint
                    ' Tag 0 marks the total point; slide ordinals start at 1, so the total cannot
                    ' be mistaken for a question point in the Tag lookup below.
                    ComparisonPoint.Tag = 0
                    ComparisonPoint.ComparisonPointLabel = "All"
                    ' Each series point of the "All" point carries the answer group ID as its Tag,
                    ' so totals are found by tag, not by position.
                    For Each SeriesDefinition In Comparison.SeriesDefinitions
                        SeriesPoint = New OutcomesModels.SeriesPoint
                        SeriesPoint.Tag = SeriesDefinition.Tag
                        ComparisonPoint.SeriesPoints.Add(SeriesPoint)
                    Next
                    Comparison.ComparisonPoints.Add(ComparisonPoint)
                End If
                ' ... create source question data placeholders...
                For Each oTargetSlide As Slide In TemplateSession.Slides
                    ' Only slides of this group get a point, created in template slide order with
                    ' one tagged series point per series.
                    If oTargetSlide.SlideGroupID = Comparison.Tag Then
                        ComparisonPoint = New OutcomesModels.ComparisonPoint
                        ComparisonPoint.Tag = oTargetSlide.SlideOrdinal
                        ComparisonPoint.ComparisonPointLabel = oTargetSlide.Question.QuestionText
                        For Each SeriesDefinition In Comparison.SeriesDefinitions
                            SeriesPoint = New OutcomesModels.SeriesPoint
                            SeriesPoint.Tag = SeriesDefinition.Tag
                            ComparisonPoint.SeriesPoints.Add(SeriesPoint)
                        Next
                        Comparison.ComparisonPoints.Add(ComparisonPoint)
                    End If
                Next
                NewReport.Comparisons.Add(Comparison)
            Next

            ' ... reorganize redundant data access...
            For Each oTargetComparisonPointDefinition As ComparisonPointDefinition In TargetQuestionComparisonReportDefinition.ComparisonPointDefinitions
                Dim TargetSession As Session = GetPollingSession(TargetCredential, oTargetComparisonPointDefinition.ComparisonPointKey)
                ' Same audit as the session comparison report: grouped slides only, and any
                ' mismatch ends the report.
                Dim TemplateMismatches As BindingList(Of String) = AuditSessionAgainstTemplate(TargetSession, TemplateSession, True)
                If TemplateMismatches.Count > 0 Then Throw New System.Exception("This session does not match template: " & TargetSession.SessionName)
                ' .. for each poll, identify source slide and destination comparison and comparisonpoint and roll up the data...
                For Each oTargetPoll As Poll In TargetSession.Polls
                    Dim oTargetSlide As Slide = Nothing
                    ' A poll is tied to the template slide with the same ordinal; if several match
                    ' the last wins, and polls on ordinals absent from the template are ignored.
                    For Each oSlide In TemplateSession.Slides
                        If oSlide.SlideOrdinal = oTargetPoll.SlideOrdinal Then oTargetSlide = oSlide
                    Next
                    If Not oTargetSlide Is Nothing Then
                        Dim oTargetComparison As OutcomesModels.Comparison = Nothing
                        For Each oComparison In NewReport.Comparisons
                            ' The comparison is found by the template slide's group ID; a slide
                            ' outside every group has no comparison, so its poll adds nothing.
                            If oComparison.Tag = oTargetSlide.SlideGroupID Then oTargetComparison = oComparison
                        Next
                        If Not oTargetComparison Is Nothing Then
                            Dim oTargetComparisonPoint As OutcomesModels.ComparisonPoint = Nothing
                            For Each oComparisonPoint In oTargetComparison.ComparisonPoints
                                ' The question point is found by Tag equal to the poll's slide
                                ' ordinal, the Tag set when the placeholders were built.
                                If oComparisonPoint.Tag = oTargetPoll.SlideOrdinal Then oTargetComparisonPoint = oComparisonPoint
                            Next
                            If Not oTargetComparisonPoint Is Nothing Then
                                ' -- update the actual data...
                                For iCtr As Integer = 1 To oTargetSlide.Question.Answers.Count
                                    Dim oTargetSeriesPoint As OutcomesModels.SeriesPoint = Nothing
                                    For Each oSeriesPoint In oTargetComparisonPoint.SeriesPoints
                                        If oSeriesPoint.Tag = oTargetSlide.Question.Answers(iCtr - 1).AnswerGroupID Then oTargetSeriesPoint = oSeriesPoint
                                    Next
                                    If Not oTargetSeriesPoint Is Nothing Then
                                        ' Adds responses times weight for answer iCtr to the
                                        ' series point tagged with that answer's group; answer 2
                                        ' with 5 responses and weight 1.5 adds 7.5.
                                        oTargetSeriesPoint.SeriesPointValueAbsolute += (oTargetPoll.ResponsesPerAnswer.Item(iCtr - 1) * oTargetSlide.Question.Answers(iCtr - 1).AnswerWeight)
                                    End If
                                Next
                            End If
                            ' ... and roll data up to total if required... total is always placed in the first comparisonpoint in the list...
                            Dim oTargetRollupComparisonPoint As OutcomesModels.ComparisonPoint = Nothing
                            ' Without IncludeTotalComparisonPoint, index 0 holds a question point,
                            ' so the flag check keeps totals from being added into it.
                            If TargetQuestionComparisonReportDefinition.IncludeTotalComparisonPoint AndAlso
                                oTargetComparison.ComparisonPoints.Count > 0 Then oTargetRollupComparisonPoint = oTargetComparison.ComparisonPoints(0)
                            If Not oTargetRollupComparisonPoint Is Nothing Then
                                For iCtr As Integer = 1 To oTargetSlide.Question.Answers.Count
                                    Dim oTargetSeriesPoint As OutcomesModels.SeriesPoint = Nothing
                                    For Each oSeriesPoint In oTargetRollupComparisonPoint.SeriesPoints
                                        If oSeriesPoint.Tag = oTargetSlide.Question.Answers(iCtr - 1).AnswerGroupID Then oTargetSeriesPoint = oSeriesPoint
                                    Next
                                    If Not oTargetSeriesPoint Is Nothing Then
                                        oTargetSeriesPoint.SeriesPointValueAbsolute += (oTargetPoll.ResponsesPerAnswer.Item(iCtr - 1) * oTargetSlide.Question.Answers(iCtr - 1).AnswerWeight)
                                    End If
                                Next
                            End If
                        End If
                    End If
                Next
            Next

            ' ... calculate final total and percentages for absolute data...
            For Each oTargetComparison As OutcomesModels.Comparison In NewReport.Comparisons
                ' Same fraction-of-total rule as the session comparison report, applied to every
                ' question point and to the "All" point.
                For Each oTargetComparisonPoint As ComparisonPoint In oTargetComparison.ComparisonPoints
                    Dim TotalPointValueAbsolute As Single = 0.0F
                    For Each oTargetSeriesPoint As OutcomesModels.SeriesPoint In oTargetComparisonPoint.SeriesPoints
                        TotalPointValueAbsolute += oTargetSeriesPoint.SeriesPointValueAbsolute
                    Next
                    For Each oTargetSeriesPoint As OutcomesModels.SeriesPoint In oTargetComparisonPoint.SeriesPoints
                        If TotalPointValueAbsolute = 0 Then
                            oTargetSeriesPoint.SeriesPointValuePercent = 0
                        Else
                            oTargetSeriesPoint.SeriesPointValuePercent = oTargetSeriesPoint.SeriesPointValueAbsolute / TotalPointValueAbsolute
                        End If
                    Next
                Next
            Next

            ' ... report data is saved to storage... some user data is needed to complete the report... this is handled by update report method...
            If NewReport Is Nothing Then Throw New System.Exception("No report data was generated.")
            NewReport.ReportTitle = TargetQuestionComparisonReportDefinition.ReportTitle
            NewReport.ReportSubtitle = TargetQuestionComparisonReportDefinition.ReportSubtitle
            NewReport.ReportDescriptor = TargetQuestionComparisonReportDefinition.ReportDescriptor
            NewReport.ReportNote = TargetQuestionComparisonReportDefinition.ReportNote
            MyReportsDataStore.SerializeQuestionComparisonReportToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, NewReport.ReportKey, NewReport)
        Catch ex As System.Exception
            HandleException("Problem creating QuestionComparisonReport.", ex)
        End Try
    End Sub

    Public Sub CreateMasterQuestionComparisonReport(ByVal TargetCredential As Credential, ByVal TargetMasterQuestionComparisonReportDefinition As MasterQuestionComparisonReportDefinition)
        ' Builds a question comparison from polling sessions that may lie in several
        ' subscriptions, matching their slides to a master session by MasterSlideKey. Comparisons
        ' come from master slide groups, comparison points are created on first use per master
        ' slide, and series points per answer group. Alongside the numbers it builds a tree of
        ' tags (slide group, master slide, answer group, answer) that is later flattened into each
        ' series point's Tag string.
        Dim NewReport As New QuestionComparisonReport(True)
        Dim TargetAccountKey As String, Comparison As OutcomesModels.Comparison
        Dim SeriesDefinition As OutcomesModels.SeriesDefinition, SeriesPoint As OutcomesModels.SeriesPoint
        Dim FieldSessionKey As String
        Try
            ' The master account key is kept before the loop below overwrites the credential's
            ' SubscriptionKey with each polling subscription's key; it is used as the save key
            ' when several subscriptions are listed.
            TargetAccountKey = TargetCredential.SubscriptionKey
            ' ... don't need tagging information, but may wish to add it now for future re-use...
            Dim AnswerGroupTags As New BindingList(Of SlideGroupResponseTag)
            Dim SlideGroupTag As SlideGroupResponseTag, MasterSlideResponseTag As MasterSlideResponseTag, AnswerGroupResponseTag As AnswerGroupResponseTag, AnswerResponseTag As AnswerResponseTag

            ' ... load data into report...
            ' ... get the master session...
            Dim TargetMasterSession As Session = GetMasterSession(TargetCredential, TargetMasterQuestionComparisonReportDefinition.MasterSessionKey)
            ' GetMasterSession creates a new master when the definition's key is empty, so this
            ' check only catches a Nothing result.
            If TargetMasterSession Is Nothing Then Throw New System.Exception("Could not find specified session.")
            ' ... load the slide/answergroup structure...
            For Each oTargetSlideGroup As SlideGroup In TargetMasterSession.SlideGroups
                Comparison = New OutcomesModels.Comparison
                Comparison.Label = oTargetSlideGroup.SlideGroupName
                Comparison.Tag = oTargetSlideGroup.SlideGroupID
                For Each oTargetAnswerGroup As AnswerGroup In oTargetSlideGroup.AnswerGroups
                    SeriesDefinition = New OutcomesModels.SeriesDefinition
                    SeriesDefinition.SeriesOrdinal = Comparison.SeriesDefinitions.Count + 1
                    SeriesDefinition.Tag = oTargetAnswerGroup.AnswerGroupID
                    SeriesDefinition.SeriesLabel = oTargetAnswerGroup.AnswerGroupName
                    SeriesDefinition.SeriesColorRed = DefaultSeriesColorComponent(SeriesDefinition.SeriesOrdinal, "Red")
                    SeriesDefinition.SeriesColorGreen = DefaultSeriesColorComponent(SeriesDefinition.SeriesOrdinal, "Green")
                    SeriesDefinition.SeriesColorBlue = DefaultSeriesColorComponent(SeriesDefinition.SeriesOrdinal, "Blue")
                    Comparison.SeriesDefinitions.Add(SeriesDefinition)
                Next
                ' ... add slide group output record to report saved data...
                NewReport.Comparisons.Add(Comparison)
                ' ... add slide group info to saved data...
                SlideGroupTag = New SlideGroupResponseTag
                ' One tag record per master slide group, keyed by SlideGroupID, collects the
                ' response detail gathered below for that group.
                SlideGroupTag.SlideGroupID = oTargetSlideGroup.SlideGroupID
                AnswerGroupTags.Add(SlideGroupTag)
            Next

            ' .. now work the polls for the specified session and build the data...
            For Each PollingSessionsBySubscription As OutcomesModels.PollingSessionsBySubscription In TargetMasterQuestionComparisonReportDefinition.PollingSessionsBySubscriptions
                For Each FieldSessionKey In PollingSessionsBySubscription.PollingSessionKeys
                    ' ... need to use the field session's subscription account key to access resources... only the master session data is burried in the current account...
                    TargetCredential.SubscriptionKey = PollingSessionsBySubscription.PollingSubscriptionKey
                    TargetCredential.SessionKey = FieldSessionKey
                    Dim TargetPollingSession As Session = GetPollingSession(TargetCredential, FieldSessionKey)
                    For Each oTargetPoll In TargetPollingSession.Polls
                        ' ... match up the slide...
                        Dim TargetSlide As Slide = Nothing
                        ' The field slide for the poll is found by ordinal, last match winning.
                        For Each oSlide In TargetPollingSession.Slides
                            If oSlide.SlideOrdinal = oTargetPoll.SlideOrdinal Then TargetSlide = oSlide
                        Next
                        Dim SlideGroupOrdinal As Integer = 0
                        If Not TargetSlide Is Nothing Then
                            ' ... look up the report slide group record by the slide's master slide key... find the slide...
                            For Each oTargetSlideGroupSlide In TargetMasterSession.Slides
                                ' Group membership comes from the master session, not the field
                                ' session: the master slide with the same MasterSlideKey supplies
                                ' the SlideGroupID. A slide with no master counterpart leaves the
                                ' value at 0, and the next test skips the poll.
                                If oTargetSlideGroupSlide.MasterSlideKey = TargetSlide.MasterSlideKey Then
                                    SlideGroupOrdinal = oTargetSlideGroupSlide.SlideGroupID
                                End If
                            Next
                        End If
                        If SlideGroupOrdinal > 0 Then
                            For Each oTargetComparison As OutcomesModels.Comparison In NewReport.Comparisons
                                If oTargetComparison.Tag = SlideGroupOrdinal Then

                                    ' ... find corresponding tag... then match answer groups
                                    SlideGroupTag = Nothing
                                    For Each oSlideGroupTag In AnswerGroupTags
                                        If oSlideGroupTag.SlideGroupID = SlideGroupOrdinal Then SlideGroupTag = oSlideGroupTag
                                    Next

                                    ' for each answer group, for each answer, report responses...
                                    Dim TargetComparisonPoint As ComparisonPoint = Nothing
                                    For Each oTargetComparisonPoint In oTargetComparison.ComparisonPoints
                                        ' Points are keyed by MasterSlideKey, so the same master
                                        ' question polled in different sessions or subscriptions
                                        ' adds into one point.
                                        If oTargetComparisonPoint.Tag = TargetSlide.MasterSlideKey Then TargetComparisonPoint = oTargetComparisonPoint
                                    Next
                                    If TargetComparisonPoint Is Nothing Then
                                        ' ... get database from specified question row... add the comparisonpoint and cache it...
                                        Dim NewComparisonPoint As New OutcomesModels.ComparisonPoint
                                        NewComparisonPoint.Tag = TargetSlide.MasterSlideKey
                                        NewComparisonPoint.ComparisonPointLabel = TargetSlide.Question.QuestionText
                                        ' A non-blank external ID is prefixed to the label, as in
                                        ' "Q7 How satisfied..."; a blank or whitespace-only ID
                                        ' leaves the question text alone.
                                        If TargetSlide.MasterSlideExternalID.Trim <> "" Then NewComparisonPoint.ComparisonPointLabel = TargetSlide.MasterSlideExternalID & " " & NewComparisonPoint.ComparisonPointLabel
                                        For Each x In oTargetComparison.SeriesDefinitions
                                            ' Series point tags start as
                                            ' "AnswerGroupID^SeriesLabel", such as "3^Agree"; the
                                            ' lookups below read the ID as the text before the
                                            ' first "|" and then before the first "^", so they
                                            ' keep working after detail is appended later.
                                            SeriesPoint = New OutcomesModels.SeriesPoint
                                            ' ... here we append the answer label field to the answer data from the master question data structure... needed to ease use in chart generation app...
                                            SeriesPoint.Tag = x.Tag & "^" & x.SeriesLabel ' : can recreate by recentering around ^
                                            NewComparisonPoint.SeriesPoints.Add(SeriesPoint)
                                        Next
                                        oTargetComparison.ComparisonPoints.Add(NewComparisonPoint)
                                        ' The point just added is taken back with Last so the code
                                        ' below updates the instance held in the list.
                                        TargetComparisonPoint = oTargetComparison.ComparisonPoints.Last
                                    End If

                                    If Not TargetComparisonPoint Is Nothing Then
                                        MasterSlideResponseTag = Nothing
                                        ' The master slide entry under the group's tag is found or
                                        ' created, keyed by the comparison point's Tag, which is
                                        ' the MasterSlideKey.
                                        If Not SlideGroupTag Is Nothing Then
                                            For Each oAnswerGroupTag In SlideGroupTag.MasterSlideResponseTags
                                                If oAnswerGroupTag.MasterSlideKey = TargetComparisonPoint.Tag Then MasterSlideResponseTag = oAnswerGroupTag
                                            Next
                                            If MasterSlideResponseTag Is Nothing Then
                                                MasterSlideResponseTag = New MasterSlideResponseTag
                                                MasterSlideResponseTag.MasterSlideKey = TargetComparisonPoint.Tag
                                                SlideGroupTag.MasterSlideResponseTags.Add(MasterSlideResponseTag)
                                            End If
                                        End If

                                        ' Answers are walked by position, and each answer's
                                        ' AnswerGroupID picks the series point it adds to.
                                        For iAnswerCtr As Integer = 1 To TargetSlide.Question.Answers.Count
                                            Dim TargetSeriesPoint As OutcomesModels.SeriesPoint = Nothing
                                            For Each oSeriesPoint In TargetComparisonPoint.SeriesPoints
                                                If oSeriesPoint.Tag.Split("|")(0).Split("^")(0) = TargetSlide.Question.Answers(iAnswerCtr - 1).AnswerGroupID Then TargetSeriesPoint = oSeriesPoint
                                            Next
                                            If Not TargetSeriesPoint Is Nothing Then
                                                ' ... total - responses...
                                                Dim ResponseBasedData As Single = oTargetPoll.ResponsesPerAnswer.Item(iAnswerCtr - 1) * TargetSlide.Question.Answers(iAnswerCtr - 1).AnswerWeight
                                                TargetSeriesPoint.SeriesPointValueAbsolute = TargetSeriesPoint.SeriesPointValueAbsolute + ResponseBasedData

                                                AnswerGroupResponseTag = Nothing
                                                If Not MasterSlideResponseTag Is Nothing Then
                                                    For Each oAnswerGroupResponseTag In MasterSlideResponseTag.AnswerGroupResponseTags
                                                        If oAnswerGroupResponseTag.AnswerGroupID = TargetSlide.Question.Answers(iAnswerCtr - 1).AnswerGroupID Then AnswerGroupResponseTag = oAnswerGroupResponseTag
                                                    Next
                                                End If
                                                ' Created once per answer group under this master
                                                ' slide and reused by later sessions.
                                                If AnswerGroupResponseTag Is Nothing Then
                                                    AnswerGroupResponseTag = New AnswerGroupResponseTag
                                                    AnswerGroupResponseTag.AnswerGroupID = TargetSlide.Question.Answers(iAnswerCtr - 1).AnswerGroupID
                                                    ' The answer group label is taken from the second
                                                    ' "^" field of the series tag, so "3^Agree" gives
                                                    ' "Agree".
                                                    Dim TokenizedTag() As String = TargetSeriesPoint.Tag.Split("|")
                                                    If TokenizedTag.Length > 0 Then TokenizedTag = TokenizedTag(0).Split("^")
                                                    If TokenizedTag.Length > 1 Then AnswerGroupResponseTag.AnswerGroupLabel = TokenizedTag(1)
                                                    MasterSlideResponseTag.AnswerGroupResponseTags.Add(AnswerGroupResponseTag)
                                                End If

                                                AnswerResponseTag = Nothing
                                                If Not AnswerGroupResponseTag Is Nothing Then
                                                    For Each oAnswerResponseTag In AnswerGroupResponseTag.AnswerResponseTags
                                                        ' Answer entries accumulate per answer ordinal
                                                        ' across all sessions, so a master question polled
                                                        ' twice sums into one entry per answer.
                                                        If oAnswerResponseTag.AnswerOrdinal = iAnswerCtr Then AnswerResponseTag = oAnswerResponseTag
                                                    Next
                                                    If AnswerResponseTag Is Nothing Then
                                                        AnswerResponseTag = New AnswerResponseTag
                                                        AnswerResponseTag.AnswerOrdinal = TargetSlide.Question.Answers(iAnswerCtr - 1).AnswerOrdinal
                                                        AnswerResponseTag.AnswerLabel = TargetSlide.Question.Answers(iAnswerCtr - 1).AnswerLabel
                                                        AnswerResponseTag.AnswerText = TargetSlide.Question.Answers(iAnswerCtr - 1).AnswerText
                                                        AnswerGroupResponseTag.AnswerResponseTags.Add(AnswerResponseTag)
                                                    End If
                                                    AnswerResponseTag.AnswerValueAbsolute = AnswerResponseTag.AnswerValueAbsolute + ResponseBasedData
                                                End If

                                            End If
                                        Next
                                    End If

                                End If
                            Next
                        End If
                    Next
                Next
            Next

            ' ... APPEND ANSWER GROUP AND ANSWER RESPONSE DETAIL TO EACH SERIES POINT TAG...
            For Each oComparison In NewReport.Comparisons
                ' Rewrites each series point Tag as "ID^GroupLabel" followed by one
                ' "|Value^AnswerLabel^AnswerText" per answer, for example "3^Agree|12^A^Strongly
                ' agree|4^B^Agree". CInt requires the leading ID to be numeric.
                For Each oComparisonPoint In oComparison.ComparisonPoints
                    For Each oSeriesPoint In oComparisonPoint.SeriesPoints
                        For Each oSlideGroupTag In AnswerGroupTags
                            If oSlideGroupTag.SlideGroupID = oComparison.Tag Then
                                For Each oMasterSlideResponseTag In oSlideGroupTag.MasterSlideResponseTags
                                    If oMasterSlideResponseTag.MasterSlideKey = oComparisonPoint.Tag Then
                                        For Each oAnswerGroupResponseTag In oMasterSlideResponseTag.AnswerGroupResponseTags
                                            Dim SeriesAnswerGroupID As Integer = 0
                                            SeriesAnswerGroupID = CInt(oSeriesPoint.Tag.Split("|")(0).Split("^")(0))
                                            If oAnswerGroupResponseTag.AnswerGroupID = SeriesAnswerGroupID Then
                                                oSeriesPoint.Tag = SeriesAnswerGroupID & "^" & oAnswerGroupResponseTag.AnswerGroupLabel
                                                For Each oAnswerResponseTag In oAnswerGroupResponseTag.AnswerResponseTags
                                                    oSeriesPoint.Tag = oSeriesPoint.Tag & "|" & oAnswerResponseTag.AnswerValueAbsolute & "^" & oAnswerResponseTag.AnswerLabel & "^" & oAnswerResponseTag.AnswerText
                                                Next
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        Next
                    Next
                Next
            Next

            ' ... PASS 1 CLEANUP... REMOVE COMPARISON OBJECTS WITHOUT COMPARISONPOINTS...
            Dim BadComparisons As New BindingList(Of OutcomesModels.Comparison)
            ' Comparisons are collected first and removed afterwards, because changing a list
            ' while For Each is enumerating it raises an exception.
            For Each oComparison In NewReport.Comparisons
                If oComparison.ComparisonPoints.Count = 0 Then BadComparisons.Add(oComparison)
            Next
            For Each BadComparison In BadComparisons
                NewReport.Comparisons.Remove(BadComparison)
            Next

            ' ... calculate final total and percentages for absolute data...
            For Each oTargetComparison As OutcomesModels.Comparison In NewReport.Comparisons
                ' Same fraction-of-total rule as the other comparison reports; this report has no
                ' "All" point.
                For Each oTargetComparisonPoint As ComparisonPoint In oTargetComparison.ComparisonPoints
                    Dim TotalPointValueAbsolute As Single = 0.0F
                    For Each oTargetSeriesPoint As OutcomesModels.SeriesPoint In oTargetComparisonPoint.SeriesPoints
                        TotalPointValueAbsolute += oTargetSeriesPoint.SeriesPointValueAbsolute
                    Next
                    For Each oTargetSeriesPoint As OutcomesModels.SeriesPoint In oTargetComparisonPoint.SeriesPoints
                        If TotalPointValueAbsolute = 0 Then
                            oTargetSeriesPoint.SeriesPointValuePercent = 0
                        Else
                            oTargetSeriesPoint.SeriesPointValuePercent = oTargetSeriesPoint.SeriesPointValueAbsolute / TotalPointValueAbsolute
                        End If
                    Next
                Next
            Next

            ' ... REPORT DATA HAS BEEN SAVED TO STORAGE... SOME USER DATA IS NEEDED TO COMPLETE THE REPORT... THIS IS HANDLED BY UPDATE REPORT METHOD...
            If NewReport Is Nothing Then Throw New System.Exception("No report data was generated.")
            NewReport.ReportTitle = TargetMasterQuestionComparisonReportDefinition.ReportTitle
            NewReport.ReportSubtitle = TargetMasterQuestionComparisonReportDefinition.ReportSubtitle
            NewReport.ReportDescriptor = TargetMasterQuestionComparisonReportDefinition.ReportDescriptor
            NewReport.ReportNote = TargetMasterQuestionComparisonReportDefinition.ReportNote
            ' Saved under the single polling subscription's key when exactly one subscription is
            ' listed, otherwise under the master account key kept at the start; sessions from two
            ' subscriptions are saved under the master account.
            Dim OverrideSubKey As String = String.Empty
            If TargetMasterQuestionComparisonReportDefinition.PollingSessionsBySubscriptions.Count = 1 Then
                OverrideSubKey = TargetMasterQuestionComparisonReportDefinition.PollingSessionsBySubscriptions(0).PollingSubscriptionKey
            Else
                OverrideSubKey = TargetAccountKey
            End If
            MyReportsDataStore.SerializeQuestionComparisonReportToDataStore(OverrideSubKey, TargetCredential.WebAppID, NewReport.ReportKey, NewReport)
        Catch ex As Exception
            HandleException("Problem creating MasterQuestionComparisonReport.", ex)

        End Try
    End Sub

    Public Function CreateMasterQuestionMergeReport(ByVal TargetCredential As Credential, ByVal TargetMasterQuestionMergeReportDefinition As MasterQuestionMergeReportDefinition) As String
        ' Merges results for each master question across many polling sessions: one summary per
        ' master slide with one entry per answer, then each poll whose slide has the same
        ' MasterSlideKey adds its raw, unweighted counts. Summaries left with no responses are
        ' removed, the report is saved in the reports store, and its key is returned.
        Dim NewReport As New MasterQuestionMergeReport(True)
        Try
            Dim TargetAccountKey As String
            ' ... code to implement master question merge.
            Dim MergedResponseSummary As OutcomesModels.MergedResponseSummary
            Dim MergedAnswerResponseSummary As OutcomesModels.MergedAnswerResponseSummary

            '... GET SUBSCRIPTION KEY...
            TargetAccountKey = TargetCredential.SubscriptionKey

            ' ... GET MASTER SESSION INFO DIRECTLY FROM SPECIFIED LOCATION PERTAINING TO SUBSCRIPTION LEVEL INFO AND EITHER RETRIEVED FROM CLOUD OR STORAGE... MASTER SESSION DATA RESIDES IN SUBSCRIPTION ROOT FOLDER... IDENTIFIED BY SESSIONKEY... SHOULD NOT BE ACCESSIBLE SEPARATED FROM SUBSCRIPTION KEY... 
            ' ... GET TARGET QUESTIONS TO COMPARE INFO 
            Dim TargetMasterSession As Session = GetMasterSession(TargetCredential, TargetMasterQuestionMergeReportDefinition.MasterSessionKey)
            ' An empty master key would have created a new master in GetMasterSession, so this
            ' only guards a Nothing result.
            If TargetMasterSession Is Nothing Then Throw New System.Exception("Could not find specified session.")

            ' ... BOOT STRAP DEFINING EACH QUESTION TO BE COMPARED...
            For Each TargetSlide In TargetMasterSession.Slides
                MergedResponseSummary = New OutcomesModels.MergedResponseSummary

                MergedResponseSummary.MasterSlideKey = TargetSlide.MasterSlideKey
                MergedResponseSummary.MasterSlideExternalID = TargetSlide.MasterSlideExternalID

                MergedResponseSummary.QuestionText = TargetSlide.Question.QuestionText

                For Each TargetAnswer In TargetSlide.Question.Answers

                    MergedAnswerResponseSummary = New OutcomesModels.MergedAnswerResponseSummary
                    MergedAnswerResponseSummary.AnswerOrdinal = TargetAnswer.AnswerOrdinal
                    MergedAnswerResponseSummary.AnswerLabel = TargetAnswer.AnswerLabel
                    MergedAnswerResponseSummary.AnswerText = TargetAnswer.AnswerText
                    MergedAnswerResponseSummary.AnswerPoints = TargetAnswer.AnswerPoints
                    MergedAnswerResponseSummary.AnswerWeight = TargetAnswer.AnswerWeight
                    MergedAnswerResponseSummary.AnswerIsCorrect = TargetAnswer.AnswerIsCorrect

                    ' The answer group name is searched across every slide group of the master
                    ' session; if several answer groups share the ID the last found wins, and none
                    ' leaves the name unset.
                    For Each TargetSlideGroup In TargetMasterSession.SlideGroups
                        For Each TargetAnswerGroup In TargetSlideGroup.AnswerGroups
                            If TargetAnswerGroup.AnswerGroupID = TargetAnswer.AnswerGroupID Then
                                MergedAnswerResponseSummary.AnswerGroupName = TargetAnswerGroup.AnswerGroupName

                            End If

                        Next

                    Next

                    MergedResponseSummary.MergedAnswerResponseSummaries.Add(MergedAnswerResponseSummary)
                Next

                NewReport.MergedResponseSummaries.Add(MergedResponseSummary)
            Next

            ' ... FOR EACH ... GET ALL POLLING SESSIONS FOR SPECIFIED SUBSCRIPTION...
            For Each TargetPollingSessionsBySubscription In TargetMasterQuestionMergeReportDefinition.PollingSessionsBySubscriptions
                ' ... FOR EACH ... IN EACH POLLING SESSION...
                For Each PollingSessionKey In TargetPollingSessionsBySubscription.PollingSessionKeys

                    ' The credential is switched to each polling subscription and session, as in
                    ' CreateMasterQuestionComparisonReport.
                    TargetCredential.SubscriptionKey = TargetPollingSessionsBySubscription.PollingSubscriptionKey
                    TargetCredential.SessionKey = PollingSessionKey

                    ' ... GET AND RECORD THE POLLING SESSION DATA RESPONSE FOR SPECIFIED MASTER QUESTION INTO THE MERGED RESPONSE SUMMARY DATA ABOVE,,,

                    Dim PollingSession As Session = GetPollingSession(TargetCredential, PollingSessionKey)

                    For Each TargetPoll In PollingSession.Polls

                        For Each TargetSlide As Slide In PollingSession.Slides
                            If TargetSlide.SlideOrdinal = TargetPoll.SlideOrdinal Then

                                For Each TargetMergedResponseSummary In NewReport.MergedResponseSummaries

                                    If TargetMergedResponseSummary.MasterSlideKey = TargetSlide.MasterSlideKey Then

                                        ' The image path comes from the first session whose slide
                                        ' matches this master question and is then kept; it points
                                        ' to "<folder>\Slide<n>.JPG" for that session's slide
                                        ' ordinal n.
                                        If TargetMergedResponseSummary.QuestionImageFilePath = "" Then
                                            TargetMergedResponseSummary.QuestionImageFilePath = GetPollingSessionResourcesFolderAbsolutePath(TargetCredential, PollingSession.SessionKey, "\", Session.SessionState.Active) & "\Slide" & TargetSlide.SlideOrdinal & ".JPG"

                                        End If

                                        For Each MergedAnswerResponseSummary In TargetMergedResponseSummary.MergedAnswerResponseSummaries

                                            ' Counts are added by answer ordinal via
                                            ' ResponseCountForAnswer, so field slides must number
                                            ' their answers the same way as the master slide.
                                            MergedAnswerResponseSummary.ResponseCount += TargetPoll.ResponseCountForAnswer(MergedAnswerResponseSummary.AnswerOrdinal)

                                        Next

                                    End If
                                Next
                            End If
                        Next
                    Next
                Next
            Next

            ' ... remove zero responses summaries ...
            Dim BadMergedResponseSummaries As New BindingList(Of OutcomesModels.MergedResponseSummary)
            For Each MergedResponseSummary In NewReport.MergedResponseSummaries
                ' A TotalResponseCount of 0 means no session contributed responses to this master
                ' question.
                If MergedResponseSummary.TotalResponseCount = 0 Then BadMergedResponseSummaries.Add(MergedResponseSummary)
            Next
            For Each BadMergedResponseSummary In BadMergedResponseSummaries
                NewReport.MergedResponseSummaries.Remove(BadMergedResponseSummary)
            Next

            ' ... REPORT DATA HAS BEEN SAVED TO STORAGE... SOME USER DATA IS NEEDED TO COMPLETE THE REPORT... THIS IS HANDLED BY UPDATE REPORT METHOD...
            If NewReport Is Nothing Then Throw New System.Exception("No report data was generated.")
            NewReport.ReportTitle = TargetMasterQuestionMergeReportDefinition.ReportTitle
            NewReport.ReportSubtitle = TargetMasterQuestionMergeReportDefinition.ReportSubtitle
            NewReport.ReportDescriptor = TargetMasterQuestionMergeReportDefinition.ReportDescriptor
            NewReport.ReportNote = TargetMasterQuestionMergeReportDefinition.ReportNote
            Dim OverrideSubKey As String = String.Empty
            If TargetMasterQuestionMergeReportDefinition.PollingSessionsBySubscriptions.Count = 1 Then
                OverrideSubKey = TargetMasterQuestionMergeReportDefinition.PollingSessionsBySubscriptions(0).PollingSubscriptionKey
            Else
                OverrideSubKey = TargetAccountKey
            End If
            MyReportsDataStore.SerializeMasterQuestionMergeReportToDataStore(OverrideSubKey, TargetCredential.WebAppID, NewReport.ReportKey, NewReport)
        Catch ex As System.Exception
            HandleException("Problem creating MasterQuestionMergeReport.", ex)
        End Try
        Return NewReport.ReportKey
    End Function

    Public Function CreateParticipantResponseSummaryReport(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As String
        ' Builds per-participant rows: for each poll, each response from a known participant
        ' becomes a summary with the chosen answer's ordinal, label, text, correctness and points,
        ' merged into the report under the participant key and tag. Responses are read from the
        ' Uncommitted collection. The report is saved to the sessions store under the polling
        ' session's key, and its key is returned.
        Dim NewReport As New ParticipantResponseSummaryReport(True)
        Try

            ' ... need a report that simply shows for each participant only the most recent slides as they appear...
            ' ... basic plan is to put in keys for each, then create better keys (such as order of poll for example)
            ' and add it to report, show responsevaluelabel, value, descriptor and correctness...
            ' ... keep score if points are assigned...
            ' ... retrieve the data and add it to serialized storage...

            ' -- include participants that have answered and those that should have...
            Dim TargetPollParticipants As New BindingList(Of Participant), ResponseValueLabel As String
            ' Participants are loaded once; responses whose ParticipantKey is not in this list are
            ' left out of the report.
            TargetPollParticipants = GetPollingSessionParticipants(TargetCredential, TargetSessionKey)

            Dim ParticipantPollResponses As System.ComponentModel.BindingList(Of Response)

            ' ... GET POLLING SESSION INFORMATION...
            Dim PollingSession As Session = GetPollingSession(TargetCredential, TargetSessionKey)


            ' ... GET ALL POLLING SESSION PARTICIPANTS...
            Dim TargetParticipant As Participant

            ' ... EXPAND THIS PROCESS...
            ' ... GET EACH QUESTION ... BEGIN TO CREATE APROPRIATELY STRUCTURED MEMORY REPRESENTATION OF THE SUMMARY DATA...
            ' ... ONE TIME GATHERING AND CACHING APPROPRIATE DESCRIPTIVE AND CONFIGURATION INFORMATION ABOUT EACH POLL AS WELL... 
            For Each TargetPoll In PollingSession.Polls
                ' The polled slide is found at SlideOrdinal - 1, as in the other report builders.
                ResponseValueLabel = PollingSession.Slides(TargetPoll.SlideOrdinal - 1).Question.QuestionText
                PollingSession.Slides(TargetPoll.SlideOrdinal - 1).Question.CorrectAnswerOrdinals()

                ' Uncommitted responses for this poll ordinal, read in the Active state.
                ParticipantPollResponses = GetPollResponsesFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, TargetPoll.PollOrdinal, Slide.ResponseCollectionTypeEnumeration.Uncommitted, True)
                For Each TargetResponse As Response In ParticipantPollResponses
                    TargetParticipant = FindParticipantInList(TargetPollParticipants, TargetResponse.ParticipantKey)
                    If Not TargetParticipant Is Nothing Then

                        Dim ParticipantTag As String = TargetParticipant.Tag
                        Dim ParticipantQuestionResponseSummary As New OutcomesModels.ParticipantQuestionResponseSummary
                        ParticipantQuestionResponseSummary.PollOrdinal = TargetPoll.PollOrdinal
                        ParticipantQuestionResponseSummary.PollDescriptor = ResponseValueLabel
                        ParticipantQuestionResponseSummary.IsResponseRecorded = True
                        ParticipantQuestionResponseSummary.ParticipantResponseOrdinal = TargetResponse.SelectedAnswerOrdinal
                        ' The chosen answer is found at SelectedAnswerOrdinal - 1; an ordinal of 0
                        ' or beyond the answer count throws and ends the whole report.
                        ParticipantQuestionResponseSummary.ParticipantResponseLabel = PollingSession.Slides(TargetPoll.SlideOrdinal - 1).Question.Answers(TargetResponse.SelectedAnswerOrdinal - 1).AnswerLabel
                        ParticipantQuestionResponseSummary.ParticipantResponseDescriptor = PollingSession.Slides(TargetPoll.SlideOrdinal - 1).Question.Answers(TargetResponse.SelectedAnswerOrdinal - 1).AnswerText
                        ParticipantQuestionResponseSummary.IsResponseCorrect = PollingSession.Slides(TargetPoll.SlideOrdinal - 1).Question.Answers(TargetResponse.SelectedAnswerOrdinal - 1).AnswerIsCorrect
                        ParticipantQuestionResponseSummary.PointsForResponse = PollingSession.Slides(TargetPoll.SlideOrdinal - 1).Question.Answers(TargetResponse.SelectedAnswerOrdinal - 1).AnswerPoints
                        ' Rows are merged per participant key; how repeat answers to the same poll
                        ' combine is decided by UpdateOrInsertParticipantResponseSummary.
                        NewReport.UpdateOrInsertParticipantResponseSummary(TargetResponse.ParticipantKey, ParticipantTag, ParticipantQuestionResponseSummary)
                    End If
                Next
            Next
            ' .. report data is saved to storage... some user data is needed to complete the report... this is handled by update report method...
            If NewReport Is Nothing Then Throw New System.Exception("No report data was generated.")
            NewReport.ReportTitle = "Participant Response Summary"
            NewReport.ReportSubtitle = ""
            ' Saved under PollingSession.SessionKey, the key GetParticipantResponseSummaryReport
            ' later reads through the credential's SessionKey.
            MySessionsDataStore.SerializeParticipantResponseSummaryReportToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, PollingSession.SessionKey, NewReport.ReportKey, NewReport)
        Catch ex As System.Exception
            HandleException("Problem creating ParticipantResponseSummaryReport.", ex)

        End Try

        Return NewReport.ReportKey
    End Function


    ' *** REPORT SUPPORTING METHODS ***

    Public Function GetPollingSessionParticipants(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String) As System.ComponentModel.BindingList(Of Participant)
        ' Loads every participant stored for the session key under the credential's subscription
        ' and app.
        Dim TargetParticipants As New System.ComponentModel.BindingList(Of Participant)
        Try
            TargetParticipants = MySessionsDataStore.GetParticipantsFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey)
        Catch ex As System.Exception
            HandleException("GetPollingSession()", ex)
        End Try
        Return TargetParticipants
    End Function

    ''' <summary>
    ''' Compares a polling session's slides with a template's, slide by slide position, and returns
    ''' mismatch messages, empty when they match. With OnlyAuditGroupedSlides, template slides with
    ''' SlideGroupID 0 are skipped and the slide counts are not compared.
    ''' </summary>
    Private Function AuditSessionAgainstTemplate(ByVal PollingSession As Session, ByVal TemplateSession As Session, ByVal OnlyAuditGroupedSlides As Boolean) As BindingList(Of String)
        Dim RulesViolations As New BindingList(Of String)
        Try
            ' A header line is always added first; at the end a list holding only that header is
            ' cleared, so callers test Count > 0 for a mismatch, and when real mismatches exist
            ' the header is the first entry.
            RulesViolations.Add("Session DOES NOT MATCH specified template...")
            If Not OnlyAuditGroupedSlides Then
                If PollingSession.Slides.Count <> TemplateSession.Slides.Count Then
                    RulesViolations.Add("Session trying to import does not have the same number of slides as template. ")
                End If
            End If

            Dim SessionSlide As Slide, TemplateSlide As Slide, SessionAnswer As Answer, TemplateAnswer As Answer
            For iSlideCtr As Integer = 0 To TemplateSession.Slides.Count - 1
                Dim IsReportSlide As Boolean = True
                If OnlyAuditGroupedSlides Then
                    If TemplateSession.Slides.Item(iSlideCtr).SlideGroupID = 0 Then
                        IsReportSlide = False
                    End If
                End If
                If IsReportSlide Then
                    ' Slides are paired by index, not ordinal; a polling session with fewer slides
                    ' than the template makes this indexing throw, which surfaces as the wrapped
                    ' audit error.
                    SessionSlide = PollingSession.Slides.Item(iSlideCtr)
                    TemplateSlide = TemplateSession.Slides.Item(iSlideCtr)
                    Dim SlideOrdinal As Integer = iSlideCtr + 1
                    ' Question and answer texts are compared after NormalizeWhiteSpace, so
                    ' differences only in spaces, tabs or line breaks do not count as mismatches.
                    If NormalizeWhiteSpace(SessionSlide.Question.QuestionText) <> NormalizeWhiteSpace(TemplateSlide.Question.QuestionText) Then
                        RulesViolations.Add("Slide " & CType(SlideOrdinal, String) & ": Question Text mismatch. ")
                    End If
                    ' Answer texts are compared only when the counts agree; a count difference
                    ' adds one message for the slide.
                    If SessionSlide.Question.Answers.Count <> TemplateSlide.Question.Answers.Count Then
                        RulesViolations.Add("Slide " & CType(SlideOrdinal, String) & ": Answer Count mismatch. ")
                    Else
                        For iAnswerCtr = 0 To TemplateSlide.Question.Answers.Count - 1
                            TemplateAnswer = TemplateSlide.Question.Answers.Item(iAnswerCtr)
                            SessionAnswer = SessionSlide.Question.Answers.Item(iAnswerCtr)
                            If NormalizeWhiteSpace(TemplateAnswer.AnswerText) <> NormalizeWhiteSpace(SessionAnswer.AnswerText) Then
                                RulesViolations.Add("Slide " & CType(SlideOrdinal, String) & ": Answer " & CType(TemplateAnswer.AnswerOrdinal, String) & " Text mismatch. ")
                            End If
                        Next
                    End If
                End If
            Next
        Catch ex As System.Exception
            HandleException("Problem auditing session.", ex)
        End Try
        If RulesViolations.Count = 1 Then RulesViolations.Clear()
        Return RulesViolations
    End Function

    ''' <summary>
    ''' Removes, rather than collapses, every tab, carriage return, line feed and space, so
    ''' "Strongly  agree" and "Strongly agree" both become "Stronglyagree". The result is meant for
    ''' equality tests only.
    ''' </summary>
    Private Function NormalizeWhiteSpace(ByVal TargetString As String) As String
        Dim TargetWhiteSpaceCharacters As New List(Of Char), ReplacementChar As Char = " "
        Dim TargetNormalizedString As String = TargetString
        Try
            TargetWhiteSpaceCharacters.Add(vbTab)
            TargetWhiteSpaceCharacters.Add(vbCr)
            TargetWhiteSpaceCharacters.Add(vbCrLf)
            TargetWhiteSpaceCharacters.Add(vbLf)
            TargetWhiteSpaceCharacters.Add(ReplacementChar)
            For Each x In TargetWhiteSpaceCharacters
                While TargetNormalizedString.Contains(x)
                    TargetNormalizedString = TargetNormalizedString.Replace(x, String.Empty)
                End While
            Next
        Catch ex As System.Exception
            Throw New System.Exception("Problem normalizing string data.", ex)
        End Try
        Return TargetNormalizedString
    End Function

    ''' <summary>
    ''' Returns one RGB component of a fixed colour for series ordinals 1 to 10; ordinal 2 with
    ''' "Green" gives 255. Ordinals outside 1..10 give 0 for every component, which is black, and a
    ''' component name other than red, green or blue also gives 0.
    ''' </summary>
    Private Function DefaultSeriesColorComponent(ByVal TargetSeriesOrdinal As Integer, ByVal TargetColorComponent As String) As Integer
        Dim DefaultColorComponent As Integer = 0
        Try
            Dim RedComponent As Integer = 0, GreenComponent As Integer = 0, BlueComponent As Integer = 0
            Select Case TargetSeriesOrdinal
                Case 1
                    RedComponent = 255
                    GreenComponent = 0
                    BlueComponent = 0
                Case 2
                    RedComponent = 0
                    GreenComponent = 255
                    BlueComponent = 0
                Case 3
                    RedComponent = 100
                    GreenComponent = 200
                    BlueComponent = 0
                Case 4
                    RedComponent = 0
                    GreenComponent = 0
                    BlueComponent = 255
                Case 5
                    RedComponent = 100
                    GreenComponent = 0
                    BlueComponent = 100
                Case 6
                    RedComponent = 200
                    GreenComponent = 100
                    BlueComponent = 50
                Case 7
                    RedComponent = 50
                    GreenComponent = 200
                    BlueComponent = 50
                Case 8
                    RedComponent = 50
                    GreenComponent = 100
                    BlueComponent = 200
                Case 9
                    RedComponent = 200
                    GreenComponent = 50
                    BlueComponent = 100
                Case 10
                    RedComponent = 100
                    GreenComponent = 50
                    BlueComponent = 200
            End Select
            ' The component name is upper-cased first, so "red", "Red" and "RED" select the same
            ' value.
            Select Case UCase(TargetColorComponent)
                Case "RED"
                    DefaultColorComponent = RedComponent
                Case "GREEN"
                    DefaultColorComponent = GreenComponent
                Case "BLUE"
                    DefaultColorComponent = BlueComponent
            End Select
        Catch ex As System.Exception
            Throw New System.Exception("Problem determining series default color component.", ex)
        End Try
        Return DefaultColorComponent

    End Function

    ''' <summary>
    ''' Linear search by ParticipantKey; the loop does not stop at a match, so with duplicate keys
    ''' the last one wins, and Nothing is returned when none matches.
    ''' </summary>
    Private Function FindParticipantInList(ByVal TargetParticipants As System.ComponentModel.BindingList(Of Participant), ByVal TargetParticipantKey As String) As Participant
        Dim TargetParticipant As Participant = Nothing
        Try
            For Each oParticipant As Participant In TargetParticipants
                If oParticipant.ParticipantKey = TargetParticipantKey Then TargetParticipant = oParticipant
            Next
        Catch ex As System.Exception
            Throw New System.Exception("Problem encountered looking for participant in list.", ex)
        End Try
        Return TargetParticipant
    End Function

    ' *** TEXT MESSAGE METHODS ***

    Public Sub RecordTextMessages(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal TargetTextMessages As System.ComponentModel.BindingList(Of TextMessage))
        ' ** MOVE PROGRAMMING LOGIC HERE THAT ADJUSTS COMMENTS BASED ON WHETHER AN AUTHOR IS AVAILABLE AND/OR ATTENDING THIS SESSION... THERE SHOULD 
        ' BE CLIENT LEVEL POLICIES IN PLACE THAT REQUIRE ONLY PREAPPROVED USERS BE ABLE TO CREATE PREAPPROVED COMMENTS... AND WE WILL EVEN NEED TO TO 
        ' ASSURE THAT SERVICING TOKEN IS AVAILABLE... IF THE AUTHOR IS NO LONGER AVAILABLE... MAY NEED TO TEST AVAILABILITY.... IN OTHER WORDS A SUBSTANTIAL 
        ' MANDATE HAS BEEN OUTLINED, SPECIFIED AND AGREED TO BY A COMPANY USING THE APPLICATION LAYER THIS APPLICATIONS... THE SERVICE LAYER 
        ' PROGRAMMING WILL TRY TO ASSURE SOME SANITY CHEKC LEVEL OF ENFORCEMENT...
        Try
            ' Each message's RecordedDateTime is overwritten with the current local time before it
            ' is saved, replacing the caller's value. A failure stops the loop with earlier
            ' messages already saved.
            For Each oTextMessage In TargetTextMessages
                oTextMessage.RecordedDateTime = Now
                MySessionsDataStore.SerializeTextMessageToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, oTextMessage)
            Next
        Catch ex As System.Exception
            HandleException("Unable to record text messages.", ex)
        End Try
    End Sub

    Public Function GetTextMessages(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String, ByVal RecordedSinceDateTime As Date, ByVal MaxCount As Integer, ByVal GetOnlyThoseAvailableForDisplay As Boolean) As System.ComponentModel.BindingList(Of TextMessage)
        ' ** THIS METHOD IS TYPICALLY CALLED BY THE SERVER APPLICATION LAYER OR POLLING APPLICATION... IT IS CALLED BY THE SERVER WEB JOB THAT RETRIEVES 
        ' COMMENTS QUEUED BY PARTICIPANTS AND VETS EACH TO BE AVAILABLE FOR DISPLAY... BY DEFAULT COMMENTS ARE AUTOMATICALLY AVAILABLE FOR DISPLAY IF NOT
        ' VET IS SPECIFIED FOR A SPECIFIC SESSION... BUT A COMMENTS VETTING SERVICE IS AVAILABLE TO AUDITORS AND MODERATORS VIA WEB SERVICE... THERE IS A 
        ' PAYMENT TRANSACTION EVENT CONNECTED WITH CREATING AND ALLOCATING A VETTING SERVICE TO A SPECIFIC EVENT... AGAIN THIS IS LIKELY CONTROLED
        ' IN APPLICATION LOGIC NOT SERVICE LAYER LOGIC...
        Dim TextMessages As New System.ComponentModel.BindingList(Of TextMessage)
        Try
            ' The recording-time cutoff, maximum count and display filter are all passed to the
            ' store, which reads the Active session.
            TextMessages = MySessionsDataStore.GetTextMessagesFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetSessionKey, RecordedSinceDateTime, MaxCount, GetOnlyThoseAvailableForDisplay, Session.SessionState.Active)
        Catch ex As System.Exception
            HandleException("Unable to get text messages.", ex)
        End Try
        Return TextMessages
    End Function

    ''' <summary>
    ''' Uses the credential's SessionKey rather than a parameter to locate the session holding the
    ''' message.
    ''' </summary>
    Public Function GetTextMessage(ByVal TargetCredential As Credential, ByVal TargetTextMessageKey As String) As TextMessage
        Dim TargetTextMessage As TextMessage
        Try
            TargetTextMessage = MySessionsDataStore.DeserializeTextMessageFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetCredential.SessionKey, TargetTextMessageKey, Session.SessionState.Active)
        Catch ex As System.Exception
            HandleException("GetTextMessage()", ex)
        End Try
        Return TargetTextMessage
    End Function

    ''' <summary>
    ''' Saves the message and returns a copy read back by TargetTextMessageKey, not the object
    ''' passed in; both steps use the credential's SessionKey.
    ''' </summary>
    Public Function PutTextMessage(ByVal TargetCredential As Credential, ByVal TargetTextMessageKey As String, ByVal TargetTextMessage As TextMessage) As TextMessage
        Dim TargetMessage As TextMessage
        Try
            ' ... save updated data to TextMessage object...
            MySessionsDataStore.SerializeTextMessageToDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetCredential.SessionKey, TargetTextMessage)
            TargetMessage = MySessionsDataStore.DeserializeTextMessageFromDataStore(TargetCredential.SubscriptionKey, TargetCredential.WebAppID, TargetCredential.SessionKey, TargetTextMessageKey, Session.SessionState.Active)
        Catch ex As System.Exception
            HandleException("PutTextMessage()", ex)
        End Try
        Return TargetMessage
    End Function

    Public Sub UpdateRecycledPollSyncStatus(ByVal TargetCredential As Credential, ByVal TargetSessionKey As String)
        Try
            Dim targetSession As Session

            targetSession = MySessionsDataStore.DeserializeSessionFromDataStore(TargetCredential.SubscriptionKey,
                                                                                        TargetCredential.WebAppID,
                                                                                        TargetSessionKey,
                                                                                        Session.SessionTypeEnumeration.PollingSession,
                                                                                        Session.SessionState.UnSynchronized)
            ' Fix the Sync Status so that next call to CloudService.SyncProperties will return True
            ' This will fix sync status for all recycled polls which got missed during update to this library
            targetSession.SyncStatus = Session.SyncStatusEnumeration.Synchronized
            ' The session is read from and written back to the UnSynchronized state, with only
            ' SyncStatus changed.
            MySessionsDataStore.SerializeSessionToDataStore(TargetCredential.SubscriptionKey,
                                                                TargetCredential.WebAppID,
                                                                TargetSessionKey, targetSession,
                                                                Session.SessionState.UnSynchronized)
        Catch ex As System.Exception
            HandleException("UpdateRecycledPollSyncStatus()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the credential's subscription key and app ID to the store's import of existing data,
    ''' wrapping any failure.
    ''' </summary>
    Public Sub ImportExisitngDataToLiteDB(ByVal TargetCredential As Credential)

        Try
            MySessionsDataStore.ImportExistingDataToLiteDB(TargetCredential.SubscriptionKey,
                                                           TargetCredential.WebAppID)
        Catch ex As Exception
            HandleException("ImportExisitngDataToLiteDB", ex)
        End Try

    End Sub

End Class
