''' <summary>
''' The inside of a warning balloon: a warning sign and its message on a yellow note.
''' </summary>
Public Class BalloonContent
    Inherits UserControl

    Private ReadOnly _MessageText As New TextBlock With {.TextWrapping = TextWrapping.Wrap, .VerticalAlignment = VerticalAlignment.Center, .MaxWidth = 260}

    Public Sub New(message As String)
        Dim panel As New StackPanel With {.Orientation = Orientation.Horizontal}
        panel.Children.Add(New TextBlock With {.Text = ChrW(&H26A0), .FontSize = 18, .Foreground = Brushes.DarkOrange, .Margin = New Thickness(0, 0, 6, 0)})
        panel.Children.Add(_MessageText)
        Content = New Border With {.Background = Brushes.LightYellow, .BorderBrush = Brushes.DarkGoldenrod, .BorderThickness = New Thickness(1),
                                   .CornerRadius = New CornerRadius(4), .Padding = New Thickness(8), .Child = panel}
        _MessageText.Text = message
    End Sub

End Class
