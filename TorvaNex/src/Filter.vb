''' <summary>
''' Record of an integer ordinal, a text and a list of keypad serial-number strings, each with a
''' direct get and set.
''' </summary>
Public Class Filter
    Private _Ordinal As Integer
    Private _text As String
    ''' <summary>
    ''' Nothing until assigned, and the getter hands back that same list object, so a caller must
    ''' set a list before adding entries.
    ''' </summary>
    Private _KeypadSerialNumber As List(Of String)

    Public Property Ordinal() As Integer
        Get
            Return _Ordinal
        End Get
        Set(value As Integer)
            _Ordinal = value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return _text
        End Get
        Set(value As String)
            _text = value
        End Set
    End Property

    Public Property KeypadSerialNumber() As List(Of String)
        Get
            Return _KeypadSerialNumber
        End Get
        Set(value As List(Of String))
            _KeypadSerialNumber = value
        End Set
    End Property

End Class
