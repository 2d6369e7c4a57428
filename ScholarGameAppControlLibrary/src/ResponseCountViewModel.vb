' Bindable state for a response counter: a count of responses and a count of participant
' responses, each mirrored into a text label, plus a caption, its brush and a visibility. There
' are no methods besides notification, so the caller sets the counts and visibility directly.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Public Class ResponseCountViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _ResponseCountValue As Integer = 0
    Private _ParticipantResponseCountValue As Integer = 0
    ''' <summary>
    ''' Starts collapsed, and nothing in this class makes it visible.
    ''' </summary>
    Private _Visibility As Visibility = Visibility.Collapsed
    ''' <summary>
    ''' The labels start as "0" so they agree with the zero counts before the first set.
    ''' </summary>
    Private _ResponseCountLabel As String = "0"
    Private _ParticipantResponseCountLabel As String = "0"
    Private _MessageText As String = "Responses"

    Private _MessageTextForeground As SolidColorBrush = New SolidColorBrush(Colors.WhiteSmoke)
    Public Property ResponseCountValue As Integer
        Get
            Return _ResponseCountValue
        End Get
        Set(value As Integer)
            _ResponseCountValue = value
            ' Converts the integer implicitly to text, and the label is notified before the value;
            ' the participant count below works the same way.
            ResponseCountLabel = _ResponseCountValue
            OnPropertyChanged("ResponseCountValue")
        End Set
    End Property
    Public Property ParticipantResponseCountValue As Integer
        Get
            Return _ParticipantResponseCountValue
        End Get
        Set(value As Integer)
            _ParticipantResponseCountValue = value
            ParticipantResponseCountLabel = _ParticipantResponseCountValue
            OnPropertyChanged("ParticipantResponseCountValue")
        End Set
    End Property
    Public Property Visibility As Visibility
        Get
            Return _Visibility
        End Get
        Set(value As Visibility)
            _Visibility = value
            OnPropertyChanged("Visibility")
        End Set
    End Property
    Public Property ResponseCountLabel As String
        Get
            Return _ResponseCountLabel
        End Get
        Set(value As String)
            _ResponseCountLabel = value
            OnPropertyChanged("ResponseCountLabel")
        End Set
    End Property
    Public Property ParticipantResponseCountLabel As String
        Get
            Return _ParticipantResponseCountLabel
        End Get
        Set(value As String)
            _ParticipantResponseCountLabel = value
            OnPropertyChanged("ParticipantResponseCountLabel")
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

End Class
