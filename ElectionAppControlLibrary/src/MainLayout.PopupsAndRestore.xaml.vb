' Code-behind for the main layout's modal popups, keyboard shortcuts and session restore. Popups
' are shown and hidden as one mutually exclusive set: ShowPopup makes the shared PopupPanel and
' one child visible, HidePopups collapses all of them, and the IsPopupShown flag tells the Escape
' handler whether a popup is open. Confirmation buttons report the user's choice by raising
' events; they do not act on it here. The restore methods rebuild the topic and participant view
' models from saved lists.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports CloudVotePathsLocator
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels
Imports PollHubProxyForWPF
Imports System.Linq
Imports PollModels
Imports ElectionAppControlLibrary.ElectionAppEnums
Imports System.Windows.Controls.Primitives
Imports HardwarePollingManager
Imports CSVLibrary

Partial Public Class MainLayout
    Inherits UserControl
#Region "Methods"


    ''' <summary>
    ''' Does nothing while the speaker queue is the current polling mode. Otherwise _IsExitViewOpen
    ''' decides the direction: when it is set the menu is hidden, when it is clear the menu is
    ''' shown.
    ''' </summary>
    Public Sub ToggleLeftSidMenu()
        Try
            If Not (_currentPollingMode.Equals(PollingType.SpeakerQueue)) Then
                If _IsExitViewOpen Then
                    HideLeftMenu()
                Else
                    ShowLeftSideMenu()
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "MainLayout.ToggleLeftSidMenu", True)
        End Try
    End Sub
    ''' <summary>
    ''' Only sets the IsPopupShown flag and changes no visibility. It still matters because
    ''' HandleKeyDownEvent reads the flag to decide how Escape behaves.
    ''' </summary>
    Public Sub ShowSideBar(ByVal val As Boolean)
        Try
            IsPopupShown = val
        Catch ex As Exception
            HandleException(ex, "MainLayout.ToggleLeftSidMenu", True)
        End Try
    End Sub
#Region "ExitApp"

    ''' <summary>
    ''' The click is only forwarded as ExitAppInitiatedEvent; whoever handles that event decides
    ''' whether the app actually closes.
    ''' </summary>
    Private Sub BtnExit_Click(sender As Object, e As RoutedEventArgs)

        Try
            RaiseEvent ExitAppInitiatedEvent()
        Catch ex As Exception
            HandleException(ex, "BtnExit_Click", True)
        End Try

    End Sub
#End Region
    ''' <summary>
    ''' Every handler in this file reports its errors here instead of rethrowing. The context text
    ''' is followed by each message in the inner-exception chain, one per line.
    ''' </summary>
    Private Overloads Sub HandleException(ByVal TargetException As Exception, ByVal ContextMessage As String, ByVal IsFatal As Boolean)

        Dim ErrorMessage As String = ContextMessage + vbNewLine
        Dim InnerException As Exception = TargetException

        While (InnerException IsNot Nothing)
            ErrorMessage = ErrorMessage + InnerException.Message + vbNewLine
            InnerException = InnerException.InnerException
        End While

        ' Clears any cursor override, such as a wait cursor set before a long operation, so a
        ' failure does not leave the cursor stuck.
        Mouse.OverrideCursor = Nothing

        ' The original exception is passed upward unchanged, so listeners see its full type and
        ' stack.
        RaiseEvent HandleExceptions(TargetException, "MainLAyout")

    End Sub


    ''' <summary>
    ''' Keys are handled locally here. HandleAKeyDown below only forwards the key through an event.
    ''' </summary>
    Public Sub HandleKeyDown(ByVal TargetKeyEventArgs As KeyEventArgs)
        Try
            HandleKeyDownEvent(TargetKeyEventArgs)
        Catch ex As Exception
            HandleException(ex, "HandleKeyDown()", False)
        End Try

    End Sub 'KeyDown

    Public Sub HandleAKeyDown(ByVal TargetKeyEventArgs As KeyEventArgs)
        Try
            RaiseEvent HandleAKeyDownEvent(TargetKeyEventArgs)
        Catch ex As Exception
            HandleException(ex, "HandleKeyDown()", False)
        End Try

    End Sub 'KeyDown
    ''' <summary>
    ''' Preview routing means this runs before child controls get the key, so Escape, Space and
    ''' Enter work even while a child control has focus.
    ''' </summary>
    Private Sub MainLayout_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        HandleKeyDownEvent(e)

    End Sub
    ''' <summary>
    ''' Y confirms resetting the polling session and N closes the popup; any other key is ignored.
    ''' </summary>
    Public Sub HandleClearResponses(ByVal e As KeyEventArgs)


        If e.Key = Key.Y Then
            ConfirmResetPollingSession_Click()
        ElseIf e.Key = Key.N Then
            CancelPopup_Click()
        End If


    End Sub
    ''' <summary>
    ''' All three shortcuts are handled here, so every keyboard path converges on this method.
    ''' </summary>
    Private Sub HandleKeyDownEvent(ByVal e As KeyEventArgs)

        Try

            Select Case e.Key
                Case Key.Escape
                    'Escape this is for popups
                    If (IsPopupShown) Then

                        ' With unsaved input in the add-topic popup, Escape shows a warning
                        ' instead of closing, so the typed data is not silently lost.
                        If AddTopicPopup.HasUnSavedData() Then
                            AddTopicPopup.ShowUnSavedDataMsg()

                        ElseIf (Not IsPopupVisible(MainLayoutPopupType.ResumeOfflineSessionConfirmation) And Not IsPopupVisible(MainLayoutPopupType.ResumeOnlineSessionConfirmation)) Then

                            HidePopups()
                        End If

                    Else


                        ' Also runs when no popup is flagged, so Escape still collapses any panel
                        ' that is visible without the flag being set.
                        HidePopups()
                    End If

                Case Key.Space
                    ' Space stops polling through the command handler with no parameter, whatever
                    ' popup is open.
                    _QuestionViewModel.StopPollingCommand_Handler(Nothing)

                Case Key.Enter
                    ' Enter is acted on only while the close-vote confirmation is visible. That is
                    ' why ShowPopup collapses that confirmation before opening the add-topic
                    ' popup.
                    Dim isCloseVoteOpen As Boolean = If(CloseVoteConfirmation.Visibility = Visibility.Visible, True, False)

                    If (isCloseVoteOpen) Then
                        _QuestionViewModel.StopPolling()

                    End If

            End Select
        Catch ex As Exception
            HandleException(ex, "MainLayout.HandleKeyDownEvent", True)
        End Try

    End Sub
    Private Sub ExpandLeftMenu_Click(sender As Object, e As RoutedEventArgs)
        ShowLeftSideMenu()

    End Sub


    ''' <summary>
    ''' Popups are hidden first, then the chosen demo file is imported, then the pending start
    ''' action resumes as non-anonymous.
    ''' </summary>
    Private Sub SelectDemoPL_Btn_Click(sender As Object, e As RoutedEventArgs)

        Try

            HidePopups()
            Dim filename As String = GetSelectedDemoPLFileName()
            _ElectionParticipantListViewModel.ImportParticipantListFromFile(filename)
            ContinueWithParticipantList(False)
        Catch ex As Exception
            HandleException(ex, "SelectDemoPL_Btn_Click", False)
        End Try

    End Sub
    Private Sub ImportDemoParticipantList_Btn_Click(sender As Object, e As RoutedEventArgs)

        Try
            HidePopups()
            _ElectionParticipantListViewModel.ImportParticipantListCmd.Execute(Nothing)

            ' An import error or an empty list sends the user back to the participant list screen
            ' instead of starting a poll.
            If (_ElectionParticipantListViewModel.ShowExceptionMsg OrElse (Not _ElectionParticipantListViewModel.ParticipantList.Count > 0)) Then
                BtnParticipantList_Click(Nothing, Nothing)
            Else
                ContinueWithParticipantList(False)
            End If
        Catch ex As Exception
            HandleException(ex, "ImportDemoParticipantList_Btn_Click", False)
        End Try

    End Sub
    ''' <summary>
    ''' Resumes the action that was waiting for a participant list, using the stored
    ''' _continueWithPollingMode. Preload and speaker queue take their ID from the first stored
    ''' parameter; if the parameter collection is Nothing, the ?. operator yields Nothing and CInt
    ''' turns it into 0.
    ''' </summary>
    Private Sub ContinueWithParticipantList(IsAnonymous As Boolean)
        'Continue With polling
        Try
            Select Case _continueWithPollingMode
                Case PollingType.Adhoc
                    StartAdhocPolling()

                Case PollingType.Preload
                    PollInitiatedEvent_Handler(CInt(_continueWithMethodParams?.FirstOrDefault()), IsAnonymous)
                Case PollingType.SpeakerQueue
                    SQInitiatedEvent_Handler(CInt(_continueWithMethodParams?.FirstOrDefault()))
            End Select
        Catch ex As Exception
            HandleException(ex, "ContinueWithDemoParticipantList", False)
        End Try

    End Sub

    ''' <summary>
    ''' Maps the combo box label to a bundled CSV file by substring. The checks run in order, so a
    ''' label containing "9" wins before "20", "50" or "100" are tested. If no check matches, only
    ''' the import folder path is returned.
    ''' </summary>
    Private Function GetSelectedDemoPLFileName() As String
        Dim filename As String = String.Empty
        Try


            Dim LastSelectedPL As String = CStr(DemoParticipantList_Combo.SelectionBoxItem)
            If (LastSelectedPL.Contains("9")) Then
                filename = "PL 9 PPL 3 fields.csv"
            ElseIf (LastSelectedPL.Contains("20")) Then
                filename = "PL 20 PPL 3 fields.csv"

            ElseIf (LastSelectedPL.Contains("50")) Then
                filename = "PL 50 PPL 3 fields.csv"

            ElseIf (LastSelectedPL.Contains("100")) Then
                filename = "PL 100 PPL 3 fields.csv"
            End If

        Catch ex As Exception
            HandleException(ex, "GetSelectedDemoPLFileName", False)
        End Try

        ' The folder path is concatenated with the name directly, so no separator is added between
        ' them.
        Return CloudVotePathsLocator.PathsLocator.GetFolderPath(CloudVotePathsLocator.PathsLocator.LocationNames.ImportedParticipantsListFolder) + filename
    End Function

    ''' <summary>
    ''' This list must cover every popup that ShowPopup can open. A popup left out here would stay
    ''' visible behind the next one.
    ''' </summary>
    Public Sub HidePopups()

        Try
            ' Turns off the participant preview so no preview remains active after the popups
            ' close.
            Me.ElectionParticipantListViewModel.IsPreviewOn = False
            IsPopupShown = False
            ' The tutorial is not a panel in this layout, so it is closed through an event instead
            ' of through Visibility.
            RaiseEvent HideTutorial()
            PopupPanel.Visibility = Visibility.Collapsed
            DemoNoParticipantListFoundPopup.Visibility = Visibility.Collapsed
            DeleteMultipleTopicPopup.Visibility = Visibility.Collapsed
            OpenPollingPreloadPopUp.Visibility = Visibility.Collapsed
            OpenPollingAdhocPopUp.Visibility = Visibility.Collapsed
            RestoreStateConfirmationPopup.Visibility = Visibility.Collapsed
            DeleteTopicPopup.Visibility = Visibility.Collapsed
            NoParticipantListFoundPopup.Visibility = Visibility.Collapsed
            ClearTopicsPopup.Visibility = Visibility.Collapsed
            ClearParticipantsPopup.Visibility = Visibility.Collapsed
            EditMultipleTopicPopup.Visibility = Visibility.Collapsed
            EditTopicActionsPopup.Visibility = Visibility.Collapsed
            EthernetInfoPopUp.Visibility = Visibility.Collapsed
            ' The add-topic popup is closed by its own method rather than by setting Visibility,
            ' so it can run its own hide logic.
            AddTopicPopup.HideControl()
            CreateGroupPopup.Visibility = Visibility.Collapsed
            AddOnlineParticipantPopup.Visibility = Visibility.Collapsed
            BlockParticipantsPopup.Visibility = Visibility.Collapsed
            ResumeOnlineSessionConfirmationPopUp.Visibility = Visibility.Collapsed
            ResumeOfflineSessionConfirmationPopUp.Visibility = Visibility.Collapsed
            AddEditCategoryPopup.Visibility = Visibility.Collapsed
            DeleteCategoryPopUp.Visibility = Visibility.Collapsed
            ClearBlockParticipantsPopup.Visibility = Visibility.Collapsed
            ClosePollingFirstPopUp.Visibility = Visibility.Collapsed
            SyncParticipantFirstPopUp.Visibility = Visibility.Collapsed
            ClearResponsesPopup.Visibility = Visibility.Collapsed
            CloseVoteConfirmation.Visibility = Visibility.Collapsed
            ConfirmPollEdit.Visibility = Visibility.Collapsed
            ResumeHybridSessionConfirmationPopUp.Visibility = Visibility.Collapsed
            ImportTopicConfirmation.Visibility = Visibility.Collapsed
            ExportTopicConfirmation.Visibility = Visibility.Collapsed
            CloseOnlineSession.Visibility = Visibility.Collapsed
            GlobalListColumnsManager.Visibility = Visibility.Collapsed
            ModeratorsPopup.Visibility = Visibility.Collapsed
            DeleteParticipantPopup.Visibility = Visibility.Collapsed
            DiscardSessionConfirmationPopUp.Visibility = Visibility.Collapsed
            ConfirmSessionPopup.Visibility = Visibility.Collapsed
        Catch ex As Exception
            HandleException(ex, "HidePopups", False)
        End Try

    End Sub


    ''' <summary>
    ''' Neither the other popups nor the flag are cleared here, so two popups can end up visible
    ''' together. Callers that need a single popup, such as ShowOpenPollingPopUp, call HidePopups
    ''' first.
    ''' </summary>
    Public Sub ShowPopup(popupType As MainLayoutPopupType)

        Try
            ' The shared panel and the flag are set before the switch, so even the tutorial case,
            ' which has no panel of its own, counts as an open popup for Escape.
            PopupPanel.Visibility = Visibility.Visible
            IsPopupShown = True

            Select Case popupType

                Case MainLayoutPopupType.RestoreStateConfirmation
                    RestoreStateConfirmationPopup.Visibility = Visibility.Visible

                Case MainLayoutPopupType.ShowGlobalListColumnManager
                    GlobalListColumnsManager.Visibility = Visibility.Visible

                Case MainLayoutPopupType.ClosePollConfirmation
                    CloseVoteConfirmation.Visibility = Visibility.Visible

                Case MainLayoutPopupType.EditMultipleTopics
                    EditMultipleTopicPopup.Visibility = Visibility.Visible

                Case MainLayoutPopupType.DemoNoParticipantListFound
                    DemoNoParticipantListFoundPopup.Visibility = Visibility.Visible

                Case MainLayoutPopupType.NoParticipantListFound
                    NoParticipantListFoundPopup.Visibility = Visibility.Visible

                Case MainLayoutPopupType.Tutorial

                    RaiseEvent ShowTutorial(Nothing, Nothing)

                Case MainLayoutPopupType.DeleteTopic
                    DeleteTopicPopup.Visibility = Visibility.Visible

                Case MainLayoutPopupType.DeleteMultipleTopics
                    DeleteMultipleTopicPopup.Visibility = Visibility.Visible


                Case MainLayoutPopupType.AddTopic

                    ' Collapsing the close-vote confirmation stops a later Enter from stopping the
                    ' poll while a topic is being added.
                    If (CloseVoteConfirmation.Visibility = Visibility.Visible) Then
                        CloseVoteConfirmation.Visibility = Visibility.Collapsed
                    End If
                    AddTopicPopup.Focus()
                    AddTopicPopup.ShowControl()

                Case MainLayoutPopupType.ShowModerators
                    ' The moderators popup gets the current question view model when it opens, not
                    ' once at load time.
                    ModeratorsPopup.ShowControl(Me.QuestionViewModel)

                Case MainLayoutPopupType.ClearTopics
                    ClearTopicsPopup.Visibility = Visibility.Visible

                Case MainLayoutPopupType.ClearParticipants
                    ClearParticipantsPopup.Visibility = Visibility.Visible

                Case MainLayoutPopupType.DeleteParticipant
                    DeleteParticipantPopup.Visibility = Visibility.Visible

                Case MainLayoutPopupType.EditTopicActions
                    EditTopicActionsPopup.Visibility = Visibility.Visible

                Case MainLayoutPopupType.EthernetInfoPopUp
                    EthernetInfoPopUp.Visibility = Visibility.Visible

                Case MainLayoutPopupType.CreateGroup
                    CreateGroupPopup.Visibility = Visibility.Visible
                Case MainLayoutPopupType.AddOnlineParticipant
                    AddOnlineParticipantPopup.Visibility = Visibility.Visible

                Case MainLayoutPopupType.BlockParticipants
                    BlockParticipantsPopup.Visibility = Visibility.Visible

                Case MainLayoutPopupType.ResumeOnlineSessionConfirmation

                    ' All three resume cases record the popup type and notify listeners before the
                    ' prompt appears, in the same order each time.
                    CurrentPopupType = popupType
                    RaiseEvent SessionResumingEvent()
                    ResumeOnlineSessionConfirmationPopUp.Visibility = Visibility.Visible

                Case MainLayoutPopupType.ResumeOfflineSessionConfirmation

                    CurrentPopupType = popupType
                    RaiseEvent SessionResumingEvent()
                    ResumeOfflineSessionConfirmationPopUp.Visibility = Visibility.Visible

                Case MainLayoutPopupType.ResumeHybridSessionConfirmation

                    CurrentPopupType = popupType
                    RaiseEvent SessionResumingEvent()
                    ResumeHybridSessionConfirmationPopUp.Visibility = Visibility.Visible

                Case MainLayoutPopupType.ExportTopicConfirmation
                    ExportTopicConfirmation.Visibility = Visibility.Visible

                Case MainLayoutPopupType.AddEditCategory
                    AddEditCategoryPopup.Visibility = Visibility.Visible

                Case MainLayoutPopupType.DeleteCategoryConfirmation
                    DeleteCategoryPopUp.Visibility = Visibility.Visible

                Case MainLayoutPopupType.ClearBlockParticipants
                    ClearBlockParticipantsPopup.Visibility = Visibility.Visible

                Case MainLayoutPopupType.OpenPollingPreload
                    OpenPollingPreloadPopUp.Visibility = Visibility.Visible
                Case MainLayoutPopupType.OpenPollingAdhoc
                    OpenPollingAdhocPopUp.Visibility = Visibility.Visible
                Case MainLayoutPopupType.ClosePollingFirst

                    ClosePollingFirstPopUp.Visibility = Visibility.Visible
                Case MainLayoutPopupType.SyncParticipantFirst

                    SyncParticipantFirstPopUp.Visibility = Visibility.Visible
                Case MainLayoutPopupType.ClearResponses

                    ClearResponsesPopup.Visibility = Visibility.Visible
                Case MainLayoutPopupType.ConfirrmPolledTopicEdit
                    ConfirmPollEdit.Visibility = Visibility.Visible

                Case MainLayoutPopupType.CloseOnlineSession
                    ' Online and hybrid close share one popup; only its title and prompt text are
                    ' swapped.
                    closeSessionText.Text = "Close Online Session"
                    closeSessionPrompt.Text = "Are you sure to close Online Session?"
                    CloseOnlineSession.Visibility = Visibility.Visible
                Case MainLayoutPopupType.CloseHybridSession
                    closeSessionText.Text = "Close Hybrid Session"
                    closeSessionPrompt.Text = "Are you sure to close Hybrid Session?"
                    CloseOnlineSession.Visibility = Visibility.Visible
                Case MainLayoutPopupType.ShowImportOptions
                    ImportTopicConfirmation.Visibility = Visibility.Visible

                Case MainLayoutPopupType.DiscardSessionConfirmationPopUp
                    DiscardSessionConfirmationPopUp.Visibility = Visibility.Visible

                Case MainLayoutPopupType.ConfirmSessionPopup
                    ConfirmSessionPopup.Visibility = Visibility.Visible
            End Select
        Catch ex As Exception
            HandleException(ex, "ShowPopup", False)
        End Try

    End Sub
    ''' <summary>
    ''' Only the resume-online and resume-offline prompts are recognized. Any other type, and any
    ''' exception, returns False.
    ''' </summary>
    Private Function IsPopupVisible(ByVal popupType As MainLayoutPopupType) As Boolean
        Try

            Select Case popupType

                Case MainLayoutPopupType.ResumeOnlineSessionConfirmation
                    If ResumeOnlineSessionConfirmationPopUp.Visibility = Visibility.Visible Then
                        Return True
                    End If

                Case MainLayoutPopupType.ResumeOfflineSessionConfirmation
                    Return (ResumeOfflineSessionConfirmationPopUp.Visibility = Visibility.Visible)

            End Select

        Catch ex As Exception
            HandleException(ex, "IsPopupVisible", False)
        End Try

        Return False
    End Function
    Private Sub TutorialBtn_Click(sender As Object, e As RoutedEventArgs)
        Try
            ShowPopup(MainLayoutPopupType.Tutorial)
        Catch ex As Exception
            HandleException(ex, "TutorialBtn_Click", False)
        End Try

    End Sub
    Private Sub SaveSettingsButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' The current answer-option settings are collected and handed to listeners; nothing is
            ' saved in this class.
            RaiseEvent OnSaveAnswerTextSettings(GetAnswerOptionSettings())
        Catch ex As Exception
            HandleException(ex, "SaveSettingsButton_Click", False)
        End Try

    End Sub

    Public Sub ConfirmRestorePreviousState()
        Try

            ShowPopup(MainLayoutPopupType.RestoreStateConfirmation)
        Catch ex As Exception
            HandleException(ex, "ConfirmRestorePreviousState", False)
        End Try


    End Sub
    ''' <summary>
    ''' Online and Hybrid get their own prompts; any other session type falls through to the offline
    ''' prompt.
    ''' </summary>
    Public Sub ShowResumeSessionConfirmationPopup(sessionType As SessionTypeEnum)
        Try

            If (sessionType = SessionTypeEnum.Online) Then
                ShowPopup(MainLayoutPopupType.ResumeOnlineSessionConfirmation)
            ElseIf (sessionType = SessionTypeEnum.Hybrid) Then

                ShowPopup(MainLayoutPopupType.ResumeHybridSessionConfirmation)
            Else
                ShowPopup(MainLayoutPopupType.ResumeOfflineSessionConfirmation)
            End If
        Catch ex As Exception
            HandleException(ex, "ShowResumeOnlineSessionConfirmationPopup", False)
        End Try

    End Sub
    Public Sub ShowOpenPollingPopUp(IsAdhoc As Boolean)
        Try

            ' IsChecked is a nullable Boolean. Only an explicit False returns early, because an
            ' indeterminate (Nothing) value makes the If condition false and execution continues.
            If Not SeperateVotingGridCheckBox.IsChecked Then
                Return
            End If
            HidePopups()
            If (IsAdhoc) Then
                ShowPopup(MainLayoutPopupType.OpenPollingAdhoc)

            Else

                ShowPopup(MainLayoutPopupType.OpenPollingPreload)
            End If
        Catch ex As Exception
            HandleException(ex, "ConfirmResumeSession", False)
        End Try


    End Sub
    ''' <summary>
    ''' Popups are hidden before the event is raised, so listeners that open another popup are not
    ''' undone afterward. The two restore flags come from the user's selections in the popup.
    ''' </summary>
    Private Sub RestoreState_Click(sender As Object, e As RoutedEventArgs)
        Try
            HidePopups()
            Dim RestoreState As RestoreSessionSettings = GetRestoreSessionSettings()

            RaiseEvent RestorePreviousStateConfirmation(RestoreState.RestoreTopicList, RestoreState.RestoreParticipants, True)
        Catch ex As Exception
            HandleException(ex, "RestoreState_Click", False)
        End Try


    End Sub
    Private Sub CancelRestoreState_Click(sender As Object, e As RoutedEventArgs)
        Try
            HidePopups()
            ' Cancel raises the same event with nothing to restore, so listeners always receive a
            ' reply to the restore prompt.
            RaiseEvent RestorePreviousStateConfirmation(False, False, True)
        Catch ex As Exception
            HandleException(ex, "CancelRestoreState_Click", False)
        End Try


    End Sub

    ''' <summary>
    ''' An empty list leaves the current topics untouched. A Nothing list throws, and the exception
    ''' is passed to HandleException.
    ''' </summary>
    Public Sub RestoreTopicList(questions As List(Of ElectionQuestion))

        Try

            If (questions.Count > 0) Then

                If IsNothing(_QuestionViewModel) Then
                    ' Creates the view model if the restore happens before one exists.
                    _QuestionViewModel = New QuestionViewModel()
                End If
                ' Wrapping the list in a new ObservableCollection replaces the bound collection in
                ' one assignment instead of updating it item by item.
                _QuestionViewModel.QuestionList = New ObservableCollection(Of ElectionQuestion)(questions)

                ' Restored topics get the current session voting rule. The add-topic popup
                ' receives the same IgnoreNonVoters value so that new topics match the restored
                ' ones.
                _QuestionViewModel.UpdateTopicsSessionRule(_SessionVotingRule)
                AddTopicPopup.QuestionsViewModel.IgnoreNonVoters = _SessionVotingRule.IgnoreNonVoters
            End If
        Catch ex As Exception
            HandleException(ex, "RestoreTopicList", False)
        End Try


    End Sub
    Public Sub RestoreParticipantList(participants As List(Of PollModels.GridParticipant))
        Try

            ' A Nothing or empty list keeps the current participants and categories.
            If (participants IsNot Nothing AndAlso participants.Count > 0) Then
                'Select the groups here.
                _ElectionParticipantListViewModel.ParticipantList = New ObservableCollection(Of GridParticipant)(participants)
                ' Category names are derived from the participants. For example, categories "A",
                ' "", "A", "B" give the list "A", "B": empty values are dropped and duplicates
                ' removed in first-seen order.
                Dim categories = participants.Select(Function(p) p.Category).Where(Function(c) Not String.IsNullOrEmpty(c)).Distinct()
                _ElectionParticipantListViewModel.Categories = New ObservableCollection(Of String)(categories)

            End If
        Catch ex As Exception
            HandleException(ex, "RestoreParticipantList", False)
        End Try


    End Sub
    Private Sub ConfirmDeleteTopic_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Deletes the topic held in questionToBeDeleted. Deletion runs before the popup is
            ' hidden, so if it throws, the confirmation stays open.
            _QuestionViewModel.DeleteQuestion(questionToBeDeleted)
            HidePopups()

        Catch ex As Exception
            HandleException(ex, "ConfirmDeleteTopic_Click", False)
        End Try


    End Sub
    ''' <summary>
    ''' Takes no sender or arguments, so it can be called directly from keyboard handling as well as
    ''' from other code.
    ''' </summary>
    Private Sub CancelPopup_Click()
        HidePopups()
    End Sub
#End Region

#Region "PROPERTIES"

    ''' <summary>
    ''' This and the sort properties below are plain accessors over backing fields and raise no
    ''' change notification.
    ''' </summary>
    Public Property OfflineSupport As Boolean
        Get
            Return _OfflineSupport
        End Get
        Set(value As Boolean)
            _OfflineSupport = value
        End Set
    End Property

    Public Property SortingOnlineColumn As String
        Get
            Return _SortingOnlineColumn
        End Get
        Set(value As String)
            _SortingOnlineColumn = value
        End Set
    End Property
    Public Property SortingOfflineColumn As String
        Get
            Return _SortingOfflineColumn
        End Get
        Set(value As String)
            _SortingOfflineColumn = value
        End Set
    End Property
    ''' <summary>
    ''' Holds only the sort direction for the online list; these accessors do not re-sort any list
    ''' themselves.
    ''' </summary>
    Public Property SortOnlineDirection As ListSortDirection
        Get
            Return _SortOnlineDirection
        End Get
        Set(value As ListSortDirection)
            _SortOnlineDirection = value
        End Set
    End Property
#End Region


End Class
