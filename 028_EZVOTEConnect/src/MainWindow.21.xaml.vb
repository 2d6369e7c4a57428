Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Each WithEvents field stays Nothing until a control is assigned to it, so Handles
    ''' methods only fire after that assignment. Assigning another instance moves those handlers
    ''' to the new control and detaches them from the old one.
    ''' </summary>
    Friend WithEvents LongOperationPopupBody As System.Windows.Controls.StackPanel
    Friend WithEvents LoginPopupBody As System.Windows.Controls.StackPanel
    Friend WithEvents LoginAccessKeyTextBox As System.Windows.Controls.TextBox
    ''' <summary>
    ''' PasswordBox.Password is not a dependency property and cannot be data-bound, so code must
    ''' read it through this field, as with pbxProxyPassword and pbxArchiveAdmin.
    ''' </summary>
    Friend WithEvents LoginPasswordBox As System.Windows.Controls.PasswordBox
    Friend WithEvents ActivationRememberMeCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents ConfigureTwoFactorAuthenticationPopupBody As System.Windows.Controls.StackPanel
    Friend WithEvents AuthKey As System.Windows.Controls.TextBlock
    Friend WithEvents QRCodeImg As System.Windows.Controls.Image
    Friend WithEvents AuthVerificationCode As System.Windows.Controls.TextBox
    Friend WithEvents LoginWithTwoFactorAuthenticationPopupBody As System.Windows.Controls.StackPanel
    Friend WithEvents TwoFactorAuthVerificationCode As System.Windows.Controls.TextBox
    Friend WithEvents LoginWithRecoveryCodePopupBody As System.Windows.Controls.StackPanel
    Friend WithEvents TwoFactorAuthRecoveryCode As System.Windows.Controls.TextBox
    Friend WithEvents DownloadTemplatesPopupBody As System.Windows.Controls.StackPanel
    Friend WithEvents SyncPollsPopupBody As System.Windows.Controls.StackPanel
    Friend WithEvents InitializeHardwarePopupBody As System.Windows.Controls.StackPanel
    Friend WithEvents InitializeHardwareStatusTextBlock As System.Windows.Controls.TextBlock
    Friend WithEvents ProcessPollsPopupBody As System.Windows.Controls.StackPanel
    Friend WithEvents ReportConfigPopupBody As System.Windows.Controls.StackPanel
    Friend WithEvents VotingReportSetting As System.Windows.Controls.TabItem
    Friend WithEvents ScreenShot_chkBox As System.Windows.Controls.CheckBox
    Friend WithEvents LearnMorePopupBody As System.Windows.Controls.StackPanel
    Friend WithEvents GameSelectorPopupBody As System.Windows.Controls.StackPanel
    Friend WithEvents CloseAppPopupBody As System.Windows.Controls.StackPanel
    Friend WithEvents btnGoBack As System.Windows.Controls.Button
    Friend WithEvents btnExitApp As System.Windows.Controls.Button
    Friend WithEvents btnCancelClose As System.Windows.Controls.Button
    Friend WithEvents ShowNotificationPopupBody As System.Windows.Controls.StackPanel
    Friend WithEvents ArchiveAdminPopupBody As System.Windows.Controls.StackPanel
    Friend WithEvents pbxArchiveAdmin As System.Windows.Controls.PasswordBox
    Friend WithEvents tblInvalidArchiveAdmin As System.Windows.Controls.TextBlock
    Friend WithEvents BaseNotDetectedPopupBody As System.Windows.Controls.StackPanel
    Friend WithEvents PowerPointDetectedWarningMsg As System.Windows.Controls.TextBlock
    Friend WithEvents ProgressBarSlider As System.Windows.Shapes.Rectangle
    ''' <summary>
    ''' A TranslateTransform moves the rectangle only where it is drawn, without a new layout
    ''' pass, so shifting the slider does not resize or reflow the surrounding popup.
    ''' </summary>
    Friend WithEvents ProgressBarTranslateTransform As System.Windows.Media.TranslateTransform
    Friend WithEvents GenericPopupFooter As System.Windows.Controls.StackPanel
    Friend WithEvents LoginPopupFooter As System.Windows.Controls.StackPanel
    Friend WithEvents ConfigureTwoFactorAuthenticationPopupFooter As System.Windows.Controls.StackPanel

End Class
