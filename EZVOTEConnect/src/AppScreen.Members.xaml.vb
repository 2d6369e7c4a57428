Imports System.ComponentModel
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Shapes
Imports System.Windows.Threading
Imports System.Collections.ObjectModel
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels
Imports CloudVoteAPIViewModels.Accounts
Imports ElectionAppControlLibrary
Imports MelreTor.ViewModels.Template
Imports TorvaNex
Imports LockboxManager.EncryptDecrypt
Imports LockboxManager.FileHandler
Imports LockboxManager.KeyValuePairManager
Imports LoggingLibrary
Imports EZVOTEConnect.DorravoCloudVoteEnums
Imports OfficeOXMLLibrary
Imports Microsoft.AspNetCore.SignalR.Client
Imports System.Threading
Imports System.Collections.Concurrent
Imports PollDataStore.IO
Imports PollDataStore.Instances
Imports PollDataStore.Messaging
Imports PollDataStore.Parsers
Imports PollDataStore.Requests
Imports PollHubProxyForWPF
Imports PollModels
Imports PollModels.Session
Imports PollModels.Session.Polling


#Region " PresenterWindow "

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Window
    Implements IDisposable

#Region "Properties"

#Region "Settings Properties"

#End Region

#Region "Regular Members"

#Region "Common Members"

    '   The path to the folder which contains the content of the most recently applied PPTX asset package.
    '                                                                         -  or  -
    '   The folder where imported template assets are extracted to and read from.
#End Region

#Region "OperatorView MainMembers"

#Region "Explore Playlists and All Templates"

    '   A reference to the selected playlist


    ''' <summary>
    ''' Template IDs are held as Double. An ID compared for equality must match exactly, with no
    ''' rounding.
    ''' </summary>
    Private _LstTemplateIdsOfActivePlaylist As List(Of Double)


    '   A reference to the PollRecord whose specific actions are being performed [Edit Name, Edit Description, Delete...].
    '   This record is adopted from the ListView in the "Polls Completed" or "Polls To Be Uploaded".  This record
    '   is not included in the "Polls Completed On Server" View.
    Private _LstPolledSessionsKey As New List(Of String)

    '   The PendingAction is used to indicate which action is going to be performed after confirmation in the Popup [OK or Cancel].
    '   The possible values for PendingAction are: [EditNameAndDescription, DeletePollReport]
    Private _PendingAction As PendingAction


