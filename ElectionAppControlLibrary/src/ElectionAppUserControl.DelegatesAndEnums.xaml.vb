' Declares the callback signatures and enums that the control's other partial files use to report
' voting progress, grid and projector changes, popups and poll state. Around that control sit
' small helpers: shared settings whose changes any subscriber is told of through static events, a
' plain record for responses captured while offline, grouped application enums, and wrappers
' around the standard open and save file dialogs. The helper classes keep no state except the
' single shared display index, which every reader sees.
Imports PollModels
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class ElectionAppUserControl
    Inherits UserControl
    Implements INotifyPropertyChanged
#Region "Events"

    ''' <summary>
    ''' Only the total arrives as a number; the yes, no and abstain counts arrive as strings, so a
    ''' handler that needs arithmetic on them must parse them first.
    ''' </summary>
    Public Delegate Sub VotesCountUpdatedEventHandler(totalCount As Decimal, yesCount As String, noCount As String, abstainCount As String)
    Public Delegate Sub ResultsSelectedIndexUpdatedEventHandler(index As Integer)
    Public Delegate Sub SortingUpdateEventHandler(IsEnabled As Boolean)
    Public Delegate Sub UpdateGridPageEventEventHandler(pageNumber As Integer, totalPages As Integer)
    ''' <summary>
    ''' The responses map integer keys to Double values, so fractional (weighted) tallies can travel
    ''' through the same signature.
    ''' </summary>
    Public Delegate Sub UpdateResultsDisplayAndChartEventHandler(index As Integer, responses As Dictionary(Of Integer, Double))
    Public Delegate Sub BaseDetectionCompleteEventHandler()
    Public Delegate Sub ReconnectBasesEventHandler()
    Public Delegate Sub ResetOPOnToggleEventHandler()
    Public Delegate Sub DiscardLocallyRecordedResponsesEventHandler()
    ''' <summary>
    ''' Note the argument order: grid type first, then settings, which is the reverse of
    ''' ApplyGridSettingsToAllEventHandler below.
    ''' </summary>
    Public Delegate Sub OnGridSettingUpdatedEventHandler(gridType As ElectionAppEnums.VotingGridTypeEnum, settings As QuestionGridSettings)
    Public Delegate Sub ShowToastMessageEventHandler(message As String, header As String, toastVisibilityTime As Double)
    Public Delegate Sub AddAdhocPollQuestionEventHandler(question As ElectionQuestion)
    Public Delegate Sub GridSettingUpdatedEventHandler()
    Public Delegate Sub RecordResponsesLocallyEventHandler(responses As List(Of Response))
    Public Delegate Sub ApplyParticipantGridForProjectorEventHandler()
    Public Delegate Sub ApplyNoGridForProjectorEventHandler()
    Public Delegate Sub AdhocPropertiesUpdatedEventHandler()
    Public Delegate Sub ProjectorScreenBaseDetectionCompleteEventHandler(IsAdhoc As Boolean)
    Public Delegate Sub UpdateParticipantCountsEventEventHandler(ActiveParticipants As Integer, InactiveParticipants As Integer)
    ''' <summary>
    ''' The desktop responses are handed over in the same integer-to-Double shape used for results
    ''' display, alongside a flag for whether non-voters are ignored.
    ''' </summary>
    Public Delegate Sub ClosePollOnlineEventHandler(ignoreNonVoter As Boolean, DesktopResponses As Dictionary(Of Integer, Double))
    Public Delegate Sub ToggleSideBarEventEventHandler()
    Public Delegate Sub UpdateGridSizeEventEventHandler(rowCount As Integer, colCount As Integer)
    Public Delegate Sub ShowSideBarEventEventHandler(val As Boolean)
    Public Delegate Sub VotingGridSettingsUpdatedEventHandler()
    Public Delegate Sub UpdateGridSettingsEventEventHandler(gridSettingsVM As VotingGridSideBarSettings)
    Public Delegate Sub ResponseMonitoringEventEventHandler(Voters As String, Votes As String, Threshold As String)
    Public Delegate Sub ResponseMonitoringResetEventEventHandler()
    Public Delegate Sub ClearResponseConfimationUpdatedEventEventHandler(confirm As Boolean)
    Public Delegate Sub SaveQuestionStateOnClosePollEventHandler()
    Public Delegate Sub PreviewClosedEventHandler()
    Public Delegate Sub GoToStartScreenInitiatedEventEventHandler()
    Public Delegate Sub ResultTypeStringUpdatedEventHandler(resultType As String)
    Public Delegate Sub ExitAppInitiatedEventEventHandler()
    Public Delegate Sub ElectionAppControlClosedEventHandler()
    Public Delegate Sub VotingStatusTextUpdatedEventHandler(_statusText As String)
    Public Delegate Sub ShowVotingGridPopUpEventHandler(popupType As ElectionAppEnums.ElectionAppPopupType)
    Public Delegate Sub SetCurrentQuestionsGridEventHandler(rows As String, cols As String)
    Public Delegate Sub ShowChartValueChangedEventHandler(showChartValue As Boolean)
    Public Delegate Sub OnlineVoteForSpeakerQueueEventHandler(res As Response)
    Public Delegate Sub ResetSetOPSourceEventHandler(DisplayParticipants As BindingList(Of GridParticipant))

    Public Delegate Sub UpdateAutoPreviewEventEventHandler()
    Public Delegate Sub VotingRuleUpdateEventEventHandler(votingRule As VotingRule)
    Public Delegate Sub VotingRuleChangedEventHandler()
    Public Delegate Sub UpdateTipsCountEventHandler()
    Public Delegate Sub UpdateBlockedGroupPartcipantsEventHandler(blockedParticipants As List(Of String))

    Public Delegate Sub PollingOpenedEventHandler()

    ''' <summary>
    ''' The outcome is reported as a QuestionState plus the winner as text, not as a VotingStatus
    ''' value.
    ''' </summary>
    Public Delegate Sub ElectionQuestionPollingClosedEventHandler(state As QuestionState, winner As String)

    Public Delegate Sub OpenPollOnlineEventHandler(blockedParticipants As List(Of String))
    ''' <summary>
    ''' Settings come first and grid type second here, unlike OnGridSettingUpdatedEventHandler.
    ''' </summary>
    Public Delegate Sub ApplyGridSettingsToAllEventHandler(gridSettings As QuestionGridSettings, gridType As ElectionAppEnums.VotingGridTypeEnum)
    Public Delegate Sub ApplyNoGridLayoutToAllEventHandler(noGridLayout As List(Of String))
    Public Delegate Sub NoGridLayoutUpdatedEventHandler(NoGridLayout As List(Of String))

    ''' <summary>
    ''' Mirrors the standard mouse wheel handler shape, so a MouseWheelEventArgs from a WPF event
    ''' can be passed straight through.
    ''' </summary>
    Public Delegate Sub MyPreviewMouseWheelEventEventHandler(sender As Object, e As MouseWheelEventArgs)
    Public Delegate Sub NoOfDecimalValueChangedEventHandler()
    Public Delegate Sub StartPreloadQuestionPollingEventHandler(isOnlineSession As Boolean, IsAnonymousSession As Boolean)
    Public Delegate Sub UpdateGridParticipantsEventEventHandler(participants As BindingList(Of GridParticipant))
    Public Delegate Sub UpdateGridResultsDisplayEventEventHandler(resultsDisplay As Integer)
    Public Delegate Sub UpdateOPPageEventHandler(displayOrdinal As Integer)
    Public Delegate Sub VotingRuleStringUpdatedEventHandler(votingRule As String)

#End Region

#Region "Properties"

    ''' <summary>
    ''' Names the three kinds of change that can be applied to the set of online responses: one
    ''' added, one removed, or all cleared.
    ''' </summary>
    Public Enum OnlineResponseOperationType
        AddResponse
        RemoveResponse
        RemoveAllResponses
    End Enum

    ''' <summary>
    ''' Selects how results are expressed: plain percentages or counts, or their weighted variants.
    ''' </summary>
    Public Enum ResultsTypeEnumeration
        Percent
        Numeric
        WeightedPercent
        WeightedAbsolute
    End Enum

