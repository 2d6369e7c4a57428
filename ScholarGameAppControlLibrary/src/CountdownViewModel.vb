' Drives a numeric countdown display. StartCountdown loads a starting value, makes the display
' visible and marks it as counting. Each call to DecrementCountdown lowers the value by one, and
' at zero or below it hides the display, clears the flag and clamps the value to 0. Nothing here
' keeps time, so the caller must call DecrementCountdown on each tick. Every change to
' CountdownValue is mirrored into the text CountdownLabel.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Public Class CountdownViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _IsCountingDown As Boolean = False
    ''' <summary>
    ''' Used by the parameterless StartCountdown, which reads it at the time of each call.
    ''' </summary>
    Private _DefaultCountdownValue As Integer = 5
    ''' <summary>
    ''' Stays 0 and its label stays empty until a countdown starts.
    ''' </summary>
    Private _CountdownValue As Integer

    Private _Visibility As Visibility = Visibility.Collapsed
    Private _CountdownLabel As String = String.Empty

    Private _MessageText As String = "Remaining"


    Private _MessageTextForeground As SolidColorBrush = New SolidColorBrush(Colors.WhiteSmoke)
    Public Property IsCountingDown As Boolean
        Get
            Return _IsCountingDown
        End Get
        Set(value As Boolean)
            _IsCountingDown = value
            OnPropertyChanged("IsCountingDown")
        End Set
    End Property
    Public Property DefaultCountdownValue As Integer
        Get
            Return _DefaultCountdownValue
        End Get
        Set(value As Integer)
            _DefaultCountdownValue = value
            OnPropertyChanged("DefaultCountdownValue")
        End Set
    End Property
    Public Property CountdownValue As Integer
        Get
            Return _CountdownValue
        End Get
        Set(value As Integer)
            _CountdownValue = value
            ' Converts the integer implicitly to text, so 5 gives "5". The label is notified
            ' before the value.
            CountdownLabel = _CountdownValue
            OnPropertyChanged("CountdownValue")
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
    Public Property CountdownLabel As String
        Get
            Return _CountdownLabel
        End Get
        Set(value As String)
            _CountdownLabel = value
            OnPropertyChanged("CountdownLabel")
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

    Public Sub StartCountdown()
        StartCountdown(DefaultCountdownValue)
    End Sub
    Public Sub StartCountdown(InitialCountdownValue As Integer)
        ' The value is set before the display becomes visible, so it appears already showing the
        ' new number. A start value of 0 or less is still shown until the first decrement hides
        ' it.
        CountdownValue = InitialCountdownValue
        Visibility = Windows.Visibility.Visible
        IsCountingDown = True
    End Sub
    ''' <summary>
    ''' Decrement the coundown value by 1
    ''' </summary>
    ''' <returns>Returns the new countdown value</returns>
    Public Function DecrementCountdown() As Integer
        ' From 3 this returns 2. From 1 it reaches 0, the display hides and it returns 0, which
        ' the caller can use to stop ticking. The call does not check IsCountingDown, so calls
        ' after the end keep going to -1 and are clamped back to 0, raising notifications each
        ' time.
        CountdownValue = CountdownValue - 1
        If CountdownValue <= 0 Then
            IsCountingDown = False
            Visibility = Windows.Visibility.Collapsed
            CountdownValue = 0
        End If
        Return CountdownValue
    End Function
    ''' <summary>
    ''' Leaves CountdownValue and its label as they are; the next StartCountdown overwrites them.
    ''' </summary>
    Public Sub StopCountdown()
        Visibility = Windows.Visibility.Collapsed
        IsCountingDown = False
    End Sub
End Class
