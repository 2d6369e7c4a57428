' Acts as the main layout's navigation and event hub: its buttons switch the control's DataContext
' between the question list, participant list and speaker queue view models, and the question view
' model's events are routed either to popups on this layout or re-raised as the layout's own
' events. The question view model is created once, on the first call to OpenQuestionList, which
' subscribes all its handlers and seeds it from the sidebar controls. The current polling mode
' lives in _currentPollingMode; StartAdhocPolling and ActiveAdhocPolling set it and the
' IsCurrentPollingType functions read it. GetMainSidebarSettings stores its snapshot in
' SideBarSettings, and SetHardwarePollingManager reads that field, so the channel change step only
' runs once a snapshot has been taken.
Imports CloudVoteAPIClientLibrary
Imports PollHubProxyForWPF

Imports PollModels
Imports PollServiceLibrary
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports PollDataStore
Imports CSVLibrary
Imports CloudVoteAPIViewModels
Imports ElectionAppControlLibrary.ElectionAppEnums

Partial Public Class MainLayout
    Inherits UserControl
    Implements INotifyPropertyChanged

#Region "ManualMemoryCleanupRequested_Handler"
    ''' <summary>
    ''' Forwards the question view model's cleanup request as this control's own event, so hosts
    ''' subscribe to the layout rather than to the view model; the subscription is made in
    ''' OpenQuestionList.
    ''' </summary>
    Private Sub ManualMemoryCleanupRequested_Handler()
        RaiseEvent ManualMemoryCleanupRequested()
    End Sub
#End Region

#Region "Close/Exit Controls when closing"

    ''' <summary>
    ''' Hides popups only while a topic is being previewed. The CancelEventArgs is never changed, so
    ''' closing is not cancelled here, and an exception is reported through HandleException instead
    ''' of escaping the handler.
    ''' </summary>
    Private Sub controlClosing(sender As Object, e As CancelEventArgs)
        Try
            If IsPreviewingTopic Then
                HidePopups()
            End If

        Catch ex As Exception
            HandleException(ex, "MainLayout.controlClosing", True)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Re-raises ParticipantsListUpdated; handleColorPopUp calls this after clearing the category
    ''' colors so listeners can refresh.
    ''' </summary>
    Public Sub ParticipantsListUpdatedHandler()
        RaiseEvent ParticipantsListUpdated()
    End Sub

    Public Function GetClearResponsesPopupVisibility() As Boolean
        ' Hidden counts as shown here: only Collapsed returns False.
        Return ClearResponsesPopup.Visibility <> Visibility.Collapsed
    End Function

    ''' <summary>
    ''' Chooses between an error toast and the category popup by the participant count in the
    ''' participant list view model.
    ''' </summary>
    Public Sub handleColorPopUp()
        Dim offlineParticipantListCount = _ElectionParticipantListViewModel.ParticipantList.Count
        ' With no participants the grid's category colors are emptied and ParticipantsListUpdated
        ' is raised so views drop colors of categories that no longer exist.
        If offlineParticipantListCount = 0 Then
            ShowToastMessageEvent_Handler("No offline participant found.", "Error", "3000")
            GridParticipant.Category_Color.Clear()
            ParticipantsListUpdatedHandler()
        Else
            ' The popup is marked offline and the view model's categories are refreshed before the
            ' grid's color collection is handed over, and DoOflineTask runs last, after Pcolor is
            ' set.
            ShowPopup(ElectionAppEnums.MainLayoutPopupType.AddEditCategory)
            AddEditCategoryPopup.OfflineFlag = True
            ElectionParticipantListViewModel.UpdateCategories()
            AddEditCategoryPopup.Pcolor = GridParticipant.Category_Color
            AddEditCategoryPopup.DoOflineTask()
        End If

    End Sub


    ''' <summary>
    ''' Closes the topic popup through the popup's own cancel click handler, passing a placeholder
    ''' sender and empty RoutedEventArgs, so it behaves exactly as if the user had clicked cancel.
    ''' </summary>
    Public Sub HideTopicDetails()
        Dim sender = New Object
        Dim args As New RoutedEventArgs
        AddTopicPopup.CancelAddTopicPopup_Click(sender, args)
    End Sub


    ''' <summary>
    ''' Copies the session voting rule's non-voter setting and pass-percentage text onto the
    ''' question view model; OpenQuestionList also subscribes this method to the view model's
    ''' SetSessionRuleSetting event.
    ''' </summary>
    Public Sub SetSessionRuleSetting()
        _QuestionViewModel.IgnoreNonVoters = SessionVotingRule.IgnoreNonVoters
        _QuestionViewModel.VotingRuleUserDefinedValueText = SessionVotingRule.DefinedPassPercentageString
    End Sub


#Region "SetPollingHardwareStatusDetected"
    Public Sub SetPollingHardwareStatusDetected(ByVal Isdetected As Boolean)
        Try
            ' Only stores the flag in _BaseDetected.
            _BaseDetected = Isdetected
        Catch ex As Exception
            HandleException(ex, "MainLayout.controlClosing", True)
        End Try
    End Sub
#End Region

#Region "Show Question List"
    Private Sub BtnQuestionlist_click(sender As Object, e As RoutedEventArgs)
        ' OpenQuestionList may show or hide the left menu depending on _IsExitViewOpen; this click
        ' then hides it in every case and clears the agenda text box focus flag.
        OpenQuestionList()
        HideLeftMenu()
        _QuestionViewModel.IsAgendaTextBoxFocused = False
    End Sub
#End Region

#Region "Show SpeakerQueue List"
    Private Sub BtnSpeakerQueue_Click(sender As Object, e As RoutedEventArgs)
        ' Each click builds a new speaker queue view model, so nothing on the previous instance
        ' carries over to the new screen.
        _SpeakerQueueViewModel = New SpeakerQueueViewModel

        ' On a freshly created instance RemoveHandler finds nothing to remove; the pair only
        ' guarantees at most one subscription of the handler.
        RemoveHandler _SpeakerQueueViewModel.SQMoveBackToListEvent, AddressOf SQMoveBackToListEvent_Handler
        AddHandler _SpeakerQueueViewModel.SQMoveBackToListEvent, AddressOf SQMoveBackToListEvent_Handler

        Me.DataContext = _SpeakerQueueViewModel
    End Sub
#End Region

#Region "Start Adhoc Polling"
    Private Sub BtnAdhocPolling_Click(sender As Object, e As RoutedEventArgs)
        Try
            StartAdhocPolling()
            ' The left menu is hidden only if StartAdhocPolling returned without throwing.
            HideLeftMenu()

        Catch ex As Exception
            HandleException(ex, "BtnAdhocPolling_Click", True)
        End Try
    End Sub
#End Region

#Region "StartAdhocPolling"
    ''' <summary>
    ''' Refuses to start when any question already has polling in progress. Otherwise ad hoc polling
    ''' starts when a participant list exists or the session is online; without either, the pending
    ''' request is recorded and a popup is shown instead.
    ''' </summary>
    Private Sub StartAdhocPolling()

        If Me.QuestionViewModel.QuestionList.Any(Function(x) x.PollingInProgress = True) Then
            ShowErrorMessage("Polling already Opened", "Error", 3500)
        Else
            ' The session name is copied from the question view model before the participant
            ' check, so it is updated even when polling does not start.
            TownVoteSessionName = QuestionViewModel.SessionName

            ' OrElse short-circuits: OnlineSession is only consulted when
            ' IsParticipantListAvailable returns False.
            If IsParticipantListAvailable() = True OrElse OnlineSession Then
                'raise adhoc polling started event
                _currentPollingMode = PollingType.Adhoc
                ' Mode is set to Adhoc and question review is turned off before
                ' AdhocPollingInitiatedEvent is raised, so listeners see the new state.
                QuestionViewModel.SetQuestionsReviewingState(False)
                RaiseEvent AdhocPollingInitiatedEvent(SessionVotingRule)

                HighlightSelectedTab("AdhocPolling")

            Else
                ' Records Adhoc with -1 through SetContinueWithParams before either popup is
                ' shown.
                SetContinueWithParams(PollingType.Adhoc, -1)

                ' Demo mode uses its own popup and writes the warning text into
                ' ParticipantListErrorMessage after the popup is shown.
                If IsDemoMode Then
                    ShowPopup(MainLayoutPopupType.DemoNoParticipantListFound)
                    ParticipantListErrorMessage.Text = "Warning: There is NO participant list. Please add participants before starting adhoc polling."
                Else
                    ShowPopup(MainLayoutPopupType.NoParticipantListFound)
                End If
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Only sets the mode; unlike StartAdhocPolling it checks nothing, raises no event and
    ''' highlights no tab.
    ''' </summary>
    Public Sub ActiveAdhocPolling()
        Try
            _currentPollingMode = PollingType.Adhoc

        Catch ex As Exception
            HandleException(ex, "MainLayout.ActiveAdhocPolling", True)
        End Try
    End Sub


