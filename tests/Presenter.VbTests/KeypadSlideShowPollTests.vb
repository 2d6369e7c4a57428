Imports System.Threading
Imports BaseStation
Imports LoggingLibrary
Imports PollDataStore
Imports PollModels
Imports PollServiceLibrary
Imports SubscriptionModels

''' <summary>
''' A keypad slide-show poll as the presenter runs it: the base (the stand-in on 127.0.0.1) opened
''' through HardwarePollingManager, the new keypad responses recorded into the polling session of
''' the local store as RecordNewResponses does, then polling closed and the responses committed.
''' Every file lands under one temp folder.
''' </summary>
Public Class KeypadSlideShowPollTests
    Private Const EthernetIp As String = "127.0.0.1"
    Private Const EthernetPort As Integer = 2101
    Private Shared ReadOnly TempRoot As String = PrepareTempRoot()

    Private Shared Function PrepareTempRoot() As String
        Dim root = Path.Combine(Path.GetTempPath(), "PresenterTests" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(root, "local"))
        Environment.SetEnvironmentVariable("HOME", root)
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(root, "local"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(root, "config"))
        Environment.SetEnvironmentVariable("AZURE_STORAGE_STANDIN_ROOT", Path.Combine(root, "blobs"))
        Return root
    End Function

    Private Shared Sub WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 15)
        ' The condition is read while the base's own threads still fill its lists, so a read that
        ' fails before the deadline counts as not yet.
        Dim deadline = DateTime.Now.AddSeconds(seconds)
        While DateTime.Now < deadline
            Try
                If condition() Then Exit While
            Catch ex As Exception
            End Try
            Thread.Sleep(50)
        End While
        Assert.True(condition(), "timed out")
    End Sub

    <Fact>
    Public Sub KeypadVotesOfAnOpenPollAreSavedToThePollingSession()
        Dim store As New PollService(New LiteDBRepository(New Logging("Litedb")), "", "", GenericDataStore.DataStoreLocationEnumeration.Local, "v1", True)
        Dim credential As New Credential With {.SubscriptionKey = "77", .WebAppID = WebAppIdentifier.WebAppIDEnumeration.EZVotePro_v1}
        Dim template As New Session With {.SessionKey = "200001", .SessionName = "Keypads", .SessionType = Session.SessionTypeEnumeration.TemplateSession}
        ' The slide keeps the collection type a new slide gets.
        Dim slide As New Slide With {.SlideOrdinal = 1}
        For ordinal = 1 To 4
            slide.Question.Answers.Add(New Answer With {.AnswerOrdinal = ordinal})
        Next
        template.Slides.Add(slide)
        store.PutTemplateSession(credential, template.SessionKey, template)
        Dim polling = store.CreatePollingSession(credential, template.SessionKey, "EzVote")

        Using base As New BaseStationServer(EthernetIp, EthernetPort, &HA1B2C3)
            base.Start()
            Dim manager As New HardwarePollingManager.HardwarePollingManager(True, Path.Combine(TempRoot, "hw"), False)
            manager.InitializeEthernetHardware("1", EthernetIp)
            manager.ConnectEthernetDevices(New List(Of String) From {EthernetIp})
            WaitFor(Function() manager.IsBaseConnected())

            store.OpenPolling(credential, polling.SessionKey, 1)
            manager.OpenPolling(4, True)
            WaitFor(Function() base.PollingOpen)
            base.SendKeypadResponse(5, &H10203, 2)
            base.SendKeypadResponse(7, &H10204, 3)
            base.SendKeypadResponse(8, &H10205, 3)

            ' RecordNewResponses: answers 1 to 10, keyed by the keypad serial number.
            Dim recorded As New BindingList(Of Response)
            WaitFor(Function()
                        For Each entry In manager.GetNewResponsesForOpenPoll(20)
                            If entry.SelectedAnswerOrdinal >= 1 AndAlso entry.SelectedAnswerOrdinal <= 10 Then
                                recorded.Add(New Response With {.SelectedAnswerOrdinal = entry.SelectedAnswerOrdinal, .ParticipantKey = entry.KeypadSerialNumber, .KeypadID = CStr(entry.KeypadID), .RecordedDateTime = Now})
                            End If
                        Next
                        Return recorded.Count >= 3
                    End Function)
            ' Into the active slide's poll: ordinal 0 until the first commit makes its poll.
            store.RecordResponses(credential, polling.SessionKey, recorded, polling.Slides(0).PollOrdinal)
            manager.ClosePolling()
            store.CommitResponses(credential, polling.SessionKey)
            manager.DisconnectAll()
        End Using

        Dim saved = store.GetPollingSession(credential, polling.SessionKey)
        Assert.Equal({0, 1, 2, 0}, saved.Polls.Single().ResponsesPerAnswer.Take(4))
        Dim responses = store.GetPollResponsesFromDataStore(credential.SubscriptionKey, credential.WebAppID, polling.SessionKey, 1, Slide.ResponseCollectionTypeEnumeration.AllResponses, False)
        Assert.Equal({"5", "7", "8"}, responses.Select(Function(r) r.KeypadID).OrderBy(Function(k) k))
    End Sub
End Class
