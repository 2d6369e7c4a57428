' Ends a polling slide show, saves its local or cloud session data, and resumes or cancels a saved
' session. EndSlideShowWithSaveDataAsync hides presenter settings, awaits
' SaveCloudVoteDesktopDataAsync for mobile, anywhere and timeline app types, and then sets
' IsProcessed on the active session and its siblings. Saving relies on _LstPolledSessionsKey,
' which gathers the keys of deactivated local sessions so that they can later be linked as
' siblings. ResumeSession sends a hybrid or online session to a fire-and-forget resume routine and
' handles other sessions itself. ResumeOngoingSession fetches the resumable cloud poll on a worker
' thread before resuming.
Option Strict On
Imports System.Windows
Imports ElectionAppControlLibrary
Imports PollHubProxyForWPF
Imports PollModels

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Window

    ''' <summary>
    ''' Closes out the current slide show according to _SlideShowType. Online deletes an empty cloud
    ''' session and deactivates the hub session. Offline deactivates the local session, records its
    ''' key, writes sibling links and participant info, and then shows either the timeline UI or the
    ''' template sessions. Any exception is passed to HandleException instead of reaching the
    ''' caller.
    ''' </summary>
    Private Async Function SaveCloudVoteDesktopDataAsync() As Task
        Try
            Select Case _SlideShowType
                Case SlideShowTypeEnumeration.Online
                    ' The cloud session is deleted only when it exists and holds fewer than one
                    ' response, so an online poll that nobody answered leaves no cloud record. The
                    ' id goes through CInt, so a non-numeric id throws and lands in the Catch.
                    If _ActivePollingSessionHeader IsNot Nothing AndAlso _MyCloudPollService.GetAllPollResponsesCountFromCloud(CInt(_ActivePollingSessionHeader.ActivePollingDataId)) < 1 Then _MyCloudPollService.DeletePollingSessionFromCloud(CInt(_ActivePollingSessionHeader.ActivePollingDataId))
                    ShowLongOperationPopup("")
                    If _ActivePollingSessionHeader IsNot Nothing Then
                        ' Hub deactivation is guarded separately because the delete above and this
                        ' call both need the header.
                        HubDeactivatePollingSession()
                    End If
                Case SlideShowTypeEnumeration.Offline
                    ' The timer is stopped first so that no offline polling tick fires while the
                    ' session is being saved.
                    If OfflinePollingTimer IsNot Nothing Then OfflinePollingTimer.Stop()
                    ' Late comers are populated when there is no slide deck or the participants
                    ' view model is still empty, so SaveParticipantsInfo below has data to write.
                    If _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.NoSlideDeck OrElse Not IsParticipantsViewModelPopulated() Then PopulateLateComersViewModel()
                    ' When the active session key is the literal "0", its responses are committed
                    ' under that key before the empty-session check.
                    If _ActivePollingSession.SessionKey.Equals("0") Then _MyLocalPollService.CommitResponses(MyLocalCredential, "0", False)

                    ' DiscardEmptySessionData returning True means the session was dropped, so
                    ' nothing is deactivated or recorded. Otherwise the key returned by
                    ' deactivation is added once; blank keys and keys already in the list are
                    ' skipped.
                    If Not _MyLocalPollService.DiscardEmptySessionData(MyLocalCredential, _ActivePollingSession.SessionKey) Then
                        Dim deactivatedSessionKey = _MyLocalPollService.DeactivatePollingSession(MyLocalCredential, _ActivePollingSession.SessionKey)
                        If Not String.IsNullOrWhiteSpace(deactivatedSessionKey) Then
                            If Not _LstPolledSessionsKey.Exists(Function(s) s = deactivatedSessionKey) Then
                                _LstPolledSessionsKey.Add(deactivatedSessionKey)
                            End If
                        End If
                    End If
                    ' In playlist mode, sibling links are written only when the last template is
                    ' playing, the end is forced, or process-later was pressed. A mid-playlist
                    ' template just keeps adding its key to the list.
                    If _SlideShowExecutionType = DorravoCloudVoteEnums.SlideShowExecutionType.Playlist Then
                        If IsLastTemplatePlaying() Or _ForceEndSession Or _ProcessLaterPressed Then
                            _ProcessLaterPressed = False
                            For Each kvp As String In _LstPolledSessionsKey
                                Dim pollsession = _MyLocalPollService.GetPollingSession(MyLocalCredential, kvp)
                                ' Each session stores every other polled key as a sibling. For
                                ' keys A, B and C, A gets [B, C], B gets [A, C] and C gets [A, B].
                                pollsession.SiblingPollSessionIds = _LstPolledSessionsKey.Where(Function(sessid) Not sessid.Equals(kvp)).ToList()
                                _MyLocalPollService.PutPollingSession(MyLocalCredential, kvp, pollsession)
                                SaveParticipantsInfo(kvp)
                            Next
                            If _LateComersViewModels IsNot Nothing Then
                                _LateComersViewModels.Clear()
                            End If
                        End If
                    Else
                        ' Outside playlist mode, participant info is saved for each recorded key
                        ' and for every sibling already stored on that session. A key that is also
                        ' another session's sibling is therefore saved more than once.
                        For Each kvp As String In _LstPolledSessionsKey
                            SaveParticipantsInfo(kvp)
                            Dim pollsession = _MyLocalPollService.GetPollingSession(MyLocalCredential, kvp)
                            If pollsession IsNot Nothing Then
                                For Each siblingId In pollsession.SiblingPollSessionIds
                                    SaveParticipantsInfo(siblingId)
                                Next
                            End If
                        Next
                        If _LateComersViewModels IsNot Nothing Then
                            _LateComersViewModels.Clear()
                        End If
                    End If
                    ' Timeline apps return to the slide-deck source view, and Exit Select skips
                    ' DisplayTemplateSessionsAsync.
                    If AppStateModel.PollingAppType = DorravoCloudVoteEnums.PollingAppType.Timeline Then
                        ShowView("SlideDeckSourceTypeView")
                        InitializeTimelineUi()
                        Exit Select
                    End If
                    Await DisplayTemplateSessionsAsync()
            End Select
        Catch ex As Exception
            HandleException(ex, "SaveCloudVoteDesktopData()")
        End Try
    End Function

    ''' <summary>
    ''' isSessionProcessed is written to the active session and its siblings, or to every recorded
    ''' key when the active session cannot be read. The Finally block returns to the reports view
    ''' whenever _BackToReportsView is set, even after an exception.
    ''' </summary>
    Private Async Function EndSlideShowWithSaveDataAsync(isSessionProcessed As Boolean) As Task
        Try
            HideJoinCodeView()
            _PresenterViewModelObj.ShowMobilePollingSettings = False
            _PresenterViewModelObj.ShowAnywherePollingSettings = False
            If Not _PresenterViewModelObj.ShowStepByStepView Then
                _PresenterViewModelObj.ShowFullHeightTutorialSetting = True
            End If
            Presenter.Topmost = False
            Select Case AppStateModel.PollingAppType
                ' Only these three app types save desktop data here. Any other type goes straight
                ' to marking sessions.
                Case DorravoCloudVoteEnums.PollingAppType.MobilePolling, DorravoCloudVoteEnums.PollingAppType.Anywhere, DorravoCloudVoteEnums.PollingAppType.Timeline
                    Await SaveCloudVoteDesktopDataAsync()
            End Select
            Dim pollsession As Session = Nothing
            Dim lateComerPollSession As Session = Nothing
            ' A failed read is swallowed so that pollsession stays Nothing and the fallback branch
            ' over _LstPolledSessionsKey runs instead.
            Try
                pollsession = _MyLocalPollService.GetPollingSession(MyLocalCredential, _ActivePollingSession.SessionKey)
            Catch
            End Try
            If pollsession IsNot Nothing Then
                ' The session is re-read by its own SessionKey before IsProcessed is set, and is
                ' then written back under that key.
                pollsession = _MyLocalPollService.GetPollingSession(MyLocalCredential, pollsession.SessionKey)
                pollsession.IsProcessed = isSessionProcessed
                _MyLocalPollService.PutPollingSession(MyLocalCredential, pollsession.SessionKey, pollsession)
                ' Sibling ids are the ones written by SaveCloudVoteDesktopDataAsync. If a sibling
                ' cannot be loaded, the exception goes to the outer Catch and the remaining
                ' cleanup steps below are skipped.
                For Each sib In pollsession.SiblingPollSessionIds
                    lateComerPollSession = Nothing
                    lateComerPollSession = _MyLocalPollService.GetPollingSession(MyLocalCredential, sib)
                    lateComerPollSession.IsProcessed = isSessionProcessed
                    _MyLocalPollService.PutPollingSession(MyLocalCredential, sib, lateComerPollSession)
                Next
            Else
                For Each kvp In _LstPolledSessionsKey
                    lateComerPollSession = Nothing
                    lateComerPollSession = _MyLocalPollService.GetPollingSession(MyLocalCredential, kvp)
                    lateComerPollSession.IsProcessed = isSessionProcessed
                    _MyLocalPollService.PutPollingSession(MyLocalCredential, kvp, lateComerPollSession)
                Next
            End If
            SlideShowViewerControlObj.TimelineOverlay.HideNReset()
            ' The current playlist is cleared only after its last template has played.
            If IsLastTemplatePlaying() Then
                ClearCurrentPl()
            End If
            CloseHardwarePolling()
            ResetAppPollingState()
        Catch ex As Exception
            HandleException(ex, "EndSlideShowWithSaveData()")

        Finally
            If _BackToReportsView Then
                BackToReportsView()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Fire-and-forget, so ResumeSession continues without waiting. The polling state is captured
    ''' before SetPreviousPollingSession(False) and is then handed to StartHybridSession on a worker
    ''' thread.
    ''' </summary>
    Private Async Sub ResumeHybridSession()
        _LogerTest.LogInformation("ResumeHybridSession()", "Start")
        Dim previousPollState As ElectionAppControlLibrary.PollingSessionState = _ElectionAppStateManager.GetPollingSessionState()
        SetPreviousPollingSession(False)
        Dim activeQuestion As ElectionQuestion = GetOngoingPollingQuestion()
        Dim lstPrevResp As List(Of Response) = GetPreviousResponsesOnCurrentPoll()
        MyElectionMainAppUserControl.QuestionViewModel.HybridSession = True
        ' Earlier responses and the In Progress status are restored only when a question is still
        ' ongoing.
        If activeQuestion IsNot Nothing Then
            SetPreviousPollingResponses(lstPrevResp)
            UpdatePollingStatusText("In Progress")
        End If
        ShowLongOperationPopup("ResumeOnlineSession")
        Await Task.Run(Sub()
                           StartHybridSession(previousPollState)
                       End Sub)

        _LogerTest.LogInformation("ResumeHybridSession()", "End")
    End Sub
    ''' <summary>
    ''' Mirrors ResumeHybridSession but passes True to SetPreviousPollingSession, sets
    ''' OnlineSession, and starts an online poll session on a worker thread.
    ''' </summary>
    Private Async Sub ResumeOnlineSession()
        Dim previousPollState As ElectionAppControlLibrary.PollingSessionState = _ElectionAppStateManager.GetPollingSessionState()
        SetPreviousPollingSession(True)
        Dim activeQuestion As ElectionQuestion = GetOngoingPollingQuestion()
        Dim lstPrevResp As List(Of Response) = GetPreviousResponsesOnCurrentPoll()
        MyElectionMainAppUserControl.QuestionViewModel.OnlineSession = True
        If activeQuestion IsNot Nothing Then
            SetPreviousPollingResponses(lstPrevResp)
            UpdatePollingStatusText("In Progress")
        End If
        ShowLongOperationPopup("ResumeOnlineSession")
        Await Task.Run(Sub()
                           StartOnlinePollSession(previousPollState)
                       End Sub)
    End Sub


    ''' <summary>
    ''' Waits ten seconds for hardware to start. If no base is connected by then, the
    ''' hardware-not-detected popup is shown.
    ''' </summary>
    Private Async Sub SessionResumingEvent_Handler()
        ShowLongOperationPopup("InitializeHardware")
        Await Task.Delay(10000)
        If MyElectionAppUserControl.ConnectedBasesCount <= 0 Then
            ShowHardwareNotDetectedPopup(False)
        End If
    End Sub
    ''' <summary>
    ''' With resumeSession True, the saved _SessionState is restored and the session is resumed
    ''' according to its type. With False, it is cancelled. SetResumeFlag(False) is reached only by
    ''' the offline resume path and by the cancel paths for online and hybrid sessions.
    ''' </summary>
    Private Async Sub ResumeSession(ByVal resumeSession As Boolean)
        Try
            If resumeSession Then
                SetSessionState(_SessionState)
                UpdateCurrentSessionState(_SessionState)
                ResumeSessionActionState = DorravoCloudVoteEnums.ResumeSessionActionState.Resuming
                RestoreTopicsAndOfflineParticipants()

                ' Hybrid and online resumes return right after starting their async routines, so
                ' the resume flag stays set and ResumeSessionActionState stays Resuming here.
                If SessionTypeEnum.Hybrid = _SessionState.Type Then
                    SetResumeFlag(True)
                    MyElectionMainAppUserControl.IsHybridSessionInProgress = True
                    ResumeHybridSession()
                    Return
                ElseIf SessionTypeEnum.Online = _SessionState.Type Then
                    SetResumeFlag(True)
                    ResumeOnlineSession()
                    Return
                Else
                    SetResumeFlag(True)

                    'set previous poll session id to the active poll id so navigating back will automatically reshow the real time results
                    SetPreviousPollingSession(False)
                    'look for onGoing question
                    If _SessionState.Status = SessionStatus.OnGoing Then
                        ' Polling restarts on the ongoing question with its earlier responses and
                        ' the saved anonymity setting.
                        Dim activeQuestion As ElectionQuestion = GetOngoingPollingQuestion()
                        Dim lstPrevResp As List(Of Response) = GetPreviousResponsesOnCurrentPoll()

                        If activeQuestion IsNot Nothing Then
                            SetPreviousPollingResponses(lstPrevResp)
                            MyElectionMainAppUserControl.QuestionViewModel.StartPolling(activeQuestion, _SessionState.IsAnonymous)
                            UpdatePollingStatusText("In Progress")
                        End If
                        ' An ad hoc session switches the poll type to adhoc and removes a faulty
                        ' question left from before.
                        If _SessionState.IsAdhocPollingSession Then
                            MyActiveElectionAppUserControl.SetPollType(ElectionAppUserControl.PollingType.adhoc)
                            MyElectionMainAppUserControl.ActiveAdhocPolling()
                            MyElectionMainAppUserControl.QuestionViewModel.DeleteFaultyQuestionForResumingAdhoc()
                        End If
                    End If
                    ' The offline resume finishes synchronously, so the state returns to None
                    ' before the operator panel is shown.
                    ResumeSessionActionState = DorravoCloudVoteEnums.ResumeSessionActionState.None
                    OperatorPanel?.Show()
                End If
            Else
                ' Online and hybrid cancellations stop the remote session before cancelling the
                ' offline resume.
                If SessionTypeEnum.Online = _SessionState.Type Then
                    ResumeSessionActionState = DorravoCloudVoteEnums.ResumeSessionActionState.Cancel
                    StopTownvoteOnlineSession()
                    CancelResumeOfflineSessionOperation()
                ElseIf SessionTypeEnum.Hybrid = _SessionState.Type Then
                    ResumeSessionActionState = DorravoCloudVoteEnums.ResumeSessionActionState.Cancel
                    StopHybridSession_clicked()
                    CancelResumeOfflineSessionOperation()
                Else
                    ' For other types, the resume operation is cancelled and the method returns
                    ' without clearing the resume flag.
                    CancelResumeOfflineSessionOperation()
                    Return
                End If
            End If
            SetResumeFlag(False)
        Catch ex As Exception
            HandleException(ex, "ResumeSession")
        End Try
    End Sub
    ''' <summary>
    ''' Does nothing when no resume is in progress. Otherwise the resumable cloud poll is looked up
    ''' and ResumeOnlineSession is called with it and its polling data id.
    ''' </summary>
    Public Async Sub ResumeOngoingSession()
        _LogerTest.LogInformation("ResumeOngoingSession()", "Start")
        Try
            GetSortingSettings()
            If ResumeSessionActionState = DorravoCloudVoteEnums.ResumeSessionActionState.None Then Return

            ' The resumable cloud poll of the saved session (its polling data id and participant
            ' count) is fetched on a worker thread and kept in _CloudPollingSession, then the hub
            ' session is resumed on it. The popup is hidden here only when an exception occurs.
            Dim pollingDataId As String = MyActiveElectionAppUserControl.PollingDataId
            ' Both values are read into locals before Task.Run, so the worker lambda uses them
            ' instead of accessing the control.
            Dim totalParticipants As Integer = MyActiveElectionAppUserControl.MyParticipants.Count
            Await Task.Run(Sub()
                               ' A non-numeric id makes CInt throw inside the task. Await rethrows
                               ' it into the Catch.
                               _CloudPollingSession = _MyCloudPollService.GetSingleResumableCloudPoll(CInt(pollingDataId), totalParticipants)
                           End Sub)
            ' When no resumable poll is found, the method simply ends.
            If _CloudPollingSession IsNot Nothing Then ResumeOnlineSession(_CloudPollingSession, pollingDataId)
        Catch ex As Exception
            HandleException(ex, "ResumeOngoingSession()")
            HideLongOperationPopup()
        End Try
        ' The end entry is logged after a handled exception as well, because the Catch does not
        ' rethrow.
        _LogerTest.LogInformation("ResumeOngoingSession()", "End")
    End Sub
End Class
End Namespace
