' Command handlers for the question list, which lets users add, edit, reorder, duplicate and
' delete questions, edit voting rules, rename the session and start, pause or resume polling. Most
' handlers first call CancelChangeSessionName_Handler to abandon any pending rename, then change
' view-model flags and raise events so that subscribers do the real work, such as adding a
' question or opening a poll. _questionList order decides each question's index and Id, and the
' shared currentQuestion marks the question being polled. Handler exceptions go to
' HandleException, except in the two handlers whose Catch blocks are empty.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports CloudVoteAPIClientLibrary
Imports ElectionAppControlLibrary.ElectionAppEnums
Imports ElectionAppControlLibrary.ElectionAppUserControl
Imports LoggingLibrary
Imports PollModels
Imports PollServiceLibrary.PollHubClientProxy

Partial Public Class QuestionViewModel
    Implements INotifyPropertyChanged
    Implements IRequestFocus

    ''' <summary>
    ''' Only ever sets IsPolling to True when some question is InProgress; when nothing is polling,
    ''' IsPolling keeps whatever value it already had.
    ''' </summary>
    Public Sub SetQuestionPollingState()
        Dim pollingInprogress = QuestionList.Any(Function(x) x.Status = VotingStatus.InProgress)
        If pollingInprogress Then
            IsPolling = pollingInprogress
        End If
    End Sub

    ''' <summary>
    ''' Clears the question's reviewing flag before raising the event, so subscribers already see
    ''' the question out of review.
    ''' </summary>
    Private Sub HidePreviewQuestionCommand_Handler(questionObj As ElectionQuestion)
        questionObj.IsReviewing = False
        RaiseEvent HidePreviewEvent()
    End Sub

    Private Sub QuestionSettingsCommandCommand_Handler(questionObj As ElectionQuestion)

        Try
            CancelChangeSessionName_Handler()
            Select Case questionObj.VotingGridType
                Case VotingGridTypeEnum.PreVote
                    RaiseEvent PreviewQuestionSettings(questionObj)
                Case Else
                    RaiseEvent PreviewQuestionSettings(questionObj)
            End Select

        Catch ex As Exception
            HandleException(ex, NameOf(QuestionSettingsCommandCommand_Handler), True)
        End Try

    End Sub

    ''' <summary>
    ''' Pressing Enter adds the typed question, but only when the user is not renaming the session
    ''' and QuestionText is not empty.
    ''' </summary>
    Private Sub EnterKeyCmd_Handler()
        Try
            If Not IsEditingSessionName AndAlso
                Not String.IsNullOrEmpty(QuestionText) Then
                AddQuestion_Handler()
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(EnterKeyCmd_Handler), True)
        End Try
    End Sub

    ''' <summary>
    ''' Does not add to the list itself; subscribers to AddQuestionEvent receive the text and
    ''' whether any question is polling, and they insert the question.
    ''' </summary>
    Private Sub AddQuestion_Handler()
        Try
            CancelChangeSessionName_Handler()
            If Not String.IsNullOrEmpty(QuestionText) Then
                Dim pollingInProgress = _questionList.Any(Function(x) x.PollingInProgress)
                RaiseEvent AddQuestionEvent(QuestionText, pollingInProgress)
            End If
        Catch ex As Exception
            HandleException(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the edit buffer with the current name, so cancelling leaves SessionName unchanged.
    ''' </summary>
    Sub ChangeSessionName_Handler()
        IsEditingSessionName = True
        EditedSessionName = SessionName
    End Sub

    ''' <summary>
    ''' Commits the buffered name and notifies listeners only when it is valid; otherwise edit mode
    ''' stays on so the user can correct it.
    ''' </summary>
    Sub ConfirmChangeSessionName_Handler()
        If IsValidSessionName Then
            IsEditingSessionName = False
            SessionName = EditedSessionName
            RaiseEvent SessionNameChanged(SessionName)
        Else
            IsValidSessionName = False
        End If
    End Sub

    ''' <summary>
    ''' Resets the rename UI: validity is set back to True, edit mode is left and the agenda text
    ''' box loses focus.
    ''' </summary>
    Private Sub CancelChangeSessionName_Handler()
        IsValidSessionName = True
        IsEditingSessionName = False
        IsAgendaTextBoxFocused = False
    End Sub

    ''' <summary>
    ''' Runs the voting-rule handler first to select the question and load its settings, then closes
    ''' the rule panel.
    ''' </summary>
    Public Sub EditQuestion_Handler(questionObj As ElectionQuestion)
        Try
            VotingRuleCommand_Handler(questionObj)
            CancelChangeSessionName_Handler()
            CancelSaveQuestionRuleCommand_Handler()

            ' Set after the cancel calls, because CancelSaveQuestionRuleCommand_Handler puts
            ' OperationInProgress back to Add and calls ResetCurrentQuestion, so the current
            ' question has to be assigned again here.
            OperationInProgress = Operation.Edit
            _currentElectionQuestion = questionObj
            VotingQuestion = questionObj
            Dim pollingInProgress = _questionList.Any(Function(x) x.PollingInProgress)
            questionObj.IsSelected = True
            RaiseEvent EditQuestionEvent(_currentElectionQuestion, pollingInProgress)
        Catch ex As Exception
            HandleException(ex, "", True)
        End Try
    End Sub

    Public Sub ShowModerators_Handler()
        Try
            RaiseEvent ShowModeratorsEvent()
        Catch ex As Exception
            HandleException(ex, "", True)
        End Try
    End Sub

    ReadOnly Property CopyAccessKeyToClipBoardCommand As ICommand = New RelayCommand(Sub() CopyAccessKeyToClipBoardCommand_Handler())

    ReadOnly Property CancelSaveQuestionRuleCommand As ICommand = New RelayCommand(Sub() CancelSaveQuestionRuleCommand_Handler())

    ''' <summary>
    ''' Copies the edited text into the current question only when that question already has a
    ''' title, then clears the editor and returns to Add mode.
    ''' </summary>
    Private Sub SaveQuestionCommand_Handler()
        Try
            If Not String.IsNullOrEmpty(_currentElectionQuestion.Title) Then
                _currentElectionQuestion.Title = _QuestionText
                QuestionText = String.Empty
                CancelSaveQuestionCommand_Handler()

                CancelSaveQuestionRuleCommand_Handler()
                OperationInProgress = Operation.Add

            End If
        Catch ex As Exception
            HandleException(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the editor to add mode: shows the Add button instead of Edit, clears the current
    ''' question and text, and hides any error message.
    ''' </summary>
    Sub CancelSaveQuestionCommand_Handler()
        Try

            ShowQuestionEditButton = False
            ShowQuestionAddButton = True
            ResetCurrentQuestion()

            QuestionText = String.Empty
            OperationInProgress = Operation.Add

            ShowExceptionMessage = False
        Catch ex As Exception
            HandleException(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' With a multi-selection, selected questions move up one at a time from top to bottom; the
    ''' loop stops at the first one that cannot move, so the group keeps its spacing. For example,
    ''' with selected items at positions 1 and 3, they move to 0 and 2; with selected items at 0 and
    ''' 2, the move of 0 fails and nothing moves.
    ''' </summary>
    Public Sub ArrowUpQuestionCommand_Handler(questionObj As ElectionQuestion)
        Try
            If questionObj.IsSelected Then
                Dim queryquestion = _questionList.Where(Function(question) question.IsSelected = True).ToList()
                For Each question In queryquestion
                    If MoveQuestionUp(question) = False Then
                        Exit For
                    End If
                Next question
            Else
                MoveQuestionUp(questionObj)
            End If
        Catch ex As Exception
            HandleException(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when the question is already first (newIndex -1), which tells the caller to
    ''' stop moving a group.
    ''' </summary>
    Private Function MoveQuestionUp(questionObj As ElectionQuestion) As Boolean
        Dim originalIndex = _questionList.IndexOf(questionObj)
        Dim newIndex = originalIndex - 1

        If newIndex >= 0 Then
            SwapQuestion(newIndex, originalIndex)
        Else
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Runs from the bottom selected question upward, so the lowest one moves first and makes room.
    ''' In a 4-item list with items 2 and 3 selected, item 3 cannot go past the last position, so
    ''' the loop stops and neither moves.
    ''' </summary>
    Public Sub ArrowDownQuestionCommand_Handler(questionObj As ElectionQuestion)
        Try
            If questionObj.IsSelected Then
                Dim queryquestion = _questionList.Where(Function(question) question.IsSelected = True).ToList()
                For i As Integer = queryquestion.Count - 1 To 0 Step -1
                    If MoveQuestionDown(queryquestion(i)) = False Then
                        Exit For
                    End If
                Next
            Else
                MoveQuestionDown(questionObj)
            End If
        Catch ex As Exception
            HandleException(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Gives both index and Id 1-based list positions, so in a list of three they become 1, 2, 3;
    ''' it is called after inserts so the numbers follow the new order.
    ''' </summary>
    Private Sub UpdateQuestionIndex()
        Dim counter = 1

        For Each question In _questionList
            question.index = counter
            question.Id = counter
            counter += 1
        Next

    End Sub

    ''' <summary>
    ''' Returns False when the question is already last, which stops a group move.
    ''' </summary>
    Private Function MoveQuestionDown(questionObj As ElectionQuestion) As Boolean

        Dim originalIndex = _questionList.IndexOf(questionObj)
        Dim newIndex = originalIndex + 1

        If newIndex <= _questionList.Count - 1 Then
            SwapQuestion(newIndex, originalIndex)
        Else
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Works on the shared currentQuestion and _questions; the outer test passes only for a
    ''' question that has polled and is not an answer grid. After the move only index is renumbered,
    ''' not Id.
    ''' </summary>
    Public Shared Function MoveQuestionToEnd()
        If Not currentQuestion Is Nothing AndAlso Not (currentQuestion.IsAnswerGrid Or Not currentQuestion.HasPolled) Then
            Dim oldIndex = _questions.IndexOf(currentQuestion)
            If currentQuestion.HasPolled Then
                MoveToEnd(_questions, oldIndex, _questions.Count - 1)
                Dim counter = 1
                For Each question In _questions
                    question.index = counter
                    counter += 1
                Next
            End If
        End If
    End Function

    ''' <summary>
    ''' newIndex is computed from the count before removal, so after RemoveAt it equals the new
    ''' count and Insert appends. For example, with 5 items, oldIndex 1 and newIndex 4, 4 items
    ''' remain and the item is inserted at position 4, the end.
    ''' </summary>
    Private Shared Sub MoveToEnd(Of T)(ByVal qlist As ObservableCollection(Of T), ByVal oldIndex As Integer, ByVal newIndex As Integer)
        Dim item = qlist(oldIndex)
        qlist.RemoveAt(oldIndex)
        qlist.Insert(newIndex, item)
    End Sub

    ''' <summary>
    ''' Only asks for confirmation through the event; the removal itself happens in the subscriber.
    ''' </summary>
    Sub DeleteQuestionCommand_Handler(questionObj As ElectionQuestion)
        Try
            RaiseEvent QuestionDeleteConfirmationEvent(questionObj)
        Catch ex As Exception
            HandleException(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the copy directly after the original and then renumbers. If the question is not in
    ''' the list, IndexOf gives -1 and the copy goes to the top.
    ''' </summary>
    Sub DuplicateQuestionCommand_Handler(questionObj As ElectionQuestion)
        Try
            Dim originalIndex = _questionList.IndexOf(questionObj)
            Dim duplicateQuestionObj = questionObj.Clone

            ' A question that follows the session rule gets its own copy of the current session
            ' rule. It keeps the source question's VoteOverwrite and is marked SessionRule again.
            If duplicateQuestionObj.VotingRule.Rule = VotingRuleEnum.SessionRule Then
                duplicateQuestionObj.VotingRule = SessionVotingRule.Clone
                duplicateQuestionObj.VotingRule.VoteOverwrite = questionObj.VotingRule.VoteOverwrite
                duplicateQuestionObj.VotingRule.Rule = VotingRuleEnum.SessionRule
            End If

            duplicateQuestionObj.ResetQuestion()

            ' A copy made while a poll is open starts blocked, like the questions already in the
            ' list.
            duplicateQuestionObj.IsBlocked = IsAnyQuestionPollingInProgress()

            _questionList.Insert(originalIndex + 1, duplicateQuestionObj)
            UpdateQuestionIndex()
            RaiseEvent UpdateTopicsLocally()

        Catch ex As Exception
            HandleException(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Builds new answer objects that carry only the text and ordinal; every other answer field
    ''' keeps its default.
    ''' </summary>
    Private Function CopyAnswerFromQuestion(currentElectionQuestion As ElectionQuestion) As List(Of ElectionAnswer)
        Dim newAnswers = New List(Of ElectionAnswer)
        For Each answer In currentElectionQuestion.Answers
            newAnswers.Add(New ElectionAnswer() With {.AnswerText = answer.AnswerText,
                                                      .AnswerOrdinal = answer.AnswerOrdinal})
        Next
        Return newAnswers
    End Function

    ''' <summary>
    ''' Chooses the anonymous or named start path, then updates the selection state in either case.
    ''' </summary>
    Sub StartPolling(questionObj As ElectionQuestion, Anonymous As Boolean)
        If Anonymous Then
            AnonymousPollQuestionCommand_Handler(questionObj)
        Else
            PollQuestionCommand_Handler(questionObj)
        End If
        QuestionListSelectionChanged()
    End Sub

    ''' <summary>
    ''' Refuses to open a second poll while another question is polling; the question that is
    ''' already polling may pass.
    ''' </summary>
    Sub PollQuestionCommand_Handler(questionObj As ElectionQuestion)
        Try
            If questionObj Is Nothing Then Exit Sub

            If IsAnyQuestionPollingInProgress() AndAlso Not questionObj.PollingInProgress Then
                RaiseEvent ShowToastMessage("Polling already Open.", "Error", 3500)
                Exit Sub
            End If

            'Resume Polling
            If questionObj.Status = VotingStatus.Stopped Then
                ' A paused question resumes by switching back to InProgress and raising the resume
                ' event; the reset and initiate steps below are skipped.
                questionObj.Status = VotingStatus.InProgress
                RaiseEvent PollResumeEvent()
                Exit Sub
            End If

            ' currentQuestion is shared state, read by MoveQuestionToEnd; a normal poll is never a
            ' pre-vote.
            currentQuestion = questionObj
            currentQuestion.IsPreVote = False
            RefreshManualMemoryCleanupAvailability()

            ResetVotingQuestion()
            CancelChangeSessionName_Handler()
            SetQuestionsReviewingState(False)
            SetQuestionsIsSelectedState(False)
            CancelSaveQuestionRuleCommand_Handler()
            CancelSaveMultiVoteSettingsCommand_Handler()

            ' The question is looked up by its position in the list; if it is not there, index is
            ' -1, the indexer throws and HandleException deals with it.
            Dim index = _questionList.IndexOf(questionObj)
            VotingQuestion = _questionList(index)
            VotingQuestionHighlighted(True)
            RaiseEvent PollInitiatedEvent(index, IsAnonymousSession)

        Catch ex As Exception
            HandleException(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the question Stopped, which PollQuestionCommand_Handler later treats as a request to
    ''' resume.
    ''' </summary>
    Sub PauseQuestionCommand_Handler(questionObj As ElectionQuestion)
        Try

            questionObj.Status = VotingStatus.Stopped
            RaiseEvent PollPauseEvent()

        Catch ex As Exception
            HandleException(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Re-initiates a poll on the question without the Stopped check or ResetVotingQuestion. It
    ''' counts as a re-vote only when an answer-grid question has already polled.
    ''' </summary>
    Sub ResumeQuestionCommand_Handler(questionObj As ElectionQuestion)
        Try
            currentQuestion = questionObj
            If questionObj.IsAnswerGrid AndAlso questionObj.HasPolled Then
                IsReVoting = True
            Else
                IsReVoting = False
            End If
            currentQuestion.IsPreVote = False
            RefreshManualMemoryCleanupAvailability()

            CancelChangeSessionName_Handler()
            SetQuestionsReviewingState(False)
            SetQuestionsIsSelectedState(False)
            CancelSaveQuestionRuleCommand_Handler()
            CancelSaveMultiVoteSettingsCommand_Handler()

            Dim index = _questionList.IndexOf(questionObj)
            VotingQuestion = _questionList(index)
            VotingQuestionHighlighted(True)
            RaiseEvent PollInitiatedEvent(index, IsAnonymousSession)

        Catch ex As Exception
            HandleException(ex, "", True)
        End Try
    End Sub

    Sub BlockQuestions()
        For Each question In QuestionList
            question.IsBlocked = True
        Next
    End Sub

    ''' <summary>
    ''' Compared with the named path, this path leaves currentQuestion and the rule and multi-vote
    ''' editors as they are; it only clears reviewing and selection and then raises the same
    ''' initiation event.
    ''' </summary>
    Private Sub AnonymousPollQuestionCommand_Handler(questionObj As ElectionQuestion)
        Try
            If questionObj Is Nothing Then Exit Sub

            If IsAnyQuestionPollingInProgress() AndAlso Not questionObj.PollingInProgress Then
                RaiseEvent ShowToastMessage("Polling already Open.", "Error", 3500)
                Exit Sub
            End If

            CancelChangeSessionName_Handler()
            SetQuestionsReviewingState(False)
            SetQuestionsIsSelectedState(False)
            Dim index = _questionList.IndexOf(questionObj)

            VotingQuestion = _questionList(index)
            VotingQuestionHighlighted(True)
            RaiseEvent PollInitiatedEvent(index, IsAnonymousSession)

        Catch ex As Exception
            HandleException(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' The question becomes the shared current question and is marked pre-vote before the polling
    ''' check. Unlike the other start paths, any polling question blocks it, this one included.
    ''' </summary>
    Private Sub SQQuestionCommand_Handler(questionObj As ElectionQuestion)
        Try
            currentQuestion = questionObj
            currentQuestion.IsPreVote = True
            CancelChangeSessionName_Handler()
            If _questionList.Any(Function(x) x.PollingInProgress) Then
                RaiseEvent ShowToastMessage("Polling already Open.", "Error", 3500)
                Exit Sub
            End If

            SetQuestionsIsSelectedState(False)
            Dim index = _questionList.IndexOf(questionObj)
            _currentElectionQuestion = _questionList(index)
            RefreshManualMemoryCleanupAvailability()
            SpeakerQueueForSingleQuestionInitiated(index)

        Catch ex As Exception
            HandleException(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the voting-rule panel for a question and fills the radio options, pass percentage and
    ''' multi-vote fields from its rule. With no rule, the defaults are Option1, 51 and both flags
    ''' True.
    ''' </summary>
    Sub VotingRuleCommand_Handler(questionObj As ElectionQuestion)
        Try

            CancelChangeSessionName_Handler()

            ' Holds the question's reviewing flag across SetQuestionsReviewingState(False), so the
            ' reviewed question can get it back at the end; in the polling branch it stays False.
            Dim IsReviewing = False
            questionObj.IsSelected = True

            ' While a poll is open, the question is stored as SelectedQuestionForSessionRule and
            ' _currentElectionQuestion is not reassigned, so the open question stays the current
            ' one.
            If _questionList.Any(Function(x) x.PollingInProgress) Then
                'Bug 7990 
                CancelSaveQuestionCommand_Handler()
                SelectedQuestionForSessionRule = questionObj
                ShowVotingRuleSection = True

                If IsNothing(questionObj.VotingRule) = False Then 'question details for other open question

                    IgnoreNonVoters = questionObj.VotingRule.IgnoreNonVoters
                    VoteOverwrite = questionObj.VotingRule.VoteOverwrite
                    VotingRuleUserDefinedValueText = questionObj.VotingRule.DefinedPassPercentag
                    ' Rule-to-radio mapping: SessionRule is Option1, SimpleMajority Option2,
                    ' TwoByThreeMajority Option3 and Custom Option4. Rules not listed leave the
                    ' option unchanged.
                    Select Case questionObj.VotingRule.Rule
                        Case (ElectionAppUserControl.VotingRuleEnum.SessionRule)
                            CurrentVotingRuleOption = RadioOptions.Option1
                        Case (ElectionAppUserControl.VotingRuleEnum.SimpleMajority)
                            CurrentVotingRuleOption = RadioOptions.Option2
                        Case (ElectionAppUserControl.VotingRuleEnum.TwoByThreeMajority)
                            CurrentVotingRuleOption = RadioOptions.Option3
                        Case (ElectionAppUserControl.VotingRuleEnum.Custom)
                            CurrentVotingRuleOption = RadioOptions.Option4
                    End Select

                Else
                    VotingRuleUserDefinedValueText = 51
                    CurrentVotingRuleOption = RadioOptions.Option1
                    IgnoreNonVoters = True
                    VoteOverwrite = True
                End If

                QuestionText = questionObj.Title

                If questionObj.VotingGridType = VotingGridTypeEnum.AnswersGrid Then
                    EnableMultiVoteSettings = True
                Else
                    EnableMultiVoteSettings = False
                End If

                LoadMultiVoteSettings(questionObj.MultiVoteSettings)

                SetIsVotingRulesSettingsShown(questionObj, True)
            Else
                CancelSaveQuestionCommand_Handler()
                Dim index = _questionList.IndexOf(questionObj)
                _currentElectionQuestion = _questionList(index)
                ShowVotingRuleSection = True

                If IsNothing(_currentElectionQuestion.VotingRule) = False Then

                    IgnoreNonVoters = _currentElectionQuestion.VotingRule.IgnoreNonVoters
                    VoteOverwrite = _currentElectionQuestion.VotingRule.VoteOverwrite
                    VotingRuleUserDefinedValueText = _currentElectionQuestion.VotingRule.DefinedPassPercentag
                    Select Case _currentElectionQuestion.VotingRule.Rule
                        ' A question following the session rule takes the session's current pass
                        ' percentage, both in its own rule and in the text shown.
                        Case (ElectionAppUserControl.VotingRuleEnum.SessionRule)
                            CurrentVotingRuleOption = RadioOptions.Option1
                            _currentElectionQuestion.VotingRule.DefinedPassPercentag = SessionVotingRule.DefinedPassPercentag
                            VotingRuleUserDefinedValueText = SessionVotingRule.DefinedPassPercentag

                        Case (ElectionAppUserControl.VotingRuleEnum.SimpleMajority)
                            CurrentVotingRuleOption = RadioOptions.Option2
                        Case (ElectionAppUserControl.VotingRuleEnum.TwoByThreeMajority)
                            CurrentVotingRuleOption = RadioOptions.Option3
                        Case (ElectionAppUserControl.VotingRuleEnum.Custom)
                            CurrentVotingRuleOption = RadioOptions.Option4
                    End Select

                Else
                    VotingRuleUserDefinedValueText = 51
                    CurrentVotingRuleOption = RadioOptions.Option1
                    IgnoreNonVoters = True
                    VoteOverwrite = True
                End If

                If _currentElectionQuestion.VotingGridType = VotingGridTypeEnum.AnswersGrid Then
                    EnableMultiVoteSettings = True
                Else
                    EnableMultiVoteSettings = False
                End If
                LoadMultiVoteSettings(_currentElectionQuestion.MultiVoteSettings)

                SetIsVotingRulesSettingsShown(_currentElectionQuestion, True)
                If _currentElectionQuestion.IsReviewing Then IsReviewing = True

                SetQuestionsReviewingState(False)
                ' Only the edited question stays selected, and the list switches to single
                ' selection until CancelSaveQuestionRuleCommand_Handler sets it back to Extended.
                For Each question In _questionList
                    question.IsSelected = False
                Next

                _currentElectionQuestion.IsSelected = True
                SelectionMode = "Single"
            End If


            If _currentElectionQuestion IsNot Nothing Then _currentElectionQuestion.IsReviewing = IsReviewing

        Catch ex As Exception
            HandleException(ex, "", True)
        End Try
    End Sub

    Private Sub SetIsVotingRulesSettingsShown(question As ElectionQuestion, shown As Boolean)
        If question IsNot Nothing Then
            question.IsVotingRulesSettingsShown = shown
        End If
    End Sub

    ''' <summary>
    ''' MultiVoteResponseTypeOption becomes 1 when a fixed number of votes is required and 0
    ''' otherwise. A Nothing settings object throws, and the calling handler's Catch block receives
    ''' the exception.
    ''' </summary>
    Private Sub LoadMultiVoteSettings(multiVoteSettings As MultiVoteSettings)
        IsMultiVoteEnabled = multiVoteSettings.IsEnabled
        AllowRepeatSelection = multiVoteSettings.AllowRepeatSelection
        MaxVotesCount = multiVoteSettings.MaxVotes
        IsFixedVotesRequired = multiVoteSettings.IsFixedVotesRequired
        MultiVoteResponseTypeOption = If(IsFixedVotesRequired, 1, 0)
    End Sub

    ''' <summary>
    ''' Puts the rule editor back to its defaults (session rule, 51 percent, custom input off),
    ''' clears the current question and allows multi-selection again. Exceptions here are ignored.
    ''' </summary>
    Sub CancelSaveQuestionRuleCommand_Handler()
        Try

            OperationInProgress = Operation.Add
            ShowVotingRuleSection = False
            CurrentVotingRuleOption = RadioOptions.Option1
            SessionRuleRadio = True
            SimpleMajorityRuleRadio = False
            TwoByThreeRuleRadio = False
            CustomRuleRadio = False
            EnableCustomRule = False
            VotingRuleUserDefinedValueText = 51

            ResetCurrentQuestion()
            SelectionMode = "Extended"
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Any failure, such as a Nothing key or a clipboard that cannot be opened, is swallowed, and
    ''' the success toast is then not shown.
    ''' </summary>
    Private Sub CopyAccessKeyToClipBoardCommand_Handler()
        Try
            Clipboard.SetText(JoinAccessKey)
            RaiseEvent ShowToastMessage("Event Code copied to clipboard", "Success", 1500)
        Catch ex As Exception
        End Try
    End Sub

End Class
