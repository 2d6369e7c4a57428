' Holds the state and commands behind a voting session's question list: session name, connection
' indicator, voting-rule defaults, polling flags and one observable collection of questions. That
' collection drives derived state: every structural change re-checks whether clearing is allowed
' and re-announces CanManualMemoryCleanup, so the constructor must attach that handler. Each
' command is a RelayCommand built in a field initializer that forwards to a handler. Import,
' export and print go through one shared TopicListImportExportManager. Many steps only raise
' events such as popups, confirmations or toasts, and the UI listening to them does the rest.
Imports ElectionAppEnums
Imports System.ComponentModel
Imports System.IO
Imports Newtonsoft.Json
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports CloudVotePathsLocator


Partial Public Class QuestionViewModel
    Implements INotifyPropertyChanged
    Implements IRequestFocus

    Private _IsConfirmVote As Boolean = False
    Private _IsReVoting As Boolean = False
    Private _IsReVotingEnabled As Boolean = False
    Private _CurrentVotingRuleOption As RadioOptions = RadioOptions.Option1
    ''' <summary>
    ''' The session name and its edited copy below start with the same default text.
    ''' </summary>
    Private _SessionName As String = "TownVOTE Polling Session "
    ''' <summary>
    ''' The colour and the text below start as a matching pair for the disconnected state.
    ''' </summary>
    Private _BaseIndicatorColor As String = "red"
    Private _MonitorInterference As Boolean = False
    Private _IsInterferenceDetected As Boolean = False
    Private _BaseIndicatorText As String = "Disconnected"
    Private _EditedSessionName As String = "TownVOTE Polling Session "
    Private _HybridSession As Boolean = False
    Private _SessionRuleRadio As Boolean = True
    Private _EnableCustomRule As Boolean = False
    Private _ReviewEnabled As Boolean = True
    Private _IsCustomSubRulePercent As Boolean = True
    Private _IsCustomSubRuleNumber As Boolean = False
    Private _ShowExceptionMessage As Boolean = False
    Private _OperationInProgress As Operation = Operation.Add
    Private _ShowQuestionEditButton As Boolean = False
    Private _IsAgendaTextBoxFocused As Boolean = False
    Private _ShowVotingRuleSection As Boolean = False
    ''' <summary>
    ''' Held as text for binding. It starts at 51, while the percent sub-rule flag starts True and
    ''' the number flag starts False.
    ''' </summary>
    Private _VotingRuleUserDefinedValueText As String = "51"
    Private _IgnoreNonVoters As Boolean = True
    Private _VoteOverwrite As Boolean = True
    Private _IsPolling As Boolean = False
    ''' <summary>
    ''' The only question store. Its CollectionChanged handler is bound to this instance, so if the
    ''' field ever gets a new collection, SetQuestionsCollectionChangeHandler must be called again.
    ''' </summary>
    Private _questionList As New ObjectModel.ObservableCollection(Of ElectionQuestion)()
    Private _SelectionMode As String = "Extended"
    Private _MultiVoteResponseTypeOption As RadioOptions = RadioOptions.Option1
    Private _ImportExceptionMessage As String = String.Empty
    ''' <summary>
    ''' One manager instance serves JSON import, Excel import, export and printing.
    ''' </summary>
    Private _TopicListImportExportManager As New TopicListImportExportManager()
    Private _IsClearQuestionsEnabled As Boolean = False
    Private _IsEditingSessionName As Boolean = False
    Private _IsValidSessionName As Boolean = True
    Private _TopicActions As New TopicActionsViewModel()
    Private _SessionStatus As ElectionAppControlLibrary.SessionStatus = ElectionAppControlLibrary.SessionStatus.Closed
    Private _SessionType As SessionTypeEnum = SessionTypeEnum.Offline
    ''' <summary>
    ''' Kept separately from _SessionType, so the type a poll ran under can differ from the current
    ''' session type.
    ''' </summary>
    Private _PolledSessionType As SessionTypeEnum = SessionTypeEnum.Offline
    Private _JoinAccessKey As String = String.Empty
    Private _IsIndicatorOn As Boolean = False

    ''' <summary>
    ''' The setter raises PropertyChanged on every assignment, even when the value is unchanged.
    ''' </summary>
    Public Property JoinAccessKey As String
        Get
            Return _JoinAccessKey
        End Get
        Set(value As String)
            _JoinAccessKey = value
            NotifyPropertyChanged(NameOf(JoinAccessKey))
        End Set
    End Property

    Public Property IsIndicatorOn As Boolean
        Get
            ' Returns whether the stored flag equals Not (OnlineSession And Not HybridSession).
            ' With OnlineSession True and HybridSession False the right side is False, so a stored
            ' True reads back as False. In every other combination the stored value is returned as
            ' is.
            Return _IsIndicatorOn = Not (OnlineSession And Not HybridSession)
        End Get
        Set(value As Boolean)
            _IsIndicatorOn = value
            NotifyPropertyChanged(NameOf(IsIndicatorOn))
        End Set
    End Property

    Public Property WebProjector As Boolean
        Get
            Return _WebProjector
        End Get
        Set(value As Boolean)
            _WebProjector = value
            NotifyPropertyChanged(NameOf(WebProjector))
        End Set
    End Property

    ''' <summary>
    ''' True only when neither OnlineSession nor HybridSession is set. It has no setter and raises
    ''' no change notification of its own.
    ''' </summary>
    Public ReadOnly Property OfflineSession As Boolean
        Get
            If Not (OnlineSession Or HybridSession) Then
                Return True
            End If
            Return False
        End Get
    End Property

