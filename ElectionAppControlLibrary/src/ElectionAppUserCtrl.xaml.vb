' Declares the events, the IsOperatorPanel dependency property and the Shared state of this
' election user control. The events let hosting code react to polling, voting-rule, result and
' navigation changes. The Shared fields hold one polling session, slide ordinal, resources path,
' save lock and sort cache that every instance of the control uses alike.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis
Imports System.Runtime.InteropServices.WindowsRuntime
Imports System.Windows.Threading
Imports System.Xaml

Imports CloudVoteAPIClient
Imports CloudVoteAPIClient.CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels
Imports PollDataStore
Imports PollModels
Imports PollServiceLibrary
Imports CVUtilities
Imports CSVExportImport
Imports LoggingLibrary
Imports HWPollManager
Imports HWPollManager.HardwarePollingManager
Imports PollHubProxyForWPF
Imports CloudVoteAttendeeAppControl
Partial Public Class ElectionAppUserControl
    Inherits UserControl
    Implements INotifyPropertyChanged

    Public Event MyPreviewMouseWheelEvent As MyPreviewMouseWheelEventEventHandler
    Public Event ToggleSideBarEvent As ToggleSideBarEventEventHandler
    Public Event ShowSideBarEvent As ShowSideBarEventEventHandler
    Public Event StartPreloadQuestionPolling As StartPreloadQuestionPollingEventHandler
    Public Event UpdateAutoPreviewEvent As UpdateAutoPreviewEventEventHandler
    Public Event ElectionQuestionPollingClosed As ElectionQuestionPollingClosedEventHandler
    Public Event PollingOpened As PollingOpenedEventHandler
    Public Event SaveQuestionStateOnClosePoll As SaveQuestionStateOnClosePollEventHandler
    Public Event UpdateParticipantCountsEvent As UpdateParticipantCountsEventEventHandler
    Public Event AddAdhocPollQuestion As AddAdhocPollQuestionEventHandler
    Public Event ElectionAppControlClosed As ElectionAppControlClosedEventHandler
    Public Event VotingRuleChanged As VotingRuleChangedEventHandler
    Public Event VotingRuleStringUpdated As VotingRuleStringUpdatedEventHandler
    Public Event VotingStatusTextUpdated As VotingStatusTextUpdatedEventHandler
    Public Event ResultTypeStringUpdated As ResultTypeStringUpdatedEventHandler
    Public Event ResultsSelectedIndexUpdated As ResultsSelectedIndexUpdatedEventHandler
    Public Event ExitAppInitiatedEvent As ExitAppInitiatedEventEventHandler

    ''' <summary>
    ''' Raising this with a property name tells WPF bindings to re-read that property of the
    ''' control.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Event GoToStartScreenInitiatedEvent As GoToStartScreenInitiatedEventEventHandler

    ''' <summary>
    ''' Registered with a default of True, so any instance whose IsOperatorPanel is never set from
    ''' XAML, a style or code reads True.
    ''' </summary>
    Public Shared ReadOnly IsOperatorPanelProperty As DependencyProperty = DependencyProperty.Register("IsOperatorPanel", GetType(Boolean), GetType(ElectionAppUserControl), New PropertyMetadata(True))

    ''' <summary>
    ''' Being Shared, these three fields hold one value across all instances; the ordinal starts at
    ''' 0 and the path starts empty.
    ''' </summary>
    Private Shared _MyPollingSession As Session = Nothing
    Private Shared _ActivePollSlideOrdinal As Integer = 0

    Private Shared _MyPollingSessionResourcesPath As String = String.Empty
    ''' <summary>
    ''' An initial and maximum count of 1 lets only one caller hold it at a time, and a Release
    ''' without a matching Wait throws SemaphoreFullException.
    ''' </summary>
    Private Shared ReadOnly _SaveParticipantsSemaphore As New System.Threading.SemaphoreSlim(1, 1)

    ''' <summary>
    ''' Maps a string key to a function that reads an Object from a GridParticipant, so one built
    ''' function can be reused by all instances.
    ''' </summary>
    Private Shared ReadOnly _sortDelegateCache As New Dictionary(Of String, Func(Of GridParticipant, Object))


    ''' <summary>
    ''' Public and Shared, so any code can read or change it, and it starts as True.
    ''' </summary>
    Public Shared CanResume As Boolean = True

End Class
