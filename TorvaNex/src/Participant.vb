''' <summary>
''' Class keeps track of attendance information of the participant that will be delegates of members
''' </summary>
Public Class Participant
    Private _ParticipantOrdinal As Integer
    Private _KeypadSerialNumber As String
    ''' <summary>
    ''' Starts as Nothing, and each entry pairs a string key with a string value; duplicate keys are
    ''' allowed because this is a list, not a dictionary.
    ''' </summary>
    Private _TargetKeyValuePair As List(Of KeyValuePair(Of String, String))
    ''' <summary>
    ''' Defaults to 1, so a participant keeps a weight of one unless set; the setter accepts zero or
    ''' negative values without checks.
    ''' </summary>
    Private _Weight As Decimal = 1
    Public Property ParticipantOrdinal As Integer
        Get
            Return _ParticipantOrdinal
        End Get
        Set(ByVal value As Integer)
            _ParticipantOrdinal = value
        End Set
    End Property
    Public Property KeypadSerialNumber As String
        Get
            Return _KeypadSerialNumber
        End Get
        Set(ByVal value As String)
            _KeypadSerialNumber = value
        End Set
    End Property

    Public Property Weight As Decimal
        Get
            Return _Weight
        End Get
        Set(ByVal value As Decimal)
            _Weight = value
        End Set
    End Property

    Public Property TargetKeyValuePair As List(Of KeyValuePair(Of String, String))
        Get
            Return _TargetKeyValuePair
        End Get
        Set(ByVal value As List(Of KeyValuePair(Of String, String)))
            _TargetKeyValuePair = value
        End Set
    End Property
End Class
