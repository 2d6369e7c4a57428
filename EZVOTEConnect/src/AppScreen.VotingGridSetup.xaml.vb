' Prepares the window's election controls to preview a question before polling opens, and starts
' an online speaker queue. PreviewElectionQuestionEvent_Handler works out the blocked and allowed
' groups and the voting rules, and gives them to every election control. It then sets one grid
' type on all controls. After that it either hands off to PreviewProjector_Handler or does the
' same steps itself on the active control. Both paths load participants, set the Preload poll
' type, prepare the chosen grid type, call SetupCommonGridSettings and then call SetupGridLayout,
' once for the main control and once for the operator panel. SetupCommonGridSettings copies one
' set of grid and group settings onto the main, operator panel and voting grid controls and
' rewires their event handlers.
Imports System.Windows
Imports ElectionAppControlLibrary
Imports ElectionAppControlLibrary.ElectionAppEnums
Imports ElectionAppControlLibrary.ElectionAppUserControl
Imports LoggingLibrary
Imports PollModels

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Window

    Implements IDisposable

#Region "Properties"


#End Region

    ''' <summary>
    ''' Prepares the election control collections and settings based on the selected question text, answers, grid settings and layout. Puts election control in preview mode.
    ''' </summary>
    ''' <param name="questionText"></param>
    ''' <param name="answers"></param>
    ''' <param name="gridSettings"></param>
    ''' <param name="groupingField"></param>
    ''' <param name="noGridLayout"></param>
    ''' <param name="isBlockingEnabled"></param>
    ''' <param name="allowedGroups"></param>
    Private Sub PreviewProjector_Handler(questionText As String, answers As List(Of ElectionAnswer), gridSettings As QuestionGridSettings, groupingField As String, noGridLayout As List(Of String), ByVal Optional isBlockingEnabled As Boolean = False, ByVal Optional allowedGroups As List(Of String) = Nothing)
        ' Any exception is passed to HandleException with this method's name, so a failed preview
        ' does not reach the caller.
        Try
            Dim onlineParticipants As List(Of GridParticipant) = ElectionParticipantListViewModel.GetParticipantList()
            ' In projector mode the main screen is the control inside the VotingGrid window, not
            ' MyActiveElectionAppUserControl as in the non-projector path.
            Dim mainScreenControl As ElectionAppUserControl = VotingGrid.VotingGridElectionAppUserControl
            Dim mainControl As ElectionAppControlLibrary.MainLayout = MyElectionMainAppUserControl

            ' Custom answer text from the main layout is applied before the answers are set below.
            mainScreenControl.SetCustomAnswerText(mainControl.GetAnswerOptionSettings())
            RefreshParticipants(onlineParticipants, True)
            mainScreenControl.SetPollType(PollingType.Preload)

            ' UpdateGridType has already given every control the question's grid type before this
            ' handler runs, so this switch matches the gridType argument. For ParticipantsGrid,
            ' SetupParticipantGrid may change it to ParticipantGroupsGrid.
            Select Case mainScreenControl.CurrentGridType
                Case VotingGridTypeEnum.AnswersGrid
                    mainScreenControl.SetAnswers(answers, True)
                    mainScreenControl.ApplyAnswerGridSettings()
                Case VotingGridTypeEnum.ParticipantsGrid
                    SetupParticipantGrid(groupingField, mainScreenControl)
                Case VotingGridTypeEnum.NoGrid
                    mainScreenControl.ApplyNoGridSettings(noGridLayout)
            End Select
            ' Common settings come before SetupGridLayout. The operator panel call passes True,
            ' which can turn an answers grid into a participant answers grid on that panel.
            SetupCommonGridSettings(mainScreenControl, mainControl, questionText, gridSettings, noGridLayout, isBlockingEnabled, allowedGroups)
            SetupGridLayout(mainScreenControl, groupingField, answers, noGridLayout)
            SetupGridLayout(OperatorPanel.ElectionAppUserControl, groupingField, answers, noGridLayout, True)
        Catch ex As Exception
            HandleException(ex, NameOf(PreviewProjector_Handler))
        End Try
    End Sub

    ''' <summary>
    ''' It sets the options menu/voting grid answer screen
    ''' </summary>
    ''' <param name="currentQuestion">The actual question</param>
    ''' <param name="questionText">The actual question text</param>
    ''' <param name="answers">The list of answers</param>
    ''' <param name="gridSettings">The grid settings about answers</param>
    ''' <param name="groupingField">The optional grouping field</param>
    ''' <param name="gridType">An enum of election grid type</param>
    ''' <param name="noGridLayout">The noGrid layout content</param>
    ''' <param name="SessionVotingRule">The session voting rules</param>
    Private Sub PreviewElectionQuestionEvent_Handler(currentQuestion As ElectionQuestion, questionText As String, answers As List(Of ElectionAnswer), gridSettings As QuestionGridSettings, groupingField As String, gridType As VotingGridTypeEnum, noGridLayout As List(Of String), SessionVotingRule As ElectionAppControlLibrary.VotingRule)
        ' Previews a question. It resets the polling UI, resolves groups and voting rules, spreads
        ' them across the controls, sets the grid type, then builds the preview either for the
        ' projector or for the active control.
        Try
            Dim blockedGroups As List(Of String)
            Dim allowedGroups As List(Of String)

            ' The polling summary and polling state are cleared before any control is reconfigured
            ' for the new question.
            SetPollingSummaryVisibilty(False)
            SetPollingState(False, True, False)
            UpdateTopicsThirdAnswerSettings(currentQuestion.Enable3rdAnswerOption, currentQuestion.Count3rdAnswerVote)

            ' Online sessions use the question's online blocked groups filtered by its online
            ' category field. Offline sessions use BlockedGroups with an empty field.
            If ElectionParticipantListViewModel.OnlineSession Then
                blockedGroups = ElectionParticipantListViewModel.GetBlockedList(currentQuestion.OnlineBlockedGroups, currentQuestion.OnlineCategoryField)
                allowedGroups = ElectionParticipantListViewModel.GetAllowedGroups(currentQuestion.OnlineBlockedGroups, currentQuestion.OnlineCategoryField)
            Else
                blockedGroups = ElectionParticipantListViewModel.GetBlockedList(currentQuestion.BlockedGroups, "")
                allowedGroups = ElectionParticipantListViewModel.GetAllowedGroups(currentQuestion.BlockedGroups, "")
            End If

            ' The blocked participant list is set once, before any grid is built, so every setup
            ' step below sees the same blocked set.
            ElectionAppUserControl.BlockedGroupParticipants = blockedGroups
            ' When the question follows the session rule, it takes the session rule's values
            ' through Clone(). Rule is then set back to SessionRule, so a later preview of this
            ' question takes this branch again and picks up the current session rule.
            If currentQuestion.VotingRule.Rule = VotingRuleEnum.SessionRule Then ' To fetch the session voting rule value if use question voting rule value
                currentQuestion.VotingRule = SessionVotingRule.Clone()
                currentQuestion.VotingRule.Rule = VotingRuleEnum.SessionRule
            End If

            ' Each control gets the same session and question rule pair, so the operator panel,
            ' voting grid and main controls agree on the rules.
            OperatorPanelViewModel?.MyActiveElectionAppUserControl.SetVotingRules(SessionVotingRule, currentQuestion.VotingRule)
            OperatorPanel.ElectionAppUserControl.SetVotingRules(SessionVotingRule, currentQuestion.VotingRule)
            VotingGrid.VotingGridElectionAppUserControl.SetVotingRules(SessionVotingRule, currentQuestion.VotingRule)
            MyElectionAppUserControl.SetVotingRules(SessionVotingRule, currentQuestion.VotingRule)
            MyActiveElectionAppUserControl.SetVotingRules(SessionVotingRule, currentQuestion.VotingRule)
            ' The grid type must be set on all controls before the projector branch, because
            ' PreviewProjector_Handler reads CurrentGridType rather than taking gridType.
            UpdateGridType(gridType)
            UpdatePollingStatusText("None") 'turn off polling status to allow setting change.

            If IsProjectorViewEnabled Then
                PreviewProjector_Handler(questionText, answers, gridSettings, groupingField, noGridLayout, currentQuestion.BlockingEnabled, allowedGroups)
            Else
                Dim onlineParticipants As List(Of GridParticipant) = ElectionParticipantListViewModel.GetParticipantList()
                ' Without a projector the preview is built on the active control, and the switch
                ' below uses the gridType argument directly.
                Dim mainScreenControl As ElectionAppUserControl = MyActiveElectionAppUserControl
                Dim mainControl As ElectionAppControlLibrary.MainLayout = MyElectionMainAppUserControl

                mainScreenControl.SetCustomAnswerText(mainControl.GetAnswerOptionSettings())
                RefreshParticipants(onlineParticipants, True)
                mainScreenControl.SetPollType(PollingType.Preload)
                Select Case gridType
                    Case VotingGridTypeEnum.AnswersGrid
                        mainScreenControl.SetAnswers(answers, True)
                        mainScreenControl.ApplyAnswerGridSettings()
                    Case VotingGridTypeEnum.ParticipantsGrid
                        SetupParticipantGrid(groupingField, mainScreenControl)
                    Case VotingGridTypeEnum.NoGrid
                        mainScreenControl.ApplyNoGridSettings(noGridLayout)
                End Select
                SetupCommonGridSettings(mainScreenControl, mainControl, questionText, gridSettings, noGridLayout, currentQuestion.BlockingEnabled, allowedGroups)
                SetupGridLayout(mainScreenControl, groupingField, answers, noGridLayout)
                SetupGridLayout(OperatorPanel.ElectionAppUserControl, groupingField, answers, noGridLayout, True)
            End If
            ' The rules are applied again after all grid setup, so they are the last settings
            ' given to the active control.
            MyActiveElectionAppUserControl.SetVotingRules(SessionVotingRule, currentQuestion.VotingRule)
        Catch ex As Exception
            HandleException(ex, NameOf(PreviewElectionQuestionEvent_Handler) & "()")
        End Try
    End Sub

    ''' <summary>
    ''' Gives one set of allowed groups, blocking flag and grid settings to the target control,
    ''' MyElectionAppUserControl, the operator panel control and the operator panel's active
    ''' control. It also hooks up preview and close events and syncs the voting grid window.
    ''' gridSettings is passed as Object and forwarded unchanged.
    ''' </summary>
    Private Sub SetupCommonGridSettings(control As ElectionAppUserControl, mainControl As ElectionAppControlLibrary.MainLayout, questionText As String, gridSettings As Object, noGridLayout As List(Of String), Optional isBlockingEnabled As Boolean = False, Optional allowedGroups As List(Of String) = Nothing)
        'hide polling screen and bring back options list.
        SetPollingState(False, True, False)
        control.AllowedGroups = allowedGroups
        control.BlockingEnabled = isBlockingEnabled

        ' The control is reset and given the new question text, visibility and preview grid. Grid
        ' settings are applied before paging is reset, so the page settings follow the new
        ' settings.
        control.ResetElectionControl()
        control.SetPollQuestionText(questionText)
        VotingGrid.Hide() 'in case previewinggrid is up.

        control.SetupControlsVisibility()
        control.SetupPreviewGrid()
        control.SetGridSettings(gridSettings)
        control.ResetParticipantGridPageSettings()
        mainControl.QuestionViewModel.SetQuestionsReviewingState(False)

        ' The main layout is collapsed while the question is previewed. Only
        ' MyElectionAppUserControl receives NoGridLayout here.
        mainControl.Visibility = Visibility.Collapsed
        MyElectionAppUserControl.AllowedGroups = allowedGroups
        MyElectionAppUserControl.BlockingEnabled = isBlockingEnabled
        MyElectionAppUserControl.NoGridLayout = noGridLayout
        MyElectionAppUserControl.SetGridSettings(gridSettings)
        MyElectionAppUserControl.ResetParticipantGridPageSettings()

        ' In projector mode the sidebar is hidden and the projector preview grid is set up. The
        ' holding screen is hidden and the voting grid window is shown again, undoing the Hide
        ' call above.
        If IsProjectorViewEnabled Then
            control.ShowSidebar = False
            control.ForcedHideParticipantResponse = False
            control.SetupPreviewGridOnProjectorScreen()
            MyElectionAppUserControl.SetupUpPreviewQuestionSettingsVisibility()
            VotingGrid.HideHoldingScreen()
            VotingGrid.Show()
        End If

        ' Each handler is removed before it is added, so repeated previews never subscribe it
        ' twice. In VB, removing a handler that is not attached does nothing.
        RemoveHandler MyElectionAppUserControl.PreviewClosed, AddressOf VotingGrid.ShowHoldingScreen
        AddHandler MyElectionAppUserControl.PreviewClosed, AddressOf VotingGrid.ShowHoldingScreen

        ' Handle election control closed event
        RemoveHandler MyElectionAppUserControl.ElectionAppControlClosed, AddressOf ElectionAppControlClosed_Handler
        AddHandler MyElectionAppUserControl.ElectionAppControlClosed, AddressOf ElectionAppControlClosed_Handler

        'Handle settings updated on election control screen
        RemoveHandler MyElectionAppUserControl.VotingGridSettingsUpdated, AddressOf ApplyVotingGridSettingToVotingGridScreen
        AddHandler MyElectionAppUserControl.VotingGridSettingsUpdated, AddressOf ApplyVotingGridSettingToVotingGridScreen

        ' apply settings & display on operator panel control
        OperatorPanel.ElectionAppUserControl.AllowedGroups = allowedGroups
        OperatorPanel.ElectionAppUserControl.BlockingEnabled = isBlockingEnabled
        OperatorPanel.ElectionAppUserControl.SetGridSettings(gridSettings)
        OperatorPanel.ElectionAppUserControl.ResetParticipantGridPageSettings()

        ' The operator panel view model records the main control's grid type, which may have been
        ' changed by SetupParticipantGrid.
        OperatorPanelViewModel.MainScreenActiveGridType = control.CurrentGridType

        OperatorPanelViewModel.MyActiveElectionAppUserControl.SetGridSettings(gridSettings)
        OperatorPanelViewModel.MyActiveElectionAppUserControl.AllowedGroups = allowedGroups
        OperatorPanelViewModel.MyActiveElectionAppUserControl.ResetParticipantGridPageSettings()
        OperatorPanelViewModel.MyActiveElectionAppUserControl.BlockingEnabled = isBlockingEnabled

        ' Pushes the settings to the voting grid window straight away. The call only acts while
        ' that window is polling or the main control is previewing.
        ApplyVotingGridSettingToVotingGridScreen()
        ' Participants and no-grid layouts get a font refresh on three controls. Answers grids
        ' skip it.
        If control.CurrentGridType <> VotingGridTypeEnum.AnswersGrid Then
            control.ChangeFontHandler()
            MyElectionAppUserControl.ChangeFontHandler()
            OperatorPanelViewModel.MyActiveElectionAppUserControl.ChangeFontHandler()
        End If

    End Sub

    ''' <summary>
    ''' Builds the grid content for one control from its current grid type. For the operator panel,
    ''' an answers grid is first turned into a participant answers grid sized from the last
    ''' participants grid settings.
    ''' </summary>
    Private Sub SetupGridLayout(control As ElectionAppUserControl, groupingField As String, answers As List(Of ElectionAnswer), noGridLayout As List(Of String), Optional isOperatorPanel As Boolean = False)
        'setup grid layout based on chosen grid type

        If isOperatorPanel Then
            ' The last participants grid settings give the operator panel's size. For example, 4
            ' rows and 5 columns show 20 participants per page.
            Dim oldGridSettings As QuestionGridSettings = MyElectionMainAppUserControl?.GetLastGridSettings(VotingGridTypeEnum.ParticipantsGrid)
            If control.CurrentGridType = VotingGridTypeEnum.AnswersGrid Then
                OperatorPanel.ElectionAppUserControl.RowCount = oldGridSettings.Rows
                OperatorPanel.ElectionAppUserControl.ColumnCount = oldGridSettings.Cols
                OperatorPanel.ElectionAppUserControl.NumberOfParticipantsToDisplay = oldGridSettings.Rows * oldGridSettings.Cols
                ' After this switch, ParticipantAnswersGrid matches no case in the Select below,
                ' so the operator panel gets no answers or groups here.
                control.CurrentGridType = VotingGridTypeEnum.ParticipantAnswersGrid
                OperatorPanelViewModel.MyActiveElectionAppUserControl.CurrentGridType = VotingGridTypeEnum.ParticipantAnswersGrid
                control.ResetParticipantGridPageSettings()
            End If
        End If
        Select Case control.CurrentGridType
            Case VotingGridTypeEnum.AnswersGrid
                control.SetAnswers(answers, True)
                control.ApplyAnswerGridSettings()
            ' Groups are loaded only when a grouping field is given. The literal
            ' "Offline_Grouping" selects offline group view models, and any other field selects
            ' online ones.
            Case VotingGridTypeEnum.ParticipantsGrid, VotingGridTypeEnum.ParticipantGroupsGrid
                If Not String.IsNullOrEmpty(groupingField) Then
                    Dim groups As Object
                    If groupingField = "Offline_Grouping" Then
                        groups = ElectionParticipantListViewModel.GetParticipantGroupOflineViewModels(groupingField)
                    Else
                        groups = ElectionParticipantListViewModel.GetParticipantGroupOnlineViewModels(groupingField)
                    End If
                    control.SetGroups(groups)
                End If
            Case VotingGridTypeEnum.NoGrid
                control.ApplyNoGridSettings(noGridLayout)
        End Select

    End Sub

    ''' <summary>
    ''' Sets the same grid type on every control returned by GetAllElectionAppUserControls. Errors
    ''' are passed to HandleException.
    ''' </summary>
    Public Sub UpdateGridType(_CurrentGridType As VotingGridTypeEnum)
        Try
            Dim AllElectionAppUserControls = GetAllElectionAppUserControls()

            For Each control In AllElectionAppUserControls
                control.CurrentGridType = _CurrentGridType
            Next
        Catch ex As Exception
            HandleException(ex, NameOf(UpdateGridType))
        End Try
    End Sub

    ''' <summary>
    ''' setup the grid type to participant grid and set the grouping field. 
    ''' </summary>
    ''' <param name="groupingField"></param>
    ''' <param name="control"></param>
    Private Sub SetupParticipantGrid(groupingField As String, control As Object)
        ' An empty or Nothing grouping field gives a plain ParticipantsGrid with no groups.
        ' Otherwise the grid becomes ParticipantGroupsGrid and gets the loaded groups. control is
        ' Object, so these calls are late-bound.
        Dim groups As Object = Nothing
        If Not String.IsNullOrEmpty(groupingField) Then
            If groupingField = "Offline_Grouping" Then
                groups = ElectionParticipantListViewModel.GetParticipantGroupOflineViewModels(groupingField)
            Else
                groups = ElectionParticipantListViewModel.GetParticipantGroupOnlineViewModels(groupingField)
            End If
            control.CurrentGridType = VotingGridTypeEnum.ParticipantGroupsGrid
            control.SetGroups(groups)
        Else
            control.CurrentGridType = VotingGridTypeEnum.ParticipantsGrid
        End If
    End Sub

    ''' <summary>
    ''' Copies the sidebar settings, row and column counts and grid settings from
    ''' MyElectionAppUserControl to the voting grid control. This happens only while the voting grid
    ''' is polling or the main control is previewing. An answers grid then reapplies its settings.
    ''' </summary>
    Private Sub ApplyVotingGridSettingToVotingGridScreen()
        If VotingGrid.VotingGridElectionAppUserControl.IsPolling Or MyElectionAppUserControl.IsPreviewing Then
            Dim sideBarSetting As VotingGridSideBarSettings = MyElectionAppUserControl.GetVotingGridSidebarSettings()
            VotingGrid.VotingGridElectionAppUserControl.ApplyVotingGridSidebarSettings(sideBarSetting)
            ' Rows and columns are assigned only when they differ from the current values.
            If VotingGrid.VotingGridElectionAppUserControl.RowCount <> MyElectionAppUserControl._CurrentQuestionGridSettings.Rows Then
                VotingGrid.VotingGridElectionAppUserControl.RowCount = MyElectionAppUserControl._CurrentQuestionGridSettings.Rows
            End If
            If VotingGrid.VotingGridElectionAppUserControl.ColumnCount <> MyElectionAppUserControl._CurrentQuestionGridSettings.Cols Then
                VotingGrid.VotingGridElectionAppUserControl.ColumnCount = MyElectionAppUserControl._CurrentQuestionGridSettings.Cols
            End If

            VotingGrid.VotingGridElectionAppUserControl._CurrentQuestionGridSettings = MyElectionAppUserControl._CurrentQuestionGridSettings
            If VotingGrid.VotingGridElectionAppUserControl.CurrentGridType = VotingGridTypeEnum.AnswersGrid Then
                VotingGrid.VotingGridElectionAppUserControl.ApplyAnswerGridSettings()
            End If
        End If
    End Sub

    Private Property GroupingField As String
        Get
            Return _GroupingField
        End Get
        Set(value As String)
            _GroupingField = value
        End Set
    End Property

    ''' <summary>
    ''' Starts a speaker queue for the question at questionIndex. It closes the voting grid window
    ''' and applies the question's online group limits. It then sets up MyElectionAppUserControl as
    ''' a single-choice answers grid, makes it the active control and opens polling. Finally it
    ''' passes the control to the main layout.
    ''' </summary>
    Private Sub StartOnlineSpeakerQueue(questionIndex As Integer)
        Try
            VotingGrid?.Close()
            Dim onlineParticipants As List(Of GridParticipant) = ElectionParticipantListViewModel.GetParticipantList()
            Dim question = MyElectionMainAppUserControl.QuestionViewModel.QuestionList(questionIndex)
            Dim blockedGroups = ElectionParticipantListViewModel.GetBlockedList(question.OnlineBlockedGroups, question.OnlineCategoryField)
            Dim allowedGroups As List(Of String) = ElectionParticipantListViewModel.GetAllowedGroups(question.OnlineBlockedGroups, question.OnlineCategoryField)

            ElectionAppUserControl.BlockedGroupParticipants = blockedGroups
            MyElectionAppUserControl.AllowedGroups = allowedGroups
            MyElectionAppUserControl.BlockingEnabled = question.BlockingEnabled
            RefreshParticipants(onlineParticipants, True)
            MyElectionAppUserControl.SetPollType(PollingType.Preload)
            MyElectionAppUserControl.SessionName = MyElectionMainAppUserControl.TownVoteSessionName
            MyElectionAppUserControl.CurrentGridType = VotingGridTypeEnum.AnswersGrid
            Dim answers As List(Of ElectionAnswer) = GetAnswersForSpeakerQueue()
            MyElectionAppUserControl.SetAnswers(answers, True)
            ' Multi-vote is switched off: one vote, no repeat selections and no fixed vote count.
            Dim multiVoteSettings As MultiVoteSettings = New MultiVoteSettings With {.IsEnabled = False, .AllowRepeatSelection = False, .MaxVotes = 1, .IsFixedVotesRequired = False}

            MyElectionAppUserControl.SetPollQuestionText(question.Title)
            MyElectionAppUserControl.CurrentMultiVoteSettings = multiVoteSettings
            SetElectionControlForSpeakerQueue()

            ' The active control must be set before the operator panel update and
            ' StartSpeakerQueueFor_OnlineQuestion, because that call receives
            ' MyActiveElectionAppUserControl.
            MyActiveElectionAppUserControl = MyElectionAppUserControl
            UpdateOperatorPanelViewBeforePollingStart(False)
            MyElectionAppUserControl.OnOpenPolling(-1)  'start speaker queue

            MyElectionMainAppUserControl.StartSpeakerQueueFor_OnlineQuestion(MyActiveElectionAppUserControl, onlineParticipants)
        Catch ex As Exception
            HandleException(ex, NameOf(StartOnlineSpeakerQueue) & "()")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the participant group column names from the poll hub proxy's polling view model. The
    ''' metadata and every link of the proxy chain must be non-null and the name list non-empty.
    ''' Otherwise the result is an empty list, and on an exception it is Nothing.
    ''' </summary>
    Private Function GetOnlineRequiredColumnNames() As List(Of String)
        Try
            _LogerTest.LogInformation("GetOnlineRequiredColumnNames()", "Start")

            Dim requiredColumnNames As List(Of String) = New List(Of String)()

            If OnlineParticipantsManageCloumnsMetaData IsNot Nothing AndAlso
                OperatorPollHubProxy IsNot Nothing AndAlso
                OperatorPollHubProxy.PollingViewModel IsNot Nothing AndAlso
                OperatorPollHubProxy.PollingViewModel.ParticipantGroupColumnNames IsNot Nothing AndAlso
                OperatorPollHubProxy.PollingViewModel.ParticipantGroupColumnNames.Count > 0 Then

                ' The names are copied into a new list, so callers can change the result without
                ' touching the view model's collection.
                For Each col As String In OperatorPollHubProxy.PollingViewModel.ParticipantGroupColumnNames
                    requiredColumnNames.Add(col)
                Next
            End If

            _LogerTest.LogInformation("GetOnlineRequiredColumnNames()", "End")

            Return requiredColumnNames

        Catch ex As Exception
            HandleException(ex, NameOf(GetOnlineRequiredColumnNames) & "()")
            ' An exception gives Nothing rather than an empty list, so callers can tell a failure
            ' apart from having no columns.
            Return Nothing
        End Try
    End Function

End Class
End Namespace
