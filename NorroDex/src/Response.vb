''' <summary>
''' Holds one keypad response as plain values behind read-write properties with no checks, so each
''' value stays at its default (Nothing for the strings, zero for the numbers) until a caller sets
''' it.
''' </summary>
Public Class Response
    ''' <summary>
    ''' Dim at class level makes these fields Private, so other code reaches them only through the
    ''' properties below.
    ''' </summary>
    Dim _responseValue As String
    Dim _keypadSerial As String
    Dim _timestamp As Long
    Dim _keypadID As Integer

    Public Property ResponseValue() As String
        Get
            Return _responseValue
        End Get

        Set(ByVal value As String)
            _responseValue = value
        End Set
    End Property

    Public Property KeypadID() As Integer
        Get
            Return _keypadID
        End Get
        Set(value As Integer)
            _keypadID = value
        End Set
    End Property

    Public Property KeypadSerial() As String
        Get
            Return _keypadSerial
        End Get
        Set(ByVal value As String)
            Try
                _keypadSerial = value
            Catch
                _keypadSerial = ""
            End Try
        End Set
    End Property

    Public Property Timestamp() As Long
        Get
            Return _timestamp
        End Get
        Set(ByVal value As Long)
            _timestamp = value
        End Set
    End Property

End Class
