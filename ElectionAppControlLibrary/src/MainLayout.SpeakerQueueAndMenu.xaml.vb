' Applies sidebar settings to the layout and starts either a poll or a speaker queue for one
' topic, picking the online, hardware or demo path. Starting records the topic index and polling
' mode in `_currentQuestionIndex` and `_currentPollingMode`, which later calls read:
' `AutoDetectBase_Completed` resumes a speaker queue delayed by base start-up, `HideLeftMenu`
' leaves the menu alone while a queue runs, and `ClearCurrentObject` resets both. If no
' participant list exists, `SetContinueWithParams` keeps the pending mode and index while a popup
' is shown. A speaker queue gets a new `SpeakerQueueViewModel` either on a separate screen or as
' this control's `DataContext`. Its `SQMoveBackToListEvent` writes offline results back to the
' topic and reopens the question list. Helper methods swap button images and backgrounds, resize
' the left menu columns, and copy answer option texts between settings objects and the text boxes.
Imports System.ComponentModel
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports ElectionAppControlLibrary.ParticipantListViewModel
Imports PollHubProxyForWPF
Imports PollModels
Imports Microsoft.Win32
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels
Imports CloudVotePathsLocator
Imports HardwarePollingManager
Imports LoggingLibrary
Imports ElectionAppControlLibrary.ElectionAppEnums
Imports PollDataStore
Imports System.ComponentModel.Design
Imports System.Windows.Markup

Partial Public Class MainLayout
    Inherits UserControl
    Implements INotifyPropertyChanged
    Implements IComponentConnector


