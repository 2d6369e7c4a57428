''' <summary>
''' Shared helpers that turn poll responses into per-answer tallies, where list index 0 holds answer
''' ordinal 1. GetResponsePerAnswer counts the responses for each ordinal from 1 to answersCount.
''' GetWeightedResponsePerAnswer adds each response's weight, looked up by KeypadID first and then
''' by ParticipantKey, and adds nothing when neither key is found. GetPercentageResponsePerAnswer
''' divides each tally by total, multiplies by 100 and rounds with Math.Round, which rounds
''' midpoints to even. For example, tallies 1 and 2 with total 3 and one decimal give 33.3 and 66.7.
''' A count of zero or less, empty tallies, or a zero total returns an empty list.
''' </summary>
Public Class VotingResultsManager
    Public Shared Function GetResponsePerAnswer(responses As List(Of PollModels.Response), answersCount As Integer) As List(Of Decimal)
        Dim result As New List(Of Decimal)
        If (answersCount <= 0) Then
            Return result
        End If
        For i = 1 To answersCount
            Dim counts As Integer = responses.Where(Function(res) res.SelectedAnswerOrdinal = i).Count
            result.Add(counts)
        Next
        Return result
    End Function
    Public Shared Function GetWeightedResponsePerAnswer(responses As List(Of PollModels.Response), keypadWeight As Dictionary(Of String, Decimal), answersCount As Integer) As List(Of Decimal)
        Dim result As New List(Of Decimal)
        If (answersCount <= 0) Then
            Return result
        End If
        For i = 1 To answersCount
            Dim answeredRes = responses.Where(Function(res) res.SelectedAnswerOrdinal = i).ToList()
            Dim weightedVal As Decimal = 0
            For Each ans In answeredRes
                If keypadWeight.ContainsKey(ans.KeypadID) Then
                    weightedVal += keypadWeight(ans.KeypadID)
                ElseIf keypadWeight.ContainsKey(ans.ParticipantKey) Then
                    weightedVal += keypadWeight(ans.ParticipantKey)
                End If
            Next
            result.Add(weightedVal)
        Next
        Return result
    End Function
    Public Shared Function GetPercentageResponsePerAnswer(responsePerAnswer As List(Of Decimal), total As Decimal, NoOfDecimals As Integer) As List(Of Decimal)
        Dim result As New List(Of Decimal)
        If responsePerAnswer Is Nothing OrElse responsePerAnswer.Count = 0 OrElse total = 0 Then
            Return result

        End If
        For Each res In responsePerAnswer
            Dim percent As Decimal = (res / total) * 100
            result.Add(Math.Round(percent, NoOfDecimals))
        Next
        Return result
    End Function
End Class
