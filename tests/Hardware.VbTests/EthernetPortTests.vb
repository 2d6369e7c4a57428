Imports BaseStation
Imports NorroDex

Partial Public Class KeypadPollingTests

    <Fact>
    Public Sub EthernetBaseIsReachedOnThePortSetBeforeConnecting()
        ' The port is one above the 2101 the other tests use, so this base listens apart from
        ' theirs, and it is set before Connect, which then uses it.
        Using base As New BaseStationServer(EthernetIp, EthernetPort + 1, &H2468AC)
            base.Start()
            Dim port As New DorravoEthernetPort(EthernetIp)
            port.PortNumber = EthernetPort + 1
            port.Connect()
            WaitFor(Function() port.SerialNumber = "2468AC")
            port.DisConnect()
        End Using
    End Sub
End Class