#Region "Constructor"
    ''' <summary>
    ''' Field initializers, including the question collection and every command, run before this
    ''' body. That is why the collection exists when the change handler is attached as the last
    ''' step.
    ''' </summary>
    Public Sub New()
        VoteNowQuestion = Nothing
        EditMultipleQuestion = New ElectionQuestion()
        ShowQuestionAddButton = True
        CheckEditButtonSettings()
        SetQuestionsCollectionChangeHandler()
    End Sub
#End Region

    ''' <summary>
    ''' Removing before adding keeps exactly one subscription. Removing a handler that is not
    ''' attached does nothing, so repeated calls never make the handler run twice per change.
    ''' </summary>
    Public Sub SetQuestionsCollectionChangeHandler()
        RemoveHandler _questionList.CollectionChanged, AddressOf QuestionsCollectionChanged_Handler
        AddHandler _questionList.CollectionChanged, AddressOf QuestionsCollectionChanged_Handler
    End Sub

    ''' <summary>
    ''' Runs on every add, remove, replace or move in the list, not on property changes inside a
    ''' question. It refreshes the clear-enabled flag and tells bindings to re-read
    ''' CanManualMemoryCleanup.
    ''' </summary>
    Private Sub QuestionsCollectionChanged_Handler(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        UpdateIsClearQuestionsEnabled()
        NotifyPropertyChanged(NameOf(CanManualMemoryCleanup))

    End Sub

    Private Sub UpdateIsClearQuestionsEnabled()
        ' Clearing is enabled while at least one question has not been polled. An empty list, or
        ' one where every question has HasPolled set, gives False.
        IsClearQuestionsEnabled = _questionList.Any(Function(question) Not question.HasPolled)
        ResetQuestionCount()

    End Sub


    ''' <summary>
    ''' CallerMemberName fills in the caller's name when no name is passed. Every call here passes a
    ''' NameOf value explicitly.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<System.Runtime.CompilerServices.CallerMemberName>
Optional ByVal PropertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Public Sub AddQuestion(question As ElectionQuestion)
        Try
            ' Adding raises CollectionChanged, so the clear flag and question count update right
            ' away.
            _questionList.Add(question)
        Catch ex As Exception
            HandleException(ex, "OpenParticipantList")
        End Try
    End Sub

    Public Sub RemoveQuestion(questionIndex As Integer)
        Try
            ' An index outside the list throws ArgumentOutOfRangeException, which is caught and
            ' shown in a message box.
            _questionList.RemoveAt(questionIndex)
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    Public Sub EditQuestion(questionIndex As Integer, question As ElectionQuestion)
    End Sub

    Public Sub AddVotingRule(questionIndex As Integer, rule As VotingRule)
        Try
            ' Replaces any rule already on the question. This is a property change on an item, not
            ' a collection change, so the collection handler does not run.
            _questionList(questionIndex).VotingRule = rule
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Selection stays with the positions, not with the items. If index 0 is selected and index 1
    ''' is not, SwapQuestion(0, 1) moves the former second item to 0 and marks it selected, and the
    ''' item moved to 1 becomes unselected.
    ''' </summary>
    Public Sub SwapQuestion(swapedWithIndex As Integer, swapedToIndex As Integer)
        Try

            ' Both entries are read before anything moves, so an invalid index throws before the
            ' list is altered. If the first entry is Nothing, the second is never read.
            If Not IsNothing(_questionList(swapedWithIndex)) AndAlso Not IsNothing(_questionList(swapedToIndex)) Then
                Dim withItemSelected As Boolean = _questionList(swapedWithIndex).IsSelected
                Dim toItemSelected As Boolean = _questionList(swapedToIndex).IsSelected
                Dim temp As ElectionQuestion = _questionList(swapedWithIndex)
                ' Each indexer assignment raises a Replace change, so the collection handler runs
                ' twice per swap.
                _questionList(swapedWithIndex) = _questionList(swapedToIndex)
                _questionList(swapedToIndex) = temp
                _questionList(swapedWithIndex).IsSelected = toItemSelected
                _questionList(swapedToIndex).IsSelected = withItemSelected

            End If
            ' Runs even when the swap was skipped because an entry was Nothing.
            UpdateQuestionIndex()
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    Public Sub SpeakerQueueForSingleQuestionInitiated(questionIndex As Integer)
        Try
            ' Forwards the index as given and does no range check.
            RaiseEvent PreVoteInitiated(questionIndex)
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds one message from the context line followed by each message down the InnerException
    ''' chain, one per line. For context "X" and exception "A" wrapping "B", the text is "X", "A",
    ''' "B" on separate lines.
    ''' </summary>
    Private Sub HandleException(TargetException As Exception, ContextMessage As String, Optional IsFatal As Boolean = True)
        Dim target As Exception = TargetException
        Dim errOutput As String = ContextMessage & vbCrLf

        Do While target IsNot Nothing
            errOutput = errOutput + target.Message & vbCrLf
            target = target.InnerException
        Loop
        ' Clears any cursor override before the message box appears.
        Mouse.OverrideCursor = Nothing

        If IsFatal = True Then MsgBox(errOutput) Else MsgBox(errOutput)
    End Sub

    ''' <summary>
    ''' Overridable, so a derived view model can change how the focus request for the question text
    ''' is raised.
    ''' </summary>
    Protected Overridable Sub onFocusRequestedQuestionText(propertyname As String)
        RaiseEvent FocusreguestedQuestionText(Me, New FocusRequestEventArgs(propertyname))

    End Sub

#Region "ICommand Objects"
    ''' <summary>
    ''' Each command is created once, and its property returns the same instance every time. Lambdas
    ''' without an argument ignore any command parameter. Lambdas declared with an ElectionQuestion
    ''' pass it straight to their handler.
    ''' </summary>
    Private _addQuestionCmd As ICommand = New RelayCommand(Sub() AddQuestion_Handler())
    Public ReadOnly Property AddQuestionCommand As ICommand
        Get
            Return _addQuestionCmd
        End Get
    End Property

    Private _ChangeSessionNameCmd As ICommand = New RelayCommand(Sub() ChangeSessionName_Handler())
    Public ReadOnly Property ChangeSessionNameCommand As ICommand
        Get
            Return _ChangeSessionNameCmd
        End Get
    End Property

    Private _ConfirmChangeSessionNameCmd As ICommand = New RelayCommand(Sub() ConfirmChangeSessionName_Handler())
    Public ReadOnly Property ConfirmChangeSessionNameCommand As ICommand
        Get
            Return _ConfirmChangeSessionNameCmd
        End Get
    End Property

    Private _CancelChangeSessionNameCmd As ICommand = New RelayCommand(Sub() CancelChangeSessionName_Handler())
    Public ReadOnly Property CancelChangeSessionNameCommand As ICommand
        Get
            Return _CancelChangeSessionNameCmd
        End Get
    End Property


    Private _enterKeyCmd As ICommand = New RelayCommand(Sub() EnterKeyCmd_Handler())
    Public ReadOnly Property EnterKeyCmd As ICommand
        Get
            Return _enterKeyCmd
        End Get
    End Property

    Private _EditQuestionCmd As ICommand = New RelayCommand(Sub(i As ElectionQuestion) EditQuestion_Handler(i))
    Public ReadOnly Property EditQuestionCommand As ICommand
        Get
            Return _EditQuestionCmd
        End Get
    End Property

    Private _ShowModeratorsCmd As ICommand = New RelayCommand(Sub() ShowModerators_Handler())
    Public ReadOnly Property ShowModeratorsCmd As ICommand
        Get
            Return _ShowModeratorsCmd
        End Get
    End Property

    Private _SaveQuestionCommand As ICommand = New RelayCommand(Sub() SaveQuestionCommand_Handler())
    Public ReadOnly Property SaveQuestionCommand As ICommand
        Get
            Return _SaveQuestionCommand
        End Get
    End Property

    Private _CancelSaveQuestionCommand As ICommand = New RelayCommand(Sub() CancelSaveQuestionCommand_Handler())
    Public ReadOnly Property CancelSaveQuestionCommand As ICommand
        Get
            Return _CancelSaveQuestionCommand
        End Get
    End Property



    Private _arrowUpQuestionCommand As ICommand = New RelayCommand(Sub(i As ElectionQuestion) ArrowUpQuestionCommand_Handler(i))
    Public ReadOnly Property ArrowUpQuestionCommand As ICommand
        Get
            Return _arrowUpQuestionCommand
        End Get
    End Property

    Private _arrowDownQuestionCommand As ICommand = New RelayCommand(Sub(i As ElectionQuestion) ArrowDownQuestionCommand_Handler(i))
    Public ReadOnly Property ArrowDownQuestionCommand As ICommand
        Get
            Return _arrowDownQuestionCommand
        End Get
    End Property
    Private _DeleteQuestionCommand As ICommand = New RelayCommand(Sub(i As ElectionQuestion) DeleteQuestionCommand_Handler(i))
    Public ReadOnly Property DeleteQuestionCommand As ICommand
        Get
            Return _DeleteQuestionCommand
        End Get
    End Property

    Private _SaveQuestionRuleCommand As ICommand = New RelayCommand(Sub() SaveQuestionRuleCommand_Handler())
    Public ReadOnly Property SaveQuestionRuleCommand As ICommand
        Get
            Return _SaveQuestionRuleCommand
        End Get
    End Property

    Private _VotingRuleCommand As ICommand = New RelayCommand(Sub(i As ElectionQuestion) VotingRuleCommand_Handler(i))
    Public ReadOnly Property VotingRuleCommand As ICommand
        Get
            Return _VotingRuleCommand
        End Get
    End Property

    Private _DuplicateQuestionCommand As ICommand = New RelayCommand(Sub(i As ElectionQuestion) DuplicateQuestionCommand_Handler(i))
    Public ReadOnly Property DuplicateQuestionCommand As ICommand
        Get
            Return _DuplicateQuestionCommand
        End Get
    End Property

    Private _PollQuestionCommand As ICommand = New RelayCommand(Sub(i As ElectionQuestion) PollQuestionCommand_Handler(i))
    Public ReadOnly Property PollQuestionCommand As ICommand
        Get
            Return _PollQuestionCommand
        End Get
    End Property

    Private _PauseQuestionCommand As ICommand = New RelayCommand(Sub(i As ElectionQuestion) PauseQuestionCommand_Handler(i))
    Public ReadOnly Property PauseQuestionCommand As ICommand
        Get
            Return _PauseQuestionCommand
        End Get
    End Property

    Private _ResumeQuestionCommand As ICommand = New RelayCommand(Sub(i As ElectionQuestion) ResumeQuestionCommand_Handler(i))
    Public ReadOnly Property ResumeQuestionCommand As ICommand
        Get
            Return _ResumeQuestionCommand
        End Get
    End Property

    Private _AnonymousPollQuestionCommand As ICommand = New RelayCommand(Sub(i As ElectionQuestion) AnonymousPollQuestionCommand_Handler(i))
    Public ReadOnly Property AnonymousPollQuestionCommand As ICommand
        Get
            Return _AnonymousPollQuestionCommand
        End Get
    End Property

    Private _StopPollingCommand As ICommand = New RelayCommand(Sub(i As ElectionQuestion) StopPollingCommand_Handler(i))
    Public ReadOnly Property StopPollingCommand As ICommand
        Get
            Return _StopPollingCommand
        End Get
    End Property


    Private _SQQuestionCommand As ICommand = New RelayCommand(Sub(i As ElectionQuestion) SQQuestionCommand_Handler(i))
    Public ReadOnly Property SQQuestionCommand As ICommand
        Get
            Return _SQQuestionCommand
        End Get
    End Property


    Private _QuestionSettingsCommand As ICommand = New RelayCommand(Sub(i As ElectionQuestion) QuestionSettingsCommandCommand_Handler(i))
    Public ReadOnly Property QuestionSettingsCommand As ICommand
        Get
            Return _QuestionSettingsCommand
        End Get
    End Property

    Private _ReviewQuestionCommand As ICommand = New RelayCommand(Sub(i As ElectionQuestion) ReviewQuestionCommand_Handler(i))
    Public ReadOnly Property ReviewQuestionCommand As ICommand
        Get
            Return _ReviewQuestionCommand
        End Get
    End Property


    Private _HidePreviewQuestionCommand As ICommand = New RelayCommand(Sub(i As ElectionQuestion) HidePreviewQuestionCommand_Handler(i))
    Public ReadOnly Property HidePreviewQuestionCommand As ICommand
        Get
            Return _HidePreviewQuestionCommand
        End Get
    End Property

    Private _SaveMultiVoteSettingsCommand As ICommand = New RelayCommand(Sub() SaveMultiVoteSettingsCommand_Handler())
    Public ReadOnly Property SaveMultiVoteSettingsCommand As ICommand
        Get
            Return _SaveMultiVoteSettingsCommand
        End Get
    End Property

    Private _CancelSaveMultiVoteSettingsCommand As ICommand = New RelayCommand(Sub() CancelSaveMultiVoteSettingsCommand_Handler())
    Public ReadOnly Property CancelSaveMultiVoteSettingsCommand As ICommand
        Get
            Return _CancelSaveMultiVoteSettingsCommand
        End Get
    End Property
    Private _ImportTopicListCmd As ICommand = New RelayCommand(Sub() ImportTopicListCmd_Handler())
    Public ReadOnly Property ImportTopicListCmd As ICommand
        Get
            Return _ImportTopicListCmd
        End Get
    End Property

    Private _ExportTopicListCmd As ICommand = New RelayCommand(Sub() ExportTopicListCmd_Handler())
    Public ReadOnly Property ExportTopicListCmd As ICommand
        Get
            Return _ExportTopicListCmd
        End Get
    End Property

    ''' <summary>
    ''' The AddressOf forms bind handlers that take the raw Object command parameter.
    ''' </summary>
    Private _ClearTopicListCmd As ICommand = New RelayCommand(AddressOf ClearTopicListCmd_Handler)
    Public ReadOnly Property ClearTopicListCmd As ICommand
        Get
            Return _ClearTopicListCmd
        End Get
    End Property
    Private _OperatorPanelCmd As ICommand = New RelayCommand(AddressOf OperatorPanelCmd_Handler)
    Public ReadOnly Property OperatorPanelCmd As ICommand
        Get
            Return _OperatorPanelCmd
        End Get
    End Property

    Private _StartOnlineSessionCmd As ICommand = New RelayCommand(AddressOf StartOnlineSessionCmd_Handler)
    Public ReadOnly Property StartOnlineSessionCmd As ICommand
        Get
            Return _StartOnlineSessionCmd
        End Get
    End Property

    Private _StopOnlineSessionCmd As ICommand = New RelayCommand(AddressOf StopOnlineSessionCmd_Handler)
    Public ReadOnly Property StopOnlineSessionCmd As ICommand
        Get
            Return _StopOnlineSessionCmd
        End Get
    End Property

    Private _StopHybridSessionCmd As ICommand = New RelayCommand(AddressOf StopHybridSessionCmd_Handler)
    Public ReadOnly Property StopHybridSessionCmd As ICommand
        Get
            Return _StopHybridSessionCmd
        End Get
    End Property

    ''' <summary>
    ''' Unlike the question commands, this one expects a ModeratorsSendInvitationViewModel as its
    ''' argument.
    ''' </summary>
    Private _StartHybridSessionCmd As ICommand = New RelayCommand(Sub(i As CloudVoteAPIViewModels.ViewModels.ModeratorList.ModeratorsSendInvitationViewModel) StartHybridSessionCmd_Handler(i))
    Public ReadOnly Property StartHybridSessionCmd As ICommand
        Get
            Return _StartHybridSessionCmd
        End Get
    End Property

    Private _BlockParticipantsCommand As ICommand = New RelayCommand(Sub(i As ElectionQuestion) BlockParticipantsCommand_Handler(i))
    Public ReadOnly Property BlockParticipantsCommand As ICommand
        Get
            Return _BlockParticipantsCommand
        End Get
    End Property

    Private _ManualMemoryCleanupCommand As ICommand = New RelayCommand(AddressOf ManualMemoryCleanupCommand_Handler)
    Public ReadOnly Property ManualMemoryCleanupCommand As ICommand
        Get
            Return _ManualMemoryCleanupCommand
        End Get
    End Property

#End Region


    ''' <summary>
    ''' Only raises ImportTopicListPopUp. The file reading happens in the two public import methods
    ''' below.
    ''' </summary>
    Private Sub ImportTopicListCmd_Handler()
        RaiseEvent ImportTopicListPopUp()
    End Sub

    ''' <summary>
    ''' A null or empty path, as returned when the prompt yields no file, leaves everything
    ''' unchanged. Otherwise the file's session name replaces the current one and its questions are
    ''' appended after the existing ones.
    ''' </summary>
    Public Sub ImportJsonTopicsListHandler()
        Try
            Dim filePath As String = ImportExportFileHelper.PromptUserToImportFile(TOPIC_FILE_EXT, TOPIC_FILE_FILTER)
            If Not String.IsNullOrEmpty(filePath) Then
                Dim importedData As TownVoteSessionViewModel = _TopicListImportExportManager.Import(filePath)
                SessionName = importedData.SessionName
                RaiseEvent SessionNameChanged(SessionName)
                For Each question As GeneralElectionQuestion In importedData.VotingQuestions
                    ' Each question is added with SimpleMajority as the rule-type argument and the
                    ' current IsAnonymousSession value.
                    AddNewQuestion(question.Title, question.Answers, question.MultiVoteSettings, question.GridSettings,
                                       Nothing, question.VotingGridType, question.NoGridLayout, question.VotingRule, ElectionAppUserControl.VotingRuleEnum.SimpleMajority,
                                       Nothing, True, False, True, IsAnonymousSession)
                Next
            End If
        Catch ex As Exception
            ' Any failure, including one partway through the loop, ends in this toast. Questions
            ' added before the failure stay in the list.
            RaiseEvent ShowToastMessage("Invalid file format.", "Error", 2000)
        End Try

    End Sub

    ''' <summary>
    ''' Follows the JSON import path but uses the Excel file filter. It also raises
    ''' QuestionsListImported before the questions are appended.
    ''' </summary>
    Public Sub ImportExcelTopicsListHandler()
        Try
            Dim filePath As String = ImportExportFileHelper.PromptUserToImportFile(TOPIC_FILE_EXT, "Excel Files|*.xls;*.xlsx;")
            If Not String.IsNullOrEmpty(filePath) Then
                Dim importedData = _TopicListImportExportManager.ImportExcelTopics(filePath)
                SessionName = importedData.SessionName
                RaiseEvent SessionNameChanged(SessionName)
                RaiseEvent QuestionsListImported()
                For Each question In importedData.VotingQuestions
                    AddNewQuestion(question.Title, question.Answers, question.MultiVoteSettings, question.GridSettings,
                                       Nothing, question.VotingGridType, question.NoGridLayout, question.VotingRule, ElectionAppUserControl.VotingRuleEnum.SimpleMajority,
                                       Nothing, True, False, True, IsAnonymousSession)
                Next
            End If
        Catch ex As Exception
            RaiseEvent ShowToastMessage("Invalid file format/data.", "Error", 2000)
        End Try
    End Sub

    Private Sub ExportTopicListCmd_Handler()
        ' Only asks the UI for orientation options. PrintTopicList takes the chosen orientation
        ' string.
        RaiseEvent ShowOrientationOptions()
    End Sub

    ''' <summary>
    ''' Suggests the session name for the export file. A null or empty path from the prompt skips
    ''' the export.
    ''' </summary>
    Public Sub ExportTopicListToJson()
        Dim targetPath As String
        targetPath = ImportExportFileHelper.PromptUserToExportFile(SessionName, TOPIC_FILE_EXT, TOPIC_FILE_FILTER)
        If Not String.IsNullOrEmpty(targetPath) Then
            ' ToList passes a snapshot of the questions. There is no Try here, so export errors
            ' reach the caller.
            _TopicListImportExportManager.Export(_questionList.ToList(), SessionName, targetPath, False)
        End If
    End Sub

    Public Sub PrintTopicList(OrientationType As String)
        _TopicListImportExportManager.PrintTopicsList(_questionList.ToList(), SessionName, "", OrientationType)
    End Sub

    Private Sub ClearTopicListCmd_Handler(obj As Object)
        Try
            ' Only asks for confirmation. The question list is not cleared here.
            RaiseEvent ClearQuestionsConfirmationEvent()
        Catch ex As Exception
            HandleException(ex, NameOf(ClearTopicListCmd_Handler), False)
        End Try
    End Sub

    Private Sub ManualMemoryCleanupCommand_Handler(obj As Object)
        Try
            ' The same condition is re-announced after every list change, so the command button
            ' and this check agree.
            If CanManualMemoryCleanup Then
                RaiseEvent ManualMemoryCleanupRequested()
            Else
                RaiseEvent ShowToastMessage("Cleanup is available after the vote is closed.", "Memory Cleanup", 3000)
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(ManualMemoryCleanupCommand_Handler), False)
        End Try
    End Sub

    Private Sub SaveMultiVoteSettingsCommand_Handler()
        ' Writes the edit fields into the current question's existing MultiVoteSettings object
        ' rather than into a new one. If no current question is set, this throws, because there is
        ' no Try here.
        Dim multiVote = _currentElectionQuestion.MultiVoteSettings
        multiVote.IsEnabled = IsMultiVoteEnabled
        multiVote.MaxVotes = CInt(MaxVotesCount)
        multiVote.IsFixedVotesRequired = IsFixedVotesRequired
        multiVote.AllowRepeatSelection = AllowRepeatSelection
        ' Reuses the cancel path so saving and cancelling both reset the current question and hide
        ' the section.
        CancelSaveMultiVoteSettingsCommand_Handler()
    End Sub

    Private Sub CancelSaveMultiVoteSettingsCommand_Handler()
        ResetCurrentQuestion()
        ShowVotingRuleSection = False
    End Sub

    Private Sub ReviewQuestionCommand_Handler(questionObj As ElectionQuestion)
        Try
            ' Checked before any review flags change, so the result reflects every question's
            ' polling state.
            Dim isPollingInProgress As Boolean = _questionList.Any(Function(x) x.PollingInProgress)
            currentQuestion = questionObj
            ' Clears the review flag on every question before setting it on this one, so at most
            ' one is marked.
            SetQuestionsReviewingState(False)
            questionObj.IsReviewing = True

            If questionObj.PollingInProgress Then
                ' A question that is polling is reviewed through VotingQuestion rather than
                ' through the clicked object.
                RaiseEvent ReviewQuestionEvent(VotingQuestion)
            ElseIf Not isPollingInProgress Then

                ' IndexOf gives -1 when the question is not in the list, and the indexer then
                ' throws into the message box. When another question is polling, no review event
                ' is raised, but this question still stays marked as reviewing.
                Dim currentQuestionIndex As Integer = _questionList.IndexOf(questionObj)
                _currentElectionQuestion = _questionList(currentQuestionIndex)
                RaiseEvent ReviewQuestionEvent(_currentElectionQuestion)
            End If

        Catch ex As Exception
            HandleException(ex, NameOf(ReviewQuestionCommand_Handler), True)
        End Try
    End Sub


    Public Sub SetQuestionsReviewingState(state As Boolean)
        For Each q In _questionList
            q.IsReviewing = state
        Next
    End Sub
    ''' <summary>
    ''' Questions in progress always end up selected whatever the state argument is.
    ''' SetQuestionsIsSelectedState(False) with one InProgress question leaves only that question
    ''' selected.
    ''' </summary>
    Public Sub SetQuestionsIsSelectedState(state As Boolean)
        For Each q In _questionList
            If q.Status <> VotingStatus.InProgress Then
                q.IsSelected = state
            Else
                q.IsSelected = True
            End If
        Next
    End Sub
    Public Sub QuestionListSelectionChanged()
        ' When no question is in progress, nothing changes: IsPolling is not reset here and the
        ' selection is left as it was.
        Dim hasInProgressItem = QuestionList.Any(Function(x) x.Status = VotingStatus.InProgress)
        If hasInProgressItem Then
            ' Always sets IsPolling to True in this branch, then narrows the selection to the
            ' questions in progress.
            IsPolling = hasInProgressItem
            SetQuestionsIsSelectedState(False)
        End If
    End Sub

End Class
