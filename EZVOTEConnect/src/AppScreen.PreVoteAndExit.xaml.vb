' Handles the main window's exit path and the pre-vote flow for election questions. Exit is
' refused while an online session or projector polling is active. Otherwise it either offers to
' save unsaved running data or saves and discards the election session and quits. Sidebar and
' answer-option settings are persisted through _ElectionAppStateManager and pushed to each
' election control that exists. A pre-vote starts in InitiatePreVote_handler, which builds
' CurrentPreVoteVM for the chosen question and hands it to a hybrid, online or offline start
' routine. The view model's events, wired by AddPreVoteHandlers, call back into
' ClosePreVote_Handler and the save handlers, which find the question again through
' CurrentPreVoteVM.index.
Imports CloudVotePathsLocator
Imports CloudVotePathsLocator.PathsLocator
Imports System.Runtime.InteropServices
Imports ElectionAppControlLibrary
Imports WelneVex
Imports ListViewControl
Imports OfficeOpenXml
Imports TorvaNex
Imports System.Threading
Imports SlideShowViewerControl
Imports System.Windows
Imports System.Windows.Threading
Imports ARModels
Imports LoggingLibrary
Imports PollModels
Imports ProgressActivityLibrary
Imports VotingGridApp
Imports System.Net.WebSockets
Imports System.Drawing.Printing
Imports PollHubProxyForWPF
Imports System.Data.SqlTypes
Imports CloudVoteAPIClientLibrary
Imports SubscriptionModels

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Window



    ''' <summary>
    ''' Stops the slide-show media player and resets its state so no video keeps playing past exit;
    ''' any failure goes to HandleException rather than escaping to the click handler.
    ''' </summary>
    Private Sub StopAndResetPlayingVideo()
        Try
            SlideShowViewerControlObj.MediaPlayer.Stop()
            SlideShowViewerControlObj.MediaPlayer.ResetMediaState()
        Catch ex As Exception
            HandleException(ex, "StopAndResetPlayingVideo")
        End Try
    End Sub

    ''' <summary>
    ''' In election townvote apps, exit is refused while either election control reports an online
    ''' session, or while the projector grid is polling with projector view on. Each refusal returns
    ''' to the home screen, hides any long-operation popup and shows a 3.5-second error toast.
    ''' </summary>
    Private Sub btnExitApp_Click(sender As Object, e As RoutedEventArgs)
        Try
            If AppStateModel.PollingAppType.Equals(DorravoCloudVoteEnums.PollingAppType.ElectionsTownvote) Then
                ' With VotingGrid Nothing, the ?. gives a null Boolean, and the nullable Or then
                ' depends on MyElectionAppUserControl.OnlineSession alone. If treats a null result
                ' as False, so Nothing Or False does not block but Nothing Or True does.
                If (VotingGrid?.VotingGridElectionAppUserControl.OnlineSession Or Me.MyElectionAppUserControl.OnlineSession) Then
                    GoToHomeScreen()
                    HideLongOperationPopup()
                    ShowToastMessage("Please stop online session first to complete this action.", "Error", 3500)
                    Return
                End If
                ' With VotingGrid Nothing, the nullable And yields either Nothing or False, so
                ' this check never blocks when there is no projector grid.
                If (VotingGrid?.VotingGridElectionAppUserControl.IsPolling And Me.IsProjectorViewEnabled) Then
                    GoToHomeScreen()
                    HideLongOperationPopup()
                    ShowToastMessage("Please close polling to complete this action.", "Error", 3500)
                    Return
                End If
            End If
            ' The video is stopped before the branch below, so it stops both when the app quits
            ' now and when exit waits on the save popup.
            StopAndResetPlayingVideo()
            ' A running session with unsaved data defers the exit. _ExitButtonPressed is set
            ' before the save choice is offered. Demo mode skips the choice by calling
            ' btnDontSaveData_Click directly; otherwise SaveDataPopup is shown and QuitApp is not
            ' called on this path.
            If AppStateModel.PollingSessionState = DorravoCloudVoteEnums.PollingSessionState.Running AndAlso AppStateModel.DataSavingState = DorravoCloudVoteEnums.DataSavingState.Unsaved Then
                _ExitButtonPressed = True
                If _IsDemoMode Then
                    btnDontSaveData_Click(sender, e)
                Else
                    ShowLongOperationPopup("SaveDataPopup")
                End If
            Else
                ' Immediate-quit path: the settings view is closed and a running session is ended
                ' without saving. For townvote apps the session is then saved when auto-save is
                ' allowed and discarded afterwards. QuitApp runs for every app type.
                _PresenterViewModelObj.ShowSettingsView = False
                If AppStateModel.PollingSessionState = DorravoCloudVoteEnums.PollingSessionState.Running Then
                    EndSlideShowWithoutSave()
                End If
                If AppStateModel.PollingAppType.Equals(DorravoCloudVoteEnums.PollingAppType.ElectionsTownvote) Then
                    If IsElectionAutoSaveSessionAllowed() Then
                        ' IsLastPollingSessionOnProjectorScreen picks the control that owns the
                        ' session: the projector grid's control or MyElectionAppUserControl. Only
                        ' the second branch clears IsPollingProgress and writes _SessionState back
                        ' through UpdateCurrentSessionState.
                        If IsLastPollingSessionOnProjectorScreen Then
                            VotingGrid.VotingGridElectionAppUserControl.SaveSession()
                        Else
                            MyElectionAppUserControl.SaveSession()
                            _SessionState.IsPollingProgress = False
                            UpdateCurrentSessionState(_SessionState)
                        End If
                    End If
                    ' SetLocalServices runs before the discard in both branches. The projector
                    ' branch uses ?., so a missing VotingGrid skips its discard.
                    If IsLastPollingSessionOnProjectorScreen Then
                        SetLocalServices()
                        VotingGrid?.VotingGridElectionAppUserControl.DicardSession()
                    Else
                        SetLocalServices()
                        MyElectionAppUserControl.DicardSession()
                    End If

                    ' The operator panel's OnlineSession is cleared and forceClosing is set before
                    ' Close is called, and only when the panel exists.
                    If OperatorPanel IsNot Nothing Then
                        OperatorPanel.OnlineSession = False
                        OperatorPanel.forceClosing = True
                        OperatorPanel.Close()
                    End If
                End If
                QuitApp()
            End If
        Catch ex As Exception
            HandleException(ex, "btnExitApp_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the whole _ActiveTemplateSession back through the local poll service under its own
    ''' SessionKey. If the put throws, HidePopup is skipped and the popup stays open.
    ''' </summary>
    Private Sub BtnApplySettings_Click(sender As Object, e As RoutedEventArgs)
        Try
            _MyLocalPollService.PutTemplateSession(CommonComponents.MyLocalCredential,
                                               _ActiveTemplateSession.SessionKey, _ActiveTemplateSession)
            HidePopup()
        Catch ex As Exception
            HandleException(ex, "BtnApplySettings_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Only the first SaveState slot is filled here, and settings are persisted before they are
    ''' fanned out to the controls. There is no Try, so exceptions reach the caller;
    ''' SaveMotionMemberaLocally_Handler wraps this call in its own catch.
    ''' </summary>
    Private Sub MainSideBarSettingsChangedHandler(settings As MainSidebarSettings)
        _ElectionAppStateManager.SaveState(settings, Nothing, Nothing, Nothing, Nothing)
        IsProjectorViewEnabled = settings.SeperateVotingGrid
        SetActiveElectionAppUserControl()
        If MyElectionMainAppUserControl.QuestionViewModel IsNot Nothing Then
            MyElectionMainAppUserControl.QuestionViewModel.IsAnonymousSession = settings.SessionAnonymousMode
        End If
        AutoPreview = settings.AutoPreview
        MyElectionMainAppUserControl.TipCount = settings.TipsCount

        MyElectionAppUserControl.ShowTips = settings.ShowTips
        OperatorPanelViewModel.MyActiveElectionAppUserControl.tipCount = settings.TipsCount
        OperatorPanelViewModel.MyActiveElectionAppUserControl.ShowTips = settings.ShowTips
        VotingGrid.SetWindowOnTop(settings.StayOnTop)
        If OperatorPanel IsNot Nothing Then
            OperatorPanel.SetWindowOnTop(settings.StayOnTopForOperatorPanel)
        End If
        ' When auto-preview is off and the projector grid shows a question without polling, the
        ' review state is cleared and the grid swaps its question view for the holding screen. And
        ' evaluates every operand here.
        If AutoPreview = False And VotingGrid.VotingGridElectionAppUserControl.Visibility = Visibility.Visible And VotingGrid.VotingGridElectionAppUserControl.IsPolling = False Then
            MyElectionMainAppUserControl.QuestionViewModel.SetQuestionsReviewingState(False)
            VotingGrid.VotingGridElectionAppUserControl.Visibility = Visibility.Collapsed
            VotingGrid.HoldingScreen.Visibility = Visibility.Visible
        End If
        ' Turning the separate voting grid off hides the grid window, but turning it on does not
        ' show the window here.
        If settings.SeperateVotingGrid = False Then
            VotingGrid.Visibility = Visibility.Collapsed
        End If
        MyElectionAppUserControl.IsVoteChangeAllowed = settings.AllowVoteChange
        OperatorPanelViewModel.IsVoteChangeAllowed = settings.AllowVoteChange
        VotingGrid.VotingGridElectionAppUserControl.IsVoteChangeAllowed = settings.AllowVoteChange
        ' Unlike the direct assignments above, ApplyRemoveLeastVoteGetterState null-checks each
        ' control it touches.
        ApplyRemoveLeastVoteGetterState(settings)
        MyElectionAppUserControl.SetGroupVoteSummaryEnabled(settings.ShowSummary)
        VotingGrid.VotingGridElectionAppUserControl.SetGroupVoteSummaryEnabled(settings.ShowSummary)
        ' The summary flag reaches up to three controls; the operator panel's control gets it only
        ' when the panel and its control both exist.
        If OperatorPanel IsNot Nothing AndAlso OperatorPanel.ElectionAppUserControl IsNot Nothing Then
            OperatorPanel.ElectionAppUserControl.SetGroupVoteSummaryEnabled(settings.ShowSummary)
        End If
    End Sub

    ''' <summary>
    ''' Fans the RemoveLeastVoteGetter flag out to each election control that exists, and uses the
    ''' same flag for IsReVotingEnabled on the main question view model. Null settings change
    ''' nothing.
    ''' </summary>
    Private Sub ApplyRemoveLeastVoteGetterState(settings As MainSidebarSettings)
        If settings Is Nothing Then Return
        Dim shouldRemove As Boolean = settings.RemoveLeastVoteGetter

        If MyElectionAppUserControl IsNot Nothing Then
            MyElectionAppUserControl.SetemoveLeastVoteGetter(shouldRemove)
        End If
        If VotingGrid IsNot Nothing AndAlso VotingGrid.VotingGridElectionAppUserControl IsNot Nothing Then
            VotingGrid.VotingGridElectionAppUserControl.SetemoveLeastVoteGetter(shouldRemove)
        End If
        If OperatorPanel IsNot Nothing AndAlso OperatorPanel.ElectionAppUserControl IsNot Nothing Then
            OperatorPanel.ElectionAppUserControl.SetemoveLeastVoteGetter(shouldRemove)
        End If
        If MyElectionMainAppUserControl IsNot Nothing AndAlso MyElectionMainAppUserControl.QuestionViewModel IsNot Nothing Then
            MyElectionMainAppUserControl.QuestionViewModel.IsReVotingEnabled = shouldRemove
        End If
    End Sub

    ''' <summary>
    ''' The projector grid window is made visible before the speaker queue view model is handed to
    ''' it.
    ''' </summary>
    Private Sub InitializeSpeakerQueueForSeprateScreenHandler(SpeakerQueueVM As ElectionAppControlLibrary.SpeakerQueueViewModel)
        VotingGrid.Visibility = Visibility.Visible
        VotingGrid.InitializeSpeakerQueue(SpeakerQueueVM)
    End Sub

    ''' <summary>
    ''' Fills only the fifth SaveState slot and shows a one-second success toast. Failures are
    ''' reported under the name SaveAnswerSettingsHandler.
    ''' </summary>
    Private Sub SaveAnswerOptionSettings(answersOptionSettings As AnswerOptionSettings)
        Try
            _ElectionAppStateManager.SaveState(Nothing, Nothing, Nothing, Nothing, answersOptionSettings)
            ShowToastMessage("Answer text settings saved.", "Success", 1000)
        Catch ex As Exception
            HandleException(ex, "SaveAnswerSettingsHandler")
        End Try
    End Sub

#Region "PreVote"
    ' this is clloing when user click on  btn inside each row inside question list calling PreVote name
    ''' <summary>
    ''' The index selects from QuestionList. An out-of-range index throws and is handled by the
    ''' catch below.
    ''' </summary>
    Private Sub InitiatePreVote_handler(index As Integer)
        Try
            ' baseInitializingForPreVote starts cleared. It is set again only when no hardware
            ' base is connected, and OpenPreVotePolling clears it.
            baseInitializingForPreVote = False
            Dim pvquestion As ElectionQuestion = MyElectionMainAppUserControl.QuestionViewModel.QuestionList(index)
            ' A fresh view model replaces any earlier one on every call, so handlers are attached
            ' to it again below.
            CurrentPreVoteVM = New PreVoteViewModel()
            Dim settings As VotingGridSideBarSettings = MyElectionAppUserControl.GetVotingGridSidebarSettings()
            CurrentPreVoteVM.isHighContrastMode = settings.ShowColorBlind

            ' NoGrid questions allow voting only when the poll is neither anonymous nor already
            ' polled; grid questions block only on HasPolled. For example, an anonymous unpolled
            ' NoGrid question is disabled, while the same question on a grid is enabled.
            If pvquestion.VotingGridType = ElectionAppEnums.VotingGridTypeEnum.NoGrid Then
                CurrentPreVoteVM.IsVotigEnable = Not pvquestion.IsAnonymousPoll AndAlso Not pvquestion.HasPolled
            Else
                CurrentPreVoteVM.IsVotigEnable = Not pvquestion.HasPolled
            End If
            AddPreVoteHandlers()
            CurrentPreVoteVM.Topic = pvquestion.Title
            CurrentPreVoteVM.Notes = pvquestion.notes
            CurrentPreVoteVM.UpdateMotionLists(MyElectionMainAppUserControl.motionNamesList,
                                                MyElectionMainAppUserControl.secondNamesList)
            ' An empty motion or second person leaves the view model's default selection
            ' untouched.
            If pvquestion.motionPerson <> "" Then CurrentPreVoteVM.MotionSelectedItem = pvquestion.motionPerson
            If pvquestion.secondPerson <> "" Then CurrentPreVoteVM.SecondSelectedItem = pvquestion.secondPerson
            ' Storing the index lets the close, resume and save handlers find the same question in
            ' QuestionList later. The timer value comes from the lockbox key PreVoteTimerValue,
            ' which SaveLastTimerValueForLater writes.
            CurrentPreVoteVM.index = index
            'get string then convert back to TimeSpan
            CurrentPreVoteVM.setTimerSavedValues(CommonComponents.MyLockboxManager.GetString("PreVoteTimerValue"))

            '!!!in use when user want to review
            If pvquestion.HasPolled Then
                ' Review path: notes, result and isAlreadyPolled are set, initials are requested,
                ' and the method returns before any polling starts. On close, isAlreadyPolled
                ' makes ChangeQuestionStateToPolled update the record instead of saving a new one.
                CurrentPreVoteVM.Notes = pvquestion.notes
                ' HasPolled leaves only Passed and Failed here.
                CurrentPreVoteVM.result_status = If(pvquestion.Status = ElectionAppEnums.VotingStatus.Failed, "failed", "passed")
                CurrentPreVoteVM.isAlreadyPolled = True
                '''prompt for initial box
                MyElectionMainAppUserControl.AskForInitials()
                Exit Sub
            End If
            ' Hybrid is checked before online, so a session flagged as both runs as hybrid; a
            ' session with neither flag polls offline through hardware.
            If MyElectionMainAppUserControl.QuestionViewModel.HybridSession = True Then
                StartPreVoteHybridPolling(pvquestion)
            ElseIf MyElectionMainAppUserControl.QuestionViewModel.OnlineSession = True Then
                StartPreVoteOnlinePolling(pvquestion)
            Else
                StartPreVoteOfflinePolling()
            End If

        Catch ex As Exception
            HandleException(ex, "InitiatePreVote_Handler")
        End Try
    End Sub

    ''' <summary>
    ''' Hybrid polling combines online participants, listed with the required online column names,
    ''' with hardware keypads. The view model therefore gets both the hub proxy and the hardware
    ''' manager.
    ''' </summary>
    Private Sub StartPreVoteHybridPolling(PVquestion As ElectionQuestion)
        Try
            Dim participantList As List(Of GridParticipant) = ElectionParticipantListViewModel.GetHybridParticipantList(GetOnlineRequiredColumnNames())
            CurrentPreVoteVM.SetParticipantsList(participantList)
            CurrentPreVoteVM.setHubProxy(OperatorPollHubProxy)
            CurrentPreVoteVM.PollingType = PreVoteViewModel.polltype.Hybrid
            MyPreVoteElectionApp.DataContext = CurrentPreVoteVM
            ' HardwarePollingManagerObj is created on first use and reused afterwards. A new one
            ' gets the logs folder, the demo flag and the demo keypad response cap.
            If HardwarePollingManagerObj IsNot Nothing Then
                CurrentPreVoteVM.SetHardwareManager(HardwarePollingManagerObj)
            Else
                HardwarePollingManagerObj = New HardwarePollingManager.HardwarePollingManager(True, PathsLocator.GetFolderPath(LocationNames.Logs), _IsDemoMode)
                HardwarePollingManagerObj.MaxKeypadResponses = _MaxDemoModeKeypadResponses
                CurrentPreVoteVM.SetHardwareManager(HardwarePollingManagerObj)
            End If

            MyPreVoteElectionApp.DataContext = CurrentPreVoteVM
            ' With at least one connected base, demo mode is forced off, the UI is refreshed and
            ' polling opens at once. With none, baseInitializingForPreVote marks a pending
            ' pre-vote, and the hardware-not-detected popup is queued on the dispatcher with
            ' whether a process named POWERPNT is running.
            If _PresenterViewModelObj.ConnectedBases.Count > 0 Then
                HardwarePollingManagerObj.DemoMode = False
                UpdateHardwareDataBoundToUi()
                OpenPreVotePolling()
            Else
                baseInitializingForPreVote = True
                Dim isPPTRunning As Boolean = Process.GetProcessesByName("POWERPNT").Any()
                Me.Dispatcher.BeginInvoke(New ParameterizedThreadStart(Sub(a) ShowHardwareNotDetectedPopup(a)), DispatcherPriority.Normal, isPPTRunning)
            End If
            ' The online poll opens with the question's blocked list whatever the base check
            ' found. The grid and visibility steps below repeat what OpenPreVotePolling already
            ' did when bases were connected.
            OpenPollPreVoteTownvote(ElectionParticipantListViewModel.GetBlockedList(PVquestion.OnlineBlockedGroups, PVquestion.OnlineCategoryField))
            isPollTypePrePoll = True
            If IsProjectorViewEnabled Then
                VotingGrid.Show()
                VotingGrid.ShowTimerScreen(CurrentPreVoteVM)
            End If
            MyPreVoteElectionApp.Visibility = Visibility.Visible
            MyElectionMainAppUserControl.Visibility = Visibility.Hidden
        Catch ex As Exception
            HandleException(ex, "StartPreVoteHybridPolling")
        End Try
    End Sub

    ''' <summary>
    ''' Online polling sets no hardware manager and has no Try, so its exceptions fall to
    ''' InitiatePreVote_handler's catch.
    ''' </summary>
    Private Sub StartPreVoteOnlinePolling(PVquestion As ElectionQuestion)
        CurrentPreVoteVM.PollingType = PreVoteViewModel.polltype.Online
        CurrentPreVoteVM.SetParticipantsList(ElectionParticipantListViewModel.GetParticipantList)
        MyPreVoteElectionApp.DataContext = CurrentPreVoteVM
        CurrentPreVoteVM.setHubProxy(OperatorPollHubProxy)
        OpenPollPreVoteTownvote(ElectionParticipantListViewModel.GetBlockedList(PVquestion.OnlineBlockedGroups, PVquestion.OnlineCategoryField))
        isPollTypePrePoll = True
        If IsProjectorViewEnabled Then
            VotingGrid.Show()
            VotingGrid.ShowTimerScreen(CurrentPreVoteVM)
        End If
        MyPreVoteElectionApp.Visibility = Visibility.Visible
        MyElectionMainAppUserControl.Visibility = Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Offline polling makes the same hardware manager and base check as hybrid, but sets no hub
    ''' proxy and opens no online poll. IsBaseConnected is called after either branch.
    ''' </summary>
    Private Sub StartPreVoteOfflinePolling()
        Try
            CurrentPreVoteVM.SetParticipantsList(ElectionParticipantListViewModel.GetParticipantList)
            CurrentPreVoteVM.PollingType = PreVoteViewModel.polltype.Ofline
            If HardwarePollingManagerObj IsNot Nothing Then
                CurrentPreVoteVM.SetHardwareManager(HardwarePollingManagerObj)
            Else
                HardwarePollingManagerObj = New HardwarePollingManager.HardwarePollingManager(True, PathsLocator.GetFolderPath(LocationNames.Logs), _IsDemoMode)
                HardwarePollingManagerObj.MaxKeypadResponses = _MaxDemoModeKeypadResponses
                CurrentPreVoteVM.SetHardwareManager(HardwarePollingManagerObj)
            End If
            MyPreVoteElectionApp.DataContext = CurrentPreVoteVM
            If _PresenterViewModelObj.ConnectedBases.Count > 0 Then
                HardwarePollingManagerObj.DemoMode = False
                UpdateHardwareDataBoundToUi()
                OpenPreVotePolling()
            Else
                baseInitializingForPreVote = True
                Dim isPPTRunning As Boolean = Process.GetProcessesByName("POWERPNT").Any()
                Me.Dispatcher.BeginInvoke(New ParameterizedThreadStart(Sub(a) ShowHardwareNotDetectedPopup(a)), DispatcherPriority.Normal, isPPTRunning)
            End If
            HardwarePollingManagerObj.IsBaseConnected()
        Catch ex As Exception
            HandleException(ex, "StartPreVoteOfflinePolling")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the pre-vote screen over the main control, opens offline polling on the view model and
    ''' clears the pending-base flag. The start routines call it directly when a base is already
    ''' connected.
    ''' </summary>
    Private Sub OpenPreVotePolling()
        Try
            If IsProjectorViewEnabled Then
                VotingGrid.Show()
                VotingGrid.ShowTimerScreen(CurrentPreVoteVM)
            End If
            MyPreVoteElectionApp.Visibility = Visibility.Visible
            MyElectionMainAppUserControl.Visibility = Visibility.Hidden
            CurrentPreVoteVM.OpenOflinePolling()
            baseInitializingForPreVote = False

        Catch ex As Exception
            HandleException(ex, "OpenPreVotePolling")
        End Try
    End Sub

    ''' <summary>
    ''' Each of the five events is removed before it is added, so calling this twice on the same
    ''' view model still leaves one subscription per event.
    ''' </summary>
    Private Sub AddPreVoteHandlers()
        RemoveHandler CurrentPreVoteVM.PreVoteClosed, AddressOf ClosePreVote_Handler
        AddHandler CurrentPreVoteVM.PreVoteClosed, AddressOf ClosePreVote_Handler
        RemoveHandler CurrentPreVoteVM.SaveMotionMembersDataLocally, AddressOf SaveMotionMemberaLocally_Handler
        AddHandler CurrentPreVoteVM.SaveMotionMembersDataLocally, AddressOf SaveMotionMemberaLocally_Handler
        RemoveHandler CurrentPreVoteVM.InitializPollingforCurrentQuestion, AddressOf InitializPollingforCurrentQuestion_Handler
        AddHandler CurrentPreVoteVM.InitializPollingforCurrentQuestion, AddressOf InitializPollingforCurrentQuestion_Handler
        RemoveHandler CurrentPreVoteVM.ShowToastMessagePreVote, AddressOf ShowToastMessage
        AddHandler CurrentPreVoteVM.ShowToastMessagePreVote, AddressOf ShowToastMessage
        RemoveHandler CurrentPreVoteVM.SaveLastTimerValue, AddressOf SaveLastTimerValueForLater
        AddHandler CurrentPreVoteVM.SaveLastTimerValue, AddressOf SaveLastTimerValueForLater
    End Sub

    ''' <summary>
    ''' Persists the timer under the same lockbox key that InitiatePreVote_handler reads when the
    ''' next pre-vote starts.
    ''' </summary>
    Private Sub SaveLastTimerValueForLater(timerString As String)
        CommonComponents.MyLockboxManager.PutString("PreVoteTimerValue", timerString)
    End Sub

    ''' <summary>
    ''' Resumes the question at the given index through the main question view model; a bad index is
    ''' caught and reported.
    ''' </summary>
    Private Sub InitializPollingforCurrentQuestion_Handler(index As Integer)
        Try
            Dim question As ElectionQuestion = MyElectionMainAppUserControl.QuestionViewModel.QuestionList(index)
            MyElectionMainAppUserControl.QuestionViewModel.ResumeQuestionCommand_Handler(question)
        Catch ex As Exception
            HandleException(ex, "InitializPollingforCurrentQuestion_Handler")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the current sidebar settings and replaces only the motion and second lists. The
    ''' settings are then saved and fanned out, and applied back to the main control so its sidebar
    ''' shows the new lists.
    ''' </summary>
    Private Sub SaveMotionMemberaLocally_Handler(motionList As List(Of String), SecondList As List(Of String))
        Try
            Dim settings As MainSidebarSettings = MyElectionMainAppUserControl.GetMainSidebarSettings()
            settings.MotionList = motionList
            settings.SecondList = SecondList
            MainSideBarSettingsChangedHandler(settings)
            MyElectionMainAppUserControl.ApplyMainSidebarSettings(settings)
        Catch ex As Exception
            HandleException(ex, "SaveMotionMemberaLocally_Handler")
        End Try
    End Sub

    Private Sub ClosePreVote_Handler()
        'ChangeQuestionStateAfterPreVote.  if poll not closed manually determine the result and change the question state
        ' to PRE-VOTED-Question
        Try

            ' The question is fetched again by index, so the list must not have been reordered
            ' since the pre-vote started.
            Dim pvquestion As ElectionQuestion = MyElectionMainAppUserControl.QuestionViewModel.QuestionList(CurrentPreVoteVM.index)
            ' For online and hybrid polls, votes are counted by answer ordinal 1 to 3 before the
            ' hub poll is closed, and other ordinals are not counted. For example, votes 1, 1 and
            ' 2 give {1: 2, 2: 1, 3: 0}.
            If CurrentPreVoteVM.PollingType = PreVoteViewModel.polltype.Online Or CurrentPreVoteVM.PollingType = PreVoteViewModel.polltype.Hybrid Then
                Dim ParticipantsAnswers As New Dictionary(Of Integer, Double)
                ParticipantsAnswers.Add(1, CurrentPreVoteVM.VotedParticipants.Where(Function(x) x.SelectedAnswerOrdinal = 1).Count)
                ParticipantsAnswers.Add(2, CurrentPreVoteVM.VotedParticipants.Where(Function(x) x.SelectedAnswerOrdinal = 2).Count)
                ParticipantsAnswers.Add(3, CurrentPreVoteVM.VotedParticipants.Where(Function(x) x.SelectedAnswerOrdinal = 3).Count)
                'close poll in hub
                ClosePollOnlineTownvote(False, ParticipantsAnswers)
            End If
            'handle result ,Pre-voteed! status in home page
            If CurrentPreVoteVM.result_status <> "none" Or CurrentPreVoteVM.isAlreadyPolled Then '"none" state if user clicked close poll  else
                ' Not binds tighter than Or, so this runs for sessions that are not online and for
                ' any hybrid session.
                If Not MyElectionMainAppUserControl.OnlineSession Or MyElectionMainAppUserControl.QuestionViewModel.HybridSession Then ' we dont want this special operation in prelection popup in case of online session
                    ChangeQuestionStateToPolled()
                End If
                'change status here
                If CurrentPreVoteVM.result_status = "passed" OrElse CurrentPreVoteVM.result_status = "failed" Then
                    ' Only passed or failed change the question's status; any other result keeps
                    ' the current status.
                    pvquestion.Status = If(CurrentPreVoteVM.result_status = "passed", ElectionAppEnums.VotingStatus.Passed, ElectionAppEnums.VotingStatus.Failed)
                End If
                ' The pre-polled flag is set only for a first-time pre-vote, never for a review.
                If Not CurrentPreVoteVM.isAlreadyPolled Then pvquestion.isPrePolledSavedTopic = True
            End If
            'save notes and motion members
            pvquestion.notes = CurrentPreVoteVM.Notes
            ' Notes and motion people are saved whatever the result, including when the poll
            ' closed with "none".
            pvquestion.motionPerson = CurrentPreVoteVM.MotionSelectedItem
            pvquestion.secondPerson = CurrentPreVoteVM.SecondSelectedItem
            'hide the pre-vote screen here when done 
            MyPreVoteElectionApp.Visibility = Visibility.Hidden
            MyElectionMainAppUserControl.Visibility = Visibility.Visible
            ' Teardown clears the pre-poll flag and the shared currentQuestion's IsPreVote,
            ' refreshes the memory-cleanup availability, and hides the grid's timer screen and the
            ' motion canvas.
            isPollTypePrePoll = False
            ElectionAppControlLibrary.QuestionViewModel.currentQuestion.IsPreVote = False
            MyElectionMainAppUserControl.QuestionViewModel.RefreshManualMemoryCleanupAvailability()
            VotingGrid.HideTimerScreen()
            MyPreVoteElectionApp.hideMotionCanvas(Nothing, Nothing)
        Catch ex As Exception
            HandleException(ex, "ClosePreVote_Handler")
        End Try
    End Sub

    ''' <summary>
    ''' The StartPreloadQuestionPolling handler is attached only while the pre-vote result is
    ''' written, and removing it first avoids a double subscription.
    ''' </summary>
    Private Sub ChangeQuestionStateToPolled()
        Try
            RemoveHandler MyActiveElectionAppUserControl.StartPreloadQuestionPolling, AddressOf StartPreloadQuestionPolling_Handler
            AddHandler MyActiveElectionAppUserControl.StartPreloadQuestionPolling, AddressOf StartPreloadQuestionPolling_Handler
            MyActiveElectionAppUserControl.SessionName = MyElectionMainAppUserControl.TownVoteSessionName
            Dim participantList As List(Of GridParticipant) = ElectionParticipantListViewModel.GetParticipantList
            ' Participants are refreshed, with True as the second argument, before the session and
            ' question voting rules are applied.
            RefreshParticipants(participantList, True)
            Dim pvquestion As ElectionQuestion = MyElectionMainAppUserControl.QuestionViewModel.QuestionList(CurrentPreVoteVM.index)
            MyActiveElectionAppUserControl.SetVotingRules(MyElectionMainAppUserControl.SessionVotingRule, pvquestion.VotingRule)
            ' A review updates the stored record using the PollSlideOrdinal from the question's
            ' saved state; if that state can't be loaded the method exits before discarding
            ' responses. A first pre-vote saves new data, then records the active ordinal in a new
            ' QuestionState and persists it.
            If CurrentPreVoteVM.isAlreadyPolled Then 'updating an already polled question
                If Not EnsureQuestionStateLoaded(pvquestion, "ChangeQuestionStateToPolled") Then Exit Sub
                MyActiveElectionAppUserControl.UpdatePreVotedPolledData(_MyLocalPollService, CommonComponents.MyLocalCredential,
                                                                      CurrentPreVoteVM.Topic,
                                                                         CurrentPreVoteVM.Notes, CurrentPreVoteVM.MotionSelectedItem, CurrentPreVoteVM.SecondSelectedItem, CurrentPreVoteVM.result_status,
                                                                      pvquestion.QuestionState.PollSlideOrdinal, CurrentPreVoteVM.initials, CurrentPreVoteVM.EditorName)
            Else
                MyActiveElectionAppUserControl.SavePreVotePolledData(_MyLocalPollService, CommonComponents.MyLocalCredential,
                                                                       CurrentPreVoteVM.Topic,
                                                                      CurrentPreVoteVM.Notes, CurrentPreVoteVM.MotionSelectedItem, CurrentPreVoteVM.SecondSelectedItem, CurrentPreVoteVM.result_status)
                pvquestion.QuestionState = New QuestionState With {.PollSlideOrdinal = MyActiveElectionAppUserControl.getActiveOrdinal}
                _ElectionAppStateManager.SaveQuestionState(pvquestion)
            End If
            ' Locally recorded responses are discarded only after the result has been written.
            DiscardLocallyRecordedResponses()
            RemoveHandler MyActiveElectionAppUserControl.StartPreloadQuestionPolling, AddressOf StartPreloadQuestionPolling_Handler
        Catch ex As Exception
            HandleException(ex, "ChangeQuestionStateToPolled")
        End Try
    End Sub

#End Region

End Class
End Namespace
