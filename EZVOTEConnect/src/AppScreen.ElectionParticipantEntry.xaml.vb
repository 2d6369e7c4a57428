' Handles the participant-entry and session-start steps of the main window. It restores a saved
' question list and participant list, builds and edits a list of keypad IDs with optional tags,
' imports and exports that list as two-field CSV records, and starts election polling. Entries
' live in _ParticipantViewModels until the Next button turns them into grid participants,
' refreshes the participant grid and calls InitializeElectionPolling. InitializeElectionPolling
' gives local credentials and the poll service to every election control, then attaches or sets up
' the hardware polling manager for offline and hybrid sessions. Most handlers catch their own
' failures and pass them to HandleException with their own name.
Imports System
Imports System.Collections.ObjectModel
Imports System.Net.Http
Imports System.Threading
Imports System.Windows
Imports System.Windows.Input
Imports Microsoft.VisualBasic.CallType
Imports System.Windows.Threading
Imports CategoryGameAppControlLibrary
Imports ClassConverter
Imports ElectionAppControlLibrary
Imports TriviaGameAppControlLibrary
Imports Logging
Imports Dorravo

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window

#Region " Declarations "


    ''' <summary>
    ''' Read by InitializeElectionPolling, where only the Resuming value changes the flow: both
    ''' election controls are told to resume polling before the active one is reset.
    ''' </summary>
    Private ResumeSessionActionState As DorravoCloudVoteEnums.ResumeSessionActionState

    ''' <summary>
    ''' Typed as Object but only ever given a Boolean here; InitializeElectionPolling sets it to
    ''' False as polling starts.
    ''' </summary>
    Private isStarting As Object



