' Wraps one Ethernet base at an IP address: the constructors put the address, port and interval
' into a DTOEthernetBaseProperties and hand it to an EthernetPortManager, which does the network
' work. Events from the manager come back through the PortManager_ handlers, which cache base
' properties or append votes and then re-raise them as IBase events with this base's IP address
' added. Calls go in order: construct with an IP, Connect to receive properties and
' acknowledgements, Enable to receive keypad responses, then open polling, which only acts while
' the status is Enabled. Every instance built with an IP also joins the shared portList.
Imports log4net
''' <summary>
''' This class holds the implementaion of the port classes related to ethernet.Creates object for DTOethernetpropertes and sends it to support classes like EthernetPortmanager,
''' EthernetDataHandler & EthernetcommandHandler
''' </summary>
''' <remarks>This library maintains the voteList and send it to the calling application which implements this library.
''' This library gives calling application an option to use simulated/Actual devices.
''' </remarks>
Friend Class DorravoEthernetPort
    Implements IBase
#Region "Declarations and Properties"
    ''' <summary>
    ''' Default port. The constructors copy it into the DTO, and the PortNumber setter replaces it.
    ''' </summary>
    Dim _portNumber As Integer=2101
    ''' <summary>
    ''' Only the two-argument constructor copies the interval into the DTO. The one-argument
    ''' constructor leaves the DTO's interval at whatever value DTOEthernetBaseProperties starts
    ''' with.
    ''' </summary>
    Dim _interval As Integer=500
    Dim _ipAddress As String
    ''' <summary>
    ''' Connect, DisConnect, Enable, Disable and the BaseStatus setter all overwrite this. Opening
    ''' and closing polling check it for Enabled.
    ''' </summary>
    Dim _status As Enums.BaseStatus=Enums.BaseStatus.Disconnected
    Dim _keypadPollingGroup As PollingGroup
    Dim objPortManager As EthernetPortManager=Nothing
    ''' <summary>
    ''' PortManager_OnKeypadResponse appends to this list under a lock. VoteList and VoteCount
    ''' expose the same instance, not a copy.
    ''' </summary>
    Dim _voteList As New List(Of Response)
    ''' <summary>
    ''' Set by SendOpenPollingMessageToBase and cleared by SendClosePollingMessageToBase, but only
    ''' while the status is Enabled.
    ''' </summary>
    Public _isPollingOpened As Boolean=False
    Dim _isConnected As Boolean=False
    ''' <summary>
    ''' Shared by all instances and created lazily by AddToList. Instances built with the
    ''' parameterless constructor are never added.
    ''' </summary>
    Friend Shared portList As List(Of DorravoEthernetPort)
    Dim _baseId As Integer
    Dim _baseAddress As Long
    Dim _serialNumber As String
    Dim _firmwareVersionMajor As Long
    Dim _firmwareVersionMinor As Long
    Dim objDTOBaseProps As DTOEthernetBaseProperties
    Event OnKeypadResponse(ByVal sessionID As String, ByVal baseIpAddress As String, baseID As Long, baseAddress As Long, keypadAddress As Long, keypadSerialNumber As Long, timeStamp As Long, batteryLevel As Long, firmwareVersionMajor As Long, firmwareVersionMinor As Long, answer As String) Implements IBase.OnKeypadResponse
    Event OnBaseAcknowledge(ByVal baseIpAddress As String) Implements IBase.OnBaseAcknowledge
    Event OnBaseProperties(baseIpAddress As String, baseID As Long, baseAddress As Long, baseFirmwareMajor As Long, baseFirmwareMinor As Long, baseSerialNumber As String, pollingMode As Long, ByRef pollinggroups As PollingGroup) Implements IBase.OnBaseProperties

    ''' <summary>
    ''' Returns the vote list to display the votes.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property VoteList As List(Of Response) Implements IBase.VoteList
        Get
            Return _voteList
        End Get
    End Property

    Public ReadOnly Property SerialNumber() As String Implements IBase.SerialNumber
        Get
            Return _serialNumber
        End Get
    End Property
    Public ReadOnly Property IsPollingOpened As Boolean Implements IBase.IsPollingOpened
        Get
            Return _isPollingOpened
        End Get
    End Property

    Public ReadOnly Property KeypadPollingGroups As PollingGroup Implements IBase.KeypadPollingGroups
        Get
            Return _keypadPollingGroup
        End Get
    End Property
    ''' <summary>
    ''' BaseID for ethernet base.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BaseID() As Integer Implements IBase.BaseID
        Get
            Return _baseId
        End Get
        Set(value As Integer)
            _baseId = value
        End Set
    End Property

    ''' <summary>
    ''' BaseAddress for ethernet base.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BaseAddress() As Long
        Get
            Return _baseAddress
        End Get
        Set(value As Long)
            _baseAddress = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the IP address of the base.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IPAddress As String
        Get
            Return _ipAddress
        End Get
    End Property

    ''' <summary>
    ''' Sets/gets the port number for corresponding IP address. Default is 2101.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PortNumber() As Integer
        Get
            Return _portNumber
        End Get
        Set(value As Integer)
            _portNumber = value
            If objDTOBaseProps IsNot Nothing Then
                objDTOBaseProps.PortNumber = value
                ' This builds a new port manager, but the handlers that Connect and Enable
                ' attached stay on the old one. Set the port before Connect. After the
                ' parameterless constructor the DTO is Nothing, so only the value is stored.
                objPortManager = New EthernetPortManager(objDTOBaseProps)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the interval of the base.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Interval As Integer
        Get
            Return _interval
        End Get
    End Property

    ''' <summary>
    ''' Returns the number of votes submitted for the keypads.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property VoteCount As Integer
        Get
            ' Counts the live list, so the value can change between calls while votes arrive.
            Return VoteList.Count
        End Get
    End Property

    ''' <summary>
    ''' Gets/Sets the Status of the local base.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BaseStatus As Enums.BaseStatus Implements IBase.BaseStatus
        Get
            Return _status
        End Get
        Set(value As Enums.BaseStatus)
            _status = value
        End Set
    End Property

#End Region

#Region "Constructors"
    Public Sub New(ByVal IPaddress As String)
        _ipAddress = IPaddress
        objDTOBaseProps = New DTOEthernetBaseProperties
        objDTOBaseProps.IPAddress = IPAddress
        ' This copies the port number in effect at construction, which is 2101 here. Setting
        ' PortNumber later rebuilds the port manager with the new port.
        objDTOBaseProps.PortNumber = PortNumber
        objPortManager = New EthernetPortManager(objDTOBaseProps)
        AddToList()
    End Sub
    ''' <summary>
    ''' Same as the one-argument constructor, except that the given interval is also stored in both
    ''' the field and the DTO.
    ''' </summary>
    Public Sub New(ByVal IPaddress As String, ByVal Interval As Integer)
        objDTOBaseProps = New DTOEthernetBaseProperties
        _ipAddress = IPaddress
        _interval = Interval
        objDTOBaseProps.IPAddress = IPAddress
        objDTOBaseProps.PortNumber = PortNumber
        objDTOBaseProps.Interval = _interval
        objPortManager = New EthernetPortManager(objDTOBaseProps)
        AddToList()
    End Sub
    ''' <summary>
    ''' Creates no DTO and no port manager and does not register in portList. Methods that use
    ''' objPortManager need one of the IP constructors.
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

