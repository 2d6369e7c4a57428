''' <summary>
''' A question with up to two answers and an optional "don't ask again" box. ShowDialog returns
''' True for button one. A prompt about a lost connection also asks to reconnect (button one) or to
''' close the program (button two).
''' </summary>
Public Class TwoButtonPrompt
    Inherits PromptDialog

    Private ReadOnly _ConfirmCheckBox As New CheckBox With {.Visibility = Visibility.Collapsed, .Margin = New Thickness(0, 0, 0, 8)}
    Private ReadOnly _ButtonOne As Button
    Private ReadOnly _ButtonTwo As Button
    Private _Result As Boolean

    Public Event ButtonOneClicked As RoutedEventHandler
    Public Event ButtonTwoClicked As RoutedEventHandler
    Public Event ReconnectPollHub()
    Public Event ForceCloseApp()

    ''' <summary>
    ''' Set while the prompt asks about a lost connection to the polling hub.
    ''' </summary>
    Public _IsDisconnectOperation As Boolean = False

    Public Sub New()
        Body.Children.Add(_ConfirmCheckBox)
        _ButtonOne = NewButton(AddressOf ButtonOne_Click)
        _ButtonTwo = NewButton(AddressOf ButtonTwo_Click)
        ButtonOneText = "OK"
        ButtonTwoText = "Cancel"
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

    Public Property ShowButtonTwo As Boolean
        Get
            Return _ButtonTwo.Visibility = Visibility.Visible
        End Get
        Set(value As Boolean)
            _ButtonTwo.Visibility = If(value, Visibility.Visible, Visibility.Collapsed)
        End Set
    End Property

    ''' <summary>
    ''' The text beside the check box.
    ''' </summary>
    Public Property confirmMessage As String
        Get
            Return CStr(_ConfirmCheckBox.Content)
        End Get
        Set(value As String)
            _ConfirmCheckBox.Content = value
        End Set
    End Property

    ''' <summary>
    ''' Whether the check box was ticked when the prompt closed.
    ''' </summary>
    Public Property confirmBox As Boolean

    ''' <summary>
    ''' Shows the check box for the next ShowDialog only.
    ''' </summary>
    Public Sub ShowCheckBox()
        _ConfirmCheckBox.IsChecked = False
        _ConfirmCheckBox.Visibility = Visibility.Visible
    End Sub

    ''' <summary>
    ''' Shows the prompt and waits for an answer: True for button one, False for button two or when
    ''' the prompt is hidden from outside.
    ''' </summary>
    Public Function ShowDialog() As Boolean
        _Result = False
        ShowAndWait()
        Return _Result
    End Function

    ''' <summary>
    ''' Closes the prompt without an answer.
    ''' </summary>
    Public Sub ForceHide()
        Finish(False)
    End Sub

    ''' <summary>
    ''' Closes a prompt that is waiting on something else, such as a reconnection.
    ''' </summary>
    Public Sub HideHandlerDialog()
        Finish(False)
    End Sub

    Private Sub ButtonOne_Click(sender As Object, e As RoutedEventArgs)
        Dim wasDisconnect As Boolean = _IsDisconnectOperation
        Finish(True)
        RaiseEvent ButtonOneClicked(Me, e)
        If wasDisconnect Then RaiseEvent ReconnectPollHub()
    End Sub

    Private Sub ButtonTwo_Click(sender As Object, e As RoutedEventArgs)
        Dim wasDisconnect As Boolean = _IsDisconnectOperation
        Finish(False)
        RaiseEvent ButtonTwoClicked(Me, e)
        If wasDisconnect Then RaiseEvent ForceCloseApp()
    End Sub

    Private Sub Finish(result As Boolean)
        _Result = result
        confirmBox = _ConfirmCheckBox.Visibility = Visibility.Visible AndAlso _ConfirmCheckBox.IsChecked = True
        _ConfirmCheckBox.Visibility = Visibility.Collapsed
        _IsDisconnectOperation = False
        CloseDialog()
    End Sub

End Class