#Region "Warning Balloon"
#End Region

    ''' <summary>
    ''' Shared, so there is one value for every PresenterWindow instance rather than one per window.
    ''' </summary>

    ''' <summary>
    ''' A DispatcherTimer keeps raising Tick until Stop is called, so a one-time hide has to stop
    ''' the timer itself.
    ''' </summary>
    Private _HideBallonTimer As System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Same repeating behaviour as _HideBallonTimer: it fires again on every interval until
    ''' stopped.
    ''' </summary>
    Private _HideToastTimer As System.Windows.Threading.DispatcherTimer

#End Region

#Region "Autosave Members"

    '   Keys used to define application settings for storing the Ethernet ID and IP address.  So that
    '   the settings can be retrieved.
    ''' <summary>
    ''' Stored settings are retrieved by these key strings. Renaming either key leaves values saved
    ''' under the old name unreachable.
    ''' </summary>

#End Region

    '   The Timer that prints AutoSave reports for VR files.

    '   The export folder (file path) for the auto generated report files.
    Private _ExportPlFilePath As String

#End Region

    '   Task reference that performs subscription-specific tasks in a new thread.
    Private _PerformSubscriptionSpecificTask As Task


    Private _MyScreenManager As New ScreenLibrary.ScreenManager
#End Region

#Region "Extra: Explore Playlists and All Templates State Management"

    '   Flag that indicates whether a Playlist is selected or not, this to
    '   enable or disable the Start Button.

    '   A flag that prevents the user from starting the pending (next template ) session.
    '   This is useful for those scenarios those require the current session to end in order
    '   to start the next session.  Like using TV with the Playlists, in such a case, we should
    '   end the current session before starting the next session.
    Private _ForceEndSession As Boolean


    '   An instance of the class responsible for participant validation logic.
    '   The reason we created a separate and new instance of such a manager instead of using
    '   the instance of this window's partial class is because the participant validation logic
    '   should be a separate module rather than being mixed into the GUI logic of a View.
    '   So, in our current case, all the logic of validation will be exported to external
    '   ParticipantValidationManager.  And we can expose VIewModel callbacks on the instance
    '   if and when needed.  
    Private _ParticipantValidationManager As New ParticipantValidationManager

#End Region

#End Region

#Region "OperatorView Control Members"
#End Region

#Region "ViewModel Properties"

    Private _PrevSlideShowState As PollModels.Session.SlideShowStateEnumeration

    Private _IsWebSlideIndexChanged As Boolean

    'This field will store Late Comer id's deleted by operator.
    Private _DeletedLateComersId As New List(Of String)

    'When Operator End and Restart session from view report then this flag is used
    'which will redirect operator to view report window

    'This is the number of participants initially, when Initial Participant List is Importing.
    Private _InitialParticipantCount As Integer

    Private _OfflineKeypadResponseManager As IOfflineKeypadResponseManager

    ''' <summary>
    ''' A BindingList raises ListChanged on every add or remove, so bound views update as filters
    ''' are edited.
    ''' </summary>
    Private _TempTimelineFilters As BindingList(Of PollModels.TimelineFilter)


#End Region

#Region "Subscriptions"

#End Region

#Region "SideSessionSetting"
    ''' <summary>
    ''' Ticks on the dispatcher thread, so hiding the sidebar from the Tick handler needs no
    ''' Dispatcher.Invoke.
    ''' </summary>
    ''' <summary>
    ''' Counted in seconds, while DispatcherTimer.Interval is a TimeSpan, so the value must be
    ''' converted when applied.
    ''' </summary>

    Private _LocalSubscriptionSettingsMngr As LocalSubscriptionSettingsManager


    Private _CloudSubscriptionSettingsMngr As CloudSubscriptionSettingsManager
#End Region

#Region "Participant Batch Queue"
    ''' <summary>
    ''' The three response operation codes must stay distinct from one another, or two operations
    ''' would become indistinguishable.
    ''' </summary>
    ''' <summary>
    ''' A cap of 100 operations per tick, with ticks every 250 ms, limits participant work to 400
    ''' operations per second. For example, a burst of 1,000 queued operations needs 10 ticks, about
    ''' 2.5 seconds, before all of them are applied.
    ''' </summary>
    Private Const MaxParticipantOpsPerTick As Integer = 100
    ''' <summary>
    ''' 250 ms gives four ticks per second. A smaller value shows queued changes sooner but runs the
    ''' tick handler more often.
    ''' </summary>
    ''' <summary>
    ''' A single response batch has two limits: a count of 500 operations here, and the 100 ms time
    ''' budget below.
    ''' </summary>
    Private Const MaxResponseOpsPerBatch As Integer = 500
    ''' <summary>
    ''' Expressed in milliseconds. With the 500-operation cap, a batch is bounded both by size and
    ''' by time spent.
    ''' </summary>
    Private Const ResponseBatchTimeBudgetMs As Integer = 100
    ''' <summary>
    ''' 5000 ms is 5 seconds, the longest wait allowed for the response queue to empty.
    ''' </summary>
    Private Const ResponseQueueDrainTimeoutMs As Integer = 5000
    ''' <summary>
    ''' Restored responses are handled 1,000 at a time. For example, 2,500 responses take three
    ''' chunks: 1,000, 1,000 and 500.
    ''' </summary>
    Private Const RestoreResponseChunkSize As Integer = 1000

    ''' <summary>
    ''' ConcurrentQueue accepts Enqueue and TryDequeue from any thread without an outer lock.
    ''' </summary>

    ''' <summary>
    ''' A DispatcherTimer raises Tick on its dispatcher's thread. Tick code can therefore touch WPF
    ''' controls directly, but a long tick blocks the UI.
    ''' </summary>


    ''' <summary>
    ''' Same thread-safe queue behaviour as _ParticipantOpQueue, but for response operations.
    ''' </summary>
    ''' <summary>
    ''' SemaphoreSlim is IDisposable and should be disposed when the worker stops. If it was created
    ''' with a maximum count, releasing it past that count throws SemaphoreFullException.
    ''' </summary>
    ''' <summary>
    ''' Integer flag (0 or 1) so that Interlocked can test and set it atomically; Interlocked has no
    ''' Boolean form.
    ''' </summary>
    ''' <summary>
    ''' Same 0-or-1 Integer convention as _ResponseWorkerStarted.
    ''' </summary>
    ''' <summary>
    ''' Same 0-or-1 Integer convention, switchable with Interlocked.
    ''' </summary>
    ''' <summary>
    ''' Same 0-or-1 Integer convention as the other response-worker flags.
    ''' </summary>

