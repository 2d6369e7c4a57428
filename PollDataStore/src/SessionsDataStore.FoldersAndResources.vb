' Part of SessionsDataStore that locates and moves session folders, session resources, media
' assets and participant records, either on local disk or in blob storage depending on
' DataStoreLocation. Folder paths are built from the subscription key, app ID, session type and
' session state. Moves between the active, archived, soft-deleted and recycle folders build a
' source path for one state, derive the destination by string replacement of the state folder
' name, and hand both to TryMoveDirectory. Listing, renaming and participant calls go first to
' _Repo, and in cloud mode the matching files are then mirrored with upload or download helpers.
' Nearly every method catches exceptions, passes them to HandleException, and returns whatever
' default its result variable still holds.
Imports System.ComponentModel
Imports System.IO
Imports AzureBlobLibrary
Imports AzureMediaServicesLibrary
Imports LoggingLibrary
Imports PollModels
Imports Newtonsoft.Json
Imports PollDataStore.SessionsDataStore

Partial Public Class SessionsDataStore
	Inherits GenericDataStore

#Region "Properties"

#End Region

#Region "ISessionsDataStore Implementation"

#Region "IDownloaderCloudSaving Implementation"
	''' <summary>
	''' Builds a header list by scanning every blob header and fully deserializing each matching
	''' session file, so the cost grows with the number of blobs in the container, not only with the
	''' matching sessions.
	''' </summary>
	Private Function GetSessionHeadersFromCloudDataStore(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionType As Session.SessionTypeEnumeration) As BindingList(Of SessionHeader)
		Dim _Result As New BindingList(Of SessionHeader)
		Dim _SessionHeader As SessionHeader
		Dim _SessionKey As String = String.Empty

		Try
			Dim _SessionTypeFolderName As String = String.Empty
			Dim start = System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name
			' A session type outside these three cases leaves the folder name empty, so the path
			' filter below then matches any blob under the subscription and app folders.
			Select Case TargetSessionType
				Case Session.SessionTypeEnumeration.MasterSession
					_SessionTypeFolderName = DataStoreMasterSessionFolderName
				Case Session.SessionTypeEnumeration.TemplateSession
					_SessionTypeFolderName = DataStoreTemplateSessionFolderName
				Case Session.SessionTypeEnumeration.PollingSession
					_SessionTypeFolderName = DataStorePollingSessionFolderName
			End Select

			' Any exception inside this loop, including one from a single bad session file, ends
			' the scan; the headers added before it are still returned after HandleException.
			For Each _Session In MyBlobManager.GetBlobHeaders
				' The path test is a substring Contains, not an anchored prefix match. The file
				' must contain the session prefix and end with DataStoreFileExtension; a file name
				' shorter than the extension makes Substring throw, which ends the scan through
				' the Catch.
				If _Session.BlobPathRelativeToRoot.Contains(DataStoreSubscriptionFolderNamePrefix & TargetSubscriptionKey & DataStorePathDelimiter & DataStoreAppFolderNamePrefix & TargetAppID & DataStorePathDelimiter & _SessionTypeFolderName) AndAlso _Session.BlobFileName.Contains(DataStoreSessionFileNamePrefix) AndAlso _Session.BlobFileName.Substring(_Session.BlobFileName.Length - Len(DataStoreFileExtension)) = DataStoreFileExtension Then
					' The key is the text between the prefix and the last dot. For example, with
					' an 8-character prefix and the last dot at index 12, Substring(8, 12 - 8)
					' gives the 4 characters at indexes 8 to 11.
					_SessionKey = _Session.BlobFileName.Substring(Len(DataStoreSessionFileNamePrefix), _Session.BlobFileName.LastIndexOf(".") - Len(DataStoreSessionFileNamePrefix))
					' Sessions are always reloaded in the Active state here, whatever folder they
					' were found in.
					_SessionHeader = DeserializeSessionFromDataStore(TargetSubscriptionKey, TargetAppID, _SessionKey, TargetSessionType, Session.SessionState.Active).ToSessionHeader
					_Result.Add(_SessionHeader)
				End If
			Next
		Catch ex As Exception
			HandleException("GetSessionHeadersFromCloudDataStore()", ex)
		End Try
		Return _Result
	End Function
	''' <summary>
	''' Maps a session type and state to the folder name for that combination; an unrecognised type
	''' returns an empty string.
	''' </summary>
	Private Function GetSessionFolderName(sessionType As Session.SessionTypeEnumeration, state As Session.SessionState) As String
		Dim result As String = String.Empty
		Select Case sessionType
			Case Session.SessionTypeEnumeration.TemplateSession
				result = GetTemplateSessionFolderName(state)
			Case Session.SessionTypeEnumeration.PollingSession
				result = GetPollingSessionFolderName(state)
			Case Session.SessionTypeEnumeration.MasterSession
				result = GetMasterSessionFolderName(state)
		End Select
		Return result
	End Function
	''' <summary>
	''' Master sessions use one folder name; the state argument does not change the result.
	''' </summary>
	Private Function GetMasterSessionFolderName(state As Session.SessionState) As String
		Return DataStoreMasterSessionFolderName
	End Function
	''' <summary>
	''' Any state not listed here, for example a future enum value, falls back to the active polling
	''' folder rather than failing.
	''' </summary>
	Private Function GetPollingSessionFolderName(state As Session.SessionState) As String
		Dim result As String
		Select Case state
			Case Session.SessionState.Active
				result = DataStorePollingSessionFolderName
			Case Session.SessionState.Archived
				result = DataStoreArchivedPollingSessionFolderName
			Case Session.SessionState.SoftDeleted
				result = DataStoreSoftDeletedPollingSessionFolder
			Case Session.SessionState.Recycled
				result = DataStoreRecyclePollingSessionFolderName
			Case Else
				result = DataStorePollingSessionFolderName
		End Select
		Return result
	End Function
	''' <summary>
	''' Same mapping as the polling version but with template folder names, including the fallback
	''' to the active folder for unlisted states.
	''' </summary>
	Private Function GetTemplateSessionFolderName(state As Session.SessionState) As String
		Dim result As String
		Select Case state
			Case Session.SessionState.Active
				result = DataStoreTemplateSessionFolderName
			Case Session.SessionState.Archived
				result = DataStoreArchivedTemplateSessionFolderName
			Case Session.SessionState.SoftDeleted
				result = DataStoreSoftDeletedTemplateSessionFolder
			Case Session.SessionState.Recycled
				result = DataStoreRecycleTemplateSessionFolderName
			Case Else
				result = DataStoreTemplateSessionFolderName
		End Select
		Return result
	End Function
	''' <summary>
	''' Delegates entirely to the repository; if it throws, the caller gets the empty list created
	''' here instead of Nothing.
	''' </summary>
	Public Function GetSessionListFromDataStore(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionType As Session.SessionTypeEnumeration, State As Session.SessionState) As List(Of String)
		Dim _Result As New List(Of String)

		Try
			_Result = _Repo.GetSessionList(TargetSubscriptionKey, TargetAppID, TargetSessionType, State)
		Catch ex As Exception
			HandleException("GetSessionListFromDataStore", ex)
		End Try
		Return _Result
	End Function
	''' <summary>
	''' Moves a session folder from its archived location to its soft-deleted location. The source
	''' is built for the Archived state, and the destination swaps the archived folder name for the
	''' soft-deleted one.
	''' </summary>
	Private Sub MoveArchivedSessionToSoftDeleted(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As Session.SessionTypeEnumeration)
		Try
			Dim _SourceSessionFolder As String = String.Empty
			Dim _DestinationSessionFolder As String = String.Empty

			_SourceSessionFolder = SessionsDataStoreRootFolderName
			_SourceSessionFolder = _SourceSessionFolder & DataStorePathDelimiter & DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Archived)
			_Loger.LogInformation("MoveArchivedSessionToSoftDeleted", "SourceFolderPath: " & _SourceSessionFolder)

			Select Case TargetSessionType
				Case Session.SessionTypeEnumeration.MasterSession
					' String.Replace swaps every occurrence of the archived folder name in the
					' full path, not just the final segment. If the name is not found, the
					' destination equals the source.
					_DestinationSessionFolder = _SourceSessionFolder.Replace(DataStoreArchivedPollingSessionFolderName, DataStoreSoftDeletedPollingSessionFolder)
				Case Session.SessionTypeEnumeration.TemplateSession
					_DestinationSessionFolder = _SourceSessionFolder.Replace(DataStoreArchivedTemplateSessionFolderName, DataStoreSoftDeletedTemplateSessionFolder)
				Case Session.SessionTypeEnumeration.PollingSession
					_DestinationSessionFolder = _SourceSessionFolder.Replace(DataStoreArchivedPollingSessionFolderName, DataStoreSoftDeletedPollingSessionFolder)
			End Select
			_Loger.LogInformation("MoveArchivedSessionToSoftDeleted", "DestinationFolderPath: " & _DestinationSessionFolder)

			TryMoveDirectory(_SourceSessionFolder, _DestinationSessionFolder)
		Catch dirEx As DirectoryNotFoundException
			_Loger.LogException("MoveArchivedSessionToSoftDeleted", dirEx)
			'Do not trap this - attempts to remove an already empty or non-existing folder
		Catch ex As Exception
			HandleException("MoveArchivedSessionToSoftDeleted()", ex)
		End Try

	End Sub
	''' <summary>
	''' Reverse of MoveArchivedSessionToSoftDeleted: the source is built for the SoftDeleted state
	''' and the soft-deleted folder name is replaced by the archived one.
	''' </summary>
	Private Sub MoveSoftDeletedSessionToArchive(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As Session.SessionTypeEnumeration)
		Try
			Dim _SourceSessionFolder As String = String.Empty
			Dim _DestinationSessionFolder As String = String.Empty

			_SourceSessionFolder = SessionsDataStoreRootFolderName

			_SourceSessionFolder = _SourceSessionFolder & DataStorePathDelimiter & DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.SoftDeleted)
			_Loger.LogInformation("MoveSoftDeletedSessionToArchive", "SourceFolderPath: " & _SourceSessionFolder)

			Select Case TargetSessionType
				Case Session.SessionTypeEnumeration.MasterSession
					_DestinationSessionFolder = _SourceSessionFolder.Replace(DataStoreSoftDeletedPollingSessionFolder, DataStoreArchivedPollingSessionFolderName)
				Case Session.SessionTypeEnumeration.TemplateSession
					_DestinationSessionFolder = _SourceSessionFolder.Replace(DataStoreSoftDeletedTemplateSessionFolder, DataStoreArchivedTemplateSessionFolderName)
				Case Session.SessionTypeEnumeration.PollingSession
					_DestinationSessionFolder = _SourceSessionFolder.Replace(DataStoreSoftDeletedPollingSessionFolder, DataStoreArchivedPollingSessionFolderName)
			End Select
			_Loger.LogInformation("MoveSoftDeletedSessionToArchive", "DestinationFolderPath: " & _DestinationSessionFolder)

			TryMoveDirectory(_SourceSessionFolder, _DestinationSessionFolder)
		Catch dirEx As DirectoryNotFoundException
			_Loger.LogException("MoveSoftDeletedSessionToArchive", dirEx)
			'Do not trap this - attempts to remove an already empty or non-existing folder
		Catch ex As Exception
			HandleException("MoveSoftDeletedSessionToArchive()", ex)
		End Try

	End Sub
	''' <summary>
	''' Moves an active session folder into its archived location by building the Active-state path
	''' and replacing the active folder name with the archive folder name for the session type.
	''' </summary>
	Private Sub MoveSessionFolderToArchive(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As Session.SessionTypeEnumeration)
		Try
			Dim _SourceSessionFolder As String = String.Empty
			Dim _DestinationSessionFolder As String = String.Empty

			_SourceSessionFolder = SessionsDataStoreRootFolderName

			_SourceSessionFolder = _SourceSessionFolder & DataStorePathDelimiter & DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Active)

			Select Case TargetSessionType
				Case Session.SessionTypeEnumeration.MasterSession
					_DestinationSessionFolder = _SourceSessionFolder.Replace(DataStorePollingSessionFolderName, DataStoreMasterSessionArchiveFolderName)
				Case Session.SessionTypeEnumeration.TemplateSession
					_DestinationSessionFolder = _SourceSessionFolder.Replace(DataStoreTemplateSessionFolderName, DataStoreArchivedTemplateSessionFolderName)
				Case Session.SessionTypeEnumeration.PollingSession
					_DestinationSessionFolder = _SourceSessionFolder.Replace(DataStorePollingSessionFolderName, DataStoreArchivedPollingSessionFolderName)
			End Select

			TryMoveDirectory(_SourceSessionFolder, _DestinationSessionFolder)
		Catch dirEx As DirectoryNotFoundException
			'Do not trap this - attempts to remove an already empty or non-existing folder
		Catch ex As Exception
			HandleException("UploadFolderToCloudDataStore()", ex)
		End Try

	End Sub
	''' <summary>
	''' Unlike the other move methods, the source state is supplied by the caller. The destination
	''' is still derived by replacing the active folder name, so the recycle name appears only if
	''' the source path contains the active folder name.
	''' </summary>
	Public Sub MoveSessionFolderToRecycle(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As Session.SessionTypeEnumeration, State As Session.SessionState)
		Try
			Dim _SourceSessionFolder As String = String.Empty
			Dim _DestinationSessionFolder As String = String.Empty

			_SourceSessionFolder = SessionsDataStoreRootFolderName

			_SourceSessionFolder = _SourceSessionFolder & DataStorePathDelimiter & DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, State)
			_Loger.LogInformation("MoveSessionFolderToRecycle", "SourceFolderPath: " & _SourceSessionFolder)

			Select Case TargetSessionType
				Case Session.SessionTypeEnumeration.MasterSession
					_DestinationSessionFolder = _SourceSessionFolder.Replace(DataStorePollingSessionFolderName, DataStoreMasterSessionRecycleFolderName)
				Case Session.SessionTypeEnumeration.TemplateSession
					_DestinationSessionFolder = _SourceSessionFolder.Replace(DataStoreTemplateSessionFolderName, DataStoreRecycleTemplateSessionFolderName)
				Case Session.SessionTypeEnumeration.PollingSession
					_DestinationSessionFolder = _SourceSessionFolder.Replace(DataStorePollingSessionFolderName, DataStoreRecyclePollingSessionFolderName)
			End Select
			_Loger.LogInformation("MoveSessionFolderToRecycle", "DestinationFolderPath: " & _DestinationSessionFolder)

			TryMoveDirectory(_SourceSessionFolder, _DestinationSessionFolder)
		Catch dirEx As DirectoryNotFoundException
			_Loger.LogException("MoveSessionFolderToRecycle", dirEx)
			'Do not trap this - attempts to remove an already empty or non-existing folder
		Catch ex As Exception
			HandleException("MoveSessionFolderToRecycle()", ex)
		End Try

	End Sub
	''' <summary>
	''' Computes the same active and archive paths as MoveSessionFolderToArchive, then passes them
	''' to TryMoveDirectory in the opposite order, so the folder travels from the archive back to
	''' the active location.
	''' </summary>
	Private Sub MoveSessionFolderFromArchive(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As Session.SessionTypeEnumeration)
		Try
			Dim _SourceSessionFolder As String = String.Empty
			Dim _DestinationSessionFolder As String = String.Empty


			_SourceSessionFolder = SessionsDataStoreRootFolderName

			_SourceSessionFolder = _SourceSessionFolder & DataStorePathDelimiter & DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Active)

			Select Case TargetSessionType
				Case Session.SessionTypeEnumeration.MasterSession
					_DestinationSessionFolder = _SourceSessionFolder.Replace(DataStorePollingSessionFolderName, DataStoreMasterSessionArchiveFolderName)
				Case Session.SessionTypeEnumeration.TemplateSession
					_DestinationSessionFolder = _SourceSessionFolder.Replace(DataStoreTemplateSessionFolderName, DataStoreArchivedTemplateSessionFolderName)
				Case Session.SessionTypeEnumeration.PollingSession
					_DestinationSessionFolder = _SourceSessionFolder.Replace(DataStorePollingSessionFolderName, DataStoreArchivedPollingSessionFolderName)
			End Select

			TryMoveDirectory(_DestinationSessionFolder, _SourceSessionFolder)
		Catch dirEx As DirectoryNotFoundException
			'Do not trap this - attempts to remove an already empty or non-existing folder
		Catch ex As Exception
			HandleException("UploadFolderToCloudDataStore()", ex)
		End Try

	End Sub
	''' <summary>
	''' Renames the session in the repository first, then renames the matching local folder if there
	''' is one. A session with no folder on disk is renamed only in the repository.
	''' </summary>
	Public Sub RenameSessionInDataStore(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionType As Session.SessionTypeEnumeration, SourceSessionKey As String, DestinationSessionKey As String, Optional State As Session.SessionState = Session.SessionState.Active)
		Try
			Dim SourceFolder As String
			Dim DestinationFolder As String

			_Repo.RenameSession(TargetSubscriptionKey, TargetAppID, TargetSessionType, SourceSessionKey, DestinationSessionKey, State)

			'rename folder
			SourceFolder = SessionFolderAbsolutePath(TargetSubscriptionKey, TargetAppID, SourceSessionKey, TargetSessionType, State)
			' The destination path is computed only when the source exists. Both paths use the
			' same type and state, so only the session key segment differs.
			If Directory.Exists(SourceFolder) Then
				DestinationFolder = SessionFolderAbsolutePath(TargetSubscriptionKey, TargetAppID, DestinationSessionKey, TargetSessionType, State)
				TryMoveDirectory(SourceFolder, DestinationFolder)
			End If

		Catch ex As Exception
			HandleException("RenameSessionInDataStore()", ex)
		End Try



	End Sub
	''' <summary>
	''' Wraps GetSessionResourceUri and returns an empty string instead of Nothing when no URI could
	''' be found.
	''' </summary>
	Public Function GetSessionResourceURL(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As Session.SessionTypeEnumeration, ResourceType As SessionsDataStore.ResourceTypeEnumeration, ResourceOrdinal As Integer) As String
		Dim _Result As String = String.Empty
		Dim _ResourceUri As Uri
		Try
			_ResourceUri = GetSessionResourceUri(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, ResourceType, ResourceOrdinal)
			If _ResourceUri IsNot Nothing Then
				_Result = _ResourceUri.AbsoluteUri
			End If
		Catch ex As Exception
			HandleException("GetSessionResourceURL()", ex)
		End Try
		Return _Result
	End Function
	''' <summary>
	''' Cloud-only lookup of a session's image resource. In local mode it throws into its own Catch,
	''' so after HandleException the function returns an unset Uri.
	''' </summary>
	Public Function GetSessionResourceUri(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As Session.SessionTypeEnumeration, ResourceType As SessionsDataStore.ResourceTypeEnumeration, ResourceOrdinal As Integer) As Uri
		Dim _Result As Uri
		Try
			If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
				' The blob path below is joined with literal backslashes and always points at the
				' Active-state session folder's Res subfolder.
				Dim _ResourceName As String = String.Empty
				'we'll need the session's blob path root
				Dim _ResourceBlobPathRelativeToRoot As String = LocalPathRelativeToRoot & "\" & DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Active) & "\Res"
				'Set rules for each image type that might be requested
				Select Case ResourceType
					' Resource names follow fixed patterns. For example, SlideBackgroundImage with
					' ordinal 3 becomes "Slide3.jpg", and PollBackgroundImage with ordinal 2
					' becomes "Poll2.jpg". Other resource types leave the name empty.
					Case SessionsDataStore.ResourceTypeEnumeration.SessionBackgroundImage
						_ResourceName = "Background.jpg"
					Case SessionsDataStore.ResourceTypeEnumeration.SlideBackgroundImage
						_ResourceName = "Slide" & ResourceOrdinal & ".jpg"
					Case SessionsDataStore.ResourceTypeEnumeration.PollBackgroundImage
						_ResourceName = "Poll" & ResourceOrdinal & ".jpg"
				End Select

				Try
					_Result = MyBlobManager.GetBlobUri(_ResourceName, _ResourceBlobPathRelativeToRoot)
				Catch ex As Exception
					' The fallback runs only when the exception message is exactly "BlobNotFound";
					' any other failure leaves the result unset without trying further names.
					If ex.Message = "BlobNotFound" Then
						Select Case ResourceType
							Case SessionsDataStore.ResourceTypeEnumeration.SessionBackgroundImage
								' The second attempt uses the same name with an upper-case
								' extension. For example, "Slide3.jpg" is retried as "Slide3.JPG".
								_ResourceName = "Background.JPG"
							Case SessionsDataStore.ResourceTypeEnumeration.SlideBackgroundImage
								_ResourceName = "Slide" & ResourceOrdinal & ".JPG"
							Case SessionsDataStore.ResourceTypeEnumeration.PollBackgroundImage
								_ResourceName = "Poll" & ResourceOrdinal & ".JPG"
						End Select

						Try
							_Result = MyBlobManager.GetBlobUri(_ResourceName, _ResourceBlobPathRelativeToRoot)
						Catch exx As Exception
							Try
								' As a last resort, returns the shared DefaultBackground.jpg
								' stored at the root-relative path rather than inside the session
								' folder. If that blob is also missing, the result stays unset.
								_Result = MyBlobManager.GetBlobUri("DefaultBackground.jpg", LocalPathRelativeToRoot)
							Catch exxx As Exception
								' did not find default
							End Try
						End Try
					End If
				End Try
			Else
				Throw New Exception("Operation only valid for CLOUD data store.")
			End If

		Catch ex As Exception
			HandleException("GetSessionResourceUri()", ex)
		End Try
		Return _Result
	End Function
	''' <summary>
	''' Appends the resources folder name to the session's absolute folder for the given state,
	''' which defaults to Active. On failure, returns an empty string.
	''' </summary>
	Public Function GetSessionResourcesFolderAbsolutePath(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetSessionType As Session.SessionTypeEnumeration, Optional State As Session.SessionState = Session.SessionState.Active) As String
		Dim actualPath As String = ""
		Try
			actualPath = SessionFolderAbsolutePath(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, State) & DataStorePathDelimiter & DataStoreSessionResourcesFolderName
		Catch ex As Exception
			HandleException("GetSessionResourcesFolderAbsolutePath()", ex)
		End Try
		Return actualPath
	End Function
	''' <summary>
	''' Copies only the template's Slide1.jpg into a polling session, working through the local file
	''' system. In cloud mode the template folder is downloaded first so the file exists locally,
	''' and the polling folder is uploaded afterwards, so this order must be kept.
	''' </summary>
	Public Sub CopyResourcesToPollingSession(TargetSubscriptionKey As String, TargetAppID As String, TemplateSessionKey As String, PollingSessionKey As String)
		Try
			Dim LocalTemplateResourceFileName As String
			Dim LocalPollingResourceFileName As String
			If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
				' The local target is the root of the active template sessions, so the downloaded
				' session folder lands where SessionFolderAbsolutePath will look for it.
				Dim RootLocal As String = _LocalRootFolder & DataStorePathDelimiter & _LocalPathRelativeToRoot & DataStorePathDelimiter & DataStoreSessionsRootFolderName(TargetSubscriptionKey, TargetAppID, Session.SessionTypeEnumeration.TemplateSession, Session.SessionState.Active)
				DownloadFolderFromCloudDataStore(DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TemplateSessionKey, Session.SessionTypeEnumeration.TemplateSession, Session.SessionState.Active), RootLocal)
			End If

			' Both resource paths use the default Active state and join the file name with a
			' forward slash rather than DataStorePathDelimiter.
			LocalTemplateResourceFileName = GetSessionResourcesFolderAbsolutePath(TargetSubscriptionKey, TargetAppID, TemplateSessionKey, Session.SessionTypeEnumeration.TemplateSession) & "/Slide1.jpg"
			LocalPollingResourceFileName = GetSessionResourcesFolderAbsolutePath(TargetSubscriptionKey, TargetAppID, PollingSessionKey, Session.SessionTypeEnumeration.PollingSession) & "/Slide1.jpg"
			' If the template has no Slide1.jpg, nothing is copied and the method goes on to the
			' upload step. An existing polling file is overwritten because the third argument is
			' True.
			If My.Computer.FileSystem.FileExists(LocalTemplateResourceFileName) Then
				My.Computer.FileSystem.CopyFile(LocalTemplateResourceFileName, LocalPollingResourceFileName, True)
			End If

			If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
				' The upload runs only if the polling session already has a local folder;
				' otherwise the cloud copy is left unchanged.
				If My.Computer.FileSystem.DirectoryExists(SessionFolderAbsolutePath(TargetSubscriptionKey, TargetAppID, PollingSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)) Then
					UploadFolderToCloudDataStore(DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, PollingSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active))
				End If
			End If

		Catch ex As Exception
			HandleException("CopyResourcesToPollingSession()", ex)
		End Try
	End Sub
