''' <summary>
''' A small borderless window that the caller places beside a field (Left, Top) and shows or hides,
''' such as the warning that Caps Lock is on.
''' </summary>
Public Class WarningBalloonControl
    Inherits Window

    Public Sub New()
        Me.New("Caps Lock is on")
    End Sub

    Public Sub New(message As String)
        Content = New BalloonContent(message)
        WindowStyle = WindowStyle.None
        AllowsTransparency = True
        Background = Brushes.Transparent
        ResizeMode = ResizeMode.NoResize
        SizeToContent = SizeToContent.WidthAndHeight
        ShowInTaskbar = False
        ShowActivated = False
        Topmost = True
    End Sub

End Class

Namespace Global.WarningBallon
    ''' <summary>
    ''' The same balloon under the namespace spelling some callers use.
    ''' </summary>
    Public Class WarningBalloonControl
        Inherits Global.WarningBalloon.WarningBalloonControl
    End Class
End Namespace