#End Region

#Region "Incremental PollingResponses Persistence"
    ''' <summary>
    ''' The L suffixes make this product a Long: 536,870,912 bytes, or 512 MiB. Integer arithmetic
    ''' would overflow once the first factor reaches 2048, because 2048 * 1024 * 1024 is 2^31, one
    ''' past Integer.MaxValue.
    ''' </summary>
    Private Const VotingMemoryCleanupGcThresholdBytes As Long = 512L * 1024L * 1024L
    Private Const PollingResponsesSaveFlushTimeoutMs As Integer = 5000
    ''' <summary>
    ''' ReadOnly means the lock object can only be assigned in the declaration or the constructor.
    ''' Threads that lock on it therefore always share one object. If it could be replaced, two
    ''' threads could hold different locks at the same moment.
    ''' </summary>
    Private ReadOnly _PollingResponsesPersistenceLock As New Object
    ''' <summary>
    ''' This snapshot is shared state. Reads and writes of it belong under
    ''' _PollingResponsesPersistenceLock so that a save never sees a half-replaced list.
    ''' </summary>
    Private _PendingPollingResponsesSnapshot As List(Of PollModels.Response)
    Private _PollingResponsesSaveSignal As New SemaphoreSlim(0, 1)
    ''' <summary>
    ''' Integer rather than Boolean, used as 0 or 1. System.Threading.Interlocked has no Boolean
    ''' overloads, so only an Integer flag can be tested and set atomically from several threads.
    ''' </summary>
    Private _PollingResponsesSaveWorkerStarted As Integer
    ''' <summary>
    ''' Same 0-or-1 Integer convention as _PollingResponsesSaveWorkerStarted, so it can be switched
    ''' atomically.
    ''' </summary>
    ''' <summary>
    ''' Same 0-or-1 Integer convention; a plain Boolean could not take part in an Interlocked
    ''' compare-and-set.
    ''' </summary>
    Private _PollingResponsesSaveSignaled As Integer
    ''' <summary>
    ''' Same 0-or-1 Integer convention as the other save-worker flags.
    ''' </summary>
    Private _PollingResponsesSaveInProgress As Integer
    ''' <summary>
    ''' A Long is 64 bits. In a 32-bit process a plain read of it is not atomic, so cross-thread
    ''' reads need Interlocked.Read or a lock to avoid a torn value.
    ''' </summary>
    Private _PollingResponsesSaveVersion As Long
    ''' <summary>
    ''' Same 64-bit atomicity rule as _PollingResponsesSaveVersion, since both counters are Long.
    ''' </summary>
    Private _PollingResponsesDiscardVersion As Long
    ''' <summary>
    ''' ConcurrentDictionary allows lookups and updates from several threads without an outer lock.
    ''' A compound step such as "check, then add" still needs GetOrAdd or TryAdd to stay atomic.
    ''' </summary>
    ''' <summary>
    ''' Same thread-safety rule as _PollingIdToUniqueIdMap. Both maps are keyed by the same Integer
    ''' polling ID.
    ''' </summary>
#End Region



