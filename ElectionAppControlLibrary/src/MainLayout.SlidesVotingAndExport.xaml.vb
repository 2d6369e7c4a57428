' Builds the slide view models sent for online and hybrid voting, and handles the popups around
' topic blocking, resuming or discarding a session, opening and closing polls, deleting and
' editing topics, closing online sessions, and exporting or importing the topic list. Most
' handlers call HidePopups first, then either show the next popup through ShowPopup or act through
' QuestionViewModel, raised events or toasts. Several two-step flows carry state from the
' prompting popup to its confirm button in shared fields: DeletedCategory, preVoteEditMode,
' sessionToClose, ExportType, OrientationType and typeToImport. The slide builders share
' slidesCount, so each call moves the next slide ordinal forward.
Imports System.ComponentModel
Imports System.Reflection.Emit
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports HardwarePollingManager.ViewModels
Imports LoggingLibrary
Imports CloudVoteAPIModels.ElectionModels
Imports ElectionAppModels
Imports ElectionAppControlLibrary.ElectionAppEnums
Imports ElectionAppControlLibrary.ElectionAppUserControl
Imports MelreTor.ViewModels.Template
Imports System.Drawing
Imports System.IO
Imports Xceed.Wpf.Toolkit
Imports Xceed.Wpf.Toolkit.Primitives
Imports System.Net.NetworkInformation
Imports System.Windows.Media

