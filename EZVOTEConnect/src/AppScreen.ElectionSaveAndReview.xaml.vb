' Handles the election side of the main window: re-saving a polled question's results for reports
' and redisplaying them when the question is under review, persisting session, participant and
' settings state, leaving the session, dismissing popups, and switching between the template and
' playlist tabs. SaveAgainQuestionDataForReports_handler builds a separate ElectionAppUserControl,
' feeds it the question's stored state and rules to recompute the outcome, writes that outcome
' back onto the question and saves it through _ElectionAppStateManager. When the question is under
' review, the computed status texts go to ReviewQuestionAfterUpdate, which shows them on the
' operator control or, with projector view on, on the voting grid through UpdateforProjectorView.
' The leaving paths end in MoveOutOfCurrentSession, which picks GoToHomeScreen or QuitApp from
' _ExitButtonPressed and AppStateModel.CloseAppFlag.
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Media
Imports CategoryGameAppControlLibrary
Imports ElectionAppControlLibrary
Imports ElectionAppControlLibrary.ElectionAppEnums
Imports ListViewerControl
Imports WelneVex
Imports PollDataStore
Imports PollDataStore.InMenoryDataManagement
Imports PollModels
Imports PollServiceLibrary
Imports ScholarGameAppControlLibrary
Imports TriviaGameAppControlLibrary

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Window

    ''' <summary>
    ''' Presenter view model created with the window; the popup, tab visibility and button enable
    ''' flags in this file are read and written on it.
    ''' </summary>
    Private _PresenterViewModelObj As New EZVOTEConnect.PresenterViewModel


    ''' <summary>
    ''' Declared without an instance; UpdateforProjectorView reads MyActiveElectionAppUserControl
    ''' from it, so it must be assigned before the projector path runs.
    ''' </summary>
    Dim OperatorPanelViewModel As EZVOTEConnect.OperatorPanelViewModel

    ''' <summary>
    ''' Local Poll Service
    ''' </summary>

    ''' <summary>
    ''' State manager used to save elections data
    ''' </summary>
    ''' <summary>
    ''' To store the active Votinggride and display in the Voting Grid window 
    ''' </summary>


#Region "Save question/session/participant data"

    ''' <summary>
    ''' Saves question data for the asked question param.
    ''' </summary>
    ''' <param name="question"></param>
    Public Sub SaveAgainQuestionDataForReports_handler(ByVal question As ElectionQuestion)
        ' Any failure in the recompute goes to HandleException, and the question keeps whatever
        ' fields were set before the failure.
        Try
            ' Captured before EnsureQuestionStateLoaded runs: true when the question had no state
            ' in memory and is not under review, so the state is loaded only for this save and is
            ' released again at the end.
            Dim loadedForReports As Boolean = question IsNot Nothing AndAlso question.QuestionState Is Nothing AndAlso Not question.IsReviewing
            ' Stops here when the state cannot be loaded, because every later step reads
            ' question.QuestionState.
            If Not EnsureQuestionStateLoaded(question, NameOf(SaveAgainQuestionDataForReports_handler)) Then Return

            ' The result is recomputed on a new control rather than on the one on screen, so the
            ' visible grid is not reconfigured; StatusOFWindow "ReSaveData" tells the control
            ' which mode it runs in.
            Dim ElectionAppUserControl As New ElectionAppUserControl()
            ' Removing the handler before adding it keeps the discard event wired to this window
            ' exactly once.
            RemoveHandler ElectionAppUserControl.DiscardLocallyRecordedResponses, AddressOf DiscardLocallyRecordedResponses
            AddHandler ElectionAppUserControl.DiscardLocallyRecordedResponses, AddressOf DiscardLocallyRecordedResponses

            ' Answer option settings come from the main control, and the third-answer flags are
            ' then overridden from the question, so each question is recomputed with its own
            ' third-answer rules.
            Dim customAnswerText = Me.MyElectionMainAppUserControl.GetAnswerOptionSettings()
            customAnswerText.Enable3rdAnswer = question.Enable3rdAnswerOption
            customAnswerText.Count3rdAnswerVote = question.Count3rdAnswerVote

            ' The control needs the credentials and the local poll service before any state is set
            ' up on it.
            ElectionAppUserControl.SetAppCredentialsObj(CommonComponents.MyLocalCredential)
            ElectionAppUserControl.SetPollServiceObj(Me._MyLocalPollService)
            ElectionAppUserControl.StatusOFWindow = "ReSaveData"

            ' The recompute uses the participant list as it stands now, not a list stored with the
            ' question.
            Dim participants = Me.ElectionParticipantListViewModel.GetParticipantList()
            ElectionAppUserControl.SetParticipants(participants, True)

            'set up rule
            ElectionAppUserControl.SetVotingRules(question.QuestionState.SessionVotingRule, question.VotingRule)
            ' Multi-vote settings are set together with the voting rules so that both are in place
            ' before the state setup below.
            ElectionAppUserControl.CurrentMultiVoteSettings = question.MultiVoteSettings
            'set up grid settings
            ElectionAppUserControl.SetGridSettings(question.GridSettings)
            ' Grid type is set before the setup calls because the control's behaviour below
            ' depends on which grid it believes it shows.
            ElectionAppUserControl.CurrentGridType = question.VotingGridType
            ElectionAppUserControl.SetCustomAnswerText(customAnswerText)
            ' Copies the rule the control settled on after SetVotingRules back into the state, so
            ' the saved state records the rule this recompute used.
            question.QuestionState.VotingRule = ElectionAppUserControl.VotingRule

            'set up question state

            If question.VotingGridType = VotingGridTypeEnum.AnswersGrid Then


                ' For answer grids the single and multi vote managers of the active control go to
                ' SetDataManagers before SetupAnswerGridPolledQuestionState; the data managers are
                ' set first and the state setup follows.
                Dim _GetSingleVoteManager = Me.MyActiveElectionAppUserControl.getSingleVoteManager()
                Dim _GetMultiVoteManager = Me.MyActiveElectionAppUserControl.getMultiVoteManager()
                SetDataManagers(_GetSingleVoteManager, _GetMultiVoteManager)
                ' Answers-grid questions use a separate setup method; every other grid type goes
                ' through SetupPolledQuestionState.
                ElectionAppUserControl.SetupAnswerGridPolledQuestionState(question.QuestionState, question.Title)

            Else
                ' Participants grid and no-grid questions take this branch.
                ElectionAppUserControl.SetupPolledQuestionState(question.QuestionState, question.Title)
            End If

            'setup grid
            If question.VotingGridType = VotingGridTypeEnum.NoGrid Then
                ' The no-grid layout is applied after the state is set up.
                ElectionAppUserControl.ApplyNoGridSettings(question.NoGridLayout)
            End If

            ' Rules are re-saved for the question's slide ordinal once state and grid are in
            ' place.
            ElectionAppUserControl.ReSaveRulesAfterUpdation(question.QuestionState.PollSlideOrdinal)

            If question.isPolledTopicReSaved Then
                ' Editor name, initials and title are saved only for topics flagged as re-saved.
                ElectionAppUserControl.SaveEditorInfo(question.EditorName, question.initials, question.Title, question.QuestionState.PollSlideOrdinal)
            End If

            ' Maps the control's text onto the question: "Failed" gives Failed and "Passed" gives
            ' Passed; any other text leaves question.Status unchanged.
            If ElectionAppUserControl.StatusText = "Failed" Then
                question.Status = VotingStatus.Failed
            ElseIf ElectionAppUserControl.StatusText = "Passed" Then
                question.Status = VotingStatus.Passed
            End If

            ' For answer grids IsPollPassed decides the status and overrides the text mapping
            ' above; for example, StatusText "Failed" with IsPollPassed True ends as Passed.
            If question.VotingGridType = VotingGridTypeEnum.AnswersGrid Then
                If ElectionAppUserControl.IsPollPassed Then
                    ' Winner takes WinText whether the poll passed or failed; only Status differs
                    ' between the branches.
                    question.Winner = ElectionAppUserControl.WinText
                    question.Status = VotingStatus.Passed
                Else
                    question.Winner = ElectionAppUserControl.WinText
                    question.Status = VotingStatus.Failed
                End If
            End If

            If question.IsReviewing Then
                ' A question under review is redrawn right away with the texts and colour just
                ' computed by the separate control.
                ReviewQuestionAfterUpdate(question, ElectionAppUserControl.StatusText, ElectionAppUserControl.PollingStatusText, ElectionAppUserControl.PollingStatusTextColor)
            End If

            'update and save settings
            _ElectionAppStateManager.SaveQuestionState(question)
            ' After the single question is saved, the whole question list is saved too, so the
            ' list-level state includes the updated question.
            _ElectionAppStateManager.SaveQuestionsState(Me.MyElectionMainAppUserControl.QuestionViewModel.QuestionList.ToList())


            ' State loaded only for this save is dropped again, so the question returns to having
            ' no state in memory; a question under review keeps its state.
            If loadedForReports AndAlso Not question.IsReviewing Then
                question.ClearQuestionStateReference()
            End If
        Catch ex As Exception
            ' Errors are reported under this method's name.
            HandleException(ex, NameOf(SaveAgainQuestionDataForReports_handler))
        End Try
    End Sub

#End Region

#Region "Reviewing Functionality"


    ''' <summary>
    ''' Review question after saving for reports
    ''' </summary>
    ''' <param name="question"></param>
    Private Sub ReviewQuestionAfterUpdate(question As ElectionQuestion, statusText As String,
                                          PollingStatusText As String, color As SolidColorBrush)
        ' Redraws a reviewed question with a given outcome; any exception goes to HandleException.
        Try
            ' Returns without redrawing when the question's state cannot be loaded.
            If Not EnsureQuestionStateLoaded(question, NameOf(ReviewQuestionAfterUpdate)) Then Return
            ' The current grid is chosen from the question before participants or results are
            ' drawn.
            SetCurrentGrid(question)
            'If votingCycle > 1, alter participant list to show slides before current slide as answered
            If question.VotingGridType = VotingGridTypeEnum.ParticipantsGrid OrElse question.VotingGridType = VotingGridTypeEnum.NoGrid Then
                ' Participants grid and no-grid modes rebuild the displayed participants from the
                ' state's DisplayParticipants converted to GridParticipant; the answers grid skips
                ' this step.
                Dim participants = New List(Of GridParticipant)(question.QuestionState.DisplayParticipants.Select(Function(s) s.ToGridParticipant()))
                RefreshParticipants(participants, False)
            End If

            ' With projector view on, the results go to the voting grid window; otherwise the
            ' operator control MyElectionAppUserControl gets the same setup order as the re-save:
            ' rules, multi-vote, grid settings, answer text, state, then the no-grid layout.
            If IsProjectorViewEnabled = True Then
                UpdateforProjectorView(question, statusText, PollingStatusText, color)
            Else
                Dim customAnswerText = Me.MyElectionMainAppUserControl.GetAnswerOptionSettings()
                customAnswerText.Enable3rdAnswer = question.Enable3rdAnswerOption
                customAnswerText.Count3rdAnswerVote = question.Count3rdAnswerVote
                Me.MyElectionAppUserControl.SetVotingRules(question.QuestionState.SessionVotingRule, question.VotingRule)
                Me.MyElectionAppUserControl.CurrentMultiVoteSettings = question.MultiVoteSettings
                Me.MyElectionAppUserControl.SetGridSettings(question.GridSettings)
                Me.MyElectionAppUserControl.SetCustomAnswerText(customAnswerText)
                If question.VotingGridType = VotingGridTypeEnum.AnswersGrid Then
                    Me.MyElectionAppUserControl.SetupAnswerGridPolledQuestionState(question.QuestionState, question.Title)
                Else
                    Me.MyElectionAppUserControl.SetupPolledQuestionState(question.QuestionState, question.Title)
                End If
                If question.VotingGridType = VotingGridTypeEnum.NoGrid Then
                    Me.MyElectionAppUserControl.ApplyNoGridSettings(question.NoGridLayout)
                End If

                'display results
                Me.MyElectionAppUserControl.PollingStatusText = PollingStatusText
                Me.MyElectionAppUserControl.StatusText = statusText
                Me.MyElectionAppUserControl.updatePollingStatusIndicator(False, False)

                ' True when the status text equals one of the question's answer texts; for
                ' example, status "Yes" with an answer "Yes" gives True, and "Failed" with no such
                ' answer gives False.
                Dim isAnswerStatus As Boolean = question.Answers IsNot Nothing AndAlso question.Answers.Any(Function(a) a.AnswerText = statusText)
                Me.MyElectionAppUserControl.UpdateStatusBarColor(statusText, isAnswerStatus)
            End If

        Catch ex As Exception
            HandleException(ex, NameOf(ReviewQuestionAfterUpdate))
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when the question's state cannot be loaded; otherwise applies the outcome to
    ''' the voting grid's control.
    ''' </summary>
    Private Sub UpdateforProjectorView(question As ElectionQuestion, statusText As String, PollingStatusText As String, color As SolidColorBrush)
        If (EnsureQuestionStateLoaded(question, NameOf(UpdateforProjectorView))) Then
            ' Third-answer flags are taken from the question, as in the re-save.
            Dim customAnswerText = MyElectionMainAppUserControl.GetAnswerOptionSettings()

            customAnswerText.Enable3rdAnswer = question.Enable3rdAnswerOption
            customAnswerText.Count3rdAnswerVote = question.Count3rdAnswerVote
            VotingGrid.VotingGridElectionAppUserControl.SetVotingRules(question.QuestionState.SessionVotingRule, question.VotingRule)
            VotingGrid.VotingGridElectionAppUserControl.CurrentMultiVoteSettings = question.MultiVoteSettings
            VotingGrid.VotingGridElectionAppUserControl.SetGridSettings(question.GridSettings)
            VotingGrid.VotingGridElectionAppUserControl.SetCustomAnswerText(customAnswerText)

            If question.VotingGridType = VotingGridTypeEnum.AnswersGrid Then
                VotingGrid.VotingGridElectionAppUserControl.SetupAnswerGridPolledQuestionState(question.QuestionState, question.Title)
            Else
                VotingGrid.VotingGridElectionAppUserControl.SetupPolledQuestionState(question.QuestionState, question.Title)
            End If

            ' Last grid settings used for the participants grid; the null-conditional gives
            ' Nothing when the main control is Nothing.
            Dim gridSettings As QuestionGridSettings = MyElectionMainAppUserControl?.GetLastGridSettings(VotingGridTypeEnum.ParticipantsGrid)

            ' When the operator panel shows the answers grid, it is switched back to a
            ' participants grid sized from those settings; for example, Rows 4 and Cols 5 give
            ' RowCount "4", ColumnCount "5" and 20 participants displayed.
            If OperatorPanel.ElectionAppUserControl.CurrentGridType = VotingGridTypeEnum.AnswersGrid Then

                OperatorPanel.ElectionAppUserControl.RowCount = CStr(gridSettings.Rows)
                OperatorPanel.ElectionAppUserControl.ColumnCount = CStr(gridSettings.Cols)
                OperatorPanel.ElectionAppUserControl.NumberOfParticipantsToDisplay = gridSettings.Rows * gridSettings.Cols
                OperatorPanel.ElectionAppUserControl.CurrentGridType = VotingGridTypeEnum.ParticipantsGrid
                ' The panel's control and the view model's active control both get
                ' ParticipantsGrid, and page settings are reset for the new size.
                OperatorPanelViewModel.MyActiveElectionAppUserControl.CurrentGridType = VotingGridTypeEnum.ParticipantsGrid
                OperatorPanel.ElectionAppUserControl.ResetParticipantGridPageSettings()
            End If

            'setup grid
            If question.VotingGridType = VotingGridTypeEnum.NoGrid Then
                VotingGrid.VotingGridElectionAppUserControl.ApplyNoGridSettings(question.NoGridLayout)
            End If

            'display results
            VotingGrid.VotingGridElectionAppUserControl.StatusText = statusText
            VotingGrid.VotingGridElectionAppUserControl.PollingStatusText = PollingStatusText
            VotingGrid.VotingGridElectionAppUserControl.updatePollingStatusIndicator(False, False)

            Dim isAnswerStatus As Boolean = question.Answers IsNot Nothing AndAlso question.Answers.Any(Function(a) a.AnswerText = statusText)
            VotingGrid.VotingGridElectionAppUserControl.UpdateStatusBarColor(statusText, isAnswerStatus)

            ' The title bar visibility is refreshed only for the participants grid.
            If question.VotingGridType = VotingGridTypeEnum.ParticipantsGrid Then
                VotingGrid.VotingGridElectionAppUserControl.SetupTitleBarVisibility()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Persists the new session name first, then pushes it to the operator control and the voting
    ''' grid so both show the same name.
    ''' </summary>
    Private Sub SessionNameChanged(sessionName As String)
        _ElectionAppStateManager.SaveSessionNameState(sessionName)
        Me.MyElectionAppUserControl.SessionName = sessionName
        Me.VotingGrid.VotingGridElectionAppUserControl.SessionName = sessionName
    End Sub

#End Region

#Region "Common_Closing_logic"

    ''' <summary>
    ''' Closes one overlay in priority order: the tutorial first, then the long operation popup,
    ''' otherwise the settings view with keyboard handling turned back on.
    ''' </summary>
    Private Sub HidePopup()
        Try
            If Me._PresenterViewModelObj.ShowTutorialPopup Then
                Me._PresenterViewModelObj.ShowTutorialPopup = False
                Me.tutorialPlayer.ResetMediaState()
            ElseIf Me.LongOperationPopup.Visibility = Visibility.Visible Then
                ' In Anywhere mode a visible hardware prompt quits the app, while a visible
                ' hardware initialisation popup returns early and stays open.
                If AppStateModel.PollingAppType = DorravoCloudVoteEnums.PollingAppType.Anywhere Then
                    If AnywhereHardwarePromptPopupBody.Visibility = Visibility.Visible Then
                        QuitApp()
                    ElseIf InitializeHardwarePopupBody.Visibility = Visibility.Visible Then
                        Return
                    End If
                End If
                ' Reached after QuitApp as well as in every other case that did not return.
                HideLongOperationPopup()
            Else
                EnableKeyboardState()
                Me._PresenterViewModelObj.ShowSettingsView = False
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(HidePopup))
        End Try
    End Sub

    ''' <summary>
    ''' Clears CloseAppFlag so the pending close is dropped, returns to reports or the start screen,
    ''' then hides the popup.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs)
        Try
            AppStateModel.CloseAppFlag = False
            If Me._BackToReportsView Then
                BackToReportsView()
            Else
                Me.MyActiveElectionAppUserControl.BtnGoToStartScreen_Click()
            End If
            HidePopup()
        Catch ex As Exception
            HandleException(ex, NameOf(btnCancel_Click))
        End Try
    End Sub

    ''' <summary>
    ''' Shows the audience device type view; exceptions are reported under a fixed name.
    ''' </summary>
    Private Sub GoToCvDesktopStartScreen()
        Try
            ShowView(NameOf(AudienceDeviceTypeView))
        Catch ex As Exception
            HandleException(ex, "GoToCVDesktopStartScreen")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the election operator view.
    ''' </summary>
    Private Sub GoToElectionDesktopStartScreen()
        Try
            ShowView(NameOf(ElectionOperatorView))
        Catch ex As Exception
            HandleException(ex, NameOf(GoToElectionDesktopStartScreen))
        End Try
    End Sub

    ''' <summary>
    ''' Picks the home screen for the app type; mobile polling and Anywhere share one, and a type
    ''' with no case here does nothing.
    ''' </summary>
    Private Sub GoToHomeScreen()
        Try
            Select Case AppStateModel.PollingAppType
                Case DorravoCloudVoteEnums.PollingAppType.MobilePolling, DorravoCloudVoteEnums.PollingAppType.Anywhere
                    GoToCvDesktopStartScreen()
                Case DorravoCloudVoteEnums.PollingAppType.Timeline
                    InitializeTimelineUi()
                Case DorravoCloudVoteEnums.PollingAppType.GameTrivia
                    MyTriviaGameAppUserControl.GoToHomeScreen()
                Case DorravoCloudVoteEnums.PollingAppType.GameScholar
                    MyScholarGameAppUserControl.GoToHomeScreen()
                Case DorravoCloudVoteEnums.PollingAppType.GameCategories
                    MyCategoryGameAppUserControl.GoToHomeScreen()
                Case DorravoCloudVoteEnums.PollingAppType.ElectionsTownvote
                    GoToElectionDesktopStartScreen()
            End Select
        Catch ex As Exception
            HandleException(ex, NameOf(GoToHomeScreen))
        End Try
    End Sub

    ''' <summary>
    ''' Saves all state information for the current elections session.
    ''' </summary>
    Private Sub SaveElectionAppState()
        ' Runs only in the ElectionsTownvote app type; other app types save nothing here.
        Try
            If AppStateModel.PollingAppType.Equals(DorravoCloudVoteEnums.PollingAppType.ElectionsTownvote) Then


                ' Lists stay empty when a view model is Nothing, so SaveSessionState always
                ' receives lists.
                Dim participants = New List(Of GridParticipant)
                If Me.MyElectionMainAppUserControl.ElectionParticipantListViewModel IsNot Nothing Then
                    participants = Me.MyElectionMainAppUserControl.ElectionParticipantListViewModel.ParticipantList.ToList()
                End If

                Dim questions = New List(Of ElectionQuestion)
                If Me.MyElectionMainAppUserControl.QuestionViewModel IsNot Nothing Then
                    questions = Me.MyElectionMainAppUserControl.QuestionViewModel.QuestionList.ToList()
                End If

                _ElectionAppStateManager.SaveSessionState(questions, participants)

                ' Sidebar, restore, topic type and answer option settings are collected from both
                ' controls and saved in one SaveState call.
                Dim mainSidebarSettings As MainSidebarSettings = Me.MyElectionMainAppUserControl.GetMainSidebarSettings()
                Dim votingGridSidebarSettings As VotingGridSideBarSettings = Me.MyElectionAppUserControl.GetVotingGridSidebarSettings()
                Dim restoreSessionSettings As RestoreSessionSettings = Me.MyElectionMainAppUserControl.GetRestoreSessionSettings()
                Dim topicTypeGridSettings As TopicTypeGridSettings = Me.MyElectionMainAppUserControl.GetTopicTypeGridSettings()
                Dim answerOptionSettings As AnswerOptionSettings = Me.MyElectionMainAppUserControl.GetAnswerOptionSettings()

                ' The window's sort column and direction replace the stored ones only when the
                ' column is not the default; "DisplaySN" offline or "Last Name" online keeps the
                ' stored values. The direction test checks the column, so with column "DisplaySN"
                ' the stored direction is kept even if the window's direction changed.
                restoreSessionSettings.SortingOfflineColumn = If(Me.SortingOfflineColumn <> "DisplaySN", Me.SortingOfflineColumn, restoreSessionSettings.SortingOfflineColumn)
                restoreSessionSettings.SortOfflineDirection = If(Me.SortingOfflineColumn <> "DisplaySN", Me.SortOfflineDirection, restoreSessionSettings.SortOfflineDirection)
                restoreSessionSettings.SortingOnlineColumn = If(Me.SortingOnlineColumn <> "Last Name", Me.SortingOnlineColumn, restoreSessionSettings.SortingOnlineColumn)
                restoreSessionSettings.SortOnlineDirection = If(Me.SortingOnlineColumn <> "Last Name", Me.SortOnlineDirection, restoreSessionSettings.SortOnlineDirection)

                _ElectionAppStateManager.SaveState(mainSidebarSettings, votingGridSidebarSettings, restoreSessionSettings, topicTypeGridSettings, answerOptionSettings)
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(SaveElectionAppState))
        End Try
    End Sub

    ''' <summary>
    ''' Resets the polled slide ordinal only in the ElectionsTownvote app type.
    ''' </summary>
    Private Sub ResetElectionAppPolledSlideOrdinal()
        If AppStateModel.PollingAppType.Equals(DorravoCloudVoteEnums.PollingAppType.ElectionsTownvote) Then
            Me.MyElectionAppUserControl.ResetPollSlideOrdinal()
        End If
    End Sub

    ''' <summary>
    ''' Copies the participant list from the main control, updates categories on the window's
    ''' participant list view model, saves the participants, then redraws them.
    ''' </summary>
    Private Sub SaveParticipantsData()
        Try
            Dim participants = New List(Of GridParticipant)
            If Me.MyElectionMainAppUserControl.ElectionParticipantListViewModel IsNot Nothing Then
                participants = Me.MyElectionMainAppUserControl.ElectionParticipantListViewModel.ParticipantList.ToList()
            End If
            Me.ElectionParticipantListViewModel.UpdateCategories()
            _ElectionAppStateManager.SaveParticipantsState(participants)
            RefreshParticipantsOnSave()
        Catch ex As Exception
            HandleException(ex, NameOf(SaveParticipantsData))
        End Try
    End Sub

    ''' <summary>
    ''' Rereads the list after saving and redraws the participants and the voting grid view.
    ''' </summary>
    Private Sub RefreshParticipantsOnSave()
        Dim participants = ElectionParticipantListViewModel.GetParticipantList()
        RefreshParticipants(participants, True)
        UpdateVotingGridyView()
    End Sub

    ''' <summary>
    ''' Validates offline support for the global list id and sets the main control's offline support
    ''' flag from the result.
    ''' </summary>
    Private Sub OfflineSupportUpdateEvent_Handler(_GlobalListMetaDataId As String)
        'if success mark Offline support true
        Dim offlineSupportResult = CommonComponents.CloudVoteApiClientObj.OfflineSupportValidate(_GlobalListMetaDataId)
        ' Only the text "Success" at index 2 of the result's values counts as success; anything
        ' else shows the warning and turns offline support off.
        If offlineSupportResult.Values(2) = "Success" Then
            ' Success toasts use a 2000 duration; the warning below uses 5000.
            ShowToastMessage("Offline Supprt Column Updated Successfully", "Success", 2000)
            Me.MyElectionMainAppUserControl.SetOfflineSupport(True)
        Else
            ShowToastMessage("Offline column selection cannot be changed. Global participant list columns" + vbCrLf + "must have numeric values ranging from 1 to 99999." _
                             , "Warning", 5000)
            Me.MyElectionMainAppUserControl.SetOfflineSupport(False)
        End If
    End Sub

    ''' <summary>
    ''' Applies the countdown view model to each control returned by GetAllElectionAppUserControls.
    ''' </summary>
    Private Sub SetCountdownSettingsEvent_Handler(_CountdownVM As ElectionAppControlLibrary.CountdownViewModel)

        GetAllElectionAppUserControls().ForEach(Sub(c) c.SetCountdownSettingsView(_CountdownVM))
    End Sub

    ''' <summary>
    ''' Goes to the home screen only when neither the exit button nor the close flag asked to leave;
    ''' otherwise quits.
    ''' </summary>
    Private Sub MoveOutOfCurrentSession()
        Try
            If Not _ExitButtonPressed AndAlso AppStateModel.CloseAppFlag = False Then
                GoToHomeScreen()
            Else
                QuitApp()
            End If
        Catch ex As Exception
            HandleException(ex, MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
#End Region

#Region "Save polled topic pop-ups"

    ''' <summary>
    '''  handler for no button click on save question pop up
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnDontSaveData_Click(sender As Object, e As RoutedEventArgs) Handles btnDontSaveData.Click
        ' Ends the slide show without saving, closes the popup, then leaves the session, either to
        ' the home screen or by quitting.
        Try
            EndSlideShowWithoutSave()
            HideLongOperationPopup()
            MoveOutOfCurrentSession()
        Catch ex As Exception
            HandleException(ex, NameOf(btnDontSaveData_Click))
        End Try
    End Sub

    ''' <summary>
    ''' method used to handle the cancel button click on save question pop up
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnSaveDataCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnSaveDataCancel.Click
        ' Cancelling also cancels any pending close, and the save popup is replaced by the
        ' settings popup.
        Try
            AppStateModel.CloseAppFlag = False
            HideLongOperationPopup()
            ShowLongOperationPopup(NameOf(SettingsPopup))
        Catch ex As Exception
            HandleException(ex, NameOf(btnSaveDataCancel_Click))
        End Try
    End Sub
#End Region

#Region "Templates and playlists tabs"

    ''' <summary>
    ''' handles the selection of the template button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnAllTemplates_Click(sender As Object, e As RoutedEventArgs) Handles btnAllTemplates.Click
        ' Button enable rules by template selection count: none or no selection turns both off,
        ' one enables Start Presentation only, more than one enables Create Playlist only.
        Try
            Me.btnAllTemplates.Style = CType(Me.Resources("SelectedTabItemButtonStyle"), Style)
            Me.btnPlaylists.Style = CType(Me.Resources("TabItemButtonStyle"), Style)
            If Me.TemplateListViewerControl.SelectedItems IsNot Nothing Then
                If Me.TemplateListViewerControl.SelectedItems.Count = 0 Then
                    _PresenterViewModelObj.EnableStartPresentationButton = False
                    _PresenterViewModelObj.EnableCreatePlaylistButton = False
                ElseIf Me.TemplateListViewerControl.SelectedItems.Count = 1 Then
                    _PresenterViewModelObj.EnableStartPresentationButton = True
                    _PresenterViewModelObj.EnableCreatePlaylistButton = False
                ElseIf Me.TemplateListViewerControl.SelectedItems.Count > 1 Then
                    _PresenterViewModelObj.EnableStartPresentationButton = False
                    _PresenterViewModelObj.EnableCreatePlaylistButton = True
                End If
            Else
                _PresenterViewModelObj.EnableStartPresentationButton = False
                _PresenterViewModelObj.EnableCreatePlaylistButton = False
            End If
            _PresenterViewModelObj.TemplatesListViewVisibility = True
            _PresenterViewModelObj.PlaylistsListViewVisibility = False
            ' In step-by-step view the template tab shows Create Playlist and hides Delete
            ' Playlist.
            If _PresenterViewModelObj.ShowStepByStepView Then
                _PresenterViewModelObj.ShowDeletePlaylistButton = False
                _PresenterViewModelObj.ShowCreatePlaylistButton = True
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(btnAllTemplates_Click))
        End Try
    End Sub

    ''' <summary>
    ''' handles the selection of the playlist list view button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnPlaylists_Click(sender As Object, e As RoutedEventArgs) Handles btnPlaylists.Click
        ' Button enable rules by playlist selection count: none turns both off, one enables Start
        ' Presentation and Delete, more than one enables Delete only.
        Try
            Me.btnAllTemplates.Style = CType(Me.Resources("TabItemButtonStyle"), Style)
            Me.btnPlaylists.Style = CType(Me.Resources("SelectedTabItemButtonStyle"), Style)
            If PlaylistsListViewerControl.SelectedItems IsNot Nothing Then
                If PlaylistsListViewerControl.SelectedItems.Count = 0 Then
                    _PresenterViewModelObj.EnableStartPresentationButton = False
                    _PresenterViewModelObj.EnableDeletePlaylistButton = False
                ElseIf PlaylistsListViewerControl.SelectedItems.Count = 1 Then
                    _PresenterViewModelObj.EnableStartPresentationButton = True
                    _PresenterViewModelObj.EnableDeletePlaylistButton = True
                ElseIf PlaylistsListViewerControl.SelectedItems.Count > 1 Then
                    _PresenterViewModelObj.EnableStartPresentationButton = False
                    _PresenterViewModelObj.EnableDeletePlaylistButton = True
                End If
            Else
                _PresenterViewModelObj.EnableStartPresentationButton = False
                _PresenterViewModelObj.EnableDeletePlaylistButton = False
            End If

            _PresenterViewModelObj.TemplatesListViewVisibility = False
            _PresenterViewModelObj.PlaylistsListViewVisibility = True

            ' In step-by-step view the playlist tab shows Delete Playlist and hides Create
            ' Playlist.
            If _PresenterViewModelObj.ShowStepByStepView Then
                _PresenterViewModelObj.ShowDeletePlaylistButton = True
                _PresenterViewModelObj.ShowCreatePlaylistButton = False
            End If
        Catch ex As Exception
            HandleException(ex, MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' A playlist needs at least two selected templates; with one or none a message box is shown
    ''' instead of the popup.
    ''' </summary>
    Private Sub btnCreatePlaylist_Click(sender As Object, e As RoutedEventArgs)
        Try
            If Me.TemplateListViewerControl.SelectedItems IsNot Nothing AndAlso Me.TemplateListViewerControl.SelectedItems.Count > 1 Then
                ShowLongOperationPopup("CreatePlaylist")
            Else
                MessageBox.Show("Please select more than one template to create playlist.", "EZ-VOTE Connect")
            End If
        Catch ex As Exception
            HandleException(ex, MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

#End Region

End Class
End Namespace
