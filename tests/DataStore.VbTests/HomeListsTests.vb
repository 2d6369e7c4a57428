Imports CloudVoteAPIClientLibrary
Imports PollDataStore
Imports PollServiceLibrary
Imports CloudVotePathsLocator
Imports MelreTor.ViewModels.Template
Imports PollModels

''' <summary>
''' The home window's template, poll and report lists, filled the way the program fills them:
''' through the local PollService, the game service's files and the cloud API stand-in.
''' </summary>
Partial Public Class PollServiceTests

    ''' <summary>A one-slide, three-answer template with its slide image, as the template list shows it.</summary>
    Private Function NewListedTemplate(key As String, Optional slideType As Slide.SlideTypeEnumeration = Slide.SlideTypeEnumeration.SingleVote) As Session
        ' The key also names the template: key 100003 gives "Template 100003". The slide type
        ' defaults to SingleVote, and the timeline test passes Clickers instead. The three
        ' answers, ordinals 1 to 3, are added before the template is stored, so the stored copy
        ' holds them.
        Dim template As New Session With {.SessionKey = key, .SessionName = "Template " & key, .SessionType = Session.SessionTypeEnumeration.TemplateSession}
        template.Slides.Add(New Slide With {.SlideOrdinal = 1, .SlideType = slideType})
        For ordinal = 1 To 3
            template.Slides(0).Question.Answers.Add(New Answer With {.AnswerOrdinal = ordinal})
        Next
        ' The template is stored before its resources folder path is asked for. The path is built
        ' from the credential and the key with a backslash separator. The folder and the empty
        ' slide image are then made by hand, standing in for the images the program writes there.
        LocalService.PutTemplateSession(Credential, key, template)
        Dim resources = LocalService.GetTemplateSessionResourcesFolderAbsolutePath(Credential, key, "\")
        Directory.CreateDirectory(resources)
        ' Slide images are named as the PowerPoint conversion names them.
        File.WriteAllText(resources & "\Slide1.JPG", "")
        Return template
    End Function

    ''' <summary>
    ''' Only the keys of the poll headers in the given state are returned. Tests can then compare
    ''' whole lists with Assert.Equal or check for none with Assert.Empty.
    ''' </summary>
    Private Function ListedPolls(state As Session.SessionState) As IEnumerable(Of String)
        Return LocalService.GetSessionHeaders(Credential, Session.SessionTypeEnumeration.PollSession, state).Select(Function(h) h.SessionKey)
    End Function

    <Fact>
    Public Sub PolledTemplateStaysAndItsPollIsListed()
        ' Key 100003 differs from the 100001 that NewPolledSession uses. Each test also runs in
        ' its own subscription.
        Dim template = NewListedTemplate("100003")

        ' The presenter's offline start and end (PollingSessionSetupAndControlWindow, AppScreen.SaveAndResumeSession).
        Dim polling = LocalService.CreatePollingSession(Credential, template.SessionKey, "EzVote")
        Directory.CreateDirectory(LocalService.GetPollingSessionResourcesFolderAbsolutePath(Credential, polling.SessionKey, "\"))
        ' After activation, the polling calls address the session by key "0" rather than its own
        ' key. DeactivatePollingSession hands back the key the session was stored under, and the
        ' first assertion expects that to be the polling session's original key.
        LocalService.ActivatePollingSession(Credential, polling.SessionKey)
        LocalService.OpenPolling(Credential, "0", 1)
        LocalService.RecordResponses(Credential, "0", New ComponentModel.BindingList(Of Response) From {New Response With {.ParticipantKey = "1", .KeypadID = "1", .SelectedAnswerOrdinal = 2}})
        LocalService.CommitResponses(Credential, "0")
        Dim storedKey = LocalService.DeactivatePollingSession(Credential, "0")

        Assert.Equal(polling.SessionKey, storedKey)
        ' After polling, the template is still the only template header, and the new poll is
        ' listed as active under the PollSession type.
        Assert.Equal({template.SessionKey}, LocalService.GetSessionHeaders(Credential, Session.SessionTypeEnumeration.TemplateSession).Select(Function(h) h.SessionKey))
        Assert.Equal({polling.SessionKey}, ListedPolls(Session.SessionState.Active))
    End Sub

    <Fact>
    Public Sub DeletedPollShowsInDeletedAndIsRestoredToArchived()
        Dim polling = NewPolledSession("Deleted from the archive")
        ' The poll is archived before it is deleted, so the deletion starts from the Archived
        ' list.
        LocalService.ArchiveSession(Credential, polling.SessionKey, Session.SessionTypeEnumeration.Polling)

        ' MainWindow.ArchiveRestorePrompts: DoDeletePolls on the archived list, DoRestoreDeletedPolls on the deleted one.
        LocalService.SoftDeleteSession(Credential, polling.SessionKey, Session.SessionTypeEnumeration.Polling)
        ' Soft deleting an archived poll takes it out of the Archived list and puts it in the
        ' Deleted one.
        Assert.Empty(ListedPolls(Session.SessionState.Archived))
        Assert.Equal({polling.SessionKey}, ListedPolls(Session.SessionState.Deleted))

        LocalService.RestoreSoftDeletedSesssion(Credential, polling.SessionKey, Session.SessionTypeEnumeration.Polling)
        ' Restoring sends the poll back to Archived, the list it was deleted from, not to Active.
        Assert.Empty(ListedPolls(Session.SessionState.Deleted))
        Assert.Equal({polling.SessionKey}, ListedPolls(Session.SessionState.Archived))
    End Sub

    <Fact>
    Public Sub GamePollAndPolledDeckAreListedAmongTheReportsWithTheirCounts()
        ' A trivia game played on this computer, kept by the game service.
        Dim games As New ARServiceForFileSystem.ARServiceForFileSystem()
        ' The game service is authenticated before any template or polling session is put to it.
        games.Authenticate("", "EZTrivia")
        Dim gameTemplate As New ARModels.Session(True) With {.SessionName = "Quiz", .IsTemplateSession = True}
        gameTemplate.Slides.Add(New ARModels.Slide With {.SlideOrdinal = 1})
        games.PutTemplateSession(gameTemplate)
        Directory.CreateDirectory(games.TemplateSessionResourcesPathAbsolute(gameTemplate.SessionKey))
        Dim played = games.CreatePollingSession(gameTemplate.SessionKey)
        games.OpenPolling(played.SessionKey, 1)
        ' Keypads 1 and 2 choose answers 1 and 2 once each. After conversion these become the
        ' "1,1,0" counts the report assertion expects at the end.
        games.PutResponses(played.SessionKey, New ComponentModel.BindingList(Of ARModels.Response) From {
            New ARModels.Response With {.ParticipantKey = "1", .KeypadID = 1, .SelectedAnswerOrdinal = 1},
            New ARModels.Response With {.ParticipantKey = "2", .KeypadID = 2, .SelectedAnswerOrdinal = 2}})
        games.ClosePolling(played.SessionKey)

        ' The start-up conversion (MainWindow.PollSessionConversion ConvertGamesPollToPollingSessions) finds it in the games folder.
        Dim sessionFolder = Directory.GetDirectories(PathsLocator.GetFolderPath(PathsLocator.LocationNames.GamesFolderRoot)).Where(Function(f) f.Contains("App8")).
            SelectMany(Function(f) Directory.GetDirectories(f & "\PollingSessions")).Single()
        ' The lookup keeps the games-folder subfolders whose path contains App8 and lists their
        ' PollingSessions subfolders. Single demands exactly one folder across them, and its name
        ' must end with "Session" plus the played key.
        Assert.EndsWith("Session" & played.SessionKey, sessionFolder)
        Dim gamePoll As New Session(True)
        ' The game's stored polling session is converted into a PollModels session, given its poll
        ' ordinal and typed as Device before it is put to the local store.
        gamePoll.ConvertARModelSession(games.GetPollingSession(played.SessionKey))
        gamePoll.AssignPollOrdinal()
        gamePoll.SessionType = Session.SessionTypeEnumeration.Device
        gamePoll.ActivePollSlideOrdinal = 1
        LocalService.PutPollingSession(Credential, gamePoll.SessionKey, gamePoll)
        ' The game's responses for slide 1 are converted into PollModels responses and recorded
        ' under the converted session's key, then committed.
        LocalService.RecordResponses(Credential, gamePoll.SessionKey, Response.ConvertARResponses(games.GetPollResponses(played.SessionKey, 1, False, Nothing, True)), 0)
        LocalService.CommitResponses(Credential, gamePoll.SessionKey, False)
        ' The session is read again after the commit, so the following puts start from the stored
        ' copy rather than from the object built before the commit.
        gamePoll = LocalService.GetPollingSession(Credential, gamePoll.SessionKey)
        ' The active slide is stepped from 1 to 2 and stored, then set back to 1 and stored again.
        ' The session therefore ends up stored with slide 1 active.
        gamePoll.ActivePollSlideOrdinal += 1
        LocalService.PutPollingSession(Credential, gamePoll.SessionKey, gamePoll)
        gamePoll.ActivePollSlideOrdinal = 1
        LocalService.PutPollingSession(Credential, gamePoll.SessionKey, gamePoll)
        Directory.CreateDirectory(LocalService.GetPollingSessionResourcesFolderAbsolutePath(Credential, gamePoll.SessionKey, "\"))

        ' A polled deck (MainWindow.Start CreateDeviceSessionFromPPTX): one poll, the keypads counted per answer.
        Dim deck As New Session(True) With {.SessionName = "Deck", .SessionType = Session.SessionTypeEnumeration.Device}
        deck.Slides.Add(New Slide With {.SlideOrdinal = 1})
        ' Answer n's count sits at index n - 1: answers 1, 2, 2 elsewhere give 1,2,0. So setting
        ' index 1 to 3 records three keypads on answer 2, and the header is expected to read
        ' "0,3,0".
        Dim deckPoll As New Poll(1, False) With {.SlideOrdinal = 1, .PollAnswerCount = 2}
        deckPoll.ResponsesPerAnswer(1) = 3
        deck.Polls.Add(deckPoll)
        LocalService.PutPollingSession(Credential, deck.SessionKey, deck)
        Directory.CreateDirectory(LocalService.GetPollingSessionResourcesFolderAbsolutePath(Credential, deck.SessionKey, "\"))

        Dim reports = LocalService.GetSessionHeaders(Credential, Session.SessionTypeEnumeration.PollSession, Session.SessionState.Active)
        ' StartsWith checks only the leading counts of each header's per-answer string, so any
        ' further entries do not affect the test.
        Assert.StartsWith("1,1,0", reports.Single(Function(h) h.SessionKey = gamePoll.SessionKey).MostRecentPollResponseCountPerAnswer)
        Assert.StartsWith("0,3,0", reports.Single(Function(h) h.SessionKey = deck.SessionKey).MostRecentPollResponseCountPerAnswer)
    End Sub

    <Fact>
    Public Sub CloudSyncListsTheDownloadedTemplateWithItsImage()
        Using cloud As New CloudApiServerFixture()
            Dim client = SignedInCloudClient(cloud)
            Dim image = Path.Combine(TempRoot, "1.JPG")
            File.WriteAllText(image, "slide")
            ' A slide URL with no query string keeps its whole last segment as the file name.
            File.WriteAllText(Path.Combine(TempRoot, "2.JPG"), "second")
            Dim question As New QuestionViewModel With {.Text = "Approve?", .Answers = New List(Of AnswerViewModel) From {New AnswerViewModel With {.AnswerOrdinal = 1, .AnswerText = "Yes"}}}
            ' Slide 1's URL carries a ?v=1 query string and slide 2's has none. The assertions
            ' expect both images stored locally as Slide1.JPG and Slide2.JPG, named by slide
            ' ordinal, with their contents unchanged.
            Dim templateId = client.UploadTemplate(New TemplateUploadViewModel With {.TemplateName = "Synced",
                .Slides = New List(Of SlideViewModel) From {New SlideViewModel With {.SlideOrdinal = 1, .URL = New Uri(image).AbsoluteUri & "?v=1", .Questions = New List(Of QuestionViewModel) From {question}},
                    New SlideViewModel With {.SlideOrdinal = 2, .URL = New Uri(Path.Combine(TempRoot, "2.JPG")).AbsoluteUri}}})

            ' MainWindow.TemplateSync DownloadActiveTemplates, for each template the cloud lists.
            Dim cloudService As New PollService(Repository, "teststorage", "key", GenericDataStore.DataStoreLocationEnumeration.Cloud, "v1", True)
            ' Each template the signed-in client lists is moved from the cloud into the local
            ' store as active. The local service then lists it under the cloud's template id
            ' turned into a string.
            For Each info In client.GetTemplatesInfoByUserId()
                cloudService.MoveSessionFromCloudDrive(Credential, info.TemplateId, Session.SessionTypeEnumeration.Template, Session.SessionState.Active)
            Next

            Assert.Equal({CStr(templateId)}, LocalService.GetSessionHeaders(Credential, Session.SessionTypeEnumeration.TemplateSession).Select(Function(h) h.SessionKey))
            Assert.Equal("slide", File.ReadAllText(LocalService.GetTemplateSessionResourcesFolderAbsolutePath(Credential, CStr(templateId), "\") & "\Slide1.JPG"))
            Assert.Equal("second", File.ReadAllText(LocalService.GetTemplateSessionResourcesFolderAbsolutePath(Credential, CStr(templateId), "\") & "\Slide2.JPG"))
        End Using
    End Sub

    <Fact>
    Public Sub UploadedPollIsKeptAsSyncedUnderItsCloudKey()
        Using cloud As New CloudApiServerFixture()
            Dim client = SignedInCloudClient(cloud)
            Dim polling = NewPolledSession("Uploaded")

            ' MainWindow.UploadPollingSession, with the sync notification turned off.
            Dim cloudService As New PollService(Repository, "teststorage", "key", GenericDataStore.DataStoreLocationEnumeration.Cloud, "v1", True)
            ' After the upload, the test expects the local session under the cloud's polling data
            ' id rather than its original key, marked as synced. Single requires the client to
            ' list exactly one poll.
            cloudService.MovePollingSessionToCloudDrive(Credential, polling.SessionKey, Session.SessionState.Active, True, False)

            Dim cloudKey = CStr(client.GetPollsInfoByUserId().Single().PollingDataId)
            Assert.True(LocalService.GetPollingSession(Credential, cloudKey).IsSynced)
        End Using
    End Sub

    <Fact>
    Public Sub SyncedPollIsMovedToSoftDeletedWhenLocalReportsAreNotKept()
        ' A poll that an earlier upload already synced and renamed to its cloud key.
        Dim polling = LocalService.GetPollingSession(Credential, NewPolledSession("Synced earlier").SessionKey)
        polling.IsSynced = True
        polling.SyncStatus = Session.SyncStatusEnumeration.PostVote
        polling.PostSyncSessionKey = polling.SessionKey
        LocalService.PutPollingSession(Credential, polling.SessionKey, polling)

        Dim cloudService As New PollService(Repository, "teststorage", "key", GenericDataStore.DataStoreLocationEnumeration.Cloud, "v1", True)
        ' The session is already synced and the fourth argument is False. The test expects the
        ' poll to leave the Active list and show up in the SoftDeleted one.
        cloudService.MovePollingSessionToCloudDrive(Credential, polling.SessionKey, Session.SessionState.Active, False)

        Assert.Contains(polling.SessionKey, LocalService.GetSessionList(Credential, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.SoftDeleted))
        Assert.DoesNotContain(polling.SessionKey, LocalService.GetSessionList(Credential, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active))
    End Sub

    <Fact>
    Public Sub PollDownloadedAsArchivedIsListedAsArchived()
        Using cloud As New CloudApiServerFixture()
            Dim client = SignedInCloudClient(cloud)
            Dim cloudService As New PollService(Repository, "teststorage", "key", GenericDataStore.DataStoreLocationEnumeration.Cloud, "v1", True)
            cloudService.MovePollingSessionToCloudDrive(Credential, NewPolledSession("Archived in the cloud").SessionKey, Session.SessionState.Active, True)
            Dim cloudKey = CStr(client.GetPollsInfoByUserId().Single().PollingDataId)

            ' MainWindow.PollSync DownloadArchivedPolls, into a computer that does not hold the poll yet.
            Dim otherComputer As New Credential With {.SubscriptionKey = CStr(Threading.Interlocked.Increment(_LastSubscription)), .WebAppID = Credential.WebAppID}
            ' otherComputer is a new subscription drawn from the same counter as Credential, with
            ' the same web app id, so it holds nothing of this poll yet. Downloading with state
            ' Archived must put the poll in its Archived list only.
            cloudService.MoveSessionFromCloudDrive(otherComputer, cloudKey, Session.SessionTypeEnumeration.Polling, Session.SessionState.Archived)

            Assert.Equal({cloudKey}, LocalService.GetSessionList(otherComputer, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Archived))
            Assert.Empty(LocalService.GetSessionList(otherComputer, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active))
        End Using
    End Sub

    ' A client signed in to the cloud API stand-in with a paid account.
    Private Shared Function SignedInCloudClient(cloud As CloudApiServerFixture) As CloudVoteAPIClient
        cloud.SetAccount("{""AccessKey"":""sync@example.org"",""Password"":""pw"",""Subscription"":{""SubscriptionKey"":""SUB-7"",""ExpirationDate"":""2030-01-31T00:00:00"",""MaximumParticipants"":250,""AccessKeyNew"":""JOIN7"",""Timezone"":""UTC"",""WebAppIdentifier"":13,""SubscriptionPlanId"":2}}")
        Dim client As New CloudVoteAPIClient()
        client.AuthenticateSessionAdminUsingAccessKey("sync@example.org", "pw")
        Return client
    End Function
End Class
