' Wraps one NorroDex.BaseController in a COM-visible class, forwards each call to it and re-raises
' its hardware events under this class's own event names. Calls go inward through the public
' methods, which convert the Simple-suffixed types (question types, polling groups, enums) into
' the controller's types before forwarding. Results come back converted into ResponseSimple,
' BaseSimple and PollingGroupsSimple values. Events travel the other way: the constructor
' subscribes private relays that raise matching events, and a base-properties report also triggers
' a match-mode request for MyVote bases. The wrapped controller is the only instance state; it is
' created in the constructor and used by the forwarding members after that.
Imports System.ComponentModel
Imports System.Runtime.InteropServices


''' <summary>
''' ComClass makes Visual Basic expose the public members as a COM class interface and the events as
''' a COM source interface, under the three GUIDs below. ComVisible keeps the type visible to COM
''' even if the assembly default hides it.
''' </summary>
<ComClass(BaseControllerSimple.ClassId, BaseControllerSimple.InterfaceId, BaseControllerSimple.EventsId), _
ComVisible(True)>
Public Class BaseControllerSimple
    Inherits ReferenceCountedObject

    ''' <summary>
    ''' Fixed COM identity of the class. Registered clients locate the class by this value, so
    ''' changing it breaks existing registrations.
    ''' </summary>
    Public Const ClassId As String = "9b5a0579-4f03-4a48-8d29-79dbbdbd32a9"
    ''' <summary>
    ''' Identity of the generated COM interface that carries the public members.
    ''' </summary>
    Public Const InterfaceId As String = "4b2a39c3-f138-4266-81b2-701c97094040"
    ''' <summary>
    ''' Identity of the generated COM event interface that clients sink to receive the events
    ''' declared below.
    ''' </summary>
    Public Const EventsId As String = "496a6535-4d44-4ee2-be02-ed69938e799b"

    ''' <summary>
    ''' Declared with an explicit delegate, unlike the inline-signature events further down. Its
    ''' matchMode parameter uses the EnumsSimple type, not the NorroDex one.
    ''' </summary>
    Public Delegate Sub BaseAddConfigEventHandler(baseID As Long, matchMode As EnumsSimple.BaseMatchMode, baseName As String)
    Public Event BaseAddConfig As BaseAddConfigEventHandler

    Public Delegate Sub EthernetbaseInfoEventEventHandler(type As String, BaseId As Integer, address As String)
    Public Event EthernetbaseInfoEvent As EthernetbaseInfoEventEventHandler

    ''' <summary>
    ''' Set once in the constructor and not reassigned anywhere in this class. Each forwarding
    ''' member and each event relay below depends on it.
    ''' </summary>
    Private _BaseControllerObj As NorroDex.BaseController

    <ComRegisterFunction(), EditorBrowsable(EditorBrowsableState.Never)>
    Public Shared Sub Register(ByVal t As Type)
        Try
            COMHelper.RegasmRegisterLocalServer(t)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            ' Rethrowing after logging lets the registration tool see the failure rather than
            ' report success.
            Throw ex
        End Try
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never), ComUnregisterFunction()>
    Public Shared Sub Unregister(ByVal t As Type)
        Try
            COMHelper.RegasmUnregisterLocalServer(t)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Wraps a single NorroDex.BaseController and subscribes to every hardware event this class
    ''' re-raises. With no arguments the controller is not in demo mode and the responses limit is
    ''' 20.
    ''' </summary>
    Public Sub New(Optional isDemoMode As Boolean = False, Optional responsesLimit As Integer = 20)
        ' Demo mode and the responses limit go straight to the wrapped controller; this class
        ' keeps neither value.
        _BaseControllerObj = New NorroDex.BaseController(isDemoMode, responsesLimit)
        ' Each AddHandler pairs one controller event with a private relay below. A controller
        ' event left unsubscribed here is never re-raised to clients of this class.
        AddHandler _BaseControllerObj.OnBaseProperties, AddressOf Port_OnBaseProperties
        AddHandler _BaseControllerObj.OnKeypadResponse, AddressOf Port_OnKeypadResponse
        AddHandler _BaseControllerObj.EthernetbaseInfoEvent, AddressOf EthernetbaseInfo
        AddHandler _BaseControllerObj.OnBaseDisconnect, AddressOf Port_OnBaseDisconnect
        AddHandler _BaseControllerObj.BaseConfig, AddressOf BaseManage_BaseConfig
        AddHandler _BaseControllerObj.BasicFeature, AddressOf BasicFeatureHandler
        AddHandler _BaseControllerObj.MatchStatus, AddressOf BaseManage_MatchStatus
        AddHandler _BaseControllerObj.KeyModelInfo, AddressOf KeyManage_KeyModelInfo
        AddHandler _BaseControllerObj.BaseAddConfig, AddressOf BaseAddConfigHandler
        AddHandler _BaseControllerObj.HardwareInitializationComplete, AddressOf HardwareInitializationCompleteHandler
        AddHandler _BaseControllerObj.OnAutoChannelChanged, AddressOf BaseManage_AutoChannelChange
        AddHandler _BaseControllerObj.OnInterferenceDetected, AddressOf BaseManage_ChannelInterference
        AddHandler _BaseControllerObj.OnKeyStatusEvent, AddressOf Hardware_KeyStatusHandler
    End Sub


    ''' <summary>
    ''' Relays the controller's Ethernet base report unchanged to EthernetbaseInfoEvent subscribers.
    ''' </summary>
    Private Sub EthernetbaseInfo(type As String, id As Integer, address As String)
        RaiseEvent EthernetbaseInfoEvent(type, id, address)
    End Sub

