Imports ElectionAppControlLibrary
Imports PollModels

''' <summary>
''' The vote counting of the voting grid (VotingResultsManager): raw and weighted counts per answer
''' and the percentages the pass/fail rules compare with.
''' </summary>
Public Class VotingResultsTests

    Private Shared Function Votes(ParamArray answerOrdinals As Integer()) As List(Of Response)
        Return answerOrdinals.Select(Function(ordinal, i) New Response With {
            .KeypadID = CStr(i + 1), .ParticipantKey = "P" & (i + 1), .SelectedAnswerOrdinal = ordinal}).ToList()
    End Function

    <Fact>
    Public Sub CountsYesNoAndAbstainAndLeavesOutOrdinalsOutsideTheAnswers()
        ' Yes, Yes, No, Abstain, no answer (0) and a key outside the three answers (4).
        Dim counts = VotingResultsManager.GetResponsePerAnswer(Votes(1, 1, 2, 3, 0, 4), 3)

        Assert.Equal(New Decimal() {2D, 1D, 1D}, counts.ToArray())
        ' With the abstention not counted (two answers), Yes has the majority of the votes cast.
        Dim yesNo = VotingResultsManager.GetResponsePerAnswer(Votes(1, 1, 2, 3), 2)
        Dim percents = VotingResultsManager.GetPercentageResponsePerAnswer(yesNo, yesNo.Sum(), 2)
        Assert.Equal(New Decimal() {66.67D, 33.33D}, percents.ToArray())
    End Sub

    <Fact>
    Public Sub WeightsVotesByKeypadBeforeParticipantAndSkipsUnknownVoters()
        Dim weights As New Dictionary(Of String, Decimal) From {{"1", 1.5D}, {"P2", 2D}, {"2", 3D}}
        ' Keypad 1 (1.5) and keypad 2 (3, ahead of its participant weight 2) vote Yes; keypad 3 is unknown.
        Dim weighted = VotingResultsManager.GetWeightedResponsePerAnswer(Votes(1, 1, 2), weights, 2)

        Assert.Equal(New Decimal() {4.5D, 0D}, weighted.ToArray())
    End Sub

    <Fact>
    Public Sub NoVotesCastGivesNoPercentages()
        Dim counts = VotingResultsManager.GetResponsePerAnswer(New List(Of Response), 2)

        Assert.Empty(VotingResultsManager.GetPercentageResponsePerAnswer(counts, counts.Sum(), 2))
    End Sub
End Class
