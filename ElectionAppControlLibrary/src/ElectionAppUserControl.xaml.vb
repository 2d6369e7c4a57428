' Declares the public events, the hub proxy and the private state of a WPF user control for a
' voting screen, covering answers, participants, groups, grid layouts, charts and a countdown.
' Hosts subscribe to the events, and other parts of this partial class raise them with RaiseEvent;
' when no handler is attached, a raise does nothing. The control's state lives in these fields:
' display and status flags, brushes, single-vote and multi-vote data managers, and several
' DispatcherTimers. Each timer raises Tick on the dispatcher that created it, so its handlers may
' touch controls directly.
Imports System.Threading
Imports CSVLibrary
Imports System.ComponentModel
Imports PollModels
Imports HardwarePollingManager
Imports PollDataStore
Imports System.Collections.ObjectModel
Imports Xceed.Wpf.Toolkit.Primitives
Imports LoggingLibrary
Imports pollServiceLibrary
Imports PollHubProxyForWPF
Imports System.Windows.Threading
Imports System.Windows.Media
Imports Microsoft.Xaml.Behaviors.Media
Imports System.Windows.Automation.Peers
Imports CloudVoteAPIClientLibrary
Imports CloudVotePathsLocator
Imports System.Runtime.Serialization.Formatters

Partial Public Class ElectionAppUserControl
    Inherits System.Windows.Controls.UserControl
    Implements INotifyPropertyChanged

    Public Event PreviewClosed As PreviewClosedEventHandler

    Public Event AdhocPropertiesUpdated As AdhocPropertiesUpdatedEventHandler

    Public Event ClearResponseConfimationUpdatedEvent As ClearResponseConfimationUpdatedEventEventHandler

    Public Event ApplyGridSettingsToAll As ApplyGridSettingsToAllEventHandler

    Public Event ApplyNoGridLayoutToAll As ApplyNoGridLayoutToAllEventHandler

    Public Event ShowToastMessage As ShowToastMessageEventHandler

    Public Event OnGridSettingUpdated As OnGridSettingUpdatedEventHandler

    Public Event ReconnectBases As ReconnectBasesEventHandler

    Public Event OpenPollOnline As OpenPollOnlineEventHandler

    Public Event VotingRuleUpdateEvent As VotingRuleUpdateEventEventHandler

    Public Event ClosePollOnline As ClosePollOnlineEventHandler

    Public Event ShowChartValueChanged As ShowChartValueChangedEventHandler

    Public Event UpdateResultsDisplayAndChart As UpdateResultsDisplayAndChartEventHandler

    Public Event VotingGridSettingsUpdated As VotingGridSettingsUpdatedEventHandler

    Public Event SortingUpdate As SortingUpdateEventHandler

    Public Event NoOfDecimalValueChanged As NoOfDecimalValueChangedEventHandler

    Public Event NoGridLayoutUpdated As NoGridLayoutUpdatedEventHandler

    Public Event GridSettingUpdated As GridSettingUpdatedEventHandler

    Public Event BaseDetectionComplete As BaseDetectionCompleteEventHandler

    Public Event ProjectorScreenBaseDetectionComplete As ProjectorScreenBaseDetectionCompleteEventHandler

    Public Event ShowVotingGridPopUp As ShowVotingGridPopUpEventHandler

    Public Event RecordResponsesLocally As RecordResponsesLocallyEventHandler

    Public Event DiscardLocallyRecordedResponses As DiscardLocallyRecordedResponsesEventHandler

    Public Event UpdateBlockedGroupPartcipants As UpdateBlockedGroupPartcipantsEventHandler

    Public Event ResetSetOPSource As ResetSetOPSourceEventHandler

    Public Event OnlineVoteForSpeakerQueue As OnlineVoteForSpeakerQueueEventHandler

    Public Event ApplyNoGridForProjector As ApplyNoGridForProjectorEventHandler

    Public Event ApplyParticipantGridForProjector As ApplyParticipantGridForProjectorEventHandler

    Public Event ResetOPOnToggle As ResetOPOnToggleEventHandler

    Public Event UpdateTipsCount As UpdateTipsCountEventHandler

    Public Event SetCurrentQuestionsGrid As SetCurrentQuestionsGridEventHandler

    Public Event ResponseMonitoringEvent As ResponseMonitoringEventEventHandler

    Public Event ResponseMonitoringResetEvent As ResponseMonitoringResetEventEventHandler

    Public Event UpdateGridSettingsEvent As UpdateGridSettingsEventEventHandler

    Public Event UpdateGridResultsDisplayEvent As UpdateGridResultsDisplayEventEventHandler

    Public Event UpdateGridSizeEvent As UpdateGridSizeEventEventHandler

    Public Event UpdateGridPageEvent As UpdateGridPageEventEventHandler

    Public Event UpdateOPPage As UpdateOPPageEventHandler

    Public Event UpdateGridParticipantsEvent As UpdateGridParticipantsEventEventHandler

    Public Event VotesCountUpdated As VotesCountUpdatedEventHandler

    ''' <summary>
    ''' WithEvents lets methods bind to the proxy's events through Handles clauses. Assigning a new
    ''' proxy to this field moves those handlers from the old instance to the new one, and setting
    ''' it to Nothing leaves them unbound.
    ''' </summary>
    Public WithEvents CloudVoteProHubProxy As PollHubProxy

    Private ClickerParticipantResponseVM As ClickerParticipantResponseViewModel

    Private _PollQuestiontext As String

    Dim _saveDebounceTimer As DispatcherTimer
    Dim _IsPollPassed As Boolean
    Private _StatusText As String
    ''' <summary>
    ''' Decimal keeps weighted totals exact in base ten, so adding a weight of 0.1 three times gives
    ''' exactly 0.3 rather than a binary-rounded value.
    ''' </summary>
    Public _TotalParticipantResponseWeight As Decimal

    Private _ReconnectingBases As Boolean
    ''' <summary>
    ''' Together with the pending flag and the 150 ms constant below, this timer can collapse a
    ''' burst of answer changes into one regrouping, provided each change restarts it.
    ''' </summary>
    Private _AnswerGroupingTimer As DispatcherTimer
    Private _AnswerGroupingPending As Boolean
    Private Const AnswerGroupingDebounceMs As Integer = 150
    Private _IsPreviewGridShown As Boolean
    Private _LocalSettings As VotingGridSideBarSettings
    Private _ReviewQuestionState As QuestionState

    Private _RemoveLeastVoteGetter As Boolean

    Private _IsPreviewingSetting As Boolean
    Private _IsPreloadResultShown As Boolean

    Private _IsDemoMode As Boolean
    Private _ShowSidebar As Boolean
    Private _ShowChart As Boolean
    Private _GroupAnswers As Boolean
    ''' <summary>
    ''' Index 0 is "Across" and index 1 is "Top to Bottom", so any selection made by index depends
    ''' on this order.
    ''' </summary>
    Private _ListDirections() As String = {"Across", "Top to Bottom"}
    Private _ShowColorBlind As Boolean

    ''' <summary>
    ''' The four options run raw before weighted and percentage before absolute; index 2, for
    ''' example, is "Weighted Percentage".
    ''' </summary>
    Private _ResultsDisplayOptions() As String = {"Raw Percentage", "Raw Absolute", "Weighted Percentage", "Weighted Absolute"}

    Private _DontShowSidebarOnStart As Boolean

    Private _CountdownVM As CountdownViewModel

    Private _NoGridLayout As List(Of String)
    Private _OfflineSupportColumn As String
    Private _AccessKey As String

    ''' <summary>
    ''' Separate in-memory managers for single-vote and multi-vote counting, taken from the
    ''' PollDataStore.InMenoryDataManagement namespace.
    ''' </summary>
    Private _MySingleVoteDataManager As PollDataStore.InMenoryDataManagement.SingleVoteDataManager
    Private _MyMultiVoteDataManager As PollDataStore.InMenoryDataManagement.MultiVoteDataManager

    Private _MyAnswersList As ObservableCollection(Of ElectionAnswer)
    ''' <summary>
    ''' BindingList raises ListChanged on adds, removals and resets, so bound WPF views refresh
    ''' without manual notification. A separate display list can hold a subset or a different order
    ''' of the full participant list.
    ''' </summary>
    Private _DisplayParticipants As BindingList(Of GridParticipant)
    Private _MyParticipants As BindingList(Of GridParticipant)

    Private _ParticipantGroupsDic As ObservableCollection(Of ParticipantGroupModel)
    Private _RestrictiveListModeChecked As Boolean

    Private _CurrentGridType As ElectionAppEnums.VotingGridTypeEnum

    Private _Force100Percent As Boolean

    Private _ConnectedBasesCount As Integer

