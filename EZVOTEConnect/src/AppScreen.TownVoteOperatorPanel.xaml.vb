' Keeps the operator panel, the main election control and the projector voting grid in step, and
' forwards grid, counter and participant changes to the online poll hub. Input arrives as events
' such as mouse wheel, key presses, approvals and blocks, wired up by
' InitializeOperatorPanelHandler. Most handlers copy state from whichever control is active (the
' voting grid's control when projector view is on, otherwise MyElectionAppUserControl) into the
' operator panel or the hub proxy. The blocked-participant list is shared state: a static list on
' ElectionAppUserControl that is replaced when the hub fetches it and edited locally before being
' pushed back. Template tags, online authentication, offline support and sort settings are handled
' here too, and several entry points report exceptions through HandleException instead of letting
' them propagate.
Imports PollHubProxyForWPF
Imports System.Timers
Imports System.Linq
Imports ScreenLibrary
Imports PollModels.Response
Imports System.Collections.Concurrent
Imports System.Management
Imports ElectionAppControlLibrary.ElectionAppEnums
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports PollDataStore
Imports SubscriptionModels
Imports System.Net.Http
Imports LoggingLibrary
Imports System.Windows.Threading
Imports PollModels
Imports ClassConverter
Imports Newtonsoft.Json
Imports QRCoder
Imports CloudVoteAPIViewModels
Imports MelreTor
Imports System.Xml.XPath
Imports CloudVoteAPIClientLibrary
Imports System.Windows.Media.Animation
Imports SlideShowPollingControl
Imports Microsoft.Win32

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window

#Region "EZVotePropertiesAndPutAtDocTop"



#Region "private_member_variable"

    ''' <summary>
    ''' Template settings whose chart label type SetTownvoteTemplateSettings applies to every
    ''' election control; while this is Nothing that method does nothing.
    ''' </summary>
    Private _TownvoteTemplateSettings As MelreTor.ViewModels.Template.TemplateSettingGetViewModel
#End Region