#Region "UI Related Properties"


    Public Enum UIModeEnumeration
        AdminMode
        PollingMode
    End Enum

    Public Enum PollingType
        None
        Adhoc
        SpeakerQueue
        Preload
    End Enum

    ''' <summary>
    ''' Values are explicit, so any code converting to or from Integer depends on these numbers;
    ''' None is -1, outside the 0 to 3 range used by the real rules, and reordering members would
    ''' not change their values.
    ''' </summary>
    Public Enum VotingRuleEnum As Integer
        SimpleMajority = 0
        TwoByThreeMajority = 1
        Custom = 2
        SessionRule = 3
        None = -1
    End Enum

#End Region

#End Region

End Class

''' <summary>
''' Holds application-wide state in Shared members, so one value and one pair of events serve every
''' instance of the control at once.
''' </summary>
Public Class TownVoteAppSettings

    ''' <summary>
    ''' The events are Shared and are raised with Nothing as sender, so handlers must read the new
    ''' value from the property rather than from the sender.
    ''' </summary>
    Public Shared Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
    Public Shared Event PollStateRefreshed(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Starts at 1, so the second results-display option is selected until something assigns
    ''' another index.
    ''' </summary>
    Private Shared _TwResultsDisplaySelectedIndex As Integer = 1
    Public Shared Property TwResultsDisplaySelectedIndex As Integer
        Get
            Return _TwResultsDisplaySelectedIndex
        End Get
        Set(value As Integer)
            _TwResultsDisplaySelectedIndex = value
            ' The event fires on every assignment, even when the value is unchanged; the name
            ' string must be kept in step with the property if it is renamed.
            RaiseEvent PropertyChanged(Nothing, New PropertyChangedEventArgs("TwResultsDisplaySelectedIndex"))
        End Set
    End Property

    ''' <summary>
    ''' A handler attached to a Shared event stays referenced until RemoveEventHandler is called, so
    ''' its owner remains reachable for as long as it is subscribed.
    ''' </summary>
    Public Shared Sub AddEventHandler(handler As PropertyChangedEventHandler)
        AddHandler PropertyChanged, handler
    End Sub
    Public Shared Sub RemoveEventHandler(handler As PropertyChangedEventHandler)
        RemoveHandler PropertyChanged, handler
    End Sub

    ''' <summary>
    ''' Carries no data; subscribers must fetch the current poll state themselves when this fires.
    ''' </summary>
    Public Shared Sub RefreshPollState()
        RaiseEvent PollStateRefreshed(Nothing, EventArgs.Empty)
    End Sub

