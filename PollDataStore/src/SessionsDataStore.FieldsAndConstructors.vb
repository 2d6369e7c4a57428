' Sets up the sessions data store and builds the names it uses to lay out session data on disk and
' in storage. The constructors pass account and location settings to GenericDataStore, choose the
' repository, and store proxy settings that each ProxyAwareWebClient created here reuses. The
' folder-name helpers nest from subscription and app, through the session-type folder, down to one
' session, and then to its response or participant folders; SessionFolderAbsolutePath puts the
' local cache root in front of that. The file-name helpers encode keys into fixed-width names
' whose offsets the Rsp_ and Txt_ fields record, and the converters build view models from the
' session and the repository's participants.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.IO
Imports Newtonsoft.Json

Imports LoggingLibrary
Imports MelreTor.ViewModels.Polling
Imports MelreTor.ViewModels.Template
Imports PollModels
Imports CloudVoteAPIClientLibrary
Imports System.Linq
Imports AzureBlobLibrary
Imports AzureMediaServicesLibrary
Imports CloudVotePathsLocator

Imports ProxyAwareComponents

Partial Public Class SessionsDataStore
       Inherits GenericDataStore

#Region "Fields"

	''' <summary>
	''' Fixed name segments for folders and file prefixes. They are joined with
	''' DataStorePathDelimiter by the path helpers below, so changing one moves where existing data
	''' is looked up.
	''' </summary>
	Private DataStoreSubscriptionFileNamePrefix As String = "Subscription"
	Private DataStoreMediaFolderName As String = "Med"
	Private DataStoreMasterSessionFolderName As String = "Mas"
	Private DataStorePollingSessionFolderName As String = "Pol"
	Private DataStoreTemplateSessionFolderName As String = "Tem"
	Private DataStoreMasterSessionArchiveFolderName As String = "AMas"
	Private DataStoreMasterSessionRecycleFolderName As String = "RMas"
	Private DataStoreArchivedTemplateSessionFolderName As String = "ATem"
	Private DataStoreRecycleTemplateSessionFolderName As String = "RTem"
	Private DataStoreSoftDeletedTemplateSessionFolder As String = "SDTem"
	Private DataStoreArchivedPollingSessionFolderName As String = "APol"
	Private DataStoreRecyclePollingSessionFolderName As String = "RPol"
	Private DataStoreSoftDeletedPollingSessionFolder As String = "SDPol"
	Private DataStoreSessionFolderNamePrefix As String = "Ses"
	Private DataStoreSessionFileNamePrefix As String = "Session"
	Private DataStoreSessionResourcesFolderName As String = "Res"
	Private DataStoreSessionReportsFolderName As String = "Rpt"
	Private DataStoreReportFileNamePrefix As String = "Report"
	Private DataStorePollingSummaryFileName As String = "PollingSummary.docx"
	Private DataStoreSessionResponsesFolderName As String = "Rsp"
	Private DataStorePollFolderNamePrefix As String = "Poll"
	Private DataStoreSessionParticipantsFolderName As String = "Par"
	Private DataStoreParticipantFileNamePrefix As String = "Participant"
	Private DataStoreSessionTextMessagesFolderName As String = "Txt"
	Private DataStoreTextMessageFileNamePrefix As String = "TextMessage"
	Private DataStoreSessionAuthenticationInfoFileNamePrefix As String = "SessionAuthenticationInfo"
	Private DataStoreSessionPollingInfoFileNamePrefix As String = "SessionPollingInfo"
	Private DataStoreSessionSlideBackgroundFileNamePrefix As String = "Background"
	''' <summary>
	''' Stored in place of a metadata value that is Nothing or turns into an empty string, so a
	''' metadata entry is never left blank.
	''' </summary>
	Private MetaDataWhenValueIsNothing As String = "#Nothing#"
	''' <summary>
	''' The Rsp_ offsets describe the name built by ResponseToDataStoreFileName: the participant key
	''' starts at 11 and is 7 long. The keypad ID starts at 11+7+17+3 = 38 and is 4 long. The answer
	''' ordinal starts at 38+4+3 = 45 and is 2 long.
	''' </summary>
	Private Rsp_IndexToParticipantKey As Integer = "Participant".Length
	Private Rsp_LengthOfParticipantKey As Integer = "1234567".Length
	''' <summary>
	''' These offsets hold only while the participant key is at most seven characters and the keypad
	''' ID at most four, because PadLeft widens short values but never shortens long ones.
	''' </summary>
	Private Rsp_IndexToKeypadID As Integer = "Participant1234567OnYYYYMMDD@HHMMSSPad".Length
	Private Rsp_LengthOfKeypadID As Integer = "1234".Length
	Private Rsp_IndexToSelectedAnswerOrdinal As Integer = "Participant1234567OnYYYYMMDD@HHMMSSPadXXXXRsp".Length
	Private Rsp_LengthOfSelectedAnswerOrdinal As Integer = "12".Length
	''' <summary>
	''' For text-message names, the six-character key starts right after the 11-character
	''' "TextMessage" prefix. The participant key offset is the length of the "Participant" prefix,
	''' also 11.
	''' </summary>
	Private Txt_IndexToTextMessageKey As Integer = DataStoreTextMessageFileNamePrefix.Length
	Private Txt_LengthOfTextMessageKey As Integer = "123456".Length
	Private Txt_IndexToParticipantKey As Integer = DataStoreParticipantFileNamePrefix.Length
	Private Txt_LengthOfParticipantKey As Integer = "1234567".Length
	''' <summary>
	''' Used only to fetch the system-generated tags when SystemGeneratedTags is still Nothing.
	''' </summary>
	Private _CloudVoteAPIClientObj As CloudVoteAPIClient = New CloudVoteAPIClient()
	Private _LocalRootFolder As String = PathsLocator.GetFolderPath(PathsLocator.LocationNames.LocalAppData)
	''' <summary>
	''' Proxy settings handed unchanged to every ProxyAwareWebClient in the download methods. Their
	''' defaults are auto proxy and default credentials with empty address, port and login.
	''' </summary>
	Private _IsAutoProxy As Boolean = True
	Private _proxyAddress As String = ""
	Private _port As String = ""
	Private _username As String = ""
	Private _passwd As String = ""
	Private _UseDefaultCreds As Boolean = True
	Private _Loger As Logging = New Logging("SessionsDataStore")