#End Region


    ''' <summary>
    ''' Sends a wheel event to the control now on screen and then also to the operator panel's
    ''' control, so both views react to the same scroll. InitializeOperatorPanelHandler also
    ''' registers this for the panel's own MyPreviewMouseWheelEvent, so wheel input on the panel
    ''' reaches the main view as well.
    ''' </summary>
    Public Sub ElectionAppUserControl_PreviewMouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs)
        Try
            ' Projector view routes input to the voting grid's control; otherwise the main control
            ' gets it. Only one of the two receives each event.
            If Me.IsProjectorViewEnabled Then
                If Not Me.VotingGrid.VotingGridElectionAppUserControl Is Nothing Then
                    Me.VotingGrid.VotingGridElectionAppUserControl.ElectionAppUserControl_PreviewMouseWheel(sender, e)
                End If

            Else
                If Not Me.MyElectionAppUserControl Is Nothing Then
                    Me.MyElectionAppUserControl.ElectionAppUserControl_PreviewMouseWheel(sender, e)
                End If
            End If


            If Not OperatorPanel Is Nothing Then
                If Not OperatorPanel.ElectionAppUserControl Is Nothing Then
                    OperatorPanel.ElectionAppUserControl.ElectionAppUserControl_PreviewMouseWheel(sender, e)
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "ElectionAppUserControl_PreviewMouseWheel")
        End Try
    End Sub

    Public Sub ResultsSelectedIndexUpdatedHandler(index As Integer)
        Try
            ' Written to the shared static TownVoteAppSettings, so any code reading
            ' TwResultsDisplaySelectedIndex afterwards sees the newly chosen results view.
            ElectionAppControlLibrary.TownVoteAppSettings.TwResultsDisplaySelectedIndex = index
        Catch ex As Exception
            HandleException(ex, "ResultsSelectedIndexUpdatedHandler")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors title, status text, rule and colours from the active control onto the operator
    ''' panel's control, then pushes the rule and status text into the polling summary and syncs the
    ''' selected question's rule. It copies whatever the active control holds at the moment of the
    ''' call, so it must run after that control has been updated.
    ''' </summary>
    Public Sub SetOPeratorPanelAdhocProperties()
        Try
            Dim currentElectionAppUserControl As ElectionAppControlLibrary.ElectionAppUserControl
            ' Same choice as the mouse-wheel routing: the projector grid's control when projector
            ' view is enabled, the main control otherwise.
            If Me.IsProjectorViewEnabled Then
                currentElectionAppUserControl = Me.VotingGrid.VotingGridElectionAppUserControl
            Else
                currentElectionAppUserControl = Me.MyElectionAppUserControl
            End If

            Me.OperatorPanel.ElectionAppUserControl.VoteTitle = currentElectionAppUserControl.VoteTitle
            Me.OperatorPanel.ElectionAppUserControl.PollingStatusText = currentElectionAppUserControl.PollingStatusText
            Me.OperatorPanel.ElectionAppUserControl.VotingRule = currentElectionAppUserControl.VotingRule
            Me.OperatorPanel.ElectionAppUserControl.PollingStatusTextColor = currentElectionAppUserControl.PollingStatusTextColor
            Me.OperatorPanel.ElectionAppUserControl.PollingStatusLineIndicator = currentElectionAppUserControl.PollingStatusLineIndicator
            Me.OperatorPanel.ElectionAppUserControl.PollingStatusBarColor = currentElectionAppUserControl.PollingStatusBarColor
            ' The branch is repeated here because the polling summary and the question sync need
            ' the same active control as the copied properties above.
            If Me.IsProjectorViewEnabled Then
                Me.OperatorPanelViewModel.SetVotingRuleForPollingSummary(Me.VotingGrid.VotingGridElectionAppUserControl.VotingRule)
                Me.OperatorPanelViewModel.SetStatusTextPollingSummary(Me.VotingGrid.VotingGridElectionAppUserControl.StatusText)
                Me.OperatorPanel.ElectionAppUserControl.StatusText = Me.VotingGrid.VotingGridElectionAppUserControl.StatusText
                SyncVotingQuestionRuleFromControl(Me.VotingGrid.VotingGridElectionAppUserControl)

            Else
                Me.OperatorPanelViewModel.SetVotingRuleForPollingSummary(Me.MyElectionAppUserControl.VotingRule)
                Me.OperatorPanelViewModel.SetStatusTextPollingSummary(Me.MyElectionAppUserControl.StatusText)
                Me.OperatorPanel.ElectionAppUserControl.StatusText = Me.MyElectionAppUserControl.StatusText
                SyncVotingQuestionRuleFromControl(Me.MyElectionAppUserControl)

            End If
        Catch ex As Exception
            HandleException(ex, "SetOPeratorPanelAdhocProperties")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the given control's current-topic voting rule onto the question selected in the main
    ''' control. It returns without change when there is no selected question, no control or no
    ''' rule, and when the control, the question or the static QuestionViewModel.currentQuestion is
    ''' in review.
    ''' </summary>
    Private Sub SyncVotingQuestionRuleFromControl(electionAppUserControl As ElectionAppControlLibrary.ElectionAppUserControl)
        Dim currentQuestion As ElectionAppControlLibrary.ElectionQuestion = MyElectionMainAppUserControl?.QuestionViewModel?.VotingQuestion

        If currentQuestion Is Nothing Then
            Return
        End If

        If electionAppUserControl Is Nothing OrElse electionAppUserControl.CurrentTopicVotingRule Is Nothing Then
            ' No source data to update the question from.
            Return
        End If

        ' If not currently reviewing, ensure the question is in sync with the current user control voting rule
        If Not electionAppUserControl.IsReviewing AndAlso Not currentQuestion.IsReviewing Then
            ' Do not reset question settings if there is currently a reviewer active
            If ElectionAppControlLibrary.QuestionViewModel.currentQuestion Is Nothing OrElse ElectionAppControlLibrary.QuestionViewModel.currentQuestion.IsReviewing = False Then
                ' Cloned so that later edits to the question's rule do not change the control's
                ' rule object, and the reverse.
                currentQuestion.VotingRule = electionAppUserControl.CurrentTopicVotingRule.Clone()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies a new no-grid layout to the main control, then to both the bound voting question and
    ''' the view model's current question; either may be Nothing and is then skipped. Saving the
    ''' whole question list afterwards keeps the layout for a restored session.
    ''' </summary>
    Private Sub NoGridLayoutUpdated(NoGridLayout As List(Of String))
        Me.MyElectionMainAppUserControl.NoGridLayoutUpdatedHandler(NoGridLayout)
        If Not Me.MyElectionMainAppUserControl.QuestionViewModel.VotingQuestion Is Nothing Then
            Me.MyElectionMainAppUserControl.QuestionViewModel.VotingQuestion.NoGridLayout = NoGridLayout
        End If
        If Not Me.MyElectionMainAppUserControl.QuestionViewModel._currentElectionQuestion Is Nothing Then
            Me.MyElectionMainAppUserControl.QuestionViewModel._currentElectionQuestion.NoGridLayout = NoGridLayout
        End If
        Me._ElectionAppStateManager.SaveQuestionsState(Me.MyElectionMainAppUserControl.QuestionViewModel.QuestionList.ToList)
    End Sub
    ''' <summary>
    ''' The projector grid gets the settings first; the main control then receives both the grid
    ''' type and the settings.
    ''' </summary>
    Private Sub VotingGridSettingUpdated(gridType As Object, settings As Object)
        Me.VotingGrid.VotingGridElectionAppUserControl.SetGridSettings(settings)
        Me.MyElectionMainAppUserControl.GridSettingsUpdated(gridType, settings)
    End Sub
#Region "Online Features"

#Region "Commands_Properties"
    ''' <summary>
    ''' Runs only once the user has confirmed the internet connection. The popup is queued with
    ''' BeginInvoke so authentication is not held up waiting for it; the latest stored access key
    ''' and password are used. Online features are enabled only when the credential reports success,
    ''' and failures go both to HandleException and to the main window's authentication handling.
    ''' </summary>
    Private Sub ConfirmOnlineFeaturesTownvote()
        Try
            If IsInternetConnectionVerifiedByUser() = True Then

                Me.Dispatcher.BeginInvoke(Sub()
                                              ShowLongOperationPopup("")


                                          End Sub)

                Dim accessKeyString As String = CommonComponents.MyLockboxManager.GetMostRecentAccessKey()
                Dim passwordString As String = CommonComponents.MyLockboxManager.GetMostRecentPassword()

                Authenticate(accessKeyString, passwordString)
                If CommonComponents.MyCloudCredential.IsAuthenticated Then
                    Me.MyElectionMainAppUserControl.EnableOnlineFeatures()
                End If
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(ConfirmOnlineFeaturesTownvote))
            Me._RefMainWindow.HandleAuthenticationException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Ends an online poll: records the IgnoreNonVoter choice for reuse, clears blocked group
    ''' participants by passing an empty list, and tells the hub the slide show is Stopped.
    ''' DesktopResponses stays Nothing unless the caller supplies local results. The online speaker
    ''' queue on the operator panel is switched off last.
    ''' </summary>
    Private Sub ClosePollOnlineTownvote(IgnoreNonVoter As Boolean, Optional DesktopResponses As Dictionary(Of Integer, Double) = Nothing)
        Try
            Me.MyElectionMainAppUserControl.LastUsedIgnoreNonVoter = IgnoreNonVoter
            Me.UpdateBlockedGroupParticipants(New List(Of String)())
            Me.OperatorPollHubProxy.SetSlideShowState(PollModels.Session.SlideShowStateEnumeration.Stopped, False, DesktopResponses, CommonComponents.MyCloudCredential.JoinAccessKey)
            Me.OperatorPanel.IsOnlineSpeakerQueue = False
        Catch ex As Exception
            HandleException(ex, "ClosePollOnlineTownvote")
        End Try
    End Sub
    ''' <summary>
    ''' Update the list of blocked paticipants on the OperatorPollHubProxy.BlockedParticipantsFetched event
    ''' </summary>
    ''' <param name="blockedParticipants"></param>
    Private Sub UpdateBlockedParticipants(blockedParticipants As List(Of String)) Handles OperatorPollHubProxy.BlockedParticipantsFetched
        ' A Nothing list from the hub is replaced by this empty list, so the static list and the
        ' operator panel always receive a non-null list.
        Dim tempList As New List(Of String)
        If Not blockedParticipants Is Nothing Then
            ElectionAppControlLibrary.ElectionAppUserControl.BlockedParticipants = blockedParticipants
            Me.OperatorPanel.UpdateBlockedParticipants(blockedParticipants)
        Else
            ElectionAppControlLibrary.ElectionAppUserControl.BlockedParticipants = tempList
            Me.OperatorPanel.UpdateBlockedParticipants(tempList)
        End If
    End Sub
#End Region 'Commands_Properties
    ''' <summary>
    ''' The projector grid takes the session and topic rules from the main control only while it is
    ''' polling. Online sessions additionally send the town-vote settings to participants, whether
    ''' or not the grid is polling.
    ''' </summary>
    Private Sub UpdateVotingRuleOnProjector()
        Try
            If Me.VotingGrid.VotingGridElectionAppUserControl.IsPolling Then
                Me.VotingGrid.VotingGridElectionAppUserControl.SetVotingRules(MyElectionAppUserControl._SessionVotingRule, MyElectionAppUserControl.CurrentTopicVotingRule)
            End If
            If MyElectionMainAppUserControl.OnlineSession Then
                TransferTownVoteSettingsToParticipant()
            End If
        Catch ex As Exception
            HandleException(ex, "UpdateVotingRuleOnProjector")
        End Try
    End Sub
