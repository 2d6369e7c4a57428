' Connects a program to one or more hardware base stations through a connection object, a base
' manager, a keypad manager and a hardware monitor. It turns keypad answers into vote records and
' keypad response events. Connected and enabled base IDs are kept in string lists; the online
' callback updates them and a one-shot reopen event fires after a sweep of reports. A caller
' connects first, picks one question type with a SetQuestionTypeTo method (most of these require
' the connected flag), then enables bases and opens polling. Keypad answers are stored in
' VoteList. They are raised as OnKeypadResponse only when the keypad ID lies inside the range that
' BaseConfig reported for that base. Manager and monitor callbacks are re-raised unchanged as this
' class's own events.
Imports TorteNix
Imports NorroDex.Enums
Partial Class MyVote : Implements IBase

#Region " Events "

    'This will raise whenever a response will be received
    Public Event OnKeypadResponse(sessionID As String, port As String, baseID As Long, baseAddress As Long, keypadAddress As Long, keypadSerialNumber As Long, _
                                  timeStamp As Long, batteryLevel As Long, firmwareVersionMajor As Long, firmwareVersionMinor As Long, _
                                  selectedOption As String) Implements IBase.OnKeypadResponse

    Public Event OnBaseAcknowledge(ports As String) Implements IBase.OnBaseAcknowledge

    ''' <summary>
    ''' This will raise once for each base id
    ''' </summary>
    Public Event OnBaseProperties(ports As String, baseid As Long, baseAddress As Long, basehver As Long, basesver As Long, baseHSerial As String, _
                                  baseConnectionType As Long, ByRef pollingGroups As PollingGroup) Implements IBase.OnBaseProperties

    ''' <summary>
    ''' Raised from the online callback when a base that was in the connected list reports a state
    ''' that takes it off line.
    ''' </summary>
    Public Event OnBaseDisconnect(baseID As Long)

    Public Event BaseConfig(BaseID As Long, BaseChannel As Long, KeyIDMin As Long, KeyIDMax As Long, RFPower As Long)
    Public Event BaseModelInfo(BaseID As Long, HModel As Long, HVer As Long, SVer As Long, HSerial As String)
    Public Event BaseModelInfoEx(BaseID As Long, HModel As Long, HVer As Long, SVer As Long, HSerial As String)
    Public Event BaseSoftDog(BaseID As Long, UserPart1 As String, UserPart2 As String)
    Public Event BasicFeature(BaseID As Long, KeyReportMode As Long, KeyOffTime As Long, BackLightMode As Long, BuzzerMode As Long, CommitMode As Long)
    Public Event BaseIPAddress(BaseID As Long, Address As String)
    Public Event MatchStatus(KeyID As Long, HModel As Long, HVer As Long, SVer As Long, HSerial As String)
    Public Event ChannelEvaluate(BaseID As Long, ChannelNo As Long, RssiMax As Long, RssiAvg As Long)
    Public Event KeyConfig(KeyID As Long, OffTime As Long)
    Public Event KeyModelInfo(KeyID As Long, HModel As Long, HVer As Long, SVer As Long, HSerial As String)
    Public Event KeyCommTest(KeyID As Long, SendTimes As Long, ReceiveTimes As Long, BaseRSSI As Long, KeyRSSI As Long)
    Public Event BaseAddConfig(baseID As Long, matchMode As Enums.BaseMatchMode, baseName As String)
    ''' <summary>
    ''' Raised by Connect(baseID), DisConnect(baseID) and the online callback once a full sweep of
    ''' reports is seen; raiseReopenBaseConnection makes the sweep case fire only once per arming.
    ''' </summary>
    Private Event ReopenBaseConnection()
    Public Event EthernetbaseInfoEvent(type As String, BaseId As Integer, address As String)
    Public Event OnAutoChannelChanged(BaseID As Long, ChannelNo As Long)
    Public Event OnInterferenceDetected(BaseID As Long, ChannelNo As Long)
    Public Event OnKeyStatusEvent(ByVal BaseTag As String, ByVal KeyID As Long, ByVal InputStatus As Long, ByVal ChargeStatus As Long, ByVal BatteryVoltage As Double, ByVal RfIntensity As Long)
#End Region

#Region " Declarations "

    Private _baseConnection As BaseConnection
    Private _hardwareMonitor As HardwareMonitor
    Private _keypadManage As KeypadManage
    Private _baseManage As BaseManage

    Private _baseConnectionMode As MyVoteBaseType
    ''' <summary>
    ''' Holds the base ID text passed to Connect or ConnectAll; it is handed to the connection's
    ''' Open as it stands.
    ''' </summary>
    Private _baseID As String
    Private _baseIP As String

    Private _status As Enums.BaseStatus
    ''' <summary>
    ''' Set True by the Connect overloads before any online report arrives; every SetQuestionTypeTo
    ''' method except the Choices one does nothing while it is False.
    ''' </summary>
    Public _baseConnected As Boolean
    ''' <summary>
    ''' _isQuestionTypeSet becomes True after any SetQuestionTypeTo call succeeds;
    ''' StartQuestionType, StopQuestionType and Enable() act on the question object only when it is
    ''' True.
    ''' </summary>
    Dim _isQuestionTypeSet, _isPollingOpened As Boolean

    Private _serialNumber As String
    Private _voteList As List(Of Response)

    ''' <summary>
    ''' Shared across all instances; AddToList appends this instance and IsVoteReceived scans every
    ''' entry, so the list must exist before that scan runs.
    ''' </summary>
    Friend Shared portList As List(Of MyVote)

    Private signIn As SignIn
    Private choices As Choices
    Private trueFalse As TrueFalse
    Private grade As Grade
    Private sequence As Sequence
    Private number As Number
    Private rushAnswer As RushAnswer
    Private message As Message
    Private messageTxt As String
    Private messageKeyID As String

    ''' <summary>
    ''' StartQuestionType and StopQuestionType pick which of the question objects above to drive by
    ''' currentQuestionType.
    ''' </summary>
    Private previousQuestionType, currentQuestionType As Enums.QuestionType

    Private handlerAdded As Boolean

    Private BaseModelInfoDelegate As IBaseManageEvents_BaseModelInfoEventHandler

    Private BaseModelInfoExDelegate As IBaseManageEvents_BaseModelInfoExEventHandler

    Private BaseConfigDelegate As IBaseManageEvents_BaseConfigEventHandler

    Private BaseConnectionDelegate As IBaseConnectionEvents_BaseOnLineEventHandler

    Private BasicFeatureDelegate As IBaseManageEvents_BasicFeatureEventHandler

    Private MatchStatusDelegate As IBaseManageEvents_MatchStatusEventHandler

    Private KeyConfigDelegate As IKeypadManageEvents_KeyConfigEventHandler

    Private KeyModelInfoDelegate As IKeypadManageEvents_KeyModelInfoEventHandler

    Private BaseMatchModeDelegate As IBaseManageEvents_BaseAddConfigEventHandler

    Private channelInterferenceDelegate As IBaseManageEvents_ChannelInterferenceEventHandler

    Private channelAutoChangeDelegate As IBaseManageEvents_ChannelAutoChangeEventHandler
    Private HardwareKeyStatusDelegate As IHardwareMonitorEvents_KeyStatusEventHandler

    ''' <summary>
    ''' All three hold base IDs as text. responseList collects the distinct positive IDs seen since
    ''' the last OpenBaseConnection, and countZero counts reports whose ID is zero or below; both
    ''' feed the reopen test in the online callback.
    ''' </summary>
    Private connectedIDList, enabledIDList, responseList As List(Of String)
    Private countZero As Integer
    ''' <summary>
    ''' One flag per base ID so OnBaseProperties fires once per base. The flag is cleared when that
    ''' base goes off line or is disconnected, and the whole dictionary is cleared by ConnectAll.
    ''' </summary>
    Private basePropertiesEventRaisedDic As Dictionary(Of String, Boolean)
    ''' <summary>
    ''' raiseOnBaseProperty is False during ConnectAll and True after OpenBaseConnection; it gates
    ''' the model info request and the properties event. raiseReopenBaseConnection is armed by
    ''' Connect() and ConnectAll and cleared when the reopen event is raised.
    ''' </summary>
    Dim raiseOnBaseProperty, raiseReopenBaseConnection As Boolean