#Region " Dependency Properties "
#End Region

#Region " Private member variables "

    Private _TotalVoteCount As Decimal

    Private _FontColorBrush As SolidColorBrush
    Private _BackColorBrush As SolidColorBrush
    Private _IndicatorBrush As SolidColorBrush
    Private _ScreenshotProgress As Double
    Private _IsPopupShown As Boolean
#End Region
#Region " GroupVotes "
#End Region

#Region " Generic Member variables "
    Private _DoNotConfirmResetPoll As Boolean
    Private _IsPercentResult As Boolean
    Private _ResultsTypeString As String

#End Region

#Region " Private member variables "

    Private MyHardwarePollingManager As HardwarePollingManager.HardwarePollingManager

    Private SuiteDataRootPath As String
    Private AppDataRootPath As String

    ''' <summary>
    ''' Declared WithEvents so that Tick handlers can attach with Handles clauses. A DispatcherTimer
    ''' stays idle until Start is called or IsEnabled is set.
    ''' </summary>
    Private WithEvents PollingViewUpdateTimer As DispatcherTimer
    Private _ClosePollingInProgress As Integer
    Private WithEvents MasterTimer As DispatcherTimer

    Public DemoVotesCount As Integer

    ''' <summary>
    ''' Status captions for the poll; the trailing colour comments pair each caption with its
    ''' display colour.
    ''' </summary>
    Private Const CLOSED_TXT As String = "Closed" ' red
    Private Const OPEN_TXT As String = "Open" ' green
    Private Const PAUSE_TXT As String = "Paused"
    Private Const INPROGRESS As String = "In Progress"

    Private _MyLocalPollService As PollService
    Private MyLocalCredential As Credential

