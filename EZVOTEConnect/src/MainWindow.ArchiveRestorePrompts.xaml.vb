' Part of the main window that exports a polling session, handles the proxy option buttons, routes
' the Escape key and runs the archive, restore, delete and sync prompts for template and poll
' lists. SetupExportManagerData_Timeline pairs each poll with its template slide, sorts the stored
' responses into one bucket per answer and passes questions, answers, responders and participants
' to MyExportManager. The confirmation prompt is one shared control: SetConfirmationPopup sets its
' subtitle and Yes/No/Cancel delegates before showing it. Each Do handler acts on the selected
' rows of one list, then always hides the prompt and reloads that list. Escape handling reads the
' upload state, the activation flag and the backward-compatibility flag kept in the fields below.
Imports System.Security.Cryptography.X509Certificates
Imports System.ComponentModel
Imports System.Windows.Threading
Imports System.Threading.Thread
Imports System.Threading
Imports System.Management
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Imports ListViewerControl.ListItemViewModel
Imports System.Collections.ObjectModel
Imports DorravoCloudVoteEnums

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Read by GetPendingTaskExecuting: in step-by-step view a False value makes Escape open the
    ''' authentication popup instead of the close prompt.
    ''' </summary>
    Private IsComputerAlreadyActivated As Boolean
    ''' <summary>
    ''' Uploading or Retry counts as a pending template upload for Escape handling. Declining the
    ''' cancel confirmation sets it to Retry, so the upload keeps counting as pending.
    ''' </summary>
    Private _UploadTemplateActionState As UploadTemplateActionsState
    ''' <summary>
    ''' While True, Escape is ignored completely, with no popup hidden or shown.
    ''' </summary>
    Private BackwardCompatibilityTaskRunning As Boolean

    ''' <summary>
    ''' Fills MyExportManager for one polling session and returns True, or False after
    ''' HandleException if any step throws. Calls made before the failure are not undone, so the
    ''' export manager may hold partial data.
    ''' </summary>
    Private Function SetupExportManagerData_Timeline(TargetPollingSession As PollModels.Session) As Boolean
        Dim IsSuccess As Boolean
        Dim AnswerCount As Integer
        Dim TemplateSession As PollModels.Session
        Dim CurrentSlide As PollModels.Slide
        Dim Participants As BindingList(Of PollModels.Participant)
        Dim ParticipantIndex As Integer
        Dim DescriptorPair As KeyValuePair(Of String, String)
        Dim AnswerKeypadSerialNumbers As List(Of List(Of String))
        Dim AnswerResponseDetails As List(Of List(Of TorvaNex.ResponseSpecificDetail))
        Dim Responses As BindingList(Of PollModels.Response)
        Try
            AnswerCount = 0
            TemplateSession = Nothing
            IsSuccess = True
            ' Video lengths are copied by index, so the target session must have at least as many
            ' slides as the template. A shorter list throws and the whole export fails. When no
            ' template is found, the copy is skipped.
            TemplateSession = MyLocalPollService.GetTemplateSession(CommonComponents.MyLocalCredential, TargetPollingSession.TemplateSessionKey)
            If TemplateSession IsNot Nothing Then
                For SlideIndex As Integer = 0 To TemplateSession.Slides.Count - 1
                    TargetPollingSession.Slides(SlideIndex).VideoLengthInSeconds = TemplateSession.Slides(SlideIndex).VideoLengthInSeconds
                Next
            End If
            CurrentSlide = Nothing
            For Each CurrentPoll As PollModels.Poll In TargetPollingSession.Polls
                ' Each poll is matched to its template slide by SlideOrdinal, and the answer count
                ' used to size the buckets below comes from that slide.
                CurrentSlide = GetSpecifiedSlide(TemplateSession, CurrentPoll.SlideOrdinal)
                AnswerCount = CurrentSlide.Question.Answers.Count
                ' A timeline slide is exported with the fixed question text "Timeline" and the
                ' slide's video length. Any other slide uses its own question text and a length of
                ' 0.
                If CurrentSlide.SlideType = PollModels.Slide.SlideTypeEnumeration.Timeline Then
                    MyExportManager.SetQuestion(CurrentPoll.PollOrdinal, "Timeline", CurrentSlide.VideoLengthInSeconds, False, False, "", "", "", "none", False)
                Else
                    MyExportManager.SetQuestion(CurrentPoll.PollOrdinal, CurrentSlide.Question.QuestionText, 0, False, False, "", "", "", "none", False)
                End If
                ' There is one bucket per answer, and bucket k holds the responses whose
                ' SelectedAnswerOrdinal is k+1. The serial-number list and the detail list are
                ' filled in step so their indexes match.
                AnswerKeypadSerialNumbers = New List(Of List(Of String))()
                AnswerResponseDetails = New List(Of List(Of TorvaNex.ResponseSpecificDetail))()
                For Each CurrentAnswer As PollModels.Answer In CurrentSlide.Question.Answers
                    MyExportManager.SetAnswerText(CurrentPoll.PollOrdinal, CurrentAnswer.AnswerOrdinal, CurrentAnswer.AnswerText)
                    AnswerKeypadSerialNumbers.Add(New List(Of String)())
                    AnswerResponseDetails.Add(New List(Of TorvaNex.ResponseSpecificDetail)())
                Next
                ' The response collection type follows the slide type, so timeline responses come
                ' from the timeline store.
                If CurrentSlide.SlideType = PollModels.Slide.SlideTypeEnumeration.Timeline Then
                    Responses = MyLocalPollService.GetPollResponsesFromDataStore(CommonComponents.MyLocalCredential.SubscriptionKey, CStr(CommonComponents.MyLocalCredential.WebAppID), TargetPollingSession.SessionKey, CurrentPoll.PollOrdinal, PollModels.Slide.ResponseCollectionTypeEnumeration.Timeline, False)
                Else
                    Responses = MyLocalPollService.GetPollResponsesFromDataStore(CommonComponents.MyLocalCredential.SubscriptionKey, CStr(CommonComponents.MyLocalCredential.WebAppID), TargetPollingSession.SessionKey, CurrentPoll.PollOrdinal, PollModels.Slide.ResponseCollectionTypeEnumeration.Standard, False)
                End If
                For Each CurrentResponse As PollModels.Response In Responses
                    ' Responses whose selected ordinal is above the slide's answer count are
                    ' dropped. For example, with 4 answers a response with ordinal 5 is skipped.
                    If CurrentResponse.SelectedAnswerOrdinal <= AnswerCount Then
                        AnswerKeypadSerialNumbers(CurrentResponse.SelectedAnswerOrdinal - 1).Add(CurrentResponse.ParticipantKey)
                        ' CUInt on VideoTime throws OverflowException for negative or too-large
                        ' values, which makes the whole method return False.
                        AnswerResponseDetails(CurrentResponse.SelectedAnswerOrdinal - 1).Add(New TorvaNex.ResponseSpecificDetail() With {.KeypadSerialNumber = CurrentResponse.ParticipantKey, .ResponseVideoTime = CUInt(CurrentResponse.VideoTime)})
                    End If
                Next
                ' The loop runs one step past the answer count, but the Count guard stops the
                ' extra step. With 3 answers, ordinal 4 fails Count >= 4 because the list holds
                ' only 3 buckets. Only non-empty buckets are sent.
                For AnswerOrdinal As Integer = 1 To AnswerCount + 1
                    If AnswerKeypadSerialNumbers.Count >= AnswerOrdinal AndAlso AnswerKeypadSerialNumbers(AnswerOrdinal - 1).Count > 0 Then
                        MyExportManager.SetAnswerKeypadSerialNumbers(CurrentPoll.PollOrdinal, AnswerOrdinal, AnswerKeypadSerialNumbers(AnswerOrdinal - 1), AnswerResponseDetails(AnswerOrdinal - 1))
                    End If
                Next
            Next
            ' Participants are numbered from 1 in the order the service returns them, and that
            ' index ties SetParticipant to SetParticipantDescriptorValue.
            Participants = MyLocalPollService.GetPollingSessionParticipants(CommonComponents.MyLocalCredential, TargetPollingSession.SessionKey)
            ParticipantIndex = 0
            For Each CurrentParticipant As PollModels.Participant In Participants
                ParticipantIndex += 1
                MyExportManager.SetParticipant(ParticipantIndex, CurrentParticipant.ParticipantKey, CurrentParticipant.Weight.Value)
                ' The descriptor key is the label text shown in the view model, and its value is
                ' the participant's Tag.
                DescriptorPair = New KeyValuePair(Of String, String)(_MainWindowViewModelObj.EmployeeTagLabelText, CurrentParticipant.Tag)
                MyExportManager.SetParticipantDescriptorValue(ParticipantIndex, DescriptorPair)
            Next
            MyExportManager.SetKeypadSnLabelText(_MainWindowViewModelObj.KeypadSNLabelText)
        Catch ex As Exception
            IsSuccess = False
            HandleException(ex, "SetupExportManagerData_Timeline")
        End Try
        Return IsSuccess
    End Function

    Private Sub SyncDataButton_Click(sender As Object, e As RoutedEventArgs) Handles SyncDataButton.Click
    End Sub

    ''' <summary>
    ''' Hides the long-operation popup and reloads the template list.
    ''' </summary>
    Private Sub btnStop_Click(sender As Object, e As RoutedEventArgs) Handles btnStop.Click
        Try
            HideLongOperationPopup()
            DisplayTemplateSessionsAsync()
        Catch ex As Exception
            HandleException("MainWindow.btnStop_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checked can fire while the XAML is still loading, before the later proxy controls exist. For
    ''' that reason each control is null-checked and a NullReferenceException is swallowed without
    ''' logging. Automatic proxy locks the manual fields and forces default credentials on.
    ''' </summary>
    Private Sub rbtnAutoProxy_Checked(sender As Object, e As RoutedEventArgs) Handles rbtnAutoProxy.Checked
        Try
            If Not IsNothing(pbxProxyPassword) Then
                pbxProxyPassword.IsEnabled = False
            End If
            If Not IsNothing(txtProxyAddress) Then
                txtProxyAddress.IsEnabled = False
            End If
            If Not IsNothing(txtProxyPort) Then
                txtProxyPort.IsEnabled = False
            End If
            If Not IsNothing(txtProxyUserName) Then
                txtProxyUserName.IsEnabled = False
            End If
            If Not IsNothing(cbxUseDefaultCreds) Then
                cbxUseDefaultCreds.IsChecked = True
            End If
            If Not IsNothing(cbxUseDefaultCreds) Then
                cbxUseDefaultCreds.IsEnabled = True
            End If
        Catch ex As NullReferenceException
        Catch ex As Exception
            HandleException("MainWindow.rbtnAutoProxy_Checked", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses the automatic-proxy settings: the manual fields are enabled and default credentials
    ''' are unchecked and locked. There are no null checks here, so any failure goes to
    ''' HandleException.
    ''' </summary>
    Private Sub rbtnManualProxy_Checked(sender As Object, e As RoutedEventArgs) Handles rbtnManualProxy.Checked
        Try
            pbxProxyPassword.IsEnabled = True
            txtProxyAddress.IsEnabled = True
            txtProxyPort.IsEnabled = True
            txtProxyUserName.IsEnabled = True
            cbxUseDefaultCreds.IsChecked = False
            cbxUseDefaultCreds.IsEnabled = False
        Catch ex As Exception
            HandleException("MainWindow.rbtnManualProxy_Checked", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Decides what Escape should act on. A pending upload takes priority over authentication, and
    ''' authentication is only considered in step-by-step view. The result is None in all other
    ''' cases, and also when an exception occurs.
    ''' </summary>
    Private Function GetPendingTaskExecuting() As PendingTask
        Dim Result As PendingTask = PendingTask.None
        Try
            If _UploadTemplateActionState = UploadTemplateActionsState.Uploading OrElse _UploadTemplateActionState = UploadTemplateActionsState.Retry Then
                Result = PendingTask.UploadTemplateSession
            ElseIf _MainWindowViewModelObj.ShowStepByStepView Then
                If Not CommonComponents.MyLocalCredential.IsAuthenticated OrElse Not IsComputerAlreadyActivated Then
                    Result = PendingTask.Authenticate
                End If
            End If
        Catch ex As Exception
            HandleException("MainWindow.GetPendingTaskExecuting", ex)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Only Escape is handled. When nothing is pending, it hides the generic popup first, then the
    ''' long-operation popup, and otherwise asks to close the application. Only that last branch
    ''' marks the key as handled.
    ''' </summary>
    Private Sub MainWindow_KeyDown(sender As Object, e As KeyEventArgs)
        Try
            Select Case e.Key
                Case Key.Escape
                    If BackwardCompatibilityTaskRunning Then
                        Exit Sub
                    End If
                    Select Case GetPendingTaskExecuting()
                        Case PendingTask.None
                            If CheckPopupsVisibility() Then
                                HidePopup()
                            ElseIf LongOperationPopup.Visibility = Visibility.Visible Then
                                HideLongOperationPopup()
                            Else
                                e.Handled = True
                                ShowLongOperationPopup(LongOperationType.CloseAppPopup)
                            End If
                        Case PendingTask.UploadTemplateSession
                            ShowCancelUploadConfirmation()
                        Case PendingTask.Authenticate
                            ShowLongOperationPopup(LongOperationType.Authentication)
                    End Select
            End Select
        Catch ex As Exception
            HandleException("MainWindow.MainWindow_KeyDown", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The dialog is queued on the dispatcher, so this returns before the user answers. Yes
    ''' force-closes the window. No sets the state to Retry, so a later Escape offers cancellation
    ''' again.
    ''' </summary>
    Private Function ShowCancelUploadConfirmation() As Object
        Try
            Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(Sub()
                                                                                      tbpGeneric.PopupSubtitle = "Template Upload is in progress. Do you want to cancel it?"
                                                                                      tbpGeneric.ButtonOneText = "Yes"
                                                                                      tbpGeneric.ButtonTwoText = "No"
                                                                                      If tbpGeneric.ShowDialog() Then
                                                                                          ForceClose()
                                                                                      Else
                                                                                          _UploadTemplateActionState = UploadTemplateActionsState.Retry
                                                                                      End If
                                                                                  End Sub))
        Catch ex As Exception
            HandleException("MainWindow.ShowCancelUploadConfirmation", ex)
        End Try
        Return ShowCancelUploadConfirmation
    End Function

    ''' <summary>
    ''' Shows the active templates tab. Clearing the archived list's selection means
    ''' DoRestoreTemplates, which reads that list, cannot act on rows the user can no longer see.
    ''' The restore button is swapped for the archive button.
    ''' </summary>
    Private Sub btnActiveTemplates_Click(sender As Object, e As RoutedEventArgs) Handles btnActiveTemplates.Click
        Try
            btnActiveTemplates.Style = CType(Me.Resources("SelectedTabItemButtonStyle"), Style)
            btnArchivedTemplates.Style = CType(Me.Resources("TabItemButtonStyle"), Style)
            TemplateListViewerControl.Visibility = Visibility.Visible
            ArchivedTemplateListViewerControl.Visibility = Visibility.Collapsed
            ArchivedTemplateListViewerControl.UnselectAll()
            btnRestoreTemplates.Visibility = Visibility.Collapsed
            btnArchiveTemplates.Visibility = Visibility.Visible
        Catch ex As Exception
            HandleException("MainWindow.btnActiveTemplates_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Wires the shared yes/no prompt for one action and then shows it. Cancel always goes to
    ''' CancelButtonHandler. Delete and restore-deleted use HideYesNoPrompt as their No handler. The
    ''' Else branch changes only the subtitle and keeps whatever Yes and No handlers an earlier call
    ''' set.
    ''' </summary>
    Private Sub SetConfirmationPopup(actionType As ConfirmAction)
        Try
            glassYesNoPrompt.CancelButtonDelegateRef = AddressOf CancelButtonHandler
            Select Case actionType
                Case ConfirmAction.RestoreTemplates
                    glassYesNoPrompt.Subtitle = "Are you sure you want to do this?"
                    glassYesNoPrompt.YesButtonDelegateRef = AddressOf DoRestoreTemplates
                    glassYesNoPrompt.NoButtonDelegateRef = AddressOf DontRestoreTemplates
                Case ConfirmAction.ArchiveTemplates
                    glassYesNoPrompt.Subtitle = "Are you sure you want to do this?"
                    glassYesNoPrompt.YesButtonDelegateRef = AddressOf DoArchiveTemplates
                    glassYesNoPrompt.NoButtonDelegateRef = AddressOf DontArchiveTemplates
                Case ConfirmAction.RestorePolls
                    glassYesNoPrompt.Subtitle = "Are you sure you want to do this?"
                    glassYesNoPrompt.YesButtonDelegateRef = AddressOf DoRestorePolls
                    glassYesNoPrompt.NoButtonDelegateRef = AddressOf DontRestorePolls
                Case ConfirmAction.ArchivePolls
                    ' Archiving polls shows the irreversibility warning only in step-by-step view.
                    If _MainWindowViewModelObj.ShowStepByStepView Then
                        glassYesNoPrompt.Subtitle = "This action is irreversible. Are you sure you want to do this?"
                    Else
                        glassYesNoPrompt.Subtitle = "Are you sure you want to do this?"
                    End If
                    glassYesNoPrompt.YesButtonDelegateRef = AddressOf DoArchivePolls
                    glassYesNoPrompt.NoButtonDelegateRef = AddressOf DontArchivePolls
                Case ConfirmAction.SyncPolls
                    glassYesNoPrompt.Subtitle = "Are you sure you want to upload the sessions?"
                    glassYesNoPrompt.YesButtonDelegateRef = AddressOf DoSyncPolls
                    glassYesNoPrompt.NoButtonDelegateRef = AddressOf DontSyncPolls
                Case ConfirmAction.DeletePolls
                    glassYesNoPrompt.Subtitle = "Are you sure you want to delete the selected session(s)?"
                    glassYesNoPrompt.YesButtonDelegateRef = AddressOf DoDeletePolls
                    glassYesNoPrompt.NoButtonDelegateRef = AddressOf HideYesNoPrompt
                Case ConfirmAction.RestoreDeletedPolls
                    glassYesNoPrompt.Subtitle = "Are you sure you want to do this?"
                    glassYesNoPrompt.YesButtonDelegateRef = AddressOf DoRestoreDeletedPolls
                    glassYesNoPrompt.NoButtonDelegateRef = AddressOf HideYesNoPrompt
                Case Else
                    glassYesNoPrompt.Subtitle = "Are you sure you want to do this?"
            End Select
            glassYesNoPrompt.Focus()
            glassYesNoPrompt.Show()
        Catch ex As Exception
            HandleException("MainWindow.ShowConfirmationPopup", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Restores soft-deleted polling sessions selected in the deleted-polls list, one service call
    ''' per row. If a call throws, the remaining rows are skipped and earlier ones stay restored.
    ''' The Finally block still hides the prompt and reloads the poll lists.
    ''' </summary>
    Private Sub DoRestoreDeletedPolls()
        Dim SelectedItems As ObservableCollection(Of ListViewerControl.ListItemViewModel)
        Try
            SelectedItems = DeletedPollsListViewerControl.SelectedItems
            If SelectedItems IsNot Nothing AndAlso SelectedItems.Count > 0 Then
                For Each SelectedItem As ListViewerControl.ListItemViewModel In SelectedItems
                    MyLocalPollService.RestoreSoftDeletedSesssion(CommonComponents.MyLocalCredential, SelectedItem.ID, PollModels.Session.SessionTypeEnumeration.Polling)
                Next
            End If
        Catch ex As Exception
            HandleException("MainWindow.DoRestoreDeletedPolls", ex)
        Finally
            glassYesNoPrompt.Hide()
            DisplayPollSessionsAsync()
        End Try
    End Sub

    ''' <summary>
    ''' Soft-deletes the polling sessions selected in the archived polls list, so only archived
    ''' sessions can be deleted this way. It stops at the first failure like the other handlers and
    ''' always hides the prompt and reloads.
    ''' </summary>
    Private Sub DoDeletePolls()
        Dim SelectedItems As ObservableCollection(Of ListViewerControl.ListItemViewModel)
        Try
            SelectedItems = ArchivedPollsListViewerControl.SelectedItems
            If SelectedItems IsNot Nothing AndAlso SelectedItems.Count > 0 Then
                For Each SelectedItem As ListViewerControl.ListItemViewModel In SelectedItems
                    MyLocalPollService.SoftDeleteSession(CommonComponents.MyLocalCredential, SelectedItem.ID, PollModels.Session.SessionTypeEnumeration.Polling)
                Next
            End If
        Catch ex As Exception
            HandleException("MainWindow.DoDeletePolls", ex)
        Finally
            glassYesNoPrompt.Hide()
            DisplayPollSessionsAsync()
        End Try
    End Sub

    ''' <summary>
    ''' Only sets _IsInMainWindow; it does not hide the prompt itself.
    ''' </summary>
    Private Sub CancelButtonHandler()
        Try
            _IsInMainWindow = True
        Catch ex As Exception
            HandleException("MainWindow.CancelButtonHandler", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the templates selected in the archived template list as Template sessions, then
    ''' always hides the prompt and reloads the template lists.
    ''' </summary>
    Private Sub DoRestoreTemplates()
        Dim SelectedItems As ObservableCollection(Of ListViewerControl.ListItemViewModel)
        Try
            SelectedItems = ArchivedTemplateListViewerControl.SelectedItems
            If SelectedItems IsNot Nothing AndAlso SelectedItems.Count > 0 Then
                For Each SelectedItem As ListViewerControl.ListItemViewModel In SelectedItems
                    MyLocalPollService.RestoreSesssion(CommonComponents.MyLocalCredential, SelectedItem.ID, PollModels.Session.SessionTypeEnumeration.Template)
                Next
            End If
        Catch ex As Exception
            HandleException("MainWindow.DoRestoreTemplates", ex)
        Finally
            glassYesNoPrompt.Hide()
            DisplayTemplateSessionsAsync()
        End Try
    End Sub

    ''' <summary>
    ''' Restores the polling sessions selected in the archived polls list, then always hides the
    ''' prompt and reloads the poll lists.
    ''' </summary>
    Private Sub DoRestorePolls()
        Dim SelectedItems As ObservableCollection(Of ListViewerControl.ListItemViewModel)
        Try
            SelectedItems = ArchivedPollsListViewerControl.SelectedItems
            If SelectedItems IsNot Nothing AndAlso SelectedItems.Count > 0 Then
                For Each SelectedItem As ListViewerControl.ListItemViewModel In SelectedItems
                    MyLocalPollService.RestoreSesssion(CommonComponents.MyLocalCredential, SelectedItem.ID, PollModels.Session.SessionTypeEnumeration.Polling)
                Next
            End If
        Catch ex As Exception
            HandleException("MainWindow.DoRestorePolls", ex)
        Finally
            glassYesNoPrompt.Hide()
            DisplayPollSessionsAsync()
        End Try
    End Sub

    ''' <summary>
    ''' No handler for restoring templates: it just hides the prompt and changes no data.
    ''' </summary>
    Private Sub DontRestoreTemplates()
        Try
            glassYesNoPrompt.Hide()
        Catch ex As Exception
            HandleException("MainWindow.DontRestoreTemplates", ex)
        End Try
    End Sub

    Private Sub DontRestorePolls()
        Try
            glassYesNoPrompt.Hide()
        Catch ex As Exception
            HandleException("MainWindow.DontRestorePolls", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Archives the templates selected in the active template list. Rows processed before a failure
    ''' stay archived. The template lists reload in every case.
    ''' </summary>
    Private Sub DoArchiveTemplates()
        Dim SelectedItems As ObservableCollection(Of ListViewerControl.ListItemViewModel)
        Try
            SelectedItems = TemplateListViewerControl.SelectedItems
            If SelectedItems IsNot Nothing AndAlso SelectedItems.Count > 0 Then
                For Each SelectedItem As ListViewerControl.ListItemViewModel In SelectedItems
                    MyLocalPollService.ArchiveSession(CommonComponents.MyLocalCredential, SelectedItem.ID, PollModels.Session.SessionTypeEnumeration.Template)
                Next
            End If
        Catch ex As Exception
            HandleException("MainWindow.DoArchiveTemplates", ex)
        Finally
            glassYesNoPrompt.Hide()
            DisplayTemplateSessionsAsync()
        End Try
    End Sub

    ''' <summary>
    ''' Archives the polling sessions selected in the active polls list, then always hides the
    ''' prompt and reloads the poll lists.
    ''' </summary>
    Private Sub DoArchivePolls()
        Dim SelectedItems As ObservableCollection(Of ListViewerControl.ListItemViewModel)
        Try
            SelectedItems = PollsListViewerControl.SelectedItems
            If SelectedItems IsNot Nothing AndAlso SelectedItems.Count > 0 Then
                For Each SelectedItem As ListViewerControl.ListItemViewModel In SelectedItems
                    MyLocalPollService.ArchiveSession(CommonComponents.MyLocalCredential, SelectedItem.ID, PollModels.Session.SessionTypeEnumeration.Polling)
                Next
            End If
        Catch ex As Exception
            HandleException("MainWindow.DoArchivePolls", ex)
        Finally
            glassYesNoPrompt.Hide()
            DisplayPollSessionsAsync()
        End Try
    End Sub

    ''' <summary>
    ''' The upload is done entirely by SyncPollSessionWorkhorse. The prompt is hidden after it
    ''' returns or throws, and no list is reloaded here.
    ''' </summary>
    Private Sub DoSyncPolls()
        Try
            SyncPollSessionWorkhorse()
        Catch ex As Exception
            HandleException(System.Reflection.MethodBase.GetCurrentMethod().Name, ex)
        Finally
            glassYesNoPrompt.Hide()
        End Try
    End Sub

    ''' <summary>
    ''' Logs using the method's own name, taken through reflection, instead of a fixed string.
    ''' </summary>
    Private Sub DontSyncPolls()
        Try
            glassYesNoPrompt.Hide()
        Catch ex As Exception
            HandleException(System.Reflection.MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Sub

    Private Sub DontArchiveTemplates()
        Try
            glassYesNoPrompt.Hide()
        Catch ex As Exception
            HandleException("MainWindow.DontArchiveTemplates", ex)
        End Try
    End Sub

    Private Sub DontArchivePolls()
        Try
            glassYesNoPrompt.Hide()
        Catch ex As Exception
            HandleException("MainWindow.DontArchivePolls", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shared No handler for the delete and restore-deleted prompts.
    ''' </summary>
    Private Sub HideYesNoPrompt()
        Try
            glassYesNoPrompt.Hide()
        Catch ex As Exception
            HandleException(ex, "HideYesNoPrompt")
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of the active tab: this shows the archived list and clears the active list's
    ''' selection, so DoArchiveTemplates cannot act on hidden rows. The archive button is swapped
    ''' for the restore button.
    ''' </summary>
    Private Sub btnArchivedTemplates_Click(sender As Object, e As RoutedEventArgs) Handles btnArchivedTemplates.Click
        Try
            btnActiveTemplates.Style = CType(Me.Resources("TabItemButtonStyle"), Style)
            btnArchivedTemplates.Style = CType(Me.Resources("SelectedTabItemButtonStyle"), Style)
            ArchivedTemplateListViewerControl.Visibility = Visibility.Visible
            TemplateListViewerControl.Visibility = Visibility.Collapsed
            TemplateListViewerControl.UnselectAll()
            btnRestoreTemplates.Visibility = Visibility.Visible
            btnArchiveTemplates.Visibility = Visibility.Collapsed
        Catch ex As Exception
            HandleException("MainWindow.btnArchivedTemplates_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the long-operation popup of the ArchiveTemplates type rather than the yes/no prompt
    ''' directly.
    ''' </summary>
    Private Sub btnArchiveTemplates_Click(sender As Object, e As RoutedEventArgs) Handles btnArchiveTemplates.Click
        Try
            ShowLongOperationPopup(LongOperationType.ArchiveTemplates)
        Catch ex As Exception
            HandleException("MainWindow.btnArchive_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' A community template comes as a PowerPoint file: the file chosen becomes a template in the
    ''' local store and the template lists reload. Cancelling the file dialog imports nothing.
    ''' </summary>
    Private Async Sub ImportTemplateButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim pptxFilePath As String = PromptUserForPPTXFile()
            ' An empty path means the file dialog was cancelled, so the cursor is never changed on
            ' that path.
            If pptxFilePath = "" Then Return
            ' The wait cursor is cleared both after the await and in the Catch block, so a failed
            ' import does not leave it stuck.
            Mouse.OverrideCursor = Cursors.Wait
            Dim importedTemplate As PollModels.Session = Await CreateDeviceSessionFromPPTX(PollModels.Session.SessionTypeEnumeration.TemplateSession, pptxFilePath)
            Mouse.OverrideCursor = Nothing
            ' A Nothing result means no template was created, so the lists are not reloaded and no
            ' toast is shown.
            If importedTemplate IsNot Nothing Then
                DisplayTemplateSessionsAsync()
                ShowToastMessage("Template imported.", "Import Template", 3000)
            End If
        Catch ex As Exception
            Mouse.OverrideCursor = Nothing
            HandleException("MainWindow.ImportTemplateButton_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the archive confirmation only when at least one active template is selected; otherwise
    ''' it does nothing.
    ''' </summary>
    Private Sub ShowArchiveTemplatesConfirmationPopup()
        Try
            If TemplateListViewerControl.SelectedItems IsNot Nothing AndAlso TemplateListViewerControl.SelectedItems.Count > 0 Then
                SetConfirmationPopup(ConfirmAction.ArchiveTemplates)
            End If
        Catch ex As Exception
            HandleException("MainWindow.ShowArchiveConfirmationPopup", ex)
        End Try
    End Sub

End Class
