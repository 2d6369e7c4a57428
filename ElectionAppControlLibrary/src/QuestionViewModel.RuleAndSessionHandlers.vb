' Handlers for a voting question list cover rule editing, online and hybrid session control,
' question add, edit, bulk edit and delete, and recording poll results. Most actions check whether
' any question in _questionList has PollingInProgress. While a poll runs, session changes and
' deletes are refused, and new questions start blocked. The settings of a new or edited question
' go onto the question's VotingRule, grid and grouping members. The UpdateTopicsLocally event then
' tells listeners to persist or refresh. The question being polled is held in VotingQuestion and
' is moved to LastVotingQuestion once SetPollingResult reports its outcome.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports PollModels
Imports CloudVoteAPIViewModels.ViewModels.ModeratorList
Imports ElectionAppControlLibrary.ElectionAppUserControl

Partial Public Class QuestionViewModel
    Implements INotifyPropertyChanged
    Implements IRequestFocus


#Region "Command handlers"


    ''' <summary>
    ''' Saves the pass percentage typed for a question's rule. Only values above 50 and up to 100
    ''' are accepted: "51" and "100" pass, while "50", "100.5" or non-numeric text leave the rule
    ''' unchanged and set ShowExceptionMessage.
    ''' </summary>
    Private Sub SaveQuestionRuleCommand_Handler()
        Try
            Dim votingUserDefinedValue As Decimal
            If Decimal.TryParse(VotingRuleUserDefinedValueText, votingUserDefinedValue) AndAlso
                votingUserDefinedValue > 50 AndAlso votingUserDefinedValue <= 100 Then
                Dim customPassRuleValue As Decimal = CDec(VotingRuleUserDefinedValueText)
                Dim rule As VotingRuleEnum = GetSelectedVotingRule()
                ' While a poll is running, the rule goes onto SelectedQuestionForSessionRule
                ' rather than the question open for editing. Only the non-polling branch clears
                ' ShowExceptionMessage.
                If _questionList.Any(Function(x) x.PollingInProgress) Then
                    SelectedQuestionForSessionRule.VotingRule = New VotingRule() With {.Rule = rule,
                                                                                       .DefinedPassPercentag = CStr(customPassRuleValue),
                                                                                       .IgnoreNonVoters = IgnoreNonVoters,
                                                                                       .VoteOverwrite = VoteOverwrite}
                Else


                    _currentElectionQuestion.VotingRule = New VotingRule() With {.Rule = rule,
                                                                                 .DefinedPassPercentag = CStr(customPassRuleValue),
                                                                                 .IgnoreNonVoters = IgnoreNonVoters,
                                                                                 .VoteOverwrite = VoteOverwrite}

                    ShowExceptionMessage = False
                End If
                ' Runs on both branches after the rule is stored: deselect everything, close the
                ' rule editor, then let listeners persist the change.
                SetQuestionsIsSelectedState(False)
                CancelSaveQuestionRuleCommand_Handler()
                RaiseEvent UpdateTopicsLocally()
            Else
                ' This flag is set both for rejected input and for any exception, so the view
                ' shows one message for both.
                ShowExceptionMessage = True
            End If
        Catch ex As Exception
            ShowExceptionMessage = True
            HandleException(ex, NameOf(SaveQuestionRuleCommand_Handler), True)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors a rule into the four radio flags so that exactly one is True. EnableCustomRule is
    ''' True only for Custom, which lets the percentage box be edited. An enum value outside these
    ''' four cases leaves every flag as it was.
    ''' </summary>
    Private Sub PopulateVotingRuleControls(rule As VotingRuleEnum)
        Try

            Select Case rule
                Case VotingRuleEnum.SessionRule
                    SessionRuleRadio = True
                    SimpleMajorityRuleRadio = False
                    TwoByThreeRuleRadio = False
                    CustomRuleRadio = False
                    EnableCustomRule = False
                Case VotingRuleEnum.SimpleMajority
                    SimpleMajorityRuleRadio = True
                    TwoByThreeRuleRadio = False
                    CustomRuleRadio = False
                    EnableCustomRule = False
                    SessionRuleRadio = False
                Case VotingRuleEnum.TwoByThreeMajority
                    SimpleMajorityRuleRadio = False
                    TwoByThreeRuleRadio = True
                    CustomRuleRadio = False
                    EnableCustomRule = False
                    SessionRuleRadio = False
                Case VotingRuleEnum.Custom
                    SimpleMajorityRuleRadio = False
                    TwoByThreeRuleRadio = False
                    CustomRuleRadio = True
                    EnableCustomRule = True
                    SessionRuleRadio = False
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The reverse of PopulateVotingRuleControls, checked in a fixed order, so SimpleMajority wins
    ''' if several flags are set. If no flag is set, the function ends without a Return and yields
    ''' the default value of VotingRuleEnum.
    ''' </summary>
    Private Function GetSelectedVotingRule() As VotingRuleEnum
        Try
            If SimpleMajorityRuleRadio Then
                Return VotingRuleEnum.SimpleMajority
            ElseIf TwoByThreeRuleRadio Then
                Return VotingRuleEnum.TwoByThreeMajority
            ElseIf CustomRuleRadio Then
                Return VotingRuleEnum.Custom
            ElseIf SessionRuleRadio Then
                Return VotingRuleEnum.SessionRule

            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Raises OnlineSessionEvent(True) at once. There is no polling or hybrid check here, unlike
    ''' the stop and hybrid-start paths.
    ''' </summary>
    Private Sub StartOnlineSessionCmd_Handler(obj As Object)
        RaiseEvent OnlineSessionEvent(True)
    End Sub

    Private Sub OperatorPanelCmd_Handler(obj As Object)
        RaiseEvent ShowOperatorPanel()
    End Sub

    ''' <summary>
    ''' Only raises StopSession with the "online" tag. The checked stop is carried out by
    ''' StopOnlineSession.
    ''' </summary>
    Private Sub StopOnlineSessionCmd_Handler(obj As Object)
        RaiseEvent StopSession("online")

    End Sub

    ''' <summary>
    ''' Refuses with a three-second toast while any question is polling. Otherwise it raises the
    ''' event before clearing OnlineSession, so listeners still see the session as online when they
    ''' handle it.
    ''' </summary>
    Public Sub StopOnlineSession()
        If _questionList.Any(Function(x) x.PollingInProgress) Then
            RaiseEvent ShowToastMessage("Please close Polling to complete this action.", "Error", 3000)
            Return
        End If
        RaiseEvent OnlineSessionEvent(False)
        OnlineSession = False
    End Sub


    Private Sub StopHybridSessionCmd_Handler(obj As Object)
        RaiseEvent StopSession("hybrid")
    End Sub

    ''' <summary>
    ''' Same polling guard as StopOnlineSession. No local session flag is changed here.
    ''' </summary>
    Public Sub StopHybridSession()

        If _questionList.Any(Function(x) x.PollingInProgress) Then
            RaiseEvent ShowToastMessage("Please close Polling to complete this action.", "Error", 3000)
            Return
        End If
        RaiseEvent StopHybridEvent()
    End Sub

    ''' <summary>
    ''' A hybrid session cannot start while an online session is active. The invitation view model
    ''' and the WebProjector value are passed through to the listener unchanged.
    ''' </summary>
    Public Sub StartHybridSessionCmd_Handler(msimv As ModeratorsSendInvitationViewModel)
        If OnlineSession Then
            RaiseEvent ShowToastMessage("Please Close Online Session to complete this action.", "Error", 3000)
            Return
        End If
        RaiseEvent StartHybridEvent(msimv, WebProjector)
    End Sub


    ''' <summary>
    ''' Listeners get the position in _questionList, not the question itself, so that position must
    ''' match what the listener indexes. A question not in the list yields -1.
    ''' </summary>
    Private Sub BlockParticipantsCommand_Handler(questionObj As ElectionQuestion)
        RaiseEvent ShowBlockParticipantsPopup(_questionList.IndexOf(questionObj))
    End Sub

    ''' <summary>
    ''' Hook on change of the IsOnlineSession property, which peforms group blocking and unblocking
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnOnlineSessionChanged()
        ' Online and offline sessions keep separate blocked-group lists. For example, a question
        ' with two offline blocked groups and no online ones has blocking enabled offline, and
        ' disabled once OnlineSession becomes True.
        For Each question As ElectionQuestion In QuestionList
            question.BlockingEnabled = If(OnlineSession, question.OnlineBlockedGroups.Count > 0, question.BlockedGroups.Count > 0)
        Next
    End Sub

    ''' <summary>
    ''' Removes an unpolled question. Any open session-name edit is cancelled first.
    ''' </summary>
    Public Sub DeleteQuestion(questionObj As ElectionQuestion)
        Try
            CancelChangeSessionName_Handler()
            Dim isAnyPolling = _questionList.Any(Function(x) x.PollingInProgress)
            ' Polled questions are never removed here. The confirmation event gets -1 instead of
            ' an index.
            If questionObj.HasPolled Then
                RaiseEvent QuestionDeleteSelectedConfirmationEvent(-1)
                Return
            End If

            ' Open question and rule editors are closed only when no poll is running, so an edit
            ' made during a poll survives a delete.
            If (Not isAnyPolling) Then
                CancelSaveQuestionCommand_Handler()
                CancelSaveQuestionRuleCommand_Handler()
            End If
            ' If the question is not in the list, IndexOf gives -1 and RemoveAt throws, which the
            ' Catch passes to HandleException.
            Dim selectedIndex As Integer = _questionList.IndexOf(questionObj)
            QuestionList.RemoveAt(selectedIndex)
            RaiseEvent UpdateTopicsLocally()
            ' Runs after the removal, so it works on the shortened list.
            UpdateQuestionIndex()
        Catch ex As Exception
            HandleException(ex, NameOf(DeleteQuestion), True)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the first question whose poll is in progress. First throws when no question is
    ''' polling, and nothing here catches it, so callers must make sure one is. Unlike
    ''' DeleteQuestion, there is no HasPolled check and UpdateQuestionIndex is not called.
    ''' </summary>
    Public Sub DeleteFaultyQuestionForResumingAdhoc()
        Dim faultyQuestion As ElectionQuestion = _questionList.First(Function(x) x.PollingInProgress)
        Dim selectedIndex As Integer = _questionList.IndexOf(faultyQuestion)
        QuestionList.RemoveAt(selectedIndex)
        RaiseEvent UpdateTopicsLocally()
    End Sub
#End Region

    ''' <summary>
    ''' Stores a state on a question. A null state does nothing.
    ''' </summary>
    Public Sub SaveQuestionState(state As QuestionState)
        Try
            If state Is Nothing Then Return

            ' VotingQuestion is the fallback target. A question whose index equals
            ' PollSlideOrdinal takes priority, and a negative ordinal skips the lookup. For
            ' example, ordinal 3 picks the question with index 3 when one exists, otherwise
            ' VotingQuestion.
            Dim question = VotingQuestion

            If _questionList IsNot Nothing AndAlso state.PollSlideOrdinal >= 0 Then
                Dim foundQuestion = _questionList.FirstOrDefault(Function(q) q.index = state.PollSlideOrdinal)
                If foundQuestion IsNot Nothing Then
                    question = foundQuestion
                End If
            End If

            If question IsNot Nothing Then
                question.QuestionState = state
                ' The state is applied under the question's own storage key, after it is assigned.
                question.ApplyQuestionStateMetadata(state, question.QuestionStateStorageKey)
            End If

        Catch ex As Exception
            HandleException(ex, NameOf(SaveQuestionState), True)
        End Try
    End Sub

    ''' <summary>
    ''' When reviewing, the values go to the question being edited; otherwise they go to the
    ''' question being polled. Text that CInt cannot convert throws, and HandleException receives
    ''' it.
    ''' </summary>
    Public Sub setCurrentQuestionGridSettings(rows As String, cols As String, isReviewing As Boolean)
        Try
            If isReviewing Then
                If _currentElectionQuestion IsNot Nothing Then
                    _currentElectionQuestion.GridSettings.Rows = CInt(rows)
                    _currentElectionQuestion.GridSettings.Cols = CInt(cols)
                End If
            Else
                If Me.VotingQuestion IsNot Nothing Then
                    Me.VotingQuestion.GridSettings.Rows = CInt(rows)
                    Me.VotingQuestion.GridSettings.Cols = CInt(cols)
                End If
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(setCurrentQuestionGridSettings), True)
        End Try
    End Sub

    ''' <summary>
    ''' Records the outcome of the poll on VotingQuestion.
    ''' </summary>
    Public Sub SetPollingResult(isPollPassed As Boolean, winner As String, votesReceived As Boolean, Enable3rdAnswer As Boolean, Count3rdAnswerVote As Boolean)
        ' Blocking is cleared on every question even when VotingQuestion is Nothing.
        For Each question In QuestionList
            ' Reset Participant Blocking after voting
            question.IsBlocked = False
        Next

        If VotingQuestion IsNot Nothing Then
            ' The winner is stored even when no votes arrived, and the question then returns to
            ' NotYetPolled rather than Failed.
            VotingQuestion.Winner = winner
            If Not votesReceived Then
                VotingQuestion.Status = ElectionAppEnums.VotingStatus.NotYetPolled
            Else
                VotingQuestion.IsRunoffPending = False
                'this flag will be used then to interepret the counting of third answer votes
                VotingQuestion.Enable3rdAnswerOption = Enable3rdAnswer
                VotingQuestion.Count3rdAnswerVote = Count3rdAnswerVote
                If isPollPassed Then
                    VotingQuestion.Status = ElectionAppEnums.VotingStatus.Passed
                Else
                    VotingQuestion.Status = ElectionAppEnums.VotingStatus.Failed
                End If
            End If
            ' The highlight must be cleared before VotingQuestion is set to Nothing, because
            ' VotingQuestionHighlighted does nothing once it is Nothing.
            VotingQuestionHighlighted(False)
            ' The polled question stays reachable through LastVotingQuestion after the current
            ' slot is cleared for the next poll.
            LastVotingQuestion = VotingQuestion
            VotingQuestion = Nothing

            UpdateIsClearQuestionsEnabled()
            NotifyPropertyChanged(NameOf(CanManualMemoryCleanup))
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when no question is being polled.
    ''' </summary>
    Public Sub VotingQuestionHighlighted(selected As Boolean)
        If VotingQuestion Is Nothing Then
            Return
        End If

        VotingQuestion.IsSelected = selected
    End Sub

    Public Sub ResetVotingQuestion()
        VotingQuestionHighlighted(False)
        VotingQuestion = Nothing
    End Sub

    ''' <summary>
    ''' The Id is one more than the current count, so a list of four gets Id 5. The question is
    ''' added as given, with no index update or UpdateTopicsLocally event.
    ''' </summary>
    Public Sub AddAdhocPollQuestion(question As ElectionQuestion)
        Dim id As Integer = _questionList.Count + 1
        question.Id = id
        _questionList.Add(question)
    End Sub

    ''' <summary>
    ''' Polls whichever question AddNewQuestion or SaveEditedQuestion last stored in
    ''' VoteNowQuestion.
    ''' </summary>
    Public Sub StartQuickPoll()
        PollQuestionCommand_Handler(VoteNowQuestion)
    End Sub


    ''' <summary>
    ''' Builds a question from editor values and appends it.
    ''' </summary>
    Public Sub AddNewQuestion(questionText As String, answers As List(Of ElectionAnswer), multivoteSettings As MultiVoteSettings, gridSettings As QuestionGridSettings,
                              groupingField As String, gridType As ElectionAppEnums.VotingGridTypeEnum, NoGridLayout As List(Of String),
                              Optional votingRule As VotingRule = Nothing, Optional rule As VotingRuleEnum = VotingRuleEnum.SimpleMajority, Optional Passing As String = Nothing, Optional isCustomSubRulePercent As Boolean = True, Optional IgnNonVoters As Boolean = False, Optional vtOverwrite As Boolean = True, Optional isAnonymous As Boolean = False)
        Try
            Dim question As New ElectionQuestion(isCustomSubRulePercent)
            ' A question added during a running poll starts blocked. SetPollingResult clears this
            ' when the poll ends.
            If _questionList.Any(Function(x) x.PollingInProgress) Then
                question.IsBlocked = True
            End If
            SetGrouping(question, groupingField)

            question.Title = questionText
            ' Ids come from the list count, as in AddAdhocPollQuestion.
            Dim id As Integer = _questionList.Count + 1
            question.Id = id

            question.MultiVoteSettings = multivoteSettings
            ' Cloned so that later changes to the editor's settings object do not reach this
            ' question.
            question.GridSettings = gridSettings.Clone()
            question.VotingGridType = gridType
            question.NoGridLayout = NoGridLayout
            question.IsAnonymousPoll = isAnonymous
            ' The rule is built from the separate arguments. A non-null votingRule argument
            ' replaces it further down.
            question.VotingRule = New VotingRule(isCustomSubRulePercent) With {.Rule = rule, .DefinedPassPercentag = Passing, .IgnoreNonVoters = IgnNonVoters, .VoteOverwrite = vtOverwrite}
            ' Grid type is decided by the last check that applies: gridType as passed, then
            ' AnswersGrid when answers are non-empty, then ParticipantGroupsGrid when a grouping
            ' field is set. For example, answers plus grouping gives ParticipantGroupsGrid.
            If answers IsNot Nothing AndAlso answers.Count > 0 Then
                question.VotingGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid
                question.Answers = answers
            End If
            If Not String.IsNullOrEmpty(groupingField) Then
                question.VotingGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantGroupsGrid
            End If
            'Set poll Rule for added question
            If Not IsNothing(votingRule) Then
                question.VotingRule = votingRule
            End If

            _questionList.Add(question)
            onFocusRequestedQuestionText(NameOf(QuestionText))
            SetQuestionsIsSelectedState(False)
            UpdateQuestionIndex()
            ' Resets the custom percentage text to the lowest value
            ' SaveQuestionRuleCommand_Handler accepts. The field is written directly, so no
            ' property setter runs.
            _VotingRuleUserDefinedValueText = "51"
            RaiseEvent UpdateTopicsLocally()
            ' Makes the new question the one StartQuickPoll will poll.
            VoteNowQuestion = question
        Catch ex As Exception
            HandleException(ex, NameOf(AddNewQuestion), True)
        End Try
    End Sub

    ''' <summary>
    ''' Selects every topic and applies the settings to all of them through the same path as the
    ''' selected-topics edit. Afterwards every question is marked editable, whatever it was before.
    ''' </summary>
    Public Sub ApplySettingsToALL(answers As List(Of ElectionAnswer), multivoteSettings As MultiVoteSettings, gridSettings As QuestionGridSettings, groupingField As String,
                                  gridType As ElectionAppEnums.VotingGridTypeEnum, NoGridLayout As List(Of String),
                                  rule As VotingRuleEnum, Passing As Decimal, isCustomSubRulePercent As Boolean, Optional IgnNonVoters As Boolean = False, Optional vtOverwrite As Boolean = True, Optional isAnonymous As Boolean = False)
        'This block is used to apply changes to all questions
        'Reuse select all functionality
        SelectAllTopics()
        ApplySettingsToAllSelected(answers, multivoteSettings, gridSettings, groupingField,
                                  gridType, NoGridLayout, rule, Passing, isCustomSubRulePercent, IgnNonVoters, vtOverwrite, isAnonymous)

        'Make all questions as editable
        For Each question As ElectionQuestion In _questionList
            question.IsEditable = True
        Next

        RaiseEvent UpdateTopicsLocally()
    End Sub

    Public Sub UpdateInLocal(gridtype As ElectionAppEnums.VotingGridTypeEnum)
        If (VotingQuestion IsNot Nothing) Then
            VotingQuestion.VotingGridType = gridtype
        End If
        RaiseEvent UpdateTopicsLocally()
    End Sub

    ''' <summary>
    ''' Stamps the open question with editor details and marks it as re-saved. There is no null
    ''' check, so the question being edited must be set.
    ''' </summary>
    Public Sub setCurrentQuestionProperties(EditorName As String, Initials As String)
        _currentElectionQuestion.EditorName = EditorName
        _currentElectionQuestion.initials = Initials
        _currentElectionQuestion.isPolledTopicReSaved = True
    End Sub

    ''' <summary>
    ''' Writes the editor values onto the question being edited, _currentElectionQuestion. The
    ''' sub-rule flags are set as exact opposites, so one is always True.
    ''' </summary>
    Public Sub SaveEditedQuestion(questionText As String, answers As List(Of ElectionAnswer), multivoteSettings As MultiVoteSettings, gridSettings As QuestionGridSettings, groupingField As String, gridType As ElectionAppEnums.VotingGridTypeEnum, NoGridLayout As List(Of String), rule As VotingRuleEnum, Passing As Decimal, isCustomSubRulePercent As Boolean, Optional IgnNonVoters As Boolean = False, Optional vtOverwrite As Boolean = True, Optional isAnonymous As Boolean = False)
        Try
            SetGrouping(_currentElectionQuestion, groupingField)
            _currentElectionQuestion.VotingRule.IsCustomSubRulePercent = isCustomSubRulePercent
            _currentElectionQuestion.VotingRule.IsCustomSubRuleNumber = Not isCustomSubRulePercent
            _currentElectionQuestion.Title = questionText
            'Back projection related changes
            _currentElectionQuestion.MultiVoteSettings = multivoteSettings
            _currentElectionQuestion.GridSettings = gridSettings.Clone()
            _currentElectionQuestion.VotingGridType = gridType
            _currentElectionQuestion.NoGridLayout = NoGridLayout
            _currentElectionQuestion.VotingRule.IgnoreNonVoters = IgnNonVoters
            _currentElectionQuestion.VotingRule.VoteOverwrite = vtOverwrite
            _currentElectionQuestion.VotingRule.Rule = rule
            _currentElectionQuestion.IsAnonymousPoll = isAnonymous
            _currentElectionQuestion.VotingRule.DefinedPassPercentag = CStr(Passing)

            ' Updates the rule label stored with the question state. SessionRule leaves the
            ' existing label unchanged.
            If Not _currentElectionQuestion.QuestionState Is Nothing Then
                Select Case rule
                    Case VotingRuleEnum.SimpleMajority
                        _currentElectionQuestion.QuestionState.VotingRule = "Majority"

                    Case VotingRuleEnum.TwoByThreeMajority
                        _currentElectionQuestion.QuestionState.VotingRule = "2/3 Majority"

                    Case VotingRuleEnum.Custom
                        ' Custom values keep at most four decimal places in the label. For
                        ' example, 66.666667 gives "66.6666...% Majority" in percent mode, and 12
                        ' in vote-count mode gives "12 Votes".
                        Dim formattedPassing = CStr(Passing)
                        If formattedPassing.Contains(".") Then
                            Dim parts = formattedPassing.Split("."c)
                            If parts.Count > 1 AndAlso parts(1).Length > 4 Then
                                parts(1) = parts(1).Substring(0, 4) + "..."
                            End If
                            formattedPassing = String.Join(".", parts)
                        End If
                        If isCustomSubRulePercent Then
                            _currentElectionQuestion.QuestionState.VotingRule = $"{formattedPassing}% Majority"
                        Else
                            _currentElectionQuestion.QuestionState.VotingRule = $"{formattedPassing} Votes"
                        End If
                End Select
            End If
            ' Unlike AddNewQuestion, any non-null answers list, even an empty one, selects
            ' AnswersGrid. Answers also take priority over grouping here.
            If answers IsNot Nothing Then
                _currentElectionQuestion.VotingGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid
                _currentElectionQuestion.Answers = answers
            ElseIf Not String.IsNullOrEmpty(groupingField) Then
                _currentElectionQuestion.VotingGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantGroupsGrid
            End If

            RefreshMultiVoteSettings()
            VoteNowQuestion = _currentElectionQuestion
            ' A question that has already been polled is raised again, so its report can be
            ' re-saved with the new settings.
            If _currentElectionQuestion.HasPolled Then
                RaiseEvent SaveAgainForReportsReview(_currentElectionQuestion)
            End If
            ' Closes both editors and clears selection. It then returns the operation mode to Add,
            ' so the next save creates a question rather than editing this one.
            CancelSaveQuestionCommand_Handler()
            CancelSaveQuestionRuleCommand_Handler()
            SetQuestionsIsSelectedState(False)
            OperationInProgress = Operation.Add
        Catch ex As Exception
            HandleException(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the shared EditMultipleQuestion template with the bulk-edit values. It then makes that
    ''' template the current question before ConfirmMultipleTypeEdit runs, so that call sees the
    ''' template as _currentElectionQuestion.
    ''' </summary>
    Public Sub ApplySettingsToAllSelected(answers As List(Of ElectionAnswer), multivoteSettings As MultiVoteSettings, gridSettings As QuestionGridSettings, groupingField As String, gridType As ElectionAppEnums.VotingGridTypeEnum, NoGridLayout As List(Of String), rule As VotingRuleEnum, Passing As Decimal, isCustomSubRulePercent As Boolean, Optional IgnNonVoters As Boolean = False, Optional vtOverwrite As Boolean = True, Optional isAnonymous As Boolean = False)
        'For Edit
        EditMultipleQuestion.Answers = answers
        'Popup back projection related changes
        EditMultipleQuestion.MultiVoteSettings = multivoteSettings
        EditMultipleQuestion.GridSettings = gridSettings.Clone()
        EditMultipleQuestion.VotingGridType = gridType
        EditMultipleQuestion.NoGridLayout = NoGridLayout
        EditMultipleQuestion.VotingRule.IgnoreNonVoters = IgnNonVoters
        EditMultipleQuestion.VotingRule.VoteOverwrite = vtOverwrite
        EditMultipleQuestion.VotingRule.Rule = rule
        EditMultipleQuestion.VotingRule.DefinedPassPercentag = CStr(Passing)
        EditMultipleQuestion.VotingRule.IsCustomSubRulePercent = isCustomSubRulePercent
        EditMultipleQuestion.VotingRule.IsCustomSubRuleNumber = Not isCustomSubRulePercent
        EditMultipleQuestion.GridGroupingField = groupingField
        EditMultipleQuestion.IsAnonymousPoll = isAnonymous
        ' The template replaces whatever question was being edited, so a single-question edit open
        ' at this point is no longer referenced here.
        _currentElectionQuestion = EditMultipleQuestion
        ConfirmMultipleTypeEdit()
        UnSelectAllTopics()
    End Sub


    ''' <summary>
    ''' Copies the bulk-edit template onto one question. Questions that have already been polled are
    ''' skipped, with a toast naming their index.
    ''' </summary>
    Public Sub ResetQuestinonSetings(eQuestion As ElectionQuestion)
        If eQuestion.HasPolled Then
            RaiseEvent ShowToastMessage("Question with index " & eQuestion.index.ToString & " skipped because,already Polled", "Topic Skipped", 3500)
        Else
            SetGrouping(eQuestion, EditMultipleQuestion.GridGroupingField)
            'for back projection changes
            eQuestion.MultiVoteSettings = EditMultipleQuestion.MultiVoteSettings
            ' Each question gets its own clone of the template's grid settings.
            eQuestion.GridSettings = EditMultipleQuestion.GridSettings.Clone()
            eQuestion.VotingGridType = EditMultipleQuestion.VotingGridType
            eQuestion.NoGridLayout = EditMultipleQuestion.NoGridLayout
            eQuestion.VotingRule.IgnoreNonVoters = EditMultipleQuestion.VotingRule.IgnoreNonVoters
            eQuestion.VotingRule.VoteOverwrite = EditMultipleQuestion.VotingRule.VoteOverwrite
            eQuestion.VotingRule.Rule = EditMultipleQuestion.VotingRule.Rule
            eQuestion.VotingRule.IsCustomSubRulePercent = EditMultipleQuestion.VotingRule.IsCustomSubRulePercent
            eQuestion.VotingRule.IsCustomSubRuleNumber = EditMultipleQuestion.VotingRule.IsCustomSubRuleNumber
            eQuestion.VotingRule.DefinedPassPercentag = EditMultipleQuestion.VotingRule.DefinedPassPercentag

            ' Grid type follows the same order as AddNewQuestion: non-empty answers give
            ' AnswersGrid, and a grouping field then overrides to ParticipantGroupsGrid.
            If EditMultipleQuestion.Answers IsNot Nothing AndAlso EditMultipleQuestion.Answers.Count > 0 Then
                eQuestion.VotingGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid
                eQuestion.Answers = EditMultipleQuestion.Answers
            End If
            If Not String.IsNullOrEmpty(EditMultipleQuestion.GridGroupingField) Then
                eQuestion.VotingGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantGroupsGrid

            End If

            RaiseEvent UpdateTopicsLocally()
        End If

    End Sub

    ''' <summary>
    ''' Sets a status of InProgress for a poll question where polling is in progress but for which no signalling results have yet been received.
    ''' </summary>
    Public Sub SetQuestionPollingInProgress()
        ' Does nothing when no question is being polled. Otherwise it also tells the view that
        ' CanManualMemoryCleanup may have changed.
        If VotingQuestion Is Nothing Then
            Return
        End If
        VotingQuestion.Status = ElectionAppEnums.VotingStatus.InProgress
        NotifyPropertyChanged(NameOf(CanManualMemoryCleanup))
    End Sub

    ''' <summary>
    ''' Returns a flag to indicate whether polling is currently active for any poll questions
    ''' </summary>
    Private Function IsAnyQuestionPollingInProgress() As Boolean
        ' A question counts as active if either its PollingInProgress flag or its InProgress
        ' status is set, so a status set by SetQuestionPollingInProgress counts before any results
        ' arrive. An empty or missing list gives False.
        If _questionList IsNot Nothing Then
            Return _questionList.Any(Function(question) question.PollingInProgress OrElse question.Status = ElectionAppEnums.VotingStatus.InProgress)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Grouping is stored per session type. Online, both the enable flag and the field name are
    ''' set. Offline, only the enable flag is set. For example, "Region" online sets
    ''' EnableOnlineParticipantGrouping to True and stores "Region", while an empty string turns
    ''' grouping off.
    ''' </summary>
    Private Sub SetGrouping(question As ElectionQuestion, groupingField As String)
        If OnlineSession Then
            question.EnableOnlineParticipantGrouping = Not String.IsNullOrEmpty(groupingField)
            question.OnlineParticipantGridGroupingField = groupingField
        Else
            question.EnableParticipantGrouping = Not String.IsNullOrEmpty(groupingField)
        End If
    End Sub


End Class