#Region "Extra: SlideShow Polling Members"

    '   Provides access to the HardwarePollingManager interface exposed by the HardwarePollingManager class.

    ''' <summary>
    ''' Holds the list of ParticipantID for each KeypadID.
    ''' </summary>
    ''' <remarks>
    ''' When participants are added to the OfflinePollingSession in the HubProxy, the Hub returns the
    ''' ParticipantID. This dictionary holds the list of ParticipantID for each KeypadID.
    ''' The goal is to use the KeypadSN to detect if the keypad is already registered, and retrieve
    ''' its corresponding ParticipantID.
    ''' </remarks>
    Dim _DictKeypadIdParticipantPollingId As New Dictionary(Of String, Integer)


    ''' <summary>
    ''' Holds the total number of KeypadResponse, for a polling session, that exist in the database.
    ''' </summary>
    ''' <remarks>
    ''' This value is initialized at the beginning of a polling session. This value is incremented
    ''' in the CollectionChanged while a polling session is active.
    ''' </remarks>
    Private _ActivePollResponseCount As Integer

    ''' <summary>
    ''' Dim at class level declares a Private field; it starts as False until assigned.
    ''' </summary>

    ''' <summary>
    ''' Maps a group name to its key. A Dictionary rejects a duplicate key passed to Add, so each
    ''' group name maps to exactly one key.
    ''' </summary>
    Private _ParticipantGroupMappingDict As New Dictionary(Of String, String)   '   Mapping the Participant Group Name with the Participant Group Key.

#End Region

#Region "OperatorView Helper Members"
#End Region

#Region "Variables Added As a part of TownVote Release, 2023"


    '   OperatorPanel holds the module of Election App wher all the PollType creation begins.


    ''' <summary>
    ''' Timer used to debounce TownVote settings persistence after app-level property changes.
    ''' </summary>
    Private _TownVoteSettingsTransferTimer As DispatcherTimer
    ''' <summary>
    ''' Set when a settings transfer is waiting on the debounce timer, so that the pending transfer
    ''' is not lost or queued twice.
    ''' </summary>
    Private _TownVoteSettingsTransferPending As Boolean
    ''' <summary>
    ''' 500 ms: further property changes inside this window restart the wait, so a burst of changes
    ''' leads to a single save.
    ''' </summary>
    Private Const TownVoteSettingsTransferDebounceMs As Integer = 500

#End Region

#Region "Demo Mode Members"

    ''' <summary>
    ''' Provides or setsthe deployment type [Production or Demo]
    ''' </summary>
    Private _DeploymentType As DeploymentTypeEnumeration

    ''' <summary>
    ''' Private backing for holding the number of keypad responses that a demo user can receive.
    ''' </summary>
    Private _MaxDemoModeKeypadResponses As Integer

#End Region

#Region "Version Members"


    ''' <summary>
    ''' Flag that holds if the logging will be enabled or not
    ''' </summary>
    Private _IsLoggingEnabled As Boolean

#End Region

#Region "SlideShow Members"

    ''' <summary>
    '''   Holds the full path to the import image file folder
    ''' </summary>







#End Region


#Region "Drag Drop Branding Image"

#End Region

    ''' <summary>
    ''' ReadOnly, so it can only be set in the declaration or the constructor, and it stays
    ''' unchanged for the window's lifetime.
    ''' </summary>
    Private ReadOnly SERVER_UNDER_MAINTENANCE_TXT As String

#End Region

#Region "Extra: OPERATORVIEW MainMembers -- Hub Proxy Members"

    '   OperatorPollHubProxy: Provides controlled access communciate with the remote PollHub.
    'the participant view model for chart
    Private _IsOperatorAuthenticated As Boolean

#End Region

#Region "Extra: PollSession Members -- Participants Members"

    ''' <summary>
    ''' Flag that holds whether the metadata has been populated with all the required fields.
    ''' </summary>
    ''' <remarks>
    ''' If the metadata has been fully populated, and all the required metadata values have been entered,
    ''' and the operator has saved the metadata, then the group participants can be created and activated in CloudVote.
    ''' </remarks>
    Private _IsMetadataComplete As Boolean

    ''' <summary>
    ''' List of all the Metadata KeyValuePair required to complete the Metadata for a specific operator account.
    ''' </summary>
    Private _RequiredMetadataKeyValuePairViewModels As BindingList(Of MetadataKeyValuePairViewModel)

    ''' <summary>
    ''' Private backing for keeping track of if the PollingSessionMetadataSet has been created.
    ''' </summary>
    Private _IsMetadataSaved As Boolean

    ''' <summary>
    ''' private backing for keeping track of if the PollingSessionParticiapntGroup has been created.
    ''' </summary>
    Private _IsPollingSessionCreated As Boolean

    ''' <summary>
    ''' Flag that holds whether the polling session participants have been created or not.
    ''' </summary>
    Private _IsPollingSessionParticipantsCreated As Boolean

    ''' <summary>
    ''' Flag that holds whether the poll session has been activated or not.
    ''' </summary>
    Private _IsPollingSessionActivated As Boolean


    'These fields are used to implement the pending spinner view for addition of participant.
    Private _NumberOfParticipantRegistrationsStarted As Integer
    ''' <summary>
    ''' The gap between the started and completed counts is the number of registrations still
    ''' pending. For example, 5 started and 3 completed leaves 2 pending.
    ''' </summary>
    Private _NumberOfParticipantRegistrationsCompleted As Integer