#End Region

#Region " Property "

    Public ReadOnly Property SerialNumber As String Implements IBase.SerialNumber
        Get
            Return _serialNumber
        End Get
    End Property

    Public ReadOnly Property IsPollingOpened As Boolean Implements IBase.IsPollingOpened
        Get
            Return _isPollingOpened
        End Get
    End Property

    ''' <summary>
    ''' Builds a new empty PollingGroup on every read, so nothing set on the returned object is
    ''' kept.
    ''' </summary>
    Public ReadOnly Property KeypadPollingGroups As PollingGroup Implements IBase.KeypadPollingGroups
        Get
            Return New PollingGroup
        End Get

    End Property

    Public ReadOnly Property VoteList As List(Of Response) Implements IBase.VoteList
        Get
            Return _voteList
        End Get
    End Property

    ''' <summary>
    ''' The ID is stored as text, so the getter converts it to Integer and the setter stores the
    ''' integer's text.
    ''' </summary>
    Public Property BaseID As Integer Implements IBase.BaseID
        Get
            Return _baseID
        End Get
        Set(value As Integer)
            _baseID = value
        End Set
    End Property

    Public ReadOnly Property BaseIP As Long
        Get
            Return _baseIP
        End Get
    End Property

    Public ReadOnly Property QuestionType As String
        Get
            Return currentQuestionType.ToString
        End Get
    End Property

    Public Property BaseStatus As BaseStatus Implements IBase.BaseStatus
        Get
            Return _status
        End Get
        Set(ByVal value As BaseStatus)
            _status = value
        End Set
    End Property

#End Region

#Region " Initialization "

    ''' <summary>
    ''' Creates the base manager on first use and attaches the stored delegates for six manager
    ''' events plus the monitor's key status. The delegate fields and _hardwareMonitor must be set
    ''' before this runs. The two model info handlers are attached separately, in
    ''' OpenBaseConnection.
    ''' </summary>
    Private Sub AddBaseManageHandlers()
        If _baseManage Is Nothing Then
            _baseManage = New BaseManage
        End If

        AddHandler _baseManage.BaseConfig, BaseConfigDelegate
        AddHandler _baseManage.BasicFeature, BasicFeatureDelegate
        AddHandler _baseManage.MatchStatus, MatchStatusDelegate
        AddHandler _baseManage.BaseAddConfig, BaseMatchModeDelegate
        AddHandler _baseManage.ChannelInterference, channelInterferenceDelegate
        AddHandler _baseManage.ChannelAutoChange, channelAutoChangeDelegate
        AddHandler _hardwareMonitor.KeyStatus, HardwareKeyStatusDelegate
    End Sub

    ''' <summary>
    ''' Starts the current question object and logs its return value; -9999 is logged when no case
    ''' matched. A nonzero maxValidAnswerNumber overrides the limit given at setup. For example,
    ''' Choices set up with maxOption 4 and started with 6 runs with 6 options, while started with 0
    ''' it keeps 4.
    ''' </summary>
    Private Sub StartQuestionType(maxValidAnswerNumber As Integer)
        Dim result As Integer = -9999

        If _isQuestionTypeSet Then
            Select Case currentQuestionType
                Case Enums.QuestionType.SignIn
                    result = signIn.Start
                Case Enums.QuestionType.Choices
                    If maxValidAnswerNumber <> 0 Then
                        choices.Options = maxValidAnswerNumber
                    End If
                    result = choices.Start
                Case Enums.QuestionType.TrueFalse
                    result = trueFalse.Start
                Case Enums.QuestionType.Grade
                    If maxValidAnswerNumber <> 0 Then
                        grade.NumericalGrade = maxValidAnswerNumber
                    End If
                    result = grade.Start
                Case Enums.QuestionType.Sequence
                    result = sequence.Start
                Case Enums.QuestionType.Number
                    If maxValidAnswerNumber <> 0 Then
                        number.Max = maxValidAnswerNumber
                    End If
                    result = number.Start
                Case Enums.QuestionType.RushAnswer
                    result = rushAnswer.Start
                Case Enums.QuestionType.Message
                    ' The Message type is started with the key ID and text saved by
                    ' SetQuestionTypeToMessage.
                    result = message.Start(messageKeyID, messageTxt)
            End Select
            Logging.Log(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod.Name, " start() function return value = " & result, "", Enums.LogType.Information)
        End If
    End Sub

    ''' <summary>
    ''' Stops whichever question object is current. Exceptions are swallowed so that DisConnect and
    ''' SendClosePollingMessageToBase still finish and clear their flags.
    ''' </summary>
    Public Sub StopQuestionType()
        If _isQuestionTypeSet Then
            Try
                Select Case currentQuestionType
                    Case Enums.QuestionType.SignIn
                        signIn.Stop()
                    Case Enums.QuestionType.Choices
                        choices.Stop()
                    Case Enums.QuestionType.TrueFalse
                        trueFalse.Stop()
                    Case Enums.QuestionType.Grade
                        grade.Stop()
                    Case Enums.QuestionType.Sequence
                        sequence.Stop()
                    Case Enums.QuestionType.Number
                        number.Stop()
                    Case Enums.QuestionType.RushAnswer
                        rushAnswer.Stop()
                    Case Enums.QuestionType.Message
                        message.Stop()
                End Select
            Catch ex As Exception
            End Try
        End If
    End Sub

#End Region