#End Region

#Region "Constructors"

	''' <summary>
	''' Uses the base class's parameterless constructor, so the proxy fields keep their defaults and
	''' a new LiteDBRepository is opened.
	''' </summary>
	Public Sub New()
		_Repo = New LiteDBRepository(New Logging("Litedb"))
	End Sub

	''' <summary>
	''' Base constructor with account name and key only. Location, version and cache root are left
	''' to GenericDataStore.
	''' </summary>
	Public Sub New(TargetStorageAccountName As String, TargetStorageAccountKey As String, isAutoProxy As Boolean, Optional proxyAddress As String = "", Optional port As String = "", Optional username As String = "", Optional passwd As String = "", Optional useDefaultCreds As Boolean = True)
		MyBase.New(TargetStorageAccountName, TargetStorageAccountKey)
		_Repo = New LiteDBRepository(New Logging("Litedb"))
		_IsAutoProxy = isAutoProxy
		_proxyAddress = proxyAddress
		_port = port
		_username = username
		_passwd = passwd
		_UseDefaultCreds = useDefaultCreds
	End Sub

	''' <summary>
	''' Only this overload takes the repository from the caller; the others open their own
	''' LiteDBRepository.
	''' </summary>
	Public Sub New(Repository As IRepository, TargetStorageAccountName As String, TargetStorageAccountKey As String, TargetDataStoreLocation As GenericDataStore.DataStoreLocationEnumeration, TargetDataStoreVersion As String, isAutoProxy As Boolean, Optional proxyAddress As String = "", Optional port As String = "", Optional username As String = "", Optional passwd As String = "", Optional useDefaultCreds As Boolean = True)
		MyBase.New(TargetStorageAccountName, TargetStorageAccountKey, TargetDataStoreLocation, TargetDataStoreVersion)
		_Repo = Repository
		_IsAutoProxy = isAutoProxy
		_proxyAddress = proxyAddress
		_port = port
		_username = username
		_passwd = passwd
		_UseDefaultCreds = useDefaultCreds
	End Sub

	''' <summary>
	''' Also passes a local cache root path to the base class, which SessionsDataStoreRootFolderName
	''' later reads back as LocalCacheRootPath.
	''' </summary>
	Public Sub New(TargetStorageAccountName As String, TargetStorageAccountKey As String, TargetDataStoreLocation As GenericDataStore.DataStoreLocationEnumeration, TargetDataStoreVersion As String, TargetLocalCacheRootPath As String, isAutoProxy As Boolean, Optional proxyAddress As String = "", Optional port As String = "", Optional username As String = "", Optional passwd As String = "", Optional useDefaultCreds As Boolean = True)
		MyBase.New(TargetStorageAccountName, TargetStorageAccountKey, TargetDataStoreLocation, TargetDataStoreVersion, TargetLocalCacheRootPath)
		_Repo = New LiteDBRepository(New Logging("Litedb"))
		_IsAutoProxy = isAutoProxy
		_proxyAddress = proxyAddress
		_port = port
		_username = username
		_passwd = passwd
		_UseDefaultCreds = useDefaultCreds
	End Sub

	''' <summary>
	''' Called by the base class as a per-store setup hook.
	''' </summary>
	Friend Overrides Sub SpecificConstructor()
		Try
			Select Case DataStoreVersion
				' Only when DataStoreVersion equals _LocalPathRelativeToRoot are the container and
				' the cache subfolder set to "sessions". For any other version they keep their
				' base values.
				Case _LocalPathRelativeToRoot
					AzureRootContainer = "sessions"
					LocalCacheRootPathCallerSpecificSubFolder = "sessions"
			End Select
			' The media services name and key are set whatever the version.
			MediaServicesAccountName = "cloudvote1"
			MediaServicesAccountKey = "<media-services-account-key>"
		Catch ex As Exception
			HandleException("SessionsDataStore.SpecificConstructor()", ex)
		End Try
	End Sub

#End Region

#Region "ViewModel Conversion"

	''' <summary>
	''' Builds the polled-data view model for one session from the passed Session plus the
	''' repository's participant list. If sessionData is Nothing, it returns an empty
	''' PolledDataViewModel, but participants and tags are still loaded first.
	''' </summary>
	Private Function GetPolledDataViewModelFromLocalStore(targetSubscriptionId As Integer, targetSubscriptionKey As String, targetAppID As String, targetSessionKey As String, sessionData As Session, state As Session.SessionState) As PolledDataViewModel
		Dim polledData As PolledDataViewModel

		polledData = New PolledDataViewModel

		Dim participantData As BindingList(Of Participant) = New BindingList(Of Participant)(_Repo.GetParticipants(targetSubscriptionKey, targetAppID, targetSessionKey, state))
		' Loads the system tags once; later calls reuse the cached list.
		SystemGeneratedTags = If(SystemGeneratedTags, _CloudVoteAPIClientObj.GetSystemGeneratedTags())

		If sessionData IsNot Nothing Then
			With polledData
				' EndDate reuses LastModifiedDate, so the end date is the last edit time rather
				' than a separate field.
				.EndDate = sessionData.LastModifiedDate
				' Slides are always resolved as a polling session, whatever session type was
				' stored.
				.PolledSlidesViewModel = ToPolledSlidesViewModel(sessionData, targetSubscriptionKey, targetAppID, targetSessionKey, Session.SessionTypeEnumeration.PollingSession, state)
				If participantData IsNot Nothing Then
					.PollingParticipantsViewModel = ToPollingParticipants(participantData)
				End If
				' The message list always starts empty here.
				.PollingSessionMessagesViewModel = New List(Of PollingSessionMessageViewModel)
				.StartDate = sessionData.DatePollStarted ' in Session class

				If Not String.IsNullOrEmpty(sessionData.TemplateSessionKey) Then
					' CInt needs a numeric key; a non-numeric TemplateSessionKey throws here.
					.TemplateId = CInt(sessionData.TemplateSessionKey) ' in Session class
				End If

				.IsArchived = state.Equals(Session.SessionState.Archived)

				.LastModifiedDate = sessionData.LastModifiedDate

				' Tags are converted only when the session has tags and the system tag list has
				' entries. If SystemGeneratedTags is Nothing, the null-conditional test gives
				' Nothing, which If treats as False.
				If sessionData.Tags.Count > 0 Then
					If SystemGeneratedTags?.Count > 0 Then
						.PollingSessionTagAddViewModel = ToPollingDataTag(sessionData.Tags, targetSubscriptionId)
					End If
				End If
			End With
		End If

		Return polledData
	End Function

	''' <summary>
	''' Copies name, dates and slides from a polling session into a template upload model. A Nothing
	''' session gives an empty model.
	''' </summary>
	Private Function GetTemplateViewModelFromLocalStoreUsingPollSession(targetSubscriptionKey As String, targetAppID As String, targetSessionKey As String, sessionData As Session, state As Session.SessionState) As TemplateUploadViewModel
		Dim templateSession As TemplateUploadViewModel = New TemplateUploadViewModel
		If sessionData IsNot Nothing Then
			templateSession.TemplateName = sessionData.SessionName
			templateSession.CreatedDate = sessionData.CreatedDate
			templateSession.LastModifiedDate = sessionData.LastModifiedDate
			' Slide paths are resolved as polling session paths, with the given state.
			templateSession.Slides = ToSlidesViewModel(sessionData.Slides, targetSubscriptionKey, targetAppID, targetSessionKey, Session.SessionTypeEnumeration.PollingSession, state)
		End If

		Return templateSession
	End Function

