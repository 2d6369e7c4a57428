' Puts a polled question back on screen for review, handles questions added as ad hoc polls from
' the web, hides the preview and stops or starts hybrid online sessions for the AppScreen window.
' Much of the work is fan-out: small helpers loop over GetAllElectionAppUserControls() and copy
' one setting onto each control. The review handler then configures the named controls one by one:
' the main, active, operator panel and voting grid controls. The web projector hub proxy is only
' updated while IsWebProjectorAllowed is True. Session changes go into the shared _SessionState
' and are then pushed through SetSessionState and UpdateCurrentSessionState. StopSessionTimer
' closes the long-operation popup ten seconds after a session is stopped.
Imports ElectionAppControlLibrary
Imports ElectionAppControlLibrary.ElectionAppEnums
Imports PollModels
Imports System.ComponentModel
Imports SubscriptionModels
Imports CloudVoteAPIViewModels.Models
Imports CloudVoteAPIViewModels
Imports CloudVoteAPIViewModels.ViewModels.ModeratorList
Imports System.Windows
Imports PollHubProxyForWPF
Imports System.Windows.Threading
Imports LockboxManager
Imports ElectionAppControlLibrary.PowerPoint
Imports MelreTor
Imports MelreTor.ViewModels.Template

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Global.System.Windows.Window