#End Region


    ''' <summary>
    ''' Restores the parts of a saved session that the user chose. topicList restores questions,
    ''' participantList restores participants, and resetQuestions clears the restored questions'
    ''' poll data. IsRestored stays False while this runs and is set back to True in Finally, even
    ''' when a step fails.
    ''' </summary>
    Public Sub RestorePreviousStateConfirmation_EventHandler(topicList As Boolean, participantList As Boolean, resetQuestions As Boolean)
        Try
            IsRestored = False

            If (resetQuestions) Then
                ' Saves state with Nothing in every slot except the current restore-session
                ' settings. This happens before the question list is read back below.
                _ElectionAppStateManager.SaveState(Nothing, Nothing, MyElectionMainAppUserControl.GetRestoreSessionSettings(), Nothing, Nothing)
            End If

            If topicList Then
                Dim questions As List(Of ElectionQuestion) = _ElectionAppStateManager.GetQuestionList()

                If questions IsNot Nothing Then
                    ' With resetQuestions each question is reset. Otherwise the questions keep
                    ' their results, and each one already polled is flagged as previewable.
                    If resetQuestions Then
                        ResetQuestionsData(questions)
                    Else
                        For Each question As ElectionQuestion In questions
                            If question.HasPolled = True Then
                                question.IsPreviewAvailable = True
                            End If
                        Next
                    End If

                    ' The control gets the list first, then the same list is saved back, so the
                    ' stored state matches what the control shows.
                    MyElectionMainAppUserControl.RestoreTopicList(questions)
                    _ElectionAppStateManager.SaveQuestionsState(questions)
                End If
            End If
            If participantList Then
                Dim participants As List(Of PollModels.GridParticipant) = _ElectionAppStateManager.GetParticipantList()

                If participants IsNot Nothing Then
                    ' Participants are pushed to the control and then saved back, in the same
                    ' order as the questions above.
                    MyElectionMainAppUserControl.RestoreParticipantList(participants)

                    _ElectionAppStateManager.SaveParticipantsState(participants)
                End If
            End If
            ' When participants are not restored, the shared Category_Color table is cleared and
            ' the participant categories are saved after that clear.
            If participantList = False Then
                PollModels.GridParticipant.Category_Color.Clear()
                _ElectionAppStateManager.SaveParticipantsCategory()
            End If
            ' These three steps run whether or not any list was restored. They sort offline
            ' participants, refresh the edit-button state and reapply the sidebar's
            ' remove-least-vote-getter setting.
            MyElectionMainAppUserControl.ElectionParticipantListViewModel.SortOfflineParticipantsOnStart()
            MyElectionMainAppUserControl.QuestionViewModel.CheckEditButtonSettings()
            ApplyRemoveLeastVoteGetterState(MyElectionMainAppUserControl.GetMainSidebarSettings())
        Catch ex As Exception
            HandleException(ex, "RestorePreviousStateConfirmation_EventHandler")
        Finally
            IsRestored = True
        End Try
    End Sub
    Private Sub ResetQuestionsData(Questions As List(Of ElectionQuestion))
        For Each ElectionQuestion As ElectionQuestion In Questions
            ElectionQuestion.ResetQuestion()
        Next
    End Sub

    ''' <summary>
    ''' Returns True when at least one question qualifies, meaning polled, no screenshot saved yet,
    ''' and not a pre-polled saved topic. This holds even if a qualifying question's state cannot be
    ''' loaded. It returns False when none qualify or an exception occurs.
    ''' </summary>
    Function GenerateScreenShotForActiveSession()
        Try
            Dim bIsScreenShotGenerated = False
            Dim questions As List(Of ElectionQuestion) = MyElectionMainAppUserControl.QuestionViewModel.QuestionList.Where(Function(q) (q.HasPolled = True) AndAlso (q.QuestionStateIsScreenShotSaved = False) AndAlso (q.isPrePolledSavedTopic = False)).ToList()
            If questions.Count > 0 Then
                bIsScreenShotGenerated = True
                For Each question As ElectionQuestion In questions
                    ' Records whether the state was Nothing before loading. Then state loaded only
                    ' for the screenshot can be released afterwards, unless the question is being
                    ' reviewed.
                    Dim isQuestionStateNull = (question.QuestionState Is Nothing)
                    Dim bQuestionStateLoaded = EnsureQuestionStateLoaded(question, "GenerateScreenShotForActiveSession")

                    If bQuestionStateLoaded Then
                        Me.LoadQuestionForScreenShot(question)
                        MyElectionAppUserControl.SaveScreenShot(question.QuestionState.PollSlideOrdinal)

                        ' The flag is set on both the state and the question, so the filter above
                        ' skips this question on the next call. The question is then saved.
                        question.QuestionState.isScreenShotSaved = True
                        question.QuestionStateIsScreenShotSaved = True
                        _ElectionAppStateManager.SaveQuestionState(question)

                        If (isQuestionStateNull = True AndAlso question.IsReviewing = False) Then
                            question.ClearQuestionStateReference()
                        End If
                    End If
                Next

                ' After the loop the whole question list is saved, and the election control used
                ' to render the screenshots is collapsed.
                _ElectionAppStateManager.SaveQuestionsState(MyElectionMainAppUserControl.QuestionViewModel.QuestionList.ToList)
                MyElectionAppUserControl.Visibility = Visibility.Collapsed
            Else
                bIsScreenShotGenerated = False
            End If
            Return bIsScreenShotGenerated
        Catch ex As Exception
            HandleException(ex, "GenerateScreenShotForActiveSession")
            Return False
        End Try
    End Function
    Private Sub SetElectionsCustomAnswersText()
        Try
            Dim answerOptionsSettings = _ElectionAppStateManager.GetAnswerOptionSettings()
            ' Default options are used only when the stored settings have no answer options. The
            ' defaults are three answers, with the third enabled but its votes not counted.
            If answerOptionsSettings.AnswerOptions Is Nothing OrElse answerOptionsSettings.AnswerOptions.Count = 0 Then
                answerOptionsSettings = New AnswerOptionSettings()
                answerOptionsSettings.AnswerOptions.Add("TownvoteCustomAnswerText1", "Yes")
                answerOptionsSettings.AnswerOptions.Add("TownvoteCustomAnswerText2", "No")
                answerOptionsSettings.AnswerOptions.Add("TownvoteCustomAnswerText3", "Abs")

                answerOptionsSettings.Enable3rdAnswer = True
                answerOptionsSettings.Count3rdAnswerVote = False
            End If
            MyElectionMainAppUserControl.SetAnswerOptionsCustomText(answerOptionsSettings)
        Catch ex As Exception
            HandleException(ex, "SetElectionsCustomAnswersText")
        End Try
    End Sub
    ''' <summary>
    ''' Converts each entry into a grid participant. The keypad serial is the key with leading zeros
    ''' stripped, so "000123" becomes "123", and the tag goes into FirstName. The grid is refreshed
    ''' before polling starts.
    ''' </summary>
    Private Sub ElectionParticipantListViewNextButton_Click()
        Try
            Dim gridParticipants As New List(Of PollModels.GridParticipant)()

            For Each participantViewModel As ParticipantViewModel In _ParticipantViewModels
                Dim gridParticipant As New PollModels.GridParticipant()
                gridParticipant.KeypadSerialNumber = participantViewModel.ParticipantKey.TrimStart("0"c)
                gridParticipant.FirstName = participantViewModel.ParticipantTag
                gridParticipants.Add(gridParticipant)
            Next

            RefreshParticipants(gridParticipants, True)
            InitializeElectionPolling()
        Catch ex As Exception
            HandleException(ex, "ElectionParticipantListViewNextButton_Click()")
        End Try
    End Sub

    Private Sub ElectionParticipantKeypadIDTextBox_KeyUp(sender As Object, e As KeyEventArgs)
        Try
            ' Enter in the keypad box only moves focus to the tag box, and only when the keypad
            ' box is not blank.
            If e.Key = Key.Enter Then
                If Me.ElectionParticipantKeypadIDTextBox.Text.Trim() <> "" Then
                    ElectionParticipantTagTextBox.Focus()
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "ElectionParticipantKeypadIDTextBox_KeyUp()")
        End Try
    End Sub

    Private Function IsSimilarToKeypadId(keypadTag As String) As Boolean
        Dim bSimilarToKeypadId As Boolean = False
        Try
            ' True when the text begins with KeypadSnPrefix, compared case-insensitively under the
            ' invariant culture, and the next four characters are numeric. With a two-character
            ' prefix, the tag needs at least six characters. Shorter text makes Substring throw,
            ' which is reported, and False is returned.
            If (keypadTag.Substring(0, _ParticipantValidationManager.KeypadSnPrefix.Length).Equals(_ParticipantValidationManager.KeypadSnPrefix, System.StringComparison.InvariantCultureIgnoreCase) AndAlso IsNumeric(keypadTag.Substring(_ParticipantValidationManager.KeypadSnPrefix.Length, 4))) Then
                bSimilarToKeypadId = True
            Else
                bSimilarToKeypadId = False
            End If
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        Return bSimilarToKeypadId
    End Function
    Private Function IsValidKeypadId(keypadId As String, ByRef errorMessage As String) As Boolean
        Dim bValidKeypadTag As Boolean = False
        Try
            ' Passes False as the second argument, and errorMessage is filled by the validation
            ' manager. If the call throws, the result stays False.
            bValidKeypadTag = _ParticipantValidationManager.IsValidKeypadId(keypadId, False, errorMessage)
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        Return bValidKeypadTag
    End Function
    Private Function IsValidKeypadTag(keypadTag As String, ByRef errorMessage As String) As Boolean
        Dim bValidKeypadTag As Boolean = False
        Try
            ' Same pattern as IsValidKeypadId, applied to the tag.
            bValidKeypadTag = _ParticipantValidationManager.IsValidKeypadTag(keypadTag, False, errorMessage)
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        Return bValidKeypadTag
    End Function
    Private Sub ShowValidationError(errorMessage As String)
        Try
            ' The sound plays in the background, so showing the message is not delayed.
            My.Computer.Audio.Play(My.Resources.autistic_lucario__error, AudioPlayMode.Background)
            Me.tblPLValidationError.Text = errorMessage
            Me.PLValidationError.Visibility = Visibility.Visible
        Catch ex As Exception
            HandleException(ex, "ShowValidationError()")
        End Try
    End Sub
    Private Sub HideValidationError()
        Try
            ' Only collapses the panel. The last message text stays in tblPLValidationError.
            Me.PLValidationError.Visibility = Visibility.Collapsed
        Catch ex As Exception
            HandleException(ex, "HideValidationError()")
        End Try
    End Sub
    Private Function IsKeypadAlreadyPresent(keypadSnStr As String) As Boolean
        ' The default is True, so an exception during the search reports the key as present and
        ' blocks the add. The match is exact and case-sensitive on ParticipantKey, so callers must
        ' pass the padded key.
        Dim bValid As Boolean = True
        Try
            Dim result = _ParticipantViewModels.Where(Function(pvm) pvm.ParticipantKey = keypadSnStr).Select(Function(pvm) pvm)
            If result.Count() < 1 Then
                bValid = False
            End If
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        Return bValid
    End Function
    Private Function IsKeypadTagAlreadyPresent(keypadTag As String) As Boolean
        Dim bValid As Boolean = True
        Try
            ' Same rule as IsKeypadAlreadyPresent, applied to ParticipantTag.
            Dim result = _ParticipantViewModels.Where(Function(pvm) pvm.ParticipantTag = keypadTag).Select(Function(pvm) pvm)
            If result.Count() < 1 Then
                bValid = False
            End If
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        Return bValid
    End Function

    Private Sub ElectionParticipantTagTextBox_KeyUp(sender As Object, e As KeyEventArgs)
        Try
            If e.Key = Key.Enter Then
                ' Enter adds an entry only when the tag is not blank. The Add button path also
                ' allows an empty tag.
                If Me.ElectionParticipantTagTextBox.Text.Trim() <> "" Then
                    AddItemToElectionParticipantList()
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "ElectionParticipantTagTextBox_KeyUp()")
        End Try
    End Sub

    Private Sub ElectionParticipantListAddButton_Click()
        Try
            AddItemToElectionParticipantList()
        Catch ex As Exception
            HandleException(ex, "ElectionParticipantListAddButton_Click()")
        End Try
    End Sub
    Private Sub AddItemToElectionParticipantList()
        Try
            Dim errorMessage As String = ""
            ' Pads the typed key with leading zeros to _LengthOfParticipantKey. With a length of
            ' 6, "42" becomes "000042". Input that is already that long is kept unchanged.
            Dim paddedKey As String = Me.ElectionParticipantKeypadIDTextBox.Text.PadLeft(_LengthOfParticipantKey, "0"c)
            ' The validation text of the participant list view is not shown in this view, so a
            ' refused entry is reported in a message box. The tag is optional here.
            If paddedKey.TrimStart("0"c).Trim() = "" Then
                ' A key that is blank or made only of zeros is refused, since it pads to nothing
                ' but zeros.
                MsgBox("Please enter a keypad ID.")
                Return
            End If
            ' The check uses the padded key, so "42" and "042" count as the same keypad.
            If IsKeypadAlreadyPresent(paddedKey) Then
                MsgBox("This keypad ID is already in the list.")
                Return
            End If
            ' The tag is validated only when it is not empty. The text is not trimmed, so a lone
            ' space is still validated.
            If Me.ElectionParticipantTagTextBox.Text <> "" AndAlso Not IsValidKeypadTag(Me.ElectionParticipantTagTextBox.Text, errorMessage) Then
                MsgBox(errorMessage)
                Return
            End If

            Dim participantViewModel As New ParticipantViewModel()
            participantViewModel.ParticipantKey = paddedKey
            participantViewModel.ParticipantTag = Me.ElectionParticipantTagTextBox.Text
            ' Only the displayed key is upper-cased. The duplicate check compares ParticipantKey,
            ' so keys that differ only in case are both kept.
            participantViewModel.DisplayParticipantKey = participantViewModel.ParticipantKey.ToUpper()

            _ParticipantViewModels.Add(participantViewModel)

            Me.ElectionParticipantListBox.ItemsSource = _ParticipantViewModels

            Me.ElectionParticipantKeypadIDTextBox.Text = ""
            Me.ElectionParticipantTagTextBox.Text = ""
            ' The boxes are cleared and focus returns to the keypad box, ready for the next entry.
            Me.ElectionParticipantKeypadIDTextBox.Focus()
        Catch ex As Exception
            HandleException(ex, "AddItemToElectionParticipantList()")
        End Try
    End Sub
    Private Sub ElectionParticipantListDeleteButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Deletes only when exactly one item is selected and the user confirms with OK.
            If (Me.ElectionParticipantListBox.SelectedItems.Count = 1) Then
                If (MsgBox("Are you sure you want to perminently delete the selected item?", MsgBoxStyle.OkCancel, "Delete Selected Item?") = MsgBoxResult.Ok) Then
                    _ParticipantViewModels.Remove(DirectCast(Me.ElectionParticipantListBox.SelectedItem, ParticipantViewModel))
                    Me.ElectionParticipantListBox.ItemsSource = _ParticipantViewModels
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "ElectionParticipantListDeleteButton_Click()")
        End Try
    End Sub
    Private Sub ElectionParticipantListClearButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Clearing removes every entry, and only after the user confirms with OK.
            If (MsgBox("Are you sure you want to perminently clear all items?", MsgBoxStyle.OkCancel, "Clear All Items?") = MsgBoxResult.Ok) Then
                _ParticipantViewModels.Clear()
                Me.ElectionParticipantListBox.ItemsSource = _ParticipantViewModels
            End If
        Catch ex As Exception
            HandleException(ex, "ElectionParticipantListClearButton_Click()")
        End Try
    End Sub
    Private Sub ImportElectionParticipantListButton_Click()
        Try
            Dim PathToCSVFile As String = PromptUserToImportCsvFile()
            If PathToCSVFile <> "" Then
                ' The path is split at its last backslash into a directory and a file name. A path
                ' without a backslash makes Substring throw, which is reported.
                Dim SelectPollTypeDirectory As String = PathToCSVFile.Substring(0, PathToCSVFile.LastIndexOf("\"))
                Dim SelectPollTypeFileName As String = PathToCSVFile.Substring(PathToCSVFile.LastIndexOf("\") + 1)
                Dim participantCSVFile = New CSVLibrary.CSVFile With {.Path = SelectPollTypeDirectory, .FileName = SelectPollTypeFileName}
                Dim participantsInfoStringList = participantCSVFile.LoadRecordsFromFile(False)
                Dim participantInfoArray() As String
                ' The existing list is cleared before reading, so an import replaces the list
                ' rather than adding to it.
                _ParticipantViewModels.Clear()
                For Each participantInfoStr As String In participantsInfoStringList
                    participantInfoArray = participantInfoStr.Split(","c)
                    ' Only records with exactly two comma-separated fields are taken. With a key
                    ' length of 6, "12,Smith" becomes key "000012" with tag "Smith", while
                    ' "12,Smith,Jr" is skipped. Rows are not checked for duplicates or tag rules,
                    ' unlike manual entry.
                    If (participantInfoArray.Count() = 2) Then
                        Dim participantViewModel As New ParticipantViewModel()
                        participantViewModel.ParticipantKey = participantInfoArray(0).PadLeft(_LengthOfParticipantKey, "0"c)
                        participantViewModel.ParticipantTag = participantInfoArray(1)
                        participantViewModel.DisplayParticipantKey = participantViewModel.ParticipantKey.ToUpper()
                        _ParticipantViewModels.Add(participantViewModel)
                    End If
                Next
                Me.ElectionParticipantListBox.ItemsSource = _ParticipantViewModels
            End If
        Catch ex As Exception
            HandleException(ex, "ImportElectionParticipantListButton_Click()")
        End Try
    End Sub
    Private Sub ExportElectionParticipantListButton_Click()
        Try
            Dim PathToCSVFile As String = PromptUserToExportCsvFile()
            If PathToCSVFile <> "" Then
                Dim SelectPollTypeDirectory As String = PathToCSVFile.Substring(0, PathToCSVFile.LastIndexOf("\"))
                Dim SelectPollTypeFileName As String = PathToCSVFile.Substring(PathToCSVFile.LastIndexOf("\") + 1)
                Dim participantCSVFile = New CSVLibrary.CSVFile()
                participantCSVFile.Path = SelectPollTypeDirectory
                participantCSVFile.FileName = SelectPollTypeFileName

                ' Writes one record per list item as padded key, comma, tag. A tag containing a
                ' comma gives three fields, so that row would be skipped on import.
                For Each item As ParticipantViewModel In Me.ElectionParticipantListBox.Items
                    participantCSVFile.Records.Add(item.ParticipantKey & "," & item.ParticipantTag)
                Next

                participantCSVFile.SaveRecordsAsFile(True)
            End If
        Catch ex As Exception
            HandleException(ex, "ExportElectionParticipantListButton_Click()")
        End Try
    End Sub

    ''' <summary>
    ''' Projector view uses the voting-grid window's control, and otherwise this window's control is
    ''' used. The finalization hooks are then attached to that choice. InitializeElectionPolling
    ''' works on whichever control this last chose.
    ''' </summary>
    Private Sub SetActiveElectionAppUserControl()
        If (IsProjectorViewEnabled = True) Then
            MyActiveElectionAppUserControl = VotingGrid.VotingGridElectionAppUserControl
        Else
            MyActiveElectionAppUserControl = MyElectionAppUserControl
        End If
        ConfigureVoteFinalizationHooks()
    End Sub

    Private Sub InitializeElectionPolling()
        Try
            If (ResumeSessionActionState = DorravoCloudVoteEnums.ResumeSessionActionState.Resuming) Then
                MyElectionAppUserControl.OnResumePolling()
                MyActiveElectionAppUserControl.OnResumePolling()
            End If

            isStarting = False
            ' Credentials and the poll service are set on every election control before the active
            ' one is reset.
            SetLocalServices()

            MyActiveElectionAppUserControl.ResetElectionControl()
            MyActiveElectionAppUserControl.RestrictiveListModeChecked = True
            ' Hardware is used for offline sessions and hybrid sessions. A purely online session
            ' only calls BaseAlreadyAttached.
            If MyElectionMainAppUserControl.QuestionViewModel.OnlineSession = False Or MyElectionMainAppUserControl.QuestionViewModel.HybridSession = True Then
                ' The polling manager is created once and then reused on later starts.
                If IsNothing(Me.HardwarePollingManagerObj) Then
                    Me.HardwarePollingManagerObj = New HardwarePollingManager.HardwarePollingManager(True,
                                            CloudVotePathsLocator.PathsLocator.GetFolderPath(CloudVotePathsLocator.PathsLocator.LocationNames.TownVoteFolder), Me._IsDemoMode)
                End If
                ' The manager is handed to the controls only when the active control reports no
                ' hardware status.
                If Not MyActiveElectionAppUserControl.GetHardwareStatus() Then
                    InitializeTownVoteHardwareManager()
                End If

                ' With at least one connected base, demo mode is turned off and the UI is
                ' refreshed. With none, the count is reported and the not-detected popup is
                ' queued.
                If _PresenterViewModelObj.ConnectedBases.Count > 0 Then
                    HardwarePollingManagerObj.DemoMode = False
                    UpdateHardwareDataBoundToUi()
                    MyActiveElectionAppUserControl.BaseAlreadyAttached()
                Else
                    MyActiveElectionAppUserControl.OnHardwareInitializationCompleteTask(_PresenterViewModelObj.ConnectedBases.Count)
                    Dim PowerpointRunningStatus As Boolean = System.Diagnostics.Process.GetProcessesByName("POWERPNT").Any()
                    ' BeginInvoke queues the popup on the dispatcher at Normal priority, so it
                    ' appears after this method returns. The process check result is passed to it
                    ' as its argument.
                    Me.Dispatcher.BeginInvoke(New System.Threading.ParameterizedThreadStart(AddressOf ShowHardwareNotDetectedPopup), DispatcherPriority.Normal, PowerpointRunningStatus)

                End If
            Else
                MyActiveElectionAppUserControl.BaseAlreadyAttached()
            End If
            If (IsProjectorViewEnabled = True) Then
                Me.VotingGrid.Show()
            End If

        Catch ex As Exception
            HandleException(ex, "InitializeElectionPolling()")
        End Try
    End Sub

    Private Sub InitializeTownVoteHardwareManager()
        ' Elections give the manager to all four election controls, and each game type initializes
        ' its own control with it. Any other type does nothing.
        Select Case AppStateModel.PollingAppType
            Case DorravoCloudVoteEnums.PollingAppType.ElectionsTownvote
                MyElectionMainAppUserControl.SetHardwarePollingManager(HardwarePollingManagerObj)
                MyElectionAppUserControl.SetHardwarePollingManager(HardwarePollingManagerObj)
                MyActiveElectionAppUserControl.SetHardwarePollingManager(HardwarePollingManagerObj)
                VotingGrid.VotingGridElectionAppUserControl.SetHardwarePollingManager(HardwarePollingManagerObj)
            Case DorravoCloudVoteEnums.PollingAppType.GameTrivia
                MyTriviaGameAppUserControl.Initialize(HardwarePollingManagerObj, My.Application.Info, My.Computer)
            Case DorravoCloudVoteEnums.PollingAppType.GameCategories
                MyCategoryGameAppUserControl.Initialize(HardwarePollingManagerObj, My.Application.Info, My.Computer)
            Case DorravoCloudVoteEnums.PollingAppType.GameScholar
                MyScholarGameAppUserControl.Initialize(HardwarePollingManagerObj, My.Application.Info, My.Computer)
        End Select
    End Sub
    Private Sub SetLocalServices()
        Dim appControls As List(Of ElectionAppControlLibrary.ElectionAppUserControl) = GetAllElectionAppUserControls()
        ' Every control from GetAllElectionAppUserControls gets the same credential and
        ' poll-service objects.
        For Each appControl As ElectionAppControlLibrary.ElectionAppUserControl In appControls
            appControl.SetAppCredentialsObj(MyLocalCredential)
            appControl.SetPollServiceObj(_MyLocalPollService)
        Next
    End Sub
    Private Sub InitializeSQElectionPolling()
        Try
            ShowLongOperationPopup("InitializeHardware")

            ' Any exception here is caught and dropped without a report.
            InitializeHardware()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ElectionGoToStartInitiatedEvent_Handler()
        Try
            MyElectionMainAppUserControl.HidePopups()
            ' Preview mode is ended on the projector control before returning to the start screen.
            If Me.VotingGrid.VotingGridElectionAppUserControl.IsPreviewing Then
                Me.VotingGrid.VotingGridElectionAppUserControl.IsPreviewing = False
            End If
            MyElectionMainAppUserControl.ClearCurrentObject()
            ' Reuses the start button's handler, passing Nothing for both arguments.
            btnGoToStart_Click(Nothing, Nothing)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ElectionExitAppInitiatedEvent_Handler()
        Try
            ' Exit is refused while an online session runs on either control, or while the
            ' projector control is polling. In that case it returns to the home screen and shows a
            ' toast for 3500 ms.
            If (Me.VotingGrid?.VotingGridElectionAppUserControl.OnlineSession) Or MyElectionAppUserControl.OnlineSession = True Then
                GoToHomeScreen()
                HideLongOperationPopup()
                ShowToastMessage("Please stop online session first to complete this action.", "Error", 3500)
            ElseIf ((If(Me.VotingGrid?.VotingGridElectionAppUserControl.IsPolling, False)) And (IsProjectorViewEnabled = True)) Then
                GoToHomeScreen()
                HideLongOperationPopup()
                ShowToastMessage("Please close polling to complete this action.", "Error", 3500)
            Else
                ' When a session exists and auto-save is off, the user is offered the save view
                ' first. Otherwise the close popup is shown directly.
                If MyElectionAppUserControl.IsSessionExistToSave() = True AndAlso MyElectionMainAppUserControl.IsAutoSaveEnabled() = False Then
                    ShowLongOperationPopup("EndSessionSaveView")
                Else
                    ShowLongOperationPopup("CloseElectionAppPopup")
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub PreviewQuestionSettingsEvent_Handler(question As ElectionAppControlLibrary.ElectionQuestion)
        MyElectionMainAppUserControl.Visibility = Visibility.Collapsed
        MyElectionAppUserControl.SetupUpPreviewQuestionSettingsVisibility()
        MyElectionAppUserControl.SetGridSettings(question.GridSettings)
        MyElectionAppUserControl.NoGridLayout = question.NoGridLayout
        ' An anonymous session cannot show the answers grid, so it shows the participants grid
        ' instead. Both sides of And are always evaluated.
        If MyElectionAppUserControl.IsAnonymous = True And question.VotingGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Then
            MyElectionAppUserControl.CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid 'set voting grid only
        Else
            MyElectionAppUserControl.CurrentGridType = question.VotingGridType
        End If
        MyElectionAppUserControl.CurrentMultiVoteSettings = question.MultiVoteSettings
        ' The voting rules are copied from the projector control, so the preview follows the same
        ' rules.
        MyElectionAppUserControl.SetVotingRuleforProjectorScreen(VotingGrid.VotingGridElectionAppUserControl._SessionVotingRule, VotingGrid.VotingGridElectionAppUserControl.CurrentTopicVotingRule)

    End Sub


End Class
End Namespace
