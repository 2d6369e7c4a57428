Imports System.Windows
Imports System.Windows.Controls

Partial Class Presenter
    Inherits Window
    Implements IDisposable

    ''' <summary>
    ''' WithEvents lets Handles clauses bind here; assigning another object moves those handlers
    ''' onto it.
    ''' </summary>
    Friend WithEvents MobilePollingSlideShowSetupControl As SlideShowSetupControl.SlideShowSetupControl
    Friend WithEvents TutorialBtn As Button
    Friend WithEvents MobilePollingSettingsMenuFooter As StackPanel
    Friend WithEvents ToastMessageMainGrid As Grid
    Friend WithEvents imgToastLogo As Image
    Friend WithEvents ToastMessageWithHyperlinkMainGrid As Grid

End Class