#Region "Methods"

    ''' <summary>
    ''' Copies each field of the settings object into the matching property or checkbox.
    ''' `SessionVotingRule` is also passed to `QuestionViewModel`, so the rule control and the topic
    ''' list work from the same value.
    ''' </summary>
    Public Sub ApplyMainSidebarSettings(ByVal settings As MainSidebarSettings)
        SessionVotingRule = settings.SessionVotingRule
        QuestionViewModel.SessionVotingRule = settings.SessionVotingRule
        MyVotingRuleControl.DataContext = SessionVotingRule
        TopicActions = settings.TopicActions
        SeperateVotingGridCheckBox.IsChecked = settings.SeperateVotingGrid
        AutoPreviewCheckBox.IsChecked = settings.AutoPreview
        StayOnTopCheckBox.IsChecked = settings.StayOnTop
        EditTopicActionsPopup.DataContext = TopicActions
        ShowOperatorPanelOnPoll = settings.ShowOperatorPanelOnPoll
        StayOnTopCheckBoxOperatorPanel.IsChecked = settings.StayOnTopForOperatorPanel
        ResetTutorialsChkBox.IsChecked = settings.ShowTips
        TipCount = settings.TipsCount
        AnonymityChkBox.IsChecked = settings.SessionAnonymousMode
        ExportType = settings.TopicExportType
        OrientationType = settings.TopicExportOrientationType
        motionNamesList = settings.MotionList
        secondNamesList = settings.SecondList
        MovePolledItemstoBottomCheckBox.IsChecked = settings.MoveItemstoBottom
        ShowSummaryCheckBox.IsChecked = settings.ShowSummary
        ConfirmVoteChkBox.IsChecked = settings.ConfirmVote
        MonitorCIChkBox.IsChecked = settings.MonitorCI
        WebProjectorGridCheckBox.IsChecked = settings.WebProjectorView
        MonitorThresholdChkBox.IsChecked = settings.MonitorThreshold
        MonitorConflictChkBox.IsChecked = settings.MonitorConflict
        AllowVoteChangeChkBox.IsChecked = settings.AllowVoteChange
        ChannelChangeCombobox.SelectedValue = settings.ChannelChangeKey
        RemoveLeastVoteGetterChkBox.IsChecked = settings.RemoveLeastVoteGetter
        IsCountdownTimer = settings.IsCountdownTimer
        CountdownTimerModel = settings.CountdownTimer
    End Sub
    ''' <summary>
    ''' Stores the model before raising either event. Handlers that read the settings snapshot or
    ''' the countdown view model then see the new timer. `model` is taken `ByRef` but is never
    ''' reassigned here.
    ''' </summary>
    Private Sub CountdownTimeSetEvent_Handler(ByRef model As CountdownModel)
        CountdownTimerModel = model
        RaiseEvent MainSideBarSettingsChanged(GetMainSidebarSettings)
        RaiseEvent SetCountdownSettingsEvent(CountdownViewModel)
    End Sub

    ''' <summary>
    ''' Resumes a speaker queue that `SQInitiatedEvent_Handler` held back while the base was not yet
    ''' connected. It acts only if the mode is still `SpeakerQueue`, so a `ClearCurrentObject` call
    ''' in between makes it do nothing.
    ''' </summary>
    Public Sub AutoDetectBase_Completed()
        If _currentPollingMode = PollingType.SpeakerQueue Then
            StartSpeakerQueueFor_SingleQuestion()
        End If
    End Sub


    ''' <summary>
    ''' Sets both tab backgrounds to white and resets both button images, then highlights only the
    ''' "Participant" case. Any other name leaves every tab unselected; the question list tab is
    ''' highlighted by `HighlightQuestionListButton`.
    ''' </summary>
    Private Sub HighlightSelectedTab(ByVal name As String)
        Try
            BtnParticipantList.Background = New System.Windows.Media.BrushConverter().ConvertFrom("#ffffff")
            BtnQuestionList.Background = New System.Windows.Media.BrushConverter().ConvertFrom("#ffffff")

            resetButtonSelectionImages()
            Select Case name
                Case "Participant"
                    Dim myControlTemplate = ParticipantListButtonCollapsed.Template
                    Dim image As New Image()
                    ' `FindName` searches the button's applied template. This result is not
                    ' checked for `Nothing`, so a missing element throws on the next line and the
                    ' exception goes to the `Catch`, which passes `False` to `HandleException`.
                    image = myControlTemplate.FindName("particiantListBtnImg", ParticipantListButtonCollapsed)
                    image.Source = New BitmapImage(New Uri("..\Resources\Audience_hover.png", UriKind.RelativeOrAbsolute))
                    BtnParticipantList.Background = New System.Windows.Media.BrushConverter().ConvertFrom("#f7bf3d")
            End Select

        Catch ex As Exception
            HandleException(ex, "HighlightSelectedButton", False)
        End Try
    End Sub

    ''' <summary>
    ''' Puts the default images back on both collapsed-menu buttons. Each lookup is checked for
    ''' `Nothing`, so a template that is not yet applied is simply skipped instead of raising an
    ''' error.
    ''' </summary>
    Private Sub resetButtonSelectionImages()
        Try
            Dim questionListControlTemplate = QuestionListButtonCollapsed.Template
            Dim questionListimage As Image = questionListControlTemplate.FindName("questionListBtnImg", QuestionListButtonCollapsed)
            If Not IsNothing(questionListimage) Then
                questionListimage.Source = New BitmapImage(New Uri("..\Resources\question-list.png", UriKind.RelativeOrAbsolute))
            End If

            Dim participantListControlTemplate = ParticipantListButtonCollapsed.Template
            Dim participantListimage As Image = participantListControlTemplate.FindName("particiantListBtnImg", ParticipantListButtonCollapsed)
            If Not IsNothing(participantListimage) Then
                participantListimage.Source = New BitmapImage(New Uri("..\Resources\Audience_white.png", UriKind.RelativeOrAbsolute))
            End If

        Catch ex As Exception
            HandleException(ex, "MainLayoutresetButtonSelectionImages", False)
        End Try
    End Sub

    ''' <summary>
    ''' Does the reverse of the participant highlight: the question button gets the highlight colour
    ''' and the participant button turns white. The images are reset before the hover image is set;
    ''' in the other order, the reset would overwrite the highlight.
    ''' </summary>
    Private Sub HighlightQuestionListButton()
        Try
            BtnParticipantList.Background = New System.Windows.Media.BrushConverter().ConvertFrom("#ffffff")
            BtnQuestionList.Background = New System.Windows.Media.BrushConverter().ConvertFrom("#f7bf3d")

            resetButtonSelectionImages()

            Dim myControlTemplate = QuestionListButtonCollapsed.Template
            Dim image As Image = myControlTemplate.FindName("questionListBtnImg", QuestionListButtonCollapsed)
            If image IsNot Nothing Then
                image.Source = New BitmapImage(New Uri("..\Resources\question-list-hover.png", UriKind.RelativeOrAbsolute))
            End If
        Catch ex As Exception
            HandleException(ex, "MainLayout.HighlightQuestionListButton", False)
        End Try
    End Sub

    ''' <summary>
    ''' Changes only the images and leaves both backgrounds as they are. It suits the collapsed
    ''' menu, where the background buttons are not shown.
    ''' </summary>
    Private Sub HighlightQuestionListButtonCollapesed()
        Try
            resetButtonSelectionImages()
            Dim myControlTemplate = QuestionListButtonCollapsed.Template
            Dim image As Image = myControlTemplate.FindName("questionListBtnImg", QuestionListButtonCollapsed)
            If image IsNot Nothing Then
                image.Source = New BitmapImage(New Uri("..\Resources\question-list-hover.png", UriKind.RelativeOrAbsolute))
            End If
        Catch ex As Exception
            HandleException(ex, "MainLayout.HighlightQuestionListButtonCollapesed", False)
        End Try
    End Sub

    Private Sub InitiatePreVote_Handler(index As Integer)
        Try
            RaiseEvent InitiatePreVoteEvent(index)
        Catch ex As Exception
            HandleException(ex, "InitiatePreVote_Handler", True)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the event raised by speakerqueuevoting grid and fixedQuestion Panel
    ''' </summary>
    ''' <param name="QuestionIndex"> Index of the currently active SQ question</param>
    ''' <remarks>
    ''' Initiaizes speakerqueue view for separate screen and raises the event for logger view model if the Inititazation is from speaker queue panel
    ''' </remarks>

    Private Sub SQInitiatedEvent_Handler(ByVal QuestionIndex As Integer)
        Try
            'initiate sq voting grid 
            If (SeperateVotingGridCheckBox.IsChecked) Then
                ' This view model gets only the topic and its stored results. It is raised before
                ' the online and participant-list checks, so it goes out even when the queue later
                ' stops for lack of a list. When the base is connected and the box is still
                ' checked, `StartSpeakerQueueFor_SingleQuestion` raises the same event again with
                ' a fuller view model.
                RaiseEvent InitializeSpeakerQueueForSeprateScreen(New SpeakerQueueViewModel(_QuestionViewModel.QuestionList(QuestionIndex), _QuestionViewModel.QuestionList(QuestionIndex).SpeakersQueueResult))
            End If

            ' The online path stores the index and mode and hands off to
            ' `StartOnlineSpeakerQueue`. `IsOnlineSpeakerQueue` later tells
            ' `SQMoveBackToListEvent_Handler` not to write results back into the topic.
            If OnlineSession Then
                _currentQuestionIndex = QuestionIndex
                _currentPollingMode = PollingType.SpeakerQueue
                IsOnlineSpeakerQueue = True
                RaiseEvent StartOnlineSpeakerQueue(QuestionIndex)
                Exit Sub
            End If

            ' The index and mode are set before the connection check, so that
            ' `AutoDetectBase_Completed` can start the queue for this topic once the base is
            ' found. With a connected base the queue starts now. With no manager or no connection,
            ' base initialization is requested instead. Every branch resets the operator panel
            ' list.
            If IsParticipantListAvailable() Then
                _currentQuestionIndex = QuestionIndex
                _currentPollingMode = PollingType.SpeakerQueue
                If Not IsNothing(MyHardwarePollingManager) Then
                    If MyHardwarePollingManager.IsBaseConnected Then
                        StartSpeakerQueueFor_SingleQuestion()
                        RaiseEvent ResetOperatorPanelOflineParticipantList()
                    Else
                        RaiseEvent SQStartBaseInitilization()
                        RaiseEvent ResetOperatorPanelOflineParticipantList()
                    End If
                Else
                    RaiseEvent SQStartBaseInitilization()
                    RaiseEvent ResetOperatorPanelOflineParticipantList()
                End If
            Else
                ' When no list exists, the index and mode are left unchanged. Demo mode keeps the
                ' request through `SetContinueWithParams` and shows a popup; otherwise only a
                ' message box appears.
                If IsDemoMode Then
                    ShowPopup(MainLayoutPopupType.DemoNoParticipantListFound)
                    ParticipantListErrorMessage.Text = "Warning: There is NO participant list. Please add participants before starting speaker queue."
                    SetContinueWithParams(PollingType.SpeakerQueue, QuestionIndex)
                Else
                    MsgBox(PARTICIPANT_LIST_NOT_FOUND_SPEAKERS)
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "SQInitiatedEvent_Handler", True)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the list before adding, so only one pending request is kept at a time. For example,
    ''' calling `SetContinueWithParams(Preload, 3)` leaves the mode as `Preload` and the parameters
    ''' as `{3}`, replacing any earlier request.
    ''' </summary>
    Private Sub SetContinueWithParams(pollingType As PollingType, questionIndex As Integer)
        _continueWithPollingMode = pollingType
        _continueWithMethodParams.Clear()
        _continueWithMethodParams.Add(questionIndex)
    End Sub

    ''' <summary>
    ''' Runs a series of gates before raising `PollSingleInitiatedEvent`. The gates are: the offline
    ''' session confirmation, multi-vote in hybrid offline support, and the grouping field for group
    ''' grids. Each gate that fails ends the method early.
    ''' </summary>
    Public Sub PollInitiatedEvent_Handler(ByVal QuestionIndex As Integer, ByVal AnonymousPoll As Boolean)
        Try
            HideLeftMenu()
            ' In a plain offline session that already has participants, the poll does not start
            ' here; the confirmation popup is shown instead. For example, with `OnlineSession`
            ' False, `HybridSession` False, 12 participants and `ForceUseOffline` False, the
            ' method shows the popup and returns. Setting `ForceUseOffline` skips this check.
            If Not ForceUseOffline Then
                If Not QuestionViewModel.OnlineSession Then
                    If Not QuestionViewModel.HybridSession Then
                        If _ElectionParticipantListViewModel.currentParticipantList.Count > 0 Then
                            ShowPopup(MainLayoutPopupType.ConfirmSessionPopup)
                            Exit Sub
                        End If
                    End If
                End If
            End If
            ' Multi-vote topics are refused only when a hybrid session also has offline support
            ' switched on.
            If QuestionViewModel.QuestionList(QuestionIndex).MultiVoteSettings.IsEnabled Then
                If QuestionViewModel.HybridSession AndAlso
                    ElectionParticipantListViewModel.OfflineSupport Then
                    ShowToastMessageEvent_Handler("The offline support feature is currently unavailable for multi-vote topics.", "Error", 3000)
                    Exit Sub
                End If
            End If
            ' Set again on every poll start, so preview follows the current session type.
            ElectionParticipantListViewModel.IsPreviewOn = QuestionViewModel.HybridSession 'for offline support
            ' A participant-group grid in an online or hybrid session needs a grouping field that
            ' exists as a key in `ColumnValues`. For example, if the field is "District" and
            ' "District" is not among the keys, an error toast is shown, the topic is deselected
            ' and the method returns.
            If QuestionViewModel.QuestionList(QuestionIndex).VotingGridType =
                ElectionAppEnums.VotingGridTypeEnum.ParticipantGroupsGrid And (OnlineSession Or QuestionViewModel.HybridSession) Then
                If IsNothing(QuestionViewModel.QuestionList(QuestionIndex).OnlineParticipantGridGroupingField) Then
                    ShowErrorMessage("Grouping category not selected ", "Error", 2000)
                    QuestionViewModel.QuestionList(QuestionIndex).IsSelected = False
                    Exit Sub
                Else
                    If Not _ElectionParticipantListViewModel.ColumnValues.ContainsKey(QuestionViewModel.QuestionList(QuestionIndex).OnlineParticipantGridGroupingField) Then
                        ShowErrorMessage("Grouping category not selected ", "Error", 2000)
                        QuestionViewModel.QuestionList(QuestionIndex).IsSelected = False
                        Exit Sub

                    End If
                End If
            End If
            TownVoteSessionName = QuestionViewModel.SessionName 'on offline patri.lst landing page
            ' An online session may start with no local participant list. The mode is recorded as
            ' `Preload` before the event is raised. Without a list, the request is kept and a demo
            ' or standard popup is shown.
            If IsParticipantListAvailable() OrElse OnlineSession Then
                _currentQuestionIndex = QuestionIndex
                _currentPollingMode = PollingType.Preload
                RaiseEvent PollSingleInitiatedEvent(QuestionIndex, SessionVotingRule, AnonymousPoll, QuestionViewModel.QuestionList(_currentQuestionIndex).NoGridLayout)
            Else
                SetContinueWithParams(PollingType.Preload, QuestionIndex)
                If IsDemoMode Then
                    ShowPopup(MainLayoutPopupType.DemoNoParticipantListFound)
                    ParticipantListErrorMessage.Text = "Warning: There is NO participant list. Please add participants before starting polling session."
                Else
                    ShowPopup(MainLayoutPopupType.NoParticipantListFound)
                End If
            End If
            ' Runs after either branch of the previous `If`, even when the poll was held back for
            ' a popup. It does not run after any of the earlier `Exit Sub` returns.
            If SideBarSettings.ChannelChangeKey = "Vote" And Not MyHardwarePollingManager Is Nothing Then
                MyHardwarePollingManager.ChannelChange()
                SetBaseInterference(False)
            End If
        Catch ex As Exception
            HandleException(ex, "MainLayout.PollInitiatedEvent_Handler", True)
        End Try
    End Sub

    ''' <summary>
    ''' In the offline case, stores the returned voter dictionary on the current topic. The speaker
    ''' queue constructors receive `SpeakersQueueResult`, so reopening the queue continues from
    ''' these results. This relies on `_currentQuestionIndex` still pointing at the queue's topic.
    ''' In the online case, it only clears the flag.
    ''' </summary>
    Private Sub SQMoveBackToListEvent_Handler(ByVal result As Dictionary(Of String, Voter))
        Try
            If Not IsOnlineSpeakerQueue Then
                _QuestionViewModel.QuestionList(_currentQuestionIndex).SpeakersQueueResult = result
                RaiseEvent ResetOperatorPanelOflineParticipantList()
            Else
                IsOnlineSpeakerQueue = False
            End If
            OpenQuestionList()
        Catch ex As Exception
            HandleException(ex, "MainLayout.SQMoveBackToListEvent_Handler", True)
        End Try
    End Sub

    Private Sub ClearSpeakerQueueResponses(result As List(Of String))
        Try
            RaiseEvent ClearAllSpeakerQueueResponses(result)
        Catch ex As Exception
            HandleException(ex, "MainLayout.ClearSpeakerQueueResponses", True)
        End Try
    End Sub

    ''' <summary>
    ''' -1 and `None` mean no active item. After this, `HideLeftMenu` collapses the menu again and
    ''' `AutoDetectBase_Completed` does nothing.
    ''' </summary>
    Public Sub ClearCurrentObject()
        Try
            _currentQuestionIndex = -1
            _currentPollingMode = PollingType.None
        Catch ex As Exception
            HandleException(ex, "MainLayout.ClearCurrentObject", True)
        End Try
    End Sub

    ''' <summary>
    ''' Initializes a speaker queue for a particular question and participant
    ''' depending on SeperateVotingGrid button is clicked either intializes for separate screen or for main screen
    ''' </summary>
    Private Sub StartSpeakerQueueFor_SingleQuestion()
        Try
            ' An index outside the list throws rather than returning `Nothing`; the `Catch` below
            ' handles that exception.
            If Not IsNothing(_QuestionViewModel.QuestionList(_currentQuestionIndex)) Then
                If (SeperateVotingGridCheckBox.IsChecked) Then
                    ' The separate-screen branch builds the full view model, with the hardware
                    ' manager and the participant list. It leaves this control's `DataContext` and
                    ' left menu unchanged.
                    _SpeakerQueueViewModel = New SpeakerQueueViewModel(_QuestionViewModel.QuestionList(_currentQuestionIndex), MyHardwarePollingManager,
                                                                   _ElectionParticipantListViewModel.ParticipantList, _QuestionViewModel.QuestionList(_currentQuestionIndex).SpeakersQueueResult)
                    ' `RemoveHandler` on a handler that is not attached does nothing, so each
                    ' Remove/Add pair leaves exactly one subscription from this control.
                    RemoveHandler _SpeakerQueueViewModel.HandleExceptiions, AddressOf HandleException
                    AddHandler _SpeakerQueueViewModel.HandleExceptiions, AddressOf HandleException
                    RemoveHandler _SpeakerQueueViewModel.SQMoveBackToListEvent, AddressOf SQMoveBackToListEvent_Handler
                    AddHandler _SpeakerQueueViewModel.SQMoveBackToListEvent, AddressOf SQMoveBackToListEvent_Handler
                    'Raise event for seprate screen
                    RaiseEvent InitializeSpeakerQueueForSeprateScreen(SpeakerQueueViewModel)
                    _QuestionViewModel.setVotingGridSpeakerQueueProperties()
                    IsSpeakerqueueVotingGridInProgress = True
                Else
                    InitializeSpeakerQueueOnMainScreen()
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "MainLayout.StartSpeakerQueueFor_SingleQuestion", True)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces this control's `DataContext` with the speaker queue view model, so its bindings now
    ''' resolve against the queue. It has no topic check of its own; its only caller,
    ''' `StartSpeakerQueueFor_SingleQuestion`, has already done it.
    ''' </summary>
    Private Sub InitializeSpeakerQueueOnMainScreen()
        ' Needed here because `HideLeftMenu` does nothing once the mode is `SpeakerQueue`.
        HideLeftMenuForSQOnly()

        _SpeakerQueueViewModel = New SpeakerQueueViewModel(_QuestionViewModel.QuestionList(_currentQuestionIndex), MyHardwarePollingManager,
                                                                  _ElectionParticipantListViewModel.ParticipantList, _QuestionViewModel.QuestionList(_currentQuestionIndex).SpeakersQueueResult)
        RemoveHandler _SpeakerQueueViewModel.HandleExceptiions, AddressOf HandleException
        AddHandler _SpeakerQueueViewModel.HandleExceptiions, AddressOf HandleException
        RemoveHandler _SpeakerQueueViewModel.SQMoveBackToListEvent, AddressOf SQMoveBackToListEvent_Handler
        AddHandler _SpeakerQueueViewModel.SQMoveBackToListEvent, AddressOf SQMoveBackToListEvent_Handler
        DataContext = _SpeakerQueueViewModel

    End Sub
    ''' <summary>
    ''' The online form of `StartSpeakerQueueFor_SingleQuestion`. It builds the view model from the
    ''' election control and `GetParticipantList()` instead of the hardware manager. It subscribes
    ''' to the clear-responses and reset-list events rather than exceptions, and it hides the left
    ''' menu before both branches.
    ''' </summary>
    Public Sub StartSpeakerQueueFor_OnlineQuestion(ElectionControl As ElectionAppUserControl, ParticipantList As List(Of GridParticipant))
        Try
            HideLeftMenuForSQOnly()
            If Not IsNothing(_QuestionViewModel.QuestionList(_currentQuestionIndex)) Then
                If (SeperateVotingGridCheckBox.IsChecked) Then

                    _SpeakerQueueViewModel = New SpeakerQueueViewModel(_QuestionViewModel.QuestionList(_currentQuestionIndex), ElectionControl,
                                                                   _ElectionParticipantListViewModel.GetParticipantList(), _QuestionViewModel.QuestionList(_currentQuestionIndex).SpeakersQueueResult)
                    RemoveHandler _SpeakerQueueViewModel.ClearAllSpeakerQueueResponses, AddressOf ClearSpeakerQueueResponses
                    AddHandler _SpeakerQueueViewModel.ClearAllSpeakerQueueResponses, AddressOf ClearSpeakerQueueResponses
                    RemoveHandler _SpeakerQueueViewModel.SQMoveBackToListEvent, AddressOf SQMoveBackToListEvent_Handler
                    AddHandler _SpeakerQueueViewModel.SQMoveBackToListEvent, AddressOf SQMoveBackToListEvent_Handler
                    RemoveHandler _SpeakerQueueViewModel.ResetQuestionList, AddressOf OpenQuestionList
                    AddHandler _SpeakerQueueViewModel.ResetQuestionList, AddressOf OpenQuestionList
                    'Raise event for seprate screen
                    RaiseEvent InitializeSpeakerQueueForSeprateScreen(SpeakerQueueViewModel)
                    _QuestionViewModel.setVotingGridSpeakerQueueProperties()
                    IsSpeakerqueueVotingGridInProgress = True
                Else
                    InitializeOnlineSpeakerQueueOnMainScreen(ElectionControl)
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "MainLayout.StartSpeakerQueueFor_OnlineQuestion", True)
        End Try
    End Sub
    ''' <summary>
    ''' Repeats the menu hide and the topic check, so it works the same whether or not the caller
    ''' has already done them.
    ''' </summary>
    Private Sub InitializeOnlineSpeakerQueueOnMainScreen(ElectionControl As ElectionAppUserControl)
        HideLeftMenuForSQOnly()
        If Not IsNothing(_QuestionViewModel.QuestionList(_currentQuestionIndex)) Then
            _SpeakerQueueViewModel = New SpeakerQueueViewModel(_QuestionViewModel.QuestionList(_currentQuestionIndex), ElectionControl,
                                                                _ElectionParticipantListViewModel.GetParticipantList(), _QuestionViewModel.QuestionList(_currentQuestionIndex).SpeakersQueueResult)
            RemoveHandler _SpeakerQueueViewModel.ClearAllSpeakerQueueResponses, AddressOf ClearSpeakerQueueResponses
            AddHandler _SpeakerQueueViewModel.ClearAllSpeakerQueueResponses, AddressOf ClearSpeakerQueueResponses
            RemoveHandler _SpeakerQueueViewModel.SQMoveBackToListEvent, AddressOf SQMoveBackToListEvent_Handler
            AddHandler _SpeakerQueueViewModel.SQMoveBackToListEvent, AddressOf SQMoveBackToListEvent_Handler
            RemoveHandler _SpeakerQueueViewModel.ResetQuestionList, AddressOf OpenQuestionList
            AddHandler _SpeakerQueueViewModel.ResetQuestionList, AddressOf OpenQuestionList
            DataContext = _SpeakerQueueViewModel

        End If
    End Sub
    ''' <summary>
    ''' Copies the edited rule into `QuestionViewModel` before closing the menu, so topics pick up
    ''' the change when the user confirms.
    ''' </summary>
    Private Sub BtnDone_Click(sender As Object, e As RoutedEventArgs)
        Try
            QuestionViewModel.SessionVotingRule = SessionVotingRule
            HideLeftMenu()
        Catch ex As Exception
            HandleException(ex, "BtnDone_Click", True)
        End Try
    End Sub

    ''' <summary>
    ''' Shrinks the menu to a thin strip, with star widths 0.05 to 0.95, giving the left column 5%
    ''' of the width. It is skipped while a speaker queue is active, so the queue layout is kept.
    ''' </summary>
    Public Sub HideLeftMenu()
        Try
            If Not _currentPollingMode.Equals(PollingType.SpeakerQueue) Then
                LeftMenuContent.Visibility = Visibility.Hidden
                LeftMenuContentCollapsed.Visibility = Visibility.Visible
                LeftMenuColumn.Width = New GridLength(0.05, GridUnitType.Star)
                RighttContentColumn.Width = New GridLength(0.95, GridUnitType.Star)
                _IsExitViewOpen = False
            End If
        Catch ex As Exception
            HandleException(ex, "MainLayout. HideLeftMenu", True)
        End Try
    End Sub

    ''' <summary>
    ''' Hides both the full menu and the collapsed strip without touching the column widths. This
    ''' leaves the speaker queue view the content area with no menu buttons.
    ''' </summary>
    Private Sub HideLeftMenuForSQOnly()
        Try
            LeftMenuContent.Visibility = Visibility.Hidden
            LeftMenuContentCollapsed.Visibility = Visibility.Collapsed
        Catch ex As Exception
            HandleException(ex, "MainLayout. HideLeftMenuForSQOnly", True)
        End Try
    End Sub

    ''' <summary>
    ''' Each text box is overwritten only when its key is present, so a missing key keeps the
    ''' current text. `tmpValue` is reused, and each `TryGetValue` sets it again. The third-answer
    ''' flags are then also applied to the topics.
    ''' </summary>
    Public Sub SetAnswerOptionsCustomText(ByVal answersOptionSettings As AnswerOptionSettings)
        Try
            If answersOptionSettings Is Nothing OrElse answersOptionSettings.AnswerOptions Is Nothing Then
                Exit Sub
            End If

            Dim tmpValue As String = Nothing

            If tbAnswer1Text IsNot Nothing AndAlso answersOptionSettings.AnswerOptions.TryGetValue(ANSWER_TEXT_1_KEY,
                                                                                                   tmpValue) Then
                tbAnswer1Text.Text = tmpValue
            End If

            If tbAnswer2Text IsNot Nothing AndAlso answersOptionSettings.AnswerOptions.TryGetValue(ANSWER_TEXT_2_KEY,
                                                                                                   tmpValue) Then
                tbAnswer2Text.Text = tmpValue
            End If

            If tbAnswer3Text IsNot Nothing AndAlso answersOptionSettings.AnswerOptions.TryGetValue(ANSWER_TEXT_3_KEY,
                                                                                                   tmpValue) Then
                tbAnswer3Text.Text = tmpValue
            End If

            If Enable3rdOptionCheckBox IsNot Nothing Then
                Enable3rdOptionCheckBox.IsChecked = answersOptionSettings.Enable3rdAnswer
            End If

            If Count3rdAnswerVoteCheckBox IsNot Nothing Then
                Count3rdAnswerVoteCheckBox.IsChecked = answersOptionSettings.Count3rdAnswerVote
            End If
            If Not QuestionViewModel Is Nothing Then
                QuestionViewModel.UpdateTopicsThirdAnswerSettings(answersOptionSettings.Enable3rdAnswer, answersOptionSettings.Count3rdAnswerVote)
            End If
        Catch ex As Exception
            HandleException(ex, "MainLayout.SetAnswerOptionsCustomText", True)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a settings object from the current text boxes and checkboxes. As a side effect, it
    ''' also applies the third-answer flags to every topic, so reading the settings applies them as
    ''' well.
    ''' </summary>
    Public Function GetAnswerOptionSettings() As AnswerOptionSettings
        Dim answerOptions As New AnswerOptionSettings()
        answerOptions.AnswerOptions.Add(ANSWER_TEXT_1_KEY, tbAnswer1Text.Text)
        answerOptions.AnswerOptions.Add(ANSWER_TEXT_2_KEY, tbAnswer2Text.Text)
        answerOptions.AnswerOptions.Add(ANSWER_TEXT_3_KEY, tbAnswer3Text.Text)
        answerOptions.Enable3rdAnswer = Enable3rdOptionCheckBox.IsChecked.Value
        answerOptions.Count3rdAnswerVote = Count3rdAnswerVoteCheckBox.IsChecked.Value
        QuestionViewModel.UpdateTopicsThirdAnswerSettings(Enable3rdOptionCheckBox.IsChecked.Value, Count3rdAnswerVoteCheckBox.IsChecked.Value)

        Return answerOptions
    End Function

    ''' <summary>
    ''' Opens the full menu at star widths 0.2 to 0.8, giving the left column 20% of the width. The
    ''' widths are assigned twice with the same values, so the result does not change.
    ''' `_IsExitViewOpen` becomes True here, and `HideLeftMenu` clears it.
    ''' </summary>
    Public Sub ShowLeftSideMenu()
        Try
            LeftMenuContent.Visibility = Visibility.Visible
            LeftMenuColumn.Width = New GridLength(0.2, GridUnitType.Star)
            RighttContentColumn.Width = New GridLength(0.8, GridUnitType.Star)
            LeftMenuContentCollapsed.Visibility = Visibility.Collapsed
            LeftMenuColumn.Width = New GridLength(0.2, GridUnitType.Star)
            RighttContentColumn.Width = New GridLength(0.8, GridUnitType.Star)
            _IsExitViewOpen = True
        Catch ex As Exception
            HandleException(ex, "MainLayout.ShowLeftSideMenu", True)
        End Try
    End Sub

#End Region


End Class
