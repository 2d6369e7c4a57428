' Coordinates polling bases of several kinds behind one controller: serial ports, IP addresses,
' and two shared objects (MyVote and Enjoy) that each serve many bases. It also keeps one growing
' list of keypad responses, divided into polls. GetBaseType classifies an address string and
' routes connect, enable, disable and disconnect calls by that class. Connected objects live in
' _baseDictionary, while _baseList records what each base has reported, its licence and its
' enabled flag. Hardware events return through private handlers that update this state and
' re-raise public events. A discovery cycle starts in ConnectAllBases and ends with
' HardwareInitializationComplete, and a poll opened by an OpenPolling overload must be closed by
' ClosePolling before its responses are stored as a Marker and can be written to XML.
Imports System.Threading
Imports System.IO.Ports
Imports System.Reflection

Public Class BaseController

#Region "Variables Declaration"

#Region "Private Variables"
    ''' <summary>
    ''' Shared by every instance; SendMessage sets it True each time it writes a probe message to a
    ''' serial port.
    ''' </summary>
    Public Shared isPVCConnectCalled As Boolean = False
    ''' <summary>
    ''' Shared by every instance; ConnectAllProVoteBases stores the serial port currently being
    ''' probed here just before it opens the probe connection.
    ''' </summary>
    Public Shared portName As String = String.Empty
    ''' <summary>
    ''' Declared as Object but tested as a Boolean in ConnectAllProVoteBases, where it decides
    ''' whether a probed port gets a real base object. It is shared by every instance and is put
    ''' back to True after each port, so a value set during one probe affects only that port.
    ''' </summary>
    Public Shared isDetectedBasePVC As Object = True
    ''' <summary>
    ''' Background thread running hardwareInitializationThreadSub;
    ''' HardwareInitializationCompleteCheckSub aborts it once the completion event has been raised.
    ''' </summary>
    Private hardwareInitializationThread As Thread
    ''' <summary>
    ''' Dictionary key for the single MyVote object, used in place of a port address; methods given
    ''' a MyVote base ID look up this key and pass the ID to the object.
    ''' </summary>
    Private Const MYVOTE_KEY As String = "MyVoteKey"
    ''' <summary>
    ''' Dictionary key for the single Enjoy object; Enjoy addresses are passed to that object rather
    ''' than used as keys.
    ''' </summary>
    Private Const ENJOY_KEY As String = "EnjoyKey"
    ''' <summary>
    ''' Milliseconds the timeout thread waits before forcing completion; with its 100 ms step that
    ''' is 150 sleeps of 100 ms.
    ''' </summary>
    Private Const _hardwareInitializationTimeOut As Integer = 15000
    ''' <summary>
    ''' Kept after disconnects and reused: InstantiateMyVoteObject creates a new MyVote only while
    ''' this is Nothing.
    ''' </summary>
    Private myVoteBaseObj As MyVote
    ''' <summary>
    ''' Kept after disconnects and reused in the same way by InstantiateEnjoyObject.
    ''' </summary>
    Private enjoyBaseObj As Enjoy
    Private licensingObj As Licensing
    Private pollingGroupsDictionaryObject As New Dictionary(Of String, PollingGroup)
    ''' <summary>
    ''' Connected base objects. Serial and Ethernet bases are keyed by their own port name or IP
    ''' address; the MyVote and Enjoy objects sit under MYVOTE_KEY and ENJOY_KEY and each stand for
    ''' many bases. The connect methods add entries inside a SyncLock on this dictionary.
    ''' </summary>
    Private _baseDictionary As New Dictionary(Of String, IBase)
    ''' <summary>
    ''' One entry per base address that has reported its properties, holding serial number, licence,
    ''' connected and enabled flags. ConnectAllBases clears it, so it holds only what was reported
    ''' since the last discovery cycle began.
    ''' </summary>
    Private _baseList As New List(Of Base)
    ''' <summary>
    ''' MyVote property reports counted in the current cycle; compared with the base count carried
    ''' by each MyVote report.
    ''' </summary>
    Private _myVoteBaseCounter As Integer = 0
    ''' <summary>
    ''' ProVote property reports counted in the current cycle; compared with _proVoteBaseConnected.
    ''' </summary>
    Private _proVoteBaseCounter As Integer = 0
    ''' <summary>
    ''' Number of serial ports found when ConnectAllBases ran, used as the ProVote completion
    ''' target.
    ''' </summary>
    Private _proVoteBaseConnected As Integer = 0
    ''' <summary>
    ''' Enjoy property reports counted in the current cycle; Port_OnBaseDisconnectEnjoy lowers it
    ''' for each licensed base that goes away.
    ''' </summary>
    Private _enjoyVoteBaseCounter As Integer = 0
    ''' <summary>
    ''' Completion target for Enjoy, taken from the PollingMode value of each Enjoy report.
    ''' </summary>
    Private _enjoyVoteBaseConnected As Integer = 0
    ''' <summary>
    ''' Per-family completion flags; the completion event needs all three True at the same time.
    ''' </summary>
    Private _myVoteInitializationComplete As Boolean = False
    Private _proVoteInitializationComplete As Boolean = False
    Private _enjoyVoteInitializationComplete As Boolean = False
    ''' <summary>
    ''' True from ConnectAllBases until the completion event fires. While False, property reports
    ''' are not counted and the timeout thread finishes without acting.
    ''' </summary>
    Private _raiseHardwareInitializationComplete As Boolean = False
    ''' <summary>
    ''' Every accepted keypad response, in arrival order. Within this class it only grows or is
    ''' cleared whole by ClearAllResponses, which keeps the OffSet and Count of each stored Marker
    ''' pointing at the right items.
    ''' </summary>
    Private _responseList As New List(Of Response)
    ''' <summary>
    ''' Start index for the after-marker reads; SetResponseMarker and GetResponses with SetMarker
    ''' move it.
    ''' </summary>
    Private _responseListMarker As Integer = 0
    ''' <summary>
    ''' Poll ID mapped to the response ranges recorded each time that poll was closed. An ID appears
    ''' here only after its first ClosePolling, and this is what the ID-taking OpenPolling overloads
    ''' check.
    ''' </summary>
    Private _pollDictionary As New Dictionary(Of String, List(Of Marker))
    ''' <summary>
    ''' ID of the poll most recently opened while bases were present; GetResponses without an ID
    ''' reads this poll.
    ''' </summary>
    Private _currentPollID As String = String.Empty
    ''' <summary>
    ''' Index in _responseList where the currently open poll's responses begin.
    ''' </summary>
    Private _currentPollMarker As Integer = 0
    ''' <summary>
    ''' True between an open and ClosePolling; CheckPollingOpen refuses a second open while it is
    ''' set and CanWriteXML returns -2.
    ''' </summary>
    Private _isPollingOpened As Boolean = False
    ''' <summary>
    ''' End index captured by GetResponsesAfterMarker, which SetResponseMarker later copies into
    ''' _responseListMarker.
    ''' </summary>
    Private _lastResponseMarkerIndex As Integer = 0
    ''' <summary>
    ''' End index of the previous GetResponses call with SetMarker; the next such call starts no
    ''' earlier than this.
    ''' </summary>
    Private _lastResponseIndex As Integer = 0
    ''' <summary>
    ''' Question settings per poll ID, saved on every open so OpenPolling(pollID) can reopen a poll
    ''' with the same question type.
    ''' </summary>
    Private _pollQuestionDictionary As New Dictionary(Of String, QuestionTypes.Question)
    Private objPortManager As SerialPortManager
    ''' <summary>
    ''' Probe objects used by ConnectAllProVoteBases; each port gets a new manager and comm object
    ''' built on the same DTO, and SendMessage writes through objSerialPortManager.
    ''' </summary>
    Private objSerialPortManager As SerialPortComm
    Private objSerialPort As New SerialPort()
    Private objdto As New DTOSerialBaseProperties()
    Private _IsAccessible As Boolean = True
    ''' <summary>
    ''' Counts each response accepted since the poll was last opened; demo mode stops storing
    ''' responses once it reaches _responsesLimit.
    ''' </summary>
    Private _distinctKeypadsCountInResponses As Integer = 0
    ''' <summary>
    ''' Set only by the first constructor; turns on the per-poll response cap in
    ''' Port_OnKeypadResponse.
    ''' </summary>
    Private _isDemoMode As Boolean = False
    Private _responsesLimit As Integer
#End Region

#Region "Public Variables"

#Region "Events"
    ''' <summary>
    ''' Raised only for licensed bases. For MyVote and Enjoy reports pollingMode arrives as 0,
    ''' because the handler takes the incoming value as a base count and zeroes it.
    ''' </summary>
    Public Event OnBaseProperties(ByVal portName As String, ByVal baseID As Long, ByVal baseAddress As Long, ByVal baseFirmwareMajor As Long, ByVal baseFirmwareMinor As Long, ByVal baseSerialNumber As String, ByVal pollingMode As Long, ByRef pollingGroups As PollingGroup)
    Public Event EthernetbaseInfoEvent(ByVal type As String, ByVal BaseId As Integer, ByVal address As String)
    ''' <summary>
    ''' Raised inside the SyncLock on _responseList after the response is stored, so handlers run
    ''' while other threads adding responses wait.
    ''' </summary>
    Public Event OnKeypadResponse(ByVal sessionID As String, ByVal portAddress As String, ByVal baseID As Long, ByVal baseAddress As Long, ByVal keypadAddress As Long, ByVal keypadSerialNumber As Long, ByVal timeStamp As Long, ByVal batteryLevel As Long, ByVal firmwareVersionMajor As Long, ByVal firmwareVersionMinor As Long, ByVal selectedOption As String)
    ''' <summary>
    ''' For serial and MyVote bases baseSerial is String.Empty unless the base is in _baseList and
    ''' licensed; Enjoy disconnects pass on the serial they received.
    ''' </summary>
    Public Event OnBaseDisconnect(ByVal baseID As Long, ByVal baseSerial As String)

    ''' <summary>
    ''' Raised once per ConnectAllBases cycle with the number of licensed bases in _baseList and the
    ''' total number of entries.
    ''' </summary>
    Public Event HardwareInitializationComplete(ByVal numberOfEnabledBases As Integer, ByVal numberOfDetectedBases As Integer)
    Public Event BaseConfig(ByVal BaseID As Long, ByVal BaseChannel As Long, ByVal KeyIDMin As Long, ByVal KeyIDMax As Long, ByVal RFPower As Long)
    Public Event BasicFeature(ByVal baseID As Long, ByVal keyReportMode As Long, ByVal keyOffTime As Long, ByVal backLightMode As Long, ByVal buzzerMode As Long, ByVal commitMode As Long)
    Public Event MatchStatus(ByVal KeyID As Long, ByVal HModel As Long, ByVal HVer As Long, ByVal SVer As Long, ByVal HSerial As String)
    Public Event KeyConfig(ByVal KeyID As Long, ByVal OffTime As Long)
    Public Event KeyModelInfo(ByVal KeyID As Long, ByVal HModel As Long, ByVal HVer As Long, ByVal SVer As Long, ByVal HSerial As String)
    Public Event BaseAddConfig(ByVal baseID As Long, ByVal matchMode As Enums.BaseMatchMode, ByVal baseName As String)
    Public Event OnAutoChannelChanged(ByVal BaseID As Long, ByVal ChannelNo As Long)
    Public Event OnInterferenceDetected(ByVal BaseID As Long, ByVal ChannelNo As Long)
    Public Event OnKeyStatusEvent(ByVal BaseTag As String, ByVal KeyID As Long, ByVal InputStatus As Long, ByVal ChargeStatus As Long, ByVal BatteryVoltage As Double, ByVal RfIntensity As Long)
#End Region
    Public ReadOnly Property IsAccessible As Boolean
        Get
            Return _IsAccessible
        End Get
    End Property


#End Region

#End Region


