' Two small bindable message holders. The presenter message starts collapsed with red text, and is
' shown or hidden through ShowMessage and HideMessage. The audience message holds only its text.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media

Public Class PresenterMessageViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _Visibility As Visibility = Visibility.Collapsed
    ''' <summary>
    ''' Nothing until ShowMessage or a direct set; unlike the audience message, it has no empty
    ''' default.
    ''' </summary>
    Private _MessageText As String
    Private _MessageTextForeground As SolidColorBrush = New SolidColorBrush(Colors.Red)


    Public Property Visibility As Visibility
        Get
            Return _Visibility
        End Get
        Set(value As Visibility)
            _Visibility = value
            OnPropertyChanged("Visibility")
        End Set
    End Property

    Public Property MessageText As String
        Get
            Return _MessageText
        End Get
        Set(value As String)
            _MessageText = value
            OnPropertyChanged("MessageText")
        End Set
    End Property

    Public Property MessageTextForeground As SolidColorBrush
        Get
            Return _MessageTextForeground
        End Get
        Set(value As SolidColorBrush)
            _MessageTextForeground = value
            OnPropertyChanged("MessageTextForeground")
        End Set
    End Property

    ''' <summary>
    ''' Sets the text before making the message visible, so the new text appears with it. Repeated
    ''' calls just replace the text.
    ''' </summary>
    Public Sub ShowMessage(TargetMessage As String)
        MessageText = TargetMessage
        Visibility = Windows.Visibility.Visible
    End Sub
    ''' <summary>
    ''' Keeps the text, so making the message visible again by direct assignment shows the old
    ''' message.
    ''' </summary>
    Public Sub HideMessage()
        Visibility = Windows.Visibility.Collapsed
    End Sub

End Class

Public Class AudienceMessageViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Starts as an empty string, so a bound view never sees Nothing.
    ''' </summary>
    Private _MessageText As String = String.Empty

    Public Property MessageText As String
        Get
            Return _MessageText
        End Get
        Set(value As String)
            _MessageText = value
            OnPropertyChanged("MessageText")
        End Set
    End Property
End Class
