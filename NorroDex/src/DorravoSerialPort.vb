' Wraps one serial-attached base behind IBase. The port-name constructors build a
' DTOSerialBaseProperties and a SerialPortManager, then register the instance in the shared
' portList. Connect subscribes to the manager's base events and Enable to its keypad responses,
' and each handler re-raises them with this port's name attached. Votes go into _voteList only
' while polling is open, a flag that SendOpenPollingMessageToBase sets after sending its three
' messages. Polling can be opened or closed only while BaseStatus is Enabled, so Enable must run
' before SendOpenPollingMessageToBase.
Imports System.ComponentModel
Imports System.IO.Ports
Class DorravoSerialPort
    Implements IBase

#Region "Events"
    ''' <summary>
    ''' SelectedOption is a String here, while the manager supplies a Long that
    ''' PortManager_OnKeypadResponse converts before raising this event.
    ''' </summary>
    Event OnKeypadResponse(ByVal sessionID As String, ByVal COMPort As String, ByVal baseID As Long, ByVal baseAddress As Long, ByVal KeypadAddress As Long, ByVal KeypadSerialNumber As Long, _
                          ByVal Timestamp As Long, ByVal BatteryLevel As Long, ByVal FirmwareVersionMajor As Long, ByVal FirmwareVersionMinor As Long, ByVal SelectedOption As String) Implements IBase.OnKeypadResponse

    Event OnBaseAcknowledge(ByVal COMPort As String) Implements IBase.OnBaseAcknowledge
    Event OnBaseProperties(ByVal COMPort As String, ByVal baseID As Long, ByVal baseAddress As Long, ByVal baseFirmwareMajor As Long, ByVal baseFirmwareMinor As Long, _
                           ByVal baseSerialNumber As String, ByVal PollingMode As Long, ByRef keypadPollingGroups As PollingGroup) Implements IBase.OnBaseProperties

    ''' <summary>
    ''' Not part of IBase. It is raised with _baseId as this instance last stored it, not a value
    ''' reported in the disconnect.
    ''' </summary>
    Event OnBaseDisconnect(ByVal COMPort As String, ByVal baseID As Long)


#End Region

#Region "Properties"

#Region "Private Members"

    ''' <summary>
    ''' Only the full constructor copies these defaults into the manager's settings. The
    ''' PortName-only constructor passes just the port name.
    ''' </summary>
    Private _readBufferSize As Integer = 1024
    Private _baudRate As Integer = 115200
    Private _dataBits As Integer = 8
    Private _readTimeout As Integer = -1
    Private _writeTimeout As Integer = 500
    Private _status As Enums.BaseStatus = Enums.BaseStatus.Disconnected
    Private _stopBits As Enums.StopBits = Enums.StopBits.One
    Private _handshake As Enums.HandShake = Enums.HandShake.RequestToSend
    Private _parity As Enums.Parity = Enums.Parity.None
    Private _keypadPollingGroup As PollingGroup
    Private _portName As String
    ''' <summary>
    ''' Written by PortManager_OnKeypadResponse under a lock on the list itself. VoteList, VoteCount
    ''' and IsVoteReceived read it without that lock.
    ''' </summary>
    Private _voteList As New List(Of Response)
    Private _baseId As Integer
    Private _baseAddress As Long
    Private _firmwareVersionMajor As Long
    Private _firmwareVersionMinor As Long
    Private _serialNumber As String
    ''' <summary>
    ''' Gates vote recording. SendOpenPollingMessageToBase sets it and SendClosePollingMessageToBase
    ''' clears it, each only while the base is Enabled.
    ''' </summary>
    Private _isPollingOpened As Boolean = False
    Private _isConnected As Boolean = False

