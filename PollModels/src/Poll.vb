Imports System.ComponentModel

''' <summary>
''' One vote taken on a slide: when, on which slide, and how many responses each answer got
''' (ResponsesPerAnswer(0) is answer 1).
''' </summary>
<Serializable()>
Public Class Poll
    Public Property PollOrdinal As Integer
    Public Property SlideOrdinal As Integer
    Public Property PollDateTime As Date
    Public Property StartPollDateTime As Date
    Public Property PollAnswerCount As Integer
    Public Property ResponsesPerAnswer As New BindingList(Of Integer)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' StampTimes sets the poll's start and end times to now. A new poll counts 0 for each of
    ''' ten answers, the slots a count per answer is written into.
    ''' </summary>
    Public Sub New(ByVal PollOrdinal As Integer, Optional ByVal StampTimes As Boolean = True)
        Me.PollOrdinal = PollOrdinal
        Me.ResponsesPerAnswer = New BindingList(Of Integer)(Enumerable.Repeat(0, 10).ToList())
        If StampTimes Then
            Me.PollDateTime = Now
            Me.StartPollDateTime = Me.PollDateTime
        End If
    End Sub

    ''' <summary>
    ''' All responses of the poll: the sum of the counts per answer.
    ''' </summary>
    Public Function TotalResponseCount() As Integer
        If ResponsesPerAnswer Is Nothing Then Return 0
        Return ResponsesPerAnswer.Sum()
    End Function

    ''' <summary>
    ''' The number of responses to the answer with this ordinal (from 1); 0 when the poll holds
    ''' no count for it.
    ''' </summary>
    Public Function ResponseCountForAnswer(ByVal AnswerOrdinal As Integer) As Integer
        If ResponsesPerAnswer Is Nothing OrElse AnswerOrdinal < 1 OrElse AnswerOrdinal > ResponsesPerAnswer.Count Then Return 0
        Return ResponsesPerAnswer(AnswerOrdinal - 1)
    End Function
End Class
