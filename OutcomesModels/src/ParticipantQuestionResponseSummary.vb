' Describes one participant's outcome on one poll, pairing the poll's number and text with flags,
' points, and the chosen response's own number and text. Every setter stores the value and then
' raises PropertyChanged with the property name, with no equality check, so repeated assignments
' still notify. Nothing is computed here: the flags and points are whatever the caller assigns.
' The two booleans are independent, so a response can be marked correct while not marked recorded.
Imports System.ComponentModel

<Serializable()> Public Class ParticipantQuestionResponseSummary
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Integer fields without initializers start at 0. The strings here start empty rather than
    ''' Nothing, so a fresh instance binds without null checks on its text.
    ''' </summary>
    Private _PollOrdinal As Integer
    Public Property PollOrdinal() As Integer
        Get
            Return _PollOrdinal
        End Get
        Set(ByVal value As Integer)
            _PollOrdinal = value
            OnPropertyChanged("PollOrdinal")
        End Set
    End Property

    Private _PollDescriptor As String = String.Empty
    Public Property PollDescriptor() As String
        Get
            Return _PollDescriptor
        End Get
        Set(ByVal value As String)
            _PollDescriptor = value
            OnPropertyChanged("PollDescriptor")
        End Set
    End Property

    ''' <summary>
    ''' Both flags default to False, so an unfilled summary reads as a response that was not
    ''' recorded and not correct.
    ''' </summary>
    Private _IsResponseRecorded As Boolean = False
    Public Property IsResponseRecorded() As Boolean
        Get
            Return _IsResponseRecorded
        End Get
        Set(ByVal value As Boolean)
            _IsResponseRecorded = value
            OnPropertyChanged("IsResponseRecorded")
        End Set
    End Property

    Private _IsResponseCorrect As Boolean = False
    Public Property IsResponseCorrect() As Boolean
        Get
            Return _IsResponseCorrect
        End Get
        Set(ByVal value As Boolean)
            _IsResponseCorrect = value
            OnPropertyChanged("IsResponseCorrect")
        End Set
    End Property

    ''' <summary>
    ''' There is no range check: negative or zero points are stored and announced as given.
    ''' </summary>
    Private _PointsForResponse As Integer
    Public Property PointsForResponse() As Integer
        Get
            Return _PointsForResponse
        End Get
        Set(ByVal value As Integer)
            _PointsForResponse = value
            OnPropertyChanged("PointsForResponse")
        End Set
    End Property

    Private _ParticipantResponseOrdinal As Integer
    Public Property ParticipantResponseOrdinal() As Integer
        Get
            Return _ParticipantResponseOrdinal
        End Get
        Set(ByVal value As Integer)
            _ParticipantResponseOrdinal = value
            OnPropertyChanged("ParticipantResponseOrdinal")
        End Set
    End Property

    Private _ParticipantResponseLabel As String = String.Empty
    Public Property ParticipantResponseLabel() As String
        Get
            Return _ParticipantResponseLabel
        End Get
        Set(ByVal value As String)
            _ParticipantResponseLabel = value
            OnPropertyChanged("ParticipantResponseLabel")
        End Set
    End Property

    Private _ParticipantResponseDescriptor As String = String.Empty
    Public Property ParticipantResponseDescriptor() As String
        Get
            Return _ParticipantResponseDescriptor
        End Get
        Set(ByVal value As String)
            _ParticipantResponseDescriptor = value
            OnPropertyChanged("ParticipantResponseDescriptor")
        End Set
    End Property

End Class
