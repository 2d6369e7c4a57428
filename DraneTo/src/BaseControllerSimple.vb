' Wraps one LorriDex.BaseControllerSimple and presents it to callers as a DraneTo class. The
' constructor creates that inner controller and attaches a private relay to each of its events,
' and each relay raises the matching public event here. Method and property calls go the other way
' and are handed straight to the inner object. Some values change type on the way through: polling
' groups are copied flag by flag or passed through MarshallDataType, question types are passed
' through MarshallDataType, and response and base lists go through the ConvertTo helpers. The
' inner object holds all controller state, including the response list and the marker.
Imports LorriDex
Imports System.Collections.Generic

Public Class BaseControllerSimple

#Region "Variable Declaration"
    ''' <summary>
    ''' The only inner controller this wrapper uses. It is assigned once in the constructor and
    ''' never reassigned here, so every property, method and event subscription refers to the same
    ''' instance.
    ''' </summary>
    Private _BaseControllerObj As LorriDex.BaseControllerSimple
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Both arguments go to the inner constructor unchanged. Called with no arguments, demo mode is
    ''' False and the responses limit is 20. The handlers are attached only after the inner
    ''' constructor returns, so anything that object raises while it is being built never reaches
    ''' this class.
    ''' </summary>
    Sub New(Optional ByVal isDemoMode As Boolean = False, Optional ByVal responsesLimit As Integer = 20)
        _BaseControllerObj = New LorriDex.BaseControllerSimple(isDemoMode, responsesLimit)
        ' Each AddHandler pairs an inner event with the private relay that raises the public event
        ' of the same meaning. To forward a new inner event, add a relay and a public event, and
        ' attach the relay here.
        AddHandler _BaseControllerObj.OnBaseProperties, AddressOf Port_OnBaseProperties
        AddHandler _BaseControllerObj.OnKeypadResponse, AddressOf Port_OnKeypadResponse
        AddHandler _BaseControllerObj.HardwareInitializationComplete, AddressOf HardwareInitializationCompleteHandler
        AddHandler _BaseControllerObj.OnBaseDisconnect, AddressOf Port_OnBaseDisconnect
        AddHandler _BaseControllerObj.BaseConfig, AddressOf BaseManage_BaseConfig
        AddHandler _BaseControllerObj.BasicFeature, AddressOf BasicFeatureHandler
        AddHandler _BaseControllerObj.MatchStatus, AddressOf BaseManage_MatchStatus
        AddHandler _BaseControllerObj.KeyModelInfo, AddressOf KeyManage_KeyModelInfo
        AddHandler _BaseControllerObj.BaseAddConfig, AddressOf BaseAddConfigHandler
        AddHandler _BaseControllerObj.EthernetbaseInfoEvent, AddressOf EthernetbaseInfo
        AddHandler _BaseControllerObj.OnAutoChannelChanged, AddressOf BaseManage_AutoChannelChange
        AddHandler _BaseControllerObj.OnInterferenceDetected, AddressOf BaseManage_ChannelInterference
        AddHandler _BaseControllerObj.OnKeyStatusEvent, AddressOf Hardware_KeyStatusHandler
    End Sub

#End Region

#Region "Events"
    Public Event BaseAddConfig(ByVal baseID As Long, _
                               ByVal matchMode As EnumsSimple.BaseMatchMode, _
                               ByVal baseName As String)

    ''' <summary>
    ''' Raised by the EthernetbaseInfo relay with the inner event's three values in the same order;
    ''' the parameter named id there arrives here as BaseId.
    ''' </summary>
    Public Event EthernetbaseInfoEvent(ByVal type As String, ByVal BaseId As Integer, ByVal address As String)

    Private Sub EthernetbaseInfo(ByVal type As String, ByVal id As Integer, ByVal address As String)
        RaiseEvent EthernetbaseInfoEvent(type, id, address)

    End Sub


    ''' <summary>
    ''' Copies the five range flags from the inner LorriDex object into a new local
    ''' PollingGroupsSimple, so subscribers receive the DraneTo type. For example, if the inner
    ''' object has OneToHundred True and the other four False, subscribers see a new object with the
    ''' same five flags. The copy is what subscribers get, so changes they make to it, even through
    ''' the ByRef event parameter, are not written back to the inner PollingGroups.
    ''' </summary>
    Private Sub Port_OnBaseProperties(ByVal portAddress As String, _
                                            ByVal baseID As Long, _
                                            ByVal baseAddress As Long, _
                                            ByVal baseFirmwareMajor As Long, _
                                            ByVal baseFirmwareMinor As Long, _
                                            ByVal baseSerialNumber As String, _
                                            ByVal PollingMode As Long, _
                                            ByRef PollingGroups As LorriDex.PollingGroupsSimple)

        Dim PolGroup As New PollingGroupsSimple
        PolGroup.FourHundredOneToFiveHundred = PollingGroups.FourHundredOneToFiveHundred
        PolGroup.HundredOneToTwoHundred = PollingGroups.HundredOneToTwoHundred
        PolGroup.OneToHundred = PollingGroups.OneToHundred
        PolGroup.ThreeHundredOneToFourHundred = PollingGroups.ThreeHundredOneToFourHundred
        PolGroup.TwoHundredOneToThreeHundred = PollingGroups.TwoHundredOneToThreeHundred

        RaiseEvent OnBaseProperties(portAddress, baseID, baseAddress, baseFirmwareMajor, baseFirmwareMinor, baseSerialNumber, PollingMode, PolGroup)

    End Sub

    Private Sub Port_OnKeypadResponse(ByVal sessionID As String, _
                                ByVal portAddress As String, _
                                ByVal baseID As Long, _
                                ByVal baseAddress As Long, _
                                ByVal keypadAddress As Long, _
                                ByVal keypadSerialNumber As Long, _
                                ByVal timeStamp As Long, _
                                ByVal batteryLevel As Long, _
                                ByVal firmwareVersionMajor As Long, _
                                ByVal firmwareVersionMinor As Long, _
                                ByVal selectedOption As String)

        ' Passes all eleven keypad response values through unchanged and in the same order.
        RaiseEvent OnKeypadResponse(sessionID, portAddress, baseID, baseAddress, keypadAddress, keypadSerialNumber, timeStamp, batteryLevel, firmwareVersionMajor, firmwareVersionMinor, selectedOption)

    End Sub

    Private Sub HardwareInitializationCompleteHandler(ByVal numberOfEnabledBases As Integer, ByVal numberOfDetectedBases As Integer)
        RaiseEvent HardwareInitializationComplete(numberOfEnabledBases, numberOfDetectedBases)
    End Sub

    Private Sub Port_OnBaseDisconnect(ByVal baseID As Long, ByVal baseSerial As String)
        RaiseEvent OnBaseDisconnect(baseID, baseSerial)
    End Sub

    Private Sub BaseManage_BaseConfig(ByVal BaseID As Long, ByVal BaseChannel As Long, ByVal KeyIDMin As Long, ByVal KeyIDMax As Long, ByVal RFPower As Long)
        RaiseEvent BaseConfig(BaseID, BaseChannel, KeyIDMin, KeyIDMax, RFPower)
    End Sub

    ''' <summary>
    ''' Unlike the other relays this one is Public, so outside code can call it directly and raise
    ''' BasicFeature without any message from the inner controller.
    ''' </summary>
    Public Sub BasicFeatureHandler(ByVal baseID As Long, ByVal keyReportMode As Long, ByVal keyOffTime As Long, ByVal backLightMode As Long, ByVal buzzerMode As Long, ByVal commitMode As Long)
        RaiseEvent BasicFeature(baseID, keyReportMode, keyOffTime, backLightMode, buzzerMode, commitMode)
    End Sub
    Private Sub BaseManage_MatchStatus(ByVal KeyID As Long, ByVal HModel As Long, ByVal HVer As Long, ByVal SVer As Long, ByVal HSerial As String)
        RaiseEvent MatchStatus(KeyID, HModel, HVer, SVer, HSerial)
    End Sub

    Private Sub KeyManage_KeyModelInfo(ByVal KeyID As Long, ByVal HModel As Long, ByVal HVer As Long, ByVal SVer As Long, ByVal HSerial As String)
        RaiseEvent KeyModelInfo(KeyID, HModel, HVer, SVer, HSerial)
    End Sub

    Private Sub BaseAddConfigHandler(ByVal baseID As Long, ByVal matchMode As LorriDex.EnumsSimple.BaseMatchMode, ByVal baseName As String)
        ' An exception thrown by a BaseAddConfig subscriber is caught and dropped here, so it does
        ' not travel back into the inner controller's raising code and the caller gets no sign of
        ' it.
        Try

            RaiseEvent BaseAddConfig(baseID, matchMode, baseName)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Subscribers get the DraneTo.PollingGroupsSimple built by Port_OnBaseProperties, not the
    ''' inner controller's LorriDex object.
    ''' </summary>
    Public Event OnBaseProperties(ByVal portName As String, _
                                ByVal baseID As Long, _
                                ByVal baseAddress As Long, _
                                ByVal baseFirmwareMajor As Long, _
                                ByVal baseFirmwareMinor As Long, _
                                ByVal baseSerialNumber As String, _
                                 ByVal pollingMode As Long, _
                                 ByRef pollingGroups As DraneTo.PollingGroupsSimple)

    Public Event OnKeypadResponse(ByVal sessionID As String, _
                                ByVal portAddress As String, _
                                ByVal baseID As Long, _
                                ByVal baseAddress As Long, _
                                ByVal keypadAddress As Long, _
                                ByVal keypadSerialNumber As Long, _
                                ByVal timeStamp As Long, _
                                ByVal batteryLevel As Long, _
                                ByVal firmwareVersionMajor As Long, _
                                ByVal firmwareVersionMinor As Long, _
                                ByVal selectedOption As String)

    Public Event HardwareInitializationComplete(ByVal numberOfEnabledBases As Integer, ByVal numberOfDetectedBases As Integer)

    Public Event OnBaseDisconnect(ByVal baseID As Long, ByVal baseSerial As String)
    Public Event BaseConfig(ByVal BaseID As Long, ByVal BaseChannel As Long, ByVal KeyIDMin As Long, ByVal KeyIDMax As Long, ByVal RFPower As Long)
    Public Event BasicFeature(ByVal baseID As Long, ByVal keyReportMode As Long, ByVal keyOffTime As Long, ByVal backLightMode As Long, ByVal buzzerMode As Long, ByVal commitMode As Long)
    Public Event MatchStatus(ByVal KeyID As Long, ByVal HModel As Long, ByVal HVer As Long, ByVal SVer As Long, ByVal HSerial As String)

    Public Event KeyConfig(ByVal KeyID As Long, ByVal OffTime As Long)

    Public Event KeyModelInfo(ByVal KeyID As Long, ByVal HModel As Long, ByVal HVer As Long, ByVal SVer As Long, ByVal HSerial As String)
    Public Event OnAutoChannelChanged(ByVal BaseID As Long, ByVal ChannelNo As Long)
    Public Event OnInterferenceDetected(ByVal BaseID As Long, ByVal ChannelNo As Long)
    ''' <summary>
    ''' Raised by Hardware_KeyStatusHandler with the inner event's six values unchanged;
    ''' BatteryVoltage is the only Double among them.
    ''' </summary>
    Public Event OnKeyStatusEvent(ByVal BaseTag As String, ByVal KeyID As Long, ByVal InputStatus As Long, ByVal ChargeStatus As Long, ByVal BatteryVoltage As Double, ByVal RfIntensity As Long)
