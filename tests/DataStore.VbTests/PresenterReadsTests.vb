Imports PollModels

''' <summary>
''' What the presenter reads back from the local store while a slide show runs: the polling state
''' the audience view switches on, and the presses of a timeline slide.
''' </summary>
Partial Public Class PollServiceTests

    <Fact>
    Public Sub PollingStateReadsZeroIdleOneOpenTwoClosed()
        ' The audience view switches on these numbers (SlideshowPresentationWindow).
        Dim polling = LocalService.CreatePollingSession(Credential, NewListedTemplate("300001").SessionKey, "EzVote")
        Assert.Equal(0, CInt(LocalService.GetPollingSessionHeader(Credential, polling.SessionKey).PollingState))
        LocalService.OpenPolling(Credential, polling.SessionKey, 1)
        Assert.Equal(1, CInt(LocalService.GetPollingSessionHeader(Credential, polling.SessionKey).PollingState))
        LocalService.CommitResponses(Credential, polling.SessionKey)
        Assert.Equal(2, CInt(LocalService.GetPollingSessionHeader(Credential, polling.SessionKey).PollingState))
    End Sub

    <Fact>
    Public Sub TimelinePressesAreReadBackUnderTheTimelineCollection()
        ' A clicker slide plays its video; each press is saved with its video time, as
        ' OfflineTimelineResponseManager saves it, and the timeline report reads them all.
        Dim polling = LocalService.CreatePollingSession(Credential, NewListedTemplate("300001", Slide.SlideTypeEnumeration.Clickers).SessionKey, "EzVote")
        LocalService.OpenPolling(Credential, polling.SessionKey, 1)
        For Each press In {({5, 1, 1200}), ({5, 2, 3400}), ({7, 3, 2500})}
            LocalService.RecordResponse(Credential, polling.SessionKey, New Response With {.ParticipantKey = CStr(press(0)), .KeypadID = CStr(press(0)), .SelectedAnswerOrdinal = press(1), .RecordedDateTime = Now, .VideoTime = press(2)}, 0)
        Next
        LocalService.CommitResponses(Credential, polling.SessionKey)

        Dim responses = LocalService.GetPollResponsesFromDataStore(Credential.SubscriptionKey, Credential.WebAppID, polling.SessionKey, 1, Slide.ResponseCollectionTypeEnumeration.Timeline, False)
        Assert.Equal({1200.0, 2500.0, 3400.0}, responses.Select(Function(r) r.VideoTime).OrderBy(Function(t) t))
    End Sub
End Class
