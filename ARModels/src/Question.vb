' Models one poll question: its text, its answers in a BindingList, and the settings for judging a
' vote, namely a RuleType, a passing threshold kept as text, and several flags. Every setter
' assigns and then raises PropertyChanged with the property's name, even when the value is
' unchanged. The two response-count fields are marked NonSerialized, so they are not saved with
' the question. FirstAnswerOrdinalWithCorrect scans Answers in list order to pick an answer
' ordinal.
Imports System.ComponentModel

<Serializable()>
Public Class Question
    Implements INotifyPropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)

        ' RaiseEvent does nothing when no handler is attached, so this can be called at any time,
        ' including after deserialization, when the event has no subscribers.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Starts as an empty list; editing its items raises the list's ListChanged event, and only
    ''' replacing the whole list raises PropertyChanged("Answers").
    ''' </summary>
    Private _Answers As New BindingList(Of Answer)
    Public Property Answers() As BindingList(Of Answer)
        Get
            Return _Answers
        End Get
        Set(ByVal value As BindingList(Of Answer))
            _Answers = value
            OnPropertyChanged("Answers")
        End Set
    End Property
    Private _QuestionText As String = String.Empty
    Public Property QuestionText() As String
        Get
            Return _QuestionText
        End Get
        Set(ByVal value As String)
            _QuestionText = value
            OnPropertyChanged("QuestionText")
        End Set
    End Property
    Private _IsAnswerGrid As Boolean
    Public Property IsAnswerGrid() As Boolean
        Get
            Return _IsAnswerGrid
        End Get
        Set(ByVal value As Boolean)
            _IsAnswerGrid = value
            OnPropertyChanged("IsAnswerGrid")
        End Set
    End Property
    ''' <summary>
    ''' Members take the underlying values SimpleMajority 0, TwoByThreeMajority 1 and Custom 2, and
    ''' serialization stores these numbers, so reordering the members changes the meaning of saved
    ''' data.
    ''' </summary>
    Public Enum RuleType
        SimpleMajority
        TwoByThreeMajority
        Custom
    End Enum
    Private _VotingRule As RuleType = RuleType.SimpleMajority
    Public Property VotingRule() As RuleType
        Get
            Return _VotingRule
        End Get
        Set(ByVal value As RuleType)
            _VotingRule = value
            OnPropertyChanged("VotingRule")
        End Set
    End Property

    ''' <summary>
    ''' Kept as a string and not parsed anywhere in this class; the default is the text "51".
    ''' </summary>
    Private _PassingThreshold As String = "51"
    Public Property PassingThreshold() As String
        Get
            Return _PassingThreshold
        End Get
        Set(ByVal value As String)
            _PassingThreshold = value
            OnPropertyChanged("PassingThreshold")
        End Set
    End Property

    Private _IsCustomSubRulePercent As Boolean
    Public Property IsCustomSubRulePercent() As Boolean
        Get
            Return _IsCustomSubRulePercent
        End Get
        Set(ByVal value As Boolean)
            _IsCustomSubRulePercent = value
            OnPropertyChanged("IsCustomSubRulePercent")
        End Set
    End Property

    ''' <summary>
    ''' Unlike QuestionText, this and Notes start as Nothing, so readers must allow for a null
    ''' string.
    ''' </summary>
    Private _ResultStatus As String
    Public Property ResultStatus() As String
        Get
            Return _ResultStatus
        End Get
        Set(ByVal value As String)
            _ResultStatus = value
            OnPropertyChanged("ResultStatus")
        End Set
    End Property

    Private _Notes As String
    Public Property Notes() As String
        Get
            Return _Notes
        End Get
        Set(ByVal value As String)
            _Notes = value
            OnPropertyChanged("Notes")
        End Set
    End Property

    Private _IgnoreNonVoters As Boolean
    Public Property IgnoreNonVoters() As Boolean
        Get
            Return _IgnoreNonVoters
        End Get
        Set(ByVal value As Boolean)
            _IgnoreNonVoters = value
            OnPropertyChanged("IgnoreNonVoters")
        End Set
    End Property

    Private _Count3rdAnswerVote As Boolean = False
    Public Property Count3rdAnswerVote() As Boolean
        Get
            Return _Count3rdAnswerVote
        End Get
        Set(ByVal value As Boolean)
            _Count3rdAnswerVote = value
            OnPropertyChanged("Count3rdAnswerVote")
        End Set
    End Property
    Private _GridType As String
    Public Property GridType() As String
        Get
            Return _GridType
        End Get
        Set(ByVal value As String)
            _GridType = value
            OnPropertyChanged("GridType")
        End Set
    End Property
    ''' <summary>
    ''' Not serialized, so after deserialization this reads 0.
    ''' </summary>
    <NonSerialized()>
    Private _LastCalculatedResponseCount As Integer
    Public ReadOnly Property LastCalculatedResponseCount As Integer
        Get
            Return _LastCalculatedResponseCount
        End Get
    End Property

    <NonSerialized()>
    Private _LastCalculatedResponseCountFilterDefinitionID As Integer
    ''' <summary>
    ''' The last response count correspond to the FilterID. We store it to avoid extraneous calculations when the user
    ''' switches teams (filters) between polled slides.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LastCalculatedResponseCountFilterDefinitionID As Integer
        Get
            Return _LastCalculatedResponseCountFilterDefinitionID
        End Get
    End Property

    ''' <summary>
    ''' Stops at the first answer flagged correct, so the result is the ordinal of the first answer flagged
    ''' correct in list order. Returns 1 when no answer is flagged or Answers is empty.
    ''' </summary>
    Public Function FirstAnswerOrdinalWithCorrect() As Integer
        ' Used when nothing matches; for example, answers with ordinals 1, 2 and 3, where only 2
        ' and 3 are flagged correct, return 2.
        Dim Result As Integer = 1
        Try
            ' If Answers is Nothing or reading an answer throws, control passes to the handler,
            ' and if Common.HandleException returns, the method returns whatever Result held at
            ' that point.
            For Each Answer In Answers
                If Answer.AnswerIsCorrect Then
                    Result = Answer.AnswerOrdinal
                    Exit For
                End If
            Next
        Catch ex As Exception
            Common.HandleException("FirstAnswerOrdinalWithHighestPoints()", ex)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Keeps subscribers, such as bound controls, out of the serialized object graph.
    ''' </summary>
    <NonSerialized()>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