#End Region
    ''' <summary>
    ''' Returns the live list rather than a copy, so callers see votes as they arrive.
    ''' </summary>
    Public ReadOnly Property VoteList As List(Of Response) Implements IBase.VoteList
        Get
            Return _voteList
        End Get
    End Property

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
    ''' The setter changes only the local field and sends nothing to the base, unlike
    ''' SetBaseIdentificationProperties.
    ''' </summary>
    Public Property BaseID As Integer Implements IBase.BaseID
        Get
            Return _baseId
        End Get
        Set(value As Integer)
            _baseId = value
        End Set
    End Property

    ''' <summary>
    ''' Like BaseID, this setter stores the value locally only.
    ''' </summary>
    Public Property BaseAddress As Long
        Get
            Return _baseAddress
        End Get
        Set(value As Long)
            _baseAddress = value
        End Set
    End Property

    Public Property PortName As String
        Get
            Return _portName
        End Get
        Set(value As String)
            _portName = value
        End Set
    End Property

    Public Property FirmwareVersionMajor As Long
        Get
            Return _firmwareVersionMajor
        End Get
        Set(value As Long)
            _firmwareVersionMajor = value
        End Set
    End Property

    Public Property FirmwareVersionMinor As Long
        Get
            Return _firmwareVersionMinor
        End Get
        Set(value As Long)
            _firmwareVersionMinor = value
        End Set
    End Property

    Public Property VoteCount As Integer
        Get
            Return VoteList.Count
        End Get
        Set(value As Integer)

        End Set
    End Property

    Public ReadOnly Property ReadTimeout As Integer
        Get
            Return _readTimeout
        End Get
    End Property

    Public ReadOnly Property WriteTimeout As Integer
        Get
            Return _writeTimeout
        End Get
    End Property

    Public ReadOnly Property ReadBufferSize As Integer
        Get
            Return _readBufferSize
        End Get
    End Property
    Public ReadOnly Property BaudRate As Integer
        Get
            Return _baudRate
        End Get
    End Property
    Public ReadOnly Property DataBits As Integer
        Get
            Return _dataBits
        End Get
    End Property
    Public ReadOnly Property StopBits As Enums.StopBits
        Get
            Return _stopBits
        End Get
    End Property
    Public ReadOnly Property Parity As Enums.Parity
        Get
            Return _parity
        End Get
    End Property
    Public ReadOnly Property Handshake As Enums.HandShake
        Get
            Return _handshake
        End Get
    End Property

    ''' <summary>
    ''' Connect, DisConnect, Enable and Disable also write this value through _status.
    ''' </summary>
    Public Property BaseStatus As Enums.BaseStatus Implements IBase.BaseStatus
        Get
            Return _status
        End Get
        Set(value As Enums.BaseStatus)
            _status = value
        End Set
    End Property
    ''' <summary>
    ''' Holds whatever was set last: either by SetGroups or by the groups a base reports in
    ''' PortManager_OnBaseProperties.
    ''' </summary>
    Public ReadOnly Property KeypadPollingGroups As PollingGroup Implements IBase.KeypadPollingGroups
        Get
            Return _keypadPollingGroup
        End Get
    End Property


#End Region