#Region "Handle Participant List Button Clicked Event"
    Private Sub BtnParticipantList_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' The screen flags are switched before OpenParticipantList runs.
            IsAgendaScreen = False
            IsParticipantsScreen = True
            OpenParticipantList()
            HideLeftMenu()

        Catch ex As Exception
            HandleException(ex, "BtnParticipantList_Click", True)
        End Try
    End Sub
#End Region

    Public Sub ShowCategoryPopUpEventHandler()
        ShowPopup(MainLayoutPopupType.AddEditCategory)
    End Sub
#Region "Open Participant List"

    Public Sub OpenParticipantList()
        Try
            ' DataContext is typed Object, so ClearData below is a late-bound call resolved at
            ' runtime on the participant list view model assigned here.
            Me.DataContext = _ElectionParticipantListViewModel
            HighlightSelectedTab("Participant")
            Me.DataContext.ClearData() 'reload the data in case it was modified since last screen load
        Catch ex As Exception
            HandleException(ex, "OpenParticipantList", True)
        End Try
    End Sub

#End Region

#Region "Open Question List"
    Public Sub OpenQuestionList()
        Try


            ' These flags are set on every open, whether or not the view model already exists.
            IsAgendaScreen = True
            IsParticipantsScreen = False

            ' Creation and subscription run only on the first open; later opens reuse the same
            ' view model and its subscriptions, so the values seeded at the end of this block
            ' reflect the sidebar only as it was at first creation.
            If IsNothing(_QuestionViewModel) Then
                _QuestionViewModel = New QuestionViewModel

                ' Every RemoveHandler before its AddHandler keeps each handler subscribed at most
                ' once, even if this block ever runs again for the same instance.
                RemoveHandler _QuestionViewModel.SQInitiatedEvent, AddressOf SQInitiatedEvent_Handler
                AddHandler _QuestionViewModel.SQInitiatedEvent, AddressOf SQInitiatedEvent_Handler

                RemoveHandler _QuestionViewModel.PollInitiatedEvent, AddressOf PollInitiatedEvent_Handler
                AddHandler _QuestionViewModel.PollInitiatedEvent, AddressOf PollInitiatedEvent_Handler

                RemoveHandler _QuestionViewModel.ReviewQuestionEvent, AddressOf ReviewQuestionEvent_Handler
                AddHandler _QuestionViewModel.ReviewQuestionEvent, AddressOf ReviewQuestionEvent_Handler

                RemoveHandler _QuestionViewModel.HidePreviewEvent, AddressOf HidePreviewEvent_Handler
                AddHandler _QuestionViewModel.HidePreviewEvent, AddressOf HidePreviewEvent_Handler

                RemoveHandler _QuestionViewModel.PreviewQuestionSettings, AddressOf PreviewQuestionSettings_Handler
                AddHandler _QuestionViewModel.PreviewQuestionSettings, AddressOf PreviewQuestionSettings_Handler

                RemoveHandler _QuestionViewModel.QuestionDeleteConfirmationEvent, AddressOf QuestionDeleteConfirmationEvent_Handler
                AddHandler _QuestionViewModel.QuestionDeleteConfirmationEvent, AddressOf QuestionDeleteConfirmationEvent_Handler

                RemoveHandler _QuestionViewModel.ClearQuestionsConfirmationEvent, AddressOf ClearQuestionsConfirmationEvent_Handler
                AddHandler _QuestionViewModel.ClearQuestionsConfirmationEvent, AddressOf ClearQuestionsConfirmationEvent_Handler

                'Add the remove handlers for handling events from the question viewmodel

                RemoveHandler _QuestionViewModel.AddQuestionEvent, AddressOf AddQuestionEvent_Handler

                AddHandler _QuestionViewModel.AddQuestionEvent, AddressOf AddQuestionEvent_Handler


                RemoveHandler _QuestionViewModel.EditQuestionEvent, AddressOf EditQuestionEvent_Handler


                AddHandler _QuestionViewModel.EditQuestionEvent, AddressOf EditQuestionEvent_Handler


                RemoveHandler _QuestionViewModel.ShowModeratorsEvent, AddressOf ShowModeratorsEvent_Handler


                AddHandler _QuestionViewModel.ShowModeratorsEvent, AddressOf ShowModeratorsEvent_Handler

                RemoveHandler _QuestionViewModel.OnlineSessionEvent, AddressOf OnlineSessionEvent_Handler

                AddHandler _QuestionViewModel.OnlineSessionEvent, AddressOf OnlineSessionEvent_Handler

                RemoveHandler _QuestionViewModel.ShowOperatorPanel, AddressOf ShowOperatorPanel_Handler

                AddHandler _QuestionViewModel.ShowOperatorPanel, AddressOf ShowOperatorPanel_Handler

                ' The view model's toast messages are all routed to ShowErrorMessage.
                RemoveHandler _QuestionViewModel.ShowToastMessage, AddressOf ShowErrorMessage

                AddHandler _QuestionViewModel.ShowToastMessage, AddressOf ShowErrorMessage

                RemoveHandler _QuestionViewModel.SessionNameChanged, AddressOf SessionNameChanges_Handler

                AddHandler _QuestionViewModel.SessionNameChanged, AddressOf SessionNameChanges_Handler

                RemoveHandler _QuestionViewModel.QuestionsListImported, AddressOf QuestionsListImported_Handler

                AddHandler _QuestionViewModel.QuestionsListImported, AddressOf QuestionsListImported_Handler

                RemoveHandler _QuestionViewModel.QuestionDeleteSelectedConfirmationEvent, AddressOf DeleteSelectedQuestionsConfirmation

                AddHandler _QuestionViewModel.QuestionDeleteSelectedConfirmationEvent, AddressOf DeleteSelectedQuestionsConfirmation

                RemoveHandler _QuestionViewModel.CustomizeEditTopicPopUp, AddressOf CustomizeEditPopUp

                AddHandler _QuestionViewModel.CustomizeEditTopicPopUp, AddressOf CustomizeEditPopUp

                RemoveHandler _QuestionViewModel.SaveAgainForReportsReview, AddressOf SaveAgainQuestionData

                AddHandler _QuestionViewModel.SaveAgainForReportsReview, AddressOf SaveAgainQuestionData

                RemoveHandler _QuestionViewModel.ImportTopicListPopUp, AddressOf ShowImportTopicListPopUp
                AddHandler _QuestionViewModel.ImportTopicListPopUp, AddressOf ShowImportTopicListPopUp

                RemoveHandler _QuestionViewModel.PollStopEventConfirmation, AddressOf PollStopHandler
                AddHandler _QuestionViewModel.PollStopEventConfirmation, AddressOf PollStopHandler

                RemoveHandler _QuestionViewModel.ShowBlockParticipantsPopup, AddressOf ShowBlockParticipantsPopup
                AddHandler _QuestionViewModel.ShowBlockParticipantsPopup, AddressOf ShowBlockParticipantsPopup

                RemoveHandler _QuestionViewModel.UpdateTopicsLocally, AddressOf UpdateQuestionsLocally
                AddHandler _QuestionViewModel.UpdateTopicsLocally, AddressOf UpdateQuestionsLocally

                ' The view model can ask the layout to push the session voting rule back onto it
                ' through this event.
                RemoveHandler _QuestionViewModel.SetSessionRuleSetting, AddressOf SetSessionRuleSetting
                AddHandler _QuestionViewModel.SetSessionRuleSetting, AddressOf SetSessionRuleSetting

                RemoveHandler _QuestionViewModel.EditConfirmation, AddressOf EditConfirmationBox
                AddHandler _QuestionViewModel.EditConfirmation, AddressOf EditConfirmationBox

                RemoveHandler _QuestionViewModel.HidePopUps, AddressOf HidePopups

                AddHandler _QuestionViewModel.HidePopUps, AddressOf HidePopups

                RemoveHandler _QuestionViewModel.StartHybridEvent, AddressOf StartHybridEvent
                AddHandler _QuestionViewModel.StartHybridEvent, AddressOf StartHybridEvent

                RemoveHandler _QuestionViewModel.StopHybridEvent, AddressOf StopHybridEvent
                AddHandler _QuestionViewModel.StopHybridEvent, AddressOf StopHybridEvent

                RemoveHandler _QuestionViewModel.ShowOrientationOptions, AddressOf ShowOrientationOption
                AddHandler _QuestionViewModel.ShowOrientationOptions, AddressOf ShowOrientationOption

                RemoveHandler _QuestionViewModel.StopSession, AddressOf CloseOnlineSession_Handle
                AddHandler _QuestionViewModel.StopSession, AddressOf CloseOnlineSession_Handle

                RemoveHandler _QuestionViewModel.PreVoteInitiated, AddressOf InitiatePreVote_Handler
                AddHandler _QuestionViewModel.PreVoteInitiated, AddressOf InitiatePreVote_Handler

                RemoveHandler _QuestionViewModel.PreviewKeyDownEvent, AddressOf HandleKeyDown
                AddHandler _QuestionViewModel.PreviewKeyDownEvent, AddressOf HandleKeyDown

                RemoveHandler _QuestionViewModel.PreviewAKeyDownEvent, AddressOf HandleAKeyDown
                AddHandler _QuestionViewModel.PreviewAKeyDownEvent, AddressOf HandleAKeyDown

                RemoveHandler _QuestionViewModel.PollStopInProjectorEvent, AddressOf PollStopInProjector_Handler
                AddHandler _QuestionViewModel.PollStopInProjectorEvent, AddressOf PollStopInProjector_Handler

                ' Connects the chain that ManualMemoryCleanupRequested_Handler completes by
                ' re-raising the request from the layout.
                RemoveHandler _QuestionViewModel.ManualMemoryCleanupRequested, AddressOf ManualMemoryCleanupRequested_Handler
                AddHandler _QuestionViewModel.ManualMemoryCleanupRequested, AddressOf ManualMemoryCleanupRequested_Handler

                ' Seeds the new view model from the sidebar: topic actions, auto preview,
                ' anonymity, and the session name held in TownVoteSessionName.
                _QuestionViewModel.TopicActions = TopicActions
                _QuestionViewModel.AutoPreview = AutoPreviewCheckBox.IsChecked
                ' Online sessions are enabled as the inverse of DisableOnlineSession.
                _QuestionViewModel.EnableOnlineSession = Not DisableOnlineSession
                _QuestionViewModel.SessionName = TownVoteSessionName
                _QuestionViewModel.IsAnonymousSession = AnonymityChkBox.IsChecked

            End If

            ' These steps run on every open, so edit button settings, the current object and
            ' button highlighting are refreshed even when the view model is reused.
            Me.DataContext = _QuestionViewModel
            _QuestionViewModel.CheckEditButtonSettings()
            ClearCurrentObject()
            HighlightQuestionListButton()
            ' _IsExitViewOpen decides whether the left menu stays visible or is collapsed with the
            ' collapsed-style highlight.
            If _IsExitViewOpen Then
                ShowLeftSideMenu()
            Else
                HideLeftMenu()
                HighlightQuestionListButtonCollapesed()
            End If
        Catch ex As Exception
            HandleException(ex, "MainLayout.OpenQuestionList", True)
        End Try
    End Sub
