' Keeps sessions in a repository held in _Repo and, when DataStoreLocation is Cloud, mirrors each
' saved session to cloud storage with its header flattened into name/value metadata. A save always
' goes to the local repository first and only then uploads. A load in Cloud mode first downloads
' the session file into the local tree and then reads it locally. Soft delete and restore move
' sessions between the PendingDelete and Deleted states. Header listing walks the session folders
' on disk and moves sessions whose files are absent to the Missing state. Most methods pass
' exceptions to HandleException with a label, while the two metadata converters wrap and rethrow
' them.
Imports PollModels
Imports OutcomesModels
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports CloudVoteAPIClientLibrary

Partial Public Class SessionsDataStore
    Inherits GenericDataStore

#Region "Participants"
    ''' <summary>
    ''' Builds the participant file name as DataStoreParticipantFileNamePrefix, then the key, then a
    ''' dot, then DataStoreFileExtension. A key of "123" gives the prefix followed by "123." and the
    ''' extension. If anything throws, the empty starting value is returned once HandleException
    ''' comes back.
    ''' </summary>
    Private Function ParticipantKeyToDataStoreFileName(TargetParticipantKey As String) As String
        Dim RetVal As String = ""
        Try
            RetVal = DataStoreParticipantFileNamePrefix & TargetParticipantKey & "." & DataStoreFileExtension
        Catch ex As Exception
            HandleException("ParticipantKeyToDataStoreFileName()", ex)
        End Try
        Return RetVal
    End Function

#End Region

