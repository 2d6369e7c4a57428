Imports System.Threading
Imports BaseStation
Imports HardwarePollingManager
Imports NorroDex

''' <summary>
''' Keypad polling through HardwarePollingManager as the program creates it, against the base-station
''' stand-in on 127.0.0.1 (the Ethernet base port of NorroDex, 2101), and the protocol rules below it.
''' </summary>
Public Class KeypadPollingTests
    ' The Ethernet base address setting of the program, pointed at this machine.
    Private Const EthernetIp As String = "127.0.0.1"
    Private Const EthernetPort As Integer = 2101

    ''' <summary>
    ''' A shared constructor runs once before the class is first used, so these variables are set
    ''' before any test creates a manager or controller; on Unix runtimes the user folders resolve
    ''' from HOME and the XDG variables.
    ''' </summary>
    Shared Sub New()
        ' Logs and the lockbox of the program go under the user's folders: keep them in a temp folder.
        Dim home = NewTempFolder()
        Environment.SetEnvironmentVariable("HOME", home)
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(home, "data"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(home, "config"))
    End Sub

    Private Shared Function NewTempFolder() As String
        ' The "N" format gives 32 hex digits without hyphens, so each call makes a new, empty
        ' folder and no two managers or controllers share files.
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' Polls the condition every 50 ms for up to the given seconds, ten by default.
    ''' </summary>
    Private Shared Sub WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 10)
        ' The condition is read while the base's own threads still fill its lists, so a read that
        ' fails before the deadline counts as not yet.
        Dim deadline = DateTime.Now.AddSeconds(seconds)
        While DateTime.Now < deadline
            Try
                ' Exit While leaves early; the assertion below then reads the condition once more,
                ' outside the Try, so a false or throwing condition there fails the test instead
                ' of being swallowed.
                If condition() Then Exit While
            Catch ex As Exception
            End Try
            Thread.Sleep(50)
        End While
        Assert.True(condition(), "timed out")
    End Sub

    ''' <summary>
    ''' As the program does: licensing not enforced, the Ethernet settings, then the base at the address.
    ''' </summary>
    Private Shared Function ConnectManager(isDemoMode As Boolean) As HardwarePollingManager.HardwarePollingManager
        ' Each manager gets its own temp folder.
        Dim manager As New HardwarePollingManager.HardwarePollingManager(True, NewTempFolder(), isDemoMode)
        manager.InitializeEthernetHardware("1", EthernetIp)
        manager.ConnectEthernetDevices(New List(Of String) From {EthernetIp})
        ' Returns only once the base reports connected, so callers can open a poll straight away.
        WaitFor(Function() manager.IsBaseConnected())
        Return manager
    End Function

    <Fact>
    Public Sub EthernetBasePollsKeypadsAndClosesWithTheNewestAnswerPerKeypad()
        Using base As New BaseStationServer(EthernetIp, EthernetPort, &HA1B2C3)
            base.Start()
            Dim enabledSerials As List(Of String) = Nothing
            Dim properties As BasePropertiesModel = Nothing
            Dim manager As New HardwarePollingManager.HardwarePollingManager(True, NewTempFolder(), False)
            ' Handlers are attached before connecting so the properties and initialization events
            ' raised during connection are not missed.
            AddHandler manager.HardwareInitializationComplete, Sub(enabled, detected) enabledSerials = enabled
            AddHandler manager.OnBaseProperties, Sub(props) properties = props
            Dim received As Integer = 0
            ' The handler runs on the manager's threads, hence the interlocked count that WaitFor
            ' reads.
            AddHandler manager.KeypadResponseReceived, Sub(response) Interlocked.Increment(received)
            manager.InitializeEthernetHardware("1", EthernetIp)
            manager.ConnectEthernetDevices(New List(Of String) From {EthernetIp})

            ' Base properties as the base reports them.
            WaitFor(Function() properties IsNot Nothing)
            Assert.Equal("A1B2C3", properties.TargetBaseSerialNumber)
            Assert.Equal(EthernetIp, properties.PortAddress)
            Assert.Equal(DraneTo.EnumsSimple.BaseType.Ethernet, properties.BaseType)
            ' This wait allows 15 seconds, longer than the default ten.
            WaitFor(Function() enabledSerials IsNot Nothing, 15)
            Assert.Equal({"A1B2C3"}, enabledSerials)
            Assert.False(manager.DemoMode)

            manager.SetPollingGroups(EthernetIp, False, True, False, False, True)
            WaitFor(Function() base.PollingGroups = &H12)

            ' The poll has four answers; its header's PollID is kept to read the results after
            ' closing.
            Dim header = manager.OpenPolling(4)
            Assert.True(header.IsPolling)
            WaitFor(Function() base.PollingOpen)
            ' The first argument becomes the KeypadID and the third the answer ordinal, as the
            ' "5:2" entry below shows; keypad 5 answers twice with the same second argument.
            base.SendKeypadResponse(5, &H10203, 2)
            base.SendKeypadResponse(7, &H10204, 3)
            base.SendKeypadResponse(5, &H10203, 4)
            base.SendKeypadResponse(8, &H10205, 6)   ' above the 4 answers of the poll: dropped
            ' Three counted responses is the target because the fourth, with answer 6, is refused.
            WaitFor(Function() received >= 3)
            ' The pause lets any event for the refused answer arrive too, so its absence from the
            ' list is not just lateness.
            Thread.Sleep(300)
            Dim responses = manager.GetNewResponsesForOpenPoll(50)
            ' The new responses come as they arrived; the newest answer of keypad 5 wins in the results below.
            Assert.Equal({"5:2", "7:3", "5:4"}, responses.Select(Function(r) r.KeypadID & ":" & r.SelectedAnswerOrdinal))

            Dim closed = manager.ClosePolling()
            Assert.False(closed.IsPolling)
            ' Keypad 9 with answer 1 would make the first answer's count 1 if it were taken.
            base.SendKeypadResponse(9, &H10206, 1)   ' after the close: not taken
            ' The pause gives the late response time to be handled before the results are read, so
            ' its absence means it was refused.
            Thread.Sleep(800)
            Dim byAnswer = manager.GetResponsesByAnswerForPollID(header.PollID)
            ' Keypad 5's newest answer 4 replaces its 2 and keypad 7 gave 3, so answers 3 and 4
            ' hold one response each and answers 1 and 2 none.
            Assert.Equal({0, 0, 1, 1}, byAnswer.Take(4).Select(Function(a) a.Responses.Count))
            manager.DisconnectAll()
        End Using
    End Sub

    <Fact>
    Public Sub DemoModeKeepsOnlyTheFirstFiveResponsesOfAPoll()
        Using base As New BaseStationServer(EthernetIp, EthernetPort, &H123456)
            base.Start()
            Dim manager = ConnectManager(isDemoMode:=True)
            manager.OpenPolling(4)
            WaitFor(Function() base.PollingOpen)
            ' Seven distinct keypads each answer 1, two more than are kept.
            For keypad = 1 To 7
                base.SendKeypadResponse(keypad, &H20000 + keypad, 1)
            Next
            ' A fixed pause rather than WaitFor, because the test checks that no more than five
            ' arrive, which no condition can wait on.
            Thread.Sleep(1500)
            Assert.Equal(5, manager.GetNewResponsesForOpenPoll(50).Count)
            manager.ClosePolling()
            manager.DisconnectAll()
        End Using
    End Sub

    <Fact>
    Public Sub WithLicensingEnforcedABaseWithoutALicenceIsRefused()
        Using base As New BaseStationServer(EthernetIp, EthernetPort, &H654321)
            base.Start()
            Dim controller As New BaseController()
            ' A new, empty folder holds no licence for the base.
            controller.LicenseFolderPath = NewTempFolder()
            controller.SetAppID(6)
            controller.EnforceLicensing = True
            controller.Connect(EthernetIp)
            ' GetBases(True) lists the base even without a licence, with Licensed false, while
            ' GetBases(False) leaves it out.
            WaitFor(Function() controller.GetBases(True).Count = 1)
            Assert.False(controller.GetBases(True)(0).Licensed)
            Assert.Empty(controller.GetBases(False))
            controller.DisconnectAllBases()
        End Using
    End Sub

    <Fact>
    Public Sub PayloadIsFramedWithItsCrcAndABadCrcIsRefused()
        Dim outgoing As New Payload()
        outgoing.MessageTypeCode = Enums.MessageTypeCodes.SessionPollingControl
        outgoing.Byte(Enums.PayloadByte.SessionPollingControl_PollingMode) = 0
        outgoing.Byte(Enums.PayloadByte.SessionPollingControl_MaximumKeypadAddress) = 4
        outgoing.Byte(Enums.PayloadByte.SessionPollingControl_Timers) = 0
        outgoing.Byte(Enums.PayloadByte.SessionPollingControl_LinkTimeout) = 1
        ' Framed as STX &H2, type &H11, length 4, the payload bytes in order 0, 4, 0, 1, then two
        ' CRC bytes.
        Assert.Equal(New Byte() {&H2, &H11, 4, 0, 4, 0, 1, &H80, &H72}, outgoing.FormatForSending())

        ' A base properties frame: STX, type, length, payload, CRC (high byte first).
        Dim frame = BaseStationServer.Frame(BaseStationServer.BaseProperties, New Byte() {3, 1, 2, 5, &HA, &HB, &HC, 0, 0, 4, 0, 1, 0, &H5, 0})
        Dim incoming As New Payload()
        ' LoadNextByte takes one byte at a time; the final byte completes the frame, so only the
        ' last result must be true.
        Dim results = frame.Select(Function(b) incoming.LoadNextByte(b)).ToList()
        Assert.True(results.Last())
        Assert.Equal(Enums.MessageStatusCodes.MessageComplete, incoming.StatusCode)
        ' The BaseID 3 and polling groups 5 read back are the first and fourth payload bytes
        ' passed to Frame.
        Assert.Equal(CByte(3), incoming.Byte(Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseID))
        Assert.Equal(CByte(5), incoming.Byte(Enums.PayloadByte.BasePropertiesAndDefaultOperation_PollingGroups))

        ' Flipping the lowest bit of the last CRC byte breaks the checksum while the length and
        ' payload stay intact, so only the CRC check can refuse the frame.
        frame(frame.Length - 1) = CByte(frame(frame.Length - 1) Xor 1)
        Dim refused As New Payload()
        For Each b In frame
            refused.LoadNextByte(b)
        Next
        Assert.Equal(Enums.MessageStatusCodes.MessageInvalid, refused.StatusCode)
    End Sub

    <Fact>
    Public Sub PollingGroupsGoToAndFromTheirLongForm()
        ' OneToHundred is bit 0 (1) and TwoHundredOneToThreeHundred is bit 2 (4), so together they
        ' give 5.
        Assert.Equal(5L, Utility.ChangePollingGroupsToLong(New PollingGroup With {.OneToHundred = True, .TwoHundredOneToThreeHundred = True}))
        ' &H12 is 18 = 2 + 16, bits 1 and 4, so only the second and fifth groups are set.
        Dim groups = Utility.GetPollingGroups(&H12)
        Assert.Equal({False, True, False, False, True}, {groups.OneToHundred, groups.HundredOneToTwoHundred, groups.TwoHundredOneToThreeHundred, groups.ThreeHundredOneToFourHundred, groups.FourHundredOneToFiveHundred})
    End Sub
End Class