#Region "FromPollService"


    ''' <summary>
    ''' Rebuilds every grid control so it shows the stored state of an already polled question. If
    ''' EnsureQuestionStateLoaded reports False, nothing on screen is touched. The steps roughly
    ''' follow this order: shared flags, then grid type and layout, then voting rules, then
    ''' answers-grid or participant state, then anonymity, then grouping. Any exception is passed to
    ''' HandleException, so a failure part way through can leave the controls only partly updated.
    ''' </summary>
    Private Sub ReviewQuestionEvent_Handler(question As ElectionQuestion)
        Try

            If EnsureQuestionStateLoaded(question, "ReviewQuestionEvent_Handler") = False Then Return

            ' While a question is under review, no control may remove the candidate with the
            ' fewest votes.
            For Each ctrl In GetAllElectionAppUserControls()
                ctrl.AllowLeastVoteGetterRemoval = False
            Next

            SetMultiVoteSettings(question.MultiVoteSettings)

            If question.VotingGridType = VotingGridTypeEnum.AnswersGrid Then SetReviewOrdinal(question.QuestionState.PollSlideOrdinal)

            Dim IsVisible = False
            SetPollingSummaryVisibilty(IsVisible)

            IsVisible = True
            Dim IsReviewing = False
            Dim IsPreviewing = False

            ' The arguments are passed by position into parameters named (IsReviewing,
            ' IsPreviewing, IsPolling). The controls therefore receive reviewing True, previewing
            ' False and polling False.
            SetPollingState(IsVisible, IsReviewing, IsPreviewing)

            UpdateTopicsThirdAnswerSettings(question.Enable3rdAnswerOption, question.Count3rdAnswerVote)

            UpdateGridType(question.VotingGridType)

            UpdateOperatorPanelViewBeforePollingStart(False)
            If IsWebProjectorAllowed = True Then _
                OperatorPollHubProxy.ShowHoldingSlide(False)

            SetCurrentGrid(question)

            ' DisplayParticipants is converted to grid participants here. The True flag is passed
            ' through to RefreshParticipants.
            RefreshParticipants(question.QuestionState.DisplayParticipants.Select(Function(s) s.ToGridParticipant()).ToList(), True)

            ' Removing the handler before adding it keeps exactly one SetVotesCount subscription
            ' on the active control. Without this, each review would add another subscription and
            ' votes would be counted more than once.
            RemoveHandler MyActiveElectionAppUserControl.VotesCountUpdated, AddressOf OperatorPanelViewModel.SetVotesCount
            AddHandler MyActiveElectionAppUserControl.VotesCountUpdated, AddressOf OperatorPanelViewModel.SetVotesCount
            OperatorPanelViewModel.SetVotingGridType(question.VotingGridType)
            MyActiveElectionAppUserControl.CurrentGridType = question.VotingGridType
            OperatorPanelViewModel.MainScreenActiveGridType = question.VotingGridType

            MyActiveElectionAppUserControl.SetupControlsVisibility()
            MyActiveElectionAppUserControl.SetGridSettings(question.GridSettings)
            If OperatorPanelViewModel IsNot Nothing Then
                OperatorPanelViewModel.MyActiveElectionAppUserControl.SetVotingRules(question.QuestionState.SessionVotingRule, question.QuestionState.TopicVotingRule)
            End If
            OperatorPanel.ElectionAppUserControl.SetVotingRules(question.QuestionState.SessionVotingRule, question.QuestionState.TopicVotingRule)
            VotingGrid.VotingGridElectionAppUserControl.SetVotingRules(question.QuestionState.SessionVotingRule, question.QuestionState.TopicVotingRule)
            MyElectionAppUserControl.SetVotingRules(question.QuestionState.SessionVotingRule, question.QuestionState.TopicVotingRule)
            MyActiveElectionAppUserControl.SetVotingRules(question.QuestionState.SessionVotingRule, question.QuestionState.TopicVotingRule)

            If question.VotingGridType = VotingGridTypeEnum.ParticipantsGrid Then
                MyActiveElectionAppUserControl.CurrentGridType = VotingGridTypeEnum.ParticipantsGrid
                MyActiveElectionAppUserControl.SetParticipantListBoxSourceForParticipantGrid()
            End If

            If question.IsAnswerGrid = True Then
                ' For an answers grid, the operator panel takes the last saved answers-grid layout
                ' rather than the question's own settings. The number of participants it shows is
                ' rows times columns, so 3 rows and 4 columns show 12.
                Dim GridSettings = MyElectionMainAppUserControl?.GetLastGridSettings(VotingGridTypeEnum.AnswersGrid)
                OperatorPanel.ElectionAppUserControl.RowCount = GridSettings.Rows
                OperatorPanel.ElectionAppUserControl.ColumnCount = GridSettings.Cols
                OperatorPanel.ElectionAppUserControl.NumberOfParticipantsToDisplay = GridSettings.Rows * GridSettings.Cols
            Else
                OperatorPanel.ElectionAppUserControl.SetGridSettings(question.GridSettings)
                OperatorPanel.ElectionAppUserControl.SetParticipantListBoxSourceForParticipantGrid()
            End If
            If IsWebProjectorAllowed = True Then
                ' The web projector gets the question's own grid size and a QuestionViewModel.
                ' That view model holds the title, the rule strings, the grid type and grouping
                ' field, the answers with their ordinals, and the result status text.
                OperatorPollHubProxy.UpdateGridSize(question.GridSettings.Rows, question.GridSettings.Cols)
                Dim qViewModel = New MelreTor.ViewModels.Template.QuestionViewModel With {
                    .Text = question.Title,
                    .Rule = question.VotingRule.VotingRuleString,
                    .DefinedPassPercentage = question.VotingRule.DefinedPassPercentageString,
                    .IsCustomSubRulePercent = question.VotingRule.IsCustomSubRulePercent,
                    .IgnoreNonVoters = question.VotingRule.IgnoreNonVoters,
                    .GridType = question.VotingGridType.ToString,
                    .GroupField = question.GridGroupingField,
                    .Answers = question.Answers.Select(Function(x) New AnswerViewModel With {.AnswerOrdinal = x.AnswerOrdinal, .AnswerText = x.AnswerText}).ToList(),
                    .ResultStatus = question.QuestionState.StatusText
                }

                OperatorPollHubProxy.UpdateTopicSettings(qViewModel)
            End If

            ' The answer option settings are read from the main control and given this question's
            ' third-answer flags before they are passed to the active control as custom answer
            ' text.
            Dim Coll = MyElectionMainAppUserControl.GetAnswerOptionSettings
            Coll.Enable3rdAnswer = question.Enable3rdAnswerOption
            Coll.Count3rdAnswerVote = question.Count3rdAnswerVote
            MyActiveElectionAppUserControl.SetCustomAnswerText(Coll)


            If question.VotingGridType = VotingGridTypeEnum.AnswersGrid Then
                SetReviewOrdinal(question.QuestionState.PollSlideOrdinal)
                ' The operator panel's participant list is handed to the other three controls, so
                ' that every answers-grid view works from the same participants.
                SetReviewParticipants(OperatorPanel.ElectionAppUserControl.MyParticipants)

                Dim myCollection As List(Of ElectionAppUserControl) = New List(Of ElectionAppUserControl) From
                        {
                MyElectionAppUserControl,
                MyActiveElectionAppUserControl,
                OperatorPanel.ElectionAppUserControl,
                VotingGrid.VotingGridElectionAppUserControl
            }

                ' Nothing entries are filtered out. Distinct drops repeats when two of these
                ' properties point to the same control, so no control gets the polled state twice.
                For Each ctrl In myCollection.Where(
                       Function(targetControl)
                           Return targetControl IsNot Nothing
                       End Function).Distinct
                    ctrl.SetupAnswerGridPolledQuestionState(question.QuestionState,
                                                             question.Title)
                Next

                TownVoteAppSettings.RefreshPollState()

                UpdatePollingSummaryViewForAnswerGrid()
            Else
                ' For a non-answers grid, only the active control gets the polled state. The
                ' summary view is updated without the answers-grid variant.
                MyActiveElectionAppUserControl.SetupPolledQuestionState(question.QuestionState, question.Title)
                UpdatePollingSummaryView(False)
            End If

            If question.VotingGridType = VotingGridTypeEnum.NoGrid Then
                MyActiveElectionAppUserControl.ApplyNoGridSettings(question.NoGridLayout)
            End If

            ' With projector view on, the voting grid appears in place of the holding screen and
            ' hides its sidebar. Without it, the main control leaves the reviewing state and is
            ' collapsed.
            If IsProjectorViewEnabled = True Then
                VotingGrid.Visibility = Visibility.Visible
                VotingGrid.HoldingScreen.Visibility = Visibility.Collapsed
                VotingGrid.VotingGridElectionAppUserControl.ShowSidebar = False
            Else
                MyElectionMainAppUserControl.QuestionViewModel.SetQuestionsReviewingState(False)
                MyElectionMainAppUserControl.Visibility = Visibility.Collapsed
            End If

            If question.IsAnonymousPoll = True Then
                ' An anonymous poll shown on anything other than an answers grid is switched to
                ' the NoGrid layout, and names are turned off.
                If question.VotingGridType <> VotingGridTypeEnum.AnswersGrid Then
                    MyActiveElectionAppUserControl.CurrentGridType = VotingGridTypeEnum.NoGrid
                    MyActiveElectionAppUserControl.ApplyNoGridSettings(question.NoGridLayout)
                End If
                OperatorPanel.IsAnonymousSession = True
                MyActiveElectionAppUserControl.SetGridNamesDisplayMode(False)
            Else
                MyActiveElectionAppUserControl.IsAnonymous = False
                OperatorPanel.IsAnonymousSession = False
            End If

            ' Participant grids choose their groups in this order. If both the control and the
            ' question state are online, or only the question state is online, groups come from
            ' the question's online grouping field, and an empty field leaves groups unset.
            ' Otherwise offline groups are built under the fixed key "Offline_Grouping". The
            ' active control and the operator panel always get the same GroupModels.
            If question.VotingGridType = VotingGridTypeEnum.ParticipantsGrid Then
                If MyActiveElectionAppUserControl.OnlineSession = True = True AndAlso question.QuestionState.IsOnline = True Then
                    GroupingField = question.OnlineParticipantGridGroupingField
                    If String.IsNullOrEmpty(GroupingField) = False Then
                        Dim GroupModels = ElectionParticipantListViewModel.SetParticipantGroupOnlineViewModels(GroupingField,
                                               question.QuestionState.DisplayParticipants.Select(Function(s) s.ToGridParticipant()).ToList())
                        MyActiveElectionAppUserControl.SetGroups(GroupModels)
                        OperatorPanel.ElectionAppUserControl.SetGroups(GroupModels)
                    End If
                ElseIf question.QuestionState.IsOnline = True Then
                    GroupingField = question.OnlineParticipantGridGroupingField
                    If String.IsNullOrEmpty(GroupingField) = False Then
                        Dim GroupModels = ElectionParticipantListViewModel.SetParticipantGroupOnlineViewModels(
                                               GroupingField,
                                               question.QuestionState.DisplayParticipants.Select(Function(s) s.ToGridParticipant()).ToList())
                        MyActiveElectionAppUserControl.SetGroups(GroupModels)
                        OperatorPanel.ElectionAppUserControl.SetGroups(GroupModels)
                    End If
                ElseIf question.VotingGridType = VotingGridTypeEnum.ParticipantsGrid Then
                    GroupingField = "Offline_Grouping"
                    Dim GroupModels = ElectionParticipantListViewModel.SetParticipantGroupOflineViewModels(
                                            GroupingField,
                                            question.QuestionState.DisplayParticipants.Select(Function(s) s.ToGridParticipant()).ToList())

                    MyActiveElectionAppUserControl.SetGroups(GroupModels)
                    OperatorPanel.ElectionAppUserControl.SetGroups(GroupModels)
                End If
            End If

            MyActiveElectionAppUserControl.SetVotingRules(question.QuestionState.SessionVotingRule, question.QuestionState.TopicVotingRule)
            UpdateNoGridFont()
            ' TownVote settings are carried over for review only in online or hybrid sessions. The
            ' carry-over uses the topic voting rule.
            If MyElectionAppUserControl.OnlineSession = True OrElse MyElectionAppUserControl.IsHybrid = True Then _
                TransferTownVoteSettingsInReview(question.QuestionState.TopicVotingRule)
            OperatorPanel.ElectionAppUserControl.ShowNames = MyElectionAppUserControl.ShowNames

            ' The closed handler is detached and attached again so that repeated reviews leave
            ' exactly one subscription.
            RemoveHandler MyElectionAppUserControl.ElectionAppControlClosed, AddressOf ElectionAppControlClosed_Handler
            AddHandler MyElectionAppUserControl.ElectionAppControlClosed, AddressOf ElectionAppControlClosed_Handler
        Catch ex As Exception
            HandleException(ex, "ReviewQuestionEvent_Handler")
        End Try

    End Sub

    ''' <summary>
    ''' Hands one participant list to the main, active, voting grid and operator panel controls, so
    ''' that all four are bound to the same participants.
    ''' </summary>
    Private Sub SetReviewParticipants(myParticipants As BindingList(Of GridParticipant))
        Try
            MyElectionAppUserControl.MyParticipants = myParticipants
            MyActiveElectionAppUserControl.MyParticipants = myParticipants
            VotingGrid.VotingGridElectionAppUserControl.MyParticipants = myParticipants
            OperatorPanel.ElectionAppUserControl.MyParticipants = myParticipants
        Catch ex As Exception
            HandleException(ex, "SetReviewParticipants")
        End Try

    End Sub

    ''' <summary>
    ''' Copies the question's multi-vote settings onto every control returned by
    ''' GetAllElectionAppUserControls.
    ''' </summary>
    Sub SetMultiVoteSettings(multiVoteSettings As MultiVoteSettings)
        Try
            For Each ctrl In GetAllElectionAppUserControls()
                ctrl.CurrentMultiVoteSettings = multiVoteSettings
            Next
        Catch ex As Exception
            HandleException(ex, "SetMultiVoteSettings")
        End Try

    End Sub
    ''' <summary>
    ''' Sets every control to online or offline. StopTownvoteOnlineSession passes False here when a
    ''' session ends.
    ''' </summary>
    Sub ToggleOnlineSession(IsOnlineSession As Boolean)
        Try
            For Each ctrl In GetAllElectionAppUserControls()
                ctrl.OnlineSession = IsOnlineSession
            Next
        Catch ex As Exception
            HandleException(ex, "ToggleOnlineSession")
        End Try

    End Sub


    ''' <summary>
    ''' When no status text is supplied, each control gets the literal "None".
    ''' </summary>
    Sub UpdatePollingStatusText(Optional statusText As String = "None")
        Try
            For Each ctrl In GetAllElectionAppUserControls()
                ctrl.StatusText = statusText
            Next
        Catch ex As Exception
            HandleException(ex, "UpdatePollingStatusText")
        End Try

    End Sub

    ''' <summary>
    ''' Gives every control the slide ordinal of the question under review. Only answers-grid
    ''' reviews call this.
    ''' </summary>
    Private Sub SetReviewOrdinal(pollSlideOrdinal As Integer)
        Try
            For Each ctrl In GetAllElectionAppUserControls()
                ctrl.ReviewPollSlideOrdinal = pollSlideOrdinal
            Next
        Catch ex As Exception
            HandleException(ex, "SetReviewOrdinal")
        End Try

    End Sub


    ''' <summary>
    ''' Each control receives all three flags. The main control's IsPolling is set inside the loop,
    ''' so it ends up with the last IsPolling value, and it is never set when the list is empty.
    ''' </summary>
    Sub SetPollingState(ByRef IsReviewing As Boolean, ByRef IsPreviewing As Boolean, ByRef IsPolling As Boolean)
        Try
            For Each ctrl In GetAllElectionAppUserControls()
                ctrl.SetPollingState(IsReviewing, IsPreviewing, IsPolling)
                MyElectionMainAppUserControl.IsPolling = IsPolling
            Next
        Catch ex As Exception
            HandleException(ex, "SetPollingState")
        End Try

    End Sub

    ''' <summary>
    ''' Has no Try block, so an exception reaches the caller. In ReviewQuestionEvent_Handler, that
    ''' caller's own Catch handles it.
    ''' </summary>
    Sub UpdateTopicsThirdAnswerSettings(_Enable3rdAnswerOption As Boolean, _Count3rdAnswerVote As Boolean)
        Dim myCollection As List(Of ElectionAppUserControl) = GetAllElectionAppUserControls()

        For Each ctrl In myCollection
            ctrl.UpdateTopicsThirdAnswerSettings(_Enable3rdAnswerOption, _Count3rdAnswerVote)
        Next

    End Sub

    ''' <summary>
    ''' Passes the visibility flag to every control. The review handler passes False, which hides
    ''' the summary while a review is being set up.
    ''' </summary>
    Sub SetPollingSummaryVisibilty(ByRef IsVisible As Boolean)
        Try
            For Each ctrl In GetAllElectionAppUserControls()
                ctrl.SetPollingSummaryVisibilty(IsVisible)
            Next
        Catch ex As Exception
            HandleException(ex, "SetPollingSummaryVisibilty")
        End Try

    End Sub
    ''' <summary>
    ''' Marks every control as hybrid or not. There is no Try block, so exceptions reach the caller.
    ''' StopHybridSession_clicked has no Try block either.
    ''' </summary>
    Public Sub SetSessionType(ByRef IsHybrid As Boolean)
        Dim myCollection = GetAllElectionAppUserControls()

        For Each ctrl In myCollection
            ctrl.SetSessionType(IsHybrid)
        Next

    End Sub

    ''' <summary>
    ''' Sets up only MyElectionAppUserControl with a question's rules, grid, multi-vote and answer
    ''' settings and its polled state, ready for a screenshot. Unlike the review path, the topic
    ''' rule comes from question.VotingRule.
    ''' </summary>
    Private Sub LoadQuestionForScreenShot(question As ElectionQuestion)

        Dim Coll = MyElectionMainAppUserControl.GetAnswerOptionSettings
        Coll.Enable3rdAnswer = question.Enable3rdAnswerOption
        Coll.Count3rdAnswerVote = question.Count3rdAnswerVote


        MyElectionAppUserControl.SetupControlsVisibility()
        MyElectionAppUserControl.SetVotingRules(question.QuestionState.SessionVotingRule, question.VotingRule)
        MyElectionAppUserControl.CurrentMultiVoteSettings = question.MultiVoteSettings
        MyElectionAppUserControl.SetGridSettings(question.GridSettings)
        MyElectionAppUserControl.CurrentGridType = question.VotingGridType
        MyElectionAppUserControl.SetCustomAnswerText(Coll)

        ' Only the non-answers-grid path calls CalculatePollStatus after loading the polled state.
        If question.VotingGridType = VotingGridTypeEnum.AnswersGrid Then
            MyElectionAppUserControl.SetupAnswerGridPolledQuestionState(question.QuestionState, question.Title)
        Else
            MyElectionAppUserControl.SetupPolledQuestionState(question.QuestionState, question.Title)
            MyElectionAppUserControl.CalculatePollStatus()
        End If

        If question.VotingGridType = VotingGridTypeEnum.NoGrid Then
            MyElectionAppUserControl.ApplyNoGridSettings(question.NoGridLayout)
        End If

        ' Anonymity is handled as in the review handler. This touches the screenshot control and
        ' also OperatorPanel.IsAnonymousSession.
        If question.IsAnonymousPoll = True Then
            If question.VotingGridType <> VotingGridTypeEnum.AnswersGrid Then
                MyElectionAppUserControl.CurrentGridType = VotingGridTypeEnum.NoGrid
                MyElectionAppUserControl.ApplyNoGridSettings(question.NoGridLayout)
            End If
            OperatorPanel.IsAnonymousSession = True
            MyElectionAppUserControl.SetGridNamesDisplayMode(False)
        Else
            MyElectionAppUserControl.IsAnonymous = False
            OperatorPanel.IsAnonymousSession = False
        End If
    End Sub

    ''' <summary>
    ''' Acts only with projector view on. It shows the holding screen (and the web holding slide
    ''' when allowed), collapses the grid control and clears reviewing on the main control.
    ''' </summary>
    Private Sub HidePreview_Handler()
        If IsProjectorViewEnabled = True Then
            If IsWebProjectorAllowed = True Then _
                OperatorPollHubProxy.ShowHoldingSlide(True)
            VotingGrid.HoldingScreen.Visibility = Visibility.Visible
            VotingGrid.VotingGridElectionAppUserControl.Visibility = Visibility.Collapsed

            MyElectionAppUserControl.IsReviewing = False
        End If

    End Sub

#End Region

#Region "KeyBoardShortcuts"
#End Region


#Region "Polling Session States from Web"
    ''' <summary>
    ''' Adds a question created from the web as an ad hoc poll and makes it the highlighted voting
    ''' question. It then marks polling in progress and updates the operator panel for the start of
    ''' polling.
    ''' </summary>
    Private Sub AddAdhocPollQuestion_Handler(question As ElectionQuestion)

        Try
            MyElectionMainAppUserControl.QuestionViewModel.AddAdhocPollQuestion(question)
            MyElectionMainAppUserControl.QuestionViewModel.VotingQuestion = question
            MyElectionMainAppUserControl.QuestionViewModel.VotingQuestionHighlighted(True)
            SetQuestionPollingInProgress()
            OperatorPanelViewModel.UpdateOperatorPanelViewOnPollingStart()

            ' The ad hoc flag is set on the shared _SessionState first, so that SetSessionState
            ' and UpdateCurrentSessionState both pick up the new value.
            _SessionState.IsAdhocPollingSession = True
            SetSessionState(_SessionState)
            UpdateCurrentSessionState(_SessionState)
        Catch ex As Exception
            HandleException(ex, "AddAdhocPollQuestion_Handler")
        End Try

    End Sub

