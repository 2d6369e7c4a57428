Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Each WithEvents field stays Nothing until a control is assigned to it, so Handles
    ''' methods only fire after that assignment. Assigning another instance moves those handlers
    ''' to the new control and detaches them from the old one.
    ''' </summary>
    ''' <summary>
    ''' PasswordBox.Password is not a dependency property and cannot be data-bound, so code must
    ''' read it through this field, as with pbxProxyPassword and pbxArchiveAdmin.
    ''' </summary>
    ''' <summary>
    ''' A TranslateTransform moves the rectangle only where it is drawn, without a new layout
    ''' pass, so shifting the slider does not resize or reflow the surrounding popup.
    ''' </summary>

End Class