Partial Public Class MainLayout
    Inherits UserControl

    ''' <summary>
    ''' Builds the slide for one question and uses the current question when none is passed. The
    ''' slide ordinal comes from slidesCount after it is raised to at least the number of questions.
    ''' For example, with 5 questions and slidesCount at 2, it becomes 3, then Max(5, 3) gives 5. At
    ''' 7 it becomes 8, and 8 is kept.
    ''' </summary>
    Public Function GetSlideVM(Optional question As ElectionQuestion = Nothing) As SlideViewModel
        question = If(question, QuestionViewModel.QuestionList(_currentQuestionIndex))
        slidesCount += 1
        ' Dispatcher.Invoke runs synchronously on the UI thread, so QuestionList is read there and
        ' slidesCount is settled before the initializers below read it.
        Dispatcher.Invoke(
            Sub()
                slidesCount = Math.Max(QuestionViewModel.QuestionList.Count, slidesCount)
            End Sub)

        Dim onlineQuestionVM As SlideViewModel
        ' In speaker-queue mode every question becomes a single-choice slide with exactly one
        ' response, kept out of reports, offering only the two speak options. The question's own
        ' answers and multi-vote settings are ignored.
        If IsOnlineSpeakerQueue Then
            ' SlideType reads IsMultiVote, which is assigned earlier in the same initializer, so
            ' it is 2 for multi-vote and 1 otherwise. Here it is always 1.
            onlineQuestionVM = New SlideViewModel With {
                .SlideOrdinal = slidesCount, .IsMustVote = True, .AspectRatio = AspectRatio.Ratio_16x9,
                .IsMultiVote = False, .SlideType = If(.IsMultiVote, 2, 1), .AllowRepeatSelection = False,
                .MaxParticipantResponse = 1, .MaxParticipantResponseType = "Fixed", .ExcludeFromReport = True, .Questions = New List(Of MelreTor.ViewModels.Template.QuestionViewModel) From {
                    New MelreTor.ViewModels.Template.QuestionViewModel With {.Text = question.Title, .Rule = question.VotingRule.VotingRuleString,
                                                .DefinedPassPercentage = question.VotingRule.DefinedPassPercentageString,
                                                .IsCustomSubRulePercent = question.VotingRule.IsCustomSubRulePercent,
                                                .IgnoreNonVoters = question.VotingRule.IgnoreNonVoters, .GridType = question.VotingGridType.ToString(),
                                                .GroupField = question.GridGroupingField}
                }}
            Dim answers As New List(Of AnswerViewModel)()
            answers.Add(New AnswerViewModel() With {.AnswerOrdinal = 1, .AnswerText = SPEAK_IN_FAVOR})
            answers.Add(New AnswerViewModel() With {.AnswerOrdinal = 2, .AnswerText = SPEAK_IN_OPPOSE})
            onlineQuestionVM.Questions.First().Answers = answers
            Return onlineQuestionVM
        End If

        ' A regular voting slide copies the question's multi-vote settings. Response type is
        ' "Fixed" when a fixed number of votes is required, else "Variable". The group field here
        ' comes from OnlineParticipantGridGroupingField, while the speaker-queue slide uses
        ' GridGroupingField.
        onlineQuestionVM = New SlideViewModel With {
            .SlideOrdinal = slidesCount, .IsMustVote = True, .ExcludeFromReport = False, .AspectRatio = AspectRatio.Ratio_16x9,
            .IsMultiVote = question.MultiVoteSettings.IsEnabled, .SlideType = If(.IsMultiVote, 2, 1),
            .AllowRepeatSelection = question.MultiVoteSettings.AllowRepeatSelection,
            .MaxParticipantResponse = question.MultiVoteSettings.MaxVotes,
            .MaxParticipantResponseType = If(question.MultiVoteSettings.IsFixedVotesRequired, "Fixed", "Variable"),
            .Questions = New List(Of MelreTor.ViewModels.Template.QuestionViewModel) From {
                New MelreTor.ViewModels.Template.QuestionViewModel With {.Text = question.Title, .Rule = question.VotingRule.VotingRuleString,
                                            .DefinedPassPercentage = question.VotingRule.DefinedPassPercentageString,
                                            .IsCustomSubRulePercent = question.VotingRule.IsCustomSubRulePercent,
                                            .IgnoreNonVoters = question.VotingRule.IgnoreNonVoters, .GridType = question.VotingGridType.ToString(),
                                            .GroupField = question.OnlineParticipantGridGroupingField}
            }
        }

        ' Grid types other than AnswersGrid share the session-wide answer options: two answers,
        ' plus a third when Enable3rdAnswer is set. An AnswersGrid question supplies its own
        ' answers instead.
        If question.VotingGridType <> VotingGridTypeEnum.AnswersGrid Then
            onlineQuestionVM.Questions.First().Answers = New List(Of AnswerViewModel) From {
                New AnswerViewModel With {.AnswerOrdinal = 1, .AnswerText = GetAnswerOptionSettings().AnswerOptions(ANSWER_TEXT_1_KEY)},
                New AnswerViewModel With {.AnswerOrdinal = 2, .AnswerText = GetAnswerOptionSettings().AnswerOptions(ANSWER_TEXT_2_KEY)}}
            If GetAnswerOptionSettings().Enable3rdAnswer Then
                onlineQuestionVM.Questions.First().Answers.Add(New AnswerViewModel With {.AnswerOrdinal = 3, .AnswerText = GetAnswerOptionSettings().AnswerOptions(ANSWER_TEXT_3_KEY)})
            End If
        Else
            Dim answerOpts As New List(Of AnswerViewModel)
            For Each ansr In question.Answers
                ' Ordinals are taken from the list count before each add, so the question's
                ' answers are renumbered 1..n in their stored order. For example, four answers get
                ' 1, 2, 3 and 4.
                answerOpts.Add(New AnswerViewModel With {.AnswerOrdinal = answerOpts.Count + 1, .AnswerText = ansr.AnswerText})
            Next
            onlineQuestionVM.Questions.First().Answers = answerOpts
        End If
        Return onlineQuestionVM
    End Function

    ''' <summary>
    ''' Builds the pre-vote speaker sign-up slide for the question at a given index, with three
    ''' fixed options and only the title copied. It advances slidesCount the same way GetSlideVM
    ''' does. Any exception, such as an index outside QuestionList, is passed to HandleException and
    ''' the method returns Nothing, so callers must allow for that.
    ''' </summary>
    Public Function GetPreVoteSlideViewModel(index As Integer) As SlideViewModel
        Try
            Dim question As ElectionQuestion = QuestionViewModel.QuestionList(index)
            slidesCount += 1
            Dispatcher.Invoke(
                Sub()
                    slidesCount = Math.Max(QuestionViewModel.QuestionList.Count, slidesCount)
                End Sub)
            Dim onlineQuestionVM As New SlideViewModel With {
                .SlideOrdinal = slidesCount, .IsMustVote = True, .AspectRatio = AspectRatio.Ratio_16x9,
                .IsMultiVote = False, .SlideType = If(.IsMultiVote, 2, 1), .AllowRepeatSelection = False,
                .MaxParticipantResponse = 1, .MaxParticipantResponseType = "Fixed", .ExcludeFromReport = True, .Questions = New List(Of MelreTor.ViewModels.Template.QuestionViewModel) From {
                    New MelreTor.ViewModels.Template.QuestionViewModel With {.Text = question.Title}}}
            Dim answers As New List(Of AnswerViewModel)()
            answers.Add(New AnswerViewModel() With {.AnswerOrdinal = 1, .AnswerText = "Speak in Favor"})
            answers.Add(New AnswerViewModel() With {.AnswerOrdinal = 2, .AnswerText = "Speak Against"})
            answers.Add(New AnswerViewModel() With {.AnswerOrdinal = 3, .AnswerText = "Question/Clarification"})
            onlineQuestionVM.Questions.First().Answers = answers
            Return onlineQuestionVM
        Catch ex As Exception
            HandleException(ex, "GetPreVoteSlideViewModel", True)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Adds slides counted elsewhere, so ordinals from the builders above keep advancing past them.
    ''' </summary>
    Public Sub IncrementSlideCount(polledSlidesCount As Integer)
        slidesCount += polledSlidesCount
    End Sub
    ''' <summary>
    ''' Creates a one-slide template named after the session, with UTC timestamps. Its slide has
    ''' type 0, a bundled 16x9 image and one placeholder question with a single answer.
    ''' </summary>
    Public Function CreateTemplateUploadVM() As TemplateUploadViewModel
        Return New TemplateUploadViewModel() With {
            .TemplateName = TownVoteSessionName,
            .CreatedDate = DateTime.UtcNow,
            .LastModifiedDate = DateTime.UtcNow,
            .Slides = New List(Of SlideViewModel) From {
                New SlideViewModel() With {
                    .SlideOrdinal = 1,
                    .SlideType = 0,
                    .MasterSlideKey = "",
                    .ImageType = "JPG",
                    .ImageBase64 = ToBase64(My.Resources.SlideImg16X9),
                    .Questions = New List(Of MelreTor.ViewModels.Template.QuestionViewModel) From {New MelreTor.ViewModels.Template.QuestionViewModel() With {
                            .Text = "Slide 1",
                            .Answers = New List(Of AnswerViewModel) From {New AnswerViewModel() With {
                                    .AnswerText = "Answer 1",
                                    .AnswerOrdinal = 1,
                                    .OrdinalLabelType = 1}}}}}}}
    End Function
    ''' <summary>
    ''' Encodes the bitmap as JPEG in memory, which matches the "JPG" ImageType declared on the
    ''' template slide, and returns the bytes as Base64 text.
    ''' </summary>
    Private Function ToBase64(img As Bitmap) As String
        Dim ms As MemoryStream = New MemoryStream()
        img.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
        Return Convert.ToBase64String(ms.ToArray())
    End Function


    ''' <summary>
    ''' Sets the session flag and also switches off the online parts of the question and participant
    ''' views. QuestionViewModel is checked because it may not exist yet.
    ''' </summary>
    Public Sub DisableOnlineFeatures()
        DisableOnlineSession = True
        If QuestionViewModel IsNot Nothing Then QuestionViewModel.EnableOnlineSession = False
        ElectionParticipantListViewModel.OnlineParticipantsTabEnable = False
    End Sub

    ''' <summary>
    ''' Mirror of DisableOnlineFeatures that turns the same flag and view switches back on.
    ''' </summary>
    Public Sub EnableOnlineFeatures()
        DisableOnlineSession = False
        If QuestionViewModel IsNot Nothing Then QuestionViewModel.EnableOnlineSession = True
        ElectionParticipantListViewModel.OnlineParticipantsTabEnable = True
    End Sub

    ''' <summary>
    ''' Replaces the current question's blocked-category list with the combo box selection. Online
    ''' sessions write OnlineBlockedGroups and also record which category field was chosen.
    ''' Otherwise BlockedGroups is written. An empty selection clears the list and turns blocking
    ''' off.
    ''' </summary>
    Private Sub SaveBlockedCategories_Click(sender As Object, e As RoutedEventArgs)
        Dim groups As IList = CategoriesCombobox.SelectedItems
        Dim blocked As List(Of String)
        Dim question = QuestionViewModel.QuestionList(_currentQuestionIndex)
        question.BlockingEnabled = groups.Count > 0
        If OnlineSession Then
            question.OnlineCategoryField = CStr(OnlineCategoryCombobox.SelectedItem)
            blocked = question.OnlineBlockedGroups
        Else
            blocked = question.BlockedGroups
        End If
        ' The list is cleared and refilled in place, so earlier choices don't linger and the
        ' question keeps the same list instance.
        blocked.Clear()
        For Each grp As String In groups
            blocked.Add(grp)
        Next
        HidePopups()
        RaiseEvent UpdateTopicsLocally()
    End Sub
    ''' <summary>
    ''' Warns when every category is selected, because no participant could then vote. The
    ''' ItemsSource check skips the warning before any categories are loaded.
    ''' </summary>
    Private Sub CategoriesCombobox_ItemSelectionChanged(sender As Object, e As ItemSelectionChangedEventArgs)
        If CategoriesCombobox.ItemsSource IsNot Nothing AndAlso
           CategoriesCombobox.SelectedItems.Count = CategoriesCombobox.Items.Count Then
            ShowToastMessageEvent_Handler("All categories are being blocked from voting. Unblock some to be able to collect votes.", "Notification", 3000)
        End If
    End Sub
    ''' <summary>
    ''' Loads the values of the chosen participant column as blockable categories. An empty or
    ''' unknown field gives an empty list, so values from a previously chosen field are not left
    ''' selectable.
    ''' </summary>
    Private Sub OnlineCategoryCombobox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim category = OnlineCategoryCombobox.SelectedItem
        If Not String.IsNullOrEmpty(CStr(category)) AndAlso ElectionParticipantListViewModel.ColumnValues.ContainsKey(CStr(category)) Then
            CategoriesCombobox.ItemsSource = ElectionParticipantListViewModel.ColumnValues(category.ToString())
        Else
            CategoriesCombobox.ItemsSource = New List(Of String)
        End If
    End Sub

    ''' <summary>
    ''' Declining to resume doesn't discard at once; it asks for confirmation first.
    ''' </summary>
    Private Sub ResumeSessionCancelHandler(sender As Object, e As RoutedEventArgs)
        HidePopups()
        ShowPopup(MainLayoutPopupType.DiscardSessionConfirmationPopUp)
    End Sub
    ''' <summary>
    ''' True tells listeners to resume the saved session.
    ''' </summary>
    Private Sub ResumeSessionHandler(sender As Object, e As RoutedEventArgs)
        HidePopups()
        RaiseEvent ResumeSessionResponseReceived(True)
    End Sub

    ''' <summary>
    ''' Backing out of the discard confirmation shows the popup recorded in CurrentPopupType again.
    ''' </summary>
    Private Sub CancelDiscardHandler(sender As Object, e As RoutedEventArgs)
        HidePopups()
        ShowPopup(CurrentPopupType)
    End Sub

    ''' <summary>
    ''' False tells listeners the saved session is discarded.
    ''' </summary>
    Private Sub ConfirmDiscardHandler(sender As Object, e As RoutedEventArgs)
        HidePopups()
        RaiseEvent ResumeSessionResponseReceived(False)
    End Sub

    Private Sub ClearPopup_Click(sender As Object, e As RoutedEventArgs)
        HidePopups()
        ShowPopup(MainLayoutPopupType.ClearBlockParticipants)
    End Sub

    ''' <summary>
    ''' Clears blocking for both online and in-room participants on the current question, including
    ''' the chosen online category field, then refreshes the topics.
    ''' </summary>
    Private Sub ConfirmClearBlockParticipantsPopup_Click(sender As Object, e As RoutedEventArgs)
        Dim question = QuestionViewModel.QuestionList(_currentQuestionIndex)
        question.BlockingEnabled = False
        question.OnlineCategoryField = Nothing
        question.OnlineBlockedGroups.Clear()
        question.BlockedGroups.Clear()
        HidePopups()
        RaiseEvent UpdateTopicsLocally()
    End Sub

    Private Sub CancelClearBlockParticipantsPopup_Click(sender As Object, e As RoutedEventArgs)
        HidePopups()
    End Sub
    Private Sub GroupNameTextBox_KeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Return Then
            AddParticipantGroup()
        End If
    End Sub
    Private Sub CancelDeleteCategory_Click(sender As Object, e As RoutedEventArgs)
        HidePopups()
    End Sub

    ''' <summary>
    ''' Removes the category's colour entry by the name saved when the confirmation was opened,
    ''' refreshes the category data, then resets the pending name.
    ''' </summary>
    Private Sub ConfirmDeleteCategory_Click(sender As Object, e As RoutedEventArgs)
        ElectionParticipantListViewModel.OnlineCategoryColors.Remove(CStr(DeletedCategory))
        ElectionParticipantListViewModel.UpdateCategoryData()
        DeletedCategory = String.Empty
        HidePopups()
    End Sub

    ''' <summary>
    ''' Untyped, Object-valued holder for the category awaiting delete confirmation. Readers convert
    ''' it with CStr.
    ''' </summary>
    Private Property DeletedCategory
        Get
            Return _DeletedCategory
        End Get
        Set(value)
            _DeletedCategory = value
        End Set
    End Property
    ''' <summary>
    ''' The category is stored before the popup opens so ConfirmDeleteCategory_Click knows which one
    ''' to remove.
    ''' </summary>
    Private Sub DeleteCategoryConfirmationPopUpHandler(category As String)
        DeletedCategory = category
        ShowPopup(MainLayoutPopupType.DeleteCategoryConfirmation)
    End Sub
    Private Sub MainSideBarSettings_Updated(sender As Object, e As RoutedEventArgs)
        RaiseEvent MainSideBarSettingsChanged(GetMainSidebarSettings())
    End Sub

    ''' <summary>
    ''' Cancelling leaves preview mode, clears the typed title and lets listeners reset the voting
    ''' question.
    ''' </summary>
    Private Sub OnCancelOpenPolling(sender As Object, e As RoutedEventArgs)
        VoteTitle.Text = String.Empty
        IsPreviewingTopic = False
        RaiseEvent ResetVotingQuestion()
        HidePopups()
    End Sub

    ''' <summary>
    ''' An ad-hoc vote needs a title. When the title is empty, the method returns before HidePopups,
    ''' so the popup stays open for correction. A title of only spaces passes this check.
    ''' </summary>
    Private Sub OpenVoteAdhocClickHandler(sender As Object, e As RoutedEventArgs)
        Dim title = VoteTitle.Text
        If String.IsNullOrEmpty(title) Then
            ShowToastMessageEvent_Handler("Title can't be empty", "Error", 2000)
            Return
        End If
        HidePopups()

        Dim isAdhoc As Boolean = True
        RaiseEvent OpenVote(isAdhoc, title)
    End Sub
    ''' <summary>
    ''' Opens the vote for the preloaded topic. currentQuestion is set before the event so handlers
    ''' see the selected topic. IsPolling is set only after the event returns.
    ''' </summary>
    Private Sub OpenVotePreloadHandler(sender As Object, e As RoutedEventArgs)
        Dim isAdhoc As Boolean = False
        Dim title As String = String.Empty
        HidePopups()
        QuestionViewModel.currentQuestion = QuestionViewModel.SelectedQstn

        RaiseEvent OpenVote(isAdhoc, title)
        QuestionViewModel.IsPolling = True
    End Sub

    ''' <summary>
    ''' Opens the preloaded vote only while its popup is visible. Unlike OpenVotePreloadHandler, it
    ''' sets neither currentQuestion nor IsPolling.
    ''' </summary>
    Public Sub StartPollEvent()
        If OpenPollingPreloadPopUp.Visibility = Visibility.Visible Then
            Dim isAdhoc As Boolean = False
            Dim title As String = String.Empty
            HidePopups()

            RaiseEvent OpenVote(isAdhoc, title)
        End If
    End Sub

    ''' <summary>
    ''' Returns True for Visible and for Hidden, since only Collapsed counts as closed.
    ''' </summary>
    Public Function GetOpenPollVisibility() As Boolean
        Return OpenPollingPreloadPopUp.Visibility <> Visibility.Collapsed
    End Function

    Private Sub ConfirmResetPollingSession_Click()
        HidePopups()
        RaiseEvent ClearResponses()
    End Sub

    ''' <summary>
    ''' Asks before closing a poll, but only while polling on the agenda screen with no participants
    ''' screen, no open add-topic popup and no focus in the agenda text box. That keeps typing or
    ''' other screens from triggering it.
    ''' </summary>
    Private Sub PollStopHandler()
        If _QuestionViewModel.IsPolling AndAlso IsAgendaScreen AndAlso Not IsParticipantsScreen AndAlso Not AddTopicPopup.Visibility = Visibility.Visible AndAlso Not _QuestionViewModel.IsAgendaTextBoxFocused Then
            HidePopups()
            ShowPopup(MainLayoutPopupType.ClosePollConfirmation)
        End If
    End Sub

    Private Sub OnCancelClosePolling(sender As Object, e As RoutedEventArgs)
        HidePopups()
    End Sub

    ''' <summary>
    ''' Same guard as PollStopHandler, but it closes straight away without showing the confirmation
    ''' popup.
    ''' </summary>
    Private Sub PollStopInProjector_Handler()
        If _QuestionViewModel.IsPolling AndAlso IsAgendaScreen AndAlso Not IsParticipantsScreen AndAlso Not AddTopicPopup.Visibility = Visibility.Visible AndAlso Not _QuestionViewModel.IsAgendaTextBoxFocused Then
            CloseVoteClickHandler(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' While a speaker-queue voting grid runs, this stops the grid, returns the speaker queue to
    ''' its list and clears the flag. Otherwise StopPoll runs only if the close confirmation popup
    ''' is visible. When it isn't, the call just hides popups.
    ''' </summary>
    Private Sub CloseVoteClickHandler(sender As Object, e As RoutedEventArgs)
        If IsSpeakerqueueVotingGridInProgress Then
            HidePopups()
            _QuestionViewModel.StopVotingGridSpeakerQueue()
            _SpeakerQueueViewModel.CallBackToList()
            IsSpeakerqueueVotingGridInProgress = False
        Else
            If CloseVoteConfirmation.Visibility = Visibility.Visible Then
                _QuestionViewModel.StopPoll()
            End If
            HidePopups()
        End If
    End Sub

    Private Sub StartQuickVote_Handler()
        _QuestionViewModel.StartQuickPoll()
    End Sub

    Private Sub BtnReConnect_Click(sender As Object, e As RoutedEventArgs)
        RaiseEvent ReConnnectBases()
    End Sub
    ''' <summary>
    ''' Pushes base connection colour and count into the question view, skipping the update when it
    ''' doesn't exist yet. Errors are handed to HandleException.
    ''' </summary>
    Public Sub SetBaseIndicator(color As String, baseCount As Integer)
        Try
            If _QuestionViewModel IsNot Nothing Then
                _QuestionViewModel.BaseIndicatorColor = color
                _QuestionViewModel.ConnectedBasesCount = baseCount
            End If
        Catch ex As Exception
            HandleException(ex, "SetBaseIndicator", False)
        End Try
    End Sub
    ''' <summary>
    ''' The interference flag is only updated while interference monitoring is on. Otherwise the
    ''' reading is ignored.
    ''' </summary>
    Public Sub SetBaseInterference(Indicator As Boolean)
        If _QuestionViewModel.MonitorInterference Then
            _QuestionViewModel.IsInterferenceDetected = Indicator
        End If
    End Sub
    ''' <summary>
    ''' The count doubles as a status. 0 does nothing, -1 means a selected topic already has votes
    ''' and only shows a toast, 1 uses singular wording, and any other value is placed in the text.
    ''' For example, 3 gives "delete 3 selected Topics?". Outside the agenda screen nothing happens.
    ''' </summary>
    Private Sub DeleteSelectedQuestionsConfirmation(QuestionCount As Integer)
        If QuestionCount = 0 OrElse Not IsAgendaScreen Then Return
        Select Case QuestionCount
            Case 1
                DeleteTopicsText.Text = "Are you sure you want to delete selected Topic?"
            Case -1
                ShowToastMessageEvent_Handler("You cannot delete an Item/Motion that has votes recorded in it.", "Delete Item/Motion", 3000)
                Return
            Case Else
                DeleteTopicsText.Text = $"Are you sure you want to delete {QuestionCount} selected Topics?"
        End Select
        ShowPopup(MainLayoutPopupType.DeleteMultipleTopics)
    End Sub
    Private Sub ConfirmDeleteSelectedTopic_Click(sender As Object, e As RoutedEventArgs)
        _QuestionViewModel.DeleteAllSelectedTopics()
        HidePopups()
    End Sub
    Private Sub CustomizeEditPopUp()
        AddTopicPopup.ResetPopUpForEditMultiple()
    End Sub
    ''' <summary>
    ''' The add-topic popup is collapsed before the edit confirmation opens so the two don't
    ''' overlap.
    ''' </summary>
    Private Sub EditConfirmationBox(message As String)
        AddTopicPopup.Visibility = Visibility.Collapsed
        EditTopicsText.Text = message
        ShowPopup(MainLayoutPopupType.EditMultipleTopics)
    End Sub

    Private Sub ConfirmEditSelectedTopic_Click(sender As Object, e As RoutedEventArgs)
        HidePopups()
        _QuestionViewModel.MakeEditMultipleTopicsVisible()
    End Sub
    ''' <summary>
    ''' Forwards the chosen settings to every selected topic through ApplySettingsToAllSelected,
    ''' then leaves preview mode.
    ''' </summary>
    Private Sub UpdateSelectedTopics_Handler(answer As List(Of ElectionAnswer), multivoteSettings As MultiVoteSettings, gridSettings As QuestionGridSettings, groupField As String, gridType As VotingGridTypeEnum, NoGridLayout As List(Of String), IsApplytoAll As Boolean, rule As VotingRuleEnum, Passing As Decimal, isCustomSubRulePercent As Boolean, IgnNonVoters As Boolean, Optional vtOverwrite As Boolean = False)
        QuestionViewModel.ApplySettingsToAllSelected(answer, multivoteSettings, gridSettings, groupField, gridType, NoGridLayout, rule, Passing, isCustomSubRulePercent, IgnNonVoters, vtOverwrite, False)
        IsPreviewingTopic = False
    End Sub
    ''' <summary>
    ''' Saving a topic that was already polled first asks for the editor's name and initials.
    ''' </summary>
    Private Sub SavePolledTopic()
        HidePopups()
        ShowPopup(MainLayoutPopupType.ConfirrmPolledTopicEdit)
    End Sub
    ''' <summary>
    ''' Cancelling returns to the add-topic popup in preview mode.
    ''' </summary>
    Private Sub CancelEditQuestionPopup_Click(sender As Object, e As RoutedEventArgs)
        HidePopups()
        IsPreviewingTopic = True
        AddTopicPopup.Visibility = Visibility.Visible
    End Sub
    Private Sub SaveAgainQuestionData(question As ElectionQuestion)
        RaiseEvent SaveAgainQuestionDataForReports(question)
    End Sub
    ''' <summary>
    ''' Both name and initials are required. Without them, normal mode shows an error, reopens the
    ''' add-topic popup and clears the fields. Pre-vote mode only shows an error, keeps the flag set
    ''' and leaves the prompt open.
    ''' </summary>
    Private Sub ConfirmPolledTopicUpdate_handler()
        If EditorNameText.Text = "" Or InitialsText.Text = "" Then
            If Not preVoteEditMode Then
                ShowToastMessageEvent_Handler("Cannot save Polled Topic without Information", "Failed Saving Topic", 3000)
                HidePopups()
                ShowPopup(MainLayoutPopupType.AddTopic)
                EditorNameText.Text = ""
                InitialsText.Text = ""
            Else
                ShowToastMessageEvent_Handler("Cannot Open Polled Topic without Information", "Failed opening Pre Vote Screen", 3000)
            End If
            Return
        End If
        HidePopups()
        ' In pre-vote mode, the flag is cleared and the event is raised with initials first and
        ' name second. Otherwise the editor is recorded on the current question before the polled
        ' topic is saved.
        If preVoteEditMode Then
            preVoteEditMode = False
            RaiseEvent OpenPreVoteEditModeEvent(InitialsText.Text, EditorNameText.Text)
        Else
            _QuestionViewModel.setCurrentQuestionProperties(EditorNameText.Text, InitialsText.Text)
            AddTopicPopup.SavePolledEditTopic()
        End If
        ' Fields are cleared so the next prompt starts empty.
        EditorNameText.Text = ""
        InitialsText.Text = ""
    End Sub
    ''' <summary>
    ''' Reuses the polled-topic prompt for pre-vote editing. The flag is set first so the confirm
    ''' and cancel handlers take the pre-vote path.
    ''' </summary>
    Public Sub AskForInitials()
        preVoteEditMode = True
        HidePopups()
        ShowPopup(MainLayoutPopupType.ConfirrmPolledTopicEdit)
    End Sub
    ''' <summary>
    ''' Cancelling in pre-vote mode only clears the flag. In normal mode it returns to the add-topic
    ''' popup.
    ''' </summary>
    Private Sub EditPoll_Cancel(sender As Object, e As RoutedEventArgs)
        HidePopups()
        If preVoteEditMode Then
            preVoteEditMode = False
        Else
            ShowPopup(MainLayoutPopupType.AddTopic)
        End If
    End Sub
    ''' <summary>
    ''' "online" selects the online-session popup, and any other value selects the hybrid one. The
    ''' type is saved for CloseOnlineSessionBtn.
    ''' </summary>
    Private Sub CloseOnlineSession_Handle(type As String)
        sessionToClose = type
        If type = "online" Then
            ShowPopup(MainLayoutPopupType.CloseOnlineSession)
        Else
            ShowPopup(MainLayoutPopupType.CloseHybridSession)
        End If
    End Sub
    Private Sub CancelCloseBtn()
        HidePopups()
    End Sub
    ''' <summary>
    ''' Stops the kind of session saved by CloseOnlineSession_Handle, then marks the online session
    ''' as closed.
    ''' </summary>
    Private Sub CloseOnlineSessionBtn(sender As Object, e As RoutedEventArgs)
        HidePopups()
        If sessionToClose = "online" Then QuestionViewModel.StopOnlineSession() Else QuestionViewModel.StopHybridSession()
        OnlineSession = False
    End Sub

    ''' <summary>
    ''' "Json" exports the topic list as JSON. Any other value prints it in the chosen orientation.
    ''' Settings are then raised through MainSideBarSettingsChanged.
    ''' </summary>
    Private Sub ExportTopicsHandler(sender As Object, e As RoutedEventArgs)
        If ExportType = "Json" Then
            'Export a Json
            QuestionViewModel.ExportTopicListToJson()
        Else
            'open report with selected orientation
            QuestionViewModel.PrintTopicList(OrientationType)
        End If
        HidePopups()
        SaveExportSettings()
    End Sub
    Private Sub SaveExportSettings()
        RaiseEvent MainSideBarSettingsChanged(GetMainSidebarSettings())
    End Sub
    ''' <summary>
    ''' The clicked button's Tag becomes the export type. The buttons are re-highlighted, and the
    ''' orientation choice is shown only for printing.
    ''' </summary>
    Private Sub TopicExportClickHandler(sender As Object, e As RoutedEventArgs)
        Dim exportTo As Button = sender
        ExportType = exportTo.Tag
        If ExportType = "Json" Then
            jsonTypebtn.Background = selectedColor
            printTypebtn.Background = notSelectedColor
            OrientationPanel.Visibility = Visibility.Collapsed
        Else : jsonTypebtn.Background = notSelectedColor : printTypebtn.Background = selectedColor : OrientationPanel.Visibility = Visibility.Visible
        End If
    End Sub
    ''' <summary>
    ''' The clicked button's Tag becomes the print orientation, and the matching button is
    ''' highlighted.
    ''' </summary>
    Private Sub ExportTopicOrientationHandler(sender As Object, e As RoutedEventArgs)
        Dim orientation As Button = sender
        OrientationType = orientation.Tag
        If OrientationType = "portrait" Then
            portraitBtn.Background = selectedColor
            landscapeBtn.Background = notSelectedColor
        Else : portraitBtn.Background = notSelectedColor : landscapeBtn.Background = selectedColor
        End If
    End Sub
    Private Sub ShowImportTopicListPopUp()
        ShowPopup(MainLayoutPopupType.ShowImportOptions)
    End Sub
    ''' <summary>
    ''' "Json" imports from a JSON file. Any other value imports an Excel sheet.
    ''' </summary>
    Private Sub ImportTopicsHandler(sender As Object, e As RoutedEventArgs)
        HidePopups()
        If typeToImport = "Json" Then
            'importing a JSON file
            QuestionViewModel.ImportJsonTopicsListHandler()
        Else
            'importing an excel sheet
            QuestionViewModel.ImportExcelTopicsListHandler()
        End If
    End Sub
End Class