#End Region

    ''' <summary>
    ''' Starts True, so the control treats itself as connected until this flag is cleared.
    ''' </summary>
    Private _IsInternetConnceted As Boolean = True

    ''' <summary>
    ''' Shared fields hold one list for all instances, so a block recorded through one control is
    ''' visible to every other. With no initializer, both start as Nothing until assigned.
    ''' </summary>
    Private Shared _BlockedParticipants As List(Of String)
    Private Shared _BlockedGroupParticipants As List(Of String)
    ''' <summary>
    ''' Starts as an empty list rather than Nothing, so it can be enumerated or searched before any
    ''' group is allowed.
    ''' </summary>
    Private _AllowedGroups As List(Of String) = New List(Of String)
    Private _isParticipantsSynced As Boolean = True

    ''' <summary>
    ''' The scheduled flags and timers pace vote-driven UI updates. If each tick drains at most its
    ''' cap, the online figures of 50 ms and 250 allow 20 ticks and 5,000 updates per second. The
    ''' offline keypad figures of 50 ms and 500 allow 10,000 updates per second.
    ''' </summary>
    Private _OnlineVoteUiUpdateScheduled As Boolean
    Private _OnlineVoteUiUpdateTimer As DispatcherTimer
    Private _OfflineKeypadVoteUiUpdateScheduled As Boolean
    Private _OfflineKeypadVoteUiUpdateTimer As DispatcherTimer
    ''' <summary>
    ''' Summary refresh uses a 100 ms debounce, so changes arriving within 100 ms of each other can
    ''' share one refresh when the timer is restarted on each change.
    ''' </summary>
    Private _VoteSummaryRefreshTimer As DispatcherTimer
    Private _VoteSummaryRefreshPending As Boolean
    Private Const OnlineVoteUiUpdateIntervalMs As Integer = 50
    Private Const MaxOnlineVoteUiUpdatesPerTick As Integer = 250
    Private Const OfflineKeypadVoteUiUpdateIntervalMs As Integer = 50
    Private Const MaxOfflineKeypadVoteUiUpdatesPerTick As Integer = 500
    Private Const VoteSummaryRefreshDebounceMs As Integer = 100
    Private _VoteStates As String()
    Private _AllowLeastVoteGetterRemoval As Boolean
    ''' <summary>
    ''' TriState adds UseDefault beside True and False, so a scroll direction that was never set can
    ''' be told apart from either direction.
    ''' </summary>
    Private IsScrollForward As TriState = TriState.UseDefault


End Class