#Region "Constructor Method"

    ''' <summary>
    ''' Creates the Licensing object that LicenseFolderPath, HigherAppID, SetAppID and the licence
    ''' check in Port_OnBaseProperties read. In demo mode at most responseLimit responses are stored
    ''' per poll opening; the default is 20.
    ''' </summary>
    Public Sub New(Optional ByVal isDemoMode As Boolean = False, Optional ByVal responseLimit As Integer = 20)
        licensingObj = New Licensing
        _isDemoMode = isDemoMode
        _responsesLimit = responseLimit
    End Sub

    ''' <summary>
    ''' Leaves every field at its initializer: licensingObj stays Nothing, demo mode is off and
    ''' _responsesLimit is 0, so members that read licensingObj have no object to read.
    ''' </summary>
    Public Sub New(ByVal strvartocallonenjoydisconnect As String)
    End Sub

#End Region


#Region "Public Properities"
    Public Property LicenseFolderPath() As String
        Get
            ' Passes straight through to the Licensing object created by the first constructor.
            Return licensingObj.FolderPath
        End Get
        Set(ByVal value As String)
            licensingObj.FolderPath = value
        End Set
    End Property

    ''' <summary>
    ''' When False, Port_OnBaseProperties treats every reporting base as licensed without consulting
    ''' the Licensing serial list.
    ''' </summary>
    Private _enforceLicensing As Boolean = True
    ''' <summary>
    ''' Gets or Sets the licensing enforce property
    ''' </summary>
    Public Property EnforceLicensing() As Boolean
        Get
            Return _enforceLicensing
        End Get
        Set(ByVal value As Boolean)
            _enforceLicensing = value
        End Set
    End Property

    Public ReadOnly Property HigherAppID() As Integer
        Get
            ' Reports 0 until the Licensing object holds at least one base serial; after that it
            ' returns the Licensing object's higherAppID.
            If licensingObj.BaseSerialList.Count > 0 Then
                Return licensingObj.higherAppID
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property ResponseList() As List(Of Response)
        Get
            ' Returns the live list itself, so callers see later responses and share the list that
            ' Marker offsets point into.
            Return _responseList
        End Get
    End Property
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Creates and wires a serial base object for a port not yet in _baseDictionary. The
    ''' keypad-response handler is not attached here; EnableProVoteBase attaches it after a
    ''' successful connect. A port already present is asked to report its base information again,
    ''' and True is returned.
    ''' </summary>
    Private Function ConnectSerialBase(ByVal portAddress As String, Optional ByVal attemptConnect As Boolean = True) As Boolean
        Try
            If Not _baseDictionary.ContainsKey(portAddress) Then
                Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Serial Base: " & portAddress & " - Connecting ")
                Dim operationBase As New DorravoSerialPort(portAddress)
                ' Property, acknowledge and disconnect handlers are attached before Connect runs,
                ' so a report raised during Connect reaches Port_OnBaseProperties.
                AddHandler operationBase.OnBaseProperties, AddressOf Port_OnBaseProperties
                AddHandler operationBase.OnBaseAcknowledge, AddressOf Port_OnBaseAcknowledge
                AddHandler operationBase.OnBaseDisconnect, AddressOf Port_OnBaseDisconnectSerial

                If attemptConnect Then
                    ' A failed Connect returns False and the new object is not stored, so a later
                    ' call starts again from a fresh object.
                    If operationBase.Connect() Then
                        SyncLock _baseDictionary
                            _baseDictionary.Add(portAddress, operationBase)
                        End SyncLock
                        ' Enabling comes after the Add because EnableProVoteBase looks the port up
                        ' in _baseDictionary and returns False when it is missing.
                        EnableProVoteBase(portAddress)
                        Return True
                    Else
                        Return False
                    End If
                Else
                    SyncLock _baseDictionary
                        _baseDictionary.Add(portAddress, operationBase)
                    End SyncLock
                    Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Serial Port: " & portAddress & " - Connected ")
                End If
            Else
                RequestBaseInformation(portAddress)
                Return True
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Removing first and then adding means the handlers listed in RemoveMyVoteObjectEventHandlers
    ''' stay attached once, however often this runs. The MyVote object is created only the first
    ''' time and reused afterwards; the string argument is the same one ConnectAllMyVoteBases passes
    ''' to ConnectAll.
    ''' </summary>
    Private Sub InstantiateMyVoteObject()
        Try
            RemoveMyVoteObjectEventHandlers()
            If myVoteBaseObj Is Nothing Then
                myVoteBaseObj = New MyVote(Enums.MyVoteBaseType.USB, "1-8")
            End If
            AddHandler myVoteBaseObj.OnBaseProperties, AddressOf Port_OnBaseProperties
            AddHandler myVoteBaseObj.OnBaseDisconnect, AddressOf Port_OnBaseDisconnectMyVote
            AddHandler myVoteBaseObj.OnKeypadResponse, AddressOf Port_OnKeypadResponse
            AddHandler myVoteBaseObj.BaseConfig, AddressOf BaseManage_BaseConfig
            AddHandler myVoteBaseObj.EthernetbaseInfoEvent, AddressOf EthernetbaseInfo

            AddHandler myVoteBaseObj.BasicFeature, AddressOf BasicFeatureHandler
            AddHandler myVoteBaseObj.MatchStatus, AddressOf BaseManage_MatchStatus
            AddHandler myVoteBaseObj.KeyConfig, AddressOf KeypadManage_KeyConfig

            AddHandler myVoteBaseObj.KeyModelInfo, AddressOf KeyManage_KeyModelInfo

            AddHandler myVoteBaseObj.BaseAddConfig, AddressOf BaseManage_MatchMode

            AddHandler myVoteBaseObj.OnAutoChannelChanged, AddressOf BaseManage_AutoChannelChange

            AddHandler myVoteBaseObj.OnInterferenceDetected, AddressOf BaseManage_ChannelInterference
            AddHandler myVoteBaseObj.OnKeyStatusEvent, AddressOf Hardware_KeyStatusHandler
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Releases the child objects and detaches handlers through RemoveEnjoyObjectEventHandlers,
    ''' then reuses or creates the single Enjoy object, re-attaches its three handlers and
    ''' initialises the child objects again. Handlers are attached before InstializeChildObjects
    ''' runs.
    ''' </summary>
    Private Sub InstantiateEnjoyObject()
        Try
            RemoveEnjoyObjectEventHandlers()
            If enjoyBaseObj Is Nothing Then
                enjoyBaseObj = New Enjoy(Enums.EnjoyBaseType.HID, Enums.EnjoyDeviceType.rf219)
            End If
            AddHandler enjoyBaseObj.OnBaseProperties, AddressOf Port_OnBaseProperties
            AddHandler enjoyBaseObj.OnBaseDisconnect, AddressOf Port_OnBaseDisconnectEnjoy
            AddHandler enjoyBaseObj.OnKeypadResponse, AddressOf Port_OnKeypadResponse
            enjoyBaseObj.InstializeChildObjects()
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        Finally

            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - end")
        End Try
    End Sub
    ''' <summary>
    ''' Detaches the MyVote handlers named below while the object exists. RemoveHandler for a
    ''' handler that is not attached has no effect, so this can run before any AddHandler.
    ''' </summary>
    Private Sub RemoveMyVoteObjectEventHandlers()
        Try
            If myVoteBaseObj IsNot Nothing Then
                RemoveHandler myVoteBaseObj.OnBaseProperties, AddressOf Port_OnBaseProperties
                RemoveHandler myVoteBaseObj.OnBaseDisconnect, AddressOf Port_OnBaseDisconnectMyVote
                RemoveHandler myVoteBaseObj.OnKeypadResponse, AddressOf Port_OnKeypadResponse
                RemoveHandler myVoteBaseObj.BaseConfig, AddressOf BaseManage_BaseConfig
                RemoveHandler myVoteBaseObj.BasicFeature, AddressOf BasicFeatureHandler
                RemoveHandler myVoteBaseObj.MatchStatus, AddressOf BaseManage_MatchStatus
                RemoveHandler myVoteBaseObj.KeyConfig, AddressOf KeypadManage_KeyConfig

                RemoveHandler myVoteBaseObj.KeyModelInfo, AddressOf KeyManage_KeyModelInfo
                RemoveHandler myVoteBaseObj.EthernetbaseInfoEvent, AddressOf EthernetbaseInfo

                RemoveHandler myVoteBaseObj.BaseAddConfig, AddressOf BaseManage_MatchMode


            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Forwards the MyVote object's Ethernet base information unchanged through
    ''' EthernetbaseInfoEvent.
    ''' </summary>
    Private Sub EthernetbaseInfo(ByVal type As String, ByVal id As Integer, ByVal address As String)
        RaiseEvent EthernetbaseInfoEvent(type, id, address)
    End Sub
    ''' <summary>
    ''' Besides detaching the three handlers it calls ReleaseChildObjects, so afterwards the Enjoy
    ''' object needs InstantiateEnjoyObject before it can work again. ConnectAllBases calls it when
    ''' no Enjoy report has been counted before it tries MyVote.
    ''' </summary>
    Private Sub RemoveEnjoyObjectEventHandlers()
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - start")
            If enjoyBaseObj IsNot Nothing Then
                RemoveHandler enjoyBaseObj.OnBaseProperties, AddressOf Port_OnBaseProperties
                RemoveHandler enjoyBaseObj.OnBaseDisconnect, AddressOf Port_OnBaseDisconnectEnjoy
                RemoveHandler enjoyBaseObj.OnKeypadResponse, AddressOf Port_OnKeypadResponse
                enjoyBaseObj.ReleaseChildObjects()
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        Finally
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - end")
        End Try
    End Sub
    ''' <summary>
    ''' Connects one MyVote base ID through the shared object, registering that object under
    ''' MYVOTE_KEY the first time. The method returns True whenever the calls complete without an
    ''' exception.
    ''' </summary>
    Private Function ConnectMyVote(ByVal baseID As String) As Boolean
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - MyVote BaseID: " & baseID & " - Connecting ")

            InstantiateMyVoteObject()

            ' The key is added once, and only when InstantiateMyVoteObject produced an object;
            ' without one the lookup on the next line throws and the method returns False.
            If Not _baseDictionary.ContainsKey(BaseController.MYVOTE_KEY) AndAlso myVoteBaseObj IsNot Nothing Then
                SyncLock _baseDictionary
                    _baseDictionary.Add(BaseController.MYVOTE_KEY, myVoteBaseObj)
                End SyncLock

            End If
            DirectCast(_baseDictionary(BaseController.MYVOTE_KEY), MyVote).Connect(baseID)

            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - MyVote BaseID: " & baseID & " - Connected ")
            Return True
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as ConnectMyVote for the Enjoy object, but it returns what Enjoy.Connect
    ''' reports. Each call reruns InstantiateEnjoyObject, which releases and re-creates the Enjoy
    ''' child objects.
    ''' </summary>
    Private Function ConnectEnjoy(ByVal portAddress As String) As Boolean
        Dim isConnected As Boolean = False
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - start Connecting Enjoy portAddress: " & portAddress & " - ")
            InstantiateEnjoyObject()
            If Not _baseDictionary.ContainsKey(BaseController.ENJOY_KEY) AndAlso enjoyBaseObj IsNot Nothing Then
                SyncLock _baseDictionary
                    _baseDictionary.Add(BaseController.ENJOY_KEY, enjoyBaseObj)
                End SyncLock
            End If
            isConnected = DirectCast(_baseDictionary(BaseController.ENJOY_KEY), Enjoy).Connect(portAddress)
            If (isConnected = True) Then
                Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Connected Enjoy Base portAddress: " & portAddress & " -  ")
            Else
                Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Failed to Connect Enjoy Base portAddress: " & portAddress & " -  ")
            End If

            Return isConnected
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Mirrors ConnectSerialBase for an IP address, using a DorravoEthernetPort and
    ''' EnableEthernetBase. An address already present is asked to report its base information
    ''' again.
    ''' </summary>
    Private Function ConnectEthernetPort(ByVal IPAddress As String, Optional ByVal attemptConnect As Boolean = True) As Boolean
        Try
            If Not _baseDictionary.ContainsKey(IPAddress) Then
                Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Ethernet Base: " & IPAddress & " - Connecting ")
                Dim operationBase As New DorravoEthernetPort(IPAddress)
                AddHandler operationBase.OnBaseProperties, AddressOf Port_OnBaseProperties
                AddHandler operationBase.OnBaseAcknowledge, AddressOf Port_OnBaseAcknowledge
                If attemptConnect Then
                    If operationBase.Connect() Then
                        SyncLock _baseDictionary
                            _baseDictionary.Add(IPAddress, operationBase)
                        End SyncLock
                        EnableEthernetBase(IPAddress)
                        Return True
                    Else
                        Return False
                    End If
                Else
                    SyncLock _baseDictionary
                        _baseDictionary.Add(IPAddress, operationBase)
                    End SyncLock
                    Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Ethernet IP: " & IPAddress & " - Connected ")
                End If
            Else
                RequestBaseInformation(IPAddress)
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Acts only when the key holds a DorravoSerialPort and ignores any other key. Handlers are
    ''' removed before Disable and DisConnect, so no property or vote events from this base
    ''' arrive during teardown.
    ''' </summary>
    Public Sub DisconnectProVoteBase(ByVal portAddress As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnect All SerialBases All ")

            If _baseDictionary.Count > 0 Then
                If _baseDictionary.ContainsKey(portAddress) Then
                    Dim operationBase As IBase = _baseDictionary(portAddress)
                    If TypeOf operationBase Is DorravoSerialPort Then
                        RemoveHandler operationBase.OnBaseProperties, AddressOf Port_OnBaseProperties
                        RemoveHandler operationBase.OnKeypadResponse, AddressOf Port_OnKeypadResponse
                        operationBase.Disable()
                        operationBase.DisConnect()
                        SyncLock _baseDictionary
                            _baseDictionary.Remove(portAddress)
                        End SyncLock
                    End If
                End If
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnected All ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Acts only on an address that classifies as MyVote. It disables and disconnects that one base
    ''' ID inside the shared object and leaves the MYVOTE_KEY entry in place for the object's other
    ''' bases.
    ''' </summary>
    Private Sub DisconnectMyVoteBase(ByVal portAddress As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - " & portAddress & " -  Disconnecting ")
            If GetBaseType(portAddress) = Enums.BaseType.MyVote Then
                If _baseDictionary.Count > 0 Then
                    If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                        Dim operationBase As MyVote = DirectCast(_baseDictionary(MYVOTE_KEY), MyVote)
                        operationBase.Disable(portAddress)
                        operationBase.DisConnect(portAddress)
                    End If
                End If
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - " & portAddress & " - Disconnected ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Enjoy counterpart of DisconnectMyVoteBase: one address is disabled and disconnected inside
    ''' the shared Enjoy object, and ENJOY_KEY stays registered.
    ''' </summary>
    Private Sub DisconnectEnjoy(ByVal portAddress As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - " & portAddress & " -  Disconnecting ")
            If GetBaseType(portAddress) = Enums.BaseType.Enjoy Then
                If _baseDictionary.Count > 0 Then
                    If _baseDictionary.ContainsKey(BaseController.ENJOY_KEY) Then
                        Dim operationBase As Enjoy = DirectCast(_baseDictionary(ENJOY_KEY), Enjoy)
                        operationBase.Disable(portAddress)
                        operationBase.DisConnect(portAddress)
                    End If
                End If
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - " & portAddress & " - Disconnected ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Same teardown as DisconnectProVoteBase, limited to DorravoEthernetPort entries: handlers are
    ''' removed, the base is disabled and disconnected, and its key is dropped.
    ''' </summary>
    Private Sub DisconnectEthernetBase(ByVal portAddress As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnect All SerialBases All ")

            If _baseDictionary.Count > 0 Then
                If _baseDictionary.ContainsKey(portAddress) Then
                    Dim operationBase As IBase = _baseDictionary(portAddress)
                    If TypeOf operationBase Is DorravoEthernetPort Then
                        RemoveHandler operationBase.OnBaseProperties, AddressOf Port_OnBaseProperties
                        RemoveHandler operationBase.OnKeypadResponse, AddressOf Port_OnKeypadResponse
                        operationBase.Disable()
                        operationBase.DisConnect()
                        SyncLock _baseDictionary
                            _baseDictionary.Remove(portAddress)
                        End SyncLock
                    End If
                End If
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnected All ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Marks every _baseList entry whose BaseID matches, ignoring case, as disconnected. Entries
    ''' stay in the list, so their licence and enabled flags are still there when the base reports
    ''' again.
    ''' </summary>
    Private Sub DisconnectBaseInList(ByVal portAddress As String)
        For Each _base As Base In _baseList
            If portAddress.ToLower = _base.BaseID.ToLower Then
                _base.IsConnected = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Classifies each stored BaseID with GetBaseType, so the match depends on the address text:
    ''' with entries COM3 and 2, ProVotePort marks only COM3, and MyVote marks only 2.
    ''' </summary>
    Private Sub DisconnectAllBaseInList(ByVal baseType As Enums.BaseType)
        For Each _base As Base In _baseList
            If GetBaseType(_base.BaseID) = baseType Then
                _base.IsConnected = False
            End If
        Next
    End Sub


    ''' <summary>
    ''' Reconnects a serial base whose status is Disconnected before enabling it. Returns False for
    ''' a port that is missing, is not a serial base, or fails to reconnect.
    ''' </summary>
    Private Function EnableProVoteBase(ByVal portAddress As String) As Boolean
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Enabling Serial Base: " & portAddress)
            If _baseDictionary.Count > 0 Then
                If _baseDictionary.ContainsKey(portAddress) Then
                    If TypeOf _baseDictionary(portAddress) Is DorravoSerialPort Then
                        Dim operationBase As DorravoSerialPort = DirectCast(_baseDictionary(portAddress), DorravoSerialPort)

                        If operationBase.BaseStatus = Enums.BaseStatus.Disconnected Then
                            If Not operationBase.Connect Then
                                Return False
                            End If
                        End If
                        ' Remove-then-add leaves exactly one subscription whether or not the
                        ' handler was attached before, so a response is never stored twice for
                        ' this port.
                        RemoveHandler operationBase.OnKeypadResponse, AddressOf Port_OnKeypadResponse
                        AddHandler operationBase.OnKeypadResponse, AddressOf Port_OnKeypadResponse
                        operationBase.Enable()
                        Return True
                    End If
                End If
            End If
            Return False
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The keypad handler is detached before Disable, so no further responses from this port reach
    ''' _responseList until EnableProVoteBase attaches it again.
    ''' </summary>
    Private Sub DisableProVoteBase(ByVal portAddress As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Disabling Serial Base: " & portAddress)

            If _baseDictionary.Count > 0 Then
                If _baseDictionary.ContainsKey(portAddress) Then
                    If TypeOf _baseDictionary(portAddress) Is DorravoSerialPort Then
                        Dim operationBase As DorravoSerialPort = DirectCast(_baseDictionary(portAddress), DorravoSerialPort)
                        RemoveHandler operationBase.OnKeypadResponse, AddressOf Port_OnKeypadResponse
                        operationBase.Disable()
                    End If
                End If
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the ID to the shared MyVote object; True means only that the object was present, not
    ''' that the ID names a connected base.
    ''' </summary>
    Private Function EnableMyVoteBase(ByVal baseID As String) As Boolean
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Enabling TorteNix Base: " & baseID)
            If _baseDictionary.Count > 0 Then
                If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                    DirectCast(_baseDictionary(MYVOTE_KEY), MyVote).Enable(baseID)
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The keypad handler stays attached to the shared MyVote object; only the one ID is disabled
    ''' inside it.
    ''' </summary>
    Private Sub DisableMyVoteBase(ByVal baseID As String)
        Try
            If _baseDictionary.Count > 0 Then
                If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                    DirectCast(_baseDictionary(MYVOTE_KEY), MyVote).Disable(baseID)
                End If
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Same as EnableMyVoteBase for the shared Enjoy object: True means ENJOY_KEY was present.
    ''' </summary>
    Private Function EnableEnjoyBase(ByVal portAddress As String) As Boolean
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Enabling Enjoy Base: " & portAddress)
            If _baseDictionary.Count > 0 Then
                If _baseDictionary.ContainsKey(ENJOY_KEY) Then
                    DirectCast(_baseDictionary(ENJOY_KEY), Enjoy).Enable(portAddress)
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Disables one Enjoy address inside the shared object; handlers stay attached.
    ''' </summary>
    Private Sub DisableEnjoyBase(ByVal portAddress As String)
        Try
            If _baseDictionary.Count > 0 Then
                If _baseDictionary.ContainsKey(ENJOY_KEY) Then
                    DirectCast(_baseDictionary(ENJOY_KEY), Enjoy).Disable(portAddress)
                End If
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Same reconnect, single-subscription and enable steps as EnableProVoteBase, applied only to
    ''' DorravoEthernetPort entries.
    ''' </summary>
    Private Function EnableEthernetBase(ByVal portAddress As String) As Boolean
        Try

            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Enabling Ethernet Base: " & portAddress)
            If _baseDictionary.Count > 0 Then
                If _baseDictionary.ContainsKey(portAddress) Then
                    If TypeOf _baseDictionary(portAddress) Is DorravoEthernetPort Then
                        Dim operationBase As DorravoEthernetPort = DirectCast(_baseDictionary(portAddress), DorravoEthernetPort)

                        If operationBase.BaseStatus = Enums.BaseStatus.Disconnected Then
                            If Not operationBase.Connect Then
                                Return False
                            End If
                        End If
                        RemoveHandler operationBase.OnKeypadResponse, AddressOf Port_OnKeypadResponse
                        AddHandler operationBase.OnKeypadResponse, AddressOf Port_OnKeypadResponse
                        operationBase.Enable()
                        Return True
                    End If
                End If
            End If
            Return False
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Ethernet counterpart of DisableProVoteBase: the keypad handler is detached before Disable.
    ''' </summary>
    Private Sub DisableEthernetBase(ByVal portAddress As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Disabling Ethernet Base: " & portAddress)

            If _baseDictionary.Count > 0 Then
                If _baseDictionary.ContainsKey(portAddress) Then
                    If TypeOf _baseDictionary(portAddress) Is DorravoEthernetPort Then
                        Dim operationBase As DorravoEthernetPort = DirectCast(_baseDictionary(portAddress), DorravoEthernetPort)
                        RemoveHandler operationBase.OnKeypadResponse, AddressOf Port_OnKeypadResponse
                        operationBase.Disable()
                    End If
                End If
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Clears IsEnabled on every entry matching the address, ignoring case; Port_OnBaseProperties
    ''' later replays this flag onto the hardware.
    ''' </summary>
    Private Sub DisableBaseInList(ByVal portAddress As String)
        For Each _base As Base In _baseList
            If portAddress.ToLower = _base.BaseID.ToLower Then
                _base.IsEnabled = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets IsEnabled on every entry matching the address, ignoring case.
    ''' </summary>
    Private Sub EnableBaseInList(ByVal portAddress As String)
        For Each _base As Base In _baseList
            If portAddress.ToLower = _base.BaseID.ToLower Then
                _base.IsEnabled = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets IsEnabled on every entry whose BaseID classifies as the given family.
    ''' </summary>
    Private Sub EnableAllBaseInList(ByVal baseType As Enums.BaseType)
        For Each _base As Base In _baseList
            If GetBaseType(_base.BaseID) = baseType Then
                _base.IsEnabled = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears IsEnabled on every entry whose BaseID classifies as the given family.
    ''' </summary>
    Private Sub DisableAllBaseInList(ByVal baseType As Enums.BaseType)
        For Each _base As Base In _baseList
            If GetBaseType(_base.BaseID) = baseType Then
                _base.IsEnabled = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Marks polling as open and restarts the demo-mode count before any base is contacted. Only
    ''' when bases exist does it record the poll ID and its start index: with 37 stored responses,
    ''' _currentPollMarker becomes 37 and the poll owns items from 37 on. Every dictionary key,
    ''' including MYVOTE_KEY and ENJOY_KEY, gets the open message through its IBase object.
    ''' </summary>
    Private Sub SendOpenPollingMessageToAllBases(ByVal maxValidAnswerNumber As Integer, ByVal pollID As String)
        Try
            _distinctKeypadsCountInResponses = 0
            _isPollingOpened = True
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " Sending Open Polling Message To All Bases ")
            If _baseDictionary.Count > 0 Then
                _currentPollID = pollID
                _currentPollMarker = _responseList.Count
                For Each _basePortAddress As String In _baseDictionary.Keys
                    SendOpenPollingMessageToBase(_basePortAddress, maxValidAnswerNumber, pollID)
                Next
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " Sent Open Polling Message To All Bases")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Errors for one base are caught and logged here, so the caller's loop goes on to the next
    ''' key.
    ''' </summary>
    Private Sub SendOpenPollingMessageToBase(ByVal portAddress As String, ByVal maxValidAnswerNumber As Integer, ByVal pollID As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, portAddress & " - Sending Open Polling Message ")
            If _baseDictionary.ContainsKey(portAddress) Then
                Dim _baseObject As IBase = _baseDictionary(portAddress)
                If _baseObject IsNot Nothing Then
                    _baseObject.SendOpenPollingMessageToBase(maxValidAnswerNumber, pollID)
                End If
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, portAddress & " - Sent Open Polling Message ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Each OpenPollingFunction overload follows the same order: configure the question on the
    ''' MyVote and Enjoy objects when present, save the question under the poll ID, then send the
    ''' open message. For Choice the maximum valid answer sent to every base is Choice.Options, so
    ''' OpenPolling() sends 10.
    ''' </summary>
    Private Sub OpenPollingFunction(ByVal Choice As QuestionTypes.Choice, ByVal pollID As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "Setting Message Question Type ")
            If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                DirectCast(_baseDictionary(MYVOTE_KEY), MyVote).SetQuestionTypeToChoices(Choice.StartMode, Choice.lessEnabled, Choice.ModifyMode, Choice.OptionMode, Choice.SecracyMode, Choice.MaxOption, Choice.OptionalN)
            End If
            If _baseDictionary.ContainsKey(ENJOY_KEY) Then
                DirectCast(_baseDictionary(ENJOY_KEY), Enjoy).SetQuestionTypeToChoices(Choice.StartMode, Choice.lessEnabled, Choice.ModifyMode, Choice.OptionMode, Choice.SecracyMode, Choice.MaxOption, Choice.OptionalN)
            End If
            AddUpdatePollQuestion(pollID, Choice)
            SendOpenPollingMessageToAllBases(Choice.Options, pollID)
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "Message Question Type Has Been Set ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Grade questions send NumericalGrade as the maximum valid answer.
    ''' </summary>
    Private Sub OpenPollingFunction(ByVal Grade As QuestionTypes.Grade, ByVal pollID As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "Setting Message Question Type ")
            If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                DirectCast(_baseDictionary(MYVOTE_KEY), MyVote).SetQuestionTypeToGrade(Grade.StartMode, Grade.ModifyMode, Grade.SecracyMode, Grade.NumericalGrade)
            End If
            If _baseDictionary.ContainsKey(ENJOY_KEY) Then
                DirectCast(_baseDictionary(ENJOY_KEY), Enjoy).SetQuestionTypeToGrade(Grade.StartMode, Grade.ModifyMode, Grade.SecracyMode, Grade.NumericalGrade)
            End If
            AddUpdatePollQuestion(pollID, Grade)
            SendOpenPollingMessageToAllBases(Grade.NumericalGrade, pollID)
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "Message Question Type Has Been Set ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Only StartMode reaches the shared objects; the open message carries a fixed 9 as
    ''' maxValidAnswerNumber.
    ''' </summary>
    Private Sub OpenPollingFunction(ByVal RushAnswer As QuestionTypes.RushAnswer, ByVal pollID As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "Setting Message Question Type ")
            If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                DirectCast(_baseDictionary(MYVOTE_KEY), MyVote).SetQuestionTypeToRushAnswer(RushAnswer.StartMode)
            End If
            If _baseDictionary.ContainsKey(ENJOY_KEY) Then
                DirectCast(_baseDictionary(ENJOY_KEY), Enjoy).SetQuestionTypeToRushAnswer(RushAnswer.StartMode)
            End If
            AddUpdatePollQuestion(pollID, RushAnswer)
            SendOpenPollingMessageToAllBases(9, pollID)
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "Message Question Type Has Been Set ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Sequence questions send OptionalN as the maximum valid answer; OptionalCount goes only to
    ''' the question setup.
    ''' </summary>
    Private Sub OpenPollingFunction(ByVal Sequence As QuestionTypes.Sequence, ByVal pollID As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "Setting Message Question Type ")
            If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                DirectCast(_baseDictionary(MYVOTE_KEY), MyVote).SetQuestionTypeToSequence(Sequence.StartMode, Sequence.lessEnabled, Sequence.ModifyMode, Sequence.OptionMode, Sequence.SecracyMode, Sequence.OptionalN, Sequence.OptionalCount)
            End If
            If _baseDictionary.ContainsKey(ENJOY_KEY) Then
                DirectCast(_baseDictionary(ENJOY_KEY), Enjoy).SetQuestionTypeToSequence(Sequence.StartMode, Sequence.lessEnabled, Sequence.ModifyMode, Sequence.OptionMode, Sequence.SecracyMode, Sequence.OptionalN, Sequence.OptionalCount)
            End If
            AddUpdatePollQuestion(pollID, Sequence)
            SendOpenPollingMessageToAllBases(Sequence.OptionalN, pollID)
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "Message Question Type Has Been Set ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' SignIn questions pass SignInMode and StartMode to the shared objects and a fixed 9 as
    ''' maxValidAnswerNumber.
    ''' </summary>
    Private Sub OpenPollingFunction(ByVal SignIn As QuestionTypes.SignIn, ByVal pollID As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "Setting Message Question Type ")
            If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                DirectCast(_baseDictionary(MYVOTE_KEY), MyVote).SetQuestionTypeToSignIn(SignIn.SignInMode, SignIn.StartMode)
            End If
            If _baseDictionary.ContainsKey(ENJOY_KEY) Then
                DirectCast(_baseDictionary(ENJOY_KEY), Enjoy).SetQuestionTypeToSignIn(SignIn.SignInMode, SignIn.StartMode)
            End If
            AddUpdatePollQuestion(pollID, SignIn)
            SendOpenPollingMessageToAllBases(9, pollID)
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "Message Question Type Has Been Set ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Number questions send Max as the maximum valid answer; Min and DefaultN go only to the
    ''' question setup.
    ''' </summary>
    Private Sub OpenPollingFunction(ByVal Number As QuestionTypes.Number, ByVal pollID As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "Setting Message Question Type ")
            If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                DirectCast(_baseDictionary(MYVOTE_KEY), MyVote).SetQuestionTypeToNumber(Number.NumberMode, Number.StartMode, Number.ModifyMode, Number.SecracyMode, Number.Min, Number.Max, Number.DefaultN)
            End If
            If _baseDictionary.ContainsKey(ENJOY_KEY) Then
                DirectCast(_baseDictionary(ENJOY_KEY), Enjoy).SetQuestionTypeToNumber(Number.NumberMode, Number.StartMode, Number.ModifyMode, Number.SecracyMode, Number.Min, Number.Max, Number.DefaultN)
            End If
            AddUpdatePollQuestion(pollID, Number)
            SendOpenPollingMessageToAllBases(Number.Max, pollID)
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "Message Question Type Has Been Set ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' The Enjoy call takes one more fixed argument than the MyVote call; the open message carries
    ''' 9 as maxValidAnswerNumber.
    ''' </summary>
    Private Sub OpenPollingFunction(ByVal Message As QuestionTypes.Message, ByVal pollID As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "Setting Message Question Type ")
            If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                DirectCast(_baseDictionary(MYVOTE_KEY), MyVote).SetQuestionTypeToMessage(Message.StartMode, Message.MessgaeKeyID, Message.MessageTxt)
            End If
            If _baseDictionary.ContainsKey(ENJOY_KEY) Then
                DirectCast(_baseDictionary(ENJOY_KEY), Enjoy).SetQuestionTypeToMessage(Message.StartMode, 120, Message.MessgaeKeyID, Message.MessageTxt)
            End If
            AddUpdatePollQuestion(pollID, Message)
            SendOpenPollingMessageToAllBases(9, pollID)
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "Message Question Type Has Been Set ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' TrueFalse questions pass 2 as maxValidAnswerNumber.
    ''' </summary>
    Private Sub OpenPollingFunction(ByVal TrueFalse As QuestionTypes.TrueFalse, ByVal pollID As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "Setting Message Question Type ")
            If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                DirectCast(_baseDictionary(MYVOTE_KEY), MyVote).SetQuestionTypeToTrueFalse(TrueFalse.TrueFalseMode, TrueFalse.StartMode, TrueFalse.ModifyMode, TrueFalse.SecracyMode)
            End If
            If _baseDictionary.ContainsKey(ENJOY_KEY) Then
                DirectCast(_baseDictionary(ENJOY_KEY), Enjoy).SetQuestionTypeToTrueFalse(TrueFalse.TrueFalseMode, TrueFalse.StartMode, TrueFalse.ModifyMode, TrueFalse.SecracyMode)
            End If
            AddUpdatePollQuestion(pollID, TrueFalse)
            SendOpenPollingMessageToAllBases(2, pollID)
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "Message Question Type Has Been Set ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Errors for one base are caught and logged here, so ClosePolling's loop goes on to the next
    ''' key.
    ''' </summary>
    Private Sub SendClosePollingMessageToBase(ByVal portAddress As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, portAddress & " - Sending Close Polling Message ")
            If _baseDictionary.ContainsKey(portAddress) Then
                Dim _baseObject As IBase = _baseDictionary(portAddress)
                If _baseObject IsNot Nothing Then
                    _baseObject.SendClosePollingMessageToBase()
                End If
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, portAddress & " - Sent Close Polling Message ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Handles a property report from any base family. It classifies the address, decides the
    ''' licence, creates or updates the _baseList entry, and applies the entry's enabled state to
    ''' the hardware. It then forwards the report, or disables or disconnects an unlicensed base,
    ''' and finally counts the report toward hardware initialisation.
    ''' </summary>
    Private Sub Port_OnBaseProperties(ByVal portAddress As String, ByVal baseID As Long, ByVal baseAddress As Long, ByVal baseFirmwareMajor As Long, ByVal baseFirmwareMinor As Long, ByVal baseSerialNumber As String, ByVal PollingMode As Long, ByRef PollingGroups As PollingGroup)
        Dim result As String = String.Empty
        Dim hardwarebaseCount As Integer = 0
        Dim isLicensed As Boolean = False
        Try
            If String.IsNullOrEmpty(portAddress) Then
                ' A report without a port address is filed under its numeric base ID converted to
                ' text; an ID such as 3 then classifies as MyVote in GetBaseType.
                portAddress = baseID
            End If
            Dim baseTypeValue As Enums.BaseType = GetBaseType(portAddress)
            ' With EnforceLicensing on, a base is licensed only when its upper-cased serial is in
            ' the Licensing object's serial list; with it off every report counts as licensed.
            If EnforceLicensing Then
                isLicensed = licensingObj.BaseSerialList.Contains(baseSerialNumber.ToUpper())
            Else
                isLicensed = True
            End If

            ' For MyVote and Enjoy reports the PollingMode value is used as a base count: MyVote's
            ' becomes this report's completion target, Enjoy's becomes _enjoyVoteBaseConnected. It
            ' is zeroed before being forwarded, so subscribers see 0 for these families.
            If baseTypeValue = Enums.BaseType.MyVote Then
                hardwarebaseCount = PollingMode
                PollingMode = 0
            ElseIf baseTypeValue = Enums.BaseType.Enjoy Then
                _enjoyVoteBaseConnected = PollingMode
                PollingMode = 0
            End If
            ' Reports with an empty serial number leave _baseList unchanged, but they are still
            ' forwarded or rejected and still counted below.
            If String.IsNullOrEmpty(baseSerialNumber) = False Then
                Dim _baseObject As New Base
                Dim baseUpdate As New Boolean
                baseUpdate = False
                ' This lookup compares BaseID with the address exactly, case included, whereas the
                ' list helpers above ignore case.
                For Each _base As Base In _baseList
                    If _base.BaseID = portAddress Then
                        _baseObject = _base
                        baseUpdate = True
                        Exit For
                    End If
                Next
                _baseObject.SerialNumber = baseSerialNumber
                _baseObject.Licensed = isLicensed
                ' A base counts as connected only while licensed, so an unlicensed base stays in
                ' _baseList with IsConnected False.
                _baseObject.IsConnected = isLicensed
                ' A new entry is enabled on the hardware here only for MyVote and Enjoy; serial
                ' and Ethernet objects are enabled by ConnectSerialBase and ConnectEthernetPort.
                ' IsEnabled is set True on every new entry.
                If baseUpdate = False Then
                    _baseObject.BaseID = portAddress
                    _baseList.Add(_baseObject)
                    If baseTypeValue = Enums.BaseType.MyVote Then
                        EnableMyVoteBase(portAddress)
                    ElseIf baseTypeValue = Enums.BaseType.Enjoy Then
                        EnableEnjoyBase(portAddress)
                    End If
                    _baseObject.IsEnabled = True
                Else
                    ' An existing entry replays its stored IsEnabled onto the hardware, so a base
                    ' disabled earlier stays disabled when it reports again; Ethernet entries are
                    ' left as they are.
                    If baseTypeValue = Enums.BaseType.MyVote Or _
                    baseTypeValue = Enums.BaseType.ProVotePort Or _
                    baseTypeValue = Enums.BaseType.Enjoy Then
                        If _baseObject.IsEnabled = True Then
                            EnableBase(portAddress)
                        Else
                            DisableBase(portAddress)
                        End If
                    End If

                End If
            End If
            If isLicensed Then
                RaiseEvent OnBaseProperties(portAddress, baseID, baseAddress, baseFirmwareMajor, baseFirmwareMinor, baseSerialNumber, PollingMode, PollingGroups)
                Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "Base Licensed ", "Base Serial Number: " + baseSerialNumber)
            Else
                Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "Base Not Licensed ", "Base Serial Number: " + baseSerialNumber, Enums.LogType.Warning)

                ' Unlicensed MyVote and Enjoy bases stay connected but disabled inside their
                ' shared object; every other type goes through DisconnectBase, which also drops a
                ' serial or Ethernet entry from _baseDictionary.
                If baseTypeValue = Enums.BaseType.MyVote Then
                    DisableMyVoteBase(portAddress)
                ElseIf baseTypeValue = Enums.BaseType.Enjoy Then
                    DisableEnjoyBase(portAddress)
                Else
                    DisconnectBase(portAddress)
                End If

            End If
            ' Every report counts here, licensed or not. Each family is complete when its
            ' counter meets its target. For MyVote the target is the count in this report; for
            ' ProVote, the number of serial ports found by ConnectAllBases; for Enjoy, the
            ' count last reported in PollingMode. With 3 serial ports, the third ProVote
            ' report sets _proVoteInitializationComplete.
            If _raiseHardwareInitializationComplete Then
                If baseTypeValue = Enums.BaseType.MyVote Then
                    _myVoteBaseCounter += 1
                    If _myVoteBaseCounter = hardwarebaseCount Then
                        _myVoteInitializationComplete = True
                        ' Each family calls the check as soon as it completes; the event itself
                        ' waits until all three flags are True.
                        HardwareInitializationCompleteCheckSub()
                    End If
                ElseIf baseTypeValue = Enums.BaseType.ProVotePort Then
                    _proVoteBaseCounter += 1
                    If _proVoteBaseCounter = _proVoteBaseConnected Then
                        _proVoteInitializationComplete = True
                        HardwareInitializationCompleteCheckSub()
                    End If
                ElseIf baseTypeValue = Enums.BaseType.Enjoy Then
                    _enjoyVoteBaseCounter += 1
                    If _enjoyVoteBaseCounter = _enjoyVoteBaseConnected Then
                        _enjoyVoteInitializationComplete = True
                        HardwareInitializationCompleteCheckSub()
                    End If
                End If
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try


    End Sub

    ''' <summary>
    ''' Acknowledgements are only logged; no state changes.
    ''' </summary>
    Private Sub Port_OnBaseAcknowledge(ByVal portAddress As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - " & portAddress & " - Acknowledged ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the serial number only so the public event can carry it; unlicensed or unknown
    ''' bases are reported with String.Empty. DisconnectBase runs before the event, so subscribers
    ''' see the port already removed from _baseDictionary.
    ''' </summary>
    Private Sub Port_OnBaseDisconnectSerial(ByVal portAddress As String, ByVal baseID As Long)
        Dim baseSerialNumber As String = String.Empty
        Try
            For Each _base As Base In _baseList
                If _base.BaseID = portAddress Then
                    If _base.Licensed = True Then
                        baseSerialNumber = _base.SerialNumber
                    End If

                End If
            Next
            DisconnectBase(portAddress)
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - " & baseID & " - Base unplugged ")
            RaiseEvent OnBaseDisconnect(baseID, baseSerialNumber)
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Matches entries by the base ID as text and marks only licensed ones disconnected. No
    ''' hardware call is made, and the shared MyVote object stays in _baseDictionary.
    ''' </summary>
    Private Sub Port_OnBaseDisconnectMyVote(ByVal baseID As Long)
        Dim baseSerialNumber As String = String.Empty
        Try
            For Each _base As Base In _baseList
                If _base.BaseID = baseID.ToString Then
                    If _base.Licensed = True Then
                        baseSerialNumber = _base.SerialNumber
                        _base.IsConnected = False
                    End If

                End If
            Next
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - " & baseID & " - Base unplugged ")
            RaiseEvent OnBaseDisconnect(baseID, baseSerialNumber)
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Matches entries by serial number rather than address. For each licensed match it lowers
    ''' _enjoyVoteBaseCounter and clears IsConnected; the event is raised for every call.
    ''' </summary>
    Private Sub Port_OnBaseDisconnectEnjoy(ByVal baseID As Long, ByVal baseSerial As String)
        Try
            For Each _base As Base In _baseList
                If _base.SerialNumber = baseSerial Then
                    If _base.Licensed = True Then
                        _enjoyVoteBaseCounter -= 1
                        _base.IsConnected = False
                    End If

                End If
            Next
            RaiseEvent OnBaseDisconnect(baseID, baseSerial)
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Hex converts the decimal text to hexadecimal before padding: serial 255 gives FF and becomes
    ''' 0000FF, while 1193046 gives 123456 and is kept as it is.
    ''' </summary>
    Private Function GetKeypadSerialNumberHEX(ByVal KeypadSerialNumber As String) As String
        Dim Str_HexVal As String = String.Empty
        Try
            'Pads the hex value with zeros up to 6 digits.
            Select Case Hex(KeypadSerialNumber).Length
                Case 1
                    Str_HexVal = "00000" & Hex(KeypadSerialNumber)
                Case 2
                    Str_HexVal = "0000" & Hex(KeypadSerialNumber)
                Case 3
                    Str_HexVal = "000" & Hex(KeypadSerialNumber)
                Case 4
                    Str_HexVal = "00" & Hex(KeypadSerialNumber)
                Case 5
                    Str_HexVal = "0" & Hex(KeypadSerialNumber)
                Case 6
                    Str_HexVal = Hex(KeypadSerialNumber)
                Case Else
                    Str_HexVal = "0" & Hex(KeypadSerialNumber)
            End Select
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
        ' Returns String.Empty when the conversion throws, since the catch only logs.
        Return Str_HexVal
    End Function

    ''' <summary>
    ''' Every keypad-response handler in this class lands here. Each response is stored as a vote
    ''' with the hex keypad serial and then re-raised. In demo mode, once _responsesLimit responses
    ''' have been accepted since the last open, further ones are neither stored nor raised: with the
    ''' default limit of 20, the 21st to 25th presses are dropped.
    ''' </summary>
    Private Sub Port_OnKeypadResponse(ByVal sessionID As String, ByVal portAddress As String, ByVal baseID As Long, ByVal baseAddress As Long, ByVal keypadAddress As Long, ByVal keypadSerialNumber As Long, ByVal timeStamp As Long, ByVal batteryLevel As Long, ByVal firmwareVersionMajor As Long, ByVal firmwareVersionMinor As Long, ByVal selectedOption As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Vote is Received From KeyPad Address " & keypadAddress.ToString & " And Keypad Sr# " & keypadSerialNumber.ToString & " SelectedOption= " & selectedOption)
            ' The lock keeps the demo count, the append and the event for one response together
            ' when responses arrive on different threads.
            SyncLock _responseList
                If _isDemoMode = True Then
                    If _distinctKeypadsCountInResponses < _responsesLimit Then
                        _responseList.Add(Utility.CreateVote(selectedOption, keypadAddress, GetKeypadSerialNumberHEX(keypadSerialNumber.ToString), timeStamp))
                        _distinctKeypadsCountInResponses += 1
                        RaiseEvent OnKeypadResponse(sessionID, portAddress, baseID, baseAddress, keypadAddress, keypadSerialNumber, timeStamp, batteryLevel, firmwareVersionMajor, firmwareVersionMinor, selectedOption)
                    End If
                Else
                    _responseList.Add(Utility.CreateVote(selectedOption, keypadAddress, GetKeypadSerialNumberHEX(keypadSerialNumber.ToString), timeStamp))
                    RaiseEvent OnKeypadResponse(sessionID, portAddress, baseID, baseAddress, keypadAddress, keypadSerialNumber, timeStamp, batteryLevel, firmwareVersionMajor, firmwareVersionMinor, selectedOption)
                End If

            End SyncLock
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' This handler and the ones below re-raise events from the MyVote object under the
    ''' controller's own public events, with the same arguments.
    ''' </summary>
    Private Sub BaseManage_BaseConfig(ByVal BaseID As Long, ByVal BaseChannel As Long, ByVal KeyIDMin As Long, ByVal KeyIDMax As Long, ByVal RFPower As Long)
        RaiseEvent BaseConfig(BaseID, BaseChannel, KeyIDMin, KeyIDMax, RFPower)
    End Sub

    ''' <summary>
    ''' Public, so a caller can also raise BasicFeature through it directly.
    ''' </summary>
    Public Sub BasicFeatureHandler(ByVal baseID As Long, ByVal keyReportMode As Long, ByVal keyOffTime As Long, ByVal backLightMode As Long, ByVal buzzerMode As Long, ByVal commitMode As Long)
        RaiseEvent BasicFeature(baseID, keyReportMode, keyOffTime, backLightMode, buzzerMode, commitMode)
    End Sub

    Private Sub BaseManage_MatchStatus(ByVal KeyID As Long, ByVal HModel As Long, ByVal HVer As Long, ByVal SVer As Long, ByVal HSerial As String)
        RaiseEvent MatchStatus(KeyID, HModel, HVer, SVer, HSerial)
    End Sub

    Private Sub KeypadManage_KeyConfig(ByVal KeyID As Long, ByVal OffTime As Long)
        RaiseEvent KeyConfig(KeyID, OffTime)
    End Sub

    Private Sub KeyManage_KeyModelInfo(ByVal KeyID As Long, ByVal HModel As Long, ByVal HVer As Long, ByVal SVer As Long, ByVal HSerial As String)
        RaiseEvent KeyModelInfo(KeyID, HModel, HVer, SVer, HSerial)
    End Sub

    Private Sub BaseManage_MatchMode(ByVal baseID As Long, ByVal matchMode As Enums.BaseMatchMode, ByVal baseName As String)
        RaiseEvent BaseAddConfig(baseID, matchMode, baseName)
    End Sub

    Private Sub BaseManage_AutoChannelChange(ByVal baseID As Long, ByVal channelNo As Long)
        RaiseEvent OnAutoChannelChanged(baseID, channelNo)
    End Sub

    Private Sub BaseManage_ChannelInterference(ByVal baseID As Long, ByVal channelNo As Long)
        RaiseEvent OnInterferenceDetected(baseID, channelNo)
    End Sub

    ''' <summary>
    ''' KeyPad Status Handler
    ''' </summary>
    ''' <param name="BaseTag">BaseID in which Keypad is being placed</param>
    ''' <param name="KeyID">Keypad ID</param>
    ''' <param name="InputStatus">Keypad key pressbe Type</param>
    ''' <param name="ChargeStatus">Keypad Charge Status</param>
    ''' <param name="BatteryVoltage">Keypad Battery Voltage</param>
    ''' <param name="RfIntensity">Rf-Intensity</param>
    Private Sub Hardware_KeyStatusHandler(ByVal BaseTag As String, ByVal KeyID As Long, ByVal InputStatus As Long, ByVal ChargeStatus As Long, ByVal BatteryVoltage As Double, ByVal RfIntensity As Long)
        RaiseEvent OnKeyStatusEvent(BaseTag, KeyID, InputStatus, ChargeStatus, BatteryVoltage, RfIntensity)
    End Sub
#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Treats the text as an IP address when it splits on dots into exactly four parts that each
    ''' convert to a Byte.
    ''' </summary>
    Private Function IsIPAddress(ByVal portAddress As String) As Boolean
        Dim strArray As Object
        Dim counter As Long
        Dim isIP As Boolean = False
        Try
            strArray = Split(portAddress, ".", -1, CompareMethod.Text)
            If IsArray(strArray) Then
                For index As Long = LBound(strArray) To UBound(strArray)
                    counter += 1
                    ' CByte throws for a part that is not numeric or lies outside 0 to 255, and
                    ' the catch turns that into False.
                    strArray(index) = CByte(strArray(index))
                Next
                isIP = (counter = 4)
            End If
        Catch ex As Exception
            Return isIP
        End Try

        Return isIP
    End Function

    ''' <summary>
    ''' Keeps one response per keypad serial, the last one seen: for A:1, B:3, A:2 the result holds
    ''' A:2 and B:3.
    ''' </summary>
    Private Function GetRecentResponseListPerKeyPad(ByVal responseList As List(Of Response)) As List(Of Response)
        'key = keypadSerialNumber, value = reponse
        Dim tmpResponseList As New Dictionary(Of String, Response)
        For Each _res As Response In responseList
            If Not tmpResponseList.ContainsKey(_res.KeypadSerial) Then
                tmpResponseList.Add(_res.KeypadSerial, _res)
            Else
                tmpResponseList.Item(_res.KeypadSerial) = _res
            End If
        Next
        Dim returnResponseList As New List(Of Response)
        For Each _keypadResponse As KeyValuePair(Of String, Response) In tmpResponseList
            returnResponseList.Add(_keypadResponse.Value)
        Next
        Return returnResponseList
    End Function

    ''' <summary>
    ''' Sleeps 150 times for 100 ms and then, if the cycle has not completed, forces completion.
    ''' Abort from HardwareInitializationCompleteCheckSub ends it early.
    ''' </summary>
    Private Sub hardwareInitializationThreadSub()
        Try
            Dim waitStepMilliseconds As Integer = 100
            For Total As Integer = 1 To _hardwareInitializationTimeOut / waitStepMilliseconds
                Thread.Sleep(waitStepMilliseconds)
            Next
            If _raiseHardwareInitializationComplete Then
                ' If no MyVote report was counted, the Enjoy object is rebuilt and rewired before
                ' completion is forced, restoring the handlers ConnectAllBases removed before it
                ' tried MyVote.
                If _myVoteBaseCounter < 1 Then
                    InstantiateEnjoyObject()
                End If
                ' All three flags are forced True so the check below raises the event with
                ' whatever _baseList holds at that moment.
                _myVoteInitializationComplete = True
                _proVoteInitializationComplete = True
                _enjoyVoteInitializationComplete = True
                HardwareInitializationCompleteCheckSub()
            End If
        Catch ex As ThreadAbortException
            'This exception will be caught if thread will be aborted 
            'There is no need to log this exception
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Raises HardwareInitializationComplete at most once per cycle: the raise flag is cleared
    ''' first, so later reports and the timeout thread find it False. The MyVote and ProVote
    ''' counters are reset here; the Enjoy counter is reset by ConnectAllBases.
    ''' </summary>
    Private Sub HardwareInitializationCompleteCheckSub()
        If _raiseHardwareInitializationComplete Then
            If _myVoteInitializationComplete AndAlso _proVoteInitializationComplete AndAlso _enjoyVoteInitializationComplete Then
                _raiseHardwareInitializationComplete = False
                _myVoteInitializationComplete = False
                _proVoteInitializationComplete = False
                _enjoyVoteInitializationComplete = False
                _myVoteBaseCounter = 0
                _proVoteBaseCounter = 0
                Dim _hardwarebaseCount As Integer = 0
                For Each _base As Base In _baseList
                    If _base.Licensed Then
                        _hardwarebaseCount = _hardwarebaseCount + 1
                    End If
                Next
                RaiseEvent HardwareInitializationComplete(_hardwarebaseCount, _baseList.Count)
                ' When this runs on the timeout thread itself, Abort raises ThreadAbortException
                ' there and hardwareInitializationThreadSub catches it without logging; from a
                ' report handler it ends the remaining wait.
                If hardwareInitializationThread IsNot Nothing Then
                    If hardwareInitializationThread.IsAlive Then
                        hardwareInitializationThread.Abort()
                    End If
                End If
            End If
        End If
    End Sub

    Private Function IsPollIDExists(ByVal pollID As String) As Boolean
        ' An ID counts as existing only after ClosePolling has stored ranges for it; a poll that
        ' is open or was never closed is not found.
        Return _pollDictionary.ContainsKey(pollID)
    End Function
    ''' <summary>
    ''' Draws IDs from Utility.GetPollID until one is not among the IDs of closed polls.
    ''' </summary>
    Private Function GetUniquePollID() As String
        Dim pollID As String = String.Empty
        pollID = Utility.GetPollID()
        While (IsPollIDExists(pollID))
            pollID = Utility.GetPollID()
        End While
        Return pollID
    End Function

    ''' <summary>
    ''' Replaces the saved question when a poll is reopened, so OpenPolling(pollID) reuses the
    ''' latest settings.
    ''' </summary>
    Private Sub AddUpdatePollQuestion(ByVal pollID As String, ByRef questionObject As QuestionTypes.Question)
        If _pollQuestionDictionary.ContainsKey(pollID) Then
            _pollQuestionDictionary(pollID) = questionObject
        Else
            _pollQuestionDictionary.Add(pollID, questionObject)
        End If
    End Sub
    ''' <summary>
    ''' Called first by every OpenPolling overload, so a second open fails before any base or state
    ''' is touched.
    ''' </summary>
    Private Sub CheckPollingOpen()
        If _isPollingOpened Then
            Throw New MelreTorPolling("Polling is already open.")
        End If
    End Sub

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Starts a discovery cycle: the timeout thread, a cleared _baseList, reset flags and counters,
    ''' teardown of existing connections, then serial, Enjoy and, when needed, MyVote discovery.
    ''' Completion is reported later through HardwareInitializationComplete.
    ''' </summary>
    Public Sub ConnectAllBases()

        Try
            _isPollingOpened = False
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - start Connect All Bases")


            ' The timeout thread is a background thread, so it does not keep the process alive; it
            ' reads _raiseHardwareInitializationComplete only after its wait.
            hardwareInitializationThread = New System.Threading.Thread(AddressOf hardwareInitializationThreadSub)
            hardwareInitializationThread.IsBackground = True

            hardwareInitializationThread.Start()

            ' Clearing the list drops licence and enabled state from the previous cycle; the first
            ' report of each base then creates a new, enabled entry.
            _baseList.Clear()

            _raiseHardwareInitializationComplete = True
            _myVoteInitializationComplete = False
            _proVoteInitializationComplete = False
            _enjoyVoteInitializationComplete = False
            _myVoteBaseCounter = 0
            _proVoteBaseCounter = 0
            _enjoyVoteBaseCounter = 0
            ' Existing connections are torn down family by family before any new discovery starts.
            If _baseDictionary.Count > 0 Then
                DisconnectAllProVoteBases()
                DisconnectAllEnjoyBases()
                DisconnectAllMyVoteBases()
            End If

            ' Every serial port found becomes part of the ProVote completion target; with none,
            ' the family is marked complete at once.
            _proVoteBaseConnected = Utility.GetAllSerialPorts.Length
            If _proVoteBaseConnected > 0 Then
                ConnectAllProVoteBases()
            Else
                _proVoteInitializationComplete = True
            End If
            ConnectAllEnjoyBases()
            ' MyVote discovery runs only when no Enjoy report has been counted by the time
            ' ConnectAllEnjoyBases returns, and the Enjoy handlers and child objects are released
            ' first. Without MyVote reports, _myVoteInitializationComplete is set only by the
            ' timeout thread.
            If _enjoyVoteBaseCounter < 1 Then
                RemoveEnjoyObjectEventHandlers()
                ConnectAllMyVoteBases()
            End If


            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - end Connect All Bases")

        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        Finally
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - end")
        End Try
    End Sub

    ''' <summary>
    ''' The whole string picks the family, then each part is connected on its own: COM3,COM5
    ''' classifies as ProVotePort and becomes ConnectSerialBase for COM3 and for COM5. MyVote
    ''' strings are split by Utility.SplitString instead of the comma and hyphen delimiters.
    ''' </summary>
    Public Sub Connect(ByVal portAddress As String)
        Dim connectBaseType As Enums.BaseType
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - " & portAddress & " - Base Type: " & connectBaseType.ToString & " - Connect ")
            Dim delimeters() As Char = {","c, "-"c}
            Dim portAddresses() As String = portAddress.Split(delimeters, StringSplitOptions.RemoveEmptyEntries)

            If portAddress IsNot Nothing Then
                If GetBaseType(portAddress) = Enums.BaseType.Ethernet Then
                    For Each subPortAddress As String In portAddresses
                        ConnectEthernetPort(subPortAddress.Trim)
                    Next
                ElseIf GetBaseType(portAddress) = Enums.BaseType.ProVotePort Then
                    For Each subPortAddress As String In portAddresses
                        ConnectSerialBase(subPortAddress.Trim)
                    Next
                ElseIf GetBaseType(portAddress) = Enums.BaseType.Enjoy Then
                    For Each subPortAddress As String In portAddresses
                        ConnectEnjoy(subPortAddress.Trim)
                    Next
                Else
                    portAddresses = Utility.SplitString(portAddress)
                    For Each subPortAddress As String In portAddresses
                        ConnectMyVote(subPortAddress.Trim)
                    Next
                End If
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - " & portAddress & " - Base Type: " & connectBaseType.ToString & " - Connected ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Probes every serial port with a base-information request and creates a real base object only
    ''' for ports where the shared flag isDetectedBasePVC is still truthy after the wait.
    ''' </summary>
    Public Sub ConnectAllProVoteBases()
        Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - start")

        ' Existing serial entries are removed first, so ConnectSerialBase builds fresh objects
        ' instead of only re-requesting information.
        DisconnectAllProVoteBases()
        Dim serialPorts() As String = Utility.GetAllSerialPorts
        For Each port As String In serialPorts
            ' The same DTO and SerialPort objects are reused for every port; only the manager and
            ' comm objects are new each time.
            objdto.PortName = port
            objSerialPort.PortName = port
            objPortManager = New SerialPortManager(objdto)
            objSerialPortManager = New SerialPortComm(objdto, objPortManager)
            portName = port
            objSerialPortManager.Connect()
            SendMessage(Enums.MessageTypeCodes.RequestBaseInformation)
            ' Each port costs at least one second: the probe connection stays open for this wait
            ' and is closed before ConnectSerialBase runs for the same port.
            System.Threading.Thread.Sleep(1000)
            objSerialPortManager.Disconnect()
            If isDetectedBasePVC Then
                ConnectSerialBase(port)
            End If
            ' Reset after each port so the next probe starts from True.
            isDetectedBasePVC = True
        Next
    End Sub
    ''' <summary>
    ''' Public variant of ConnectEnjoy that passes the device type and the keypad ID range to
    ''' Enjoy.ConnectBase and returns its result.
    ''' </summary>
    Public Function ConnectEnjoy(ByVal deviceType As Enums.EnjoyDeviceType, ByVal portAddress As String, ByVal minID As Integer, ByVal maxID As Integer) As Boolean
        Dim isConnected As Boolean = False
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - start Connecting Enjoy portAddress: " & portAddress & " - ")
            InstantiateEnjoyObject()
            If Not _baseDictionary.ContainsKey(BaseController.ENJOY_KEY) AndAlso enjoyBaseObj IsNot Nothing Then
                SyncLock _baseDictionary
                    _baseDictionary.Add(BaseController.ENJOY_KEY, enjoyBaseObj)
                End SyncLock
            End If
            isConnected = DirectCast(_baseDictionary(BaseController.ENJOY_KEY), Enjoy).ConnectBase(deviceType, portAddress, minID, maxID)
            If (isConnected = True) Then
                Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Connected Enjoy Base portAddress: " & portAddress & " -  ")
            Else
                Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Failed to Connect Enjoy Base portAddress: " & portAddress & " -  ")
            End If

            Return isConnected
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the MyVote connection: DisconnectAllMyVoteBases removes the object from the
    ''' dictionary and detaches its handlers, InstantiateMyVoteObject reattaches them on the
    ''' retained object, and the object is registered again before ConnectAll.
    ''' </summary>
    Public Sub ConnectAllMyVoteBases()
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - start")

            DisconnectAllMyVoteBases()

            InstantiateMyVoteObject()

            If Not _baseDictionary.ContainsKey(BaseController.MYVOTE_KEY) AndAlso myVoteBaseObj IsNot Nothing Then
                SyncLock _baseDictionary
                    _baseDictionary.Add(BaseController.MYVOTE_KEY, myVoteBaseObj)
                End SyncLock

            End If
            DirectCast(_baseDictionary(BaseController.MYVOTE_KEY), MyVote).ConnectAll("1-8")


            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - MyVote BaseID: 1-8 - Connected ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        Finally
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - end")
        End Try
    End Sub
    ''' <summary>
    ''' Same rebuild for the Enjoy object; the child objects released during the disconnect are
    ''' initialised again by InstantiateEnjoyObject before ConnectAll.
    ''' </summary>
    Public Sub ConnectAllEnjoyBases()
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - start")
            DisconnectAllEnjoyBases()
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - start Connect Enjoy Base(s) ")
            InstantiateEnjoyObject()

            If Not _baseDictionary.ContainsKey(BaseController.ENJOY_KEY) AndAlso enjoyBaseObj IsNot Nothing Then
                SyncLock _baseDictionary
                    _baseDictionary.Add(BaseController.ENJOY_KEY, enjoyBaseObj)
                End SyncLock
            End If
            DirectCast(_baseDictionary(BaseController.ENJOY_KEY), Enjoy).ConnectAll()
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - end Connect Enjoy Base(s) ")

        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        Finally
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - end")
        End Try
    End Sub

    ''' <summary>
    ''' Routes by address type, then marks matching _baseList entries disconnected; the entries stay
    ''' in the list.
    ''' </summary>
    Public Sub DisconnectBase(ByVal portAddress As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - " & portAddress & " -  Disconnecting ")
            Dim baseTypeValue As Enums.BaseType
            baseTypeValue = GetBaseType(portAddress)
            If baseTypeValue = Enums.BaseType.Ethernet Then
                DisconnectEthernetBase(portAddress)
            ElseIf baseTypeValue = Enums.BaseType.ProVotePort Then
                DisconnectProVoteBase(portAddress)
            ElseIf baseTypeValue = Enums.BaseType.MyVote Then
                DisconnectMyVoteBase(portAddress)
            ElseIf baseTypeValue = Enums.BaseType.Enjoy Then
                DisconnectEnjoy(portAddress)
            End If
            DisconnectBaseInList(portAddress)
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - " & portAddress & " - Disconnected ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub


    ''' <summary>
    ''' Tears down every dictionary entry. Setting _isPollingOpened False here skips ClosePolling,
    ''' so no close message is sent and no Marker is stored for a poll open at this point.
    ''' </summary>
    Public Sub DisconnectAllBases()
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnecting All ")
            _isPollingOpened = False
            If _baseDictionary.Count > 0 Then
                For Each key As String In _baseDictionary.Keys
                    Dim operationBase As IBase = _baseDictionary(key)

                    If operationBase IsNot Nothing Then
                        If key = MYVOTE_KEY Then
                            ' The MyVote object closes its base connection before the common
                            ' Disable and DisConnect below.
                            DirectCast(operationBase, MyVote).CloseBaseConnection()
                            DisconnectAllBaseInList(Enums.BaseType.MyVote)

                            _enjoyVoteBaseCounter = 0
                        ElseIf key = ENJOY_KEY Then

                            Dim enjoyBaseObject As Enjoy = DirectCast(operationBase, Enjoy)
                            DisconnectAllBaseInList(Enums.BaseType.Enjoy)

                        Else
                            ' Serial and Ethernet objects lose their property and keypad handlers
                            ' before teardown; the shared objects keep theirs.
                            RemoveHandler operationBase.OnBaseProperties, AddressOf Port_OnBaseProperties
                            RemoveHandler operationBase.OnKeypadResponse, AddressOf Port_OnKeypadResponse

                        End If
                        operationBase.Disable()

                        operationBase.DisConnect()
                        ' The key itself is also marked in _baseList, which matches a serial or IP
                        ' entry whose BaseID equals it.
                        DisconnectBaseInList(key)
                    End If
                Next
                ' Cleared after the loop, since removing entries while enumerating Keys would
                ' throw.
                _baseDictionary.Clear()
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnected All ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Order: disable and disconnect the shared object, drop its key, mark its bases disconnected,
    ''' then detach handlers and release child objects; the object stays in enjoyBaseObj for reuse.
    ''' </summary>
    Public Sub DisconnectAllEnjoyBases()
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " Disconnect All Enjoy Bases ")

            If _baseDictionary.Count > 0 Then
                If _baseDictionary.ContainsKey(ENJOY_KEY) Then
                    Dim enjoyBaseObject As Enjoy = DirectCast(_baseDictionary(ENJOY_KEY), Enjoy)

                    enjoyBaseObject.Disable()
                    enjoyBaseObject.DisConnect()
                    _baseDictionary.Remove(ENJOY_KEY)
                    DisconnectAllBaseInList(Enums.BaseType.Enjoy)
                    RemoveEnjoyObjectEventHandlers()
                End If
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnected All Enjoy Bases ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Same order as DisconnectAllEnjoyBases, with CloseBaseConnection first; the object stays in
    ''' myVoteBaseObj for reuse.
    ''' </summary>
    Public Sub DisconnectAllMyVoteBases()
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " Disconnect All MyVote Bases ")
            If _baseDictionary.Count > 0 Then
                If _baseDictionary.ContainsKey(BaseController.MYVOTE_KEY) Then
                    Dim myVoteBaseObject As MyVote = DirectCast(_baseDictionary(BaseController.MYVOTE_KEY), MyVote)

                    myVoteBaseObject.CloseBaseConnection()
                    myVoteBaseObject.Disable()
                    myVoteBaseObject.DisConnect()
                    _baseDictionary.Remove(MYVOTE_KEY)
                    DisconnectAllBaseInList(Enums.BaseType.MyVote)

                    _enjoyVoteBaseCounter = 0
                    RemoveMyVoteObjectEventHandlers()
                End If
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnected All MyVote Bases ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Keys are copied to an array because DisconnectProVoteBase removes entries: with keys COM3,
    ''' COM4 and MyVoteKey the loop visits all three, removes both serial entries and skips
    ''' MyVoteKey through the type check.
    ''' </summary>
    Public Sub DisconnectAllProVoteBases()
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnect All SerialBases All ")

            If _baseDictionary.Count > 0 Then
                Dim portnames((_baseDictionary.Keys.Count - 1)) As String
                _baseDictionary.Keys.CopyTo(portnames, 0)
                For Each key As String In portnames
                    DisconnectProVoteBase(key)
                Next
                DisconnectAllBaseInList(Enums.BaseType.ProVotePort)
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnected All ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Marks the list entry enabled before the hardware call, so IsEnabled is True even when the
    ''' family-specific enable returns False.
    ''' </summary>
    Public Function EnableBase(ByVal portAddress As String) As Boolean
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - " & portAddress & " - Enabling ")
            Dim baseTypeValue As Enums.BaseType = GetBaseType(portAddress)
            EnableBaseInList(portAddress)
            If baseTypeValue = Enums.BaseType.Ethernet Then
                Return EnableEthernetBase(portAddress)
            ElseIf baseTypeValue = Enums.BaseType.ProVotePort Then
                Return EnableProVoteBase(portAddress)
            ElseIf baseTypeValue = Enums.BaseType.MyVote Then
                Return EnableMyVoteBase(portAddress)
            ElseIf baseTypeValue = Enums.BaseType.Enjoy Then
                Return EnableEnjoyBase(portAddress)
            End If
            Return False
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try

    End Function
    ''' <summary>
    ''' Shared objects are enabled as a whole through their family method; every other key goes
    ''' through EnableBase.
    ''' </summary>
    Public Sub EnableAllBases()
        Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Enable All Bases Start")
        If _baseDictionary.Count > 0 Then
            For Each key As String In _baseDictionary.Keys
                If key = MYVOTE_KEY Then
                    EnableAllMyVoteBases()
                ElseIf key = ENJOY_KEY Then
                    EnableAllEnjoyBases()
                Else
                    EnableBase(key)
                End If
            Next
        End If

        Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Enable All Bases End")
    End Sub
    ''' <summary>
    ''' Calls EnableProVoteBase on every key; keys that are not serial bases return False there and
    ''' change nothing.
    ''' </summary>
    Public Sub EnableAllProVoteBases()
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnect All SerialBases All ")

            If _baseDictionary.Count > 0 Then
                For Each key As String In _baseDictionary.Keys
                    EnableProVoteBase(key)
                Next
                EnableAllBaseInList(Enums.BaseType.ProVotePort)
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnected All ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Enables every base inside the shared MyVote object at once, then marks all MyVote entries
    ''' enabled.
    ''' </summary>
    Public Sub EnableAllMyVoteBases()
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnect All SerialBases All ")

            If _baseDictionary.Count > 0 Then
                If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                    DirectCast(_baseDictionary(MYVOTE_KEY), MyVote).Enable()
                    EnableAllBaseInList(Enums.BaseType.MyVote)
                End If
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnected All ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Enables every base inside the shared Enjoy object at once, then marks all Enjoy entries
    ''' enabled.
    ''' </summary>
    Public Sub EnableAllEnjoyBases()
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Enable All Enjoy bases ")

            If _baseDictionary.Count > 0 Then
                If _baseDictionary.ContainsKey(ENJOY_KEY) Then
                    DirectCast(_baseDictionary(ENJOY_KEY), Enjoy).Enable()
                    EnableAllBaseInList(Enums.BaseType.Enjoy)
                End If
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Enabled All ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Calls EnableEthernetBase on every key; keys that are not Ethernet bases return False there
    ''' and change nothing.
    ''' </summary>
    Public Sub EnableAllEthernetBases()
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnect All SerialBases All ")

            If _baseDictionary.Count > 0 Then
                For Each key As String In _baseDictionary.Keys
                    EnableEthernetBase(key)
                Next
                EnableAllBaseInList(Enums.BaseType.Ethernet)
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnected All ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Disables on the hardware first, then clears IsEnabled; Port_OnBaseProperties replays that
    ''' flag when the base reports again.
    ''' </summary>
    Public Sub DisableBase(ByVal portAddress As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - " & portAddress & " - Disabling ")
            Dim baseTypeValue As Enums.BaseType = GetBaseType(portAddress)
            If baseTypeValue = Enums.BaseType.Ethernet Then
                DisableEthernetBase(portAddress)
            ElseIf baseTypeValue = Enums.BaseType.ProVotePort Then
                DisableProVoteBase(portAddress)
            ElseIf baseTypeValue = Enums.BaseType.MyVote Then
                DisableMyVoteBase(portAddress)
            ElseIf baseTypeValue = Enums.BaseType.Enjoy Then
                DisableEnjoyBase(portAddress)
            End If
            DisableBaseInList(portAddress)
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - " & portAddress & " - Disabling End ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Shared objects are disabled as a whole through their family method; every other key goes
    ''' through DisableBase.
    ''' </summary>
    Public Sub DisableAllBases()
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Disable All Bases Start")


            If _baseDictionary.Count > 0 Then
                For Each key As String In _baseDictionary.Keys
                    If key = MYVOTE_KEY Then
                        DisableAllMyVoteBases()
                    ElseIf key = ENJOY_KEY Then
                        DisableAllEnjoyBases()
                    Else
                        DisableBase(key)
                    End If
                Next
            End If

            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Disable All Bases End")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Calls DisableProVoteBase on every key; it ignores keys that are not serial bases.
    ''' </summary>
    Public Sub DisableAllProVoteBases()
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnect All SerialBases All ")

            If _baseDictionary.Count > 0 Then
                For Each key As String In _baseDictionary.Keys
                    DisableProVoteBase(key)
                Next
                DisableAllBaseInList(Enums.BaseType.ProVotePort)
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnected All ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Disables every base inside the shared MyVote object at once, then clears IsEnabled on all
    ''' MyVote entries.
    ''' </summary>
    Public Sub DisableAllMyVoteBases()
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnect All SerialBases All ")
            If _baseDictionary.Count > 0 Then
                If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                    DirectCast(_baseDictionary(MYVOTE_KEY), MyVote).Disable()
                    DisableAllBaseInList(Enums.BaseType.MyVote)
                End If
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnected All ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Disables every base inside the shared Enjoy object at once, then clears IsEnabled on all
    ''' Enjoy entries.
    ''' </summary>
    Public Sub DisableAllEnjoyBases()
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disable All Enjoy Bases")

            If _baseDictionary.Count > 0 Then
                If _baseDictionary.ContainsKey(ENJOY_KEY) Then
                    DirectCast(_baseDictionary(ENJOY_KEY), Enjoy).Disable()
                    DisableAllBaseInList(Enums.BaseType.Enjoy)
                End If
            End If

            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disabled All Enjoy Bases ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Calls DisableEthernetBase on every key; it ignores keys that are not Ethernet bases.
    ''' </summary>
    Public Sub DisableAllEthernetBases()
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnect All SerialBases All ")

            If _baseDictionary.Count > 0 Then
                For Each key As String In _baseDictionary.Keys
                    DisableEthernetBase(key)
                Next
                DisableAllBaseInList(Enums.BaseType.Ethernet)
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, "  Disconnected All ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Reopens a poll that has been closed at least once, using the question saved for it. The
    ''' saved object's runtime type name selects the overload, so a type whose name is not one of
    ''' the eight listed opens nothing and raises no error.
    ''' </summary>
    Public Sub OpenPolling(ByVal pollID As String)
        Dim question As QuestionTypes.Question
        CheckPollingOpen()
        If IsPollIDExists(pollID) = False Then
            Throw New MelreTorPollID("Poll ID: " & pollID & "  does not exist.")
        End If
        question = _pollQuestionDictionary(pollID)
        If question IsNot Nothing Then
            Select Case question.GetType.Name
                Case "Choice"
                    OpenPollingFunction(DirectCast(question, QuestionTypes.Choice), pollID)
                Case "Grade"
                    OpenPollingFunction(DirectCast(question, QuestionTypes.Grade), pollID)
                Case "Message"
                    OpenPollingFunction(DirectCast(question, QuestionTypes.Message), pollID)
                Case "Number"
                    OpenPollingFunction(DirectCast(question, QuestionTypes.Number), pollID)
                Case "RushAnswer"
                    OpenPollingFunction(DirectCast(question, QuestionTypes.RushAnswer), pollID)
                Case "Sequence"
                    OpenPollingFunction(DirectCast(question, QuestionTypes.Sequence), pollID)
                Case "SignIn"
                    OpenPollingFunction(DirectCast(question, QuestionTypes.SignIn), pollID)
                Case "TrueFalse"
                    OpenPollingFunction(DirectCast(question, QuestionTypes.TrueFalse), pollID)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Reopens an existing poll as a Choice with only Options set; every other Choice setting keeps
    ''' its default.
    ''' </summary>
    Public Sub OpenPolling(ByVal maxResponseValue As Integer, ByVal pollID As String)
        CheckPollingOpen()
        If IsPollIDExists(pollID) = False Then
            Throw New MelreTorPollID("Poll ID: " & pollID & "  does not exist.")
        End If
        Dim choiceObject As New QuestionTypes.Choice()
        choiceObject.Options = maxResponseValue
        OpenPollingFunction(choiceObject, pollID)
    End Sub

    ''' <summary>
    ''' The ID-taking overloads from here on share one rule: polling must be closed and the ID must
    ''' already hold recorded ranges, otherwise MelreTorPolling or MelreTorPollID is thrown before
    ''' any base is contacted.
    ''' </summary>
    Public Sub OpenPolling(ByVal Choice As QuestionTypes.Choice, ByVal pollID As String)
        CheckPollingOpen()
        If IsPollIDExists(pollID) = False Then
            Throw New MelreTorPollID("Poll ID: " & pollID & "  does not exist.")
        End If
        OpenPollingFunction(Choice, pollID)
    End Sub
    Public Sub OpenPolling(ByVal Grade As QuestionTypes.Grade, ByVal pollID As String)
        CheckPollingOpen()
        If IsPollIDExists(pollID) = False Then
            Throw New MelreTorPollID("Poll ID: " & pollID & "  does not exist.")
        End If
        OpenPollingFunction(Grade, pollID)
    End Sub
    Public Sub OpenPolling(ByVal RushAnswer As QuestionTypes.RushAnswer, ByVal pollID As String)
        CheckPollingOpen()
        If IsPollIDExists(pollID) = False Then
            Throw New MelreTorPollID("Poll ID: " & pollID & "  does not exist.")
        End If
        OpenPollingFunction(RushAnswer, pollID)
    End Sub
    Public Sub OpenPolling(ByVal Sequence As QuestionTypes.Sequence, ByVal pollID As String)
        CheckPollingOpen()
        If IsPollIDExists(pollID) = False Then
            Throw New MelreTorPollID("Poll ID: " & pollID & "  does not exist.")
        End If
        OpenPollingFunction(Sequence, pollID)
    End Sub
    Public Sub OpenPolling(ByVal SignIn As QuestionTypes.SignIn, ByVal pollID As String)
        CheckPollingOpen()
        If IsPollIDExists(pollID) = False Then
            Throw New MelreTorPollID("Poll ID: " & pollID & "  does not exist.")
        End If
        OpenPollingFunction(SignIn, pollID)
    End Sub
    Public Sub OpenPolling(ByVal Number As QuestionTypes.Number, ByVal pollID As String)
        CheckPollingOpen()
        If IsPollIDExists(pollID) = False Then
            Throw New MelreTorPollID("Poll ID: " & pollID & "  does not exist.")
        End If
        OpenPollingFunction(Number, pollID)
    End Sub
    Public Sub OpenPolling(ByVal Message As QuestionTypes.Message, ByVal pollID As String)
        CheckPollingOpen()
        If IsPollIDExists(pollID) = False Then
            Throw New MelreTorPollID("Poll ID: " & pollID & "  does not exist.")
        End If
        OpenPollingFunction(Message, pollID)
    End Sub
    Public Sub OpenPolling(ByVal TrueFalse As QuestionTypes.TrueFalse, ByVal pollID As String)
        CheckPollingOpen()
        If IsPollIDExists(pollID) = False Then
            Throw New MelreTorPollID("Poll ID: " & pollID & "  does not exist.")
        End If
        OpenPollingFunction(TrueFalse, pollID)
    End Sub

    ''' <summary>
    ''' Opens a new Choice poll with Options 10 and returns its new ID.
    ''' </summary>
    Public Function OpenPolling() As String
        CheckPollingOpen()
        Return OpenPolling(10)
    End Function
    Public Function OpenPolling(ByVal maxResponseValue As Integer) As String
        CheckPollingOpen()
        Dim pollID As String = String.Empty
        Dim choiceObject As New QuestionTypes.Choice()
        choiceObject.Options = maxResponseValue
        Return OpenPolling(choiceObject)
    End Function

    ''' <summary>
    ''' Overloads without a poll ID create a fresh ID, open it and return it; that ID becomes valid
    ''' for the ID-taking overloads only after ClosePolling.
    ''' </summary>
    Public Function OpenPolling(ByVal Choice As QuestionTypes.Choice) As String
        CheckPollingOpen()
        Dim pollID As String = GetUniquePollID()
        OpenPollingFunction(Choice, pollID)
        Return pollID
    End Function
    Public Function OpenPolling(ByVal Grade As QuestionTypes.Grade) As String
        CheckPollingOpen()
        Dim pollID As String = GetUniquePollID()
        OpenPollingFunction(Grade, pollID)
        Return pollID
    End Function
    Public Function OpenPolling(ByVal RushAnswer As QuestionTypes.RushAnswer) As String
        CheckPollingOpen()
        Dim pollID As String = GetUniquePollID()
        OpenPollingFunction(RushAnswer, pollID)
        Return pollID
    End Function
    Public Function OpenPolling(ByVal Sequence As QuestionTypes.Sequence) As String
        CheckPollingOpen()
        Dim pollID As String = GetUniquePollID()
        OpenPollingFunction(Sequence, pollID)
        Return pollID
    End Function
    Public Function OpenPolling(ByVal SignIn As QuestionTypes.SignIn) As String
        CheckPollingOpen()
        Dim pollID As String = GetUniquePollID()
        OpenPollingFunction(SignIn, pollID)
        Return pollID
    End Function
    Public Function OpenPolling(ByVal Number As QuestionTypes.Number) As String
        CheckPollingOpen()
        Dim pollID As String = GetUniquePollID()
        OpenPollingFunction(Number, pollID)
        Return pollID
    End Function
    Public Function OpenPolling(ByVal Message As QuestionTypes.Message) As String
        CheckPollingOpen()
        Dim pollID As String = GetUniquePollID()
        OpenPollingFunction(Message, pollID)
        Return pollID
    End Function
    Public Function OpenPolling(ByVal TrueFalse As QuestionTypes.TrueFalse) As String
        CheckPollingOpen()
        Dim pollID As String = GetUniquePollID()
        OpenPollingFunction(TrueFalse, pollID)
        Return pollID
    End Function

    ''' <summary>
    ''' Records the open poll's range and sends a close message to every base. With the poll started
    ''' at 37 and 52 responses stored, the range saved is OffSet 37, Count 15.
    ''' </summary>
    Public Sub ClosePolling()
        If _isPollingOpened = False Then
            Throw New MelreTorPolling("No polling session is open.")
        End If
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " Sending ")
            _isPollingOpened = False
            ' With no bases present, polling is marked closed but nothing is recorded for the
            ' poll.
            If _baseDictionary.Count > 0 Then
                Dim tmpMarker As Marker
                Dim tmpMarkerList As List(Of Marker)
                If _responseList.Count >= _currentPollMarker Then
                    tmpMarker = New Marker
                    tmpMarker.Count = _responseList.Count - _currentPollMarker
                    tmpMarker.OffSet = _currentPollMarker
                    ' A reopened poll gains a range only if new responses arrived. A poll closed
                    ' for the first time always gets one, even with Count 0, and that is what
                    ' makes its ID valid for the ID-taking OpenPolling overloads.
                    If _pollDictionary.ContainsKey(_currentPollID) Then
                        If tmpMarker.Count > 0 Then
                            _pollDictionary(_currentPollID).Add(tmpMarker)
                        End If
                    Else
                        tmpMarkerList = New List(Of Marker)
                        tmpMarkerList.Add(tmpMarker)
                        _pollDictionary.Add(_currentPollID, tmpMarkerList)
                    End If
                End If
                ' Every key, including MYVOTE_KEY and ENJOY_KEY, gets the close message through
                ' its IBase object.
                For Each _basePortAddress As String In _baseDictionary.Keys
                    SendClosePollingMessageToBase(_basePortAddress)
                Next
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " Sent ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the five flags into a new PollingGroup; the function has no As clause, so callers
    ''' receive it typed as Object.
    ''' </summary>
    Public Function CreatePollingGroup(ByVal OneToHundred As Boolean, ByVal HundredOneToTwoHundred As Boolean, ByVal TwoHundredOneToThreeHundred As Boolean, ByVal ThreeHundredOneToFourHundred As Boolean, ByVal FourHundredOneToFiveHundred As Boolean)
        Dim pollingGroup As New PollingGroup
        pollingGroup.OneToHundred = OneToHundred
        pollingGroup.HundredOneToTwoHundred = HundredOneToTwoHundred
        pollingGroup.TwoHundredOneToThreeHundred = TwoHundredOneToThreeHundred
        pollingGroup.ThreeHundredOneToFourHundred = ThreeHundredOneToFourHundred
        pollingGroup.FourHundredOneToFiveHundred = FourHundredOneToFiveHundred
        Return pollingGroup
    End Function

    ''' <summary>
    ''' Returns Nothing when the key is absent or the lookup throws; MyVote and Enjoy bases are
    ''' reachable only through MYVOTE_KEY and ENJOY_KEY here.
    ''' </summary>
    Public Function GetPollingGroups(ByVal portAddress As String) As PollingGroup
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Get Key Polling Of Group of " & portAddress)
            If _baseDictionary.ContainsKey(portAddress) Then
                Dim _baseObject As IBase = _baseDictionary(portAddress)
                If _baseObject IsNot Nothing Then
                    Return _baseObject.KeypadPollingGroups
                End If
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Passes the groups to the base object stored under the given key; an unknown key is only
    ''' logged.
    ''' </summary>
    Public Sub SetPollingGroups(ByVal portAddress As String, ByVal pollingGroup As PollingGroup)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Setting Keypad Polling Groups of " & portAddress)
            If _baseDictionary.ContainsKey(portAddress) Then
                Dim _baseObject As IBase = _baseDictionary(portAddress)
                If _baseObject IsNot Nothing Then
                    _baseObject.SetGroups(pollingGroup)
                End If
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Keypad Polling Groups of " & portAddress & " Have Been Set ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Writes all the responses against their polling question.
    ''' </summary>
    ''' <param name="TargetXMLFile">String - Path of XML file to which response will be written.</param>
    ''' <param name="OnlyMostRecentPerKeypad">Boolean - Sets constraint to get only most recent response against a keypad.</param>
    ''' <returns>Short - Returns zero on success otherwise returns negative value against failure cause.</returns>
    Public Function WriteXMLAllResponses(ByVal TargetXMLFile As String, ByVal OnlyMostRecentPerKeypad As Boolean) As Short
        Dim xmlWriteResult As Short
        Try
            ' CanWriteXML gates the write: -1 comes back with no responses and -2 with a poll
            ' open, and nothing is written in either case.
            xmlWriteResult = CanWriteXML()
            If xmlWriteResult = 0 Then
                Dim responseList As List(Of Response)
                ' Only closed polls are in _pollDictionary; each poll's ranges are joined and
                ' written to memory, and one file write follows the loop.
                For Each _question As KeyValuePair(Of String, List(Of Marker)) In _pollDictionary
                    responseList = New List(Of Response)
                    For Each _marker As Marker In _question.Value
                        ' A range whose offset is at or beyond the list end is skipped; a range
                        ' with Count 0 adds nothing.
                        If _responseList.Count > _marker.OffSet Then
                            responseList.AddRange(_responseList.GetRange(_marker.OffSet, _marker.Count))
                            ' The filter runs after each range is appended; since it keeps the
                            ' latest entry per keypad, running it again after later ranges yields
                            ' the same keypads and responses as filtering once at the end.
                            If OnlyMostRecentPerKeypad Then
                                responseList = GetRecentResponseListPerKeyPad(responseList)
                            End If
                        End If
                    Next
                    XMLManager.WriteToMemory(_question.Key, responseList)
                Next
                XMLManager.WriteXMLToFileStream(TargetXMLFile)
            End If
            Return xmlWriteResult
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Writes all the responses again a specific poll against relevant polling question.
    ''' </summary>
    ''' <param name="TargetXMLFile">String - Path of XML file to which response will be written.</param>
    ''' <param name="PollID">String - is ID of poll against which response will be written.</param>
    ''' <param name="OnlyMostRecentPerKeypad">Boolean - Sets constraint to get only most recent response against a keypad.</param>
    ''' <returns>Short - Returns zero on success otherwise returns negative value against failure cause.</returns>
    Public Function WriteXMLAgainstPollID(ByVal TargetXMLFile As String, ByVal PollID As String, ByVal OnlyMostRecentPerKeypad As Boolean) As Short
        Dim xmlWriteResult As Short
        Try
            ' Returns 0 even when the poll has no responses; in that case no file is written.
            xmlWriteResult = CanWriteXML()
            If xmlWriteResult = 0 Then
                Dim responseList As List(Of Response) = GetResponsesAgainstPollID(OnlyMostRecentPerKeypad, PollID)
                If responseList.Count > 0 Then
                    XMLManager.WriteToMemory(PollID, responseList)
                    XMLManager.WriteXMLToFileStream(TargetXMLFile)
                End If
            End If
            Return xmlWriteResult
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Writes, per poll, only responses at or after _responseListMarker. Polls left with no
    ''' responses are skipped, but the file is still written even if every poll was skipped.
    ''' </summary>
    Public Function WriteXMLAfterMarker(ByVal TargetXMLFile As String, ByVal OnlyMostRecentPerKeypad As Boolean) As Short
        Dim xmlWriteResult As Short
        Try
            xmlWriteResult = CanWriteXML()
            If xmlWriteResult = 0 Then
                Dim responseList As List(Of Response)
                For Each _question As KeyValuePair(Of String, List(Of Marker)) In _pollDictionary
                    responseList = New List(Of Response)
                    For Each _marker As Marker In _question.Value
                        If _responseList.Count > _marker.OffSet Then
                            ' Three cases per range: wholly before the marker it is skipped,
                            ' straddling the marker only its tail is taken, otherwise all of it.
                            ' With a range at 10 of 8 items and marker 14, items 14 to 17 are
                            ' taken; with marker 18 none, and with marker 5 all eight.
                            If _responseListMarker > _marker.OffSet Then
                                If _responseListMarker < _marker.OffSet + _marker.Count Then
                                    responseList.AddRange(_responseList.GetRange(_responseListMarker, _marker.OffSet + _marker.Count - _responseListMarker))
                                End If
                            Else
                                responseList.AddRange(_responseList.GetRange(_marker.OffSet, _marker.Count))
                            End If
                        End If
                    Next
                    If responseList.Count > 0 Then
                        If OnlyMostRecentPerKeypad Then
                            responseList = GetRecentResponseListPerKeyPad(responseList)
                        End If
                        XMLManager.WriteToMemory(_question.Key, responseList)
                    End If
                Next
                XMLManager.WriteXMLToFileStream(TargetXMLFile)
            End If
            Return xmlWriteResult
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Determines if the response can be retrieved or not.
    ''' </summary>
    ''' <returns>Short - Returns zero if responses can be retrieved otherwise returns negative value against failure cause.</returns>
    Public Function CanWriteXML() As Short
        ' The empty check comes first, so an open poll with no responses reports -1 rather than
        ' -2.
        If _responseList.Count = 0 Then Return -1 Else If _isPollingOpened Then Return -2 Else Return 0
    End Function

    ''' <summary>
    ''' Gets all the responses against the current question.
    ''' </summary>
    ''' <param name="OnlyMostRecentPerKeypad">Boolean - Sets constraint to get only most recent response against a keypad.</param>
    ''' <returns>List(Of Response) - Returns a list of response objects.</returns>
    Public Function GetResponses(ByVal OnlyMostRecentPerKeypad As Boolean) As List(Of Response)
        ' Reads the current poll's recorded ranges plus, while it is open, the live range from
        ' _currentPollMarker to the end.
        Return GetResponsesAgainstPollID(OnlyMostRecentPerKeypad, _currentPollID)
    End Function

    ''' <summary>
    ''' Gets all the responses against a particular question defined by the polling ID.
    ''' </summary>
    ''' <param name="OnlyMostRecentPerKeypad">Boolean - Sets constraint to get only most recent response against a keypad.</param>
    ''' <param name="PollID">String - is ID of poll against which the responses are needed.</param>
    ''' <returns>List(Of Response) - Returns a list of response objects.</returns>
    Public Function GetResponses(ByVal OnlyMostRecentPerKeypad As Boolean, ByVal PollID As String) As List(Of Response)
        ' Same as the one-argument form, for any poll ID.
        Return GetResponsesAgainstPollID(OnlyMostRecentPerKeypad, PollID)
    End Function

    ''' <summary>
    ''' Gets all the response available in raw format i.e. in proprietary data format.
    ''' </summary>
    ''' <param name="OnlyMostRecentPerKeypad">Boolean - Sets constraint to get only most recent response against a keypad.</param>
    ''' <param name="SetMarker">Boolean - Sets if the response marker will be set to latest response.</param>
    ''' <returns>List(Of Response) - Returns a list of response objects.</returns>
    Public Function GetResponses(ByVal OnlyMostRecentPerKeypad As Boolean, ByVal SetMarker As Boolean) As List(Of Response)
        ' With SetMarker the OnlyMostRecentPerKeypad flag is not applied. The range starts at
        ' the later of the previous call's end and the current poll's start. Both
        ' _lastResponseIndex and _responseListMarker then move to the current end. With the
        ' poll started at 12, the last end at 5 and 20 responses, items 12 to 19 are returned
        ' and the next call starts at 20.
        Dim responseList As New List(Of Response)
        If SetMarker Then
            Dim offSetValue As Integer = _lastResponseIndex
            If _currentPollMarker > offSetValue Then
                offSetValue = _currentPollMarker
            End If
            _lastResponseIndex = _responseList.Count
            responseList.AddRange(_responseList.GetRange(offSetValue, _lastResponseIndex - offSetValue))
            _responseListMarker = _lastResponseIndex
        Else
            responseList = GetResponsesAgainstPollID(OnlyMostRecentPerKeypad, _currentPollID)
        End If
        Return responseList
    End Function

    ''' <summary>
    ''' Returns items from _responseListMarker to the current end and keeps that end in
    ''' _lastResponseMarkerIndex. The marker moves only when SetResponseMarker is called, so
    ''' reading again first returns the same items plus any new ones.
    ''' </summary>
    Public Function GetResponsesAfterMarker(ByVal OnlyMostRecentPerKeypad As Boolean) As List(Of Response)
        ' With _responseListMarker at 30 and 42 responses, items 30 to 41 come back and 42 is kept
        ' in _lastResponseMarkerIndex.
        Dim responseList As New List(Of Response)
        _lastResponseMarkerIndex = _responseList.Count
        responseList = _responseList.GetRange(_responseListMarker, _lastResponseMarkerIndex - _responseListMarker)
        If OnlyMostRecentPerKeypad Then
            responseList = GetRecentResponseListPerKeyPad(responseList)
        End If
        Return responseList
    End Function

    ''' <summary>
    ''' Joins every recorded range of the poll and, while that poll is the open one, the live range
    ''' too. With ranges OffSet 0 Count 5 and the poll reopened at 12 with 20 responses, items 0 to
    ''' 4 and 12 to 19 are returned. An unknown ID gives an empty list.
    ''' </summary>
    Public Function GetResponsesAgainstPollID(ByVal OnlyMostRecentPerKeypad As Boolean, ByVal PollID As String) As List(Of Response)
        Dim responseList As New List(Of Response)
        If _pollDictionary.ContainsKey(PollID) Then
            Dim markerList As List(Of Marker) = _pollDictionary.Item(PollID)
            For Each _marker As Marker In markerList
                If _responseList.Count > _marker.OffSet Then
                    responseList.AddRange(_responseList.GetRange(_marker.OffSet, _marker.Count))
                End If
            Next
        End If
        If _isPollingOpened AndAlso PollID = _currentPollID Then
            responseList.AddRange(_responseList.GetRange(_currentPollMarker, _responseList.Count - _currentPollMarker))
        End If
        If OnlyMostRecentPerKeypad Then
            responseList = GetRecentResponseListPerKeyPad(responseList)
        End If
        Return responseList
    End Function

    ''' <summary>
    ''' Sets the resposne marker to current index
    ''' </summary>
    Public Sub SetResponseMarker()
        ' Moves the marker to the end seen by the last GetResponsesAfterMarker, not to the current
        ' end, so responses that arrived after that read stay after the marker.
        _responseListMarker = _lastResponseMarkerIndex
    End Sub

    ''' <summary>
    ''' Gets all the responses
    ''' </summary>
    Public Function GetAllResponses(ByVal OnlyMostRecentPerKeypad As Boolean) As List(Of Response)
        ' Without filtering, the live _responseList itself is returned, not a copy.
        Dim responseList As New List(Of Response)
        If OnlyMostRecentPerKeypad Then
            Return GetRecentResponseListPerKeyPad(_responseList)
        Else
            Return _responseList
        End If
    End Function

    ''' <summary>
    ''' Clears all the previous responses.
    ''' </summary>
    Public Sub ClearAllResponses()
        ' Poll IDs and their questions are dropped with the responses, so no earlier ID is
        ' accepted by the ID-taking OpenPolling overloads afterwards. _currentPollID and the open
        ' flag are kept, and an open poll then collects from index 0.
        _responseList.Clear()
        _pollDictionary.Clear()
        _pollQuestionDictionary.Clear()
        _lastResponseMarkerIndex = 0
        _lastResponseIndex = 0
        _currentPollMarker = 0
        ' Called last so it copies the just-zeroed _lastResponseMarkerIndex into
        ' _responseListMarker.
        SetResponseMarker()
    End Sub

    ''' <summary>
    ''' Sets the base properties like base address, keypad limit and rf-power.
    ''' </summary>
    ''' <param name="baseID">String - having value between 1 and 8. Represents the base ID.</param>
    ''' <param name="baseAddress">String - must be hex value between "11" and "FF". Represents the base address.</param>
    ''' <param name="KeyIDMin">Long - must be between 1 and Keypad ID Max  - Represents the minimum value of keypad ID.</param>
    ''' <param name="KeyIDMax">Long - must be between Keypad ID Min and 200 - Represents the maximum value of keypad ID.</param>
    ''' <param name="rfPower">Enumeration - Represents the Rf-Power value.</param>
    ''' <remarks>If the keypad ID range is shrinked then the keypads whose ID lies outside the range will automatically be deleted.</remarks>
    Public Function SetBaseProperties(ByVal portAddress As String, ByVal baseID As String, Optional ByVal baseAddress As String = "", Optional ByVal rfPower As Enums.RFPower = Enums.RFPower.RF_Default, Optional ByVal KeyIDMin As Long = 1, Optional ByVal KeyIDMax As Long = 200) As Boolean
        Dim baseobject As IBase
        Dim _baseType As Enums.BaseType
        Dim isOperationDone As Boolean = False
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Set Base Identification of " & portAddress)
            _baseType = GetBaseType(portAddress)
            ' Serial bases receive only baseID and baseAddress; rfPower and the keypad ID range go
            ' only to MyVote.
            If _baseType = Enums.BaseType.ProVotePort Then
                If _baseDictionary.ContainsKey(portAddress) Then
                    baseobject = _baseDictionary(portAddress)
                    If baseobject IsNot Nothing Then
                        baseobject.SetBaseIdentificationProperties(baseID, baseAddress)
                        isOperationDone = True
                    End If
                End If
            ElseIf _baseType = Enums.BaseType.MyVote Then
                If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                    Dim myvoteBaseObject As MyVote = DirectCast(_baseDictionary(MYVOTE_KEY), MyVote)
                    ' When the MyVote ID changes, the old entry is removed from _baseList; a later
                    ' report under the new ID is then not found by Port_OnBaseProperties, which
                    ' adds and enables it as a new entry.
                    If (portAddress.Trim <> baseID.Trim) Then
                        Dim basetoremove As Base = Nothing
                        For Each b As Base In _baseList
                            If (b.BaseID = portAddress) Then
                                basetoremove = b
                                Exit For
                            End If
                        Next
                        If (Not basetoremove Is Nothing) Then
                            _baseList.Remove(basetoremove)

                        End If
                    End If

                    myvoteBaseObject.SetConfig(portAddress, baseID, baseAddress, KeyIDMin, KeyIDMax, rfPower)
                    isOperationDone = True

                End If
            ElseIf _baseType = Enums.BaseType.Enjoy Then
                ' For Enjoy the baseID argument is written as the device serial number and that
                ' call's result is returned; other address types return False.
                If _baseDictionary.ContainsKey(ENJOY_KEY) Then
                    Dim enjoyBaseObject As Enjoy = DirectCast(_baseDictionary(ENJOY_KEY), Enjoy)
                    isOperationDone = enjoyBaseObject.WriteDeviceSerialNumber(portAddress, baseID)
                End If
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
            Throw ex
        End Try
        Return isOperationDone
    End Function
    ''' <summary>
    ''' Ethernet bases given here go through the shared MyVote object, not DorravoEthernetPort,
    ''' and all MyVote bases are disconnected first.
    ''' </summary>
    Public Sub InitializeEthernetHardware(ByVal BaseIds As String, ByVal BaseIps As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - start")
            DisconnectAllMyVoteBases()

            ' The handlers are reattached and the object re-registered, because
            ' DisconnectAllMyVoteBases removed both.
            InstantiateMyVoteObject()
            If Not _baseDictionary.ContainsKey(BaseController.MYVOTE_KEY) AndAlso myVoteBaseObj IsNot Nothing Then
                SyncLock _baseDictionary
                    _baseDictionary.Add(BaseController.MYVOTE_KEY, myVoteBaseObj)
                End SyncLock

            End If
            DirectCast(_baseDictionary(BaseController.MYVOTE_KEY), MyVote).ConnectEthernet(BaseIds, BaseIps)

            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - MyVote BaseID: 1-8 - Connected ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        Finally
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - end")
        End Try
    End Sub
    ''' <summary>
    ''' A key found in the dictionary is asked directly; otherwise a MyVote address is passed as an
    ''' ID to the shared object. Any other address that is not a key does nothing.
    ''' </summary>
    Public Sub RequestBaseInformation(ByVal portAddress As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Requesting base info of " & portAddress)
            Dim baseTypeValue As Enums.BaseType = GetBaseType(portAddress)
            Dim baseobject As IBase
            If _baseDictionary.ContainsKey(portAddress) Then
                baseobject = _baseDictionary(portAddress)
                If baseobject IsNot Nothing Then
                    baseobject.RequestBaseInformation()
                End If
            ElseIf baseTypeValue = Enums.BaseType.MyVote Then
                If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                    DirectCast(_baseDictionary(MYVOTE_KEY), MyVote).RequestBaseInformation(portAddress)
                End If
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Requesting base info of " & portAddress & " end")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' For Enjoy the serial is read into the ByRef argument; for other types only a
    ''' base-information request is sent and serialNumber is not touched here. Returns True unless
    ''' an exception was thrown.
    ''' </summary>
    Public Function ReadDeviceSerialNumber(ByVal port As String, ByRef serialNumber As String, ByVal isDefault As Boolean) As Boolean
        Dim isOperationDone = False
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Requesting serial number info of " & port)
            Dim portBaseType As Enums.BaseType = GetBaseType(port)


            If portBaseType = Enums.BaseType.Enjoy Then

                enjoyBaseObj.ReadDeviceSerialNumber(port, serialNumber, isDefault)

            Else
                RequestBaseInformation(port)

            End If
            isOperationDone = True
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Requesting serial number info of " & port & " end")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
        Return isOperationDone
    End Function
    ''' <summary>
    ''' MYVOTE_KEY and ENJOY_KEY are found directly in the dictionary, so the shared objects are
    ''' asked through IBase.RequestBaseInformation without an ID.
    ''' </summary>
    Public Sub RequestAllBasesInformation()
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Requesting base info of all bases")
            If _baseDictionary.Count > 0 Then
                For Each _basePortAddress As String In _baseDictionary.Keys
                    RequestBaseInformation(_basePortAddress)
                Next
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Requesting base info of all bases end")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the base object stored under the key; this is separate from the controller's own
    ''' _isPollingOpened flag.
    ''' </summary>
    Public Function IsPollingOpened(ByVal portAddress As String) As Boolean
        Dim pollingOpened As Boolean = False
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - " & portAddress & " - Enabling ")
            If _baseDictionary.ContainsKey(portAddress) Then
                Dim _baseObject As IBase = _baseDictionary(portAddress)
                If _baseObject IsNot Nothing Then
                    pollingOpened = _baseObject.IsPollingOpened
                End If
            End If
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - " & portAddress & " - Enabling End ")
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
        Return pollingOpened
    End Function

    ''' <summary>
    ''' With includeDisabledBases the live list is returned; otherwise a new list of licensed
    ''' entries, chosen by Licensed rather than IsEnabled.
    ''' </summary>
    Public Function GetBases(ByVal includeDisabledBases As Boolean) As List(Of Base)
        If includeDisabledBases Then
            Return _baseList
        Else
            Dim presentEnabledBaseList As New List(Of Base)
            For Each _base As Base In _baseList
                If _base.Licensed Then
                    presentEnabledBaseList.Add(_base)
                End If
            Next
            Return presentEnabledBaseList
        End If
    End Function

    Public Function GetBaseType(ByRef portAddress As String) As Enums.BaseType
        Try
            If portAddress.ToLower.Contains("com") Then
                Return Enums.BaseType.ProVotePort
            ElseIf IsIPAddress(portAddress) Then
                Return Enums.BaseType.Ethernet
            ElseIf portAddress.ToLower.Contains("hid") Then
                Return Enums.BaseType.Enjoy
            Else
                Return Enums.BaseType.MyVote
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Function

    ''' <summary>
    ''' Replaces the Licensing app IDs with the given ones and asks the Licensing object to reload
    ''' its serial numbers; licence flags already in _baseList are not recalculated here.
    ''' </summary>
    Public Sub SetAppID(ByVal ParamArray appIDs As Integer())
        licensingObj.versionAppID.Clear()
        For count As Integer = 0 To appIDs.Length - 1
            licensingObj.versionAppID.Add(appIDs(count))
        Next

        licensingObj.LoadSerialNumbers()

    End Sub

    ''' <summary>
    ''' And evaluates both sides, so GetBaseType runs even without a MyVote object; the call goes
    ''' through only for a MyVote address with the shared object registered.
    ''' </summary>
    Public Sub SetBasicFeature(ByVal portAddress As String, ByVal KeyReportMode As Long, ByVal KeyOffTime As Long, ByVal BackLightMode As Long, ByVal BuzzerMode As Long, ByVal CommitMode As Long)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Get Key Polling Of Group of " & portAddress)
            If _baseDictionary.ContainsKey(MYVOTE_KEY) And GetBaseType(portAddress) = Enums.BaseType.MyVote Then
                Dim _baseObject As IBase = _baseDictionary(MYVOTE_KEY)
                If _baseObject IsNot Nothing Then

                    DirectCast(_baseObject, MyVote).SetBasicFeature(portAddress, KeyReportMode, KeyOffTime, BackLightMode, BuzzerMode, CommitMode)


                End If
            End If


        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Same gate as SetBasicFeature. Nothing is returned here; BaseManage_BaseConfig forwards the
    ''' MyVote object's BaseConfig event as BaseConfig.
    ''' </summary>
    Public Sub GetConfig(ByVal portAddress As String)
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Get Key Polling Of Group of " & portAddress)
            If _baseDictionary.ContainsKey(MYVOTE_KEY) And GetBaseType(portAddress) = Enums.BaseType.MyVote Then
                Dim _baseObject As IBase = _baseDictionary(MYVOTE_KEY)
                If _baseObject IsNot Nothing Then

                    DirectCast(_baseObject, MyVote).GetConfig(portAddress)


                End If
            End If


        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Requires the MyVote entry in the dictionary, but the request itself goes through the
    ''' retained myVoteBaseObj field.
    ''' </summary>
    Public Sub AutoChannelChange(ByVal baseID As Long)
        Try

            If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                Dim _baseObject As IBase = _baseDictionary(MYVOTE_KEY)
                If _baseObject IsNot Nothing Then
                    Dim temp As MyVote = DirectCast(_baseObject, MyVote)
                    myVoteBaseObj.AutoChannelChange(baseID)
                End If
            End If


        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Sends the keypad ID to the shared MyVote object when it is registered; other families are
    ''' not involved.
    ''' </summary>
    Public Sub KeypadRemoteOff(ByVal keypadID As Long)
        Try

            If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                Dim _baseObject As IBase = _baseDictionary(MYVOTE_KEY)
                If _baseObject IsNot Nothing Then

                    DirectCast(_baseObject, MyVote).KeypadRemoteOff(keypadID)
                End If
            End If


        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Passes the base ID to the shared MyVote object; BasicFeatureHandler forwards that object's
    ''' BasicFeature event.
    ''' </summary>
    Public Sub GetBasicFeature(ByVal baseID As String)
        Try

            If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                Dim _baseObject As IBase = _baseDictionary(MYVOTE_KEY)
                If _baseObject IsNot Nothing Then

                    DirectCast(_baseObject, MyVote).GetBasicFeature(baseID)
                End If
            End If


        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Returns False when no MyVote object is registered or the call throws; the object's
    ''' MatchStatus event is forwarded by BaseManage_MatchStatus.
    ''' </summary>
    Public Function StartMatch(ByVal baseID As String) As Boolean
        Try

            If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                Dim _baseObject As IBase = _baseDictionary(MYVOTE_KEY)
                If _baseObject IsNot Nothing Then

                    Return DirectCast(_baseObject, MyVote).StartMatch(baseID)
                End If
            End If


        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Returns False when no MyVote object is registered or the call throws.
    ''' </summary>
    Public Function StopMatch() As Boolean
        Try
            If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                Dim _baseObject As IBase = _baseDictionary(MYVOTE_KEY)
                If _baseObject IsNot Nothing Then

                    Return DirectCast(_baseObject, MyVote).StopMatch()
                End If
            End If


        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' For Enjoy, success means SetKeypadID returned a value above 0. The address decides the
    ''' family, so an address matching none of the type tests goes to MyVote.
    ''' </summary>
    Public Function KeypadSetConfig(ByVal keyID As Long, ByVal offTime As Long, Optional ByVal portAddress As String = "") As Boolean
        Dim isOperationDone As Boolean = False
        Try
            Dim keypadBaseType As Enums.BaseType = GetBaseType(portAddress)
            If keypadBaseType = Enums.BaseType.MyVote Then
                If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                    Dim _baseObject As IBase = _baseDictionary(MYVOTE_KEY)
                    If _baseObject IsNot Nothing Then
                        DirectCast(_baseObject, MyVote).KeypadSetConfig(keyID, offTime)
                    End If
                End If
            ElseIf keypadBaseType = Enums.BaseType.Enjoy Then
                If Not enjoyBaseObj Is Nothing Then
                    If (enjoyBaseObj.SetKeypadID(portAddress, keyID) > 0) Then
                        isOperationDone = True
                    End If
                End If
            End If

        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
        Return isOperationDone
    End Function
    ''' <summary>
    ''' KeyManage_KeyModelInfo forwards the MyVote object's KeyModelInfo event, so callers read
    ''' results from that event.
    ''' </summary>
    Public Sub KeypadGetModelInfo()
        Try

            If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                Dim _baseObject As IBase = _baseDictionary(MYVOTE_KEY)
                If _baseObject IsNot Nothing Then

                    DirectCast(_baseObject, MyVote).KeypadGetModelInfo()
                End If
            End If


        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub
    ''' <summary>
    ''' Reset the handsetID(Serial Number) Of default base
    ''' </summary>
    ''' <param name="port"></param>
    Public Function ResetDeviceSerialNumber(ByVal port As String) As Boolean
        Try
            If Not enjoyBaseObj Is Nothing Then

                Return enjoyBaseObj.ResetDeviceSerialNumber(port)

            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Function


    ''' <summary>
    ''' Uses the myVoteBaseObj field directly, so it works whenever the object has been created,
    ''' even after its key was removed from the dictionary.
    ''' </summary>
    Public Sub SetBaseMatchMode(ByVal baseID As Long, ByVal matchMode As Enums.BaseMatchMode, ByVal baseName As String)
        Try
            If Not myVoteBaseObj Is Nothing Then
                myVoteBaseObj.SetMatchMode(baseID, matchMode, baseName)
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Same field access as SetBaseMatchMode; BaseManage_MatchMode forwards the object's
    ''' BaseAddConfig event.
    ''' </summary>
    Public Sub GetBaseMatchMode(ByVal baseID As Long)
        Try
            If Not myVoteBaseObj Is Nothing Then
                myVoteBaseObj.GetMatchMode(baseID)
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Writes through objSerialPortManager, which only ConnectAllProVoteBases assigns, so it runs
    ''' only after that method has created the probe objects.
    ''' </summary>
    Private Sub SendMessage(ByVal messageType As Enums.MessageTypeCodes)
        Dim pl As New Payload()
        Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Sending Message '" & messageType.ToString() & "'")

        pl.MessageTypeCode = messageType
        objSerialPortManager.Write(pl.FormatForSending())


        isPVCConnectCalled = True
    End Sub
    ''' <summary>
    ''' True when no MyVote object is registered, since nothing is called; otherwise the object's
    ''' own result, or False if it throws.
    ''' </summary>
    Public Function ExitBackgroundSignin() As Boolean
        Dim returnValue As Boolean = True
        Try
            If _baseDictionary.ContainsKey(MYVOTE_KEY) Then
                Dim _baseObject As IBase = _baseDictionary(MYVOTE_KEY)
                If _baseObject IsNot Nothing Then
                    returnValue = DirectCast(_baseObject, MyVote).ExitBackgroundSignin()
                End If
            End If
        Catch ex As Exception
            returnValue = False
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
        End Try
        Return returnValue
    End Function
#End Region

End Class
