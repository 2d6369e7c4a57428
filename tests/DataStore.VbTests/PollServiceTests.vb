Imports LoggingLibrary
Imports PollDataStore
Imports PollModels
Imports PollServiceLibrary
Imports SubscriptionModels

''' <summary>
''' The data-store jobs as the program runs them through PollService. Every file the code writes
''' (the LiteDB database, session folders, reports, logs and the blob stand-in) lands under one
''' temp folder: local application data and the blob stand-in's root point there before the
''' first path is read.
''' </summary>
Public Class PollServiceTests
    ''' <summary>
    ''' TempRoot is declared first because shared field initializers run in textual order.
    ''' PrepareTempRoot must set the environment variables before the repository and services below
    ''' are built. Moving it lower would let them resolve their paths outside the temp folder.
    ''' </summary>
    Private Shared ReadOnly TempRoot As String = PrepareTempRoot()
    Private Shared ReadOnly Repository As New LiteDBRepository(New Logging("Litedb"))
    ''' <summary>
    ''' One repository and one local service are shared by every test of the partial class. Tests
    ''' are kept apart by their credentials, not by fresh instances. This service gets empty storage
    ''' account arguments and the Local location.
    ''' </summary>
    Private Shared ReadOnly LocalService As New PollService(Repository, "", "", GenericDataStore.DataStoreLocationEnumeration.Local, "v1", True)
    ''' <summary>
    ''' Interlocked.Increment returns the new value, so the first credential gets subscription "1"
    ''' and the next gets "2". Parallel test classes never draw the same number. The archive test's
    ''' second credential draws from this same counter.
    ''' </summary>
    Private Shared _LastSubscription As Integer
    ''' <summary>
    ''' Each test works in a subscription of its own, so that session keys made in two tests can't
    ''' meet.
    ''' </summary>
    Private ReadOnly Credential As New Credential With {.SubscriptionKey = CStr(Threading.Interlocked.Increment(_LastSubscription)), .WebAppID = WebAppIdentifier.WebAppIDEnumeration.EZVotePro_v1}

    Private Shared Function PrepareTempRoot() As String
        ' The "N" format gives a GUID of 32 hex digits without hyphens, so each run starts from a
        ' folder of its own.
        Dim root = Path.Combine(Path.GetTempPath(), "DataStoreTests" & Guid.NewGuid().ToString("N"))
        ' Only the local folder is created here. The blob root is only named, and the upload test
        ' creates its container under it.
        Directory.CreateDirectory(Path.Combine(root, "local"))
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(root, "local"))
        Environment.SetEnvironmentVariable("AZURE_STORAGE_STANDIN_ROOT", Path.Combine(root, "blobs"))
        Return root
    End Function

    ''' <summary>
    ''' A polling session made from a one-slide, three-answer template and polled once: answers 1,
    ''' 2 and 2.
    ''' </summary>
    Private Function NewPolledSession(name As String) As Session
        ' Every call reuses template key 100001. This is safe because each test runs under its own
        ' subscription.
        Dim template As New Session With {.SessionKey = "100001", .SessionName = name, .SessionType = Session.SessionTypeEnumeration.TemplateSession}
        Dim slide As New Slide With {.SlideOrdinal = 1, .ResponseCollectionType = Slide.ResponseCollectionTypeEnumeration.AllResponses}
        For ordinal = 1 To 3
            slide.Question.Answers.Add(New Answer With {.AnswerOrdinal = ordinal})
        Next
        template.Slides.Add(slide)
        LocalService.PutTemplateSession(Credential, template.SessionKey, template)

        Dim polling = LocalService.CreatePollingSession(Credential, template.SessionKey, "EzVote")
        LocalService.OpenPolling(Credential, polling.SessionKey, 1)
        Dim responses As New ComponentModel.BindingList(Of Response)
        For Each answer In {1, 2, 2}
            ' Participant keys are the running count, so answers 1, 2 and 2 come from "1", "2" and
            ' "3". Answer counts per ordinal are then 1, 2 and 0.
            Dim participant = CStr(responses.Count + 1)
            responses.Add(New Response With {.ParticipantKey = participant, .KeypadID = participant, .SelectedAnswerOrdinal = answer})
        Next
        ' Responses are recorded to slide 1's open poll and only counted into the session's poll
        ' by CommitResponses.
        LocalService.RecordResponses(Credential, polling.SessionKey, responses, 0)
        LocalService.CommitResponses(Credential, polling.SessionKey)
        ' The program writes each session's slide images into its resources folder.
        Directory.CreateDirectory(LocalService.GetPollingSessionResourcesFolderAbsolutePath(Credential, polling.SessionKey, "\"))
        Return polling
    End Function

    <Fact>
    Public Sub SessionWithSlidesAndResponsesIsSavedLocallyAndReadBack()
        Dim polling = NewPolledSession("Saved")

        Dim stored = LocalService.GetPollingSession(Credential, polling.SessionKey)
        Assert.Equal("Saved", stored.SessionName)
        Assert.Equal(3, stored.Slides.Single().Question.Answers.Count)
        ' Take(3) compares only the three answers' counts, however long the stored array is.
        Assert.Equal({1, 2, 0}, stored.Polls.Single().ResponsesPerAnswer.Take(3))
        Dim responses = LocalService.GetPollResponsesFromDataStore(Credential.SubscriptionKey, Credential.WebAppID, polling.SessionKey, 1,
                                                                   Slide.ResponseCollectionTypeEnumeration.AllResponses, False)
        ' Keys recorded as "1" to "3" are expected back zero-padded to seven characters.
        Assert.Equal({"0000001", "0000002", "0000003"}, responses.Select(Function(r) r.ParticipantKey).OrderBy(Function(k) k))
    End Sub

    <Fact>
    Public Sub SessionHeadersListTheActivePollingSessions()
        Dim polling = NewPolledSession("Listed")

        Dim header = LocalService.GetSessionHeaders(Credential, Session.SessionTypeEnumeration.PollingSession).Single(Function(h) h.SessionKey = polling.SessionKey)
        Assert.Equal("Listed", header.SessionName)
    End Sub

    <Fact>
    Public Sub DeletedSessionLeavesTheActiveListForTheSoftDeletedOne()
        Dim polling = NewPolledSession("Deleted")

        ' Deletion returns True and is expected to be soft: the key moves from the Active list to
        ' the SoftDeleted list, and the session drops out of the headers.
        Assert.True(LocalService.DeleteLocalPollingSession(Credential, polling.SessionKey))

        Assert.DoesNotContain(polling.SessionKey, LocalService.GetSessionList(Credential, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active))
        Assert.Contains(polling.SessionKey, LocalService.GetSessionList(Credential, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.SoftDeleted))
        Assert.DoesNotContain(LocalService.GetSessionHeaders(Credential, Session.SessionTypeEnumeration.PollingSession), Function(h) h.SessionKey = polling.SessionKey)
    End Sub

    <Fact>
    Public Sub ResponsesPerAnswerReportIsSavedAndReadBack()
        Dim polling = NewPolledSession("Reported")

        Dim reportKey = LocalService.CreateResponsesPerAnswerReport(Credential, polling.SessionKey)

        Dim report = LocalService.GetResponsesPerAnswerReport(Credential, reportKey)
        Dim summary = report.PollResponseSummaries.Single()
        ' The report's single poll summary must carry the same 1, 2, 0 counts as the session's
        ' poll.
        Assert.Equal({1, 2, 0}, summary.AnswerResponseSummaries.Select(Function(a) a.ResponseCount))
    End Sub

    <Fact>
    Public Sub TemplateSessionGoesUpToTheBlobStoreAndComesBackDown()
        Dim cloudService As New PollService(Repository, "teststorage", "key", GenericDataStore.DataStoreLocationEnumeration.Cloud, "v1", True)
        ' The storage account holds the sessions container, as the real one does.
        Dim container = Path.Combine(TempRoot, "blobs", "teststorage", "sessions")
        Directory.CreateDirectory(container)
        Dim template As New Session With {.SessionKey = "100002", .SessionName = "Uploaded", .SessionType = Session.SessionTypeEnumeration.TemplateSession}

        cloudService.PutTemplateSession(Credential, template.SessionKey, template)

        ' The upload is expected to leave a blob file named Session100002.xml somewhere under the
        ' container, with a .metadata file beside it that holds a SessionName=Uploaded line.
        Dim blob = Directory.GetFiles(container, "Session100002.xml", SearchOption.AllDirectories).Single()
        Assert.Contains("SessionName=Uploaded", File.ReadAllLines(blob & ".metadata"))
        ' Reading the session through the cloud store brings its file down again.
        Dim localCopy = Directory.GetFiles(Path.Combine(TempRoot, "local"), "Session100002.xml", SearchOption.AllDirectories).Single()
        ' The cloud put also leaves a local copy. Deleting it and reading through the cloud
        ' service must bring the file back at the same path.
        File.Delete(localCopy)
        cloudService.GetTemplateSession(Credential, template.SessionKey)
        Assert.True(File.Exists(localCopy))
    End Sub

    <Fact>
    Public Sub SessionComparisonWithoutATotalPointIsMade()
        Dim polling = NewPolledSession("Compared")
        ' The template's slide and its answers make one slide group of one answer group.
        Dim template = LocalService.GetTemplateSession(Credential, "100001")
        ' The template's slide and all three of its answers point at group ID 1. The template is
        ' then stored again, so the comparison report reads the grouped version.
        template.SlideGroups.Add(New SlideGroup With {.SlideGroupID = 1, .AnswerGroups = New ComponentModel.BindingList(Of AnswerGroup) From {New AnswerGroup With {.AnswerGroupID = 1}}})
        template.Slides(0).SlideGroupID = 1
        For Each answer In template.Slides(0).Question.Answers
            answer.AnswerGroupID = 1
        Next
        LocalService.PutTemplateSession(Credential, template.SessionKey, template)
        Dim definition As New OutcomesModels.SessionComparisonReportDefinition With {.TemplateSessionKey = template.SessionKey}
        ' Nothing is asserted: the test passes if CreateSessionComparisonReport completes without
        ' an exception for this single comparison point.
        definition.ComparisonPointDefinitions.Add(New OutcomesModels.ComparisonPointDefinition With {.ComparisonPointKey = polling.SessionKey, .ComparisonPointLabel = "First"})

        ' No total point is asked for, so no session's counts are rolled up into one.
        LocalService.CreateSessionComparisonReport(Credential, definition)
    End Sub

    <Fact>
    Public Sub RemovedResponsesAreGoneAndTheRemovalReportsSuccess()
        Dim polling = NewPolledSession("Removed")
        ' The lambda queries the store on each call, so each use sees the responses as they stand
        ' after the removals.
        Dim responses = Function() LocalService.GetPollResponsesFromDataStore(Credential.SubscriptionKey, Credential.WebAppID, polling.SessionKey, 1,
                                                                             Slide.ResponseCollectionTypeEnumeration.AllResponses, False)

        ' RemoveResponses takes a participant key, while RemoveResponse takes a response object
        ' read from the store. Both must return True, leaving only participant 0000003.
        Assert.True(LocalService.RemoveResponses(Credential.SubscriptionKey, Credential.WebAppID, polling.SessionKey, "0000001", Session.SessionState.Active))
        Assert.True(LocalService.RemoveResponse(Credential.SubscriptionKey, Credential.WebAppID, polling.SessionKey, responses().Single(Function(r) r.ParticipantKey = "0000002"), Session.SessionState.Active))
        Assert.Equal({"0000003"}, responses().Select(Function(r) r.ParticipantKey))
    End Sub

    <Fact>
    Public Sub SessionWithoutSlidesIsMarkedMissingAndLeftOutOfTheHeaders()
        ' The ad hoc session has no slides. Its resources folder is made as for the other
        ' sessions, so the empty slide list is the difference this test looks at.
        Dim polling = LocalService.CreateAdHocPollingSession(Credential, "EzVote", "Empty")
        Directory.CreateDirectory(LocalService.GetPollingSessionResourcesFolderAbsolutePath(Credential, polling.SessionKey, "\"))

        Assert.DoesNotContain(LocalService.GetSessionHeaders(Credential, Session.SessionTypeEnumeration.PollingSession), Function(h) h.SessionKey = polling.SessionKey)
        Assert.Contains(polling.SessionKey, LocalService.GetSessionList(Credential, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Missing))
    End Sub
End Class
