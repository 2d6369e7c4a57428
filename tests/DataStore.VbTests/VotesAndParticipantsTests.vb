Imports PollDataStore
Imports PollDataStore.InMenoryDataManagement
Imports PollModels

' Votes kept in memory while a slide is polled, and participants saved again to the local store.
' Part of PollServiceTests, so the store lands in the same temp folder.
Partial Public Class PollServiceTests

    <Fact>
    Public Sub SecondVoteOnAKeepFirstSlideIsRefusedAndTheFirstStays()
        Dim votes As New SingleVoteDataManager()
        ' With useMostRecentResponse False and vtOverwrite True, AddResponse returns False for the
        ' participant's second answer. The first answer, 1, stays the only response.
        votes.AddSlide(1, useMostRecentResponse:=False, vtOverwrite:=True)
        Assert.True(votes.AddResponse(1, New Response With {.ParticipantKey = "0000001", .KeypadID = "1", .SelectedAnswerOrdinal = 1}))
        Assert.False(votes.AddResponse(1, New Response With {.ParticipantKey = "0000001", .KeypadID = "1", .SelectedAnswerOrdinal = 2}))
        Assert.Equal(1, votes.GetResponses(1).Single().SelectedAnswerOrdinal)
    End Sub

    <Fact>
    Public Sub UnlimitedMultiVoteSlideTakesEachDistinctAnswerOfAParticipant()
        Dim votes As New MultiVoteDataManager()
        ' The test name calls this slide unlimited. Answers 1, 2 and 2 from one participant are
        ' expected to be kept as 1 and 2, with the repeated 2 not stored again.
        votes.AddSlide(1, -1, False, Slide.MaxResponseTypeEnumeration.Default, True)
        For Each answer In {1, 2, 2}
            votes.AddResponse(1, New Response With {.ParticipantKey = "0000001", .KeypadID = "1", .SelectedAnswerOrdinal = answer})
        Next
        Assert.Equal({1, 2}, votes.GetSlide(1).ResponseCollection("0000001").Select(Function(r) r.SelectedAnswerOrdinal))
    End Sub

    <Fact>
    Public Sub ParticipantSavedAgainWithAnotherWeightKeepsOneRecordWithTheNewWeight()
        Repository.SaveParticipants(Credential.SubscriptionKey, 1, "7", New List(Of Participant), {New Participant With {.ParticipantKey = "0000001", .Weight = 1D}})
        Dim stored = Repository.GetParticipants(Credential.SubscriptionKey, "1", "7")
        ' The second save passes the participants read back from the first. The test expects one
        ' record for 0000001, now with weight 2.5, rather than two.
        Repository.SaveParticipants(Credential.SubscriptionKey, 1, "7", stored, {New Participant With {.ParticipantKey = "0000001", .Weight = 2.5D}})
        Assert.Equal(2.5D, Repository.GetParticipants(Credential.SubscriptionKey, "1", "7").Single().Weight)
    End Sub
End Class