#Region "Event Handlers"
    Private Sub Port_OnBaseProperties(portAddress As String, baseID As Long, baseAddress As Long, baseFirmwareMajor As Long,
                                      baseFirmwareMinor As Long, baseSerialNumber As String, PollingMode As Long, ByRef PollingGroups As NorroDex.PollingGroup)
        ' The controller's polling groups are copied flag by flag into a new PollingGroupsSimple,
        ' so subscribers receive this class's own type. GetPollingGroups copies the same five
        ' ranges, so a range added in one place must also be added in the other.
        Dim pGroup As New PollingGroupsSimple()
        pGroup.FourHundredOneToFiveHundred = PollingGroups.FourHundredOneToFiveHundred
        pGroup.HundredOneToTwoHundred = PollingGroups.HundredOneToTwoHundred
        pGroup.OneToHundred = PollingGroups.OneToHundred
        pGroup.ThreeHundredOneToFourHundred = PollingGroups.ThreeHundredOneToFourHundred
        pGroup.TwoHundredOneToThreeHundred = PollingGroups.TwoHundredOneToThreeHundred
        ' pGroup is passed ByRef, but it is a fresh object. Anything a subscriber changes or
        ' replaces in it is not written back to the controller's PollingGroups.
        RaiseEvent OnBaseProperties(portAddress, baseID, baseAddress, baseFirmwareMajor, baseFirmwareMinor, baseSerialNumber, PollingMode, pGroup)
        ' Subscribers are raised first. After that, and only for a MyVote base, the match mode is
        ' requested from the controller for the same baseID. Other base types get no request.
        If (GetBaseType(portAddress) = EnumsSimple.BaseType.MyVote) Then
            GetBaseMatchMode(baseID)
        End If

    End Sub
    Private Sub Port_OnKeypadResponse(sessionID As String, portAddress As String, baseID As Long, baseAddress As Long,
                                      keypadAddress As Long, keypadSerialNumber As Long, timeStamp As Long, batteryLevel As Long,
                                      firmwareVersionMajor As Long, firmwareVersionMinor As Long, selectedOption As String)
        ' Relays keypad responses with all eleven arguments in the same order.
        RaiseEvent OnKeypadResponse(sessionID, portAddress, baseID, baseAddress, keypadAddress, keypadSerialNumber, timeStamp, batteryLevel, firmwareVersionMajor, firmwareVersionMinor, selectedOption)

    End Sub
    Private Sub HardwareInitializationCompleteHandler(numberOfEnabledBases As Integer, numberOfDetectedBases As Integer)
        RaiseEvent HardwareInitializationComplete(numberOfEnabledBases, numberOfDetectedBases)
    End Sub
    Private Sub Port_OnBaseDisconnect(baseID As Long, baseSerial As String)
        RaiseEvent OnBaseDisconnect(baseID, baseSerial)
    End Sub


    Private Sub BaseManage_BaseConfig(BaseID As Long, BaseChannel As Long, KeyIDMin As Long, KeyIDMax As Long, RFPower As Long)
        RaiseEvent BaseConfig(BaseID, BaseChannel, KeyIDMin, KeyIDMax, RFPower)
    End Sub
    ''' <summary>
    ''' This relay is Public, unlike the others, so it belongs to the class's public and COM
    ''' surface, and a caller can raise BasicFeature directly through it.
    ''' </summary>
    Public Sub BasicFeatureHandler(baseID As Long, keyReportMode As Long, keyOffTime As Long, backLightMode As Long, buzzerMode As Long, commitMode As Long)
        RaiseEvent BasicFeature(baseID, keyReportMode, keyOffTime, backLightMode, buzzerMode, commitMode)
    End Sub
    Private Sub BaseManage_MatchStatus(KeyID As Long, HModel As Long, HVer As Long, SVer As Long, HSerial As String)
        RaiseEvent MatchStatus(KeyID, HModel, HVer, SVer, HSerial)
    End Sub

    ''' <summary>
    ''' The controller's NorroDex.Enums.BaseMatchMode is passed to an event typed with
    ''' EnumsSimple.BaseMatchMode, which converts by numeric value. The two enums must share numbers
    ''' for the mode to arrive unchanged.
    ''' </summary>
    Private Sub BaseAddConfigHandler(baseID As Long, matchMode As NorroDex.Enums.BaseMatchMode, baseName As String)
        ' An exception thrown by any BaseAddConfig subscriber is caught here and discarded, so it
        ' does not reach the wrapped controller's raising code. Subscribers get no error report
        ' through this path.
        Try
            RaiseEvent BaseAddConfig(baseID, matchMode, baseName)
        Catch ex As Exception

        End Try

    End Sub


    'Key Events
    Private Sub KeyManage_KeyModelInfo(KeyID As Long, HModel As Long, HVer As Long, SVer As Long, HSerial As String)
        ' Same argument list as MatchStatus, but raised as KeyModelInfo.
        RaiseEvent KeyModelInfo(KeyID, HModel, HVer, SVer, HSerial)
    End Sub
#End Region


#Region "Properties"
    ''' <summary>
    ''' Events declared with inline signatures; Visual Basic generates a nested delegate type for
    ''' each. Only OnBaseProperties passes an argument ByRef.
    ''' </summary>
    Public Event OnBaseProperties(portName As String, baseID As Long, baseAddress As Long, baseFirmwareMajor As Long,
                                      baseFirmwareMinor As Long, baseSerialNumber As String, pollingMode As Long, ByRef pollingGroups As PollingGroupsSimple)
    Public Event OnKeypadResponse(sessionID As String, portAddress As String, baseID As Long, baseAddress As Long,
                                      keypadAddress As Long, keypadSerialNumber As Long, timeStamp As Long, batteryLevel As Long,
                                      firmwareVersionMajor As Long, firmwareVersionMinor As Long, selectedOption As String)
    Public Event HardwareInitializationComplete(numberOfEnabledBases As Integer, numberOfDetectedBases As Integer)
    Public Event OnBaseDisconnect(baseID As Long, baseSerial As String)
    Public Event BaseConfig(BaseID As Long, ByVal BaseChannel As Long, ByVal KeyIDMin As Long, ByVal KeyIDMax As Long, ByVal RFPower As Long)
    Public Event BasicFeature(baseID As Long, keyReportMode As Long, keyOffTime As Long, backLightMode As Long, buzzerMode As Long, commitMode As Long)
    Public Event MatchStatus(KeyID As Long, HModel As Long, HVer As Long, SVer As Long, HSerial As String)
    Public Event KeyConfig(KeyID As Long, OffTime As Long)
    Public Event KeyModelInfo(KeyID As Long, HModel As Long, HVer As Long, SVer As Long, HSerial As String)

    ''' <summary>
    ''' Raised from BaseManage_AutoChannelChange, BaseManage_ChannelInterference and
    ''' Hardware_KeyStatusHandler at the end of the class.
    ''' </summary>
    Public Event OnAutoChannelChanged(BaseID As Long, ChannelNo As Long)
    Public Event OnInterferenceDetected(BaseID As Long, ChannelNo As Long)
    Public Event OnKeyStatusEvent(BaseTag As String, KeyID As Long, InputStatus As Long, ChargeStatus As Long, BatteryVoltage As Double, RfIntensity As Long)
#End Region

#Region "_BaseControllerSimple Implementations"
    ''' <summary>
    ''' Pure pass-throughs. These properties hold no value of their own, so reads and writes always
    ''' reflect the wrapped controller's current setting.
    ''' </summary>
    Public Property LicenseFolderPath As String
        Get
            Return _BaseControllerObj.LicenseFolderPath
        End Get
        Set(value As String)
            _BaseControllerObj.LicenseFolderPath = value
        End Set
    End Property

    Public Property EnforceLicensing As Boolean
        Get
            Return _BaseControllerObj.EnforceLicensing
        End Get
        Set(value As Boolean)
            _BaseControllerObj.EnforceLicensing = value
        End Set
    End Property

    Public ReadOnly Property HigherAppID As Integer
        Get
            Return _BaseControllerObj.HigherAppID
        End Get
    End Property
    ''' <summary>
    ''' Each read converts the controller's ResponseList again through
    ''' ResponseSimple.ConvertToResponseSimple, so repeated reads repeat that work. Keep the result
    ''' when it is used several times.
    ''' </summary>
    Public ReadOnly Property ResponseList As System.Collections.Generic.List(Of ResponseSimple)
        Get
            Return ResponseSimple.ConvertToResponseSimple(_BaseControllerObj.ResponseList)
        End Get
    End Property
    Public ReadOnly Property IsAccessible As Boolean
        Get
            Return _BaseControllerObj.IsAccessible
        End Get
    End Property

    ''' <summary>
    ''' Members with no access modifier are Public in a class, so these forwarding methods are part
    ''' of the COM interface too.
    ''' </summary>
    Sub ConnectAllBases()
        _BaseControllerObj.ConnectAllBases()
    End Sub

    Sub Connect(portAddress As String)
        _BaseControllerObj.Connect(portAddress)
    End Sub

    Sub ConnectAllProVoteBases()
        _BaseControllerObj.ConnectAllProVoteBases()
    End Sub

    Function ConnectEnjoy(deviceType As EnumsSimple.EnjoyDeviceType, portAddress As String, minID As Integer, maxID As Integer) As Boolean
        ' CType between the two enum types converts by numeric value. EnumsSimple.EnjoyDeviceType
        ' members must therefore keep the same numbers as NorroDex.Enums.EnjoyDeviceType.
        Return _BaseControllerObj.ConnectEnjoy(CType(deviceType, NorroDex.Enums.EnjoyDeviceType), portAddress, minID, maxID)
    End Function

    Sub ConnectAllMyVoteBases()
        _BaseControllerObj.ConnectAllMyVoteBases()
    End Sub

    Sub ConnectAllEnjoyBases()
        _BaseControllerObj.ConnectAllEnjoyBases()
    End Sub

    Sub DisconnectBase(portAddress As String)
        _BaseControllerObj.DisconnectBase(portAddress)
    End Sub

    Sub DisconnectAllEnjoyBases()
        _BaseControllerObj.DisconnectAllEnjoyBases()
    End Sub

    Sub DisconnectAllMyVoteBases()
        _BaseControllerObj.DisconnectAllMyVoteBases()
    End Sub

    Sub DisconnectAllProVoteBases()
        _BaseControllerObj.DisconnectAllProVoteBases()
    End Sub

    Function EnableBase(portAddress As String) As Boolean
        Return _BaseControllerObj.EnableBase(portAddress)
    End Function

    Sub EnableAllBases()
        _BaseControllerObj.EnableAllBases()
    End Sub

    Sub EnableAllProVoteBases()
        _BaseControllerObj.EnableAllProVoteBases()
    End Sub

    Sub EnableAllMyVoteBases()
        _BaseControllerObj.EnableAllMyVoteBases()
    End Sub

    Sub EnableAllEnjoyBases()
        _BaseControllerObj.EnableAllEnjoyBases()
    End Sub

    Sub EnableAllEthernetBases()
        _BaseControllerObj.EnableAllEthernetBases()
    End Sub

    Sub DisableBase(portAddress As String)
        _BaseControllerObj.DisableBase(portAddress)
    End Sub

    Sub DisableAllBases()
        _BaseControllerObj.DisableAllBases()
    End Sub

    Sub DisableAllProVoteBases()
        _BaseControllerObj.DisableAllProVoteBases()
    End Sub

    Sub DisableAllMyVoteBases()
        _BaseControllerObj.DisableAllMyVoteBases()
    End Sub

    Sub DisableAllEnjoyBases()
        _BaseControllerObj.DisableAllEnjoyBases()
    End Sub

    Sub DisableAllEthernetBases()
        _BaseControllerObj.DisableAllEthernetBases()
    End Sub

    ''' <summary>
    ''' The Sub overloads take a caller-chosen pollID. The Function overloads further down take none
    ''' and return the string the controller gives back. COM has no overloading, so COM clients see
    ''' these methods under suffixed names numbered in declaration order, and inserting an overload
    ''' shifts the names those clients use.
    ''' </summary>
    Sub OpenPolling(pollID As String)
        _BaseControllerObj.OpenPolling(pollID)
    End Sub

    Sub OpenPolling(maxResponseValue As Integer, pollID As String)
        _BaseControllerObj.OpenPolling(maxResponseValue, pollID)
    End Sub

    Sub OpenPolling(Choice As QuestionTypes.ChoiceSimple, pollID As String)
        ' Each question-type overload converts its argument with MarshallDataType before
        ' forwarding. Which overload runs depends only on the argument's declared type.
        _BaseControllerObj.OpenPolling(Choice.MarshallDataType, pollID)
    End Sub

    Sub OpenPolling(Grade As QuestionTypes.GradeSimple, pollID As String)
        _BaseControllerObj.OpenPolling(Grade.MarshallDataType, pollID)
    End Sub

    Sub OpenPolling(RushAnswer As QuestionTypes.RushAnswerSimple, pollID As String)
        _BaseControllerObj.OpenPolling(RushAnswer.MarshallDataType, pollID)
    End Sub

    Sub OpenPolling(Sequence As QuestionTypes.SequenceSimple, pollID As String)
        _BaseControllerObj.OpenPolling(Sequence.MarshallDataType, pollID)
    End Sub

    Sub OpenPolling(SignIn As QuestionTypes.SignInSimple, pollID As String)
        _BaseControllerObj.OpenPolling(SignIn.MarshallDataType, pollID)
    End Sub

    Sub OpenPolling(Number As QuestionTypes.NumberSimple, pollID As String)
        _BaseControllerObj.OpenPolling(Number.MarshallDataType, pollID)
    End Sub

    Sub OpenPolling(Message As QuestionTypes.MessageSimple, pollID As String)
        _BaseControllerObj.OpenPolling(Message.MarshallDataType, pollID)
    End Sub

    Sub OpenPolling(TrueFalse As QuestionTypes.TrueFalseSimple, pollID As String)
        _BaseControllerObj.OpenPolling(TrueFalse.MarshallDataType, pollID)
    End Sub

    ''' <summary>
    ''' Returns the controller's string unchanged.
    ''' </summary>
    Function OpenPolling() As String
        Return _BaseControllerObj.OpenPolling()
    End Function

    Function OpenPolling(maxResponseValue As Integer) As String
        Return _BaseControllerObj.OpenPolling(maxResponseValue)
    End Function

    Function OpenPolling(Choice As QuestionTypes.ChoiceSimple) As String
        Return _BaseControllerObj.OpenPolling(Choice.MarshallDataType)
    End Function

    Function OpenPolling(Grade As QuestionTypes.GradeSimple) As String
        Return _BaseControllerObj.OpenPolling(Grade.MarshallDataType)
    End Function

    Function OpenPolling(RushAnswer As QuestionTypes.RushAnswerSimple) As String
        Return _BaseControllerObj.OpenPolling(RushAnswer.MarshallDataType)
    End Function

    Function OpenPolling(Sequence As QuestionTypes.SequenceSimple) As String
        Return _BaseControllerObj.OpenPolling(Sequence.MarshallDataType)
    End Function

    Function OpenPolling(SignIn As QuestionTypes.SignInSimple) As String
        Return _BaseControllerObj.OpenPolling(SignIn.MarshallDataType)
    End Function

    Function OpenPolling(Number As QuestionTypes.NumberSimple) As String
        Return _BaseControllerObj.OpenPolling(Number.MarshallDataType)
    End Function

    Function OpenPolling(Message As QuestionTypes.MessageSimple) As String
        Return _BaseControllerObj.OpenPolling(Message.MarshallDataType)
    End Function

    Function OpenPolling(TrueFalse As QuestionTypes.TrueFalseSimple) As String
        Return _BaseControllerObj.OpenPolling(TrueFalse.MarshallDataType)
    End Function

    Function CreatePollingGroup(OneToHundred As Boolean, HundredOneToTwoHundred As Boolean, TwoHundredOneToThreeHundred As Boolean, ThreeHundredOneToFourHundred As Boolean, FourHundredOneToFiveHundred As Boolean) As PollingGroupsSimple
        ' Converts the controller's group through the shared PollingGroupsSimple.MarshallDataType,
        ' whereas GetPollingGroups copies the fields by hand.
        Return PollingGroupsSimple.MarshallDataType(_BaseControllerObj.CreatePollingGroup(OneToHundred, HundredOneToTwoHundred, TwoHundredOneToThreeHundred, ThreeHundredOneToFourHundred, FourHundredOneToFiveHundred))
    End Function

    Function GetPollingGroups(portAddress As String) As PollingGroupsSimple
        ' The returned PollingGroupsSimple is a new object on each call. Changing it has no effect
        ' on the base until it is passed to SetPollingGroups.
        Dim pGroup As NorroDex.PollingGroup = _BaseControllerObj.GetPollingGroups(portAddress)
        Dim pGroupSimple As New PollingGroupsSimple
        pGroupSimple.FourHundredOneToFiveHundred = pGroup.FourHundredOneToFiveHundred
        pGroupSimple.ThreeHundredOneToFourHundred = pGroup.ThreeHundredOneToFourHundred
        pGroupSimple.TwoHundredOneToThreeHundred = pGroup.TwoHundredOneToThreeHundred
        pGroupSimple.OneToHundred = pGroup.OneToHundred
        pGroupSimple.HundredOneToTwoHundred = pGroup.HundredOneToTwoHundred


        Return pGroupSimple
    End Function

    Sub SetPollingGroups(portAddress As String, pollingGroup As PollingGroupsSimple)
        ' Converts back to the controller's type through the instance's MarshallDataType before
        ' forwarding.
        _BaseControllerObj.SetPollingGroups(portAddress, pollingGroup.MarshallDataType)
    End Sub

    ''' <summary>
    ''' The three XML writers return the controller's Short result unchanged and forward
    ''' OnlyMostRecentPerKeypad as given.
    ''' </summary>
    Function WriteXMLAllResponses(TargetXMLFile As String, OnlyMostRecentPerKeypad As Boolean) As Short
        Return _BaseControllerObj.WriteXMLAllResponses(TargetXMLFile, OnlyMostRecentPerKeypad)
    End Function

    Function WriteXMLAgainstPollID(TargetXMLFile As String, PollID As String, OnlyMostRecentPerKeypad As Boolean) As Short
        Return _BaseControllerObj.WriteXMLAgainstPollID(TargetXMLFile, PollID, OnlyMostRecentPerKeypad)
    End Function

    Function WriteXMLAfterMarker(TargetXMLFile As String, OnlyMostRecentPerKeypad As Boolean) As Short
        Return _BaseControllerObj.WriteXMLAfterMarker(TargetXMLFile, OnlyMostRecentPerKeypad)
    End Function

    Function CanWriteXML() As Short
        Return _BaseControllerObj.CanWriteXML()
    End Function

    ''' <summary>
    ''' The two-argument overloads differ only in the type of the second argument. For example,
    ''' GetResponses(True, "7") picks the PollID form, and GetResponses(True, False) picks the
    ''' SetMarker form.
    ''' </summary>
    Function GetResponses(OnlyMostRecentPerKeypad As Boolean) As List(Of ResponseSimple)
        Return ResponseSimple.ConvertToResponseSimple(_BaseControllerObj.GetResponses(OnlyMostRecentPerKeypad))
    End Function

    Function GetResponses(OnlyMostRecentPerKeypad As Boolean, PollID As String) As List(Of ResponseSimple)
        Return ResponseSimple.ConvertToResponseSimple(_BaseControllerObj.GetResponses(OnlyMostRecentPerKeypad, PollID))
    End Function

    Function GetResponses(OnlyMostRecentPerKeypad As Boolean, SetMarker As Boolean) As List(Of ResponseSimple)
        Return ResponseSimple.ConvertToResponseSimple(_BaseControllerObj.GetResponses(OnlyMostRecentPerKeypad, SetMarker))
    End Function
    ''' <summary>
    ''' Pairs with SetResponseMarker and the SetMarker overload above. Each of these only forwards
    ''' to the controller, which holds the marker.
    ''' </summary>
    Function GetResponsesAfterMarker(OnlyMostRecentPerKeypad As Boolean) As List(Of ResponseSimple)
        Return ResponseSimple.ConvertToResponseSimple(_BaseControllerObj.GetResponsesAfterMarker(OnlyMostRecentPerKeypad))
    End Function

    Function GetResponsesAgainstPollID(OnlyMostRecentPerKeypad As Boolean, PollID As String) As List(Of ResponseSimple)
        Return ResponseSimple.ConvertToResponseSimple(_BaseControllerObj.GetResponsesAgainstPollID(OnlyMostRecentPerKeypad, PollID))
    End Function

    Sub SetResponseMarker()
        _BaseControllerObj.SetResponseMarker()
    End Sub


    Function GetAllResponses(OnlyMostRecentPerKeypad As Boolean) As List(Of ResponseSimple)
        Return ResponseSimple.ConvertToResponseSimple(_BaseControllerObj.GetAllResponses(OnlyMostRecentPerKeypad))
    End Function

    Sub ClearAllResponses()
        _BaseControllerObj.ClearAllResponses()
    End Sub

    ''' <summary>
    ''' Optionals the caller leaves out forward as an empty baseAddress, RFPower.RF_Default and a
    ''' key range of 1 to 200. For example, SetBaseProperties(port, "3") sends KeyIDMin 1 and
    ''' KeyIDMax 200. The EnumsSimple.RFPower value reaches the controller by its numeric value.
    ''' </summary>
    Function SetBaseProperties(portAddress As String, baseID As String, Optional baseAddress As String = "", Optional rfPower As EnumsSimple.RFPower = EnumsSimple.RFPower.RF_Default, Optional KeyIDMin As Long = 1, Optional KeyIDMax As Long = 200) As Boolean
        Return _BaseControllerObj.SetBaseProperties(portAddress, baseID, baseAddress, rfPower, KeyIDMin, KeyIDMax)
    End Function

    Sub InitializeEthernetHardware(BaseIds As String, BaseIps As String)
        _BaseControllerObj.InitializeEthernetHardware(BaseIds, BaseIps)
    End Sub

    Sub RequestBaseInformation(portAddress As String)
        _BaseControllerObj.RequestBaseInformation(portAddress)
    End Sub

    ''' <summary>
    ''' serialNumber is ByRef, so the value the controller writes into it is returned to the caller
    ''' through that argument.
    ''' </summary>
    Function ReadDeviceSerialNumber(port As String, ByRef serialNumber As String, isDefault As Boolean) As Boolean
        Return _BaseControllerObj.ReadDeviceSerialNumber(port, serialNumber, isDefault)
    End Function

    Sub RequestAllBasesInformation()
        _BaseControllerObj.RequestAllBasesInformation()
    End Sub

    Function IsPollingOpened(portAddress As String) As Boolean
        Return _BaseControllerObj.IsPollingOpened(portAddress)
    End Function

    Function GetBases(includeDisabledBases As Boolean) As List(Of BaseSimple)
        Return BaseSimple.ConvertToBaseSimple(_BaseControllerObj.GetBases(includeDisabledBases))
    End Function

    ''' <summary>
    ''' portAddress is ByRef and goes straight to the controller. The controller's result is
    ''' converted to EnumsSimple.BaseType by numeric value.
    ''' </summary>
    Function GetBaseType(ByRef portAddress As String) As EnumsSimple.BaseType
        Return _BaseControllerObj.GetBaseType(portAddress)
    End Function

    Sub SetBasicFeature(ByVal portAddress As String, ByVal KeyReportMode As Long, ByVal KeyOffTime As Long, ByVal BackLightMode As Long, ByVal BuzzerMode As Long, ByVal CommitMode As Long)
        _BaseControllerObj.SetBasicFeature(portAddress, KeyReportMode, KeyOffTime, BackLightMode, BuzzerMode, CommitMode)
    End Sub

    Sub GetConfig(portAddress As String)
        _BaseControllerObj.GetConfig(portAddress)
    End Sub

    Sub KeypadRemoteOff(keypadID As Long)
        _BaseControllerObj.KeypadRemoteOff(keypadID)
    End Sub

    Sub GetBasicFeature(baseID As String)
        _BaseControllerObj.GetBasicFeature(baseID)
    End Sub

    Function StartMatch(baseID As String) As Boolean
        Return _BaseControllerObj.StartMatch(baseID)
    End Function

    Function StopMatch() As Boolean
        Return _BaseControllerObj.StopMatch()
    End Function

    ''' <summary>
    ''' When the caller gives no portAddress, an empty string is forwarded.
    ''' </summary>
    Function KeypadSetConfig(keyID As Long, offTime As Long, Optional portAddress As String = "") As Boolean
        Return _BaseControllerObj.KeypadSetConfig(keyID, offTime, portAddress)
    End Function

    Sub KeypadGetModelInfo()
        _BaseControllerObj.KeypadGetModelInfo()
    End Sub

    Function ResetDeviceSerialNumber(port As String) As Boolean
        Return _BaseControllerObj.ResetDeviceSerialNumber(port)
    End Function

    Sub SetBaseMatchMode(baseID As Long, matchMode As EnumsSimple.BaseMatchMode, baseName As String)
        _BaseControllerObj.SetBaseMatchMode(baseID, matchMode, baseName)
    End Sub

    Sub GetBaseMatchMode(baseID As Long)
        _BaseControllerObj.GetBaseMatchMode(baseID)
    End Sub

    Sub DisconnectAllBases()
        _BaseControllerObj.DisconnectAllBases()
    End Sub

    ''' <summary>
    ''' ParamArray lets .NET callers write SetAppID(3, 7) and have the array {3, 7} forwarded. COM
    ''' callers pass an array directly.
    ''' </summary>
    Sub SetAppID(ParamArray appIDs() As Integer)
        _BaseControllerObj.SetAppID(appIDs)
    End Sub
    ''' <summary>
    ''' Sets the log path on NorroDex.Config, not on this instance. It applies to every
    ''' controller in the process, including ones created earlier.
    ''' </summary>
    Sub SetLoggingDirectoryPath(path As String)
        NorroDex.Config.LogDirectoryPath = path
    End Sub
    Sub ClosePolling()
        _BaseControllerObj.ClosePolling()
    End Sub

    Sub AutoChannelChange(baseID As Long)
        ' Skips the request when no wrapped controller exists, instead of throwing.
        If _BaseControllerObj IsNot Nothing Then
            _BaseControllerObj.AutoChannelChange(baseID)
        End If
    End Sub

    Sub ExitBackgroundSignin()
        _BaseControllerObj.ExitBackgroundSignin()
    End Sub


#End Region

    ''' <summary>
    ''' Relays an automatic channel change for a base, together with its new channel number.
    ''' </summary>
    Private Sub BaseManage_AutoChannelChange(ByVal baseID As Long, ByVal channelNo As Long)
        RaiseEvent OnAutoChannelChanged(baseID, channelNo)
    End Sub

    ''' <summary>
    ''' Relays detected interference with the same base and channel arguments.
    ''' </summary>
    Private Sub BaseManage_ChannelInterference(ByVal baseID As Long, ByVal channelNo As Long)
        RaiseEvent OnInterferenceDetected(baseID, channelNo)
    End Sub


    ''' <summary>
    ''' Relays key status. BatteryVoltage is a Double, the only Double among this class's events.
    ''' </summary>
    Private Sub Hardware_KeyStatusHandler(BaseTag As String, KeyID As Long, InputStatus As Long, ChargeStatus As Long, BatteryVoltage As Double, RfIntensity As Long)
        RaiseEvent OnKeyStatusEvent(BaseTag, KeyID, InputStatus, ChargeStatus, BatteryVoltage, RfIntensity)
    End Sub


End Class
