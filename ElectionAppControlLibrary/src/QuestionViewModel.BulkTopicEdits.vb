' Bulk operations on the shared topic list _questionList: deleting unpolled or selected topics,
' copying grid layout across topics of one grid type, selecting and deselecting, and pushing
' session voting rules and third-answer settings onto topics that have not polled. Multi-topic
' editing runs in order: UpdateSelectedTopics vets the selection, MakeEditMultipleTopicsVisible
' stores the first selected topic in _currentElectionQuestion as the template, and
' ConfirmMultipleTypeEdit later applies that template to each compatible selected topic. Results
' reach the view only through raised events, such as UpdateTopicsLocally, toasts and confirmation
' requests, where a count of -1 means polling is in progress.
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels
Imports CloudVoteAPIViewModels.ViewModels
Imports CloudVoteAPIViewModels.ViewModels.ModeratorList
Imports CloudVotePathsLocator
Imports CSVLibrary
Imports ElectionAppControlLibrary.CloudSessionSettingLibrary
Imports ElectionAppControlLibrary.ElectionAppEnums
Imports HardwarePollingManager
Imports LoggingLibrary
Imports Newtonsoft.Json
Imports PollDataStore
Imports PollHubProxyForWPF
Imports PollModels
Imports PollServiceLibrary
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Input

