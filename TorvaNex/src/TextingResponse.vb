''' <summary>
''' Stores one text message sent from a keypad: the sender's serial number, its date and time, and
''' its text. Instances are collected in a TextingSlide's list, and
''' GetListOfTextingSlideKeypadSerialNumbers reads only the serial number from each.
''' </summary>
Public Class TextingResponse

    Private _KeypadSerialNumber As String
    Public Property KeypadSerialNumber As String

        Get
            Return _KeypadSerialNumber
        End Get

        Set(ByVal value As String)
            _KeypadSerialNumber = value
        End Set

    End Property

    Private _TextDateTime As DateTime
    Public Property TextDateTime As DateTime

        Get
            Return _TextDateTime
        End Get

        Set(ByVal value As DateTime)
            _TextDateTime = value
        End Set

    End Property

    Private _Text As String
    Public Property Text As String

        Get
            Return _Text
        End Get

        Set(ByVal value As String)
            _Text = value
        End Set

    End Property

End Class
