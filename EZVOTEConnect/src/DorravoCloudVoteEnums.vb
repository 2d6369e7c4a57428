Imports System.ComponentModel

''' <summary>
''' The enums are nested in this class, so code refers to them as DorravoCloudVoteEnums followed by
''' the enum name.
''' </summary>
Public Class DorravoCloudVoteEnums

    ''' <summary>
    ''' Members without explicit values count up from 0, so the first member is the value a new
    ''' field holds.
    ''' </summary>
    Public Enum DataSavingState
        Unsaved
        Saved
        NotSaved = Unsaved
    End Enum

    Public Enum SyncStatus
        None
        Synchronizing
        StoppedSynchronizing
    End Enum

    Public Enum PollingSessionState
        Idle
        Running
        NotRunning = Idle
    End Enum

    Public Enum UploadTemplateActionsState
        None
        Retry
        CancelUpload
        Uploading
        Uploaded
        Failed
    End Enum

    ''' <summary>
    ''' Undefined is 0, so an unset PollingAppType reads as Undefined.
    ''' </summary>
    Public Enum PollingAppType
        Undefined
        MobilePolling
        Anywhere
        ElectionsTownvote
        GameTrivia
        GameCategories
        GameScholar
        Timeline
        AuditoriumEcho
        ElectionsKarma
        EventsQuickFire
        QuestEZOpenVote
    End Enum

    Public Enum ConfirmAction
        None
        ArchiveTemplates
        RestoreTemplates
        ArchivePolls
        RestorePolls
        SyncPolls
        DeletePolls
        RestoreDeletedPolls
    End Enum

    ''' <summary>
    ''' Outgoing work flow type
    ''' </summary>
    Public Enum PendingAction
        None
        ContinueWithPollingInitialization
    End Enum

    Public Enum PendingTask
        None
        UploadTemplateSession
        Authenticate
    End Enum

    ''' <summary>
    ''' Type of the operator panel pop up
    ''' </summary>
    Public Enum OperatorPanelPopups
        ConfirmKickoutParticipant
        ConfirmClearParticipant
        ConfirmCloseOperatorPanel
    End Enum

    ''' <summary>
    ''' Outgoing menu items
    ''' </summary>
    Public Enum OperatorPanelMenuItems
        PollingSummary
        VotingGrid
        NoGrid
        OnlineParticipants
        ResetSpeakerQueue
    End Enum

    ''' <summary>
    ''' Name of all participant tables
    ''' </summary>
    Public Enum ParticipantTables
        ActiveParticipants
        InactiveParticipants
        LateComerParticipants
    End Enum

    ''' <summary>
    ''' Polling Member App Setting List
    ''' </summary>
    Public Enum AppSetting
        ''' <summary>
        ''' Numbering starts at 1, so the default value 0 matches no setting. The numbers are
        ''' explicit, so reordering members keeps their values.
        ''' </summary>
        <Description("Web Polling")>
        WebPolling = 1
        <Description("Hybrid Polling")>
        HybridPolling = 2
        <Description("TownVOTE")>
        TownVote = 3
        <Description("Timeline Polling")>
        Timeline = 4
        <Description("Anywhere Polling")>
        Anywhere = 5
        <Description("Self-Paced Polling")>
        SelfPacedPolling = 6
        <Description("Clicker Participants")>
        Clickers = 7
        <Description("Export Reports")>
        ReportsExport = 8
        <Description("Web Participant List ")>
        ParticipantList = 9
        <Description("Custom Branding")>
        CustomBranding = 10
        <Description("Web/Mobile Participants")>
        MobileParticipants = 11
        <Description("Cloud Storage (GB)")>
        Storage = 12
        <Description("Purge Trial Data After Expiry(In Days)")>
        PurgeTrialDataAfterExpiry = 13
        <Description("PowerPoint Polling ")>
        EZVOTE = 14
        <Description("Game Suite")>
        Games = 15
        <Description("Allow PlayList")>
        AllowPlayList = 16
        <Description("CloudVOTE Desktop")>
        Mobile = 17
        <Description("Cloud Sync")>
        DataSync = 18
        <Description("Allow Texting")>
        AllowTexting = 19
        <Description("Latest Eligible Version")>
        LastEligibleVersion = 20
    End Enum

    ''' <summary>
    ''' Types of possible setting state
    ''' </summary>
    Public Enum AppSettingState
        ''' <summary>
        ''' Starts at 1, so an unassigned state (0) is none of the listed states.
        ''' </summary>
        <Description("Full Access")>
        Full = 1
        <Description("Disabled")>
        Disabled = 2
        <Description("Hidden")>
        Hidden = 3
        <Description("Demo")>
        Demo = 4
    End Enum

    ''' <summary>
    ''' Types of possible settings value
    ''' </summary>
    Public Enum AppSettingValueType
        ''' <summary>
        ''' The brackets let names that are Visual Basic keywords or type names serve as members.
        ''' </summary>
        [String] = 1
        [Number] = 2
        [Bool] = 3
        [Enum] = 4
    End Enum

    ''' <summary>
    ''' Possible Main Window Popup Types
    ''' </summary>
    Public Enum MainWindowPopupType
        SubscriptionInformation
        RenamePollSession
    End Enum

    ''' <summary>
    ''' Notification action types
    ''' </summary>
    Public Enum NotificationAction
        ''' <summary>
        ''' RetryConnection is -1, so None stays 0 and is the default. Dismiss is 1 and
        ''' SyncTemplates is 2.
        ''' </summary>
        RetryConnection = -1
        None
        Dismiss
        SyncTemplates
    End Enum

    ''' <summary>
    ''' Resume session action states
    ''' </summary>
    Public Enum ResumeSessionActionState
        None
        Resuming
        Cancel
        Starting
    End Enum

    ''' <summary>
    ''' Slide Show executions types
    ''' </summary>
    Public Enum SlideShowExecutionType
        None
        Playlist
        SingleTemplate
    End Enum

    ''' <summary>
    ''' Long Operation types
    ''' </summary>
    Public Enum LongOperationType
        ''' <summary>
        ''' Members are numbered by position, so inserting one changes the value of every member
        ''' after it.
        ''' </summary>
        None
        Activation
        Authentication
        AuthenticationFailed
        SyncTemplates
        SyncPolls
        UploadTemplates
        LocalReports
        LearnMore
        TestKeypad
        GameSelector
        ProxySettings
        CloseAppPopup
        ArchiveTemplates
        RestoreTemplates
        ArchivePolls
        RestorePolls
        ProcessPolls
        ArchiveAdmin
        BackwardCompatibility
        SetFilters
        ViewNotification
        InitializeHardware
        BaseNotDetected
        ConfigureTwoFactorAuthentication
        LoginWithTwoFactorAuthentication
        LoginWithTwoRecoveryCode
        AccountAuthenticationFailed = AuthenticationFailed
    End Enum

    Public Enum TwoFactorAuthOpertion
        LoginWith2FA
        LoginWithRecoveryCode
        VerifyAuthApp
    End Enum

    ''' <summary>
    ''' Audience Device Type IDs
    ''' </summary>
    ''' <remarks>
    ''' Used to communicate device types to API service.
    ''' </remarks>
    Public Enum AudienceDeviceTypeEnumeration
        ''' <summary>
        ''' These numbers go to the API service, so they must not change. BothKeypadsAndWebpads is 1
        ''' plus 2.
        ''' </summary>
        Undefined = 0
        KeypadsOnly = 1
        WebpadsOnly = 2
        BothKeypadsAndWebpads = 3
        NotSpecified = Undefined
        Smartphones_Tablets = WebpadsOnly
        Laptops_Computers = WebpadsOnly
    End Enum

End Class