#Region "Settings"
    ''' <summary>
    ''' Applies the template's chart label type to each control returned by
    ''' GetAllElectionAppUserControls.
    ''' </summary>
    Public Sub SetTownvoteTemplateSettings()
        Try
            If _TownvoteTemplateSettings Is Nothing Then
                Return
            End If
            Dim ElectionAppUserControlList As List(Of ElectionAppControlLibrary.ElectionAppUserControl) = Me.GetAllElectionAppUserControls
            For Each MyItem In ElectionAppUserControlList
                MyItem.ChartLabelType = _TownvoteTemplateSettings.ChartLabelType
            Next
        Catch ex As Exception
            HandleException(ex, "SetTownvoteTemplateSettings")
        End Try
    End Sub
#End Region 'Settings
#Region "Speaker Queue"
    ''' <summary>
    ''' Each handler in this region forwards a grid change to the poll hub only when
    ''' IsWebProjectorAllowed; otherwise the change stays local and nothing is sent.
    ''' </summary>
    Public Sub UpdateGridSettings_Handler(_gridSettingsVM As ElectionAppControlLibrary.VotingGridSideBarSettings)
        If Me.IsWebProjectorAllowed Then
            ' The sidebar settings object is converted with ConvertGridSettings before it is sent
            ' to the hub.
            Me.OperatorPollHubProxy.UpdateGridSettings(ConvertGridSettings(_gridSettingsVM))
        End If
    End Sub
    Public Sub UpdateGridResultsDisplay_Handler(resultsDisplay As Integer)
        If Me.IsWebProjectorAllowed Then
            Me.OperatorPollHubProxy.UpdateGridResultsDisplay(resultsDisplay)
        End If
    End Sub
    Public Sub UpdateGridSize_Handler(rowCount As Integer, colCount As Integer)
        If Me.IsWebProjectorAllowed Then
            Me.OperatorPollHubProxy.UpdateGridSize(rowCount, colCount)
        End If
    End Sub

    ''' <summary>
    ''' Page number and total pages are sent together, so the web projector receives both values in
    ''' the same update.
    ''' </summary>
    Public Sub UpdateGridPage_Handler(pageNumber As Integer, totalPages As Integer)
        If Me.IsWebProjectorAllowed Then
            Me.OperatorPollHubProxy.UpdateGridPage(pageNumber, totalPages)
        End If

    End Sub


    ''' <summary>
    ''' The total arrives as Decimal while the yes, no and abstain counts are already strings; all
    ''' are passed through unchanged.
    ''' </summary>
    Public Sub VotesCountUpdated_Handler(votesCount As Decimal, yesVoteCount As String, noVoteCount As String, abstainVoteCount As String)
        If Me.IsWebProjectorAllowed Then
            Me.OperatorPollHubProxy.UpdateGridCounters(votesCount, yesVoteCount, noVoteCount, abstainVoteCount)
        End If
    End Sub

    ''' <summary>
    ''' The binding list is handed to the hub as is; this method does not copy or filter it.
    ''' </summary>
    Public Sub UpdateGridParticipants_Handler(gridParticipants As BindingList(Of GridParticipant))
        If Me.IsWebProjectorAllowed Then
            Me.OperatorPollHubProxy.UpdateGridParticipants(gridParticipants)
        End If
    End Sub
#End Region 'Speaker Queue
    ''' <summary>
    ''' A poll can start only when the API returns at least one identifying column; a Nothing or
    ''' empty list yields False.
    ''' </summary>
    Private Function CanStartPoll() As Boolean
        Dim MyResult = True
        Dim MyList As List(Of String) = CommonComponents.CloudVoteApiClientObj.GetIdentifyingColumns
        If (MyList Is Nothing) OrElse (MyList.Count = 0) Then
            MyResult = False
        End If
        Return MyResult
    End Function
    ''' <summary>
    ''' Links a template to the "Voting &amp; Elections" tag. It uses that tag's id when the
    ''' system-generated tags include it; otherwise CreateTempleteTag looks the tag up or creates
    ''' it. That call goes through Dispatcher.Invoke, which waits, so tagId is set before the
    ''' template tag is built.
    ''' </summary>
    Public Sub AddTemplateTag(templateId As Integer)
        Try
            Dim tagId As Object = Nothing
            Dim tagViewList = New List(Of MelreTor.ViewModels.Tag.TagGetViewModel)

            tagViewList = CommonComponents.CloudVoteApiClientObj.GetSystemGeneratedTags
            ' A Nothing tag list is treated the same as a list without the tag.
            If (tagViewList Is Nothing) OrElse tagViewList.Any(Function(x) x.Name = "Voting & Elections") = False Then
                Me.Dispatcher.Invoke(Sub()
                                         tagId = CreateTempleteTag(templateId)
                                     End Sub)
            Else
                tagId = tagViewList.Where(Function(x) x.Name = "Voting & Elections").FirstOrDefault.TagId
            End If
            Dim templateTag As CloudVoteAPIViewModels.ViewModels.Template.AddTemplateTagViewModel = New CloudVoteAPIViewModels.ViewModels.Template.AddTemplateTagViewModel()
            templateTag.TagId = tagId
            templateTag.TemplateId = templateId
            CommonComponents.CloudVoteApiClientObj.AddTemplateTag(templateTag)


        Catch ex As Exception
            HandleException(ex, "AddTemplateTag")
        End Try

    End Sub
    ''' <summary>
    ''' Looks the tag up by name for this template and subscription. A response whose "status" is
    ''' "Failure" leads to creating the tag under the current subscription, and the new id is read
    ''' from "data" as an integer. Otherwise "data" is parsed as a tag view model and its TagId is
    ''' returned.
    ''' </summary>
    Public Function CreateTempleteTag(templateId As Integer) As Integer
        Dim MyResultDictionary = New Dictionary(Of String, Object)()
        MyResultDictionary = CommonComponents.CloudVoteApiClientObj.GetTagByName("Voting & Elections", templateId, CommonComponents.MyCloudCredential.SubscriptionId)
        Dim MyTagResult As Integer = 0
        If MyResultDictionary("status") = "Failure" Then
            Dim newTag As CloudVoteAPIViewModels.ViewModels.Template.TagAddViewModel = New CloudVoteAPIViewModels.ViewModels.Template.TagAddViewModel()
            newTag.SubscriptionId = CommonComponents.MyCloudCredential.SubscriptionId
            newTag.Name = "Voting & Elections"
            MyResultDictionary = CommonComponents.CloudVoteApiClientObj.AddTag(newTag)
            MyTagResult = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Integer)(MyResultDictionary("data"))
        Else
            MyTagResult = Newtonsoft.Json.JsonConvert.DeserializeObject(Of MelreTor.ViewModels.Tag.TagGetViewModel)(MyResultDictionary("data").ToString()).TagId
        End If
        Return MyTagResult
    End Function
#Region "OperatorPanel"
    ''' <summary>
    ''' Each handler is removed before it is added, so calling this more than once still leaves one
    ''' subscription per event and no handler runs twice. Both the panel's own events and those of
    ''' its inner ElectionAppUserControl are covered.
    ''' </summary>
    Public Sub InitializeOperatorPanelHandler()
        RemoveHandler OperatorPanel.ParticipantApproved, AddressOf ApproveLateParticipant
        AddHandler OperatorPanel.ParticipantApproved, AddressOf ApproveLateParticipant
        RemoveHandler OperatorPanel.CloseOperatorPanelConfirmed, AddressOf CloseOperatorPanelConfirmed_Handler
        AddHandler OperatorPanel.CloseOperatorPanelConfirmed, AddressOf CloseOperatorPanelConfirmed_Handler
        RemoveHandler OperatorPanel.ParticipantRejected, AddressOf RejectLateParticipants
        AddHandler OperatorPanel.ParticipantRejected, AddressOf RejectLateParticipants
        RemoveHandler OperatorPanel.BlockParticipant, AddressOf BlockParticipantHandler
        AddHandler OperatorPanel.BlockParticipant, AddressOf BlockParticipantHandler
        RemoveHandler OperatorPanel.UnblockParticipant, AddressOf UnblockParticipantHandler
        AddHandler OperatorPanel.UnblockParticipant, AddressOf UnblockParticipantHandler
        RemoveHandler OperatorPanel.ClearParticipant, AddressOf ClearParticipantHandler
        AddHandler OperatorPanel.ClearParticipant, AddressOf ClearParticipantHandler
        RemoveHandler OperatorPanel.KeyPressed, AddressOf HandleVotingGridShortcutKeys
        AddHandler OperatorPanel.KeyPressed, AddressOf HandleVotingGridShortcutKeys
        RemoveHandler OperatorPanel.ForceRemovePollingParticipant, AddressOf RemovePollingParticipant
        AddHandler OperatorPanel.ForceRemovePollingParticipant, AddressOf RemovePollingParticipant
        RemoveHandler OperatorPanel.PreviewKeyDown, AddressOf HandleElectionKeyDownEvents_Handler
        AddHandler OperatorPanel.PreviewKeyDown, AddressOf HandleElectionKeyDownEvents_Handler
        RemoveHandler OperatorPanel.MyPreviewMouseWheelEvent, AddressOf ElectionAppUserControl_PreviewMouseWheel
        AddHandler OperatorPanel.MyPreviewMouseWheelEvent, AddressOf ElectionAppUserControl_PreviewMouseWheel

        RemoveHandler OperatorPanel.ElectionAppUserControl.PreviewKeyDown, AddressOf HandleElectionKeyDownEvents_Handler
        AddHandler OperatorPanel.ElectionAppUserControl.PreviewKeyDown, AddressOf HandleElectionKeyDownEvents_Handler
        RemoveHandler OperatorPanel.ElectionAppUserControl.UpdateTipsCount, AddressOf TipsCountUpdated
        AddHandler OperatorPanel.ElectionAppUserControl.UpdateTipsCount, AddressOf TipsCountUpdated

        RemoveHandler OperatorPanel.ElectionAppUserControl.ResetSetOPSource, AddressOf ReSetOPanelSource
        AddHandler OperatorPanel.ElectionAppUserControl.ResetSetOPSource, AddressOf ReSetOPanelSource
        RemoveHandler OperatorPanel.ElectionAppUserControl.UpdateGridSettingsEvent, AddressOf UpdateGridSettings_Handler
        AddHandler OperatorPanel.ElectionAppUserControl.UpdateGridSettingsEvent, AddressOf UpdateGridSettings_Handler
        RemoveHandler OperatorPanel.ElectionAppUserControl.UpdateGridResultsDisplayEvent, AddressOf UpdateGridResultsDisplay_Handler
        AddHandler OperatorPanel.ElectionAppUserControl.UpdateGridResultsDisplayEvent, AddressOf UpdateGridResultsDisplay_Handler

    End Sub
    ''' <summary>
    ''' The join access key is sent with the id so the hub removes the participant from the current
    ''' session.
    ''' </summary>
    Public Sub RemovePollingParticipant(participantUniqueId As String)
        Me.OperatorPollHubProxy.RemovePollingParticipant(participantUniqueId, CommonComponents.MyCloudCredential.JoinAccessKey)
    End Sub
    ''' <summary>
    ''' Handles three cases. A participant removed from the session is re-approved through the hub.
    ''' A locally approved one is added to the global list with no hub call. Any other is approved
    ''' through the hub, and then the participant group is fetched again. A Nothing argument is
    ''' ignored.
    ''' </summary>
    Public Sub ApproveLateParticipant(vpvm As PollHubProxyForWPF.ValidateParticipantViewModel)
        Try
            If vpvm Is Nothing Then
                Return
            End If
            If vpvm.IsParticipantRemovedFromSession Then
                Me.OperatorPollHubProxy.ApproveParticipant(vpvm)
            ElseIf vpvm.IsLocallyApproved Then
                AddParticipantToGlobalList(vpvm)

            Else
                Me.OperatorPollHubProxy.ApproveParticipant(vpvm)
                Me.GetParticipantGroup(Me.ElectionParticipantListViewModel.ParticipantGroupId)
            End If
        Catch ex As Exception
            HandleException(ex, "ApproveLateParticipant")
        End Try
    End Sub

    ''' <summary>
    ''' Turns off showing the operator panel on poll, then re-applies the sidebar settings so this
    ''' change goes through the same path as other sidebar edits.
    ''' </summary>
    Public Sub CloseOperatorPanelConfirmed_Handler()
        Try
            Me.MyElectionMainAppUserControl.ShowOperatorPanelOnPoll = False
            Me.MainSideBarSettingsChangedHandler(Me.MyElectionMainAppUserControl.GetMainSidebarSettings())
        Catch ex As Exception
            HandleException(ex, "CloseOperatorPanelConfirmed_Handler")
        End Try
    End Sub

    ''' <summary>
    ''' The id is added only when absent, so repeated blocks leave one entry. The active control's
    ''' blocked list is then sent to the hub, even when the id was already blocked.
    ''' </summary>
    Public Sub BlockParticipantHandler(ByVal participantUniqueId As String)
        If Not ElectionAppControlLibrary.ElectionAppUserControl.BlockedParticipants.Contains(participantUniqueId) Then
            ElectionAppControlLibrary.ElectionAppUserControl.BlockedParticipants.Add(participantUniqueId)
        End If
        Me.OperatorPollHubProxy.UpdateBlockedParticipants(Me.MyActiveElectionAppUserControl.GetBlockedParticipants(), CommonComponents.MyCloudCredential.JoinAccessKey)
    End Sub
    ''' <summary>
    ''' Mirrors blocking: the id is removed only when present, and the current list is still pushed
    ''' to the hub.
    ''' </summary>
    Public Sub UnblockParticipantHandler(ByVal participantUniqueId As String)

        If ElectionAppControlLibrary.ElectionAppUserControl.BlockedParticipants.Contains(participantUniqueId) Then
            ElectionAppControlLibrary.ElectionAppUserControl.BlockedParticipants.Remove(participantUniqueId)
        End If
        Me.OperatorPollHubProxy.UpdateBlockedParticipants(Me.MyActiveElectionAppUserControl.GetBlockedParticipants(), CommonComponents.MyCloudCredential.JoinAccessKey)
    End Sub
    ''' <summary>
    ''' For an active participant the speaker-queue vote is cleared through the hub; for an inactive
    ''' one it is removed only from the local speaker queue model.
    ''' </summary>
    Public Sub ClearParticipantHandler(participantUniqueId As String, IsActive As Boolean)
        If IsActive Then
            Me.OperatorPollHubProxy.RemoveParticipantVoteForSpeakerQueue(participantUniqueId)
        Else
            Me.MyElectionMainAppUserControl.SpeakerQueueViewModel.RemoveOnlineParticipantResponse(participantUniqueId)
        End If

    End Sub
    Public Sub RemoveAllSpeakerQueueResponses(UniqueIdList As List(Of String))
        Me.OperatorPanel.RemoveAllSpeakerQueueParticipants(UniqueIdList)

    End Sub
    ''' <summary>
    ''' Setting Topmost to True and then False brings the window to the front once without pinning
    ''' it. The stay-on-top state from the sidebar settings is applied at the end.
    ''' </summary>
    Public Sub ShowOperator()
        Me.OperatorPanel.Visibility = Visibility.Visible
        Me.OperatorPanel.Activate()
        Me.OperatorPanel.Focus()
        Me.OperatorPanel.Topmost = True
        Me.OperatorPanel.Topmost = False
        Dim lastGridSettings As ElectionAppControlLibrary.QuestionGridSettings = Me.MyElectionMainAppUserControl?.GetLastGridSettings(ElectionAppControlLibrary.ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid)
        ' A participants grid takes the last saved participants-grid size; for example, 3 rows and
        ' 4 columns show 12 participants. Other grid types copy the main control's dimensions and
        ' the close-confirmation flag.
        If (Me.MyElectionAppUserControl.CurrentGridType = ElectionAppControlLibrary.ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid) Then
            Me.OperatorPanel.ElectionAppUserControl.RowCount = lastGridSettings.Rows
            Me.OperatorPanel.ElectionAppUserControl.ColumnCount = lastGridSettings.Cols
            Me.OperatorPanel.ElectionAppUserControl.NumberOfParticipantsToDisplay = lastGridSettings.Rows * lastGridSettings.Cols
        Else
            Me.OperatorPanel.ElectionAppUserControl.RowCount = Me.MyElectionAppUserControl.RowCount
            Me.OperatorPanel.ElectionAppUserControl.ColumnCount = Me.MyElectionAppUserControl.ColumnCount
            Me.OperatorPanel.ElectionAppUserControl.NumberOfParticipantsToDisplay = Me.MyElectionAppUserControl.NumberOfParticipantsToDisplay
            Me.OperatorPanel.ShowCloseConfirmation = Me.MyElectionMainAppUserControl.ShowOperatorPanelOnPoll
        End If

        Dim state As Boolean = Me.MyElectionMainAppUserControl.GetMainSidebarSettings().StayOnTopForOperatorPanel
        Me.OperatorPanel.SetWindowOnTop(state)
    End Sub
    Public Sub MonitorInterference(IsEnabled As Boolean)
        Me.OperatorPanelViewModel.MonitorInterference = IsEnabled
    End Sub

    ''' <summary>
    ''' The base ids and IPs are stored in the lockbox before reconnecting. The main control then
    ''' receives the values read back from the lockbox, so it uses the same values that were stored.
    ''' </summary>
    Public Sub SetEthernetBases_Handler(ByVal _BaseIds As String, _BaseIps As String)
        CommonComponents.MyLockboxManager.PutString(LockboxKey_SaveEthernetId, _BaseIds)
        CommonComponents.MyLockboxManager.PutString(LockboxKey_SaveEthernetIp, _BaseIps)

        ReconnectBases()
        Me.MyElectionMainAppUserControl.SetEthernetbase(CommonComponents.MyLockboxManager.GetString(LockboxKey_SaveEthernetId), CommonComponents.MyLockboxManager.GetString(LockboxKey_SaveEthernetIp))


    End Sub
    ''' <summary>
    ''' Updates the monitoring figures in the polling summary. The conflict-monitor flag is updated
    ''' every time; conflict counts are written only when MonitorConflict is on, and the threshold
    ''' only when MonitorThreshold is on. Figures for a monitor that is off keep their previous
    ''' values.
    ''' </summary>
    Public Sub ResponseMonitoringHandler(_ConflictingVoters As Integer, _ConflictingVotes As Integer, _Threshold As String)
        Dim MySidebarSettings As ElectionAppControlLibrary.MainSidebarSettings = Me.MyElectionMainAppUserControl.GetMainSidebarSettings
        Me.OperatorPanelViewModel.PollingSummaryViewModel.IsConflictsMonitorEnable = MySidebarSettings.MonitorConflict
        If MySidebarSettings.MonitorConflict Then
            Me.OperatorPanelViewModel.PollingSummaryViewModel.ConflictingVoters = _ConflictingVoters
            Me.OperatorPanelViewModel.PollingSummaryViewModel.ConflictingVotes = _ConflictingVotes
        End If
        If MySidebarSettings.MonitorThreshold Then
            Me.OperatorPanelViewModel.PollingSummaryViewModel.ThresholdValue = _Threshold
        End If
    End Sub
    ''' <summary>
    ''' Counts go back to 0, and the threshold to the text "0", because the threshold is held as a
    ''' string.
    ''' </summary>
    Public Sub ResponseMonitoringResetHandler()
        Me.OperatorPanelViewModel.PollingSummaryViewModel.ConflictingVoters = 0
        Me.OperatorPanelViewModel.PollingSummaryViewModel.ConflictingVotes = 0
        Me.OperatorPanelViewModel.PollingSummaryViewModel.ThresholdValue = "0"
    End Sub

    ''' <summary>
    ''' Saves the whole question list through the state manager, so local topic edits persist.
    ''' </summary>
    Private Sub UpdateTopicsLocally()
        Me._ElectionAppStateManager.SaveQuestionsState(Me.MyElectionMainAppUserControl.QuestionViewModel.QuestionList.ToList)


    End Sub
    ''' <summary>
    ''' The same offline-support flag and column go to the participant list view model and to the
    ''' main, active and voting-grid controls, so all of them agree. Start and end are logged.
    ''' </summary>
    Private Sub SetOfflineSupport(isOfflineSupport As Boolean, offlineSupportColumn As String, numericColumns As List(Of String))
        Me._LogerTest.LogInformation(NameOf(SetOfflineSupport) & "()", $"Start {NameOf(isOfflineSupport)}: {isOfflineSupport}, {NameOf(offlineSupportColumn)}: {offlineSupportColumn}")
        ElectionParticipantListViewModel.SetOfflineSupport(isOfflineSupport, offlineSupportColumn, numericColumns)
        MyElectionAppUserControl.OfflineSupport = isOfflineSupport
        MyElectionAppUserControl.OfflineSupportColumn = offlineSupportColumn
        MyActiveElectionAppUserControl.OfflineSupport = isOfflineSupport
        MyActiveElectionAppUserControl.OfflineSupportColumn = offlineSupportColumn
        VotingGrid.VotingGridElectionAppUserControl.OfflineSupport = isOfflineSupport
        VotingGrid.VotingGridElectionAppUserControl.OfflineSupportColumn = offlineSupportColumn
        Me._LogerTest.LogInformation(NameOf(SetOfflineSupport) & "()", $"End")
    End Sub

    ''' <summary>
    ''' Stores the flag; when enabling, a hybrid or online active control sorts the online grid for
    ''' the current tab, and any other sorts the offline grid. Disabling does not re-sort.
    ''' </summary>
    Private Sub SetSortingEnabled(IsEnabled As Boolean)
        SortingEnabled = IsEnabled
        If SortingEnabled Then
            If (MyActiveElectionAppUserControl.IsHybrid OrElse MyActiveElectionAppUserControl.OnlineSession) Then
                SortOnlineParticipantGrid(IsOnlineTab)
            Else
                SortOfflineParticipantGrid()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores the sort column and direction for both the offline and online grids, plus the
    ''' offline-support flag, from the saved restore-session settings.
    ''' </summary>
    Public Sub SetSortingState()
        Try
            Dim electSessionsControls As ElectionAppControlLibrary.RestoreSessionSettings = Me._ElectionAppStateManager.GetRestoreSessionSettings()
            SortingOfflineColumn = electSessionsControls.SortingOfflineColumn
            SortOfflineDirection = electSessionsControls.SortOfflineDirection
            SortingOnlineColumn = electSessionsControls.SortingOnlineColumn
            SortOnlineDirection = electSessionsControls.SortOnlineDirection
            OfflineSupport = electSessionsControls.OfflineSupport
        Catch ex As Exception
            HandleException(ex, "GetSortingSettings")
        End Try
    End Sub
#End Region 'OperatorPanel

#End Region
End Class
End Namespace