End Class


''' <summary>
''' A response captured without a live connection, keyed by keypad serial and time so it can be
''' replayed later.
''' </summary>
Public Class OfflineResponseData
    Public Property KeypadSerialNumber As String
    ''' <summary>
    ''' The ordinal of the chosen answer, kept separately from the weighted value below.
    ''' </summary>
    Public Property SelectedAnswerOrdinal As Integer
    Public Property TimeStamp As DateTime
    ''' <summary>
    ''' Only use this for recording question responses
    ''' 
    ''' For the adhoc params responses only, always use A = 1 and D = 0, and treat the response like a question response for a single question. 
    ''' 
    ''' And in the adhoc params question, the answers should be set to {A: 1, D:0} in that sequence. 
    ''' </summary>
    ''' <returns></returns>
    Public Property WeightedResponse As Decimal
End Class

Public Class ElectionAppEnums

    ''' <summary>
    ''' Popups that the voting grid can request through ShowVotingGridPopUpEventHandler.
    ''' </summary>
    Public Enum ElectionAppPopupType
        None
        ClosePollingFirst
        ScreenshotProgressBar
        ClearResponses
        SyncParticipantFirst
        MediaSelectionScreen
        PPTLibrary
    End Enum


    ''' <summary>
    ''' Popups for the main layout; members are grouped by purpose and their values follow
    ''' declaration order, so inserting a member shifts the numbers of all later ones.
    ''' </summary>
    Public Enum MainLayoutPopupType
        None
        RestoreStateConfirmation
        DemoNoParticipantListFound
        NoParticipantListFound
        Tutorial
        DeleteTopic
        DeleteMultipleTopics
        EditMultipleTopics
        AddTopic
        ShowModerators
        ClearTopics
        ClearParticipants
        DeleteParticipant
        EditTopicActions    'used this to connect with in one on one popup
        EthernetInfoPopUp
        CreateGroup
        AddOnlineParticipant
        BlockParticipants
        AddEditCategory
        DeleteCategoryConfirmation
        ClearBlockParticipants
        ResumeOnlineSessionConfirmation
        ResumeOfflineSessionConfirmation

        OpenPollingPreload
        OpenPollingAdhoc
        ClosePollingFirst
        SyncParticipantFirst

        ClearResponses
        ClosePollConfirmation
        ConfirrmPolledTopicEdit
        ResumeHybridSessionConfirmation
        ExportTopicConfirmation
        ShowImportOptions

        CloseOnlineSession
        CloseHybridSession
        ShowGlobalListColumnManager
        DiscardSessionConfirmationPopUp
        ConfirmSessionPopup
        MediaPopUp
        SelectExistingPPT

    End Enum

    ''' <summary>
    ''' Identifies which grid layout a settings change applies to in the grid-setting events.
    ''' </summary>
    Public Enum VotingGridTypeEnum
        ParticipantsGrid
        AnswersGrid
        ParticipantGroupsGrid
        NoGrid
        ParticipantAnswersGrid
        PreVote
    End Enum

    Public Enum VotingStatus
        ''' <summary>
        ''' The Description attributes carry readable text with spaces, which the enum's own
        ''' ToString would not give.
        ''' </summary>
        <Description("Not Yet Polled")>
        NotYetPolled
        <Description("In Progress")>
        InProgress
        <Description("Passed")>
        Passed
        <Description("Failed")>
        Failed
        <Description("Stopped")>
        Stopped
    End Enum
End Class

Public Class ImportExportFileHelper

    ''' <summary>
    ''' Returns the chosen path, or an empty string when the user cancels, so callers must check for
    ''' empty before opening anything.
    ''' </summary>
    Public Shared Function PromptUserToImportFile(defaultFileExt As String, filter As String) As String
        Dim filePath As String = String.Empty
        Dim openDialog As New Microsoft.Win32.OpenFileDialog()
        openDialog.Filter = filter
        If openDialog.ShowDialog().Value Then
            filePath = openDialog.FileName
        End If
        Return filePath
    End Function

    ''' <summary>
    ''' Only asks for a destination; nothing is created or written, and a cancel yields an empty
    ''' string.
    ''' </summary>
    Public Shared Function PromptUserToExportFile(fileName As String, defaultFileExt As String, filter As String) As String
        Dim filePath As String = ""
        Dim saveDialog As New Microsoft.Win32.SaveFileDialog()
        saveDialog.FileName = fileName
        saveDialog.DefaultExt = defaultFileExt
        saveDialog.Filter = filter
        ' The dialog result is a nullable Boolean; Value is read directly, so only a True result
        ' fills the path.
        If saveDialog.ShowDialog().Value Then
            filePath = saveDialog.FileName
        End If
        Return filePath
    End Function

    ''' <summary>
    ''' Treats the argument as a file path and creates its parent folder, e.g. a path ending in
    ''' exports\a.csv creates the exports folder; a folder path with no trailing separator has its
    ''' last segment treated as a file name, so only its parent is created.
    ''' </summary>
    Public Shared Sub CreateDirectoryPath(path As String)
        Dim fileInfo As New FileInfo(path)
        ' Directory is Nothing for a root path, which has no parent to create.
        If fileInfo.Directory IsNot Nothing Then
            ' Creating a folder that already exists does nothing, so this is safe to call before
            ' every write.
            fileInfo.Directory.Create()
        End If
    End Sub

End Class