Partial Public Class QuestionViewModel
    Implements INotifyPropertyChanged, IRequestFocus


    Public Sub DeleteUnPolledQuestions()
        Dim unPolledQuestions As List(Of ElectionQuestion)
        Try
            ' Pending topic and rule edits are cancelled first, so no open editor is left pointing
            ' at a topic about to be removed.
            CancelSaveQuestionCommand_Handler()
            CancelSaveQuestionRuleCommand_Handler()
            ' Snapshot with ToList so the loop below removes from _questionList without
            ' enumerating it at the same time; a topic is kept if it has polled or is polling now.
            unPolledQuestions = _questionList.Where(Function(ques) Not ques.HasPolled And Not ques.PollingInProgress).ToList
            For Each question As ElectionQuestion In unPolledQuestions
                _questionList.Remove(question)
            Next
            RaiseEvent UpdateTopicsLocally()
            ' Counts are recomputed after the removals so the polled and unpolled totals match the
            ' shorter list.
            ResetQuestionCount()
        Catch ex As Exception
            HandleException(ex, "DeleteAllQuestions", True)
        End Try
    End Sub

    ' When applying to all, apply only to topics of the given grid type
    Public Sub ApplyGridSettingsToAll(gridSettings As QuestionGridSettings, gridType As VotingGridTypeEnum)
        ' Only Cols and Rows are copied into each matching topic's existing GridSettings; its
        ' other grid settings stay as they were, and Nothing entries are skipped.
        For Each question As ElectionQuestion In _questionList
            If question IsNot Nothing AndAlso question.VotingGridType = gridType Then
                With question.GridSettings
                    .Cols = gridSettings.Cols
                    .Rows = gridSettings.Rows
                End With
            End If
        Next
        RaiseEvent UpdateTopicsLocally()
    End Sub

    ' The no-grid layout goes to the no-grid topics only, each topic with its own copy
    Public Sub ApplyNoGridLayoutToAll(noGridLayout As List(Of String))
        ' Topics of any other grid type keep their current layout.
        For Each question As ElectionQuestion In _questionList
            If question IsNot Nothing AndAlso question.VotingGridType = VotingGridTypeEnum.NoGrid Then
                question.NoGridLayout = New List(Of String)(noGridLayout)
            End If
        Next
        RaiseEvent UpdateTopicsLocally()
    End Sub

    Public Sub ResetQuestionCount()
        ' A topic that is polling but has not yet polled counts as unpolled; with 5 topics of
        ' which 2 have polled, this gives 3 unpolled and 2 polled.
        UnPolledQuestionCount = _questionList.Where(Function(question As ElectionQuestion) question.HasPolled = False).Count
        PolledQuestionCount = _questionList.Where(Function(question As ElectionQuestion) question.HasPolled = True).Count
    End Sub

    ' Change 3/11/2020 start 
    Public Sub SelectAllTopics()
        For Each t As ElectionQuestion In _questionList
            t.IsSelected = True
        Next
    End Sub

    Public Sub DeleteSelectedTopics()
        ' Nothing is deleted here; the view is asked to confirm with the selected count, or with
        ' -1 when any topic in the whole list, selected or not, is polling.
        Dim selectedTopics = Me._questionList.Where(Function(x) x.IsSelected).Count
        If _questionList.Any(Function(x) x.PollingInProgress) Then
            RaiseEvent QuestionDeleteSelectedConfirmationEvent(-1)
        Else
            RaiseEvent QuestionDeleteSelectedConfirmationEvent(selectedTopics)
        End If
    End Sub

    Public Sub UpdateSelectedTopics()
        ' The first selected topic decides the grid family, NoGrid or ParticipantsGrid against
        ' AnswersGrid, that the rest of the selection is checked against.
        Dim firstSelectedTopic = _questionList.FirstOrDefault(Function(x) x.IsSelected)
        If firstSelectedTopic IsNot Nothing Then
            ' Unlike DeleteSelectedTopics, only selected topics that are polling block the edit
            ' here.
            If _questionList.Any(Function(x) x.IsSelected And x.PollingInProgress) Then
                RaiseEvent QuestionDeleteSelectedConfirmationEvent(-1)
                Return
            End If
            ' On the first selected topic from the other family, a warning is raised and the
            ' method returns without opening the editor; for example, a NoGrid first topic with an
            ' AnswersGrid topic also selected gives the Answer Grid message.
            For Each q As ElectionQuestion In _questionList
                If q.IsSelected Then
                    If firstSelectedTopic.VotingGridType = VotingGridTypeEnum.NoGrid Or firstSelectedTopic.VotingGridType = VotingGridTypeEnum.ParticipantsGrid Then
                        If q.VotingGridType = VotingGridTypeEnum.AnswersGrid Then
                            RaiseEvent EditConfirmation("Changes will be applied with the exception of Answer Grid topics you selected.")
                            Return
                        End If
                    ElseIf firstSelectedTopic.VotingGridType = VotingGridTypeEnum.AnswersGrid Then
                        If q.VotingGridType = VotingGridTypeEnum.NoGrid Or q.VotingGridType = VotingGridTypeEnum.ParticipantsGrid Then
                            RaiseEvent EditConfirmation("Changes will be applied with the exception of Participant Grid and No Grid topics you selected.")
                            Return
                        End If
                    End If
                End If
            Next
            ' Reached only when every selected topic shares the first topic's grid family.
            MakeEditMultipleTopicsVisible()
        End If
    End Sub

    Public Sub MakeEditMultipleTopicsVisible()
        Dim firstVotingRule = _questionList.FirstOrDefault(Function(x) x.IsSelected)
        If firstVotingRule IsNot Nothing Then
            ' The first selected topic becomes the template that ConfirmMultipleTypeEdit later
            ' compares and applies to the other selected topics.
            _currentElectionQuestion = firstVotingRule
            RaiseEvent EditQuestionEvent(firstVotingRule, False)
            RaiseEvent CustomizeEditTopicPopUp()
        End If
    End Sub

    Public Sub UnSelectAllTopics()
        For Each t As ElectionQuestion In _questionList
            t.IsSelected = False
        Next
    End Sub


    Public Sub DeleteAllSelectedTopics()
        Dim selectedTopicCount = Me._questionList.Where(Function(x) x.IsSelected).Count
        ' The count is taken once and the first selected topic is looked up again on each pass, so
        ' the loop never enumerates the list that DeleteQuestion may change; each pass reaches a
        ' new topic only if DeleteQuestion removes or deselects the previous one.
        For i = 1 To selectedTopicCount
            Dim toDeleteTopic = Me._questionList.Where(Function(x) x.IsSelected).FirstOrDefault
            If toDeleteTopic IsNot Nothing Then
                DeleteQuestion(toDeleteTopic)
            End If
        Next
        ' Editability is recomputed for the selection that is left after the deletions.
        CheckEditButtonSettings()
    End Sub

    ''' <summary>
    ''' _currentElectionQuestion must already be set, as MakeEditMultipleTopicsVisible does, because
    ''' its grid type is read without a check.
    ''' </summary>
    Public Sub ConfirmMultipleTypeEdit()
        For Each q As ElectionQuestion In _questionList
            If q.IsSelected Then
                ' Each selected topic from the other grid family is skipped with its own 2500 ms
                ' toast, while the compatible ones still receive ResetQuestinonSetings.
                If _currentElectionQuestion.VotingGridType = VotingGridTypeEnum.NoGrid Or _currentElectionQuestion.VotingGridType = VotingGridTypeEnum.ParticipantsGrid Then
                    If q.VotingGridType = VotingGridTypeEnum.AnswersGrid Then
                        RaiseEvent ShowToastMessage("Participant Grid or No Grid Type Topic cannot be converted to Answer Grid. ", "Topic Skipped", 2500)
                    Else
                        ResetQuestinonSetings(q)
                    End If
                ElseIf _currentElectionQuestion.VotingGridType = VotingGridTypeEnum.AnswersGrid Then
                    If q.VotingGridType = VotingGridTypeEnum.NoGrid Or q.VotingGridType = VotingGridTypeEnum.ParticipantsGrid Then
                        RaiseEvent ShowToastMessage("Answer Grid Type Topic cannot be converted to Participant Grid or No Grid.", "Topic Skipped", 2500)
                    Else
                        ResetQuestinonSetings(q)
                    End If
                Else
                    ' A template of any other grid type is applied to every selected topic without
                    ' a family check.
                    ResetQuestinonSetings(q)
                End If
            End If
        Next
        ' The popups are hidden only after every selected topic has been processed.
        RaiseEvent HidePopUps()
    End Sub
    Public Sub CheckEditButtonSettings()
        Dim checkedTopicCount = Me._questionList.Where(Function(x) x.IsSelected).Count
        Dim nonGridTopicChecked = Me._questionList.Where(Function(x) x.IsSelected)
        ' Any selection of more than one topic turns off single-topic editing on every topic; a
        ' selection of zero or one turns it back on for all of them.
        If checkedTopicCount > 1 Then
            For Each t As ElectionQuestion In _questionList
                t.IsEditable = False
            Next
        Else
            For Each t As ElectionQuestion In _questionList
                t.IsEditable = True
            Next
        End If

    End Sub

    ' Change 3/11/2020 end

