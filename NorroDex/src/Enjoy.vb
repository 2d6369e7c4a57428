' Drives one or more USB HID keypad receivers through the rf21x_api_Base library and adapts them
' to the IBase interface, turning key events into stored votes and OnKeypadResponse events. The
' connect methods either enumerate devices or take an address, load a keypad ID range for that
' address from a hidden settings file, and run the library's connect call on a joined STA thread
' that returns its result through a callback field. Two lists hold the connected and the enabled
' device IDs, and the enabled list decides which key events are accepted. A question type is set
' first. Enable or SendOpenPollingMessageToBase then attaches the key handler, starts the question
' object and launches the polling thread, and SendClosePollingMessageToBase and Disable undo these
' steps.
Imports System.IO
Imports System.Threading
Imports System.Reflection
Imports rf21x_api_csharp.rf21x_api_Base
Imports rf21x_api_csharp
Imports System.Text

''' <summary>
''' Each instance owns one library connection object and the device lists behind it. Instances that
''' finish a successful connect are also appended to the shared portList.
''' </summary>
Friend Class Enjoy
    Implements IBase

    ''' <summary>
    ''' Shared across all instances. Connect() replaces it with a fresh enumeration of attached
    ''' receivers, and ConnectAll then walks the same list to register each device and report its
    ''' properties.
    ''' </summary>
    Public Shared enjoyDevicesCollection As New List(Of EnjoyEventArgs)()
    ''' <summary>
    ''' Created on demand by whichever connect method or SetKeypadID runs first. Every hardware call
    ''' in the class goes through it.
    ''' </summary>
    Dim apiBaseConnection As rf21x_api_Base = Nothing 'the enjoy api object
    ''' <summary>
    ''' Device type string passed to the library connect call. The connect paths set it, and a
    ''' hot-plug arrival always sets it to the same fixed type string.
    ''' </summary>
    Private _deviceType As String = Nothing
    ''' <summary>
    ''' Address passed to the library connect call. Each connect path overwrites it just before
    ''' starting the connect thread, so ConnectLocal always uses the most recently chosen device.
    ''' </summary>
    Private _port As String = Nothing
    ''' <summary>
    ''' Keypad ID range sent with each connect. The defaults of 1 and 100 are replaced by a matching
    ''' line of the ranges file or by the ConnectBase arguments, and a value read for one device
    ''' stays in place for the next device that has no line of its own.
    ''' </summary>
    Private _maxID As Integer = 100
    Private _minID As Integer = 1

    Private _baseConnectionMode As Enums.EnjoyBaseType 'Based on the ConnectionMode HID/USB, the portName is initialized at Connect()
    Private _baseDeviceType As Enums.EnjoyDeviceType
    Private _baseID As String = Nothing
    Private _baseIP As String = "hid://"

    ''' <summary>
    ''' Read and written through BaseStatus everywhere except OnEnjoyDevicesDisconnected, which
    ''' writes the field directly when the last connected device goes away.
    ''' </summary>
    Private _status As Enums.BaseStatus = Enums.BaseStatus.Disconnected
    Public _baseConnected As Boolean = False ' Set when the device is connected locally
    Public _enjoyBaseConnected As Boolean = False   'set when the event AllEnjoyDevicesConnected is fired
    ''' <summary>
    ''' Set by any SetQuestionTypeTo* call that succeeds and never cleared afterwards. Until it is
    ''' set, EnableQuestionType, StartQuestionType, StopQuestionType and DisableQuestionType do
    ''' nothing, and Enable() leaves the status unchanged.
    ''' </summary>
    Private _isEnjoyQuestionTypeSet As Boolean = False
    Private _isPollingOpened As Boolean = False ' Is set after the successfull execution of SendOpenPollingMessageToBase
    Private _serialNumber As String
    ''' <summary>
    ''' EnjoyKeyStatus adds to this list on the library's event thread while holding SyncLock on the
    ''' list itself. Any code that enumerates it during polling must lock the same list object.
    ''' </summary>
    Private _voteList As New List(Of Response)

    Public Event OnBaseAcknowledge(ByVal portName As String) Implements IBase.OnBaseAcknowledge
    Public Event OnBaseProperties(portName As String, ByVal baseID As Long, ByVal deviceGroup As Long, ByVal hVersion As Long, ByVal sVersion As Long, hSerial As String, ByVal totalConnectedClients As Long, ByRef PollingGroup As PollingGroup) Implements IBase.OnBaseProperties

    Public Event OnKeypadResponse(ByVal sessionID As String, ByVal portName As String, ByVal serialNumber As Long, ByVal baseID As Long, ByVal questionID As Long, ByVal keypadID As Long, ByVal eventID As Long, ByVal [on] As Long, ByVal off As Long, ByVal exitCode As Long, ByVal rawResponse As String) Implements IBase.OnKeypadResponse
    Public Event OnBaseDisconnect(ByVal baseID As Long, ByVal baseSerial As String)

    Public Property BaseStatus As Enums.BaseStatus Implements IBase.BaseStatus
        Get
            Return _status
        End Get
        Set(value As Enums.BaseStatus)
            _status = value
        End Set
    End Property

    Public ReadOnly Property IsPollingOpened As Boolean Implements IBase.IsPollingOpened
        Get
            Return _isPollingOpened
        End Get
    End Property

    ''' <summary>
    ''' A new, empty PollingGroup is built on every read, so changes made to the returned object are
    ''' not kept.
    ''' </summary>
    Public ReadOnly Property KeypadPollingGroups As PollingGroup Implements IBase.KeypadPollingGroups
        Get
            Return New PollingGroup()
        End Get
    End Property

    Public ReadOnly Property SerialNumber As String Implements IBase.SerialNumber
        Get
            Return _serialNumber
        End Get
    End Property

    Public ReadOnly Property VoteList As List(Of Response) Implements IBase.VoteList
        Get
            Return _voteList
        End Get
    End Property

    Public Property BaseID As Integer Implements IBase.BaseID
        Get
            Return _baseID
        End Get
        Set
            _baseID = Value
        End Set
    End Property

    Public ReadOnly Property BaseIP As Long
        Get
            Return _baseIP
        End Get
    End Property

    ''' <summary>
    ''' Only stores the connection mode and device type. No hardware is touched until a connect
    ''' method runs.
    ''' </summary>
    Public Sub New(baseConnectionMode As Enums.EnjoyBaseType, baseDeviceType As Enums.EnjoyDeviceType)
        _baseConnectionMode = baseConnectionMode
        _baseDeviceType = baseDeviceType
    End Sub

    ' Usage : To be called from NorroDex to initialise the IBase Object. When the event OnBaseAcknowlegde gets fired, this gets initialized
    '         In the ebent handler for OnBaseAcknolwedge, this enjoy object is added to the port list as a new promt session can start.

    Public Function ConnectAll() As Boolean
        ' The loop runs only when Connect() reported at least one opened device, and it walks the
        ' enumeration that Connect() has just stored. Each device is registered, and its serial
        ' number is read and reported through OnBaseProperties.
        Try
            Dim serialNumber As String = String.Empty
            If Connect() Then
                For Each enjoyObj As EnjoyEventArgs In enjoyDevicesCollection
                    If AddEnjoyDevice(enjoyObj) Then
                        serialNumber = String.Empty
                        ' serialNumber is reset before each read, so a read that leaves it
                        ' unassigned reports an empty serial instead of the previous device's.
                        apiBaseConnection.ReadDeviceSerialNumber(enjoyObj.DeviceInstanceID, serialNumber, False)
                        ' Base ID 0, model 1, hardware version 1 and software version 0 are fixed
                        ' values here, and SetEnjoyDeviceInfo always reports device group 1.
                        SetEnjoyDeviceInfo(enjoyObj.DeviceInstanceID, 0, 1, 1, 0, serialNumber)
                    End If
                Next
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Function

    ' Usage : To be called from NorroDex to initialise the IBase Object. When the event OnBaseAcknowlegde gets fired, this gets initialized
    '         In the ebent handler for OnBaseAcknolwedge, this enjoy object is added to the port list as a new promt session can start.
    Public Function Connect() As Boolean Implements IBase.Connect
        ' Returns True when at least one enumerated device opened. A failure on one device is
        ' logged and the loop moves on to the next.
        Dim isBaseConnected As Boolean = False
        Try
            If apiBaseConnection Is Nothing Then
                apiBaseConnection = New rf21x_api_Base
            End If

            ' RemoveHandler does nothing for a handler that isn't attached. Removing before adding
            ' therefore leaves exactly one subscription per handler, even when several connect
            ' methods run on the same instance.
            RemoveHandler apiBaseConnection.EnjoyConnectedEvent, AddressOf OnEnjoyDevicesConnected
            RemoveHandler apiBaseConnection.EnjoyDisconnectEvent, AddressOf OnEnjoyDevicesDisconnected

            AddHandler apiBaseConnection.EnjoyConnectedEvent, AddressOf OnEnjoyDevicesConnected
            AddHandler apiBaseConnection.EnjoyDisconnectEvent, AddressOf OnEnjoyDevicesDisconnected
            ' Connected IDs are rebuilt from scratch from this enumeration. Connect(portAddress)
            ' and ConnectBase instead add to the existing list.
            connectedIDList.Clear()

            If (_baseConnectionMode = Enums.EnjoyBaseType.HID) Then
                _port = "hid://"
            End If

            If (_baseDeviceType = Enums.EnjoyDeviceType.rf219) Then
                _deviceType = "rf219"
            End If

            ' Replaces the shared collection, so every instance that later runs ConnectAll sees
            ' this enumeration.
            enjoyDevicesCollection = GetConnectedUsbDrives()
            Dim isNewDevice As Boolean = False
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, "Enjoy Base attached:  " & enjoyDevicesCollection.Count, "", Enums.LogType.Information)
            ' The ranges file sits in a fixed subfolder of the common application data folder. It
            ' is only read here, and the folder is not created. ConnectBase writes the file.
            Dim pathKeyIDMinMax As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\Dorravo", "EnjoyKeypadIDMinMaxRanges")

            For Each enjoyObj As EnjoyEventArgs In enjoyDevicesCollection
                Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, "Enjoy Base Found:  " + enjoyObj.DeviceInstanceID, "", Enums.LogType.Information)
                _port = enjoyObj.DeviceInstanceID

                If File.Exists(pathKeyIDMinMax) Then
                    Using r As StreamReader = New StreamReader(pathKeyIDMinMax)
                        While r.EndOfStream = False
                            Dim line As String = r.ReadLine()
                            Dim splitContent As String() = line.Split(",")
                            If splitContent(0).Equals("EnjoyBaseHid=" & _port) Then
                                _minID = splitContent(1).Replace("MinID=", "")
                                _maxID = splitContent(2).Replace("MaxID=", "")
                            End If
                        End While
                        r.Close()
                    End Using
                End If


                ' The library connect runs on its own background STA thread, and Join blocks this
                ' caller until it finishes. ConnectLocal ignores its argument and reads _port,
                ' _deviceType and the ID range from fields, so those must be set before Start.
                Dim t As New Thread(AddressOf ConnectLocal)
                t.IsBackground = True
                t.SetApartmentState(ApartmentState.STA)
                t.DisableComObjectEagerCleanup()
                t.Start()
                t.Join()

                ' ConnectLocalCompletedCallback writes connectLocalReturnVal on the worker thread,
                ' and Join makes that write visible here. If the library call threw, the value is
                ' still False and the device counts as not opened.
                If (connectLocalReturnVal = True) Then
                    connectLocalReturnVal = False 'REset value so teh function can read future values.
                    Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, "Enjoy Base Connected:  " + enjoyObj.DeviceInstanceID, "", Enums.LogType.Information)
                    _baseConnected = True
                    BaseStatus = Enums.BaseStatus.Connected
                    isBaseConnected = True
                    ' After the loop this holds the instance ID of the last device that connected.
                    _baseID = enjoyObj.DeviceInstanceID ' Initialize with Attached Device's Serial
                    connectedIDList.Add(enjoyObj.DeviceInstanceID)
                    isNewDevice = True
                Else
                    Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - unable to connect/Open Base:" + enjoyObj.DeviceInstanceID, String.Empty, Enums.LogType.Information)
                End If
            Next

            ' AddToList runs at most once per call, however many devices connected, because
            ' portList tracks instances rather than devices.
            If (isNewDevice) Then
                ' add the Enjoy base object to the list
                AddToList()
            End If

        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
        Return isBaseConnected
    End Function

    ''' <summary>
    ''' Connects one known address without enumerating. The address becomes the port only in HID
    ''' mode; otherwise _port keeps its earlier value. The device is added to connectedIDList only
    ''' if absent, but AddEnjoyDevice appends a new entry to pubListConnectedEnjoyDevices on every
    ''' successful call.
    ''' </summary>
    Public Function Connect(ByVal portAddress As String) As Boolean
        Dim isBaseConnected As Boolean = False
        Try
            If apiBaseConnection Is Nothing Then
                apiBaseConnection = New rf21x_api_Base
            End If

            RemoveHandler apiBaseConnection.EnjoyConnectedEvent, AddressOf OnEnjoyDevicesConnected
            RemoveHandler apiBaseConnection.EnjoyDisconnectEvent, AddressOf OnEnjoyDevicesDisconnected

            AddHandler apiBaseConnection.EnjoyConnectedEvent, AddressOf OnEnjoyDevicesConnected
            AddHandler apiBaseConnection.EnjoyDisconnectEvent, AddressOf OnEnjoyDevicesDisconnected

            If (_baseConnectionMode = Enums.EnjoyBaseType.HID) Then
                _port = portAddress
            End If

            If (_baseDeviceType = Enums.EnjoyDeviceType.rf219) Then
                _deviceType = "rf219"
            End If

            Dim t As New Thread(AddressOf ConnectLocal)
            t.IsBackground = True
            t.SetApartmentState(ApartmentState.STA)
            t.DisableComObjectEagerCleanup()
            t.Start()
            t.Join()

            ' Uses the same callback handshake as Connect(): the value is read after Join and
            ' cleared at once, so a later failed connect can't see this success.
            If (connectLocalReturnVal = True) Then
                connectLocalReturnVal = False
                _baseConnected = True
                BaseStatus = Enums.BaseStatus.Connected
                isBaseConnected = True
                If (Not connectedIDList.Contains(portAddress)) Then
                    connectedIDList.Add(portAddress) ' Initialize with Attached Device's Serial
                End If
                ' add the Enjoy base object to the list
                AddToList()

                ' An event-args object carrying only the instance ID is enough here, because the
                ' removal handler looks devices up by DeviceInstanceID alone.
                Dim eventArgs As EnjoyEventArgs = New EnjoyEventArgs()
                eventArgs.DeviceInstanceID = portAddress

                If AddEnjoyDevice(eventArgs) Then
                    Dim serialNumber As String = String.Empty
                    apiBaseConnection.ReadDeviceSerialNumber(eventArgs.DeviceInstanceID, serialNumber, False)
                    SetEnjoyDeviceInfo(eventArgs.DeviceInstanceID, 0, 1, 1, 0, serialNumber)
                End If
            End If

        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
        Return isBaseConnected
    End Function

    ''' <summary>
    ''' Connects one address with an explicit device type and keypad ID range, and saves that range
    ''' so later enumeration and hot-plug connects for the same address load it again. A device type
    ''' other than the three handled values leaves _deviceType as it was.
    ''' </summary>
    Public Function ConnectBase(ByVal deviceType As Enums.EnjoyDeviceType, ByVal portAddress As String, minID As Integer, maxID As Integer) As Boolean
        Dim isBaseConnected As Boolean = False
        Try
            If apiBaseConnection Is Nothing Then
                apiBaseConnection = New rf21x_api_Base
            End If

            RemoveHandler apiBaseConnection.EnjoyConnectedEvent, AddressOf OnEnjoyDevicesConnected
            RemoveHandler apiBaseConnection.EnjoyDisconnectEvent, AddressOf OnEnjoyDevicesDisconnected

            AddHandler apiBaseConnection.EnjoyConnectedEvent, AddressOf OnEnjoyDevicesConnected
            AddHandler apiBaseConnection.EnjoyDisconnectEvent, AddressOf OnEnjoyDevicesDisconnected

            If (_baseConnectionMode = Enums.EnjoyBaseType.HID) Then
                _port = portAddress
            End If

            If (deviceType = Enums.EnjoyDeviceType.rf219) Then
                _deviceType = "rf219"
            ElseIf (deviceType = Enums.EnjoyDeviceType.rf218) Then
                _deviceType = "rf218"
            ElseIf (deviceType = Enums.EnjoyDeviceType.rf217) Then
                _deviceType = "rf217"
            End If
            _minID = minID
            _maxID = maxID

            ' The folder is created if missing, because this path may be the first to write the
            ' ranges file.
            Dim pathKeyIDMinMax As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\Dorravo"
            If Not Directory.Exists(pathKeyIDMinMax) Then
                Directory.CreateDirectory(pathKeyIDMinMax)
            End If

            Dim enjoyKeypadIDMinMaxRangesFile As String = Path.Combine(pathKeyIDMinMax, "EnjoyKeypadIDMinMaxRanges")
            Dim BaseContent As New List(Of String)()
            Dim StreamWr As StreamWriter
            Dim newLine As String
            Dim splitContent As String()
            ' Stays True only when no line matches the address, and then selects the append branch
            ' instead of the rewrite branch.
            Dim isDataExists As Boolean = True

            If File.Exists(enjoyKeypadIDMinMaxRangesFile) Then
                Using r As StreamReader = New StreamReader(enjoyKeypadIDMinMaxRangesFile)
                    While r.EndOfStream = False
                        newLine = r.ReadLine()
                        splitContent = newLine.Split(",")
                        ' For a matching line, String.Replace swaps the old MinID and MaxID fields
                        ' for the new values. Every line, changed or not, is collected so the
                        ' whole file can be rewritten.
                        If splitContent(0).Equals("EnjoyBaseHid=" & portAddress) Then
                            isDataExists = False
                            newLine = newLine.Replace(splitContent(1), "MinID=" & minID)
                            newLine = newLine.Replace(splitContent(2), "MaxID=" & maxID)
                        End If
                        BaseContent.Add(newLine)
                    End While
                    ' The reader is closed before the file is appended to or deleted, which
                    ' releases the file for the writes below.
                    r.Close()

                    If isDataExists Then
                        StreamWr = File.AppendText(enjoyKeypadIDMinMaxRangesFile)
                        StreamWr.WriteLine("EnjoyBaseHid=" & portAddress & "," & "MinID=" & minID & "," & "MaxID=" & maxID)
                        File.SetAttributes(enjoyKeypadIDMinMaxRangesFile, FileAttributes.Hidden)
                        StreamWr.Close()
                    Else
                        ' Windows refuses to create a file over an existing one marked hidden.
                        ' Deleting first lets WriteAllLines create the file fresh, and the hidden
                        ' attribute is then set again.
                        File.Delete(enjoyKeypadIDMinMaxRangesFile)
                        File.WriteAllLines(enjoyKeypadIDMinMaxRangesFile, BaseContent.ToArray())
                        File.SetAttributes(enjoyKeypadIDMinMaxRangesFile, FileAttributes.Hidden)
                    End If
                End Using
            Else
                ' When no file exists yet, it is created with this single line and then marked
                ' hidden.
                Dim StreamWr1 As StreamWriter = Nothing
                StreamWr1 = File.CreateText(enjoyKeypadIDMinMaxRangesFile)
                StreamWr1.WriteLine("EnjoyBaseHid=" & portAddress & "," & "MinID=" & minID & "," & "MaxID=" & maxID)
                StreamWr1.Close()
                File.SetAttributes(enjoyKeypadIDMinMaxRangesFile, FileAttributes.Hidden)
            End If

            ' The connect starts only after the range is saved, and it uses the minID and maxID
            ' just stored in the fields.
            Dim t As New Thread(AddressOf ConnectLocal)
            t.IsBackground = True
            t.SetApartmentState(ApartmentState.STA)
            t.DisableComObjectEagerCleanup()
            t.Start()
            t.Join()

            ' On success this path updates only connectedIDList, the status and portList. It
            ' raises no OnBaseProperties and adds no pubListConnectedEnjoyDevices entry.
            If (connectLocalReturnVal = True) Then
                connectLocalReturnVal = False
                _baseConnected = True
                BaseStatus = Enums.BaseStatus.Connected
                If (Not connectedIDList.Contains(portAddress)) Then
                    connectedIDList.Add(portAddress)
                End If
                AddToList()
                isBaseConnected = True
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
        Return isBaseConnected
    End Function

    ''' <summary>
    ''' Overrides the mode and device type given to the constructor, then runs the enumerating
    ''' Connect(). portList has no duplicate check, so after a successful enumeration this instance
    ''' appears in it twice.
    ''' </summary>
    Public Sub Connect(ByVal baseConnectionMode As Enums.EnjoyBaseType, ByVal baseDeviceType As Enums.EnjoyDeviceType)
        Try
            If apiBaseConnection Is Nothing Then
                apiBaseConnection = New rf21x_api_Base
            End If

            RemoveHandler apiBaseConnection.EnjoyConnectedEvent, AddressOf OnEnjoyDevicesConnected
            RemoveHandler apiBaseConnection.EnjoyDisconnectEvent, AddressOf OnEnjoyDevicesDisconnected

            AddHandler apiBaseConnection.EnjoyConnectedEvent, AddressOf OnEnjoyDevicesConnected
            AddHandler apiBaseConnection.EnjoyDisconnectEvent, AddressOf OnEnjoyDevicesDisconnected

            Me._baseConnectionMode = baseConnectionMode
            Me._baseDeviceType = baseDeviceType

            Connect()

            ' add the Enjoy base object to the list
            AddToList()

        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Detaches the hot-plug handlers first, so arrival and removal events can't reconnect or
    ''' re-track devices while the library disconnects them.
    ''' </summary>
    Public Sub DisConnect() Implements IBase.DisConnect
        Try
            If (Not apiBaseConnection Is Nothing) Then
                RemoveHandler apiBaseConnection.EnjoyConnectedEvent, AddressOf OnEnjoyDevicesConnected
                RemoveHandler apiBaseConnection.EnjoyDisconnectEvent, AddressOf OnEnjoyDevicesDisconnected
            End If
            ' Disconnect all keypads
            apiBaseConnection.Disconnect()
            ' Running after the library disconnect, this stops the current question object,
            ' signals the polling loop through isPollingStopped and clears the library's message
            ' buffer.
            SendClosePollingMessageToBase()
            _baseConnected = False
            BaseStatus = Enums.BaseStatus.Disconnected
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Disconnects one device through the library but leaves connectedIDList, enabledIDList and the
    ''' status as they are. Only the hot-plug removal handler updates those lists.
    ''' </summary>
    Public Sub DisConnect(ByVal portAddress As String)
        Try
            ' Disconnects single USB Keypad
            apiBaseConnection.DisconnectSingleBase(portAddress)
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Enabled IDs are rebuilt as a copy of the connected IDs, so key events from every connected
    ''' device are accepted. The status becomes Enabled only when a question type has been set;
    ''' otherwise the list changes and the status stays as it was.
    ''' </summary>
    Public Sub Enable() Implements IBase.Enable
        Try
            enabledIDList.Clear()
            For Each deviceId In connectedIDList
                enabledIDList.Add(deviceId)
            Next
            ' Check, if Seti question type set
            If (_isEnjoyQuestionTypeSet) Then
                ' Determine current set question type and initialize the underlying type
                EnableQuestionType()
                BaseStatus = Enums.BaseStatus.Enabled
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub


    ''' <summary>
    ''' Enables one device only if it is connected and not already enabled. The status turns Enabled
    ''' when the two lists have equal counts. With two connected devices, enabling the first leaves
    ''' 1 of 2 and no status change, and enabling the second gives 2 of 2 and Enabled.
    ''' </summary>
    Public Sub Enable(ByVal portAddress As String)
        Try
            If (Not enabledIDList.Contains(portAddress) And connectedIDList.Contains(portAddress)) Then
                enabledIDList.Add(portAddress)
                EnableQuestionType()
            End If
            If (enabledIDList.Count = connectedIDList.Count AndAlso BaseStatus <> Enums.BaseStatus.Enabled) Then
                BaseStatus = Enums.BaseStatus.Enabled
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub


    ''' <summary>
    ''' Clearing enabledIDList makes EnjoyKeyStatus drop every later key event, even before the
    ''' handler is detached.
    ''' </summary>
    Public Sub Disable() Implements IBase.Disable
        Try

            enabledIDList.Clear()
            ' Disable current set type
            DisableQuestionType()
            BaseStatus = Enums.BaseStatus.Disabled

        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub


    ''' <summary>
    ''' Removes one device, and detaches the key handler and sets Disabled only when the last
    ''' enabled device goes. With enabled {A, B}, Disable(A) leaves B and no status change, while
    ''' Disable(B) empties the list and disables.
    ''' </summary>
    Public Sub Disable(ByVal portAddress As String)
        Try
            If (enabledIDList.Contains(portAddress)) Then
                enabledIDList.Remove(portAddress)
            End If
            If (enabledIDList.Count = 0) Then
                ' Disable current set type
                DisableQuestionType()
                BaseStatus = Enums.BaseStatus.Disabled
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub


    Public Sub RequestBaseInformation() Implements IBase.RequestBaseInformation

    End Sub

    ''' <summary>
    ''' DisConnect also runs this. Setting isPollingStopped is the counterpart of threadTaskLocal
    ''' clearing it before ThreadTask starts, and the buffer is cleared so messages from this poll
    ''' don't carry into the next one.
    ''' </summary>
    Public Sub SendClosePollingMessageToBase() Implements IBase.SendClosePollingMessageToBase
        Try
            StopQuestionType()
            _isPollingOpened = False
            apiBaseConnection.isPollingStopped = True
            apiBaseConnection.ClearMessageBuffer()
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub


    ''' <summary>
    ''' Any status other than Disconnected is first forced to Connected. EnableQuestionType acts
    ''' only while the status isn't Enabled, so this lets it re-attach the key handler even on a
    ''' base that was already Enabled. Polling starts only when the status ends up Enabled and
    ''' CreateMessageBuffer returns True, so a disconnected base does nothing.
    ''' </summary>
    Public Sub SendOpenPollingMessageToBase(ByVal maxValidAnswerNumber As Integer, ByVal slideIndex As String) Implements IBase.SendOpenPollingMessageToBase
        Try
            If Not BaseStatus = Enums.BaseStatus.Disconnected Then
                BaseStatus = Enums.BaseStatus.Connected
                ' Check current set type and initialize 
                EnableQuestionType()
                BaseStatus = Enums.BaseStatus.Enabled
            End If

            If BaseStatus = Enums.BaseStatus.Enabled Then
                ' check the message buffer to save messages, if true, then parse buffer
                If apiBaseConnection.CreateMessageBuffer Then
                    ' The session ID is stored before the question starts, and it is passed with
                    ' every OnKeypadResponse raised during this poll.
                    Config.SessionID = slideIndex
                    ' Start current chosen question type
                    StartQuestionType(maxValidAnswerNumber)
                    _isPollingOpened = True
                    ' The polling thread is not joined, so this method returns while ThreadTask
                    ' runs in the background.
                    trd = New Thread(AddressOf threadTaskLocal)
                    trd.IsBackground = True
                    trd.SetApartmentState(ApartmentState.STA)
                    trd.Start()
                End If
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the stop flag before entering ThreadTask, so the flag set by a previous
    ''' SendClosePollingMessageToBase doesn't carry into this poll.
    ''' </summary>
    Public Sub threadTaskLocal()
        apiBaseConnection.isPollingStopped = False
        apiBaseConnection.ThreadTask()
    End Sub


    Public Sub SetBaseIdentificationProperties(baseID As String, baseAddress As String) Implements IBase.SetBaseIdentificationProperties

    End Sub

    Public Sub SetGroups(objPollingGroup As PollingGroup) Implements IBase.SetGroups

    End Sub

    ''' <summary>
    ''' Raises OnBaseProperties with device group fixed at 1. The total client count is taken from
    ''' connectedIDList at the moment of the call.
    ''' </summary>
    Public Sub SetEnjoyDeviceInfo(portName As String, BaseID As Long, HModel As Long, HVer As Long, SVer As Long, HSerial As String)
        RaiseEvent OnBaseProperties(portName, BaseID, 1, HVer, SVer, HSerial, Me.connectedIDList.Count, New PollingGroup)
    End Sub


    ''' <summary>
    ''' Each question type setter follows one pattern: it drops the object of a different earlier
    ''' type, builds and configures the new question object, and sets _isEnjoyQuestionTypeSet. This
    ''' one does nothing unless _baseConnected is True.
    ''' </summary>
    Public Sub SetQuestionTypeToSignIn(ByVal signINMode As Enums.SignInMode, ByVal startMode As Enums.StartMode)
        Try
            If _baseConnected Then

                ResetPreviousQuestionType(Enums.QuestionType.SignIn)
                SignIn = New SignIn
                SignIn.SignInMode = signINMode
                SignIn.StartMode = startMode
                _isEnjoyQuestionTypeSet = True 'this flag means the enjoy base has been set by the disciple api
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other setters, this one runs whether or not _baseConnected is set.
    ''' </summary>
    Public Sub SetQuestionTypeToChoices(ByVal startMode As Enums.StartMode, ByVal lessEnabled As Enums.LessEnabled, ByVal _
                                        modifyMode As Enums.ModifyMode, ByVal _
                                        optionMode As Enums.OptionsMode, ByVal _
                                        secracyMode As Enums.SecrecyMode, ByVal _
                                        maxOption As Integer, ByVal _
                                        optionalN As Integer)
        Try

            ' After this call currentQuestionType equals the new type in every branch, so the
            ' explicit assignments in the TrueFalse and Message setters only repeat it.
            ResetPreviousQuestionType(Enums.QuestionType.Choices)
            choices = New Choice
            choices.LessEnabled = lessEnabled
            choices.Options = maxOption
            choices.ModifyMode = modifyMode
            choices.OptionMode = optionMode
            choices.OptionalN = optionalN
            choices.StartMode = startMode
            _isEnjoyQuestionTypeSet = True

        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    Public Sub SetQuestionTypeToTrueFalse(ByVal trueFalseMode As Enums.TrueFalseMode, ByVal startMode As Enums.StartMode, ByVal modifyMode As Enums.ModifyMode, ByVal secracyMode As Enums.SecrecyMode)
        Try
            If _baseConnected Then


                ResetPreviousQuestionType(Enums.QuestionType.TrueFalse)
                trueFalse = New TrueFalse
                trueFalse.TrueFalseMode = trueFalseMode
                trueFalse.ModifyMode = modifyMode
                trueFalse.SecracyMode = secracyMode
                trueFalse.StartMode = startMode
                currentQuestionType = Enums.QuestionType.TrueFalse
                _isEnjoyQuestionTypeSet = True
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' StartQuestionType replaces the numericalGrade given here if it receives a nonzero
    ''' maxValidAnswerNumber.
    ''' </summary>
    Public Sub SetQuestionTypeToGrade(ByVal startMode As Enums.StartMode, ByVal modifyMode As Enums.ModifyMode, ByVal secracyMode As Enums.SecrecyMode, ByVal numericalGrade As Integer)
        Try
            If _baseConnected Then

                ResetPreviousQuestionType(Enums.QuestionType.Grade)
                grade = New Grade
                grade.NumericalGrade = numericalGrade
                grade.StartMode = startMode
                grade.ModifyMode = modifyMode
                grade.SecracyMode = secracyMode
                _isEnjoyQuestionTypeSet = True
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' StartQuestionType replaces optionalN if it receives a nonzero maxValidAnswerNumber.
    ''' optionalCount is kept as given.
    ''' </summary>
    Public Sub SetQuestionTypeToSequence(ByVal startMode As Enums.StartMode, ByVal lessEnabled As Enums.LessEnabled, ByVal _
                                         modifyMode As Enums.ModifyMode, ByVal _
                                         optionMode As Enums.OptionsMode, ByVal _
                                         secracyMode As Enums.SecrecyMode, ByVal _
                                         optionalN As Integer, ByVal optionalCount As Integer)
        Try
            If _baseConnected Then


                ResetPreviousQuestionType(Enums.QuestionType.Sequence)
                sequence = New Sequence
                sequence.ModifyMode = modifyMode
                sequence.OptionalN = optionalN
                sequence.StartMode = startMode
                sequence.OptionsMode = optionMode
                sequence.LessEnabled = lessEnabled
                sequence.SecracyMode = secracyMode
                sequence.OptionalCount = optionalCount
                _isEnjoyQuestionTypeSet = True
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' min and max go onto the Number object, and a nonzero maxValidAnswerNumber at start replaces
    ''' max.
    ''' </summary>
    Public Sub SetQuestionTypeToNumber(ByVal numberMode As Enums.NumberMode, ByVal startMode As Enums.StartMode, ByVal modifyMode As Enums.ModifyMode, ByVal secracyMode As Enums.SecrecyMode, ByVal min As Integer, ByVal max As Integer, ByVal defaultN As Integer)
        Try
            If _baseConnected Then
                ResetPreviousQuestionType(Enums.QuestionType.Number)
                number = New Number
                number.Min = min
                number.Max = max
                number.NumberMode = numberMode
                number.ModifyMode = modifyMode
                number.SecracyMode = secracyMode
                number.StartMode = startMode
                _isEnjoyQuestionTypeSet = True
            End If

        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    Public Sub SetQuestionTypeToRushAnswer(ByVal startMode As Enums.StartMode)
        Try
            If _baseConnected Then

                ResetPreviousQuestionType(Enums.QuestionType.RushAnswer)
                rushAnswer = New RushAnswer
                rushAnswer.StartMode = startMode
                _isEnjoyQuestionTypeSet = True
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub


    ''' <summary>
    ''' The class fields named messageTxt and messageKeyID are separate from these parameters.
    ''' </summary>
    Public Sub SetQuestionTypeToMessage(ByVal startMode As Enums.StartMode, ByVal messageMaxLength As Integer, ByVal messageKeyID As String, ByVal messageTxt As String)
        Try
            If _baseConnected Then

                ResetPreviousQuestionType(Enums.QuestionType.Message)
                message = New TextMessage
                message.StartMode = startMode
                message.MsgMaxLength = messageMaxLength
                currentQuestionType = Enums.QuestionType.Message
                _isEnjoyQuestionTypeSet = True
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' handlerAdded records whether EnableQuestionType last attached the key handler, and
    ''' DisableQuestionType clears it. trd holds the most recent polling thread.
    ''' </summary>
    Dim handlerAdded As Boolean = False
    Dim trd As Thread
    Dim messageTxt As String
    Dim messageKeyID As String

