''' <summary>
''' Serial settings of a ProVote base, handed from DorravoSerialPort to SerialPortManager and SerialPortComm.
''' The defaults are DorravoSerialPort's: 115200 baud, 8 data bits, no parity, one stop bit, RTS handshake.
''' </summary>
Friend Class DTOSerialBaseProperties
    Public Property PortName As String
    Public Property BaudRate As Integer = 115200
    Public Property DataBits As Integer = 8
    Public Property Parity As Enums.Parity = Enums.Parity.None
    Public Property StopBits As Enums.StopBits = Enums.StopBits.One
    Public Property Handshake As Enums.HandShake = Enums.HandShake.RequestToSend
    Public Property ReadBufferSize As Integer = 1024
    Public Property ReadTimeout As Integer = -1
    Public Property WriteTimeout As Integer = 500
End Class

''' <summary>
''' Network settings of an Ethernet base, handed from DorravoEthernetPort to EthernetPortManager.
''' </summary>
Friend Class DTOEthernetBaseProperties
    Public Property IPAddress As String
    Public Property PortNumber As Integer = 2101
    Public Property Interval As Integer = 500
End Class
