' Handles the main window's startup, settings persistence, list viewer wiring, shutdown and
' command-line parsing. Startup runs in two stages. InitializeAppSettings loads version, storage,
' folder, proxy, media player and general settings from the lockbox. InitializeAppUI then binds
' the view model, processes command-line parameters or runs the activation and login path, and
' finally loads subscription-scoped settings. The lockbox manager in CommonComponents is the
' shared store: settings read at startup are written back by SaveAppSettings, which
' MainWindow_Closing calls first on every close attempt.
Imports EZVOTEConnect.DorravoCloudVoteEnums
Imports System.IO
Imports System.ComponentModel
Imports System.Text
Imports Newtonsoft.Json
Imports System.Deployment.Application
Imports System.Reflection
Imports ListViewerControl
Imports EZVOTEConnect.PollSessionComponents
Imports EZVOTEConnect.StartSessionComponents
Imports System.Collections.ObjectModel
Imports System.Windows
Imports PollModels

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "AppSetting Components"

    ''' <summary>
    ''' Steps run in a fixed order inside one Try, so a failure at any step skips every later step,
    ''' including the proxy, media player and general settings, and the exception goes to
    ''' HandleException.
    ''' </summary>
    Private Sub InitializeAppSettings()
        Try
            AppVersionTag = My.Application.Info.Version.ToString

            Me.MyMainWindow.Title = My.Application.Info.ProductName & " v" & My.Application.Info.Version.ToString
            Me.tblAppVersionFooter.Text = "Copyright © 2015-" & DateTime.UtcNow.Year.ToString & " | Dorravo Interactive Solutions | v" & My.Application.Info.Version.ToString

            ' The lockbox file is updated before any key is read or written, so the Put and Get
            ' calls below work on the refreshed file.
            CommonComponents.MyLockboxManager.UpdateLockboxFile()
            CommonComponents.MyLockboxManager.PutString(LockboxKey_AppVersionLastLaunched, My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build & "." & My.Application.Info.Version.Revision)

            ' The auto-login state is seeded only when no value exists yet. It stores "True" while
            ' the auto-login expiration time is still in the future and "False" otherwise; a
            ' stored value is never overwritten here.
            If String.IsNullOrEmpty(CommonComponents.MyLockboxManager.GetString("IsAuthenticated")) Then
                CommonComponents.MyLockboxManager.PutString("IsAuthenticated", (CommonComponents.MyLockboxManager.GetAutoLoginExpirationDateTime > Now).ToString)
            End If

            Try
                StorageAccountName = My.Settings.StorageAccountName
                StorageAccountKey = My.Settings.StorageAccountKey
            Catch ex As Exception
                ' The failure is rethrown with a clearer message instead of being handled here.
                ' The outer Catch therefore reports it, and the slide-image folder, proxy, media
                ' player and general settings are not initialized on that run.
                Throw New Exception("Unable to initialize cloud storage parameters.", ex)
            End Try

            ImportedSlideImageFilesFolderPath = CloudVotePathsLocator.PathsLocator.GetFolderPath(CloudVotePathsLocator.PathsLocator.LocationNames.ImportSlideImageFolder)
            ' Creates the import folder on first run so later slide image imports have a target
            ' directory.
            If Not My.Computer.FileSystem.DirectoryExists(ImportedSlideImageFilesFolderPath) Then
                My.Computer.FileSystem.CreateDirectory(ImportedSlideImageFilesFolderPath)
            End If

            InitializeProxySettings()

            'Initialize mediaplayer engine, either Windows MediaPlayer or FFMPEG
            InitializeMediaPlayerSettings()

            'Initialize ForceOffline
            InitializeGeneralSettings()

        Catch ex As Exception
            HandleException("MainWindow.InitializeAppSettings", ex)
        End Try

    End Sub

    ''' <summary>
    ''' A missing base type falls back to "0". An exception from any step, such as CBool on a stored
    ''' value that is not a Boolean string, also resets the base type to "0" before the exception is
    ''' reported.
    ''' </summary>
    Private Sub InitializeGeneralSettings()
        Try

            SetShowSyncNotification()

            'Initialize Base Type Setting
            Dim currentBaseType As String = CommonComponents.MyLockboxManager.GetString(LockboxKey_BaseType)
            If Not String.IsNullOrEmpty(currentBaseType) Then
                _MainWindowViewModelObj.CurrentBaseType = currentBaseType
            Else
                _MainWindowViewModelObj.CurrentBaseType = CStr(0)
            End If

            'Initialize ForceOffline Setting
            Dim currentForceOfflineSetting As String = CommonComponents.MyLockboxManager.GetString(LockboxKey_ForceOffline)
            If Not String.IsNullOrEmpty(currentForceOfflineSetting) Then
                ' ForceOffline changes only when a value is stored; with an empty key it keeps
                ' whatever value it already had.
                ForceOffline = CBool(currentForceOfflineSetting)
            End If

        Catch ex As Exception
            _MainWindowViewModelObj.CurrentBaseType = CStr(0)
            HandleException(ex, "InitializeGeneralSettings")
        End Try
    End Sub

    ''' <summary>
    ''' Only the exact value "FFmpeg", compared case-insensitively, selects FFmpeg. An empty key or
    ''' any other value, such as "VLC", falls back to Windows Media Player. The choice is written
    ''' both to CommonComponents and to the view model so the two stay in agreement.
    ''' </summary>
    Private Sub InitializeMediaPlayerSettings()
        Try
            Dim currentMediaPlayerSetting As String = CommonComponents.MyLockboxManager.GetString(LockboxKey_MediaPlayer)
            If (String.IsNullOrEmpty(currentMediaPlayerSetting)) Then
                CommonComponents.UseWindowsMediaPlayer = True
                _MainWindowViewModelObj.UseWindowsMediaPlayer = True
            ElseIf (currentMediaPlayerSetting.Equals("FFmpeg", StringComparison.OrdinalIgnoreCase)) Then
                CommonComponents.UseWindowsMediaPlayer = False
                _MainWindowViewModelObj.UseWindowsMediaPlayer = False
            Else
                CommonComponents.UseWindowsMediaPlayer = True
                _MainWindowViewModelObj.UseWindowsMediaPlayer = True
            End If

        Catch ex As Exception
            HandleException(ex, "InitializeMediaPlayerSettings")
        End Try
    End Sub

    Private Sub InitializeProxySettings()
        Try
            ' When the lockbox holds no proxy settings (Nothing), proxySettingsMod keeps its
            ' current value. SaveAppSettings later serializes that value back.
            Dim proxySettings As String = CommonComponents.MyLockboxManager.GetProxySettings()
            If proxySettings IsNot Nothing Then
                proxySettingsMod = JsonConvert.DeserializeObject(Of ProxySettingsModel)(proxySettings)
            End If

        Catch ex As Exception
            HandleException("MainWindow.InitializeDefaultProxySettings", ex)
        End Try

    End Sub

    ''' <summary>
    ''' DataContext is assigned right after the default configuration and before the feature and
    ''' settings views are initialized, so those views bind against _MainWindowViewModelObj.
    ''' </summary>
    Private Sub InitializeAppUI()
        Try

            'Initialize Apps Default UI Elements
            ApplyDefaultConfiguration()

            'Apply DataContext
            Me.DataContext = _MainWindowViewModelObj

            'Initialize Project Type
            If DeploymentType <> DeploymentTypeEnumeration.Production Then
                ' Among non-production deployments, only Test shows a warning; any other
                ' non-production type passes silently.
                If DeploymentType = DeploymentTypeEnumeration.Test Then
                    MsgBox("WARNING: Installing TEST versions of apps will replace your current versions!")
                End If
            End If

            OnSoftwareTabSelected()

            'Initialize Features
            InitializeFeatureListView()

            'Initialize Settings
            InitializeSettingsView()

            ' In the step-by-step view the Go To Start button starts disabled.
            If _MainWindowViewModelObj.ShowStepByStepView Then
                _MainWindowViewModelObj.EnableGoToStartButton = False
            End If


            ' The internet check runs on a thread-pool task that is not awaited, so UI
            ' initialization continues without waiting for its result.
            Task.Run(AddressOf IsConnectedToInternet)

            'If launched from the command line, read and process the arguments
            If (CommandLineParametersExist) Then
                'processing of command line parameters must occur at this point of code execution (FIFO) and not elsewhere
                OnProcessCommandLineParameters()
            Else
                'Validate Cloudvote is already activated
                IsComputerAlreadyActivated = IsCloudvoteAlreadyActivated()
                ' An activated computer logs in locally first and then against the server.
                ' Otherwise a license file from the Licenses folder is tried, and the activation
                ' popup opens only if that file does not activate the computer either.
                If (IsComputerAlreadyActivated) Then
                    LoginThroughLocal()
                    LoginThroughServer(True)
                Else
                    'Validate if there is sample license existing on ProgramData
                    IsComputerAlreadyActivated = LoadLicense(Path.Combine(CloudVotePathsLocator.PathsLocator.GetFolderPath(CloudVotePathsLocator.PathsLocator.LocationNames.Licenses), LICENSE_FILE_NAME))
                    If Not IsComputerAlreadyActivated Then
                        'Open Activation Pop up
                        ActivateCloudvote()
                    End If
                End If
            End If

            ' Subscription settings are loaded only after the command-line or login branch above
            ' has run, because they are keyed by MyLocalCredential and are skipped while it is
            ' Nothing.
            InitializeSubscriptionBasedSettings()
            InitializeSubscriptionBasedConfig()

        Catch ex As Exception
            HandleException("MainWindow.InitializeAppUI", ex)
        End Try

    End Sub

    ''' <summary>
    ''' The PPTX conversion is started only outside the step-by-step view, while the games poll
    ''' conversion is always started.
    ''' </summary>
    Private Sub RunPollingSessionConversion()
        Try
            If Not _MainWindowViewModelObj.ShowStepByStepView Then
                RunEZVOTEPPTXConversionTask()

            End If

            RunGamesPollConversionTask()
        Catch ex As Exception
            HandleException(MethodInfo.GetCurrentMethod.Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves the PropertyChanged event of all five list viewers. A layout or sort
    ''' change in any viewer is copied into the shared appSettingsMod on CommonComponents, and
    ''' property names other than these two are ignored.
    ''' </summary>
    Private Sub TemplateListViewerControl_SelectionChanged(sender As Object, e As PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case "LayoutType"
                CommonComponents.appSettingsMod.ListViewerLayoutType = (DirectCast(sender, ListViewerControl.ListViewerControl)).LayoutType
            Case "SortOrder"
                CommonComponents.appSettingsMod.ListViewerSortOrder = (DirectCast(sender, ListViewerControl.ListViewerControl)).SortOrder
        End Select
    End Sub

    Private Sub ApplyListViewersDefaultSettings()
        Try


            ' Each handler is removed before it is added, so calling this method more than once
            ' leaves exactly one subscription per event instead of firing the handler twice. In
            ' VB, RemoveHandler for a handler that is not attached does nothing.
            For Each lstViewerControl In {PollsListViewerControl, TemplateListViewerControl, ArchivedTemplateListViewerControl, ArchivedPollsListViewerControl, DeletedPollsListViewerControl}
                RemoveHandler lstViewerControl.PropertyChanged, AddressOf TemplateListViewerControl_SelectionChanged
                AddHandler lstViewerControl.PropertyChanged, AddressOf TemplateListViewerControl_SelectionChanged
            Next

            For Each lstViewerControl In {PollsListViewerControl, ArchivedPollsListViewerControl}
                RemoveHandler lstViewerControl.EditItem, AddressOf EditPollSession
                AddHandler lstViewerControl.EditItem, AddressOf EditPollSession
            Next

            RemoveHandler PollsListViewerControl.SelectionChanged, AddressOf PollsListViewerControl_SelectionChangedHandler
            AddHandler PollsListViewerControl.SelectionChanged, AddressOf PollsListViewerControl_SelectionChangedHandler

            RemoveHandler PollsListViewerControl.ItemSourceChanged, AddressOf UpdatePollButtons
            AddHandler PollsListViewerControl.ItemSourceChanged, AddressOf UpdatePollButtons

            RemoveHandler TemplateListViewerControl.SelectionChanged, AddressOf TemplateListViewerControl_SelectionChangedHandler
            AddHandler TemplateListViewerControl.SelectionChanged, AddressOf TemplateListViewerControl_SelectionChangedHandler

            RemoveHandler TemplateListViewerControl.ItemSourceChanged, AddressOf UpdateTemplateButtons
            AddHandler TemplateListViewerControl.ItemSourceChanged, AddressOf UpdateTemplateButtons

            RemoveHandler ArchivedTemplateListViewerControl.SelectionChanged, AddressOf ArchivedTemplateListViewerControl_SelectionChangedHandler
            AddHandler ArchivedTemplateListViewerControl.SelectionChanged, AddressOf ArchivedTemplateListViewerControl_SelectionChangedHandler

            RemoveHandler ArchivedTemplateListViewerControl.ItemSourceChanged, AddressOf UpdateArchivedTemplateButtons
            AddHandler ArchivedTemplateListViewerControl.ItemSourceChanged, AddressOf UpdateArchivedTemplateButtons

            RemoveHandler ArchivedPollsListViewerControl.SelectionChanged, AddressOf ArchivedPollsListViewerControl_SelectionChangedHandler
            AddHandler ArchivedPollsListViewerControl.SelectionChanged, AddressOf ArchivedPollsListViewerControl_SelectionChangedHandler

            RemoveHandler ArchivedPollsListViewerControl.ItemSourceChanged, AddressOf UpdateArchivedPollButtons
            AddHandler ArchivedPollsListViewerControl.ItemSourceChanged, AddressOf UpdateArchivedPollButtons

            RemoveHandler DeletedPollsListViewerControl.SelectionChanged, AddressOf DeletedPollsListViewerControl_SelectionChangedHandler
            AddHandler DeletedPollsListViewerControl.SelectionChanged, AddressOf DeletedPollsListViewerControl_SelectionChangedHandler

            'Initialize Listview layout
            PollsListViewerControl.LayoutType = appSettingsMod.ListViewerLayoutType
            PollsListViewerControl.SortOrder = appSettingsMod.ListViewerSortOrder

            ' While templates are downloading or syncing, the template and archived-template
            ' viewers keep their current layout and sort order.
            If Not IsDownloadingSyncingTemplatesInProgress() Then
                TemplateListViewerControl.LayoutType = appSettingsMod.ListViewerLayoutType
                TemplateListViewerControl.SortOrder = appSettingsMod.ListViewerSortOrder

                ArchivedTemplateListViewerControl.LayoutType = appSettingsMod.ListViewerLayoutType
                ArchivedTemplateListViewerControl.SortOrder = appSettingsMod.ListViewerSortOrder
            End If

            ArchivedPollsListViewerControl.LayoutType = appSettingsMod.ListViewerLayoutType
            ArchivedPollsListViewerControl.SortOrder = appSettingsMod.ListViewerSortOrder

            DeletedPollsListViewerControl.LayoutType = appSettingsMod.ListViewerLayoutType
            DeletedPollsListViewerControl.SortOrder = appSettingsMod.ListViewerSortOrder

        Catch ex As Exception
            HandleException("MainWindow.InitializeListViewersDefaultSettings", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The restore button is enabled only while at least one deleted poll is selected; a Nothing
    ''' collection counts as no selection.
    ''' </summary>
    Private Sub DeletedPollsListViewerControl_SelectionChangedHandler(ByVal SelectedItems As ObservableCollection(Of ListViewerControl.ListItemViewModel))
        If (SelectedItems IsNot Nothing AndAlso SelectedItems.Count > 0) Then
            btnRestoreDeletedPolls.IsEnabled = True

        Else
            btnRestoreDeletedPolls.IsEnabled = False

        End If
    End Sub

    ''' <summary>
    ''' The session id is kept in PollSessionId while the rename popup is shown, and the name box is
    ''' pre-filled with the current session name.
    ''' </summary>
    Private Sub EditPollSession(sessionId As String, sessionName As String)
        PollSessionId = sessionId
        ShowPopup(MainWindowPopupType.RenamePollSession)
        NewSessionName.Text = sessionName
    End Sub

    ''' <summary>
    ''' Only tooltips and the sync button state change here. The archive and report buttons are
    ''' enabled or disabled by the selection handler instead.
    ''' </summary>
    Private Sub UpdatePollButtons()
        If _PollListItemViewModels Is Nothing OrElse _PollListItemViewModels.Count = 0 Then
            btnArchivePolls.ToolTip = "There is no report(s) to archive."
            PollReportsButton.ToolTip = "There is no report(s) to select."
            UpdatePollSyncButton(False)
        Else
            UpdatePollSyncButton(True)
            btnArchivePolls.ToolTip = "Click on report(s) to archive."
            PollReportsButton.ToolTip = "Click on report(s) to select."

        End If
    End Sub

    Private Sub UpdateTemplateButtons()
        If _TemplateListItemViewModels Is Nothing OrElse _TemplateListItemViewModels.Count = 0 Then
            btnArchiveTemplates.ToolTip = "There is no template(s) to archive."
        Else
            btnArchiveTemplates.ToolTip = "Click on template(s) to archive."
        End If

    End Sub

    Private Sub UpdateArchivedPollButtons()
        If _ArchivedPollsListItemViewModels Is Nothing OrElse _ArchivedPollsListItemViewModels.Count = 0 Then
            btnRestorePolls.ToolTip = "There is no report(s) to Restore."
            btnDeletePolls.ToolTip = "There is no report(s) to Delete."
        Else
            btnRestorePolls.ToolTip = "Click on report(s) to restore."
            btnDeletePolls.ToolTip = "Click on report(s) to delete."
        End If
    End Sub

    Private Sub UpdateArchivedTemplateButtons()
        If _ArchivedTemplateListItemViewModels Is Nothing OrElse _ArchivedTemplateListItemViewModels.Count = 0 Then
            btnRestoreTemplates.ToolTip = "There is no archived template(s) to restore."
        Else
            btnRestoreTemplates.ToolTip = "Click on archived template(s) to restore."
        End If
    End Sub

    ''' <summary>
    ''' Restore and delete are enabled together and only while at least one archived poll is
    ''' selected.
    ''' </summary>
    Private Sub ArchivedPollsListViewerControl_SelectionChangedHandler(ByVal SelectedItems As ObservableCollection(Of ListViewerControl.ListItemViewModel))
        If (SelectedItems IsNot Nothing AndAlso SelectedItems.Count > 0) Then
            btnRestorePolls.IsEnabled = True
            btnDeletePolls.IsEnabled = True
        Else
            btnRestorePolls.IsEnabled = False
            btnDeletePolls.IsEnabled = False


        End If
    End Sub

    Private Sub ArchivedTemplateListViewerControl_SelectionChangedHandler(ByVal SelectedItems As ObservableCollection(Of ListViewerControl.ListItemViewModel))
        If (SelectedItems IsNot Nothing AndAlso SelectedItems.Count > 0) Then
            btnRestoreTemplates.IsEnabled = True
        Else
            btnRestoreTemplates.IsEnabled = False
        End If

    End Sub

    Private Sub TemplateListViewerControl_SelectionChangedHandler(ByVal selecteditems As ObservableCollection(Of ListViewerControl.ListItemViewModel))

        If (selecteditems IsNot Nothing AndAlso selecteditems.Count > 0) Then
            btnArchiveTemplates.IsEnabled = True

        Else
            btnArchiveTemplates.IsEnabled = False

        End If

    End Sub

    ''' <summary>
    ''' All three buttons are enabled first and then disabled when any selected item has ID "0".
    ''' After that, the final check sets PollReportsButton from the selection count alone. For
    ''' example, a selection containing ID "0" leaves the archive and sync buttons disabled but
    ''' PollReportsButton enabled.
    ''' </summary>
    Private Sub PollsListViewerControl_SelectionChangedHandler(ByVal SelectedItems As ObservableCollection(Of ListViewerControl.ListItemViewModel))
        HidePopup()

        PollReportsButton.IsEnabled = True
        btnArchivePolls.IsEnabled = True
        SyncPollsButton.IsEnabled = True

        If SelectedItems IsNot Nothing AndAlso SelectedItems.Count > 0 Then
            If SelectedItems.Any(Function(i) i.ID = "0") Then
                PollReportsButton.IsEnabled = False
                btnArchivePolls.IsEnabled = False
                SyncPollsButton.IsEnabled = False
            End If


        End If

        If (SelectedItems IsNot Nothing AndAlso SelectedItems.Count > 0) Then
            PollReportsButton.IsEnabled = True

        Else
            PollReportsButton.IsEnabled = False

        End If

    End Sub

    ''' <summary>
    ''' The last polls sync time comes from the lockbox and is shown through the view model.
    ''' </summary>
    Private Sub InitializeSubscriptionBasedConfig()
        Try
            _MainWindowViewModelObj.LastSyncDateTime = CommonComponents.MyLockboxManager.GetPollsSyncDateTime

        Catch ex As Exception
            HandleException("MainWindow.InitializeSubscriptionBasedConfigs", ex)
        End Try
    End Sub

    ''' <summary>
    ''' appSettingsMod is replaced only when settings exist for the current subscription key.
    ''' _ReportsSettingsLoaded is cleared at the same time because the reports settings must be read
    ''' again from the new object.
    ''' </summary>
    Private Sub InitializeSubscriptionBasedSettings()
        Try
            If MyLocalCredential IsNot Nothing Then
                Dim appsettings As String = CommonComponents.MyLockboxManager.GetAppSettings(MyLocalCredential.SubscriptionKey)
                If appsettings IsNot Nothing Then
                    appSettingsMod = JsonConvert.DeserializeObject(Of AppSettingsModel)(appsettings)
                    _ReportsSettingsLoaded = False
                End If
            End If
        Catch ex As Exception
            HandleException("MainWindow.InitializeSubscriptionBasedSettings", ex)
        End Try

    End Sub

    ''' <summary>
    ''' DateTime.MinValue is the sentinel for "never activated". A real activation date returns
    ''' True, and an exception during the read returns False.
    ''' </summary>
    Private Function IsCloudvoteAlreadyActivated() As Boolean
        Dim isAlreadyActivated As Boolean = False
        Try
            Dim activationDateTime As Date = CommonComponents.MyLockboxManager.GetActivationDateTime
            If activationDateTime <> DateTime.MinValue Then
                isAlreadyActivated = True
            End If
        Catch ex As Exception
            HandleException(ex, "IsCloudvoteAlreadyActivated")
        End Try
        Return isAlreadyActivated
    End Function

    ''' <summary>
    ''' Reads MyLocalCredential.SubscriptionKey, so when MyLocalCredential is Nothing the access
    ''' throws after the base type is saved but before the app and proxy settings are written, and
    ''' the exception goes to HandleException.
    ''' </summary>
    Private Sub SaveAppSettings()
        Try
            CommonComponents.MyLockboxManager.PutString(LockboxKey_BaseType, _MainWindowViewModelObj.CurrentBaseType)

            'Save the AppSettings since its changes will be persisted even when the Settings View is not displayed
            CommonComponents.MyLockboxManager.PutAppSettings(MyLocalCredential.SubscriptionKey, JsonConvert.SerializeObject(appSettingsMod))
            CommonComponents.MyLockboxManager.PutProxySettings(JsonConvert.SerializeObject(proxySettingsMod))
        Catch ex As Exception
            HandleException("MainWindow.SaveAppLevelSettings", ex)
        End Try

    End Sub

    Private Sub PutSubscriptionDetailsToLockbox(subscriptionKey As String, subscriptionDetails As Credential)
        Try
            CommonComponents.MyLockboxManager.PutSubscriptionDetails(subscriptionKey, JsonConvert.SerializeObject(subscriptionDetails))
        Catch ex As Exception
            HandleException("PutSubscriptionDetailsToLockbox", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the stored string is empty or whitespace, or when reading or
    ''' deserializing fails. Callers must check for Nothing.
    ''' </summary>
    Private Function GetSubscriptionDetailsFromLockbox(subscriptionKey As String) As Credential
        Dim subDetail As Credential = Nothing
        Try
            Dim subscriptionDetailsString As String = CommonComponents.MyLockboxManager.GetSubscriptionDetails(subscriptionKey)
            If Not String.IsNullOrWhiteSpace(subscriptionDetailsString) Then
                subDetail = JsonConvert.DeserializeObject(Of Credential)(subscriptionDetailsString)
            End If
        Catch ex As Exception
            HandleException("GetSubscriptionDetailsFromLockbox", ex)
        End Try
        Return subDetail
    End Function


#End Region

#Region "Start Menu Items"


    ''' <summary>
    ''' Settings are saved on every close attempt, including attempts that are then cancelled.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs)
        Try
            SaveAppSettings()

            ' A running backward-compatibility task always blocks closing.
            If BackwardCompatibilityTaskRunning Then
                e.Cancel = True

            Else

                If Not UserHasConfirmedExitApp Then
                    ' If CloseAppFlag is not set, the close is cancelled and the close popup is
                    ' shown when ShowGoBackOnExit is set. Otherwise the window closes at once. If
                    ' CloseAppFlag is set, the exit is marked as confirmed, so later Closing
                    ' events skip this branch, and closing proceeds after the background tasks
                    ' finish.
                    If Not AppStateModel.CloseAppFlag Then

                        'Open ClosePopup and Cancel Exiting
                        If _MainWindowViewModelObj.ShowGoBackOnExit Then
                            e.Cancel = True 'Always cancel this event So that we can handle the exit app here.
                            ShowLongOperationPopup(LongOperationType.CloseAppPopup)
                        Else
                            e.Cancel = False 'If user is on start page then Exit without prompting

                        End If
                    Else
                        'Forcibly terminate the app
                        UserHasConfirmedExitApp = True
                        BeginShowProgressBarStoryboard()

                        ' The wait blocks the calling thread until every started background task
                        ' has ended; e.Cancel stays False, so the window then closes.
                        WaitForBackgroundTasksToComplete()
                        BeginHideProgressBarStoryboard()

                    End If
                End If

            End If
        Catch ex As Exception
            HandleException("MainWindow.MainWindow_Closing", ex)
        End Try
    End Sub

    Private Sub WaitForBackgroundTasksToComplete()
        Try
            If _StartSyncPollsTask IsNot Nothing Then
                ' If this task faulted, Wait throws; that is reported here so the tasks after it
                ' are still waited for.
                Try
                    _StartSyncPollsTask.Wait()
                Catch ex As Exception
                    HandleException("MainWindow.WaitForBackgroundTasksToComplete", ex)
                End Try
            End If

            ' Unlike the sync task above, a fault here ends the method through the outer Catch, so
            ' the games poll task after it is not waited for.
            If _EZVOTEPPTXsConversionTask IsNot Nothing Then
                _EZVOTEPPTXsConversionTask.Wait()
            End If

            If _GamesPollConversionTask IsNot Nothing Then
                _GamesPollConversionTask.Wait()
            End If

        Catch ex As Exception
            HandleException("MainWindow.WaitForBackgroundTasksToComplete", ex)
        End Try
    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs)
        Try
            InitializeStoryboards()
            'We need these sections of initialization to be aligned with the load of the window
            'to ensure that the elements of the window are visible

        Catch ex As Exception
            HandleException("MainWindow.MainWindow_Loaded", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Focusing the box selects any existing text so typing replaces it, and any exception is
    ''' ignored.
    ''' </summary>
    Private Sub LoginPassword_Focused() Handles LoginPasswordBox.GotFocus
        Try
            If Not String.IsNullOrWhiteSpace(LoginPasswordBox.Password) Then

                LoginPasswordBox.SelectAll()

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same select-all-on-focus behavior as the password box, applied to the access key text.
    ''' </summary>
    Private Sub LoginAccessKeyTextBox_Focused() Handles LoginAccessKeyTextBox.GotFocus
        Try
            If Not String.IsNullOrWhiteSpace(LoginAccessKeyTextBox.Text) Then

                LoginAccessKeyTextBox.SelectAll()

            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub InitializeAppInstallation()
        Try
            InitializeInstallation()

        Catch ex As Exception
            HandleException("MainWindow.InitializeAppInstallation", ex)
        End Try
    End Sub

#End Region

#Region "Command Line Arguments"


    ''' <summary>
    ''' Returns True only when at least one recognized key is found. Unknown keys are ignored, and
    ''' missing or empty arguments return False.
    ''' </summary>
    Private Function InterpretCommandLineParameters() As Boolean
        'This function should not yet access any resource of any other subsequent initialization
        Dim initialized As Boolean = False
        Try
            Dim commandLineParameters As String = String.Empty
            ' Replace treats this as one five-character sequence, not five separate characters.
            ' Only the exact run ",$%&*" becomes a space, while a lone "," is kept.
            Dim delimiterString As String = ",$%&*"
            Dim commandLineParameter As String = String.Empty
            Dim commandLineValue As String = String.Empty

            ' Parse the input parameter(s) to discover an assignment (=) or a delimiter(,$%&*) and determine correct
            ' course of operation/methods:
            Try
                ' Index 0 is the executable path, so only the first real argument is parsed and
                ' any further arguments are ignored. With no arguments the index is out of range,
                ' and the Catch turns that into an empty string.
                commandLineParameters = Environment.GetCommandLineArgs()(1)
            Catch

                commandLineParameters = String.Empty
            End Try

            Dim commandLineParameter_Raw As String() = Nothing

            If String.IsNullOrEmpty(commandLineParameters) Then
                commandLineParameters = String.Empty
            End If
            If commandLineParameters <> String.Empty Then
                commandLineParameters = commandLineParameters.Replace(delimiterString, " ")
                ' Pairs are separated by ";". For example, "FeatureID=5;SlideShowType=Full" yields
                ' two pairs.
                commandLineParameter_Raw = commandLineParameters.Split({";"}, StringSplitOptions.None)

                If IsArgumentsEmpty(commandLineParameter_Raw) Then
                    commandLineParameters = String.Empty
                Else

                    For Each commandLineParameter_SingleLine In commandLineParameter_Raw
                        ' Only the first "=" separates key and value, so a value may itself
                        ' contain "=". A pair with no "=" gets an empty
                        ' value.
                        Dim commandLineKeyValue As String() = commandLineParameter_SingleLine.Split({"="}, 2, StringSplitOptions.None)
                        ' Parameters:
                        commandLineParameter = ""
                        ' With the limit of 2, "SlideDeckSource=a=b" splits into the key
                        ' "SlideDeckSource" and the value "a=b".
                        If commandLineKeyValue.Count > 0 Then commandLineParameter = commandLineKeyValue(0)
                        ' Values:
                        commandLineValue = ""
                        If commandLineKeyValue.Count > 1 Then commandLineValue = commandLineKeyValue(1)

                        ' Keys are matched after ToUpper, so "featureid" and "FeatureID" both
                        ' match. Keys are not trimmed, so a key with surrounding spaces matches no
                        ' case. A repeated key overwrites the earlier value, so the last
                        ' occurrence wins.
                        Select Case commandLineParameter.ToUpper
                            Case "FEATUREID"
                                CommandLineParameter_FeatureID = commandLineValue
                                initialized = True
                            Case "SLIDESHOWTYPE"
                                CommandLineParameter_SlideShowType = commandLineValue
                                initialized = True
                            Case "AUDIENCEDEVICETYPE"
                                CommandLineParameter_AudienceDeviceType = commandLineValue
                                initialized = True
                            Case "SLIDEDECKSOURCETYPE"
                                CommandLineParameter_SlideDeckSourceType = commandLineValue
                                initialized = True
                            Case "SLIDEDECKSOURCE"
                                CommandLineParameter_SlideDeckSource = commandLineValue
                                initialized = True
                        End Select
                    Next
                End If
            End If

        Catch ex As Exception
            HandleException("MainWindow.InterpretCommandLineParameters", ex)

        End Try
        Return initialized

    End Function


#End Region

End Class
