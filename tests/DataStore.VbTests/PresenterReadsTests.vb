Imports LoggingLibrary
Imports PollDataStore
Imports PollModels
Imports PollServiceLibrary
Imports SubscriptionModels

''' <summary>
''' What the presenter reads back from the local store while a slide show runs: the polling state
''' the audience view switches on, and the presses of a timeline slide.
''' </summary>
Public Class PresenterReadsTests
    Private Shared ReadOnly TempRoot As String = PrepareTempRoot()
    Private Shared ReadOnly Service As New PollService(New LiteDBRepository(New Logging("Litedb")), "", "", GenericDataStore.DataStoreLocationEnumeration.Local, "v1", True)
    Private Shared _LastSubscription As Integer
    Private ReadOnly Credential As New Credential With {.SubscriptionKey = "9" & CStr(Threading.Interlocked.Increment(_LastSubscription)), .WebAppID = WebAppIdentifier.WebAppIDEnumeration.EZVotePro_v1}

    Private Shared Function PrepareTempRoot() As String
        Dim root = Path.Combine(Path.GetTempPath(), "PresenterReadsTests" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(root, "local"))
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(root, "local"))
        Return root
    End Function

    Private Function NewPollingSession(slideType As Slide.SlideTypeEnumeration) As Session
        Dim template As New Session With {.SessionKey = "300001", .SessionName = "Reads", .SessionType = Session.SessionTypeEnumeration.TemplateSession}
        Dim slide As New Slide With {.SlideOrdinal = 1, .SlideType = slideType}
        For ordinal = 1 To 3
            slide.Question.Answers.Add(New Answer With {.AnswerOrdinal = ordinal})
        Next
        template.Slides.Add(slide)
        Service.PutTemplateSession(Credential, template.SessionKey, template)
        Return Service.CreatePollingSession(Credential, template.SessionKey, "EzVote")
    End Function

    <Fact>
    Public Sub PollingStateReadsZeroIdleOneOpenTwoClosed()
        ' The audience view switches on these numbers (SlideshowPresentationWindow).
        Dim polling = NewPollingSession(Slide.SlideTypeEnumeration.SingleVote)
        Assert.Equal(0, CInt(Service.GetPollingSessionHeader(Credential, polling.SessionKey).PollingState))
        Service.OpenPolling(Credential, polling.SessionKey, 1)
        Assert.Equal(1, CInt(Service.GetPollingSessionHeader(Credential, polling.SessionKey).PollingState))
        Service.CommitResponses(Credential, polling.SessionKey)
        Assert.Equal(2, CInt(Service.GetPollingSessionHeader(Credential, polling.SessionKey).PollingState))
    End Sub

    <Fact>
    Public Sub TimelinePressesAreReadBackUnderTheTimelineCollection()
        ' A clicker slide plays its video; each press is saved with its video time, as
        ' OfflineTimelineResponseManager saves it, and the timeline report reads them all.
        Dim polling = NewPollingSession(Slide.SlideTypeEnumeration.Clickers)
        Service.OpenPolling(Credential, polling.SessionKey, 1)
        For Each press In {({5, 1, 1200}), ({5, 2, 3400}), ({7, 3, 2500})}
            Service.RecordResponse(Credential, polling.SessionKey, New Response With {.ParticipantKey = CStr(press(0)), .KeypadID = CStr(press(0)), .SelectedAnswerOrdinal = press(1), .RecordedDateTime = Now, .VideoTime = press(2)}, 0)
        Next
        Service.CommitResponses(Credential, polling.SessionKey)

        Dim responses = Service.GetPollResponsesFromDataStore(Credential.SubscriptionKey, Credential.WebAppID, polling.SessionKey, 1, Slide.ResponseCollectionTypeEnumeration.Timeline, False)
        Assert.Equal({1200.0, 2500.0, 3400.0}, responses.Select(Function(r) r.VideoTime).OrderBy(Function(t) t))
    End Sub
End Class
