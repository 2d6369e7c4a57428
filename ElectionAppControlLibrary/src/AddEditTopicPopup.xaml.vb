' Builds a WPF popup for writing a new voting topic or editing existing ones, and reports every
' outcome to its host through events instead of storing topics itself. The host first loads it
' with SetNewQuestion, SetQuestion or ResetPopUpForEditMultiple, then calls ShowControl. Grid
' type, voting rule, answers, multi-vote options and grouping are read back from the controls when
' a save, apply-all, update, preview or vote-now handler runs. EditTopic decides whether a save
' raises SaveEditedQuestion or AddNewQuestion. ResetAfterSave, set only by Enter-key saves of new
' topics, keeps the popup open and blank after the save instead of raising HidePopups.
Imports System.Collections.ObjectModel
Imports System.Windows.Controls.Primitives
Imports CSVLibrary
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class AddEditTopicPopup : Inherits UserControl : Implements INotifyPropertyChanged

    ''' <summary>
    ''' Answers shown in AnswerItemsControl. SetQuestion replaces this instance and rebinds
    ''' ItemsSource, so code that holds the old collection stops seeing edits.
    ''' </summary>
    Private _answers As New ObservableCollection(Of ElectionAnswer)
    ''' <summary>
    ''' True while an existing topic, or a multi-topic selection, is being edited. It is cleared
    ''' after every save, update and cancel. HasUnSavedData ignores the popup while it is True.
    ''' </summary>
    Private EditTopic As Boolean = False
    ''' <summary>
    ''' Set by an Enter-key save of a new topic. When True, the save handlers reload a blank topic
    ''' and keep the popup open rather than hiding it, then clear the flag.
    ''' </summary>
    Private ResetAfterSave As Boolean = False
    ''' <summary>
    ''' Grid settings of the question being edited, or Nothing for a new topic. When set,
    ''' GetGridSettings returns it unchanged instead of a per-type default.
    ''' </summary>
    Private GridSettings As QuestionGridSettings
    Private NoGridLayout As New List(Of String)
    Private _QuestionViewModel As QuestionViewModel
    Public Event HidePopups()
    Public Event ShowToastMessage(message As String, header As String, toastVisibilityTime As Double)
    ''' <summary>
    ''' Raised for both a single edit and an apply-all edit. IsApplytoAll is True only from
    ''' ApplyAll_Click. answer is Nothing and multivoteSettings is a fresh default for participant
    ''' and no-grid topics.
    ''' </summary>
    Public Event SaveEditedQuestion(questionText As String, answer As List(Of ElectionAnswer), multivoteSettings As MultiVoteSettings,
            gridSettings As QuestionGridSettings, groupField As String, gridType As ElectionAppEnums.VotingGridTypeEnum, NoGridLayout As List(Of String),
            IsApplytoAll As Boolean, rule As ElectionAppUserControl.VotingRuleEnum, Passing As Decimal, isCustomSubRulePercent As Boolean, IgnNonVoters As Boolean,
            VoteOverwrite As Boolean)

    ''' <summary>
    ''' Same payload as SaveEditedQuestion, raised instead of it when EditTopic is False.
    ''' </summary>
    Public Event AddNewQuestion(questionText As String, answer As List(Of ElectionAnswer), multivoteSettings As MultiVoteSettings,
            gridSettings As QuestionGridSettings, groupField As String, gridType As ElectionAppEnums.VotingGridTypeEnum, NoGridLayout As List(Of String),
            IsApplytoAll As Boolean, rule As ElectionAppUserControl.VotingRuleEnum, Passing As Decimal, isCustomSubRulePercent As Boolean, IgnNonVoters As Boolean,
            VoteOverwrite As Boolean)

    Public Event CancelEditQuestion()
    Public Event PreviewTopic(questionText As String, answer As List(Of ElectionAnswer), gridSettings As QuestionGridSettings, groupField As String, gridType As ElectionAppEnums.VotingGridTypeEnum, NoGridLayout As List(Of String))
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Event StartQuickVote()
    ''' <summary>
    ''' Raised by UpdateTopicButton_Click in multi-topic edit mode. It carries no question text, so
    ''' each selected topic keeps its own title.
    ''' </summary>
    Public Event UpdateSelectedTopics(answer As List(Of ElectionAnswer), multivoteSettings As MultiVoteSettings,
            gridSettings As QuestionGridSettings, groupField As String, gridType As ElectionAppEnums.VotingGridTypeEnum, NoGridLayout As List(Of String),
            IsApplytoAll As Boolean, rule As ElectionAppUserControl.VotingRuleEnum, Passing As Decimal, isCustomSubRulePercent As Boolean, IgnNonVoters As Boolean,
            VoteOverwrite As Boolean)
    ''' <summary>
    ''' Raised when a topic that has already been polled is saved with a changed title. The save
    ''' then stops without raising any save event.
    ''' </summary>
    Public Event GetSaveConfirmation()
    Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
        Return
    End Sub
    ''' <summary>
    ''' Created by the field initializer before the constructor runs, so the constructor can use it
    ''' as DataContext. Assigning a new view model later raises PropertyChanged but does not
    ''' reassign DataContext.
    ''' </summary>
    Dim _QuestionsViewModel As New QuestionViewModel
    Public Property QuestionsViewModel As QuestionViewModel
        Get
            Return _QuestionsViewModel
        End Get
        Set(ByVal value As QuestionViewModel)
            _QuestionsViewModel = value
            Me.OnPropertyChanged("QuestionsViewModel")
        End Set
    End Property
    ''' <summary>
    ''' Last grid setting recorded per grid type through GridSettingsUpdatedEvent_Handler.
    ''' GetGridSettings reads it back and recreates it if it was set to Nothing.
    ''' </summary>
    Dim _TopicTypeGridSetting As New TopicTypeGridSettings
    Public Property TopicTypeGridSetting As TopicTypeGridSettings
        Get
            Return _TopicTypeGridSetting
        End Get
        Set(ByVal value As TopicTypeGridSettings)
            _TopicTypeGridSetting = value
        End Set
    End Property

    ''' <summary>
    ''' Dependency property whose default is positive infinity, so it imposes no bound until
    ''' something sets it.
    ''' </summary>
    Public Shared ReadOnly MaxHeightDpProperty As DependencyProperty =
    DependencyProperty.Register("MaxHeightDp", GetType(Double),
                                GetType(AddEditTopicPopup),
                                New PropertyMetadata(Double.PositiveInfinity))

    Public Property MaxHeightDp As Double
        Get
            Return GetValue(MaxHeightDpProperty)
        End Get
        Set(value As Double)
            SetValue(MaxHeightDpProperty, value)

        End Set
    End Property

    Public Shared ReadOnly MaxWidthDpProperty As DependencyProperty =
    DependencyProperty.Register("MaxWidthDp", GetType(Double),
                                GetType(AddEditTopicPopup),
                                New PropertyMetadata(Double.PositiveInfinity))

    Public Property MaxWidthDp As Double
        Get
            Return GetValue(MaxWidthDpProperty)
        End Get
        Set(value As Double)
            SetValue(MaxWidthDpProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Question passed to SetQuestion. AddTopicSaveButton_Click reads its HasPolled and Title to
    ''' decide whether to ask for confirmation.
    ''' </summary>
    Public CurrentQuestion As ElectionQuestion = Nothing
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' DataContext is the view model instance that exists at construction, so the XAML bindings
        ' follow that object.
        Me.DataContext = Me.QuestionsViewModel
        ' Add any initialization after the InitializeComponent() call.

        AnswerItemsControl.ItemsSource = _answers
    End Sub
    Dim OrignalQuestionText = ""
    Dim IsVoteNowAvailable = False
    Dim passing = 51.0
    ''' <summary>
    ''' Maps the four rule radio buttons to a VotingRuleEnum in order: session, simple majority,
    ''' two-thirds, custom. With no return type declared, the result is typed Object. When no button
    ''' is checked it falls through to the type's default.
    ''' </summary>
    Private Function getVotingRule()
        If SessionRule.IsChecked Then
            Return ElectionAppUserControl.VotingRuleEnum.SessionRule
        ElseIf SimpleMajority.IsChecked Then
            Return ElectionAppUserControl.VotingRuleEnum.SimpleMajority
        ElseIf two3Majority.IsChecked Then
            Return ElectionAppUserControl.VotingRuleEnum.TwoByThreeMajority
        ElseIf customrule.IsChecked Then
            Return ElectionAppUserControl.VotingRuleEnum.Custom
        End If
    End Function
    ''' <summary>
    ''' Loads an existing question for editing: title, rule buttons and view-model rule fields, grid
    ''' type, answers and multi-vote settings. It sets EditTopic and GridSettings last, so a save
    ''' from this state raises SaveEditedQuestion with the question's own grid settings.
    ''' </summary>
    Public Sub SetQuestion(question As ElectionQuestion)
        CurrentQuestion = question
        PopupTopicText.Text = question.Title
        Dim rule As ElectionAppUserControl.VotingRuleEnum
        ' rule holds the value of the RadioOptions member (Option1 = session rule) that
        ' CurrentVotingRuleOption takes. The rule buttons here are not bound, and getVotingRule
        ' saves whichever is checked, so the stored rule's button is checked as well.
        Select Case question.VotingRule.Rule
            Case ElectionAppUserControl.VotingRuleEnum.SessionRule
                rule = ElectionAppUserControl.VotingRuleEnum.SimpleMajority
                SessionRule.IsChecked = True
            Case ElectionAppUserControl.VotingRuleEnum.SimpleMajority
                rule = ElectionAppUserControl.VotingRuleEnum.TwoByThreeMajority
                SimpleMajority.IsChecked = True
            Case ElectionAppUserControl.VotingRuleEnum.TwoByThreeMajority
                rule = ElectionAppUserControl.VotingRuleEnum.Custom
                two3Majority.IsChecked = True
            Case ElectionAppUserControl.VotingRuleEnum.Custom
                rule = ElectionAppUserControl.VotingRuleEnum.SessionRule
                customrule.IsChecked = True
            Case Else
                rule = ElectionAppUserControl.VotingRuleEnum.SimpleMajority
                SessionRule.IsChecked = True
        End Select

        QuestionsViewModel.CurrentVotingRuleOption = rule
        QuestionsViewModel.IsCustomSubRulePercent = question.VotingRule.IsCustomSubRulePercent
        QuestionsViewModel.IsCustomSubRuleNumber = question.VotingRule.IsCustomSubRuleNumber
        QuestionsViewModel.VotingRuleUserDefinedValueText = question.VotingRule.DefinedPassPercentag
        QuestionsViewModel.IgnoreNonVoters = question.VotingRule.IgnoreNonVoters
        QuestionsViewModel.VoteOverwrite = question.VotingRule.VoteOverwrite
        ' A polled question cannot be voted again from here, so VoteNow is disabled. Every grid
        ' option is still shown, because SetRadioBtnVisibility makes all three visible whichever
        ' one is checked.
        If question.HasPolled Then
            OrignalQuestionText = question.Title
            VoteNow.IsEnabled = False
            If question.IsAnswerGrid Then
                AnswerGridRadioBtn.IsChecked = True
            End If
            SetRadioBtnVisibility()
        Else
            VoteNow.IsEnabled = True
            AnswerGridRadioBtn.Visibility = Visibility.Visible
            NoGridRadioBtn.Visibility = Visibility.Visible
            ParticipantGridRadioBtn.Visibility = Visibility.Visible
        End If

        If question.VotingGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Then

            ' Answers are renumbered 1..n by position. For example, stored ordinals 2, 5, 9 become
            ' 1, 2, 3, so AddAnswerButton_Click and RemoveAnswerButton_Click can rely on ordinal
            ' equal to index plus one.
            _answers = New ObservableCollection(Of ElectionAnswer)(question.Answers)

            For Each eleAnswer In _answers
                eleAnswer.AnswerOrdinal = _answers.IndexOf(eleAnswer) + 1
            Next

            AnswerItemsControl.ItemsSource = _answers
            AnswerGridRadioBtn.IsChecked = True
        ElseIf question.VotingGridType = ElectionAppEnums.VotingGridTypeEnum.NoGrid Then
            _answers.Clear()
            NoGridRadioBtn.IsChecked = True

        Else
            _answers.Clear()
            ParticipantGridRadioBtn.IsChecked = True
        End If

        LoadMultiVoteSettings(question.MultiVoteSettings)
        EditTopic = True
        GridSettings = question.GridSettings
    End Sub
    ''' <summary>
    ''' Defaults for a new topic: participant grid, session rule, vote-now enabled and all grid
    ''' options visible.
    ''' </summary>
    Public Sub SetDefaultRadioBtnVisibility()
        ParticipantGridRadioBtn.IsChecked = True
        SessionRule.IsChecked = True
        VoteNow.IsEnabled = True
        AnswerGridRadioBtn.Visibility = Visibility.Visible
        NoGridRadioBtn.Visibility = Visibility.Visible
        ParticipantGridRadioBtn.Visibility = Visibility.Visible
    End Sub
    ''' <summary>
    ''' Both branches make all three grid options visible, so the result is the same for any checked
    ''' option. If nothing is checked, visibility is left as it was.
    ''' </summary>
    Public Sub SetRadioBtnVisibility()
        If ParticipantGridRadioBtn.IsChecked = True Or NoGridRadioBtn.IsChecked = True Then
            ParticipantGridRadioBtn.Visibility = Visibility.Visible
            NoGridRadioBtn.Visibility = Visibility.Visible
            AnswerGridRadioBtn.Visibility = Visibility.Visible
        End If
        If AnswerGridRadioBtn.IsChecked = True Then
            ParticipantGridRadioBtn.Visibility = Visibility.Visible
            NoGridRadioBtn.Visibility = Visibility.Visible
            AnswerGridRadioBtn.Visibility = Visibility.Visible
        End If
    End Sub
    ''' <summary>
    ''' Hides the grid options that would switch between the answer grid and the participant or
    ''' no-grid kinds. A participant or no-grid topic keeps those two options, and an answer-grid
    ''' topic keeps only its own. The view model then refreshes its edit-button state, if a view
    ''' model is present.
    ''' </summary>
    Public Sub SetRadioBtnVisibilityIfPolled()
        If ParticipantGridRadioBtn.IsChecked = True Or NoGridRadioBtn.IsChecked = True Then
            ParticipantGridRadioBtn.Visibility = Visibility.Visible
            NoGridRadioBtn.Visibility = Visibility.Visible
            AnswerGridRadioBtn.Visibility = Visibility.Collapsed
        End If
        If AnswerGridRadioBtn.IsChecked = True Then
            ParticipantGridRadioBtn.Visibility = Visibility.Collapsed
            NoGridRadioBtn.Visibility = Visibility.Collapsed
            AnswerGridRadioBtn.Visibility = Visibility.Visible
        End If
        QuestionsViewModel?.CheckEditButtonSettings()
    End Sub
    Public Sub SetNoGridLayout(noGridLayout As List(Of String))
        Me.NoGridLayout = noGridLayout
    End Sub
    ''' <summary>
    ''' With no group list (offline), the info control and tooltip explain why grouping is
    ''' unavailable. With a list, it is bound and the requested item is selected. A single group is
    ''' always selected. The default "Category" with no list is then replaced by a one-item
    ''' "Category" list and the info control is hidden again. For example, SetGroupingSetting(False)
    ''' ends with "Category" selected, and an online call with selected Nothing and groups {"A"}
    ''' ends with "A" selected.
    ''' </summary>
    Public Sub SetGroupingSetting(enable As Boolean, Optional selected As String = "Category", Optional groups As List(Of String) = Nothing)
        If groups Is Nothing Then
            EnableGroupingCheckbox.ToolTip = "Enable this by starting an online session"
            InfoControl.Visibility = Visibility.Visible
        Else
            InfoControl.Visibility = Visibility.Hidden
            GroupsCombobox.ItemsSource = groups
            GroupsCombobox.SelectedItem = selected
        End If
        EnableGroupingCheckbox.IsChecked = enable
        If groups?.Count = 1 Then
            GroupsCombobox.SelectedItem = groups.First
        End If

        If selected = "Category" And groups Is Nothing Then
            InfoControl.Visibility = Visibility.Hidden
            groups = New List(Of String)
            groups.Add("Category")
            GroupsCombobox.ItemsSource = groups
            GroupsCombobox.SelectedItem = "Category"
        End If
    End Sub

    ''' <summary>
    ''' Preview and vote-now buttons are hidden while polling is in progress or when adding a topic,
    ''' and shown otherwise.
    ''' </summary>
    Public Sub UpdatePreviewButton(pollingInProgress As Boolean, Optional isAddTopic As Boolean = False)
        If (pollingInProgress OrElse isAddTopic) Then
            AddTopicPreviewButton.Visibility = Visibility.Collapsed
            VoteNow.Visibility = Visibility.Collapsed
        Else
            AddTopicPreviewButton.Visibility = Visibility.Visible
            VoteNow.Visibility = Visibility.Visible
        End If
    End Sub
    ''' <summary>
    ''' Prepares a blank new topic. It clears answers and multi-vote options, sets EditTopic to
    ''' False and clears GridSettings so per-type defaults apply, and sets VoteOverwrite to True.
    ''' Online sessions pass their groups with no preselection, and offline ones fall back to the
    ''' "Category" placeholder.
    ''' </summary>
    Public Sub SetNewQuestion(questionText As String, OnlineSession As Boolean, groups As List(Of String))
        SetDefaultRadioBtnVisibility()
        PopupTopicText.Text = questionText
        _answers.Clear()

        LoadMultiVoteSettings(New MultiVoteSettings())
        EditTopic = False
        GridSettings = Nothing
        VoteNow.IsEnabled = True

        QuestionsViewModel.VoteOverwrite = True
        If OnlineSession = True Then

            SetGroupingSetting(False, Nothing, groups)
        Else
            SetGroupingSetting(False)
        End If
    End Sub

    Public Sub ShowControl()
        Me.Visibility = Visibility.Visible
        ResetControl()
    End Sub

    ''' <summary>
    ''' Restores the editor from the unsaved-data message, clears any pending answer text and the
    ''' "No" cursor set by ContentControl_MouseDown, and puts the caret at the end of the topic
    ''' text.
    ''' </summary>
    Private Sub ResetControl()
        ShowAddTopicPopup()
        AnswerTextBox.Text = String.Empty
        GroupsComboboxContainer.Cursor = Cursors.Arrow
        PopupTopicText.Focus()
        PopupTopicText.CaretIndex = PopupTopicText.Text.Length
    End Sub

    Public Sub HideControl()
        Me.Visibility = Visibility.Collapsed

    End Sub

    ''' <summary>
    ''' Restores the visible preview and vote buttons, notifies the host to hide the popup and
    ''' cancel, and restores the single-topic layout in case ResetPopUpForEditMultiple had switched
    ''' it. EditTopic is cleared last.
    ''' </summary>
    Public Sub CancelAddTopicPopup_Click(sender As Object, e As RoutedEventArgs)
        UpdatePreviewButton(False)
        RaiseEvent HidePopups()
        RaiseEvent CancelEditQuestion()

        ResetControls()
        EditTopic = False
    End Sub

    ''' <summary>
    ''' Main save path, also reached through VoteNow_Click, PreviewTopic_Click,
    ''' YesSaveDataButton_Click and the Enter-key handlers. Validation failures show toasts and
    ''' return before any event is raised.
    ''' </summary>
    Private Sub AddTopicSaveButton_Click(sender As Object, e As RoutedEventArgs)

        If Not IsTopicDataValid() Then
            Return
        End If
        Dim Passing As Decimal
        Dim IsCustomSubRulePercent As Boolean
        Dim IgnNonVoters

        ' Under the session rule, pass value, percent flag and non-voter flag come from the shared
        ' session rule rather than the text box. Otherwise the text box is parsed, so "55.5" gives
        ' 55.5 and unparsable text gives 0. The other flags come from this popup's view model.
        If SessionRule.IsChecked Then
            Passing = Convert.ToDecimal(QuestionViewModel.SessionVotingRule.DefinedPassPercentag)
            IsCustomSubRulePercent = QuestionViewModel.SessionVotingRule.IsCustomSubRulePercent

            IgnNonVoters = QuestionViewModel.SessionVotingRule.IgnoreNonVoters
        Else
            If Not Decimal.TryParse(PassPercentageTextBox.Text, Passing) Then
                Passing = 0
            End If
            IsCustomSubRulePercent = QuestionsViewModel.IsCustomSubRulePercent

            IgnNonVoters = QuestionsViewModel.IgnoreNonVoters
        End If

        If EditTopic Then
            ' Renaming a topic that has already been polled needs the host's confirmation.
            ' SavePolledEditTopic performs the edit save without this check.
            If CurrentQuestion.HasPolled And Not (PopupTopicText.Text = CurrentQuestion.Title) Then
                RaiseEvent GetSaveConfirmation()
                Return
            End If

            ' Only the answer-grid branch sends the answer list and the multi-vote settings from
            ' the controls. The participant and no-grid branches send Nothing and a default
            ' MultiVoteSettings. Every branch sets IsVoteNowAvailable, which VoteNow_Click reads
            ' after calling this handler.
            If ParticipantGridRadioBtn.IsChecked Then
                RaiseEvent SaveEditedQuestion(PopupTopicText.Text, Nothing, New MultiVoteSettings(), GetGridSettings(),
                              GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid, NoGridLayout, False, getVotingRule(), Passing, IsCustomSubRulePercent, IgnNonVoters, QuestionsViewModel.VoteOverwrite)
                IsVoteNowAvailable = True
            ElseIf NoGridRadioBtn.IsChecked Then
                RaiseEvent SaveEditedQuestion(PopupTopicText.Text, Nothing, New MultiVoteSettings(), GetGridSettings(),
                              GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.NoGrid, NoGridLayout, False, getVotingRule(), Passing, IsCustomSubRulePercent, IgnNonVoters, QuestionsViewModel.VoteOverwrite)
                IsVoteNowAvailable = True
            Else
                RaiseEvent SaveEditedQuestion(PopupTopicText.Text, _answers.ToList(), GetMultiVoteSettings(), GetGridSettings(),
                              GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.AnswersGrid, NoGridLayout, False, getVotingRule(), Passing, IsCustomSubRulePercent, IgnNonVoters, QuestionsViewModel.VoteOverwrite)
                IsVoteNowAvailable = True
            End If
        Else
            If ParticipantGridRadioBtn.IsChecked Then
                RaiseEvent AddNewQuestion(PopupTopicText.Text, Nothing, New MultiVoteSettings(), GetGridSettings(),
                              GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid, NoGridLayout, False, getVotingRule(), Passing, IsCustomSubRulePercent, IgnNonVoters, QuestionsViewModel.VoteOverwrite)
                IsVoteNowAvailable = True
            ElseIf NoGridRadioBtn.IsChecked Then
                RaiseEvent AddNewQuestion(PopupTopicText.Text, Nothing, New MultiVoteSettings(), GetGridSettings(),
                              GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.NoGrid, NoGridLayout, False, getVotingRule(), Passing, IsCustomSubRulePercent, IgnNonVoters, QuestionsViewModel.VoteOverwrite)
                IsVoteNowAvailable = True
            Else
                RaiseEvent AddNewQuestion(PopupTopicText.Text, _answers.ToList(), GetMultiVoteSettings(), GetGridSettings(),
                              GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.AnswersGrid, NoGridLayout, False, getVotingRule(), Passing, IsCustomSubRulePercent, IgnNonVoters, QuestionsViewModel.VoteOverwrite)
                IsVoteNowAvailable = True
            End If
        End If
        EditTopic = False

        ' An Enter-key save of a new topic leaves the popup open with a blank topic and reuses the
        ' current group list. Any other save hides the popup.
        If ResetAfterSave = True Then
            SetNewQuestion(String.Empty, True, GroupsCombobox.ItemsSource)
            ResetControl()
            ResetAfterSave = False
        Else
            UpdatePreviewButton(False)
            RaiseEvent HidePopups()

        End If
    End Sub
    ''' <summary>
    ''' Same three edit-save branches as AddTopicSaveButton_Click, but without validation or the
    ''' polled-title check. The rule flags always come from the view model, even under the session
    ''' rule. The pass value falls back to 0 when unparsable.
    ''' </summary>
    Public Sub SavePolledEditTopic()
        Dim Passing As Decimal

        If Not Decimal.TryParse(PassPercentageTextBox.Text, Passing) Then
            Passing = 0
        End If

        If ParticipantGridRadioBtn.IsChecked Then
            RaiseEvent SaveEditedQuestion(PopupTopicText.Text, Nothing, New MultiVoteSettings(), GetGridSettings(),
                              GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid, NoGridLayout, False, getVotingRule(), Passing, QuestionsViewModel.IsCustomSubRulePercent, QuestionsViewModel.IgnoreNonVoters, QuestionsViewModel.VoteOverwrite)
            IsVoteNowAvailable = True
        ElseIf NoGridRadioBtn.IsChecked Then
            RaiseEvent SaveEditedQuestion(PopupTopicText.Text, Nothing, New MultiVoteSettings(), GetGridSettings(),
                              GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.NoGrid, NoGridLayout, False, getVotingRule(), Passing, QuestionsViewModel.IsCustomSubRulePercent, QuestionsViewModel.IgnoreNonVoters, QuestionsViewModel.VoteOverwrite)
            IsVoteNowAvailable = True
        Else
            RaiseEvent SaveEditedQuestion(PopupTopicText.Text, _answers.ToList(), GetMultiVoteSettings(), GetGridSettings(),
                              GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.AnswersGrid, NoGridLayout, False, getVotingRule(), Passing, QuestionsViewModel.IsCustomSubRulePercent, QuestionsViewModel.IgnoreNonVoters, QuestionsViewModel.VoteOverwrite)
            IsVoteNowAvailable = True
        End If
        EditTopic = False

        If ResetAfterSave = True Then
            SetNewQuestion(String.Empty, True, GroupsCombobox.ItemsSource)
            ResetControl()
            ResetAfterSave = False
        Else
            UpdatePreviewButton(False)
            RaiseEvent HidePopups()
        End If
    End Sub

    ''' <summary>
    ''' Every check runs, so one call can show several toasts. The percentage box must be non-empty
    ''' under any rule, but its value is validated only for the custom rule, as a percent or a
    ''' number depending on IsCustomSubRulePercent. An answer-grid topic needs at least one answer.
    ''' </summary>
    Private Function IsTopicDataValid() As Boolean
        Dim valid = True

        If String.IsNullOrEmpty(PopupTopicText.Text) Then
            RaiseEvent ShowToastMessage("Topic text cannot be empty.", "Error", 3500)
            valid = False
        End If
        Dim Passing As Decimal
        If String.IsNullOrEmpty(PassPercentageTextBox.Text) Then
            RaiseEvent ShowToastMessage("Percentage text cannot be empty.", "Error", 3500)
            valid = False
        ElseIf customrule.IsChecked = True Then
            Dim errorMessage As String = String.Empty
            If Not NumericInputHelper.TryValidatePassingValue(PassPercentageTextBox.Text, QuestionsViewModel.IsCustomSubRulePercent, Passing, errorMessage) Then
                RaiseEvent ShowToastMessage(errorMessage, "Error", 3500)
                valid = False
            End If
        End If

        If AnswerGridRadioBtn.IsChecked Then
            If _answers.Count = 0 Then
                RaiseEvent ShowToastMessage("Please enter answer options.", "Error", 3500)
                valid = False
            End If
        End If

        Return valid
    End Function

    ''' <summary>
    ''' Whitespace-only text is ignored, but the box is cleared and refocused either way. A new
    ''' answer's ordinal is the count plus one, so with 2 answers it gets 3.
    ''' </summary>
    Private Sub AddAnswerButton_Click(sender As Object, e As RoutedEventArgs)
        Dim answerTextBoxText As String = AnswerTextBox.Text
        If Not String.IsNullOrWhiteSpace(answerTextBoxText) Then
            Dim answer As New ElectionAnswer() With
                {
                    .AnswerText = answerTextBoxText,
                    .AnswerOrdinal = _answers.Count + 1
                }
            _answers.Add(answer)
        End If
        AnswerTextBox.Text = String.Empty
        AnswerTextBox.Focus()
    End Sub

    ''' <summary>
    ''' The removed button's Tag holds its answer. Every ordinal from the removed index on is
    ''' decremented before removal. For example, removing the second of ordinals 1, 2, 3 leaves 1,
    ''' 2.
    ''' </summary>
    Private Sub RemoveAnswerButton_Click(sender As Object, e As RoutedEventArgs)
        Dim btn = DirectCast(sender, Button)

        Dim answer = DirectCast(btn.Tag, ElectionAnswer)

        Dim removedAnswerOrdinal = _answers.IndexOf(answer)

        For i = removedAnswerOrdinal To _answers.Count - 1
            Dim current = _answers(i)
            current.AnswerOrdinal -= 1
        Next

        _answers.Remove(answer)
    End Sub

    ''' <summary>
    ''' Enter on empty text shows a toast. Otherwise Enter clicks AddAnswerButton, which still
    ''' ignores whitespace-only text.
    ''' </summary>
    Private Sub AnswerTextBox_KeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Enter Then
            If String.IsNullOrEmpty(AnswerTextBox.Text) Then
                RaiseEvent ShowToastMessage("Answer text cannot be empty.", "Error", 3000)
            Else
                AddAnswerButton.RaiseEvent(New RoutedEventArgs(ButtonBase.ClickEvent))
            End If
        End If
    End Sub

    ''' <summary>
    ''' MaxVotes is written through implicit conversion to text. A fixed-votes requirement selects
    ''' item 1 of the response-type combo, and anything else selects item 0.
    ''' </summary>
    Private Sub LoadMultiVoteSettings(multiVoteSettings As MultiVoteSettings)
        EnableMultiVotePopupCheckBox.IsChecked = multiVoteSettings.IsEnabled
        RepeatSelectionPopupCheckBox.IsChecked = multiVoteSettings.AllowRepeatSelection
        MaxResponsesPopupTextBox.Text = multiVoteSettings.MaxVotes
        ResponseTypePopupComboBox.SelectedIndex = If(multiVoteSettings.IsFixedVotesRequired, 1, 0)
    End Sub

    ''' <summary>
    ''' Inverse of LoadMultiVoteSettings. IsChecked.Value requires both check boxes to hold True or
    ''' False, not the indeterminate null state.
    ''' </summary>
    Private Function GetMultiVoteSettings()
        Dim multiVoteSettings As New MultiVoteSettings()

        multiVoteSettings.IsEnabled = EnableMultiVotePopupCheckBox.IsChecked.Value
        multiVoteSettings.AllowRepeatSelection = RepeatSelectionPopupCheckBox.IsChecked.Value
        multiVoteSettings.MaxVotes = MaxResponsesPopupTextBox.Text
        multiVoteSettings.IsFixedVotesRequired = ResponseTypePopupComboBox.SelectedIndex = 1

        Return multiVoteSettings
    End Function
    ' Allow only numeric value input 

    Private Sub TextBox_PreviewTextInput(sender As Object, e As TextCompositionEventArgs)
        ' Marking the input handled drops it before it reaches the text box, so only text
        ' NumericInputHelper accepts can be typed.
        e.Handled = NumericInputHelper.IsNonNumericText(e.Text)
    End Sub

    Private Sub TextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Keeps the box at a positive count. For example, empty text or "0" becomes 1, and "12"
        ' stays 12. Rewriting Text moves the caret, so it is put back at the end.
        Dim numericText = NumericInputHelper.GetNumericLettersFrom(MaxResponsesPopupTextBox.Text)

        If String.IsNullOrEmpty(numericText) OrElse numericText <= 0 Then
            MaxResponsesPopupTextBox.Text = 1
        Else
            MaxResponsesPopupTextBox.Text = numericText
        End If

        MaxResponsesPopupTextBox.CaretIndex = MaxResponsesPopupTextBox.Text.Length
    End Sub

    ''' <summary>
    ''' Cleared by Ctrl+Enter or Shift+Enter in the topic box. The next Enter that reaches
    ''' handlekeys or the control-level handler skips its save once and sets the flag back to True.
    ''' </summary>
    Dim IsSaveTopic = True

    Private Sub PopupTopicText_KeyDown(sender As Object, e As KeyEventArgs)
        ' Ctrl+Enter and Shift+Enter insert a line break instead of saving. Marking the key
        ' handled stops it from being treated as a plain Enter.
        If (Keyboard.Modifiers = ModifierKeys.Control Or Keyboard.Modifiers = ModifierKeys.Shift) And e.Key = Key.Enter Then
            AddLineBreakToBox()
            IsSaveTopic = False
            e.Handled = True
        ElseIf e.Key = Key.Enter And EditTopic = False Then
            handlekeys(e)
        ElseIf e.Key = Key.Enter And EditTopic = True Then
            handlekeys(e)
        End If
    End Sub

    ''' <summary>
    ''' In answer-grid mode, Enter moves on to the answer box instead of saving. Otherwise Enter
    ''' saves, and for a new topic it first sets ResetAfterSave, so the popup stays open for the
    ''' next topic.
    ''' </summary>
    Private Sub handlekeys(e As System.Windows.Input.KeyEventArgs)
        If AnswerGridRadioBtn.IsChecked = True Then
            AnswerTextBox.Focus()
            e.Handled = True
        Else
            e.Handled = True
            If e.Key = Key.Enter AndAlso IsSaveTopic Then
                If EditTopic = False Then
                    ResetAfterSave = True
                End If
                AddTopicSaveButton.RaiseEvent(New RoutedEventArgs(ButtonBase.ClickEvent))
            End If
            IsSaveTopic = True
        End If
    End Sub

    ''' <summary>
    ''' Control-level Enter handling for keys from any child. It stays out of answer-grid mode while
    ''' the topic or answer box has focus, because those boxes already use Enter for moving focus
    ''' and adding answers.
    ''' </summary>
    Private Sub PopupTopicText_KeyDown2(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If AnswerGridRadioBtn.IsChecked And (PopupTopicText.IsFocused Or AnswerTextBox.IsFocused) Then
            Exit Sub
        Else
            If e.Key = Key.Enter AndAlso IsSaveTopic Then
                If EditTopic = False Then
                    ResetAfterSave = True
                End If
                AddTopicSaveButton.RaiseEvent(New RoutedEventArgs(ButtonBase.ClickEvent))
            End If
            IsSaveTopic = True
        End If
    End Sub

    ''' <summary>
    ''' Reports unsaved input only for a new topic whose editor is showing: topic text, pending
    ''' answer text or listed answers. In every other case the function ends without a Return, so it
    ''' yields False.
    ''' </summary>
    Public Function HasUnSavedData() As Boolean
        If Me.Visibility = Visibility.Visible AndAlso AddTopicPopupContainer.Visibility = Visibility.Visible AndAlso EditTopic = False Then
            If Not String.IsNullOrWhiteSpace(PopupTopicText.Text) OrElse
               Not String.IsNullOrWhiteSpace(AnswerTextBox.Text) OrElse
               _answers.Count <> 0 Then
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Swaps the editor for the save-changes message. ShowAddTopicPopup swaps them back.
    ''' </summary>
    Friend Sub ShowUnSavedDataMsg()
        AddTopicPopupContainer.Visibility = Visibility.Collapsed
        AddTopicSaveChangesMsg.Visibility = Visibility.Visible
    End Sub

    Private Sub ShowAddTopicPopup()
        AddTopicPopupContainer.Visibility = Visibility.Visible
        AddTopicSaveChangesMsg.Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Restores the editor before saving, so failed validation leaves the user looking at the
    ''' editor with its toasts.
    ''' </summary>
    Private Sub YesSaveDataButton_Click(sender As Object, e As RoutedEventArgs)

        UpdatePreviewButton(False)
        ShowAddTopicPopup()
        AddTopicSaveButton.RaiseEvent(New RoutedEventArgs(ButtonBase.ClickEvent))

    End Sub

    Private Sub CancelSaveDataMsg_Click(sender As Object, e As RoutedEventArgs)

        UpdatePreviewButton(False)
        ShowAddTopicPopup()
    End Sub

    ''' <summary>
    ''' Runs the full save handler first, then raises PreviewTopic from the current control values.
    ''' The preview is raised even if the save stopped at the polled-title confirmation.
    ''' </summary>
    Private Sub PreviewTopic_Click(sender As Object, e As RoutedEventArgs)
        If (IsTopicDataValid()) Then
            AddTopicSaveButton_Click(sender, e)
            If ParticipantGridRadioBtn.IsChecked Then
                RaiseEvent PreviewTopic(PopupTopicText.Text, Nothing, GetGridSettings(), GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid, NoGridLayout)
            ElseIf NoGridRadioBtn.IsChecked Then
                RaiseEvent PreviewTopic(PopupTopicText.Text, Nothing, GetGridSettings(), GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.NoGrid, NoGridLayout)
            Else
                RaiseEvent PreviewTopic(PopupTopicText.Text, _answers.ToList(), GetGridSettings(), GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.AnswersGrid, NoGridLayout)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records the latest settings for one grid type, which GetGridSettings returns for later
    ''' topics of that type.
    ''' </summary>
    Public Sub GridSettingsUpdatedEvent_Handler(gridType As ElectionAppEnums.VotingGridTypeEnum, setting As QuestionGridSettings)
        TopicTypeGridSetting.UpdateGridSetting(gridType, setting)
    End Sub

    ''' <summary>
    ''' Picks the grid type whose stored setting applies. It is the answer grid when neither
    ''' participant nor no-grid is checked, the participant-groups grid when a grouping field is
    ''' set, and otherwise the participants grid. GetGroupingField is always empty under no-grid, so
    ''' no-grid uses the participants-grid setting. An edited question's own GridSettings takes
    ''' precedence over all of these.
    ''' </summary>
    Public Function GetGridSettings() As QuestionGridSettings

        Dim settingGridType As ElectionAppEnums.VotingGridTypeEnum = ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid

        If Not ParticipantGridRadioBtn.IsChecked AndAlso Not NoGridRadioBtn.IsChecked Then
            settingGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid
        ElseIf Not String.IsNullOrEmpty(GetGroupingField) Then
            settingGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantGroupsGrid
        End If

        If TopicTypeGridSetting Is Nothing Then
            TopicTypeGridSetting = New TopicTypeGridSettings
        End If

        Return If(GridSettings, TopicTypeGridSetting.GetLastGridSetting(settingGridType))
    End Function

    ''' <summary>
    ''' Grouping applies only when its check box is checked and the no-grid option is not. The
    ''' result can be Nothing when no group is selected, and callers treat it as empty.
    ''' </summary>
    Public Function GetGroupingField() As String

        If EnableGroupingCheckbox.IsChecked AndAlso Not NoGridRadioBtn.IsChecked Then
            Return GroupsCombobox.SelectedItem?.ToString()
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Shows a "No" cursor over the grouping area while grouping is disabled. ResetControl sets it
    ''' back to Arrow.
    ''' </summary>
    Private Sub ContentControl_MouseDown(sender As Object, e As Input.MouseEventArgs)
        If Not Me.EnableGroupingCheckbox.IsEnabled Then
            GroupsComboboxContainer.Cursor = Cursors.No
        End If
    End Sub

    ''' <summary>
    ''' Splits the text at the caret. Mid is 1-based, so CaretIndex + 1 starts right after the
    ''' caret. For example, "ABCD" with the caret at 2 becomes "AB", a new line, then "CD", with the
    ''' caret at the end of the whole text (6 with a CR LF line break). A caret at 0 inserts
    ''' nothing.
    ''' </summary>
    Private Sub AddLineBreakToBox()
        Dim LeftText As String = String.Empty
        Dim RightText As String = String.Empty
        If PopupTopicText.CaretIndex = 0 Then
            Exit Sub
        Else
            LeftText = Left(PopupTopicText.Text, PopupTopicText.CaretIndex)
            RightText = Mid(PopupTopicText.Text, PopupTopicText.CaretIndex + 1)
            PopupTopicText.Text = LeftText + Environment.NewLine + RightText
            PopupTopicText.CaretIndex = (LeftText + Environment.NewLine + RightText).Length
        End If
    End Sub

    ''' <summary>
    ''' Like AddTopicSaveButton_Click, but with IsApplytoAll True and no polled-title check. The
    ''' rule flags always come from the view model, and unparsable pass text falls back to 51. The
    ''' popup is hidden only while TopicBar is visible, which ResetPopUpForEditMultiple turns off.
    ''' </summary>
    Private Sub ApplyAll_Click(sender As Object, e As RoutedEventArgs)
        If (IsTopicDataValid()) Then
            Dim Passing As Decimal
            If Not Decimal.TryParse(PassPercentageTextBox.Text, Passing) Then
                Passing = 51.0
            End If
            If EditTopic Then
                If ParticipantGridRadioBtn.IsChecked Then
                    RaiseEvent SaveEditedQuestion(PopupTopicText.Text, Nothing, New MultiVoteSettings(), GetGridSettings(),
                          GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid, NoGridLayout, True, getVotingRule(), Passing, QuestionsViewModel.IsCustomSubRulePercent, QuestionsViewModel.IgnoreNonVoters, QuestionsViewModel.VoteOverwrite)
                ElseIf NoGridRadioBtn.IsChecked Then
                    RaiseEvent SaveEditedQuestion(PopupTopicText.Text, Nothing, New MultiVoteSettings(), GetGridSettings(),
                          GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.NoGrid, NoGridLayout, True, getVotingRule(), Passing, QuestionsViewModel.IsCustomSubRulePercent, QuestionsViewModel.IgnoreNonVoters, QuestionsViewModel.VoteOverwrite)
                Else
                    RaiseEvent SaveEditedQuestion(PopupTopicText.Text, _answers.ToList(), GetMultiVoteSettings(), GetGridSettings(),
                          GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.AnswersGrid, NoGridLayout, True, getVotingRule(), Passing, QuestionsViewModel.IsCustomSubRulePercent, QuestionsViewModel.IgnoreNonVoters, QuestionsViewModel.VoteOverwrite)
                End If
            Else
                If ParticipantGridRadioBtn.IsChecked Then
                    RaiseEvent AddNewQuestion(PopupTopicText.Text, Nothing, New MultiVoteSettings(), GetGridSettings(),
                          GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid, NoGridLayout, True, getVotingRule(), Passing, QuestionsViewModel.IsCustomSubRulePercent, QuestionsViewModel.IgnoreNonVoters, QuestionsViewModel.VoteOverwrite)
                ElseIf NoGridRadioBtn.IsChecked Then
                    RaiseEvent AddNewQuestion(PopupTopicText.Text, Nothing, New MultiVoteSettings(), GetGridSettings(),
                          GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.NoGrid, NoGridLayout, True, getVotingRule(), Passing, QuestionsViewModel.IsCustomSubRulePercent, QuestionsViewModel.IgnoreNonVoters, QuestionsViewModel.VoteOverwrite)
                Else
                    RaiseEvent AddNewQuestion(PopupTopicText.Text, _answers.ToList(), GetMultiVoteSettings(), GetGridSettings(),
                          GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.AnswersGrid, NoGridLayout, True, getVotingRule(), Passing, QuestionsViewModel.IsCustomSubRulePercent, QuestionsViewModel.IgnoreNonVoters, QuestionsViewModel.VoteOverwrite)
                End If
            End If
            EditTopic = False
            If ResetAfterSave = True Then
                SetNewQuestion(String.Empty, True, GroupsCombobox.ItemsSource)
                ResetControl()
                ResetAfterSave = False
            Else
                UpdatePreviewButton(False)
                If TopicBar.Visibility = Visibility.Visible Then
                    RaiseEvent HidePopups()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The flag is True only if this click's save reached one of its raise branches. It is
    ''' cleared before the save, so a value left by an earlier Save or Update cannot start a vote,
    ''' and afterwards so a later click cannot reuse it.
    ''' </summary>
    Private Sub VoteNow_Click(sender As Object, e As RoutedEventArgs)
        IsVoteNowAvailable = False
        AddTopicSaveButton_Click(sender, e)
        If IsVoteNowAvailable Then
            RaiseEvent StartQuickVote()
        End If
        IsVoteNowAvailable = False
    End Sub

    ''' <summary>
    ''' Switches to batch editing. The title bar, vote, save and preview buttons are hidden, and
    ''' Update is the only commit button. EditTopic is set, so HasUnSavedData ignores the popup and
    ''' Enter saves count as edits. ResetControls reverses the layout.
    ''' </summary>
    Public Sub ResetPopUpForEditMultiple()

        TopicBar.Visibility = Visibility.Collapsed
        VoteNow.Visibility = Visibility.Collapsed
        AddTopicSaveButton.Visibility = Visibility.Collapsed
        UpdateTopicButton.Visibility = Visibility.Visible
        AddTopicPreviewButton.Visibility = Visibility.Collapsed

        EditTopic = True
    End Sub

    ''' <summary>
    ''' Restores the single-topic layout. It does not touch EditTopic or the field contents.
    ''' </summary>
    Public Sub ResetControls()
        TopicBar.Visibility = Visibility.Visible
        VoteNow.Visibility = Visibility.Visible
        AddTopicPreviewButton.Visibility = Visibility.Visible

        AnswerGridRadioBtn.Visibility = Visibility.Visible
        ParticipantGridRadioBtn.Visibility = Visibility.Visible
        NoGridRadioBtn.Visibility = Visibility.Visible

        UpdateTopicButton.Visibility = Visibility.Collapsed
        AddTopicSaveButton.Visibility = Visibility.Visible
    End Sub

    ''' <summary>
    ''' Commits a batch edit through UpdateSelectedTopics, with unparsable pass text falling back to
    ''' 51. It then hides the popup and restores the single-topic layout.
    ''' </summary>
    Private Sub UpdateTopicButton_Click(sender As Object, e As RoutedEventArgs)
        If (IsTopicDataValid()) Then
            Dim Passing As Decimal
            If Not Decimal.TryParse(PassPercentageTextBox.Text, Passing) Then
                Passing = 51.0
            End If
            If ParticipantGridRadioBtn.IsChecked Then
                RaiseEvent UpdateSelectedTopics(Nothing, New MultiVoteSettings(), GetGridSettings(),
                          GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid, NoGridLayout, False, getVotingRule(), Passing, QuestionsViewModel.IsCustomSubRulePercent, QuestionsViewModel.IgnoreNonVoters, QuestionsViewModel.VoteOverwrite)
                IsVoteNowAvailable = True
            ElseIf NoGridRadioBtn.IsChecked Then
                RaiseEvent UpdateSelectedTopics(Nothing, New MultiVoteSettings(), GetGridSettings(),
                          GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.NoGrid, NoGridLayout, False, getVotingRule(), Passing, QuestionsViewModel.IsCustomSubRulePercent, QuestionsViewModel.IgnoreNonVoters, QuestionsViewModel.VoteOverwrite)
                IsVoteNowAvailable = False
            Else
                RaiseEvent UpdateSelectedTopics(_answers.ToList(), GetMultiVoteSettings(), GetGridSettings(),
                          GetGroupingField(), ElectionAppEnums.VotingGridTypeEnum.AnswersGrid, NoGridLayout, False, getVotingRule(), Passing, QuestionsViewModel.IsCustomSubRulePercent, QuestionsViewModel.IgnoreNonVoters, QuestionsViewModel.VoteOverwrite)
                IsVoteNowAvailable = False
            End If
            EditTopic = False
            RaiseEvent HidePopups()
            ResetControls()
        End If
    End Sub
End Class
