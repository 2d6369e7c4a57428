' Holds one election question as a bindable model: most setters store a value and raise
' PropertyChanged with a literal property name. The Status setter also raises the names of the
' read-only values worked out from the status, and it sets PollingInProgress. HasPolled,
' IsAnswerGrid, CanReVote and StatusString are computed on every read from the status, grid type,
' pre-vote flag, answers and winner, so views see changes only through those notifications. A
' second group of members caches where a saved poll state lives, so the live QuestionState
' reference can be dropped and later told apart from a question that never had one. ResetQuestion
' returns the polling side to its starting values, Clone builds a new question member by member,
' and GeneralElectionQuestion is a flat, field-only shape for serialization.
Imports System.ComponentModel
''' <summary>
''' This represents a question that can be asked for an election.
''' </summary>
Public Class ElectionQuestion
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Setters in this class pass the name as a literal string; the CallerMemberName default only
    ''' fills in when the call gives no argument.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<System.Runtime.CompilerServices.CallerMemberName> Optional ByVal PropertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
    ''' <summary>
    ''' Default rule: a percentage sub-rule with DefinedPassPercentag 51, non-voters ignored and the
    ''' session rule selected. Clone starts from this rule and then replaces it with a copy of the
    ''' source question's rule.
    ''' </summary>
    Public Sub New()
        VotingRule = New VotingRule
        VotingRule.IsCustomSubRulePercent = True
        VotingRule.IsCustomSubRuleNumber = False
        VotingRule.DefinedPassPercentag = 51
        VotingRule.IgnoreNonVoters = True
        VotingRule.Rule = ElectionAppUserControl.VotingRuleEnum.SessionRule
    End Sub
    ''' <summary>
    ''' Keeps the two sub-rule flags opposite. True gives the percent sub-rule and False gives the
    ''' number sub-rule; for example, New ElectionQuestion(False) sets IsCustomSubRuleNumber to True
    ''' and IsCustomSubRulePercent to False. The flag is also passed to the VotingRule constructor,
    ''' and the other defaults match the parameterless constructor.
    ''' </summary>
    Public Sub New(_IsCustomSubRulePercent As Boolean)
        VotingRule = New VotingRule(_IsCustomSubRulePercent)
        VotingRule.IsCustomSubRulePercent = _IsCustomSubRulePercent
        VotingRule.IsCustomSubRuleNumber = Not _IsCustomSubRulePercent
        VotingRule.DefinedPassPercentag = 51
        VotingRule.IgnoreNonVoters = True
        VotingRule.Rule = ElectionAppUserControl.VotingRuleEnum.SessionRule

    End Sub
    Private _id As Integer
    Public Property Id As Integer
        Get
            Return _id
        End Get
        Set(ByVal value As Integer)
            _id = value
            NotifyPropertyChanged("Id")
        End Set
    End Property
    Private _index As Integer
    Public Property index As Integer
        Get
            Return _index
        End Get
        Set(ByVal value As Integer)
            _index = value
            NotifyPropertyChanged("index")
        End Set
    End Property
    Private _Title As String
    Public Property Title As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
            ' Each title assignment also refreshes TitleWithoutSpace, so the two stay in step
            ' unless TitleWithoutSpace is later set on its own.
            TitleWithoutSpace = value
            NotifyPropertyChanged("Title")
        End Set
    End Property
    Private _notes As String
    ''' <summary>
    ''' Has no change notification, so a bound view is not refreshed when notes changes;
    ''' ResetQuestion sets it to an empty string.
    ''' </summary>
    Public Property notes As String
        Get
            Return _notes
        End Get
        Set(ByVal value As String)
            _notes = value
        End Set
    End Property

    Private _EditorName As String = String.Empty
    Public Property EditorName As String
        Get
            Return _EditorName
        End Get
        Set(ByVal value As String)
            _EditorName = value
            NotifyPropertyChanged("EditorName")
        End Set
    End Property
    Private _initials As String = String.Empty
    Public Property initials As String
        Get
            Return _initials
        End Get
        Set(ByVal value As String)
            _initials = value
            NotifyPropertyChanged("initials")
        End Set
    End Property
    Private _isAnonymousPoll As Boolean = False
    Public Property IsAnonymousPoll As Boolean
        Get
            Return _isAnonymousPoll
        End Get
        Set(ByVal value As Boolean)
            _isAnonymousPoll = value
            NotifyPropertyChanged("isAnonymousPoll")
        End Set
    End Property
    Private _isPolledTopicReSaved As Boolean = False
    Public Property isPolledTopicReSaved As Boolean
        Get
            Return _isPolledTopicReSaved
        End Get
        Set(ByVal value As Boolean)
            _isPolledTopicReSaved = value
            NotifyPropertyChanged("isPolledTopicReSaved")
        End Set
    End Property
    ''' <summary>
    ''' Read by IsAnswerGrid, CanReVote and ClearQuestionStateReference.
    ''' </summary>
    Public ReadOnly Property HasPolled As Boolean
        Get
            ' True only for a status that is none of NotYetPolled, InProgress and Stopped. The And
            ' operator evaluates all three comparisons; this reads the field, so the Status setter
            ' must raise the HasPolled notification itself.
            Return _Status <> VotingStatus.NotYetPolled And _Status <> VotingStatus.InProgress And _Status <> VotingStatus.Stopped
        End Get
    End Property
    Private _VotingGridSpeakerQueue As Boolean = False
    Public Property VotingGridSpeakerQueue As Boolean
        Get
            Return _VotingGridSpeakerQueue
        End Get
        Set(ByVal value As Boolean)
            _VotingGridSpeakerQueue = value
            NotifyPropertyChanged("VotingGridSpeakerQueue")
        End Set
    End Property
    Private _IsBlocked As Boolean
    Public Property IsBlocked As Boolean
        Get
            Return _IsBlocked
        End Get
        Set(ByVal value As Boolean)
            _IsBlocked = value
            NotifyPropertyChanged("IsBlocked")
        End Set
    End Property

    Private _IsPreviewAvailable As Boolean = True
    Public Property IsPreviewAvailable As Boolean
        Get
            Return _IsPreviewAvailable
        End Get
        Set(value As Boolean)
            _IsPreviewAvailable = value
            NotifyPropertyChanged("IsPreviewAvailable")
        End Set
    End Property
    Private _PollingInProgress As Boolean
    Public Property PollingInProgress As Boolean
        Get
            Return _PollingInProgress
        End Get
        Set(value As Boolean)
            _PollingInProgress = value
            NotifyPropertyChanged("PollingInProgress")
        End Set
    End Property
    Private _IsReviewing As Boolean = False
    Public Property IsReviewing As Boolean
        Get
            Return _IsReviewing
        End Get
        Set(value As Boolean)
            _IsReviewing = value
            NotifyPropertyChanged("IsReviewing")
        End Set
    End Property
    Private _VotingRule As VotingRule
    Public Property VotingRule As VotingRule
        Get
            Return _VotingRule
        End Get
        Set(value As VotingRule)
            ' A Nothing value is ignored without raising a notification. Because both constructors
            ' assign a rule, this property can then be replaced but not cleared.
            If value IsNot Nothing Then
                _VotingRule = value
                NotifyPropertyChanged("VotingRule")
            End If
        End Set
    End Property
    Private _IsEditable As Boolean = True
    Public Property IsEditable As Boolean
        Get
            Return _IsEditable
        End Get
        Set(value As Boolean)
            _IsEditable = value
            NotifyPropertyChanged("IsEditable")
        End Set
    End Property

    Private _Status As VotingStatus = VotingStatus.NotYetPolled
    Public Property Status As VotingStatus
        Get
            Return _Status
        End Get
        Set(ByVal value As VotingStatus)
            _Status = value
            ' Notifies each computed property that reads _Status, so bound views read them again
            ' after a status change.
            NotifyPropertyChanged("Status")
            NotifyPropertyChanged("StatusString")
            NotifyPropertyChanged("HasPolled")
            NotifyPropertyChanged("IsAnswerGrid")
            NotifyPropertyChanged("CanReVote")
            ' PollingInProgress follows the status: it is True only for InProgress. For example,
            ' setting Stopped makes it False even if it had been set to True directly, and that
            ' setter raises its own notification.
            If value = VotingStatus.InProgress Then
                PollingInProgress = True
            Else
                PollingInProgress = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' This indicates whether the question should merge question answers in its grid and show the legend.
    ''' </summary>
    Public ReadOnly Property IsAnswerGrid As Boolean
        Get
            ' Uses And rather than AndAlso, so all four terms, including the shared
            ' ElectionAppUserControl.CanResume, are read on every call. The result is True only
            ' when the question uses the answers grid, has polled, is not a pre-vote and CanResume
            ' is True.
            If Me.VotingGridType = VotingGridTypeEnum.AnswersGrid _
            And Me.HasPolled _
            And Not Me.IsPreVote _
            And ElectionAppUserControl.CanResume Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Ability to revote for this question.  This is more helpful for questions that are answers grid.
    ''' </summary>
    Public ReadOnly Property CanReVote As Boolean
        Get
            If Me.VotingGridType <> VotingGridTypeEnum.AnswersGrid Then
                Return False
            ElseIf Not Me.HasPolled Then
                Return False
            ElseIf Me.IsPreVote Then
                Return False
            ElseIf (If(Me.Answers IsNot Nothing, Me.Answers.Count, 0) <= 2 AndAlso Me._Status = VotingStatus.Passed AndAlso Me._IsRunoffPending = False) Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property
    Private _IsRunoffPending As Boolean = False
    Public Property IsRunoffPending As Boolean
        Get
            Return _IsRunoffPending
        End Get
        Set(value As Boolean)
            _IsRunoffPending = value
            NotifyPropertyChanged("IsRunoffPending")
            ' CanReVote reads this flag, so its notification is raised here too.
            NotifyPropertyChanged("CanReVote")
        End Set
    End Property

    Private _IsPreVote As Boolean = False
    Public Property IsPreVote As Boolean
        Get
            Return _IsPreVote
        End Get
        Set(value As Boolean)
            _IsPreVote = value
            NotifyPropertyChanged("IsPreVote")
        End Set
    End Property
    ''' <summary>
    ''' Provides a tag surrounded string to denote the current status of the question.
    ''' It is not to be mutated from the setter. Since a <c>Question</c> in changing <c>Status</c>
    ''' will need to mutate the logic resides in the getter.
    ''' </summary>
    ''' <value>The string to show</value>
    ''' <returns>Return a string value capturing the current question state</returns>
    Public ReadOnly Property StatusString As String
        Get
            Dim ResultString = String.Empty

            ' We can have different kinds of winners when in what I am calling "Answer grid mode"
            If Me.VotingGridType = VotingGridTypeEnum.AnswersGrid AndAlso Me.Winner IsNot Nothing Then
                ResultString = Me.Winner
            ElseIf _Status = VotingStatus.NotYetPolled Then ' Should remain empty
            Else
                If _Status = VotingStatus.Passed Then
                    ResultString = "Passed"
                Else
                    ' Other statuses show their enum member name; for example, Stopped becomes
                    ' "[Stopped]" after FormatAsTag.
                    ResultString = _Status.ToString
                End If
            End If
            Return FormatAsTag(ResultString)
        End Get
    End Property

    ''' <summary>
    ''' Takes a string and converts it to a string encased into [str] format.
    ''' </summary>
    ''' <param name="str">The original string</param>
    ''' <returns>(String) Returns an enclosed [s] format.</returns>
    Private Function FormatAsTag(str As String) As String
        Dim ResultString As String = str

        ' Empty or Nothing input is returned unchanged, so callers never get a bare "[]"; for
        ' example, "Passed" becomes "[Passed]".
        If Not String.IsNullOrEmpty(str) Then
            ResultString = "[" & str & "]"
        End If
        Return ResultString
    End Function

    Private _QuestionState As QuestionState
    Public Property QuestionState As QuestionState
        Get
            Return _QuestionState
        End Get
        Set(ByVal value As QuestionState)
            ' QuestionState and the cached QuestionState values below raise no notifications.
            _QuestionState = value
        End Set
    End Property

    Private _QuestionStateStorageKey As String = String.Empty
    Public Property QuestionStateStorageKey As String
        Get
            Return _QuestionStateStorageKey
        End Get
        Set(value As String)
            _QuestionStateStorageKey = value
        End Set
    End Property

    ''' <summary>
    ''' -1 means no slide ordinal is cached. ClearQuestionStateReference treats any value of 0 or
    ''' more as a saved location.
    ''' </summary>
    Private _QuestionStatePollSlideOrdinal As Integer = -1
    Public Property QuestionStatePollSlideOrdinal As Integer
        Get
            Return _QuestionStatePollSlideOrdinal
        End Get
        Set(value As Integer)
            _QuestionStatePollSlideOrdinal = value
        End Set
    End Property

    Private _QuestionStateIsScreenShotSaved As Boolean = False
    Public Property QuestionStateIsScreenShotSaved As Boolean
        Get
            Return _QuestionStateIsScreenShotSaved
        End Get
        Set(value As Boolean)
            _QuestionStateIsScreenShotSaved = value
        End Set
    End Property

    Private _IsQuestionStateUnloaded As Boolean = False
    Public Property IsQuestionStateUnloaded As Boolean
        Get
            Return _IsQuestionStateUnloaded
        End Get
        Set(value As Boolean)
            ' Set by ClearQuestionStateReference; ApplyQuestionStateMetadata and ResetQuestion put
            ' it back to False.
            _IsQuestionStateUnloaded = value
        End Set
    End Property

    ''' <summary>
    ''' Copies the key, slide ordinal and screenshot flag out of a state object into this question's
    ''' own fields, so they stay readable after the reference is dropped. It does not store the
    ''' state itself in QuestionState. A Nothing state leaves everything unchanged, and a Nothing
    ''' key is stored as an empty string.
    ''' </summary>
    Public Sub ApplyQuestionStateMetadata(state As QuestionState, storageKey As String)
        If state Is Nothing Then Return

        QuestionStateStorageKey = If(storageKey, String.Empty)
        QuestionStatePollSlideOrdinal = state.PollSlideOrdinal
        QuestionStateIsScreenShotSaved = state.isScreenShotSaved
        IsQuestionStateUnloaded = False
    End Sub

    ''' <summary>
    ''' Uses the live state's ordinal when a state is attached. Otherwise it returns the cached
    ''' ordinal, which is -1 when nothing was cached.
    ''' </summary>
    Public Function GetQuestionStateOrdinal() As Integer
        If Me.QuestionState IsNot Nothing Then
            Return Me.QuestionState.PollSlideOrdinal
        End If

        Return QuestionStatePollSlideOrdinal
    End Function

    ''' <summary>
    ''' Drops the live state and marks it unloaded only if the question has polled and a cached key
    ''' or ordinal can locate it again. For example, a polled question with ordinal 3 and no key
    ''' gives True, and GetQuestionStateOrdinal then returns 3. A question that has not yet polled
    ''' gives False whatever is cached.
    ''' </summary>
    Public Sub ClearQuestionStateReference()
        Me.QuestionState = Nothing
        IsQuestionStateUnloaded = HasPolled AndAlso (Not String.IsNullOrEmpty(QuestionStateStorageKey) OrElse QuestionStatePollSlideOrdinal >= 0)
    End Sub
    Private _IsSelected As Boolean
    Public Property IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            _IsSelected = value
            NotifyPropertyChanged("IsSelected")
        End Set
    End Property

    Private _SpeakersQueueResult As Dictionary(Of String, Voter)
    Public Property SpeakersQueueResult As Dictionary(Of String, Voter)
        Get
            Return _SpeakersQueueResult
        End Get
        Set(ByVal value As Dictionary(Of String, Voter))
            ' Replacing SpeakersQueueResult or Answers raises no notification.
            _SpeakersQueueResult = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as an empty list rather than Nothing; Clone and CopyAnswerFromQuestion loop over it
    ''' directly.
    ''' </summary>
    Private _Answers As New List(Of ElectionAnswer)
    Public Property Answers As List(Of ElectionAnswer)
        Get
            Return _Answers

        End Get
        Set(ByVal value As List(Of ElectionAnswer))
            _Answers = value
        End Set
    End Property
    Private _VotingGridType As VotingGridTypeEnum = VotingGridTypeEnum.ParticipantsGrid
    Public Property VotingGridType As VotingGridTypeEnum
        Get
            Return _VotingGridType
        End Get
        Set(ByVal value As VotingGridTypeEnum)
            _VotingGridType = value
            ' Only VotingGridType is notified here. IsAnswerGrid, CanReVote and StatusString also
            ' read the grid type, and a view shows their new values when another notification,
            ' such as one from Status, makes it read them again.
            NotifyPropertyChanged("VotingGridType")
        End Set
    End Property


    Private _isPrePolledSavedTopic As Boolean = False
    Public Property isPrePolledSavedTopic As Boolean
        Get
            Return _isPrePolledSavedTopic
        End Get
        Set(ByVal value As Boolean)
            _isPrePolledSavedTopic = value
            NotifyPropertyChanged("isPrePolledSavedTopic")
        End Set
    End Property
    ''' <summary>
    ''' Starts with its own MultiVoteSettings instance; Clone copies it through its Clone method
    ''' when it is not Nothing.
    ''' </summary>
    Private _MultiVoteSettings As MultiVoteSettings = New MultiVoteSettings
    Public Property MultiVoteSettings As MultiVoteSettings
        Get
            Return _MultiVoteSettings
        End Get
        Set(value As MultiVoteSettings)
            _MultiVoteSettings = value
        End Set

    End Property

    Private _IsVotingRulesSettingsShown As Boolean = False
    Public Property IsVotingRulesSettingsShown As Boolean
        Get
            Return _IsVotingRulesSettingsShown
        End Get
        Set(value As Boolean)
            _IsVotingRulesSettingsShown = value
            NotifyPropertyChanged("IsVotingRulesSettingsShown")
        End Set
    End Property
    Private _TitleWithoutSpace As String
    Public Property TitleWithoutSpace As String
        Get
            Return _TitleWithoutSpace
        End Get
        Set(ByVal value As String)
            ' Removes each Environment.NewLine sequence; for example, "A" & Environment.NewLine &
            ' "B" becomes "AB". Spaces are kept, and a single line-break character that does not
            ' form the full NewLine sequence also stays.
            _TitleWithoutSpace = value.Replace(Environment.NewLine, "")
            NotifyPropertyChanged("TitleWithoutSpace")
        End Set
    End Property
    Private _Winner As String
    Public Property Winner As String
        Get
            Return _Winner
        End Get
        Set(value As String)
            ' Has no notification. Only StatusString reads it, and only in the answers grid;
            ' ResetQuestion sets it back to Nothing.
            _Winner = value
        End Set
    End Property

    Private _GridSettings As QuestionGridSettings = New QuestionGridSettings
    Public Property GridSettings As QuestionGridSettings
        Get
            Return _GridSettings
        End Get
        Set(value As QuestionGridSettings)
            _GridSettings = value
            NotifyPropertyChanged("GridSettings")
        End Set
    End Property
    Private _motionPerson As String = String.Empty
    Public Property motionPerson As String
        Get
            Return _motionPerson
        End Get
        Set(value As String)
            _motionPerson = value
        End Set
    End Property
    Private _secondPerson As String = String.Empty
    Public Property secondPerson As String
        Get
            Return _secondPerson
        End Get
        Set(value As String)
            _secondPerson = value
        End Set
    End Property
    Private _NoGridLayout As New List(Of String)
    Public Property NoGridLayout As List(Of String)
        Get
            Return _NoGridLayout
        End Get
        Set(value As List(Of String))
            ' Clone copies this list through CloneNoGridSettings rather than sharing it.
            _NoGridLayout = value
        End Set
    End Property
    Private _BlockingEnabled As Boolean
    Public Property BlockingEnabled As Boolean
        Get
            Return _BlockingEnabled
        End Get
        Set(value As Boolean)
            _BlockingEnabled = value
            NotifyPropertyChanged("BlockingEnabled")
        End Set
    End Property
    Private _BlockedGroups As New List(Of String)
    Public Property BlockedGroups As List(Of String)
        Get
            Return _BlockedGroups
        End Get
        Set(value As List(Of String))
            ' Starts as an empty list. Clone gives the copy its own list through ToList, so adding
            ' or removing groups on the clone does not change the source.
            _BlockedGroups = value
        End Set
    End Property

    Private _OnlineBlockedGroups As New List(Of String)
    Public Property OnlineBlockedGroups As List(Of String)
        Get
            Return _OnlineBlockedGroups
        End Get
        Set(value As List(Of String))
            _OnlineBlockedGroups = value
        End Set
    End Property

    Private _OnlineCategoryField As String
    Public Property OnlineCategoryField As String
        Get
            Return _OnlineCategoryField
        End Get
        Set(value As String)
            _OnlineCategoryField = value
        End Set
    End Property


    Private _EnableParticipantGrouping As Boolean
    Public Property EnableParticipantGrouping As Boolean
        Get
            Return _EnableParticipantGrouping
        End Get
        Set(value As Boolean)
            _EnableParticipantGrouping = value
        End Set
    End Property


    Private _EnableOnlineParticipantGrouping As Boolean
    Public Property EnableOnlineParticipantGrouping As Boolean
        Get
            Return _EnableOnlineParticipantGrouping
        End Get
        Set(value As Boolean)
            _EnableOnlineParticipantGrouping = value
        End Set
    End Property

    Private _OnlineParticipantGridGroupingField As String
    Public Property OnlineParticipantGridGroupingField As String
        Get
            Return _OnlineParticipantGridGroupingField
        End Get
        Set(value As String)
            _OnlineParticipantGridGroupingField = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to True, and Count3rdAnswerVote defaults to False. Clone copies neither, so a clone
    ''' always starts with these defaults.
    ''' </summary>
    Private _Enable3rdAnswerOption As Boolean = True
    Public Property Enable3rdAnswerOption As Boolean
        Get
            Return _Enable3rdAnswerOption
        End Get
        Set(value As Boolean)
            _Enable3rdAnswerOption = value
        End Set
    End Property
    Private _Count3rdAnswerVote As Boolean = False
    Public Property Count3rdAnswerVote As Boolean
        Get
            Return _Count3rdAnswerVote
        End Get
        Set(value As Boolean)
            _Count3rdAnswerVote = value
        End Set
    End Property

    Private _GridGroupingField As String
    Public Property GridGroupingField As String
        Get
            Return _GridGroupingField
        End Get
        Set(value As String)
            _GridGroupingField = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the question to its unpolled state. Setting Status to NotYetPolled also sets
    ''' PollingInProgress to False and notifies the computed properties, and the cached
    ''' QuestionState values go back to their initial values, such as ordinal -1. Title, answers,
    ''' voting rule and grid settings are left as they are.
    ''' </summary>
    Public Sub ResetQuestion()
        Me.IsBlocked = False
        Me.Status = VotingStatus.NotYetPolled
        Me.Winner = Nothing
        Me.IsVotingRulesSettingsShown = False
        Me.SpeakersQueueResult = Nothing
        Me.QuestionState = Nothing
        Me.QuestionStateStorageKey = String.Empty
        Me.QuestionStatePollSlideOrdinal = -1
        Me.QuestionStateIsScreenShotSaved = False
        Me.IsQuestionStateUnloaded = False
        Me.IsPreviewAvailable = True
        Me.isPrePolledSavedTopic = False
        Me.notes = ""
    End Sub
    Public Function CloneNoGridSettings() As List(Of String)
        ' Copies the entries into a new list in the same order, keeping duplicates; the string
        ' values themselves are shared.
        Dim NoGridSettings As New List(Of String)
        For Each NoGridLayoutPerson As String In Me.NoGridLayout
            NoGridSettings.Add(NoGridLayoutPerson)
        Next
        Return NoGridSettings
    End Function
    Public Function Clone() As ElectionQuestion
        ' Starts from the parameterless constructor. Any member not assigned below, such as
        ' Winner, SpeakersQueueResult, GridGroupingField, isPrePolledSavedTopic and the
        ' third-answer flags, keeps the default of a new instance.
        Dim ElectionQuestion As New ElectionQuestion
        ElectionQuestion.Id = Me.Id
        ElectionQuestion.index = Me.index
        ElectionQuestion.Title = Me.Title
        ElectionQuestion.notes = Me.notes
        ElectionQuestion.EditorName = Me.EditorName
        ElectionQuestion.initials = Me.initials
        ElectionQuestion.IsAnonymousPoll = Me.IsAnonymousPoll
        ElectionQuestion.isPolledTopicReSaved = Me.isPolledTopicReSaved
        ElectionQuestion.IsRunoffPending = Me.IsRunoffPending
        If Me.MultiVoteSettings IsNot Nothing Then
            ElectionQuestion.MultiVoteSettings = Me.MultiVoteSettings.Clone
        End If
        If Me.VotingRule IsNot Nothing Then
            ElectionQuestion.VotingRule = Me.VotingRule.Clone
        End If
        ElectionQuestion.VotingGridSpeakerQueue = Me.VotingGridSpeakerQueue
        ElectionQuestion.IsBlocked = Me.IsBlocked
        ElectionQuestion.IsPreviewAvailable = Me.IsPreviewAvailable
        ' This value is replaced by the Status assignment below, which sets PollingInProgress from
        ' the copied status.
        ElectionQuestion.PollingInProgress = Me.PollingInProgress
        ElectionQuestion.IsReviewing = Me.IsReviewing
        ElectionQuestion.IsEditable = Me.IsEditable
        ElectionQuestion.Status = Me.Status
        ElectionQuestion.IsPreVote = Me.IsPreVote
        ' The QuestionState object is shared between the original and the clone, not copied; the
        ' cached key, ordinal and flags are copied as values.
        ElectionQuestion.QuestionState = Me.QuestionState
        ElectionQuestion.QuestionStateStorageKey = Me.QuestionStateStorageKey
        ElectionQuestion.QuestionStatePollSlideOrdinal = Me.QuestionStatePollSlideOrdinal
        ElectionQuestion.QuestionStateIsScreenShotSaved = Me.QuestionStateIsScreenShotSaved
        ElectionQuestion.IsQuestionStateUnloaded = Me.IsQuestionStateUnloaded
        ElectionQuestion.IsSelected = Me.IsSelected
        ' Answers are rebuilt as new ElectionAnswer objects, so changing the clone's answers does
        ' not change the source's.
        ElectionQuestion.Answers = CopyAnswerFromQuestion(Me)
        If Me.GridSettings IsNot Nothing Then
            ElectionQuestion.GridSettings = Me.GridSettings.Clone()
        End If
        ElectionQuestion.BlockedGroups = Me.BlockedGroups.ToList()
        ElectionQuestion.OnlineBlockedGroups = Me.OnlineBlockedGroups.ToList()
        ElectionQuestion.NoGridLayout = Me.CloneNoGridSettings
        ElectionQuestion.OnlineCategoryField = Me.OnlineCategoryField
        ElectionQuestion.OnlineParticipantGridGroupingField = Me.OnlineParticipantGridGroupingField

        ElectionQuestion.motionPerson = Me.motionPerson
        ElectionQuestion.secondPerson = Me.secondPerson
        ElectionQuestion.BlockingEnabled = Me.BlockingEnabled
        ElectionQuestion.EnableParticipantGrouping = Me.EnableParticipantGrouping
        ElectionQuestion.EnableOnlineParticipantGrouping = Me.EnableOnlineParticipantGrouping
        ElectionQuestion.VotingGridType = Me.VotingGridType
        Return ElectionQuestion

    End Function
    ''' <summary>
    ''' Copy the answers from the given source question
    ''' </summary>
    Private Function CopyAnswerFromQuestion(currentElectionQuestion As ElectionQuestion) As List(Of ElectionAnswer)
        ' Creates a fresh ElectionAnswer for each source answer, in the same order, copying only
        ' AnswerText and AnswerOrdinal. Every other answer value keeps the default of a new
        ' ElectionAnswer, and an empty source list gives an empty list.
        Dim Answers As New List(Of ElectionAnswer)
        For Each answer As ElectionAnswer In currentElectionQuestion.Answers
            Dim clonedAnswer As ElectionAnswer = New ElectionAnswer
            clonedAnswer.AnswerText = answer.AnswerText
            clonedAnswer.AnswerOrdinal = answer.AnswerOrdinal
            Answers.Add(clonedAnswer)
        Next
        Return Answers

    End Function
End Class
''' <summary>
''' Entire purpose of this class is the serialization of certain reports. Not to be used otherwise.
''' This is to return predictable results to be read by the service reading the serialized object.
''' Atleast until we modify the core data modle ElectionQuestion
''' </summary>
Public Class GeneralElectionQuestion
    ''' <summary>
    ''' Plain public fields with no change notification. The reference-typed fields start as
    ''' Nothing, unlike most of the matching ElectionQuestion properties, which begin with new lists
    ''' and settings objects.
    ''' </summary>
    Public Title As String
    Public VotingRule As VotingRule
    Public Answers As List(Of ElectionAnswer)
    Public VotingGridType As VotingGridTypeEnum
    Public MultiVoteSettings As MultiVoteSettings
    Public GridSettings As QuestionGridSettings
    Public NoGridLayout As List(Of String)
End Class