#Region "Sessions"

    ''' <summary>
    ''' SerializeSessionToLocalDataStore catches its own exceptions, so the cloud branch still runs
    ''' after a failed local save. The local save uses the given State, while the cloud copy is
    ''' always written for Active.
    ''' </summary>
    Public Sub SerializeSessionToDataStore(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSession As Session, Optional State As Session.SessionState = Session.SessionState.Active)
        Try
            SerializeSessionToLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSession, State)
            If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
                ' The cloud copy always goes to the Active-state folder, whatever State was used
                ' for the local save. The metadata comes from the session's own header. The file
                ' it uploads is the session file that the file-system repository writes there.
                Call New FileSystemRepository().SaveSession(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSession, TargetSession.LastModifiedDate, Session.SessionState.Active)
                ' The file name comes from SessionKeyToDataStoreFileName and the folder from
                ' DataStoreSessionFolderName for the Active state. The metadata is built by
                ' SessionHeaderToMetaData, which rethrows on failure, so a bad header ends up in
                ' this method's Catch and nothing is uploaded.
                UploadFileToCloudDataStore(SessionKeyToDataStoreFileName(TargetSessionKey), DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSession.SessionType, Session.SessionState.Active), SessionHeaderToMetaData(TargetSession.ToSessionHeader))
            End If
        Catch ex As Exception
            HandleException("SerializeSessionToDataStore()", ex)
        End Try
    End Sub
    ''' <summary>
    ''' In Cloud mode the file is downloaded into the Active folder under LocalPathRelativeToRoot,
    ''' whatever State is asked for. A failed download is only handled, and the read below still
    ''' runs against whatever local copy already exists.
    ''' </summary>
    Public Function DeserializeSessionFromDataStore(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As Session.SessionTypeEnumeration, Optional State As Session.SessionState = Session.SessionState.Active) As Session
        If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
            Try
                DownloadFileFromCloudDataStore(SessionKeyToDataStoreFileName(TargetSessionKey), LocalPathRelativeToRoot & "\" & DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Active))
            Catch ex As Exception
                HandleException("DeserializeSessionFromDataStore()-->DownloadFileFromCloudDataStore(" & SessionKeyToDataStoreFileName(TargetSessionKey) & ")", ex)
            End Try
        End If
        Dim RetVal As Session
        Try
            Try
                ' DeserializeSessionFromLocalDataStore handles the repository's own exceptions, so
                ' the retry below runs only when an exception leaves that call.
                RetVal = DeserializeSessionFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, State)
            Catch ex As Exception
                ' Pads the key on the left with zeros to six characters, for example "12345"
                ' becomes "012345". The key "0" is not retried, and a key already six or more
                ' characters long is retried unchanged. The padding changes only the local
                ' parameter, not the caller's key. RetVal stays Nothing if both reads fail.
                If TargetSessionKey.Equals("0") = False Then
                    'This is a one-time fix for the leading 0 in 0nnnnn
                    TargetSessionKey = TargetSessionKey.PadLeft(6, "0"c)
                    RetVal = DeserializeSessionFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, State)
                End If
            End Try
        Catch ex As Exception
            HandleException("DeserializeSessionFromDataStore()-->DeserializeSessionFromLocalDataStore()", ex)
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' Renames through the repository only, with no cloud upload in either DataStoreLocation mode.
    ''' </summary>
    Public Sub ChangeSessionNameInDataStore(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionType As Session.SessionTypeEnumeration, SourceSessionKey As String, SessionName As String, Optional State As Session.SessionState = Session.SessionState.Active)
        Try
            _Repo.ChangeSessionName(TargetSubscriptionKey, TargetAppID, TargetSessionType, SourceSessionKey, SessionName)
        Catch ex As Exception
            HandleException("RenameSessionNameInDataStore()", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Stores ResultText for the slide at TargetSlideOrdinal through the repository only. Like the
    ''' rename, it does not touch the cloud copy.
    ''' </summary>
    Public Sub UpdatePolledQuestionResultInDataStore(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionType As Session.SessionTypeEnumeration, SourceSessionKey As String, TargetSlideOrdinal As Integer, ResultText As String, Optional State As Session.SessionState = Session.SessionState.Active)
        Try
            _Repo.UpdatePolledQuestionResult(TargetSubscriptionKey, TargetAppID, TargetSessionType, SourceSessionKey, TargetSlideOrdinal, ResultText)
        Catch ex As Exception
            HandleException("RenameSessionNameInDataStore()", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Every local save passes DateTime.Now as the modified time, so the stamp given to the
    ''' repository is the moment of saving, not the session's own LastModifiedDate. State selects
    ''' which state the repository writes the session under.
    ''' </summary>
    Private Sub SerializeSessionToLocalDataStore(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSession As Session, State As Session.SessionState)
        Try
            _Repo.SaveSession(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSession, DateTime.Now, State)
        Catch ex As Exception
            HandleException("SerializeSessionToLocalDataStore(1)", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Tries the states in a fixed order (Active, PendingDelete, Deleted, Missing) and returns the
    ''' first match. Returns Nothing when no state holds the key. It reads the local repository only
    ''' and never downloads from the cloud.
    ''' </summary>
    Public Function FindSessionFromLocalDataStore(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As Session.SessionTypeEnumeration) As Session
        Dim RetVal As Session = Nothing
        ' Each branch reads the session in the same state whose availability check passed. If that
        ' read fails, Nothing is returned and the later states are not tried.
        If _Repo.IsSessionAvailable(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Active) Then
            RetVal = DeserializeSessionFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Active)
        ElseIf _Repo.IsSessionAvailable(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.PendingDelete) Then
            RetVal = DeserializeSessionFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.PendingDelete)
        ElseIf _Repo.IsSessionAvailable(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Deleted) Then
            RetVal = DeserializeSessionFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Deleted)
        ElseIf _Repo.IsSessionAvailable(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Missing) Then
            RetVal = DeserializeSessionFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Missing)
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Only Active-state sessions count here. A session that is PendingDelete, Deleted or Missing
    ''' returns False.
    ''' </summary>
    Public Function IsSessionAvailable(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As Session.SessionTypeEnumeration)
        ' Asks the repository about the Active state only, with no cloud download first.
        Return _Repo.IsSessionAvailable(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Active)
    End Function
    ''' <summary>
    ''' Returns the repository's session for the given state. If GetSession throws, the exception
    ''' goes to HandleException and, when that returns, Nothing is returned, so callers must be
    ''' ready for Nothing.
    ''' </summary>
    Private Function DeserializeSessionFromLocalDataStore(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As Session.SessionTypeEnumeration, Optional State As Session.SessionState = Session.SessionState.Active) As Session
        Dim RetVal As Session = Nothing
        Try
            RetVal = _Repo.GetSession(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, State)
        Catch ex As Exception
            HandleException("DeserializeSessionFromLocalDataStore()", ex)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Takes a file path and creates its parent directory, including any missing ancestors, via
    ''' DirectoryInfo.Create. Nothing is created when the path has no parent directory, such as a
    ''' drive root.
    ''' </summary>
    Private Sub CreateDirectoryPath(path As String)
        Dim FileInfo As New FileInfo(path)
        If FileInfo.Directory IsNot Nothing Then
            FileInfo.Directory.Create()
        End If
    End Sub

#Region "Meta Data"
    ''' <summary>
    ''' Writes 18 entries, one per header field. The key strings must match the Case labels in
    ''' SessionHeaderFromMetaData exactly, or a renamed field is silently skipped when read back.
    ''' Any failure is wrapped and rethrown rather than handled.
    ''' </summary>
    Private Function SessionHeaderToMetaData(TargetSessionHeader As SessionHeader) As NameValueCollection
        Dim RetVal As New NameValueCollection
        Try
            RetVal.Add("SessionKey", ToMetaDataValue(TargetSessionHeader.SessionKey))
            RetVal.Add("SessionType", ToMetaDataValue(TargetSessionHeader.SessionType))
            RetVal.Add("LastModifiedDate", ToMetaDataValue(TargetSessionHeader.LastModifiedDate))
            RetVal.Add("IsTemplateSession", ToMetaDataValue(TargetSessionHeader.IsTemplateSession))
            RetVal.Add("IsRemoteControlEnabled", ToMetaDataValue(TargetSessionHeader.IsRemoteControlEnabled))
            RetVal.Add("SessionName", ToMetaDataValue(TargetSessionHeader.SessionName))
            RetVal.Add("MetadataKeyValuePairs", ToMetaDataValue(TargetSessionHeader.MetadataKeyValuePairs))
            RetVal.Add("PollingState", ToMetaDataValue(TargetSessionHeader.PollingState))
            RetVal.Add("SlideShowState", ToMetaDataValue(TargetSessionHeader.SlideShowState))
            RetVal.Add("WebParticipantCount", ToMetaDataValue(TargetSessionHeader.WebParticipantCount))
            RetVal.Add("SlideCount", ToMetaDataValue(TargetSessionHeader.SlideCount))
            RetVal.Add("ActivePollSlideOrdinal", ToMetaDataValue(TargetSessionHeader.ActivePollSlideOrdinal))
            RetVal.Add("ActivePollSlideAnswerCount", ToMetaDataValue(TargetSessionHeader.ActivePollSlideAnswerCount))
            RetVal.Add("PollCount", ToMetaDataValue(TargetSessionHeader.PollCount))
            RetVal.Add("MostRecentPollResponseCountPerAnswer", ToMetaDataValue(TargetSessionHeader.MostRecentPollResponseCountPerAnswer))
            ' The three views are flattened with ToCSVString and read back with FromCSVString. A
            ' view that is Nothing throws here and ends in the wrapping Catch.
            RetVal.Add("AudienceViewCSVString", ToMetaDataValue(TargetSessionHeader.AudienceView.ToCSVString))
            RetVal.Add("PresenterViewCSVString", ToMetaDataValue(TargetSessionHeader.PresenterView.ToCSVString))
            RetVal.Add("ParticipantViewCSVString", ToMetaDataValue(TargetSessionHeader.ParticipantView.ToCSVString))
        Catch ex As Exception
            Throw New Exception("Problem creating meta data. [SessionHeaderToMetaData()] ", ex)
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' Only keys present in the collection are applied. Absent keys keep the new SessionHeader's
    ''' starting values, and unknown keys are ignored. A value equal to MetaDataWhenValueIsNothing
    ''' is read as an empty string.
    ''' </summary>
    Private Function SessionHeaderFromMetaData(TargetNameValueCollection As NameValueCollection) As SessionHeader
        Dim RetVal As New SessionHeader
        Try
            For Each FieldName As String In TargetNameValueCollection.AllKeys
                Dim StrVal As String
                If TargetNameValueCollection(FieldName) = MetaDataWhenValueIsNothing Then
                    StrVal = ""
                Else
                    StrVal = TargetNameValueCollection(FieldName)
                End If
                Select Case FieldName
                    Case "SessionKey"
                        RetVal.SessionKey = StrVal
                    Case "SessionName"
                        RetVal.SessionName = StrVal
                    Case "LastModifiedDate"
                        ' Plain fields are assigned the string as is. Any conversion to the
                        ' property's type happens implicitly, and a value that cannot convert
                        ' throws and is wrapped by the Catch at the end.
                        RetVal.LastModifiedDate = StrVal
                    Case "MetadataKeyValuePairs"
                        RetVal.MetadataKeyValuePairs = StrVal
                    ' An enum's ToString may give any of the names that share its value, so other
                    ' names are parsed. An unrecognised value keeps the SessionHeader's starting
                    ' type, whereas PollingState and SlideShowState fall back to Unknown.
                    Case "SessionType"
                        'lock type appropriately 
                        Select Case StrVal
                            ' The short names map to the longer members, for example "Polling"
                            ' gives PollingSession. A full name such as "PollingSession" goes to
                            ' Case Else, where Enum.IsDefined matches it and Enum.Parse returns
                            ' it. The match is case-sensitive, so "pollingsession" keeps the
                            ' starting type.
                            Case "Unknown"
                                RetVal.SessionType = Session.SessionTypeEnumeration.Unknown
                            Case "Master"
                                RetVal.SessionType = Session.SessionTypeEnumeration.MasterSession
                            Case "Template"
                                RetVal.SessionType = Session.SessionTypeEnumeration.TemplateSession
                            Case "Polling"
                                RetVal.SessionType = Session.SessionTypeEnumeration.PollingSession
                            Case Else
                                If [Enum].IsDefined(GetType(Session.SessionTypeEnumeration), StrVal) Then RetVal.SessionType = [Enum].Parse(GetType(Session.SessionTypeEnumeration), StrVal)
                        End Select
                    Case "IsTemplateSession"
                        'lock type appropriately 
                        Select Case StrVal
                            ' Only the exact text "True" gives True. "true", "1", an empty string
                            ' and anything else give False.
                            Case "True"
                                RetVal.IsTemplateSession = True
                            Case Else
                                RetVal.IsTemplateSession = False
                        End Select
                    Case "IsRemoteControlEnabled"
                        'lock type appropriately 
                        Select Case StrVal
                            Case "True"
                                RetVal.IsRemoteControlEnabled = True
                            Case Else
                                RetVal.IsRemoteControlEnabled = False
                        End Select
                    Case "PollingState"
                        Select Case StrVal
                            ' "Open" and "Closed" are matched directly. Any other defined member
                            ' name is parsed, and an empty or unknown value becomes Unknown.
                            Case "Open"
                                RetVal.PollingState = Session.PollingStateEnumeration.Open
                            Case "Closed"
                                RetVal.PollingState = Session.PollingStateEnumeration.Closed
                            Case Else
                                RetVal.PollingState = If([Enum].IsDefined(GetType(Session.PollingStateEnumeration), StrVal), [Enum].Parse(GetType(Session.PollingStateEnumeration), StrVal), Session.PollingStateEnumeration.Unknown)
                        End Select
                    Case "SlideShowState"
                        Select Case StrVal
                            ' The three listed names are matched directly. Other defined names are
                            ' parsed, and anything else becomes Unknown.
                            Case "PollOpen"
                                RetVal.SlideShowState = Session.SlideShowStateEnumeration.PollOpen
                            Case "PollClosed"
                                RetVal.SlideShowState = Session.SlideShowStateEnumeration.PollClosed
                            Case "ResultsClosed"
                                RetVal.SlideShowState = Session.SlideShowStateEnumeration.ResultsClosed
                            Case Else
                                RetVal.SlideShowState = If([Enum].IsDefined(GetType(Session.SlideShowStateEnumeration), StrVal), [Enum].Parse(GetType(Session.SlideShowStateEnumeration), StrVal), Session.SlideShowStateEnumeration.Unknown)
                        End Select
                    Case "ActivePollSlideAnswerCount"
                        RetVal.ActivePollSlideAnswerCount = StrVal
                    Case "MostRecentPollResponseCountPerAnswer"
                        RetVal.MostRecentPollResponseCountPerAnswer = StrVal
                    Case "SlideCount"
                        RetVal.SlideCount = StrVal
                    Case "ActivePollSlideOrdinal"
                        RetVal.ActivePollSlideOrdinal = StrVal
                    Case "PollCount"
                        RetVal.PollCount = StrVal
                    Case "WebParticipantCount"
                        RetVal.WebParticipantCount = StrVal
                    Case "AudienceViewCSVString"
                        ' The views are filled in place on the new header's existing view objects
                        ' rather than replaced.
                        RetVal.AudienceView.FromCSVString(StrVal)
                    Case "PresenterViewCSVString"
                        RetVal.PresenterView.FromCSVString(StrVal)
                    Case "ParticipantViewCSVString"
                        RetVal.ParticipantView.FromCSVString(StrVal)
                End Select
            Next
        Catch ex As Exception
            ' Any conversion or parse failure is wrapped with this method's name so the caller
            ' sees where header rebuilding failed.
            Throw New Exception("Problem creating session header. [SessionHeaderFromMetaData()] ", ex)
        End Try
        Return RetVal
    End Function

#End Region

    Public Sub RestoreSoftDeletedSesssion(subscriptionKey As String, webAppID As String, targetSessionKey As String, targetSessionType As Session.SessionTypeEnumeration)
        Try
            If DataStoreLocation = DataStoreLocationEnumeration.Local Then
                ' Only Local mode changes anything. The state moves from Deleted back to
                ' PendingDelete (the archived list the home window deletes from) first, so
                ' MarkSessionAsModified finds the session under PendingDelete. Restoring does not
                ' return the session to Active.
                UpdateSessionState(subscriptionKey, webAppID, targetSessionKey, targetSessionType, Session.SessionState.Deleted, Session.SessionState.PendingDelete)
                MarkSessionAsModified(subscriptionKey, webAppID, targetSessionKey, targetSessionType, Session.SessionState.PendingDelete)
            End If
        Catch ex As Exception
            HandleException("RestoreSoftDeletedSesssion()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The stamp runs before the state change because MarkSessionAsModified reads the session under
    ''' PendingDelete. Once it is moved to Deleted, it would no longer be found there. Cloud mode
    ''' does nothing.
    ''' </summary>
    Public Sub SoftDeleteSession(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As Session.SessionTypeEnumeration)
        Try
            If DataStoreLocation = DataStoreLocationEnumeration.Local Then
                MarkSessionAsModified(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.PendingDelete)
                UpdateSessionState(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.PendingDelete, Session.SessionState.Deleted)
            End If
        Catch ex As Exception
            HandleException("SoftDeleteSession()", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Reads the session in State, sets LastModifiedDate to Now and saves it back under the same
    ''' State. If the read returns Nothing, the assignment throws a NullReferenceException, which is
    ''' handled here, and nothing is saved.
    ''' </summary>
    Private Sub MarkSessionAsModified(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As Session.SessionTypeEnumeration, Optional State As Session.SessionState = Session.SessionState.Active)
        Try
            Dim DeletedSession As Session
            DeletedSession = DeserializeSessionFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, State)
            DeletedSession.LastModifiedDate = Now
            SerializeSessionToLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, DeletedSession, State)
        Catch ex As Exception
            HandleException("MarkSessionAsModified()", ex)
        End Try
    End Sub

#End Region
#Region "Session Headers"
    ''' <summary>
    ''' Starts from an empty SessionHeader, so a failure in either branch returns that empty header
    ''' once HandleException comes back.
    ''' </summary>
    Public Function GetSessionHeaderFromDataStore(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As Session.SessionTypeEnumeration) As SessionHeader
        Dim RetVal As New SessionHeader
        Try
            If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
                RetVal = GetSessionHeaderFromCloudDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType)
            Else
                RetVal = GetSessionHeaderFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType)
            End If

        Catch ex As Exception
            HandleException("GetSessionHeaderFromDataStore()", ex)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' TargetSessionState is passed only in Local mode. The cloud listing call receives no state.
    ''' </summary>
    Public Function GetSessionHeadersFromDataStore(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionType As Session.SessionTypeEnumeration, Optional TargetSessionState As Session.SessionState = Session.SessionState.Active) As BindingList(Of SessionHeader)
        Dim RetVal As New BindingList(Of SessionHeader)
        Try
            If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
                RetVal = GetSessionHeadersFromCloudDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionType)
            Else
                RetVal = GetSessionHeadersFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionType, TargetSessionState)
            End If

        Catch ex As Exception
            HandleException("GetSessionHeadersFromDataStore()", ex)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Lists headers by walking the session folders on disk for one subscription, app, type and
    ''' state. Each folder is matched to the repository's sessions for that state. A session is
    ''' listed only when it has a folder, so repository entries with no folder are not returned. A
    ''' folder with no repository entry, or whose session fails the file checks, is moved to Missing
    ''' instead of being listed. An absent state folder gives an empty list.
    ''' </summary>
    Private Function GetSessionHeadersFromLocalDataStore(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionType As Session.SessionTypeEnumeration, Optional State As Session.SessionState = Session.SessionState.Active) As BindingList(Of SessionHeader)
        Dim RetVal As New BindingList(Of SessionHeader)
        Try
            Dim subscriptionSessionObjects As List(Of Session) = _Repo.GetSessions(TargetSubscriptionKey, TargetAppID, TargetSessionType, State)
            Dim RootSessionFolderName As String = String.Empty
            Dim critSessionKey As String = String.Empty
            ' The path is the sessions root, then the subscription prefix and key, then the app
            ' prefix and ID, each followed by DataStorePathDelimiter, and finally the folder name
            ' for this type and state.
            RootSessionFolderName = SessionsDataStoreRootFolderName() & DataStorePathDelimiter & DataStoreSubscriptionFolderNamePrefix & TargetSubscriptionKey & DataStorePathDelimiter & DataStoreAppFolderNamePrefix & TargetAppID & DataStorePathDelimiter
            RootSessionFolderName &= GetSessionFolderName(TargetSessionType, State)
            If My.Computer.FileSystem.DirectoryExists(RootSessionFolderName) Then
                For Each SessionFolder As String In My.Computer.FileSystem.GetDirectories(RootSessionFolderName)
                    ' Normalising the separators lets the LastIndexOf below find the final
                    ' separator, whichever separator GetDirectories returned.
                    SessionFolder = NormalizeFolderDelimiters(SessionFolder)
                    ' The key is the text after the last separator with
                    ' DataStoreSessionFolderNamePrefix skipped. A folder ending in the prefix
                    ' followed by "012345" gives "012345".
                    critSessionKey = SessionFolder.Substring(SessionFolder.LastIndexOf(DataStorePathDelimiter) + 1 + Len(DataStoreSessionFolderNamePrefix))
                    Dim isMissingSessionFiles As Boolean = False
                    ' Keys are compared exactly, so a folder "12345" does not match a session
                    ' keyed "012345". If keys repeat, the first session wins.
                    Dim targetSession = subscriptionSessionObjects.FirstOrDefault(Function(ses) ses.SessionKey = critSessionKey)
                    If targetSession Is Nothing Then
                        isMissingSessionFiles = True
                        'here we use the folder to check if the metatadata file is missing
                        'If the session file key in the folder is present in the repository json file
                        'then we need to check if the metatdata file exists and if not we fix
                        'this way no need to open each session file
                        'we could have a file that does not exist at all, in that case not in this repo
                        'so it would not be found by the FirstOrDefault above and we would fix then too
                    Else
                        'better to insure string value for session type is correct before calling this
                        If TargetSessionType = Session.SessionTypeEnumeration.MasterSession Then
                            'do nothing
                        Else
                            ' A session of any type other than MasterSession with no slides counts as
                            ' missing. The file checks below run only for TemplateSession sessions, so
                            ' PollingSession sessions with at least one slide are listed without touching
                            ' the disk.
                            If targetSession.Slides.Count < 1 Then
                                isMissingSessionFiles = True
                            ElseIf TargetSessionType = Session.SessionTypeEnumeration.TemplateSession OrElse TargetSessionType = Session.SessionTypeEnumeration.MasterSession Then
                                For Each slide As Slide In targetSession.Slides
                                    ' For slide ordinal 3 the thumbnail expected is Slide3.JPG in
                                    ' the session's resources folder, and a video slide also needs
                                    ' Slide3.mp4 there. The loop checks every slide, and any
                                    ' single absent file flags the whole session.
                                    Dim thumb As String = SessionFolder & DataStorePathDelimiter & DataStoreSessionResourcesFolderName & DataStorePathDelimiter & "Slide" & slide.SlideOrdinal & ".JPG"
                                    If Not My.Computer.FileSystem.FileExists(thumb) Then
                                        isMissingSessionFiles = True
                                    End If
                                    If slide.IsVideoSlide Then
                                        Dim video As String = SessionFolder & DataStorePathDelimiter & DataStoreSessionResourcesFolderName & DataStorePathDelimiter & "Slide" & slide.SlideOrdinal & ".mp4"
                                        If Not My.Computer.FileSystem.FileExists(video) Then
                                            isMissingSessionFiles = True
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If

                    If isMissingSessionFiles Then
                        ' Moves the session from the listed state to Missing, using the key taken
                        ' from the folder name. Listing therefore changes stored state as a side
                        ' effect, and a later listing of this state no longer includes the
                        ' session.
                        UpdateSessionState(TargetSubscriptionKey, TargetAppID, critSessionKey, TargetSessionType, State, Session.SessionState.Missing)
                    Else
                        ' The header is built from the repository's session object with
                        ' ToSessionHeader, not from the cloud metadata.
                        RetVal.Add(targetSession.ToSessionHeader)
                    End If
                Next
            End If
        Catch ex As Exception
            HandleException("GetSessionHeadersFromLocalDataStore()", ex)
        End Try
        Return RetVal
    End Function

#End Region

End Class