#Region "Private Functions"

    ''' <summary>
    ''' currentQuestionType selects which question object StartQuestionType and StopQuestionType
    ''' drive. previousQuestionType records the type that was replaced.
    ''' </summary>
    Private previousQuestionType As Enums.QuestionType = Enums.QuestionType.None
    Private currentQuestionType As Enums.QuestionType = Enums.QuestionType.None

    Private rushAnswer As RushAnswer
    Private number As Number
    Private sequence As Sequence
    Private grade As Grade
    Private SignIn As SignIn
    Private choices As Choice
    Private trueFalse As TrueFalse

    Private message As TextMessage
    ''' <summary>
    ''' connectedIDList holds the instance IDs of opened devices. enabledIDList holds the IDs whose
    ''' key events EnjoyKeyStatus accepts, and the Enable methods fill it from connectedIDList.
    ''' </summary>
    Private connectedIDList As New List(Of String)
    Private enabledIDList As New List(Of String)

    Private responseList As New List(Of String)

    ''' <summary>
    ''' When a different type was already set, the old question object is dropped and the key
    ''' handler detached, so a later EnableQuestionType must attach it again. Setting the same type
    ''' again leaves the handler and objects alone. For example, with Choices current and TrueFalse
    ''' requested, choices becomes Nothing, previous becomes Choices and current becomes TrueFalse.
    ''' </summary>
    Private Sub ResetPreviousQuestionType(ByVal questionType As Enums.QuestionType)
        Try
            If _isEnjoyQuestionTypeSet Then
                If currentQuestionType <> questionType Then 'that is a different question type, previous type needs resetting
                    Select Case currentQuestionType
                        Case Enums.QuestionType.SignIn
                            SignIn = Nothing
                        Case Enums.QuestionType.Choices
                            choices = Nothing
                        Case Enums.QuestionType.TrueFalse
                            trueFalse = Nothing
                        Case Enums.QuestionType.Sequence
                            sequence = Nothing
                        Case Enums.QuestionType.Number
                            number = Nothing
                        Case Enums.QuestionType.RushAnswer
                            rushAnswer = Nothing
                        Case Enums.QuestionType.Message
                            message = Nothing
                    End Select
                    RemoveHandler apiBaseConnection.EnjoyKeyStatus, AddressOf EnjoyKeyStatus
                    previousQuestionType = currentQuestionType
                    currentQuestionType = questionType
                End If
            Else
                previousQuestionType = Enums.QuestionType.None
                currentQuestionType = questionType
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Drops the object for the current type and detaches the key handler without changing
    ''' currentQuestionType. Errors from the inner block are dropped without logging.
    ''' </summary>
    Private Sub ResetQuestionType()
        Try
            If _isEnjoyQuestionTypeSet Then
                'removed null checking 1stly stop should be called and then close polling and then sessionID = -100 should be set.
                Try
                    Select Case currentQuestionType
                        Case Enums.QuestionType.SignIn
                            SignIn = Nothing
                        Case Enums.QuestionType.Choices
                            choices = Nothing
                        Case Enums.QuestionType.TrueFalse
                            trueFalse = Nothing
                        Case Enums.QuestionType.Sequence
                            sequence = Nothing
                        Case Enums.QuestionType.Number
                            number = Nothing
                        Case Enums.QuestionType.RushAnswer
                            rushAnswer = Nothing
                        Case Enums.QuestionType.Message
                            message = Nothing
                    End Select
                    RemoveHandler apiBaseConnection.EnjoyKeyStatus, AddressOf EnjoyKeyStatus
                Catch
                End Try

            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Removing before adding keeps a single subscription. The handler is attached only when a
    ''' question type is set and the status is not yet Enabled, so callers that need a re-attach
    ''' must lower the status first, as SendOpenPollingMessageToBase does.
    ''' </summary>
    Private Sub EnableQuestionType()
        Try

            If _isEnjoyQuestionTypeSet Then
                If Not BaseStatus = Enums.BaseStatus.Enabled Then
                    ' RushAnswer object must  be defined only
                    RemoveHandler apiBaseConnection.EnjoyKeyStatus, AddressOf EnjoyKeyStatus
                    AddHandler apiBaseConnection.EnjoyKeyStatus, AddressOf EnjoyKeyStatus
                    handlerAdded = True
                End If
            End If

        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Only the key handler is detached. The question object and currentQuestionType stay, so a
    ''' later enable resumes the same type.
    ''' </summary>
    Private Sub DisableQuestionType()
        If _isEnjoyQuestionTypeSet Then
            ' limit previous session (active) enabled/connected devices for response, to avoid responses from devices left overs 
            ' from previous connect/enable transactions 

            Try
                RemoveHandler apiBaseConnection.EnjoyKeyStatus, AddressOf EnjoyKeyStatus
                handlerAdded = False
            Catch ex As Exception
                Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
            End Try
            'RushAnswer object must  be nothing untill poll open
        End If
    End Sub

    ''' <summary>
    ''' Starts the current question object. For Choices, Grade, Sequence and Number, a nonzero
    ''' maxValidAnswerNumber overrides the limit set earlier. VB compares an Integer with Nothing as
    ''' with 0, so 0 keeps the setter's value and 4 sets the limit to 4.
    ''' </summary>
    Private Sub StartQuestionType(ByVal maxValidAnswerNumber As Integer)
        Try
            If _isEnjoyQuestionTypeSet Then
                Select Case currentQuestionType
                    Case Enums.QuestionType.SignIn
                        SignIn.Start()
                    Case Enums.QuestionType.Choices
                        ' update maxValidAnswerNumber to the choices.option property. (-1 because Poll properties contains -1 value..)
                        If maxValidAnswerNumber <> Nothing Then
                            choices.Options = maxValidAnswerNumber
                        End If
                        choices.Start()
                    Case Enums.QuestionType.TrueFalse
                        trueFalse.Start()
                    Case Enums.QuestionType.Grade
                        ' update maxValidAnswerNumber to the choices.option property. (-1 because Poll properties contains -1 value..)
                        If maxValidAnswerNumber <> Nothing Then
                            grade.NumericalGrade = maxValidAnswerNumber
                        End If
                        grade.Start()
                    Case Enums.QuestionType.Sequence
                        ' update maxValidAnswerNumber to the choices.option property. (-1 because Poll properties contains -1 value..)
                        If maxValidAnswerNumber <> Nothing Then
                            sequence.OptionalN = maxValidAnswerNumber
                        End If
                        sequence.Start()
                    Case Enums.QuestionType.Number
                        ' update maxValidAnswerNumber to the number.Max property. (-1 because Poll properties contains -1 value..)

                        If maxValidAnswerNumber <> Nothing Then
                            number.Max = maxValidAnswerNumber
                        End If
                        number.Start()
                    Case Enums.QuestionType.RushAnswer
                        rushAnswer.Start()
                    Case Enums.QuestionType.Message
                        message.Start()
                End Select

            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Stops the current question object. Exceptions from the inner block, including one from a
    ''' question object that is Nothing, are dropped without logging, so
    ''' SendClosePollingMessageToBase always goes on to its remaining steps.
    ''' </summary>
    Public Sub StopQuestionType()
        Try
            If _isEnjoyQuestionTypeSet Then
                'removed null checking 1stly stop should be called and then close polling and then sessionID = -100 should be set.
                Try
                    Select Case currentQuestionType
                        Case Enums.QuestionType.SignIn
                            SignIn.Stop()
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
                Catch
                End Try
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Called once per key press on the library's event thread. Events from a device not in
    ''' enabledIDList are ignored.
    ''' </summary>
    Private Sub EnjoyKeyStatus(ByVal sender As Object, ByVal e As rf21x_api_csharp.EnjoyMessageEventArgs)
        Try

            If Me.enabledIDList.Contains(e.HIDSN) Then

                ' The string form of the keypad ID is read as hexadecimal, so 1A gives 26 and 10
                ' gives 16. A string with non-hex characters throws, and the event is logged and
                ' dropped.
                Dim decimalKeypadID As Integer = Convert.ToInt32(Convert.ToString(e.KeypadId), 16)

                ' Locked on the list because polling events and readers of VoteList can run on
                ' different threads.
                SyncLock _voteList
                    _voteList.Add(Utility.CreateVote(e.Data, e.KeypadId, decimalKeypadID, 0))
                End SyncLock

                ' The arguments are, in order: the session ID, the device instance ID as port
                ' name, zero serial and base ID, the raw keypad ID in the question ID slot, the
                ' decimal ID as keypad ID, the key time as event ID, three zeros, and then the raw
                ' data.
                RaiseEvent OnKeypadResponse(Config.SessionID, e.HIDSN, 0, 0, e.KeypadId, decimalKeypadID, e.KeyTime, 0, 0, 0, e.Data)
            End If
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Handles a hot-plug arrival. The device is recorded, enabled for key events at once,
    ''' connected with its saved ID range and reported through OnBaseProperties.
    ''' </summary>
    Private Sub OnEnjoyDevicesConnected(ByVal sender As Object, ByVal e As EnjoyEventArgs)
        Try
            ' Only the PID, VID, instance ID and path are copied into a new object, which is kept
            ' in pubListConnectedEnjoyDevices for the removal handler to find.
            Dim handlerEvent As EnjoyEventArgs = New EnjoyEventArgs()
            Dim serialNumber As String = String.Empty
            handlerEvent.DevicePID = e.DevicePID
            handlerEvent.DeviceVID = e.DeviceVID
            handlerEvent.DeviceInstanceID = e.DeviceInstanceID
            handlerEvent.DeviceInstancePath = e.DeviceInstancePath
            pubListConnectedEnjoyDevices.Add(handlerEvent)
            enabledIDList.Add(e.DeviceInstanceID)
            connectedIDList.Add(e.DeviceInstanceID)
            _deviceType = "rf219"
            _port = e.DeviceInstanceID

            ' Uses the same range lookup as Connect(): the last matching line sets _minID and
            ' _maxID, and with no match the previous values stay.
            Dim pathKeyIDMinMax As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\Dorravo", "EnjoyKeypadIDMinMaxRanges")

            If File.Exists(pathKeyIDMinMax) Then
                Using r As StreamReader = New StreamReader(pathKeyIDMinMax)
                    While r.EndOfStream = False
                        Dim line As String = r.ReadLine()
                        Dim splitContent As String() = line.Split(",")
                        If splitContent(0).Equals("EnjoyBaseHid=" & _port) Then
                            _minID = splitContent(1).Replace("MinID=", "")
                            _maxID = splitContent(2).Replace("MaxID=", "")
                        End If
                    End While
                    r.Close()
                End Using
            End If

            ' Open the base connection
            Dim t As New Thread(AddressOf ConnectLocal)
            t.IsBackground = True
            t.SetApartmentState(ApartmentState.STA)
            t.DisableComObjectEagerCleanup()
            ' ConnectLocal ignores the instance ID passed to Start and connects the _port set just
            ' above.
            t.Start(e.DeviceInstanceID)
            t.Join()

            ' The serial is read only after the connect thread has finished.
            apiBaseConnection.ReadDeviceSerialNumber(e.DeviceInstanceID, serialNumber, False)
            SetEnjoyDeviceInfo(e.DeviceInstanceID, 0, 1, 1, 0, serialNumber)
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Handles a hot-plug removal for devices this instance tracks, and ignores unknown IDs. The
    ''' status drops to Disconnected only when connectedIDList becomes empty.
    ''' </summary>
    <STAThread>
    Private Sub OnEnjoyDevicesDisconnected(ByVal sender As Object, ByVal e As EnjoyEventArgs)
        Try
            Dim cusEv = pubListConnectedEnjoyDevices.Find(Function(cus As EnjoyEventArgs) cus.DeviceInstanceID = e.DeviceInstanceID)

            If cusEv IsNot Nothing Then
                If (enabledIDList.Contains(cusEv.DeviceInstanceID)) Then
                    enabledIDList.Remove(cusEv.DeviceInstanceID)
                End If
                If (connectedIDList.Contains(cusEv.DeviceInstanceID)) Then
                    connectedIDList.Remove(cusEv.DeviceInstanceID)
                    If (connectedIDList.Count = 0) Then
                        _status = Enums.BaseStatus.Disconnected
                    End If

                    pubListConnectedEnjoyDevices.Remove(cusEv)

                    ' The serial number is read before disconnectLocal runs, so OnBaseDisconnect
                    ' can report it.
                    Dim serialNumber As String = String.Empty

                    apiBaseConnection.ReadDeviceSerialNumber(cusEv.DeviceInstanceID, serialNumber, False)

                    ' Disconnects a single base
                    Dim t As New Thread(AddressOf disconnectLocal)
                    ' The forced single-device disconnect runs on a joined STA thread, the same
                    ' way connects are run.
                    t.IsBackground = True
                    t.SetApartmentState(ApartmentState.STA)
                    t.Start(cusEv.DeviceInstanceID)
                    t.Join()

                    ' The base ID is always reported as 0, so listeners identify the device by its
                    ' serial.
                    RaiseEvent OnBaseDisconnect(0, serialNumber)
                End If
            End If

        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    Private countZero As Integer = 0
    ''' <summary>
    ''' Only ConnectLocalCompletedCallback writes this, and the connect paths clear it after reading
    ''' a True value.
    ''' </summary>
    Dim connectLocalReturnVal As Boolean = False

    ''' <summary>
    ''' Thread entry point for every connect. The library's connect result passes through
    ''' connectLocalCompletedDelegate into connectLocalReturnVal. If the call throws, the delegate
    ''' never runs and the value stays False, which callers treat as a failed connect.
    ''' </summary>
    Public Sub ConnectLocal(ByVal data As Object)
        Try
            connectLocalCompletedDelegate.Invoke(apiBaseConnection.connect(_deviceType, _port, _minID, _maxID))
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' data must be the device instance ID. It is converted with ToString and passed to the
    ''' library's forced disconnect.
    ''' </summary>
    Public Sub disconnectLocal(ByVal data As Object)
        Try
            apiBaseConnection.DisconnectSingleBaseByForce(data.ToString)
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