#End Region

#Region "ClearQuestionsConfirmationEvent_Handler"
    Private Sub ClearQuestionsConfirmationEvent_Handler()

        ' Only opens the ClearTopics popup; this handler clears nothing itself.
        ShowPopup(MainLayoutPopupType.ClearTopics)

    End Sub
#End Region

#Region "EditQuestionEvent Handler"
    ''' <summary>
    ''' Loads an existing question into the topic popup and opens it. Grouping settings depend on
    ''' the session: online sessions use the question's own grouping field and the online category
    ''' color keys, offline sessions use the fixed field "Category" with no color list. Review is
    ''' disabled once the question has been polled.
    ''' </summary>
    Private Sub EditQuestionEvent_Handler(question As ElectionQuestion, ByVal IsPollingInProgress As Boolean)

        AddTopicPopup.UpdatePreviewButton(IsPollingInProgress, False)
        AddTopicPopup.SetQuestion(question)
        AddTopicPopup.SetNoGridLayout(question.NoGridLayout)
        If OnlineSession Then
            Dim CategoryField As String = Nothing
            ' The stored grouping field is kept only if the participant list still has that
            ' column; for example, with a field of "Ward" and columns "Name" and "District",
            ' CategoryField stays Nothing.
            If ElectionParticipantListViewModel.AllColumns.Contains(question.OnlineParticipantGridGroupingField) Then
                CategoryField = question.OnlineParticipantGridGroupingField
            End If
            AddTopicPopup.SetGroupingSetting(question.EnableOnlineParticipantGrouping, CategoryField, ElectionParticipantListViewModel.OnlineCategoryColors.Keys.ToList)
        Else
            AddTopicPopup.SetGroupingSetting(question.EnableParticipantGrouping, "Category", Nothing)
        End If
        AddTopicPopup.SetRadioBtnVisibilityIfPolled()
        ' A question whose HasPolled is True gets ReviewEnabled False, and one not yet polled gets
        ' True.
        AddTopicPopup.QuestionsViewModel.ReviewEnabled = Not question.HasPolled

        ShowPopup(MainLayoutPopupType.AddTopic)

    End Sub