#End Region
#Region "IMediaDataStore Implementation"
	''' <summary>
	''' Returns a published URL for the asset in cloud mode, or the asset's file path inside the
	''' app's media folder in local mode.
	''' </summary>
	Public Function GetMediaAssetLocator(TargetSubscriptionKey As String, TargetAppID As Integer, TargetAssetName As String) As String
		Dim _Result As String = String.Empty
		Try
			If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
				_Result = GetMediaAssetPublishURL(TargetSubscriptionKey, TargetAppID, TargetAssetName)
			Else
				_Result = GetSubscriptionAppMediaFolderAbsolutePath(TargetSubscriptionKey, TargetAppID) & DataStorePathDelimiter & TargetAssetName
			End If
		Catch ex As Exception
			HandleException("GetMediaAssetLocator()", ex)
		End Try
		Return _Result
	End Function
	''' <summary>
	''' Any error from the media manager is swallowed by the inner Catch, so a missing or
	''' unpublished asset yields an empty string without reaching HandleException.
	''' </summary>
	Private Function GetMediaAssetPublishURL(TargetSubscriptionKey As String, TargetAppID As String, TargetAssetName As String) As String
		Dim actualURL = ""
		Try
			If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
				Try
					actualURL = MyMediaManager.GetAssetPublishUrlUsingAssetName(TargetAssetName)
				Catch iex As Exception

				End Try
			End If
		Catch ex As Exception
			HandleException("GetMediaAssetPublishURL()", ex)
		End Try
		Return actualURL
	End Function

	''' <summary>
	''' Appends the media folder name to the subscription-and-app folder path.
	''' </summary>
	Private Function GetSubscriptionAppMediaFolderAbsolutePath(TargetSubscriptionKey As String, TargetAppID As String) As String
		Dim actualFolder As String = ""
		Try
			actualFolder = SubscriptionAppFolderAbsolutePath(TargetSubscriptionKey, TargetAppID) & DataStorePathDelimiter & DataStoreMediaFolderName
		Catch ex As Exception
			HandleException("GetSubscriptionAppMediaFolderAbsolutePath()", ex)
		End Try
		Return actualFolder
	End Function
#End Region

	''' <summary>
	''' Joins the sessions root, a delimiter and the subscription-and-app relative folder. Taking
	''' key K and app 7 as an example, this is root, delimiter, subscription prefix plus K,
	''' delimiter, app prefix plus 7.
	''' </summary>
	Private Function SubscriptionAppFolderAbsolutePath(TargetSubscriptionKey As String, TargetAppID As String) As String
		Dim actualFolder As String = ""
		Try
			actualFolder = SessionsDataStoreRootFolderName() & DataStorePathDelimiter
			actualFolder = actualFolder & DataStoreSubscriptionAppFolderName(TargetSubscriptionKey, TargetAppID)
		Catch ex As Exception
			HandleException("SubscriptionAppFolderAbsolutePath()", ex)
		End Try
		Return actualFolder
	End Function
	''' <summary>
	''' Builds the relative folder pair as the subscription prefix plus the key, the delimiter, then
	''' the app prefix plus the app ID, with no leading delimiter.
	''' </summary>
	Private Function DataStoreSubscriptionAppFolderName(TargetSubscriptionKey As String, TargetAppID As String) As String
		Dim actualFolder As String = ""
		Try
			actualFolder = DataStoreSubscriptionFolderNamePrefix & TargetSubscriptionKey
			actualFolder = actualFolder & DataStorePathDelimiter & DataStoreAppFolderNamePrefix & TargetAppID
		Catch ex As Exception
			HandleException("DataStoreSubscriptionFolderName()", ex)
		End Try
		Return actualFolder
	End Function
