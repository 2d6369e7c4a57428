' Gathers, refreshes and synchronizes the data behind the main window: template and poll list view
' models, slide image files and background template sync. SyncTemplateSessions starts
' StartSynchronizingTemplates on a worker task and queues the status resets and progress popup on
' the dispatcher. Its continuation, SyncTemplatesCompleted, queues the list refresh and popup
' hide, then prunes BlockedTemplateIds. Slide images go from a PowerPoint file through one shared
' convertor into ImportedSlideImageFilesFolderPath, then into a session's Res folder, whose
' relative path is kept in the shared LocalPathRelativeToRoot field. The poll loaders rebuild
' their bound collections from local session headers, one loader per session state.
Imports PollDataStore
Imports PollModels
Imports OfficeOpenXml
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Threading
Imports System.Threading
Imports System.Reflection
Imports ListViewerControl
Imports GlassYesNoPrompt
Imports WarningBalloon
Imports System.ComponentModel

Partial Public Class MainWindow
    Inherits Window

#Region "Get Items"

    ''' <summary>
    ''' Returns the IDs of active and archived templates whose LastModifiedDate is strictly later
    ''' than the subscription's last template sync date. A template changed exactly at the sync time
    ''' is not included.
    ''' </summary>
    Private Function GetModifiedTemplatesIdsFromLocal() As List(Of Integer)
        Dim modifiedTemplateIds As New List(Of Integer)

        Try
            ' One sync date is read up front and applied to both lists, so active and archived
            ' templates are judged against the same cutoff.
            Dim templatesSyncDate As Date = CommonComponents.MyLockboxManager.GetTemplatesLastSyncDate(CommonComponents.MyCloudCredential.SubscriptionId)

            ' Each list is read under its own lock, the same lock its loader holds, so the loop
            ' does not enumerate a collection while it is being rebuilt.
            SyncLock loadTemplatesLock
                For Each template As ListItemViewModel In _TemplateListItemViewModels
                    If template.LastModifiedDate > templatesSyncDate Then
                        modifiedTemplateIds.Add(template.ID)
                    End If
                Next
            End SyncLock

            SyncLock loadArchiveTemplatesLock
                For Each template As ListItemViewModel In _ArchivedTemplateListItemViewModels
                    If template.LastModifiedDate > templatesSyncDate Then
                        modifiedTemplateIds.Add(template.ID)
                    End If
                Next
            End SyncLock

        Catch ex As Exception
            ' On failure the IDs gathered before the exception are still returned, so a caller can
            ' get a partial list rather than an error.
            HandleException(MethodInfo.GetCurrentMethod().Name, ex)
        End Try
        Return modifiedTemplateIds
    End Function
    ''' <summary>
    ''' Takes no arguments, so it fits a ThreadStart and can be queued on the dispatcher from code
    ''' running off the UI thread.
    ''' </summary>
    Private Sub ShowSyncTemplatesPopup()
        Try
            ShowLongOperationPopup(DorravoCloudVoteEnums.LongOperationType.SyncTemplates)
        Catch ex As Exception
            HandleException("ShowSyncTemplatesPopup", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True whenever the cloud server reports Updated, whether a new sync was started or
    ''' one was already running. It returns False when the feature is off, the server is not updated
    ''' or an exception occurs.
    ''' </summary>
    Public Function SyncTemplateSessions() As Boolean
        Dim result As Boolean = False
        Try
            ' A disabled feature gives one of two toasts: an expired subscription gets its own
            ' message, and any other reason gets the generic one.
            If Not CommonComponents.IsFeatureEnable(DorravoCloudVoteEnums.AppSetting.DataSync) Then
                If CommonComponents.IsSubscriptionExpired Then

                    ShowToastMessage("This feature is currently disabled becuase your subscription has expired.", "Sync Templates", 3000)

                Else

                    ShowToastMessage("This feature is currently disabled in your subscription.", "Sync Templates", 3000)

                End If
            Else

                If CommonComponents.CloudServerUpdateManager.GetServerUpdateStatus() = CloudServerUpdateStatusEnum.Updated Then

                    ' Only one sync task runs at a time. While the previous task is still running,
                    ' the popup is shown again and no second task is started.
                    If _StartSyncTemplatesTask Is Nothing OrElse _StartSyncTemplatesTask.IsCompleted Then
                        ' These run asynchronously on the UI thread in the order queued, because
                        ' they touch window controls. They may run after the worker task has
                        ' already started.
                        Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf ResetDownloadTemplatesCount))
                        Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf ShowSyncTemplatesPopup))
                        Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf ResetChangeStatusTemplateSessionsCount))
                        ' The start time is stamped before the task starts. SyncTemplatesCompleted
                        ' later passes this value to SetNotificationActionTaken.
                        _MainWindowViewModelObj.ActionStartTime = Date.Now

                        _StartSyncTemplatesTask = Task.Run(AddressOf StartSynchronizingTemplates)
                        ' The continuation runs whether the sync task finishes normally or faults,
                        ' so the popup is always hidden and the list refreshed. It runs off the UI
                        ' thread, which is why SyncTemplatesCompleted queues its UI work.
                        _StartSyncTemplatesTask.ContinueWith(Sub()
                                                                 SyncTemplatesCompleted()
                                                             End Sub)
                    Else
                        Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf ShowSyncTemplatesPopup))
                    End If
                    result = True
                Else
                    ShowToastMessageWithHyperlink()
                End If
            End If
        Catch ex As Exception
            HandleException("DownloadTemplatesButton_Click", ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Runs on the task continuation thread. The refresh and popup hide are queued for the UI
    ''' thread, while the blocked-template check runs directly on this thread.
    ''' </summary>
    Private Sub SyncTemplatesCompleted()
        Try
            Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf DisplayTemplateSessionsAsync))
            Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf HideLongOperationPopup))
            VerifyAndUpdateBlockedTemplates()
            ' The sync notification is marked as handled only when no template is still blocked.
            ' If any template still needs syncing, the notification stays open.
            If BlockedTemplateIds.Count <= 0 Then
                _MainWindowViewModelObj.SetNotificationActionTaken(DorravoCloudVoteEnums.NotificationAction.SyncTemplates, _MainWindowViewModelObj.ActionStartTime)
            End If
        Catch ex As Exception
            HandleException("SyncTemplatesCompleted", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Drops from BlockedTemplateIds every template that no longer needs syncing, judged from the
    ''' local copy of each session.
    ''' </summary>
    Private Sub VerifyAndUpdateBlockedTemplates()
        Try
            Dim templateIndex As Integer = 0
            While (templateIndex < BlockedTemplateIds.Count)
                Dim template = MyLocalPollService.GetTemplateSession(CommonComponents.MyLocalCredential, BlockedTemplateIds(templateIndex))
                ' The index only moves forward when an item is kept. After a removal, the next ID
                ' shifts into the current slot. For example, with [A, B], if A is removed then B
                ' becomes index 0 and is checked next.
                If Not template.IsTemplateSyncRequired Then
                    BlockedTemplateIds.Remove(template.SessionKey)
                Else
                    templateIndex += 1
                End If
            End While
        Catch ex As Exception
            HandleException(ex, "VerifyAndUpdateBlockedTemplates")
        End Try
    End Sub
    ''' <summary>
    ''' Clears the template status text and zeroes the download counter. Like the other Reset
    ''' methods, it touches a TextBlock, so it is queued to the UI thread by the sync paths.
    ''' </summary>
    Private Sub ResetDownloadTemplatesCount()

        Try
            tblSyncTemplatesStatus.Text = String.Empty
            _SessionsToDownloadCount = 0
        Catch ex As Exception
            HandleException("ResetDownloadTemplatesCount", ex)
        End Try
    End Sub

    ''' <summary>
    ''' This method and the two upload and change-status resets below all clear the same
    ''' tblSyncPollsStatus text, each zeroing only its own counter.
    ''' </summary>
    Private Sub ResetDownloadPollsCount()

        Try
            tblSyncPollsStatus.Text = String.Empty
            _PollSessionsToDownloadCount = 0
        Catch ex As Exception
            HandleException("ResetDownloadTemplatesCount", ex)
        End Try
    End Sub
    Private Sub ResetProcessSlidesCount()

        Try
            tblProcessPollsStatus.Text = String.Empty
            _PollSessionsToProcessCount = 0
        Catch ex As Exception
            HandleException("ResetProcessSlidesCount", ex)
        End Try
    End Sub

    Private Sub ResetUploadPollSessionsCount()

        Try
            tblSyncPollsStatus.Text = String.Empty
            _PollSessionsToUploadCount = 0
        Catch ex As Exception
            HandleException("ResetUploadPollSessionsCount", ex)
        End Try
    End Sub

    Private Sub ResetChangeStatusPollSessionsCount()

        Try
            tblSyncPollsStatus.Text = String.Empty
            _PollSessionsToChangeStatusCount = 0
        Catch ex As Exception
            HandleException("ResetChangeStatusPollSessionsCount", ex)
        End Try
    End Sub
    Private Sub ResetChangeStatusTemplateSessionsCount()

        Try
            tblSyncTemplatesStatus.Text = String.Empty
            _SessionsToChangeStatusCount = 0
        Catch ex As Exception
            HandleException("ResetChangeStatusTemplateSessionsCount", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the current count, then decrements it. With a count of 3, the text reads "3
    ''' presentation(s) to download" and the counter becomes 2 for the next call.
    ''' </summary>
    Private Sub UpdateDownloadTemplatesCount()

        Try
            tblSyncTemplatesStatus.Text = _SessionsToDownloadCount & " presentation(s) to download"
            _SessionsToDownloadCount += -1
        Catch ex As Exception
            HandleException("UpdateDownloadTemplatesCount", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the chosen .pptx path, or an empty string if the dialog is cancelled or throws.
    ''' Callers test for "" rather than Nothing.
    ''' </summary>
    Private Function PromptUserForPPTXFile() As String
        Dim ResultFilePath As String = ""
        Try
            Dim dlg As New OpenFileDialog

            dlg.DefaultExt = ".pptx"
            dlg.Filter = "PowerPoint (.pptx) file|*.pptx"

            If dlg.ShowDialog().Value Then
                ResultFilePath = dlg.FileName
            End If
        Catch ex As Exception
            HandleException("MainWindow.PromptUserForPPTXFile", ex)
        End Try
        Return ResultFilePath
    End Function
    ''' <summary>
    ''' Builds a Question from one slide of the parser. A slide whose level-0 item count is zero
    ''' gives an empty Question with no text and no answers.
    ''' </summary>
    Private Function GetSlideQuestion(ByRef MyEZVotePPTXParser As EZVotePPTXParser.EZVoteParser, ByVal SlideOrdinal As Integer) As Question
        Dim ResultQuestion As New Question()
        If MyEZVotePPTXParser.Slide_GetItemsCount(SlideOrdinal, 0) > 0 Then
            ResultQuestion.QuestionText = MyEZVotePPTXParser.Slide_GetTitleText(SlideOrdinal)
            Dim count As Integer = MyEZVotePPTXParser.Slide_GetItemsCount(SlideOrdinal, 0)
            ' Answers are numbered from 1 to the slide's item count, and the same ordinal is
            ' passed to the parser for each answer's text, points and correctness.
            For AnswerOrdinal As Integer = 1 To count
                Dim ResultAnswer As New Answer()
                ResultAnswer.AnswerText = MyEZVotePPTXParser.Slide_GetItemText(SlideOrdinal, AnswerOrdinal, 0)
                ' Bullet style is read per slide, so every answer on a slide gets the same label
                ' type: Alpha for lettered bullets, otherwise Numeric.
                If MyEZVotePPTXParser.Slide_IsAlphaBullets(SlideOrdinal) Then
                    ResultAnswer.OrdinalLabelType = Answer.OrdinalLabelTypeEnumeration.Alpha
                Else
                    ResultAnswer.OrdinalLabelType = Answer.OrdinalLabelTypeEnumeration.Numeric
                End If
                ResultAnswer.AnswerOrdinal = AnswerOrdinal
                ResultAnswer.AnswerPoints = MyEZVotePPTXParser.Slide_GetAnswerPoints(SlideOrdinal, AnswerOrdinal)
                ResultAnswer.AnswerIsCorrect = MyEZVotePPTXParser.Slide_GetAnswerIsCorrect(SlideOrdinal, AnswerOrdinal)
                ResultQuestion.Answers.Add(ResultAnswer)
            Next
        End If
        Return ResultQuestion
    End Function
    ''' <summary>
    ''' Renders every slide of the file to JPEGs in ImportedSlideImageFilesFolderPath, then copies
    ''' the top-level JPEGs, keeping their names, into the session's Res folder, overwriting
    ''' existing files.
    ''' </summary>
    Private Sub CreateDeviceSessionSlideImageFilesFromPPTX(ByVal TargetCredential As Credential, ByVal TargetSession As Session, ByVal TargetPPTXFilePath As String)
        Try
            _Loger.LogInformation("CreateDeviceSessionSlideImageFilesFromPPTX", "calling CreateImageFilesFromPPTXSlides")
            CreateImageFilesFromPPTXSlides(TargetPPTXFilePath, ImportedSlideImageFilesFolderPath)

            Dim SessionFolder As String = "\Tem"

            ' Master templates go under \Mas, poll sessions under \Pol, and session templates and
            ' any other type under \Tem.
            Select Case TargetSession.SessionType
                Case Session.SessionTypeEnumeration.MasterTemplate
                    SessionFolder = "\Mas"
                Case Session.SessionTypeEnumeration.SessionTemplate
                    SessionFolder = "\Tem"
                Case Session.SessionTypeEnumeration.PollSession
                    SessionFolder = "\Pol"
                Case Else
                    SessionFolder = "\Tem"
            End Select

            ' Sets the shared LocalPathRelativeToRoot field, which MoveGamesSessionSlideImages
            ' also overwrites. With SubscriptionKey 12, WebAppID 3, a poll session and SessionKey
            ' abc, it becomes the DatastoreVersion value followed by \Sub12\App3\Pol\Sesabc\Res.
            LocalPathRelativeToRoot = DatastoreVersion & "\Sub" & TargetCredential.SubscriptionKey & "\App" & TargetCredential.WebAppID & SessionFolder & "\Ses" & TargetSession.SessionKey & "\Res"

            'save question image files to folders
            For Each ImageFilePath As String In My.Computer.FileSystem.GetFiles(ImportedSlideImageFilesFolderPath, FileIO.SearchOption.SearchTopLevelOnly, "*.jpg")
                My.Computer.FileSystem.CopyFile(ImageFilePath, LocalSessionsRootFolder & "\" & LocalPathRelativeToRoot & "\" & My.Computer.FileSystem.GetName(ImageFilePath), True)
            Next
        Catch ex As Exception
            HandleException(ex, "MainWindow.CreateDeviceSessionSlideImageFilesFromPPTX")
        End Try
    End Sub

    ''' <summary>
    ''' Places a folder's top-level JPEGs into a session's Res folder. Numbered slides are shifted
    ''' up by one so that slot 1 is left for the background image. Any exception is passed on to the
    ''' caller.
    ''' </summary>
    Private Sub MoveGamesSessionSlideImages(ByVal TargetCredential As Credential, ByVal sessionKey As String, ByVal ImagesPath As String, ByVal sessionType As Session.SessionTypeEnumeration)

        Try
            Dim questionText As String = String.Empty
            Dim QuestionImageFileNameOrdinal As Integer = 0

            Dim SessionFolder = "\Pol"

            Select Case sessionType
                Case Session.SessionTypeEnumeration.MasterTemplate
                    SessionFolder = "\Mas"
                Case Session.SessionTypeEnumeration.SessionTemplate
                    SessionFolder = "\Tem"
                Case Session.SessionTypeEnumeration.PollSession
                    SessionFolder = "\Pol"
                Case Else
                    SessionFolder = "\Tem"
            End Select

            LocalPathRelativeToRoot = DatastoreVersion & "\Sub" & TargetCredential.SubscriptionKey & "\App" & TargetCredential.WebAppID & SessionFolder & "\Ses" & sessionKey & "\Res"
            'save question image files to folders
            For Each ImageFilePath As String In My.Computer.FileSystem.GetFiles(ImagesPath, FileIO.SearchOption.SearchTopLevelOnly, "*.jpg")
                ' The default background is moved, so it leaves the source folder, and it becomes
                ' Slide1.jpg, replacing any existing file.
                If My.Computer.FileSystem.GetName(ImageFilePath).Equals("DefaultSlideBackground.jpg", StringComparison.OrdinalIgnoreCase) Then
                    My.Computer.FileSystem.MoveFile(ImageFilePath, LocalSessionsRootFolder & "\" & LocalPathRelativeToRoot & "\Slide1.jpg", True)
                Else
                    ' The ordinal comes from the name with "Slide" and ".jpg" removed, then one is
                    ' added. Slide1.jpg is copied as Slide2.jpg and Slide5.jpg as Slide6.jpg. A
                    ' name that does not parse leaves 0, so it is copied as Slide1.jpg.
                    Integer.TryParse(My.Computer.FileSystem.GetName(ImageFilePath).Replace(".jpg", "").Replace("Slide", ""), QuestionImageFileNameOrdinal)
                    QuestionImageFileNameOrdinal += +1
                    My.Computer.FileSystem.CopyFile(ImageFilePath, LocalSessionsRootFolder & "\" & LocalPathRelativeToRoot & "\Slide" & QuestionImageFileNameOrdinal.ToString & ".jpg", True)
                End If
            Next
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Every file under the target folder, including subfolders, is deleted first. An empty path
    ''' therefore just empties the folder, and a conversion never mixes in images left over from an
    ''' earlier file.
    ''' </summary>
    Private Sub CreateImageFilesFromPPTXSlides(ByVal TargetPPTXFilePath As String, ByVal TargetFolderPath As String)
        Try
            For Each filePath As String In My.Computer.FileSystem.GetFiles(TargetFolderPath, FileIO.SearchOption.SearchAllSubDirectories, "*.*")
                My.Computer.FileSystem.DeleteFile(filePath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
            Next
            If TargetPPTXFilePath <> "" Then
                _Loger.LogInformation("CreateImageFilesFromPPTXSlides", "calling InitializeSlideImageConvertor")
                ' The convertor is created once and reused, so SetFileName must be called before
                ' each CreateImageFilesFromSlides to point it at the current file.
                InitializeSlideImageConvertor()
                _Loger.LogInformation("CreateImageFilesFromPPTXSlides", "calling SetFileName")
                _MyPPTXSlideToImageFileConvertor.SetFileName(TargetPPTXFilePath)
                _Loger.LogInformation("CreateImageFilesFromPPTXSlides", "calling CreateImageFilesFromSlides")
                _MyPPTXSlideToImageFileConvertor.CreateImageFilesFromSlides(TargetFolderPath, True, PPTXConvertor.ConvertorEnums.ImageFileType.Jpeg)
            End If
        Catch ex As Exception
            HandleException(ex, "MainWindow.CreateImageFilesFromPPTXSlides")
        End Try
    End Sub
    ''' <summary>
    ''' Creates the convertor on first use only. Later calls keep the existing instance.
    ''' </summary>
    Private Sub InitializeSlideImageConvertor()
        If _MyPPTXSlideToImageFileConvertor Is Nothing Then
            _MyPPTXSlideToImageFileConvertor = New PPTXConvertor.PPTXSlideToImageFileConvertor
        End If
    End Sub
#End Region

#Region "Manage Database Items"
    ''' <summary>
    ''' Removes the ORIGIN/LOCAL search pair from the local template and saves it. Only then does it
    ''' ask the cloud service to move the session to the cloud drive, so the local write comes
    ''' first.
    ''' </summary>
    Private Sub UploadTemplate(ByVal TargetSessionKey As String)
        Try
            Dim gtTemplateToBeUploaded As Session = MyLocalPollService.GetTemplateSession(CommonComponents.MyLocalCredential, TargetSessionKey)
            Dim nvLocalKey As New SearchKeyValuePair
            nvLocalKey.SearchKey = "ORIGIN"
            nvLocalKey.SearchValue = "LOCAL"
            gtTemplateToBeUploaded.SearchKeyValuePairs.Remove(nvLocalKey)
            MyLocalPollService.PutTemplateSession(CommonComponents.MyLocalCredential, TargetSessionKey, gtTemplateToBeUploaded)
            MyCloudPollService.MoveTemplateSessionToCloudDrive(CommonComponents.MyCloudCredential, TargetSessionKey)
        Catch ex As Exception
            HandleException("MainWindow.UploadTemplate", ex)
        End Try
    End Sub
#End Region

#Region "File Conversion Management"
    ''' <summary>
    ''' True while either the EZVOTE PPTX conversion task or the games poll conversion task exists
    ''' and has not completed. A task that was never started counts as idle.
    ''' </summary>
    Private Function IsConversionInProgress() As Boolean
        Dim result As Boolean = False
        Try
            If _EZVOTEPPTXsConversionTask IsNot Nothing AndAlso Not _EZVOTEPPTXsConversionTask.IsCompleted Then
                result = True
            End If
            If _GamesPollConversionTask IsNot Nothing AndAlso Not _GamesPollConversionTask.IsCompleted Then
                result = True
            End If
        Catch ex As Exception
            HandleException(MethodInfo.GetCurrentMethod.Name, ex)
        End Try
        Return result
    End Function

#End Region

#Region "Poll Sessions"
    ''' <summary>
    ''' Rebuilds the active poll list from local headers. When the user is not authenticated, the
    ''' header list stays empty, so the bound collection ends up cleared.
    ''' </summary>
    Private Sub LoadActivePolls()
        Try

            Dim SessionsList As New BindingList(Of SessionHeader)()
            ' A snapshot of the IDs already shown, taken before the collection is replaced.
            Dim existingIds As New HashSet(Of String)(_PollListItemViewModels.Select(Function(vm) vm.ID))
            Dim newIds As New HashSet(Of String)()

            If CommonComponents.MyLocalCredential.IsAuthenticated Then
                SessionsList = MyLocalPollService.GetSessionHeaders(CommonComponents.MyLocalCredential, Session.SessionTypeEnumeration.PollSession, Session.SessionState.Active)
            End If

            ' Create a list to hold the new items
            Dim newItems As New List(Of ListItemViewModel)
            ' Ordinals start at 1 and follow the order in which the local service returns the
            ' headers.
            Dim ordinal As Integer = 1

            For Each sessionHeader In SessionsList
                Dim ViewModel As New ListItemViewModel() With {.ID = sessionHeader.SessionKey, .Ordinal = ordinal, .Caption = sessionHeader.GetTrimmedSessionName, .Descriptor = sessionHeader.SessionName, .DisplayDate = sessionHeader.DatePollStarted, .ImageSourcePath = MyLocalPollService.GetFirstSlideImagePath(CommonComponents.MyLocalCredential, sessionHeader.SessionKey, Session.SessionState.Active), .LastModifiedDate = sessionHeader.LastModifiedDate, .IsSynced = sessionHeader.IsSynced, .IsPartiallySynced = sessionHeader.IsPartiallySynced, .IsProcessed = sessionHeader.IsProcessed, .Tags = sessionHeader.Tags}
                ordinal += 1

                ' Every item is listed again, since the list is cleared below; newIds holds those
                ' that are new or changed.
                newItems.Add(ViewModel)
                ' ShouldUpdateItem looks up the old item in _PollListItemViewModels, which still
                ' holds the previous items because the collection is cleared only after this loop.
                If Not existingIds.Contains(ViewModel.ID) OrElse ShouldUpdateItem(ViewModel) Then
                    newIds.Add(ViewModel.ID)
                End If
            Next

            ' Replace the collection with the new items
            If newItems.Count >= 0 Then
                _PollListItemViewModels.Clear()
                _PollListItemViewModels.AddRange(newItems)
            End If

        Catch ex As Exception
            HandleException(ex, "LoadActivePolls")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True for an ID not yet listed, or when any compared display field or the tags differ
    ''' from the listed item.
    ''' </summary>
    Private Function ShouldUpdateItem(newViewModel As ListItemViewModel) As Boolean
        ' Return True if the item should be updated, False otherwise
        Dim existingViewModel = _PollListItemViewModels.FirstOrDefault(Function(vm) vm.ID = newViewModel.ID)
        If existingViewModel Is Nothing Then
            Return True
        End If
        Return existingViewModel.LastModifiedDate <> newViewModel.LastModifiedDate OrElse
           existingViewModel.Caption <> newViewModel.Caption OrElse
           existingViewModel.DisplayDate <> newViewModel.DisplayDate OrElse
           existingViewModel.ImageSourcePath <> newViewModel.ImageSourcePath OrElse
           existingViewModel.IsSynced <> newViewModel.IsSynced OrElse
           existingViewModel.IsPartiallySynced <> newViewModel.IsPartiallySynced OrElse
           existingViewModel.IsProcessed <> newViewModel.IsProcessed OrElse
           Not AreTagsEqual(existingViewModel.Tags, newViewModel.Tags)
    End Function
    ''' <summary>
    ''' Two Nothing lists are equal and one Nothing list is not. Otherwise lists match only with the
    ''' same tags in the same order, compared with Tag's default equality, so a reordered list
    ''' counts as changed.
    ''' </summary>
    Private Function AreTagsEqual(tags1 As List(Of Tag), tags2 As List(Of Tag)) As Boolean
        If tags1 Is Nothing AndAlso tags2 Is Nothing Then
            Return True
        End If

        If tags1 Is Nothing OrElse tags2 Is Nothing Then
            Return False
        End If

        Return tags1.SequenceEqual(tags2)
    End Function

    ''' <summary>
    ''' Rebuilds the archived poll list from scratch on each call, applying the hide-synced and
    ''' hide-unprocessed filters.
    ''' </summary>
    Private Sub LoadArchivePolls()

        Try

            Dim SessionsList As New BindingList(Of SessionHeader)()
            Dim viewModel As ListItemViewModel
            ' The ordinal advances for every header, including hidden ones, so visible ordinals
            ' can skip. With headers A (synced) and B (unsynced) and synced sessions hidden, only
            ' B is shown, with ordinal 2.
            Dim ordinal As Integer = 1
            _ArchivedPollsListItemViewModels.Clear()
            If CommonComponents.MyLocalCredential.IsAuthenticated Then
                SessionsList = MyLocalPollService.GetSessionHeaders(CommonComponents.MyLocalCredential, Session.SessionTypeEnumeration.PollSession, Session.SessionState.Archived)
            End If
            For Each sessionHeader In SessionsList
                viewModel = New ListItemViewModel
                viewModel.ID = sessionHeader.SessionKey
                viewModel.Ordinal = ordinal
                viewModel.Caption = sessionHeader.GetTrimmedSessionName
                viewModel.Descriptor = sessionHeader.SessionName
                viewModel.DisplayDate = sessionHeader.DatePollStarted
                viewModel.ImageSourcePath = MyLocalPollService.GetFirstSlideImagePath(CommonComponents.MyLocalCredential, sessionHeader.SessionKey, Session.SessionState.Archived)
                viewModel.LastModifiedDate = sessionHeader.LastModifiedDate
                viewModel.IsSynced = sessionHeader.IsSynced
                viewModel.IsPartiallySynced = sessionHeader.IsPartiallySynced
                viewModel.IsProcessed = sessionHeader.IsProcessed
                viewModel.Tags = sessionHeader.Tags

                ' Hiding both synced and unprocessed keeps only sessions that are unsynced and
                ' processed. Hiding synced only keeps unsynced sessions. Hiding neither keeps
                ' everything. Hiding only unprocessed keeps processed sessions.
                If _HideSyncedPolledSessions AndAlso _HideUnprocessedSessions Then
                    If Not viewModel.IsSynced AndAlso viewModel.IsProcessed Then
                        _ArchivedPollsListItemViewModels.Add(viewModel)
                    End If
                ElseIf _HideSyncedPolledSessions AndAlso Not _HideUnprocessedSessions Then
                    If Not viewModel.IsSynced Then
                        _ArchivedPollsListItemViewModels.Add(viewModel)
                    End If
                ElseIf Not _HideSyncedPolledSessions AndAlso Not _HideUnprocessedSessions Then
                    _ArchivedPollsListItemViewModels.Add(viewModel)
                ElseIf Not _HideSyncedPolledSessions AndAlso _HideUnprocessedSessions Then
                    If viewModel.IsProcessed Then
                        _ArchivedPollsListItemViewModels.Add(viewModel)
                    End If
                End If
                ordinal += 1
            Next
        Catch ex As Exception
            HandleException(ex, "LoadArchivePolls")
        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds the deleted poll list with no filtering. It is cleared first, so it stays empty
    ''' when the user is not authenticated.
    ''' </summary>
    Private Sub LoadDeletedPolls()
        Try

            Dim SessionsList As New BindingList(Of SessionHeader)()
            Dim viewModel As ListItemViewModel
            Dim ordinal As Integer = 1
            _DeletedPollsListItemViewModels.Clear()
            If CommonComponents.MyLocalCredential.IsAuthenticated Then
                SessionsList = MyLocalPollService.GetSessionHeaders(CommonComponents.MyLocalCredential, Session.SessionTypeEnumeration.PollSession, Session.SessionState.Deleted)
            End If
            For Each sessionHeader In SessionsList
                viewModel = New ListItemViewModel
                viewModel.ID = sessionHeader.SessionKey
                viewModel.Ordinal = ordinal
                viewModel.Caption = sessionHeader.GetTrimmedSessionName
                viewModel.Descriptor = sessionHeader.SessionName
                viewModel.DisplayDate = sessionHeader.DatePollStarted
                viewModel.ImageSourcePath = MyLocalPollService.GetFirstSlideImagePath(CommonComponents.MyLocalCredential, sessionHeader.SessionKey, Session.SessionState.Deleted)
                viewModel.LastModifiedDate = sessionHeader.LastModifiedDate
                viewModel.IsSynced = sessionHeader.IsSynced
                viewModel.IsPartiallySynced = sessionHeader.IsPartiallySynced
                viewModel.IsProcessed = sessionHeader.IsProcessed
                viewModel.Tags = sessionHeader.Tags
                _DeletedPollsListItemViewModels.Add(viewModel)
                ordinal += 1
            Next
        Catch ex As Exception
            HandleException(ex, "LoadDeletedPolls")
        End Try
    End Sub
#End Region

#Region "Sync Poll results Upload Polls Download Results"
    ''' <summary>
    ''' Takes no arguments, so it fits a ThreadStart and can be queued on the dispatcher in the same
    ''' way as ShowSyncTemplatesPopup.
    ''' </summary>
    Private Sub ShowSyncPollsPopup()
        Try
            ShowLongOperationPopup(DorravoCloudVoteEnums.LongOperationType.SyncPolls)
        Catch ex As Exception
            HandleException("ShowSyncPollsPopup", ex)
        End Try
    End Sub
#End Region

End Class