#Region " Question Types Event "

    ''' <summary>
    ''' Records the send status as a vote for the key without checking enabled bases. The key ID's
    ''' decimal digits are read as hex to form the serial number: key 25 gives "25", which is 0x25 =
    ''' 37. The event is raised with base 0, so it passes the range filter only if a range is stored
    ''' for base "0".
    ''' </summary>
    Private Sub Message_KeyStatus(keyID As Integer, sendStatus As Integer)
        Dim keySerialNumber As Integer = Convert.ToInt32(Convert.ToString(keyID), 16)
        SyncLock _voteList
            _voteList.Add(Utility.CreateVote(sendStatus.ToString, keyID, keySerialNumber, 0))
        End SyncLock
        'Raise keypad response event here
        RaiseKeypadResponse_Event(Config.SessionID, "", 0, 0, keyID, keySerialNumber, 0, 0, 0, 0, "")
    End Sub

    ''' <summary>
    ''' Each keypad handler from here on accepts a response only if its base tag is in
    ''' enabledIDList. It adds the vote under a lock on the list and raises the response with the
    ''' base tag parsed as Long, so a non-numeric tag throws. The serial number is the key ID's
    ''' decimal digits read as hex, for example 12 becomes 0x12 = 18.
    ''' </summary>
    Private Sub RushAnswer_KeyStatus(baseTag As String, keyID As Integer, keyValue As String, keyTime As Double)
        If enabledIDList.Contains(baseTag) Then
            Dim keySerialNumber As Integer = Convert.ToInt32(Convert.ToString(keyID), 16)
            SyncLock _voteList
                _voteList.Add(Utility.CreateVote(keyValue.ToString, keyID, keySerialNumber, keyTime))
            End SyncLock
            'Raise keypad response event here
            RaiseKeypadResponse_Event(Config.SessionID, "", Long.Parse(baseTag), 0, keyID, keySerialNumber, keyTime, 0, 0, 0, keyValue)
        End If
    End Sub

    Private Sub Number_KeyStatus(baseTag As String, keyID As Integer, keyValue As String, keyTime As Double)
        If enabledIDList.Contains(baseTag) Then
            Dim keySerialNumber As Integer = Convert.ToInt32(Convert.ToString(keyID), 16)
            SyncLock _voteList
                _voteList.Add(Utility.CreateVote(keyValue.ToString, keyID, keySerialNumber, keyTime))
            End SyncLock
            'Raise keypad response event here
            RaiseKeypadResponse_Event(Config.SessionID, "", Long.Parse(baseTag), 0, keyID, keySerialNumber, keyTime, 0, 0, 0, keyValue)
        End If
    End Sub

    Private Sub Sequence_KeyStatus(baseTag As String, keyID As Integer, keyValue As String, keyTime As Double)
        If enabledIDList.Contains(baseTag) Then
            Dim keySerialNumber As Integer = Convert.ToInt32(Convert.ToString(keyID), 16)
            SyncLock _voteList
                _voteList.Add(Utility.CreateVote(keyValue.ToString, keyID, keySerialNumber, keyTime))
            End SyncLock
            'Raise keypad response event here
            RaiseKeypadResponse_Event(Config.SessionID, "", Long.Parse(baseTag), 0, keyID, keySerialNumber, keyTime, 0, 0, 0, keyValue)
        End If
    End Sub

    ''' <summary>
    ''' Grade answers carry no time, so both the vote and the event use 0.
    ''' </summary>
    Private Sub Grade_KeyStatus(baseTag As String, keyID As Integer, keyValue As String)
        If enabledIDList.Contains(baseTag) Then
            Dim keySerialNumber As Integer = Convert.ToInt32(Convert.ToString(keyID), 16)
            SyncLock _voteList
                _voteList.Add(Utility.CreateVote(keyValue.ToString, keyID, keySerialNumber, 0))
            End SyncLock
            'Raise keypad response event here
            RaiseKeypadResponse_Event(Config.SessionID, "", Long.Parse(baseTag), 0, keyID, keySerialNumber, 0, 0, 0, 0, keyValue)
        End If
    End Sub

    ''' <summary>
    ''' This vote is stored with time 0 while the raised event carries keyTime.
    ''' </summary>
    Private Sub TrueFalse_KeyStatus(baseTag As String, keyID As Integer, keyValue As String, keyTime As Double)
        If enabledIDList.Contains(baseTag) Then
            Dim keySerialNumber As Integer = Convert.ToInt32(Convert.ToString(keyID), 16)
            SyncLock _voteList
                _voteList.Add(Utility.CreateVote(keyValue.ToString, keyID, keySerialNumber, 0))
            End SyncLock
            'Raise keypad response event here
            RaiseKeypadResponse_Event(Config.SessionID, "", Long.Parse(baseTag), 0, keyID, keySerialNumber, keyTime, 0, 0, 0, keyValue)
        End If
    End Sub

    Private Sub Choices_KeyStatus(baseTag As String, keyID As Integer, keyValue As String, keyTime As Double)
        If enabledIDList.Contains(baseTag) Then
            Dim keySerialNumber As Integer = Convert.ToInt32(Convert.ToString(keyID), 16)
            SyncLock _voteList
                _voteList.Add(Utility.CreateVote(keyValue.ToString, keyID, keySerialNumber, keyTime))
            End SyncLock
            'Raise keypad response event here
            RaiseKeypadResponse_Event(Config.SessionID, "", Long.Parse(baseTag), 0, keyID, keySerialNumber, keyTime, 0, 0, 0, keyValue)
        End If
    End Sub

    ''' <summary>
    ''' valueType is not used; the vote and event carry only keyValue, with time 0.
    ''' </summary>
    Private Sub SignIn_KeyStatus(baseTag As String, keyID As Integer, valueType As Integer, keyValue As String)
        If enabledIDList.Contains(baseTag) Then
            Dim keySerialNumber As Integer = Convert.ToInt32(Convert.ToString(keyID), 16)
            SyncLock _voteList
                _voteList.Add(Utility.CreateVote(keyValue.ToString, keyID, keySerialNumber, 0))
            End SyncLock
            'Raise keypad response event here
            RaiseKeypadResponse_Event(Config.SessionID, "", Long.Parse(baseTag), 0, keyID, keySerialNumber, 0, 0, 0, 0, keyValue)
        End If

    End Sub

#End Region

#Region " Functions"

    ''' <summary>
    ''' Creates the shared list on first call; calling twice adds this instance twice.
    ''' </summary>
    Private Sub AddToList()
        If portList Is Nothing Then
            portList = New List(Of MyVote)
        End If

        portList.Add(Me)
    End Sub

    ''' <summary>
    ''' True as soon as any registered instance holds at least one vote; False when none do.
    ''' portList must already exist or the loop throws.
    ''' </summary>
    Private Shared Function IsVoteReceived() As Boolean
        For Each vote As MyVote In MyVote.portList
            If vote.VoteList.Count > 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Handles each online/offline report. State 1 marks the base connected, hands the connection
    ''' to the base manager and, when property raising is on, requests model info, which leads to
    ''' OnBaseProperties. State -3 while connected changes status only once no IDs remain. When
    ''' already disconnected, reports are ignored. Any other state for a positive ID removes it from
    ''' both lists, resets its properties flag and raises OnBaseDisconnect.
    ''' </summary>
    Private Sub BaseConnection_BaseOnLine(baseID As Integer, baseState As Integer)

        If baseState = 1 Then
            _baseConnected = True
            If Not connectedIDList.Contains(baseID) Then
                connectedIDList.Add(baseID)
            End If
            BaseStatus = Enums.BaseStatus.Connected
            ' The manager needs this connection before GetModelInfo below can reach the base.
            _baseManage.BaseConnection = _baseConnection

            If raiseOnBaseProperty Then
                _baseManage.GetModelInfo(baseID)
            End If

        ElseIf _status = Enums.BaseStatus.Connected And baseState = -3 And _baseConnected Then
            If connectedIDList.Count = 0 Then
                _baseConnected = False
                _status = Enums.BaseStatus.Disconnected
            End If
        ElseIf Not _baseConnected And _status = Enums.BaseStatus.Disconnected Then
            'ignore - do nothing
        ElseIf baseID > 0 Then
            ' A base that drops off line is also taken out of the enabled list, so keypad answers
            ' tagged with it are rejected from now on.
            If enabledIDList.Contains(baseID) Then enabledIDList.Remove(baseID)

            If connectedIDList.Contains(baseID) Then
                connectedIDList.Remove(baseID)
                If connectedIDList.Count = 0 Then
                    _status = Enums.BaseStatus.Disconnected
                End If

                ' Resetting the flag lets OnBaseProperties fire again when this base comes back on
                ' line.
                If basePropertiesEventRaisedDic.ContainsKey(baseID) Then
                    basePropertiesEventRaisedDic(baseID) = False
                End If
                RaiseEvent OnBaseDisconnect(baseID)
            End If
        End If

        ' Every report counts toward the sweep, whatever branch ran above: positive IDs once each,
        ' others as zero reports.
        If baseID > 0 Then
            If Not responseList.Contains(baseID) Then
                responseList.Add(baseID)
            End If

        Else
            countZero += 1
        End If

        ' Raises the reopen event once the sweep is complete: 8 distinct positive IDs, or more
        ' than 8 zero-ID reports, and only while armed. A report of base 8 coming on line never
        ' triggers it. For example, if bases 1 to 7 report and then base 8 reports state 1, the
        ' count is 8 but the raise waits for the next report. The 9th zero-ID report triggers it
        ' on its own.
        If (Not (baseID = 8 And baseState = 1)) AndAlso (((responseList.Count = 8) Or (countZero > 8)) AndAlso raiseReopenBaseConnection) Then
            countZero = 0
            raiseReopenBaseConnection = False
            RaiseEvent ReopenBaseConnection()
        End If

    End Sub

    ''' <summary>
    ''' Resets the sweep counters and opens the connection twice. The first open, with ID 0, runs
    ''' with the model info handlers detached, so model info raised during that call is not handled.
    ''' The second open uses the connected IDs joined by commas, for example "1,3", or 0 when none
    ''' are connected. Property raising is switched on between the two opens.
    ''' </summary>
    Private Sub OpenBaseConnection()
        countZero = 0
        responseList.Clear()

        RemoveHandler _baseManage.BaseModelInfo, BaseModelInfoDelegate
        RemoveHandler _baseManage.BaseModelInfoEx, BaseModelInfoExDelegate

        _baseConnection.Open(_baseConnectionMode, 0)

        AddHandler _baseManage.BaseModelInfo, BaseModelInfoDelegate
        AddHandler _baseManage.BaseModelInfoEx, BaseModelInfoExDelegate

        raiseOnBaseProperty = True

        If connectedIDList.Count > 0 Then
            _baseConnection.Open(_baseConnectionMode, String.Join(",", connectedIDList))
        Else
            _baseConnection.Open(_baseConnectionMode, 0)
        End If

    End Sub

    ''' <summary>
    ''' Stores the keypad ID range before re-raising, so later responses from this base are filtered
    ''' by it.
    ''' </summary>
    Private Sub BaseManage_BaseConfig(BaseID As Long, BaseChannel As Long, KeyIDMin As Long, KeyIDMax As Long, RFPower As Long)
        SetBaseKeypadIDRange(BaseID, KeyIDMin, KeyIDMax)
        RaiseEvent BaseConfig(BaseID, BaseChannel, KeyIDMin, KeyIDMax, RFPower)
    End Sub

    ''' <summary>
    ''' Maps base ID text to "min-max". A base with no entry yields an empty range, and
    ''' IsKeyPadWithinRange then returns False, so no OnKeypadResponse is raised for it until
    ''' BaseConfig arrives.
    ''' </summary>
    Dim _lstOfBaseKeypadIDRanges As Dictionary(Of String, String)
    ''' <summary>
    ''' Raises OnBaseProperties at most once per base while property raising is on. The base address
    ''' is fixed at 1, and the connected ID count is passed in the connection type slot. On TCP/IP
    ''' connections it then requests the base's IP, subnet and gateway.
    ''' </summary>
    Private Sub BaseManage_BaseModelInfo(BaseID As Long, HModel As Long, HVer As Long, SVer As Long, HSerial As String)

        If raiseOnBaseProperty Then
            If Not basePropertiesEventRaisedDic.ContainsKey(BaseID) Then
                basePropertiesEventRaisedDic.Add(BaseID, False)
            End If

            If Not basePropertiesEventRaisedDic(BaseID) Then
                RaiseEvent OnBaseProperties(_baseIP, BaseID, 1, HVer, SVer, HSerial, connectedIDList.Count, New PollingGroup)
                basePropertiesEventRaisedDic(BaseID) = True

                If _baseConnectionMode = MyVoteBaseType.TCPIP Then
                    GetEthernetBaseInfo(BaseID)
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as BaseManage_BaseModelInfo, but HVer arrives as text and is converted with CLng, and
    ''' software version is sent as 0. If the conversion throws, the exception is swallowed before
    ''' the flag is set, so the next report for that base tries again.
    ''' </summary>
    Private Sub BaseManage_BaseModelInfoEx(BaseID As Long, HModel As Long, HVer As String, SVer As String, HSerial As String)
        Try
            If raiseOnBaseProperty Then
                If Not basePropertiesEventRaisedDic.ContainsKey(BaseID) Then
                    basePropertiesEventRaisedDic.Add(BaseID, False)
                End If

                If Not basePropertiesEventRaisedDic(BaseID) Then
                    RaiseEvent OnBaseProperties(_baseIP, BaseID, 1, CLng(HVer), 0, HSerial, connectedIDList.Count, New PollingGroup)
                    basePropertiesEventRaisedDic(BaseID) = True

                    If _baseConnectionMode = MyVoteBaseType.TCPIP Then
                        GetEthernetBaseInfo(BaseID)
                    End If

                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Issues the three network queries in turn for one base.
    ''' </summary>
    Private Sub GetEthernetBaseInfo(BaseID As Integer)
        Me._baseManage.GetIPAddress(BaseID)
        Me._baseManage.GetSubnetMask(BaseID)
        Me._baseManage.GetGatewayAddress(BaseID)
    End Sub

    ''' <summary>
    ''' This and the handlers down to Hardware_KeyStatusHandler pass manager and monitor callbacks
    ''' through to this class's events without change.
    ''' </summary>
    Private Sub BaseManage_MatchStatus(KeyID As Long, HModel As Long, HVer As Long, SVer As Long, HSerial As String)
        RaiseEvent MatchStatus(KeyID, HModel, HVer, SVer, HSerial)
    End Sub

    Private Sub BaseManage_BaseSoftDog(BaseID As Long, UserPart1 As String, UserPart2 As String)
        RaiseEvent BaseSoftDog(BaseID, UserPart1, UserPart2)
    End Sub

    Private Sub BaseManage_ChannelEvaluate(BaseID As Long, ChannelNo As Long, RssiMax As Long, RssiAvg As Long)
        RaiseEvent ChannelEvaluate(BaseID, ChannelNo, RssiMax, RssiAvg)
    End Sub

    Private Sub BaseManage_BasicFeature(BaseID As Long, KeyReportMode As Long, KeyOffTime As Long, BackLightMode As Long, BuzzerMode As Long, CommitMode As Long)
        RaiseEvent BasicFeature(BaseID, KeyReportMode, KeyOffTime, BackLightMode, BuzzerMode, CommitMode)
    End Sub

    Private Sub BaseManage_BaseIPAddress(BaseID As Long, Address As String)
        RaiseEvent BaseIPAddress(BaseID, Address)
    End Sub

    Private Sub KeyManage_KeyConfig(KeyID As Long, OffTime As Long)
        RaiseEvent KeyConfig(KeyID, OffTime)
    End Sub

    Private Sub KeyManage_KeyModelInfo(KeyID As Long, HModel As Long, HVer As Long, SVer As Long, HSerial As String)
        RaiseEvent KeyModelInfo(KeyID, HModel, HVer, SVer, HSerial)
    End Sub

    Private Sub KeyManage_KeyCommTest(KeyID As Long, SendTimes As Long, ReceiveTimes As Long, BaseRSSI As Long, KeyRSSI As Long)
        RaiseEvent KeyCommTest(KeyID, SendTimes, ReceiveTimes, BaseRSSI, KeyRSSI)
    End Sub

    ''' <summary>
    ''' matchMode arrives as Long and is converted to the BaseMatchMode enum when raised.
    ''' </summary>
    Private Sub BaseManage_MatchMode(baseID As Long, matchMode As Long, baseName As String)
        RaiseEvent BaseAddConfig(baseID, matchMode, baseName)
    End Sub

    Private Sub BaseManage_AutoChannelChange(baseID As Long, channelNo As Long)
        RaiseEvent OnAutoChannelChanged(baseID, channelNo)
    End Sub

    Private Sub BaseManage_ChannelInterference(baseID As Long, channelNo As Long)
        RaiseEvent OnInterferenceDetected(baseID, channelNo)
    End Sub

    Private Sub Hardware_KeyStatusHandler(ByVal BaseTag As String, ByVal KeyID As Long, ByVal InputStatus As Long, ByVal ChargeStatus As Long, ByVal BatteryVoltage As Double, ByVal RfIntensity As Long)
        RaiseEvent OnKeyStatusEvent(BaseTag, KeyID, InputStatus, ChargeStatus, BatteryVoltage, RfIntensity)
    End Sub