#End Region


#Region "Show Moderators Handler"
    Private Sub ShowModeratorsEvent_Handler()

        ShowPopup(MainLayoutPopupType.ShowModerators)

    End Sub
#End Region

#Region "Add Question Handler"
    ''' <summary>
    ''' Prepares the topic popup for a new question: the session rule's custom sub-rule flags and
    ''' defined value are copied to the popup's view model, review is enabled, and the preview
    ''' button gets True as its second argument where the edit handler passes False.
    ''' </summary>
    Private Sub AddQuestionEvent_Handler(questionText As String, PollingInProgress As Boolean)

        AddTopicPopup.QuestionsViewModel.IsCustomSubRulePercent = SessionVotingRule.IsCustomSubRulePercent
        AddTopicPopup.QuestionsViewModel.IsCustomSubRuleNumber = SessionVotingRule.IsCustomSubRuleNumber
        AddTopicPopup.QuestionsViewModel.VotingRuleUserDefinedValueText = SessionVotingRule.DefinedPassPercentag

        AddTopicPopup.QuestionsViewModel.ReviewEnabled = True

        AddTopicPopup.UpdatePreviewButton(PollingInProgress, True)
        ' The new question is built with the current online state and the participant list's
        ' category data.
        AddTopicPopup.SetNewQuestion(questionText, OnlineSession, ElectionParticipantListViewModel.CategoryData)

        ShowPopup(MainLayoutPopupType.AddTopic)

    End Sub
#End Region

#Region "Session Name Changed Handlers"
    ''' <summary>
    ''' Confirms with a toast, stores the new name in TownVoteSessionName, re-raises it to the host,
    ''' then clears the agenda text box focus flag.
    ''' </summary>
    Private Sub SessionNameChanges_Handler(sessionName As String)
        ShowToastMessageEvent_Handler("Session name changed", "Success", 2000)
        TownVoteSessionName = sessionName
        RaiseEvent SessionNameChanged(sessionName)
        _QuestionViewModel.IsAgendaTextBoxFocused = False
    End Sub
#End Region

#Region "Question List Handlers"
    Private Sub QuestionsListImported_Handler()
        ShowToastMessageEvent_Handler("Questions list successfully imported", "Success", 2000)
    End Sub
#End Region

#Region "Update Session Name"
    Public Sub UpdateSessionName(sessionName As String)
        ' A Nothing or empty name is ignored, so the current session name is kept.
        If Not String.IsNullOrEmpty(sessionName) Then
            QuestionViewModel.SessionName = sessionName
        End If
    End Sub
#End Region

#Region "QuestionDeleteConfirmationEvent_Handler"
    ''' <summary>
    ''' questionToBeDeleted holds the target until the DeleteTopic popup is resolved; a second
    ''' request before then replaces it.
    ''' </summary>
    Private Sub QuestionDeleteConfirmationEvent_Handler(question As ElectionQuestion)


        'set the question to delete
        questionToBeDeleted = question

        ShowPopup(MainLayoutPopupType.DeleteTopic)

    End Sub
#End Region


#Region "Review Question Handler"

    Private Sub ReviewQuestionEvent_Handler(question As ElectionQuestion)
        Try
            ' Re-raises the view model's review request as this control's ReviewQuestion event.
            RaiseEvent ReviewQuestion(question)
        Catch ex As Exception
            HandleException(ex, "MainLayout.ReviewQuestionEvent_Handler", True)
        End Try
    End Sub
#End Region

#Region "Hide Review Handler"
    Private Sub HidePreviewEvent_Handler()
        Try
            ' Re-raises the request to hide the preview as this control's HidePreview event.
            RaiseEvent HidePreview()
        Catch ex As Exception
            HandleException(ex, "MainLayout.HidePreviewEvent_Handler", True)
        End Try
    End Sub
#End Region

    Private Sub PreviewQuestionSettings_Handler(question As ElectionQuestion)
        Try
            ' Re-raises the preview settings request as this control's PreviewQuestionSettings
            ' event.
            RaiseEvent PreviewQuestionSettings(question)
        Catch ex As Exception
            HandleException(ex, "MainLayout.PreviewQuestionSettings_Handler", True)
        End Try
    End Sub

    ''' <summary>
    ''' Each IsCurrentPollingType function compares _currentPollingMode to one PollingType value;
    ''' the result is False both on a mismatch and when the comparison throws.
    ''' </summary>
    Public Function IsCurrentPollingTypeSpeakerQueue() As Boolean
        Try
            If _currentPollingMode.Equals(PollingType.SpeakerQueue) Then
                Return True
            End If
        Catch ex As Exception
            HandleException(ex, "MainLayout.IsCurrentPollingTypeSpeakerQueue", True)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' True only for Preload.
    ''' </summary>
    Public Function IsCurrentPollingTypePreload() As Boolean
        Try
            If _currentPollingMode.Equals(PollingType.Preload) Then
                Return True
            End If
        Catch ex As Exception
            HandleException(ex, "MainLayout.IsCurrentPollingTypePreload", True)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' True only for None.
    ''' </summary>
    Public Function IsCurrentPollingTypeNone() As Boolean
        Try
            If _currentPollingMode.Equals(PollingType.None) Then
                Return True
            End If
        Catch ex As Exception
            HandleException(ex, "MainLayout.IsCurrentPollingTypeNone", True)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' True only for Adhoc, which StartAdhocPolling and ActiveAdhocPolling set.
    ''' </summary>
    Public Function IsCurrentPollingTypeAdhoc() As Boolean
        Try
            If _currentPollingMode.Equals(PollingType.Adhoc) Then
                Return True
            End If
        Catch ex As Exception
            HandleException(ex, "MainLayout.IsCurrentPollingTypeAdhoc", True)
        End Try
        Return False
    End Function


