Imports System.IO.Ports
Imports System.Reflection

''' <summary>
''' The serial link of one ProVote base. It opens the port with the given settings, hands every
''' received chunk to its SerialPortManager and writes the framed messages of the manager.
''' </summary>
Friend Class SerialPortComm
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to whichever SerialPort Connect creates;
    ''' the field stays Nothing until then.
    ''' </summary>
    Private WithEvents objSerialPort As SerialPort
    Private objPortManager As SerialPortManager
    Private objDTOBaseProps As DTOSerialBaseProperties

    Public Event OnBaseDisconnect(ByVal COMPort As String)

    Public Sub New(ByVal objDTOBaseProps As DTOSerialBaseProperties, ByVal objPortManager As SerialPortManager)
        Me.objDTOBaseProps = objDTOBaseProps
        Me.objPortManager = objPortManager
    End Sub

    Public Sub Connect()
        ' A new SerialPort is built on each call, taking every setting from the DTO; Open throws
        ' if the port does not exist or is already in use, and that exception reaches the caller.
        objSerialPort = New SerialPort(objDTOBaseProps.PortName, objDTOBaseProps.BaudRate, CType(objDTOBaseProps.Parity, Parity), objDTOBaseProps.DataBits, CType(objDTOBaseProps.StopBits, StopBits))
        objSerialPort.Handshake = CType(objDTOBaseProps.Handshake, Handshake)
        objSerialPort.ReadBufferSize = objDTOBaseProps.ReadBufferSize
        objSerialPort.ReadTimeout = objDTOBaseProps.ReadTimeout
        objSerialPort.WriteTimeout = objDTOBaseProps.WriteTimeout
        objSerialPort.Open()
    End Sub

    ''' <summary>
    ''' Does nothing before Connect or when the port is already closed.
    ''' </summary>
    Public Sub Disconnect()
        If objSerialPort IsNot Nothing AndAlso objSerialPort.IsOpen Then
            objSerialPort.Close()
        End If
    End Sub

    Public Sub DiscardInBuffer()
        If objSerialPort IsNot Nothing AndAlso objSerialPort.IsOpen Then
            objSerialPort.DiscardInBuffer()
        End If
    End Sub

    ''' <summary>
    ''' Connect must have opened the port first, since the field is used here without a check.
    ''' </summary>
    Public Sub Write(ByVal buffer() As Byte)
        objSerialPort.Write(buffer, 0, buffer.Length)
    End Sub

    ''' <summary>
    ''' SerialPort raises this on a secondary thread, not the caller's, and it takes whatever is
    ''' buffered at that moment, so one chunk can hold part of a message or several messages.
    ''' </summary>
    Private Sub objSerialPort_DataReceived(sender As Object, e As SerialDataReceivedEventArgs) Handles objSerialPort.DataReceived
        Try
            Dim count As Integer = objSerialPort.BytesToRead
            If count > 0 Then
                Dim received(count - 1) As Byte
                count = objSerialPort.Read(received, 0, count)
                ' Read may return fewer bytes than BytesToRead reported, so the array is trimmed
                ' and the manager gets only real bytes: 10 reported and 7 read gives a 7-byte
                ' array.
                If count < received.Length Then ReDim Preserve received(count - 1)
                objPortManager.AddToList(received)
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
            ' A port that can no longer be read (such as an unplugged USB-serial base) is reported as disconnected.
            If Not objSerialPort.IsOpen Then RaiseEvent OnBaseDisconnect(objDTOBaseProps.PortName)
        End Try
    End Sub

    Private Sub objSerialPort_ErrorReceived(sender As Object, e As SerialErrorReceivedEventArgs) Handles objSerialPort.ErrorReceived
        Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Serial error: " & e.EventType.ToString, String.Empty, Enums.LogType.Errors)
    End Sub
End Class
