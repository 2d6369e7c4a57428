Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Microsoft.VisualBasic.FileIO

''' <summary>
''' Stores sessions and responses as files under a program data folder laid out as
''' v1\Account&lt;key&gt;\App&lt;id&gt;\TemplateSessions or
''' PollingSessions\Session&lt;key&gt;\Session&lt;key&gt;.xml, each session folder with a Resources
''' folder. Responses go under Responses\Poll###. Authenticate must run before any other method that
''' builds a path, since the template and polling roots stay empty until then.
''' </summary>
Public Class ARServiceForFileSystem

    ''' <summary>
    ''' Only DeleteTemplateSession and DeserializeSessionFromFile write to this logger; every other
    ''' failure is rethrown through HandleException.
    ''' </summary>
    Private _Loger As New LoggingLibrary.Logging("Presenter")

#Region " Class Data Members "
    ''' <summary>
    ''' Joins every built path and is also searched with LastIndexOf when a folder or file name is
    ''' split back out of a path.
    ''' </summary>
    Dim PathDelimiter As String = "\"
    Dim DataStoreVersion As String = "v1"
    Dim AccountFolderNamePrefix As String = "Account"
    Dim AppFolderNamePrefix As String = "App"
    Dim TemplateSessionsFolderName As String = "TemplateSessions"
    Dim PollingSessionsFolderName As String = "PollingSessions"
    Dim SessionFolderNamePrefix As String = "Session"
    Dim ResourcesFolderName As String = "Resources"
    Dim ParticipantsFolderName As String = "Participants"
    Dim ResponsesFolderName As String = "Responses"
    Dim SessionFileNamePrefix As String = "Session"
    Dim PollFileNamePrefix As String = "Poll"
    ''' <summary>
    ''' The open poll's responses collect in "Poll000" until ClosePolling moves them to the poll's
    ''' own numbered folder. A poll ordinal of 0 formats to the same name.
    ''' </summary>
    Dim DefaultPollFolderName As String = PollFileNamePrefix & "000"
    ''' <summary>
    ''' The files written under this extension hold BinaryFormatter output, not XML text.
    ''' </summary>
    Dim DataStoreFileExtension As String = ".xml"

    ''' <summary>
    ''' The absolute paths form a chain: container, then AccountPathAbsolute (container\v1, set in
    ''' New), then AppPathAbsolute and the two session roots (set in Authenticate).
    ''' </summary>
    Dim ContainerPathAbsolute As String = String.Empty
    Dim AccountPathAbsolute As String = String.Empty
    Dim AppPathAbsolute As String = String.Empty
    Dim TemplateSessionsPathAbsolute As String = String.Empty
    Dim PollingSessionsPathAbsolute As String = String.Empty

    ''' <summary>
    ''' The zero-padding branches in ResponseToDataStoreFileName and NormalizeParticipantKeys are
    ''' written out for lengths 0 to 6, so they match this value of 7 only.
    ''' </summary>
    Dim LengthOfParticipantKey As Integer = 7
    ''' <summary>
    ''' Each tag and length pair slices one field out of a response file name. The pairs must match
    ''' the literal text and formats in ResponseToDataStoreFileName: "Participant" with 7
    ''' characters, "On" with yyyyMMdd (8), "@" with HHmmss (6), "Pad" with "0000" (4) and "Rsp"
    ''' with "00" (2).
    ''' </summary>
    Dim ResponseFileName_TagForParticipantKey As String = "Participant"
    Dim ResponseFileName_LengthOfParticipantKey As Integer = LengthOfParticipantKey
    Dim ResponseFileName_TagForDate As String = "On"
    Dim ResponseFileName_LengthOfDate As Integer = 8
    Dim ResponseFileName_TagForTime As String = "@"
    Dim ResponseFileName_LengthOfTime As Integer = 6
    Dim ResponseFileName_TagForKeypadID As String = "Pad"
    Dim ResponseFileName_LengthOfKeypadID As Integer = 4
    Dim ResponseFileName_TagForAnswerOrdinal As String = "Rsp"
    Dim ResponseFileName_LengthOfAnswerOrdinal As Integer = 2

    ''' <summary>
    ''' One credential object per service instance. Authenticate overwrites its fields and returns
    ''' this same object each time.
    ''' </summary>
    Dim MyCredential As New ARModels.Credential
#End Region

#Region " Initialization "
    ''' <summary>
    ''' Because HandleException always throws, a failure to locate the program data folder escapes
    ''' the constructor as a wrapped exception.
    ''' </summary>
    Public Sub New()
        Try
            ContainerPathAbsolute = CloudVotePathsLocator.PathsLocator.GetFolderPath(CloudVotePathsLocator.PathsLocator.LocationNames.ProgramData)
            AccountPathAbsolute = ContainerPathAbsolute & PathDelimiter & DataStoreVersion
        Catch ex As Exception
            HandleException("ARServiceForFileSystem.New()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Always throws a new exception whose Message is the caller's label and whose InnerException
    ''' is the cause. Every Catch that calls this rethrows, so code after such a Try runs only on
    ''' success.
    ''' </summary>
    Private Sub HandleException(Message As String, TargetException As Exception)
        Throw New Exception(Message, TargetException)
    End Sub

    ''' <summary>
    ''' Maps an assembly name to a licensing member by exact, case-sensitive match. An unmatched
    ''' name keeps the enum's zero value from New. The last case maps to the same member as an
    ''' earlier one.
    ''' </summary>
    Private Function GetLicensingAppID(TargetAssemblyName As String) As AppCenterServiceProxy.AppIdentifier.AppIDEnumeration
        Dim MyAppID As New AppCenterServiceProxy.AppIdentifier.AppIDEnumeration
        Try
            Select Case TargetAssemblyName
                Case "EZPresenter"
                    MyAppID = AppCenterServiceProxy.AppIdentifier.AppIDEnumeration.EZPresenter_v1
                Case "EZPoll-It"
                    MyAppID = AppCenterServiceProxy.AppIdentifier.AppIDEnumeration.EZPollIt_v1
                Case "EZEval"
                    MyAppID = AppCenterServiceProxy.AppIdentifier.AppIDEnumeration.EZEval_v1
                Case "Get Feedback"
                    MyAppID = AppCenterServiceProxy.AppIdentifier.AppIDEnumeration.GetFeedback_v2
                Case "EZ Vote Essential"
                    MyAppID = AppCenterServiceProxy.AppIdentifier.AppIDEnumeration.EZVoteEssential_v1
                Case "EZ Vote Pro"
                    MyAppID = AppCenterServiceProxy.AppIdentifier.AppIDEnumeration.EZVotePro_v1
                Case "EZCategories"
                    MyAppID = AppCenterServiceProxy.AppIdentifier.AppIDEnumeration.EZCategories_v1
                Case "EZTrivia"
                    MyAppID = AppCenterServiceProxy.AppIdentifier.AppIDEnumeration.EZTrivia_v1
                Case "EZScholar"
                    MyAppID = AppCenterServiceProxy.AppIdentifier.AppIDEnumeration.EZScholar_v1
                Case "TownVote"
                    MyAppID = AppCenterServiceProxy.AppIdentifier.AppIDEnumeration.TownVote_v1
                Case "TestApp"
                    MyAppID = AppCenterServiceProxy.AppIdentifier.AppIDEnumeration.EZVotePro_v1
            End Select
        Catch ex As Exception
            HandleException("HardwareResponseCollectionManager.GetLicensingAppID()", ex)
        End Try
        Return MyAppID
    End Function

    ''' <summary>
    ''' Walks the string with 1-based Mid and drops * ? &lt; &gt; | and the double quote, keeping
    ''' colons and backslashes so a drive path survives. For example, "a*b?.xml" becomes "ab.xml",
    ''' and an empty string stays empty.
    ''' </summary>
    Private Function ScrubbedForUseAsPathValue(TargetValue As String) As String
        Dim MyChar As String = String.Empty
        Dim MyCharIndex As Integer = 0
        Dim MyResult As String = ""
        For MyCharIndex = 1 To TargetValue.Length
            MyChar = Mid(TargetValue, MyCharIndex, 1)
            If MyChar <> "*" AndAlso MyChar <> "?" AndAlso MyChar <> "<" AndAlso MyChar <> ">" _
                AndAlso MyChar <> "|" AndAlso MyChar <> """" Then MyResult += MyChar
        Next
        Return MyResult
    End Function
#End Region

#Region " Facility - [Maintain Account] "

    ''' <summary>
    ''' The account key only shapes the folder path; the stored AccountKey is set to empty. Every
    ''' call marks the credential as authenticated and stamps it with the current local time.
    ''' </summary>
    Public Function Authenticate(TargetAccountKey As String, TargetAssemblyName As String) As ARModels.Credential
        Try
            'get access credential
            MyCredential.AccountKey = ""
            MyCredential.AppID = GetLicensingAppID(TargetAssemblyName)
            MyCredential.AccountName = "Anonymous User"
            MyCredential.IsAuthenticated = True
            MyCredential.AuthenticationDateTime = Now

            ' The AppID enters the folder name as its number. For example, key "K1" with an AppID
            ' of 5 gives ...\v1\AccountK1\App5.
            AppPathAbsolute = AccountPathAbsolute & PathDelimiter & AccountFolderNamePrefix & TargetAccountKey & PathDelimiter & AppFolderNamePrefix & CInt(MyCredential.AppID)
            TemplateSessionsPathAbsolute = AppPathAbsolute & PathDelimiter & TemplateSessionsFolderName
            PollingSessionsPathAbsolute = AppPathAbsolute & PathDelimiter & PollingSessionsFolderName
        Catch ex As Exception
            HandleException("Authenticate()", ex)
        End Try
        Return MyCredential
    End Function
#End Region

#Region " Facility - [Maintain Session Template] "

    ''' <summary>
    ''' Three fixed session keys get fixed display names; any other key returns the stored name
    ''' unchanged. The Object result is converted to String where it is assigned.
    ''' </summary>
    Private Function GetGameSessionName(ByVal sessionKey As String, ByVal sessionName As String) As Object
        Select Case sessionKey
            Case "229985"
                Return "Sample Categories Game"
            Case "229575"
                Return "Sample Scholar Game"
            Case "229756"
                Return "Sample Trivia Game"
            Case Else
                Return sessionName
        End Select
    End Function

    ''' <summary>
    ''' Lists template sessions by scanning their folders, and returns an empty list when the
    ''' template root does not exist. Each game type shows its own sample session plus every session
    ''' whose key is none of the three sample keys.
    ''' </summary>
    Public Function GetTemplateSessionHeaders(gameType As DorravoGameType) As BindingList(Of ARModels.SessionHeader)
        Dim MySessionHeaders As New BindingList(Of ARModels.SessionHeader)
        Try
            ' get a list of all session keys (folder names)
            ' for each session key
            ' deserialize its session file
            ' construct a session header from the session object
            ' add the session header to the session header collection

            Dim MySessionKey As String = String.Empty
            Dim MySession As ARModels.Session
            Dim MySessionHeader As ARModels.SessionHeader

            'load template session headers
            If My.Computer.FileSystem.DirectoryExists(TemplateSessionsPathAbsolute) Then
                For Each MySessionPath As String In My.Computer.FileSystem.GetDirectories(TemplateSessionsPathAbsolute)
                    ' The key is the folder name after its "Session" prefix: "...\Session123"
                    ' gives "123". The prefix length is cut off even if the folder name starts
                    ' differently.
                    MySessionKey = MySessionPath.Substring(MySessionPath.LastIndexOf(PathDelimiter) + 1 + Len(SessionFolderNamePrefix))
                    ' A folder without its session file yields Nothing from
                    ' DeserializeSessionFromFile and is skipped.
                    MySession = DeserializeSessionFromFile(TemplateSessionsPathAbsolute & PathDelimiter & SessionFolderNamePrefix & MySessionKey & PathDelimiter & SessionFileNamePrefix & MySessionKey & DataStoreFileExtension)
                    If MySession IsNot Nothing Then
                        MySessionHeader = New ARModels.SessionHeader
                        MySessionHeader.SessionKey = MySession.SessionKey
                        MySessionHeader.SessionName = MySession.SessionName
                        MySessionHeader.IsTemplateSession = MySession.IsTemplateSession
                        MySessionHeader.IsPolling = MySession.IsPolling
                        MySessionHeader.MostRecentPollOrdinal = MySession.MostRecentPollOrdinal
                        ' Each branch rejects the other two game types' sample keys and renames
                        ' the sessions it keeps through GetGameSessionName.
                        Select Case gameType
                            Case DorravoGameType.Categories
                                ' For Categories, a key is skipped only when it is one of the
                                ' other two sample keys; "229985" and non-sample keys are listed.
                                If Not MySession.SessionKey.Equals("229985") AndAlso
                                    (MySession.SessionKey.Equals("229756") OrElse MySession.SessionKey.Equals("229575")) Then
                                    Continue For
                                Else
                                    MySessionHeader.SessionName = GetGameSessionName(MySession.SessionKey, MySession.SessionName)
                                    MySessionHeaders.Add(MySessionHeader)
                                    Continue For
                                End If
                            Case DorravoGameType.Scholars
                                If Not MySession.SessionKey.Equals("229575") AndAlso
                                    (MySession.SessionKey.Equals("229756") OrElse MySession.SessionKey.Equals("229985")) Then
                                    Continue For
                                Else
                                    MySessionHeader.SessionName = GetGameSessionName(MySession.SessionKey, MySession.SessionName)
                                    MySessionHeaders.Add(MySessionHeader)
                                    Continue For
                                End If
                            Case DorravoGameType.Trivia
                                ' For Trivia, "229756" or any key other than the two other sample
                                ' keys is listed. There is no Continue here because the loop ends
                                ' anyway.
                                If MySession.SessionKey.Equals("229756") OrElse
                                    (Not MySession.SessionKey.Equals("229575") AndAlso Not MySession.SessionKey.Equals("229985")) Then
                                    MySessionHeader.SessionName = GetGameSessionName(MySession.SessionKey, MySession.SessionName)
                                    MySessionHeaders.Add(MySessionHeader)
                                End If
                            ' The aliases in the enum share the three values, so only numbers
                            ' outside 0 to 2 reach this branch, and they list nothing.
                            Case Else
                                Continue For
                        End Select

                    End If
                Next
            End If

            Return MySessionHeaders
        Catch ex As Exception
            HandleException("GetTemplateSessionHeaders()", ex)
        End Try
        Return MySessionHeaders
    End Function

    ''' <summary>
    ''' Category, GameTypeTrivia and Game equal 0, 2 and 1 as aliases of the first three members, so
    ''' Select Case treats each alias like its target.
    ''' </summary>
    Public Enum DorravoGameType
        Categories
        Trivia
        Scholars
        Category = Categories
        GameTypeTrivia = Trivia
        Game = Scholars
    End Enum

    ''' <summary>
    ''' Creates the session folder if needed and writes Session&lt;key&gt;.xml, replacing any
    ''' earlier file of that name.
    ''' </summary>
    Public Sub PutTemplateSession(TargetSession As ARModels.Session)
        Try
            Dim MySessionFolderPath As String = String.Empty
            MySessionFolderPath = TemplateSessionsPathAbsolute & PathDelimiter & SessionFolderNamePrefix & TargetSession.SessionKey
            If Not My.Computer.FileSystem.DirectoryExists(MySessionFolderPath) Then My.Computer.FileSystem.CreateDirectory(MySessionFolderPath)
            MySessionFolderPath = MySessionFolderPath & PathDelimiter & SessionFileNamePrefix & TargetSession.SessionKey & DataStoreFileExtension
            SerializeSessionToFile(TargetSession, MySessionFolderPath)
        Catch ex As Exception
            HandleException("PutTemplateSession()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the whole session folder, Resources included. Unlike most methods here, a failure is
    ''' only logged and not rethrown.
    ''' </summary>
    Public Sub DeleteTemplateSession(TargetSession As ARModels.Session)
        Try
            Dim MySessionFolderPath As String = TemplateSessionsPathAbsolute & PathDelimiter & SessionFolderNamePrefix & TargetSession.SessionKey
            If My.Computer.FileSystem.DirectoryExists(MySessionFolderPath) Then My.Computer.FileSystem.DeleteDirectory(MySessionFolderPath, DeleteDirectoryOption.DeleteAllContents)
        Catch ex As Exception
            _Loger.LogException("DeleteTemplateSession", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the path only; nothing checks that the folder exists.
    ''' </summary>
    Public Function TemplateSessionResourcesPathAbsolute(TargetSessionKey As String) As String
        Try
            Return TemplateSessionsPathAbsolute & PathDelimiter & SessionFolderNamePrefix & TargetSessionKey & PathDelimiter & ResourcesFolderName
        Catch ex As Exception
            Throw New Exception("TemplateSessionResourcesPathAbsolute() ", ex)
        End Try
    End Function

    ''' <summary>
    ''' A missing file makes DeserializeSessionFromFile return Nothing, so reading SessionName
    ''' throws and the caller gets the wrapped exception instead of Nothing.
    ''' </summary>
    Public Function GetTemplateSession(TargetSessionKey As String) As ARModels.Session
        Try
            Dim MyTemplateSession As ARModels.Session = DeserializeSessionFromFile(TemplateSessionsPathAbsolute & PathDelimiter & SessionFolderNamePrefix & TargetSessionKey & PathDelimiter & SessionFileNamePrefix & TargetSessionKey & DataStoreFileExtension)
            MyTemplateSession.SessionName = GetGameSessionName(MyTemplateSession.SessionKey, MyTemplateSession.SessionName)
            Return MyTemplateSession
        Catch ex As Exception
            HandleException("GetTemplateSession()", ex)
        End Try
    End Function

    ''' <summary>
    ''' CopyDirectory puts the source folder's contents directly under the template root,
    ''' overwriting same-named files, so the source is expected to hold Session&lt;key&gt; folders.
    ''' A stray Resources folder left at the root is then deleted.
    ''' </summary>
    Public Function CopyTemplateSessionFromFolder(TargetSessionFullPath As String)
        Try
            My.Computer.FileSystem.CopyDirectory(TargetSessionFullPath, TemplateSessionsPathAbsolute, True)
            ' Delete sub-folder of resources created in old version, if it is a folder and it exists.
            If My.Computer.FileSystem.DirectoryExists(TemplateSessionsPathAbsolute & PathDelimiter & "Resources") Then
                My.Computer.FileSystem.DeleteDirectory(TemplateSessionsPathAbsolute & PathDelimiter & "Resources", DeleteDirectoryOption.DeleteAllContents)
            End If
        Catch ex As Exception
            HandleException("CopyTemplateSessionFromFolder()", ex)
        End Try
    End Function

    ''' <summary>
    ''' IO.File.Create replaces an existing file. Because the full path is scrubbed first, a key
    ''' holding any of the removed characters is written under a different name than the one readers
    ''' build.
    ''' </summary>
    Private Sub SerializeSessionToFile(TargetSession As ARModels.Session, TargetFilePath As String)
        Try
            Using MyFileStream As IO.Stream = IO.File.Create(ScrubbedForUseAsPathValue(TargetFilePath))
                Dim MyFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                MyFormatter.Serialize(MyFileStream, TargetSession)
                MyFileStream.Close()
            End Using
        Catch ex As Exception
            Throw New Exception("Unable to store session. [SerializeSessionToFile()] ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing and logs when the file is missing; any other failure, including a type
    ''' rejected by the binder, is rethrown wrapped.
    ''' </summary>
    Private Function DeserializeSessionFromFile(TargetFileName As String) As ARModels.Session
        Try
            If IO.File.Exists(TargetFileName) Then
                Dim MyResult As ARModels.Session
                Using MyFileStream As IO.Stream = IO.File.OpenRead(TargetFileName)
                    Dim MyFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    ' Restricts which types the stream may name; see SessionSerializationBinder.
                    MyFormatter.Binder = New SessionSerializationBinder
                    MyResult = MyFormatter.Deserialize(MyFileStream)
                    MyFileStream.Close()
                End Using
                ' Points image paths at the Resources folder beside the file.
                ' "...\Session7\Session7.xml" keeps "...\Session7\" and appends "Resources", so a
                ' session loaded from another folder refers to that folder's images.
                MyResult.UpdateSlideBackgroundImageFileFullPaths(TargetFileName.Substring(0, TargetFileName.LastIndexOf(PathDelimiter) + 1) & ResourcesFolderName, PathDelimiter)
                Return MyResult
            Else
                _Loger.LogInformation("DeserializeSessionFromFile", "File does not exist: " & TargetFileName)
                Return Nothing
            End If
        Catch ex As Exception
            Throw New Exception("Unable to retrieve session. [DeserializeSessionFromFile()] ", ex)
        End Try
    End Function

    ''' <summary>
    ''' Session files can come from a folder copied in by CopyTemplateSessionFromFolder, so only the
    ''' session model types and the framework types they hold are read from them.
    ''' </summary>
    Private Class SessionSerializationBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' The type is looked up from its assembly-qualified name without throwing. A name that
        ''' does not resolve, or resolves to a type outside the allowed set, aborts the whole
        ''' deserialization.
        ''' </summary>
        Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
            Dim ResolvedType As Type = Type.GetType(typeName & ", " & assemblyName, False)
            If ResolvedType Is Nothing OrElse Not IsPermittedType(ResolvedType) Then
                Throw New SerializationException("Type not permitted in session file: " & typeName)
            End If
            Return ResolvedType
        End Function

        ''' <summary>
        ''' Arrays are judged by their element type. Generic types are allowed only as List or
        ''' BindingList, with every type argument checked in turn, so BindingList(Of Slide) passes
        ''' while a Dictionary or List(Of Object) does not.
        ''' </summary>
        Private Shared Function IsPermittedType(ByVal TargetType As Type) As Boolean
            If TargetType.IsArray Then Return IsPermittedType(TargetType.GetElementType())
            If TargetType.IsGenericType Then
                Dim Definition As Type = TargetType.GetGenericTypeDefinition()
                If Definition IsNot GetType(List(Of )) AndAlso Definition IsNot GetType(BindingList(Of )) Then Return False
                For Each Argument As Type In TargetType.GetGenericArguments()
                    If Not IsPermittedType(Argument) Then Return False
                Next
                Return True
            End If
            ' Any type from the assembly that defines Session passes, as do primitives, any enum
            ' and String.
            Return TargetType.Assembly Is GetType(ARModels.Session).Assembly OrElse TargetType.IsPrimitive OrElse TargetType.IsEnum OrElse
                TargetType Is GetType(String)
        End Function
    End Class

#End Region

#Region " Facility - [Maintain Active Sessions] "

    ''' <summary>
    ''' Order matters: the first save creates the polling folder, and CopyResourcesToPollingSession
    ''' refuses to run until that folder exists. Only then are the template's slides and filters
    ''' copied in and saved again.
    ''' </summary>
    Public Function CreatePollingSession(TargetTemplateSessionKey As String) As ARModels.Session
        Dim MyNewSession As New ARModels.Session
        Try
            ' Thrown before any folder is created, so a blank key leaves nothing on disk.
            If TargetTemplateSessionKey = "" Then Throw New Exception("Specified Session Key cannot be blank.")
            'create new session
            MyNewSession = New ARModels.Session(True)
            'persist its polling session structure, file and resources folders
            PutPollingSession(MyNewSession)
            ' Fails if the template has no Resources folder, leaving an empty polling session
            ' folder behind before the exception propagates.
            CopyResourcesToPollingSession(TargetTemplateSessionKey, MyNewSession.SessionKey)

            'access template session's slides from file
            Dim MyTemplateSession As ARModels.Session = GetTemplateSession(TargetTemplateSessionKey)
            'set the new active session's properties based on the template session
            MyNewSession.IsTemplateSession = False
            MyNewSession.SessionName = MyTemplateSession.SessionName

            'copy template slides to the active session
            For Each MySlide As ARModels.Slide In MyTemplateSession.Slides
                ' The slides come from a template freshly loaded from disk, so adding them here
                ' does not touch the template file.
                MyNewSession.Slides.Add(MySlide)
            Next
            'copy filters to the active session
            For Each MyFilter As ARModels.Filter In MyTemplateSession.Filters
                MyNewSession.Filters.Add(MyFilter)
            Next

            'persist the complete polling session
            PutPollingSession(MyNewSession)

            ' Reloading runs UpdateSlideBackgroundImageFileFullPaths against the polling session's
            ' own Resources folder, so the returned slides no longer point at the template's
            ' images.
            MyNewSession = GetPollingSession(MyNewSession.SessionKey)
        Catch ex As Exception
            HandleException("CreatePollingSession()", ex)
        End Try
        Return MyNewSession
    End Function

    ''' <summary>
    ''' Returns an empty header, with no exception, when the polling session file does not exist.
    ''' </summary>
    Public Function GetPollingSessionHeader(TargetSessionKey As String) As ARModels.SessionHeader
        Dim MySessionHeader As New ARModels.SessionHeader
        Try
            Dim MySession As ARModels.Session

            Dim MySessionFilePath As String = PollingSessionsPathAbsolute & PathDelimiter & SessionFolderNamePrefix & TargetSessionKey & PathDelimiter & SessionFileNamePrefix & TargetSessionKey & DataStoreFileExtension
            If My.Computer.FileSystem.FileExists(MySessionFilePath) Then
                MySession = DeserializeSessionFromFile(MySessionFilePath)
                MySessionHeader.SessionKey = MySession.SessionKey
                MySessionHeader.SessionName = MySession.SessionName
                MySessionHeader.IsTemplateSession = MySession.IsTemplateSession
                MySessionHeader.IsPolling = MySession.IsPolling
                MySessionHeader.MostRecentPollOrdinal = MySession.MostRecentPollOrdinal
            End If
        Catch ex As Exception
            HandleException("GetPollingSessionHeader()", ex)
        End Try
        Return MySessionHeader
    End Function

    ''' <summary>
    ''' Same as GetPollingSessionHeader, but reads from the template root.
    ''' </summary>
    Public Function GetTemplateSessionHeader(TargetSessionKey As String) As ARModels.SessionHeader
        Dim MySessionHeader As New ARModels.SessionHeader
        Try
            Dim MySession As ARModels.Session

            Dim MySessionFilePath As String = TemplateSessionsPathAbsolute & PathDelimiter & SessionFolderNamePrefix & TargetSessionKey & PathDelimiter & SessionFileNamePrefix & TargetSessionKey & DataStoreFileExtension
            If My.Computer.FileSystem.FileExists(MySessionFilePath) Then
                MySession = DeserializeSessionFromFile(MySessionFilePath)
                MySessionHeader.SessionKey = MySession.SessionKey
                MySessionHeader.SessionName = MySession.SessionName
                MySessionHeader.IsTemplateSession = MySession.IsTemplateSession
                MySessionHeader.IsPolling = MySession.IsPolling
                MySessionHeader.MostRecentPollOrdinal = MySession.MostRecentPollOrdinal
            End If
        Catch ex As Exception
            HandleException("GetTemplateSessionHeader()", ex)
        End Try
        Return MySessionHeader
    End Function

    ''' <summary>
    ''' Starts a poll on one slide: it clears Poll000, records a new Poll, marks the session as
    ''' polling and saves it. Responses then arrive through PutResponses until ClosePolling.
    ''' </summary>
    Public Function OpenPolling(TargetSessionKey As String, TargetSlideOrdinal As Integer) As ARModels.Session
        Dim MySession As ARModels.Session
        Try
            MySession = GetPollingSession(TargetSessionKey)
            Dim MyDefaultPollFolderPath As String = PollingSessionsPathAbsolute & PathDelimiter & SessionFolderNamePrefix & TargetSessionKey & PathDelimiter & ResponsesFolderName & PathDelimiter & DefaultPollFolderName
            ' Deletes responses left in Poll000 by a poll that was never closed, so they cannot be
            ' counted under the new poll.
            If My.Computer.FileSystem.DirectoryExists(MyDefaultPollFolderPath) Then My.Computer.FileSystem.DeleteDirectory(MyDefaultPollFolderPath, DeleteDirectoryOption.DeleteAllContents)

            ' Poll ordinals run from 1 and follow the list count: with 2 polls already recorded,
            ' the new poll is 3.
            Dim MyNewPoll As New ARModels.Poll(MySession.Polls.Count + 1)
            MyNewPoll.PollDateTime = Now
            MyNewPoll.SlideOrdinal = TargetSlideOrdinal
            MySession.Polls.Add(MyNewPoll)
            MySession.MostRecentPollOrdinal = MyNewPoll.PollOrdinal
            MySession.IsPolling = True
            ' TargetSlideOrdinal is 1-based, so slide 4 is Slides(3). A slide polled again now
            ' points only to its newest poll, and the score loops match slides by this value.
            MySession.Slides(TargetSlideOrdinal - 1).PollOrdinal = MyNewPoll.PollOrdinal

            PutPollingSession(MySession)
        Catch ex As Exception
            HandleException("OpenPolling()", ex)
        End Try
        Return MySession
    End Function

    ''' <summary>
    ''' Moves the open poll's responses from Poll000 into the folder of MostRecentPollOrdinal, then
    ''' clears IsPolling and saves.
    ''' </summary>
    Public Function ClosePolling(TargetSessionKey As String) As ARModels.Session
        Dim MySession As ARModels.Session
        Try
            MySession = GetPollingSession(TargetSessionKey)
            Dim MyResponsesFolder As String = PollingSessionsPathAbsolute & PathDelimiter & SessionFolderNamePrefix & TargetSessionKey & PathDelimiter & ResponsesFolderName
            Dim MyDefaultPollFolderPath As String = MyResponsesFolder & PathDelimiter & DefaultPollFolderName
            ' The ordinal is padded to three digits, so poll 7 uses "Poll007", the same name
            ' GetPollResponses reads.
            Dim MyCurrentPollFolderPath As String = MyResponsesFolder & PathDelimiter & PollFileNamePrefix & MySession.MostRecentPollOrdinal.ToString("000")
            If My.Computer.FileSystem.DirectoryExists(MyDefaultPollFolderPath) Then
                If My.Computer.FileSystem.DirectoryExists(MyCurrentPollFolderPath) Then
                    ' When the target folder already exists, the overload with overwrite False is
                    ' used, and a file of the same name already there makes the move fail.
                    ' Otherwise Poll000 is moved as a whole.
                    My.Computer.FileSystem.MoveDirectory(MyDefaultPollFolderPath, MyCurrentPollFolderPath, False)
                Else
                    My.Computer.FileSystem.MoveDirectory(MyDefaultPollFolderPath, MyCurrentPollFolderPath)
                End If
            End If
            ' Cleared even when no Poll000 existed, for example when no responses arrived.
            MySession.IsPolling = False
            PutPollingSession(MySession)
        Catch ex As Exception
            HandleException("ClosePolling()", ex)
        End Try
        Return MySession
    End Function

    ''' <summary>
    ''' Creates the folder on first use, then replaces Session&lt;key&gt;.xml with the whole
    ''' session.
    ''' </summary>
    Public Sub PutPollingSession(TargetSession As ARModels.Session)
        Try
            Dim MySessionFolderPath As String = String.Empty
            MySessionFolderPath = PollingSessionsPathAbsolute & PathDelimiter & SessionFolderNamePrefix & TargetSession.SessionKey
            If Not My.Computer.FileSystem.DirectoryExists(MySessionFolderPath) Then My.Computer.FileSystem.CreateDirectory(MySessionFolderPath)
            MySessionFolderPath = MySessionFolderPath & PathDelimiter & SessionFileNamePrefix & TargetSession.SessionKey & DataStoreFileExtension
            SerializeSessionToFile(TargetSession, MySessionFolderPath)
        Catch ex As Exception
            HandleException("PutPollingSession()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' A missing folder is a no-op.
    ''' </summary>
    Public Sub DiscardPollingSession(sessionKey As String)
        Try
            Dim MySessionFolderPath As String = String.Empty
            MySessionFolderPath = PollingSessionsPathAbsolute & PathDelimiter & SessionFolderNamePrefix & sessionKey
            If IO.Directory.Exists(MySessionFolderPath) Then
                Try
                    ' A failed delete is swallowed, so the caller cannot tell whether the folder
                    ' is gone.
                    IO.Directory.Delete(MySessionFolderPath, True)
                Catch
                End Try
            End If
        Catch ex As Exception
            HandleException("DiscardPollingSession()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the file is missing; callers such as OpenPolling then fail on their
    ''' first member access.
    ''' </summary>
    Public Function GetPollingSession(TargetSessionKey As String) As ARModels.Session
        Dim MyPollingSession As ARModels.Session
        Try
            MyPollingSession = DeserializeSessionFromFile(PollingSessionsPathAbsolute & PathDelimiter & SessionFolderNamePrefix & TargetSessionKey & PathDelimiter & SessionFileNamePrefix & TargetSessionKey & DataStoreFileExtension)
        Catch ex As Exception
            HandleException("GetPollingSession()", ex)
        End Try
        Return MyPollingSession
    End Function

    ''' <summary>
    ''' Both folders must already exist; either check throws a plain exception, which is rethrown
    ''' with this method's label.
    ''' </summary>
    Private Sub CopyResourcesToPollingSession(SourceTemplateSessionKey As String, DestinationPollingSessionKey As String)
        Try
            If Not My.Computer.FileSystem.DirectoryExists(TemplateSessionResourcesPathAbsolute(SourceTemplateSessionKey)) Then Throw New Exception("Template Session Resources folder does not exist.")
            If Not My.Computer.FileSystem.DirectoryExists(PollingSessionPathAbsolute(DestinationPollingSessionKey)) Then Throw New Exception("Polling Session folder does not exist.")
            ' Copies into a new Resources folder under the polling session. The default overload
            ' does not overwrite, so a second copy into the same session fails on files that are
            ' already there.
            My.Computer.FileSystem.CopyDirectory(TemplateSessionResourcesPathAbsolute(SourceTemplateSessionKey), PollingSessionPathAbsolute(DestinationPollingSessionKey) & PathDelimiter & ResourcesFolderName)
        Catch ex As Exception
            Throw New Exception("CopyResourcesToPollingSession()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the path only and does not check that it exists.
    ''' </summary>
    Private Function PollingSessionPathAbsolute(TargetSessionKey As String) As String
        Try
            Return PollingSessionsPathAbsolute & PathDelimiter & SessionFolderNamePrefix & TargetSessionKey
        Catch ex As Exception
            Throw New Exception("PollingSessionPathAbsolute() ", ex)
        End Try
    End Function

#End Region

#Region " Facility - [Poll Session] "

    ''' <summary>
    ''' Writes each response as its own file into Poll000, the open poll's folder, creating the
    ''' folder if needed. The time stamp is set just before the name is built.
    ''' </summary>
    Public Sub PutResponses(TargetSessionKey As String, TargetResponses As BindingList(Of ARModels.Response))
        Try
            Dim MyPollFolderPath As String = String.Empty
            MyPollFolderPath = PollingSessionsPathAbsolute & PathDelimiter & SessionFolderNamePrefix & TargetSessionKey & PathDelimiter & ResponsesFolderName & PathDelimiter & DefaultPollFolderName
            If Not My.Computer.FileSystem.DirectoryExists(MyPollFolderPath) Then My.Computer.FileSystem.CreateDirectory(MyPollFolderPath)
            For Each MyResponse In TargetResponses
                ' The name carries this write time to the second. Two responses with the same
                ' participant, second, keypad and answer get the same name, and the later file
                ' replaces the earlier one.
                MyResponse.RecordedDateTime = Now
                SerializeResponseToFile(MyResponse, MyPollFolderPath & PathDelimiter & ResponseToDataStoreFileName(MyResponse))
            Next
        Catch ex As Exception
            HandleException("PutResponses()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each response is written on its own with BinaryFormatter, replacing any file of the same
    ''' scrubbed name.
    ''' </summary>
    Private Sub SerializeResponseToFile(TargetResponse As ARModels.Response, TargetFilePath As String)
        Try
            Using MyFileStream As IO.Stream = IO.File.Create(ScrubbedForUseAsPathValue(TargetFilePath))
                Dim MyFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                MyFormatter.Serialize(MyFileStream, TargetResponse)
                MyFileStream.Close()
            End Using
        Catch ex As Exception
            Throw New Exception("Unable to store session. [SerializeResponseToFile()] ", ex)
        End Try
    End Sub

    Private Function ResponseToDataStoreFileName(TargetResponse As ARModels.Response) As String
        'example: ResponseFromParticipant#######OnyyyyMMdd@HHmmssPad####Rsp##.xml
        Dim MyResult As String = ""
        Try
            Dim MyResponseDateTimeFormatMask As String = "OnyyyyMMdd@HHmmss"
            ' The response's own key is overwritten with the padded form: "42" becomes "0000042".
            ' A 7-character key is kept as it is.
            Select Case TargetResponse.ParticipantKey.Length()
                Case 0
                    TargetResponse.ParticipantKey = "0000000"
                Case 1
                    TargetResponse.ParticipantKey = "000000" & TargetResponse.ParticipantKey
                Case 2
                    TargetResponse.ParticipantKey = "00000" & TargetResponse.ParticipantKey
                Case 3
                    TargetResponse.ParticipantKey = "0000" & TargetResponse.ParticipantKey
                Case 4
                    TargetResponse.ParticipantKey = "000" & TargetResponse.ParticipantKey
                Case 5
                    TargetResponse.ParticipantKey = "00" & TargetResponse.ParticipantKey
                Case 6
                    TargetResponse.ParticipantKey = "0" & TargetResponse.ParticipantKey
                ' Longer keys throw, and no file is written for that response or any response
                ' after it in PutResponses.
                Case Is > LengthOfParticipantKey
                    Throw New Exception("ParticipantKey value can't be greater than " & LengthOfParticipantKey & " characters!")
            End Select
            ' KeypadID 12 formats as "0012" and answer 3 as "03". A keypad ID above 9999 or an
            ' answer above 99 widens its field and shifts what the slicing code reads.
            MyResult = "ResponseFromParticipant" _
                        & TargetResponse.ParticipantKey _
                        & TargetResponse.RecordedDateTime.ToString(MyResponseDateTimeFormatMask) _
                        & "Pad" _
                        & TargetResponse.KeypadID.ToString("0000") _
                        & "Rsp" _
                        & TargetResponse.SelectedAnswerOrdinal.ToString("00") _
                        & DataStoreFileExtension
        Catch ex As Exception
            HandleException("ResponseToDataStoreFileName()", ex)
        End Try
        Return MyResult
    End Function

#Region " Facility - [Slide Stepped Reveal Answers] "

    ''' <summary>
    ''' Counts the latest response of each participant per answer ordinal for one poll, optionally
    ''' limited to the given participant keys.
    ''' </summary>
    Public Function GetQuestionAnswerResponseCounts(
                                    TargetSessionKey As String,
                                    TargetPollOrdinal As Integer,
                                    ApplyFilter As Boolean,
                                    FilterParticipantKeys As BindingList(Of String)
                                    ) As QuestionAnswerResponseCounts

        Dim MyResult As New QuestionAnswerResponseCounts
        Try
            'create a collection to hold a count for each possible answer
            Dim MyAnswerResponseCountCollection As New BindingList(Of AnswerResponseCount)
            ' Ten slots, one per answer ordinal from 1 to 10, matching the only ordinals
            ' GetPollResponses keeps.
            Dim MyAnswerResponseCount As AnswerResponseCount
            'initialize the collection for a maximum of 10 possible answers
            For MyAnswerOrdinal As Integer = 1 To 10
                MyAnswerResponseCount = New AnswerResponseCount
                MyAnswerResponseCount.AnswerOrdinal = MyAnswerOrdinal
                MyAnswerResponseCountCollection.Add(MyAnswerResponseCount)
            Next

            'get all responses for this poll
            Dim MyPollResponses As BindingList(Of ARModels.Response) = GetPollResponses(TargetSessionKey, TargetPollOrdinal, ApplyFilter, FilterParticipantKeys, False)

            'accumulate response counts for the needed answers
            For Each MyResponse As ARModels.Response In MyPollResponses
                ' Ordinal n goes to slot n - 1. For example, responses choosing 2, 2 and 5 give
                ' slot 1 a count of 2 and slot 4 a count of 1.
                MyAnswerResponseCountCollection(MyResponse.SelectedAnswerOrdinal - 1).ResponseCount += 1
            Next

            'move nonzero answer response counts to the result
            For Each MyAnswerResponseCount In MyAnswerResponseCountCollection
                ' Only answers with responses are kept, in ordinal order; the example gives two
                ' entries, for ordinals 2 and 5.
                If MyAnswerResponseCount.ResponseCount > 0 Then MyResult.AnswerResponseCounts.Add(MyAnswerResponseCount)
            Next
        Catch ex As Exception
            HandleException("GetQuestionAnswerResponseCounts()", ex)
        End Try
        Return MyResult
    End Function

    ''' <summary>
    ''' Same pass as GetQuestionAnswerResponseCounts, but collects which participants chose each
    ''' answer. ReCaclulateTeamScores uses it to fill the team lists.
    ''' </summary>
    Public Function GetQuestionAnswerResponseParticipantKeys(
                                    TargetSessionKey As String,
                                    TargetPollOrdinal As Integer,
                                    ApplyFilter As Boolean,
                                    FilterParticipantKeys As BindingList(Of String)
                                    ) As QuestionAnswerResponseParticipantKeys

        Dim MyResult As New QuestionAnswerResponseParticipantKeys
        Try
            'create a collection to hold a participant key collection for each possible answer
            Dim MyAnswerResponseParticipantKeysCollection As New BindingList(Of AnswerResponseParticipantKeys)
            Dim MyAnswerResponseParticipantKeys As AnswerResponseParticipantKeys
            'initialize the collection for a maximum of 10 possible answers
            For MyAnswerOrdinal As Integer = 1 To 10
                MyAnswerResponseParticipantKeys = New AnswerResponseParticipantKeys
                MyAnswerResponseParticipantKeys.AnswerOrdinal = MyAnswerOrdinal
                MyAnswerResponseParticipantKeysCollection.Add(MyAnswerResponseParticipantKeys)
            Next

            'get all responses for this poll
            Dim MyPollResponses As BindingList(Of ARModels.Response) = GetPollResponses(TargetSessionKey, TargetPollOrdinal, ApplyFilter, FilterParticipantKeys, False)

            'accumulate response participant key collections for the needed answers
            For Each MyResponse As ARModels.Response In MyPollResponses
                ' Keys here are the 7-character padded forms taken from the file names.
                MyAnswerResponseParticipantKeysCollection(MyResponse.SelectedAnswerOrdinal - 1).ParticipantKeys.Add(MyResponse.ParticipantKey)
            Next

            'move nonzero answer participant key collections to the result
            For Each MyAnswerResponseParticipantKeys In MyAnswerResponseParticipantKeysCollection
                If MyAnswerResponseParticipantKeys.ParticipantKeys.Count > 0 Then MyResult.AnswerResponseParticipantKeysList.Add(MyAnswerResponseParticipantKeys)
            Next
        Catch ex As Exception
            HandleException("GetQuestionAnswerResponseParticipantKeys()", ex)
        End Try
        Return MyResult
    End Function

    ''' <summary>
    ''' Same pass again, keeping the response objects built from the file names.
    ''' </summary>
    Public Function GetQuestionAnswerResponses(
                                    TargetSessionKey As String,
                                    TargetPollOrdinal As Integer,
                                    ApplyFilter As Boolean,
                                    FilterParticipantKeys As BindingList(Of String)
                                    ) As QuestionAnswerResponses

        Dim MyResult As New QuestionAnswerResponses
        Try
            'create a collection to hold a response collection for each possible answer
            Dim MyAnswerResponsesCollection As New BindingList(Of AnswerResponses)
            Dim MyAnswerResponses As AnswerResponses
            'initialize the collection for a maximum of 10 possible answers
            For MyAnswerOrdinal As Integer = 1 To 10
                MyAnswerResponses = New AnswerResponses
                MyAnswerResponses.AnswerOrdinal = MyAnswerOrdinal
                MyAnswerResponsesCollection.Add(MyAnswerResponses)
            Next

            'get all responses for this poll
            Dim MyPollResponses As BindingList(Of ARModels.Response) = GetPollResponses(TargetSessionKey, TargetPollOrdinal, ApplyFilter, FilterParticipantKeys, False)

            'accumulate response collections for the needed answers
            For Each MyResponse As ARModels.Response In MyPollResponses
                ' Each response object is placed under the answer it chose, reusing the slot
                ' layout of the counting method.
                MyAnswerResponsesCollection(MyResponse.SelectedAnswerOrdinal - 1).Responses.Add(MyResponse)
            Next

            'move nonzero answer response collections to the result
            For Each MyAnswerResponses In MyAnswerResponsesCollection
                If MyAnswerResponses.Responses.Count > 0 Then MyResult.AnswerResponsesList.Add(MyAnswerResponses)
            Next
        Catch ex As Exception
            HandleException("GetQuestionAnswerResponses()", ex)
        End Try
        Return MyResult
    End Function

#End Region

#Region " Facility - [Team Score Management] "

    ''' <summary>
    ''' Reads one poll's folder and returns at most one response per participant, the latest with an
    ''' answer from 1 to 10. With DeserializeFile False, each response is rebuilt from its file name
    ''' alone. A missing folder gives an empty list.
    ''' </summary>
    Public Function GetPollResponses(TargetSessionKey As String, TargetPollID As Integer, ApplyFilter As Boolean, FilterParticipantKeys As BindingList(Of String), DeserializeFile As Boolean) As BindingList(Of ARModels.Response)
        Dim MyPollResponses As New BindingList(Of ARModels.Response)
        Try
            Dim MyResponsePollFolderPath As String
            ' TargetPollID 3 reads Responses\Poll003; an ID of 0 reads Poll000, the folder of a
            ' poll still open.
            MyResponsePollFolderPath = PollingSessionsPathAbsolute & PathDelimiter & SessionFolderNamePrefix & TargetSessionKey & PathDelimiter & ResponsesFolderName & PathDelimiter & PollFileNamePrefix & TargetPollID.ToString("000")
            'the polling session's poll responses folder exists
            If My.Computer.FileSystem.DirectoryExists(MyResponsePollFolderPath) Then
                'get list of response file names in that folder [descending order]
                Dim MyResponseNames = (From FileName As String
                                  In My.Computer.FileSystem.GetFiles(MyResponsePollFolderPath, SearchOption.SearchTopLevelOnly)
                                  Order By FileName Descending Select FileName)
                'prepare for the loop where the last ParticipantKey value is tracked
                'so that only the first response from each user can be added to the output
                Dim MyCurrentParticipantKey As String = "ParticipantXXXXXXX"
                'apply filter?
                Dim MyApplyFilterFlag As Boolean = False
                'normalize filter participant keys if specified so that they ALWAYS have 7-digit keys
                If FilterParticipantKeys IsNot Nothing Then FilterParticipantKeys = NormalizeParticipantKeys(FilterParticipantKeys)
                'retrieve lightweight responses
                For Each MyResponseName In MyResponseNames
                    ' With ApplyFilter set and a Nothing key list, the flag stays True for every
                    ' file and the result is empty. The keys were padded to 7 characters
                    ' beforehand so they compare equal to the 7 characters sliced from each name.
                    If ApplyFilter Then
                        'a filter was requested
                        MyApplyFilterFlag = True
                        If FilterParticipantKeys IsNot Nothing Then
                            'ParticipantKey substring value
                            Dim MyParticipantKeyValue As String = MyResponseName.Substring(MyResponseName.IndexOf(ResponseFileName_TagForParticipantKey) + ResponseFileName_TagForParticipantKey.Length, ResponseFileName_LengthOfParticipantKey)
                            ' A file passes the filter only when its sliced key is in the list.
                            ' IndexOf finds the first "Participant" in the full path that GetFiles
                            ' returns.
                            If FilterParticipantKeys.Contains(MyParticipantKeyValue) Then
                                MyApplyFilterFlag = False
                            End If
                        End If
                    Else
                        'no filter was requested
                        MyApplyFilterFlag = False
                    End If
                    'count only the first response file found for each participant
                    If Not MyApplyFilterFlag Then
                        ' The descending sort keeps each participant's files next to each other,
                        ' newest first, because the key and time fields have fixed widths.
                        ' Tracking only the last accepted key is therefore enough to skip that
                        ' participant's older files.
                        If Not MyResponseName.Contains(MyCurrentParticipantKey) Then
                            'get response file's answer ordinal
                            Dim MyAnswerOrdinal As Integer = CInt(MyResponseName.Substring(MyResponseName.IndexOf(ResponseFileName_TagForAnswerOrdinal) + ResponseFileName_TagForAnswerOrdinal.Length, ResponseFileName_LengthOfAnswerOrdinal))
                            'if answer ordinal indicates a valid response
                            If MyAnswerOrdinal >= 1 And MyAnswerOrdinal <= 10 Then
                                'get response stored in this response file
                                Dim MyResponse As ARModels.Response
                                ' True reads the full stored response; False builds a lighter one
                                ' from the name fields.
                                If DeserializeFile Then
                                    MyResponse = DeserializeResponseFromFile(MyResponseName)
                                Else
                                    MyResponse = New ARModels.Response
                                    MyResponse.ParticipantKey = MyResponseName.Substring(MyResponseName.IndexOf(ResponseFileName_TagForParticipantKey) + ResponseFileName_TagForParticipantKey.Length, ResponseFileName_LengthOfParticipantKey)
                                    MyResponse.SelectedAnswerOrdinal = MyAnswerOrdinal
                                    ' Reads back the write time that PutResponses put in the name.
                                    MyResponse.RecordedDateTime = ResponseDateTimeFromResponseFileName(MyResponseName)
                                    MyResponse.KeypadID = CInt(MyResponseName.Substring(MyResponseName.IndexOf(ResponseFileName_TagForKeypadID) + ResponseFileName_TagForKeypadID.Length, ResponseFileName_LengthOfKeypadID))
                                End If
                                'put response from the file to the result
                                MyPollResponses.Add(MyResponse)
                                'update the current participant key in a response processing loop
                                MyCurrentParticipantKey = ResponseFileName_TagForParticipantKey & MyResponseName.Substring(MyResponseName.IndexOf(ResponseFileName_TagForParticipantKey) + ResponseFileName_TagForParticipantKey.Length, ResponseFileName_LengthOfParticipantKey)
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            HandleException("GetPollResponses()", ex)
        End Try
        Return MyPollResponses
    End Function

    ''' <summary>
    ''' Rebuilds every team's scores from the files on disk: it resets them, reloads team membership
    ''' from the team slide's answers, adds up each poll's slide score, then saves the session.
    ''' </summary>
    Public Function ReCaclulateTeamScores(TargetSessionKey As String) As ARModels.Session
        Dim MySession As ARModels.Session
        Try
            Dim MySlideScore As Single = 0

            ' A missing session file yields Nothing here, and the next call throws and is rethrown
            ' wrapped.
            MySession = GetPollingSession(TargetSessionKey)

            'clear all filter team scores to zero
            MySession.ResetTeamScores()

            'load the filter's participant keys collection
            Dim MyTeamSlideQuestionResponsesParticipantKeys As QuestionAnswerResponseParticipantKeys = GetQuestionAnswerResponseParticipantKeys(TargetSessionKey, MySession.TeamSlidePollOrdinal, False, New BindingList(Of String))
            ' With no team filter, TeamSlidePollOrdinal gives 0, so the keys are read from
            ' Poll000. A team whose answer got no responses keeps the ParticipantKeys it was
            ' loaded with.
            For Each MyAnswerResponseParticipantKeys As AnswerResponseParticipantKeys In MyTeamSlideQuestionResponsesParticipantKeys.AnswerResponseParticipantKeysList
                ' Each answer's key list is handed to every team filter whose first question
                ' includes that answer ordinal.
                MySession.LoadFilterTeamParticipantKeys(MyAnswerResponseParticipantKeys.AnswerOrdinal, MyAnswerResponseParticipantKeys.ParticipantKeys)
            Next

            'for all polls
            For Each MyPoll As ARModels.Poll In MySession.Polls
                'for all team filters
                For Each MyTeamFilter As ARModels.Filter In MySession.TeamFilters
                    ' pull the team's answer response counts for this poll
                    Dim MyQuestionAnswerResponseCounts As QuestionAnswerResponseCounts = GetQuestionAnswerResponseCounts(TargetSessionKey, MyPoll.PollOrdinal, True, MyTeamFilter.ParticipantKeys)

                    'for all slides
                    For Each MySlide As ARModels.Slide In MySession.Slides
                        'if poll ordinal points to the needed slide
                        If MySlide.PollOrdinal = MyPoll.PollOrdinal Then
                            'tally points
                            MySlideScore = 0

                            'accumulate team question's answer response points
                            For Each MyAnswer As ARModels.Answer In MySlide.Question.Answers
                                ' A team with no responses to this poll adds 0. Otherwise an
                                ' answer worth 10 points, chosen by 3 of the team's 4 counted
                                ' responses, adds 10 × 3 / 4 = 7.5.
                                If MyQuestionAnswerResponseCounts.TotalResponseCount > 0 Then
                                    MySlideScore += MyAnswer.AnswerPoints * (MyQuestionAnswerResponseCounts.AnswerResponseCount(MyAnswer.AnswerOrdinal) / MyQuestionAnswerResponseCounts.TotalResponseCount())
                                End If
                            Next

                            'update the team's total score
                            MyTeamFilter.TeamTotalScore += MySlideScore
                            'the most recent poll's slide score is the team's last score
                            If MyPoll.PollOrdinal = MySession.MostRecentPollOrdinal Then
                                ' Only the slide polled most recently sets the last score. A poll
                                ' whose slide was later polled again matches no slide and adds
                                ' nothing.
                                MyTeamFilter.TeamLastScore = MySlideScore
                            End If
                        End If
                    Next
                Next
            Next
            ' The recalculated scores and team lists are written back to disk before the session
            ' is returned.
            PutPollingSession(MySession)
        Catch ex As Exception
            HandleException("ReCaclulateFilterTeamScores()", ex)
        End Try
        Return MySession
    End Function

    ''' <summary>
    ''' Scores one team on one slide as the sum of points times the share of the team's responses.
    ''' It reads the slide's current PollOrdinal, so only the slide's newest poll counts.
    ''' </summary>
    Public Function CalculateTeamSlideScore(TargetSession As ARModels.Session, TargetTeamFilter As ARModels.Filter, TargetSlide As ARModels.Slide) As Single
        Dim MyScore As Single = 0
        Try
            Dim MyQuestionAnswerResponseCounts As QuestionAnswerResponseCounts = GetQuestionAnswerResponseCounts(TargetSession.SessionKey, TargetSlide.PollOrdinal, True, TargetTeamFilter.ParticipantKeys)
            If MyQuestionAnswerResponseCounts.TotalResponseCount > 0 Then
                For Each MyAnswerResponseCount As AnswerResponseCount In MyQuestionAnswerResponseCounts.AnswerResponseCounts
                    For Each MyAnswer As ARModels.Answer In TargetSlide.Question.Answers
                        If MyAnswer.AnswerOrdinal = MyAnswerResponseCount.AnswerOrdinal Then
                            ' For example, counts of 1 and 3 on answers worth 0 and 4 give 0 × 1/4
                            ' + 4 × 3/4 = 3. A counted ordinal with no matching answer adds
                            ' nothing but still counts in the total.
                            MyScore += MyAnswer.AnswerPoints * (MyAnswerResponseCount.ResponseCount / MyQuestionAnswerResponseCounts.TotalResponseCount())
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            HandleException("CalculateTeamSlideScore()", ex)
        End Try
        Return MyScore
    End Function

    ''' <summary>
    ''' Returns a new padded list and leaves the caller's list unchanged. "7" becomes "0000007", and
    ''' a key longer than 7 characters throws.
    ''' </summary>
    Private Function NormalizeParticipantKeys(TargetParticipantKeys As BindingList(Of String)) As BindingList(Of String)
        Dim MyResult As New BindingList(Of String)
        Try
            For Each ParticipantKey As String In TargetParticipantKeys
                Select Case ParticipantKey.Length()
                    Case 0
                        ParticipantKey = "0000000"
                    Case 1
                        ParticipantKey = "000000" & ParticipantKey
                    Case 2
                        ParticipantKey = "00000" & ParticipantKey
                    Case 3
                        ParticipantKey = "0000" & ParticipantKey
                    Case 4
                        ParticipantKey = "000" & ParticipantKey
                    Case 5
                        ParticipantKey = "00" & ParticipantKey
                    Case 6
                        ParticipantKey = "0" & ParticipantKey
                    Case Is > LengthOfParticipantKey
                        Throw New Exception("ParticipantKey value can't be greater than " & LengthOfParticipantKey & " characters!")
                End Select
                ' Keys of exactly 7 characters pass through unchanged.
                MyResult.Add(ParticipantKey)
            Next
        Catch ex As Exception
            HandleException("NormalizeFilterParticipantKeys()", ex)
        End Try
        Return MyResult
    End Function

    ''' <summary>
    ''' Builds the same Responses\Poll### path that GetPollResponses builds.
    ''' </summary>
    Private Function PollingSessionPollPathAbsolute(TargetSessionKey As String, TargetPollOrdinal As Integer) As String
        Try
            Return PollingSessionsPathAbsolute & PathDelimiter & SessionFolderNamePrefix & TargetSessionKey & PathDelimiter & ResponsesFolderName & PathDelimiter & PollFileNamePrefix & TargetPollOrdinal.ToString("000")
        Catch ex As Exception
            Throw New Exception("PollingSessionPollPathAbsolute() ", ex)
        End Try
    End Function

#Region " Facility - [Team Score Management] - [Resolve Response File Properties] - [Deserialize Response File] "

    ''' <summary>
    ''' Returns Nothing for a missing file; any read or format failure is rethrown wrapped.
    ''' </summary>
    Private Function DeserializeResponseFromFile(TargetFileName As String) As ARModels.Response
        Try
            If IO.File.Exists(TargetFileName) Then
                Dim MyResult As ARModels.Response
                Using MyFileStream As IO.Stream = IO.File.OpenRead(TargetFileName)
                    Dim MyFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    MyResult = MyFormatter.Deserialize(MyFileStream)
                    MyFileStream.Close()
                End Using
                Return MyResult
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception("Unable to retrieve response. [DeserializeResponseFromFile()] ", ex)
        End Try
    End Function

    ''' <summary>
    ''' Parses the name's "On" date and "@" time fields. For example, "On" followed by yyyyMMdd
    ''' gives year, month and day from positions 0, 4 and 6.
    ''' </summary>
    Private Function ResponseDateTimeFromResponseFileName(TargetResponseFileName As String) As DateTime

        Try
            ' IndexOf finds the first "On" and "@" in whatever string is passed. GetPollResponses
            ' passes the full path returned by GetFiles.
            Dim DateValueText As String = TargetResponseFileName.Substring(TargetResponseFileName.IndexOf(ResponseFileName_TagForDate) + ResponseFileName_TagForDate.Length, ResponseFileName_LengthOfDate)
            Dim TimeValue As String = TargetResponseFileName.Substring(TargetResponseFileName.IndexOf(ResponseFileName_TagForTime) + ResponseFileName_TagForTime.Length, ResponseFileName_LengthOfTime)

            Dim MyYear As String = DateValueText.Substring(0, 4)
            Dim MyMonth As String = DateValueText.Substring(4, 2)
            Dim MyDay As String = DateValueText.Substring(6, 2)
            Dim MyHour As String = TimeValue.Substring(0, 2)
            Dim MyMinute As String = TimeValue.Substring(2, 2)
            Dim MySecond As String = TimeValue.Substring(4, 2)

            ' The digit strings are converted implicitly to Integer. Non-digits or an impossible
            ' date throw, and HandleException rethrows, so every exit either returns or throws.
            Dim MyResult As New DateTime(MyYear, MyMonth, MyDay, MyHour, MyMinute, MySecond)
            Return MyResult
        Catch ex As Exception
            HandleException("ResponseDateTimeFromResponseFileName()", ex)
        End Try

    End Function

#End Region

#End Region

#End Region

#Region " Facility - [Report Slide Responses] "

    ''' <summary>
    ''' Create a CSV with all response details for the polled slides of the specified session
    ''' </summary>
    ''' <param name="TargetSession"></param>
    ''' <param name="ReportFolderPath"></param>
    Public Sub ExportSlideResponseDetails(TargetSession As ARModels.Session, ReportFolderPath As String)
        ' Writes one row for each participant's latest response on each polled slide, into a CSV
        ' named after the session.
        Dim MySlideResponses As BindingList(Of ARModels.Response)
        Dim MyItemOrdinal As Integer = 0
        Const ReportDelimiter As String = ","
        Dim MyRecord As String = String.Empty
        Try
            Dim MyCSV As New CSVLibrary.CSVFile

            Dim MyFileContent As String = String.Empty

            'verify the configured export destination directory
            If Not My.Computer.FileSystem.DirectoryExists(ReportFolderPath) Then My.Computer.FileSystem.CreateDirectory(ReportFolderPath)
            MyCSV.Path = ReportFolderPath

            'Set up the report file name for the session
            MyCSV.FileName = TargetSession.SessionName & ".csv"
            ' The five header columns, and every record, end with a trailing delimiter.
            MyCSV.Header = ""
            MyCSV.Header += "Question" & ReportDelimiter

            MyCSV.Header += "Keypad" & ReportDelimiter
            MyCSV.Header += "SerialNumber" & ReportDelimiter
            MyCSV.Header += "Response" & ReportDelimiter
            MyCSV.Header += "PollingClosed" & ReportDelimiter

            For Each MySlide As ARModels.Slide In TargetSession.Slides
                ' Only slides with a PollOrdinal above 0 have been polled. Each slide reports its
                ' newest poll only.
                If MySlide.PollOrdinal > 0 Then
                    ' The Question column numbers polled slides 1, 2, 3 in slide order, not by
                    ' poll ordinal.
                    MyItemOrdinal += 1
                    MyRecord &= MyItemOrdinal & ReportDelimiter
                    ' Responses are rebuilt from file names, so keys come out zero-padded to 7
                    ' characters.
                    MySlideResponses = GetPollResponses(TargetSession.SessionKey, MySlide.PollOrdinal, False, New BindingList(Of String), False)

                    For Each MySlideResponse In MySlideResponses
                        MyRecord = ""
                        MyRecord &= MyItemOrdinal & ReportDelimiter
                        MyRecord &= MySlideResponse.KeypadID & ReportDelimiter
                        MyRecord &= MySlideResponse.ParticipantKey & ReportDelimiter
                        MyRecord &= MySlideResponse.SelectedAnswerOrdinal & ReportDelimiter
                        ' The PollingClosed column holds the response's write time from the file
                        ' name, converted to text by the current culture.
                        MyRecord &= MySlideResponse.RecordedDateTime & ReportDelimiter
                        MyCSV.Records.Add(MyRecord)
                    Next
                End If
            Next

            ' Nothing is written until every polled slide has been read, so a failure on any slide
            ' leaves no file.
            MyCSV.SaveRecordsAsFile(True)

        Catch ex As Exception
            HandleException("ExportSlideResponseDetails()", ex)
        End Try
    End Sub
#End Region

End Class