#End Region

#Region "Extra: WEB POLLING MEMBERS"
    ''' <summary>
    ''' Because this is WithEvents, assigning a new timer moves every Handles-bound handler to the
    ''' new instance. Assigning Nothing detaches them.
    ''' </summary>
    Friend WithEvents OfflinePollingTimer As System.Windows.Threading.DispatcherTimer


    ''' <summary>
    ''' Holds the value of the TimerIntervalInSeconds which will occur in 1 minute (60 seconds), 30 seconds, and 10 seconds.
    ''' </summary>
    ''' <remarks>
    ''' This value will change depending on how many checks have been done by the timer.  This in turn will cause the time event
    ''' occur at different time durations.  The purpose for this dynamic timer duration is to increase responsiveness so that keypad
    ''' vote responses recorded to server will be passed to OperatorView's Hub proxy faster as more time passes.  After 80 seconds
    ''' have passed from the beginning of the timer, then a check (time event will be triggered) will occur every 10 seconds.
    ''' </remarks>

#End Region

#Region "Extra: PollSession Members"

    ''' <summary>
    '''     the PollSession associated with the poll session currently being set up, or the current OfflinePollingSession.
    ''' </summary>
    ''' <remarks>
    '''     This members holds the PollSession for the current operations in the OperatorView.  Currently it holds the PollSession
    '''     associated with the poll being set up or taken.  This broadening is needed because operations on the Participant associated
    '''      with the poll session are currently restricted to one poll session (templates do not have participants associated with it).
    '''      Participant information must be instantiated, edited, and uploaded using the active poll session.  Therefore we cannot use the
    '''      "ActiveTemplateSession" in the Explore Templates View.
    ''' </remarks>

    Private _PreviousActivePollSlideOrdinal As Integer
    Private _PreviousPollingState As PollModels.Session.PollingStateEnumeration
    Private _LengthOfParticipantKey As Integer

    ''' <summary>
    ''' Account name for the proxy storage account or what is dubbed as "production home."  This is set from the AppSetting file.
    ''' </summary>

    ''' <summary>
    ''' Account key for the proxy storage account.  This is set from the AppSetting file.
    ''' </summary>

    Private _MyCloudPollService As PollServiceLibrary.PollService
    Private _MyLocalPollService As PollServiceLibrary.PollService

#End Region

#Region "Extra: Explore Playlist Members"

    '   Listing of all templates (Sessions).
    Private _TemplateListItemViewModels As List(Of ListViewerControl.ListItemViewModel)
    ''' <summary>
    ''' Same thread rule as the other ObservableCollection fields: change it on the dispatcher
    ''' thread while it is bound.
    ''' </summary>
    Private _PollListItemViewModels As New ObservableCollection(Of ListViewerControl.ListItemViewModel)

    Private _PlaylistListViewModel As List(Of ListViewerControl.ListItemViewModel)

#End Region


#Region "Extra: Local Upload Members"

    '   Current active polling session.
    Private _ActivePollingSession As PollModels.Session


    Private _MyPollingSessionResourcesPath As String

    Private _ActiveTemplatesSessionResourcePath As String
    Private _AppDataRootPath As String

    Private _DatastoreVersion As String

    Private _UploadMetaDataNameValueCollection As Collections.Specialized.NameValueCollection

    '   Local root that is locally pointing to the Sessions folder.
    Private _LocalRootFolder As String
    Private _LocalPathRelativeToRoot As String

    Private _ShowProgressBarStoryboard As System.Windows.Media.Animation.Storyboard
    Private _HideProgressBarStoryboard As System.Windows.Media.Animation.Storyboard
    Private _ShowLongOperationPopupStoryboard As System.Windows.Media.Animation.Storyboard
    Private _HideLongOperationPopupStoryboard As System.Windows.Media.Animation.Storyboard
    Private _ShowOperatorPollingControlsStoryboard As System.Windows.Media.Animation.Storyboard
    Private _HideOperatorPollingControlsStoryboard As System.Windows.Media.Animation.Storyboard

    Private _ShowToastMessageStoryboard As System.Windows.Media.Animation.Storyboard
    Private _HideToastMessageStoryboard As System.Windows.Media.Animation.Storyboard
    Private _ShowToastMessageWithHyperlinkStoryboard As System.Windows.Media.Animation.Storyboard
    Private _HideToastMessageWithHyperlinkStoryboard As System.Windows.Media.Animation.Storyboard


#End Region

#Region "Extra: KeyPad Polling Members"

    ''' <summary>
    '''  Flag that indicates if the hardware is initialized for the polling session.
    ''' </summary>
    Private _IsPollingHardwareInitialized As Boolean

    '   The PollHeader created by the PollingTemplate and used interact with the Hardware Kit
    Private _ActivePollHeader As HardwarePollingManager.PollHeader