#Region "Public Methods"

    Public Sub PortManager_OnKeypadResponse(ByVal sessionID As String, ByVal baseID As Long, ByVal baseAddress As Long, ByVal keypadAddress As Long, ByVal keypadSerialNumber As Long, ByVal timeStamp As Long, ByVal batteryLevel As Long, ByVal firmwareVersionMajor As Long, ByVal firmwareVersionMinor As Long, ByVal selectedOption As Long)
        ' The lock is taken on the list itself, so other code that needs a consistent view must
        ' lock the same object.
        SyncLock (Me._voteList)
            ' The option code is reduced by 48 and turned into a string. For example, 51 becomes
            ' "3". The event below repeats the same conversion, so both carry the same answer
            ' text.
            Me._voteList.Add(Utility.CreateVote(CType((selectedOption - 48), String), keypadAddress, keypadSerialNumber.ToString, timeStamp))
        End SyncLock
        RaiseEvent OnKeypadResponse(sessionID, Me.IPAddress, baseID, baseAddress, keypadAddress, keypadSerialNumber, timeStamp, batteryLevel, firmwareVersionMajor, firmwareVersionMinor, CType((selectedOption - 48), String))
    End Sub

    Public Sub PortManager_OnBaseProperties(ByVal baseID As Long, ByVal baseAddress As Long, ByVal baseFirmwareMajor As Long, ByVal baseFirmwareMinor As Long, ByVal baseSerialNumber As Long, ByVal PollingMode As Long, ByVal pollingGroups As Long)
        _baseId = baseID
        _baseAddress = baseAddress
        _firmwareVersionMajor = baseFirmwareMajor
        _firmwareVersionMinor = baseFirmwareMinor
        ' The serial is formatted as hexadecimal, left-padded to at least six digits. For example,
        ' 255 gives "FF", which becomes "0000FF". Longer values are not cut.
        _serialNumber = Hex(baseSerialNumber).PadLeft(6, "0")
        ' Utility decodes the numeric group value into a PollingGroup, and the result is cached
        ' before the event is raised. SendSessionKeypadOptions later reuses it.
        _keypadPollingGroup = GetPollingGroups(pollingGroups)
        ' Listeners get the padded hexadecimal serial string, not the raw number the manager
        ' supplied.
        RaiseEvent OnBaseProperties(Me.IPAddress, baseID, baseAddress, baseFirmwareMajor, baseFirmwareMinor, _serialNumber, PollingMode, _keypadPollingGroup)
    End Sub

    Public Sub PortManager_OnBaseAcknowledge()
        RaiseEvent OnBaseAcknowledge(Me.IPAddress)
    End Sub

    ''' <summary>
    ''' Subscribes only to the property and acknowledgement events; keypad responses need Enable.
    ''' The status becomes Connected and True is returned regardless of what the manager's Connect
    ''' does.
    ''' </summary>
    Public Function Connect() As Boolean Implements IBase.Connect
        AddHandler objPortManager.OnBaseProperties, AddressOf PortManager_OnBaseProperties
        AddHandler objPortManager.OnBaseAcknowledge, AddressOf PortManager_OnBaseAcknowledge
        objPortManager.Connect()
        _status = Enums.BaseStatus.Connected
        _isConnected = True
        Return True
    End Function

    ''' <summary>
    ''' Detaches the two handlers that Connect added and sets the status to Disconnected. The keypad
    ''' handler is detached only by Disable.
    ''' </summary>
    Public Sub DisConnect() Implements IBase.DisConnect
        RemoveHandler objPortManager.OnBaseProperties, AddressOf PortManager_OnBaseProperties
        RemoveHandler objPortManager.OnBaseAcknowledge, AddressOf PortManager_OnBaseAcknowledge
        objPortManager.DisConnect()
        _isConnected = False
        _status = Enums.BaseStatus.Disconnected
    End Sub

    Public Sub Enable() Implements IBase.Enable
        ' Calling Disable first removes any existing keypad handler, so repeated Enable calls
        ' never attach it twice. RemoveHandler does nothing when no handler is attached.
        Disable()
        AddHandler objPortManager.OnKeypadResponse, AddressOf PortManager_OnKeypadResponse
        _status = Enums.BaseStatus.Enabled
    End Sub

    Public Sub Disable() Implements IBase.Disable
        RemoveHandler objPortManager.OnKeypadResponse, AddressOf PortManager_OnKeypadResponse
        _status = Enums.BaseStatus.Disabled
    End Sub

    Public Sub SetBaseIdentificationProperties(ByVal baseID As String, ByVal baseAddress As String) Implements IBase.SetBaseIdentificationProperties
        ' The values are sent to the base first and then cached. The string arguments are
        ' converted implicitly into the numeric fields, so non-numeric text fails at this
        ' assignment.
        objPortManager.SetBaseIdentificationProperties(Enums.MessageTypeCodes.BaseIdentificationProperties, baseID, baseAddress)
        _baseId = baseID
        _baseAddress = baseAddress
    End Sub

    Public Sub SetGroups(ByVal objPollingGroup As PollingGroup) Implements IBase.SetGroups
        ' The group is sent to the base and then cached. Later calls to
        ' SendOpenPollingMessageToBase send this cached group with the keypad options.
        objPortManager.SetPollingGroups(Enums.MessageTypeCodes.SessionKeypadOptions, objPollingGroup)
        Me._keypadPollingGroup = objPollingGroup
    End Sub

    Private Sub SendSessionPollingControl()
        objPortManager.SendSessionPollingControl(Enums.MessageTypeCodes.SessionPollingControl)
    End Sub

    Public Sub SendOpenPollingMessageToBase(ByVal maxValidAnswerNumber As Integer, ByVal sessionID As String) Implements IBase.SendOpenPollingMessageToBase
        ' When the status is not Enabled, for example only Connected, nothing is sent and the
        ' polling flag is unchanged.
        If Me.BaseStatus = Enums.BaseStatus.Enabled Then
            ' Order matters: keypad options go first, carrying the highest valid answer and the
            ' cached polling groups, and the polling-control message follows.
            SendSessionKeypadOptions(maxValidAnswerNumber)
            SendSessionPollingControl()
            ' The session ID goes into Config, not into this instance.
            Config.SessionID = sessionID
            _isPollingOpened = True
        End If
    End Sub

    Public Sub SendClosePollingMessageToBase() Implements IBase.SendClosePollingMessageToBase
        ' Like opening, closing is ignored unless the status is Enabled, so the polling flag stays
        ' set if the base was disabled first.
        If Me.BaseStatus = Enums.BaseStatus.Enabled Then
            objPortManager.SendClosePollingMessage()
            _isPollingOpened = False
        End If
    End Sub

    Private Sub SendSessionKeypadOptions(ByVal maxValidAnswerNumber As Integer)
        ' Uses whatever polling group was last cached by SetGroups or
        ' PortManager_OnBaseProperties. It is Nothing if neither has run.
        objPortManager.SendSessionKeypadOptions(Enums.MessageTypeCodes.SessionKeypadOptions, maxValidAnswerNumber, Utility.ChangePollingGroupsToLong(_keypadPollingGroup))
    End Sub

    Private Function GetPollingGroups(ByVal pollingGroups As Integer) As PollingGroup
        Return Utility.GetPollingGroups(pollingGroups)
    End Function

    Public Sub RequestBaseInformation() Implements IBase.RequestBaseInformation
        objPortManager.RequestBaseInformation(Enums.MessageTypeCodes.RequestBaseInformation)
    End Sub

    Private Sub AddToList()
        ' Creates the shared list on first registration.
        If portList Is Nothing Then
            portList = New List(Of DorravoEthernetPort)
        End If
        portList.Add(Me)
    End Sub

    ''' <summary>
    ''' Scans every registered port and returns True as soon as one has at least one vote.
    ''' </summary>
    Private Shared Function IsVoteReceived() As Boolean
        For Each port As DorravoEthernetPort In portList
            If port.VoteList.Count > 0 Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

End Class
