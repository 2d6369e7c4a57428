''' <summary>
''' Describes one participant as a keypad serial number plus a list of name/value descriptors; the
''' constructor starts the list empty, so descriptors can be appended at once.
''' </summary>
Public Class ParticipantData

    Private _keyPadSerialNumber As String
    Private _Descriptors As List(Of Descriptor)

    Public Property keypadSerialNumber() As String
        Get
            Return _keyPadSerialNumber
        End Get

        Set(ByVal value As String)
            _keyPadSerialNumber = value
        End Set
    End Property

    Public Property Descriptors() As List(Of Descriptor)
        Get
            Return _Descriptors
        End Get
        Set(ByVal value As List(Of Descriptor))
            _Descriptors = value
        End Set
    End Property

    Public Sub New()
        Descriptors = New List(Of Descriptor)
    End Sub
End Class

''' <summary>
''' One name/value pair describing a participant.
''' </summary>
Public Class Descriptor
    ''' <summary>
    ''' Declared without As, so these fields are Object; the String properties convert on read, and
    ''' a field never set reads as Nothing.
    ''' </summary>
    Private _Name
    Private _Value

    Public Property DescriptorName() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property DescriptorValue() As String
        Get
            Return _Value
        End Get
        Set(ByVal value As String)
            _Value = value
        End Set
    End Property

End Class