#Region "Multivote"

    Public Sub RefreshMultiVoteSettings()
        ' The topic is matched by Id to _currentElectionQuestion; if no topic matches, or the
        ' match has already polled, nothing is copied.
        Dim Question = QuestionList.FirstOrDefault(Function(x) x.Id = _currentElectionQuestion.Id)
        If Question IsNot Nothing Then
            If Question.HasPolled = True Then Return
            ' Only IgnoreNonVoters and VoteOverwrite are copied into the listed topic's rule; its
            ' other rule settings are left unchanged.
            Question.VotingRule.IgnoreNonVoters = _currentElectionQuestion.VotingRule.IgnoreNonVoters
            Question.VotingRule.VoteOverwrite = _currentElectionQuestion.VotingRule.VoteOverwrite
        End If
    End Sub
    Public Sub UpdateTopicsSessionRule(_sessionVotingRule As VotingRule)
        ' The session rule is stored before the loop so every clone below is taken from the new
        ' value.
        SessionVotingRule = _sessionVotingRule

        For Each elq As ElectionQuestion In QuestionList
            Dim rule = elq.VotingRule
            ' Topics that have already polled keep the rule they were polled under.
            If elq.HasPolled = True Then
                Continue For
            End If

            ' Only topics following the session rule are replaced; topics with their own rule are
            ' left alone.
            If rule.Rule = ElectionAppUserControl.VotingRuleEnum.SessionRule Then
                'Bug #3169
                Dim VoteOverwrite As Boolean = rule.VoteOverwrite
                'We should prevent that heavy computation since we are going to update all the topic objects ...
                'Clone lightweigth here
                Dim newRule = SessionVotingRule.Clone()
                ' Rule is set back to SessionRule so the topic keeps following the session rule,
                ' whatever Rule the session object itself carries.
                newRule.Rule = ElectionAppUserControl.VotingRuleEnum.SessionRule
                'mark the question as VoteOverwrite (Bug #3169)
                newRule.VoteOverwrite = VoteOverwrite
                ' Each topic gets its own clone, so a later change to one topic's rule does not
                ' reach the others or SessionVotingRule.
                elq.VotingRule = newRule
            End If
        Next
    End Sub

    Public Sub UpdateTopicsThirdAnswerSettings(_Enable3rdAnswerOption As Boolean, _Count3rdAnswerVote As Boolean)
        For Each elq As ElectionQuestion In QuestionList
            ' Polled topics keep the third-answer settings their results were recorded with.
            If elq.HasPolled = True Then
                Continue For
            End If
            elq.Enable3rdAnswerOption = _Enable3rdAnswerOption
            elq.Count3rdAnswerVote = _Count3rdAnswerVote
        Next

    End Sub

