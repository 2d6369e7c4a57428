Imports System.ComponentModel
Imports ElectionAppControlLibrary

''' <summary>
''' The operator panel's data context. The presenter window hands it the live election control and
''' forwards the control's vote-count, status, rule and response-monitoring events to it; it keeps
''' the panel's polling summary in step.
''' </summary>
Public Class OperatorPanelViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Only the properties with backing fields call this. The auto-properties
    ''' MainScreenActiveGridType, MonitorInterference, IsInterferenceDetected and
    ''' IsVoteChangeAllowed raise no change notice, so a binding to them will not refresh when they
    ''' are assigned.
    ''' </summary>
    Private Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Private _MyActiveElectionAppUserControl As ElectionAppUserControl
    ''' <summary>
    ''' The panel opens on the polling summary menu with the active participants table selected.
    ''' </summary>
    Private _ActiveMenu As EZVOTEConnect.DorravoCloudVoteEnums.OperatorPanelMenuItems = EZVOTEConnect.DorravoCloudVoteEnums.OperatorPanelMenuItems.PollingSummary
    Private _ActiveParticipantTable As EZVOTEConnect.DorravoCloudVoteEnums.ParticipantTables = EZVOTEConnect.DorravoCloudVoteEnums.ParticipantTables.ActiveParticipants
    Private _ShowGridOnFullScreen As Boolean
    Private _OnlineSession As Boolean

    ''' <summary>
    ''' The Set methods below write into this object's properties rather than replacing it.
    ''' </summary>
    Public Property PollingSummaryViewModel As New PollingSummaryViewModel

    Public Property MyActiveElectionAppUserControl As ElectionAppUserControl
        Get
            Return _MyActiveElectionAppUserControl
        End Get
        Set(value As ElectionAppUserControl)
            _MyActiveElectionAppUserControl = value
            OnPropertyChanged(NameOf(MyActiveElectionAppUserControl))
        End Set
    End Property

    Public Property MainScreenActiveGridType As ElectionAppEnums.VotingGridTypeEnum
    Public Property MonitorInterference As Boolean
    Public Property IsInterferenceDetected As Boolean
    Public Property IsVoteChangeAllowed As Boolean

    Public Property OnlineSession As Boolean
        Get
            Return _OnlineSession
        End Get
        Set(value As Boolean)
            _OnlineSession = value
            OnPropertyChanged(NameOf(OnlineSession))
        End Set
    End Property

    Public Property ActiveMenu As EZVOTEConnect.DorravoCloudVoteEnums.OperatorPanelMenuItems
        Get
            Return _ActiveMenu
        End Get
        Set(value As EZVOTEConnect.DorravoCloudVoteEnums.OperatorPanelMenuItems)
            _ActiveMenu = value
            OnPropertyChanged(NameOf(ActiveMenu))
        End Set
    End Property

    Public Property ActiveParticipantTable As EZVOTEConnect.DorravoCloudVoteEnums.ParticipantTables
        Get
            Return _ActiveParticipantTable
        End Get
        Set(value As EZVOTEConnect.DorravoCloudVoteEnums.ParticipantTables)
            _ActiveParticipantTable = value
            OnPropertyChanged(NameOf(ActiveParticipantTable))
        End Set
    End Property

    Public Property ShowGridOnFullScreen As Boolean
        Get
            Return _ShowGridOnFullScreen
        End Get
        Set(value As Boolean)
            _ShowGridOnFullScreen = value
            OnPropertyChanged(NameOf(ShowGridOnFullScreen))
        End Set
    End Property

    Public Sub SetElectionAppUserControl(control As ElectionAppUserControl)
        MyActiveElectionAppUserControl = control
    End Sub

    ''' <summary>
    ''' Only the total arrives as a number and is turned into text here. The yes, no and abstain
    ''' counts are stored as given. For example, 12D becomes "12".
    ''' </summary>
    Public Sub SetVotesCount(totalCount As Decimal, yesCount As String, noCount As String, abstainCount As String)
        PollingSummaryViewModel.TotalVotesReceived = totalCount.ToString()
        PollingSummaryViewModel.YesVoteCount = yesCount
        PollingSummaryViewModel.NoVoteCount = noCount
        PollingSummaryViewModel.AbstainVoteCount = abstainCount
    End Sub

    ''' <summary>
    ''' 0D.ToString() gives "0", so all four counts read "0" after a reset.
    ''' </summary>
    Public Sub ResetVotesCount()
        SetVotesCount(0D, "0", "0", "0")
    End Sub

    Public Sub SetPollingStatus(status As ElectionAppEnums.VotingStatus)
        PollingSummaryViewModel.PollingStatus = status
    End Sub

    Public Sub SetStatusTextPollingSummary(statusText As String)
        PollingSummaryViewModel.StatusText = statusText
    End Sub

    Public Sub SetVotingRule(votingRule As String)
        PollingSummaryViewModel.VotingRule = votingRule
    End Sub

    ''' <summary>
    ''' This only forwards to SetVotingRule, so both methods set the same VotingRule value.
    ''' </summary>
    Public Sub SetVotingRuleForPollingSummary(votingRule As String)
        SetVotingRule(votingRule)
    End Sub

    Public Sub SetResultType(resultType As String)
        PollingSummaryViewModel.ResultDisplay = resultType
    End Sub

    Public Sub SetVotingGridType(gridType As ElectionAppEnums.VotingGridTypeEnum)
        PollingSummaryViewModel.CurrentGridType = gridType
    End Sub

    ''' <summary>
    ''' A missing list counts as zero participants. The whole list is counted as online in an online
    ''' session and as offline otherwise. For example, 10 participants give "10" online and "0"
    ''' offline when OnlineSession is True, and the reverse when it is False.
    ''' </summary>
    Public Sub SetRegisteredVotersCount(participants As IEnumerable(Of PollModels.GridParticipant))
        Dim total As Integer = If(participants Is Nothing, 0, participants.Count())
        Dim online As Integer = If(OnlineSession, total, 0)
        PollingSummaryViewModel.OnlineRegisteredVoters = online.ToString()
        PollingSummaryViewModel.OfflineRegisteredVoters = (total - online).ToString()
    End Sub

    Public Sub SetAnswerGridOptions(answers As ObjectModel.ObservableCollection(Of ElectionAnswer))
        PollingSummaryViewModel.AnswersList = answers
    End Sub

    Public Sub SetAnswerOptionsSettings(settings As AnswerOptionSettings)
        ' With no settings object the third answer option is turned off.
        PollingSummaryViewModel.ThirdAnswerOptionEnabled = settings IsNot Nothing AndAlso settings.Enable3rdAnswer
    End Sub

    ''' <summary>
    ''' The election control's response-monitoring event: conflicting voters, conflicting votes and
    ''' the threshold, as text.
    ''' </summary>
    Public Sub ResponseBoxDataMonitoring(voters As String, votes As String, threshold As String)
        ' Val reads the leading number of the text, and text with no leading number gives 0, so "3
        ' voters" gives 3. CInt then rounds to the nearest even integer on a tie, so "2.5" gives 2
        ' and "3.5" gives 4. The threshold is stored as text without being parsed.
        PollingSummaryViewModel.ConflictingVoters = CInt(Val(voters))
        PollingSummaryViewModel.ConflictingVotes = CInt(Val(votes))
        PollingSummaryViewModel.ThresholdValue = threshold
    End Sub

    Public Sub MonitorParticipantStatus(voters As String, votes As String, threshold As String)
        ResponseBoxDataMonitoring(voters, votes, threshold)
        ' This must run after ResponseBoxDataMonitoring so that the updated counts are tested. The
        ' flag is set only when MonitorInterference is on and at least one conflicting voter or
        ' vote was reported. Otherwise it is cleared.
        IsInterferenceDetected = MonitorInterference AndAlso (PollingSummaryViewModel.ConflictingVoters > 0 OrElse PollingSummaryViewModel.ConflictingVotes > 0)
    End Sub

    ''' <summary>
    ''' This updates the counts the same way as MonitorParticipantStatus but leaves
    ''' IsInterferenceDetected unchanged.
    ''' </summary>
    Public Sub UpdateCountOverlayOnPoll(voters As String, votes As String, threshold As String)
        ResponseBoxDataMonitoring(voters, votes, threshold)
    End Sub

    ''' <summary>
    ''' At the start of a poll the counts are cleared, the status becomes InProgress and the panel
    ''' switches back to the polling summary.
    ''' </summary>
    Public Sub UpdateOperatorPanelViewOnPollingStart()
        ResetVotesCount()
        SetPollingStatus(ElectionAppEnums.VotingStatus.InProgress)
        ActiveMenu = EZVOTEConnect.DorravoCloudVoteEnums.OperatorPanelMenuItems.PollingSummary
    End Sub

    Public Sub DisplayDelayedResults()
        ' Before a control has been handed over, this does nothing. After that it copies the
        ' control's current total and its yes, no and abstain counts into the summary.
        If MyActiveElectionAppUserControl IsNot Nothing Then
            SetVotesCount(MyActiveElectionAppUserControl.TotalVoteCount, MyActiveElectionAppUserControl.YesResultsCount, MyActiveElectionAppUserControl.NoResultsCount, MyActiveElectionAppUserControl.AbstainResultsCount)
        End If
    End Sub

    Public Sub MenuButtonCommand_Handler(menuItem As EZVOTEConnect.DorravoCloudVoteEnums.OperatorPanelMenuItems)
        ActiveMenu = menuItem
    End Sub

    ''' <summary>
    ''' The menu only changes when the online participants view is showing, and any other menu is
    ''' left as it is.
    ''' </summary>
    Public Sub ChangeMenuItemFromOnlineParticipants()
        If ActiveMenu = EZVOTEConnect.DorravoCloudVoteEnums.OperatorPanelMenuItems.OnlineParticipants Then
            ActiveMenu = EZVOTEConnect.DorravoCloudVoteEnums.OperatorPanelMenuItems.PollingSummary
        End If
    End Sub

End Class
