' Sets up the voting and elections screen of the AppScreen window. It creates a new VotingGrid,
' saves screenshot settings and builds the operator panel, then subscribes this window's handlers
' to events from both election app user controls, the main election control, the voting grid, the
' operator panel, the main window and the participant list view model. With the wiring in place,
' it loads stored settings through a new ElectionAppStateManager and pushes them into the
' controls. It then turns online features on or off according to cloud authentication. Finally it
' either offers to resume an earlier polling session or resets the session and restores topics and
' participants, and any exception is sent to HandleException.
Imports LockboxManager
Imports ProxyAwareComponents
Imports ElectionAppControlLibrary
Imports ElectionAppControlLibrary.ElectionAppEnums
Imports ScreenLibrary
Imports PollServiceLibrary
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels.Models
Imports CategoryGameAppControlLibrary
Imports CategoryGameAppControlLibrary.CategoryGameModels
Imports ScholarGameAppControlLibrary
Imports ScholarGameAppControlLibrary.ScholarGameModels
Imports SubscriptionModels
Imports ElectionAppControlLibrary.DataClasses
Imports System.Windows.Media.Effects
Imports ElectionAppControlLibrary.QuestionGridSettings
Imports System.Windows
Imports ScreenLibrary.Screens


Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Window

    ''' <summary>
    ''' Reads MyElectionAppUserControl, MyElectionMainAppUserControl, _RefMainWindow,
    ''' OperatorPanelViewModel, _MyLocalPollService and CommonComponents without null checks, so
    ''' they must already be set when this runs. Each subscription is a RemoveHandler followed by an
    ''' AddHandler of the same delegate. For standard events, removing a delegate that was never
    ''' added does nothing, so calling this method again leaves one subscription per pair rather
    ''' than stacking duplicates that would fire a handler twice.
    ''' </summary>
    Private Sub InitializeElection()
        ' The whole setup shares one Try. An exception at any step skips every step after it, so
        ' the later subscriptions, settings and session restore do not happen for that call.
        Try

            'Inclue common VotingGrid object
            VotingGrid = New VotingGrid

            ' VotingGrid was replaced just above, so the RemoveHandler calls on VotingGrid and its
            ' embedded control find nothing of this window's on the new instance. Pairing them
            ' with AddHandler still follows the same pattern as the other sources.
            SaveScreenShotSettings()
            ' Runs before the OperatorPanel subscriptions further down, which read OperatorPanel
            ' and its ElectionAppUserControl directly.
            InitializeOperatorPanel()

            'Listen on each user control
            For Each userControl In {MyElectionAppUserControl, VotingGrid.VotingGridElectionAppUserControl}
                ' The array literal holds exactly two controls: the main election app control and
                ' the one embedded in the voting grid. Each gets identical subscriptions, so an
                ' event raised from either copy reaches the same handler on this window.
                RemoveHandler userControl.ShowChartValueChanged, AddressOf ShowChartValueUpdate
                AddHandler userControl.ShowChartValueChanged, AddressOf ShowChartValueUpdate
                ' A voting rule change from either control goes to
                ' TransferTownVoteSettingsInReview. The main control's VotingRuleChanged event is
                ' wired separately further down to different handlers.
                RemoveHandler userControl.VotingRuleUpdateEvent, AddressOf TransferTownVoteSettingsInReview
                AddHandler userControl.VotingRuleUpdateEvent, AddressOf TransferTownVoteSettingsInReview

                ' The main election control's ExitAppInitiatedEvent is also bound to this handler
                ' further down, so there are three sources in total for exit.
                RemoveHandler userControl.ExitAppInitiatedEvent, AddressOf ElectionExitAppInitiatedEvent_Handler
                AddHandler userControl.ExitAppInitiatedEvent, AddressOf ElectionExitAppInitiatedEvent_Handler

                RemoveHandler userControl.GoToStartScreenInitiatedEvent, AddressOf ElectionGoToStartInitiatedEvent_Handler
                AddHandler userControl.GoToStartScreenInitiatedEvent, AddressOf ElectionGoToStartInitiatedEvent_Handler

                RemoveHandler userControl.ToggleSideBarEvent, AddressOf ToggleSideBarEvent_Handler
                AddHandler userControl.ToggleSideBarEvent, AddressOf ToggleSideBarEvent_Handler

                RemoveHandler userControl.ShowSideBarEvent, AddressOf ShowSideBarEvent_Handler
                AddHandler userControl.ShowSideBarEvent, AddressOf ShowSideBarEvent_Handler

                RemoveHandler userControl.AddAdhocPollQuestion, AddressOf AddAdhocPollQuestion_Handler
                AddHandler userControl.AddAdhocPollQuestion, AddressOf AddAdhocPollQuestion_Handler

                ' Recording and discarding local responses are paired, and both controls can raise
                ' either one. Both events end in handlers on this window.
                RemoveHandler userControl.RecordResponsesLocally, AddressOf RecordResponsesLocally
                AddHandler userControl.RecordResponsesLocally, AddressOf RecordResponsesLocally

                RemoveHandler userControl.DiscardLocallyRecordedResponses, AddressOf DiscardLocallyRecordedResponses
                AddHandler userControl.DiscardLocallyRecordedResponses, AddressOf DiscardLocallyRecordedResponses

                ' The event name and the handler name are spelled differently, and each is used as
                ' declared.
                RemoveHandler userControl.UpdateBlockedGroupPartcipants, AddressOf UpdateBlockedGroupParticipants
                AddHandler userControl.UpdateBlockedGroupPartcipants, AddressOf UpdateBlockedGroupParticipants

                RemoveHandler userControl.UpdateGridSizeEvent, AddressOf UpdateGridSize_Handler
                AddHandler userControl.UpdateGridSizeEvent, AddressOf UpdateGridSize_Handler

                RemoveHandler userControl.UpdateGridPageEvent, AddressOf UpdateGridPage_Handler
                AddHandler userControl.UpdateGridPageEvent, AddressOf UpdateGridPage_Handler

                ' Vote count and grid participant updates from either control share one handler
                ' each, regardless of which copy raised them.
                RemoveHandler userControl.VotesCountUpdated, AddressOf VotesCountUpdated_Handler
                AddHandler userControl.VotesCountUpdated, AddressOf VotesCountUpdated_Handler
                RemoveHandler userControl.UpdateGridParticipantsEvent, AddressOf UpdateGridParticipants_Handler
                AddHandler userControl.UpdateGridParticipantsEvent, AddressOf UpdateGridParticipants_Handler

                ' The same confirmation flag handler is also subscribed to the main control and
                ' called directly with the stored setting later in this method.
                RemoveHandler userControl.ClearResponseConfimationUpdatedEvent, AddressOf ClearResponseConfimationUpdatedEvent_Hanlder
                AddHandler userControl.ClearResponseConfimationUpdatedEvent, AddressOf ClearResponseConfimationUpdatedEvent_Hanlder

                RemoveHandler userControl.ApplyGridSettingsToAll, AddressOf ApplyGridSettingsToAllEvent_Handler
                AddHandler userControl.ApplyGridSettingsToAll, AddressOf ApplyGridSettingsToAllEvent_Handler

                RemoveHandler userControl.ApplyNoGridLayoutToAll, AddressOf ApplyNoGridLayoutToAllEvent_Handler
                AddHandler userControl.ApplyNoGridLayoutToAll, AddressOf ApplyNoGridLayoutToAllEvent_Handler

                RemoveHandler userControl.ShowToastMessage, AddressOf ShowToastMessage
                AddHandler userControl.ShowToastMessage, AddressOf ShowToastMessage

                'New Events
                RemoveHandler userControl.NoGridLayoutUpdated, AddressOf NoGridLayoutUpdated
                AddHandler userControl.NoGridLayoutUpdated, AddressOf NoGridLayoutUpdated

                ' Base reconnects from these two controls go to ReconnectBases. The main control's
                ' similarly named ReConnnectBases event goes to ReconnectBasesFromTownVotemain
                ' instead.
                RemoveHandler userControl.ReconnectBases, AddressOf ReconnectBases
                AddHandler userControl.ReconnectBases, AddressOf ReconnectBases

                ' Opening and closing polls online from either control map to the Townvote
                ' handlers.
                RemoveHandler userControl.OpenPollOnline, AddressOf OpenPollOnlineTownvote
                AddHandler userControl.OpenPollOnline, AddressOf OpenPollOnlineTownvote

                RemoveHandler userControl.ClosePollOnline, AddressOf ClosePollOnlineTownvote
                AddHandler userControl.ClosePollOnline, AddressOf ClosePollOnlineTownvote

                RemoveHandler userControl.ElectionQuestionPollingClosed, AddressOf ElectionQuestionPollingClosed_Handler
                AddHandler userControl.ElectionQuestionPollingClosed, AddressOf ElectionQuestionPollingClosed_Handler

                RemoveHandler userControl.UpdateAutoPreviewEvent, AddressOf UpdateAutoPreviewEvent_Handler
                AddHandler userControl.UpdateAutoPreviewEvent, AddressOf UpdateAutoPreviewEvent_Handler

                ' The operator panel's MyPreviewMouseWheelEvent is bound to this same handler
                ' after the loop, so wheel input from three sources ends in one method.
                RemoveHandler userControl.MyPreviewMouseWheelEvent, AddressOf ElectionAppUserControl_PreviewMouseWheel
                AddHandler userControl.MyPreviewMouseWheelEvent, AddressOf ElectionAppUserControl_PreviewMouseWheel

                RemoveHandler userControl.AdhocPropertiesUpdated, AddressOf SetOPeratorPanelAdhocProperties
                AddHandler userControl.AdhocPropertiesUpdated, AddressOf SetOPeratorPanelAdhocProperties

                RemoveHandler userControl.ResultsSelectedIndexUpdated, AddressOf ResultsSelectedIndexUpdatedHandler
                AddHandler userControl.ResultsSelectedIndexUpdated, AddressOf ResultsSelectedIndexUpdatedHandler


                ' ReSetOPanelSource also listens to OperatorPanel.ElectionAppUserControl below,
                ' giving three sources for this reset.
                RemoveHandler userControl.ResetSetOPSource, AddressOf ReSetOPanelSource
                AddHandler userControl.ResetSetOPSource, AddressOf ReSetOPanelSource


                RemoveHandler userControl.UpdateOPPage, AddressOf UpdateOPPage
                AddHandler userControl.UpdateOPPage, AddressOf UpdateOPPage

            Next

            ' PreviewKeyDown is a tunnelling WPF routed event, so this handler sees key presses on
            ' the voting grid before its child elements handle them.
            RemoveHandler VotingGrid.PreviewKeyDown, AddressOf HandleElectionKeyDownEvents_Handler
            AddHandler VotingGrid.PreviewKeyDown, AddressOf HandleElectionKeyDownEvents_Handler

            ' The handler is a method on MyElectionMainAppUserControl, not on this window. The
            ' AddressOf delegate captures that instance as it is at this moment.
            RemoveHandler VotingGrid.ShowVotingGridPopUp, AddressOf MyElectionMainAppUserControl.ShowPopup
            AddHandler VotingGrid.ShowVotingGridPopUp, AddressOf MyElectionMainAppUserControl.ShowPopup

            RemoveHandler VotingGrid.VotingGridScreenHidden, AddressOf ChangeQuestionReviewingState
            AddHandler VotingGrid.VotingGridScreenHidden, AddressOf ChangeQuestionReviewingState

            RemoveHandler VotingGrid.StopVotingVoting, AddressOf StopVoteConfirmationFromProjectorScreen
            AddHandler VotingGrid.StopVotingVoting, AddressOf StopVoteConfirmationFromProjectorScreen

            ' This is the one event where the grid's embedded control and MyElectionAppUserControl
            ' are wired to different handlers. The embedded control goes to the VG variant, and
            ' MyElectionAppUserControl's UpdateResultsDisplayAndChart goes to
            ' UpdateResultsDisplayAndChart_Handler.
            RemoveHandler VotingGrid.VotingGridElectionAppUserControl.UpdateResultsDisplayAndChart, AddressOf UpdateResultsDisplayAndChartVG_Handler
            AddHandler VotingGrid.VotingGridElectionAppUserControl.UpdateResultsDisplayAndChart, AddressOf UpdateResultsDisplayAndChartVG_Handler

            ' OperatorPanel is only reached here, after InitializeOperatorPanel, and is used
            ' without a null check.
            RemoveHandler OperatorPanel.ElectionAppUserControl.ResetSetOPSource, AddressOf ReSetOPanelSource
            AddHandler OperatorPanel.ElectionAppUserControl.ResetSetOPSource, AddressOf ReSetOPanelSource

            RemoveHandler OperatorPanel.MyPreviewMouseWheelEvent, AddressOf ElectionAppUserControl_PreviewMouseWheel
            AddHandler OperatorPanel.MyPreviewMouseWheelEvent, AddressOf ElectionAppUserControl_PreviewMouseWheel

            RemoveHandler MyElectionAppUserControl.UpdateResultsDisplayAndChart, AddressOf UpdateResultsDisplayAndChart_Handler
            AddHandler MyElectionAppUserControl.UpdateResultsDisplayAndChart, AddressOf UpdateResultsDisplayAndChart_Handler

            RemoveHandler MyElectionAppUserControl.SetCurrentQuestionsGrid, AddressOf setCurrentQuestionGridHandler
            AddHandler MyElectionAppUserControl.SetCurrentQuestionsGrid, AddressOf setCurrentQuestionGridHandler
            RemoveHandler MyElectionAppUserControl.OnGridSettingUpdated, AddressOf MyElectionMainAppUserControl.GridSettingsUpdated
            AddHandler MyElectionAppUserControl.OnGridSettingUpdated, AddressOf MyElectionMainAppUserControl.GridSettingsUpdated

            ' VotingRuleChanged has two subscribers, and a multicast event runs them in
            ' subscription order. On the first call the order is UpdateVotingRuleOnProjector, then
            ' LocallyStoreSettings. On a repeat call each is removed and re-added in the same
            ' sequence, so that order is kept.
            RemoveHandler MyElectionAppUserControl.VotingRuleChanged, AddressOf UpdateVotingRuleOnProjector
            AddHandler MyElectionAppUserControl.VotingRuleChanged, AddressOf UpdateVotingRuleOnProjector

            ' LocallyStoreSettings also receives VotingGridSettingsUpdated below, so both rule
            ' changes and grid setting changes go through the same storing method.
            RemoveHandler MyElectionAppUserControl.VotingRuleChanged, AddressOf LocallyStoreSettings
            AddHandler MyElectionAppUserControl.VotingRuleChanged, AddressOf LocallyStoreSettings

            ' These handlers are instance methods of OperatorPanelViewModel. AddressOf binds the
            ' object referenced at this moment, so a view model assigned later would not receive
            ' these events unless this method runs again.
            RemoveHandler MyElectionAppUserControl.VotingRuleStringUpdated, AddressOf OperatorPanelViewModel.SetVotingRule
            AddHandler MyElectionAppUserControl.VotingRuleStringUpdated, AddressOf OperatorPanelViewModel.SetVotingRule

            'Handles seperate instance of VG update
            RemoveHandler MyElectionAppUserControl.VotingStatusTextUpdated, AddressOf OperatorPanelViewModel.SetStatusTextPollingSummary
            ' The status text update comes only from MyElectionAppUserControl, not from the grid's
            ' embedded copy.
            AddHandler MyElectionAppUserControl.VotingStatusTextUpdated, AddressOf OperatorPanelViewModel.SetStatusTextPollingSummary

            RemoveHandler MyElectionAppUserControl.ResultTypeStringUpdated, AddressOf OperatorPanelViewModel.SetResultType
            AddHandler MyElectionAppUserControl.ResultTypeStringUpdated, AddressOf OperatorPanelViewModel.SetResultType

            ' As with VotingRuleChanged, the two subscribers run in subscription order. The
            ' settings are stored first, and then the operator view is updated.
            RemoveHandler MyElectionAppUserControl.VotingGridSettingsUpdated, AddressOf LocallyStoreSettings
            AddHandler MyElectionAppUserControl.VotingGridSettingsUpdated, AddressOf LocallyStoreSettings

            RemoveHandler MyElectionAppUserControl.VotingGridSettingsUpdated, AddressOf ApplyGridSettingsToOperatorView
            AddHandler MyElectionAppUserControl.VotingGridSettingsUpdated, AddressOf ApplyGridSettingsToOperatorView

            ' No grid and participant grid layouts for the projector each come from
            ' MyElectionAppUserControl only.
            RemoveHandler MyElectionAppUserControl.ApplyNoGridForProjector, AddressOf ApplyNoGridForProjector
            AddHandler MyElectionAppUserControl.ApplyNoGridForProjector, AddressOf ApplyNoGridForProjector

            RemoveHandler MyElectionAppUserControl.ApplyParticipantGridForProjector, AddressOf ApplyParticipantGridForProjector
            AddHandler MyElectionAppUserControl.ApplyParticipantGridForProjector, AddressOf ApplyParticipantGridForProjector

            RemoveHandler MyElectionAppUserControl.ResetOPOnToggle, AddressOf ResetOPOnToggle
            AddHandler MyElectionAppUserControl.ResetOPOnToggle, AddressOf ResetOPOnToggle

            ' The same ShowPopup target as the VotingGrid popup event, so popups from either
            ' source appear through the main election control.
            RemoveHandler MyElectionAppUserControl.ShowVotingGridPopUp, AddressOf MyElectionMainAppUserControl.ShowPopup
            AddHandler MyElectionAppUserControl.ShowVotingGridPopUp, AddressOf MyElectionMainAppUserControl.ShowPopup

            'Response monutoring for the projector app
            RemoveHandler MyElectionAppUserControl.ResponseMonitoringEvent, AddressOf ResponseMonitoringHandler
            ' The monitoring event and its reset event are paired, and both come from
            ' MyElectionAppUserControl only.
            AddHandler MyElectionAppUserControl.ResponseMonitoringEvent, AddressOf ResponseMonitoringHandler

            RemoveHandler MyElectionAppUserControl.ResponseMonitoringResetEvent, AddressOf ResponseMonitoringResetHandler
            AddHandler MyElectionAppUserControl.ResponseMonitoringResetEvent, AddressOf ResponseMonitoringResetHandler

            RemoveHandler MyElectionAppUserControl.SortingUpdate, AddressOf SetSortingEnabled
            AddHandler MyElectionAppUserControl.SortingUpdate, AddressOf SetSortingEnabled


            ' From here on the subscriptions attach to MyElectionMainAppUserControl, covering
            ' session resume, hybrid and online sessions, speaker queue, previews and saving.
            RemoveHandler MyElectionMainAppUserControl.SessionResumingEvent, AddressOf SessionResumingEvent_Handler
            AddHandler MyElectionMainAppUserControl.SessionResumingEvent, AddressOf SessionResumingEvent_Handler

            ' Session resume confirmation is handled through this event. The popup is opened later
            ' in this method by ShowResumeSessionConfirmationPopup.
            RemoveHandler MyElectionMainAppUserControl.RestorePreviousStateConfirmation, AddressOf RestorePreviousStateConfirmation_EventHandler
            AddHandler MyElectionMainAppUserControl.RestorePreviousStateConfirmation, AddressOf RestorePreviousStateConfirmation_EventHandler

            RemoveHandler MyElectionMainAppUserControl.GetGlobalListColumnsMetaData, AddressOf GetGlobalListColumnsMetaData_EventHandler
            AddHandler MyElectionMainAppUserControl.GetGlobalListColumnsMetaData, AddressOf GetGlobalListColumnsMetaData_EventHandler

            RemoveHandler MyElectionMainAppUserControl.globalListColumnsMetadataUpdateEvent, AddressOf UpdateGlobalListColumnsMetaData_EventHandler
            AddHandler MyElectionMainAppUserControl.globalListColumnsMetadataUpdateEvent, AddressOf UpdateGlobalListColumnsMetaData_EventHandler

            RemoveHandler MyElectionMainAppUserControl.StartHybridSession, AddressOf StartHybridSession_clicked
            AddHandler MyElectionMainAppUserControl.StartHybridSession, AddressOf StartHybridSession_clicked

            RemoveHandler MyElectionMainAppUserControl.OpenPreVoteEditModeEvent, AddressOf OpenPreVoteEditModeEvent_Handler
            AddHandler MyElectionMainAppUserControl.OpenPreVoteEditModeEvent, AddressOf OpenPreVoteEditModeEvent_Handler

            RemoveHandler MyElectionMainAppUserControl.StopHybridSession, AddressOf StopHybridSession_clicked
            AddHandler MyElectionMainAppUserControl.StopHybridSession, AddressOf StopHybridSession_clicked

            RemoveHandler MyElectionMainAppUserControl.ResetOperatorPanelOflineParticipantList, AddressOf ResetOperatorPanelOflineParticipantList
            AddHandler MyElectionMainAppUserControl.ResetOperatorPanelOflineParticipantList, AddressOf ResetOperatorPanelOflineParticipantList

            ' Exceptions raised by the main control reach the same HandleException that this
            ' method's Catch block calls.
            RemoveHandler MyElectionMainAppUserControl.HandleExceptions, AddressOf HandleException
            AddHandler MyElectionMainAppUserControl.HandleExceptions, AddressOf HandleException

            'Speaker queue for a single vote
            RemoveHandler MyElectionMainAppUserControl.SQStartBaseInitilization, AddressOf InitializeSQElectionPolling
            ' The speaker queue setup, clearing and online start events are grouped here. Each
            ' handler lives on this window.
            AddHandler MyElectionMainAppUserControl.SQStartBaseInitilization, AddressOf InitializeSQElectionPolling

            RemoveHandler MyElectionMainAppUserControl.ClearAllSpeakerQueueResponses, AddressOf RemoveAllSpeakerQueueResponses
            AddHandler MyElectionMainAppUserControl.ClearAllSpeakerQueueResponses, AddressOf RemoveAllSpeakerQueueResponses

            RemoveHandler MyElectionMainAppUserControl.StartOnlineSpeakerQueue, AddressOf StartOnlineSpeakerQueue
            AddHandler MyElectionMainAppUserControl.StartOnlineSpeakerQueue, AddressOf StartOnlineSpeakerQueue

            RemoveHandler MyElectionMainAppUserControl.PollSingleInitiatedEvent, AddressOf PollSingleInitiatedEvent_ElectionPolling
            AddHandler MyElectionMainAppUserControl.PollSingleInitiatedEvent, AddressOf PollSingleInitiatedEvent_ElectionPolling

            RemoveHandler MyElectionMainAppUserControl.ReviewQuestion, AddressOf ReviewQuestionEvent_Handler
            AddHandler MyElectionMainAppUserControl.ReviewQuestion, AddressOf ReviewQuestionEvent_Handler

            RemoveHandler MyElectionMainAppUserControl.HidePreview, AddressOf HidePreview_Handler
            AddHandler MyElectionMainAppUserControl.HidePreview, AddressOf HidePreview_Handler


            ' Shares ElectionExitAppInitiatedEvent_Handler with both election app user controls
            ' above.
            RemoveHandler MyElectionMainAppUserControl.ExitAppInitiatedEvent, AddressOf ElectionExitAppInitiatedEvent_Handler
            AddHandler MyElectionMainAppUserControl.ExitAppInitiatedEvent, AddressOf ElectionExitAppInitiatedEvent_Handler

            RemoveHandler MyElectionMainAppUserControl.AdhocPollingInitiatedEvent, AddressOf AdhocPollingInitiatedEvent_Handler
            AddHandler MyElectionMainAppUserControl.AdhocPollingInitiatedEvent, AddressOf AdhocPollingInitiatedEvent_Handler

            'C01862-Tutorial button in townvote
            RemoveHandler MyElectionMainAppUserControl.ShowTutorial, AddressOf TutorialBtn_Click
            AddHandler MyElectionMainAppUserControl.ShowTutorial, AddressOf TutorialBtn_Click

            RemoveHandler MyElectionMainAppUserControl.HideTutorial, AddressOf HidePopup
            AddHandler MyElectionMainAppUserControl.HideTutorial, AddressOf HidePopup

            RemoveHandler MyElectionMainAppUserControl.MainSideBarSettingsChanged, AddressOf MainSideBarSettingsChangedHandler
            AddHandler MyElectionMainAppUserControl.MainSideBarSettingsChanged, AddressOf MainSideBarSettingsChangedHandler

            'Screen layout
            RemoveHandler MyElectionMainAppUserControl.InitializeSpeakerQueueForSeprateScreen, AddressOf InitializeSpeakerQueueForSeprateScreenHandler
            AddHandler MyElectionMainAppUserControl.InitializeSpeakerQueueForSeprateScreen, AddressOf InitializeSpeakerQueueForSeprateScreenHandler

            RemoveHandler MyElectionMainAppUserControl.ParticipantsListUpdated, AddressOf SaveParticipantsData
            AddHandler MyElectionMainAppUserControl.ParticipantsListUpdated, AddressOf SaveParticipantsData

            RemoveHandler MyElectionMainAppUserControl.SetSessionStateEvent, AddressOf SetSessionStateEvent_Handler
            AddHandler MyElectionMainAppUserControl.SetSessionStateEvent, AddressOf SetSessionStateEvent_Handler

            'Offline support
            RemoveHandler MyElectionMainAppUserControl.OfflineSupportUpdateEvent, AddressOf OfflineSupportUpdateEvent_Handler
            AddHandler MyElectionMainAppUserControl.OfflineSupportUpdateEvent, AddressOf OfflineSupportUpdateEvent_Handler

            RemoveHandler MyElectionMainAppUserControl.SetCountdownSettingsEvent, AddressOf SetCountdownSettingsEvent_Handler
            AddHandler MyElectionMainAppUserControl.SetCountdownSettingsEvent, AddressOf SetCountdownSettingsEvent_Handler

            RemoveHandler MyElectionMainAppUserControl.OnSaveAnswerTextSettings, AddressOf SaveAnswerOptionSettings
            AddHandler MyElectionMainAppUserControl.OnSaveAnswerTextSettings, AddressOf SaveAnswerOptionSettings

            RemoveHandler MyElectionMainAppUserControl.HandleAKeyDownEvent, AddressOf HandleElectionAKeyDownEvents_Handler
            AddHandler MyElectionMainAppUserControl.HandleAKeyDownEvent, AddressOf HandleElectionAKeyDownEvents_Handler

            RemoveHandler MyElectionMainAppUserControl.SessionNameChanged, AddressOf SessionNameChanged
            AddHandler MyElectionMainAppUserControl.SessionNameChanged, AddressOf SessionNameChanged

            ' The main control's reconnect event uses a separate handler from the ReconnectBases
            ' event of the two election app user controls.
            RemoveHandler MyElectionMainAppUserControl.ReConnnectBases, AddressOf ReconnectBasesFromTownVotemain
            AddHandler MyElectionMainAppUserControl.ReConnnectBases, AddressOf ReconnectBasesFromTownVotemain

            'save data
            RemoveHandler MyElectionMainAppUserControl.SaveAgainQuestionDataForReports, AddressOf SaveAgainQuestionDataForReports_handler
            AddHandler MyElectionMainAppUserControl.SaveAgainQuestionDataForReports, AddressOf SaveAgainQuestionDataForReports_handler

            RemoveHandler MyElectionMainAppUserControl.InitiatePreVoteEvent, AddressOf InitiatePreVote_handler
            AddHandler MyElectionMainAppUserControl.InitiatePreVoteEvent, AddressOf InitiatePreVote_handler

            ' Also subscribed from both election app user controls in the loop.
            RemoveHandler MyElectionMainAppUserControl.ClearResponseConfimationUpdatedEvent, AddressOf ClearResponseConfimationUpdatedEvent_Hanlder
            AddHandler MyElectionMainAppUserControl.ClearResponseConfimationUpdatedEvent, AddressOf ClearResponseConfimationUpdatedEvent_Hanlder

            RemoveHandler MyElectionMainAppUserControl.PreviewQuestionGrid, AddressOf PreviewElectionQuestionEvent_Handler
            AddHandler MyElectionMainAppUserControl.PreviewQuestionGrid, AddressOf PreviewElectionQuestionEvent_Handler

            RemoveHandler MyElectionMainAppUserControl.PreviewQuestionSettings, AddressOf PreviewQuestionSettingsEvent_Handler
            AddHandler MyElectionMainAppUserControl.PreviewQuestionSettings, AddressOf PreviewQuestionSettingsEvent_Handler


            ' Toasts from the main control and from both election app user controls end in the
            ' same ShowToastMessage.
            RemoveHandler MyElectionMainAppUserControl.ShowToastMessage, AddressOf ShowToastMessage
            AddHandler MyElectionMainAppUserControl.ShowToastMessage, AddressOf ShowToastMessage

            'C02276-open reports view
            RemoveHandler MyElectionMainAppUserControl.ShowReportsView, AddressOf ShowReportsView
            AddHandler MyElectionMainAppUserControl.ShowReportsView, AddressOf ShowReportsView

            RemoveHandler MyElectionMainAppUserControl.ManualMemoryCleanupRequested, AddressOf ManualMemoryCleanupRequested_Handler
            AddHandler MyElectionMainAppUserControl.ManualMemoryCleanupRequested, AddressOf ManualMemoryCleanupRequested_Handler

            'creation of parrticipant group
            RemoveHandler MyElectionMainAppUserControl.CreateParticipantGroup, AddressOf CreateParticipantGroup
            AddHandler MyElectionMainAppUserControl.CreateParticipantGroup, AddressOf CreateParticipantGroup

            ' Start and stop of the online session are subscribed a few lines apart. Both go to
            ' Townvote-specific handlers on this window.
            RemoveHandler MyElectionMainAppUserControl.StartOnlineSession, AddressOf StartTownvoteOnlineSession
            AddHandler MyElectionMainAppUserControl.StartOnlineSession, AddressOf StartTownvoteOnlineSession

            RemoveHandler MyElectionMainAppUserControl.ShowOperator, AddressOf ShowOperator
            AddHandler MyElectionMainAppUserControl.ShowOperator, AddressOf ShowOperator

            RemoveHandler MyElectionMainAppUserControl.MonitorInterference, AddressOf MonitorInterference
            AddHandler MyElectionMainAppUserControl.MonitorInterference, AddressOf MonitorInterference

            RemoveHandler MyElectionMainAppUserControl.StopOnlineSession, AddressOf StopTownvoteOnlineSession
            AddHandler MyElectionMainAppUserControl.StopOnlineSession, AddressOf StopTownvoteOnlineSession

            RemoveHandler MyElectionMainAppUserControl.UpdateTopicsLocally, AddressOf UpdateTopicsLocally
            AddHandler MyElectionMainAppUserControl.UpdateTopicsLocally, AddressOf UpdateTopicsLocally

            RemoveHandler MyElectionMainAppUserControl.ResumeSessionResponseReceived, AddressOf ResumeSession
            AddHandler MyElectionMainAppUserControl.ResumeSessionResponseReceived, AddressOf ResumeSession


            RemoveHandler MyElectionMainAppUserControl.SetEthernetbaseEvent, AddressOf SetEthernetBases_Handler
            AddHandler MyElectionMainAppUserControl.SetEthernetbaseEvent, AddressOf SetEthernetBases_Handler

            ' The only subscription on _RefMainWindow. It must be non-null here, or the Catch
            ' block takes over and the remaining setup is skipped.
            RemoveHandler _RefMainWindow.BackToAgendaEvent, AddressOf BackToAgendaEvent_Handler
            AddHandler _RefMainWindow.BackToAgendaEvent, AddressOf BackToAgendaEvent_Handler


            ' The view model reference is copied from the main control before subscribing to it.
            ' The handlers below bind to this instance, so they follow the main control's view
            ' model as it is at this moment.
            ElectionParticipantListViewModel = MyElectionMainAppUserControl.ElectionParticipantListViewModel

            'Handle events for online participant group
            RemoveHandler ElectionParticipantListViewModel.GetParticipantGroups, AddressOf GetParticipantGroups
            AddHandler ElectionParticipantListViewModel.GetParticipantGroups, AddressOf GetParticipantGroups

            RemoveHandler ElectionParticipantListViewModel.GetParticipantGroup, AddressOf GetParticipantGroup
            AddHandler ElectionParticipantListViewModel.GetParticipantGroup, AddressOf GetParticipantGroup

            RemoveHandler ElectionParticipantListViewModel.SyncOnlineParticipants, AddressOf SyncOnlineParticipants
            AddHandler ElectionParticipantListViewModel.SyncOnlineParticipants, AddressOf SyncOnlineParticipants

            ' Setting a participant group triggers ResumeOngoingSession, so choosing a group can
            ' lead into resuming a session.
            RemoveHandler ElectionParticipantListViewModel.ParticipantGroupSet, AddressOf ResumeOngoingSession
            AddHandler ElectionParticipantListViewModel.ParticipantGroupSet, AddressOf ResumeOngoingSession

            ' Online and offline participant sorting are wired to separate column setters.
            RemoveHandler ElectionParticipantListViewModel.SortOnlineParticipants, AddressOf SetOnlineSortingColumn
            AddHandler ElectionParticipantListViewModel.SortOnlineParticipants, AddressOf SetOnlineSortingColumn

            RemoveHandler ElectionParticipantListViewModel.SortOfflineParticipants, AddressOf SetOfflineSortingColumn
            AddHandler ElectionParticipantListViewModel.SortOfflineParticipants, AddressOf SetOfflineSortingColumn

            'Offline support
            RemoveHandler ElectionParticipantListViewModel.SetOfflineSupportEvent, AddressOf SetOfflineSupportEvent_Handler
            AddHandler ElectionParticipantListViewModel.SetOfflineSupportEvent, AddressOf SetOfflineSupportEvent_Handler

            'Set the right properties to the ElectionAppUserControl and MainLayout
            MyElectionAppUserControl.SetAppName("Voting & Elections")

            ' Both election app user controls get the same display name, so the main view and the
            ' grid copy show identical titles.
            VotingGrid.VotingGridElectionAppUserControl.SetAppName("Voting & Elections")

            ' The operator view is made visible before the state manager is created and settings
            ' are loaded.
            ElectionOperatorView.Visibility = Visibility.Visible

            ' Demo mode is copied from _IsDemoMode to all three controls, so they agree on it.
            MyElectionMainAppUserControl.IsDemoMode = _IsDemoMode
            MyElectionAppUserControl.IsDemoMode = _IsDemoMode
            VotingGrid.VotingGridElectionAppUserControl.IsDemoMode = _IsDemoMode

            ' A new state manager is built on every call from the local poll service, the lockbox
            ' manager, the logger and the local subscription key. Every stored setting and the
            ' session state below are read through it, so it must exist before those reads.
            _ElectionAppStateManager = New ElectionAppStateManager(_MyLocalPollService, CommonComponents.MyLockboxManager, _Loger, CommonComponents.MyLocalCredential.SubscriptionKey)

            'defines custom answer texts
            SetElectionsCustomAnswersText()

            'Set the town grid session name
            MyElectionMainAppUserControl.TownVoteSessionName = _ElectionAppStateManager.GetSessionName()

            ' The main sidebar settings are read once into a local variable, and several of their
            ' values are applied from it below.
            Dim mainSidebarSettings = _ElectionAppStateManager.GetMainSidebarSettings()

            ' The separate voting grid setting decides whether the projector view is enabled.
            IsProjectorViewEnabled = mainSidebarSettings.SeperateVotingGrid

            MyElectionMainAppUserControl.ApplyMainSidebarSettings(mainSidebarSettings)
            ' Calls the confirmation handler directly with the stored value. The flag then takes
            ' effect at startup instead of waiting for a control to raise the event.
            ClearResponseConfimationUpdatedEvent_Hanlder(mainSidebarSettings.ConfirmClearResponse)

            'Apply side bar settings on MyElectionAppUserControl
            MyElectionAppUserControl.ApplyVotingGridSidebarSettings(_ElectionAppStateManager.GetVotingGridSettings())

            ' Each control receives the result of its own GetVotingGridSettings call, so both
            ' start from the same stored grid settings.
            VotingGrid.VotingGridElectionAppUserControl.ApplyVotingGridSidebarSettings(_ElectionAppStateManager.GetVotingGridSettings())
            'Also enable updating the settings in MyElectionAppUserControl
            MyElectionAppUserControl.UpdateSettingsLocally = True

            ' Restore session and topic type grid settings are applied to the main control only.
            MyElectionMainAppUserControl.ApplyRestoreSessionSettings(_ElectionAppStateManager.GetRestoreSessionSettings())
            MyElectionMainAppUserControl.ApplyTopicTypeGridSettings(_ElectionAppStateManager.GetTopicTypeGridSettings())

            ' When cloud credentials are not authenticated, online features are disabled straight
            ' away. ConfirmOnlineFeaturesTownvote then runs on a thread-pool task that is not
            ' awaited, so the session state checks below go ahead without waiting for it.
            If Not CommonComponents.MyCloudCredential.IsAuthenticated Then
                MyElectionMainAppUserControl.DisableOnlineFeatures()
                Task.Run(AddressOf ConfirmOnlineFeaturesTownvote)
            Else
                MyElectionMainAppUserControl.EnableOnlineFeatures()
            End If

            ' The stored polling session state decides between offering a resume and starting
            ' fresh.
            Dim sessionState = _ElectionAppStateManager.GetPollingSessionState()

            ' A resume is offered only when the state exists, some polling has happened or is in
            ' progress, and Status is NotStarted. For example, HasPolled True with Status
            ' NotStarted enters this branch. Any other Status, or both flags False, goes to the
            ' reset branch.
            If sessionState IsNot Nothing AndAlso (sessionState.HasPolled OrElse sessionState.IsPollingProgress) AndAlso sessionState.Status = SessionStatus.NotStarted Then

                ' An online resume needs three things: the session type is Online, there is an
                ' internet connection, and the polling hub reports the join key's session as
                ' running. An Online session with no connection fails this test and also fails the
                ' Hybrid and Offline tests, so it falls through to restoring the lists without a
                ' popup.
                If sessionState.Type = SessionTypeEnum.Online AndAlso IsConnectedToInternet() AndAlso CommonComponents.PollingHubService.IsSessionRunning(CommonComponents.MyCloudCredential.JoinAccessKey) Then
                    MyElectionMainAppUserControl.ShowResumeSessionConfirmationPopup(SessionTypeEnum.Online)
                ElseIf sessionState.Type = SessionTypeEnum.Hybrid Then
                    MyElectionMainAppUserControl.ShowResumeSessionConfirmationPopup(SessionTypeEnum.Hybrid)
                ElseIf sessionState.Type = SessionTypeEnum.Offline Then
                    MyElectionMainAppUserControl.ShowResumeSessionConfirmationPopup(SessionTypeEnum.Offline)
                Else
                    ' Reached when the session type is Online but the connection or the
                    ' running-session check fails, or when the type matches none of the three
                    ' cases.
                    RestoreTopicAndParticipantList()
                End If

                ' Runs after every branch above, whether or not a popup was shown, so the stored
                ' session state is always applied in the resume path.
                SetSessionState(sessionState)
            Else
                ' In the fresh start path, the session state is reset before topics and
                ' participants are restored.
                ResetSessionState()
                RestoreTopicAndParticipantList()
            End If

            'Conseus voting event handeler
            ConfigureVoteFinalizationHooks()
            ' Called last, after vote finalization hooks are configured and all settings and
            ' session state have been applied.
            SetActiveElectionAppUserControl()

        Catch ex As Exception
            ' The method name is passed as context, so logged failures identify this setup step.
            HandleException(ex, "InitializeElection()")
        End Try

    End Sub

End Class
End Namespace
