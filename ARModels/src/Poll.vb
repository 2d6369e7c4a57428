' Records one poll as two ordinals and a timestamp: PollOrdinal identifies the poll, SlideOrdinal
' the slide it ran on, and PollDateTime the time of the poll. Each setter stores the value and
' then raises PropertyChanged with the property's name. The event's delegate field is excluded
' from serialization, so subscribers are not saved with the poll.
Imports System.ComponentModel

<Serializable()>
Public Class Poll
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Call this function any time you finish changing the value
    ''' of a property.
    ''' </summary>
    ''' <param name="PropertyName">Model property to flag as changed.</param>
    ''' <remarks></remarks>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _PollOrdinal As Integer = 0
    Public Property PollOrdinal() As Integer
        Get
            Return _PollOrdinal
        End Get
        Set(ByVal value As Integer)
            _PollOrdinal = value
            OnPropertyChanged("PollOrdinal")
        End Set
    End Property
    Private _SlideOrdinal As Integer = 0
    Public Property SlideOrdinal() As Integer
        Get
            Return _SlideOrdinal
        End Get
        Set(ByVal value As Integer)
            _SlideOrdinal = value
            OnPropertyChanged("SlideOrdinal")
        End Set
    End Property
    ''' <summary>
    ''' Holds DateTime.MinValue until a time is assigned.
    ''' </summary>
    Private _PollDateTime As DateTime
    Public Property PollDateTime() As DateTime
        Get
            Return _PollDateTime
        End Get
        Set(ByVal value As DateTime)
            _PollDateTime = value
            OnPropertyChanged("PollDateTime")
        End Set
    End Property

    Public Sub New(TargetPollOrdinal As Integer)
        ' Writes the field directly, so construction raises no PropertyChanged, and with no
        ' parameterless constructor every Poll needs an ordinal when created.
        _PollOrdinal = TargetPollOrdinal
    End Sub

    <NonSerialized()>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
