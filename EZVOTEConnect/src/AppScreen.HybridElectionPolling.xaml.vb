' Sets up a polling session that mixes online and offline participants for one question, and keeps
' the controls involved in step. InitiateHybridElectionPolling picks where voting is shown: the
' projector grid window in projector mode, otherwise the main-window election control. It then
' wires events with remove-then-add pairs and pushes groups, voting rules, grid type and pre-vote
' details into MyActiveElectionAppUserControl. When web projection is allowed, it also sends the
' grid size, topic and zeroed counters to the poll hub proxy. The smaller methods spread
' participant counts to every control in use, give all election controls a question's grid type,
' refresh No Grid fonts and read enum descriptions.
Imports ElectionAppControlLibrary
Imports ElectionAppControlLibrary.ElectionAppEnums
Imports ElectionAppControlLibrary.MainSidebarSettings
Imports ExportData
Imports Dorravo
Imports PollModels
Imports WelneVex
Imports TwoButtonPrompt
Imports System.ComponentModel
Imports System.Windows.Threading
Imports GlassYesNoPrompt
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports HardwarePollingManager.Hardware_Class
Imports System.Net.Http
Imports CloudVoteAPIConnection
Imports System.Security.Cryptography
Imports SubscriptionModels
Imports System.Net.Http.Headers
Imports ARServiceForFileSystem

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window

