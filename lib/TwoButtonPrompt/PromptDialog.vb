Imports System.Windows.Threading

''' <summary>
''' What the two prompts share: they lie over their window, hidden, and ShowDialog shows them and
''' waits, with the window still live, until a button closes them.
''' </summary>
Public MustInherit Class PromptDialog
    Inherits UserControl

    ''' <summary>
    ''' The nested message loop pushed by ShowAndWait; it is Nothing while no prompt waits, so
    ''' CloseDialog then only hides the control.
    ''' </summary>
    Private _Frame As DispatcherFrame

    ''' <summary>
    ''' Protected, so derived prompts expose the title and subtitle through their own properties.
    ''' </summary>
    Protected ReadOnly TitleText As New TextBlock With {.FontSize = 20, .FontWeight = FontWeights.Bold, .TextWrapping = TextWrapping.Wrap, .Margin = New Thickness(0, 0, 0, 8)}
    Protected ReadOnly SubtitleText As New TextBlock With {.FontSize = 14, .TextWrapping = TextWrapping.Wrap, .Margin = New Thickness(0, 0, 0, 8)}
    Protected ReadOnly ButtonsPanel As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right}
    ''' <summary>
    ''' Holds the title, the subtitle and then whatever derived constructors add; ButtonsPanel sits
    ''' below it.
    ''' </summary>
    Protected ReadOnly Body As New StackPanel

    Protected Sub New()
        Body.Children.Add(TitleText)
        Body.Children.Add(SubtitleText)
        Dim panel As New StackPanel
        panel.Children.Add(Body)
        panel.Children.Add(ButtonsPanel)
        Dim box As New Border With {.Background = Brushes.White, .Padding = New Thickness(20), .MinWidth = 360, .MaxWidth = 600,
                                    .HorizontalAlignment = HorizontalAlignment.Center, .VerticalAlignment = VerticalAlignment.Center, .Child = panel}
        ' The outer border covers the whole control in black with alpha 0x99 (153 of 255, about
        ' 60% opaque), dimming what lies beneath and taking clicks meant for it. The white box is
        ' centred on top.
        Content = New Border With {.Background = New SolidColorBrush(Color.FromArgb(&H99, 0, 0, 0)), .Child = box}
    End Sub

    Protected Function NewButton(handler As RoutedEventHandler) As Button
        ' The left margin spaces the buttons apart within the right-aligned row.
        Dim button As New Button With {.MinWidth = 90, .Margin = New Thickness(8, 0, 0, 0), .Padding = New Thickness(8, 4, 8, 4)}
        AddHandler button.Click, handler
        ButtonsPanel.Children.Add(button)
        Return button
    End Function

    ''' <summary>
    ''' Shows the prompt and returns once CloseDialog has been called.
    ''' </summary>
    Protected Sub ShowAndWait()
        Visibility = Visibility.Visible
        _Frame = New DispatcherFrame()
        ' PushFrame returns only once _Frame.Continue is set to False. Until then the dispatcher
        ' keeps processing messages, so the window stays live and the click that ends the prompt
        ' is delivered inside this loop.
        Dispatcher.PushFrame(_Frame)
    End Sub

    Protected Sub CloseDialog()
        Visibility = Visibility.Collapsed
        ' The check makes a second CloseDialog, or one called while nothing waits, only hide the
        ' control.
        If _Frame IsNot Nothing Then
            _Frame.Continue = False
            ' Clearing the reference makes the next ShowAndWait create a fresh frame.
            _Frame = Nothing
        End If
    End Sub

End Class