#Region "Public Members"

    ''' <summary>
    ''' Sends only the port name into the manager's settings and leaves the remaining DTO fields at
    ''' whatever DTOSerialBaseProperties defaults to.
    ''' </summary>
    Public Sub New(ByVal PortName As String)
        MyBase.New()
        Me.PortName = PortName
        objDTOBaseProps = New DTOSerialBaseProperties
        objDTOBaseProps.PortName = Me.PortName
        objPortManager = New SerialPortManager(objDTOBaseProps)
        AddToList()
    End Sub
    ''' <summary>
    ''' Creates neither the DTO nor the manager and does not join portList. Every method that uses
    ''' objPortManager therefore needs one of the other constructors.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Fields are assigned first so that the properties read below return the caller's values.
    ''' Those values are then copied into the DTO before the manager is built from it.
    ''' </summary>
    Public Sub New(ByVal PortName As String, ByVal BitsPerByte As Integer, ByVal ReadBufferSize As Integer, _
                       ByVal BaudRate As Integer, ByVal ReadTimeout As Integer, _
                       ByVal WriteTimeout As Integer, ByVal StopBit As Enums.StopBits, _
                       ByVal Parity As Enums.Parity, ByVal HandShake As Enums.HandShake)
        MyBase.New()
        objDTOBaseProps = New DTOSerialBaseProperties
        Me._portName = PortName
        Me._dataBits = BitsPerByte
        Me._readBufferSize = ReadBufferSize
        Me._baudRate = BaudRate
        Me._stopBits = StopBit
        Me._parity = Parity
        Me._handshake = HandShake
        Me._readTimeout = ReadTimeout
        Me._writeTimeout = WriteTimeout
        objDTOBaseProps.PortName = Me.PortName
        objDTOBaseProps.DataBits = DataBits
        objDTOBaseProps.ReadBufferSize = Me.ReadBufferSize
        objDTOBaseProps.BaudRate = Me.BaudRate
        objDTOBaseProps.StopBits = StopBits
        objDTOBaseProps.Parity = Me.Parity
        objDTOBaseProps.Handshake = Me.Handshake
        objDTOBaseProps.ReadTimeout = Me.ReadTimeout
        objDTOBaseProps.WriteTimeout = Me.WriteTimeout
        objPortManager = New SerialPortManager(objDTOBaseProps)
        AddToList()
    End Sub
#End Region

#Region "Private Iterior"

    ''' <summary>
    ''' Every command to the base goes through this manager. It stays Nothing unless a constructor
    ''' that takes a port name has run.
    ''' </summary>
    Private objPortManager As SerialPortManager = Nothing
    Private objDTOBaseProps As DTOSerialBaseProperties


    ''' <summary>
    ''' Subscribed only by Enable. Responses that arrive while polling is closed are dropped, with
    ''' no vote stored and no event raised.
    ''' </summary>
    Public Sub PortManager_OnKeypadResponse(ByVal sessionID As String, ByVal baseID As Long, ByVal baseAddress As Long, ByVal keypadAddress As Long, ByVal keypadSerialNumber As Long, _
                          ByVal timeStamp As Long, ByVal batteryLevel As Long, ByVal firmwareVersionMajor As Long, ByVal firmwareVersionMinor As Long, ByVal selectedOption As Long)
        If _isPollingOpened = True Then
            SyncLock _voteList
                ' Subtracting 48 from the option code gives the answer text. For example, a
                ' selectedOption of 51 becomes "3".
                _voteList.Add(Utility.CreateVote(CStr(selectedOption - 48), keypadAddress, keypadSerialNumber.ToString(), timeStamp))
            End SyncLock
            RaiseEvent OnKeypadResponse(sessionID, PortName, baseID, baseAddress, keypadAddress, keypadSerialNumber, _
                         timeStamp, batteryLevel, firmwareVersionMajor, firmwareVersionMinor, (CStr(selectedOption - 48)))
        End If

    End Sub


    ''' <summary>
    ''' Overwrites the local identity, firmware, serial number and polling groups with the values
    ''' the base reports.
    ''' </summary>
    Public Sub PortManager_OnBaseProperties(ByVal baseID As Long, ByVal baseAddress As Long, ByVal baseFirmwareMajor As Long, ByVal baseFirmwareMinor As Long, ByVal baseSerialNumber As Long, ByVal PollingMode As Long, ByVal pollingGroups As Long)
        _baseId = CInt(baseID)
        _baseAddress = baseAddress
        _firmwareVersionMajor = baseFirmwareMajor
        _firmwareVersionMinor = baseFirmwareMinor
        ' The serial number is shown as hex, padded to at least six digits. For example, 4660
        ' becomes "1234" and then "001234".
        _serialNumber = Hex(baseSerialNumber).PadLeft(6, "0"c)
        ' Replaces any groups previously stored by SetGroups.
        _keypadPollingGroup = GetPollingGroups(CInt(pollingGroups))
        RaiseEvent OnBaseProperties(PortName, baseID, baseAddress, baseFirmwareMajor, baseFirmwareMinor, _serialNumber, PollingMode, _keypadPollingGroup)
    End Sub

    Public Sub PortManager_OnBaseAcknowledge()
        RaiseEvent OnBaseAcknowledge(PortName)
    End Sub

    Private Sub PortManager_OnBaseDisconnect(ByVal COMPort As String)
        RaiseEvent OnBaseDisconnect(COMPort, _baseId)
    End Sub

    ''' <summary>
    ''' Handlers are attached before objPortManager.Connect so that events raised during the connect
    ''' are caught. The result is True whenever the manager's Connect returns. An exception from it
    ''' propagates before the state changes.
    ''' </summary>
    Public Function Connect() As Boolean Implements IBase.Connect
        AddHandler objPortManager.OnBaseProperties, AddressOf PortManager_OnBaseProperties
        AddHandler objPortManager.OnBaseAcknowledge, AddressOf PortManager_OnBaseAcknowledge
        AddHandler objPortManager.OnBaseDisconnect, AddressOf PortManager_OnBaseDisconnect
        objPortManager.Connect()
        _isConnected = True
        _status = Enums.BaseStatus.Connected
        Return True
    End Function

    ''' <summary>
    ''' Detaches the three base handlers. It does not detach the keypad handler that Enable added.
    ''' </summary>
    Public Sub DisConnect() Implements IBase.DisConnect
        RemoveHandler objPortManager.OnBaseProperties, AddressOf PortManager_OnBaseProperties
        RemoveHandler objPortManager.OnBaseAcknowledge, AddressOf PortManager_OnBaseAcknowledge
        RemoveHandler objPortManager.OnBaseDisconnect, AddressOf PortManager_OnBaseDisconnect
        objPortManager.DisConnect()
        _isConnected = False
        _status = Enums.BaseStatus.Disconnected
    End Sub

    ''' <summary>
    ''' Calling Disable first removes any existing subscription. Repeated Enable calls therefore
    ''' keep one handler instead of raising OnKeypadResponse once per call. Removing a handler that
    ''' is not attached does nothing.
    ''' </summary>
    Public Sub Enable() Implements IBase.Enable
        Disable()
        AddHandler objPortManager.OnKeypadResponse, AddressOf PortManager_OnKeypadResponse
        _status = Enums.BaseStatus.Enabled

    End Sub

    ''' <summary>
    ''' Stops vote delivery without changing _isPollingOpened.
    ''' </summary>
    Public Sub Disable() Implements IBase.Disable
        RemoveHandler objPortManager.OnKeypadResponse, AddressOf PortManager_OnKeypadResponse
        _status = Enums.BaseStatus.Disabled

    End Sub


    ''' <summary>
    ''' The message is sent before the strings are converted. A non-numeric baseID or baseAddress
    ''' throws only after the base was already told.
    ''' </summary>
    Public Sub SetBaseIdentificationProperties(ByVal baseID As String, ByVal baseAddress As String) Implements IBase.SetBaseIdentificationProperties
        objPortManager.SetBaseIdentificationProperties(Enums.MessageTypeCodes.BaseIdentificationProperties, baseID, baseAddress)
        _baseId = CInt(baseID)
        _baseAddress = CLng(baseAddress)
    End Sub

    ''' <summary>
    ''' The stored groups are sent again later by SendSessionKeypadOptions when polling opens.
    ''' </summary>
    Public Sub SetGroups(ByVal objPollingGroup As PollingGroup) Implements IBase.SetGroups
        objPortManager.SetPollingGroups(Enums.MessageTypeCodes.SessionKeypadOptions, objPollingGroup)
        _keypadPollingGroup = objPollingGroup
    End Sub

    Private Sub SendSessionPollingControl()
        objPortManager.SendSessionPollingControl(Enums.MessageTypeCodes.SessionPollingControl)
    End Sub

    ''' <summary>
    ''' The order is: open polling, then keypad options carrying the answer limit and stored groups,
    ''' then polling control. Only after these does the session ID go into the shared Config and
    ''' votes start being recorded. If the base is not Enabled, nothing happens.
    ''' </summary>
    Public Sub SendOpenPollingMessageToBase(ByVal maxValidAnswerNumber As Integer, ByVal sessionID As String) Implements IBase.SendOpenPollingMessageToBase
        If BaseStatus = Enums.BaseStatus.Enabled Then
            objPortManager.SendOpenPollingMessageToBase()
            SendSessionKeypadOptions(maxValidAnswerNumber)
            SendSessionPollingControl()
            Config.SessionID = sessionID
            _isPollingOpened = True
        End If
    End Sub

    ''' <summary>
    ''' Clearing the flag makes later keypad responses be ignored, even though the handler stays
    ''' attached.
    ''' </summary>
    Public Sub SendClosePollingMessageToBase() Implements IBase.SendClosePollingMessageToBase
        If BaseStatus = Enums.BaseStatus.Enabled Then
            objPortManager.SendClosePollingMessage()
            _isPollingOpened = False
        End If
    End Sub

    Private Sub SendSessionKeypadOptions(ByVal maxValidAnswerNumber As Integer)
        Try
            ' Utility converts the stored PollingGroup into a Long before it is sent.
            objPortManager.SendSessionKeypadOptions(Enums.MessageTypeCodes.SessionKeypadOptions, maxValidAnswerNumber, Utility.ChangePollingGroupsToLong(_keypadPollingGroup))
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Function GetPollingGroups(ByVal pollingGroups As Integer) As PollingGroup
        Return Utility.GetPollingGroups(pollingGroups)
    End Function

    Public Sub RequestBaseInformation() Implements IBase.RequestBaseInformation
        objPortManager.RequestBaseInformation(Enums.MessageTypeCodes.RequestBaseInformation)
    End Sub

    ''' <summary>
    ''' portList is created lazily on the first registration. Instances are never removed from it.
    ''' </summary>
    Private Sub AddToList()
        If portList Is Nothing Then portList = New List(Of DorravoSerialPort)
        portList.Add(Me)
    End Sub

    ''' <summary>
    ''' Shared by every instance and filled only by AddToList.
    ''' </summary>
    Friend Shared portList As List(Of DorravoSerialPort)

    ''' <summary>
    ''' Returns True as soon as any registered port holds at least one vote. It reads portList,
    ''' which is Nothing until a port-name constructor has run.
    ''' </summary>
    Private Shared Function IsVoteReceived() As Boolean
        For Each SerialDorravo As DorravoSerialPort In portList
            If SerialDorravo.VoteList.Count > 0 Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

End Class
