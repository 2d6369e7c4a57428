Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Windows.Threading
Imports CloudVotePathsLocator
Imports ListViewerControl
Imports LoggingLibrary
Imports PollModels

''' <summary>
''' The start of the home window and the members its other pieces call: the start chain (ContentRendered,
''' InitializeApp), sign-in (local licence, cloud), the views and tabs, the template and poll lists, and the
''' background tasks.
''' </summary>
Partial Public Class MainWindow
    Inherits Window

#Region "Start-up fields"

    ''' <summary>
    ''' Prompt texts for the login popup; the second one also offers Demo Mode as a way in.
    ''' </summary>
    Private Const LOGIN_MESSAGE As String = "Login with your CloudVOTE access key and password"
    Private Const GP_LOGIN_MESSAGE As String = "Login with your CloudVOTE access key and password, or use Demo Mode"

    ''' <summary>
    ''' Keys under which values are kept in the lockbox (CommonComponents.MyLockboxManager); of
    ''' these, UpdateLastEligibleBuild writes LockboxKey_LastEligibleBuild here.
    ''' </summary>
    Private Const LockboxKey_AppVersionLastLaunched As String = "AppVersionLastLaunched"
    Private Const LockboxKey_BaseType As String = "BaseType"
    Private Const LockboxKey_ForceOffline As String = "ForceOffline"
    Private Const LockboxKey_SaveEthernetIp As String = "EthernetIp"
    Private Const LockboxKey_SaveEthernetId As String = "EthernetId"
    Private Const LockboxKey_LastEligibleBuild As String = "LastEligibleBuild"
    ''' <summary>
    ''' Lockbox key of the screenshots setting; InitializeSettingsView and isSaveScreenshotsEnabled
    ''' both treat it as on only when its text equals "True" in any letter case, so Nothing or any
    ''' other text reads as off.
    ''' </summary>
    Private Const ScreenShotProperty As String = "ScreenShot"

    ''' <summary>Where the slide images of a session lie below LocalSessionsRootFolder: the data store's version folder.</summary>
    Private Const DatastoreVersion As String = "v1"

    ''' <summary>
    ''' The build tag UpdateLastEligibleBuild stores under LockboxKey_LastEligibleBuild while the
    ''' subscription is paid up.
    ''' </summary>
    Private AppVersionTag As String
    Private DeploymentType As DeploymentTypeEnumeration = DeploymentTypeEnumeration.Production
    Private AuthenticationOperation As DorravoCloudVoteEnums.TwoFactorAuthOpertion
    ''' <summary>
    ''' Set True only by LoginButton_Click; the automatic sign-in at start in LoginThroughServer
    ''' leaves it as it is.
    ''' </summary>
    Private ManualLoginAttempt As Boolean
    ''' <summary>
    ''' ForceClose sets this before Close, marking the exit as already confirmed.
    ''' </summary>
    Private UserHasConfirmedExitApp As Boolean
    ''' <summary>
    ''' True until LaunchApp has once opened the presenter window without an exception.
    ''' </summary>
    Private StartingPresenterFirstTime As Boolean = True
    Private PollSessionId As String
    ''' <summary>
    ''' Filled from the view model's BlockTemplate event (attached in the constructor); ids are
    ''' appended as they are raised, so an id raised twice appears twice.
    ''' </summary>
    Friend BlockedTemplateIds As New List(Of String)

    Private ImportedSlideImageFilesFolderPath As String
    ''' <summary>
    ''' InitializeInstallation fills these from PathsLocator; a path that comes back empty gets no
    ''' folder created for it.
    ''' </summary>
    Private LocalSessionsRootFolder As String
    Private LocalPathRelativeToRoot As String
    Private EZVotePolledPPTXDirectoryPath As String
    Private EZVotePolledPPTXArchiveDirectoryPath As String
    Private GamesRootFolder As String

    ''' <summary>
    ''' A WPF pack URI of the images built into the application; a file name appended to it gives
    ''' the resource's path.
    ''' </summary>
    Private _ResouresPackRootPath As String = "pack://application:,,,/Images/"
    Private _InternetConnectCheckURL As String
    Private _ReportsSettingsLoaded As Boolean
    Private _OldFileUrl As String
    Private _lstTemplateSessionsUploaded As List(Of String)
    Private _DeletedPollsListItemViewModels As New List(Of ListItemViewModel)

    ''' <summary>
    ''' The template sync task IsDownloadingSyncingTemplatesInProgress checks; Nothing or completed
    ''' means no template sync is running.
    ''' </summary>
    Private _StartSyncTemplatesTask As Task
    Private _EZVOTEPPTXsConversionTask As Task
    Private _GamesPollConversionTask As Task
    ''' <summary>
    ''' Holds the latest cloud sign-in task (ServerAuthenticate), started by LoginThroughServer or
    ''' LoginButton_Click; a new attempt replaces the reference, while an older task still runs to
    ''' its end and still reaches PostAuthenticationWork.
    ''' </summary>
    Private _LocalAuthenticationTask As Task(Of Boolean)

#End Region

#Region "Constructor and start chain"

    ''' <summary>
    ''' The locks and lists are made before InitializeComponent and before any handler is attached,
    ''' so none of them is Nothing when the view model raises its events.
    ''' </summary>
    Public Sub New()
        _Loger = New Logging("MainWindow")
        _MainWindowViewModelObj = New MainWindowViewModel()
        _BackwardCompatibiltyMngrObj = New BackwardCompatibiltyManager()
        loadReportsLock = New Object
        loadTemplatesLock = New Object
        loadArchiveTemplatesLock = New Object
        _TemplateListItemViewModels = New List(Of ListItemViewModel)
        _ArchivedTemplateListItemViewModels = New List(Of ListItemViewModel)
        _PollListItemViewModels = New List(Of ListItemViewModel)
        _ArchivedPollsListItemViewModels = New List(Of ListItemViewModel)
        _InternetConnectCheckURL = My.Settings.InternetConnectivityTestURL
        MyExportManager = New TorvaNex.ExportManager()

        InitializeComponent()

        ' The view model may raise these on any thread: the popup and toast handlers are queued
        ' onto the UI thread with BeginInvoke (not waited on), while HandleException, TakeAction,
        ' the Ethernet handlers and BlockTemplate run on the raising thread.
        AddHandler _MainWindowViewModelObj.ShowPopup, Sub(operationType) Dispatcher.BeginInvoke(Sub() ShowLongOperationPopup(operationType))
        AddHandler _MainWindowViewModelObj.HidePopup, Sub() Dispatcher.BeginInvoke(Sub() HideLongOperationPopup())
        AddHandler _MainWindowViewModelObj.DisplayToastMessage, Sub(message, header, time) Dispatcher.BeginInvoke(Sub() ShowToastMessage(message, header, time))
        AddHandler _MainWindowViewModelObj.HandleException, Sub(callerMessage, ex) HandleException(callerMessage, ex)
        AddHandler _MainWindowViewModelObj.TakeAction, AddressOf TakeAction
        AddHandler _MainWindowViewModelObj.GetEthernetInfo, AddressOf GetEthernetInfo
        AddHandler _MainWindowViewModelObj.setLockBoxPropertiesForEthernet, AddressOf SaveEthernetInfoToLockBox
        AddHandler _MainWindowViewModelObj.BlockTemplate, Sub(templateId) BlockedTemplateIds.Add(templateId)
        ' Mirrors the subscription proxy's two-factor value into TwoFactorAuth on whatever thread
        ' the proxy raises it.
        AddHandler CommonComponents.MySubscriptionCloudServiceProxy.TwoFactorAuthValueChanged, Sub(value) TwoFactorAuth = value
    End Sub

    ''' <summary>
    ''' Called by ContentRendered, on the UI thread or after the data-file relocation on a pool thread: runs the
    ''' start steps in order on the UI thread.
    ''' </summary>
    Private Sub InitializeApp()
        ' Re-enters itself on the UI thread when called from another thread, so every step below
        ' runs on the dispatcher; Invoke blocks the calling thread until the whole chain has
        ' finished.
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(AddressOf InitializeApp)
            Return
        End If
        ' The steps run in this order and the first one that throws stops the rest:
        ' HandleException gets it, and the later steps, showing outermostGrid among them, do not
        ' run.
        Try
            BackwardCompatibilityTaskRunning = False
            BeginHideProgressBarStoryboard()
            HideLongOperationPopup()
            InitializeLocalStorage()
            InitializeAppSettings()
            InitializeLocalServices()
            InitializeCloudServices()
            InitializeAppInstallation()
            CommandLineParametersExist = InterpretCommandLineParameters()
            InitializeAppUI()
            ShowOuterContainer()
            RunPollingSessionConversion()
            ' Both are Async Subs, so InitializeApp does not wait for them and returns while the
            ' lists still load; their exceptions go to their own catch blocks, not to this one.
            DisplayTemplateSessionsAsync()
            DisplayPollSessionsAsync()
        Catch ex As Exception
            HandleException("MainWindow.InitializeApp", ex)
        End Try
    End Sub

    Private Sub ShowOuterContainer()
        outermostGrid.Visibility = Visibility.Visible
    End Sub

    ''' <summary>The window as it first shows: the dashboard, popups and prompts hidden, the lists set up.</summary>
    Private Sub ApplyDefaultConfiguration()
        ' ExpirationWarningMsgContainer is Hidden rather than Collapsed, so it keeps its layout
        ' space while the other three take none.
        LongOperationPopup.Visibility = Visibility.Collapsed
        glassYesNoPrompt.Visibility = Visibility.Collapsed
        EthernetInfoPopUp.Visibility = Visibility.Collapsed
        ExpirationWarningMsgContainer.Visibility = Visibility.Hidden
        ' Call this once: every call attaches the five SelectionChanged handlers again, and a
        ' handler attached twice runs twice per change.
        AddHandler TemplateListViewerControl.SelectionChanged, AddressOf TemplateListViewerControl_SelectionChangedHandler
        AddHandler ArchivedTemplateListViewerControl.SelectionChanged, AddressOf ArchivedTemplateListViewerControl_SelectionChangedHandler
        AddHandler PollsListViewerControl.SelectionChanged, AddressOf PollsListViewerControl_SelectionChangedHandler
        AddHandler ArchivedPollsListViewerControl.SelectionChanged, AddressOf ArchivedPollsListViewerControl_SelectionChangedHandler
        AddHandler DeletedPollsListViewerControl.SelectionChanged, AddressOf DeletedPollsListViewerControl_SelectionChangedHandler
        ApplyListViewersDefaultSettings()
    End Sub

    Private Sub InitializeFeatureListView()
        PaidFeatureListView.ItemsSource = _MainWindowViewModelObj.VotePlusFeatures
    End Sub

    Private Sub InitializeSettingsView()
        SettingsView.Visibility = Visibility.Collapsed
        PopulateProxySettingsValues()
        ' The checkbox shows the stored setting, read the same way as in isSaveScreenshotsEnabled.
        ScreenShot_chkBox.IsChecked = String.Equals(CommonComponents.MyLockboxManager.GetString(ScreenShotProperty), "True", StringComparison.OrdinalIgnoreCase)
    End Sub

    ''' <summary>The program's folders: sessions, polled PowerPoint files (and their archive), games and licences.</summary>
    Private Sub InitializeInstallation()
        ' Each path comes from PathsLocator; every non-empty path that does not exist yet is
        ' created with any missing parent folders (Directory.CreateDirectory). The licences folder
        ' is created but not kept in a field.
        LocalSessionsRootFolder = PathsLocator.GetFolderPath(PathsLocator.LocationNames.LocalSessionsFolder)
        EZVotePolledPPTXDirectoryPath = PathsLocator.GetFolderPath(PathsLocator.LocationNames.EzvotePolledPptx)
        EZVotePolledPPTXArchiveDirectoryPath = PathsLocator.GetFolderPath(PathsLocator.LocationNames.EzvotePolledPptxArchived)
        GamesRootFolder = PathsLocator.GetFolderPath(PathsLocator.LocationNames.GamesFolderRoot)
        For Each folder In {LocalSessionsRootFolder, EZVotePolledPPTXDirectoryPath, EZVotePolledPPTXArchiveDirectoryPath, GamesRootFolder, PathsLocator.GetFolderPath(PathsLocator.LocationNames.Licenses)}
            If Not String.IsNullOrEmpty(folder) AndAlso Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
        Next
    End Sub

#End Region

#Region "Sign-in"

    Private Sub ActivateCloudvote()
        ShowLongOperationPopup(DorravoCloudVoteEnums.LongOperationType.Activation)
    End Sub

    ''' <summary>Signs in with what this computer holds: the subscription in the lockbox, or the loaded licence.</summary>
    Private Sub LoginThroughLocal()
        ' An empty subscription key is passed here, whereas PostUserVerifiedWork passes the cloud
        ' one; the shown access key falls back to the text "Login" when none is held, the same
        ' text Logout puts back.
        CommonComponents.LocalAuthenticate("")
        _MainWindowViewModelObj.IsSubscriptionExpired = CommonComponents.IsSubscriptionExpired
        _MainWindowViewModelObj.LoggedInUserAccessKey = If(String.IsNullOrEmpty(CommonComponents.MyLocalCredential.AccessKey), "Login", CommonComponents.MyLocalCredential.AccessKey)
    End Sub

    ''' <summary>
    ''' At start (isStartup) signs in to the cloud with the access key and password last used, without a popup;
    ''' otherwise, or when none are kept, opens the login popup. The result comes back through PostAuthenticationWork.
    ''' </summary>
    Private Sub LoginThroughServer(isStartup As Boolean)
        ' The automatic path needs both a stored access key and a stored password; Logout stores a
        ' blank password, so after a logout the next start opens the popup instead.
        Dim accessKey As String = CommonComponents.MyLockboxManager.GetMostRecentAccessKey()
        Dim password As String = CommonComponents.MyLockboxManager.GetMostRecentPassword()
        If isStartup AndAlso Not String.IsNullOrEmpty(accessKey) AndAlso Not String.IsNullOrEmpty(password) Then
            ' The sign-in runs on a pool thread; ContinueWith runs PostAuthenticationWork whatever
            ' the outcome, failure included, and that method moves itself onto the UI thread.
            _LocalAuthenticationTask = Task.Run(Function() ServerAuthenticate(accessKey, password))
            _LocalAuthenticationTask.ContinueWith(Sub(a) PostAuthenticationWork(a))
        Else
            ' BeginInvoke queues the popup, so this branch also works when LoginThroughServer is
            ' called off the UI thread.
            Dispatcher.BeginInvoke(Sub() ShowLongOperationPopup(DorravoCloudVoteEnums.LongOperationType.Authentication))
        End If
    End Sub

    Private Sub LoginButton_Click(sender As Object, e As RoutedEventArgs)
        Dim accessKey As String = LoginAccessKeyTextBox.Text
        Dim password As String = LoginPasswordBox.Password
        ' An access key of only spaces is refused here, but a password of spaces passes;
        ' ServerAuthenticate trims both before sending, so such a password reaches the service as
        ' empty.
        If String.IsNullOrWhiteSpace(accessKey) OrElse String.IsNullOrEmpty(password) Then
            _MainWindowViewModelObj.ShowAuthenticateFailedMessage = True
            _MainWindowViewModelObj.AuthenticateFailedMessage = "Enter your access key and password."
            Return
        End If
        ' Old messages are cleared and the flag is set before the attempt starts on the pool
        ' thread.
        ClearAuthenticationErrorMessage()
        ManualLoginAttempt = True
        _LocalAuthenticationTask = Task.Run(Function() ServerAuthenticate(accessKey, password))
        _LocalAuthenticationTask.ContinueWith(Sub(a) PostAuthenticationWork(a))
    End Sub

    ''' <summary>
    ''' The cloud sign-in: the subscription service checks the access key and password (an unpaid or expired
    ''' subscription is refused there); a refusal goes to HandleAuthenticationException.
    ''' </summary>
    Private Async Function ServerAuthenticate(accessKey As String, password As String) As Task(Of Boolean)
        Try
            ' The service call is synchronous and PostUserVerifiedWork completes without yielding,
            ' so the whole function runs on the pool thread Task.Run gave it.
            Dim cloudCredential As Credential = CommonComponents.MySubscriptionCloudServiceProxy.AuthenticateSessionAdminUsingAccessKey(accessKey.Trim, password.Trim)
            ' Nothing and an unauthenticated credential are both turned into an exception so they
            ' share the failure path below.
            If cloudCredential Is Nothing OrElse Not cloudCredential.IsAuthenticated Then
                Throw New Exception("Authentication failed.")
            End If
            ' The credential and password are stored only after the check passes; the password is
            ' kept as typed, untrimmed, while the service got the trimmed one.
            CommonComponents.MyCloudCredential = cloudCredential
            CommonComponents.MyLockboxManager.PutMostRecentPassword(password)
            Await PostUserVerifiedWork(cloudCredential)
            Return True
        Catch ex As Exception
            ' A failure is handled twice: generically, and then by HandleAuthenticationException
            ' with the inner exception when there is one, else the exception itself. The task then
            ' ends with False instead of faulting.
            HandleException("MainWindow.ServerAuthenticate", ex)
            HandleAuthenticationException(If(ex.InnerException, ex))
            Return False
        End Try
    End Function

    ''' <summary>After the cloud accepted the user: the subscription goes to the lockbox and the local sign-in follows it.</summary>
    Private Async Function PostUserVerifiedWork(cloudCredential As Credential) As Task
        ' Each write precedes the LocalAuthenticate call at the end, so that call runs with the
        ' lockbox already updated.
        CommonComponents.MyLockboxManager.PutActivationDateTime(Now)
        CommonComponents.MyLockboxManager.PutMySubscriptionKey(cloudCredential.SubscriptionKey)
        CommonComponents.MyLockboxManager.PutMySubscriptionId(cloudCredential.SubscriptionId)
        CommonComponents.MyLockboxManager.PutString("IsAuthenticated", True.ToString)
        CommonComponents.MyLockboxManager.PutMostRecentAccessKey(cloudCredential.AccessKey)
        CommonComponents.MyLockboxManager.PutMySubscriptionExpirationDate(cloudCredential.ExpirationDate)
        ' The paid subscription's plan, kept under the offline licence's key, where LocalAuthenticate reads it.
        Dim cloudPlan = CommonComponents.CloudVoteApiClientObj.GetSubscriptionAppSettings().Select(Function(x) New SubscriptionAppSetting With {.App = CType(x.AppSettingId, DorravoCloudVoteEnums.AppSetting), .Value = x.Value, .IsEnable = String.Equals(x.Value, Boolean.TrueString, StringComparison.OrdinalIgnoreCase)})
        ' Example: a setting whose Value is "true" or "True" gets IsEnable True; "1" or any other
        ' text gets False, while Value keeps the text. The list is stored as JSON under
        ' "SubscriptionAppSettings" followed by the subscription id.
        CommonComponents.MyLockboxManager.PutString("SubscriptionAppSettings" & cloudCredential.SubscriptionId, Newtonsoft.Json.JsonConvert.SerializeObject(cloudPlan.ToList()))
        CommonComponents.LocalAuthenticate(cloudCredential.SubscriptionKey)
        ' Set only after every step above has succeeded; an exception in this function reaches
        ' ServerAuthenticate's catch, so the credential and password stored there remain while the
        ' attempt reports False.
        IsComputerAlreadyActivated = True
        Await Task.CompletedTask
    End Function

    ''' <summary>On the UI thread after a sign-in attempt: on success the popup closes and the waiting action runs.</summary>
    Private Sub PostAuthenticationWork(authenticationTask As Task(Of Boolean))
        ' The continuation runs on a pool thread, so everything is queued to the UI thread. A
        ' faulted or cancelled task, or a False result, returns at once and nothing below runs, so
        ' an open login popup stays open.
        Dispatcher.BeginInvoke(
            Sub()
                Try
                    If authenticationTask.Status <> TaskStatus.RanToCompletion OrElse Not authenticationTask.Result Then Return
                    HideLongOperationPopup()
                    _MainWindowViewModelObj.LoggedInUserAccessKey = CommonComponents.MyCloudCredential.AccessKey
                    _MainWindowViewModelObj.IsSubscriptionExpired = CommonComponents.IsSubscriptionExpired
                    ' The expiry date passed here is read back from the lockbox, where
                    ' PostUserVerifiedWork has just written it.
                    UpdateLastEligibleBuild(_MainWindowViewModelObj.IsSubscriptionExpired, CommonComponents.MyLockboxManager.GetMySubscriptionExpirationDate())
                    _MainWindowViewModelObj.EstablishNotificationSystemConnection()
                    ' PendingAction names work held back until a sign-in succeeds; it is cleared
                    ' before the work starts, so a later sign-in does not run it again, even if it
                    ' fails. Any other value is left as it is.
                    Select Case PendingAction
                        Case "ProcessCommandLineParameters"
                            PendingAction = ""
                            ProcessCommandLineParameters()
                        Case "SyncPollingSessions"
                            PendingAction = ""
                            ' The poll sync runs on a pool thread and is not awaited; its task is
                            ' kept in _SyncPollsTask.
                            _SyncPollsTask = Task.Run(AddressOf SyncPollSessions)
                    End Select
                    ' Runs after any pending action, whether or not there was one.
                    SyncWithCloudVotePrompt()
                Catch ex As Exception
                    HandleException("MainWindow.PostAuthenticationWork", ex)
                End Try
            End Sub)
    End Sub

    Private Sub ClearAuthenticationErrorMessage()
        _MainWindowViewModelObj.ShowAuthenticateFailedMessage = False
        _MainWindowViewModelObj.ShowAuthenticateExpiredMessage = False
        _MainWindowViewModelObj.AuthenticateFailedMessage = String.Empty
    End Sub

    ''' <summary>
    ''' The access key and subscription stay in the lockbox; only the password and the
    ''' IsAuthenticated flag are cleared, and the notification connection is removed.
    ''' </summary>
    Private Sub Logout()
        CommonComponents.MyLockboxManager.PutString("IsAuthenticated", False.ToString)
        CommonComponents.MyLockboxManager.PutMostRecentPassword("")
        CommonComponents.MyCloudCredential.IsAuthenticated = False
        _MainWindowViewModelObj.LoggedInUserAccessKey = "Login"
        _MainWindowViewModelObj.RemoveNotificationSystemConnection()
    End Sub

    ''' <summary>Keeps the build this subscription may run: the running one while the subscription is paid up.</summary>
    Private Sub UpdateLastEligibleBuild(isSubscriptionExpired As Boolean, subscriptionExpirationDate As Date)
        ' Example: not expired and expiring tomorrow, so the running AppVersionTag is stored.
        ' Expired, or an expiry date now or in the past, and the stored build stays as it was,
        ' still naming the last build run while paid up.
        If Not isSubscriptionExpired AndAlso subscriptionExpirationDate > Now Then
            CommonComponents.MyLockboxManager.PutString(LockboxKey_LastEligibleBuild, AppVersionTag)
        End If
    End Sub

    ''' <summary>After a cloud sign-in: brings the templates and polls in line with the cloud.</summary>
    Private Sub SyncWithCloudVotePrompt()
        ' Skips the sync while an earlier template sync task is still running, so two syncs
        ' started from here never overlap.
        If CommonComponents.MyCloudCredential.IsAuthenticated AndAlso Not IsDownloadingSyncingTemplatesInProgress() Then
            SyncTemplateSessions()
        End If
    End Sub

    Private Sub Login_Click(sender As Object, e As RoutedEventArgs)
        LoginClickHandler(sender, e)
    End Sub

#End Region

#Region "Views and tabs"

    Friend Sub ShowView(targetView As String)
        ' targetView is compared with each view's XAML Name exactly, letter case included; a name
        ' matching none of the five collapses all of them.
        For Each view As FrameworkElement In {DashboardView, TemplatesView, PollsView, SyncView, SettingsView}
            view.Visibility = If(view.Name = targetView, Visibility.Visible, Visibility.Collapsed)
        Next
    End Sub

    Friend Sub ShowTabSelectedIndicator(tabName As String)
        ' An unknown tab name hides all four indicators; Hidden keeps their layout space, so the
        ' tab row does not shift.
        SoftwareTabSelectedIndicator.Visibility = If(tabName = "Software", Visibility.Visible, Visibility.Hidden)
        TemplateTabSelectedIndicator.Visibility = If(tabName = "Templates", Visibility.Visible, Visibility.Hidden)
        PollsTabSelectedIndicator.Visibility = If(tabName = "Polls", Visibility.Visible, Visibility.Hidden)
        SettingsTabSelectedIndicator.Visibility = If(tabName = "Settings", Visibility.Visible, Visibility.Hidden)
    End Sub

    Private Sub OnSoftwareTabSelected()
        ShowView("DashboardView")
        ShowTabSelectedIndicator("Software")
    End Sub

    Private Sub OnTemplateTabSelected()
        ShowView("TemplatesView")
        ShowTabSelectedIndicator("Templates")
        ' Every visit to the tab reloads both template lists from the local store.
        DisplayTemplateSessionsAsync()
    End Sub

    ''' <summary>The polls (reports) tab: the local polls are listed, and a report is chosen and exported from there.</summary>
    Friend Sub OnReportsTabSelected()
        ShowView("PollsView")
        ShowTabSelectedIndicator("Polls")
        ' Every visit to the tab reloads the poll lists.
        DisplayPollSessionsAsync()
    End Sub

    Private Sub SoftwareTab_Click(sender As Object, e As RoutedEventArgs)
        OnSoftwareTabSelected()
    End Sub

    Private Sub TemplatesTab_Click(sender As Object, e As RoutedEventArgs)
        OnTemplateTabSelected()
    End Sub

    Private Sub PollsTab_Click(sender As Object, e As RoutedEventArgs)
        OnReportsTabSelected()
    End Sub

    Private Sub SettingsTab_Click(sender As Object, e As RoutedEventArgs)
        ShowView("SettingsView")
        ShowTabSelectedIndicator("Settings")
        _MainWindowViewModelObj.OnDisplaySettingsView()
    End Sub

    Private Sub ProxySettingsButton_Click(sender As Object, e As RoutedEventArgs) Handles ProxySettingsButton.Click
        ShowLongOperationPopup(DorravoCloudVoteEnums.LongOperationType.ProxySettings)
    End Sub

    Private Sub TestKeypadsButton_Click(sender As Object, e As RoutedEventArgs) Handles TestKeypadsButton.Click
        ' The popup is shown before the command runs; LaunchApp later awaits
        ' EnsureTestKeypadsStoppedAsync before it opens the presenter.
        TestKeypadPopup.Visibility = Visibility.Visible
        _MainWindowViewModelObj.StartTestKeypadCommand.Execute(Nothing)
    End Sub

#End Region

#Region "Template and poll lists"

    ''' <summary>
    ''' Async Sub, so callers cannot await it. The loads run on pool threads; when called from the
    ''' UI thread, the code resumes there after each Await, where LoadItems works on the controls.
    ''' The active list is shown before the archived one is loaded.
    ''' </summary>
    Friend Async Sub DisplayTemplateSessionsAsync()
        Try
            Await Task.Run(AddressOf LoadActiveTemplates_Event)
            TemplateListViewerControl.LoadItems(_TemplateListItemViewModels, True)
            Await Task.Run(AddressOf LoadArchiveTemplates_Event)
            ArchivedTemplateListViewerControl.LoadItems(_ArchivedTemplateListItemViewModels, True)
            ApplyListViewersDefaultSettings()
        Catch ex As Exception
            HandleException("MainWindow.DisplayTemplateSessionsAsync", ex)
        End Try
    End Sub

    Private Sub LoadActiveTemplates()
        ' Assigns a new list instead of filling the old one, so a list already handed to a viewer
        ' control is not changed here.
        _TemplateListItemViewModels = GetTemplateListItemViewModels(Session.SessionState.Active)
    End Sub

    Private Sub LoadArchiveTemplates()
        _ArchivedTemplateListItemViewModels = GetTemplateListItemViewModels(Session.SessionState.Archived)
    End Sub

    ''' <summary>The templates of the local store in one state, as list items; none without a local sign-in.</summary>
    Private Function GetTemplateListItemViewModels(state As Session.SessionState) As List(Of ListItemViewModel)
        ' Never returns Nothing: without a local sign-in the list is empty, and when reading fails
        ' part way the items added so far are returned.
        Dim items As New List(Of ListItemViewModel)
        Try
            If Not CommonComponents.MyLocalCredential.IsAuthenticated Then Return items
            ' Ordinals count from 1 in the order GetSessionHeaders returns the headers, so the
            ' third header gets Ordinal 3.
            Dim ordinal As Integer = 1
            For Each sessionHeader In MyLocalPollService.GetSessionHeaders(CommonComponents.MyLocalCredential, Session.SessionTypeEnumeration.TemplateSession, state)
                ' The thumbnail is the first slide's image, the resources folder with
                ' "\Slide1.jpg" appended; the path is built whether or not that file exists.
                items.Add(New ListItemViewModel() With {.ID = sessionHeader.SessionKey, .Ordinal = ordinal, .Caption = sessionHeader.GetTrimmedSessionName, .Descriptor = sessionHeader.SessionName, .DisplayDate = sessionHeader.LastModifiedDate, .ImageSourcePath = MyLocalPollService.GetTemplateSessionResourcesFolderAbsolutePath(CommonComponents.MyLocalCredential, sessionHeader.SessionKey, "\", state) & "\Slide1.jpg", .LastModifiedDate = sessionHeader.LastModifiedDate, .IsSynced = sessionHeader.IsSynced, .Tags = sessionHeader.Tags})
                ordinal += 1
            Next
        Catch ex As Exception
            HandleException(ex, "GetTemplateListItemViewModels")
        End Try
        Return items
    End Function

    Private Function GetActivePollListItemViewModels() As List(Of ListItemViewModel)
        ' Fills _PollListItemViewModels through LoadActivePolls_Event and returns that field, so
        ' the caller gets the very list object the field holds.
        LoadActivePolls_Event()
        Return _PollListItemViewModels
    End Function

    Private Function GetArchivedPollListItemViewModels() As List(Of ListItemViewModel)
        LoadArchivePolls_Event()
        Return _ArchivedPollsListItemViewModels
    End Function

    Private Sub GetDeletedSessionsDictionary()
        ' Returns nothing; LoadDeletedPolls_Event does the loading.
        LoadDeletedPolls_Event()
    End Sub

    Private Function GetCloudActiveTemplatesDictionary() As Dictionary(Of Integer, MelreTor.ViewModels.Template.TemplateGetInfoViewModel)
        ' Templates are keyed by TemplateId, so a template found both among the user's own and
        ' among the shared or child ones keeps the later entry and each id appears once. Only id,
        ' last-modified date and name are copied into the new objects.
        Dim activeTemplates As New Dictionary(Of Integer, MelreTor.ViewModels.Template.TemplateGetInfoViewModel)
        Try
            Dim templatesInfo As List(Of MelreTor.ViewModels.Template.TemplateGetInfoViewModel) = CommonComponents.CloudVoteApiClientObj.GetTemplatesInfoByUserId()
            ' A failure of the shared or child call is only logged, and the user's own templates
            ' are still returned; a failure of the first call is handled and then rethrown to the
            ' caller.
            Try
                ' Child subscriptions add their child templates, all others the shared templates,
                ' both looked up by subscription id.
                If CommonComponents.MyCloudCredential.SubscriptionType = Credential.SubscriptionTypeEnumeration.Child Then
                    templatesInfo.AddRange(CommonComponents.CloudVoteApiClientObj.GetChildTemplatesInfo(CommonComponents.MyCloudCredential.SubscriptionId))
                Else
                    templatesInfo.AddRange(CommonComponents.CloudVoteApiClientObj.GetSharedTemplatesInfo(CommonComponents.MyCloudCredential.SubscriptionId))
                End If
            Catch ex As Exception
                _Loger.LogException("GetCloudActiveTemplatesDictionary", ex)
            End Try
            For Each templateInfo In templatesInfo
                activeTemplates(templateInfo.TemplateId) = New MelreTor.ViewModels.Template.TemplateGetInfoViewModel With {.TemplateId = templateInfo.TemplateId, .LastModifiedDate = templateInfo.LastModifiedDate, .TemplateName = templateInfo.TemplateName}
            Next
        Catch ex As Exception
            HandleException("GetCloudActiveTemplatesDictionary", ex)
            Throw
        End Try
        Return activeTemplates
    End Function

    Private Function IsDownloadingSyncingTemplatesInProgress() As Boolean
        ' True only while a sync task exists and has not finished; a faulted or cancelled task
        ' counts as finished.
        Return _StartSyncTemplatesTask IsNot Nothing AndAlso Not _StartSyncTemplatesTask.IsCompleted
    End Function

    Private Sub UpdatePollSyncButton(isEnabled As Boolean)
        SyncPollsButton.IsEnabled = isEnabled
    End Sub

    Private Sub SyncTemplatesButton_Click(sender As Object, e As RoutedEventArgs) Handles SyncTemplatesButton.Click
        ' Syncs only when IsInternetConnectionVerifiedByUser returns True; otherwise the click
        ' does nothing here.
        If IsInternetConnectionVerifiedByUser() Then SyncTemplateSessions()
    End Sub

#End Region

#Region "Background tasks"

    Private Sub RunEZVOTEPPTXConversionTask()
        ' The conversion task is kept in a field, not awaited.
        _EZVOTEPPTXsConversionTask = ConvertEZVotePPTXFilesToPollingSessions()
    End Sub

    Private Sub RunGamesPollConversionTask()
        _GamesPollConversionTask = ConvertGamesPollToPollingSessions()
    End Sub

    ''' <summary>Shows the spinner while the screenshots are made; GenerateScreenShots_Handler hides it.</summary>
    Private Sub RunScreenShotsBackgroundTask()
        ShowReportLoadingSpinner()
    End Sub

    Private Sub ShowReportLoadingSpinner()
        ' BeginInvoke lets these be called from any thread; the spinner changes once the UI thread
        ' reaches the queued call.
        Dispatcher.BeginInvoke(Sub() LoadingSpinner.ShowSpinner())
    End Sub

    Private Sub HideLoadingSpinnerAsync()
        Dispatcher.BeginInvoke(Sub() LoadingSpinner.HideSpinner())
    End Sub

    Private Sub FileUploadFailed_Handler(oldFileUrl As String)
        ' The failed URL goes only to the log; the toast shows a fixed text.
        _Loger.LogInformation("MainWindow.FileUploadFailed_Handler", "Upload failed: " & oldFileUrl)
        Dispatcher.BeginInvoke(Sub() ShowToastMessage("The file could not be uploaded.", "Upload Failed", 3000))
    End Sub

#End Region

#Region "What the presenter window asks of the home window"

    ''' <summary>The slide-image convertor the home window made, which the presenter closes with PowerPoint.</summary>
    Friend Property MyPPTXSlideToImageFileConvertor As PPTXConvertor.PPTXSlideToImageFileConvertor

    ''' <summary>Whether the screenshots setting (Settings view) is on.</summary>
    Friend Function isSaveScreenshotsEnabled() As Boolean
        Return String.Equals(CommonComponents.MyLockboxManager.GetString(ScreenShotProperty), "True", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>The participants the subscription allows on the web (Web/Mobile Participants setting).</summary>
    Friend Function GetMaximumParticipantsValue() As Integer
        Return CommonComponents.GetSettingValue(DorravoCloudVoteEnums.AppSetting.MobileParticipants)
    End Function

#End Region

#Region "Apps, links and closing"

    ''' <summary>
    ''' Opens the presenter window with the feature's start parameters; the home window hides meanwhile.
    ''' GLASS, ELECTION (TownVote), GAMETRIVIA, GAMECATEGORIES, GAMESCHOLAR and TIMELINE name the presenter's
    ''' app type (POLLINGAPPTYPE), put ahead of the parameters unless they name one themselves; the slide
    ''' show (SlideDeckPolling) is the presenter's default. GAMES (the game suite) opens the Select Game
    ''' popup instead, whose choices come back here.
    ''' </summary>
    Private Async Sub LaunchApp(featureId As String, parameters As String)
        Try
            ' featureId is matched in upper case, so "glass" and "Glass" pick the same case; a
            ' featureId of Nothing throws and lands in the catch, which shows this window again.
            Select Case featureId.ToUpper
                Case "GLASS", "ELECTION", "GAMETRIVIA", "GAMECATEGORIES", "GAMESCHOLAR", "TIMELINE"
                    ' Appending String.Empty turns Nothing into an empty string for IndexOf.
                    ' Example: GLASS with "A=1" becomes "POLLINGAPPTYPE=GLASS;A=1", GLASS with no
                    ' parameters becomes "POLLINGAPPTYPE=GLASS", and parameters already holding
                    ' POLLINGAPPTYPE= in any case stay as given.
                    If (parameters & String.Empty).IndexOf("POLLINGAPPTYPE=", StringComparison.OrdinalIgnoreCase) < 0 Then
                        parameters = "POLLINGAPPTYPE=" & featureId.ToUpper & If(String.IsNullOrEmpty(parameters), String.Empty, ";" & parameters)
                    End If
                Case "GAMES"
                    ' GAMES returns before Hide, so the home window stays visible behind the
                    ' popup; GameSelectorButton_Click then calls LaunchApp again with the chosen
                    ' game.
                    ShowLongOperationPopup(DorravoCloudVoteEnums.LongOperationType.GameSelector)
                    Return
            End Select
            ' Features not listed above reach the presenter with their parameters unchanged; the
            ' window is hidden before the keypad test is stopped and the presenter is made.
            Hide()
            Await _MainWindowViewModelObj.EnsureTestKeypadsStoppedAsync()
            _Loger.LogInformation("MainWindow.LaunchApp", featureId & ": " & parameters)
            ' The presenter gets this window, the parameters and whether demo mode is on.
            presenterAppObj = New MelvoZa.AppScreen(Me, parameters, CommonComponents.IsDemoMode)
            presenterAppObj.Show()
            ' Cleared only after Show returns without an exception.
            StartingPresenterFirstTime = False
        Catch ex As Exception
            HandleException("MainWindow.LaunchApp", ex)
            ' Any failure on the way shows this window again, since it was hidden above.
            Show()
        End Try
    End Sub

    ''' <summary>A game picked in the Select Game popup: its Tag is the game's feature id.</summary>
    Private Sub GameSelectorButton_Click(sender As Object, e As RoutedEventArgs)
        HideLongOperationPopup()
        ' The Tag is read as the feature id and no parameters are passed, so a Tag of "GAMETRIVIA"
        ' launches with just "POLLINGAPPTYPE=GAMETRIVIA".
        LaunchApp(CStr(CType(sender, FrameworkElement).Tag), String.Empty)
    End Sub

    Private Sub LaunchWebURL(url As String)
        ' UseShellExecute lets the shell open the URL with its default handler; an empty or blank
        ' URL is ignored.
        If Not String.IsNullOrWhiteSpace(url) Then Process.Start(New ProcessStartInfo(url) With {.UseShellExecute = True})
    End Sub

    ''' <summary>Closes the program without the exit prompt.</summary>
    Private Sub ForceClose()
        ' Both flags are set before Close, so the closing handlers, which run inside Close,
        ' already see them.
        AppStateModel.CloseAppFlag = True
        UserHasConfirmedExitApp = True
        Me.Close()
    End Sub

#End Region

#Region "Polled PowerPoint files"

    ''' <summary>A session on this computer from a polled PowerPoint file: its slides' questions and images, kept in the local store.</summary>
    Private Async Function CreateDeviceSessionFromPPTX(sessionType As Session.SessionTypeEnumeration, pptxFilePath As String) As Task(Of Session)
        Try
            Dim parser As New EZVotePPTXParser.EZVoteParser(pptxFilePath, "")
            ' InitializeData is awaited before any read of the parser below.
            Await parser.InitializeData()
            Dim newSession As New Session(True) With {.SessionName = parser.Presentation_GetPresentationName(), .SessionType = sessionType}
            ' Slide ordinals run from 1 to the slide count, so a deck of 3 slides gives slides 1,
            ' 2 and 3, and a deck with none gives a session without slides.
            For slideOrdinal As Integer = 1 To parser.Presentation_GetSlideCount()
                newSession.Slides.Add(New Slide With {.SlideOrdinal = slideOrdinal, .Question = GetSlideQuestion(parser, slideOrdinal)})
                ' A slide the keypads voted on is a poll: each keypad serial number the deck holds under an answer is one vote.
                If parser.Slide_GetSlideType(slideOrdinal) = "EZVoteBasicPolling" AndAlso parser.Response_GetResponseCount(slideOrdinal) > 0 Then
                    ' A poll's number is the poll count plus one at that moment, so the second
                    ' voted slide becomes poll 2 whatever its slide ordinal; every poll gets the
                    ' file's last write time.
                    newSession.Polls.Add(MelvoZa.AppScreen.DeckSlidePoll(parser, slideOrdinal, newSession.Polls.Count + 1, My.Computer.FileSystem.GetFileInfo(pptxFilePath).LastWriteTime))
                End If
            Next
            newSession.AssignPollOrdinal()
            ' Slide images are made after the slides and polls are built and before the session is
            ' stored.
            CreateDeviceSessionSlideImageFilesFromPPTX(CommonComponents.MyLocalCredential, newSession, pptxFilePath)
            ' Any session type other than PollingSession is stored as a template.
            If sessionType = Session.SessionTypeEnumeration.PollingSession Then
                MyLocalPollService.PutPollingSession(CommonComponents.MyLocalCredential, newSession.SessionKey, newSession)
            Else
                MyLocalPollService.PutTemplateSession(CommonComponents.MyLocalCredential, newSession.SessionKey, newSession)
            End If
            Return newSession
        Catch ex As Exception
            ' Returns Nothing on any failure, so callers must check the result before using it.
            HandleException(ex, "CreateDeviceSessionFromPPTX")
            Return Nothing
        End Try
    End Function

#End Region

#Region "Toast with a link"

    Private Sub ToastMessageWithHyperlink_ButtonUp(sender As Object, e As MouseButtonEventArgs)
        ' Clicking the toast hides it and opens the polls tab, which reloads the poll lists.
        BeginHideToastMessageWithHyperlinkStoryboard()
        OnReportsTabSelected()
    End Sub

    Private Sub ToastMessageWithHyperlink_MouseEnter(sender As Object, e As MouseEventArgs)
        ' Hovering stops the auto-hide timer and leaving starts it again, so the toast stays while
        ' the pointer is over it; with no timer both do nothing.
        If _HideToastTimer IsNot Nothing Then _HideToastTimer.Stop()
    End Sub

    Private Sub ToastMessageWithHyperlink_MouseLeave(sender As Object, e As MouseEventArgs)
        If _HideToastTimer IsNot Nothing Then _HideToastTimer.Start()
    End Sub

    Private Sub ToastMessageWithHyperlink_MouseMove(sender As Object, e As MouseEventArgs)
        ' Set on every move; nothing in these handlers sets the cursor back.
        ToastMessageWithHyperlinkGrid.Cursor = Cursors.Hand
    End Sub

#End Region

End Class
