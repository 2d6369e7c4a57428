' Declares the control fields of the Camelot_UI_Admin window, one part of a partial class that
' other parts can extend. Every field is Friend WithEvents, so any method of the class that names
' one in a Handles clause is attached to whatever object the field holds, and assigning a new
' object moves those handlers to it. The file runs no code and keeps no state beyond these
' references.
#Region "Imports"

Imports CloudVotePathsLocator
Imports SubscriptionModels.EmailServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports ARModels
Imports System.Runtime.CompilerServices
Imports ARServiceForFileSystem
Imports System.Data.SqlClient
Imports LockboxManager
Imports SubscriptionModels
Imports LoggingLibrary
Imports CloudVoteAPITokensViewModels


#End Region
Partial Public Class Camelot_UI_Admin
    Inherits Window
#Region "DesignerVariables"

    ''' <summary>
    ''' Each field holds Nothing until it is assigned, so any code that touches a control before
    ''' then throws a NullReferenceException.
    ''' </summary>
    Friend WithEvents TabAudienceSettings As Button
    Friend WithEvents AudienceSettingsLabel As TextBlock
    Friend WithEvents TabSlideDeckSettings As Button
    Friend WithEvents SyncView As Grid
    Friend WithEvents SyncPageTitle As TextBlock
    Friend WithEvents SyncPageSubtitle As TextBlock
    Friend WithEvents SyncStatusTextBlock As TextBlock
    Friend WithEvents SlideShowTypeView As Grid
    Friend WithEvents SlideShowOnlineButton As Button
    Friend WithEvents SlideShowOfflineButton As Button
    Friend WithEvents SlideShowTypeNextButton As Button
    Friend WithEvents AudienceDeviceTypeView As Grid
    Friend WithEvents AudienceDeviceTypeButton_KeypadsOnly As Button
    Friend WithEvents AudienceDeviceTypeButton_WebpadsOnly As Button
    Friend WithEvents AudienceDeviceTypeButton_BothKeypadsAndWebpads As Button
    ''' <summary>
    ''' IsChecked on a WPF CheckBox is a nullable Boolean, so code reading it must decide how
    ''' Nothing counts, not only True or False.
    ''' </summary>
    Friend WithEvents UseParticipantListCheckBox As CheckBox
    Friend WithEvents AudienceDeviceTypePreviousButton As Button
    Friend WithEvents AudienceDeviceTypeNextButton As Button
    Friend WithEvents ParticipantListView As Grid
    Friend WithEvents spnParticipantList As StackPanel
    Friend WithEvents PLValidationError As StackPanel
    Friend WithEvents tblPLValidationError As TextBlock
    Friend WithEvents ParticipantKeypadIDTextBox As TextBox
    Friend WithEvents ParticipantTagTextBox As TextBox
    Friend WithEvents ParticipantListAddButton As Button
    Friend WithEvents ParticipantListBox As ListBox
    Friend WithEvents tbkTotalParticipant As TextBlock
    Friend WithEvents ParticipantListDeleteButton As Button
    Friend WithEvents ParticipantListClearButton As Button
    Friend WithEvents ParticipantListViewPreviousButton As Button
    Friend WithEvents ImportParticipantListButton As Button
    Friend WithEvents ExportParticipantListButton As Button
    Friend WithEvents ParticipantListViewNextButton As Button
    Friend WithEvents SlideDeckSourceTypeView As StackPanel
    Friend WithEvents btnAllTemplates As Button
    Friend WithEvents btnPlaylists As Button
    ''' <summary>
    ''' The type is named through its namespace, which shares the type's name. Three fields use this
    ''' type, so a single handler listing several of them in its Handles clause must use the sender
    ''' argument to tell which list raised the event.
    ''' </summary>
    Friend WithEvents TemplateListViewerControl As ListViewerControl.ListViewerControl
    Friend WithEvents PlaylistsListViewerControl As ListViewerControl.ListViewerControl
    Friend WithEvents NavigationPanel As StackPanel
    Friend WithEvents SlideDeckSourceTypeViewPreviousButton As Button
    Friend WithEvents ImportNewTemplateButton As Button
    Friend WithEvents JoinActivePollButton As Button
    Friend WithEvents btnStartPresentation As Button
    Friend WithEvents btnDeletePlaylist As Button
    Friend WithEvents SlideShowSetupViewFooterMessage As TextBlock
    Friend WithEvents LocalPolledSessionsView As Grid
    Friend WithEvents PollListViewerControl As ListViewerControl.ListViewerControl
    Friend WithEvents PollsToBeUploadedMessage As TextBlock
    Friend WithEvents EZVotePollsToBeUploadedMessage As TextBlock
    Friend WithEvents UploadPollsButton As Button
    Friend WithEvents DeleteButton As Button
    Friend WithEvents ReportsButton As Button
    ''' <summary>
    ''' This is a Grid, not a Popup, so it has no IsOpen property; showing or hiding it means
    ''' changing its Visibility or its place in the layout.
    ''' </summary>
    Friend WithEvents ReportSettingsPopup As Grid
    ''' <summary>
    ''' SelectedItem is Nothing while no entry is chosen, so handlers of SelectionChanged here and
    ''' in the two slide combo boxes below must allow for that.
    ''' </summary>
    Friend WithEvents ReportTypeComboBox As ComboBox
    Friend WithEvents AllDataReportSettingsView As StackPanel
    Friend WithEvents ResultsPerQuestionReportSettingsView As StackPanel
    Friend WithEvents SlideComparisonReportSettingsView As StackPanel
    Friend WithEvents SlideComparisonReportFirstSlideComboBox As ComboBox
    Friend WithEvents SlideComparisonReportSecondSlideComboBox As ComboBox
    Friend WithEvents LocalPolledSessionsViewFooterMessage As TextBlock
#End Region
End Class