#Region "Declarations"


    ''' <summary>
    ''' Open online and offline polling 
    ''' </summary>
    ''' <param name="NoGridLayout">Text layout that will display in NoGrid</param>
    Private Sub InitiateHybridElectionPolling(ByVal questionIndex As Integer, SessionVotingRule As ElectionAppControlLibrary.VotingRule, AnonymousPoll As Boolean, NoGridLayout As List(Of String))

        ' Closes any projector grid window left from an earlier session; the null-conditional call
        ' makes a missing window a no-op.
        VotingGrid?.Close()

        ' Records which display mode this session starts in.
        IsLastPollingSessionOnProjectorScreen = IsProjectorViewEnabled

        ' get online participants
        Dim hybridParticipants As List(Of GridParticipant) = ElectionParticipantListViewModel.GetHybridParticipantList(GetOnlineRequiredColumnNames())
        Dim _allowedGroups As List(Of String)
        ' The question is taken by position, so an out-of-range questionIndex throws here, before
        ' any control is configured.
        Dim questionToOpen As ElectionAppControlLibrary.ElectionQuestion = MyElectionMainAppUserControl.QuestionViewModel.QuestionList(questionIndex)
        ' Blocked and allowed groups come from the same pair of inputs: the question's online
        ' blocked-group setting and its category field.
        Dim _blockedGroups As List(Of String) = ElectionParticipantListViewModel.GetBlockedList(questionToOpen.OnlineBlockedGroups, questionToOpen.OnlineCategoryField)
        _allowedGroups = ElectionParticipantListViewModel.GetAllowedGroups(questionToOpen.OnlineBlockedGroups, questionToOpen.OnlineCategoryField)

        ' set voting session
        SetSessionType(True)

        ' In projector mode, the control inside the projector grid window becomes the active
        ' control, and events from the main window and the question list are routed to handlers
        ' tied to that window.
        If IsProjectorViewEnabled Then
            MyActiveElectionAppUserControl = VotingGrid.VotingGridElectionAppUserControl
            VotingGrid.Visibility = Windows.Visibility.Visible
            VotingGrid.VotingGridElectionAppUserControl.IsProjectorScreen = True
            VotingGrid.VotingGridElectionAppUserControl.SetupTitleBarVisibility()
            VotingGrid.VotingGridElectionAppUserControl.ForcedHideParticipantResponse = False
            Me.UpdateParticipantCounts_Handler(MyElectionAppUserControl.ActiveParticipantsCount, MyElectionAppUserControl.InActiveParticipantsCount)

            ' Each RemoveHandler/AddHandler pair leaves exactly one subscription even when this
            ' method runs again for another question. AddHandler alone would stack duplicate
            ' delegates and fire the handler once per earlier run.
            RemoveHandler VotingGrid.VotingGridElectionAppUserControl.PollingOpened, AddressOf MyElectionMainAppUserControl.QuestionViewModel.SetQuestionPollingInProgress
            AddHandler VotingGrid.VotingGridElectionAppUserControl.PollingOpened, AddressOf MyElectionMainAppUserControl.QuestionViewModel.SetQuestionPollingInProgress

            RemoveHandler VotingGrid.VotingGridElectionAppUserControl.ProjectorScreenBaseDetectionComplete, AddressOf ShowOpenPollingPopUp
            AddHandler VotingGrid.VotingGridElectionAppUserControl.ProjectorScreenBaseDetectionComplete, AddressOf ShowOpenPollingPopUp

            RemoveHandler MyElectionMainAppUserControl.OpenVote, AddressOf OpenVoteinProjectorScreen
            AddHandler MyElectionMainAppUserControl.OpenVote, AddressOf OpenVoteinProjectorScreen

            RemoveHandler MyElectionMainAppUserControl.ResetVotingQuestion, AddressOf MyElectionMainAppUserControl.QuestionViewModel.ResetVotingQuestion
            AddHandler MyElectionMainAppUserControl.ResetVotingQuestion, AddressOf MyElectionMainAppUserControl.QuestionViewModel.ResetVotingQuestion

            RemoveHandler MyElectionMainAppUserControl.ClearResponses, AddressOf VotingGrid.VotingGridElectionAppUserControl.ResetCurrentPollingSession
            AddHandler MyElectionMainAppUserControl.ClearResponses, AddressOf VotingGrid.VotingGridElectionAppUserControl.ResetCurrentPollingSession
            RemoveHandler MyElectionAppUserControl.VotingGridSettingsUpdated, AddressOf ApplyVotingGridSettingToVotingGridScreen
            AddHandler MyElectionAppUserControl.VotingGridSettingsUpdated, AddressOf ApplyVotingGridSettingToVotingGridScreen

            RemoveHandler MyElectionMainAppUserControl.QuestionViewModel.PollStopEvent, AddressOf StopPolling
            AddHandler MyElectionMainAppUserControl.QuestionViewModel.PollStopEvent, AddressOf StopPolling

            RemoveHandler MyElectionMainAppUserControl.QuestionViewModel.PollPauseEvent, AddressOf PausePolling
            AddHandler MyElectionMainAppUserControl.QuestionViewModel.PollPauseEvent, AddressOf PausePolling

            RemoveHandler MyElectionMainAppUserControl.QuestionViewModel.PollResumeEvent, AddressOf ResumePolling
            AddHandler MyElectionMainAppUserControl.QuestionViewModel.PollResumeEvent, AddressOf ResumePolling

            ' The main-window control gets the question's grid settings, layout, grid type and
            ' multi-vote settings as well, so it matches the projector control.
            MyElectionAppUserControl.SetGridSettings(questionToOpen.GridSettings)
            MyElectionAppUserControl.NoGridLayout = questionToOpen.NoGridLayout
            MyElectionAppUserControl.CurrentGridType = questionToOpen.VotingGridType
            MyElectionAppUserControl.CurrentMultiVoteSettings = questionToOpen.MultiVoteSettings
        Else
            ' Without a projector, the main question screen is hidden and the main-window election
            ' control is shown in its preload view. The sidebar shows unless
            ' DontShowSidebarOnStart is set.
            MyElectionMainAppUserControl.Visibility = Windows.Visibility.Collapsed
            MyElectionAppUserControl.SetupControlsVisibility()
            MyElectionAppUserControl.ShowOpenPollingView_Preload()
            MyElectionAppUserControl.ShowSidebar = Not MyElectionAppUserControl.DontShowSidebarOnStart
        End If

        ' Any participant still waiting to sync marks the active control as not synced.
        If ElectionParticipantListViewModel.participantsToSync.Count > 0 Then
            MyActiveElectionAppUserControl.isParticipantsSynced = False
        Else
            MyActiveElectionAppUserControl.isParticipantsSynced = True
        End If

        'set appropriate blocked groups and allowed groups for controls
        ElectionAppUserControl.BlockedGroupParticipants = _blockedGroups
        ' Allowed groups, the blocking switch and offline support all go onto the active control
        ' before participants are loaded just below.
        MyActiveElectionAppUserControl.AllowedGroups = _allowedGroups
        MyActiveElectionAppUserControl.BlockingEnabled = questionToOpen.BlockingEnabled
        MyActiveElectionAppUserControl.OfflineSupport = ElectionParticipantListViewModel.OfflineSupport

        ' The hybrid participant list is loaded first, then the question's row and column counts
        ' set the grid size.
        RefreshParticipants(hybridParticipants, True)
        setCurrentQuestionGridHandler(questionToOpen.GridSettings.Rows, questionToOpen.GridSettings.Cols)

        MyElectionMainAppUserControl.ElectionParticipantListViewModel.SortOnlineParticipantsOnStart()
        ' The control starts in Preload mode; polling itself begins when it raises
        ' StartPreloadQuestionPolling, which is wired below.
        MyActiveElectionAppUserControl.SetPollType(ElectionAppUserControl.PollingType.Preload)
        ' A question that follows the session rule takes a copy of the current session rule. Rule
        ' is then set back to SessionRule so the question still follows the session next time,
        ' instead of keeping whatever Rule value the session rule carried.
        If questionToOpen.VotingRule.Rule = ElectionAppUserControl.VotingRuleEnum.SessionRule Then
            questionToOpen.VotingRule = SessionVotingRule.Clone()
            questionToOpen.VotingRule.Rule = ElectionAppUserControl.VotingRuleEnum.SessionRule
        End If

        'Set Voting Rules
        Dim activeSessionVotingRule As ElectionAppControlLibrary.VotingRule = SessionVotingRule.Clone()
        ' The same two cloned rule objects are handed to every control below.
        Dim activeQuestionVotingRule As ElectionAppControlLibrary.VotingRule = questionToOpen.VotingRule.Clone()

        ' Only the operator panel view model is reached through a null-conditional call here; the
        ' other four controls are called directly.
        OperatorPanelViewModel?.MyActiveElectionAppUserControl.SetVotingRules(activeSessionVotingRule, activeQuestionVotingRule)
        OperatorPanel.ElectionAppUserControl.SetVotingRules(activeSessionVotingRule, activeQuestionVotingRule)
        VotingGrid.VotingGridElectionAppUserControl.SetVotingRules(activeSessionVotingRule, activeQuestionVotingRule)
        MyElectionAppUserControl.SetVotingRules(activeSessionVotingRule, activeQuestionVotingRule)
        MyActiveElectionAppUserControl.SetVotingRules(activeSessionVotingRule, activeQuestionVotingRule)
        'Set Vote Grid Settings for participant grid view
        Dim votingGridSidebarSettings As VotingGridSideBarSettings = MyElectionAppUserControl.GetVotingGridSidebarSettings()
        ' Sidebar settings are read from the main-window control and applied to the active one, so
        ' both show the same sidebar.
        MyActiveElectionAppUserControl.ApplyVotingGridSidebarSettings(votingGridSidebarSettings)

        Try
            ' A failure while setting the session name is logged with this method's name, and
            ' setup continues.
            MyActiveElectionAppUserControl.SessionName = MyElectionMainAppUserControl.TownVoteSessionName
        Catch ex As Exception
            HandleException(ex, "InitiateHybridElectionPolling()")
        End Try
        MyActiveElectionAppUserControl.SetCustomAnswerText(MyElectionMainAppUserControl.GetAnswerOptionSettings())
        MyActiveElectionAppUserControl.CurrentGridType = questionToOpen.VotingGridType

        ' The answers grid loads the question's answers. In an online session, a non-empty online
        ' grouping field switches the control to a groups grid whatever the question's type.
        ' Offline, groups are built only for a ParticipantGroupsGrid question, always using the
        ' fixed field "Offline_Grouping".
        If questionToOpen.VotingGridType = VotingGridTypeEnum.AnswersGrid Then
            MyActiveElectionAppUserControl.SetAnswers(questionToOpen.Answers, True)
            MyActiveElectionAppUserControl.ApplyAnswerGridSettings()
        ElseIf MyActiveElectionAppUserControl.OnlineSession Then
            GroupingField = questionToOpen.OnlineParticipantGridGroupingField
            If Not String.IsNullOrEmpty(GroupingField) Then
                Dim groups = ElectionParticipantListViewModel.GetParticipantGroupOnlineViewModels(GroupingField)
                MyActiveElectionAppUserControl.CurrentGridType = VotingGridTypeEnum.ParticipantGroupsGrid
                MyActiveElectionAppUserControl.SetGroups(groups)
            End If
        Else
            If questionToOpen.VotingGridType = VotingGridTypeEnum.ParticipantGroupsGrid Then
                GroupingField = "Offline_Grouping"
                Dim groups = ElectionParticipantListViewModel.GetParticipantGroupOflineViewModels(GroupingField)
                MyActiveElectionAppUserControl.CurrentGridType = VotingGridTypeEnum.ParticipantGroupsGrid
                MyActiveElectionAppUserControl.SetGroups(groups)
            End If
        End If

        ' Multi-vote and grid settings are applied after the grid type has been chosen above.
        MyActiveElectionAppUserControl.CurrentMultiVoteSettings = questionToOpen.MultiVoteSettings
        MyActiveElectionAppUserControl.SetGridSettings(questionToOpen.GridSettings)

        ' These checks use the question's own type and so can replace a switch made above.
        ' Example: an online ParticipantsGrid question with grouping field "Region" is first set
        ' to ParticipantGroupsGrid, then set back to ParticipantsGrid at the next check.
        If questionToOpen.VotingGridType = VotingGridTypeEnum.NoGrid Then
            MyActiveElectionAppUserControl.CurrentGridType = VotingGridTypeEnum.NoGrid
            MyActiveElectionAppUserControl.ApplyNoGridSettings(NoGridLayout)
        End If

        If questionToOpen.VotingGridType = VotingGridTypeEnum.ParticipantsGrid Then
            MyActiveElectionAppUserControl.CurrentGridType = VotingGridTypeEnum.ParticipantsGrid
            MyActiveElectionAppUserControl.SetParticipantListBoxSourceForParticipantGrid()
        End If

        ' A freshly opened poll is live, not in review.
        MyActiveElectionAppUserControl.IsReviewing = False

        ' Keyboard input, preload start, close, polling opened and save-on-close events from the
        ' active control are wired with the same remove-then-add pattern, so reopening does not
        ' double them.
        RemoveHandler MyActiveElectionAppUserControl.PreviewKeyDown, AddressOf HandleElectionKeyDownEvents_Handler
        AddHandler MyActiveElectionAppUserControl.PreviewKeyDown, AddressOf HandleElectionKeyDownEvents_Handler
        RemoveHandler MyActiveElectionAppUserControl.StartPreloadQuestionPolling, AddressOf StartPreloadQuestionPolling_Handler
        AddHandler MyActiveElectionAppUserControl.StartPreloadQuestionPolling, AddressOf StartPreloadQuestionPolling_Handler
        RemoveHandler MyActiveElectionAppUserControl.ElectionAppControlClosed, AddressOf ElectionAppControlClosed_Handler
        AddHandler MyActiveElectionAppUserControl.ElectionAppControlClosed, AddressOf ElectionAppControlClosed_Handler

        RemoveHandler MyActiveElectionAppUserControl.PollingOpened, AddressOf SetQuestionPollingInProgress
        AddHandler MyActiveElectionAppUserControl.PollingOpened, AddressOf SetQuestionPollingInProgress

        RemoveHandler MyActiveElectionAppUserControl.SaveQuestionStateOnClosePoll, AddressOf SaveQuestionStateOnClosePoll
        AddHandler MyActiveElectionAppUserControl.SaveQuestionStateOnClosePoll, AddressOf SaveQuestionStateOnClosePoll

        ' Vote counts and response monitoring go to the operator panel view model; participant
        ' counts return to this window's handler, which spreads them to every control.
        RemoveHandler MyActiveElectionAppUserControl.VotesCountUpdated, AddressOf OperatorPanelViewModel.SetVotesCount
        AddHandler MyActiveElectionAppUserControl.VotesCountUpdated, AddressOf OperatorPanelViewModel.SetVotesCount
        RemoveHandler MyActiveElectionAppUserControl.UpdateParticipantCountsEvent, AddressOf Me.UpdateParticipantCounts_Handler
        AddHandler MyActiveElectionAppUserControl.UpdateParticipantCountsEvent, AddressOf Me.UpdateParticipantCounts_Handler
        RemoveHandler MyActiveElectionAppUserControl.ResponseMonitoringEvent, AddressOf OperatorPanelViewModel.MonitorParticipantStatus
        AddHandler MyActiveElectionAppUserControl.ResponseMonitoringEvent, AddressOf OperatorPanelViewModel.MonitorParticipantStatus
        RemoveHandler MyActiveElectionAppUserControl.UpdateTipsCount, AddressOf TipsCountUpdated
        AddHandler MyActiveElectionAppUserControl.UpdateTipsCount, AddressOf TipsCountUpdated


        ' For an anonymous poll, every grid except the answers grid is forced to No Grid with the
        ' given layout, and name display is turned off. The answers grid keeps its answers.
        If AnonymousPoll Then
            If questionToOpen.VotingGridType <> VotingGridTypeEnum.AnswersGrid Then
                MyActiveElectionAppUserControl.CurrentGridType = VotingGridTypeEnum.NoGrid
                MyActiveElectionAppUserControl.ApplyNoGridSettings(NoGridLayout)
            End If
            MyActiveElectionAppUserControl.SetGridNamesDisplayMode(False)
            OperatorPanel.IsAnonymousSession = True
        Else
            OperatorPanel.IsAnonymousSession = False
            MyActiveElectionAppUserControl.IsAnonymous = False
        End If
        ' The operator panel is not in speaker-queue mode, and whether it asks before closing
        ' follows ShowOperatorPanelOnPoll.
        OperatorPanel.IsOnlineSpeakerQueue = False
        OperatorPanel.ShowCloseConfirmation = MyElectionMainAppUserControl.ShowOperatorPanelOnPoll

        ' Initialize poll
        InitializeElectionPolling()
        ' After the shared initialization, the participant list is saved for reports and the
        ' question title is shown. The operator panel view is then updated with False.
        MyActiveElectionAppUserControl.SaveParticipantsForReports()
        MyActiveElectionAppUserControl.SetPollQuestionText(questionToOpen.Title)
        UpdateOperatorPanelViewBeforePollingStart(False)

        ' The tip count and ShowTips flag are copied from the main screen to the main-window
        ' control.
        MyElectionAppUserControl.tipCount = MyElectionMainAppUserControl.TipCount
        Dim mainSidebarSettings As MainSidebarSettings = MyElectionMainAppUserControl.GetMainSidebarSettings()
        MyElectionAppUserControl.ShowTips = mainSidebarSettings.ShowTips

        ' An open pre-vote view model for this same question index takes precedence, so its
        ' motion, second and notes are used instead of the values stored on the question.
        If CurrentPreVoteVM IsNot Nothing AndAlso CurrentPreVoteVM.index = questionIndex Then
            MyActiveElectionAppUserControl.SetPreVoteDetails(CurrentPreVoteVM.MotionSelectedItem, CurrentPreVoteVM.SecondSelectedItem, CurrentPreVoteVM.Notes)
        Else
            MyActiveElectionAppUserControl.SetPreVoteDetails(questionToOpen.motionPerson, questionToOpen.secondPerson, questionToOpen.notes)
        End If

        ' For web projection, the hub receives the grid size and a topic built from the question's
        ' rule and grid type. The topic always carries the fixed answers Yes, No and Abs and a
        ' result status of "None".
        If IsWebProjectorAllowed Then
            OperatorPollHubProxy.UpdateGridSize(questionToOpen.GridSettings.Rows, questionToOpen.GridSettings.Cols)

            Dim topicViewModel As New MelreTor.ViewModels.Template.QuestionViewModel With {
                    .Text = questionToOpen.Title,
                    .Rule = questionToOpen.VotingRule.VotingRuleString,
                    .DefinedPassPercentage = questionToOpen.VotingRule.DefinedPassPercentageString,
                    .IsCustomSubRulePercent = questionToOpen.VotingRule.IsCustomSubRulePercent,
                    .IgnoreNonVoters = questionToOpen.VotingRule.IgnoreNonVoters,
                    .GridType = questionToOpen.VotingGridType.ToString,
                    .GroupField = questionToOpen.GridGroupingField,
                    .ResultStatus = "None",
                    .Answers = New List(Of MelreTor.ViewModels.Template.AnswerViewModel) From {
                            New MelreTor.ViewModels.Template.AnswerViewModel With {
                                .AnswerOrdinal = 1,
                                .AnswerText = "Yes"
                                },
                            New MelreTor.ViewModels.Template.AnswerViewModel With {
                                .AnswerOrdinal = 2,
                                .AnswerText = "No"
                                },
                            New MelreTor.ViewModels.Template.AnswerViewModel With {
                                .AnswerOrdinal = 3,
                                .AnswerText = "Abs"
                               }
                       }
               }

            OperatorPollHubProxy.UpdateTopicSettings(topicViewModel)
            ' The four grid counters start at "0" for the new session.
            OperatorPollHubProxy.UpdateGridCounters("0", "0", "0", "0")
        End If

        ' Fonts are refreshed only after every control's grid type has been settled above.
        UpdateNoGridFont()

        ' This last call hands the active control the session rule and the question's own rule
        ' object, not the clones passed at the earlier call. Example: for a session-rule question,
        ' the rule at this point is the copy made at the start of this method.
        MyActiveElectionAppUserControl.SetVotingRules(SessionVotingRule, questionToOpen.VotingRule)
    End Sub

    ''' <summary>
    ''' Update current ElectionAppUserControl NoGrid font size based on it's grid setting
    ''' </summary>
    Private Sub UpdateNoGridFont()
        ' The font is recalculated for every election control except those showing an answers
        ' grid.
        Dim _allElectionAppUCs As List(Of ElectionAppUserControl) = GetAllElectionAppUserControls
        For Each electionAppUserControl As ElectionAppUserControl In _allElectionAppUCs
            If electionAppUserControl.CurrentGridType <> VotingGridTypeEnum.AnswersGrid Then
                electionAppUserControl.ChangeFontHandler()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Called directly when the projector view opens and also subscribed to
    ''' UpdateParticipantCountsEvent. The hub is told first when web projection is allowed; the
    ''' projector grid control is updated only in projector mode.
    ''' </summary>
    Public Sub UpdateParticipantCounts_Handler(_ActiveParticipantsCount As Integer, _InactiveParticipantsCount As Integer)
        If IsWebProjectorAllowed Then
            OperatorPollHubProxy.UpdateGridParticipantsCount(_ActiveParticipantsCount, _InactiveParticipantsCount)
        End If

        MyElectionAppUserControl.ActiveParticipantsCount = _ActiveParticipantsCount
        MyElectionAppUserControl.InActiveParticipantsCount = _InactiveParticipantsCount
        MyActiveElectionAppUserControl.ActiveParticipantsCount = _ActiveParticipantsCount
        MyActiveElectionAppUserControl.InActiveParticipantsCount = _InactiveParticipantsCount
        If IsProjectorViewEnabled Then
            VotingGrid.VotingGridElectionAppUserControl.ActiveParticipantsCount = _ActiveParticipantsCount
            VotingGrid.VotingGridElectionAppUserControl.InActiveParticipantsCount = _InactiveParticipantsCount
        End If
    End Sub

    ''' <summary>
    ''' Every election control gets the question's grid type. Any type other than ParticipantsGrid,
    ''' NoGrid or ParticipantGroupsGrid falls through to AnswersGrid, and any exception is logged
    ''' rather than thrown.
    ''' </summary>
    Public Sub SetCurrentGrid(ByRef votingQuestion As ElectionQuestion)
        Try
            Dim _allElectionAppUCs As List(Of ElectionAppUserControl) = GetAllElectionAppUserControls
            For Each PollingUserControl As ElectionAppUserControl In _allElectionAppUCs
                If votingQuestion.VotingGridType = VotingGridTypeEnum.ParticipantsGrid Then
                    PollingUserControl.CurrentGridType = VotingGridTypeEnum.ParticipantsGrid
                ElseIf votingQuestion.VotingGridType = VotingGridTypeEnum.NoGrid Then
                    PollingUserControl.CurrentGridType = VotingGridTypeEnum.NoGrid
                ElseIf votingQuestion.VotingGridType = VotingGridTypeEnum.ParticipantGroupsGrid Then
                    PollingUserControl.CurrentGridType = VotingGridTypeEnum.ParticipantGroupsGrid
                Else
                    PollingUserControl.CurrentGridType = VotingGridTypeEnum.AnswersGrid
                End If
            Next
        Catch ex As Exception
            HandleException(ex, "SetCurrentGrid()")
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the enum field whose name matches the value's text and returns its Description
    ''' attribute. Example: a member marked Description("Not started") gives "Not started", and a
    ''' member with no attribute gives its own name. A value whose text names no single field makes
    ''' GetField return Nothing, so the call throws.
    ''' </summary>
    Public Function GetEnumDescription(ByVal status As [Enum]) As String
        Dim attribs As DescriptionAttribute() = DirectCast(status.[GetType]().GetField(status.ToString()).GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())
        If attribs.Length > 0 Then
            Return attribs(0).Description
        End If
        Return status.ToString()
    End Function
#End Region

End Class
End Namespace
