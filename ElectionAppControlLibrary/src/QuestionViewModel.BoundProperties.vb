' Holds the bindable state of the question and voting-session screen and the handlers that start
' or stop question polling. Nearly every property setter stores its backing field and then calls
' NotifyPropertyChanged with the property's own name so bound views re-read it. Some setters also
' update other state: choosing a voting rule option maps it to a rule kind and repopulates the
' rule controls, the base colour sets the indicator text, the edited session name sets its
' validity flag, and the anonymous flag is copied onto every loaded question.
' CanManualMemoryCleanup is computed from IsPolling, the current question and the question list,
' so each method that changes those inputs raises its notification. The command handlers mostly
' raise events for listeners to act on and pass any exception to HandleException.
#Region "Imports"

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports System.Windows.Input

Imports DRAVEVIO.CloudNeo.CloudVoteAPI.CloudVoteAPIViewModels

Imports PollModels
Imports PollServiceLibrary
Imports PollDataStore

#End Region

Partial Public Class QuestionViewModel
    Implements INotifyPropertyChanged, IRequestFocus

#Region "Properties"

#Region "Events"

#End Region

#Region "UI Properties"
    Public Property IsConfirmVote As Boolean
        Get
            Return _IsConfirmVote
        End Get
        Set(value As Boolean)
            _IsConfirmVote = value
            NotifyPropertyChanged("IsConfirmVote")
        End Set
    End Property

    Public Property IsReVoting As Boolean
        Get
            Return _IsReVoting
        End Get
        Set(value As Boolean)
            _IsReVoting = value
            NotifyPropertyChanged("IsReVoting")
        End Set
    End Property

    Public Property IsReVotingEnabled As Boolean
        Get
            Return _IsReVotingEnabled
        End Get
        Set(value As Boolean)
            _IsReVotingEnabled = value
            NotifyPropertyChanged("IsReVotingEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Maps the selected radio option to a VotingRuleEnum and passes it to
    ''' PopulateVotingRuleControls. Option1 is the session rule, Option2 simple majority, Option3
    ''' two-thirds majority and Option4 custom. Any other value falls back to the session rule.
    ''' </summary>
    Public Property CurrentVotingRuleOption As RadioOptions
        Get
            Return _CurrentVotingRuleOption
        End Get

        Set(value As RadioOptions)
            ' The field is stored before the Select Case so the switch reads the value just
            ' assigned.
            _CurrentVotingRuleOption = value
            Dim rulebinding As ElectionAppUserControl.VotingRuleEnum = ElectionAppUserControl.VotingRuleEnum.SessionRule
            Select Case _CurrentVotingRuleOption
                Case RadioOptions.Option1
                    rulebinding = ElectionAppUserControl.VotingRuleEnum.SessionRule
                    ' This goes through the VotingRuleUserDefinedValueText setter, so the
                    ' session's pass value is normalised by GetSpecifiedPartOfDecimal before it is
                    ' stored.
                    VotingRuleUserDefinedValueText = SessionVotingRule.DefinedPassPercentag
                    IsCustomSubRulePercent = SessionVotingRule.IsCustomSubRulePercent
                    IsCustomSubRuleNumber = SessionVotingRule.IsCustomSubRuleNumber
                    ' Only the session-rule option copies the shared rule's sub-rule flags and
                    ' raises SetSessionRuleSetting. The other options leave the current text and
                    ' sub-rule flags as they are.
                    RaiseEvent SetSessionRuleSetting()
                Case RadioOptions.Option2
                    rulebinding = ElectionAppUserControl.VotingRuleEnum.SimpleMajority
                Case RadioOptions.Option3
                    rulebinding = ElectionAppUserControl.VotingRuleEnum.TwoByThreeMajority
                Case RadioOptions.Option4
                    rulebinding = ElectionAppUserControl.VotingRuleEnum.Custom
                Case Else
                    rulebinding = ElectionAppUserControl.VotingRuleEnum.SessionRule
            End Select
            ' Runs on every assignment, including one that repeats the current option, and before
            ' the option's own change notification is raised.
            PopulateVotingRuleControls(rulebinding)
            NotifyPropertyChanged("CurrentVotingRuleOption")
        End Set
    End Property

    ''' <summary>
    ''' Returns the first question whose IsSelected is true, or else the first question in the list.
    ''' Enumerable.First throws if the list is empty, and the LINQ calls throw if _questionList is
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property SelectedQstn As ElectionQuestion
        Get
            Return If(_questionList.FirstOrDefault(Function(q) q.IsSelected), _questionList.First)
        End Get
    End Property

    Public Property SessionName As String
        Get
            Return _SessionName
        End Get
        Set(value As String)
            _SessionName = value
            NotifyPropertyChanged("SessionName")
        End Set
    End Property

    ''' <summary>
    ''' The text depends only on whether the colour equals "red". Any other value, including
    ''' Nothing, shows "Connected". The text property's notification is raised before this
    ''' property's own.
    ''' </summary>
    Public Property BaseIndicatorColor As String
        Get
            Return _BaseIndicatorColor
        End Get
        Set(value As String)
            _BaseIndicatorColor = value
            If value = "red" Then
                BaseIndicatorText = "Disconnected"
            Else
                BaseIndicatorText = "Connected"
            End If
            NotifyPropertyChanged("BaseIndicatorColor")
        End Set
    End Property

    Public Property ConnectedBasesCount As Integer
        Get
            Return _ConnectedBasesCount
        End Get
        Set(value As Integer)
            _ConnectedBasesCount = value
            NotifyPropertyChanged("ConnectedBasesCount")
        End Set
    End Property

    Public Property MonitorInterference As Boolean
        Get
            Return _MonitorInterference
        End Get
        Set(value As Boolean)
            _MonitorInterference = value
            NotifyPropertyChanged("MonitorInterference")
        End Set
    End Property

    Public Property IsInterferenceDetected As Boolean
        Get
            Return _IsInterferenceDetected
        End Get
        Set(value As Boolean)
            _IsInterferenceDetected = value
            NotifyPropertyChanged("IsInterferenceDetected")
        End Set
    End Property

    Public Property BaseIndicatorText As String
        Get
            Return _BaseIndicatorText
        End Get
        Set(value As String)
            _BaseIndicatorText = value
            NotifyPropertyChanged("BaseIndicatorText")
        End Set
    End Property

    ''' <summary>
    ''' Validity is worked out from the incoming value before it is stored. Nothing or "" makes
    ''' IsValidSessionName false, but a name made only of spaces still counts as valid.
    ''' </summary>
    Public Property EditedSessionName As String
        Get
            Return _EditedSessionName
        End Get
        Set(value As String)
            IsValidSessionName = Not String.IsNullOrEmpty(value)
            _EditedSessionName = value
            NotifyPropertyChanged("EditedSessionName")
        End Set
    End Property

    ''' <summary>
    ''' Also raises change notifications for IsIndicatorOn and OfflineSession so that bindings to
    ''' those names re-read them after the hybrid flag changes.
    ''' </summary>
    Public Property HybridSession As Boolean
        Get
            Return _HybridSession
        End Get
        Set(value As Boolean)
            _HybridSession = value

            NotifyPropertyChanged("HybridSession")
            NotifyPropertyChanged("IsIndicatorOn")
            NotifyPropertyChanged("OfflineSession")
        End Set
    End Property

    ''' <summary>
    ''' The four rule radio flags are independent fields. Setting one here does not clear the
    ''' others, so callers must keep exactly one set themselves.
    ''' </summary>
    Public Property SessionRuleRadio As Boolean
        Get
            Return _SessionRuleRadio
        End Get

        Set(ByVal value As Boolean)
            _SessionRuleRadio = value
            NotifyPropertyChanged("SessionRuleRadio")
        End Set
    End Property

    Public Property SimpleMajorityRuleRadio As Boolean
        Get
            Return _SimpleMajorityRuleRadio
        End Get

        Set(ByVal value As Boolean)
            _SimpleMajorityRuleRadio = value
            NotifyPropertyChanged("SimpleMajorityRuleRadio")
        End Set
    End Property

    Public Property TwoByThreeRuleRadio As Boolean
        Get
            Return _TwoByThreeRuleRadio
        End Get

        Set(ByVal value As Boolean)
            _TwoByThreeRuleRadio = value
            NotifyPropertyChanged("TwoByThreeRuleRadio")
        End Set
    End Property

    Public Property CustomRuleRadio As Boolean
        Get
            Return _CustomRuleRadio
        End Get

        Set(ByVal value As Boolean)
            _CustomRuleRadio = value
            NotifyPropertyChanged("CustomRuleRadio")
        End Set
    End Property

    Public Property EnableCustomRule As Boolean
        Get
            Return _EnableCustomRule
        End Get

        Set(ByVal value As Boolean)
            _EnableCustomRule = value
            NotifyPropertyChanged("EnableCustomRule")
        End Set
    End Property

    Public Property ReviewEnabled As Boolean
        Get
            Return _ReviewEnabled
        End Get
        Set(value As Boolean)
            _ReviewEnabled = value
            NotifyPropertyChanged("ReviewEnabled")
        End Set
    End Property

    Public Property IsCustomSubRulePercent As Boolean
        Get
            Return _IsCustomSubRulePercent
        End Get
        Set(value As Boolean)
            _IsCustomSubRulePercent = value
            NotifyPropertyChanged("IsCustomSubRulePercent")
        End Set
    End Property

    Public Property IsCustomSubRuleNumber As Boolean
        Get
            Return _IsCustomSubRuleNumber
        End Get
        Set(value As Boolean)
            _IsCustomSubRuleNumber = value
            NotifyPropertyChanged("IsCustomSubRuleNumber")
        End Set
    End Property

    Public Property ShowExceptionMessage As Boolean
        Get
            Return _ShowExceptionMessage
        End Get
        Set(ByVal value As Boolean)
            _ShowExceptionMessage = value
            NotifyPropertyChanged("ShowExceptionMessage")
        End Set
    End Property

    Public Property OperationInProgress As Operation
        Get
            Return _OperationInProgress
        End Get
        Set(value As Operation)
            _OperationInProgress = value
            NotifyPropertyChanged("OperationInProgress")
        End Set
    End Property

    ''' <summary>
    ''' Hides the voting rule settings for both the session-rule question and the current question
    ''' before clearing the current question. The order matters because the current reference is
    ''' lost once it is set to Nothing. CanManualMemoryCleanup is then refreshed because it reads
    ''' _currentElectionQuestion.
    ''' </summary>
    Public Sub ResetCurrentQuestion()
        SetIsVotingRulesSettingsShown(SelectedQuestionForSessionRule, False)
        SetIsVotingRulesSettingsShown(_currentElectionQuestion, False)
        _currentElectionQuestion = Nothing
        RefreshManualMemoryCleanupAvailability()
    End Sub

    Public Property ShowQuestionAddButton As Boolean
        Get
            Return _ShowQuestionAddButton
        End Get

        Set(ByVal value As Boolean)
            _ShowQuestionAddButton = value
            NotifyPropertyChanged("ShowQuestionAddButton")
        End Set
    End Property

    Public Property ShowQuestionEditButton As Boolean
        Get
            Return _ShowQuestionEditButton
        End Get

        Set(ByVal value As Boolean)
            _ShowQuestionEditButton = value
            NotifyPropertyChanged("ShowQuestionEditButton")
        End Set
    End Property

    Public Property IsAgendaTextBoxFocused As Boolean
        Get
            Return _IsAgendaTextBoxFocused
        End Get
        Set(value As Boolean)
            _IsAgendaTextBoxFocused = value
            NotifyPropertyChanged("IsAgendaTextBoxFocused")
        End Set
    End Property

#End Region

#Region "Commands"

    ''' <summary>
    ''' Does nothing while the session name is being edited or the agenda text box has focus.
    ''' Otherwise it updates the questions' polling state and raises PollStopEventConfirmation, and
    ''' does not stop the poll itself. Exceptions are passed to HandleException with True.
    ''' </summary>
    Public Sub StopPollingCommand_Handler(questionObj As ElectionQuestion)
        Try
            If (IsEditingSessionName OrElse IsAgendaTextBoxFocused) Then
                Exit Sub
            End If
            SetQuestionPollingState()
            RaiseEvent PollStopEventConfirmation()
        Catch ex As Exception
            HandleException(ex, "StopPollingCommand_Handler()", True)
        End Try
    End Sub

    ''' <summary>
    ''' Only raises PollStopInProjectorEvent. The stop itself is carried out by whoever handles that
    ''' event.
    ''' </summary>
    Public Sub StopPolling()
        Try
            RaiseEvent PollStopInProjectorEvent()
        Catch ex As Exception
            HandleException(ex, "StopPollingCommand_Handler()", True)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the key event unchanged to PreviewKeyDownEvent subscribers, which may mark it
    ''' handled through the same arguments object.
    ''' </summary>
    Public Sub PreviewKeyDownEvent_Handler(e As KeyEventArgs)
        Try
            RaiseEvent PreviewKeyDownEvent(e)
        Catch ex As Exception
            HandleException(ex, "StopPollingCommand_Handler()", True)
        End Try
    End Sub

    ''' <summary>
    ''' Same forwarding as the handler above, but to PreviewAKeyDownEvent subscribers.
    ''' </summary>
    Public Sub PreviewAKeyDownEvent_Handler(e As KeyEventArgs)
        Try
            RaiseEvent PreviewAKeyDownEvent(e)
        Catch ex As Exception
            HandleException(ex, "StopPollingCommand_Handler()", True)
        End Try
    End Sub

    ''' <summary>
    ''' Only the first question found with status InProgress is set back to NotYetPolled. A second
    ''' in-progress question would keep its status. PollStopEvent is raised even when no list is
    ''' loaded. The selection is then re-evaluated and the cleanup flag refreshed. Exceptions here
    ''' go to HandleException with False, unlike the command handlers above, which pass True.
    ''' </summary>
    Public Sub StopPoll()
        Try
            If (QuestionList IsNot Nothing) Then
                Dim _question As ElectionQuestion = QuestionList.FirstOrDefault(Function(q) q.Status = ElectionAppEnums.VotingStatus.InProgress)
                If (_question IsNot Nothing) Then
                    _question.Status = ElectionAppEnums.VotingStatus.NotYetPolled
                End If
            End If
            RaiseEvent PollStopEvent()
            QuestionListSelectionChanged()

            NotifyPropertyChanged("CanManualMemoryCleanup")
        Catch ex As Exception
            HandleException(ex, "StopPoll()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Undoes setVotingGridSpeakerQueueProperties for the current question and unblocks every
    ''' question in the list. _currentElectionQuestion and QuestionList must both be set, because
    ''' they are used without Nothing checks or a Try block.
    ''' </summary>
    Public Sub StopVotingGridSpeakerQueue()
        _currentElectionQuestion.VotingGridSpeakerQueue = False
        _currentElectionQuestion.PollingInProgress = False
        _currentElectionQuestion.IsSelected = False
        For Each q As ElectionQuestion In QuestionList
            q.IsBlocked = False
        Next
        NotifyPropertyChanged("CanManualMemoryCleanup")
    End Sub

    ''' <summary>
    ''' Deselects every question so that only the current one ends up selected, then marks it as
    ''' polling in the speaker queue and blocks the questions. Because the current question now has
    ''' PollingInProgress set, CanManualMemoryCleanup evaluates to False until the queue is stopped.
    ''' </summary>
    Public Sub setVotingGridSpeakerQueueProperties()
        For Each q As ElectionQuestion In _questionList
            q.IsSelected = False
        Next
        _currentElectionQuestion.VotingGridSpeakerQueue = True
        _currentElectionQuestion.PollingInProgress = True
        _currentElectionQuestion.IsSelected = True
        BlockQuestions()
        NotifyPropertyChanged("CanManualMemoryCleanup")
    End Sub
#End Region

#Region "Topic"

    Public Property QuestionText As String
        Get
            Return _QuestionText
        End Get

        Set(value As String)
            _QuestionText = value
            NotifyPropertyChanged("QuestionText")
        End Set
    End Property

#End Region

#Region "Voting Rule Region"

    Public Property ShowVotingRuleSection As Boolean
        Get
            Return _ShowVotingRuleSection
        End Get

        Set(value As Boolean)
            _ShowVotingRuleSection = value
            NotifyPropertyChanged("ShowVotingRuleSection")
        End Set
    End Property

    ''' <summary>
    ''' The stored value is whatever GetSpecifiedPartOfDecimal returns for the input and 7, so it
    ''' can differ from what was typed. The notification makes the bound box show the normalised
    ''' text.
    ''' </summary>
    Public Property VotingRuleUserDefinedValueText As String
        Get
            Return _VotingRuleUserDefinedValueText
        End Get
        Set(value As String)
            _VotingRuleUserDefinedValueText = NumericInputHelper.GetSpecifiedPartOfDecimal(value, 7)
            NotifyPropertyChanged("VotingRuleUserDefinedValueText")
        End Set
    End Property

    Public Property IgnoreNonVoters As Boolean
        Get
            Return _IgnoreNonVoters
        End Get
        Set(ByVal value As Boolean)
            _IgnoreNonVoters = value
            NotifyPropertyChanged("IgnoreNonVoters")
        End Set
    End Property

    ''' <summary>
    ''' Shared, so every QuestionViewModel instance reads and writes the same VotingRule. It starts
    ''' as a new VotingRule, and its setter raises no change notification.
    ''' </summary>
    Private Shared _SessionVotingRule As VotingRule = New VotingRule
    Shared Property SessionVotingRule As VotingRule
        Get
            Return _SessionVotingRule
        End Get
        Set(value As VotingRule)
            _SessionVotingRule = value
        End Set
    End Property
#End Region

    Public Property VoteOverwrite As Boolean
        Get
            Return _VoteOverwrite
        End Get
        Set(value As Boolean)
            _VoteOverwrite = value
            NotifyPropertyChanged("VoteOverwrite")
        End Set
    End Property

    ''' <summary>
    ''' Also notifies CanManualMemoryCleanup, because that computed property reads IsPolling.
    ''' </summary>
    Public Property IsPolling As Boolean
        Get
            Return _IsPolling
        End Get

        Set(ByVal value As Boolean)
            _IsPolling = value
            NotifyPropertyChanged("IsPolling")
            NotifyPropertyChanged("CanManualMemoryCleanup")
        End Set
    End Property

    ''' <summary>
    ''' True only when no poll is running, the current question is absent or is not a pre-vote, and
    ''' the list is absent or has no question that is polling or InProgress. For example, with
    ''' IsPolling False, no current question and one question whose Status is InProgress, the result
    ''' is False. Because the value is computed, any change to these inputs must raise its
    ''' notification.
    ''' </summary>
    Public ReadOnly Property CanManualMemoryCleanup As Boolean
        Get
            Return (Not IsPolling AndAlso
                (_currentElectionQuestion Is Nothing OrElse Not _currentElectionQuestion.IsPreVote) AndAlso
                (_questionList Is Nothing OrElse Not _questionList.Any(Function(q) (q.PollingInProgress OrElse q.Status = ElectionAppEnums.VotingStatus.InProgress))))
        End Get
    End Property

    ''' <summary>
    ''' Public hook so that code changing question states elsewhere can make bindings re-read
    ''' CanManualMemoryCleanup.
    ''' </summary>
    Public Sub RefreshManualMemoryCleanupAvailability()
        NotifyPropertyChanged("CanManualMemoryCleanup")
    End Sub

    ''' <summary>
    ''' _questions is pointed at the same collection instance as _questionList. The follow-up calls
    ''' run only after both fields refer to the new collection, so the count reset, the
    ''' change-handler subscription, the clear-button state and the index update all apply to it.
    ''' </summary>
    Public Property QuestionList As ObservableCollection(Of ElectionQuestion)
        Get
            Return _questionList
        End Get
        Set(value As ObservableCollection(Of ElectionQuestion))
            _questionList = value
            _questions = _questionList
            ResetQuestionCount()
            SetQuestionsCollectionChangeHandler()
            UpdateIsClearQuestionsEnabled()
            UpdateQuestionIndex()
            NotifyPropertyChanged("QuestionList")
        End Set
    End Property

    Public Property PolledQuestionCount As Double
        Get
            Return _PolledQuestionCount
        End Get
        Set(value As Double)
            _PolledQuestionCount = value
            NotifyPropertyChanged("PolledQuestionCount")
        End Set
    End Property

    Public Property SelectionMode As String
        Get
            Return _SelectionMode
        End Get
        Set(value As String)
            _SelectionMode = value
            NotifyPropertyChanged("SelectionMode")
        End Set
    End Property

    Public Property UnPolledQuestionCount As Double
        Get
            Return _UnPolledQuestionCount
        End Get
        Set(value As Double)
            _UnPolledQuestionCount = value
            NotifyPropertyChanged("UnPolledQuestionCount")
        End Set
    End Property

    Public Property IsMultiVoteEnabled As Boolean
        Get
            Return _IsMultiVoteEnabled
        End Get
        Set(ByVal value As Boolean)
            _IsMultiVoteEnabled = value
            NotifyPropertyChanged("IsMultiVoteEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Keeps only what GetNumericLettersFrom returns for the input. If that is empty or its value
    ''' is below 1, for example "0", the Integer 1 is stored and converted to the string "1". A
    ''' digit string outside the Integer range makes CInt throw an OverflowException.
    ''' </summary>
    Public Property MaxVotesCount As String
        Get
            Return _MaxVotesCount
        End Get
        Set(ByVal value As String)
            _MaxVotesCount = NumericInputHelper.GetNumericLettersFrom(value)
            If String.IsNullOrEmpty(_MaxVotesCount) OrElse CInt(_MaxVotesCount) < 1 Then
                _MaxVotesCount = 1
            End If
            NotifyPropertyChanged("MaxVotesCount")
        End Set
    End Property

    Public Property AllowRepeatSelection As Boolean
        Get
            Return _AllowRepeatSelection
        End Get
        Set(ByVal value As Boolean)
            _AllowRepeatSelection = value
            NotifyPropertyChanged("AllowRepeatSelection")
        End Set
    End Property

    ''' <summary>
    ''' Unlike the neighbouring properties, the setter raises no change notification. It is normally
    ''' changed through MultiVoteResponseTypeOption.
    ''' </summary>
    Public Property IsFixedVotesRequired As Boolean
        Get
            Return _IsFixedVotesRequired
        End Get
        Set
            _IsFixedVotesRequired = Value
        End Set
    End Property

    ''' <summary>
    ''' Option1 means no fixed number of votes and Option2 means a fixed number is required. Any
    ''' other option leaves IsFixedVotesRequired unchanged but is still stored and notified.
    ''' </summary>
    Public Property MultiVoteResponseTypeOption As RadioOptions
        Get
            Return _MultiVoteResponseTypeOption
        End Get
        Set(ByVal value As RadioOptions)
            Select Case value
                Case RadioOptions.Option1
                    IsFixedVotesRequired = False
                Case RadioOptions.Option2
                    IsFixedVotesRequired = True
            End Select
            _MultiVoteResponseTypeOption = value
            NotifyPropertyChanged("MultiVoteResponseTypeOption")
        End Set
    End Property

    Public Property EnableMultiVoteSettings As Boolean
        Get
            Return _EnableMultiVoteSettings
        End Get

        Set(ByVal value As Boolean)
            _EnableMultiVoteSettings = value
            NotifyPropertyChanged("EnableMultiVoteSettings")
        End Set
    End Property

#Region "Datagrid Error Handling"

    Public Property ShowImportExceptionMsg As Boolean
        Get
            Return _ShowImportExceptionMsg
        End Get

        Set(ByVal value As Boolean)
            _ShowImportExceptionMsg = value
            NotifyPropertyChanged("ShowImportExceptionMsg")
        End Set
    End Property

    Public Property ImportExceptionMessage As String
        Get
            Return _ImportExceptionMessage
        End Get

        Set(ByVal value As String)
            _ImportExceptionMessage = value
            NotifyPropertyChanged("ImportExceptionMessage")
        End Set
    End Property

    Public Property IsClearQuestionsEnabled As Boolean
        Get
            Return _IsClearQuestionsEnabled
        End Get

        Set(ByVal value As Boolean)
            _IsClearQuestionsEnabled = value
            NotifyPropertyChanged("IsClearQuestionsEnabled")
        End Set
    End Property

    Public Property IsEditingSessionName As Boolean
        Get
            Return _IsEditingSessionName
        End Get
        Set(value As Boolean)
            _IsEditingSessionName = value
            NotifyPropertyChanged("IsEditingSessionName")
        End Set
    End Property


    Public Property IsValidSessionName As Boolean
        Get
            Return _IsValidSessionName
        End Get
        Set(value As Boolean)
            _IsValidSessionName = value
            NotifyPropertyChanged("IsValidSessionName")
        End Set
    End Property


#End Region

    Public Property TopicActions As TopicActionsViewModel
        Get
            Return _TopicActions
        End Get
        Set(ByVal value As TopicActionsViewModel)
            _TopicActions = value
            NotifyPropertyChanged("TopicActions")
        End Set
    End Property

    ''' <summary>
    ''' Copies the flag onto every question loaded at the time of the assignment. Questions added to
    ''' the list later are not touched here.
    ''' </summary>
    Public Property IsAnonymousSession As Boolean
        Get
            Return _IsAnonymousSession
        End Get
        Set(ByVal value As Boolean)
            _IsAnonymousSession = value
            SetIsAnonymous(value)
            NotifyPropertyChanged("IsAnonymousSession")
        End Set
    End Property

    ''' <summary>
    ''' Skips the loop when no list is loaded or it is empty. Otherwise it sets IsAnonymousPoll on
    ''' each question to the same value.
    ''' </summary>
    Private Sub SetIsAnonymous(ByVal value As Boolean)
        If (QuestionList IsNot Nothing AndAlso QuestionList.Count <> 0) Then
            For Each q In QuestionList
                q.IsAnonymousPoll = value
            Next
        End If
    End Sub

    Public Property AutoPreview As Boolean
        Get
            Return _AutoPreview
        End Get
        Set(value As Boolean)
            _AutoPreview = value
            NotifyPropertyChanged("AutoPreview")
        End Set
    End Property

    ''' <summary>
    ''' OnOnlineSessionChanged runs after the field is stored and before any notification, so it
    ''' sees the new value. IsIndicatorOn and OfflineSession are then notified as well, as in
    ''' HybridSession.
    ''' </summary>
    Public Property OnlineSession As Boolean
        Get
            Return _OnlineSession
        End Get
        Set(ByVal value As Boolean)
            _OnlineSession = value
            OnOnlineSessionChanged()
            NotifyPropertyChanged("OnlineSession")
            NotifyPropertyChanged("IsIndicatorOn")
            NotifyPropertyChanged("OfflineSession")
        End Set
    End Property

    ''' <summary>
    ''' Stored and notified separately from OnlineSession. Changing it does not change whether the
    ''' session is online.
    ''' </summary>
    Public Property EnableOnlineSession As Boolean
        Get
            Return _EnableOnlineSession
        End Get
        Set(value As Boolean)
            _EnableOnlineSession = value
            NotifyPropertyChanged("EnableOnlineSession")
        End Set
    End Property

    Public Property HasPolled As Boolean
        Get
            Return _HasPolled
        End Get
        Set(value As Boolean)
            _HasPolled = value
            NotifyPropertyChanged("HasPolled")
        End Set
    End Property

    Public Property SessionStatus As SessionStatus
        Get
            Return _SessionStatus
        End Get

        Set(ByVal value As SessionStatus)
            _SessionStatus = value
            NotifyPropertyChanged("SessionStatus")
        End Set
    End Property

    ''' <summary>
    ''' SessionType and PolledSessionType below are independent fields. Setting one never updates
    ''' the other.
    ''' </summary>
    Public Property SessionType As SessionTypeEnum
        Get
            Return _SessionType
        End Get

        Set(ByVal value As SessionTypeEnum)
            _SessionType = value
            NotifyPropertyChanged("SessionType")
        End Set
    End Property

    Public Property PolledSessionType As SessionTypeEnum
        Get
            Return _PolledSessionType
        End Get

        Set(ByVal value As SessionTypeEnum)
            _PolledSessionType = value
            NotifyPropertyChanged("PolledSessionType")
        End Set
    End Property

#End Region

End Class