#End Region

#Region "HybridSessionIntegration"

    ''' <summary>
    ''' Returns from a hybrid session to offline. The controls stop being hybrid, the TownVote
    ''' online session is stopped and the web projector is turned off.
    ''' </summary>
    Private Sub StopHybridSession_clicked()

        SetSessionType(False)
        MyElectionMainAppUserControl.QuestionViewModel.HybridSession = False

        StopTownvoteOnlineSession()
        IsWebProjectorAllowed = False

        MyElectionMainAppUserControl.QuestionViewModel.OnlineSession = False
        If MyActiveElectionAppUserControl IsNot Nothing Then
            ' Local services are set up when the poll service is not initialized, so that saving
            ' the topics not yet polled has a service to work with.
            If Not MyActiveElectionAppUserControl.IsPollServiceInitialized Then SetLocalServices()
            MyActiveElectionAppUserControl.SaveNonPolledTopics(GetNonPolledQuestions, MyElectionMainAppUserControl.GetAnswerOptionSettings)
        End If

        ' Clears the participant grid, using an empty string and 0.
        UpdateParticipantGrid("", 0)
        ' StopTownvoteOnlineSession has already started this timer. The handler is again detached
        ' before it is attached, so Tick stays subscribed only once.
        StopSessionTimer.Interval = TimeSpan.FromSeconds(10)
        RemoveHandler StopSessionTimer.Tick, AddressOf StopSessionTimer_Tick
        AddHandler StopSessionTimer.Tick, AddressOf StopSessionTimer_Tick
        StopSessionTimer.Start()

    End Sub

