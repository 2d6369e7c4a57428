Imports PollDataStore
Imports PollModels
Imports PollServiceLibrary

''' <summary>
''' What the presenter reads back from the store while a slide show runs: the polling state the
''' audience view switches on, the presses of a timeline slide, and a cloud poll's responses.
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

    <Fact>
    Public Sub CloudPollResponsesAreReadFromTheirBlobs()
        Dim cloudService As New PollService(Repository, "teststorage", "key", GenericDataStore.DataStoreLocationEnumeration.Cloud, "v1", True)
        Dim polling As New Session With {.SessionKey = "400001", .SessionName = "Cloud poll", .SessionType = Session.SessionTypeEnumeration.PollingSession, .ActivePollSlideOrdinal = 1}
        polling.Slides.Add(New Slide With {.SlideOrdinal = 1, .ResponseCollectionType = Slide.ResponseCollectionTypeEnumeration.AllResponses})
        For ordinal = 1 To 3
            polling.Slides(0).Question.Answers.Add(New Answer With {.AnswerOrdinal = ordinal})
        Next
        cloudService.PutPollingSession(Credential, polling.SessionKey, polling)
        ' The uncommitted responses wait in the session's Poll0 blob folder, one response file each, as they are written locally.
        Dim openPoll = Path.Combine(Path.GetDirectoryName(Directory.GetFiles(Path.Combine(TempRoot, "blobs", "teststorage", "sessions"), "Session400001.xml", SearchOption.AllDirectories).Single()), "Rsp", "Poll0")
        Directory.CreateDirectory(openPoll)
        For Each answer In {1, 2, 2}
            Dim response As New Response With {.ParticipantKey = "000000" & (Directory.GetFiles(openPoll).Length + 1), .KeypadID = "1", .SelectedAnswerOrdinal = answer, .RecordedDateTime = New DateTime(2026, 1, 5, 10, 0, 0)}
            Using blob = File.Create(Path.Combine(openPoll, "Participant" & response.ParticipantKey & "On20260105@100000Pad0001Rsp0" & answer & ".xml"))
                Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(blob, response)
            End Using
        Next

        ' Closing the poll counts the responses into the session's poll; the responses are then read back from the cloud.
        cloudService.CommitResponses(Credential, polling.SessionKey)
        Assert.Equal({1, 2, 0}, cloudService.GetPollingSession(Credential, polling.SessionKey).Polls.Single().ResponsesPerAnswer.Take(3))
        Dim responses = cloudService.GetPollResponsesFromDataStore(Credential.SubscriptionKey, Credential.WebAppID, polling.SessionKey, 1, Slide.ResponseCollectionTypeEnumeration.AllResponses, False)
        Assert.Equal({"0000001", "0000002", "0000003"}, responses.Select(Function(r) r.ParticipantKey).OrderBy(Function(k) k))
    End Sub
End Class
