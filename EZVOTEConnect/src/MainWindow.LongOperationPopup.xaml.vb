' Picks, fills and shows the single overlay popup that the main window uses for long-running work,
' login and activation, two-factor entry, syncing, reports, proxy settings, hardware checks and
' exit prompts. ShowLongOperationPopup takes an operation kind and sets the image, title and
' subtitle through named controls and the view model. It then calls
' ShowLongOperationPopupBodyAndFooter, which collapses every body and footer before revealing the
' pair for that kind, and finally starts the show storyboard. Hiding runs the reverse storyboards
' through HideLongOperationPopup, either directly from button handlers or marshalled onto the UI
' thread by OnHidePopup. Proxy values move between proxySettingsMod and the proxy controls: they
' are loaded when that popup opens and written back only on save.
Imports System.Data.SqlClient
Imports System.Timers
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media

Imports LogFunctions
Imports CommonComponents
Imports DorravoCloudVoteEnums
Imports CommonComponents.appSettingsMod

Partial Public Class MainWindow
    Inherits Window


#Region "Methods"
    ''' <summary>
    ''' Most branches keep the same order: image, title and subtitle, body and footer selection,
    ''' Visible, then the show storyboard. Focus calls come after Visible because WPF cannot focus
    ''' an element inside a collapsed container. A kind with no case of its own, such as LearnMore,
    ''' lands in Case Else, which sets the "Working..." texts but still passes the real kind on, so
    ''' the LearnMore body and footer appear under that title. An exception goes to HandleException
    ''' and leaves in place whatever was set before it.
    ''' </summary>
    Private Sub ShowLongOperationPopup(ByVal OperationType As DorravoCloudVoteEnums.LongOperationType)
        Try
            ' Any loading spinner is dismissed first, and the window is flagged as no longer in
            ' its main view.
            HideLoadingSpinnerAsync()
            _IsInMainWindow = False
            ' Reset here so that only the ViewNotification and CloseAppPopup branches turn
            ' vertical title alignment back on.
            _MainWindowViewModelObj.IsPopupTitleVerticallyAligned = False
            Select Case OperationType
                Case LongOperationType.ViewNotification
                    LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "notificationBell.png")
                    LongOperationPopupTitle.Text = "Notifications"
                    _MainWindowViewModelObj.IsPopupTitleVerticallyAligned = True
                    ' The subtitle shows the current notification's title, so it must be set on
                    ' the view model before this kind is requested.
                    _MainWindowViewModelObj.LongOperationPopupSubTitle = _MainWindowViewModelObj.Notification.Title
                    ShowLongOperationPopupBodyAndFooter(OperationType)
                    LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                Case LongOperationType.Activation
                    ' Unless the user has just attempted a manual login, the access key and
                    ' password are wiped so the activation form opens empty. The flag is cleared
                    ' afterwards, so the next opening wipes them again unless it is set anew.
                    If ManualLoginAttempt = False Then
                        _MainWindowViewModelObj.AccessKey = ""
                        LoginPasswordBox.Password = ""
                    End If
                    ManualLoginAttempt = False
                    ' Runs before the login body is made visible in this branch, whereas the
                    ' Authentication branch calls it after the popup is shown.
                    CheckAccessKeyFocus()
                    ' Step-by-step view hides the demo-mode and logged-in-user items and uses
                    ' LOGIN_MESSAGE. Otherwise both are shown, the subtitle mentions the demo
                    ' button, and the heading uses GP_LOGIN_MESSAGE. Both subtitles embed a #link#
                    ' marker before an address.
                    If _MainWindowViewModelObj.ShowStepByStepView Then
                        _MainWindowViewModelObj.ShowDemoModeButton = False
                        _MainWindowViewModelObj.ShowLoggedInUser = False
                        _MainWindowViewModelObj.LongOperationPopupSubTitle = "If you don't have a CloudVOTE subscription, create one on #link#https://subscriptions.example/plans ."
                        _MainWindowViewModelObj.LongOperationInnerHeadingText = LOGIN_MESSAGE
                    Else
                        _MainWindowViewModelObj.ShowDemoModeButton = True
                        _MainWindowViewModelObj.ShowLoggedInUser = True
                        _MainWindowViewModelObj.LongOperationPopupSubTitle = "If you don't have a CloudVOTE subscription, create one on #link#https://subscriptions.example/plans , or click the Demo Mode button below to test the software without the mobile/cloud functionality."
                        _MainWindowViewModelObj.LongOperationInnerHeadingText = GP_LOGIN_MESSAGE
                    End If
                    ' Activation always hides the login variant of the demo button; the plain
                    ' ShowDemoModeButton set above carries the demo choice here, while the two
                    ' login kinds do the reverse.
                    _MainWindowViewModelObj.ShowLoginDemoModeButton = False
                    LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "CloudLogin.png")
                    LongOperationPopupTitle.Text = "Activate your CloudVOTE subscription"

                    ShowLongOperationPopupBodyAndFooter(OperationType)
                    LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                ' A login form appears only when the computer is already activated; otherwise
                ' control passes to ActivateCloudvote and nothing below runs. Unlike
                ' Authentication, this branch keeps the existing error message visible.
                Case LongOperationType.AuthenticationFailed
                    If IsComputerAlreadyActivated Then
                        ManualLoginAttempt = False
                        If _MainWindowViewModelObj.ShowStepByStepView Then
                            _MainWindowViewModelObj.ShowLoginDemoModeButton = False
                            _MainWindowViewModelObj.ShowLoggedInUser = False
                            _MainWindowViewModelObj.LongOperationInnerHeadingText = LOGIN_MESSAGE
                        Else
                            _MainWindowViewModelObj.ShowLoginDemoModeButton = True
                            _MainWindowViewModelObj.ShowLoggedInUser = True
                            _MainWindowViewModelObj.LongOperationInnerHeadingText = GP_LOGIN_MESSAGE
                        End If
                        _MainWindowViewModelObj.ShowDemoModeButton = False
                        LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "CloudLogin.png")
                        LongOperationPopupTitle.Text = "Login"
                        _MainWindowViewModelObj.LongOperationPopupSubTitle = "Login to your CloudVOTE subscription"
                        ShowLongOperationPopupBodyAndFooter(OperationType)
                        LongOperationPopup.Visibility = Visibility.Visible
                        BeginShowLongOperationPopupStoryboard()
                        ' The password box is focused and fully selected after the popup is
                        ' visible, so typing replaces the rejected entry.
                        LoginPasswordBox.Focus()
                        LoginPasswordBox.SelectAll()
                    Else
                        ActivateCloudvote()
                    End If

                ' Same layout as AuthenticationFailed, but any previous authentication error is
                ' cleared, and focus goes to the access key or the password box depending on
                ' whether a key is already filled in.
                Case LongOperationType.Authentication
                    If IsComputerAlreadyActivated Then
                        ManualLoginAttempt = False
                        If _MainWindowViewModelObj.ShowStepByStepView Then
                            _MainWindowViewModelObj.ShowLoginDemoModeButton = False
                            _MainWindowViewModelObj.ShowLoggedInUser = False
                            _MainWindowViewModelObj.LongOperationInnerHeadingText = LOGIN_MESSAGE
                        Else
                            _MainWindowViewModelObj.ShowLoginDemoModeButton = True
                            _MainWindowViewModelObj.ShowLoggedInUser = True
                            _MainWindowViewModelObj.LongOperationInnerHeadingText = GP_LOGIN_MESSAGE
                        End If
                        _MainWindowViewModelObj.ShowDemoModeButton = False
                        ClearAuthenticationErrorMessage()
                        LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "CloudLogin.png")
                        LongOperationPopupTitle.Text = "Login"
                        _MainWindowViewModelObj.LongOperationPopupSubTitle = "Login to your CloudVOTE subscription"
                        ShowLongOperationPopupBodyAndFooter(OperationType)
                        LongOperationPopup.Visibility = Visibility.Visible
                        BeginShowLongOperationPopupStoryboard()
                        CheckAccessKeyFocus()
                    Else
                        ActivateCloudvote()
                    End If

                ' Two-factor setup focuses its verification code box once the popup is visible, so
                ' the code can be typed straight away.
                Case LongOperationType.ConfigureTwoFactorAuthentication
                    LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "CloudLogin.png")
                    LongOperationPopupTitle.Text = "Authentication"
                    _MainWindowViewModelObj.LongOperationPopupSubTitle = "Two factor authentication Setup"
                    ShowLongOperationPopupBodyAndFooter(OperationType)
                    LongOperationPopup.Visibility = Visibility.Visible
                    AuthVerificationCode.Focus()
                    BeginShowLongOperationPopupStoryboard()

                ' The two-factor login form has an empty subtitle and focuses its own code box, a
                ' different control from the one used by setup.
                Case LongOperationType.LoginWithTwoFactorAuthentication
                    LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "CloudLogin.png")
                    LongOperationPopupTitle.Text = "Authentication"
                    _MainWindowViewModelObj.LongOperationPopupSubTitle = ""
                    ShowLongOperationPopupBodyAndFooter(OperationType)
                    LongOperationPopup.Visibility = Visibility.Visible
                    TwoFactorAuthVerificationCode.Focus()
                    BeginShowLongOperationPopupStoryboard()

                ' Both sync kinds also start the progress bar storyboard; HideLongOperationPopup
                ' hides the bar together with the popup.
                Case LongOperationType.SyncTemplates
                    LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "CloudDownload.png")
                    LongOperationPopupTitle.Text = "Synchronizing"
                    _MainWindowViewModelObj.LongOperationPopupSubTitle = "Synchronizing Templates from CloudVOTE"
                    ShowLongOperationPopupBodyAndFooter(OperationType)
                    LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                    BeginShowProgressBarStoryboard()
                Case LongOperationType.SyncPolls
                    LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "CloudDownload.png")
                    LongOperationPopupTitle.Text = "Synchronizing"
                    _MainWindowViewModelObj.LongOperationPopupSubTitle = "Synchronizing Polls from CloudVOTE"
                    ShowLongOperationPopupBodyAndFooter(OperationType)
                    LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                    BeginShowProgressBarStoryboard()
                Case LongOperationType.LocalReports
                    LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "ReportsWhite.png")
                    LongOperationPopupTitle.Text = "Reports"
                    _MainWindowViewModelObj.LongOperationPopupSubTitle = "Export report data"
                    ShowLongOperationPopupBodyAndFooter(OperationType)
                    LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                    ' Moves focus to the first focusable element of the report settings body,
                    ' which is possible only because the body was made visible just above.
                    ReportConfigPopupBody.MoveFocus(New TraversalRequest(FocusNavigationDirection.First))
                    ' Export and voting report settings are copied from appSettingsMod into the
                    ' view model only while _ReportsSettingsLoaded is False. Later openings keep
                    ' whatever the view model holds, including edits made in an earlier opening.
                    If _ReportsSettingsLoaded = False Then
                        _MainWindowViewModelObj.ExportSettings = CommonComponents.appSettingsMod.ExportSettings
                        _MainWindowViewModelObj.VotingReportSettings = CommonComponents.appSettingsMod.VotingReportSettings
                        _ReportsSettingsLoaded = True
                    End If
                Case LongOperationType.GameSelector
                    LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "WinnersWhite.png")
                    LongOperationPopupTitle.Text = "Select Game"
                    _MainWindowViewModelObj.LongOperationPopupSubTitle = "Which game do you want to play?"
                    ShowLongOperationPopupBodyAndFooter(OperationType)
                    LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                Case LongOperationType.ProxySettings
                    ' The controls are refilled from proxySettingsMod before the popup is shown,
                    ' so values typed last time and not saved are replaced by the stored ones.
                    PopulateProxySettingsValues()
                    LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "Settings.png")
                    LongOperationPopupTitle.Text = "Proxy Settings"
                    _MainWindowViewModelObj.LongOperationPopupSubTitle = ""
                    ShowLongOperationPopupBodyAndFooter(OperationType)
                    LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                Case LongOperationType.TestKeypad
                    LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "KeypadGeneric.png")
                    LongOperationPopupTitle.Text = "Test Keypads"
                    _MainWindowViewModelObj.LongOperationPopupSubTitle = ""
                    ShowLongOperationPopupBodyAndFooter(OperationType)
                    LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                ' The exit prompt depends on the pending task. None or Authenticate shows the
                ' return prompt, and UploadTemplateSession shows the cancel-upload confirmation
                ' instead. Any other pending task matches no case, and the call ends with no popup
                ' shown.
                Case LongOperationType.CloseAppPopup
                    Select Case GetPendingTaskExecuting()
                        Case DorravoCloudVoteEnums.PendingTask.None, PendingTask.Authenticate
                            LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "Settings.png")
                            _MainWindowViewModelObj.IsPopupTitleVerticallyAligned = True
                            LongOperationPopupTitle.Text = "Return to TownVote?"
                            _MainWindowViewModelObj.LongOperationPopupSubTitle = "Please close TownVote app before exiting EZ-VOTE Connect. Click ''Go Back'' to return to TownVote."
                            ShowLongOperationPopupBodyAndFooter(OperationType)
                            LongOperationPopup.Visibility = Visibility.Visible
                            BeginShowLongOperationPopupStoryboard()
                        Case DorravoCloudVoteEnums.PendingTask.UploadTemplateSession
                            ShowCancelUploadConfirmation()
                    End Select
                ' The archive and restore kinds hand off entirely to their own confirmation
                ' popups; none of the shared title, body or storyboard steps here run for them.
                Case LongOperationType.ArchiveTemplates
                    ShowArchiveTemplatesConfirmationPopup()
                Case LongOperationType.RestoreTemplates
                    ShowRestoreTemplatesConfirmationPopup()
                Case LongOperationType.ArchivePolls
                    ShowArchivePollsConfirmationPopup()
                Case LongOperationType.RestorePolls
                    ShowRestorePollsConfirmationPopup()
                Case LongOperationType.ProcessPolls
                    LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "Settings.png")
                    LongOperationPopupTitle.Text = "Processing Polls..."
                    _MainWindowViewModelObj.LongOperationPopupSubTitle = String.Empty
                    ShowLongOperationPopupBodyAndFooter(OperationType)
                    LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                Case LongOperationType.ArchiveAdmin
                    LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "Settings.png")
                    LongOperationPopupTitle.Text = "Archive Admin"
                    _MainWindowViewModelObj.LongOperationPopupSubTitle = String.Empty
                    ShowLongOperationPopupBodyAndFooter(OperationType)
                    LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                ' Passes None rather than its own kind, so body selection falls to Case Else there
                ' and the generic body and footer show. The extra-info line carries the
                ' explanation.
                Case LongOperationType.BackwardCompatibility
                    LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "Settings.png")
                    LongOperationPopupTitle.Text = "This might take some time..."
                    _MainWindowViewModelObj.LongOperationExtraInfo = "Updating application data to a new format."
                    _MainWindowViewModelObj.LongOperationPopupSubTitle = "Please do not close the application."
                    ShowLongOperationPopupBodyAndFooter(DorravoCloudVoteEnums.LongOperationType.None)
                    LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                Case LongOperationType.InitializeHardware
                    LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "KeypadGeneric.png")
                    LongOperationPopupTitle.Text = "Hardware"
                    _MainWindowViewModelObj.LongOperationPopupSubTitle = "Detect and Initialize Keypad Hardware"
                    ShowLongOperationPopupBodyAndFooter(OperationType)
                    LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                    BeginShowProgressBarStoryboard()
                Case LongOperationType.BaseNotDetected
                    LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "Settings.png")
                    LongOperationPopupTitle.Text = "Base Not Detected"
                    _MainWindowViewModelObj.LongOperationPopupSubTitle = String.Empty
                    ShowLongOperationPopupBodyAndFooter(OperationType)
                    LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()

                ' The default for every other kind: generic waiting texts, the generic extra-info
                ' line and the progress bar. The body shown still follows the real kind in
                ' ShowLongOperationPopupBodyAndFooter.
                Case Else
                    _MainWindowViewModelObj.LongOperationExtraInfo = "Getting things ready for you..."
                    LongOperationPopupImage.Source = New ImageSourceConverter().ConvertFromString(_ResouresPackRootPath & "CloudTask.png")
                    LongOperationPopupTitle.Text = "Working..."
                    _MainWindowViewModelObj.LongOperationPopupSubTitle = "One moment please."
                    ShowLongOperationPopupBodyAndFooter(OperationType)
                    LongOperationPopup.Visibility = Visibility.Visible
                    BeginShowLongOperationPopupStoryboard()
                    BeginShowProgressBarStoryboard()
            End Select
        Catch ex As Exception
            HandleException("MainWindow.ShowLongOperationPopup", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the stored proxy values into the controls. The auto flag decides which of the two
    ''' radio buttons is checked; the manual one is checked whenever the flag is not True.
    ''' </summary>
    Private Sub PopulateProxySettingsValues()
        Try

            If proxySettingsMod.IsAutoProxy = True Then
                rbtnAutoProxy.IsChecked = True
            Else
                rbtnManualProxy.IsChecked = True
            End If
            txtProxyAddress.Text = proxySettingsMod.proxyAddress
            txtProxyPort.Text = proxySettingsMod.Proxyport
            txtProxyUserName.Text = proxySettingsMod.Proxyusername
            pbxProxyPassword.Password = proxySettingsMod.Proxypasswd
            cbxUseDefaultCreds.IsChecked = proxySettingsMod.UseDefaultCreds

        Catch ex As Exception
            HandleException("MainWindow.PopulateProxySettingsValues", ex)
        End Try
    End Sub
    ''' <summary>
    ''' SAVE of the proxy popup: the typed values go into proxySettingsMod, the model SaveAppSettings
    ''' writes to the lockbox when the window closes.
    ''' </summary>
    Private Sub ProxySettingsSaveButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Each setting is written in order and the popup is then hidden. If an assignment
            ' throws, the later fields keep their old values, and the popup stays open because
            ' HideLongOperationPopup is skipped.
            proxySettingsMod.IsAutoProxy = rbtnAutoProxy.IsChecked
            proxySettingsMod.proxyAddress = txtProxyAddress.Text
            proxySettingsMod.Proxyport = txtProxyPort.Text
            proxySettingsMod.Proxyusername = txtProxyUserName.Text
            proxySettingsMod.Proxypasswd = pbxProxyPassword.Password
            proxySettingsMod.UseDefaultCreds = cbxUseDefaultCreds.IsChecked
            HideLongOperationPopup()
        Catch ex As Exception
            HandleException("MainWindow.ProxySettingsSaveButton_Click", ex)
        End Try
    End Sub
    ''' <summary>
    ''' HidePopup runs first. Then every body, footer and two-factor error message is collapsed and
    ''' the inner heading is turned off, so at most one body and footer pair from this list is
    ''' visible when the call ends. A new popup kind needs its controls added both to this collapse
    ''' list and to a case below, or they could stay visible from an earlier opening.
    ''' </summary>
    Private Sub ShowLongOperationPopupBodyAndFooter(ByVal OperationType As DorravoCloudVoteEnums.LongOperationType)
        Try
            HidePopup()
            ShowNotificationPopupBody.Visibility = Visibility.Collapsed
            LoginPopupBody.Visibility = Visibility.Collapsed
            LoginPopupFooter.Visibility = Visibility.Collapsed
            DownloadTemplatesPopupBody.Visibility = Visibility.Collapsed
            DownloadTemplatesPopupFooter.Visibility = Visibility.Collapsed
            ReportConfigPopupBody.Visibility = Visibility.Collapsed
            ReportConfigPopupFooter.Visibility = Visibility.Collapsed
            LearnMorePopupBody.Visibility = Visibility.Collapsed
            LearnMorePopupFooter.Visibility = Visibility.Collapsed
            GameSelectorPopupBody.Visibility = Visibility.Collapsed
            GameSelectorPopupFooter.Visibility = Visibility.Collapsed
            GenericPopupBody.Visibility = Visibility.Collapsed
            GenericPopupFooter.Visibility = Visibility.Collapsed
            ProxySettingsPopupBody.Visibility = Visibility.Collapsed
            ProxySettingsPopupFooter.Visibility = Visibility.Collapsed
            CloseAppPopupBody.Visibility = Visibility.Collapsed
            SyncPollsPopupBody.Visibility = Visibility.Collapsed
            SyncPollsPopupFooter.Visibility = Visibility.Collapsed
            ProcessPollsPopupBody.Visibility = Visibility.Collapsed
            ProcessPollsPopupFooter.Visibility = Visibility.Collapsed
            ArchiveAdminPopupBody.Visibility = Visibility.Collapsed
            ArchiveAdminPopupFooter.Visibility = Visibility.Collapsed
            InitializeHardwarePopupBody.Visibility = Visibility.Collapsed
            BaseNotDetectedPopupBody.Visibility = Visibility.Collapsed
            ' Turned back on only for the three login kinds in the Select below.
            _MainWindowViewModelObj.ShowLongOperationInnerHeading = False
            ConfigureTwoFactorAuthenticationPopupBody.Visibility = Visibility.Collapsed
            ConfigureTwoFactorAuthenticationPopupFooter.Visibility = Visibility.Collapsed
            LoginWithTwoFactorAuthenticationPopupBody.Visibility = Visibility.Collapsed
            LoginWithTwoFactorAuthenticationPopupFooter.Visibility = Visibility.Collapsed
            LoginWithRecoveryCodePopupBody.Visibility = Visibility.Collapsed
            LoginWithRecoveryCodePopupFooter.Visibility = Visibility.Collapsed
            ' The two-factor, setup and recovery-code error messages are hidden on every opening,
            ' so an error from an earlier attempt does not reappear.
            TwoFAErrorMsg.Visibility = Visibility.Collapsed
            ConfigureTwoFAErrorMsg.Visibility = Visibility.Collapsed
            RecoveryCodErrorMsg.Visibility = Visibility.Collapsed
            Select Case OperationType
                Case DorravoCloudVoteEnums.LongOperationType.ViewNotification
                    ShowNotificationPopupBody.Visibility = Visibility.Visible
                ' Activation, Authentication and AuthenticationFailed share one login body and
                ' footer; ShowLongOperationPopup tells them apart only through texts, flags and
                ' focus.
                Case DorravoCloudVoteEnums.LongOperationType.Activation, DorravoCloudVoteEnums.LongOperationType.Authentication, DorravoCloudVoteEnums.LongOperationType.AuthenticationFailed
                    LoginPopupBody.Visibility = Visibility.Visible
                    LoginPopupFooter.Visibility = Visibility.Visible
                    _MainWindowViewModelObj.ShowLongOperationInnerHeading = True
                Case DorravoCloudVoteEnums.LongOperationType.SyncTemplates
                    DownloadTemplatesPopupBody.Visibility = Visibility.Visible
                    DownloadTemplatesPopupFooter.Visibility = Visibility.Visible
                Case DorravoCloudVoteEnums.LongOperationType.SyncPolls
                    SyncPollsPopupBody.Visibility = Visibility.Visible
                    SyncPollsPopupFooter.Visibility = Visibility.Visible
                Case DorravoCloudVoteEnums.LongOperationType.LocalReports
                    ReportConfigPopupBody.Visibility = Visibility.Visible
                    ReportConfigPopupFooter.Visibility = Visibility.Visible
                Case DorravoCloudVoteEnums.LongOperationType.LearnMore
                    LearnMorePopupBody.Visibility = Visibility.Visible
                    LearnMorePopupFooter.Visibility = Visibility.Visible
                Case DorravoCloudVoteEnums.LongOperationType.GameSelector
                    GameSelectorPopupBody.Visibility = Visibility.Visible
                    GameSelectorPopupFooter.Visibility = Visibility.Visible
                Case DorravoCloudVoteEnums.LongOperationType.ProxySettings
                    ProxySettingsPopupBody.Visibility = Visibility.Visible
                    ProxySettingsPopupFooter.Visibility = Visibility.Visible
                ' CloseAppPopup, InitializeHardware and BaseNotDetected reveal a body only, with
                ' no footer.
                Case DorravoCloudVoteEnums.LongOperationType.CloseAppPopup
                    CloseAppPopupBody.Visibility = Visibility.Visible
                Case DorravoCloudVoteEnums.LongOperationType.ProcessPolls
                    ProcessPollsPopupBody.Visibility = Visibility.Visible
                    ProcessPollsPopupFooter.Visibility = Visibility.Visible
                Case DorravoCloudVoteEnums.LongOperationType.ArchiveAdmin
                    ArchiveAdminPopupBody.Visibility = Visibility.Visible
                    ArchiveAdminPopupFooter.Visibility = Visibility.Visible
                Case DorravoCloudVoteEnums.LongOperationType.InitializeHardware
                    InitializeHardwarePopupBody.Visibility = Visibility.Visible
                Case DorravoCloudVoteEnums.LongOperationType.BaseNotDetected
                    ' Checks at display time whether any process named POWERPNT is running. The
                    ' warning is set once here and does not update while the popup stays open.
                    Dim isPowerPointOpen As Boolean = Process.GetProcessesByName("POWERPNT").Any()

                    PowerPointDetectedWarningMsg.Visibility = If(isPowerPointOpen, Visibility.Visible, Visibility.Collapsed)
                    BaseNotDetectedPopupBody.Visibility = Visibility.Visible
                Case DorravoCloudVoteEnums.LongOperationType.ConfigureTwoFactorAuthentication
                    ConfigureTwoFactorAuthenticationPopupBody.Visibility = Visibility.Visible
                    ConfigureTwoFactorAuthenticationPopupFooter.Visibility = Visibility.Visible
                Case DorravoCloudVoteEnums.LongOperationType.LoginWithTwoFactorAuthentication
                    LoginWithTwoFactorAuthenticationPopupBody.Visibility = Visibility.Visible
                    LoginWithTwoFactorAuthenticationPopupFooter.Visibility = Visibility.Visible
                Case DorravoCloudVoteEnums.LongOperationType.LoginWithTwoRecoveryCode
                    LoginWithRecoveryCodePopupBody.Visibility = Visibility.Visible
                    LoginWithRecoveryCodePopupFooter.Visibility = Visibility.Visible
                ' Covers None and every kind without its own pair, including
                ' BackwardCompatibility, which passes None on purpose.
                Case Else
                    GenericPopupBody.Visibility = Visibility.Visible
                    GenericPopupFooter.Visibility = Visibility.Visible
            End Select

        Catch ex As Exception
            HandleException("MainWindow.ShowLongOperationPopupBodyAndFooter", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Starts both hide storyboards. The progress bar hide runs even for kinds that never started
    ''' the bar.
    ''' </summary>
    Public Sub HideLongOperationPopup()
        Try
            BeginHideLongOperationPopupStoryboard()
            BeginHideProgressBarStoryboard()
        Catch ex As Exception
            HandleException("MainWindow.HideLongOperationPopup", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Dispatcher.Invoke runs the hide synchronously on the window's UI thread, so this can be
    ''' called from another thread, which waits until the hide has been started. It logs through the
    ''' HandleException overload that takes the exception first.
    ''' </summary>
    Private Sub OnHidePopup()
        Try
            Me.Dispatcher.Invoke(Sub()
                                     HideLongOperationPopup()
                                 End Sub)
        Catch ex As Exception
            HandleException(ex, "OnHidePopup")
        End Try
    End Sub
    ''' <summary>
    ''' The exit button in the close prompt quits the application through QuitApp.
    ''' </summary>
    Private Sub btnExitApp_Click(sender As Object, e As RoutedEventArgs) Handles btnExitApp.Click
        Try
            QuitApp()
        Catch ex As Exception
            HandleException("MainWindow.btnExitApp_Click", ex)
        End Try
    End Sub
    ''' <summary>
    ''' In step-by-step view with an Authenticate task pending, cancelling reopens the login popup
    ''' instead of closing and returns at once. On every other path, the dashboard is shown first
    ''' when command-line parameters exist, and then the popup is hidden.
    ''' </summary>
    Private Sub btnCancelClose_Click(sender As Object, e As RoutedEventArgs) Handles btnCancelClose.Click
        Try
            If _MainWindowViewModelObj.ShowStepByStepView Then
                Dim pendingTask As DorravoCloudVoteEnums.PendingTask = GetPendingTaskExecuting()
                Select Case pendingTask
                    Case DorravoCloudVoteEnums.PendingTask.Authenticate
                        ShowLongOperationPopup(LongOperationType.Authentication)
                        Exit Sub
                End Select
            End If


            If CommandLineParametersExist Then
                GoToHomeScreen()
            End If

            HideLongOperationPopup()
        Catch ex As Exception
            HandleException("MainWindow.btnCancel_Click", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Switches the main area to the dashboard view through ShowView.
    ''' </summary>
    Private Sub GoToHomeScreen()
        Try
            ShowView("DashboardView")
        Catch ex As Exception
            HandleException("MainWindow.GoToHomeScreen", ex)
        End Try
    End Sub
    ''' <summary>
    ''' A null or empty access key sends focus to the access key box; otherwise focus goes to the
    ''' password box. Keyboard.Focus is called after Focus to set keyboard focus on the chosen box
    ''' explicitly.
    ''' </summary>
    Private Sub CheckAccessKeyFocus()
        If String.IsNullOrEmpty(_MainWindowViewModelObj.AccessKey) Then
            LoginAccessKeyTextBox.Focus()
            Keyboard.Focus(LoginAccessKeyTextBox)
        Else
            LoginPasswordBox.Focus()
            Keyboard.Focus(LoginPasswordBox)
        End If
    End Sub
    ''' <summary>
    ''' Hides the popup without writing anything back. For the proxy popup, this means typed values
    ''' stay only in the controls until the next opening refills them. Errors are logged under the
    ''' method name read through reflection, not a class-qualified string.
    ''' </summary>
    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            HideLongOperationPopup()
        Catch ex As Exception
            HandleException(MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Sub

#End Region

End Class
