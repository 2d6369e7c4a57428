' Holds the state and outward wiring of a WPF UserControl partial class whose behaviour is written
' in other parts of the same class. The control talks to its host mainly through more than fifty
' public events, each with its own delegate type. It keeps session and screen state in fields:
' view models, visibility and mode flags, sort settings, and names or items held between user
' actions. It also holds Friend WithEvents references to named XAML elements: sidebar buttons,
' settings expanders and check boxes, and many popup panels. Fields that have a New or literal
' initializer get their values when an instance is constructed; every other reference field starts
' as Nothing.
Imports System.ComponentModel
Imports System.Windows.Media
Imports ElectionAppControlLibrary.HardwarePollingManager
Imports ElectionAppControlLibrary.HardwarePollingManager.FirmwareManagerIntegration
Imports Newtonsoft.Json
Imports PollingHub

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated>
Partial Public Class MainLayout
    Inherits System.Windows.Controls.UserControl
    Implements INotifyPropertyChanged, System.Windows.Markup.IComponentConnector
    ''' <summary>
    ''' Implementing INotifyPropertyChanged lets WPF bindings subscribe here, so a bound property
    ''' backed by one of the private fields below updates the screen only if PropertyChanged is
    ''' raised after the field changes.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' RaiseEvent on an event that has no attached handler does nothing and throws nothing, so any
    ''' work these events hand to the host is silently skipped until the host subscribes.
    ''' </summary>
    Public Event SessionNameChanged As SessionNameChangedEventHandler
    Public Event ClearAllSpeakerQueueResponses As ClearAllSpeakerQueueResponsesEventHandler
    Public Event HandleExceptions As HandleExceptionsEventHandler
    Public Event ResetOperatorPanelOflineParticipantList As ResetOperatorPanelOflineParticipantListEventHandler
    Public Event ReConnnectBases As ReConnnectBasesEventHandler
    Public Event SessionResumingEvent As SessionResumingEventEventHandler
    Public Event SaveAgainQuestionDataForReports As SaveAgainQuestionDataForReportsEventHandler
    Public Event InitializeSpeakerQueueForSeprateScreen As InitializeSpeakerQueueForSeprateScreenEventHandler
    Public Event OpenPreVoteEditModeEvent As OpenPreVoteEditModeEventEventHandler
    Public Event globalListColumnsMetadataUpdateEvent As globalListColumnsMetadataUpdateEventEventHandler
    Public Event OfflineSupportUpdateEvent As OfflineSupportUpdateEventEventHandler
    Public Event SetCountdownSettingsEvent As SetCountdownSettingsEventEventHandler
    Public Event GetGlobalListColumnsMetaData As GetGlobalListColumnsMetaDataEventHandler
    Public Event HandleAKeyDownEvent As HandleAKeyDownEventEventHandler
    ''' <summary>
    ''' Three variants of the same message, one each for ad hoc polling, the speaker queue and an
    ''' ordinary polling session, so the caller picks the text that matches the mode being started.
    ''' </summary>
    Private Const PARTICIPANT_LIST_NOT_FOUND_ADHOC As String = "There is NO participant list. Please add participants before starting adhoc polling."
    Private Const PARTICIPANT_LIST_NOT_FOUND_SPEAKERS As String = "There is NO participant list. Please add participants before starting speaker queue."
    Private Const PARTICIPANT_LIST_NOT_FOUND_SIMPLE As String = "There is NO participant list. Please add participants before starting polling session."
    ''' <summary>
    ''' Three key strings that differ only in their last digit. Being Private Const, they are
    ''' visible only inside this partial class and are substituted into each place that uses them.
    ''' </summary>
    Private Const ANSWER_TEXT_1_KEY As String = "TownvoteCustomAnswerText1"
    Private Const ANSWER_TEXT_2_KEY As String = "TownvoteCustomAnswerText2"
    Private Const ANSWER_TEXT_3_KEY As String = "TownvoteCustomAnswerText3"
    ''' <summary>
    ''' Fixed display strings for the two speaking positions; changing the wording here changes
    ''' every place in the class that uses them.
    ''' </summary>
    Private Const SPEAK_IN_FAVOR As String = "Speak In Favor"
    Private Const SPEAK_IN_OPPOSE As String = "Speak In Opposition"

    ''' <summary>
    ''' Public and uninitialized, so it is Nothing until some code assigns a question; readers must
    ''' handle that case.
    ''' </summary>
    Public CurrentQuestion As ElectionQuestion

    ''' <summary>
    ''' Starts True, so the ignore-non-voter choice counts as on until a value is recorded.
    ''' </summary>
    Public LastUsedIgnoreNonVoter As Boolean = True
    ''' <summary>
    ''' Default session name used until other code replaces it; the ampersand is part of the literal
    ''' text.
    ''' </summary>
    Public TownVoteSessionName As String = "Voting & Elections"
    ''' <summary>
    ''' Neither list is created here, so both are Nothing until assigned, and enumerating one before
    ''' that throws NullReferenceException.
    ''' </summary>
    Public motionNamesList As List(Of String)
    Public secondNamesList As List(Of String)
    ''' <summary>
    ''' Shared, so one value is seen by every MainLayout instance; it is a different field from the
    ''' instance field SideBarSetting declared below.
    ''' </summary>
    Private Shared _SideBarSettings As MainSidebarSettings
    Private _IsDemoMode As Boolean
    Private _IsPopupShown As Boolean
    ''' <summary>
    ''' Starts True while the participants flag starts False, so a new instance counts as being on
    ''' the agenda screen.
    ''' </summary>
    Private _IsAgendaScreen As Boolean = True
    Private _IsParticipantsScreen As Boolean
    ''' <summary>
    ''' Unlike the view models created with New below, this one and _SpeakerQueueViewModel start as
    ''' Nothing until assigned.
    ''' </summary>
    Private _QuestionViewModel As QuestionViewModel
    ''' <summary>
    '''  flag to indicate that the user is previewing the selected topic in Topic Review Mode
    ''' </summary>
    Private _IsPreviewingTopic As Boolean

    ''' <summary>
    ''' Public Long counter that starts at 0; any caller in or out of the class can change it.
    ''' </summary>
    Public TipCount As Long
    Private _SpeakerQueueViewModel As SpeakerQueueViewModel

    ''' <summary>
    ''' The doubled name refers to the type HardwarePollingManager inside the imported
    ''' HardwarePollingManager container; the field stays Nothing until assigned.
    ''' </summary>
    Private MyHardwarePollingManager As HardwarePollingManager.HardwarePollingManager
    Private _currentQuestionIndex As Integer

    Private _currentPollingMode As PollingType
    ''' <summary>
    ''' These three fields use New initializers, which VB runs after the base UserControl
    ''' constructor and before the rest of this class's constructor, so they are never Nothing at
    ''' the start.
    ''' </summary>
    Private _ElectionParticipantListViewModel As New ElectionParticipantListViewModel
    Private _SessionVotingRule As New VotingRule
    Private _TopicActions As New TopicActionsViewModel
    ''' <summary>
    ''' Public instance field of the same type as the Shared _SideBarSettings; assigning one does
    ''' not change the other.
    ''' </summary>
    Public SideBarSetting As MainSidebarSettings
    Public Event SQStartBaseInitilization As SQStartBaseInitilizationEventHandler
    Public Event PollSingleInitiatedEvent As PollSingleInitiatedEventEventHandler
    Public Event AdhocPollingInitiatedEvent As AdhocPollingInitiatedEventEventHandler
    Public Event ExitAppInitiatedEvent As ExitAppInitiatedEventEventHandler
    Public Event SaveData As SaveDataEventHandler
    Public Event ShowTutorial As ShowTutorialEventHandler
    Public Event HideTutorial As HideTutorialEventHandler
    Public Event OnSaveAnswerTextSettings As OnSaveAnswerTextSettingsEventHandler
    Public Event ReviewQuestion As ReviewQuestionEventHandler
    Public Event HidePreview As HidePreviewEventHandler
    Public Event PreviewQuestionSettings As PreviewQuestionSettingsEventHandler
    Public Event RestorePreviousStateConfirmation As RestorePreviousStateConfirmationEventHandler
    Public Event ShowToastMessage As ShowToastMessageEventHandler
    Public Event ClearResponseConfimationUpdatedEvent As ClearResponseConfimationUpdatedEventEventHandler
    Public Event VoteConfimationUpdatedEvent As VoteConfimationUpdatedEventEventHandler
    Public Event PreviewQuestionGrid As PreviewQuestionGridEventHandler
    Public Event ShowReportsView As ShowReportsViewEventHandler
    Public Event GetOnlineParticipantGroupsCmd As GetOnlineParticipantGroupsCmdEventHandler
    Public Event CreateParticipantGroup As CreateParticipantGroupEventHandler
    Public Event StartOnlineSession As StartOnlineSessionEventHandler
    Public Event StartHybridSession As StartHybridSessionEventHandler
    Public Event StopHybridSession As StopHybridSessionEventHandler
    Public Event ShowOperator As ShowOperatorEventHandler
    Public Event MonitorInterference As MonitorInterferenceEventHandler
    Public Event StopOnlineSession As StopOnlineSessionEventHandler
    Public Event UpdateTopicsLocally As UpdateTopicsLocallyEventHandler
    Public Event ResumeSessionResponseReceived As ResumeSessionResponseReceivedEventHandler
    Public Event MainSideBarSettingsChanged As MainSideBarSettingsChangedEventHandler
    Public Event OpenVote As OpenVoteEventHandler
    Public Event ResetVotingQuestion As ResetVotingQuestionEventHandler
    Public Event ClearResponses As ClearResponsesEventHandler
    Public Event ParticipantsListUpdated As ParticipantsListUpdatedEventHandler
    Public Event SetSessionStateEvent As SetSessionStateEventEventHandler
    Public Event StartOnlineSpeakerQueue As StartOnlineSpeakerQueueEventHandler
    Public Event InitiatePreVoteEvent As InitiatePreVoteEventEventHandler
    Public Event SetEthernetbaseEvent As SetEthernetbaseEventEventHandler
    Public Event ManualMemoryCleanupRequested As ManualMemoryCleanupRequestedEventHandler ' Manual trigger button click
    ''' <summary>
    ''' Instance fields such as these keep their values between event handler calls, so an item or
    ''' popup type stored when a confirmation is shown is still there when the answer is handled,
    ''' unless code clears it.
    ''' </summary>
    Private questionToBeDeleted As ElectionQuestion
    Private CurrentPopupType As ElectionAppEnums.MainLayoutPopupType
    'Offline Fields
    Private _OfflineSupport As Boolean
    ''' <summary>
    ''' Both column names start as Nothing, meaning no sort column has been recorded yet.
    ''' </summary>
    Private _SortingOnlineColumn As String
    Private _SortingOfflineColumn As String
    ''' <summary>
    ''' ListSortDirection defaults to Ascending, its zero value, so online sorting reads as
    ''' ascending until set. No matching direction field exists for the offline column.
    ''' </summary>
    Private _SortOnlineDirection As System.ComponentModel.ListSortDirection
    Private CurrentParticipant As PollModels.GridParticipant
    ''' <summary>
    ''' Public flags that start False; code outside the class can set them directly, bypassing any
    ''' logic in this class.
    ''' </summary>
    Public OnlineSession As Boolean
    Public IsOnlineSpeakerQueue As Boolean
    'Add new slide count
    Private slidesCount As Integer
    Private DisableOnlineSession As Boolean
    ''' <summary>
    ''' Declared with no As clause, so this field and preVoteEditMode, typeToImport and onStart are
    ''' Object, and their uses are late-bound under Option Strict Off.
    ''' </summary>
    Private _DeletedCategory
    Private preVoteEditMode
    ''' <summary>
    ''' Starts as Nothing until a session name is stored for closing.
    ''' </summary>
    Private sessionToClose As String

    Private typeToImport
    Private onStart

    ''' <summary>
    ''' Friend makes these element references visible anywhere in the assembly. WithEvents lets
    ''' Handles clauses in this class attach handlers, and assigning a new object to one of these
    ''' fields moves those handlers from the old object to the new one.
    ''' </summary>
    Friend WithEvents LeftMenuColumn As System.Windows.Controls.ColumnDefinition
    Friend WithEvents RighttContentColumn As System.Windows.Controls.ColumnDefinition
    Friend WithEvents ContainerView As System.Windows.Controls.Grid
    Friend WithEvents PresentorScreenContentArea As System.Windows.Controls.Grid
    Friend WithEvents LeftMenuContent As System.Windows.Controls.Grid
    Friend WithEvents SettingsPopup As System.Windows.Controls.Image
    Friend WithEvents BtnQuestionList As System.Windows.Controls.Button
    Friend WithEvents BtnParticipantList As System.Windows.Controls.Button
    Friend WithEvents BtnReports As System.Windows.Controls.Button
    Friend WithEvents SettingsExpanderGroups As System.Windows.Controls.StackPanel
    Friend WithEvents GeneralSettingsExpander As System.Windows.Controls.Expander
    Friend WithEvents SeperateVotingGridCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents WebProjectorGridCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents AutoPreviewCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents StayOnTopCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents StayOnTopCheckBoxOperatorPanel As System.Windows.Controls.CheckBox
    Friend WithEvents MovePolledItemstoBottomCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents ShowSummaryCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents ClearDataConfirmChkBox As System.Windows.Controls.CheckBox
    Friend WithEvents RemoveLeastVoteGetterChkBox As System.Windows.Controls.CheckBox
    Friend WithEvents ResetTutorialsChkBox As System.Windows.Controls.CheckBox
    Friend WithEvents AnonymityChkBox As System.Windows.Controls.CheckBox
    Friend WithEvents CountdownTimer As System.Windows.Controls.CheckBox
    Friend WithEvents SecuritySettingsExpander As System.Windows.Controls.Expander
    Friend WithEvents ConfirmVoteChkBox As System.Windows.Controls.CheckBox
    Friend WithEvents MonitorCIChkBox As System.Windows.Controls.CheckBox
    Friend WithEvents MonitorConflictChkBox As System.Windows.Controls.CheckBox
    Friend WithEvents MonitorThresholdChkBox As System.Windows.Controls.CheckBox
    Friend WithEvents AllowVoteChangeChkBox As System.Windows.Controls.CheckBox
    Friend WithEvents ChannelChangeCombobox As System.Windows.Controls.ComboBox
    Friend WithEvents votingRuleExpander As System.Windows.Controls.Expander
    ''' <summary>
    ''' Custom controls with their own event sets; because the fields are WithEvents, handlers for
    ''' those events can also be attached through Handles clauses.
    ''' </summary>
    Friend WithEvents MyVotingRuleControl As VotingRuleControl
    Friend WithEvents AnswerTextSettingsExpander As System.Windows.Controls.Expander
    Friend WithEvents tbAnswer1Text As System.Windows.Controls.TextBox
    Friend WithEvents tbAnswer2Text As System.Windows.Controls.TextBox
    Friend WithEvents tbAnswer3Text As System.Windows.Controls.TextBox
    Friend WithEvents Enable3rdOptionCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents Count3rdAnswerVoteCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents HardwareSettingsExpander As System.Windows.Controls.Expander
    Friend WithEvents TutorialBtn As System.Windows.Controls.Button
    Friend WithEvents MobilePollingSettingsMenuFooter As System.Windows.Controls.StackPanel
    Friend WithEvents LeftMenuContentCollapsed As System.Windows.Controls.Grid
    Friend WithEvents QuestionListButtonCollapsed As System.Windows.Controls.Button
    Friend WithEvents ParticipantListButtonCollapsed As System.Windows.Controls.Button
    Friend WithEvents ReportsButtonCollapsed As System.Windows.Controls.Button
    ''' <summary>
    ''' Popup elements follow; each is a separate field, so the code that shows or hides them must
    ''' refer to each panel by its own name.
    ''' </summary>
    Friend WithEvents PopupPanel As System.Windows.Controls.Grid
    Friend WithEvents ModeratorsPopup As ModeratorsControl
    Friend WithEvents OpenPollingPreloadPopUp As System.Windows.Controls.StackPanel
    Friend WithEvents ImportTopicConfirmation As System.Windows.Controls.StackPanel
    Friend WithEvents Importjsonbtn As System.Windows.Controls.Button
    Friend WithEvents ImportExcelbtn As System.Windows.Controls.Button
    Friend WithEvents ExportTopicConfirmation As System.Windows.Controls.StackPanel
    Friend WithEvents jsonTypebtn As System.Windows.Controls.Button
    Friend WithEvents printTypebtn As System.Windows.Controls.Button
    Friend WithEvents OrientationPanel As System.Windows.Controls.StackPanel
    Friend WithEvents portraitBtn As System.Windows.Controls.Button
    Friend WithEvents landscapeBtn As System.Windows.Controls.Button
    Friend WithEvents CloseOnlineSession As System.Windows.Controls.StackPanel
    Friend WithEvents closeSessionText As System.Windows.Controls.TextBlock
    Friend WithEvents closeSessionPrompt As System.Windows.Controls.TextBlock
    Friend WithEvents CloseVoteConfirmation As System.Windows.Controls.StackPanel
    Friend WithEvents CloseVoteTitle As System.Windows.Controls.TextBlock
    Friend WithEvents OpenPollingAdhocPopUp As System.Windows.Controls.StackPanel
    Friend WithEvents OpenVoteTitle As System.Windows.Controls.TextBlock
    Friend WithEvents VoteTitle As System.Windows.Controls.TextBox
    Friend WithEvents ConfirmPollEdit As System.Windows.Controls.StackPanel
    Friend WithEvents InitialsText As System.Windows.Controls.TextBox
    Friend WithEvents EditorNameText As System.Windows.Controls.TextBox
    Friend WithEvents ConfirmSessionPopup As System.Windows.Controls.StackPanel
    Friend WithEvents NoParticipantListFoundPopup As System.Windows.Controls.StackPanel
    Friend WithEvents FromKeypadPopupText As System.Windows.Controls.TextBox
    Friend WithEvents ToKeypadPopupText As System.Windows.Controls.TextBox
    Friend WithEvents DemoNoParticipantListFoundPopup As System.Windows.Controls.StackPanel
    Friend WithEvents ParticipantListErrorMessage As System.Windows.Controls.TextBlock
    Friend WithEvents DemoParticipantList_Combo As System.Windows.Controls.ComboBox
    Friend WithEvents SelectDemoPL_Btn As System.Windows.Controls.Button
    Friend WithEvents ImportDemoParticipantList_Btn As System.Windows.Controls.Button
    Friend WithEvents RestoreStateConfirmationPopup As System.Windows.Controls.StackPanel
    Friend WithEvents RestoreParticipantCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents RestoreTopicListCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents RestoreSessionState As System.Windows.Controls.Button
    Friend WithEvents ClearBlockParticipantsPopup As System.Windows.Controls.StackPanel
    Friend WithEvents DeleteTopicPopup As System.Windows.Controls.StackPanel
    Friend WithEvents DeleteMultipleTopicPopup As System.Windows.Controls.StackPanel
    Friend WithEvents DeleteTopicsText As System.Windows.Controls.TextBlock
    Friend WithEvents EditMultipleTopicPopup As System.Windows.Controls.StackPanel
    Friend WithEvents EditTopicsText As System.Windows.Controls.TextBlock
    Friend WithEvents ClosePollingFirstPopUp As System.Windows.Controls.StackPanel
    Friend WithEvents SyncParticipantFirstPopUp As System.Windows.Controls.StackPanel
    Friend WithEvents ClearResponsesPopup As System.Windows.Controls.StackPanel
    Friend WithEvents ResumeOfflineSessionConfirmationPopUp As System.Windows.Controls.StackPanel
    Friend WithEvents ResumeHybridSessionConfirmationPopUp As System.Windows.Controls.StackPanel
    Friend WithEvents ResumeOnlineSessionConfirmationPopUp As System.Windows.Controls.StackPanel
    Friend WithEvents DiscardSessionConfirmationPopUp As System.Windows.Controls.StackPanel
    Friend WithEvents DeleteCategoryPopUp As System.Windows.Controls.StackPanel
    Friend WithEvents ClearTopicsPopup As System.Windows.Controls.StackPanel
    Friend WithEvents ClearParticipantsPopup As System.Windows.Controls.StackPanel
    Friend WithEvents DeleteParticipantPopup As System.Windows.Controls.StackPanel
    ''' <summary>
    ''' These popups have custom control types rather than StackPanel, so their fields give direct
    ''' access to those types' members and events.
    ''' </summary>
    Friend WithEvents AddTopicPopup As AddEditTopicPopup
    Friend WithEvents EditTopicActionsPopup As System.Windows.Controls.StackPanel
    Friend WithEvents EthernetInfoPopUp As System.Windows.Controls.StackPanel
    Friend WithEvents BaseId As System.Windows.Controls.TextBox
    Friend WithEvents BaseIp As System.Windows.Controls.TextBox
    Friend WithEvents CreateGroupPopup As System.Windows.Controls.StackPanel
    Friend WithEvents GroupName As System.Windows.Controls.TextBox
    Friend WithEvents CreateGroupError As System.Windows.Controls.TextBlock
    Friend WithEvents AddGroupButton As System.Windows.Controls.Button
    Friend WithEvents AddEditCategoryPopup As AddEditCategoryPopup
    Friend WithEvents GlobalListColumnsManager As ManageGlobalList
    Friend WithEvents AddOnlineParticipantPopup As AddOnlineParticipantPopup
    Friend WithEvents BlockParticipantsPopup As System.Windows.Controls.StackPanel
    Friend WithEvents SelectOnlineCategory As System.Windows.Controls.StackPanel
    Friend WithEvents OnlineCategoryCombobox As System.Windows.Controls.ComboBox
    ''' <summary>
    ''' CheckComboBox from the Xceed WPF Toolkit lets the user select several categories at once,
    ''' unlike the standard ComboBox fields above, which hold a single selection.
    ''' </summary>
    Friend WithEvents CategoriesCombobox As Xceed.Wpf.Toolkit.CheckComboBox
    ''' <summary>
    ''' Starts False for each new instance; load logic can test and set it so the XAML content is
    ''' connected only once.
    ''' </summary>
    Private _contentLoaded As Boolean
End Class
