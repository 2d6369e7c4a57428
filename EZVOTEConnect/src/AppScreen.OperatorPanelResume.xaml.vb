' Handles the operator panel and the resuming of a polling session inside the main application
' window. Grid size changes are pushed to whichever election controls are showing: the stored
' question settings, the operator panel grid, the projector voting grid and the active control.
' When a session is resumed, the session and slide count are loaded from the local poll service
' and handed to every control from GetAllElectionAppUserControls. When the online session start
' event fires, responses held by the hub are merged with the stored offline responses and replayed
' into the grids on a background task. Session state lives in _SessionState, is mirrored into the
' question view model, and is saved through _ElectionAppStateManager.
Imports System.ComponentModel
Imports System.Windows.Threading
Imports CloudVoteAPIViewModels.ViewModels.EmailQueueModels
Imports CloudVoteAPIViewModels.ViewModels.ModeratorActivityLog
Imports CloudVoteAPIViewModels.ViewModels.ParticipantList
Imports CloudVoteAPIViewModels.ViewModels.Poll
Imports ElectionAppControlLibrary
Imports ElectionAppControlLibrary.ElectionAppEnums
Imports EZVOTEConnect.MyPPTSlideShow
Imports EZVOTEConnect.MyWebProjector
Imports LoadingSpinnerControl.LoadingSpinner
Imports MelreTor.ViewModels.Template
Imports EZVOTEConnect.DorravoCloudVoteEnums
Imports Microsoft.AspNetCore.SignalR.Client
Imports PollHubProxyForWPF
Imports PollHubProxyForWPF.PollHubConstants
Imports PollHubProxyForWPF.ProjectorHubProxy
Imports PollModels
Imports PollServiceLibrary
Imports QRCoder
Imports ScreenLibrary
Imports SlideShowViewerControl.SlideShowViewerControl


Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window


    ''' <summary>
    ''' Logger used only to trace the start and end of InitializeOperatorPanel and
    ''' RepopulateOperatorPanel.
    ''' </summary>
    Private _LogerTest As New LoggingLibrary.Logging("PresenterTest")


    ''' <summary>
    ''' Set by ResumeOnlineSession from the resumed session and passed on to
    ''' HubResumePollingSession.
    ''' </summary>
    Private _ActivePollingTemplateSessionKey As String

    ''' <summary>
    ''' Store for the question list, the saved polling responses and the polling session state.
    ''' ResetSessionState and UpdateCurrentSessionState skip saving when it is Nothing.
    ''' </summary>
    Private _ElectionAppStateManager As ElectionAppStateManager



    'Prevote ViewModel









    Private Sub setCurrentQuestionGridHandler(rows As String, cols As String)


        ' Three cases are handled in order: reviewing, previewing a topic, and otherwise. rows and
        ' cols arrive as strings, and the products below rely on VB's implicit conversion, so "3"
        ' and "4" give 12 participants per page.
        If MyElectionAppUserControl.IsReviewing Then
            ' While reviewing, only the question's stored grid settings change (third argument
            ' True), and no grid control is resized.
            MyElectionMainAppUserControl.QuestionViewModel.setCurrentQuestionGridSettings(rows, cols, True)
        ElseIf MyElectionMainAppUserControl.IsPreviewingTopic Then
            ' Previewing writes straight into the current question's GridSettings. If there is no
            ' current question, nothing changes at all.
            If MyElectionMainAppUserControl.CurrentQuestion IsNot Nothing Then
                MyElectionMainAppUserControl.CurrentQuestion.GridSettings.Rows = rows
                MyElectionMainAppUserControl.CurrentQuestion.GridSettings.Cols = cols

                ' The operator panel is only resized when it is showing a participant grid. In the
                ' NoGrid and PreVote modes it keeps its layout.
                If OperatorPanel.ElectionAppUserControl.CurrentGridType <> ElectionAppEnums.VotingGridTypeEnum.NoGrid AndAlso OperatorPanel.ElectionAppUserControl.CurrentGridType <> ElectionAppEnums.VotingGridTypeEnum.PreVote Then

                    OperatorPanel.ElectionAppUserControl.RowCount = rows
                    OperatorPanel.ElectionAppUserControl.ColumnCount = cols
                    OperatorPanel.ElectionAppUserControl.NumberOfParticipantsToDisplay = rows * cols
                    ' Paging is reset because the count per page has just changed.
                    OperatorPanel.ElectionAppUserControl.ResetParticipantGridPageSettings()
                End If

                ' The projector voting grid gets the same size and paging reset, but only when the
                ' projector view is on.
                If IsProjectorViewEnabled Then
                    VotingGrid.VotingGridElectionAppUserControl.RowCount = rows
                    VotingGrid.VotingGridElectionAppUserControl.ColumnCount = cols
                    VotingGrid.VotingGridElectionAppUserControl.NumberOfParticipantsToDisplay = rows * cols
                    VotingGrid.VotingGridElectionAppUserControl.ResetParticipantGridPageSettings()
                End If
            End If
        Else
            ' Normal path: the settings go through the view model with False, then the active
            ' control is resized if one exists.
            MyElectionMainAppUserControl.QuestionViewModel.setCurrentQuestionGridSettings(rows, cols, False)

            'update voting grid and operator panel grid if Grid styles were changed
            If MyActiveElectionAppUserControl IsNot Nothing Then
                MyActiveElectionAppUserControl.RowCount = rows
                MyActiveElectionAppUserControl.ColumnCount = cols
                MyActiveElectionAppUserControl.NumberOfParticipantsToDisplay = rows * cols
                ' Returns the active control to its first page after the resize.
                MyActiveElectionAppUserControl.UpdatePageStatus(0)

                ' In this branch the operator panel only gets the new size; its paging is not
                ' reset here.
                If OperatorPanel.ElectionAppUserControl.CurrentGridType <> ElectionAppEnums.VotingGridTypeEnum.NoGrid AndAlso OperatorPanel.ElectionAppUserControl.CurrentGridType <> ElectionAppEnums.VotingGridTypeEnum.PreVote Then

                    OperatorPanel.ElectionAppUserControl.RowCount = rows
                    OperatorPanel.ElectionAppUserControl.ColumnCount = cols
                    OperatorPanel.ElectionAppUserControl.NumberOfParticipantsToDisplay = rows * cols
                End If

                UpdateVotingGridyView()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends the edited column metadata to the cloud API. globalColumnsdataUpdatedSuccessfully is
    ''' called on both outcomes, so the control is told the update finished either way. Only on
    ''' success are the participant groups flagged as refreshing and fetched again.
    ''' </summary>
    Private Sub UpdateGlobalListColumnsMetaData_EventHandler(updateModel As GlobalListMetaDataUpdateViewModel)
        Try
            If CommonComponents.CloudVoteApiClientObj.UpdatGlobalListColumnData(updateModel) Then
                Me.ShowToastMessage("Columns data updated successfully", "Success", 3500)
                MyElectionMainAppUserControl.globalColumnsdataUpdatedSuccessfully()
                Me.ElectionParticipantListViewModel.RefreshingGroups = True
                Me.GetParticipantGroups()
            Else
                MyElectionMainAppUserControl.globalColumnsdataUpdatedSuccessfully()
                Me.ShowToastMessage("Unable to update data", "Error", 3500)
            End If
        Catch ex As Exception
            HandleException(ex, "UpdateGlobalListColumnsMetaData_EventHandler()")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the column metadata into the control's column manager. If nothing comes back, the user
    ''' sees an error toast and the control gets the same completion call the update path uses.
    ''' </summary>
    Private Sub GetGlobalListColumnsMetaData_EventHandler()
        Try
            Dim metaData = CommonComponents.CloudVoteApiClientObj.GetGlobalListColumnInfo()
            If metaData IsNot Nothing Then
                MyElectionMainAppUserControl.setColumnManagerSource(metaData)
            Else
                Me.ShowToastMessage("Unable to get columns data from cloud Vote", "Error", 3500)
                MyElectionMainAppUserControl.globalColumnsdataUpdatedSuccessfully()
            End If
        Catch ex As Exception
            HandleException(ex, "GetGlobalListColumnsMetaData_EventHandler()")
        End Try
    End Sub

    ''' <summary>
    ''' Switches the window into prevote editing. The projector, when enabled, shows its timer
    ''' screen for the same prevote view model. The view model receives the initials and editor
    ''' name, and the prevote app replaces the main control and is bound to that view model.
    ''' </summary>
    Private Sub OpenPreVoteEditModeEvent_Handler(InitialsText As String, EditorNameText As String)
        'open screen in prevote mode
        'make prevote visible
        If IsProjectorViewEnabled Then
            VotingGrid.Show()
            VotingGrid.ShowTimerScreen(CurrentPreVoteVM)
        End If
        CurrentPreVoteVM.initials = InitialsText
        CurrentPreVoteVM.EditorName = EditorNameText

        MyPreVoteElectionApp.Visibility = Windows.Visibility.Visible

        Me.MyElectionMainAppUserControl.Visibility = Windows.Visibility.Collapsed
        MyPreVoteElectionApp.DataContext = CurrentPreVoteVM
    End Sub

    ''' <summary>
    ''' Order matters: the panel is created and its handlers are wired before its view model exists.
    ''' The view model is then bound and given the panel's own ElectionAppUserControl.
    ''' </summary>
    Private Sub InitializeOperatorPanel()
        _LogerTest.LogInformation("InitializeOperatorPanel()", "Start")
        OperatorPanel = New OperatorPanel()
        InitializeOperatorPanelHandler()
        'set data context
        OperatorPanelViewModel = New OperatorPanelViewModel
        OperatorPanel.DataContext = OperatorPanelViewModel

        OperatorPanelViewModel.SetElectionAppUserControl(OperatorPanel.ElectionAppUserControl)
        _LogerTest.LogInformation("InitializeOperatorPanel()", "End")
    End Sub

    ''' <summary>
    ''' Sets the ResumeSession flag on every election control. PostOnlineSessionStartedWork clears
    ''' it with False once a resume finishes.
    ''' </summary>
    Private Sub SetResumeFlag(ByVal value As Boolean)


        Dim ElectionAppUserControlList = GetAllElectionAppUserControls()

        For Each appUserControl As ElectionAppUserControl In ElectionAppUserControlList

            appUserControl.ResumeSession = value

        Next
    End Sub

    ''' <summary>
    ''' Gives each election control the same list of responses from the earlier polling.
    ''' </summary>
    Private Sub SetPreviousPollingResponses(ByVal responses As List(Of Response))

        Dim ElectionAppUserControlList = GetAllElectionAppUserControls()

        For Each appUserControl As ElectionAppUserControl In ElectionAppUserControlList

            appUserControl.SetPreviousPollingResponses(responses)
        Next

    End Sub


    ''' <summary>
    ''' Abandons an offline resume. Session "0" is deactivated on the local service, and a fresh
    ''' default session state is saved. The stored responses are then discarded, and finally the
    ''' user is offered a restore of topics and participants if saved state exists.
    ''' </summary>
    Private Sub CancelResumeOfflineSessionOperation()

        'Deactivate opened session
        _MyLocalPollService.DeactivatePollingSession(CommonComponents.MyLocalCredential, "0")

        ResetSessionState()

        _ElectionAppStateManager.DiscardPollingResponses()
        RestoreTopicAndParticipantList()

    End Sub

    ''' <summary>
    ''' Counts questions flagged HasPolled. SetPreviousPollingSession uses this as the slide count
    ''' for online sessions.
    ''' </summary>
    Function GetPolledQuestionsCount() As Integer
        Dim questions As List(Of ElectionQuestion) = _ElectionAppStateManager.GetQuestionList()
        Return questions.Where(Function(question) question.HasPolled).Count

    End Function

    ''' <summary>
    ''' Returns the complement of GetPolledQuestionsCount: questions not yet polled, as a new list.
    ''' </summary>
    Function GetNonPolledQuestions() As List(Of ElectionQuestion)
        Dim questions As List(Of ElectionQuestion) = _ElectionAppStateManager.GetQuestionList()
        Return questions.Where(Function(question) question.HasPolled = False).ToList

    End Function

    ''' <summary>
    ''' Loads local session 0. If there is none, the method returns and no control is changed.
    ''' Otherwise each election control receives the session, the local credential and a slide
    ''' count.
    ''' </summary>
    Private Sub SetPreviousPollingSession(Optional isOnlineSession As Boolean = False)
        'GET session
        Dim session As Session
        session = _MyLocalPollService.GetPollingSession(CommonComponents.MyLocalCredential, 0)
        If session Is Nothing Then
            Exit Sub
        End If

        'SET Slide count
        Dim ElectionAppUserControlList As List(Of ElectionAppUserControl)
        ElectionAppUserControlList = GetAllElectionAppUserControls()
        Dim SlideCount As Integer = 0

        If isOnlineSession Then
            SlideCount = GetPolledQuestionsCount()
        Else
            SlideCount = session.Slides.Count
            ' Offline, a final slide with PollOrdinal 0 is not counted. For example, 5 slides
            ' whose last has PollOrdinal 0 give a count of 4, while 0 slides stay at 0.
            If SlideCount > 0 AndAlso session.Slides.Last.PollOrdinal = 0 Then
                SlideCount -= 1
            End If
        End If

        For Each appUserControl As ElectionAppUserControl In ElectionAppUserControlList

            appUserControl.SetPollingSession(session, CommonComponents.MyLocalCredential, SlideCount)

        Next

    End Sub

    ''' <summary>
    ''' Passes the same two data manager instances to every election control, so they all share
    ''' them.
    ''' </summary>
    Public Sub SetDataManagers(ByRef singleVoteManager As PollDataStore.InMenoryDataManagement.SingleVoteDataManager,
                               ByRef multiVoteManager As PollDataStore.InMenoryDataManagement.MultiVoteDataManager)
        Dim ElectionAppUserControlList As List(Of ElectionAppUserControl)
        ElectionAppUserControlList = GetAllElectionAppUserControls()
        For Each appUserControl As ElectionAppUserControl In ElectionAppUserControlList
            appUserControl.SetDataManagers(singleVoteManager, multiVoteManager)
        Next
    End Sub

    ''' <summary>
    ''' Responses saved by the state manager for the poll that was running; may be Nothing, which
    ''' the caller replaces with an empty list.
    ''' </summary>
    Private Function GetPreviousResponsesOnCurrentPoll() As List(Of Response)
        Return _ElectionAppStateManager.GetPollingResponses()
    End Function

    ''' <summary>
    ''' A Nothing dictionary gives False without logging. With more than one entry, it is valid only
    ''' when "status" equals "Success"; otherwise "message" is logged. A single-entry dictionary
    ''' always counts as a failure, and its "error" value is logged.
    ''' </summary>
    Private Function IsValidResponse(ByRef response As System.Collections.Generic.Dictionary(Of String, Object)) As Boolean
        Dim valid As Boolean = False
        If (response IsNot Nothing) Then
            If (response.Count > 1) Then
                valid = ((response IsNot Nothing) AndAlso response("status").Equals("Success"))
                If Not valid Then
                    _Loger.LogInformation("CloudVoteAPIClient.IsValidResponse", "API Failed status. Details: " & response("message"))
                End If
            Else
                _Loger.LogInformation("CloudVoteAPIClient.IsValidResponse", "An error occurred at cloudvote API. Details: " & response("error"))
                valid = False
            End If
        End If
        Return valid
    End Function

    ''' <summary>
    ''' Runs when OnlineSessionStarted is raised. A cancelled resume just tells the main control the
    ''' online session is off. Otherwise the hub is asked for session state and a progress message
    ''' is shown. Responses are restored only when the saved status was PollingStopped. Both paths
    ''' end by clearing the resume state and flags and hiding the popups.
    ''' </summary>
    Public Sub PostOnlineSessionStartedWork() Handles Me.OnlineSessionStarted

        Try


            If ResumeSessionActionState = ResumeSessionActionState.Cancel Then
                MyElectionMainAppUserControl.OnlineSessionEvent_Handler(False, Nothing)
                Exit Sub
            End If

            UpdateOperatorPanel()

            ' Invoke marshals to the UI thread and waits, so the message is visible before the hub
            ' work below starts.
            Me.Dispatcher.Invoke(Sub()
                                     Me.ResumeSessionStartingOnlineSessionMsg.Visibility = Windows.Visibility.Visible
                                 End Sub)

            Dim pollHubProxy = New PollingHubService

            ' Only a stopped poll has responses to bring back into the grid.
            If _SessionState.Status = SessionStatus.PollingStopped Then

                'When a slide was stopped then polling slide to the moderator's side during resume using MoveToNextSlideHandler
                Dim ongoingPollingQuestion = GetOngoingPollingQuestion()
                ' Advances the main control's slide count by one before the responses are
                ' replayed.
                MyElectionMainAppUserControl.IncrementSlideCount(1)

                Dim participantDict As Dictionary(Of String, List(Of Integer))
                ' Hub responses map participant keys to answer ordinals. A Nothing result becomes
                ' an empty map, so only offline responses are used.
                participantDict = pollHubProxy.GetCurrentSlideResponses(CommonComponents.MyCloudCredential.JoinAccessKey)

                If (participantDict Is Nothing) Then
                    participantDict = New Dictionary(Of String, List(Of Integer))
                End If

                Dim offLineResponses As List(Of Response)
                offLineResponses = GetPreviousResponsesOnCurrentPoll()

                If offLineResponses Is Nothing Then
                    offLineResponses = New List(Of Response)
                End If

                Dim _participantDict As Dictionary(Of String, List(Of Integer))
                ' The new dictionary copies the entries, but the lists inside are the same
                ' objects, so ordinals appended for existing keys also appear in participantDict.
                ' Worked example: hub P1:[2], offline P1→3 and P2→1, giving P1:[2,3] and P2:[1].
                ' An ordinal present in both sources is added twice.
                _participantDict = New Dictionary(Of String, List(Of Integer))(participantDict)
                For Each response In offLineResponses

                    If Not _participantDict.ContainsKey(response.ParticipantKey) Then
                        _participantDict(response.ParticipantKey) = New List(Of Integer)
                    End If

                    _participantDict(response.ParticipantKey).Add(response.SelectedAnswerOrdinal)
                Next

                PopulateVotingGrid(_participantDict)

                ' BeginInvoke queues the message without waiting for the UI thread.
                Me.Dispatcher.BeginInvoke(Sub()
                                              ResumeSessionOpeningPollMsg.Visibility = Windows.Visibility.Visible
                                          End Sub)

                ResumeSessionActionState = ResumeSessionActionState.None
                SetResumeFlag(False)
                HideLongOperationPopup()
                ResetResumePopUpBody()

            Else
                ResumeSessionActionState = ResumeSessionActionState.None
                SetResumeFlag(False)
                HideLongOperationPopup()
                ResetResumePopUpBody()
            End If


        Catch ex As Exception
            HandleException(ex, "PostOnlineSessionStartedWork()")
        End Try


    End Sub

    ''' <summary>
    ''' Asks the hub for session state only while a resume is in progress; in any other state this
    ''' does nothing.
    ''' </summary>
    Public Sub UpdateOperatorPanel()
        If ResumeSessionActionState = ResumeSessionActionState.Resuming Then
            OperatorPollHubProxy.GetSessionState(CommonComponents.MyCloudCredential.JoinAccessKey)
        End If
    End Sub

    ''' <summary>
    ''' Creates the operator panel on first use. It then rebuilds the headers from all participant
    ''' columns, opens the online participants menu and requests session state from the hub.
    ''' </summary>
    Public Sub RepopulateOperatorPanel()
        _LogerTest.LogInformation("RepopulateOperatorPanel()", "Start")
        If OperatorPanel Is Nothing Then
            InitializeOperatorPanel()
        End If

        OperatorPanel.InitializeHeaders(ElectionParticipantListViewModel.AllColumns.ToList)
        Me.OperatorPanelViewModel.ActiveMenu = OperatorPanelMenuItems.OnlineParticipants
        'Retrieve session state
        OperatorPollHubProxy.GetSessionState(CommonComponents.MyCloudCredential.JoinAccessKey)
        _LogerTest.LogInformation("RepopulateOperatorPanel()", "End")
    End Sub

    ''' <summary>
    ''' The proxy must be assigned before HubReconnected is called, so the control reconnects on the
    ''' new proxy.
    ''' </summary>
    Public Sub InitializePollHubProxy(ByVal _CloudVoteProHubProxy As PollHubProxy)

        MyActiveElectionAppUserControl.CloudVoteProHubProxy = _CloudVoteProHubProxy
        MyActiveElectionAppUserControl.HubReconnected()

    End Sub

    Private Function IsPollingInProgress() As Boolean
        Return Me.MyElectionMainAppUserControl.QuestionViewModel.QuestionList.Any(Function(x) x.PollingInProgress = True)
    End Function

    ''' <summary>
    ''' The paused check does not depend on the question, so with any questions present a paused
    ''' active control gives True. An empty list gives False even when paused.
    ''' </summary>
    Private Function IsPollingInProgressOrPassed() As Boolean
        Return Me.MyElectionMainAppUserControl.QuestionViewModel.QuestionList.Any(Function(x) x.PollingInProgress = True OrElse Me.MyActiveElectionAppUserControl.IsPaused = True)
    End Function

    ''' <summary>
    ''' Returns the first question with polling in progress, or Nothing when there is none.
    ''' </summary>
    Private Function GetOngoingPollingQuestion() As ElectionQuestion
        Dim OngoingPollingQuestion As ElectionQuestion = Nothing

        If Me.MyElectionMainAppUserControl.QuestionViewModel.QuestionList.Any(Function(x) x.PollingInProgress = True) Then
            OngoingPollingQuestion = Me.MyElectionMainAppUserControl.QuestionViewModel.QuestionList.Where(Function(x) x.PollingInProgress = True).FirstOrDefault()
        End If

        Return OngoingPollingQuestion
    End Function


    ''' <summary>
    ''' Acts only after a cancelled resume. The online tab and flag are turned off and a restore of
    ''' saved state is offered. The session is then switched to Offline, applied to the view model,
    ''' saved, and the resume state is cleared.
    ''' </summary>
    Private Sub OnlineSessionStopped()
        If ResumeSessionActionState = ResumeSessionActionState.Cancel Then

            ElectionParticipantListViewModel.OnlineParticipantsTab = False
            Me.MyElectionMainAppUserControl.QuestionViewModel.OnlineSession = False

            If _ElectionAppStateManager.DoesSessionStateExist Then
                MyElectionMainAppUserControl.ConfirmRestorePreviousState()
            End If

            _SessionState.Type = SessionTypeEnum.Offline
            SetSessionState(_SessionState)
            UpdateCurrentSessionState(_SessionState)
            ResumeSessionActionState = ResumeSessionActionState.None
        End If
    End Sub


    ''' <summary>
    ''' Replaces _SessionState and copies its four fields into the question view model. Nothing
    ''' happens if either the view model or the argument is Nothing.
    ''' </summary>
    Private Sub SetSessionState(sessionState As ElectionAppControlLibrary.PollingSessionState)
        If MyElectionMainAppUserControl.QuestionViewModel IsNot Nothing AndAlso sessionState IsNot Nothing Then
            _SessionState = sessionState

            With MyElectionMainAppUserControl.QuestionViewModel
                .HasPolled = sessionState.HasPolled
                .SessionType = sessionState.Type
                .PolledSessionType = sessionState.PolledSessionType
                .SessionStatus = sessionState.Status
            End With
        End If
    End Sub

    ''' <summary>
    ''' Replaces the session with a default state and saves it. It is then mirrored into the view
    ''' model using the same four fields as SetSessionState.
    ''' </summary>
    Private Sub ResetSessionState()
        _SessionState = New ElectionAppControlLibrary.PollingSessionState()
        If _ElectionAppStateManager IsNot Nothing Then
            _ElectionAppStateManager.SavePollingSessionState(_SessionState)
        End If
        If MyElectionMainAppUserControl.QuestionViewModel IsNot Nothing Then
            With MyElectionMainAppUserControl.QuestionViewModel
                .HasPolled = _SessionState.HasPolled
                .SessionType = _SessionState.Type
                .PolledSessionType = _SessionState.PolledSessionType
                .SessionStatus = _SessionState.Status
            End With
        End If
    End Sub

    ''' <summary>
    ''' Saves only; neither _SessionState nor the view model is touched.
    ''' </summary>
    Private Sub UpdateCurrentSessionState(sessionState As ElectionAppControlLibrary.PollingSessionState)
        If sessionState IsNot Nothing AndAlso _ElectionAppStateManager IsNot Nothing Then
            _ElectionAppStateManager.SavePollingSessionState(sessionState)
        End If
    End Sub

    ''' <summary>
    ''' Applies the saved session state; if none is saved, the current state is kept.
    ''' </summary>
    Private Sub SetSessionStateEvent_Handler()
        Dim sessionState = _ElectionAppStateManager.GetPollingSessionState()
        If sessionState IsNot Nothing Then
            SetSessionState(sessionState)
        End If
    End Sub
#Region "Resume Session"
    ''' <summary>
    ''' Switches to the online participants tab and fetches groups for the given id. The selected
    ''' columns change only when a value is supplied.
    ''' </summary>
    Private Sub SetParticipantGroup(participantGroupId As String, selectedColumns As Object)
        Me.ElectionParticipantListViewModel.OnlineParticipantsTab = True
        Me.ElectionParticipantListViewModel.GetOnlineParticipantGroups(participantGroupId)
        If selectedColumns IsNot Nothing Then
            Me.ElectionParticipantListViewModel.SelectedColumns = selectedColumns
        End If
    End Sub

    ''' <summary>
    ''' Keeps the template key, then loads and applies the subscription template settings and sets
    ''' up the operator hub proxy. Only a hybrid session takes the web projector setting from the
    ''' sidebar; otherwise IsWebProjectorAllowed keeps its value. The hub is then asked to resume at
    ''' the session's active slide ordinal.
    ''' </summary>
    Private Sub ResumeOnlineSession(ByVal session As Session, ByVal pollingDataId As String)

        _ActivePollingTemplateSessionKey = session.TemplateSessionKey

        _TownvoteTemplateSettings = CommonComponents.CloudVoteApiClientObj.GetSubscriptionTemplateSettingVM()
        SetTownvoteTemplateSettings()


        InitializeOperatorHubProxy()

        If MyElectionMainAppUserControl.IsHybridSessionInProgress Then

            Dim mainSideBarVm = Me.MyElectionMainAppUserControl.GetMainSidebarSettings()
            Me.IsWebProjectorAllowed = mainSideBarVm.WebProjectorView

        End If

        HubResumePollingSession(pollingDataId, session.ActivePollSlideOrdinal, _ActivePollingTemplateSessionKey, IsWebProjectorAllowed)

    End Sub


    ''' <summary>
    ''' Flattens the map into one add operation per ordinal, so P1:[2,3] and P2:[1] give three
    ''' operations.
    ''' </summary>
    Private Sub PopulateVotingGrid(ByVal participantResponses As Dictionary(Of String, List(Of Integer)))

        Dim operations As New List(Of ResponseBatchOp)()

        For Each participantKey In participantResponses.Keys

            Dim answerOrdinals As New List(Of Integer)

            ' TryGetValue replaces the new list with the stored one, since the key comes from
            ' Keys.
            participantResponses.TryGetValue(participantKey, answerOrdinals)

            For Each answerOrdinal In answerOrdinals
                operations.Add(New ResponseBatchOp With {
                    .Type = ResponseOperationAdd,
                    .ParticipantKey = participantKey,
                    .AnswerOrdinal = answerOrdinal
                })
            Next
        Next

        ApplyRestoredResponseOperations(operations, NameOf(PopulateVotingGrid))

    End Sub

    ''' <summary>
    ''' Same flattening as PopulateVotingGrid, but each operation also carries the answer's
    ''' timestamp.
    ''' </summary>
    Private Sub GetCurrentSlideResponsesWithTimeStamp(ByVal participantResponses As Dictionary(Of String, List(Of PollHubProxyForWPF.Models.ResponseWithTimestampModel)))

        Dim operations As New List(Of ResponseBatchOp)()

        For Each participantKey In participantResponses.Keys

            Dim answersList As New List(Of PollHubProxyForWPF.Models.ResponseWithTimestampModel)

            participantResponses.TryGetValue(participantKey, answersList)


            For Each answer In answersList
                operations.Add(New ResponseBatchOp With {
                    .Type = ResponseOperationAdd,
                    .ParticipantKey = participantKey,
                    .AnswerOrdinal = answer.AnswerOrdinal,
                    .TimeStamp = answer.Timestamp
                })
            Next
        Next

        ApplyRestoredResponseOperations(operations, NameOf(GetCurrentSlideResponsesWithTimeStamp))

    End Sub

    ''' <summary>
    ''' Returns at once when there is nothing to apply or no active control. The work runs on the
    ''' thread pool, so the caller does not wait. Each target receives its own converted list, and
    ''' errors are reported with the context name.
    ''' </summary>
    Private Sub ApplyRestoredResponseOperations(ByVal operations As Global.System.Collections.Generic.List(Of ResponseBatchOp), ByVal context As String)

        If (operations Is Nothing OrElse operations.Count = 0 OrElse MyActiveElectionAppUserControl Is Nothing) Then
            Return
        End If

        Task.Run(
            Sub()

                Try
                    MyActiveElectionAppUserControl.ApplyOnlineResponseBatch(operations.Select(AddressOf ToOnlineResponseOperation).ToList())

                    If (IsProjectorViewEnabled) Then
                        VotingGrid.VotingGridElectionAppUserControl.ApplyOnlineResponseBatch(operations.Select(AddressOf ToOnlineResponseOperation).ToList())
                    End If

                Catch ex As Exception
                    HandleException(ex, $"Online {context} error")
                End Try
            End Sub)

    End Sub

    ''' <summary>
    ''' Hides all six resume progress messages together on the UI thread, waiting until done.
    ''' </summary>
    Private Sub ResetResumePopUpBody()
        Me.Dispatcher.Invoke(Sub()
                                 ResumeSessionRestoringTopicListMsg.Visibility = Windows.Visibility.Collapsed
                                 ResumeSessionSetParticipantGroupMsg.Visibility = Windows.Visibility.Collapsed
                                 ResumeSessionGettingSessionInformationMsg.Visibility = Windows.Visibility.Collapsed
                                 ResumeSessionStartingOnlineSessionMsg.Visibility = Windows.Visibility.Collapsed
                                 ResumeSessionOpeningPollMsg.Visibility = Windows.Visibility.Collapsed
                                 ResumeSessionFinalMsg.Visibility = Windows.Visibility.Collapsed
                             End Sub)
    End Sub

    ''' <summary>
    ''' Restores the topic list and offline participants through the restore confirmation handler
    ''' with the flags True, True, False.
    ''' </summary>
    Private Sub RestoreTopicsAndOfflineParticipants()
        'Populate Topic List and Offline Participant List
        RestorePreviousStateConfirmation_EventHandler(True, True, False)
    End Sub

    ''' <summary>
    ''' Only NoGrid and VotingGrid map to a grid type; any other menu item leaves the operator
    ''' panel's grid type unchanged.
    ''' </summary>
    Private Sub UpdateOperatorPanelGridType(gridType As DorravoCloudVoteEnums.OperatorPanelMenuItems)
        If gridType = DorravoCloudVoteEnums.OperatorPanelMenuItems.NoGrid Then
            'OPeratorPanel total
            OperatorPanel.ElectionAppUserControl.CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.NoGrid
        ElseIf gridType = DorravoCloudVoteEnums.OperatorPanelMenuItems.VotingGrid Then
            OperatorPanel.ElectionAppUserControl.CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid
        End If
    End Sub

    ''' <summary>
    ''' Ends reviewing for every question and removes the projector's holding screen.
    ''' </summary>
    Private Sub ChangeQuestionReviewingState()
        MyElectionMainAppUserControl.QuestionViewModel.SetQuestionsReviewingState(False)
        VotingGrid.HideHoldingScreen()
    End Sub

    ''' <summary>
    ''' Stops the vote through the same command the operator's stop uses, passing no parameter.
    ''' </summary>
    Private Sub StopVoteConfirmationFromProjectorScreen()
        Me.MyElectionMainAppUserControl.QuestionViewModel.StopPollingCommand_Handler(Nothing) 'send stop to hub
    End Sub

    ''' <summary>
    ''' Offers the restore only when saved session state exists.
    ''' </summary>
    Private Sub RestoreTopicAndParticipantList()
        If _ElectionAppStateManager.DoesSessionStateExist Then
            MyElectionMainAppUserControl.ConfirmRestorePreviousState()
        End If
    End Sub

    ''' <summary>
    ''' Both branches reset the voting grid control; without the projector view, the main election
    ''' control is reset as well.
    ''' </summary>
    Public Sub ReSetOPanelSource(ByVal DisplayParticipants As BindingList(Of PollModels.GridParticipant))
        Try

            OperatorPanel.ElectionAppUserControl.ResetOperatorPanelSource(DisplayParticipants)

            If Me.IsProjectorViewEnabled Then
                VotingGrid.VotingGridElectionAppUserControl.ResetOperatorPanelSource(DisplayParticipants)
            Else
                Me.VotingGrid.VotingGridElectionAppUserControl.ResetOperatorPanelSource(DisplayParticipants)
                Me.MyElectionAppUserControl.ResetOperatorPanelSource((DisplayParticipants))
            End If

        Catch ex As Exception
            HandleException(ex, NameOf(ReSetOPanelSource))
        End Try
    End Sub

    ''' <summary>
    ''' Skipped when the operator panel or its control has not been created yet.
    ''' </summary>
    Public Sub UpdateOPPage(ByVal displayIndex As Integer)
        Try
            If ((OperatorPanel IsNot Nothing) AndAlso (OperatorPanel.ElectionAppUserControl IsNot Nothing)) Then
                OperatorPanel.ElectionAppUserControl.UpdatePageStatus(displayIndex)
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(UpdateOPPage))
        End Try
    End Sub

#End Region

End Class
End Namespace
