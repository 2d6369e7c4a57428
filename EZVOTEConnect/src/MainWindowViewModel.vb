' Holds the bindable state behind the main window: each property stores a value and raises
' PropertyChanged, and events such as ShowPopup, HidePopup, DisplayToastMessage and
' HandleException pass UI work to subscribers. The constructor links the notifications manager and
' notification panel to each other and to this class, so notifications arrive, get dismissed or
' acted on, and come out as ShowPopup, TakeAction or BlockTemplate. The settings area drives a
' hardware polling manager: detection callbacks fill DetectedBases, selecting a base fills the
' keypad range or polling group fields, and test polling updates AllKeypads, of which a page-sized
' slice is displayed. Every detection path first stops test polling.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports CloudVotePathsLocator
Imports EZVOTEConnect.DorravoCloudVoteEnums
Imports HardwarePollingManager

''' <summary>
''' Implements INotifyPropertyChanged so WPF bindings refresh whenever a setter calls
''' NotifyPropertyChanged; plain fields and auto properties here raise nothing.
''' </summary>
Public Class MainWindowViewModel
    Implements INotifyPropertyChanged

#Region "Property Defintions"
    ''' <summary>
    ''' Raised only through NotifyPropertyChanged, with the property name as the event argument.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raised by TakeActionAgainstNotification, which receives the action id either from the bound
    ''' command or from the notification panel's own event.
    ''' </summary>
    Public Event TakeAction(Action As NotificationAction)
    ''' <summary>
    ''' Raised to show a notification, the hardware initialization popup and the base-not-detected
    ''' popup; the subscriber decides what each LongOperationType looks like.
    ''' </summary>
    Public Event ShowPopup(operationType As LongOperationType)
    ''' <summary>
    ''' Raised before dismissing a notification, after retrying the notification connection and when
    ''' hardware initialization completes.
    ''' </summary>
    Public Event HidePopup()
    ''' <summary>
    ''' Forwards the notifications manager's BlockTemplate event unchanged through OnBlockTemplate.
    ''' </summary>
    Public Event BlockTemplate(templateId As String)
    ''' <summary>
    ''' Every raise in this class passes 3000 as toastVisibilityTime, with "Success" or "Failure" as
    ''' the header.
    ''' </summary>
    Public Event DisplayToastMessage(message As String, header As String, toastVisibilityTime As Double)
    ''' <summary>
    ''' Each catch block in this class reports here instead of rethrowing, labelled
    ''' "MainWindowViewModel." plus a method name; ProVoteConnected and EnjoyConnected both use the
    ''' label OnHardwareBaseProperties, so a log search by that label finds either one.
    ''' </summary>
    Public Event HandleException(CallerMessage As String, TargetException As Exception)
    ''' <summary>
    ''' Raised by RefreshBaseListCommand in place of DetectBases when the current base type is "2",
    ''' the value ResetBaseTab assigns to "Ethernet" bases.
    ''' </summary>
    Public Event GetEthernetInfo()
    ''' <summary>
    ''' Raised when an Ethernet base's configuration arrives, carrying the BaseIds and BaseIps
    ''' values stored at that moment.
    ''' </summary>
    Public Event setLockBoxPropertiesForEthernet(BaseIds As String, BaseIps As String)
    Public Event reconnectEthernet()

    ''' <summary>
    ''' Field initializers, including NotificationsManager, the notification panel and the hardware
    ''' polling manager, run before this body, so the handlers wired here attach to objects that
    ''' already exist.
    ''' </summary>
    Public Sub New()
        RegisterNotificationSpecificEvents()
    End Sub

    ''' <summary>
    ''' CallerMemberName fills PropertyName with the calling property's name, so setters pass no
    ''' argument; an explicit name is given for derived read-only properties such as the
    ''' Show*ReportTab flags.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional PropertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    'Export Settings
    Private _ExportSettings As ExportSettingsViewModel
    ''' <summary>
    ''' Has no default, so bindings see Nothing until a caller assigns a view model.
    ''' </summary>
    Public Property ExportSettings As ExportSettingsViewModel
        Set(value As ExportSettingsViewModel)
            _ExportSettings = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _ExportSettings
        End Get
    End Property

    'Settings
    Private _ShowSyncNotification As Boolean = True
    Public Property ShowSyncNotification As Boolean
        Set(value As Boolean)
            _ShowSyncNotification = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _ShowSyncNotification
        End Get
    End Property

    'Voting Report Settings
    Private _VotePlusFeatures As List(Of String) = New List(Of String) From {"Priority Support (Phone, Email)", "100 Mobile Participants", "Software & Security Updates"}
    ''' <summary>
    ''' List(Of String) raises no collection notifications, so the view only refreshes when a whole
    ''' new list is assigned, not when items are added to the current one.
    ''' </summary>
    Public Property VotePlusFeatures As List(Of String)
        Set(value As List(Of String))
            _VotePlusFeatures = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _VotePlusFeatures
        End Get
    End Property

    'Voting Report Settings
    Private _VotingReportSettings As VotingReportViewModel
    Public Property VotingReportSettings As VotingReportViewModel
        Set(value As VotingReportViewModel)
            _VotingReportSettings = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _VotingReportSettings
        End Get
    End Property

    Private _IsPopupTitleVerticallyAligned As Boolean
    Public Property IsPopupTitleVerticallyAligned As Boolean
        Set(value As Boolean)
            _IsPopupTitleVerticallyAligned = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _IsPopupTitleVerticallyAligned
        End Get
    End Property

    ''' <summary>
    ''' Shows "Unknown" until a caller supplies a build number.
    ''' </summary>
    Private _LastEligibleBuildNumber As String = "Unknown"
    Public Property LastEligibleBuildNumber As String
        Set(value As String)
            _LastEligibleBuildNumber = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _LastEligibleBuildNumber
        End Get
    End Property

    'Used by manage ethernet bases
    Private _BaseIps As String
    ''' <summary>
    ''' Filled, together with BaseIds, by SetEthernetProperties, and sent out again through
    ''' setLockBoxPropertiesForEthernet when an Ethernet base reports its configuration.
    ''' </summary>
    Public Property BaseIps As String
        Get
            Return _BaseIps
        End Get
        Set(value As String)
            _BaseIps = value
            NotifyPropertyChanged()
        End Set
    End Property
    ''' <summary>
    ''' Stays "Not Available" until a base is selected (the SelectedBase setter copies its
    ''' matchMode) or a match mode arrives for the selected base.
    ''' </summary>
    Private _MyVoteMatchMode As String = "Not Available"
    Public Property MyVoteMatchMode As String
        Get
            Return _MyVoteMatchMode
        End Get
        Set(value As String)
            _MyVoteMatchMode = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _BaseIds As String
    Public Property BaseIds As String
        Get
            Return _BaseIds
        End Get
        Set(value As String)
            _BaseIds = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _AuthenticateFailedMessage As String
    Public Property AuthenticateFailedMessage As String
        Get
            Return _AuthenticateFailedMessage
        End Get
        Set(value As String)
            _AuthenticateFailedMessage = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _AuthenticateExpiredMessage As String
    Public Property AuthenticateExpiredMessage As String
        Get
            Return _AuthenticateExpiredMessage
        End Get
        Set(value As String)
            _AuthenticateExpiredMessage = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _ShowAuthenticateExpiredMessage As Boolean = False
    Public Property ShowAuthenticateExpiredMessage As Boolean
        Get
            Return _ShowAuthenticateExpiredMessage
        End Get
        Set(value As Boolean)
            _ShowAuthenticateExpiredMessage = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _ShowAuthenticateFailedMessage As Boolean = False
    Public Property ShowAuthenticateFailedMessage As Boolean
        Get
            Return _ShowAuthenticateFailedMessage
        End Get
        Set(value As Boolean)
            _ShowAuthenticateFailedMessage = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _EmployeeTagLabelText As String = "Tag"
    Public Property EmployeeTagLabelText As String
        Get
            Return _EmployeeTagLabelText
        End Get
        Set(value As String)
            _EmployeeTagLabelText = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _FirstName As String = "First Name"
    Public Property FirstName As String
        Get
            Return _FirstName
        End Get
        Set(value As String)
            _FirstName = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _LastName As String = "Last Name"
    Public Property LastName As String
        Get
            Return _LastName
        End Get
        Set(value As String)
            _LastName = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _KeypadSNLabelText As String = "Keypad"
    Public Property KeypadSNLabelText As String
        Get
            Return _KeypadSNLabelText
        End Get
        Set(value As String)
            _KeypadSNLabelText = value
            NotifyPropertyChanged()
        End Set
    End Property

    'Both of these hold the access key used on logging into online services
    Private _AccessKey As String = String.Empty
    ''' <summary>
    ''' An empty value or "demo" in any letter case makes EstablishNotificationSystemConnection and
    ''' RetryNotificationSystemConnection return without contacting the notifications manager.
    ''' </summary>
    Public Property AccessKey As String
        Get
            Return _AccessKey
        End Get
        Set(value As String)
            _AccessKey = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _SessionAccessKey As String = String.Empty
    Public Property SessionAccessKey As String
        Get
            Return _SessionAccessKey
        End Get
        Set(value As String)
            _SessionAccessKey = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _LoggedInUserAccessKey As String = "Demo"
    Public Property LoggedInUserAccessKey As String
        Get
            ' A blank or whitespace value is replaced in the field itself, so after the first read
            ' the stored value is "Login"; that replacement raises no PropertyChanged.
            If String.IsNullOrWhiteSpace(_LoggedInUserAccessKey) Then _LoggedInUserAccessKey = "Login"
            Return _LoggedInUserAccessKey
        End Get
        Set(value As String)
            _LoggedInUserAccessKey = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _ShowLoggedInUser As Boolean = True
    Public Property ShowLoggedInUser As Boolean
        Get
            Return _ShowLoggedInUser
        End Get
        Set(value As Boolean)
            _ShowLoggedInUser = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _Password As String = String.Empty
    Public Property Password As String
        Get
            Return _Password
        End Get
        Set(value As String)
            _Password = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _LoginButtonText As String = String.Empty
    Public Property LoginButtonText As String
        Get
            Return _LoginButtonText
        End Get
        Set(value As String)
            _LoginButtonText = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _LongOperationExtraInfo As String = String.Empty
    Public Property LongOperationExtraInfo As String
        Get
            Return _LongOperationExtraInfo
        End Get
        Set(value As String)
            _LongOperationExtraInfo = value
            NotifyPropertyChanged()
        End Set
    End Property
    ''' <summary>
    ''' Defaults to DateTime.MinValue until a sync time is assigned.
    ''' </summary>
    Private _LastSyncDateTime As DateTime
    Public Property LastSyncDateTime As DateTime
        Get
            Return _LastSyncDateTime
        End Get
        Set(value As DateTime)
            _LastSyncDateTime = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowOnlineStoreArea As Boolean = False
    Public Property ShowOnlineStoreArea As Boolean
        Get
            Return _ShowOnlineStoreArea
        End Get
        Set(value As Boolean)
            _ShowOnlineStoreArea = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowGoToHomeBtn As Boolean = False
    Public Property ShowGoToHomeBtn As Boolean
        Get
            Return _ShowGoToHomeBtn
        End Get
        Set(value As Boolean)
            _ShowGoToHomeBtn = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowBrandLogo As Boolean = True
    Public Property ShowBrandLogo As Boolean
        Get
            Return _ShowBrandLogo
        End Get
        Set(value As Boolean)
            _ShowBrandLogo = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowBackToPresenterBtn As Boolean = False
    Public Property ShowBackToPresenterBtn As Boolean
        Get
            Return _ShowBackToPresenterBtn
        End Get
        Set(value As Boolean)
            _ShowBackToPresenterBtn = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _BrandLogo As String = String.Empty
    Public Property BrandLogo As String
        Get
            Return _BrandLogo
        End Get
        Set(value As String)
            _BrandLogo = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowMainHeaderWithTabs As Boolean = False
    Public Property ShowMainHeaderWithTabs As Boolean
        Get
            Return _ShowMainHeaderWithTabs
        End Get
        Set(value As Boolean)
            _ShowMainHeaderWithTabs = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowMainHeaderWithoutTabs As Boolean = True
    Public Property ShowMainHeaderWithoutTabs As Boolean
        Get
            Return _ShowMainHeaderWithoutTabs
        End Get
        Set(value As Boolean)
            _ShowMainHeaderWithoutTabs = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _MainHeaderWithoutTabText As String = String.Empty
    Public Property MainHeaderWithoutTabText As String
        Get
            Return _MainHeaderWithoutTabText
        End Get
        Set(value As String)
            _MainHeaderWithoutTabText = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _LaunchList As String = String.Empty
    Public Property LaunchList As String
        Get
            Return _LaunchList
        End Get
        Set(value As String)
            _LaunchList = value
            NotifyPropertyChanged()
        End Set
    End Property

    'If step by step view to be shown
    Private _ShowStepByStepView As Boolean = True
    Public Property ShowStepByStepView As Boolean
        Get
            Return _ShowStepByStepView
        End Get
        Set(value As Boolean)
            _ShowStepByStepView = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowFeatureListView As Boolean = False
    Public Property ShowFeatureListView As Boolean
        Get
            Return _ShowFeatureListView
        End Get
        Set(value As Boolean)
            _ShowFeatureListView = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _DownloadTemplatesHeading As String = "Download Training Content"
    Public Property DownloadTemplatesHeading As String
        Get
            Return _DownloadTemplatesHeading
        End Get
        Set(value As String)
            _DownloadTemplatesHeading = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _DownloadTemplatesTitle As String = "Local Content"
    Public Property DownloadTemplatesTitle As String
        Get
            Return _DownloadTemplatesTitle
        End Get
        Set(value As String)
            _DownloadTemplatesTitle = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _DownloadTemplatesSubTitle As String = "Download Presentations"
    Public Property DownloadTemplatesSubTitle As String
        Get
            Return _DownloadTemplatesSubTitle
        End Get
        Set(value As String)
            _DownloadTemplatesSubTitle = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _SyncTemplatesBtnText As String = "Download Content"
    Public Property SyncTemplatesBtnText As String
        Get
            Return _SyncTemplatesBtnText
        End Get
        Set(value As String)
            _SyncTemplatesBtnText = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowTemplatesTabItems As Boolean = False
    Public Property ShowTemplatesTabItems As Boolean
        Get
            Return _ShowTemplatesTabItems
        End Get
        Set(value As Boolean)
            _ShowTemplatesTabItems = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _UploadPollsUIHeading As String = "Upload to Cloud"
    Public Property UploadPollsUIHeading As String
        Get
            Return _UploadPollsUIHeading
        End Get
        Set(value As String)
            _UploadPollsUIHeading = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ReportPollsUIHeading As String = "Run Excel Reports"
    Public Property ReportPollsUIHeading As String
        Get
            Return _ReportPollsUIHeading
        End Get
        Set(value As String)
            _ReportPollsUIHeading = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _UploadPollsUITitle As String = String.Empty
    Public Property UploadPollsUITitle As String
        Get
            Return _UploadPollsUITitle
        End Get
        Set(value As String)
            _UploadPollsUITitle = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _UploadPollUISubTitle As String = "Below are polled sessions that you can upload to the cloud. Select one or multiple items by using CTRL or SHIFT + click. Syncing with the cloud will remove them from your local computer, so make sure you run your local reports before you do this."
    Public Property UploadPollUISubTitle As String
        Get
            Return _UploadPollUISubTitle
        End Get
        Set(value As String)
            _UploadPollUISubTitle = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ReportPollsUiSubtitle As String = "Below are polled sessions that you can reports or. Select one or multiple items by using CTRL or SHIFT + click."
    Public Property ReportPollsUISubtitle As String
        Get
            Return _ReportPollsUiSubtitle
        End Get
        Set(value As String)
            _ReportPollsUiSubtitle = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ReportsTabSubtitleText As String
    Public Property ReportsTabSubtitleText As String
        Get
            Return _ReportsTabSubtitleText
        End Get
        Set(value As String)
            _ReportsTabSubtitleText = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _FreeFeaturesTitle As String = "DESKTOP SOFTWARE & HARDWARE"
    Public Property FreeFeaturesTitle As String
        Get
            Return _FreeFeaturesTitle
        End Get
        Set(value As String)
            _FreeFeaturesTitle = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _FreeFeaturesSubTitle As String = "Free Forever. No Internet Required. No Subscription Needed."
    Public Property FreeFeaturesSubTitle As String
        Get
            Return _FreeFeaturesSubTitle
        End Get
        Set(value As String)
            _FreeFeaturesSubTitle = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _SubscriptionServiceName As String = "VOTE+"
    Public Property SubscriptionServiceName As String
        Get
            Return _SubscriptionServiceName
        End Get
        Set(value As String)
            _SubscriptionServiceName = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Field initializers run in declaration order, so this price must stay above the string built
    ''' from it.
    ''' </summary>
    Private SubscriptionServicePricePerYear As Double = 895
    ''' <summary>
    ''' Built once when the instance is created: 895 formats as "895", giving "$895/Year"; assigning
    ''' a new price afterwards does not rebuild this string.
    ''' </summary>
    Private SubscriptionServicePricePerYearString As String = "$" + SubscriptionServicePricePerYear.ToString + "/Year"
    Private _DesktopFeaturesTitle As String = "Desktop Software"
    Public Property DesktopFeaturesTitle As String
        Get
            Return _DesktopFeaturesTitle
        End Get
        Set(value As String)
            _DesktopFeaturesTitle = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Reads the SubscriptionServiceName property, whose backing field is initialized earlier; if
    ''' this line moved above that field, VB would treat the Nothing value as empty and the title
    ''' would read "ADVANCE SOFTWARE &amp;  Subscription".
    ''' </summary>
    Private _PaidFeaturesTitle As String = "ADVANCE SOFTWARE & " + SubscriptionServiceName + " Subscription"
    Public Property PaidFeaturesTitle As String
        Get
            Return _PaidFeaturesTitle
        End Get
        Set(value As String)
            _PaidFeaturesTitle = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' With the defaults this yields "Advance Functionality. Low-Cost Subscription ($895/Year).";
    ''' it is also fixed at construction time.
    ''' </summary>
    Private _PaidFeaturesSubTitle As String = "Advance Functionality. Low-Cost Subscription (" + SubscriptionServicePricePerYearString + ")."
    Public Property PaidFeaturesSubTitle As String
        Get
            Return _PaidFeaturesSubTitle
        End Get
        Set(value As String)
            _PaidFeaturesSubTitle = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _IsDemoMode As Boolean = True
    Public Property IsDemoMode As Boolean
        Get
            Return _IsDemoMode
        End Get
        Set(value As Boolean)
            _IsDemoMode = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _IsValidSubscription As Boolean = False
    Public Property IsValidSubscription As Boolean
        Get
            Return _IsValidSubscription
        End Get
        Set(value As Boolean)
            _IsValidSubscription = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _IsSubscriptionExpired As Boolean = False
    Public Property IsSubscriptionExpired As Boolean
        Get
            Return _IsSubscriptionExpired
        End Get
        Set(value As Boolean)
            _IsSubscriptionExpired = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _IsDashboardVisible As Boolean = True
    Public Property IsDashboardVisible As Boolean
        Get
            Return _IsDashboardVisible
        End Get
        Set(value As Boolean)
            _IsDashboardVisible = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _IsTownVoteSubscriptionExpired As Boolean = False
    Public Property IsTownVoteSubscriptionExpired As Boolean
        Get
            Return _IsTownVoteSubscriptionExpired
        End Get
        Set(value As Boolean)
            _IsTownVoteSubscriptionExpired = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _IsTownVoteSubscription As Boolean = False
    Public Property IsTownVoteSubscription As Boolean
        Get
            Return _IsTownVoteSubscription
        End Get
        Set(value As Boolean)
            _IsTownVoteSubscription = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Holds a comma-separated list of report names; the seven Show*ReportTab properties have no
    ''' setters of their own, so this setter raises their change notifications to make the report
    ''' tabs re-evaluate.
    ''' </summary>
    Private _ReportsToShow As String = "By Question,All Data"
    Public Property ReportsToShow As String
        Get
            Return _ReportsToShow
        End Get
        Set(value As String)
            _ReportsToShow = value
            NotifyPropertyChanged()
            NotifyPropertyChanged("ShowByQuestionReportTab")
            NotifyPropertyChanged("ShowCompareReportTab")
            NotifyPropertyChanged("ShowFilterReportTab")
            NotifyPropertyChanged("ShowGradedReportTab")
            NotifyPropertyChanged("ShowAllDataReportTab")
            NotifyPropertyChanged("ShowTextingReportTab")
            NotifyPropertyChanged("ShowTimelineReportTab")
        End Set
    End Property

    ''' <summary>
    ''' Matching is a case-sensitive substring test, so the default "By Question,All Data" makes
    ''' this and ShowAllDataReportTab True and the other five False; the Try turns the exception
    ''' from a Nothing ReportsToShow into False.
    ''' </summary>
    Public ReadOnly Property ShowByQuestionReportTab As Boolean
        Get
            Try
                If ReportsToShow.Contains("By Question") Then Return True
            Catch
            End Try

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Same substring test for "Compare"; a value such as "Compare Reports" would also match, since
    ''' no splitting on commas is done.
    ''' </summary>
    Public ReadOnly Property ShowCompareReportTab As Boolean
        Get
            Try
                If ReportsToShow.Contains("Compare") Then Return True
            Catch
            End Try

            Return False
        End Get
    End Property

    Public ReadOnly Property ShowFilterReportTab As Boolean
        Get
            Try
                If ReportsToShow.Contains("Filter") Then Return True
            Catch
            End Try

            Return False
        End Get
    End Property


    Public ReadOnly Property ShowGradedReportTab As Boolean
        Get
            Try
                If ReportsToShow.Contains("Graded") Then Return True
            Catch
            End Try

            Return False
        End Get
    End Property

    ''' <summary>
    ''' True for the default value, so the All Data tab is shown until ReportsToShow is replaced
    ''' with a list that lacks "All Data".
    ''' </summary>
    Public ReadOnly Property ShowAllDataReportTab As Boolean
        Get
            Try
                If ReportsToShow.Contains("All Data") Then Return True
            Catch
            End Try

            Return False
        End Get
    End Property

    Public ReadOnly Property ShowTextingReportTab As Boolean
        Get
            Try
                If ReportsToShow.Contains("Texting") Then Return True
            Catch
            End Try

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Same substring test for "Timeline"; unrelated to EnableTimeline, which is a separate flag.
    ''' </summary>
    Public ReadOnly Property ShowTimelineReportTab As Boolean
        Get
            Try
                If ReportsToShow.Contains("Timeline") Then Return True
            Catch
            End Try

            Return False
        End Get
    End Property

    Private _ShowVotingReportTab As Boolean = True
    Public Property ShowVotingReportTab As Boolean
        Get
            Return _ShowVotingReportTab
        End Get
        Set(value As Boolean)
            _ShowVotingReportTab = value
            NotifyPropertyChanged()
        End Set
    End Property


    Private _ShowUploadPollHeaderSection As Boolean = False
    Public Property ShowUploadPollHeaderSection As Boolean
        Get
            Return _ShowUploadPollHeaderSection
        End Get
        Set(value As Boolean)
            _ShowUploadPollHeaderSection = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _UploadPollsBtnText As String = "Upload Completed Presentations"
    Public Property UploadPollsBtnText As String
        Get
            Return _UploadPollsBtnText
        End Get
        Set(value As String)
            _UploadPollsBtnText = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowArchivePollsBtn As Boolean = False
    Public Property ShowArchivePollsBtn As Boolean
        Get
            Return _ShowArchivePollsBtn
        End Get
        Set(value As Boolean)
            _ShowArchivePollsBtn = value
            NotifyPropertyChanged()
        End Set
    End Property

    'Flag to determine if we have to keep local reports
    Private _KeepLocalReports As Boolean = True
    Public Property KeepLocalReports As Boolean
        Get
            Return _KeepLocalReports
        End Get
        Set(value As Boolean)
            _KeepLocalReports = value
            NotifyPropertyChanged()
        End Set
    End Property

    'Flag for dorravo admin user
    Private _ArchiveAdminFlag As Boolean = False
    ''' <summary>
    ''' Setting True also turns on the upload header section; setting False leaves that section as
    ''' it was.
    ''' </summary>
    Public Property ArchiveAdminFlag As Boolean
        Get
            Return _ArchiveAdminFlag
        End Get
        Set(value As Boolean)
            _ArchiveAdminFlag = value
            If _ArchiveAdminFlag = True Then ShowUploadPollHeaderSection = True
            NotifyPropertyChanged()
        End Set
    End Property

    Private _AllowRestoreDeletedPolls As Boolean = False
    Public Property AllowRestoreDeletedPolls As Boolean
        Get
            Return _AllowRestoreDeletedPolls
        End Get
        Set(value As Boolean)
            _AllowRestoreDeletedPolls = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowToastMessage As Boolean
    Public Property ShowToastMessage As Boolean
        Get
            Return _ShowToastMessage
        End Get
        Set(value As Boolean)
            _ShowToastMessage = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ToastMessage As String = String.Empty
    Public Property ToastMessage As String
        Get
            Return _ToastMessage
        End Get
        Set(value As String)
            _ToastMessage = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ToastHeaderMessage As String = String.Empty
    Public Property ToastHeaderMessage As String
        Get
            Return _ToastHeaderMessage
        End Get
        Set(value As String)
            _ToastHeaderMessage = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _EnableTimeline As Boolean = False
    Public Property EnableTimeline As Boolean
        Get
            Return _EnableTimeline
        End Get
        Set(value As Boolean)
            _EnableTimeline = value
            NotifyPropertyChanged()
        End Set
    End Property

    'Flag if application has to be disabled
    Private _DisableApplication As Boolean = False
    Public Property DisableApplication As Boolean
        Get
            Return _DisableApplication
        End Get
        Set(value As Boolean)
            _DisableApplication = value
            NotifyPropertyChanged()
        End Set
    End Property

    'Show toast message with hyperlink?
    Private _ShowToastMessageWithHyperlink As Boolean = False
    Public Property ShowToastMessageWithHyperlink As Boolean
        Get
            Return _ShowToastMessageWithHyperlink
        End Get
        Set(value As Boolean)
            _ShowToastMessageWithHyperlink = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowTopBannerMsg As Boolean = False
    Public Property ShowTopBannerMsg As Boolean
        Get
            Return _ShowTopBannerMsg
        End Get
        Set(value As Boolean)
            _ShowTopBannerMsg = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _TopBannerMsgText As String = String.Empty
    Public Property TopBannerMsgText As String
        Get
            Return _TopBannerMsgText
        End Get
        Set(value As String)
            _TopBannerMsgText = value
            NotifyPropertyChanged()
        End Set
    End Property


    Private _ShowDemoModeButton As Boolean = False
    Public Property ShowDemoModeButton As Boolean
        Get
            Return _ShowDemoModeButton
        End Get
        Set(value As Boolean)
            _ShowDemoModeButton = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowLoginDemoModeButton As Boolean = True
    Public Property ShowLoginDemoModeButton As Boolean
        Get
            Return _ShowLoginDemoModeButton
        End Get
        Set(value As Boolean)
            _ShowLoginDemoModeButton = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _EnableGoToStartButton As Boolean = True
    Public Property EnableGoToStartButton As Boolean
        Get
            Return _EnableGoToStartButton
        End Get
        Set(value As Boolean)
            _EnableGoToStartButton = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _LongOperationPopupSubTitle As String = "Until you activate your subscription, you will not be able to access CloudVOTE services and you will only be able to use 20 keypads (Demo Mode). If you don't have a CloudVOTE subscription, you can get one at www.pollservice.example"
    Public Property LongOperationPopupSubTitle As String
        Get
            Return _LongOperationPopupSubTitle
        End Get
        Set(value As String)
            _LongOperationPopupSubTitle = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _LongOperationInnerHeadingText As String = String.Empty
    Public Property LongOperationInnerHeadingText As String
        Get
            Return _LongOperationInnerHeadingText
        End Get
        Set(value As String)
            _LongOperationInnerHeadingText = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowLongOperationInnerHeading As Boolean = False
    Public Property ShowLongOperationInnerHeading As Boolean
        Get
            Return _ShowLongOperationInnerHeading
        End Get
        Set(value As Boolean)
            _ShowLongOperationInnerHeading = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowGoBackOnExit As Boolean
    Public Property ShowGoBackOnExit As Boolean
        Get
            Return _ShowGoBackOnExit
        End Get
        Set(value As Boolean)
            _ShowGoBackOnExit = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Created with this instance and never replaced, so the handlers wired in the constructor stay
    ''' attached for its whole lifetime.
    ''' </summary>
    Public ReadOnly NotificationsManager As New NotificationsManager

    Private _NotificationPanelViewModel As New NotificationPanelViewModel
    Public ReadOnly Property NotificationPanelViewModel() As NotificationPanelViewModel
        Get
            Return Me._NotificationPanelViewModel
        End Get
    End Property

    ''' <summary>
    ''' Auto property, so changes raise no PropertyChanged.
    ''' </summary>
    Public Property ActionStartTime As DateTime

    Private _Notification As NotificationViewModel
    Public Property Notification As NotificationViewModel
        Get
            Return _Notification
        End Get
        Set(value As NotificationViewModel)
            _Notification = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _DismissNotificationCommand As RelayCommand
    Public ReadOnly Property DismissNotificationCommand As RelayCommand
        Get
            ' Created on first read and reused afterwards; the command parameter from the view is
            ' passed through as the notification id.
            If IsNothing(_DismissNotificationCommand) Then _DismissNotificationCommand = New RelayCommand(Sub(notificationId) Me.DismissNotification(notificationId))
            Return _DismissNotificationCommand
        End Get
    End Property

    Private _TakeActionAgainstNotificationCommand As RelayCommand
    Public ReadOnly Property TakeActionAgainstNotificationCommand As RelayCommand
        Get
            ' The command parameter arrives as Object and is converted implicitly to Integer for
            ' TakeActionAgainstNotification, so the view must supply a value convertible to
            ' Integer.
            If IsNothing(_TakeActionAgainstNotificationCommand) Then _TakeActionAgainstNotificationCommand = New RelayCommand(Sub(actionTypeId) TakeActionAgainstNotification(actionTypeId))
            Return _TakeActionAgainstNotificationCommand
        End Get
    End Property

    ''' <summary>
    ''' Hides the popup first, which ShowNotification opened to view the notification, then asks the
    ''' panel to dismiss it; if the panel raises NotificationDismissed, the constructor's wiring
    ''' hands it to the notifications manager.
    ''' </summary>
    Private Sub DismissNotification(notificationId As Object)
        RaiseEvent HidePopup()
        Me.NotificationPanelViewModel.DismissNotification(notificationId)
    End Sub

    ''' <summary>
    ''' Delegates to the panel, whose NotificationActionTaken event is wired to the notifications
    ''' manager.
    ''' </summary>
    Public Sub SetNotificationActionTaken(actionType As NotificationAction, startTime As DateTime)
        Me.NotificationPanelViewModel.ActionTaken(actionType, startTime)
    End Sub

    ''' <summary>
    ''' Uses AccessKey, not LoggedInUserAccessKey, so the "Demo" default of the latter does not
    ''' affect this check.
    ''' </summary>
    Public Sub EstablishNotificationSystemConnection()
        If String.IsNullOrEmpty(AccessKey) OrElse AccessKey.Equals("demo", StringComparison.OrdinalIgnoreCase) Then Return
        Me.NotificationsManager.EstablishConnection(AccessKey)
    End Sub

    ''' <summary>
    ''' Records the retry with the current time before asking the manager to reconnect, then closes
    ''' the popup that offered the retry.
    ''' </summary>
    Public Sub RetryNotificationSystemConnection()
        If String.IsNullOrEmpty(AccessKey) OrElse AccessKey.Equals("demo", StringComparison.OrdinalIgnoreCase) Then Return
        SetNotificationActionTaken(NotificationAction.RetryConnection, DateTime.Now)
        Me.NotificationsManager.RetryConnection()
        RaiseEvent HidePopup()
    End Sub

    ''' <summary>
    ''' Has no access-key check, so it also runs in demo mode; the connection ends before the panel
    ''' is cleared.
    ''' </summary>
    Public Sub RemoveNotificationSystemConnection()
        Me.NotificationsManager.EndConnection()
        Me.NotificationPanelViewModel.ClearNotifications()
    End Sub

    ''' <summary>
    ''' Each RemoveHandler precedes its AddHandler so that calling this again leaves exactly one
    ''' subscription; removing a handler that is not attached does nothing. Received notifications
    ''' flow from manager to panel, dismissals and actions flow from panel to manager, and panel
    ''' actions, panel show requests and manager template blocks come back to this class.
    ''' </summary>
    Private Sub RegisterNotificationSpecificEvents()
        RemoveHandler Me.NotificationsManager.NotificationsReceived, AddressOf Me.NotificationPanelViewModel.AddNotifications
        AddHandler Me.NotificationsManager.NotificationsReceived, AddressOf Me.NotificationPanelViewModel.AddNotifications
        RemoveHandler Me.NotificationPanelViewModel.NotificationDismissed, AddressOf Me.NotificationsManager.DismissNotification
        AddHandler Me.NotificationPanelViewModel.NotificationDismissed, AddressOf Me.NotificationsManager.DismissNotification
        RemoveHandler Me.NotificationPanelViewModel.NotificationActionTaken, AddressOf Me.NotificationsManager.SetNotificationActionTaken
        AddHandler Me.NotificationPanelViewModel.NotificationActionTaken, AddressOf Me.NotificationsManager.SetNotificationActionTaken
        RemoveHandler Me.NotificationPanelViewModel.TakeActionAgainstNotification, AddressOf TakeActionAgainstNotification
        AddHandler Me.NotificationPanelViewModel.TakeActionAgainstNotification, AddressOf TakeActionAgainstNotification
        RemoveHandler Me.NotificationPanelViewModel.ShowNotification, AddressOf ShowNotification
        AddHandler Me.NotificationPanelViewModel.ShowNotification, AddressOf ShowNotification
        RemoveHandler Me.NotificationsManager.BlockTemplate, AddressOf OnBlockTemplate
        AddHandler Me.NotificationsManager.BlockTemplate, AddressOf OnBlockTemplate
    End Sub

    Private Sub OnBlockTemplate(templateId As String)
        RaiseEvent BlockTemplate(templateId)
    End Sub

    ''' <summary>
    ''' Stores the notification for binding before raising ShowPopup, so the popup already has its
    ''' content when it opens.
    ''' </summary>
    Private Sub ShowNotification(notification As NotificationViewModel)
        Me.Notification = notification
        RaiseEvent ShowPopup(LongOperationType.ViewNotification)
    End Sub

    Private _UseWindowsMediaPlayer As Boolean = False
    Public Property UseWindowsMediaPlayer As Boolean
        Get
            Return _UseWindowsMediaPlayer
        End Get
        Set(value As Boolean)
            _UseWindowsMediaPlayer = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' The Integer id is converted implicitly to NotificationAction when the event is raised.
    ''' </summary>
    Private Sub TakeActionAgainstNotification(actionTypeId As Integer)
        RaiseEvent TakeAction(actionTypeId)
    End Sub
#End Region

#Region "Settings Tab function"
    '--------------------------------------------------
    'Code added for handling operatons on Settings tab
    'Find all base stations
    'Configure current base station
    'Configure keypad ranges
    '--------------------------------------------------
    Dim HardwarePollingManagerObj As New HardwarePollingManager.HardwarePollingManager(True, PathsLocator.GetFolderPath(PathsLocator.LocationNames.CloudVoteAppRoot), False)

    'Get App logger
    Private ReadOnly _Logger As LoggingLibrary.Logging = New LoggingLibrary.Logging(NameOf(MainWindowViewModel))

    ''' <summary>
    ''' Set True only after OpenPolling succeeds in StartTestKeypads and back to False by
    ''' StopTestingKeypadsAsync; it decides whether ClosePolling is needed.
    ''' </summary>
    Private _IsTestKeypadPollingActive As Boolean = False
    Private Const BASE_CONNECTED_MSG As String = "Connected"
    Private Const BASE_DISCONNECTED_MSG As String = "Disconnected"

    ''' <summary>
    ''' Set True at the start of each detection path and back to False only in
    ''' OnHardwareInitializationComplete.
    ''' </summary>
    Private _DetectingBases As Boolean
    Public Property DetectingBases As Boolean
        Set(value As Boolean)
            _DetectingBases = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _DetectingBases
        End Get
    End Property

    ''' <summary>
    ''' Set by ValidateKeypadRange; together with InvalidKeyIDMax it gates
    ''' UpdateBaseKeypadRangeCommand.
    ''' </summary>
    Private _InvalidKeyIDMin As Boolean
    Public Property InvalidKeyIDMin As Boolean
        Set(value As Boolean)
            _InvalidKeyIDMin = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _InvalidKeyIDMin
        End Get
    End Property

    Private _InvalidKeyIDMax As Boolean
    Public Property InvalidKeyIDMax As Boolean
        Set(value As Boolean)
            _InvalidKeyIDMax = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _InvalidKeyIDMax
        End Get
    End Property


    ''' <summary>
    ''' The setter validates before notifying, so the invalid flags and the command's enabled state
    ''' are already current when the view reads the new value; validation checks both ends, so
    ''' changing only the minimum re-evaluates the maximum against it too.
    ''' </summary>
    Private _KeyIDMin As String
    Public Property KeyIDMin As String
        Set(value As String)
            _KeyIDMin = value
            ValidateKeypadRange()
            NotifyPropertyChanged()
        End Set
        Get
            Return _KeyIDMin
        End Get
    End Property

    ''' <summary>
    ''' Holds the edited base ID sent to SetBaseProperties; SelectedBase.BaseID takes this value
    ''' only after SetBaseProperties returns True.
    ''' </summary>
    Private _BaseIdSetting As String
    Public Property BaseIdSetting As String
        Set(value As String)
            _BaseIdSetting = value
            NotifyPropertyChanged()

        End Set
        Get
            Return _BaseIdSetting
        End Get
    End Property

    Private _KeyIDMax As String
    Public Property KeyIDMax As String
        Set(value As String)
            _KeyIDMax = value
            ValidateKeypadRange()
            NotifyPropertyChanged()
        End Set
        Get
            Return _KeyIDMax
        End Get
    End Property

    Private _EthernetChecked As Boolean = False
    Public Property EthernetChecked As Boolean
        Set(value As Boolean)
            _EthernetChecked = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _EthernetChecked
        End Get
    End Property


    'Some private members for generating events
    Private _group1 As Boolean = False
    ''' <summary>
    ''' group1 to group5 mirror the selected "ProVote" base's five flags, OneToHundred through
    ''' FourHundredOneToFiveHundred, and are sent back with SetPollingGroups.
    ''' </summary>
    Public Property group1 As Boolean
        Set(value As Boolean)
            _group1 = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _group1
        End Get
    End Property

    Private _group2 As Boolean = False
    Public Property group2 As Boolean
        Set(value As Boolean)
            _group2 = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _group2
        End Get
    End Property

    Private _group3 As Boolean = False
    Public Property group3 As Boolean
        Set(value As Boolean)
            _group3 = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _group3
        End Get
    End Property


    Private _group4 As Boolean = False
    Public Property group4 As Boolean
        Set(value As Boolean)
            _group4 = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _group4
        End Get
    End Property

    Private _group5 As Boolean = False
    Public Property group5 As Boolean
        Set(value As Boolean)
            _group5 = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _group5
        End Get
    End Property

    ''' <summary>
    ''' An ObservableCollection, so adds and clears update the list view; each connect handler
    ''' checks BaseID first, so a base reported twice appears once.
    ''' </summary>
    Private _DetectedBases As ObservableCollection(Of BaseInfo) = New ObservableCollection(Of BaseInfo)
    Public Property DetectedBases As ObservableCollection(Of BaseInfo)
        Set(value As ObservableCollection(Of BaseInfo))
            _DetectedBases = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _DetectedBases
        End Get
    End Property

    ''' <summary>
    ''' True only while a base is selected and its keypad range has been filled in by
    ''' PopulateKeypadRange.
    ''' </summary>
    Private _TestKeypadEnabled As Boolean = False
    Public Property TestKeypadEnabled As Boolean
        Set(value As Boolean)
            _TestKeypadEnabled = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _TestKeypadEnabled
        End Get
    End Property

    'Are bases connected?
    Private _AreBasesConnected As Boolean
    Public Property AreBasesConnected As Boolean
        Set(value As Boolean)
            _AreBasesConnected = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _AreBasesConnected
        End Get
    End Property

    ''' <summary>
    ''' Starts as the disconnected text; connect handlers switch it to BASE_CONNECTED_MSG and
    ''' DisconnectAllBases switches it back.
    ''' </summary>
    Private _SettingsBaseConnectedMsg As String = BASE_DISCONNECTED_MSG
    Public Property SettingsBaseConnectedMsg As String
        Set(value As String)
            _SettingsBaseConnectedMsg = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _SettingsBaseConnectedMsg
        End Get
    End Property

    Private _SettingsBaseIp As String = "0.0.0.0"
    Public Property SettingsBaseIp As String
        Set(value As String)
            _SettingsBaseIp = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _SettingsBaseIp
        End Get
    End Property

    Private _SettingsBaseSubnet As String = "0.0.0.0"
    Public Property SettingsBaseSubnet As String
        Set(value As String)
            _SettingsBaseSubnet = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _SettingsBaseSubnet
        End Get
    End Property

    Private _SettingsBaseGateway As String = "0.0.0.0"
    Public Property SettingsBaseGateway As String
        Set(value As String)
            _SettingsBaseGateway = value
            NotifyPropertyChanged()
        End Set
        Get
            Return _SettingsBaseGateway
        End Get
    End Property


    ''' <summary>
    ''' Order matters: the base's network values, ID and match mode are copied first, then
    ''' ResetBaseTab sets the base type (and, for "ProVote", a 1 to 100 range), then
    ''' PopulateBaseSettings fills the range or groups. The task from StopTestingKeypadsAsync is not
    ''' awaited, so the setter returns while polling may still be closing. Assigning Nothing skips
    ''' the copying, and PopulateBaseSettings then does nothing.
    ''' </summary>
    Private _SelectedBase As BaseInfo
    Public Property SelectedBase As BaseInfo
        Set(value As BaseInfo)
            _SelectedBase = value
            If _SelectedBase IsNot Nothing Then
                SettingsBaseSubnet = _SelectedBase.Subnet
                SettingsBaseGateway = _SelectedBase.Gateway
                SettingsBaseIp = _SelectedBase.IP
                BaseIdSetting = SelectedBase.BaseID.ToString()
                MyVoteMatchMode = SelectedBase.matchMode
                ResetBaseTab()
            End If
            'Populate UI based on base type
            PopulateBaseSettings()
            StopTestingKeypadsAsync()
            NotifyPropertyChanged()
        End Set
        Get
            Return _SelectedBase
        End Get
    End Property

    Private _RefreshBaseListCommand As RelayCommand
    Public ReadOnly Property RefreshBaseListCommand As RelayCommand
        Get
            If IsNothing(_RefreshBaseListCommand) Then
                ' For base type "2" the subscriber handles the refresh through GetEthernetInfo;
                ' every other type redetects locally.
                _RefreshBaseListCommand = New RelayCommand(
                    Sub()
                        If CurrentBaseType = "2" Then
                            RaiseEvent GetEthernetInfo()
                        Else
                            DetectBases()
                        End If
                    End Sub)
            End If
            Return _RefreshBaseListCommand
        End Get
    End Property

    Private _ConnectEthernet As RelayCommand
    Public ReadOnly Property ConnectEthernet As RelayCommand
        Get
            ' DetectEthernetBases only registers handlers and shows the popup; the call in this
            ' class that starts Ethernet initialization is in ConnectToEthernet.
            If IsNothing(_ConnectEthernet) Then _ConnectEthernet = New RelayCommand(AddressOf DetectEthernetBases)
            Return _ConnectEthernet
        End Get
    End Property


    Private _UpdateBaseKeypadRangeCommand As RelayCommand
    Public ReadOnly Property UpdateBaseKeypadRangeCommand As RelayCommand
        Get
            If IsNothing(_UpdateBaseKeypadRangeCommand) Then
                ' The update command is enabled only while both range flags are False;
                ' ValidateKeypadRange calls RaiseCanExecuteChanged so the button state follows
                ' each edit.
                _UpdateBaseKeypadRangeCommand = New RelayCommand(
                    Sub() UpdateSelectedBaseKeypadRange(),
                    Function() Not InvalidKeyIDMax AndAlso Not InvalidKeyIDMin)
            End If
            Return _UpdateBaseKeypadRangeCommand
        End Get
    End Property

    Private _StartTestKeypadCommand As RelayCommand
    Public ReadOnly Property StartTestKeypadCommand As RelayCommand
        Get
            If IsNothing(_StartTestKeypadCommand) Then _StartTestKeypadCommand = New RelayCommand(AddressOf StartTestKeypads)
            Return _StartTestKeypadCommand
        End Get
    End Property

    Private _StopTestKeypadCommand As RelayCommand
    Public ReadOnly Property StopTestKeypadCommand As RelayCommand
        Get
            If IsNothing(_StopTestKeypadCommand) Then _StopTestKeypadCommand = New RelayCommand(AddressOf StopTestKeypads)
            Return _StopTestKeypadCommand
        End Get
    End Property

    ''' <summary>
    ''' KeyIDMin is assigned before KeyIDMax, so the validation run by the first assignment compares
    ''' the new minimum with the previous maximum; the second assignment settles both flags. With no
    ''' base selected, the empty strings fail parsing and disable the update command.
    ''' </summary>
    Private Sub PopulateKeypadRange()
        If _SelectedBase IsNot Nothing Then
            KeyIDMin = _SelectedBase.KeyIDMin.ToString
            KeyIDMax = _SelectedBase.KeyIDMax.ToString
            BaseIdSetting = _SelectedBase.BaseID.ToString

            ' Runs after KeyIDMax is set, because the slice size is derived from it.
            UpdateDisplayedKeypads()
            TestKeypadEnabled = True
        Else
            KeyIDMin = ""
            KeyIDMax = ""
            TestKeypadEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Any base type other than "ProVote" ("MyVote", "Ethernet", "Enjoy") is edited through a
    ''' keypad ID range; "ProVote" uses the five polling groups.
    ''' </summary>
    Private Sub PopulateBaseSettings()
        If _SelectedBase IsNot Nothing Then
            Dim baseType As String = _SelectedBase.BaseType
            If baseType <> "ProVote" Then
                PopulateKeypadRange()
            Else
                PopulatePollingGroups()
            End If
        End If
    End Sub

    Private Sub PopulatePollingGroups()
        Dim basetype As String
        If _SelectedBase IsNot Nothing Then
            basetype = _SelectedBase.BaseType
            If basetype = "ProVote" Then
                group1 = _SelectedBase.OneToHundred
                group2 = _SelectedBase.HundredOneToTwoHundred
                group3 = _SelectedBase.TwoHundredOneToThreeHundred
                group4 = _SelectedBase.ThreeHundredOneToFourHundred
                group5 = _SelectedBase.FourHundredOneToFiveHundred
            End If
        End If
    End Sub

    ''' <summary>
    ''' Example: min "1" and max "100" clear both flags; min "0" flags the minimum; max "10000"
    ''' flags the maximum because it exceeds 9999; min "50" with max "50" flags the maximum because
    ''' it must be larger than the minimum. Text that fails parsing leaves 0, which fails the later
    ''' range checks, so unparsable input ends flagged as well.
    ''' </summary>
    Private Sub ValidateKeypadRange()
        Dim minKeyId As Long = -1
        Dim maxKeyId As Long = -1
        If Not Long.TryParse(KeyIDMin, minKeyId) Then
            InvalidKeyIDMin = True
        End If

        If Not Long.TryParse(KeyIDMax, maxKeyId) Then
            InvalidKeyIDMax = True
        End If

        ' A valid minimum lies from 1 to 9998, leaving room for a larger maximum.
        If minKeyId < 1 OrElse minKeyId >= MAX_MYVOTE_KEYPADID Then
            InvalidKeyIDMin = True
        Else
            InvalidKeyIDMin = False
        End If
        ' A valid maximum lies from 2 to 9999 and must exceed the minimum; a failed minimum parse
        ' leaves 0 there, so the maximum is then judged only on its own bounds.
        If maxKeyId <= 1 OrElse maxKeyId > MAX_MYVOTE_KEYPADID Then
            InvalidKeyIDMax = True
        ElseIf minKeyId >= maxKeyId Then
            InvalidKeyIDMax = True
        Else
            InvalidKeyIDMax = False
        End If

        'Update relay command 
        UpdateBaseKeypadRangeCommand.RaiseCanExecuteChanged()
    End Sub

    'Collecting test status for this keypad
    Private Sub OnTestKeypadStatusRecieved(BaseTag As String, KeyID As Long, InputStatus As Long, ChargeStatus As Long, BatteryVoltage As Double, RfIntensity As Long)
        ' Keypads are matched by their string ID, so a status for an ID outside the current test
        ' range finds nothing and is ignored.
        Dim TargetKeypad As Keypad = AllKeypads.FirstOrDefault(Function(k) k.KeypadID = KeyID.ToString)
        If (Not (TargetKeypad Is Nothing)) Then
            ' Formatted to two decimals, and the warning below compares this formatted value:
            ' 2.496 V becomes "2.50", which is not below the default threshold 2.5, while 2.46 V
            ' is.
            TargetKeypad.BatteryVoltage = BatteryVoltage.ToString("N2")
            TargetKeypad.SignalStrength = RfIntensity.ToString

            TargetKeypad.BatteryWarning = TargetKeypad.BatteryVoltage < Convert.ToDouble(VoltsThreshold)
            TargetKeypad.SignalWarning = TargetKeypad.SignalStrength > Convert.ToDouble(StrengthThreshold)

            ' Rebuilds the displayed slice so that assigning a new list raises PropertyChanged and
            ' the grid re-reads the keypads.
            UpdateDisplayedKeypads()
        End If
    End Sub

    Private Sub OnTestKeypadResponseRecieved(ResponseReceived As Response)
        Try
            ' Marks a keypad as having answered; responses for IDs outside the test range are
            ' ignored, but the slice is refreshed either way.
            Dim TargetKeypad As Keypad = AllKeypads.FirstOrDefault(Function(k) k.KeypadID = ResponseReceived.KeypadID.ToString)
            If (Not (TargetKeypad Is Nothing)) Then
                TargetKeypad.IsResponseReceived = True
            End If
            UpdateDisplayedKeypads()
        Catch ex As Exception
            RaiseEvent HandleException("MainWindowViewModel.OnTestKeypadResponseRecieved", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Handles each base type separately; a BaseType outside the four handled values changes
    ''' nothing, and a False result from SetBaseProperties produces no toast and leaves BaseID
    ''' unchanged.
    ''' </summary>
    Private Sub UpdateSelectedBaseKeypadRange()
        Try
            If (Not (SelectedBase Is Nothing)) Then
                ' The range is copied into the base before the hardware call, so the base keeps
                ' the edited range even when SetBaseProperties returns False; the current BaseID
                ' is passed as the target and BaseIdSetting as the new ID.
                If SelectedBase.BaseType = "MyVote" Or SelectedBase.BaseType = "Ethernet" Then
                    SelectedBase.KeyIDMax = KeyIDMax
                    SelectedBase.KeyIDMin = KeyIDMin
                    'Broadcast setting changes with the package
                    If HardwarePollingManagerObj.SetBaseProperties(SelectedBase.BaseID, BaseIdSetting, SelectedBase.BaseAddress, SelectedBase.rfPower, SelectedBase.KeyIDMin, SelectedBase.KeyIDMax) Then
                        SelectedBase.BaseID = BaseIdSetting
                        RaiseEvent DisplayToastMessage("Range modified successfully", "Success", 3000)
                        UpdateDisplayedKeypads()
                    End If
                ElseIf SelectedBase.BaseType = "ProVote" Then
                    ' "ProVote" bases are addressed by PortAddress and keep their stored range;
                    ' the polling groups are sent only after the base properties succeed.
                    If HardwarePollingManagerObj.SetBaseProperties(SelectedBase.PortAddress, BaseIdSetting, SelectedBase.BaseAddress, SelectedBase.rfPower, SelectedBase.KeyIDMin, SelectedBase.KeyIDMax) Then
                        HardwarePollingManagerObj.SetPollingGroups(SelectedBase.PortAddress, group1, group2, group3, group4, group5)
                        RaiseEvent DisplayToastMessage("Polling Groups modified successfully", "Success", 3000)
                        SelectedBase.BaseID = BaseIdSetting
                    End If
                ElseIf SelectedBase.BaseType = "Enjoy" Then
                    SelectedBase.KeyIDMax = KeyIDMax
                    SelectedBase.KeyIDMin = KeyIDMin
                    ' Only the character count is checked here, and a Nothing BaseIdSetting
                    ' throws, which the catch block reports through HandleException.
                    If BaseIdSetting.Length <> 8 Then
                        RaiseEvent DisplayToastMessage("Base Serial Number must be 8 digit", "Failure", 3000)
                        Return
                    End If
                    ' Passes -1 where the other types pass rfPower.
                    If HardwarePollingManagerObj.SetBaseProperties(SelectedBase.PortAddress, BaseIdSetting, SelectedBase.BaseAddress, -1, SelectedBase.KeyIDMin, SelectedBase.KeyIDMax) Then
                        SelectedBase.BaseID = BaseIdSetting
                        RaiseEvent DisplayToastMessage("Settings modified successfully", "Success", 3000)
                    End If
                End If
            End If
        Catch ex As Exception
            RaiseEvent HandleException("MainWindowViewModel.UpdateSelectedBaseKeypadRange", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Expects a base with this ID already in DetectedBases and a base selected; type "Ip" sets the
    ''' IP, "Gateway" the gateway, and any other value the subnet.
    ''' </summary>
    Private Sub BaseEthernetProperties(type As String, id As Integer, address As String)
        Dim TargetBase As BaseInfo = DetectedBases.FirstOrDefault(Function(b) b.BaseID = id)
        If type = "Ip" Then
            TargetBase.IP = address
        ElseIf type = "Gateway" Then
            TargetBase.Gateway = address
        Else
            TargetBase.Subnet = address
        End If
        ' Mirrors the change into the settings fields only when it concerns the base being shown.
        If SelectedBase.BaseID = id Then
            SettingsBaseSubnet = _SelectedBase.Subnet
            SettingsBaseGateway = _SelectedBase.Gateway
            SettingsBaseIp = _SelectedBase.IP
        End If
    End Sub

    ''' <summary>
    ''' Only the first configuration per BaseID is kept; later reports for the same ID return early,
    ''' so their values are not applied.
    ''' </summary>
    Private Sub OnMyVoteBaseConfigRecieved(BaseID As Long, BaseChannel As Long, KeyIDMin As Long, KeyIDMax As Long, RFPower As Long)
        Try
            'Check if base config is already recievied
            If DetectedBases.Any(Function(b) b.BaseID = BaseID) Then Return
            'Add this base to our list:
            Dim TargetBase As New BaseInfo
            TargetBase.BaseID = BaseID
            TargetBase.KeyIDMax = KeyIDMax
            TargetBase.KeyIDMin = KeyIDMin
            TargetBase.rfPower = RFPower
            TargetBase.BaseAddress = BaseChannel.ToString
            TargetBase.BaseType = "MyVote"
            ' The current base type decides the label: under "2" the base is stored as "Ethernet"
            ' and the stored IDs and IPs are announced to the subscriber.
            If CurrentBaseType = "2" Then
                TargetBase.BaseType = "Ethernet"
                RaiseEvent setLockBoxPropertiesForEthernet(BaseIds, BaseIps)
            End If
            ' Added directly on the calling thread, unlike ProVoteConnected, which queues its add
            ' on the UI dispatcher.
            DetectedBases.Add(TargetBase)
            AreBasesConnected = True
            SettingsBaseConnectedMsg = BASE_CONNECTED_MSG

            'Select newly added base as default
            If _SelectedBase Is Nothing Then
                ' Selecting the first base runs the full SelectedBase setter, which resets the
                ' base type and fills the range fields.
                SelectedBase = TargetBase
            End If
        Catch ex As Exception
            RaiseEvent HandleException("MainWindowViewModel.OnMyVoteBaseConfigRecieved", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Assumes a base is selected whenever the reported base is found in DetectedBases.
    ''' </summary>
    Private Sub MyVoteMatchModeConfigReceived(baseID As Long, matchMode As String)
        Dim TargetBase As BaseInfo = DetectedBases.FirstOrDefault(Function(b) b.BaseID = baseID)
        If (Not (TargetBase Is Nothing)) Then
            TargetBase.matchMode = matchMode
            If SelectedBase.BaseID = baseID Then
                MyVoteMatchMode = matchMode
            End If
        End If
    End Sub

    'Add pro vote base after connecting
    'Keep default values for now
    Private Sub ProVoteConnected(portAddress As String, TargetBaseAddress As Long, TargetBaseID As Long, OneToHundred As Boolean, HundredOneToTwoHundred As Boolean, TwoHundredOneToThreeHundred As Boolean, ThreeHundredOneToFourHundred As Boolean, FourHundredOneToFiveHundred As Boolean)
        ' "ProVote" bases get a placeholder range of -10 to -1 and rfPower 1; their keypads are
        ' chosen through the five group flags, and ResetBaseTab shows 1 to 100 in the range
        ' fields.
        Try
            If DetectedBases.Any(Function(b) b.BaseID = TargetBaseID) Then Return
            Dim NewBaseInfo = New BaseInfo()
            NewBaseInfo.BaseID = TargetBaseID
            NewBaseInfo.KeyIDMax = -1
            NewBaseInfo.KeyIDMin = -10
            NewBaseInfo.rfPower = 1
            NewBaseInfo.BaseAddress = TargetBaseAddress.ToString
            NewBaseInfo.OneToHundred = OneToHundred
            NewBaseInfo.HundredOneToTwoHundred = HundredOneToTwoHundred
            NewBaseInfo.TwoHundredOneToThreeHundred = TwoHundredOneToThreeHundred
            NewBaseInfo.ThreeHundredOneToFourHundred = ThreeHundredOneToFourHundred
            NewBaseInfo.FourHundredOneToFiveHundred = FourHundredOneToFiveHundred
            NewBaseInfo.BaseType = "ProVote"
            NewBaseInfo.PortAddress = portAddress
            ' The add is queued on the UI dispatcher at Background priority and the duplicate
            ' check is repeated inside it, because two reports queued before either add runs would
            ' both pass the earlier check.
            Application.Current.Dispatcher.BeginInvoke(Windows.Threading.DispatcherPriority.Background, Sub() If Not DetectedBases.Any(Function(b) b.BaseID = NewBaseInfo.BaseID) Then DetectedBases.Add(NewBaseInfo))

            AreBasesConnected = True
            SettingsBaseConnectedMsg = BASE_CONNECTED_MSG

            'Select newly added base as default
            If _SelectedBase Is Nothing Then
                ' The base can become SelectedBase before the queued add has put it into
                ' DetectedBases.
                SelectedBase = NewBaseInfo
            End If
        Catch ex As Exception
            RaiseEvent HandleException("MainWindowViewModel.OnHardwareBaseProperties", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only ID, type and port are set; the range, rfPower and BaseAddress keep BaseInfo's defaults
    ''' until the user saves settings.
    ''' </summary>
    Private Sub EnjoyConnected(portAddress As String, TargetBaseAddress As Long, TargetBaseID As Long)
        Try
            If DetectedBases.Any(Function(b) b.BaseID = TargetBaseID) Then Return
            Dim TargetBase As New BaseInfo
            TargetBase.BaseID = TargetBaseID

            TargetBase.BaseType = "Enjoy"
            TargetBase.PortAddress = portAddress
            DetectedBases.Add(TargetBase)


            AreBasesConnected = True
            SettingsBaseConnectedMsg = BASE_CONNECTED_MSG

            'Select newly added base as default
            If _SelectedBase Is Nothing Then
                SelectedBase = TargetBase
            End If
            AreBasesConnected = True
            SettingsBaseConnectedMsg = BASE_CONNECTED_MSG
        Catch ex As Exception
            RaiseEvent HandleException("MainWindowViewModel.OnHardwareBaseProperties", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the selected base's type to the detection type: "MyVote" to "3", "ProVote" to "1",
    ''' "Enjoy" to "4", "Ethernet" to "2". Because CurrentBaseType writes the shared
    ''' BaseTypeToDetect, selecting a base also changes what the next DetectBases looks for.
    ''' Requires a selected base.
    ''' </summary>
    Public Sub ResetBaseTab()
        'MyVote base 
        If _SelectedBase.BaseType = "MyVote" Then
            CurrentBaseType = "3"
        ElseIf _SelectedBase.BaseType = "ProVote" Then
            CurrentBaseType = "1"
            ' The integers become "1" and "100" through the String properties, and each assignment
            ' runs ValidateKeypadRange.
            KeyIDMin = 1
            KeyIDMax = 100
        ElseIf _SelectedBase.BaseType = "Enjoy" Then
            CurrentBaseType = "4"
        ElseIf _SelectedBase.BaseType = "Ethernet" Then
            CurrentBaseType = "2"
        End If

    End Sub

    Public Sub SetEthernetProperties(basesId As String, basesIp As String)
        ' In a single-line If the colon-joined assignments both belong to Then, so the two values
        ' change together and only when both arguments are non-null.
        If Not basesId Is Nothing And Not basesIp Is Nothing Then BaseIps = basesIp : BaseIds = basesId
    End Sub

    ''' <summary>
    ''' Expects both lists to be non-null; the base-not-detected popup appears only when both are
    ''' empty.
    ''' </summary>
    Private Sub OnHardwareInitializationComplete(EnabledBaseSerialNumbers As List(Of String), DetectedBaseSerialNumbers As List(Of String))
        DetectingBases = False
        RaiseEvent HidePopup()
        If DetectedBaseSerialNumbers.Count = 0 AndAlso EnabledBaseSerialNumbers.Count = 0 Then RaiseEvent ShowPopup(LongOperationType.BaseNotDetected)
    End Sub

    Public Sub OnDisplaySettingsView()
    End Sub

    ''' <summary>
    ''' Clears the backing field directly and raises the notification by hand, which skips the
    ''' SelectedBase setter and its PopulateBaseSettings and StopTestingKeypadsAsync calls; the
    ''' range fields and displayed keypads are left as they were.
    ''' </summary>
    Private Sub DisconnectAllBases()
        Try
            HardwarePollingManagerObj.DisconnectAll()
            DetectedBases.Clear()
            _SelectedBase = Nothing
            NotifyPropertyChanged(NameOf(SelectedBase))
            AreBasesConnected = False
            SettingsBaseConnectedMsg = BASE_DISCONNECTED_MSG
        Catch ex As Exception
            RaiseEvent HandleException("MainWindowViewModel.DisconnectAllBases", ex)
        End Try
    End Sub
#End Region

#Region "Hardware related BS"


    'Tab initializatioin and updates
    Public Property CurrentBaseType As String
        Get
            ' Converts the shared enum to its numeric text, e.g. the value 2 reads as "2"; the
            ' setter reverses this with CInt, so the value must be numeric text.
            Return CStr(CInt(CommonComponents.BaseTypeToDetect))
        End Get
        Set(baseTypeParam As String)
            CommonComponents.BaseTypeToDetect = CType(CInt(baseTypeParam), HardwarePollingManager.HardwarePollingManager.BaseType)
            NotifyPropertyChanged()
        End Set
    End Property


    Private _UpdateBaseTypeCommand As RelayCommand
    Public ReadOnly Property UpdateBaseTypeCommand As RelayCommand
        Get
            ' The view passes the base type as the command parameter, e.g. "2".
            If IsNothing(_UpdateBaseTypeCommand) Then _UpdateBaseTypeCommand = New RelayCommand(Sub(baseTypeParam) CurrentBaseType = baseTypeParam)
            Return _UpdateBaseTypeCommand
        End Get
    End Property

    ''' <summary>
    ''' Page sizes from 100 to 1000 in steps of 100.
    ''' </summary>
    Private _paginationOptions As New List(Of Integer)() From {100, 200, 300, 400, 500, 600, 700, 800, 900, 1000}

    Public Property PaginationOptions As List(Of Integer)
        Get
            Return _paginationOptions
        End Get
        Set
            ' Replaces the list only for a different instance and raises no notification.
            If _paginationOptions IsNot value Then
                _paginationOptions = value
            End If
        End Set
    End Property

    Private _SelectedPaginationOption As Integer = 100

    ''' <summary>
    ''' Each read of this getter rebuilds the displayed slice; the setter only stores the value and
    ''' raises nothing.
    ''' </summary>
    Public Property SelectedPaginationOption As Integer
        Get
            UpdateDisplayedKeypads()
            Return _SelectedPaginationOption
        End Get
        Set(value As Integer)
            _SelectedPaginationOption = value
        End Set
    End Property


    ''' <summary>
    ''' Always replaced with a new list rather than modified, so each update raises PropertyChanged;
    ''' its Keypad objects are the same instances held in AllKeypads.
    ''' </summary>
    Private _DisplayedKeypads As List(Of Keypad)
    Public Property DisplayedKeypads As List(Of Keypad)
        Get
            Return _DisplayedKeypads
        End Get
        Set(value As List(Of Keypad))
            _DisplayedKeypads = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Changing a threshold does not recompute existing warning flags; each keypad's flag follows
    ''' the new value only when its next status arrives.
    ''' </summary>
    Private _VoltsThreshold As String = "2.5"
    Public Property VoltsThreshold As String
        Get
            Return _VoltsThreshold
        End Get
        Set(value As String)
            _VoltsThreshold = value
            UpdateDisplayedKeypads()
            NotifyPropertyChanged()
        End Set
    End Property

    Private _StrengthThreshold As String = "90"
    Public Property StrengthThreshold As String
        Get
            Return _StrengthThreshold
        End Get
        Set(value As String)
            _StrengthThreshold = value
            UpdateDisplayedKeypads()
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Holds one Keypad per ID from KeyIDMin to KeyIDMax while test polling runs; built by
    ''' GetKeypads and emptied by StopTestKeypads.
    ''' </summary>
    Private AllKeypads As New List(Of Keypad)()

    Private Sub UpdateDisplayedKeypads()
        ' The count taken is the smaller of KeyIDMax and the page size, compared numerically:
        ' range 1 to "250" with page 100 shows IDs 1 to 100; range 1 to "40" shows 40. For range
        ' 51 to 80 the list holds 30 keypads and Take(80) returns all 30.
        DisplayedKeypads = AllKeypads.Take(If(KeyIDMax <= _SelectedPaginationOption, KeyIDMax, _SelectedPaginationOption)).ToList()
    End Sub

    Private Sub GetKeypads()
        AllKeypads.Clear()

        ' Both bounds are converted to Integer and the loop is inclusive, so "1" to "5" creates
        ' keypads "1" through "5".
        For i As Integer = KeyIDMin To KeyIDMax
            Dim newKeypad As New Keypad() With {
                    .KeypadID = i.ToString()
                    }
            AllKeypads.Add(newKeypad)
        Next
    End Sub

    ''' <summary>
    ''' Upper bound used by ValidateKeypadRange for both ends of the range.
    ''' </summary>
    Private Const MAX_MYVOTE_KEYPADID As Integer = 9999

    ''' <summary>
    ''' DetectBases is an Async Sub, so when no bases are known detection starts but is not awaited
    ''' and this method continues. Any earlier test is stopped before OpenPolling, and the active
    ''' flag is set only after OpenPolling so StopTestingKeypadsAsync knows to close it. Handlers
    ''' are registered before the keypad list is built.
    ''' </summary>
    Private Async Sub StartTestKeypads()
        Try
            If (DetectedBases.Count = 0) Then DetectBases()
            Await StopTestingKeypadsAsync()
            HardwarePollingManagerObj.OpenPolling(10)
            _IsTestKeypadPollingActive = True
            LogInformation("StartTestKeypads", "Settings test keypad polling started.")

            'Register event
            RemoveHandler HardwarePollingManagerObj.KeypadResponseReceived, AddressOf OnTestKeypadResponseRecieved
            AddHandler HardwarePollingManagerObj.KeypadResponseReceived, AddressOf OnTestKeypadResponseRecieved

            'Register for status event
            RemoveHandler HardwarePollingManagerObj.OnKeyStatusEvent, AddressOf OnTestKeypadStatusRecieved
            AddHandler HardwarePollingManagerObj.OnKeyStatusEvent, AddressOf OnTestKeypadStatusRecieved

            GetKeypads()
            UpdateDisplayedKeypads()
        Catch ex As Exception
            RaiseEvent HandleException("MainWindowViewModel.ToggleTestKeypads", ex)
        End Try
    End Sub

    Public Async Sub StopTestKeypads()
        Try
            ' The list is cleared before polling closes, so responses arriving meanwhile find no
            ' keypad; DisplayedKeypads is not rebuilt here and keeps showing the last slice.
            AllKeypads.Clear()
            Await StopTestingKeypadsAsync()
        Catch ex As Exception
            RaiseEvent HandleException("MainWindowViewModel.ToggleTestKeypads", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike DetectBases, this keeps the current polling manager and existing bases, and does not
    ''' start initialization; DetectingBases remains True until initialization completes.
    ''' </summary>
    Private Async Sub DetectEthernetBases()
        DetectingBases = True
        'First stop polling if on
        Await StopTestingKeypadsAsync()
        'Detecting the connected bases
        RemoveHandler HardwarePollingManagerObj.HardwareInitializationComplete, AddressOf OnHardwareInitializationComplete
        AddHandler HardwarePollingManagerObj.HardwareInitializationComplete, AddressOf OnHardwareInitializationComplete
        'Register for custom events
        RemoveHandler HardwarePollingManagerObj.MyVoteBaseConfigRecieved, AddressOf OnMyVoteBaseConfigRecieved
        AddHandler HardwarePollingManagerObj.MyVoteBaseConfigRecieved, AddressOf OnMyVoteBaseConfigRecieved
        'Show popup 
        RaiseEvent ShowPopup(LongOperationType.InitializeHardware)
    End Sub


    ''' <summary>
    ''' The parameters hide the BaseIds and BaseIps properties, so the arguments, not the stored
    ''' values, go to InitializeEthernetHardware. Existing bases are disconnected before polling is
    ''' stopped, and the current polling manager is reused.
    ''' </summary>
    Public Async Sub ConnectToEthernet(BaseIds As String, BaseIps As String)
        DetectingBases = True
        DisconnectAllBases()
        'First stop polling if on
        Await StopTestingKeypadsAsync()
        'Detecting the connected bases
        RemoveHandler HardwarePollingManagerObj.HardwareInitializationComplete, AddressOf OnHardwareInitializationComplete
        AddHandler HardwarePollingManagerObj.HardwareInitializationComplete, AddressOf OnHardwareInitializationComplete


        'Register for custom events
        RemoveHandler HardwarePollingManagerObj.MyVoteBaseConfigRecieved, AddressOf OnMyVoteBaseConfigRecieved
        AddHandler HardwarePollingManagerObj.MyVoteBaseConfigRecieved, AddressOf OnMyVoteBaseConfigRecieved

        RemoveHandler HardwarePollingManagerObj.MyVoteMatchModeReceived, AddressOf MyVoteMatchModeConfigReceived
        AddHandler HardwarePollingManagerObj.MyVoteMatchModeReceived, AddressOf MyVoteMatchModeConfigReceived

        RemoveHandler HardwarePollingManagerObj.BaseEthernetPropertiesEvent, AddressOf BaseEthernetProperties
        AddHandler HardwarePollingManagerObj.BaseEthernetPropertiesEvent, AddressOf BaseEthernetProperties

        HardwarePollingManagerObj.InitializeEthernetHardware(BaseIds, BaseIps)

        'Show popup 
        RaiseEvent ShowPopup(LongOperationType.InitializeHardware)
    End Sub

    ''' <summary>
    ''' Disconnects through the old manager only when bases exist, then creates a fresh manager;
    ''' since the new instance starts with no subscriptions, every handler must be registered again
    ''' before InitializeHardware.
    ''' </summary>
    Private Async Sub DetectBases()
        Try
            DetectingBases = True
            'First stop polling if on
            Await StopTestingKeypadsAsync()
            If DetectedBases.Count > 0 Then DisconnectAllBases()
            HardwarePollingManagerObj = New HardwarePollingManager.HardwarePollingManager(True, PathsLocator.GetFolderPath(PathsLocator.LocationNames.CloudVoteAppRoot), False)
            'Detecting the connected bases
            RemoveHandler HardwarePollingManagerObj.HardwareInitializationComplete, AddressOf OnHardwareInitializationComplete
            AddHandler HardwarePollingManagerObj.HardwareInitializationComplete, AddressOf OnHardwareInitializationComplete

            'Register for custom events
            RemoveHandler HardwarePollingManagerObj.MyVoteBaseConfigRecieved, AddressOf OnMyVoteBaseConfigRecieved
            AddHandler HardwarePollingManagerObj.MyVoteBaseConfigRecieved, AddressOf OnMyVoteBaseConfigRecieved


            RemoveHandler HardwarePollingManagerObj.ProVoteConnected, AddressOf ProVoteConnected
            AddHandler HardwarePollingManagerObj.ProVoteConnected, AddressOf ProVoteConnected

            RemoveHandler HardwarePollingManagerObj.EnjoyConnected, AddressOf EnjoyConnected
            AddHandler HardwarePollingManagerObj.EnjoyConnected, AddressOf EnjoyConnected

            RemoveHandler HardwarePollingManagerObj.MyVoteMatchModeReceived, AddressOf MyVoteMatchModeConfigReceived
            AddHandler HardwarePollingManagerObj.MyVoteMatchModeReceived, AddressOf MyVoteMatchModeConfigReceived

            ' Detects the type held in the shared BaseTypeToDetect and passes the Ethernet ID and
            ' IP stored under the lockbox keys "EthernetId" and "EthernetIp".
            HardwarePollingManagerObj.InitializeHardware(False, CommonComponents.BaseTypeToDetect, CommonComponents.MyLockboxManager.GetString("EthernetId"), CommonComponents.MyLockboxManager.GetString("EthernetIp"))
            'Show popup 
            RaiseEvent ShowPopup(LongOperationType.InitializeHardware)
        Catch ex As Exception
            RaiseEvent HandleException("MainWindowViewModel.DetectBases", ex)
        End Try

    End Sub


    ''' <summary>
    ''' Polling is stopped and awaited before the bases are disconnected, then the response,
    ''' initialization and configuration handlers are detached from the current manager.
    ''' </summary>
    Public Async Function OnClosingSettingsViewAsync() As Task
        Await StopTestingKeypadsAsync()
        DisconnectAllBases()
        RemoveHandler HardwarePollingManagerObj.KeypadResponseReceived, AddressOf OnTestKeypadResponseRecieved
        RemoveHandler HardwarePollingManagerObj.HardwareInitializationComplete, AddressOf OnHardwareInitializationComplete
        RemoveHandler HardwarePollingManagerObj.MyVoteBaseConfigRecieved, AddressOf OnMyVoteBaseConfigRecieved
    End Function

    ''' <summary>
    ''' Does nothing unless test polling is active; ClosePolling and a 500 ms pause run on the
    ''' thread pool so the caller's thread stays free. If ClosePolling throws, the flag stays True
    ''' and the next call tries to close again.
    ''' </summary>
    Private Async Function StopTestingKeypadsAsync() As Task
        Try
            If (_IsTestKeypadPollingActive) Then
                Await Task.Run(Sub()
                                   HardwarePollingManagerObj.ClosePolling()
                                   Task.Delay(500).Wait()
                               End Sub)
                _IsTestKeypadPollingActive = False
                LogInformation("StopTestingKeypads", "Settings test keypad polling stopped.")
            End If
        Catch ex As Exception
            RaiseEvent HandleException("MainWindowViewModel.StopTestingKeypads", ex)
        End Try
    End Function

    ''' <summary>
    ''' Lets other classes in the assembly wait for test polling to stop without reaching the
    ''' private method.
    ''' </summary>
    Friend Async Function EnsureTestKeypadsStoppedAsync() As Task
        Await StopTestingKeypadsAsync()
    End Function

    ''' <summary>
    ''' An Async Sub that callers do not wait on; the log write runs on the thread pool and any
    ''' failure is swallowed so logging cannot interrupt polling.
    ''' </summary>
    Private Async Sub LogInformation(methodName As String, message As String)
        Try
            Await Task.Run(Sub() _Logger.LogInformation(methodName, message))
        Catch
        End Try
    End Sub
#End Region
End Class
