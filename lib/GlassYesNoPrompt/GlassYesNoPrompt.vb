''' <summary>
''' A yes/no question on a dimmed glass panel over its window. Each button runs the routine the
''' caller handed in for it (the routine hides the prompt when it is done) and raises Click.
''' </summary>
Public Class GlassYesNoPrompt
    Inherits UserControl

    ''' <summary>
    ''' A routine with no arguments that a button runs when pressed; the caller sets one per button
    ''' through the three properties below.
    ''' </summary>
    Public Delegate Sub ButtonDelegate()

    Private ReadOnly _HeaderText As New TextBlock With {.FontSize = 16, .FontWeight = FontWeights.Bold, .Foreground = Brushes.White, .TextWrapping = TextWrapping.Wrap}
    Private ReadOnly _MainText As New TextBlock With {.FontSize = 18, .Foreground = Brushes.White, .TextWrapping = TextWrapping.Wrap, .Margin = New Thickness(0, 8, 0, 0)}
    Private ReadOnly _SubText As New TextBlock With {.FontSize = 14, .Foreground = Brushes.White, .TextWrapping = TextWrapping.Wrap, .Margin = New Thickness(0, 8, 0, 0)}
    Private ReadOnly _YesButton As New Button With {.Content = "Yes", .MinWidth = 90, .Margin = New Thickness(0, 0, 8, 0)}
    Private ReadOnly _NoButton As New Button With {.Content = "No", .MinWidth = 90, .Margin = New Thickness(0, 0, 8, 0)}
    Private ReadOnly _CancelButton As New Button With {.Content = "X", .HorizontalAlignment = HorizontalAlignment.Right, .Background = Brushes.Transparent, .Foreground = Brushes.White, .BorderThickness = New Thickness(0)}

    ''' <summary>
    ''' When the Yes or No routine is Nothing, that button raises only Click, and nothing hides the
    ''' prompt.
    ''' </summary>
    Public Property YesButtonDelegateRef As ButtonDelegate
    Public Property NoButtonDelegateRef As ButtonDelegate
    ''' <summary>
    ''' When set, this routine takes the place of hiding the prompt, and the X button raises no
    ''' Click. When Nothing, X just hides the prompt.
    ''' </summary>
    Public Property CancelButtonDelegateRef As ButtonDelegate

    ''' <summary>
    ''' Raised by the yes and the no button; the sender is the button pressed.
    ''' </summary>
    Public Event Click As RoutedEventHandler

    ''' <summary>
    ''' Builds the layout in code: the X button at the top right, then the header, main and sub
    ''' texts, and last a row holding Yes then No.
    ''' </summary>
    Public Sub New()
        Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .Margin = New Thickness(0, 16, 0, 0)}
        buttons.Children.Add(_YesButton)
        buttons.Children.Add(_NoButton)
        Dim panel As New StackPanel
        panel.Children.Add(_CancelButton)
        panel.Children.Add(_HeaderText)
        panel.Children.Add(_MainText)
        panel.Children.Add(_SubText)
        panel.Children.Add(buttons)
        ' The first byte of FromArgb is alpha, so the dark backing is partly see-through and the
        ' window shows dimly behind the panel.
        Content = New Border With {.Background = New SolidColorBrush(Color.FromArgb(&HCC, &H20, &H20, &H20)), .Padding = New Thickness(24), .Child = panel}
        ' The lambdas read the delegate properties when clicked, not when built, so a routine set
        ' after construction still runs.
        AddHandler _YesButton.Click, Sub(s, e) OnButton(YesButtonDelegateRef, s, e)
        AddHandler _NoButton.Click, Sub(s, e) OnButton(NoButtonDelegateRef, s, e)
        AddHandler _CancelButton.Click, Sub(s, e)
                                            If CancelButtonDelegateRef IsNot Nothing Then
                                                CancelButtonDelegateRef.Invoke()
                                            Else
                                                Hide()
                                            End If
                                        End Sub
    End Sub

    Public Property MessageHeader As String
        Get
            Return _HeaderText.Text
        End Get
        Set(value As String)
            _HeaderText.Text = value
        End Set
    End Property

    Public Property MainPromptText As String
        Get
            Return _MainText.Text
        End Get
        Set(value As String)
            _MainText.Text = value
        End Set
    End Property

    Public Property SubPromptText As String
        Get
            Return _SubText.Text
        End Get
        Set(value As String)
            _SubText.Text = value
        End Set
    End Property

    ''' <summary>
    ''' The question under the header; the same text as SubPromptText.
    ''' </summary>
    Public Property Subtitle As String
        Get
            Return SubPromptText
        End Get
        Set(value As String)
            SubPromptText = value
        End Set
    End Property

    ''' <summary>
    ''' Content is given a string when built and in the setter, so CStr returns the label text.
    ''' </summary>
    Public Property ButtonText1 As String
        Get
            Return CStr(_YesButton.Content)
        End Get
        Set(value As String)
            _YesButton.Content = value
        End Set
    End Property

    Public Property ButtonText2 As String
        Get
            Return CStr(_NoButton.Content)
        End Get
        Set(value As String)
            _NoButton.Content = value
        End Set
    End Property

    Public Sub Show()
        Visibility = Visibility.Visible
    End Sub

    ''' <summary>
    ''' Collapsed rather than Hidden, so the hidden prompt takes no layout space.
    ''' </summary>
    Public Sub Hide()
        Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' The caller's routine runs before Click is raised, so Click handlers see whatever that
    ''' routine changed, such as a hidden prompt.
    ''' </summary>
    Private Sub OnButton(handler As ButtonDelegate, sender As Object, e As RoutedEventArgs)
        If handler IsNot Nothing Then handler.Invoke()
        RaiseEvent Click(sender, e)
    End Sub

End Class