#End Region

    Public Delegate Sub AddQuestionEventEventHandler(questionText As String, isPollingInProgress As Boolean)
    Public Delegate Sub ClearQuestionsConfirmationEventEventHandler()
    Public Delegate Sub CustomizeEditTopicPopUpEventHandler()
    Public Delegate Sub EditConfirmationEventHandler(message As String)
    Public Delegate Sub EditQuestionEventEventHandler(question As ElectionQuestion, isPollingInProgress As Boolean)
    Public Delegate Sub HidePopUpsEventHandler()
    Public Delegate Sub HidePreviewEventEventHandler()
    Public Delegate Sub ImportTopicListPopUpEventHandler()
    Public Delegate Sub ManualMemoryCleanupRequestedEventHandler()
    Public Delegate Sub OnlineSessionEventEventHandler(isStarted As Boolean)

    Public Enum Operation
        Add
        Edit
        Duplicate
        Delete
    End Enum

    Public Delegate Sub PollInitiatedEventEventHandler(QuestionIndex As Integer, AnonymousPoll As Boolean)
    Public Delegate Sub PollPauseEventEventHandler()
    Public Delegate Sub PollResumeEventEventHandler()
    Public Delegate Sub PollStopEventConfirmationEventHandler()
    Public Delegate Sub PollStopEventEventHandler()
    Public Delegate Sub PollStopInProjectorEventEventHandler()
    Public Delegate Sub PreVoteInitiatedEventHandler(QuestionIndex As Integer)
    Public Delegate Sub PreviewAKeyDownEventEventHandler(e As KeyEventArgs)
    Public Delegate Sub PreviewKeyDownEventEventHandler(e As KeyEventArgs)
    Public Delegate Sub PreviewQuestionSettingsEventHandler(question As ElectionQuestion)
    Public Delegate Sub QuestionDeleteConfirmationEventEventHandler(question As ElectionQuestion)
    ''' <summary>
    ''' Count is either the number of selected topics or -1 when polling blocks the deletion or
    ''' edit, as raised above.
    ''' </summary>
    Public Delegate Sub QuestionDeleteSelectedConfirmationEventEventHandler(Count As Integer)
    Public Delegate Sub QuestionsListImportedEventHandler()

    Public Enum RadioOptions
        Option1
        Option2
        Option3
        Option4
    End Enum

    Public Delegate Sub ReviewQuestionEventEventHandler(question As ElectionQuestion)
    Public Delegate Sub SQBaseDetectionCompletedEventEventHandler()
    Public Delegate Sub SQInitiatedEventEventHandler(QuestionIndex As Object)
    Public Delegate Sub SaveAgainForReportsReviewEventHandler(ReSaveQuestion As ElectionQuestion)
    Public Delegate Sub SessionNameChangedEventHandler(sessionName As String)
    Public Delegate Sub SetSessionRuleSettingEventHandler()
    Public Delegate Sub ShowBlockParticipantsPopupEventHandler(questionIndex As Integer)
    Public Delegate Sub ShowModeratorsEventEventHandler()
    Public Delegate Sub ShowOperatorPanelEventHandler()
    Public Delegate Sub ShowOrientationOptionsEventHandler()
    ''' <summary>
    ''' Toasts raised in this file pass 2500 as toastVisibilityTime.
    ''' </summary>
    Public Delegate Sub ShowToastMessageEventHandler(message As String, header As String, toastVisibilityTime As Double)
    Public Delegate Sub StartHybridEventEventHandler(msimv As ModeratorsSendInvitationViewModel, IsWebProjectorAllowed As Boolean)
    Public Delegate Sub StopHybridEventEventHandler()
    Public Delegate Sub StopSessionEventHandler(type As String)
    Public Delegate Sub UpdateTopicsLocallyEventHandler()

End Class
