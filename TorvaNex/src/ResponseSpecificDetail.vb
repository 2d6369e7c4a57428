''' <summary>
''' Pairs a keypad serial number with an unsigned response video time, so a single response can
''' carry its own timing. The time cannot be negative and defaults to zero.
''' </summary>
Public Class ResponseSpecificDetail

    Private _ResponseVideoTime As UInteger
    Public Property ResponseVideoTime As UInteger

        Get
            Return _ResponseVideoTime
        End Get

        Set(ByVal value As UInteger)
            _ResponseVideoTime = value
        End Set

    End Property

    Private _KeypadSerialNumber As String
    Public Property KeypadSerialNumber As String

        Get
            Return _KeypadSerialNumber
        End Get

        Set(ByVal value As String)
            _KeypadSerialNumber = value
        End Set

    End Property

End Class
