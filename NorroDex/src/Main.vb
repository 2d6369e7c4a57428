' Runs a single base on COM6 in this order: connect, set groups, enable, then open polling. The
' short sleeps space the steps, and the empty loop keeps the process alive to receive votes.
Imports System.Threading
Imports log4net

Module Main

    Sub Main()
        Dim objDorravoSerialPort As New DorravoSerialPort("COM6")
        Thread.Sleep(500)
        Dim ConnectState = objDorravoSerialPort.Connect()
        If ConnectState = False Then
            Console.WriteLine("Connection error")
            Return
        End If
        ' These assignments update only local fields and send nothing to the base.
        objDorravoSerialPort.BaseID = 1
        objDorravoSerialPort.BaseAddress = 1
        Thread.Sleep(100)
        Dim objGroup1 As PollingGroup = New PollingGroup
        objGroup1.AddPollBoxGroup(PollBoxGroup.Group1Enabled)
        objDorravoSerialPort.SetGroups(objGroup1)
        Thread.Sleep(100)
        objDorravoSerialPort.Enable()
        Thread.Sleep(100)
        ' Allows answers up to 4 under session "1". This works only because Enable ran first.
        objDorravoSerialPort.SendOpenPollingMessageToBase(4, "1")
        While True

        End While
    End Sub

End Module
