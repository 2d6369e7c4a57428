Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports CSVLibrary
Imports LoggingLibrary
Imports AlnoVanAPIViewModels
Imports PollServiceLibrary
Imports AlnoVanAPIClientLibrary
Imports AlnoVanPathsLocator
Imports System.Timers
Imports PresentationLibrary
Imports System.ComponentModel
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Threading.Thread
Imports Xceed.Wpf.Toolkit.MessageBox
Imports Newtonsoft.Json
Imports PollClientLibrary
Imports System.Collections.Concurrent
Imports Xceed.Wpf.Toolkit
Imports HardwarePollingManager
Imports System.Windows.Documents
Imports System.Runtime.CompilerServices
Imports System.Windows.Media.Animation
Imports System.Windows.Diagnostics
Imports System.Dynamic.ExpandoObject

Partial Public Class QuestionViewModel
    Implements INotifyPropertyChanged
    Implements IRequestFocus

    ' Include interface implementation
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' RaiseEvent does nothing when no handler is attached, so any of these events raised before
    ''' the view subscribes is lost without error.
    ''' </summary>
    Public Event SQInitiatedEvent As SQInitiatedEventEventHandler
    Public Event SQBaseDetectionCompletedEvent As SQBaseDetectionCompletedEventEventHandler
    Public Event PollInitiatedEvent As PollInitiatedEventEventHandler
    Public Event PollStopEvent As PollStopEventEventHandler
    Public Event PollResumeEvent As PollResumeEventEventHandler
    Public Event PollPauseEvent As PollPauseEventEventHandler
    Public Event ReviewQuestionEvent As ReviewQuestionEventEventHandler
    Public Event HidePreviewEvent As HidePreviewEventEventHandler
    Public Event PreviewQuestionSettings As PreviewQuestionSettingsEventHandler
    Public Event QuestionDeleteConfirmationEvent As QuestionDeleteConfirmationEventEventHandler
    Public Event QuestionDeleteSelectedConfirmationEvent As QuestionDeleteSelectedConfirmationEventEventHandler
    Public Event ClearQuestionsConfirmationEvent As ClearQuestionsConfirmationEventEventHandler
    Public Event AddQuestionEvent As AddQuestionEventEventHandler
    Public Event SessionNameChanged As SessionNameChangedEventHandler
    Public Event QuestionsListImported As QuestionsListImportedEventHandler
    Public Event EditQuestionEvent As EditQuestionEventEventHandler
    Public Event ShowModeratorsEvent As ShowModeratorsEventEventHandler
    Public Event CustomizeEditTopicPopUp As CustomizeEditTopicPopUpEventHandler
    'The following items are implemented to request the current focus on a text control.
    Public Event OnlineSessionEvent As OnlineSessionEventEventHandler
    Public Event ShowOperatorPanel As ShowOperatorPanelEventHandler
    Public Event ShowBlockParticipantsPopup As ShowBlockParticipantsPopupEventHandler
    Public Event UpdateTopicsLocally As UpdateTopicsLocallyEventHandler
    Public Event SetSessionRuleSetting As SetSessionRuleSettingEventHandler
    Public Event PollStopEventConfirmation As PollStopEventConfirmationEventHandler
    Public Event PollStopInProjectorEvent As PollStopInProjectorEventEventHandler
    Public Event EditConfirmation As EditConfirmationEventHandler
    Public Event HidePopUps As HidePopUpsEventHandler
    Public Event SaveAgainForReportsReview As SaveAgainForReportsReviewEventHandler
    Public Event StartHybridEvent As StartHybridEventEventHandler
    Public Event StopHybridEvent As StopHybridEventEventHandler
    Public Event StopSession As StopSessionEventHandler
    Public Event ImportTopicListPopUp As ImportTopicListPopUpEventHandler
    Public Event ShowOrientationOptions As ShowOrientationOptionsEventHandler
    Public Event PreVoteInitiated As PreVoteInitiatedEventHandler
    Public Event PreviewKeyDownEvent As PreviewKeyDownEventEventHandler
    Public Event PreviewAKeyDownEvent As PreviewAKeyDownEventEventHandler
    Public Event ManualMemoryCleanupRequested As ManualMemoryCleanupRequestedEventHandler

    Private _ConnectedBasesCount As Integer
    Private _SimpleMajorityRuleRadio As Boolean
    Private _TwoByThreeRuleRadio As Boolean
    Private _CustomRuleRadio As Boolean

    ' To denote current voting operation

    ' Current question in copoerated to make changes
    Public _currentElectionQuestion As ElectionQuestion

    ' Variable to hold the Question After Save
    Public VotingQuestion As ElectionQuestion

    Public LastVotingQuestion As ElectionQuestion

    ' Add enter key Command 

    ' Flag to control visibility of Add & Edit button
    Private _ShowQuestionAddButton As Boolean

    ' Backing strore for Text property 
    Private _QuestionText As String

    ' Backing field for ShowVotingRuleSection property

    ' Backing field for VotingRuleUserDefinedValueText property

    ''' <summary>
    ''' Nothing until assigned, so any use has to allow for no selected question.
    ''' </summary>
    Private SelectedQuestionForSessionRule As ElectionQuestion

    ' Backting fields for special vote
    'ObservableCollection that will present unpolled questions and bind to UI comboBox
    ''' <summary>
    ''' Shared, so every QuestionViewModel instance reads and changes this one collection. It is
    ''' created when the type is first used and stays non-Nothing unless reassigned.
    ''' </summary>
    Private Shared _questions As New ObservableCollection(Of ElectionQuestion)
    Private _PolledQuestionCount As Double
    Private _UnPolledQuestionCount As Double

    Private _IsMultiVoteEnabled As Boolean
    ''' <summary>
    ''' Held as text, so it has to be parsed before any numeric comparison; an empty or non-numeric
    ''' entry must be handled at that point.
    ''' </summary>
    Private _MaxVotesCount As String
    Private _AllowRepeatSelection As Boolean
    Private _IsFixedVotesRequired As Boolean

    Private _EnableMultiVoteSettings As Boolean
    ''' <summary>
    ''' Both start as Nothing; code that reads them has to allow for that until a question is
    ''' assigned.
    ''' </summary>
    Private VoteNowQuestion As ElectionQuestion
    Private EditMultipleQuestion As ElectionQuestion

    Private _ShowImportExceptionMsg As Boolean

    Private _IsAnonymousSession As Boolean
    Private _AutoPreview As Boolean

    Private _OnlineSession As Boolean
    Private _EnableOnlineSession As Boolean
    Private _HasPolled As Boolean
    Private _WebProjector As Boolean

    'Import command defined here

    'Export command defined here
    'Clear(Delete) Topic List command defined here

    'File extension for any topic save
    Private Const TOPIC_FILE_EXT As String = ".json"
    'File filter for any topic save
    Private Const TOPIC_FILE_FILTER As String = "Text file (*.json)|*.json"

    ''' <summary>
    ''' Shared across all instances, unlike the per-instance _currentElectionQuestion. A value set
    ''' through one view model is seen by every other.
    ''' </summary>
    Public Shared currentQuestion As ElectionQuestion

End Class
