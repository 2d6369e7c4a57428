' Lets the presenter import and export the participant list as two-column CSV (key, tag), turn a
' PowerPoint deck into slide images under a session's resource folder, find cloud template keys
' absent from the device, and start a selected template or playlist. An import runs from the click
' handler through ImportPLFromCSV, which may ask whether to add or replace, into
' AddToParticipantListViewModel, which merges rows by key into _ParticipantViewModels. Export
' writes whatever ParticipantListBox currently shows. Starting a template or playlist sets shared
' fields (execution type, source type, active template key) and then runs verify methods that
' throw to stop ContinueWithPollingInitialization from running.
Imports System.ComponentModel
Imports System.IO


Imports CSVLibrary
Imports ClassConverter
Imports PollServiceLibrary
Imports System.Threading
Imports PollModels
Imports PollDataStore

Imports WelneVex.WelneVexControlManager
Imports System.Math

Imports PollHubProxyForWPF
Imports Microsoft.AspNetCore.SignalR.Client

Imports PollDataStore.InMenoryDataManagement

Imports WarningBalloon.BalloonContent
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels

Imports HardwarePollingManager
Imports System.Net.Http
Imports System.Net.Http.Headers

Imports SubscriptionModels
Imports NewAccountModels
Imports System.Web.Http
Imports System.Reflection.Emit
Imports System.Windows.Controls.Primitives
Imports System.Reflection
Imports TwoButtonPrompt
Imports DocumentFormat.OpenXml.Office2019.Word.Cid
Imports System.ComponentModel.Design
Imports System.Data.Common
Imports System.Media

Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports TimelineGraphicsOverlay
Imports ListViewerControl
Imports CloudVotePathsLocator
Imports PollHubProxy

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window
#Region "Import / Export Participant List to CSV"
    'For the Participant List functionality the following files were modified: All Dorravo_AppControls,  Landing_Page, CloudPaths, PacketHandler, _Clean, Presenter.xaml and Presenter.vb
    Private Sub ImportPLFromCSV(ByVal filePath As String)
        ' Reads the chosen CSV and updates _ParticipantViewModels, asking the user first only when
        ' the current list holds at least one tagged participant.
        Try
            ' An empty path is what the prompt returns on cancel, so nothing is loaded and
            ' ItemsSource is not reassigned.
            If Not String.IsNullOrWhiteSpace(filePath) Then
                ' Splits at the last backslash with no trailing separator on the folder, so
                ' "C:\Data\list.csv" gives path "C:\Data" and file "list.csv".
                Dim path As String = filePath.Substring(0, filePath.LastIndexOf("\"))
                Dim file As String = filePath.Substring(filePath.LastIndexOf("\") + 1)

                ' Each record is one raw line of text; the fields are split out later in
                ' AddToParticipantListViewModel.
                Dim myCsvFileRecords As List(Of String) = New CSVFile With {.Path = path, .FileName = file}.LoadRecordsFromFile(False)
                If _ParticipantViewModels.Count > 0 Then 'This check will inform the user if a PL already exists. 

                    ' A list with no tags at all is treated as keys from a separate import and is
                    ' replaced without asking.
                    If _ParticipantViewModels.Any(Function(p) Not String.IsNullOrEmpty(p.ParticipantTag)) Then 'display only when part list contains a Tag. Compare by tag for Jira# CW2-5306
                        SetupPLImportConflictPopup()
                        Dim mbpResult = mbpGeneric.ShowDialog

                        Select Case mbpResult
                            ' Add keeps the tagged participants and drops the untagged ones; rows
                            ' whose key matches a kept participant then replace it during the
                            ' merge.
                            Case TwoButtonPrompt.MultiButtonPrompt.BtnClickEnumeration.ButtonOne
                                Dim allWithNoTag = _ParticipantViewModels.Where(Function(p) String.IsNullOrEmpty(p.ParticipantTag)).ToList()
                                For Each p In allWithNoTag
                                    _ParticipantViewModels.Remove(p)
                                Next
                                AddToParticipantListViewModel(myCsvFileRecords)
                            ' Replace empties the list first, so only the file's rows remain.
                            Case TwoButtonPrompt.MultiButtonPrompt.BtnClickEnumeration.ButtonTwo
                                _ParticipantViewModels.Clear()
                                AddToParticipantListViewModel(myCsvFileRecords)
                            ' Cancel, or any other result, leaves the list as it is, but the list
                            ' box is still rebound below.
                            Case TwoButtonPrompt.MultiButtonPrompt.BtnClickEnumeration.ButtonThree
                            Case Else

                        End Select
                    Else ' clear and add when part list DOES NOT contain a Tag meaning the list is the result of a from separate import as keys
                        _ParticipantViewModels.Clear()
                        AddToParticipantListViewModel(myCsvFileRecords)
                    End If
                Else ' part list empty
                    _ParticipantViewModels.Clear()
                    AddToParticipantListViewModel(myCsvFileRecords)
                End If

                ' Rebinding runs for every non-empty path, whichever branch was taken.
                ParticipantListBox.ItemsSource = _ParticipantViewModels
            End If
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub AddToParticipantListViewModel(myCsvFileRecords As List(Of String))
        Try

            ' Each line is split on commas with no quote handling, so a tag containing a comma
            ' gives three fields and that row is skipped, as is any blank or one-column line.
            For Each Line As String In myCsvFileRecords
                Dim scannedRow() As String = Line.Split(",")
                If scannedRow.Count = 2 Then

                    Dim tempParticipant As New ParticipantViewModel
                    ' The display key is zero-padded to _LengthOfParticipantKey and uppercased;
                    ' with a length of 6, "a1b2" becomes "00A1B2", and longer keys are left at
                    ' their own length.
                    tempParticipant.DisplayParticipantKey = scannedRow(0).PadLeft(_LengthOfParticipantKey, "0").ToUpper
                    ' The matching key is the display key run through ReplaceFirstOccurrance with
                    ' the keypad prefix and then the postfix, both uppercased, each replaced by an
                    ' empty string.
                    tempParticipant.ParticipantKey = (tempParticipant.DisplayParticipantKey.ReplaceFirstOccurrance(_ParticipantValidationManager.KeypadSnPrefix.ToUpper(), "")).ReplaceFirstOccurrance(_ParticipantValidationManager.KeypadSnPostfix.ToUpper(), "")
                    ' Padded again because removing the prefix or postfix can leave the key
                    ' shorter than _LengthOfParticipantKey.
                    tempParticipant.ParticipantKey = tempParticipant.ParticipantKey.PadLeft(_LengthOfParticipantKey, "0")
                    ' The tag is stored exactly as read, with no trimming.
                    tempParticipant.ParticipantTag = scannedRow(1)

                    'Remove a duplicated user from the current collection. See Jira# CW2-5306
                    Dim foundUser = _ParticipantViewModels.FirstOrDefault(Function(part) part.ParticipantKey = tempParticipant.ParticipantKey)
                    ' Matching on the normalised key means a later row replaces an earlier one
                    ' with the same key, even within a single file; the newest copy ends up at the
                    ' end of the collection.
                    If foundUser IsNot Nothing Then
                        _ParticipantViewModels.Remove(foundUser)
                    End If

                    'add the user to the current collection
                    _ParticipantViewModels.Add(tempParticipant)

                End If
            Next
        Catch ex As Exception
            HandleException(ex, "AddToParticipantListViewModel")
        End Try
    End Sub

    ''' <summary>
    ''' Sets up the shared mbpGeneric prompt; ImportPLFromCSV's Select Case depends on this order:
    ''' button one Add, button two Replace, button three Cancel.
    ''' </summary>
    Private Sub SetupPLImportConflictPopup()
        Try

            mbpGeneric.PopupSubtitle = "Participant List already exists. What would you like to do?"
            mbpGeneric.ButtonOneText = "Add"
            mbpGeneric.ButtonTwoText = "Replace"
            mbpGeneric.ButtonThreeText = "Cancel"
            mbpGeneric.ShowFirstThreeButtonOnly()
        Catch ex As Exception
            HandleException(ex, "SetupPLImportConflictPopup")
        End Try
    End Sub

    ''' <summary>
    ''' Serves both import buttons.
    ''' </summary>
    Private Sub ImportParticipantListButton_Click() Handles ImportParticipantListButton.Click, btnImportPL.Click
        Try
            ' The validation error count restarts at zero for each import attempt.
            _NoOfParticipantsValidationErrors = 0 'CW2-5903
            ' Clears any earlier export location, so a later save must choose a file again.
            _ExportPLFilePath = String.Empty

            Dim selectedFilePath As String = PromptUserToImportCsvFile()
            ' Runs before the path is checked, so it happens even when the user cancels the file
            ' dialog.
            DeleteAllParticipantsInfo()
            ImportPLFromCSV(selectedFilePath)

        Catch ex As Exception
            HandleException(ex, "ImportParticipantListButton_Click()")
        Finally
            ' The refresh runs after success, cancel or failure, and has its own Try so an error
            ' here is reported apart from an import error.
            Try
                PopulateParticipantsViewModel()
                ' The review view opens only outside step-by-step mode.
                If _PresenterViewModelObj.ShowStepByStepView = False Then
                    ReviewPLButton_Click(Me, Nothing)
                End If

                ApplyEndOfSessionBl()
            Catch ex As Exception
                HandleException(ex, "ImportParticipantListButton_Click1()")
            End Try
        End Try
    End Sub

    Private Sub ExportPLtoCSV(ByVal filePath As String)
        Try
            ' Unlike the import split, the folder keeps its trailing backslash; for an empty path
            ' LastIndexOf gives -1, so both parts become "" without an exception and the check
            ' below skips the save.
            Dim path As String = filePath.Substring(0, filePath.LastIndexOf("\") + 1)
            Dim file As String = filePath.Substring(filePath.LastIndexOf("\") + 1)

            If Not String.IsNullOrWhiteSpace(filePath) Then
                Dim myCsvFile As New CSVFile
                myCsvFile.Path = path
                CreateDirectoryPath(path)
                myCsvFile.FileName = file

                ' Rows come from the list box's items in display order, written as key,tag so the
                ' file has the two fields the import expects.
                For Each participantRow As ParticipantViewModel In ParticipantListBox.Items
                    ' Writes the display key, which the import pads and uppercases again, so an
                    ' exported file can be read back in.
                    myCsvFile.Records.Add(participantRow.DisplayParticipantKey & "," & participantRow.ParticipantTag)
                Next

                myCsvFile.SaveRecordsAsFile(False)
                ' Reached only when the save did not throw, so LastSavedPLTime marks the last
                ' successful export.
                _PresenterViewModelObj.LastSavedPLTime = Now
            End If
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub ExportParticipantListButton_Click()
        Try
            ' The chosen path is kept in _ExportPLFilePath; on cancel it is "", and ExportPLtoCSV
            ' then writes nothing.
            _ExportPLFilePath = PromptUserToExportCsvFile()
            ExportPLtoCSV(_ExportPLFilePath)
        Catch ex As Exception
            HandleException(ex, "ExportParticipantListButton_Click()")
        End Try

    End Sub

    ''' <summary>
    ''' Returns the selected .csv path, or "" when the dialog returns False or Nothing or an
    ''' exception is handled.
    ''' </summary>
    Private Function PromptUserToImportCsvFile() As String
        Dim selectedFilePath As String = ""
        Try
            Dim myOpenFileDialog As New Microsoft.Win32.OpenFileDialog
            myOpenFileDialog.DefaultExt = ".csv"
            myOpenFileDialog.Filter = "Comma-separated Values (.csv) file|*.csv"
            Dim result As Boolean? = myOpenFileDialog.ShowDialog()
            If result = True Then
                selectedFilePath = myOpenFileDialog.FileName
            End If
        Catch ex As Exception
            HandleException(ex, "PromptUserToImportCSVFile")
        End Try
        Return selectedFilePath
    End Function

    Private Function PromptUserToExportCsvFile() As String
        Dim selectedFilePath As String = ""
        Try
            Dim mySaveFileDialog As New Microsoft.Win32.SaveFileDialog
            ' Proposes "Participants" as the file name; DefaultExt supplies .csv when the user
            ' types a name without an extension.
            mySaveFileDialog.FileName = "Participants"
            mySaveFileDialog.DefaultExt = ".csv"
            mySaveFileDialog.Filter = "Comma-separated Values (.csv) file|*.csv"
            Dim result As Boolean? = mySaveFileDialog.ShowDialog()
            If result = True Then
                selectedFilePath = mySaveFileDialog.FileName
            End If
        Catch ex As Exception
            HandleException(ex, "PromptUserToExportCSVFile")
        End Try
        Return selectedFilePath
    End Function

#End Region
#Region "Import New Template"
    Private Sub SetupSlideDeckSourceTypeView()
        Try
            DisplayTemplateSessionsAsync()
        Catch ex As Exception
            HandleException(ex, "ShowSlideDeckSourceTypeView()")
        End Try
    End Sub

    ''' <summary>
    ''' Goes back to the audience device type view.
    ''' </summary>
    Private Sub SlideDeckSourceTypeViewPreviousButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ShowView("AudienceDeviceTypeView")
        Catch ex As Exception
            HandleException(ex, "SlideDeckSourceTypeViewPreviousButton_Click()")
        End Try
    End Sub

    Private Sub DeleteMalFormedTemplateSessions()
        Try
        Catch ex As Exception
            HandleException(ex, "DeleteMalFormedTemplateSessions")
        End Try
    End Sub


    Private Sub ImportNewTemplateButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ImportNewTemplate()
        Catch ex As Exception
            HandleException(ex, "ImportNewTemplateButton_Click")
        End Try
    End Sub


    ''' <summary>
    ''' Same pattern as the CSV prompts, filtered to .pptx; returns "" on cancel or error.
    ''' </summary>
    Private Function PromptUserForPptxFile() As String
        Dim selectedFilePath As String = ""
        Try
            Dim myOpenFileDialog As New Microsoft.Win32.OpenFileDialog
            myOpenFileDialog.DefaultExt = ".pptx"
            myOpenFileDialog.Filter = "PowerPoint (.pptx) file|*.pptx"
            Dim result As Boolean? = myOpenFileDialog.ShowDialog()
            If result = True Then
                selectedFilePath = myOpenFileDialog.FileName
            End If
        Catch ex As Exception
            HandleException(ex, "PromptUserForPPTXFile")
        End Try
        Return selectedFilePath
    End Function
    Private Sub CreateDeviceSessionSlideImageFilesFromPptx(ByVal targetCredential As PollModels.Credential, ByVal targetSession As PollModels.Session, ByVal targetPptxFilePath As String)
        Try
            ' Fills _ImportedSlideImageFilesFolderPath with fresh slide images before they are
            ' copied into the session.
            CreateImageFilesFromPptxSlides(targetPptxFilePath, _ImportedSlideImageFilesFolderPath)
            ' Manual sessions go under "\Mas"; Template and every other type go under "\Tem".
            Dim subLvlFolderName As String = "\Tem" ' Session Types are only Manual and Templates
            Select Case (targetSession.SessionType)
                Case (PollModels.Session.SessionTypeEnumeration.Manual)
                    subLvlFolderName = "\Mas"
                Case (PollModels.Session.SessionTypeEnumeration.Template)
                    subLvlFolderName = "\Tem"
                Case Else
                    subLvlFolderName = "\Tem"
            End Select

            ' For example, version "V1", subscription "42", WebAppID 3 and template session "S7"
            ' give "V1\Sub42\App3\Tem\SesS7\Res"; the value is kept in the shared
            ' _LocalPathRelativeToRoot, which other methods also overwrite.
            _LocalPathRelativeToRoot = _DatastoreVersion & "\Sub" & targetCredential.SubscriptionKey & "\App" & CStr(CInt(targetCredential.WebAppID)) & subLvlFolderName & "\Ses" & targetSession.SessionKey & "\Res"
            For Each imageFile As String In My.Computer.FileSystem.GetFiles(_ImportedSlideImageFilesFolderPath, FileIO.SearchOption.SearchTopLevelOnly, New String() {"*.jpg"})
                ' Only top-level .jpg files are copied, and a file with the same name in the Res
                ' folder is overwritten.
                My.Computer.FileSystem.CopyFile(imageFile, _LocalRootFolder & "\" & _LocalPathRelativeToRoot & "\" & My.Computer.FileSystem.GetName(imageFile), True)
            Next

        Catch ex As Exception
            HandleException(ex, "CreateDeviceSessionSlideImageFilesFromPPTX")
        End Try

    End Sub
    Private Sub CreateImageFilesFromPptxSlides(ByVal targetPptxFilePath As String, ByVal targetFolderPath As String)
        Try
            'Delete all files in ImportedImageFilesFolderPath
            For Each FileFullPath As String In My.Computer.FileSystem.GetFiles(targetFolderPath, FileIO.SearchOption.SearchAllSubDirectories, New String() {"*.*"})
                My.Computer.FileSystem.DeleteFile(FileFullPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
            Next

            ' With an empty path the folder is only emptied.
            If targetPptxFilePath <> "" Then
                Dim myPptxConvertor = New PPTXConvertor.PPTXSlideToImageFileConvertor
                ' The inner Finally closes the PowerPoint process even when conversion throws; the
                ' exception still reaches the outer Catch.
                Try
                    myPptxConvertor.SetFileName(targetPptxFilePath)
                    myPptxConvertor.CreateImageFilesFromSlides(targetFolderPath, True)
                Finally
                    myPptxConvertor.ClosePPTProcessSafely()
                End Try
            End If

        Catch ex As Exception
            HandleException(ex, "CreateImageFilesFromPPTXSlides()")
        End Try
    End Sub
    Private Sub UploadSlideImageFilesToCloudDataStore()
        Try
            ' Always builds a "\Tem" path from the cloud credential's session key, whatever the
            ' session type.
            _LocalPathRelativeToRoot = _DatastoreVersion & "\Sub" & CommonComponents.MyCloudCredential.SubscriptionKey & "\App" & CStr(CInt(CommonComponents.MyCloudCredential.WebAppID)) & "\Tem\Ses" & CommonComponents.MyCloudCredential.SessionKey & "\Res"
            ' Copies the top-level .jpg images into the local root under that path, overwriting
            ' same-name files.
            For Each imageFile As String In My.Computer.FileSystem.GetFiles(_ImportedSlideImageFilesFolderPath, FileIO.SearchOption.SearchTopLevelOnly, New String() {"*.jpg"})
                My.Computer.FileSystem.CopyFile(imageFile, _LocalRootFolder & "\" & _LocalPathRelativeToRoot & "\" & My.Computer.FileSystem.GetName(imageFile), True)
            Next
            'Here we can verify all slides has been moved to templatesession
            For Each eacItemInfo As String In My.Computer.FileSystem.GetFiles(_LocalRootFolder & "\" & _LocalPathRelativeToRoot, FileIO.SearchOption.SearchTopLevelOnly, New String() {"*.*"})

                Dim fname As String = My.Computer.FileSystem.GetName(eacItemInfo)
            Next

        Catch ex As Exception
            HandleException(ex, "UploadSlideImageFilesToCloudDataStore")
        End Try

    End Sub

    Private Sub DownloadTemplateSession(ByVal targetSessionKey As String)
        Try
            ' Moves the session as an active Template; a failure here is handled on its own so the
            ' completion step below is still queued.
            _MyCloudPollService.MoveSessionFromCloudDrive(CommonComponents.MyCloudCredential, targetSessionKey, PollModels.Session.SessionTypeEnumeration.Template, PollModels.Session.SessionState.Active)

        Catch ex As Exception
            HandleException(ex, "DownloadTemplateSession1")
        End Try
        Try
            ' Queues DownloadTemplateSessionCompleteAsync on the UI thread at Normal priority; it
            ' runs after this method returns.
            Dispatcher.BeginInvoke(Windows.Threading.DispatcherPriority.Normal, New ThreadStart(AddressOf DownloadTemplateSessionCompleteAsync))
        Catch ex As Exception
            HandleException(ex, "DownloadTemplateSession2")
        End Try
    End Sub
    Private Function DownloadTemplateSessionHeaders() As BindingList(Of String)
        ' Returns the cloud template keys that have no active template header on the device, for
        ' example cloud {A, B, C} and device {B} give {A, C}.
        Dim templateKeysMissingOnDevice As New BindingList(Of String)
        Dim templateSessionOnCloud As List(Of String)
        Try
            Dim eventDriveSessionHeaders As New BindingList(Of PollModels.SessionHeader)
            ' If authentication or either lookup throws, the list built so far is returned, which
            ' is empty when nothing has been compared yet.
            VerifyUserAuthenticated()
            eventDriveSessionHeaders = _MyLocalPollService.GetSessionHeaders(CommonComponents.MyLocalCredential, PollModels.Session.SessionTypeEnumeration.Template, PollModels.Session.SessionState.Active)
            templateSessionOnCloud = CommonComponents.CloudVoteApiClientObj.GetTemplateSessionKeys
            For Each eachSessionHeader In templateSessionOnCloud
                Dim templateSessionHeaderFound As Boolean = False
                For Each templateSessionHeadersOnDevice In eventDriveSessionHeaders
                    ' Keys are compared with exact, case-sensitive string equality.
                    If templateSessionHeadersOnDevice.SessionKey.Equals(eachSessionHeader) Then
                        templateSessionHeaderFound = True
                    End If
                Next
                If Not templateSessionHeaderFound Then
                    templateKeysMissingOnDevice.Add(eachSessionHeader)
                End If
            Next
        Catch ex As Exception
            HandleException(ex, "DownloadTemplateSessionHeaders")
        End Try
        Return templateKeysMissingOnDevice
    End Function
#End Region
#Region "Select Template / Playlist"

    Private Sub PopulatePlaylistListViewModel()


        Try

            ' Cleared first because AddPlaylistItemInViewModel numbers each item from the current
            ' count.
            _PlaylistListViewModel.Clear()
            For Each shPlaylist In _LstPlaylists
                ' Items are added with the default delay, so the control is loaded once below
                ' instead of once per playlist.
                AddPlaylistItemInViewModel(shPlaylist)
            Next

            PlaylistsListViewerControl.LoadItems(_PlaylistListViewModel, True)

            ApplyListViewersDefaultSettings()
            TemplateListViewerControl.SetTitle("")

            ShowView("SlideDeckSourceTypeView")
        Catch ex As Exception
            ' Errors here are logged through _Loger, not through HandleException.
            _Loger.LogInformation("Presenter.PopulatePlaylistListViewModel", ex.Message)
        End Try

    End Sub

    Private Sub AddPlaylistItemInViewModel(playlist As PlaylistModel, Optional delayDisplayingItems As Boolean = True)
        Dim playlistViewModel As ListViewerControl.ListItemViewModel = Nothing

        Try
            playlistViewModel = New ListViewerControl.ListItemViewModel()

            ' ID and Ordinal are both one-based positions, so the third playlist added gets 3 for
            ' both.
            playlistViewModel.ID = (_PlaylistListViewModel.Count + 1)
            playlistViewModel.Ordinal = _PlaylistListViewModel.Count + 1
            playlistViewModel.Caption = playlist.Name
            playlistViewModel.Descriptor = playlist.Description
            playlistViewModel.DisplayDate = playlist.DateCreated
            playlistViewModel.IsPlaylistItem = True


            ' A playlist's picture is the image of its first template, or "" when that template is
            ' not in the template list.
            Dim imagePath As String = GetImagePathOfFirstTemplate(playlist)

            playlistViewModel.ImageSourcePath = imagePath

            _PlaylistListViewModel.Add(playlistViewModel)

            ' Passing False reloads the control right away, for single additions made outside
            ' PopulatePlaylistListViewModel.
            If delayDisplayingItems = False Then
                PlaylistsListViewerControl.LoadItems(_PlaylistListViewModel, False)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Function GetImagePathOfFirstTemplate(playlist As PlaylistModel) As String
        Dim templateImagePath As String = String.Empty
        Try

            ' TemplateIds is a comma-separated list; an empty string splits into one empty id,
            ' which matches nothing and leaves the path "".
            Dim _LstPlaylistTemplateIds = playlist.TemplateIds.Split(",")
            Dim firstTemplateId As String = _LstPlaylistTemplateIds(0)
            ' The first id is compared with the ID of each template list item; only the first
            ' match's image is used.
            Dim matchingTemplates = _TemplateListItemViewModels.Where(Function(templateObj) templateObj.ID = firstTemplateId).[Select](Function(templateObj) templateObj)
            If matchingTemplates.Count > 0 Then
                templateImagePath = matchingTemplates(0).ImageSourcePath
            End If
        Catch ex As Exception
            HandleException(ex, "GetImagePathOfFirstTemplate")
        End Try
        Return templateImagePath
    End Function

    Private Sub StartSelectedPresentation()
        Try

            ' Runs only when exactly one template is selected; otherwise nothing happens.
            If (TemplateListViewerControl.SelectedItems IsNot Nothing) AndAlso (TemplateListViewerControl.SelectedItems.Count = 1) Then
                _SlideShowExecutionType = DorravoCloudVoteEnums.SlideShowExecutionType.SingleTemplate
                _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.Template
                _ActivePollingTemplateSessionKey = TemplateListViewerControl.SelectedItems(0).ID

                'Continue only if Template Status is Active (Synced)
                VerifyTemplateStatus(_ActivePollingTemplateSessionKey)

                'Verify Selected Template has atleast one visible slide
                VerifyTemplateSlidesVisibility(_ActivePollingTemplateSessionKey)

                ' The join and metadata flags are reset before initialization so a new poll starts
                ' from a clean state.
                _IsJoinedActivePoll = False
                _IsMetadataComplete = False
                ContinueWithPollingInitialization()
                CommonComponents.MultiVoteDataManagerObj = New MultiVoteDataManager
            End If
        Catch ex As Exception
            HandleException(ex, "StartSelectedPresentation")
        End Try
    End Sub
    Private Sub StartPlaylist()

        Try
            If (PlaylistsListViewerControl.SelectedItems IsNot Nothing) AndAlso (PlaylistsListViewerControl.SelectedItems.Count = 1) Then

                ' The selected item is matched to a playlist by its caption against the playlist
                ' name; when names repeat, the first match is used.
                Dim selectedPlaylists = From playlistRows In _LstPlaylists Where (Not String.IsNullOrEmpty(playlistRows.Name)) AndAlso playlistRows.Name.Equals(PlaylistsListViewerControl.SelectedItems(0).Caption) Select playlistRows
                If selectedPlaylists.Count > 0 Then
                    _SlideShowExecutionType = DorravoCloudVoteEnums.SlideShowExecutionType.Playlist
                    ' The underscore makes N the access key of the next-presentation button.
                    _PresenterViewModelObj.StartNextPresentationButtonText = "_Next"
                    _LstTemplateIdsOfActivePlaylist = GetTemplateIdsOfActivePlaylist(selectedPlaylists(0))

                    'Continue only if All the Templates in Playlist are Active (Synced)
                    VerifyPlaylistTemplates(_LstTemplateIdsOfActivePlaylist)


                    _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.Template ' Playlist is a sub-slideDeck of type template
                    'Load Templates in Playlist
                    _ActivePollingTemplateSessionKey = _LstTemplateIdsOfActivePlaylist(0)
                    _LstTemplateIdsOfActivePlaylist.RemoveAt(0)

                    _IsJoinedActivePoll = False
                    _IsMetadataComplete = False
                    ContinueWithPollingInitialization()
                    CommonComponents.MultiVoteDataManagerObj = New MultiVoteDataManager
                End If

            End If
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub VerifyTemplateStatus(templateId As String)
        ' Shows a five-second error toast and clears the selection before throwing, so the
        ' caller's Catch stops the start.
        If Not (VerifyTemplateSyncStatus(templateId)) Then
            ShowToastMessage("Selected template must be synced before it can be used", "Error", 5000)
            TemplateListViewerControl.UnselectAll()
            Throw New Exception("Selected template must be synced before it can be used")
        End If
    End Sub
    Private Sub VerifyTemplateSlidesVisibility(templateId As String)
        ' When no local template session is found, the check passes without a toast.
        Dim selectedTemplate As PollModels.Session = _MyLocalPollService.GetTemplateSession(CommonComponents.MyLocalCredential, _ActivePollingTemplateSessionKey)
        If Not IsNothing(selectedTemplate) Then
            ' At least one slide must have IsVisible True; otherwise a three-second toast is
            ' shown, the selection is cleared and the start is stopped.
            Dim hasVisibleSlide = selectedTemplate.Slides.Any(Function(x) x.IsVisible = True)
            If Not hasVisibleSlide Then
                ShowToastMessage("Selected template doesn't have any visible slide", "Error", 3000)
                TemplateListViewerControl.UnselectAll()
                Throw New Exception("Selected template doesn't have any visible slide")
            End If
        End If
    End Sub

    Private Sub VerifyPlaylistTemplates(TemplateIdsOfActivePlaylist As List(Of Double))
        ' Availability is checked before sync status, so a playlist with an unavailable template
        ' shows that message even if sync would also fail.
        If Not ArePlaylistTemplatesAvialable(_LstTemplateIdsOfActivePlaylist) Then
            ShowToastMessage("This Playlist contains inactive Template(s). Please update the Playlist with newest content.", "Error", 5000)
            Throw New Exception("Some Templates in Playlist are not available")
        ElseIf Not VerifyPlaylistTemplatesSyncStatus(_LstTemplateIdsOfActivePlaylist) Then
            ShowToastMessage("This Playlist contains Templates that must be synced before they can be used", "Error", 5000)
            Throw New Exception("Some Templates in Playlist are not synced")
        End If
    End Sub

#End Region

End Class
End Namespace
