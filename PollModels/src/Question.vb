Imports System.ComponentModel

''' <summary>
''' The question of a slide with its answers, and how the vote on it is decided.
''' </summary>
<Serializable()>
Public Class Question
    Public Property QuestionText As String = String.Empty
    Public Property Answers As New BindingList(Of Answer)
    Public Property VotingRule As String = String.Empty
    Public Property PassingThreshold As String = String.Empty
    Public Property IsCustomSubRulePercent As Boolean
    Public Property IgnoreNonVoters As Boolean
    Public Property ResultStatus As String = String.Empty
    Public Property Notes As String = String.Empty
    Public Property GridType As String = String.Empty
    Public Property IsAnswerGrid As Boolean
    ''' <summary>
    ''' Whether votes for the third answer ("present") count toward the total.
    ''' </summary>
    Public Property Count3rdAnswerVote As Boolean

    ''' <summary>
    ''' The ordinals of the answers marked correct, for example {2, 4}.
    ''' </summary>
    Public Function CorrectAnswerOrdinals() As List(Of Integer)
        Return Answers.Where(Function(a) a.AnswerIsCorrect).Select(Function(a) a.AnswerOrdinal).ToList()
    End Function
End Class

''' <summary>
''' A topic of a session that was not put to the vote, kept with the polled data.
''' </summary>
<Serializable()>
Public Class NonPolledQuestion
    Public Property QuestionText As String = String.Empty
    Public Property Notes As String = String.Empty
    Public Property Answers As New List(Of Answer)
End Class

''' <summary>
''' How a slide's vote is decided: the rule, the share to pass and whether a keypad may change
''' its vote.
''' </summary>
<Serializable()>
Public Class VotingRule
    Public Property Rule As Integer
    Public Property DefinedPassPercentage As Decimal
    Public Property IsCustomSubRulePercent As Boolean
    Public Property IgnoreNonVoters As Boolean
    Public Property VoteOverwrite As Boolean
End Class
