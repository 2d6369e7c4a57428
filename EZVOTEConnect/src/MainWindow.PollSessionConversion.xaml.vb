' Turns legacy presentation files and team-game session folders into polling sessions in the local
' poll service, and fills the active and archived report lists. The presentation path reads the
' top-level .pptx files in a folder and converts them one at a time. Each one converted moves to
' an archive folder. The games path reads each stored session through an ARService, saves it
' locally, replays every poll's responses, registers the participants, moves the slide images, and
' then deletes the source folder. Errors go to HandleException instead of propagating.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports System.Windows.Threading
Imports System.Reflection
Imports PollModels

Partial Public Class MainWindow
    Inherits Window


#Region "Methods"

    ''' <summary>
    ''' Updates the pending count, then converts each top-level .pptx file in turn, awaiting each
    ''' one before starting the next.
    ''' </summary>
    Private Async Function ConvertEZVotePPTXFilesToPollingSessions() As Task
        Try
            Dim pptxFiles As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(EZVotePolledPPTXDirectoryPath, FileIO.SearchOption.SearchTopLevelOnly, "*.pptx")
            ' With no files the count field is not touched, so it keeps any earlier value.
            If pptxFiles.Count > 0 Then
                _PollSessionsToProcessCount = pptxFiles.Count
            End If

            For Each pptxFile As String In pptxFiles
                ' BeginInvoke only queues the count refresh on the UI thread and does not wait for
                ' it, so it runs once before each file.
                Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf UpdateProcessPollsCount))
                ' Checked before each file, so an exit request stops after the current file and
                ' leaves the rest unconverted.
                If UserHasConfirmedExitApp Then Exit For
                Await ConvertEzPPTXToSession(PollModels.Session.SessionTypeEnumeration.Device, pptxFile)
            Next

        Catch ex As Exception
            HandleException(MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Function

    ''' <summary>
    ''' Works through every game folder's PollingSessions subfolder, one session folder at a time.
    ''' </summary>
    Private Async Function ConvertGamesPollToPollingSessions() As Task
        Try
            ' An empty array makes the loop a no-op when the games root folder is missing.
            Dim gameFolders As String() = New String() {}
            If Directory.Exists(GamesRootFolder) Then
                gameFolders = Directory.GetDirectories(GamesRootFolder)
            End If

            Dim pollingSessionsFolder As String = String.Empty
            Dim sessionFolders As String() = Nothing
            Dim sessionFiles As Object = Nothing
            Dim arService As New ARServiceForFileSystem.ARServiceForFileSystem()
            Dim arSession As ARModels.Session = Nothing
            Dim sessionKey As String = String.Empty
            Dim pollSession As PollModels.Session = Nothing
            Dim responses As New BindingList(Of PollModels.Response)()
            Dim imagesMoved As Boolean = False
            Dim participantKeys As New List(Of String)()
            Dim participant As PollModels.Participant = Nothing

            For Each gameFolder As String In gameFolders
                pollingSessionsFolder = gameFolder & "\PollingSessions"
                If Directory.Exists(pollingSessionsFolder) Then
                    ' The folder path is matched by substring, tested in the order App7, App8,
                    ' App9. A path matching none of them gets no Authenticate call here.
                    If pollingSessionsFolder.Contains("App7") Then
                        arService.Authenticate("", "EZCategories")
                    ElseIf pollingSessionsFolder.Contains("App8") Then
                        arService.Authenticate("", "EZTrivia")
                    ElseIf pollingSessionsFolder.Contains("App9") Then
                        arService.Authenticate("", "EZScholar")
                    End If

                    sessionFolders = Directory.GetDirectories(pollingSessionsFolder)
                    For Each sessionFolder As String In sessionFolders
                        ' Resets the per-session response and participant lists and reads only the
                        ' folder's top-level .xml files.
                        If sessionFolders.Count() > 0 Then
                            sessionFiles = Nothing
                            responses = New BindingList(Of PollModels.Response)()
                            participantKeys = New List(Of String)()
                            sessionFiles = My.Computer.FileSystem.GetFiles(sessionFolder, FileIO.SearchOption.SearchTopLevelOnly, "*.xml")
                        End If

                        ' Reset for each folder, so only this folder's image move decides whether
                        ' it gets deleted.
                        imagesMoved = False
                        If sessionFiles.Count > 0 Then
                            pollSession = New PollModels.Session(True)
                            ' The key comes from the first XML file's name with every "Session"
                            ' and ".xml" removed, so "Session42.xml" gives "42".
                            sessionKey = My.Computer.FileSystem.GetFileInfo(CStr(sessionFiles(0))).Name.Replace("Session", "").Replace(".xml", "")
                            arSession = arService.GetPollingSession(sessionKey)
                            pollSession.ConvertARModelSession(arSession)
                            pollSession.Slides = pollSession.ReOrderSlidesBySlideOrdinal(pollSession.Slides)
                            pollSession.AssignPollOrdinal()
                            pollSession.SessionType = PollModels.Session.SessionTypeEnumeration.Device
                            pollSession.Tags.Add(New PollModels.Tag() With {.Name = "Team Games"})
                            pollSession.ActivePollSlideOrdinal = 1
                            ' The prepared session is stored before any responses are recorded
                            ' under its key.
                            MyLocalPollService.PutPollingSession(CommonComponents.MyLocalCredential, pollSession.SessionKey, pollSession)

                            For Each poll As PollModels.Poll In pollSession.Polls
                                ' Responses are fetched per poll ordinal and converted to the
                                ' local response model before recording.
                                responses = PollModels.Response.ConvertARResponses(arService.GetPollResponses(sessionKey, poll.PollOrdinal, False, Nothing, True))
                                ' Keys are distinct only within one poll, and cross-poll
                                ' duplicates are removed after the loop.
                                participantKeys.AddRange(responses.Select(Function(response) response.ParticipantKey).Distinct())
                                MyLocalPollService.RecordResponses(CommonComponents.MyLocalCredential, pollSession.SessionKey, responses, 0)
                                MyLocalPollService.CommitResponses(CommonComponents.MyLocalCredential, pollSession.SessionKey, False)
                                ' The commit stored the poll's counts with the session: go on from the stored copy.
                                pollSession = MyLocalPollService.GetPollingSession(CommonComponents.MyLocalCredential, pollSession.SessionKey)
                                ' Moves the active slide forward once per poll, so with three
                                ' polls the stored value goes 2, 3, then 4.
                                pollSession.ActivePollSlideOrdinal += 1
                                MyLocalPollService.PutPollingSession(CommonComponents.MyLocalCredential, pollSession.SessionKey, pollSession)
                            Next

                            ' Each participant key is registered once, however many polls they
                            ' answered.
                            participantKeys = participantKeys.Distinct().ToList()
                            For Each participantKey As String In participantKeys
                                participant = New PollModels.Participant()
                                participant.ParticipantKey = participantKey
                                MyLocalPollService.RegisterParticipantToPollingSession(CommonComponents.MyLocalCredential, participant, pollSession.SessionKey)
                            Next

                            ' Resets the active slide to the first one after the replay loop left
                            ' it past the last poll.
                            pollSession.ActivePollSlideOrdinal = 1
                            MyLocalPollService.PutPollingSession(CommonComponents.MyLocalCredential, pollSession.SessionKey, pollSession)

                            Try
                                ' Images come from the folder's Resources subfolder. A failure is
                                ' logged and leaves imagesMoved False, so the folder is kept.
                                MoveGamesSessionSlideImages(CommonComponents.MyLocalCredential, pollSession.SessionKey, sessionFolder & "\Resources", PollModels.Session.SessionTypeEnumeration.Device)
                                imagesMoved = True
                            Catch ex As Exception
                                HandleException(MethodBase.GetCurrentMethod().Name, ex)
                            End Try

                            If imagesMoved Then
                                ' Pauses half a second before the recursive delete, which only
                                ' follows a successful image move.
                                Thread.Sleep(500)
                                Try
                                    Directory.Delete(sessionFolder, True)
                                Catch ex As Exception
                                    HandleException(MethodBase.GetCurrentMethod().Name, ex)
                                End Try
                            End If
                        Else
                            ' A session folder without XML files is deleted outright, and any
                            ' error is ignored without logging.
                            Try
                                Directory.Delete(sessionFolder, True)
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                End If
            Next

        Catch ex As Exception
            ' An exception outside the inner Try blocks ends all remaining folder processing for
            ' this call.
            HandleException(MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Function

    ''' <summary>
    ''' Archives the source file only when CreateDeviceSessionFromPPTX returns a session. On Nothing
    ''' the file stays where it is.
    ''' </summary>
    Private Async Function ConvertEzPPTXToSession(sessionType As PollModels.Session.SessionTypeEnumeration, targetEZVotePPTXFullPathFileName As String) As Task
        Try
            Dim convertedSession As PollModels.Session = Await CreateDeviceSessionFromPPTX(sessionType, targetEZVotePPTXFullPathFileName)
            If convertedSession IsNot Nothing Then
                _Loger.LogInformation("ConvertEzPPTXToSession", "MoveFile from Dorravo folder")
                ' Keeps the text after the last backslash, so "C:\in\a.pptx" gives "a.pptx".
                Dim pptxFileName As String = targetEZVotePPTXFullPathFileName.Substring(targetEZVotePPTXFullPathFileName.LastIndexOf("\") + 1)
                ' Overwrite is True, so an archived file with the same name is replaced.
                My.Computer.FileSystem.MoveFile(targetEZVotePPTXFullPathFileName, EZVotePolledPPTXArchiveDirectoryPath & "\" & pptxFileName, True)
            End If

        Catch ex As Exception
            HandleException("MainWindow.ConvertEzPPTXToSession", ex)
        End Try
    End Function

    ''' <summary>
    ''' Async Sub, so callers cannot await it. Nothing is reloaded while a conversion is running,
    ''' and deleted sessions load only when the view model allows restoring them.
    ''' </summary>
    Public Async Sub DisplayPollSessionsAsync()
        Try

            If IsConversionInProgress() Then Exit Try

            Await DisplayActivePollSessionsAsync()

            Await DisplayArchivedPollSessionsAsync()

            If _MainWindowViewModelObj.AllowRestoreDeletedPolls Then Await DisplayDeletedPollSessionsAsync()

        Catch ex As Exception
            HandleException("MainWindow.DisplayPollSessions", ex)
        End Try
    End Sub

    Private Async Function DisplayActivePollSessionsAsync() As Task
        Try
            PollsListViewerControl.ShowLoadingMessage("Loading Reports")
            ' The item list is built on a pool thread, and after the Await the control calls
            ' resume on the UI context.
            Await Task.Run(Sub() _PollListItemViewModels = GetActivePollListItemViewModels())

            ' Removing before adding keeps exactly one ProcessingEnable subscription however many
            ' times the list is reloaded.
            RemoveHandler PollsListViewerControl.ProcessingEnable, AddressOf ProcessingEnable_Handler
            AddHandler PollsListViewerControl.ProcessingEnable, AddressOf ProcessingEnable_Handler
            PollsListViewerControl.LoadItems(_PollListItemViewModels, True)
            ' Default list settings are applied again after each reload.
            ApplyListViewersDefaultSettings()
            PollsListViewerControl.HideLoadingMessage()

        Catch ex As Exception
            HandleException("MainWindow.DisplayActivePollSessions", ex)
        End Try
    End Function

    Private Async Function DisplayArchivedPollSessionsAsync() As Task
        Try
            ArchivedPollsListViewerControl.ShowLoadingMessage("Loading Archived Reports")
            Await Task.Run(Sub() _ArchivedPollsListItemViewModels = GetArchivedPollListItemViewModels())

            ' Same single-subscription pattern as the active list, applied to the archived list
            ' control.
            RemoveHandler ArchivedPollsListViewerControl.ProcessingEnable, AddressOf ProcessingEnable_Handler
            AddHandler ArchivedPollsListViewerControl.ProcessingEnable, AddressOf ProcessingEnable_Handler
            ArchivedPollsListViewerControl.LoadItems(_ArchivedPollsListItemViewModels, True)
            ApplyListViewersDefaultSettings()
            ArchivedPollsListViewerControl.HideLoadingMessage()

        Catch ex As Exception
            HandleException("MainWindow.DisplayArchivedPollSessions", ex)
        End Try
    End Function


#End Region


End Class
