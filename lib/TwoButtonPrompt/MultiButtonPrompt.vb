''' <summary>
''' A question with two or three answers and an optional warning. ShowDialog returns the button
''' that was pressed.
''' </summary>
Public Class MultiButtonPrompt
    Inherits PromptDialog

    ''' <summary>
    ''' ShowDialog presets None and Finish replaces it with the pressed button. First and Second
    ''' share values with ButtonOne and ButtonTwo, so either name compares equal.
    ''' </summary>
    Public Enum BtnClickEnumeration
        None
        ButtonOne
        ButtonTwo
        ButtonThree
        First = ButtonOne
        Second = ButtonTwo
    End Enum

    ''' <summary>
    ''' Starts collapsed; ShowWarningMsg shows it between the subtitle and the buttons.
    ''' </summary>
    Private ReadOnly _WarningText As New TextBlock With {.Foreground = Brushes.DarkRed, .TextWrapping = TextWrapping.Wrap, .Visibility = Visibility.Collapsed, .Margin = New Thickness(0, 0, 0, 8)}
    Private ReadOnly _ButtonOne As Button
    Private ReadOnly _ButtonTwo As Button
    Private ReadOnly _ButtonThree As Button
    Private _Result As BtnClickEnumeration

    Public Sub New()
        ' The base constructor has already put the title and subtitle in Body, so the warning
        ' lands below them.
        Body.Children.Add(_WarningText)
        ' NewButton appends to ButtonsPanel in call order, so the buttons sit left to right as
        ' one, two, three in a right-aligned row.
        _ButtonOne = NewButton(Sub(s, e) Finish(BtnClickEnumeration.ButtonOne))
        _ButtonTwo = NewButton(Sub(s, e) Finish(BtnClickEnumeration.ButtonTwo))
        _ButtonThree = NewButton(Sub(s, e) Finish(BtnClickEnumeration.ButtonThree))
        ' Button three starts hidden; ShowFirstThreeButtonOnly reveals it and Finish hides it
        ' again.
        _ButtonThree.Visibility = Visibility.Collapsed
        ' The prompt stays hidden until ShowDialog shows it.
        Visibility = Visibility.Collapsed
    End Sub

    Public Property PopupTitle As String
        Get
            Return TitleText.Text
        End Get
        Set(value As String)
            TitleText.Text = value
        End Set
    End Property

    Public Property PopupSubtitle As String
        Get
            Return SubtitleText.Text
        End Get
        Set(value As String)
            SubtitleText.Text = value
        End Set
    End Property

    Public Property ButtonOneText As String
        Get
            Return CStr(_ButtonOne.Content)
        End Get
        Set(value As String)
            _ButtonOne.Content = value
        End Set
    End Property

    Public Property ButtonTwoText As String
        Get
            Return CStr(_ButtonTwo.Content)
        End Get
        Set(value As String)
            _ButtonTwo.Content = value
        End Set
    End Property

    Public Property ButtonThreeText As String
        Get
            Return CStr(_ButtonThree.Content)
        End Get
        Set(value As String)
            _ButtonThree.Content = value
        End Set
    End Property

    Public Property WarningMsg As String
        Get
            Return _WarningText.Text
        End Get
        Set(value As String)
            _WarningText.Text = value
        End Set
    End Property

    Public Property ShowWarningMsg As Boolean
        Get
            Return _WarningText.Visibility = Visibility.Visible
        End Get
        Set(value As Boolean)
            _WarningText.Visibility = If(value, Visibility.Visible, Visibility.Collapsed)
        End Set
    End Property

    ''' <summary>
    ''' Shows buttons one to three for the next ShowDialog; otherwise only the first two show.
    ''' </summary>
    Public Sub ShowFirstThreeButtonOnly()
        ' The reveal lasts only until the next button press, because Finish collapses button three
        ' again, so this must be called before every ShowDialog that needs three answers.
        _ButtonThree.Visibility = Visibility.Visible
    End Sub

    Public Function ShowDialog() As BtnClickEnumeration
        ' Resetting first keeps an answer from an earlier prompt from being returned.
        _Result = BtnClickEnumeration.None
        ' Blocks here in a nested dispatcher loop until Finish calls CloseDialog; the window keeps
        ' handling input meanwhile.
        ShowAndWait()
        Return _Result
    End Function

    Private Sub Finish(result As BtnClickEnumeration)
        _Result = result
        ' Hiding button three here makes the next ShowDialog a two-button prompt unless
        ' ShowFirstThreeButtonOnly is called again.
        _ButtonThree.Visibility = Visibility.Collapsed
        CloseDialog()
    End Sub

End Class
