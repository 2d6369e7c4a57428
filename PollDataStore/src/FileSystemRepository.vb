Option Explicit On
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary
Imports LoggingLibrary.Logging

''' <summary>
''' Stores sessions, participants and responses as BinaryFormatter files in a folder tree under the
''' local sessions cache: {root}/Sub{subscription}/App{app}/{state folder}/Ses{key}. Each session
''' folder holds Session{key}.xml, a Par folder for participants and Rsp/Poll{id} folders for
''' responses. Most members send failures through HandleException, which always rethrows, so callers
''' get an exception whose message names the failing step.
''' </summary>
Public Class FileSystemRepository
    Implements IRepository

    Private _Loger As LoggingLibrary.Logging

    ''' <summary>
    ''' Character offsets that DeserializeResponseFromFile uses to read fields back out of a
    ''' response file name built by ResponseToDataStoreFileName. The participant key starts right
    ''' after the 11-character "Participant" prefix, so this value is 11.
    ''' </summary>
    Private ReadOnly Rsp_IndexToParticipantKey As Integer = DataStoreParticipantFileNamePrefix.Length
    Private ReadOnly Rsp_LengthOfParticipantKey As Integer = ("1234567".Length)
    ''' <summary>
    ''' Offset of the keypad ID: 11 for the prefix, 7 for the key, 2 for "On", 8 for the date, 1 for
    ''' "@", 6 for the time and 3 for "Pad" give 38. These offsets hold only while the padded key is
    ''' exactly seven characters; PadLeft never shortens, so a longer key shifts every later field.
    ''' </summary>
    Private ReadOnly Rsp_IndexToKeypadID As Integer = "Participant1234567OnYYYYMMDD@HHMMSSPad".Length
    Private ReadOnly Rsp_LengthOfKeypadID As Integer = "1234".Length
    ''' <summary>
    ''' Offset of the two-digit answer ordinal: 38, plus the four keypad digits, plus the three
    ''' letters of "Rsp", gives 45.
    ''' </summary>
    Private ReadOnly Rsp_IndexToSelectedAnswerOrdinal As Integer = ("Participant1234567OnYYYYMMDD@HHMMSSPadXXXXRsp").Length
    Private ReadOnly Rsp_LengthOfSelectedAnswerOrdinal As Integer = ("12").Length

    ''' <summary>
    ''' Every path this class builds joins its parts with forward slashes. Listings returned by the
    ''' file system go through NormalizeFolderDelimiters before LastIndexOf looks for this
    ''' delimiter.
    ''' </summary>
    Private Const DataStorePathDelimiter As String = "/"
    Private Const DataStoreSubscriptionFolderNamePrefix As String = "Sub"
    Private Const DataStoreAppFolderNamePrefix As String = "App"
    Private Const DataStoreFileExtension As String = "xml"
    Private Const DataStoreMasterSessionFolderName As String = "Mas"
    ''' <summary>
    ''' Polling and template sessions each have one sibling folder per state (Pol, APol, SDPol, RPol
    ''' and Tem, ATem, SDTem, RTem). UpdateSessionState changes a session's state by moving its Ses
    ''' folder between these siblings.
    ''' </summary>
    Private Const DataStorePollingSessionFolderName As String = "Pol"
    Private Const DataStoreTemplateSessionFolderName As String = "Tem"
    Private Const DataStoreMasterSessionRecycleFolderName As String = "RMas"
    Private Const DataStoreArchivedTemplateSessionFolderName As String = "ATem"
    Private Const DataStoreRecycleTemplateSessionFolderName As String = "RTem"
    Private Const DataStoreSoftDeletedTemplateSessionFolder As String = "SDTem"
    Private Const DataStoreArchivedPollingSessionFolderName As String = "APol"
    Private Const DataStoreRecyclePollingSessionFolderName As String = "RPol"
    Private Const DataStoreSoftDeletedPollingSessionFolder As String = "SDPol"
    Private Const DataStoreSessionFolderNamePrefix As String = "Ses"

    ''' <summary>
    ''' Session files are named Session{key} with the xml extension, but their content is
    ''' BinaryFormatter output.
    ''' </summary>
    Private Const DataStoreSessionFileNamePrefix As String = "Session"
    Private Const DataStoreSessionResourcesFolderName As String = "Res"
    Private Const DataStoreSessionParticipantsFolderName As String = "Par"
    Private Const DataStoreParticipantFileNamePrefix As String = "Participant"

    ' For performance, we delay removal of participant detail until we rewrite a new participant file. Reading participant file could fail if we waited until completion to remove the detail.
    Private ReadOnly Txt_IndexToParticipantKey As Integer = DataStoreParticipantFileNamePrefix.Length
    Private ReadOnly Txt_LengthOfParticipantKey As Integer = ("1234567".Length) ' 7

    ''' <summary>
    ''' "Rsp" serves both as the responses folder name and as a literal marker inside response file
    ''' names, just before the answer ordinal.
    ''' </summary>
    Private Const DataStoreSessionResponsesFolderName As String = "Rsp"
    Private Const DataStorePollFolderNamePrefix As String = "Poll"
    Private Const LocalPathRelativeToRootSuffix As String = ""
    ''' <summary>
    ''' Used as the relative root, so all data lives below the cache root followed by "v1".
    ''' </summary>
    Private Const DataStoreVersion As String = "v1"

    ''' <summary>
    ''' Resolved once for each instance, when the repository is constructed.
    ''' </summary>
    Private _LocalCacheRootPath As String = CloudVotePathsLocator.PathsLocator.GetFolderPath(CloudVotePathsLocator.PathsLocator.LocationNames.SessionsCache)
    Private _LocalPathRelativeToRoot As String = DataStoreVersion

    Private ReadOnly Property LocalCacheRootPath As String
        Get
            Return _LocalCacheRootPath
        End Get
    End Property

    Private ReadOnly Property LocalPathRelativeToRoot As String
        Get
            Return _LocalPathRelativeToRoot
        End Get
    End Property

    ''' <summary>
    ''' Returns the absolute folder of one session: the store root, "/", then the relative path from
    ''' DataStoreSessionFolderName. For example, subscription "5", app "2", key "42", polling and
    ''' Active give {root}/Sub5/App2/Pol/Ses42.
    ''' </summary>
    Private Function SessionFolderAbsolutePath(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As PollModels.Session.SessionTypeEnumeration, Optional State As PollModels.Session.SessionState = PollModels.Session.SessionState.Active) As String

        SessionFolderAbsolutePath = ""
        Try

            SessionFolderAbsolutePath = SessionsDataStoreRootFolderName() + "/"
            SessionFolderAbsolutePath += DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, State)

        Catch ex As Exception
            HandleException("SessionFolderAbsolutePath()", ex)
        End Try

        Return SessionFolderAbsolutePath

    End Function

    Private Function SessionsDataStoreRootFolderName() As String
        SessionsDataStoreRootFolderName = ""
        Try

            ' The cache root and "v1" are joined with no delimiter, so any separator between them
            ' must already end the path returned by the paths locator.
            SessionsDataStoreRootFolderName = LocalCacheRootPath + LocalPathRelativeToRoot

        Catch ex As Exception
            HandleException("SessionsDataStoreRootFolderName()", ex)
        End Try

        Return SessionsDataStoreRootFolderName
    End Function

    ''' <summary>
    ''' Master sessions have the single folder Mas for every state. The argument is accepted so that
    ''' all three per-type lookups share one signature.
    ''' </summary>
    Private Function GetMasterSessionFolderName(state As PollModels.Session.SessionState) As String
        ' Note: No other states supported
        Return DataStoreMasterSessionFolderName
    End Function

    ''' <summary>
    ''' Maps a state to its sibling folder. Any state other than the four listed falls back to the
    ''' active Pol folder, so such sessions are read and written alongside active ones.
    ''' </summary>
    Private Function GetPollingSessionFolderName(state As PollModels.Session.SessionState) As String
        Select Case state
            Case PollModels.Session.SessionState.Active
                Return DataStorePollingSessionFolderName
            Case PollModels.Session.SessionState.Archived
                Return DataStoreArchivedPollingSessionFolderName
            Case PollModels.Session.SessionState.SoftDeleted
                Return DataStoreSoftDeletedPollingSessionFolder
            Case PollModels.Session.SessionState.Recycled
                Return DataStoreRecyclePollingSessionFolderName
            Case Else
                Return DataStorePollingSessionFolderName ' Intentional
        End Select
    End Function

    ''' <summary>
    ''' Same mapping for templates: any state other than the four listed resolves to the active Tem
    ''' folder.
    ''' </summary>
    Private Function GetTemplateSessionFolderName(state As PollModels.Session.SessionState) As String
        Select Case state
            Case PollModels.Session.SessionState.Active
                Return DataStoreTemplateSessionFolderName
            Case PollModels.Session.SessionState.Archived
                Return DataStoreArchivedTemplateSessionFolderName
            Case PollModels.Session.SessionState.SoftDeleted
                Return DataStoreSoftDeletedTemplateSessionFolder
            Case PollModels.Session.SessionState.Recycled
                Return DataStoreRecycleTemplateSessionFolderName
            Case Else
                Return DataStoreTemplateSessionFolderName ' Defalt to active
        End Select
    End Function

    ''' <summary>
    ''' Dispatches on the session type to the per-type state lookup. A type not listed, such as
    ''' UNKNOWN, leaves the name empty, which produces an empty path segment between App{id} and
    ''' Ses{key}.
    ''' </summary>
    Private Function GetSessionFolderName(sessionType As PollModels.Session.SessionTypeEnumeration, state As PollModels.Session.SessionState) As String

        Dim folderName As String = String.Empty
        Select Case sessionType
            Case PollModels.Session.SessionTypeEnumeration.TemplateSession
                folderName = GetTemplateSessionFolderName(state)
            Case PollModels.Session.SessionTypeEnumeration.PollingSession
                folderName = GetPollingSessionFolderName(state)
            Case PollModels.Session.SessionTypeEnumeration.MasterSession
                folderName = GetMasterSessionFolderName(state)
        End Select

        Return folderName
    End Function

    Private Function DataStoreSessionFolderName(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As PollModels.Session.SessionTypeEnumeration, Optional State As PollModels.Session.SessionState = PollModels.Session.SessionState.Active) As String

        DataStoreSessionFolderName = ""
        Try

            ' Builds the relative "Sub{subscription}/App{app}/" part before the state folder.
            ' There is no leading delimiter, so every caller inserts one between the store root
            ' and this result.
            DataStoreSessionFolderName = DataStoreSubscriptionFolderNamePrefix + TargetSubscriptionKey + DataStorePathDelimiter + DataStoreAppFolderNamePrefix + TargetAppID + DataStorePathDelimiter
            DataStoreSessionFolderName += GetSessionFolderName(TargetSessionType, State)
            DataStoreSessionFolderName += DataStorePathDelimiter + DataStoreSessionFolderNamePrefix + TargetSessionKey

        Catch ex As Exception
            HandleException("DataStoreSessionFolderName()", ex)
        End Try

        Return DataStoreSessionFolderName

    End Function

    ''' <summary>
    ''' Builds the session file name for a key; for example, "42" gives "Session42.xml". The key is
    ''' used exactly as given, so "42" and "000042" name different files.
    ''' </summary>
    Private Function SessionKeyToDataStoreFileName(TargetSessionKey As String) As String
        SessionKeyToDataStoreFileName = ""
        Try

            SessionKeyToDataStoreFileName = DataStoreSessionFileNamePrefix + TargetSessionKey + "." + DataStoreFileExtension

        Catch ex As Exception
            HandleException("SessionKeyToDataStoreFileName()", ex)
        End Try

        Return SessionKeyToDataStoreFileName
    End Function

    ''' <summary>
    ''' Resources sit in a Res subfolder of the session folder, with the same state rules as the
    ''' session itself.
    ''' </summary>
    Private Function GetSessionResourcesFolderAbsolutePath(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As PollModels.Session.SessionTypeEnumeration, Optional State As PollModels.Session.SessionState = PollModels.Session.SessionState.Active) As String
        GetSessionResourcesFolderAbsolutePath = ""
        Try

            GetSessionResourcesFolderAbsolutePath = SessionFolderAbsolutePath(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, State) + DataStorePathDelimiter + DataStoreSessionResourcesFolderName

        Catch ex As Exception
            HandleException("GetSessionResourcesFolderAbsolutePath()", ex)
        End Try

        Return GetSessionResourcesFolderAbsolutePath
    End Function


    ''' <summary>
    ''' Returns True only when the session file itself exists, not merely its folder. Unlike
    ''' DeserializeSessionFromDataStore, this check does not retry with a zero-padded key, so the
    ''' key must match the folder spelling exactly.
    ''' </summary>
    Public Function IsSessionAvailable(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As PollModels.Session.SessionTypeEnumeration, Optional State As PollModels.Session.SessionState = PollModels.Session.SessionState.Active) As Boolean Implements IRepository.IsSessionAvailable
        If File.Exists(SessionsDataStoreRootFolderName() + DataStorePathDelimiter + DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, State) + DataStorePathDelimiter + SessionKeyToDataStoreFileName(TargetSessionKey)) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Lists session keys from folder names alone, without opening any session file, so a folder
    ''' with no session file inside is still listed.
    ''' </summary>
    Public Function GetSessionList(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionType As PollModels.Session.SessionTypeEnumeration, State As PollModels.Session.SessionState) As List(Of String) Implements IRepository.GetSessionList
        GetSessionList = New List(Of String)
        Try
            Dim SessionsFolder As String
            Dim NewSessionElement As String
            SessionsFolder = String.Empty
            NewSessionElement = String.Empty

            ' Iterate all folders in root
            SessionsFolder = SessionsDataStoreRootFolderName() + DataStorePathDelimiter + DataStoreSubscriptionFolderNamePrefix + TargetSubscriptionKey + DataStorePathDelimiter + DataStoreAppFolderNamePrefix + TargetAppID + DataStorePathDelimiter + GetSessionFolderName(TargetSessionType, State)

            ' A missing state folder yields an empty list, not an error.
            If My.Computer.FileSystem.DirectoryExists(SessionsFolder) Then

                For Each NewSessionFolderName In My.Computer.FileSystem.GetDirectories(SessionsFolder)
                    NewSessionFolderName = NormalizeFolderDelimiters(NewSessionFolderName)

                    ' Takes the text after the last "/" and skips the three letters of "Ses"; for
                    ' example, ".../Pol/Ses000042" gives "000042". Folder names are normalized
                    ' first so that LastIndexOf finds the last segment whichever separator the
                    ' listing used.
                    NewSessionElement = NewSessionFolderName.Substring(NewSessionFolderName.LastIndexOf(DataStorePathDelimiter) + DataStorePathDelimiter.Length + Len(DataStoreSessionFolderNamePrefix))

                    ' We are maintaining the master session at key zero, a pre-curser to the use of the db store in which the first key is one. Therefore, return here, as not getting the master session in this call
                    If Not NewSessionElement.Equals("0") Then
                        ' Only the exact text "0" is left out; every other folder name is listed.
                        GetSessionList.Add(NewSessionElement)
                    End If

                Next

            End If
        Catch ex As Exception
            HandleException("GetSessionListFromDataStore", ex)
        End Try
    End Function


    ''' <summary>
    ''' Reads a session whether its folder uses the plain key or a six-digit key. GetSession throws
    ''' through HandleException when the file is missing or unreadable, and the inner Catch treats
    ''' that as the cue to retry with the key left-padded to six digits, so "42" becomes "000042". A
    ''' key already six or more digits long is unchanged by the padding, so the retry fails the same
    ''' way, and that failure reaches the outer Catch and is rethrown.
    ''' </summary>
    Private Function DeserializeSessionFromDataStore(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As PollModels.Session.SessionTypeEnumeration, Optional State As PollModels.Session.SessionState = PollModels.Session.SessionState.Active) As PollModels.Session
        DeserializeSessionFromDataStore = Nothing
        Try

            ' with the switch to keys stored as integers in the session relational database tables, the session key was padded out to six digits. Here, if the first attempt to find the session without padding fails, we pad the session key out with zeros to make six digits and try again.
            Try
                DeserializeSessionFromDataStore = GetSession(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, State)
            Catch ex As Exception

                ' Key "0" gets no retry; when its read fails, the result stays Nothing and is
                ' returned without an error.
                If Not TargetSessionKey.Equals("0") Then
                    TargetSessionKey = TargetSessionKey.PadLeft(6, "0"c)
                    ' Retrieve serialized session from file
                    DeserializeSessionFromDataStore = GetSession(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, State)
                End If

            End Try

        Catch ex As Exception
            HandleException("DeserializeSessionFromDataStore()-->DeserializeSessionFromLocalDataStore()", ex)
        End Try

        Return DeserializeSessionFromDataStore
    End Function

    ''' <summary>
    ''' Changes a session's state by moving its whole Ses folder, including the session file,
    ''' participants and responses, from the current state folder to the target one, for example
    ''' App2/Pol/Ses42 to App2/APol/Ses42. When the source folder is absent, nothing happens and no
    ''' error is raised.
    ''' </summary>
    Public Sub UpdateSessionState(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As PollModels.Session.SessionTypeEnumeration, CurrentState As PollModels.Session.SessionState, TargetState As PollModels.Session.SessionState) Implements IRepository.UpdateSessionState
        Try
            Dim SourceSessionFolder As String
            Dim DestinationSessionFolder As String
            SourceSessionFolder = String.Empty
            DestinationSessionFolder = String.Empty

            SourceSessionFolder = SessionsDataStoreRootFolderName() + DataStorePathDelimiter + DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, CurrentState)

            If Directory.Exists(SourceSessionFolder) Then

                DestinationSessionFolder = SessionsDataStoreRootFolderName() + DataStorePathDelimiter + DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, TargetState)
                TryMoveDirectory(SourceSessionFolder, DestinationSessionFolder)

            End If
        Catch ex As Exception
            HandleException("UpdateSessionState()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Order matters. The session is read first, because its file can only be found under the
    ''' source key's folder. The folder is then moved, the key inside the object is updated, and the
    ''' object is saved as Session{new key} in the moved folder. Finally, the old-key file, which
    ''' travelled with the folder, is deleted. If the read fails, HandleException rethrows before
    ''' anything moves.
    ''' </summary>
    Public Sub RenameSession(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionType As PollModels.Session.SessionTypeEnumeration, SourceSessionKey As String, DestinationSessionKey As String, State As PollModels.Session.SessionState) Implements IRepository.RenameSession

        Try
            Dim SourceSession As PollModels.Session
            Dim SourceSessionFolder As String
            Dim DestinationSessionFolder As String
            SourceSessionFolder = String.Empty
            DestinationSessionFolder = String.Empty

            ' Retrieve session metadata
            SourceSession = GetSession(TargetSubscriptionKey, TargetAppID, SourceSessionKey, TargetSessionType, State)

            ' Source and destination differ only in the Ses{key} segment; both stay in the same
            ' state folder.
            SourceSessionFolder = SessionsDataStoreRootFolderName()
            SourceSessionFolder += DataStorePathDelimiter + DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, SourceSessionKey, TargetSessionType, State)

            DestinationSessionFolder = SessionsDataStoreRootFolderName()
            DestinationSessionFolder += DataStorePathDelimiter + DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, DestinationSessionKey, TargetSessionType, State)

            ' Prior session folder to new session folder
            TryMoveDirectory(SourceSessionFolder, DestinationSessionFolder)

            ' Correct folder naming legacy
            SourceSession.SessionKey = DestinationSessionKey

            ' Store new session file into new session folder 
            SaveSession(TargetSubscriptionKey, TargetAppID, DestinationSessionKey, SourceSession, Date.Now, State)

            ' Remove old session file from new session folder
            My.Computer.FileSystem.DeleteFile(DestinationSessionFolder + DataStorePathDelimiter + SessionKeyToDataStoreFileName(SourceSessionKey))

        Catch ex As Exception
            HandleException("RenameSessionInDataStore()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike GetSessionList, a folder counts here only if it holds a Session file with the same
    ''' name. Each session is loaded through DeserializeSessionFromDataStore, so the padded-key
    ''' retry applies, and key 0 is not skipped. A failure to load any one session aborts the whole
    ''' listing through HandleException.
    ''' </summary>
    Public Function GetSessions(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionType As PollModels.Session.SessionTypeEnumeration, Optional State As PollModels.Session.SessionState = PollModels.Session.SessionState.Active) As List(Of PollModels.Session) Implements IRepository.GetSessions
        GetSessions = New List(Of PollModels.Session)

        Try
            Dim SessionsHome As String
            Dim NewSession As PollModels.Session
            Dim LastFolderName As String
            Dim LastFileName As String
            SessionsHome = String.Empty
            LastFolderName = String.Empty
            LastFileName = String.Empty

            ' Iterate all folders in root
            SessionsHome = SessionsDataStoreRootFolderName() + DataStorePathDelimiter + DataStoreSubscriptionFolderNamePrefix + TargetSubscriptionKey + DataStorePathDelimiter + DataStoreAppFolderNamePrefix + TargetAppID + DataStorePathDelimiter
            SessionsHome += GetSessionFolderName(TargetSessionType, State)
            ' A missing state folder yields an empty list.
            If My.Computer.FileSystem.DirectoryExists(SessionsHome) Then
                For Each NewSessionFolderName In My.Computer.FileSystem.GetDirectories(SessionsHome)

                    NewSessionFolderName = NormalizeFolderDelimiters(NewSessionFolderName)

                    ' Extracts the key the same way as GetSessionList: the text after the last
                    ' "/", minus "Ses".
                    LastFolderName = NewSessionFolderName.Substring(NewSessionFolderName.LastIndexOf(DataStorePathDelimiter) + DataStorePathDelimiter.Length + Len(DataStoreSessionFolderNamePrefix))
                    LastFileName = DataStoreSessionFileNamePrefix + LastFolderName + "." + DataStoreFileExtension

                    ' Confirm the folder contains the expected sub file
                    If My.Computer.FileSystem.FileExists(NewSessionFolderName + DataStorePathDelimiter + LastFileName) Then

                        ' Retrieve serialized session from file
                        NewSession = DeserializeSessionFromDataStore(TargetSubscriptionKey, TargetAppID, LastFolderName, TargetSessionType, State)

                        ' Append to list
                        GetSessions.Add(NewSession)

                    End If

                Next

            End If

        Catch ex As Exception
            HandleException("GetSessionHeadersFromLocalDataStore()", ex)
        End Try

    End Function

    ' This function serializes the passed session information to the data store
    Public Sub SaveSession(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSession As PollModels.Session, TargetLastModifiedDate As Date, State As PollModels.Session.SessionState) Implements IRepository.SaveSession
        Try

            ' The modified date is stamped on the caller's object before the write, so the caller
            ' keeps the new value even if the write then fails.
            TargetSession.LastModifiedDate = TargetLastModifiedDate

            ' Write most recent version to cloud data store local caching file  

            ' Generate target session data folder path 
            Dim TargetFolder As String = String.Empty
            TargetFolder = SessionsDataStoreRootFolderName() + DataStorePathDelimiter
            ' The type folder comes from the session's own SessionType, while the state comes from
            ' the argument.
            TargetFolder += DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSession.SessionType, State)

            ' Create session directory if missing 
            If Not My.Computer.FileSystem.DirectoryExists(TargetFolder) Then
                ' CreateDirectory builds every missing level, so the first save for a new
                ' subscription or app needs no setup.
                My.Computer.FileSystem.CreateDirectory(TargetFolder)
            End If

            ' Generate active data store file path
            Dim TargetFilePath As String
            ' Produces, for example, {root}/Sub5/App2/Pol/Ses42/Session42.xml.
            ' SerializeSessionToFile keeps the previous file as a backup while it writes.
            TargetFilePath = TargetFolder + DataStorePathDelimiter + SessionKeyToDataStoreFileName(TargetSessionKey)

            ' Write serialized data 
            SerializeSessionToFile(TargetSession, TargetFilePath)

        Catch ex As Exception
            HandleException("SerializeSessionToLocalDataStore(2)", ex)
        End Try
    End Sub

    ' This function retrieves and returns the session object for the passed session key from the data store 
    Public Function GetSession(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As PollModels.Session.SessionTypeEnumeration, State As PollModels.Session.SessionState) As PollModels.Session Implements IRepository.GetSession
        ' This placeholder is never returned after a failure, because HandleException always
        ' rethrows. A missing file surfaces as an exception from DeserializeSessionFromFile.
        GetSession = New PollModels.Session

        Try
            Dim TargetSessionFilePath As String
            TargetSessionFilePath = SessionsDataStoreRootFolderName() + DataStorePathDelimiter + DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, State) + DataStorePathDelimiter + SessionKeyToDataStoreFileName(TargetSessionKey)

            GetSession = DeserializeSessionFromFile(TargetSessionFilePath)

        Catch ex As Exception
            HandleException("DeserializeSessionFromLocalDataStore()", ex)
        End Try

        Return GetSession
    End Function

    ''' <summary>
    ''' Names the file after the participant's own key; for example, "0000042" gives
    ''' "Participant0000042.xml". No padding is applied here, whereas the delete methods pad keys to
    ''' seven digits before matching.
    ''' </summary>
    Private Function ParticipantToDataStoreFileName(TargetParticipant As PollModels.Participant) As String
        ParticipantToDataStoreFileName = ""
        Try

            ParticipantToDataStoreFileName = DataStoreParticipantFileNamePrefix + TargetParticipant.ParticipantKey + "." + DataStoreFileExtension

        Catch ex As Exception
            HandleException("ParticipantToDataStoreFileName()", ex)
        End Try

        Return ParticipantToDataStoreFileName
    End Function

    ''' <summary>
    ''' Builds the same name from a bare key. GetParticipants passes keys cut from existing file
    ''' names, so those always resolve to files that were listed.
    ''' </summary>
    Private Function ParticipantKeyToDataStoreFileName(TargetParticipantKey As String) As String
        ParticipantKeyToDataStoreFileName = ""
        Try

            ParticipantKeyToDataStoreFileName = DataStoreParticipantFileNamePrefix + TargetParticipantKey + "." + DataStoreFileExtension

        Catch ex As Exception
            HandleException("ParticipantKeyToDataStoreFileName()", ex)
        End Try

        Return ParticipantKeyToDataStoreFileName
    End Function

    ''' <summary>
    ''' Participants always sit under a polling-session folder; only the state varies. The result is
    ''' relative, ending in Ses{key}/Par.
    ''' </summary>
    Private Function DataStoreParticipantFolderName(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, Optional State As PollModels.Session.SessionState = PollModels.Session.SessionState.Active) As String
        DataStoreParticipantFolderName = ""
        Try

            DataStoreParticipantFolderName = DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, PollModels.Session.SessionTypeEnumeration.PollingSession, State)
            DataStoreParticipantFolderName += DataStorePathDelimiter + DataStoreSessionParticipantsFolderName

        Catch ex As Exception
            HandleException("DataStoreParticipantFolderName()", ex)
        End Try

        Return DataStoreParticipantFolderName
    End Function

    ' This function serializes the passed participant information to the data store
    Public Sub SaveParticipant(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionKey As String, TargetParticipant As PollModels.Participant) Implements IRepository.SaveParticipant
        Try

            ' Write most recent version to cloud data store local caching file  

            ' Generate target participant data folder path 
            Dim TargetFolder As String = String.Empty
            TargetFolder = SessionsDataStoreRootFolderName() + DataStorePathDelimiter
            ' No state is passed, so participants are always written under the Active polling
            ' folder (Pol).
            TargetFolder += DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, PollModels.Session.SessionTypeEnumeration.PollingSession) + DataStorePathDelimiter
            TargetFolder += DataStoreSessionParticipantsFolderName + "/"

            ' Create participant directory if missing 
            If Not My.Computer.FileSystem.DirectoryExists(TargetFolder) Then
                My.Computer.FileSystem.CreateDirectory(TargetFolder)
            End If

            ' Generate active data store file path
            Dim TargetFilePath As String
            TargetFilePath = TargetFolder + DataStorePathDelimiter + ParticipantToDataStoreFileName(TargetParticipant)

            ' Write serialized data 
            SerializeParticipantToFile(TargetParticipant, TargetFilePath)


        Catch ex As Exception
            HandleException("SerializeParticipantToLocalDataStore()", ex)
        End Try

    End Sub

    ' This function retrieves and returns the participant object for the passed participant key from the data store 
    Public Function GetParticipant(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetParticipantKey As String, State As PollModels.Session.SessionState) As PollModels.Participant Implements IRepository.GetParticipant

        ' This placeholder is replaced by DeserializeParticipantFromFile's result, which is
        ' Nothing when the file is missing or unreadable, because that method discards its
        ' exceptions. Failures while building the path still throw through HandleException.
        GetParticipant = New PollModels.Participant

        Try
            Dim TargetParticipantFilePath As String
            ' Resolves to {root}/Sub.../App.../{polling state
            ' folder}/Ses{key}/Par/Participant{key}.xml.
            TargetParticipantFilePath = SessionsDataStoreRootFolderName() + DataStorePathDelimiter + DataStoreParticipantFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, State) + DataStorePathDelimiter + ParticipantKeyToDataStoreFileName(TargetParticipantKey)
            GetParticipant = DeserializeParticipantFromFile(TargetParticipantFilePath)


        Catch ex As Exception
            HandleException("DeserializeParticipantFromLocalDataStore()", ex)
        End Try

        Return GetParticipant
    End Function

    ''' <summary>
    ''' Loads every participant of a polling session in the given state. Keys are cut from file
    ''' names rather than read from the files, and each key is then loaded with GetParticipant.
    ''' Results that come back as Nothing, from missing or unreadable files, are skipped.
    ''' </summary>
    Public Function GetParticipants(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, Optional State As PollModels.Session.SessionState = PollModels.Session.SessionState.Active) As List(Of PollModels.Participant) Implements IRepository.GetParticipants
        GetParticipants = New List(Of PollModels.Participant)
        Try
            ' Initialize support variables
            Dim ParticipantsFolderPath As String
            Dim ParticipantKeys As List(Of String)
            ParticipantKeys = New List(Of String)

            ' Generate the target participant data folder path 
            ParticipantsFolderPath = SessionsDataStoreRootFolderName() + DataStorePathDelimiter + DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, PollModels.Session.SessionTypeEnumeration.PollingSession, State) + DataStorePathDelimiter + DataStoreSessionParticipantsFolderName

            ' A missing Par folder yields an empty list, not an error.
            If My.Computer.FileSystem.DirectoryExists(ParticipantsFolderPath) Then

                Dim ParticipantFileNames As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
                ParticipantFileNames = My.Computer.FileSystem.GetFiles(ParticipantsFolderPath)

                Dim ShortFileName As String
                For Each FullFileName In ParticipantFileNames
                    ' Keeps only the text after the last backslash. The listing is not normalized
                    ' here, so this split depends on backslash separators in the paths GetFiles
                    ' returns.
                    FullFileName = FullFileName.Substring(FullFileName.LastIndexOf("\") + 1)

                    ' Confirm only to use the participant keys for signed in participants (participant files whose name contains 7 digits)
                    ' while we delay removal of participant detail
                    ShortFileName = FullFileName.Substring(Txt_IndexToParticipantKey, Txt_LengthOfParticipantKey)
                    If ShortFileName.Length = Txt_LengthOfParticipantKey Then
                        ParticipantKeys.Add(FullFileName.Substring(Txt_IndexToParticipantKey, Txt_LengthOfParticipantKey))
                    End If

                Next

                ' Retrieve the participant object for each participant key and add to the participant list
                For Each NewKey In ParticipantKeys
                    Dim participantToAdd As PollModels.Participant
                    ' The key was taken from an existing name, so GetParticipant rebuilds exactly
                    ' that file's path.
                    participantToAdd = GetParticipant(TargetSubscriptionKey, TargetAppID, TargetSessionKey, NewKey, State)
                    If Not participantToAdd Is Nothing Then
                        GetParticipants.Add(participantToAdd)
                    End If

                Next

            End If

        Catch ex As Exception
            HandleException("GetParticipantsFromLocalDataStore()", ex)
        End Try
    End Function

    ''' <summary>
    ''' Deletes by pattern rather than by exact path: any file named Participant{key padded to seven
    ''' digits} followed by anything, under Par and all its subfolders. For example, "42" removes
    ''' Participant0000042.xml. Directory.GetFiles throws when the Par folder does not exist, and
    ''' that exception is not wrapped here.
    ''' </summary>
    Public Sub DeleteParticipant(targetSubscriptionKey As String, targetAppID As Integer, targetSessionKey As String, participantKey As String, state As PollModels.Session.SessionState) Implements IRepository.DeleteParticipant

        ' In order to accommodate an in place (relocate) of a polling session, we can no longer reference materials 
        ' by absolute address. The folder may have been path to a new location, so we no must search for materials 
        ' rather than reference the absolute path
        Dim targetFolder As String = SessionsDataStoreRootFolderName() + DataStorePathDelimiter + DataStoreSessionFolderName(targetSubscriptionKey, targetAppID, targetSessionKey, PollModels.Session.SessionTypeEnumeration.PollingSession, state) + DataStorePathDelimiter + "Par/"
        Dim targetFileNamePattern As String = DataStoreParticipantFileNamePrefix + participantKey.PadLeft(7, "0"c) + "*"

        Dim targetFilePaths() As String = Directory.GetFiles(targetFolder, targetFileNamePattern, SearchOption.AllDirectories)
        For Each aPath As String In targetFilePaths
            File.Delete(aPath)
        Next

    End Sub

    ''' <summary>
    ''' Removes every file below the session's Par folder, subfolders included, but leaves the
    ''' folders themselves. A missing Par folder throws DirectoryNotFoundException.
    ''' </summary>
    Public Sub DeleteAllParticipants(targetSubscriptionKey As String, targetAppID As Integer, targetSessionKey As String, state As PollModels.Session.SessionState) Implements IRepository.DeleteAllParticipants

        ' In order to accommodate an in place (relocate) of a polling session, we can no longer reference materials 
        ' by absolute address. The folder may have been path to a new location, so we no must search for materials 
        ' rather than reference the absolute path
        Dim targetFolder As String = SessionsDataStoreRootFolderName() + DataStorePathDelimiter + DataStoreSessionFolderName(targetSubscriptionKey, targetAppID, targetSessionKey, PollModels.Session.SessionTypeEnumeration.PollingSession, state) + DataStorePathDelimiter + "Par/"
        Dim targetFileNamePattern As String = "*"

        Dim targetFilePaths() As String = Directory.GetFiles(targetFolder, targetFileNamePattern, SearchOption.AllDirectories)
        For Each aPath As String In targetFilePaths
            File.Delete(aPath)
        Next

    End Sub

    ''' <summary>
    ''' Builds the name that doubles as the response's index; DeserializeResponseFromFile reads key,
    ''' keypad, answer and time back from it at the Rsp_ offsets. For example, key "42", keypad "7"
    ''' and answer 3 give Participant0000042On{yyyyMMdd}@{HHmmss}Pad0007Rsp03.xml. Only whole
    ''' seconds of the recorded time are kept.
    ''' </summary>
    Private Function ResponseToDataStoreFileName(TargetResponse As PollModels.Response) As String
        ResponseToDataStoreFileName = ""
        Try
            ' "On" and "@" come through formatting as literal text, so the name carries "On", an
            ' eight-digit date, "@" and a six-digit time.
            Dim DateTimeFormat As String = "OnyyyyMMdd@HHmmss"
            ' VERY IMPORTANT: In the upgrade of 1.1.0, empty participant keys were causing participant files to overwrite one another. This workaround allows a site to complete the upgrade before the bad data is resolved. The root of the problem in the client was already corrected in 1.1. Many anonymous sessions will still sign in with a zero key. This workaround will take care of those cases as well.
            If TargetResponse.ParticipantKey Is Nothing Then
                ' This assigns to the caller's response object, so the default key stays on it
                ' after the call.
                TargetResponse.ParticipantKey = "0000000"
            End If

            ' The following file name forms the index of the asset from which it is derived in the file system data store. The CloudData and LiteDatastore ignore varibles appended this index.  
            ResponseToDataStoreFileName = DataStoreParticipantFileNamePrefix + TargetResponse.ParticipantKey.PadLeft(7, "0"c) + TargetResponse.RecordedDateTime.ToString(DateTimeFormat) + "Pad" + TargetResponse.KeypadID.PadLeft(4, "0"c) + DataStoreSessionResponsesFolderName + TargetResponse.SelectedAnswerOrdinal.ToString("00") + "." + DataStoreFileExtension


        Catch ex As Exception
            HandleException("ResponseToDataStoreFileName()", ex)
        End Try

        Return ResponseToDataStoreFileName
    End Function

    Private Function DataStorePollFolderName(TargetPollID As String) As String
        DataStorePollFolderName = ""
        Try
            ' Builds the poll folder name; for example, 3 gives "Poll3". Poll 0 is the capture
            ' folder that MoveCapturedResponsesToSpecificPoll empties into a numbered poll.
            DataStorePollFolderName = DataStorePollFolderNamePrefix + TargetPollID

        Catch ex As Exception
            HandleException("DataStorePollFolderName()", ex)
        End Try

        Return DataStorePollFolderName
    End Function

    ''' <summary>
    ''' Returns the absolute folder of one poll's responses in the Active polling session:
    ''' {root}/Sub.../App.../Pol/Ses{key}/Rsp/Poll{id}.
    ''' </summary>
    Private Function GetSessionPollFolderAbsolutePath(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionKey As String, TargetPollID As Integer) As String
        GetSessionPollFolderAbsolutePath = ""
        Try

            GetSessionPollFolderAbsolutePath = SessionFolderAbsolutePath(TargetSubscriptionKey, TargetAppID, TargetSessionKey, PollModels.Session.SessionTypeEnumeration.PollingSession) + DataStorePathDelimiter + DataStoreSessionResponsesFolderName + DataStorePathDelimiter + DataStorePollFolderNamePrefix + TargetPollID

        Catch ex As Exception
            HandleException("GetSessionPollFolderAbsolutePath()", ex)
        End Try

        Return GetSessionPollFolderAbsolutePath
    End Function

    ''' <summary>
    ''' Deletes at most one response file. Candidates are files under Rsp and its Poll subfolders
    ''' whose name starts with the padded participant key, with Nothing treated as "0000000". The
    ''' expected name is rebuilt from the response, and the first candidate containing it is
    ''' deleted. Because Contains is used, a conflict copy such as "...Rsp03.xml_1" also matches,
    ''' and whichever match GetFiles lists first is the one removed.
    ''' </summary>
    Public Sub DeleteResponse(targetSubscriptionKey As String, targetAppID As Integer, targetSessionKey As String, targetResponse As PollModels.Response, state As PollModels.Session.SessionState) Implements IRepository.DeleteResponse

        ' In order to accommodate an in place (relocate) of a polling session, we can no longer reference materials 
        ' by absolute address. The folder may have been path to a new location, so we no must search for materials 
        ' rather than reference the absolute path
        Dim targetFolder As String = SessionsDataStoreRootFolderName() + DataStorePathDelimiter + DataStoreSessionFolderName(targetSubscriptionKey, targetAppID, targetSessionKey, PollModels.Session.SessionTypeEnumeration.PollingSession, state) + DataStorePathDelimiter + "Rsp/"
        Dim targetFileNamePattern As String = DataStoreParticipantFileNamePrefix + If(targetResponse.ParticipantKey, "0000000").PadLeft(7, "0"c) + "*"

        Dim targetFilePaths() As String = Directory.GetFiles(targetFolder, targetFileNamePattern, SearchOption.AllDirectories)
        ' ResponseToDataStoreFileName also sets a Nothing ParticipantKey on the response to
        ' "0000000", which matches the search pattern above.
        Dim targetFileName As String = ResponseToDataStoreFileName(targetResponse)

        Dim targetFilePath As String = targetFilePaths.FirstOrDefault(Function(fileName) fileName.Contains(targetFileName))
        If targetFilePath IsNot Nothing Then
            File.Delete(targetFilePath)
        End If

    End Sub

    ''' <summary>
    ''' Removes every response of one participant across all polls of the session, matching
    ''' Participant{key padded to seven digits} followed by anything, recursively under Rsp. A
    ''' missing Rsp folder throws.
    ''' </summary>
    Public Sub DeleteResponses(targetSubscriptionKey As String, targetAppID As Integer, targetSessionKey As String, participantKey As String, state As PollModels.Session.SessionState) Implements IRepository.DeleteResponses

        ' In order to accommodate an in place (relocate) of a polling session, we can no longer reference materials 
        ' by absolute address. The folder may have been path to a new location, so we no must search for materials 
        ' rather than reference the absolute path
        Dim targetFolder As String = SessionsDataStoreRootFolderName() + DataStorePathDelimiter + DataStoreSessionFolderName(targetSubscriptionKey, targetAppID, targetSessionKey, PollModels.Session.SessionTypeEnumeration.PollingSession, state) + DataStorePathDelimiter + "Rsp/"
        Dim targetFileNamePattern As String = DataStoreParticipantFileNamePrefix + participantKey.PadLeft(7, "0"c) + "*"

        Dim targetFilePaths() As String = Directory.GetFiles(targetFolder, targetFileNamePattern, SearchOption.AllDirectories)
        For Each aPath As String In targetFilePaths
            File.Delete(aPath)
        Next

    End Sub

    ' This function serializes the passed response information to the data store
    Public Sub SaveResponse(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionKey As String, TargetPollID As Integer, TargetResponse As PollModels.Response, State As PollModels.Session.SessionState) Implements IRepository.SaveResponse
        Try

            ' Write most recent version to cloud data store local caching file  

            ' Generate target response data folder path 
            Dim TargetFolder As String = String.Empty
            TargetFolder = SessionsDataStoreRootFolderName() + DataStorePathDelimiter
            TargetFolder += DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, PollModels.Session.SessionTypeEnumeration.PollingSession, State) + DataStorePathDelimiter
            TargetFolder += DataStoreSessionResponsesFolderName + "/"
            ' Responses are grouped per poll under Ses{key}/Rsp/Poll{id}, always in a
            ' polling-session folder of the given state.
            TargetFolder += DataStorePollFolderName(TargetPollID)

            ' Create response directory if missing 
            If Not My.Computer.FileSystem.DirectoryExists(TargetFolder) Then
                My.Computer.FileSystem.CreateDirectory(TargetFolder)
            End If

            ' Generate active data store file path
            Dim TargetFilePath As String
            ' SerializeResponseToFile never overwrites: if this name already exists, it appends a
            ' numeric suffix.
            TargetFilePath = TargetFolder + DataStorePathDelimiter + ResponseToDataStoreFileName(TargetResponse)

            ' Write serialized data 
            SerializeResponseToFile(TargetResponse, TargetFilePath)


        Catch ex As Exception
            HandleException("SerializeResponseToLocalDataStore()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads all responses of one poll. Reading also creates the poll folder when it is missing, so
    ''' a new poll returns an empty list and its folder exists afterwards.
    ''' </summary>
    Public Function GetPollResponses(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetPollOrdinal As Integer, State As PollModels.Session.SessionState) As List(Of PollModels.Response) Implements IRepository.GetPollResponses
        GetPollResponses = New List(Of PollModels.Response)

        Try
            Dim NewResponse As PollModels.Response
            Dim TargetFolder As String
            Dim ResponseFiles As IEnumerable(Of String)
            Dim FlattenUri As String
            Dim FlattenUriIndexString As String
            Dim FlattenUriIndex As Integer
            FlattenUriIndexString = String.Empty
            FlattenUri = String.Empty
            FlattenUriIndex = 0
            TargetFolder = String.Empty

            ' Generate target response data folder path 
            TargetFolder = SessionsDataStoreRootFolderName() + DataStorePathDelimiter
            TargetFolder += DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, PollModels.Session.SessionTypeEnumeration.PollingSession, State) + DataStorePathDelimiter
            TargetFolder += DataStoreSessionResponsesFolderName + "/"
            ' The ordinal is used as the poll folder number, the same number SaveResponse receives
            ' as TargetPollID.
            TargetFolder += DataStorePollFolderName(TargetPollOrdinal)

            ' Create response directory if missing 
            If Not My.Computer.FileSystem.DirectoryExists(TargetFolder) Then
                My.Computer.FileSystem.CreateDirectory(TargetFolder)
            End If

            ' Retrieve array of target response files
            Dim ResponseFileColletion As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(TargetFolder)

            ' Sort response files descending to serialize recent at start (first)
            ResponseFiles = From Response As String In ResponseFileColletion Order By Response Descending Select Response

            ' Iterate each response file
            For Each Response As String In ResponseFiles
                ' The files were sorted descending by full path, and names start with the padded
                ' key and then the timestamp, so the results come by participant key descending
                ' and, within one key, newest first. This line strips the folder and one separator
                ' to leave the bare file name that DeserializeResponseFromFile parses.
                Response = Response.Substring(TargetFolder.Length + DataStorePathDelimiter.Length)

                ' Read serialized response data from file
                NewResponse = DeserializeResponseFromFile(Response, TargetFolder)

                ' Copy new response to the end of the array
                GetPollResponses.Add(NewResponse)
            Next

        Catch ex As Exception
            HandleException("GetPollResponsesFromLocalDataStore()", ex)
        End Try

    End Function

    ''' <summary>
    ''' Poll0 holds responses captured before they were assigned to a poll. When it contains at
    ''' least one file directly inside it, the whole folder is moved onto Poll{id}, merging with and
    ''' overwriting same-named files, and True is returned. An empty or missing Poll0 returns False
    ''' and nothing moves. Only the Active polling folder is used.
    ''' </summary>
    Public Function MoveCapturedResponsesToSpecificPoll(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionKey As String, TargetPollID As Integer) As Boolean Implements IRepository.MoveCapturedResponsesToSpecificPoll
        MoveCapturedResponsesToSpecificPoll = False
        Try
            Dim CapturedResponsesFolderPath As String
            Dim SpecificPollResponsesFolderPath As String
            ' Poll number 0 resolves to the capture folder Poll0.
            CapturedResponsesFolderPath = GetSessionPollFolderAbsolutePath(TargetSubscriptionKey, TargetAppID, TargetSessionKey, 0)
            SpecificPollResponsesFolderPath = GetSessionPollFolderAbsolutePath(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetPollID)

            If My.Computer.FileSystem.DirectoryExists(CapturedResponsesFolderPath) Then

                If My.Computer.FileSystem.GetDirectoryInfo(CapturedResponsesFolderPath).GetFiles("*.*").Count > 0 Then

                    ' MOVE the responses the specified poll's sub folder
                    TryMoveDirectory(CapturedResponsesFolderPath, SpecificPollResponsesFolderPath)
                    MoveCapturedResponsesToSpecificPoll = True

                End If

            End If

        Catch ex As Exception
            HandleException("MoveCapturedResponsesToSpecificPoll()", ex)
        End Try
    End Function

    ''' <summary>
    ''' Writes a session with rollback. Any stale backup is deleted, the current file is renamed to
    ''' the backup name, and the new file is written. On failure, the partial file is removed only
    ''' if a backup was made, and the Finally puts the backup back whenever the target is absent.
    ''' After a successful write the backup stays on disk until the next save of the same path
    ''' deletes it.
    ''' </summary>
    Public Sub SerializeSessionToFile(TargetSession As PollModels.Session, TargetFilePath As String)

        Dim Formatter As BinaryFormatter = Nothing
        ' Despite its name, this holds the backup path, {scrubbed target}.backup.
        Dim OriginalFilePath As String = ScrubbedForUseAsPathValue(TargetFilePath) + ".backup"
        Dim ExceptionDetail = String.Empty
        Dim BackupCreated As Boolean = False

        ' Strips * ? < > | and double quotes. The backup path above was built from the same
        ' scrubbed value, so the two stay side by side.
        TargetFilePath = ScrubbedForUseAsPathValue(TargetFilePath)

        Try
            Dim MethodName As String = MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name

            ' Verify session data argument
            If IsNothing(TargetSession) Then
                ' A Nothing session is raised as an error instead of producing a file. Formatter
                ' is still Nothing at this point, so the outer Catch adds the File.Create label to
                ' it.
                Throw New Exception("No session object specified.")
            End If

            ' Remove stray backup file (if available)
            If File.Exists(OriginalFilePath) Then
                Try
                    File.Delete(OriginalFilePath)
                Catch ex As Exception
                    Throw New Exception("[File.Delete()] ", ex)
                End Try
            End If

            ' Rename existing file to backup
            If File.Exists(TargetFilePath) Then
                Try
                    ' Renaming rather than copying leaves the old data untouched if the new write
                    ' fails midway.
                    File.Move(TargetFilePath, OriginalFilePath)
                    BackupCreated = True
                Catch ex As Exception
                    Throw New Exception("[File.Move()] ", ex)
                End Try
            End If

            ' Verify file path exists
            CreateDirectoryPath(TargetFilePath)

            ' Create a new file to store session data 
            Using TargetFile As Stream = File.Create(TargetFilePath)

                ' Create binary formatter 
                Formatter = New BinaryFormatter

                Try
                    ' Serialize session data to file stream
                    Formatter.Serialize(TargetFile, TargetSession)

                Catch ex As Exception
                    ' Each failing call's name goes in brackets, so the outer message shows which
                    ' step failed.
                    Throw New Exception("[BinaryFormatter.Serialize()] ", ex)

                Finally
                    Try
                        ' The Using block also disposes the stream; this explicit Close lets a
                        ' close failure carry its own label.
                        TargetFile.Close()
                    Catch ex As Exception
                        Throw New Exception("[SerializationFileStream.Close()] ", ex)
                    End Try
                End Try
            End Using

        Catch ex As Exception
            ' Deletes the partially written target only when an older version was backed up, so
            ' that the Finally can restore that version. With no backup, whatever was written
            ' stays.
            If BackupCreated AndAlso File.Exists(TargetFilePath) Then File.Delete(TargetFilePath)
            Dim TargetMessage As String = "Problem trying to SerializeSessionToFile(). "
            ' Formatter is set only after File.Create succeeds, so Nothing here means the failure
            ' came earlier: the null check, the backup delete or rename, directory creation, or
            ' File.Create itself.
            If IsNothing(Formatter) Then
                Throw New Exception(TargetMessage + "[File.Create()] ", ex)
            Else
                Throw New Exception(TargetMessage, ex)
            End If

        Finally
            ' Restores the previous file whenever the target is missing. This covers both a failed
            ' write deleted above and a failure between the rename and File.Create.
            If Not File.Exists(TargetFilePath) AndAlso File.Exists(OriginalFilePath) Then
                File.Move(OriginalFilePath, TargetFilePath)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Reads one session file and fills gaps left by older serialized shapes. First, every public
    ''' property that is Nothing is copied from a fresh Session; then session-specific defaults for
    ''' type and colors are applied. A missing file throws, which is what triggers
    ''' DeserializeSessionFromDataStore's padded-key retry.
    ''' </summary>
    Private Function DeserializeSessionFromFile(TargetFileName As String) As PollModels.Session
        DeserializeSessionFromFile = Nothing
        Dim ExceptionDetail As String = String.Empty

        Try
            Dim MethodName As String
            MethodName = MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name

            Dim Formatter As BinaryFormatter
            Formatter = Nothing

            ' Existence is checked on the raw name, while the file is opened by its scrubbed name.
            ' The two differ only when the name contains one of the stripped characters.
            If File.Exists(TargetFileName) Then

                ' Open source file for reading and defer close.
                Using TargetFile As Stream = File.OpenRead(ScrubbedForUseAsPathValue(TargetFileName))

                    ' Create new binary formatter object 
                    Formatter = New BinaryFormatter()

                    Try
                        ' Use binary formatter to create new instance of session(s) object from source file.
                        DeserializeSessionFromFile = CType(Formatter.Deserialize(TargetFile), PollModels.Session)
                        ' Both passes compare against newly constructed Session objects, so that
                        ' class's own initial values are what empty or black fields fall back to.
                        SetEmptyPropertiesToDefaultValues(DeserializeSessionFromFile, New PollModels.Session)
                        SetEmptySessionPropertiesToDefaultValues(DeserializeSessionFromFile, New PollModels.Session)


                    Catch ex As Exception
                        Throw New Exception("[BinaryFormatter.Deserialize()] ", ex)
                    Finally
                        Try
                            TargetFile.Close()
                        Catch ex As Exception
                            Throw New Exception("[SerializationFileStream.Close()] ", ex)
                        End Try

                    End Try
                End Using
            Else
                ' The message includes the path, and every caller wraps it again, so the final
                ' exception chain names each layer.
                Throw New Exception("File does not exist: " + TargetFileName)
            End If

        Catch ex As Exception
            Throw New Exception("Unable to retrieve session. [DeserializeSessionFromFile()] ", ex)
        End Try

        Return DeserializeSessionFromFile
    End Function

    ''' <summary>
    ''' Creates the file fresh, replacing any existing one. Sessions get a backup and responses get
    ''' a conflict suffix, but participants get neither, so saving a participant whose key already
    ''' has a file replaces that file.
    ''' </summary>
    Private Sub SerializeParticipantToFile(TargetParticipant As PollModels.Participant, TargetFilePath As String)

        Try

            ' Create a new file to store participant data 
            Using TargetFile As Stream = File.Create(ScrubbedForUseAsPathValue(TargetFilePath))

                ' Create a new binary formatter object 
                Dim Formatter As BinaryFormatter
                Formatter = New BinaryFormatter

                ' Serialize session data to file 
                Formatter.Serialize(TargetFile, TargetParticipant)

            End Using

        Catch ex As Exception
            ' Failures are wrapped here and again by SaveParticipant through HandleException.
            Throw New Exception("Unable to store session. [SerializeParticipantToFile()] ", ex)
        End Try


    End Sub

    ''' <summary>
    ''' Returns Nothing instead of throwing when the file is missing or cannot be read or cast,
    ''' because the Catch discards every exception. GetParticipants relies on this to skip bad
    ''' files.
    ''' </summary>
    Public Function DeserializeParticipantFromFile(TargetFileName As String) As PollModels.Participant
        DeserializeParticipantFromFile = Nothing
        Try
            If File.Exists(TargetFileName) Then

                ' Open participant file for reading and defer close.
                Using TargetFile As Stream = File.OpenRead(TargetFileName)
                    ' Create new binary formatter object 
                    Dim Formatter As BinaryFormatter
                    Formatter = New BinaryFormatter

                    ' Use binary formatter to create new instance of participant object from source file.
                    DeserializeParticipantFromFile = CType(Formatter.Deserialize(TargetFile), PollModels.Participant)

                    ' Set default weight in case serialized object was saved before weight was added.
                    If Not DeserializeParticipantFromFile.Weight.HasValue Then
                        DeserializeParticipantFromFile.Weight = 1D
                    End If

                End Using
            End If

        Catch ex As Exception
            ' Intentional
        End Try

        Return DeserializeParticipantFromFile
    End Function

    ''' <summary>
    ''' Never overwrites an existing response. While the name exists, a suffix is appended, so
    ''' "X.xml" becomes "X.xml_1". If the name already ends in "_" and one digit, that digit is read
    ''' and incremented, and the new suffix is added after it: "X.xml_1" becomes "X.xml_1_2". The
    ''' Rsp_ offsets count from the start of the name, so suffixed files still parse.
    ''' </summary>
    Private Sub SerializeResponseToFile(TargetResponse As PollModels.Response, TargetFilePath As String)

        Try

            While File.Exists(ScrubbedForUseAsPathValue(TargetFilePath))
                Dim ConflictIndex As Integer = 0
                ' Only a single trailing digit is read. For a name ending in "_12", the
                ' second-to-last character is "1", so the index starts again from 0.
                If TargetFilePath.Substring(TargetFilePath.Length - 2, 1) = "_" Then
                    ConflictIndex = Convert.ToInt32(TargetFilePath.Substring(TargetFilePath.Length - 1))
                End If
                ConflictIndex += 1
                TargetFilePath += "_" + CStr(ConflictIndex)
            End While

            ' Create a new file to store response data 
            Using TargetFile As Stream = File.Create(ScrubbedForUseAsPathValue(TargetFilePath))

                ' Create a new binary formatter object 
                Dim Formatter As BinaryFormatter
                Formatter = New BinaryFormatter

                ' Serialize response data to file 
                Formatter.Serialize(TargetFile, TargetResponse)

            End Using


        Catch ex As Exception
            Throw New Exception("Unable to store session. [SerializeResponseToFile()] ", ex)
        End Try


    End Sub

    ''' <summary>
    ''' Deserializes the stored object, then overwrites key, keypad, answer ordinal and recorded
    ''' time with values parsed from the file name at the Rsp_ offsets, so the name decides those
    ''' four fields. Any read or parse failure is wrapped and thrown, which aborts GetPollResponses.
    ''' </summary>
    Private Function DeserializeResponseFromFile(TargetFileName As String, targetFolderPath As String) As PollModels.Response

        DeserializeResponseFromFile = New PollModels.Response

        Try

            ' Open response file for reading and defer close.
            Using TargetFile = File.OpenRead(targetFolderPath + "\" + TargetFileName)

                ' Create new binary formatter object 
                Dim Formatter As BinaryFormatter
                Formatter = New BinaryFormatter

                ' Use binary formatter to create new instance of participant object from source file.
                DeserializeResponseFromFile = CType(Formatter.Deserialize(TargetFile), PollModels.Response)

            End Using

            ' For example, "Participant0000042On...Pad0007Rsp03.xml" yields key "0000042", keypad
            ' "0007" and answer text "03". The key and keypad keep their zero padding.
            DeserializeResponseFromFile.ParticipantKey = TargetFileName.Substring(Rsp_IndexToParticipantKey, Rsp_LengthOfParticipantKey)
            DeserializeResponseFromFile.KeypadID = TargetFileName.Substring(Rsp_IndexToKeypadID, Rsp_LengthOfKeypadID)
            DeserializeResponseFromFile.SelectedAnswerOrdinal = TargetFileName.Substring(Rsp_IndexToSelectedAnswerOrdinal, Rsp_LengthOfSelectedAnswerOrdinal)
            ' The timestamp starts at 11 + 7 + 2 = 20, skipping "On", and spans the 15 characters
            ' of yyyyMMdd@HHmmss. Invariant culture makes the parse independent of the machine's
            ' locale.
            DeserializeResponseFromFile.RecordedDateTime = Date.ParseExact(TargetFileName.Substring(Rsp_IndexToParticipantKey + Rsp_LengthOfParticipantKey + 2, 15), "yyyyMMdd@HHmmss", CultureInfo.InvariantCulture)

        Catch ex As Exception
            Throw New Exception("DataStoreFileNameToResponse()", ex)
        End Try

        Return DeserializeResponseFromFile
    End Function

    ' This function sets any empty properties of the target object to the respective default values of the new object. TargetNewObject must be the same type as TargetObject
    Private Sub SetEmptyPropertiesToDefaultValues(ByRef TargetObject As Object, TargetNewObject As Object)

        ' Fills nulls by reflection: each public instance property whose current value is Nothing
        ' receives the value of the same property on TargetNewObject. Value-type properties never
        ' read as Nothing, so zeros and enum values are left as they are. Any exception, such as
        ' SetValue on a read-only property that was Nothing, ends the loop early.
        Try
            Dim TargetProperties As Reflection.PropertyInfo()
            Dim TargetPropertyIndex As Integer = 0

            ' Note: as expected this function is not presently setting the default value for enum properties (e.g. enum.font style takes precidence over default silverlight font style) 

            ' Itterate through each of the target object's properties
            TargetProperties = TargetObject.GetType.GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
            For TargetPropertyIndex = 0 To TargetProperties.Length - 1
                Dim TargetProperty As Reflection.PropertyInfo = TargetProperties(TargetPropertyIndex)

                ' Check for empty property values
                If TargetProperty.GetValue(TargetObject, Nothing) Is Nothing Then
                    ' Note: Though the property shall be unused, we must eliminate the array syntax in some way to support generics.
                    Dim NewDefaultValue As Object = TargetProperty.GetValue(TargetNewObject, Nothing)
                    TargetProperty.SetValue(TargetObject, NewDefaultValue, Nothing)
                End If
            Next TargetPropertyIndex

        Catch ex As Exception
            ' Reports the error in a message box instead of rethrowing, so the session still loads
            ' with whatever properties were filled before the error.
            MsgBox("SetEmptyPropertiesToDefulatValues() " + ex.Message)
        End Try

    End Sub

    ' This function sets empty properties of the target session to the respective default values of the new object.
    Private Sub SetEmptySessionPropertiesToDefaultValues(ByRef TargetSession As PollModels.Session, TargetNewSession As PollModels.Session)

        Try

            ' Define the session type for back compatibility 
            If TargetSession.SessionType = PollModels.Session.SessionTypeEnumeration.UNKNOWN Then
                ' Sessions stored with type UNKNOWN are classified from IsTemplateSession, so that
                ' later path building picks Tem or Pol instead of an empty folder name.
                If TargetSession.IsTemplateSession Then
                    TargetSession.SessionType = PollModels.Session.SessionTypeEnumeration.TemplateSession
                Else
                    TargetSession.SessionType = PollModels.Session.SessionTypeEnumeration.PollingSession
                End If
            End If

            ' Define default backgound colors for each poll question
            If TargetSession.AudienceView.DataPoint1ForegroundRed = 0 And TargetSession.AudienceView.DataPoint1ForegroundGreen = 0 And TargetSession.AudienceView.DataPoint1ForegroundBlue = 0 Then
                ' For each of the ten data points, a foreground color of exactly (0,0,0) counts as
                ' unset and is replaced by the fresh session's color. For example, (0,0,0) is
                ' replaced, while (0,0,1) is kept.
                TargetSession.AudienceView.DataPoint1ForegroundRed = TargetNewSession.AudienceView.DataPoint1ForegroundRed
                TargetSession.AudienceView.DataPoint1ForegroundGreen = TargetNewSession.AudienceView.DataPoint1ForegroundGreen
                TargetSession.AudienceView.DataPoint1ForegroundBlue = TargetNewSession.AudienceView.DataPoint1ForegroundBlue
            End If

            If TargetSession.AudienceView.DataPoint2ForegroundRed = 0 And TargetSession.AudienceView.DataPoint2ForegroundGreen = 0 And TargetSession.AudienceView.DataPoint2ForegroundBlue = 0 Then
                TargetSession.AudienceView.DataPoint2ForegroundRed = TargetNewSession.AudienceView.DataPoint2ForegroundRed
                TargetSession.AudienceView.DataPoint2ForegroundGreen = TargetNewSession.AudienceView.DataPoint2ForegroundGreen
                TargetSession.AudienceView.DataPoint2ForegroundBlue = TargetNewSession.AudienceView.DataPoint2ForegroundBlue
            End If

            If TargetSession.AudienceView.DataPoint3ForegroundRed = 0 And TargetSession.AudienceView.DataPoint3ForegroundGreen = 0 And TargetSession.AudienceView.DataPoint3ForegroundBlue = 0 Then
                TargetSession.AudienceView.DataPoint3ForegroundRed = TargetNewSession.AudienceView.DataPoint3ForegroundRed
                TargetSession.AudienceView.DataPoint3ForegroundGreen = TargetNewSession.AudienceView.DataPoint3ForegroundGreen
                TargetSession.AudienceView.DataPoint3ForegroundBlue = TargetNewSession.AudienceView.DataPoint3ForegroundBlue
            End If

            If TargetSession.AudienceView.DataPoint4ForegroundRed = 0 And TargetSession.AudienceView.DataPoint4ForegroundGreen = 0 And TargetSession.AudienceView.DataPoint4ForegroundBlue = 0 Then
                TargetSession.AudienceView.DataPoint4ForegroundRed = TargetNewSession.AudienceView.DataPoint4ForegroundRed
                TargetSession.AudienceView.DataPoint4ForegroundGreen = TargetNewSession.AudienceView.DataPoint4ForegroundGreen
                TargetSession.AudienceView.DataPoint4ForegroundBlue = TargetNewSession.AudienceView.DataPoint4ForegroundBlue
            End If

            If TargetSession.AudienceView.DataPoint5ForegroundRed = 0 And TargetSession.AudienceView.DataPoint5ForegroundGreen = 0 And TargetSession.AudienceView.DataPoint5ForegroundBlue = 0 Then
                TargetSession.AudienceView.DataPoint5ForegroundRed = TargetNewSession.AudienceView.DataPoint5ForegroundRed
                TargetSession.AudienceView.DataPoint5ForegroundGreen = TargetNewSession.AudienceView.DataPoint5ForegroundGreen
                TargetSession.AudienceView.DataPoint5ForegroundBlue = TargetNewSession.AudienceView.DataPoint5ForegroundBlue
            End If

            If TargetSession.AudienceView.DataPoint6ForegroundRed = 0 And TargetSession.AudienceView.DataPoint6ForegroundGreen = 0 And TargetSession.AudienceView.DataPoint6ForegroundBlue = 0 Then
                TargetSession.AudienceView.DataPoint6ForegroundRed = TargetNewSession.AudienceView.DataPoint6ForegroundRed
                TargetSession.AudienceView.DataPoint6ForegroundGreen = TargetNewSession.AudienceView.DataPoint6ForegroundGreen
                TargetSession.AudienceView.DataPoint6ForegroundBlue = TargetNewSession.AudienceView.DataPoint6ForegroundBlue
            End If

            If TargetSession.AudienceView.DataPoint7ForegroundRed = 0 And TargetSession.AudienceView.DataPoint7ForegroundGreen = 0 And TargetSession.AudienceView.DataPoint7ForegroundBlue = 0 Then
                TargetSession.AudienceView.DataPoint7ForegroundRed = TargetNewSession.AudienceView.DataPoint7ForegroundRed
                TargetSession.AudienceView.DataPoint7ForegroundGreen = TargetNewSession.AudienceView.DataPoint7ForegroundGreen
                TargetSession.AudienceView.DataPoint7ForegroundBlue = TargetNewSession.AudienceView.DataPoint7ForegroundBlue
            End If

            If TargetSession.AudienceView.DataPoint8ForegroundRed = 0 And TargetSession.AudienceView.DataPoint8ForegroundGreen = 0 And TargetSession.AudienceView.DataPoint8ForegroundBlue = 0 Then
                TargetSession.AudienceView.DataPoint8ForegroundRed = TargetNewSession.AudienceView.DataPoint8ForegroundRed
                TargetSession.AudienceView.DataPoint8ForegroundGreen = TargetNewSession.AudienceView.DataPoint8ForegroundGreen
                TargetSession.AudienceView.DataPoint8ForegroundBlue = TargetNewSession.AudienceView.DataPoint8ForegroundBlue
            End If

            If TargetSession.AudienceView.DataPoint9ForegroundRed = 0 And TargetSession.AudienceView.DataPoint9ForegroundGreen = 0 And TargetSession.AudienceView.DataPoint9ForegroundBlue = 0 Then
                TargetSession.AudienceView.DataPoint9ForegroundRed = TargetNewSession.AudienceView.DataPoint9ForegroundRed
                TargetSession.AudienceView.DataPoint9ForegroundGreen = TargetNewSession.AudienceView.DataPoint9ForegroundGreen
                TargetSession.AudienceView.DataPoint9ForegroundBlue = TargetNewSession.AudienceView.DataPoint9ForegroundBlue
            End If

            If TargetSession.AudienceView.DataPoint10ForegroundRed = 0 And TargetSession.AudienceView.DataPoint10ForegroundGreen = 0 And TargetSession.AudienceView.DataPoint10ForegroundBlue = 0 Then
                TargetSession.AudienceView.DataPoint10ForegroundRed = TargetNewSession.AudienceView.DataPoint10ForegroundRed
                TargetSession.AudienceView.DataPoint10ForegroundGreen = TargetNewSession.AudienceView.DataPoint10ForegroundGreen
                TargetSession.AudienceView.DataPoint10ForegroundBlue = TargetNewSession.AudienceView.DataPoint10ForegroundBlue
            End If

        Catch ex As Exception
            ' Errors are shown rather than rethrown, so the session is returned with whatever
            ' fixes were applied before the failure.
            MsgBox("SetEmptySessionPropertiesToDefaultValues() " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Always throws, wrapping the original exception under a label naming the operation. Every
    ''' Catch that calls this therefore ends in an exception rather than returning its placeholder
    ''' value.
    ''' </summary>
    Friend Sub HandleException(Message As String, TargetException As Exception)
        Throw New Exception(Message, TargetException)
    End Sub

    ''' <summary>
    ''' Creates the parent folder of a file path, with any missing ancestors; a path with no parent
    ''' directory is skipped.
    ''' </summary>
    Private Sub CreateDirectoryPath(path As String)
        Dim TargetFileInfo As New FileInfo(path)
        Dim TargetDirectory As DirectoryInfo

        TargetDirectory = TargetFileInfo.Directory
        If Not TargetDirectory Is Nothing Then
            TargetDirectory.Create()
        End If


    End Sub

    ''' <summary>
    ''' Returns the text with * ? &lt; &gt; | and double quotes removed, so "Ses*42?" becomes
    ''' "Ses42". Slashes, backslashes and colons are kept, so full paths survive. A Nothing argument
    ''' throws when Length is read.
    ''' </summary>
    Friend Function ScrubbedForUseAsPathValue(TargetValue As String) As String

        Dim TargetCharacter As String = String.Empty
        Dim TargetIndex As Integer = 0
        ScrubbedForUseAsPathValue = ""
        TargetCharacter = Nothing
        ' Mid is 1-based, hence the loop runs from 1 to Length.
        For TargetIndex = 1 To TargetValue.Length

            TargetCharacter = Mid(TargetValue, TargetIndex, 1)

            If TargetCharacter <> "*" _
                AndAlso TargetCharacter <> "?" _
                AndAlso TargetCharacter <> "<" _
                AndAlso TargetCharacter <> ">" _
                AndAlso TargetCharacter <> "|" _
                AndAlso TargetCharacter <> ChrW(34) Then
                ScrubbedForUseAsPathValue += TargetCharacter
            End If

        Next TargetIndex

    End Function

    ''' <summary>
    ''' Turns backslashes into "/" so that folder listings can be split on DataStorePathDelimiter;
    ''' for example, "a\b\Ses42" becomes "a/b/Ses42".
    ''' </summary>
    Private Function NormalizeFolderDelimiters(TargetPathValue As String) As String
        NormalizeFolderDelimiters = String.Empty

        Try
            Dim BackSlash As String = "\"
            NormalizeFolderDelimiters = TargetPathValue.Replace(BackSlash, DataStorePathDelimiter)

        Catch ex As Exception
            Throw New Exception("Problem encountered normailzing path's delimiter: " + TargetPathValue, ex)
        End Try

    End Function

    ''' <summary>
    ''' Moves a folder with overwrite, merging into any existing destination. An IOException whose
    ''' message contains the quoted phrase falls back to copying and then deleting; any other
    ''' IOException is rethrown, and other exception types pass through. The match is on message
    ''' text, so it depends on the exact wording the framework produces.
    ''' </summary>
    Private Sub TryMoveDirectory(SourceFolder As String, DestinationFolder As String)

        Try
            My.Computer.FileSystem.MoveDirectory(SourceFolder, DestinationFolder, True)

        Catch ex As IO.IOException
            If ex.Message.IndexOf("Could not complete operation on some files and directories", System.StringComparison.OrdinalIgnoreCase) >= 0 Then
                ' This error state is the root cause that led to the copy directory effort
                ' Still don't know root cause, but also substantitate that copy was effective
                CopyAndDeleteDirectory(SourceFolder, DestinationFolder)
            Else
                Throw ex
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Copies with overwrite, then deletes the source. If the recursive delete fails with an
    ''' IOException, each subfolder is deleted first and the root delete is tried once more; a
    ''' second failure propagates.
    ''' </summary>
    Private Sub CopyAndDeleteDirectory(SourceFolder As String, DestinationFolder As String)

        My.Computer.FileSystem.CopyDirectory(SourceFolder, DestinationFolder, True)

        Try
            ' Old root cause was never determined, but this cleanup solved the problem!
            System.IO.Directory.Delete(SourceFolder, True)
        Catch ex As IO.IOException
            ' Clearing subfolders one at a time before the second recursive delete of the root.
            For Each TargetFolder In System.IO.Directory.GetDirectories(SourceFolder)
                System.IO.Directory.Delete(TargetFolder, True)
            Next
            System.IO.Directory.Delete(SourceFolder, True)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the file's bytes as Base64, or an empty string when the file does not exist.
    ''' </summary>
    Private Function GetImageBase64String(imagePath As String) As String
        GetImageBase64String = String.Empty
        If System.IO.File.Exists(imagePath) Then
            Dim imageBytes As Byte() = System.IO.File.ReadAllBytes(imagePath)
            If imageBytes IsNot Nothing Then
                GetImageBase64String = Convert.ToBase64String(imageBytes)
            End If
        End If
    End Function

    ''' <summary>
    ''' Throws NotSupportedException on every call. Here, responses are stored one file at a time
    ''' through SaveResponse.
    ''' </summary>
    Public Sub SaveResponses(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionKey As String, TargetPollID As Integer, TargetResponses As IEnumerable(Of PollModels.Response), State As PollModels.Session.SessionState) Implements IRepository.SaveResponses
        Throw New NotSupportedException()
    End Sub

    ''' <summary>
    ''' Throws NotSupportedException on every call. Here, participants are written one file at a
    ''' time through SaveParticipant.
    ''' </summary>
    Public Sub SaveParticipants(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionKey As String, CurrentParticipants As IEnumerable(Of PollModels.Participant), TargetParticipants As IEnumerable(Of PollModels.Participant)) Implements IRepository.SaveParticipants
        Throw New NotSupportedException()
    End Sub

    ''' <summary>
    ''' Throws NotSupportedException on every call. The only session rename here is by key, through
    ''' RenameSession.
    ''' </summary>
    Public Sub ChangeSessionName(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionType As PollModels.Session.SessionTypeEnumeration, SourceSessionKey As String, SessionName As String) Implements IRepository.ChangeSessionName
        Throw New NotSupportedException()
    End Sub

    ''' <summary>
    ''' Throws NotSupportedException on every call; nothing in this repository writes polled
    ''' question results.
    ''' </summary>
    Public Sub UpdatePolledQuestionResult(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionType As PollModels.Session.SessionTypeEnumeration, SourceSessionKey As String, TargetSlideOrdinal As Integer, ResultText As String) Implements IRepository.UpdatePolledQuestionResult
        Throw New NotSupportedException()
    End Sub
End Class
