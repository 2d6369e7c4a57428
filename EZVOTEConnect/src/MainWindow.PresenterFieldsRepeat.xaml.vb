' Declares the fields through which the rest of MainWindow reaches the named elements of its
' window markup. These include grids for the audience, operator, join-code, election, game and
' web-poll views, prompt controls, a tutorial player, and the panels of the long-operation,
' sign-in and proxy popups. WPF assigns each field while loading the markup through the
' IComponentConnector interface the class implements. Every field is therefore Nothing until that
' load has run. Each is declared WithEvents so that Handles clauses can attach to its events.
Imports System.Drawing
Imports System.Net.Http
Imports System.Windows.Forms
Imports System.Windows.Threading
Imports EZVOTEConnect.AppSettings
Imports ClassConverter
Imports LoggingLibrary
Imports SignalRMessenger
Imports SignalRMessenger.API
Imports SignalRMessenger.Models
Imports SignalRMessenger.PollingMessages
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels
Imports CSVLibrary

Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements System.IDisposable, System.Windows.Markup.IComponentConnector, System.Windows.Markup.IStyleConnector


    ''' <summary>
    ''' Because the field is WithEvents, assigning a different Grid moves any Handles-bound handlers
    ''' from the old instance to the new one, and setting it to Nothing detaches them.
    ''' </summary>
    Friend WithEvents SlideShowAudienceView As Global.System.Windows.Controls.Grid

    Friend WithEvents OperatorView As Global.System.Windows.Controls.Grid

    ''' <summary>
    ''' A TranslateTransform shifts its target by X and Y at render time without affecting layout,
    ''' so the space the target was measured to occupy stays where it was.
    ''' </summary>
    Friend WithEvents OperatorViewTranslateTransform As Global.System.Windows.Media.TranslateTransform

    Friend WithEvents OperatorPollingControlsArea As Global.System.Windows.Controls.Border

    Friend WithEvents MySlideShowPollingControl As Global.SlideShowPollingControl.SlideShowPollingControl

    Friend WithEvents NoSlideDeckSettingsButton As Global.System.Windows.Controls.Button

    Friend WithEvents NumberButtonsControl As Global.System.Windows.Controls.Grid

    Friend WithEvents JoinCodeView As Global.System.Windows.Controls.Grid

    Friend WithEvents JoinCodeViewMessage As Global.System.Windows.Controls.Grid

    Friend WithEvents tbJoinMessage As Global.System.Windows.Controls.TextBlock

    Friend WithEvents tbJoinMessageKey As Global.System.Windows.Controls.TextBlock

    Friend WithEvents ElectionOperatorView As Global.System.Windows.Controls.Grid

    Friend WithEvents ElectionOperatorSetupView As Global.System.Windows.Controls.Grid

    Friend WithEvents imgBrandLogoForTownVote As Global.System.Windows.Controls.Image

    Friend WithEvents spnElectionsParticipantList As Global.System.Windows.Controls.StackPanel

    ''' <summary>
    ''' The keypad ID reaches code as text and has to be parsed before any numeric use.
    ''' </summary>
    Friend WithEvents ElectionParticipantKeypadIDTextBox As Global.System.Windows.Controls.TextBox

    Friend WithEvents ElectionParticipantTagTextBox As Global.System.Windows.Controls.TextBox

    Friend WithEvents ElectionParticipantListAddButton As Global.System.Windows.Controls.Button

    ''' <summary>
    ''' SelectedItem is Nothing when no row is selected, which code acting on the selection has to
    ''' allow for.
    ''' </summary>
    Friend WithEvents ElectionParticipantListBox As Global.System.Windows.Controls.ListBox

    Friend WithEvents tbkTotalParticipantElections As Global.System.Windows.Controls.TextBlock

    Friend WithEvents ElectionParticipantListDeleteButton As Global.System.Windows.Controls.Button

    Friend WithEvents ElectionParticipantListClearButton As Global.System.Windows.Controls.Button

    Friend WithEvents ImportElectionParticipantListButton As Global.System.Windows.Controls.Button

    Friend WithEvents ExportElectionParticipantListButton As Global.System.Windows.Controls.Button

    Friend WithEvents ElectionParticipantListViewNextButton As Global.System.Windows.Controls.Button

    Friend WithEvents ElectionSetupViewFooterMessage As Global.System.Windows.Controls.TextBlock

    Friend WithEvents elpsConnectivityIndicator As Global.System.Windows.Shapes.Ellipse

    Friend WithEvents tblAppVersionFooter As Global.System.Windows.Controls.TextBlock

    Friend WithEvents TriviaOperatorView As Global.System.Windows.Controls.Grid

    Friend WithEvents MyTriviaGameAppUserControl As Global.TriviaGameAppControlLibrary.TriviaGameAppUserControl

    Friend WithEvents CategoriesOperatorView As Global.System.Windows.Controls.Grid

    Friend WithEvents MyCategoryGameAppUserControl As Global.CategoryGameAppControlLibrary.CategoryGameAppUserControl

    Friend WithEvents ScholarOperatorView As Global.System.Windows.Controls.Grid

    Friend WithEvents MyScholarGameAppUserControl As Global.ScholarGameAppControlLibrary.ScholarGameAppUserControl

    Friend WithEvents JoinedToWebPollView As Global.System.Windows.Controls.Grid

    Friend WithEvents WebPollConnectionStatusTextBlock As Global.System.Windows.Controls.TextBlock

    Friend WithEvents tbpGeneric As Global.TwoButtonPrompt.TwoButtonPrompt

    Friend WithEvents mbpGeneric As Global.TwoButtonPrompt.MultiButtonPrompt

    Friend WithEvents tutorialPlayer As Global.WelneVex.MediaPlayerMain

    Friend WithEvents HideTutorialBtn As Global.System.Windows.Controls.Button

    Friend WithEvents LongOperationPopup As Global.System.Windows.Controls.StackPanel

    Friend WithEvents LongOperationPopupImage As Global.System.Windows.Controls.Image

    Friend WithEvents LongOperationPopupTitle As Global.System.Windows.Controls.TextBlock

    Friend WithEvents LongOperationPopupSubtitle As Global.System.Windows.Controls.TextBlock

    Friend WithEvents GenericPopupBody As Global.System.Windows.Controls.StackPanel

    Friend WithEvents AuthenticationPopupBody As Global.System.Windows.Controls.StackPanel

    Friend WithEvents AccessKeyTextBox As Global.System.Windows.Controls.TextBox

    ''' <summary>
    ''' PasswordBox.Password is a plain CLR property rather than a dependency property, so it cannot
    ''' be data-bound and must be read or written directly in code.
    ''' </summary>
    Friend WithEvents PasswordBox As Global.System.Windows.Controls.PasswordBox

    Friend WithEvents RememberMeCheckBox As Global.System.Windows.Controls.CheckBox

    Friend WithEvents ProxySettingsPopupBody As Global.System.Windows.Controls.StackPanel

    ''' <summary>
    ''' WPF makes radio buttons mutually exclusive only when they share a GroupName or a parent
    ''' panel. That arrangement in the markup decides whether the auto and manual choices exclude
    ''' each other.
    ''' </summary>
    Friend WithEvents rbtnAutoProxy As Global.System.Windows.Controls.RadioButton

    Friend WithEvents rbtnManualProxy As Global.System.Windows.Controls.RadioButton

    Friend WithEvents txtProxyAddress As Global.System.Windows.Controls.TextBox

    ''' <summary>
    ''' The port arrives as text, so converting it to a number can fail on blank or non-numeric
    ''' input, or on values too large for the target integer type.
    ''' </summary>
    Friend WithEvents txtProxyPort As Global.System.Windows.Controls.TextBox

    Friend WithEvents txtProxyUserName As Global.System.Windows.Controls.TextBox

    ''' <summary>
    ''' As with PasswordBox above, the proxy password has to be read in code because it cannot be
    ''' bound.
    ''' </summary>
    Friend WithEvents pbxProxyPassword As Global.System.Windows.Controls.PasswordBox

    ''' <summary>
    ''' IsChecked is a nullable Boolean, so a three-state box can report Nothing as well as True and
    ''' False.
    ''' </summary>
    Friend WithEvents cbxUseDefaultCreds As Global.System.Windows.Controls.CheckBox
End Class
