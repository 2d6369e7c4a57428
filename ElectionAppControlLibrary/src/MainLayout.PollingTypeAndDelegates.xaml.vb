Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports CloudVoteAPIViewModels.ViewModels.ModeratorList
Imports CloudVoteAPIViewModels.ViewModels.ParticipantList
Imports ElectionAppEnums

Partial Public Class MainLayout
    Inherits UserControl

#Region "Properties"

    ''' <summary>
    ''' This enum is to be used to maintain current polling type type
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum PollingType
        ''' <summary>
        ''' None is 0, so a PollingType field that is never assigned reads as None. The members take
        ''' 0 to 3 in the order declared, so inserting one before Preload shifts the value of each
        ''' member after it wherever the enum is stored or cast to Integer.
        ''' </summary>
        None
        Adhoc
        SpeakerQueue
        Preload
    End Enum


#End Region

#Region "Events"
    ''' <summary>
    ''' Each event below runs its handlers one after another, on the thread that raises it and in
    ''' the order they were attached. RaiseEvent needs no Nothing check, because it does nothing
    ''' when no handler is attached.
    ''' </summary>
    Public Delegate Sub ClearResponsesEventHandler()
    Public Delegate Sub OpenVoteEventHandler(ByVal IsAdhoc As Boolean, title As String)
    ''' <summary>
    ''' The signature matches a WPF routed event handler, so the sender and e from a Click handler
    ''' can be passed on unchanged.
    ''' </summary>
    Public Delegate Sub ShowTutorialEventHandler(ByVal sender As Object, ByVal e As RoutedEventArgs)
    Public Delegate Sub HideTutorialEventHandler()
    Public Delegate Sub PreviewQuestionSettingsEventHandler(ByVal question As ElectionQuestion)
    Public Delegate Sub HidePreviewEventHandler()
    ''' <summary>
    ''' The answers and NoGridLayout lists are passed by reference, so a handler that changes them
    ''' changes the lists the caller still holds.
    ''' </summary>
    Public Delegate Sub PreviewQuestionGridEventHandler(currentQuestion As ElectionQuestion, questionText As String, answers As List(Of ElectionAnswer), gridSettings As QuestionGridSettings, groupingField As String, gridType As VotingGridTypeEnum, NoGridLayout As List(Of String), ByVal SessionVotingRule As VotingRule)
    Public Delegate Sub ShowOperatorEventHandler()
    Public Delegate Sub ManualMemoryCleanupRequestedEventHandler()

    Public Delegate Sub InitiatePreVoteEventEventHandler(ByVal QuestionIndex As Integer)
    Public Delegate Sub MainSideBarSettingsChangedEventHandler(sidebarSettings As MainSidebarSettings)
    ''' <summary>
    ''' Every handler gets the same KeyEventArgs object. A change one handler makes to it, such as
    ''' setting Handled, is seen by the handlers after it and by the code that raised the event.
    ''' </summary>
    Public Delegate Sub HandleAKeyDownEventEventHandler(ByVal e As KeyEventArgs)
    Public Delegate Sub OnSaveAnswerTextSettingsEventHandler(answersOptions As AnswerOptionSettings)
    Public Delegate Sub SetSessionStateEventEventHandler()
    Public Delegate Sub SetCountdownSettingsEventEventHandler(ByVal CountdownVM As CountdownViewModel)
    Public Delegate Sub ShowReportsViewEventHandler()
    Public Delegate Sub UpdateTopicsLocallyEventHandler()

    ''' <summary>
    ''' The signature matches StartOnlineSessionEventHandler, so one method can be attached to both
    ''' events. Because the events stay separate, a handler can tell which kind of session was asked
    ''' for.
    ''' </summary>
    Public Delegate Sub StartHybridSessionEventHandler(ByVal participantListId As String, msimv As ModeratorsSendInvitationViewModel, isWebProjectorAllowed As Boolean)
    Public Delegate Sub StopHybridSessionEventHandler()

    Public Delegate Sub StartOnlineSessionEventHandler(ByVal participantListId As String, msimv As ModeratorsSendInvitationViewModel, isWebProjectorAllowed As Boolean)
    Public Delegate Sub StopOnlineSessionEventHandler()

    Public Delegate Sub CreateParticipantGroupEventHandler(ByVal name As String)
    Public Delegate Sub GetOnlineParticipantGroupsCmdEventHandler()

    Public Delegate Sub StartOnlineSpeakerQueueEventHandler(ByVal QuestionIndex As Integer)
    Public Delegate Sub InitializeSpeakerQueueForSeprateScreenEventHandler(ByVal SpeakerQueueVM As SpeakerQueueViewModel)


    Public Delegate Sub ShowToastMessageEventHandler(ByVal message As String, ByVal header As String, ByVal toastVisibilityTime As Double)

    Public Delegate Sub OfflineSupportUpdateEventEventHandler(ByVal _GlobalListMetaDataId As String)
    Public Delegate Sub globalListColumnsMetadataUpdateEventEventHandler(ByVal updateModel As GlobalListMetaDataUpdateViewModel)
    Public Delegate Sub GetGlobalListColumnsMetaDataEventHandler()

    Public Delegate Sub ReConnnectBasesEventHandler()
    Public Delegate Sub ResumeSessionResponseReceivedEventHandler(ByVal resumeSession As Boolean)

    ''' <summary>
    ''' this event is raised when VoteConfimation Checbox is toggles
    ''' </summary>
    Public Delegate Sub VoteConfimationUpdatedEventEventHandler(confirm As Boolean)

    Public Delegate Sub ClearResponseConfimationUpdatedEventEventHandler(confirm As Boolean)
    Public Delegate Sub RestorePreviousStateConfirmationEventHandler(ByVal topicList As Boolean, ByVal participantList As Boolean, ByVal resetQuestions As Boolean)
    ''' <summary>
    ''' result is the caller's own list, not a copy, so items a handler adds or removes are seen by
    ''' the code that raised the event.
    ''' </summary>
    Public Delegate Sub ClearAllSpeakerQueueResponsesEventHandler(ByVal result As List(Of String))

    Public Delegate Sub SaveDataEventHandler()

    Public Delegate Sub ParticipantsListUpdatedEventHandler()

    ''' <summary>
    ''' this event is raised when window opens to drag open title
    ''' </summary>
    Public Delegate Sub SessionNameChangedEventHandler(sessionName As String)

    Public Delegate Sub ResetVotingQuestionEventHandler()

    ''' <summary>
    ''' If no handler is attached, RaiseEvent does nothing, so an exception passed here is not
    ''' reported anywhere by this control. A handler that throws sends its exception back to the
    ''' code that raised the event.
    ''' </summary>
    Public Delegate Sub HandleExceptionsEventHandler(targetException As Exception, callerMessage As String)

    Public Delegate Sub SaveAgainQuestionDataForReportsEventHandler(ByVal question As ElectionQuestion)

    ''' <summary>
    ''' This event will be raised when the participant list will be updated
    ''' </summary>
    ''' <remarks></remarks>
    Public Delegate Sub ResetOperatorPanelOflineParticipantListEventHandler()

    ''' <summary>
    ''' This event will be raised after user clicks reconnect button
    ''' </summary>
    ''' <param name="BaseIds"></param>
    ''' <param name="BaseIps"></param>
    ''' <remarks></remarks>
    Public Delegate Sub SetEthernetbaseEventEventHandler(ByVal BaseIds As String, ByVal BaseIps As String)

    ''' <summary>
    ''' This event is raised, when one base comes online and all bases are online
    ''' </summary>
    Public Delegate Sub SQStartBaseInitilizationEventHandler()


    Public Delegate Sub SessionResumingEventEventHandler()

    ''' <summary>
    ''' This event would raised when monitor inference selection will be change
    ''' </summary>
    ''' <param name="IsEnabled">This will true then enable monitor inference</param>
    ''' <remarks></remarks>
    Public Delegate Sub MonitorInterferenceEventHandler(ByVal IsEnabled As Boolean)

    ''' <summary>
    ''' NoGridLayout is passed by reference here too, so a handler shares it with the code that
    ''' raised the event.
    ''' </summary>
    Public Delegate Sub PollSingleInitiatedEventEventHandler(QuestionIndex As Integer, SessionVotingRule As VotingRule, AnonymousPoll As Boolean, NoGridLayout As List(Of String))

    ''' <summary>
    ''' This event is raised to Initiate exsisting topics into new Pre-Poll 
    ''' </summary>
    ''' <param name="InitialsText"></param>
    ''' <param name="EditorNameText"></param>
    ''' <remarks></remarks>
    Public Delegate Sub OpenPreVoteEditModeEventEventHandler(InitialsText As String, EditorNameText As String)

    Public Delegate Sub AdhocPollingInitiatedEventEventHandler(SessionVotingRule As VotingRule)

    Public Delegate Sub ExitAppInitiatedEventEventHandler()

    Public Delegate Sub ReviewQuestionEventHandler(ByVal question As ElectionQuestion)
#End Region

End Class