#End Region

#Region "Private Methods"

	''' <summary>
	''' Example: Nothing or an object whose ToString is "" gives "#Nothing#", and 5 gives "5".
	''' </summary>
	Private Function ToMetaDataValue(Value As Object) As String
		Dim metaDataValue As String = MetaDataWhenValueIsNothing

		Try
			If Value IsNot Nothing AndAlso Value.ToString() <> "" Then
				metaDataValue = Value.ToString()
			End If
		Catch ex As Exception
			Throw New Exception("Problem meta data value from [" & Value & "]. [ToMetaDataValue()] ", ex)
		End Try

		Return metaDataValue
	End Function

	''' <summary>
	''' Turns every delimiter of the other style into DataStorePathDelimiter. With "/" as the
	''' delimiter, "a\b/c" becomes "a/b/c".
	''' </summary>
	Private Function NormalizeFolderDelimiters(TargetPathValue As String) As String
		Dim normalizedPath As String = String.Empty

		Try
			Dim otherDelimiter As String
			If DataStorePathDelimiter = "/" Then
				otherDelimiter = "\"
			Else
				otherDelimiter = "/"
			End If
			normalizedPath = TargetPathValue.Replace(otherDelimiter, DataStorePathDelimiter)
		Catch ex As Exception
			Throw New Exception("Problem encountered normailzing path's delimiter: " & TargetPathValue, ex)
		End Try

		Return normalizedPath
	End Function

	''' <summary>
	''' Downloads each slide's image one after another with a single client. An exception from
	''' DownloadFile is not caught, so the client is disposed and the remaining slides are skipped.
	''' </summary>
	Private Sub DownloadSlideImages(ByRef templateSession As Session, downloadTempPath As String)
		' create the folder if not exists
		CreateDirectoryPath(downloadTempPath)

		Dim arr As String() = Nothing
		Using client As ProxyAwareWebClient = New ProxyAwareWebClient(_IsAutoProxy, _proxyAddress, _port, _username, _passwd, _UseDefaultCreds)
			For Each item As Slide In templateSession.Slides
				If Not String.IsNullOrEmpty(item.SlideImageURL) Then
					' Example: ".../img/abc.png?sig=x" gives the file "Slideabc.png" in
					' downloadTempPath.
					arr = item.SlideImageURL.Split("/"c)
					' The local name is "Slide" plus the last URL segment up to the first "?".
					' A URL with no query string keeps its whole last segment.
					' Slides whose URLs share a last segment write to the same file.
					client.DownloadFile(New Uri(item.SlideImageURL), downloadTempPath & "Slide" & arr(arr.Count - 1).Split("?"c)(0))
				End If
			Next
		End Using
	End Sub

	''' <summary>
	''' Same flow as DownloadSlideImages, but for SlideVideoUrl.
	''' </summary>
	Private Sub DownloadSlideVideos(ByRef templateSession As Session, downloadTempPath As String)
		' create the folder if not exists
		CreateDirectoryPath(downloadTempPath)

		Dim arr As String() = Nothing
		Using client As ProxyAwareWebClient = New ProxyAwareWebClient(_IsAutoProxy, _proxyAddress, _port, _username, _passwd, _UseDefaultCreds)
			For Each item As Slide In templateSession.Slides
				If Not String.IsNullOrEmpty(item.SlideVideoUrl) Then
					arr = item.SlideVideoUrl.Split("/"c)
					' Same naming rule as the slide images.
					' downloadTempPath must end with a delimiter because it is joined by plain
					' concatenation.
					client.DownloadFile(New Uri(item.SlideVideoUrl), downloadTempPath & "Slide" & arr(arr.Count - 1).Split("?"c)(0))
				End If
			Next
		End Using
	End Sub

	''' <summary>
	''' Same flow as DownloadSlideImages, but for SlideAudioUrl. Files go to the same folder, so an
	''' audio file with the same last segment as an image replaces it.
	''' </summary>
	Private Sub DownloadSlideAudios(ByRef templateSession As Session, downloadTempPath As String)
		' create the folder if not exists
		CreateDirectoryPath(downloadTempPath)

		Dim arr As String() = Nothing
		Using client As ProxyAwareWebClient = New ProxyAwareWebClient(_IsAutoProxy, _proxyAddress, _port, _username, _passwd, _UseDefaultCreds)
			For Each item As Slide In templateSession.Slides
				If Not String.IsNullOrEmpty(item.SlideAudioUrl) Then
					arr = item.SlideAudioUrl.Split("/"c)
					' Same naming rule as the slide images.
					client.DownloadFile(New Uri(item.SlideAudioUrl), downloadTempPath & "Slide" & arr(arr.Count - 1).Split("?"c)(0))
				End If
			Next
		End Using
	End Sub

	''' <summary>
	''' Joins the two parts without a delimiter, so LocalPathRelativeToRoot must supply its own
	''' leading separator if one is needed.
	''' </summary>
	Private Function SessionsDataStoreRootFolderName() As String
		Dim sessionRootFolder As String = ""

		Try
			sessionRootFolder = LocalCacheRootPath & LocalPathRelativeToRoot
		Catch ex As Exception
			HandleException("SessionsDataStoreRootFolderName()", ex)
		End Try

		Return sessionRootFolder
	End Function

	''' <summary>
	''' Absolute local folder of one session: the store root, a delimiter, then the relative path
	''' from DataStoreSessionFolderName.
	''' </summary>
	Private Function SessionFolderAbsolutePath(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As Session.SessionTypeEnumeration, Optional State As Session.SessionState = Session.SessionState.Active) As String
		Dim absolutePath As String = ""

		Try
			absolutePath = SessionsDataStoreRootFolderName() & DataStorePathDelimiter
			absolutePath &= DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, State)
		Catch ex As Exception
			HandleException("SessionFolderAbsolutePath()", ex)
		End Try

		Return absolutePath
	End Function

	''' <summary>
	''' Relative path made of the subscription prefix plus key, the app prefix plus ID, the folder
	''' for this session type and state, and then "Ses" plus the session key, all joined by
	''' DataStorePathDelimiter. With "/" and session key 12, it ends in ".../Ses12". If
	''' HandleException returns, the caller gets whatever was built so far.
	''' </summary>
	Private Function DataStoreSessionFolderName(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As Session.SessionTypeEnumeration, Optional State As Session.SessionState = Session.SessionState.Active) As String
		Dim folderName As String = ""

		Try
			folderName = DataStoreSubscriptionFolderNamePrefix & TargetSubscriptionKey & DataStorePathDelimiter & DataStoreAppFolderNamePrefix & TargetAppID & DataStorePathDelimiter
			folderName &= GetSessionFolderName(TargetSessionType, State)
			folderName = folderName & DataStorePathDelimiter & DataStoreSessionFolderNamePrefix & TargetSessionKey
		Catch ex As Exception
			HandleException("DataStoreSessionFolderName()", ex)
		End Try

		Return folderName
	End Function

	''' <summary>
	''' Same path as DataStoreSessionFolderName but stops at the session-type folder, with no
	''' trailing delimiter, so it names the parent of all sessions of that type and state.
	''' </summary>
	Private Function DataStoreSessionsRootFolderName(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionType As Session.SessionTypeEnumeration, Optional State As Session.SessionState = Session.SessionState.Active) As String
		Dim folderName As String = ""

		Try
			folderName = DataStoreSubscriptionFolderNamePrefix & TargetSubscriptionKey & DataStorePathDelimiter & DataStoreAppFolderNamePrefix & TargetAppID & DataStorePathDelimiter
			folderName &= GetSessionFolderName(TargetSessionType, State)
		Catch ex As Exception
			HandleException("DataStoreSessionsRootFolderName()", ex)
		End Try

		Return folderName
	End Function

	Private Function SessionKeyToDataStoreFileName(TargetSessionKey As String) As String
		Dim fileName As String = ""

		Try
			' Example: session key "12" gives "Session12." followed by DataStoreFileExtension.
			fileName = DataStoreSessionFileNamePrefix & TargetSessionKey & "." & DataStoreFileExtension
		Catch ex As Exception
			HandleException("SessionKeyToDataStoreFileName()", ex)
		End Try

		Return fileName
	End Function

	Private Function DataStorePollFolderName(TargetPollID As String) As String
		Dim folderName As String = ""

		Try
			folderName = DataStorePollFolderNamePrefix & TargetPollID
		Catch ex As Exception
			HandleException("DataStorePollFolderName()", ex)
		End Try

		Return folderName
	End Function

	Private Function ResponseToDataStoreFileName(TargetResponse As Response) As String
		Dim fileName As String = ""

		Try
			Dim dateFormat As String = "OnyyyyMMdd@HHmmss"
			If TargetResponse.ParticipantKey Is Nothing Then
				' Sets the key on the passed Response itself, not a copy, so the caller sees
				' "0000000" afterwards.
				TargetResponse.ParticipantKey = "0000000"
			End If
			' Example: participant "42", keypad "7" and ordinal 3 give "Participant0000042On",
			' then the recorded date and time as yyyyMMdd@HHmmss, then "Pad0007Rsp03." and the
			' extension, which matches the Rsp_ offsets.
			fileName = "Participant" & TargetResponse.ParticipantKey.PadLeft(7, "0"c) & TargetResponse.RecordedDateTime.ToString(dateFormat) & "Pad" & TargetResponse.KeypadID.PadLeft(4, "0"c) & "Rsp" & TargetResponse.SelectedAnswerOrdinal.ToString("00") & "." & DataStoreFileExtension
		Catch ex As Exception
			HandleException("ResponseToDataStoreFileName()", ex)
		End Try

		Return fileName
	End Function

	Private Function DataStoreResponsePollFolderName(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetPollID As Integer) As String
		Dim folderName As String = ""

		Try
			' Response folders always resolve under the active polling session, because no state
			' parameter is taken.
			folderName = DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)
			' Appends "Rsp" and then "Poll" plus the poll ID, so poll 5 of session 12 ends in
			' ".../Ses12/Rsp/Poll5" when the delimiter is "/".
			folderName = folderName & DataStorePathDelimiter & DataStoreSessionResponsesFolderName & DataStorePathDelimiter & DataStorePollFolderNamePrefix & CStr(TargetPollID)
		Catch ex As Exception
			HandleException("DataStoreResponsePollFolderName()", ex)
		End Try

		Return folderName
	End Function

	Private Function ParticipantToDataStoreFileName(TargetParticipant As Participant) As String
		Dim fileName As String = ""

		Try
			' The participant key is used as given, without the padding used in response names.
			fileName = DataStoreParticipantFileNamePrefix & TargetParticipant.ParticipantKey & "." & DataStoreFileExtension
		Catch ex As Exception
			HandleException("ParticipantToDataStoreFileName()", ex)
		End Try

		Return fileName
	End Function

	Private Function DataStoreParticipantFolderName(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, Optional State As Session.SessionState = Session.SessionState.Active) As String
		Dim folderName As String = ""

		Try
			' Participants always sit in "Par" under the polling session folder for the given
			' state.
			folderName = DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, State)
			folderName = folderName & DataStorePathDelimiter & DataStoreSessionParticipantsFolderName
		Catch ex As Exception
			HandleException("DataStoreParticipantFolderName()", ex)
		End Try

		Return folderName
	End Function

#End Region

End Class