#End Region

    ' Usage : To be called from NorroDex to fetch all connected Enjoy hid devices to the machine
    Public Function GetConnectedUsbDrives() As List(Of EnjoyEventArgs)
        Dim serialNumber As String
        Dim i As Integer = 0
        Dim sn As New StringBuilder()
        Dim deviceList As New List(Of EnjoyEventArgs)
        Dim eventArgs As EnjoyEventArgs = Nothing

        Try
            While apiBaseConnection.GetHidSerialNumber(i, sn, 100) <> 0
                serialNumber = sn.ToString()
                If Not String.IsNullOrWhiteSpace(serialNumber) Then
                    eventArgs = New EnjoyEventArgs()
                    eventArgs.DeviceInstanceID = "hid://" + serialNumber
                    deviceList.Add(eventArgs)
                End If

                i += 1
                ' Each index starts with an empty buffer, so text from the previous serial can't
                ' remain in it.
                sn = New StringBuilder()
            End While

        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try

        Return deviceList
    End Function


    ''' <summary>
    ''' Appends without a duplicate check, and returns False only when the add throws.
    ''' </summary>
    Public Function AddEnjoyDevice(ByVal obj As EnjoyEventArgs) As Boolean
        Try
            pubListConnectedEnjoyDevices.Add(obj)
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Passes the call straight to the library. Exceptions are logged and reported as False.
    ''' </summary>
    Public Function WriteDeviceSerialNumber(ByVal port As String, ByRef serialNumber As String) As Boolean
        Try
            Return apiBaseConnection.WriteDeviceSerialNumber(port, serialNumber)
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Detaches only the hot-plug handlers. InstializeChildObjects attaches them again.
    ''' </summary>
    Public Sub ReleaseChildObjects()
        If (Not apiBaseConnection Is Nothing) Then
            RemoveHandler apiBaseConnection.EnjoyConnectedEvent, AddressOf OnEnjoyDevicesConnected
            RemoveHandler apiBaseConnection.EnjoyDisconnectEvent, AddressOf OnEnjoyDevicesDisconnected
        End If
    End Sub

    ''' <summary>
    ''' Remove-then-add leaves one subscription per handler. Nothing happens when no connection
    ''' object exists yet.
    ''' </summary>
    Public Sub InstializeChildObjects()
        If (Not apiBaseConnection Is Nothing) Then
            RemoveHandler apiBaseConnection.EnjoyConnectedEvent, AddressOf OnEnjoyDevicesConnected
            RemoveHandler apiBaseConnection.EnjoyDisconnectEvent, AddressOf OnEnjoyDevicesDisconnected

            AddHandler apiBaseConnection.EnjoyConnectedEvent, AddressOf OnEnjoyDevicesConnected
            AddHandler apiBaseConnection.EnjoyDisconnectEvent, AddressOf OnEnjoyDevicesDisconnected
        End If
    End Sub

    ''' <summary>
    ''' Passes the call straight to the library. Exceptions are logged and reported as False.
    ''' </summary>
    Public Function ResetDeviceSerialNumber(ByVal port As String) As Boolean
        Try
            Return apiBaseConnection.ResetDeviceSerialNumber(port)
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' serialNumber is ByRef, so the value the library writes reaches the caller.
    ''' </summary>
    Public Function ReadDeviceSerialNumber(ByVal port As String, ByRef serialNumber As String, ByVal isDefault As Boolean) As Boolean
        apiBaseConnection.ReadDeviceSerialNumber(port, serialNumber, isDefault)
    End Function

    ''' <summary>
    ''' Creates the connection object on demand, so a keypad ID can be written without a prior
    ''' connect. The library's result is returned unchanged.
    ''' </summary>
    Public Function SetKeypadID(ByVal portAddress As String, ByVal keypadID As Integer) As Integer
        If (apiBaseConnection Is Nothing) Then
            apiBaseConnection = New rf21x_api_Base
        End If

        Return apiBaseConnection.SetKeypadId(portAddress, keypadID)
    End Function

    ''' <summary>
    ''' Shared by all instances and created on the first AddToList. IsVoteReceived scans it.
    ''' </summary>
    Friend Shared portList As List(Of Enjoy)
    ''' <summary>
    ''' One entry per tracked device, which the removal handler matches by DeviceInstanceID.
    ''' AddEnjoyDevice and the arrival handler add to it.
    ''' </summary>
    Public pubListConnectedEnjoyDevices As New List(Of EnjoyEventArgs)
    'PORTS LIST HANDLER FUNCTIONS
    Private Sub AddToList()
        ' There is no duplicate check, so each call appends this instance again.
        Try
            If (portList Is Nothing) Then
                portList = New List(Of Enjoy)
            End If
            portList.Add(Me)
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True as soon as any instance in portList has at least one stored vote. While
    ''' portList is still Nothing the loop throws, the error is logged and False is returned.
    ''' </summary>
    Private Shared Function IsVoteReceived() As Boolean
        Try
            For Each enjoy In portList
                If (enjoy.VoteList.Count > 0) Then
                    Return True
                End If
            Next
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Completion delegate for ConnectLocal. The worker thread invokes it synchronously, so
    ''' connectLocalReturnVal is set before that thread ends and before Join returns.
    ''' </summary>
    Private Delegate Sub ConnectLocalCompleted(ByVal connectCallStatus As Boolean)
    Private Delegate Function SetKeypadIDCompleted(ByVal setKeypadIDStatus As Boolean) As Boolean
    Private connectLocalCompletedDelegate As ConnectLocalCompleted = New ConnectLocalCompleted(AddressOf ConnectLocalCompletedCallback)
    Private setKeypadIDCompletedDelegate As ConnectLocalCompleted = New ConnectLocalCompleted(AddressOf SetKeypadIDCompletedCallback)

    Private Sub ConnectLocalCompletedCallback(ByVal connectCallStatus As Boolean)
        Try
            connectLocalReturnVal = connectCallStatus
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Returns its argument unchanged.
    ''' </summary>
    Private Function SetKeypadIDCompletedCallback(ByVal setKeypadIDStatus As Boolean) As Boolean
        Try
            Return setKeypadIDStatus
        Catch ex As Exception
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Exception: " + ex.Message, "Details: " + ex.StackTrace, Enums.LogType.Errors)
        End Try
    End Function
End Class
