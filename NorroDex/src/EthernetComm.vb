' Wraps one TCP connection to a host and port, and polls it for incoming bytes on a timer. Connect
' must run first: it opens the stream that Write uses and starts the timer. On each tick, the
' Elapsed handler passes the socket's stream and pending byte count to the port manager for
' parsing. Disconnect detaches and disposes that timer before closing the client.
Imports System.Net.Sockets
Imports System.Timers
Imports System.Threading

Friend Class EthernetComm
    #Region " Variable Declarations "

    Private WithEvents MyTcpClient As New TcpClient
    Private NetworkStream As NetworkStream
    Private tmrCheckData As System.Timers.Timer
    Private objPortManager As EthernetPortManager
    Private interval As Integer, portNumber As Integer
    Private IPAddress As String

    #End Region

    #Region " New Comm "

    ''' <summary>
    ''' interval arrives as text and goes through CInt, so a non-numeric value throws here. It
    ''' becomes the timer period in milliseconds, e.g. "500" polls every half second.
    ''' </summary>
    Public Sub New(ByRef objPortManager As EthernetPortManager, ByVal IPAddress As String, ByVal portNumber As Integer, ByVal interval As String)
        Me.objPortManager = objPortManager
        Me.IPAddress = IPAddress
        Me.portNumber = portNumber
        Me.interval = CInt(interval)
    End Sub


    #End Region

    #Region " Methods "

    Public Sub Connect()
        Try
            MyTcpClient.Connect(IPAddress, portNumber)

            If MyTcpClient.Connected Then
                NetworkStream = MyTcpClient.GetStream()

                ' Polling only starts after a successful connect, so DataArrival never runs
                ' without a stream.
                tmrCheckData = New System.Timers.Timer(interval)
                AddHandler tmrCheckData.Elapsed, AddressOf DataArrival
                tmrCheckData.Enabled = True
                tmrCheckData.Start()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub Disconnect()
        ' The timer exists only if Connect succeeded, hence the check.
        If tmrCheckData IsNot Nothing Then
            RemoveHandler tmrCheckData.Elapsed, AddressOf DataArrival
            tmrCheckData.Stop()
            tmrCheckData.Dispose()
        End If
        MyTcpClient.Close()
    End Sub

    Public Sub SendClosePollingMessageToBase()
        Dim myStream As NetworkStream = MyTcpClient.GetStream()
        ' Reads and discards pending bytes, pausing 200 ms each pass so late arrivals are drained
        ' too; returns once a check finds nothing waiting.
        While myStream.DataAvailable OrElse MyTcpClient.Available > 0
            ' VB sizes arrays by upper bound, so 10 available bytes give an 11-byte array, of
            ' which 10 are read.
            Dim clearBuffer(MyTcpClient.Available) As Byte
            myStream.Read(clearBuffer, 0, MyTcpClient.Available)
            Thread.Sleep(200)
        End While
    End Sub

    Public Sub Write(ByVal buffer() As Byte)
        NetworkStream.Write(buffer, 0, buffer.Length)
    End Sub

    Private Sub DataArrival(sender As Object, e As ElapsedEventArgs)
        Try
            ' Ticks are suspended while parsing so handlers don't overlap; Finally turns them back
            ' on even after an error.
            Me.tmrCheckData.Enabled = False

            If NetworkStream.CanWrite AndAlso NetworkStream.CanRead Then
                Dim data As Byte() = New [Byte](MyTcpClient.ReceiveBufferSize) {}
                Dim dataAvailable As Integer = MyTcpClient.Available

                If dataAvailable > 0 Then
                    tmrCheckData.Stop()

                    objPortManager.ParseMessage(MyTcpClient.GetStream(), dataAvailable)

                    tmrCheckData.Start()
                End If
            End If
        Catch ex As Exception
            ' Runs on a timer thread, so errors are logged under EthernetComm.DataArrival instead
            ' of rethrown.
            Logging.Log(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, LogType.Errors)
        Finally
            Me.tmrCheckData.Enabled = True
        End Try

    End Sub

    #End Region
End Class