#End Region

#Region "Properties"
    ''' <summary>
    ''' Reads and writes pass straight to the inner controller; nothing is cached here, so a read
    ''' after a write returns whatever the inner object holds.
    ''' </summary>
    Public Property LicenseFolderPath() As String
        Get
            Return _BaseControllerObj.LicenseFolderPath
        End Get
        Set(ByVal value As String)
            _BaseControllerObj.LicenseFolderPath = value
        End Set
    End Property

    Public Property EnforceLicensing() As Boolean
        Get
            Return _BaseControllerObj.EnforceLicensing
        End Get
        Set(ByVal value As Boolean)
            _BaseControllerObj.EnforceLicensing = value
        End Set
    End Property


    Public ReadOnly Property HigherAppID As Integer
        Get
            Return _BaseControllerObj.HigherAppID
        End Get

    End Property


    ''' <summary>
    ''' Every read calls ResponseSimple.ConvertToResponseSimple on the inner list again. Read it
    ''' once into a local when it is used several times in a row.
    ''' </summary>
    Public ReadOnly Property ResponseList As List(Of ResponseSimple)
        Get
            Return ResponseSimple.ConvertToResponseSimple(_BaseControllerObj.ResponseList)
        End Get
    End Property

    Public ReadOnly Property IsAccessible As Boolean
        Get
            Return _BaseControllerObj.IsAccessible
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' The connect, disconnect, enable and disable methods below delegate one to one; each hardware
    ''' family (ProVote, MyVote, Enjoy, Ethernet) has its own all-bases variant on the inner
    ''' controller.
    ''' </summary>
    Public Sub ConnectAllBases()
        _BaseControllerObj.ConnectAllBases()
    End Sub


    ''' <summary>
    ''' Connect to Specified COM port.
    ''' </summary>
    ''' <param name="portAddress">Com Port to connect</param>
    Public Sub Connect(ByVal portAddress As String)
        _BaseControllerObj.Connect(portAddress)
    End Sub

    Public Sub ConnectAllProVoteBases()
        _BaseControllerObj.ConnectAllProVoteBases()
    End Sub

    Public Function ConnectEnjoy(ByVal deviceType As EnumsSimple.EnjoyDeviceType, ByVal portAddress As String, ByVal minID As Integer, ByVal maxID As Integer) As Boolean
        ' CType between two enum types converts by underlying numeric value, so the DraneTo and
        ' LorriDex EnjoyDeviceType enums must give each member the same number for the right
        ' device type to be selected.
        Return _BaseControllerObj.ConnectEnjoy(CType(deviceType, LorriDex.EnumsSimple.EnjoyDeviceType), portAddress, minID, maxID)
    End Function

    Public Sub ConnectAllMyVoteBases()
        _BaseControllerObj.ConnectAllMyVoteBases()

    End Sub

    Public Sub ConnectAllEnjoyBases()
        _BaseControllerObj.ConnectAllEnjoyBases()
    End Sub

    Public Sub DisconnectBase(ByVal portAddress As String)
        _BaseControllerObj.DisconnectBase(portAddress)
    End Sub

    Public Sub DisconnectAllEnjoyBases()
        _BaseControllerObj.DisconnectAllEnjoyBases()
    End Sub

    Public Sub DisconnectAllMyVoteBases()
        _BaseControllerObj.DisconnectAllMyVoteBases()
    End Sub


    Public Sub DisconnectAllProVoteBases()
        _BaseControllerObj.DisconnectAllProVoteBases()
    End Sub

    Public Function EnableBase(ByVal portAddress As String) As Boolean
        Return _BaseControllerObj.EnableBase(portAddress)
    End Function

    ''' <summary>
    ''' Enable all Bases
    ''' </summary>
    Public Sub EnableAllBases()
        _BaseControllerObj.EnableAllBases()
    End Sub

    Public Sub EnableAllProVoteBases()
        _BaseControllerObj.EnableAllProVoteBases()
    End Sub

    Public Sub EnableAllMyVoteBases()
        _BaseControllerObj.EnableAllMyVoteBases()
    End Sub

    Public Sub EnableAllEnjoyBases()
        _BaseControllerObj.EnableAllEnjoyBases()
    End Sub

    Public Sub EnableAllEthernetBases()
        _BaseControllerObj.EnableAllEthernetBases()
    End Sub

    ''' <summary>
    ''' Disable Specified Base.
    ''' </summary>
    ''' <param name="portAddress">Port needs to disable</param>
    Public Sub DisableBase(ByVal portAddress As String)
        _BaseControllerObj.DisableBase(portAddress)
    End Sub

    ''' <summary>
    ''' Disable all bases.
    ''' </summary>
    Public Sub DisableAllBases()
        _BaseControllerObj.DisableAllBases()
    End Sub

    Public Sub DisableAllProVoteBases()
        _BaseControllerObj.DisableAllProVoteBases()
    End Sub

    Public Sub DisableAllMyVoteBases()
        _BaseControllerObj.DisableAllMyVoteBases()
    End Sub

    Public Sub DisableAllEnjoyBases()
        _BaseControllerObj.DisableAllEnjoyBases()
    End Sub

    Public Sub DisableAllEthernetBases()
        _BaseControllerObj.DisableAllEthernetBases()
    End Sub

    ''' <summary>
    ''' The Sub overloads of OpenPolling take the poll ID from the caller. The Function overloads
    ''' further down take none and return the string the inner OpenPolling returns.
    ''' </summary>
    Public Sub OpenPolling(ByVal pollID As String)
        _BaseControllerObj.OpenPolling(pollID)
    End Sub

    Public Sub OpenPolling(ByVal maxResponseValue As Integer, ByVal pollID As String)
        _BaseControllerObj.OpenPolling(maxResponseValue, pollID)
    End Sub

    Public Sub OpenPolling(ByVal Choice As QuestionTypes.ChoiceSimple, ByVal pollID As String)
        ' Each question-type overload converts the DraneTo question object with MarshallDataType,
        ' then calls the inner OpenPolling overload that takes the matching LorriDex type.
        _BaseControllerObj.OpenPolling(Choice.MarshallDataType, pollID)
    End Sub

    Public Sub OpenPolling(ByVal Grade As QuestionTypes.GradeSimple, ByVal pollID As String)
        _BaseControllerObj.OpenPolling(Grade.MarshallDataType, pollID)
    End Sub

    Public Sub OpenPolling(ByVal RushAnswer As QuestionTypes.RushAnswerSimple, ByVal pollID As String)
        _BaseControllerObj.OpenPolling(RushAnswer.MarshallDataType, pollID)
    End Sub

    Public Sub OpenPolling(ByVal Sequence As QuestionTypes.SequenceSimple, ByVal pollID As String)
        _BaseControllerObj.OpenPolling(Sequence.MarshallDataType, pollID)
    End Sub

    Public Sub OpenPolling(ByVal SignIn As QuestionTypes.SignInSimple, ByVal pollID As String)
        _BaseControllerObj.OpenPolling(SignIn.MarshallDataType, pollID)
    End Sub

    Public Sub OpenPolling(ByVal Number As QuestionTypes.NumberSimple, ByVal pollID As String)
        _BaseControllerObj.OpenPolling(Number.MarshallDataType, pollID)
    End Sub

    Public Sub OpenPolling(ByVal Message As QuestionTypes.MessageSimple, ByVal pollID As String)
        _BaseControllerObj.OpenPolling(Message.MarshallDataType, pollID)
    End Sub

    Public Sub OpenPolling(ByVal TrueFalse As QuestionTypes.TrueFalseSimple, ByVal pollID As String)
        _BaseControllerObj.OpenPolling(TrueFalse.MarshallDataType, pollID)
    End Sub

    Public Function OpenPolling() As String
        ' Returns the inner controller's string unchanged; no value is created here.
        Return _BaseControllerObj.OpenPolling
    End Function

    Public Function OpenPolling(ByVal maxResponseValue As Integer) As String
        Return _BaseControllerObj.OpenPolling(maxResponseValue)
    End Function

    Public Function OpenPolling(ByVal Choice As QuestionTypes.ChoiceSimple) As String
        Return _BaseControllerObj.OpenPolling(Choice.MarshallDataType)
    End Function

    Public Function OpenPolling(ByVal Grade As QuestionTypes.GradeSimple) As String
        Return _BaseControllerObj.OpenPolling(Grade.MarshallDataType)
    End Function

    Public Function OpenPolling(ByVal RushAnswer As QuestionTypes.RushAnswerSimple) As String
        Return _BaseControllerObj.OpenPolling(RushAnswer.MarshallDataType)
    End Function

    Public Function OpenPolling(ByVal Sequence As QuestionTypes.SequenceSimple) As String
        Return _BaseControllerObj.OpenPolling(Sequence.MarshallDataType)
    End Function

    Public Function OpenPolling(ByVal SignIn As QuestionTypes.SignInSimple) As String
        Return _BaseControllerObj.OpenPolling(SignIn.MarshallDataType)
    End Function

    Public Function OpenPolling(ByVal Number As QuestionTypes.NumberSimple) As String
        Return _BaseControllerObj.OpenPolling(Number.MarshallDataType)
    End Function

    Public Function OpenPolling(ByVal Message As QuestionTypes.MessageSimple) As String
        Return _BaseControllerObj.OpenPolling(Message.MarshallDataType)
    End Function

    Public Function OpenPolling(ByVal TrueFalse As QuestionTypes.TrueFalseSimple) As String
        Return _BaseControllerObj.OpenPolling(TrueFalse.MarshallDataType)
    End Function

    ''' <summary>
    ''' The five flags are passed in the order of the ranges 1 to 100 up to 401 to 500. The inner
    ''' result is turned into a DraneTo PollingGroupsSimple by the shared MarshallDataType overload
    ''' that takes a LorriDex object.
    ''' </summary>
    Public Function CreatePollingGroup(ByVal OneToHundred As Boolean, ByVal HundredOneToTwoHundred As Boolean, ByVal TwoHundredOneToThreeHundred As Boolean, ByVal ThreeHundredOneToFourHundred As Boolean, ByVal FourHundredOneToFiveHundred As Boolean) As PollingGroupsSimple
        Return PollingGroupsSimple.MarshallDataType(_BaseControllerObj.CreatePollingGroup(OneToHundred, HundredOneToTwoHundred, TwoHundredOneToThreeHundred, ThreeHundredOneToFourHundred, FourHundredOneToFiveHundred))
    End Function

    Public Function GetPollingGroups(ByVal portAddress As String) As PollingGroupsSimple
        ' Builds the result the same way as Port_OnBaseProperties, by copying the five flags one
        ' by one into a new DraneTo object. The order of the assignments does not matter because
        ' each flag is independent.
        Dim PollingGroup As LorriDex.PollingGroupsSimple = _BaseControllerObj.GetPollingGroups(portAddress)
        Dim PollGroup = New PollingGroupsSimple
        PollGroup.FourHundredOneToFiveHundred = PollingGroup.FourHundredOneToFiveHundred
        PollGroup.ThreeHundredOneToFourHundred = PollingGroup.ThreeHundredOneToFourHundred
        PollGroup.TwoHundredOneToThreeHundred = PollingGroup.TwoHundredOneToThreeHundred
        PollGroup.OneToHundred = PollingGroup.OneToHundred
        PollGroup.HundredOneToTwoHundred = PollingGroup.HundredOneToTwoHundred
        Return PollGroup
    End Function

    Public Sub SetPollingGroups(ByVal portAddress As String, ByVal pollingGroup As PollingGroupsSimple)
        ' This direction uses the instance MarshallDataType to turn the caller's DraneTo object
        ' into the LorriDex type the inner controller takes.
        _BaseControllerObj.SetPollingGroups(portAddress, pollingGroup.MarshallDataType)
    End Sub

    ''' <summary>
    ''' The Short return value is the inner controller's status, passed back unchanged. The three
    ''' WriteXML methods differ only in which responses the inner call selects: all of them, those
    ''' for one poll ID, or those after the marker.
    ''' </summary>
    Public Overloads Function WriteXMLAllResponses(ByVal TargetXMLFile As String, ByVal OnlyMostRecentPerKeypad As Boolean) As Short
        Return _BaseControllerObj.WriteXMLAllResponses(TargetXMLFile, OnlyMostRecentPerKeypad)
    End Function

    Public Overloads Function WriteXMLAgainstPollID(ByVal TargetXMLFile As String, ByVal PollID As String, ByVal OnlyMostRecentPerKeypad As Boolean) As Short
        Return _BaseControllerObj.WriteXMLAgainstPollID(TargetXMLFile, PollID, OnlyMostRecentPerKeypad)
    End Function

    Public Overloads Function WriteXMLAfterMarker(ByVal TargetXMLFile As String, ByVal OnlyMostRecentPerKeypad As Boolean) As Short
        Return _BaseControllerObj.WriteXMLAfterMarker(TargetXMLFile, OnlyMostRecentPerKeypad)
    End Function

    ''' <summary>
    ''' Returns the inner controller's Short result as is, so callers can check it before calling
    ''' one of the WriteXML methods.
    ''' </summary>
    Public Function CanWriteXML() As Short
        Return _BaseControllerObj.CanWriteXML()
    End Function

    ''' <summary>
    ''' The three GetResponses overloads differ only in the type of their second argument.
    ''' GetResponses(True, "Q1") binds to the String overload and filters by poll ID, while
    ''' GetResponses(True, False) binds to the Boolean SetMarker overload.
    ''' </summary>
    Public Overloads Function GetResponses(ByVal OnlyMostRecentPerKeypad As Boolean) As List(Of ResponseSimple)
        Return ResponseSimple.ConvertToResponseSimple(_BaseControllerObj.GetResponses(OnlyMostRecentPerKeypad))
    End Function

    Public Overloads Function GetResponses(ByVal OnlyMostRecentPerKeypad As Boolean, ByVal PollID As String) As List(Of ResponseSimple)
        Return ResponseSimple.ConvertToResponseSimple(_BaseControllerObj.GetResponses(OnlyMostRecentPerKeypad, PollID))
    End Function


    Public Overloads Function GetResponses(ByVal OnlyMostRecentPerKeypad As Boolean, ByVal SetMarker As Boolean) As List(Of ResponseSimple)
        Return ResponseSimple.ConvertToResponseSimple(_BaseControllerObj.GetResponses(OnlyMostRecentPerKeypad, SetMarker))
    End Function

    ''' <summary>
    ''' The marker this method reads is kept in the inner controller, the same one moved by
    ''' SetResponseMarker and the SetMarker overload of GetResponses, so those calls change what
    ''' this method returns.
    ''' </summary>
    Public Function GetResponsesAfterMarker(ByVal OnlyMostRecentPerKeypad As Boolean) As List(Of ResponseSimple)
        Return ResponseSimple.ConvertToResponseSimple(_BaseControllerObj.GetResponsesAfterMarker(OnlyMostRecentPerKeypad))
    End Function

    Public Function GetResponsesAgainstPollID(ByVal OnlyMostRecentPerKeypad As Boolean, ByVal PollID As String) As List(Of ResponseSimple)
        Return ResponseSimple.ConvertToResponseSimple(_BaseControllerObj.GetResponsesAgainstPollID(OnlyMostRecentPerKeypad, PollID))
    End Function
    ''' <summary>
    ''' 	Places the marker at the end of the result list so that all responses prior to the marker can be retrieved again later. 
    ''' </summary>
    Public Sub SetResponseMarker()
        ' WriteXMLAfterMarker and GetResponsesAfterMarker read the position set here.
        _BaseControllerObj.SetResponseMarker()
    End Sub


    Public Function GetAllResponses(ByVal OnlyMostRecentPerKeypad As Boolean) As List(Of ResponseSimple)
        Return ResponseSimple.ConvertToResponseSimple(_BaseControllerObj.GetAllResponses(OnlyMostRecentPerKeypad))
    End Function

    Public Sub ClearAllResponses()
        ' Empties the response list held by the inner controller, so ResponseList and every
        ' GetResponses variant see the cleared state afterwards.
        _BaseControllerObj.ClearAllResponses()
    End Sub


    ''' <summary>
    ''' Defaults apply when only port and base ID are given. For example, SetBaseProperties("COM3",
    ''' "5") sends an empty baseAddress, RFPower.RF_Default and a key ID range of 1 to 200. The
    ''' inner Boolean result is returned unchanged.
    ''' </summary>
    Public Function SetBaseProperties(ByVal portAddress As String, ByVal baseID As String, Optional ByVal baseAddress As String = "", Optional ByVal rfPower As EnumsSimple.RFPower = EnumsSimple.RFPower.RF_Default, Optional ByVal KeyIDMin As Long = 1, Optional ByVal KeyIDMax As Long = 200) As Boolean
        Return _BaseControllerObj.SetBaseProperties(portAddress, baseID, baseAddress, rfPower, KeyIDMin, KeyIDMax)
    End Function

    Public Sub InitializeEthernetHardware(ByVal BaseIds As String, ByVal BaseIps As String)
        ' Both lists are handed over as single strings; this wrapper neither splits nor checks
        ' them.
        _BaseControllerObj.InitializeEthernetHardware(BaseIds, BaseIps)
    End Sub


    Public Sub RequestBaseInformation(ByVal portAddress As String)
        _BaseControllerObj.RequestBaseInformation(portAddress)
    End Sub

    Public Function ReadDeviceSerialNumber(ByVal port As String, ByRef serialNumber As String, ByVal isDefault As Boolean) As Boolean
        ' serialNumber is declared ByRef and passed straight to the inner call, so a value that
        ' call assigns to it reaches the caller's variable.
        Return _BaseControllerObj.ReadDeviceSerialNumber(port, serialNumber, isDefault)
    End Function


    Public Sub RequestAllBasesInformation()
        _BaseControllerObj.RequestAllBasesInformation()
    End Sub

    Public Function IsPollingOpened(ByVal portAddress As String) As Boolean
        Return _BaseControllerObj.IsPollingOpened(portAddress)
    End Function

    Public Function GetBases(ByVal includeDisabledBases As Boolean) As List(Of BaseSimple)
        ' The includeDisabledBases flag goes to the inner controller, and the list it returns is
        ' converted to BaseSimple items by BaseSimple.ConvertToBaseSimple.
        Return BaseSimple.ConvertToBaseSimple(_BaseControllerObj.GetBases(includeDisabledBases))
    End Function

    Public Function GetBaseType(ByRef portAddress As String) As EnumsSimple.BaseType
        ' portAddress is declared ByRef here, so a reassignment of it by the inner call reaches
        ' the caller's variable. The inner result is returned as EnumsSimple.BaseType.
        Return _BaseControllerObj.GetBaseType(portAddress)

    End Function

    Public Sub SetBasicFeature(ByVal portAddress As String, ByVal KeyReportMode As Long, ByVal KeyOffTime As Long, ByVal BackLightMode As Long, ByVal BuzzerMode As Long, ByVal CommitMode As Long)
        ' The five feature settings are passed as Long values in the order the BasicFeature event
        ' reports them.
        _BaseControllerObj.SetBasicFeature(portAddress, KeyReportMode, KeyOffTime, BackLightMode, BuzzerMode, CommitMode)
    End Sub


    Public Sub GetConfig(ByVal portAddress As String)
        ' Only sends the request. Its result is not returned here, which is why the method is a
        ' Sub.
        _BaseControllerObj.GetConfig(portAddress)
    End Sub


    Public Sub KeypadRemoteOff(ByVal keypadID As Long)
        _BaseControllerObj.KeypadRemoteOff(keypadID)

    End Sub


    ''' <summary>
    ''' Request for basicFeature
    ''' </summary>
    Public Sub GetBasicFeature(ByVal baseID As String)
        _BaseControllerObj.GetBasicFeature(baseID)
    End Sub

    Public Function StartMatch(ByVal baseID As String) As Boolean
        ' StartMatch takes a base ID while StopMatch takes no argument; both return the inner
        ' controller's Boolean.
        Return _BaseControllerObj.StartMatch(baseID)
    End Function

    Public Function StopMatch() As Boolean
        Return _BaseControllerObj.StopMatch
    End Function

    Public Function KeypadSetConfig(ByVal keyID As Long, ByVal offTime As Long, Optional ByVal portAddress As String = "") As Boolean
        ' When portAddress is omitted, an empty string is passed to the inner controller.
        Return _BaseControllerObj.KeypadSetConfig(keyID, offTime, portAddress)
    End Function

    Public Sub KeypadGetModelInfo()
        ' Takes no arguments and returns nothing; any model details arrive through events, such as
        ' KeyModelInfo.
        _BaseControllerObj.KeypadGetModelInfo()
    End Sub

    Public Function ResetDeviceSerialNumber(ByVal port As String) As Boolean
        Return _BaseControllerObj.ResetDeviceSerialNumber(port)
    End Function

    Public Sub SetBaseMatchMode(ByVal baseID As Long, ByVal matchMode As LorriDex.EnumsSimple.BaseMatchMode, ByVal baseName As String)
        ' Unlike BaseAddConfig, this method takes the LorriDex match mode enum directly, so
        ' callers need the LorriDex type to call it.
        _BaseControllerObj.SetBaseMatchMode(baseID, matchMode, baseName)
    End Sub

    Public Sub GetBaseMatchMode(ByVal baseID As Long)
        _BaseControllerObj.GetBaseMatchMode(baseID)
    End Sub

    Public Sub DisconnectAllBases()
        _BaseControllerObj.DisconnectAllBases()
    End Sub


    Public Sub SetAppID(ByVal ParamArray appIDs() As Integer)
        ' Because of ParamArray, SetAppID(3, 7) passes an array with the two items 3 and 7, and
        ' SetAppID() passes an empty array, not Nothing.
        _BaseControllerObj.SetAppID(appIDs)
    End Sub

    Public Sub SetLoggingDirectoryPath(ByVal path As String)
        ' The path is written through the type name ConfigSimple, not through _BaseControllerObj,
        ' so the setting is not tied to this controller instance.
        ConfigSimple.LogDirectoryPath = (path)
    End Sub

    Public Sub ClosePolling()
        _BaseControllerObj.ClosePolling()
    End Sub

    Public Sub AutoChannelChange(ByVal baseID As Long)
        ' The call is made only when the inner controller exists; otherwise the request is skipped
        ' and no error is raised.
        If _BaseControllerObj IsNot Nothing Then
            _BaseControllerObj.AutoChannelChange(baseID)
        End If
    End Sub

    Public Sub ExitBackgroundSignin()
        ' Delegates to the inner controller with no arguments; nothing is returned to the caller.
        _BaseControllerObj.ExitBackgroundSignin()
    End Sub

    Private Sub BaseManage_AutoChannelChange(ByVal baseID As Long, ByVal channelNo As Long)
        ' Relays the base ID and new channel number from the inner controller unchanged.
        RaiseEvent OnAutoChannelChanged(baseID, channelNo)
    End Sub

    Private Sub BaseManage_ChannelInterference(ByVal baseID As Long, ByVal channelNo As Long)
        ' Relays the base ID and channel number from the inner interference event unchanged.
        RaiseEvent OnInterferenceDetected(baseID, channelNo)
    End Sub

    Private Sub Hardware_KeyStatusHandler(ByVal BaseTag As String, ByVal KeyID As Long, ByVal InputStatus As Long, ByVal ChargeStatus As Long, ByVal BatteryVoltage As Double, ByVal RfIntensity As Long)
        ' Passes the six key status values through unchanged. BaseTag is a String, unlike the Long
        ' base IDs used by the other events.
        RaiseEvent OnKeyStatusEvent(BaseTag, KeyID, InputStatus, ChargeStatus, BatteryVoltage, RfIntensity)
    End Sub

#End Region


End Class
