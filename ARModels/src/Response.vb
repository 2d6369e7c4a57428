' Captures one participant's vote: who answered, which answer ordinal they chose, the keypad it
' came from and when it was recorded. Its setters only store values and raise no PropertyChanged,
' so listeners are notified only through explicit calls to OnPropertyChanged.
Imports System.ComponentModel

<Serializable()>
Public Class Response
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

    Private _ParticipantKey As String
    Public Property ParticipantKey() As String
        Get
            Return _ParticipantKey
        End Get
        Set(ByVal value As String)
            _ParticipantKey = value
        End Set
    End Property
    Private _SelectedAnswerOrdinal As Integer
    Public Property SelectedAnswerOrdinal() As Integer
        Get
            Return _SelectedAnswerOrdinal
        End Get
        Set(ByVal value As Integer)
            _SelectedAnswerOrdinal = value
        End Set
    End Property
    Private _KeypadID As Integer
    Public Property KeypadID() As Integer
        Get
            Return _KeypadID
        End Get
        Set(ByVal value As Integer)
            _KeypadID = value
        End Set
    End Property
    ''' <summary>
    ''' Holds DateTime.MinValue if it is never set.
    ''' </summary>
    Private _RecordedDateTime As DateTime
    Public Property RecordedDateTime() As DateTime
        Get
            Return _RecordedDateTime
        End Get
        Set(ByVal value As DateTime)
            _RecordedDateTime = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Dim Result As String
        Try
            ' VB's & operator turns a Nothing key into an empty string; key "abc" with choice 2
            ' gives "ParticipantKey=abc Selected=2", and a default instance gives "ParticipantKey=
            ' Selected=0".
            Result = "ParticipantKey=" & ParticipantKey & " Selected=" & SelectedAnswerOrdinal
        Catch ex As Exception
            ' Rethrows any failure with the method name as the message and the original exception
            ' as InnerException.
            Throw New Exception("Response.ToString()", ex)
        End Try
        Return Result
    End Function

    <NonSerialized()>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