#Region "IParticipantDataSave Implementation"
	''' <summary>
	''' Saves the participant to the repository first. In cloud mode it then uploads the
	''' participant's file into the Active-state participant folder of the session.
	''' </summary>
	Public Sub SerializeParticipantToDataStore(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionKey As String, TargetParticipant As Participant)
		Try
			_Repo.SaveParticipant(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetParticipant)
			If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
				UploadFileToCloudDataStore(ParticipantToDataStoreFileName(TargetParticipant), DataStoreParticipantFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, Session.SessionState.Active))
			End If
		Catch ex As Exception
			HandleException("SerializeParticipantToDataStore()", ex)
		End Try
	End Sub
	''' <summary>
	''' Passes both the current and the target participant collections to the repository, which
	''' receives the two sets together.
	''' </summary>
	Public Sub SaveParticipants(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionKey As String, CurrentParticipants As IEnumerable(Of Participant), TargetParticipants As IEnumerable(Of Participant))
		Try
			_Repo.SaveParticipants(TargetSubscriptionKey, TargetAppID, TargetSessionKey, CurrentParticipants, TargetParticipants)
			If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
				Throw New NotImplementedException
			End If
		Catch ex As Exception
			HandleException("SerializeParticipantToDataStore()", ex)
		End Try
	End Sub
#End Region
#Region "IParticipantDataFetch Implementation"
	''' <summary>
	''' Reads the participant from the repository for the given state, defaulting to Active. If the
	''' repository throws, the unassigned result is returned, which is Nothing.
	''' </summary>
	Public Function DeserializeParticipantFromDataStore(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String, TargetParticipantKey As String, Optional State As Session.SessionState = Session.SessionState.Active) As Participant
		Dim _Result As Participant
		Try
			_Result = _Repo.GetParticipant(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetParticipantKey, State)
		Catch ex As Exception
			HandleException("DeserializeParticipantFromDataStore()-->DeserializeParticipantFromLocalDataStore()", ex)
		End Try
		Return _Result
	End Function
#End Region

#End Region

End Class