#End Region

#Region " Base Functions "

    ''' <summary>
    ''' Does nothing when no base manager exists yet.
    ''' </summary>
    Public Sub AutoChannelChange(baseID As Long)
        If _baseManage IsNot Nothing Then _baseManage.AutoChangeChannel(baseID)
    End Sub

    ''' <summary>
    ''' The keypad methods below create the keypad manager on first use. Most of them rebind it to
    ''' the current connection on every call before sending the command.
    ''' </summary>
    Public Sub KeypadRemoteOff(KeyID As Long)
        If _keypadManage Is Nothing Then
            _keypadManage = New KeypadManage
        End If
        _keypadManage.BaseConnection = _baseConnection
        _keypadManage.RemoteOff(KeyID)
    End Sub

    Public Sub KeypadGetConfig()
        If _keypadManage Is Nothing Then
            _keypadManage = New KeypadManage
        End If
        _keypadManage.BaseConnection = _baseConnection
        _keypadManage.GetConfig()
    End Sub

    ''' <summary>
    ''' Binds the connection only when the manager has none, so an earlier binding is kept.
    ''' </summary>
    Public Sub KeypadSetConfig(KeyID As Long, OffTime As Long)
        If _keypadManage Is Nothing Then
            _keypadManage = New KeypadManage
        End If

        If _keypadManage.BaseConnection Is Nothing Then
            _keypadManage.BaseConnection = _baseConnection
        End If

        _keypadManage.SetConfig(KeyID, OffTime)
    End Sub

    Public Sub KeypadGetModelInfo()
        If _keypadManage Is Nothing Then
            _keypadManage = New KeypadManage
        End If

        If _keypadManage.BaseConnection Is Nothing Then
            _keypadManage.BaseConnection = _baseConnection
        End If

        _keypadManage.GetModelInfo()
    End Sub

    Public Function KeypadStartCommTest(KeyID As Long) As String
        If _keypadManage Is Nothing Then
            _keypadManage = New KeypadManage
        End If
        _keypadManage.BaseConnection = _baseConnection
        Return _keypadManage.StartCommTest(KeyID)
    End Function

    Public Function KeypadStopCommTest() As String
        If _keypadManage Is Nothing Then
            _keypadManage = New KeypadManage
        End If
        _keypadManage.BaseConnection = _baseConnection
        Return _keypadManage.StopCommTest
    End Function

    Public Sub KeypadShowKeyInfo(KeyID As Long, ShowMode As Long)
        If _keypadManage Is Nothing Then
            _keypadManage = New KeypadManage
        End If

        _keypadManage.BaseConnection = _baseConnection
        ' Late-bound call through Object, resolved at run time; it throws MissingMemberException
        ' if the manager has no such member.
        CObj(_keypadManage).KeypadShowKeyInfo(KeyID, ShowMode)

    End Sub

    ''' <summary>
    ''' The base methods below follow one pattern: create the manager on first use, rebind it to the
    ''' current connection, then forward the call.
    ''' </summary>
    Public Sub GetBasicFeature(baseID As String)
        If _baseManage Is Nothing Then
            _baseManage = New BaseManage
        End If

        _baseManage.BaseConnection = _baseConnection
        _baseManage.GetBasicFeature(baseID)
    End Sub

    Public Sub SetBasicFeature(baseID As String, KeyReportMode As Long, KeyOffTime As Long, BackLightMode As Long, BuzzerMode As Long, CommitMode As Long)
        If _baseManage Is Nothing Then
            _baseManage = New BaseManage
        End If

        _baseManage.BaseConnection = _baseConnection
        _baseManage.SetBasicFeature(baseID, KeyReportMode, KeyOffTime, BackLightMode, BuzzerMode, CommitMode)
    End Sub

    Public Sub GetConfig(baseID As String)
        If _baseManage Is Nothing Then
            _baseManage = New BaseManage
        End If

        _baseManage.BaseConnection = _baseConnection
        _baseManage.GetConfig(baseID)
    End Sub

    ''' <summary>
    ''' The new base ID must be 1 to 8, matching the eight-base sweep; any other value, such as 0 or
    ''' 9, sends nothing and reports nothing.
    ''' </summary>
    Public Sub SetConfig(BaseID As Long, BaseNewID As Long, BaseChannel As Long, KeyIDMin As Long, KeyIDMax As Long, RFPower As Long)
        If (BaseNewID > 0 AndAlso BaseNewID <= 8) Then
            If _baseManage Is Nothing Then
                _baseManage = New BaseManage
            End If

            _baseManage.BaseConnection = _baseConnection
            _baseManage.SetConfig(BaseID, BaseNewID, BaseChannel, KeyIDMin, KeyIDMax, RFPower)
        End If
    End Sub

    Public Sub GetModelInfo(baseID As String)
        If _baseManage Is Nothing Then
            _baseManage = New BaseManage
        End If

        _baseManage.BaseConnection = _baseConnection
        _baseManage.GetModelInfo(baseID)
    End Sub

    ''' <summary>
    ''' CInt throws on non-numeric ID text before anything is sent.
    ''' </summary>
    Public Function StartMatch(baseID As String) As Boolean
        If _baseManage Is Nothing Then
            _baseManage = New BaseManage
        End If
        _baseManage.BaseConnection = _baseConnection
        Return _baseManage.StartMatch(CInt(baseID))
    End Function

    Public Function StopMatch() As Boolean
        If _baseManage Is Nothing Then
            _baseManage = New BaseManage
        End If
        _baseManage.BaseConnection = _baseConnection
        Return _baseManage.StopMatch()
    End Function

    Public Sub GetSoftDog(baseID As String, Password As String)
        If _baseManage Is Nothing Then
            _baseManage = New BaseManage
        End If
        _baseManage.BaseConnection = _baseConnection
        _baseManage.GetSoftDog(CInt(baseID), Password)
    End Sub

    Public Sub SetSoftDog(baseID As String, Password As String, UserPart1 As String, UserPart2 As String)
        If _baseManage Is Nothing Then
            _baseManage = New BaseManage
        End If
        _baseManage.BaseConnection = _baseConnection
        _baseManage.SetSoftDog(baseID, Password, UserPart1, UserPart2)
    End Sub

    Public Function StartChannelEvaluate(baseID As String) As Boolean
        If _baseManage Is Nothing Then
            _baseManage = New BaseManage
        End If
        _baseManage.BaseConnection = _baseConnection
        Return _baseManage.StartChannelEvaluate(CInt(baseID))
    End Function

    Public Sub StopChannelEvaluate()
        If _baseManage Is Nothing Then
            _baseManage = New BaseManage
        End If
        _baseManage.BaseConnection = _baseConnection
        _baseManage.StopChannelEvaluate()
    End Sub

    Public Sub GetIPAddress(baseID As String)
        If _baseManage Is Nothing Then
            _baseManage = New BaseManage
        End If
        _baseManage.BaseConnection = _baseConnection
        _baseManage.GetIPAddress(baseID)
    End Sub

    Public Sub SetIPAddress(baseID As String, newBaseIP As String)
        If _baseManage Is Nothing Then
            _baseManage = New BaseManage
        End If
        _baseManage.BaseConnection = _baseConnection
        _baseManage.SetIPAddress(baseID, newBaseIP)
    End Sub

    Public Sub SetMatchMode(baseID As Long, matchMode As BaseMatchMode, baseName As String)
        If _baseManage Is Nothing Then
            _baseManage = New BaseManage
        End If
        _baseManage.BaseConnection = _baseConnection
        _baseManage.SetAddConfig(baseID, matchMode, baseName)
    End Sub

    Public Sub GetMatchMode(baseID As Long)
        If _baseManage Is Nothing Then
            _baseManage = New BaseManage
        End If
        _baseManage.BaseConnection = _baseConnection
        _baseManage.GetAddConfig(baseID)
    End Sub


    ''' <summary>
    ''' Opens with the mode and base ID stored earlier by the three-argument Connect or ConnectAll.
    ''' It returns False when the connection object or ID is missing, and for TCP/IP when no IP is
    ''' stored. It arms the one-shot reopen event.
    ''' </summary>
    Public Function Connect() As Boolean Implements IBase.Connect
        Dim val As Boolean = False
        raiseReopenBaseConnection = True
        If _baseConnection IsNot Nothing AndAlso _baseID IsNot Nothing Then
            _baseConnected = True
            If _baseConnectionMode = MyVoteBaseType.TCPIP Then
                If _baseIP Is Nothing Then
                    val = False
                Else
                    _baseConnection.BaseIP = _baseIP
                    _baseConnection.Open(_baseConnectionMode, _baseID)
                    val = True
                End If
            Else
                _baseConnection.Open(_baseConnectionMode, _baseID)
                val = True
            End If
        End If
        Return val
    End Function


    ''' <summary>
    ''' Adds one base to the connected list and asks for a reopen; an ID already in the list changes
    ''' nothing.
    ''' </summary>
    Public Sub Connect(baseID As String)
        If connectedIDList.Contains(baseID) Then Return

        connectedIDList.Add(baseID)
        RaiseEvent ReopenBaseConnection()
    End Sub

    ''' <summary>
    ''' Starts a fresh connection sweep. It clears the per-base property flags and connected IDs and
    ''' turns off property raising, so on-line reports during this sweep do not request model info.
    ''' The counters are reset and the reopen event is armed before the open.
    ''' </summary>
    Public Sub ConnectAll(baseID As String)
        raiseOnBaseProperty = False
        raiseReopenBaseConnection = True
        countZero = 0
        _baseID = baseID

        basePropertiesEventRaisedDic.Clear()

        connectedIDList.Clear()

        _baseConnection.Open(_baseConnectionMode, _baseID)
    End Sub

    ''' <summary>
    ''' The three handlers below tag each captured network address as "Gateway", "Ip" or "Subnet" in
    ''' one shared event.
    ''' </summary>
    Private Sub GatewayAddressCaptured(ByVal BaseId As Integer, ByVal address As String)
        RaiseEvent EthernetbaseInfoEvent("Gateway", BaseId, address)
    End Sub
    Private Sub IpAddressCaptured(ByVal BaseId As Integer, ByVal address As String)
        RaiseEvent EthernetbaseInfoEvent("Ip", BaseId, address)
    End Sub
    Private Sub SubnetAddressCaptured(ByVal BaseId As Integer, ByVal address As String)
        RaiseEvent EthernetbaseInfoEvent("Subnet", BaseId, address)
    End Sub

    ''' <summary>
    ''' Stores mode, base ID and IP, reuses an existing connection object, and opens it. It returns
    ''' True whatever the open does; with no As clause the result is typed Object.
    ''' </summary>
    Public Function Connect(baseConnectionMode As Enums.MyVoteBaseType, baseID As String, baseIP As String)
        _baseConnectionMode = baseConnectionMode
        _baseID = baseID
        _baseIP = baseIP
        _baseConnected = True

        If _baseConnection Is Nothing Then
            _baseConnection = New BaseConnection
        End If
        _baseConnection.Open(_baseConnectionMode, _baseID)
        Return True
    End Function

    ''' <summary>
    ''' Stops any running question before marking the base disconnected; the connection itself stays
    ''' open until CloseBaseConnection. Errors are swallowed.
    ''' </summary>
    Public Sub DisConnect() Implements IBase.DisConnect
        Try
            SendClosePollingMessageToBase()
            _baseConnected = False
            BaseStatus = Enums.BaseStatus.Disconnected
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Resets the base's property flag so it reports again later, and requests a reopen only when
    ''' the ID was actually connected.
    ''' </summary>
    Public Sub DisConnect(baseID As String)
        If basePropertiesEventRaisedDic.ContainsKey(baseID) Then
            basePropertiesEventRaisedDic(baseID) = False
        End If

        If connectedIDList.Contains(baseID) Then
            connectedIDList.Remove(baseID)
            RaiseEvent ReopenBaseConnection()
        End If
    End Sub


    ''' <summary>
    ''' Clears the stored on-line delegate, then closes; _baseConnection must already exist.
    ''' </summary>
    Public Sub CloseBaseConnection()
        BaseConnectionDelegate = Nothing
        _baseConnection.Close()
    End Sub

    ''' <summary>
    ''' Detaches the stored handlers from each manager that exists and sets most delegate fields to
    ''' Nothing.
    ''' </summary>
    Private Sub RemoveHandlers()

        If _baseConnection IsNot Nothing Then
            RemoveHandler _baseConnection.BaseOnLine, BaseConnectionDelegate
        End If

        If _baseManage IsNot Nothing Then
            RemoveHandler _baseManage.BaseConfig, BaseConfigDelegate
            RemoveHandler _baseManage.BaseModelInfo, BaseModelInfoDelegate
            RemoveHandler _baseManage.BaseModelInfoEx, BaseModelInfoExDelegate
            RemoveHandler _baseManage.BasicFeature, BasicFeatureDelegate
            RemoveHandler _baseManage.MatchStatus, MatchStatusDelegate
            RemoveHandler _baseManage.BaseAddConfig, BaseMatchModeDelegate

            BaseConfigDelegate = Nothing
            BaseModelInfoDelegate = Nothing
            BaseModelInfoExDelegate = Nothing
            BasicFeatureDelegate = Nothing
            MatchStatusDelegate = Nothing
            BaseMatchModeDelegate = Nothing
        End If

        If _keypadManage IsNot Nothing Then
            RemoveHandler _keypadManage.KeyConfig, KeyConfigDelegate
            RemoveHandler _keypadManage.KeyModelInfo, KeyModelInfoDelegate
            KeyConfigDelegate = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Enables every connected base. The question object and the Enabled status are set only when a
    ''' question type has been chosen.
    ''' </summary>
    Public Sub Enable() Implements IBase.Enable
        enabledIDList.Clear()

        For Each ID As String In connectedIDList
            enabledIDList.Add(ID)
        Next

        If _isQuestionTypeSet Then
            EnableQuestionType()
            BaseStatus = Enums.BaseStatus.Enabled
        End If
    End Sub

    ''' <summary>
    ''' Enables one base only if it is connected and not yet enabled. Status becomes Enabled when
    ''' the counts match: with bases 1 and 2 connected, Enable("1") leaves 1 of 2, and Enable("2")
    ''' makes it 2 of 2.
    ''' </summary>
    Public Sub Enable(BaseID As String)

        If Not enabledIDList.Contains(BaseID) And connectedIDList.Contains(BaseID) Then
            enabledIDList.Add(BaseID)
            EnableQuestionType()
        End If

        If enabledIDList.Count = connectedIDList.Count AndAlso BaseStatus <> Enums.BaseStatus.Enabled Then
            BaseStatus = Enums.BaseStatus.Enabled
        End If

    End Sub

    ''' <summary>
    ''' Clears every enabled base, so all keypad handlers reject answers from now on.
    ''' </summary>
    Public Sub Disable() Implements IBase.Disable
        enabledIDList.Clear()

        DisableQuestionType()
        BaseStatus = Enums.BaseStatus.Disabled
    End Sub

    ''' <summary>
    ''' The question object is disabled only when the last enabled base is removed.
    ''' </summary>
    Public Sub Disable(BaseID As String)
        If enabledIDList.Contains(BaseID) Then
            enabledIDList.Remove(BaseID)
        End If

        If enabledIDList.Count = 0 Then
            DisableQuestionType()
            BaseStatus = Enums.BaseStatus.Disabled
        End If
    End Sub

    ''' <summary>
    ''' Each setter builds a fresh question object bound to the current connection, so no settings
    ''' carry over from an earlier object of the same type.
    ''' </summary>
    Public Sub SetQuestionTypeToSignIn(signINMode As Enums.SignInMode, startMode As Enums.StartMode)
        If _baseConnected Then
            ResetPreviousQuestionType(Enums.QuestionType.SignIn)
            signIn = New SignIn
            signIn.Let_BaseConnection(_baseConnection)
            signIn.Mode = signINMode
            signIn.StartMode = startMode

            _isQuestionTypeSet = True
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other setters, this one does not check the connected flag.
    ''' </summary>
    Public Sub SetQuestionTypeToChoices(startMode As Enums.StartMode, lessEnabled As Enums.LessEnabled, modifyMode As Enums.ModifyMode, optionMode As Enums.OptionsMode, secracyMode As Enums.SecrecyMode, maxOption As Integer, optionalN As Integer)
        ResetPreviousQuestionType(Enums.QuestionType.Choices)
        choices = New Choices
        choices.Let_BaseConnection(_baseConnection)

        choices.LessEnabled = lessEnabled
        choices.Options = maxOption
        choices.ModifyMode = modifyMode
        choices.OptionsMode = optionMode
        choices.SecrecyMode = secracyMode
        choices.OptionalN = optionalN
        choices.StartMode = startMode
        _isQuestionTypeSet = True
    End Sub

    Public Sub SetQuestionTypeToTrueFalse(trueFalseMode As Enums.TrueFalseMode, startMode As Enums.StartMode, modifyMode As Enums.ModifyMode, secracyMode As Enums.SecrecyMode)
        If _baseConnected Then
            ResetPreviousQuestionType(Enums.QuestionType.TrueFalse)
            trueFalse = New TrueFalse
            trueFalse.Let_BaseConnection(_baseConnection)

            trueFalse.Mode = trueFalseMode
            trueFalse.ModifyMode = modifyMode
            trueFalse.SecrecyMode = secracyMode
            trueFalse.StartMode = startMode

            _isQuestionTypeSet = True
        End If
    End Sub

    Public Sub SetQuestionTypeToGrade(startMode As Enums.StartMode, modifyMode As Enums.ModifyMode, secracyMode As Enums.SecrecyMode, numericalGrade As Integer)
        If _baseConnected Then
            ResetPreviousQuestionType(Enums.QuestionType.Grade)
            grade = New Grade
            grade.Let_BaseConnection(_baseConnection)

            grade.NumericalGrade = numericalGrade
            grade.StartMode = startMode
            grade.ModifyMode = modifyMode
            grade.SecrecyMode = secracyMode

            _isQuestionTypeSet = True
        End If
    End Sub

    ''' <summary>
    ''' The two optional counts are swapped before use, and the value that arrived as optionalN is
    ''' then capped at 10. For example, optionalN 12 with optionalCount 3 gives OptionalN 3 and
    ''' OptionalCount 10.
    ''' </summary>
    Public Sub SetQuestionTypeToSequence(startMode As Enums.StartMode, lessEnabled As Enums.LessEnabled, modifyMode As Enums.ModifyMode, optionMode As Enums.OptionsMode, secracyMode As Enums.SecrecyMode, optionalN As Integer, optionalCount As Integer)
        If _baseConnected Then
            Dim swapValue As Integer
            swapValue = optionalCount
            optionalCount = optionalN
            optionalN = swapValue

            ResetPreviousQuestionType(Enums.QuestionType.Sequence)
            sequence = New Sequence
            optionalCount = IIf(optionalCount > 10, 10, optionalCount)
            sequence.Let_BaseConnection(_baseConnection)
            sequence.ModifyMode = modifyMode
            sequence.OptionalN = optionalN
            sequence.StartMode = startMode
            sequence.OptionsMode = optionMode
            sequence.LessEnabled = lessEnabled
            sequence.SecrecyMode = secracyMode
            sequence.OptionalCount = optionalCount

            _isQuestionTypeSet = True
        End If
    End Sub

    Public Sub SetQuestionTypeToNumber(numberMode As Enums.NumberMode, startMode As Enums.StartMode, modifyMode As Enums.ModifyMode, secracyMode As Enums.SecrecyMode, min As Integer, max As Integer, defaultN As Integer)
        If _baseConnected Then
            ResetPreviousQuestionType(Enums.QuestionType.Number)
            number = New Number
            number.Let_BaseConnection(_baseConnection)
            number.Min = min
            number.Max = max
            number.Mode = numberMode
            number.ModifyMode = modifyMode
            number.SecrecyMode = secracyMode
            number.StartMode = startMode
            number.Default = defaultN

            _isQuestionTypeSet = True
        End If
    End Sub

    Public Sub SetQuestionTypeToRushAnswer(startMode As Enums.StartMode)
        If _baseConnected Then
            ResetPreviousQuestionType(Enums.QuestionType.RushAnswer)
            rushAnswer = New RushAnswer
            rushAnswer.Let_BaseConnection(_baseConnection)
            rushAnswer.StartMode = startMode

            _isQuestionTypeSet = True
        End If
    End Sub

    ''' <summary>
    ''' Saves the key ID and text on this instance, because StartQuestionType passes them to the
    ''' message object's Start.
    ''' </summary>
    Public Sub SetQuestionTypeToMessage(startMode As Enums.StartMode, messageKeyID As String, messageTxt As String)
        If _baseConnected Then
            ResetPreviousQuestionType(Enums.QuestionType.Message)
            Me.messageKeyID = messageKeyID
            Me.messageTxt = messageTxt
            message = New Message
            message.Let_BaseConnection(_baseConnection)

            _isQuestionTypeSet = True
        End If
    End Sub

    ''' <summary>
    ''' Unless disconnected, it enables the question object and marks the base Enabled. It then sets
    ''' the shared session ID, which every later keypad response carries, and starts the question.
    ''' When disconnected, nothing is started and the polling flag is unchanged.
    ''' </summary>
    Public Sub SendOpenPollingMessageToBase(maxValidAnswerNumber As Integer, slideIndex As String) Implements IBase.SendOpenPollingMessageToBase
        If BaseStatus <> Enums.BaseStatus.Disconnected Then
            BaseStatus = Enums.BaseStatus.Connected
            EnableQuestionType()
            BaseStatus = Enums.BaseStatus.Enabled
        End If

        If BaseStatus = Enums.BaseStatus.Enabled Then
            Config.SessionID = slideIndex
            StartQuestionType(maxValidAnswerNumber)
            _isPollingOpened = True
        End If
    End Sub

    ''' <summary>
    ''' Stopping is attempted even when no question is running; StopQuestionType skips the work when
    ''' no type is set.
    ''' </summary>
    Public Sub SendClosePollingMessageToBase() Implements IBase.SendClosePollingMessageToBase
        StopQuestionType()
        _isPollingOpened = False
    End Sub

    Public Sub RequestBaseInformation() Implements IBase.RequestBaseInformation

    End Sub

    ''' <summary>
    ''' Requires the base manager to exist already; the answer comes back through the model info
    ''' handlers.
    ''' </summary>
    Public Sub RequestBaseInformation(baseID As String)
        _baseManage.GetModelInfo(baseID)
    End Sub

    Public Sub SetBaseIdentificationProperties(baseID As String, baseAddress As String) Implements IBase.SetBaseIdentificationProperties

    End Sub

    Public Sub SetGroups(objPollingGroup As PollingGroup) Implements IBase.SetGroups

    End Sub

    ''' <summary>
    ''' Creates a sign-in object if none exists so background sign-in can be stopped on its own. It
    ''' returns False without a connection.
    ''' </summary>
    Public Function ExitBackgroundSignin() As Boolean
        If signIn Is Nothing Then
            signIn = New SignIn
        End If

        If _baseConnection IsNot Nothing Then
            signIn.BaseConnection = _baseConnection
            signIn.StopBackgroundSignIn()
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Stores or overwrites the range as text; for example, 1 and 200 become "1-200".
    ''' </summary>
    Private Sub SetBaseKeypadIDRange(ByVal BaseId As String, Optional ByVal KeyIDMin As Long = 1, Optional ByVal KeyIDMax As Long = 200)
        Try
            If _lstOfBaseKeypadIDRanges.ContainsKey(BaseId) Then
                _lstOfBaseKeypadIDRanges(BaseId) = String.Format("{0}-{1}", KeyIDMin, KeyIDMax)
            Else
                _lstOfBaseKeypadIDRanges.Add(BaseId, String.Format("{0}-{1}", KeyIDMin, KeyIDMax))
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Function GetBaseKeypadIDRange(ByVal BaseId As String) As String
        Dim keyIDRange As String = String.Empty
        Try
            If _lstOfBaseKeypadIDRanges.ContainsKey(BaseId) Then
                keyIDRange = _lstOfBaseKeypadIDRanges(BaseId)
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return keyIDRange
    End Function

    ''' <summary>
    ''' Bounds are inclusive. With "10-50", key 25 gives True and key 60 gives False. An unknown
    ''' base gives "", and CLng of that throws, which is caught, so the result is False.
    ''' </summary>
    Private Function IsKeyPadWithinRange(ByVal BaseId As String, ByVal KeyID As Long) As Boolean
        Try
            Dim keyIDRange As String = GetBaseKeypadIDRange(BaseId)
            Dim arrRange() As String = keyIDRange.Split("-")

            If (KeyID >= CLng(arrRange(0))) AndAlso (KeyID <= CLng(arrRange(1))) Then
                Return True 'keyID within range
            End If
        Catch ex As Exception
        End Try
        Return False 'keyID out of range
    End Function

    ''' <summary>
    ''' Raises the response only when the keypad address lies inside the stored range for this base;
    ''' the Long base ID is turned into text for the lookup.
    ''' </summary>
    Private Sub RaiseKeypadResponse_Event(ByVal sessionID As String, ByVal port As String, ByVal baseID As Long, ByVal baseAddress As Long, ByVal keypadAddress As Long, ByVal keypadSerialNumber As Long, _
                               ByVal timeStamp As Long, ByVal batteryLevel As Long, ByVal firmwareVersionMajor As Long, ByVal firmwareVersionMinor As Long, _
                               ByVal selectedOption As String)
        Try
            If (IsKeyPadWithinRange(baseID, keypadAddress)) Then 'Raise KeypadResponse Event only if keypadAddress within given range
                RaiseEvent OnKeypadResponse(sessionID, port, baseID, baseAddress, keypadAddress, keypadSerialNumber, _
                                timeStamp, batteryLevel, firmwareVersionMajor, firmwareVersionMinor, _
                                selectedOption)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

End Class