#Region "TownvoteOnlineSession"


    ''' <summary>
    ''' Shows the "EndPoll" long-operation popup and hides the projector grid when it is visible. It
    ''' deactivates the hub session, marks every control offline and clears the blocked participants
    ''' list through the ElectionAppUserControl type. It then records an offline session type in
    ''' _SessionState and pushes it.
    ''' </summary>
    Private Sub StopTownvoteOnlineSession()
        ShowLongOperationPopup("EndPoll")
        If IsProjectorViewEnabled = True AndAlso VotingGrid.Visibility = Visibility.Visible Then
            VotingGrid.Visibility = Visibility.Collapsed
        End If

        HubDeactivatePollingSession()
        ToggleOnlineSession(False)

        ElectionAppUserControl.BlockedParticipants.Clear()
        _SessionState.Type = SessionTypeEnum.Offline
        SetSessionState(_SessionState)
        UpdateCurrentSessionState(_SessionState)

        ' After ten seconds StopSessionTimer_Tick closes the popup opened at the start of this
        ' method.
        StopSessionTimer.Interval = TimeSpan.FromSeconds(10)
        RemoveHandler StopSessionTimer.Tick, AddressOf StopSessionTimer_Tick
        AddHandler StopSessionTimer.Tick, AddressOf StopSessionTimer_Tick
        StopSessionTimer.Start()
    End Sub

    ''' <summary>
    ''' Closes the popup and stops the timer, so each Start produces a single tick.
    ''' </summary>
    Private Sub StopSessionTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        HideLongOperationPopup()
        StopSessionTimer.Stop()
    End Sub

    ''' <summary>
    ''' Whether the web projector is allowed comes from the main sidebar's WebProjectorView setting.
    ''' That value is stored in IsWebProjectorAllowed and passed on to StartTownvoteOnlineSession.
    ''' </summary>
    Private Sub StartHybridSession_clicked(participantListId As String, msimv As ModeratorsSendInvitationViewModel, _IsWebProjectorAllowed As Boolean)
        IsHybridClicked = True
        Dim webProjector = MyElectionMainAppUserControl.GetMainSidebarSettings.WebProjectorView
        IsWebProjectorAllowed = webProjector
        StartTownvoteOnlineSession(participantListId, msimv, webProjector)
    End Sub


#End Region

#End Region

End Class
End Namespace