#End Region

    'the report type list

    'Online and Offline Grid Soring Column Name

    'Online and Offline Grid Soring Direction
    ''' <summary>
    ''' ListSortDirection.Ascending has the value 0, so this field means Ascending until it is
    ''' assigned.
    ''' </summary>


    'This flag is used to indicate OfflineSupport

#Region "ParticipantGrid Sort Debouncing"

    ''' <summary>
    ''' Timer used to debounce participant grid sorting so it only triggers once
    ''' after participant additions/removals settle.
    ''' </summary>
    Private _ParticipantGridSortTimer As DispatcherTimer

    ''' <summary>
    ''' Flag indicating a debounced sort is pending.
    ''' </summary>
    Private _ParticipantGridSortPending As Boolean

    ''' <summary>
    ''' Debounce interval in milliseconds (500ms = 0.5 seconds).
    ''' </summary>
    Private Const ParticipantGridSortDebounceMs As Integer = 500

#End Region

#Region "ProjectorView Setting's Members"
    'This Flag holds whether the ProjectorView is tuned ON or OFF by Operator.
    'Flag that defines that if WebProjector View is on or off.
#End Region

#Region "Operator Cancel or restart Polling"

#End Region

#Region "Cloud Hub Members"

    ''' <summary>
    ''' Shared, so every instance of this class reads and writes the same keypad serial number.
    ''' </summary>

#End Region

#Region "LifeCycle Events"

#Region "Window is Loading"


    Private IsReconnectingWithHub As Boolean


    '   Temporary dictionary used to store the number of responses recorded that match the question alternative ID.
    Dim tempResponsePerAnswersCount As Dictionary(Of Integer, Integer)

    '-- passed startup parameters to the application.

    'The session key that the operator/vendor has selected and wants to view the report.
    Private _ShowEndSessionViewSessionKey As String

    ''' <summary>
    ''' Typed Object, so any value can be stored here and members used on it are late bound.
    ''' </summary>
    Dim retryConfirmation As Object

    ''' <summary>
    ''' Flag that holds if the current PollingSession has been changed from the PollingTemplate.
    ''' </summary>
    ''' <remarks>
    ''' This flag is used to help control the process of when a PollingHardware should be re-initialized. The process for
    ''' re-initializing the hardware is costly to the overall performance of the application, therefore the hardware
    ''' should only be intialized once for each polling session or tempalte.
    ''' </remarks>

    ''' <summary>
    ''' To enbale or disable the KyeboardKeys [1 to 9, A to Z]
    ''' </summary>
    Private _EnabledKeys As New List(Of Key)


#Region "Events"
    ''' <summary>
    ''' RaiseEvent on this event does nothing when no handler is attached, so raising it needs no
    ''' Nothing check.
    ''' </summary>
    Public Event OnlineSessionStarted As OnlineSessionStartedEventHandler

#End Region

#End Region

    ''' <summary>
    ''' A CancellationTokenSource cannot be reset once cancelled; a later cancellable run needs a
    ''' new source. It is IDisposable.
    ''' </summary>



    ''' <summary>
    ''' Collection of list items that contain the LateComer ViewModels holding state information.
    ''' </summary>

    ''' <summary>
    ''' If a deferred LINQ query is assigned here, every enumeration re-runs that query against its
    ''' source at that moment.
    ''' </summary>
    Private _ExistingLateComersKeypadSn As IEnumerable(Of String)





    Private OnlineParticipantsManageCloumnsMetaData As CloudVoteAPIViewModels.ViewModels.ParticipantList.GlobalListMetaDataGetViewModel

    ''' <summary>
    ''' Declared without an As clause, so its type is Object. It starts as Nothing, not False.
    ''' </summary>
    Private IsOnlineStarted
    ''' <summary>
    ''' A DispatcherTimer ticks on the dispatcher thread, so its handler can update controls but
    ''' must stay short.
    ''' </summary>
    Private StopSessionTimer As New DispatcherTimer

    ''' <summary>
    ''' Declared without an As clause, so it is an Object that starts as Nothing. Comparisons
    ''' against it are late bound.
    ''' </summary>
    Private IsHybridClicked
    Private IsRestored As Boolean

    Private VotingGrid As VotingGrid
    Private IsLastPollingSessionOnProjectorScreen As Boolean
    Private AutoPreview As Boolean

    Private _GroupingField As String
    ''' <summary>
    ''' A BindingList raises ListChanged on each change, so large edits to it notify bound controls
    ''' once per item.
    ''' </summary>
    Private displayParticipant As BindingList(Of PollModels.Participant)

    Private _NoOfLateComersValidationErrors As Integer
    Private _NoOfParticipantsValidationErrors As Integer


#Region "Exit Button Pressed"
    Private _ExitButtonPressed As Boolean
#End Region


    ''' <summary>
    ''' Flag that indicates if base is initializing for the pre vote screen or not.
    ''' </summary>
    Private baseInitializingForPreVote As Boolean

    Private isPollTypePrePoll As Boolean

    ''' <summary>
    ''' This flag check if Operator clicked on a "Process Later" button.
    ''' </summary>
    Private _ProcessLaterPressed As Boolean
#Region "Base Reconnecting Members"

    ''' <summary>
    ''' Declared without an As clause, so it is typed Object and starts as Nothing.
    ''' </summary>
    ''' <summary>
    ''' Dim at class level declares a Private field. Without an As clause it is an Object that
    ''' starts as Nothing.
    ''' </summary>