#Region "SetHardwarePollingManager"
    ''' <summary>
    ''' Before the new manager is stored, the old one gets a ChannelChange and base interference is
    ''' turned off, but only when SideBarSettings has been filled by GetMainSidebarSettings, its
    ''' channel change key is "Session" and a previous manager exists; on the first call no previous
    ''' manager exists, so the step is skipped. The ByRef parameter is only read, never reassigned.
    ''' </summary>
    Public Sub SetHardwarePollingManager(ByRef TargetHardwarePollingManager As HardwarePollingManager.HardwarePollingManager)
        If Not SideBarSettings Is Nothing AndAlso SideBarSettings.ChannelChangeKey = "Session" AndAlso Not MyHardwarePollingManager Is Nothing Then
            MyHardwarePollingManager.ChannelChange()
            SetBaseInterference(False)
        End If

        MyHardwarePollingManager = TargetHardwarePollingManager

    End Sub
#End Region

#Region "GetMainSidebarSettings"
    Public Function GetMainSidebarSettings() As MainSidebarSettings
        ' Called from a background thread, the method runs itself again on the UI thread through
        ' the Dispatcher and returns that result, since the checkboxes can only be read on the UI
        ' thread.
        If Not Me.Dispatcher.CheckAccess Then
            Return Me.Dispatcher.Invoke(Function() GetMainSidebarSettings())
        Else
            ' Builds a fresh snapshot on each call from the current sidebar controls and fields.
            Dim Settings As New MainSidebarSettings
            Settings.SessionVotingRule = SessionVotingRule
            Settings.ConfirmClearResponse = ClearDataConfirmChkBox.IsChecked
            Settings.TopicActions = TopicActions
            Settings.SeperateVotingGrid = SeperateVotingGridCheckBox.IsChecked
            Settings.AutoPreview = AutoPreviewCheckBox.IsChecked
            Settings.StayOnTop = StayOnTopCheckBox.IsChecked
            Settings.ShowOperatorPanelOnPoll = ShowOperatorPanelOnPoll
            Settings.StayOnTopForOperatorPanel = StayOnTopCheckBoxOperatorPanel.IsChecked
            Settings.ShowTips = ResetTutorialsChkBox.IsChecked
            Settings.TipsCount = TipCount
            Settings.SessionAnonymousMode = AnonymityChkBox.IsChecked
            Settings.TopicExportType = ExportType
            Settings.TopicExportOrientationType = OrientationType
            Settings.MotionList = motionNamesList
            Settings.SecondList = secondNamesList
            Settings.MoveItemstoBottom = MovePolledItemstoBottomCheckBox.IsChecked

            'CI
            Settings.ShowSummary = ShowSummaryCheckBox.IsChecked
            Settings.ConfirmVote = ConfirmVoteChkBox.IsChecked
            Settings.MonitorCI = MonitorCIChkBox.IsChecked
            Settings.WebProjectorView = WebProjectorGridCheckBox.IsChecked
            Settings.MonitorThreshold = MonitorThresholdChkBox.IsChecked
            Settings.MonitorConflict = MonitorConflictChkBox.IsChecked
            Settings.AllowVoteChange = AllowVoteChangeChkBox.IsChecked
            Settings.RemoveLeastVoteGetter = RemoveLeastVoteGetterChkBox.IsChecked

            ' SelectedValue becomes the channel change key that SetHardwarePollingManager compares
            ' with "Session".
            Settings.ChannelChangeKey = ChannelChangeCombobox.SelectedValue


            Settings.IsCountdownTimer = IsCountdownTimer
            Settings.CountdownTimer = CountdownTimerModel

            ' The snapshot is kept in SideBarSettings for SetHardwarePollingManager to read.
            SideBarSettings = Settings
            ' Before the question list has been opened there is no view model, so the three values
            ' are not pushed and MonitorInterference is not raised.
            If Not QuestionViewModel Is Nothing Then
                QuestionViewModel.IsConfirmVote = ConfirmVoteChkBox.IsChecked
                QuestionViewModel.MonitorInterference = MonitorCIChkBox.IsChecked
                QuestionViewModel.WebProjector = WebProjectorGridCheckBox.IsChecked
                RaiseEvent MonitorInterference(MonitorCIChkBox.IsChecked)
            End If

            Return Settings
        End If
    End Function

#End Region


End Class
