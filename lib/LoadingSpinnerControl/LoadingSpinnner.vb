''' <summary>
''' A busy ring that the window shows while a long task runs.
''' </summary>
Public Class LoadingSpinnner
    Inherits UserControl

    Public Sub New()
        Content = New SpinnerArc
    End Sub

    Public Sub ShowSpinner()
        Visibility = Visibility.Visible
    End Sub

    Public Sub HideSpinner()
        Visibility = Visibility.Collapsed
    End Sub

End Class
