Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' These WithEvents fields let any method in this partial class bind to them with a Handles
    ''' clause. Assigning another object to one moves those handlers to the new object and detaches
    ''' them from the old one.
    ''' </summary>
    Friend WithEvents LoginWithTwoFactorAuthenticationPopupFooter As StackPanel
    Friend WithEvents LoginWithRecoveryCodePopupFooter As StackPanel
    Friend WithEvents DownloadTemplatesPopupFooter As StackPanel
    Friend WithEvents btnStop As Button
    Friend WithEvents SyncPollsPopupFooter As StackPanel
    Friend WithEvents btnStopSyncingPolls As Button
    Friend WithEvents ProcessPollsPopupFooter As StackPanel
    Friend WithEvents btnHideProcessPolls As Button
    Friend WithEvents ReportConfigPopupFooter As StackPanel
    Friend WithEvents LearnMorePopupFooter As StackPanel
    Friend WithEvents GameSelectorPopupFooter As StackPanel
    Friend WithEvents ProxySettingsPopupFooter As StackPanel
    Friend WithEvents ArchiveAdminPopupFooter As StackPanel
    Friend WithEvents SubmittArchiveAdminPasswd As Button
    Friend WithEvents ToastMessageMainGrid As Grid
    ''' <summary>
    ''' The full name fixes this to the WPF control type, so an imported namespace with its own
    ''' Image or ListView type cannot change what it resolves to.
    ''' </summary>
    Friend WithEvents imgToastLogo As System.Windows.Controls.Image
    Friend WithEvents ToastMessageWithHyperlinkMainGrid As Grid
    Friend WithEvents tbpInternetConnectivity As TwoButtonPrompt.TwoButtonPrompt
    Friend WithEvents tbpOneButtonHidden As TwoButtonPrompt.TwoButtonPrompt
    Friend WithEvents SubscriptionInfoPopup As Border
    Friend WithEvents UserFeatures As System.Windows.Controls.ListView
    Friend WithEvents UserApps As System.Windows.Controls.ListView
    Friend WithEvents SubscriptionRenewButton As Button

    Friend WithEvents TestKeypadPopup As Grid
    Friend WithEvents TestKeypadHeader As Viewbox
    Friend WithEvents PaginationDropdown As ComboBox

    Friend WithEvents TestKeypadPopupFooter As StackPanel

#Region "Ethernet Info Window functions"
    Friend WithEvents EthernetInfoPopUp As Border
    Friend WithEvents BaseIds As TextBox
    Friend WithEvents BaseIps As TextBox
#End Region 'Ethernet Info Window functions

#Region "Rename Poll Session Window functions"
    Friend WithEvents RenamePollSessionPopup As Border
    Friend WithEvents NewSessionName As TextBox
    Friend WithEvents RenameSessionErrorMsg As TextBlock
#End Region 'Rename Poll Session Window functions
End Class