#End Region

#End Region

#Region "Properties (Control, Member and Localization)"

    ''' <summary>
    ''' WithEvents: Handles clauses follow whichever instance is assigned, and assigning Nothing
    ''' unhooks them.
    ''' </summary>
    ''' <summary>
    ''' WithEvents, so replacing this instance re-targets its Handles-bound handlers.
    ''' </summary>

#Region "OperatorView"



#Region "SlideShowSetupView and SlideShowTypeView"
















#End Region
#Region "AudienceDeviceTypeView and ParticipantListView"









    'Sheets Changes 















#End Region
#Region "ExploreTemplatesSource and TemplateActionButtonsView"















#End Region
#Region "LocalPolledSessionsView"

















#End Region
#Region "SlideShowAudienceView and SlideShowPollingView"













#End Region
#Region "ElectionOperatorView"




    'This variable will handle the MainLayout View for all three basing.





















#End Region
#Region "TriviaOperatorView"



#End Region
#Region "CategoriesOperatorView - Category Game App"



#End Region
#Region "ScholarOperatorView"



#End Region
#Region "JoinedToWebPollView"



#End Region
#End Region

#Region "GENERIC POPUP AND PROGRESS BAR"










































    'Sheets changes









































#End Region

#Region "ANYWHERE POLLING CONTROL VIEWS AND EVENTSTUFF"

    ''' <summary>
    ''' The section of the ParticipantListView that allows for online polling Setup and Offline polling Setup.
    ''' </summary>
    ''' <summary>
    ''' Same control type as AnywherePollingSlideShowSetupControl, but a separate instance with its
    ''' own state.
    ''' </summary>




#End Region

#Region "Toast Message"



#End Region

#End Region

End Class
End Namespace
