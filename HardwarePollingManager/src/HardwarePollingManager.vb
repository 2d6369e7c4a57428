' Wraps a BaseControllerSimple and turns its base and keypad traffic into this program's Response,
' PolledAnswer and BasePropertiesModel objects and events. Construction subscribes to the
' controller's events and sets up logging. InitializeHardware, ReconnectHardware or
' InitializeSpecificHardware then connect bases, and OnAPIHardwareInitializationComplete decides
' DemoMode, names the polling session and raises HardwareInitializationComplete. OpenPolling
' resets the per-poll state that the response getters and OnKeypadResponse read: the highest
' accepted answer ordinal, the response quota counter and ActivePollHeader. ActiveSlideType picks
' multi-digit or single-digit parsing of raw keypad values, and in DemoMode the getters make
' random responses instead of querying the controller.
Imports System.ComponentModel
Imports System.Windows.Threading
Imports LoggingLibrary
Imports SubscriptionModels
Imports PollModels
Imports DraneTo
Imports LockboxManager
Imports CloudVotePathsLocator

Public Class HardwarePollingManager
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Which kind of base to connect. InitializeHardware and ReconnectHardware send All and MyVote
    ''' to the full connect path and every other value to InitializeSpecificHardware. This is
    ''' separate from DraneTo.EnumsSimple.BaseType, which the controller reports for each detected
    ''' base.
    ''' </summary>
    Public Enum BaseType As Integer
        All = 0
        ProVotePort = 1
        Ethernet = 2
        MyVote = 3
        Enjoy = 4
    End Enum

    Public Event PropertyChanged As PropertyChangedEventHandler _
                                Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Starts as a logger named after the class. NewHardwarePollingManager replaces it with one
    ''' that writes to the given folder when a log path is supplied.
    ''' </summary>
    Private _Loger As New LoggingLibrary.Logging("HardwarePollingManager")

    ''' <summary>
    ''' Public so callers can raise change notices too. The setters of PollingSessionName, DemoMode
    ''' and MaxKeypadResponses call it, but ActiveSlideType's setter does not.
    ''' </summary>
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' The first list holds serial numbers of connected licensed bases and the second those of
    ''' connected unlicensed ones, as built in OnAPIHardwareInitializationComplete.
    ''' </summary>
    Public Event HardwareInitializationComplete(EnabledBaseSerialNumbers As List(Of String), DetectedBaseSerialNumbers As List(Of String))
    Public Event BaseEthernetPropertiesEvent(type As String, baseId As Integer, address As String)
    ''' <summary>
    ''' Raised for each pushed keypad answer that parses, lies between 1 and the poll's highest
    ''' answer ordinal, and arrives while the response quota is not used up.
    ''' </summary>
    Public Event KeypadResponseReceived(ResponseReceived As Response)
    Public Event MyVoteBaseConfigRecieved(BaseID As Long, BaseChannel As Long, KeyIDMin As Long, KeyIDMax As Long, RFPower As Long)
    ''' <summary>
    ''' Raised for every base whose properties the controller reports, before any type-specific
    ''' event such as ProVoteConnected or EnjoyConnected.
    ''' </summary>
    Public Event OnBaseProperties(props As BasePropertiesModel)

    Public Event OnBaseDisconnect(baseID As Long, baseSerial As String)
    ''' <summary>
    ''' The five flags are the base's polling groups, each covering a block of 100 keypad IDs as
    ''' PollingGroupRange formats them, for example 101-200 for the second.
    ''' </summary>
    Public Event ProVoteConnected(portAddress As String, TargetBaseAddress As Long, TargetBaseID As Long, OneToHundred As Boolean, OneHundredOneToTwoHundred As Boolean, TwoHundredOneToThreeHundred As Boolean, ThreeHundredOneToFourHundred As Boolean, FourHundredOneToFiveHundred As Boolean)
    Public Event EnjoyConnected(portAddress As String, TargetBaseAddress As Long, TargetBaseID As Long)
    Public Event MyVoteMatchModeReceived(baseID As Long, matchMode As String)
    Public Event AutoChannelChanged(BaseID, ChannelNo)
    Public Event InterferenceDetected(BaseID, ChannelNo)
    Public Event OnKeyStatusEvent(BaseTag As String, KeyID As Long, InputStatus As Long, ChargeStatus As Long, BatteryVoltage As Double, RfIntensity As Long)
    Private _PollingSessionName As String = String.Empty
    ''' <summary>
    ''' Written by SetPollingSessionName only when hardware initialization ends outside demo mode,
    ''' so in demo mode it keeps its last value.
    ''' </summary>
    Public Property PollingSessionName() As String
        Get
            Return _PollingSessionName
        End Get
        Set(ByVal value As String)
            _PollingSessionName = value
            OnPropertyChanged("PollingSessionName")
        End Set
    End Property
    Private _DemoMode As Boolean = False
    ''' <summary>
    ''' True when only one person votes at a time (the election screens then keep their list as it is).
    ''' </summary>
    Public Property SinglePersonVotingMode As Boolean

    ''' <summary>
    ''' OnAPIHardwareInitializationComplete sets this from the enabled-base count. While true, every
    ''' response getter makes random responses with CreateDemoResponses instead of asking the
    ''' controller.
    ''' </summary>
    Public Property DemoMode() As Boolean
        Get
            Return _DemoMode
        End Get
        Set(ByVal value As Boolean)
            _DemoMode = value
            OnPropertyChanged("DemoMode")
        End Set
    End Property
    ''' <summary>
    ''' Upper bound on responses returned by the getters and on the running quota in
    ''' RestrictedKeypadResponseCount. For example, with 100 and 100 responses already handed out,
    ''' GetNewResponsesForOpenPoll returns an empty list.
    ''' </summary>
    Private _MaxKeypadResponses As Integer = 100000
    Public Property MaxKeypadResponses() As Integer
        Get
            Return _MaxKeypadResponses
        End Get
        Set(ByVal value As Integer)
            _MaxKeypadResponses = value
            OnPropertyChanged("MaxKeypadResponses")
        End Set
    End Property
    ''' <summary>
    ''' Must be set before OpenPolling and before responses are parsed. SlideTypeMultiVote opens a
    ''' multi-digit poll and decodes values with SetAnswerOrdinalFromMultiDigitInput; any other type
    ''' uses single-digit decoding.
    ''' </summary>
    Private _ActiveSlideType As Slide.SlideTypeEnumeration
    Public Property ActiveSlideType() As Slide.SlideTypeEnumeration
        Get
            Return _ActiveSlideType
        End Get
        Set(ByVal value As Slide.SlideTypeEnumeration)
            _ActiveSlideType = value
        End Set
    End Property

    ''' <summary>
    ''' Created in every constructor before NewHardwarePollingManager wires its events, so every
    ''' other member assumes it is not Nothing.
    ''' </summary>
    Private MyBaseController As BaseControllerSimple
    ''' <summary>
    ''' OpenPolling overwrites it with each poll's answer count. Both FromAPIResponses and
    ''' OnKeypadResponse drop answers above it, in demo mode or not, and demo responses are drawn
    ''' from 1 to this value.
    ''' </summary>
    Private MaximumDemoAnswerOrdinal As Integer = 2
    ''' <summary>
    ''' Running total of responses handed out by GetDemoResponsesForOpenPoll and
    ''' GetNewResponsesForOpenPoll. OpenPolling resets it to 0, and it is clamped so it never
    ''' exceeds MaxKeypadResponses.
    ''' </summary>
    Private RestrictedKeypadResponseCount As Integer = 0
    ''' <summary>
    ''' Replaced with a fresh header by each OpenPolling call; its IsPolling flag gates the
    ''' open-poll getters and tells ReconnectHardware whether to close and later resume polling.
    ''' </summary>
    Private ActivePollHeader As PollHeader = New PollHeader
    Private MaxHardwareAndWebKeypadSN As Long = 33554431
    ''' <summary>
    ''' 7: OnKeypadResponse left-pads hex serials with zeros to at least this many characters.
    ''' </summary>
    Private KeypadSerialNumberNormalizedLength As Integer = "1234567".Length
    ''' <summary>
    ''' Saved by InitializeHardware with EnforceLicensing so ReconnectHardware can repeat the same
    ''' kind of connection.
    ''' </summary>
    Private BaseTypeToDetect As BaseType = BaseType.All
    Private EnforceLicensing As Boolean
    ''' <summary>
    ''' Set by ReconnectHardware when it closes an open poll; OnAPIHardwareInitializationComplete
    ''' then posts ResumePolling to ResumeContext and clears the flag, but only when at least one
    ''' enabled base came up.
    ''' </summary>
    Private AutoResumePolling As Boolean
    ''' <summary>
    ''' SynchronizationContext of the thread that called ReconnectHardware, so the resumed poll
    ''' reopens on that thread rather than on the thread that reports initialization.
    ''' </summary>
    Private ResumeContext As Threading.SynchronizationContext
    Public Const Activation_DateTime_Key As String = "ActivationDateTime"
    Public Const Demo_Mode_Response_Limit As Integer = 5
    ''' <summary>
    ''' Next keypad ID that CreateDemoResponses hands out when IDs cycle. It persists across calls
    ''' so successive demo batches continue the cycle, and ClosePolling resets it to 1.
    ''' </summary>
    Private DemoKeypadId As Integer = 1

    ''' <summary>
    ''' Every constructor rethrows a wrapped exception through HandleException, so a failed
    ''' controller creation or wiring step surfaces to the caller instead of leaving a half-built
    ''' object.
    ''' </summary>
    Public Sub New()
        Try
            ' The demo flag comes from IsLicenseModeDemo, which reads the activation date before
            ' any event wiring exists.
            MyBaseController = New BaseControllerSimple(Me.IsLicenseModeDemo, Demo_Mode_Response_Limit)
            NewHardwarePollingManager(True, "")

        Catch ex As Exception
            HandleException(ex, "HardwarePollingManager.New()")
        End Try


    End Sub
    Public Sub New(EnableLogging As Boolean)
        Try
            MyBaseController = New BaseControllerSimple(Me.IsLicenseModeDemo, Demo_Mode_Response_Limit)
            NewHardwarePollingManager(EnableLogging, "")
        Catch ex As Exception
            HandleException(ex, "HardwarePollingManager.New(EnableLogging)")
        End Try
    End Sub

    Public Sub New(EnableLogging As Boolean, LogPath As String)
        Try
            MyBaseController = New BaseControllerSimple(Me.IsLicenseModeDemo, Demo_Mode_Response_Limit)
            NewHardwarePollingManager(EnableLogging, LogPath)

        Catch ex As Exception
            HandleException(ex, "HardwarePollingManager.New(EnableLogging,LogPath)")
        End Try
    End Sub

    ''' <summary>
    ''' The form the program uses: New(True, folder, demo) or, by name, New(isOffline:=True,
    ''' HiddenFolderPath:=folder, isDemoMode:=demo). The first flag turns logging on, into the folder.
    ''' </summary>
    Public Sub New(isOffline As Boolean, HiddenFolderPath As String, isDemoMode As Boolean)
        Try
            ' This form takes the demo flag from its caller, while the other constructors ask
            ' IsLicenseModeDemo.
            MyBaseController = New BaseControllerSimple(isDemoMode, Demo_Mode_Response_Limit)
            NewHardwarePollingManager(isOffline, HiddenFolderPath)

        Catch ex As Exception
            HandleException(ex, "HardwarePollingManager.New(EnableLogging,LogPath)")
        End Try
    End Sub

    ''' <summary>
    ''' Treats the license as demo when LockboxManager reports no activation date, which shows up as
    ''' Date.MinValue; any real stored date means licensed.
    ''' </summary>
    Public Function IsLicenseModeDemo() As Boolean
        Try
            Dim WorkingLockboxManager = New LockboxManager.LockboxManager("")
            Dim WorkingActivationDate As New Date
            WorkingActivationDate = WorkingLockboxManager.GetActivationDateTime
            If WorkingActivationDate.Equals(Date.MinValue) = False Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            HandleException(ex, "HardwarePollingManager.IsLicenseModeDemo")
        End Try
    End Function


    ''' <summary>
    ''' Called once per constructor. Each RemoveHandler before AddHandler keeps a handler from being
    ''' attached twice, so every controller event reaches exactly one method here even if this runs
    ''' again.
    ''' </summary>
    Private Sub NewHardwarePollingManager(EnableLogging As Boolean, TargetLogPath As String)
        Try
            'handle events from MelreTor.BaseControllerSimple
            RemoveHandler MyBaseController.HardwareInitializationComplete, AddressOf OnAPIHardwareInitializationComplete
            AddHandler MyBaseController.HardwareInitializationComplete, AddressOf OnAPIHardwareInitializationComplete

            RemoveHandler MyBaseController.OnBaseProperties, AddressOf OnBaseProperties_EventHandler
            AddHandler MyBaseController.OnBaseProperties, AddressOf OnBaseProperties_EventHandler

            RemoveHandler MyBaseController.OnKeypadResponse, AddressOf OnKeypadResponse
            AddHandler MyBaseController.OnKeypadResponse, AddressOf OnKeypadResponse

            RemoveHandler MyBaseController.BaseConfig, AddressOf OnMyVoteBaseConfigRecieved
            AddHandler MyBaseController.BaseConfig, AddressOf OnMyVoteBaseConfigRecieved

            RemoveHandler MyBaseController.OnBaseDisconnect, AddressOf OnBaseDisconnected
            AddHandler MyBaseController.OnBaseDisconnect, AddressOf OnBaseDisconnected

            RemoveHandler MyBaseController.EthernetbaseInfoEvent, AddressOf BaseEthernetProperties
            AddHandler MyBaseController.EthernetbaseInfoEvent, AddressOf BaseEthernetProperties

            RemoveHandler MyBaseController.BaseAddConfig, AddressOf BaseAddConfigHandler
            AddHandler MyBaseController.BaseAddConfig, AddressOf BaseAddConfigHandler

            RemoveHandler MyBaseController.OnAutoChannelChanged, AddressOf OnAutoChannelChanged
            AddHandler MyBaseController.OnAutoChannelChanged, AddressOf OnAutoChannelChanged

            RemoveHandler MyBaseController.OnInterferenceDetected, AddressOf OnInterferenceDetected
            AddHandler MyBaseController.OnInterferenceDetected, AddressOf OnInterferenceDetected

            RemoveHandler MyBaseController.OnKeyStatusEvent, AddressOf Hardware_KeyStatusHandler
            AddHandler MyBaseController.OnKeyStatusEvent, AddressOf Hardware_KeyStatusHandler

            ' A non-empty path switches this class's own logger to that folder, whether or not
            ' controller logging is enabled below.
            If TargetLogPath.Equals(String.Empty) = False Then
                _Loger = New Logging("HardwarePollingManager", TargetLogPath)
            End If

            ' The ConfigSimple settings are set through the type name, not through the controller
            ' instance, so they apply to the controller library's logging across the process. With
            ' logging on and no path, the folder is taken from PathsLocator.
            If EnableLogging = True Then
                'check/set the target log path after instantiating the logger with the class name
                If TargetLogPath = "" Then
                    TargetLogPath = PathsLocator.GetFolderPath(PathsLocator.LocationNames.MelreTor)
                End If
                ConfigSimple.LogDirectoryPath = TargetLogPath
                ConfigSimple.LogTarget = DraneTo.EnumsSimple.Target.Text
            Else
                ConfigSimple.LogTarget = DraneTo.EnumsSimple.Target.None
            End If

        Catch ex As Exception
            HandleException(ex, "NewHardwarePollingManager(EnableLogging,LogPath)")
        End Try
    End Sub

    ''' <summary>
    ''' Passes the controller's disconnect straight through. A listener's exception comes back
    ''' wrapped by HandleException into the controller's raising code.
    ''' </summary>
    Private Sub OnBaseDisconnected(baseID As Long, baseSerial As String)
        Try
            RaiseEvent OnBaseDisconnect(baseID, baseSerial)
        Catch ex As Exception
            HandleException(ex, "HardwareResponseCollectionManager.OnBaseDisconnected")
        End Try
    End Sub

    Private Sub BaseEthernetProperties(type As String, baseId As Integer, address As String)
        RaiseEvent BaseEthernetPropertiesEvent(type, baseId, address)
    End Sub

    Private Sub OnMyVoteBaseConfigRecieved(BaseID As Long, BaseChannel As Long, KeyIDMin As Long, KeyIDMax As Long, RFPower As Long)
        Try
            RaiseEvent MyVoteBaseConfigRecieved(BaseID, BaseChannel, KeyIDMin, KeyIDMax, RFPower)
        Catch ex As Exception
            HandleException(ex, "HardwareResponseCollectionManager.OnMyVoteBaseConfigRecieved(BaseID, BaseChannel, KeyIDMin, KeyIDMax, RFPower)")
        End Try
    End Sub
    ''' <summary>
    ''' Turns the controller's match-mode value into the display text of MyVoteMatchModeReceived. A
    ''' value outside the four handled modes raises no event.
    ''' </summary>
    Private Sub BaseAddConfigHandler(baseID As Long, matchMode As DraneTo.EnumsSimple.BaseMatchMode, baseName As String)
        Try
            If matchMode = DraneTo.EnumsSimple.BaseMatchMode.DefaultMatchMode Then
                RaiseEvent MyVoteMatchModeReceived(baseID, "Default")
            ElseIf matchMode = DraneTo.EnumsSimple.BaseMatchMode.FixedMatch Then
                RaiseEvent MyVoteMatchModeReceived(baseID, "Match Mode")
            ElseIf matchMode = DraneTo.EnumsSimple.BaseMatchMode.FreeNoMatch Then
                RaiseEvent MyVoteMatchModeReceived(baseID, "Free Mode")
            ElseIf matchMode = DraneTo.EnumsSimple.BaseMatchMode.DynamicMatch Then
                RaiseEvent MyVoteMatchModeReceived(baseID, "Auto Mode")
            End If

        Catch ex As Exception
            HandleException(ex, "HardwareResponseCollectionManager.BaseAddConfigHandler")
        End Try
    End Sub

    ''' <summary>
    ''' The chosen base type and licensing flag are stored after the connect call starts, for
    ''' ReconnectHardware. InitializeSpecificHardware is Async Sub, so for specific types the fields
    ''' are set while connection is still in progress.
    ''' </summary>
    Public Sub InitializeHardware(ByVal EnforceLicensing As Boolean, BaseTypeToDetect As BaseType, Optional ByVal baseIds As String = "", Optional ByVal basesIps As String = "")
        Try
            ' MyVote goes through the all-bases path, so InitializeSpecificHardware's MyVote
            ' branch is reached only when that method is called directly.
            Select Case BaseTypeToDetect
                Case BaseType.All
                    InitializeHardware(EnforceLicensing)
                Case BaseType.MyVote
                    InitializeHardware(EnforceLicensing)
                Case Else
                    InitializeSpecificHardware(EnforceLicensing, BaseTypeToDetect, baseIds, basesIps)
            End Select
            Me.BaseTypeToDetect = BaseTypeToDetect
            Me.EnforceLicensing = EnforceLicensing

        Catch ex As Exception
            HandleException(ex, "HardwareResponseCollectionManager.InitializeHardware()")
        End Try
    End Sub

    ''' <summary>
    ''' Reuses the base type and licensing flag saved by the last InitializeHardware call. An open
    ''' poll is closed first and marked for automatic resume once the bases come back.
    ''' </summary>
    Public Sub ReconnectHardware(BaseToDetect As BaseType, BaseIds As String, BaseIps As String)
        Try
            ' Captured before anything else so OnAPIHardwareInitializationComplete can post
            ' ResumePolling back to this caller's context.
            ResumeContext = Threading.SynchronizationContext.Current
            If ActivePollHeader.IsPolling = True Then
                ClosePolling()
                AutoResumePolling = True

                ' Blocks the calling thread for 100 ms after closing the poll and before bases are
                ' disconnected.
                Threading.Tasks.Task.Delay(100).Wait()
            End If


            DisconnectAll()
            Select Case BaseTypeToDetect
                Case BaseType.All
                    InitializeHardware(EnforceLicensing)
                Case BaseType.MyVote
                    InitializeHardware(EnforceLicensing)
                Case Else
                    InitializeSpecificHardware(EnforceLicensing, BaseTypeToDetect, BaseIds, BaseIps)
            End Select

        Catch ex As Exception
            ' On failure no resume is attempted, so a later successful initialization will not
            ' reopen a poll unexpectedly.
            AutoResumePolling = False
            HandleException(ex, "HardwareResponseCollectionManager.ReconnectHardware()")
        End Try
    End Sub
    ''' <summary>
    ''' Connects every base with no explicit IP addresses; completion is reported through the
    ''' controller's HardwareInitializationComplete event.
    ''' </summary>
    Public Sub InitializeHardware(ByVal EnforceLicensing As Boolean)
        Try
            Dim BlankIPAddressList As New List(Of String)
            InitializeAllHardware(EnforceLicensing, BlankIPAddressList)

        Catch ex As Exception
            HandleException(ex, "HardwareResponseCollectionManager.InitializeHardware()")
        End Try
    End Sub

    Public Sub InitializeHardware(ByVal EnforceLicensing As Boolean, ByVal IPAddresses As List(Of String))
        Try
            InitializeAllHardware(EnforceLicensing, IPAddresses)

        Catch ex As Exception
            HandleException(ex, "HardwareResponseCollectionManager.InitializeHardware()")
        End Try
    End Sub

    ''' <summary>
    ''' Licensing goes to the controller first, then each listed Ethernet address is connected, then
    ''' ConnectAllBases finds the rest. A Nothing list skips the explicit connects.
    ''' </summary>
    Private Sub InitializeAllHardware(ByVal EnforceLicensing As Boolean, ByVal IPAddresses As List(Of String))
        Try
            SetupLicensingInformation(EnforceLicensing)

            'if IPs are specified connect to individual devices
            If IPAddresses IsNot Nothing Then
                For Each ipaddress In IPAddresses
                    MyBaseController.Connect(ipaddress)
                Next
            End If
            MyBaseController.ConnectAllBases()

        Catch ex As Exception
            HandleException(ex, "HardwareResponseCollectionManager.InitializeAllHardware()")
        End Try
    End Sub


    ''' <summary>
    ''' Without enforcement the controller gets an empty license folder and app ID 0. With
    ''' enforcement it gets a fixed subfolder of the machine-wide CommonApplicationData folder and
    ''' an ID mapped from the assembly name by GetLicensingAppID.
    ''' </summary>
    Private Sub SetupLicensingInformation(EnforceLicensing As Boolean)
        Try
            If EnforceLicensing = False Then
                MyBaseController.LicenseFolderPath = ""
                MyBaseController.SetAppID(0)
                MyBaseController.EnforceLicensing = False
            Else
                MyBaseController.LicenseFolderPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\Dorravo\Common"
                ' An assembly name not known to GetLicensingAppID maps to
                ' WebAppIDEnumeration.Undefined.
                MyBaseController.SetAppID(GetLicensingAppID(My.Application.Info.AssemblyName))
                MyBaseController.EnforceLicensing = True
            End If

        Catch ex As Exception
            HandleException(ex, "HardwareResponseCollectionManager.SetupLicensingInformation()")
        End Try
    End Sub
    ''' <summary>
    ''' Connects extra Ethernet bases by address without touching licensing or raising completion. A
    ''' Nothing list does nothing.
    ''' </summary>
    Public Sub ConnectEthernetDevices(ByVal IPAddresses As List(Of String))
        Try
            'if IPs are specified connect to individual devices
            If IPAddresses IsNot Nothing Then
                For Each ipaddress In IPAddresses
                    MyBaseController.Connect(ipaddress)
                Next
            End If
        Catch ex As Exception
            HandleException(ex, "HardwareResponseCollectionManager.ConnectEthernetDevices()")
        End Try
    End Sub
    ''' <summary>
    ''' Starts a new poll and returns its header, whose PollID comes from the controller. Before
    ''' that it resets the answer ceiling, the response quota and the header, so responses from an
    ''' earlier poll are not counted against this one.
    ''' </summary>
    Public Function OpenPolling(MaximumAnswerOrdinal As Integer) As PollHeader
        Try
            MaximumDemoAnswerOrdinal = MaximumAnswerOrdinal
            RestrictedKeypadResponseCount = 0
            ActivePollHeader = New PollHeader()
            ' Multi-vote slides open with a SequenceSimple configuration instead of a plain answer
            ' count, so keypads can send multi-digit values that
            ' SetAnswerOrdinalFromMultiDigitInput decodes.
            If ActiveSlideType = Slide.SlideTypeEnumeration.SlideTypeMultiVote Then
                Dim NewPollConfig As New QuestionTypes.SequenceSimple
                NewPollConfig.OptionalN = 10
                NewPollConfig.OptionalCount = 2
                NewPollConfig.lessEnabled = DraneTo.EnumsSimple.LessEnabled.Repeated

                _Loger.LogInformation("OpenPolling", "Open multi digit polling for Multi Vote Slide")
                ActivePollHeader.PollID = MyBaseController.OpenPolling(NewPollConfig)
                _Loger.LogInformation("OpenPolling", "Opened multi digit polling for Multi Vote Slide")

            Else
                _Loger.LogInformation("OpenPolling", "Open polling for " & CStr(MaximumAnswerOrdinal))
                ActivePollHeader.PollID = MyBaseController.OpenPolling(MaximumAnswerOrdinal)
                _Loger.LogInformation("OpenPolling", "Opened polling for " & CStr(MaximumAnswerOrdinal))
            End If


            ' Set only after the controller accepted the poll; on failure the fresh header keeps
            ' its initial IsPolling value.
            ActivePollHeader.IsPolling = True
        Catch ex As Exception
            If ex.Message = "Polling is already open." Then
                MyBaseController.ClosePolling()
                OpenPolling(MaximumDemoAnswerOrdinal)
            Else
                HandleException(ex, "HardwarePollingManager.OpenPolling()")
            End If
        End Try
        Return ActivePollHeader
    End Function

    ''' <summary>
    ''' Opens a poll only when the current header is not polling; otherwise it returns the existing
    ''' header unchanged. The second parameter is only used to pick this overload.
    ''' </summary>
    Public Function OpenPolling(MaximumAnswerOrdinal As Integer, IgnoreIfPollingAlreadyOpen As Boolean) As PollHeader
        Try
            If ActivePollHeader.IsPolling = False Then
                Return OpenPolling(MaximumAnswerOrdinal)
            End If

        Catch ex As Exception
            HandleException(ex, "HardwarePollingManager.OpenPolling()")
        End Try

        Return ActivePollHeader
    End Function


    ''' <summary>
    ''' Reopens a poll on the controller by ID, defaulting to the active header's PollID. This is
    ''' what ReconnectHardware's auto-resume posts. Failures are logged, not rethrown.
    ''' </summary>
    Public Sub ResumePolling(Optional ByVal pollId As String = "")
        Try
            pollId = If(String.IsNullOrEmpty(pollId), ActivePollHeader.PollID, pollId)
            MyBaseController.OpenPolling(pollId)
            ActivePollHeader.IsPolling = True
        Catch ex As Exception
            _Loger.LogException("OnResumePolling", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Closes polling on the controller but leaves ActivePollHeader marked as polling, so the
    ''' open-poll getters keep querying. Errors are only logged.
    ''' </summary>
    Public Sub PausePolling(Optional ByVal pollId As String = "")
        Try
            MyBaseController.ClosePolling()
            ActivePollHeader.IsPolling = True
        Catch ex As Exception
            _Loger.LogException("OnStopPolling", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike ClosePolling, this neither stamps PollingClosedDateTime nor resets DemoKeypadId.
    ''' Errors are only logged.
    ''' </summary>
    Public Sub StopPolling(Optional ByVal pollId As String = "")
        Try
            MyBaseController.ClosePolling()
            ActivePollHeader.IsPolling = False
        Catch ex As Exception
            _Loger.LogException("OnStopPolling", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty list when no poll is open. Otherwise it fetches responses, or makes
    ''' DemoVotesCount demo responses with keypad IDs 1 to N, filters them through FromAPIResponses
    ''' and trims to MaxKeypadResponses. It does not touch the running quota.
    ''' </summary>
    Public Function GetAllResponsesForOpenPoll(Optional ByVal DemoVotesCount As Integer = 50) As BindingList(Of Response)
        Dim ResponseList As New BindingList(Of Response)
        Try
            If ActivePollHeader.IsPolling Then
                Dim APIResponseList As List(Of DraneTo.ResponseSimple)

                If DemoMode = True Then

                    APIResponseList = CreateDemoResponses(DemoVotesCount, MaximumDemoAnswerOrdinal, False, 0)
                Else
                    APIResponseList = MyBaseController.GetResponses(True)
                End If

                ResponseList = FromAPIResponses(APIResponseList)
                If ResponseList.Count > 0 Then
                    ' Trimming happens only above the limit. It first removes duplicates by
                    ' Response's own equality and then keeps the first MaxKeypadResponses items in
                    ' their returned order.
                    If ResponseList.Count > MaxKeypadResponses Then
                        ResponseList = New BindingList(Of Response)(ResponseList.Distinct.Select(Function(responses) responses).Take(MaxKeypadResponses).ToList)
                    End If
                End If
            End If
        Catch ex As Exception
            Me.HandleException(ex, "HardwarePollingManager.GetAllResponsesForOpenPoll()")
        End Try
        Return ResponseList
    End Function

    ''' <summary>
    ''' Always makes 50 demo responses, whatever DemoMode says. Their keypad IDs cycle from 1 to
    ''' MaxDemoResponses across calls through DemoKeypadId, and the result is charged against the
    ''' per-poll quota.
    ''' </summary>
    Public Function GetDemoResponsesForOpenPoll(Optional ByVal MaxDemoResponses As Integer = 50) As BindingList(Of Response)
        Dim ResponseList As New BindingList(Of Response)
        Dim ResponsesRemainingCounter As Integer
        Try
            If ActivePollHeader.IsPolling Then
                ResponseList = FromAPIResponses(CreateDemoResponses(50, MaximumDemoAnswerOrdinal, False, MaxDemoResponses))
                If ResponseList.Count > 0 Then
                    ' Quota left in this poll. For example, with MaxKeypadResponses 5 and 3
                    ' already handed out, at most 2 are kept and the counter becomes 5; the next
                    ' call finds 0 left and returns an empty list.
                    ResponsesRemainingCounter = MaxKeypadResponses - Me.RestrictedKeypadResponseCount
                    If ResponsesRemainingCounter > 0 Then
                        ResponseList = New BindingList(Of Response)(ResponseList.Distinct.Select(Function(responses) responses).Take(ResponsesRemainingCounter).ToList)
                        RestrictedKeypadResponseCount += ResponseList.Count
                        If RestrictedKeypadResponseCount > MaxKeypadResponses Then RestrictedKeypadResponseCount = MaxKeypadResponses
                    Else
                        ResponseList.Clear()
                    End If
                End If
            End If
        Catch ex As Exception
            Me.HandleException(ex, "HardwarePollingManager.GetDemoResponsesForOpenPoll()")
        End Try
        Return ResponseList
    End Function

    ''' <summary>
    ''' Same quota handling as GetDemoResponsesForOpenPoll, but outside demo mode it fetches from
    ''' the controller with a second true flag. In demo mode it makes a random-sized batch whose
    ''' keypad IDs cycle up to 50.
    ''' </summary>
    Public Function GetNewResponsesForOpenPoll(Optional ByVal MaxDemoResponses As Integer = 50) As BindingList(Of Response)
        Dim ResponseList As New BindingList(Of Response)
        Dim ResponsesRemainingCounter As Integer
        Try
            If ActivePollHeader.IsPolling Then
                Dim APIResponseList As List(Of DraneTo.ResponseSimple)

                If DemoMode = True Then

                    ' A limit of 1 stays 1; otherwise the batch size is Int(M * Rnd() + 1), from 1
                    ' to M. For example, M = 50 and Rnd 0.3 gives 16 responses.
                    MaxDemoResponses = If(MaxDemoResponses = 1, MaxDemoResponses, CInt(Int(MaxDemoResponses * Rnd() + 1)))
                    APIResponseList = CreateDemoResponses(MaxDemoResponses, MaximumDemoAnswerOrdinal, False, 50)
                Else
                    APIResponseList = MyBaseController.GetResponses(True, True)
                End If
                ResponseList = FromAPIResponses(APIResponseList)
                If ResponseList.Count > 0 Then
                    ResponsesRemainingCounter = MaxKeypadResponses - Me.RestrictedKeypadResponseCount
                    If ResponsesRemainingCounter > 0 Then
                        ResponseList = New BindingList(Of Response)(ResponseList.Distinct.Select(Function(responses) responses).Take(ResponsesRemainingCounter).ToList)
                        RestrictedKeypadResponseCount += ResponseList.Count

                        If RestrictedKeypadResponseCount > MaxKeypadResponses Then RestrictedKeypadResponseCount = MaxKeypadResponses

                    Else
                        ResponseList.Clear()
                    End If
                End If
            End If
        Catch ex As Exception
            Me.HandleException(ex, "HardwarePollingManager.GetAllResponsesForOpenPoll()")
        End Try
        Return ResponseList
    End Function


    ''' <summary>
    ''' Fetches responses for a given poll, by default only the last one per keypad. In demo mode
    ''' the poll ID is ignored and 50 fresh random responses are made.
    ''' </summary>
    Public Function GetAllResponsesForPollID(ByVal TargetPollID As String, Optional LastResponsePerKeypad As Boolean = True) As BindingList(Of Response)
        Dim ResponseList As New BindingList(Of Response)
        Try
            Dim APIResponseList As List(Of DraneTo.ResponseSimple)

            If DemoMode = True Then
                APIResponseList = CreateDemoResponses(50, MaximumDemoAnswerOrdinal, False, 0)
            Else
                APIResponseList = MyBaseController.GetResponses(LastResponsePerKeypad, TargetPollID)
            End If
            ResponseList = FromAPIResponses(APIResponseList)
            If ResponseList.Count > 0 Then
                If ResponseList.Count > MaxKeypadResponses Then
                    ResponseList = New BindingList(Of Response)(ResponseList.Distinct.Select(Function(responses) responses).Take(MaxKeypadResponses).ToList)
                End If
            End If
        Catch ex As Exception
            Me.HandleException(ex, "HardwarePollingManager.GetAllResponsesForPollID()")
        End Try
        Return ResponseList
    End Function




    Public Sub ClearAllResponses()
        Try
            MyBaseController.ClearAllResponses()
        Catch ex As Exception
            HandleException(ex, "HardwarePollingManager.ClearAllResponses()")
        End Try
    End Sub

    ''' <summary>
    ''' Closes polling on the controller, stamps the closing time, clears IsPolling and restarts the
    ''' demo keypad cycle. Errors are only logged, so ReconnectHardware carries on even if closing
    ''' fails.
    ''' </summary>
    Public Function ClosePolling() As PollHeader
        Try
            MyBaseController.ClosePolling()
            ActivePollHeader.PollingClosedDateTime = Now
            ActivePollHeader.IsPolling = False
            DemoKeypadId = 1
        Catch ex As Exception
            _Loger.LogException("HardwarePollingManager.ClosePolling", ex)
        End Try

        Return ActivePollHeader
    End Function

    ''' <summary>
    ''' Groups a poll's filtered responses into exactly ten PolledAnswer buckets for ordinals 1 to
    ''' 10, empty ones included. A multi-digit ordinal above 10 passes FromAPIResponses when the
    ''' poll allows it, but lands in no bucket.
    ''' </summary>
    Public Function GetResponsesByAnswerForPollID(ByVal TargetPollID As String, Optional LastResponsePerKeypad As Boolean = True) As BindingList(Of PolledAnswer)
        Dim ResponsesByAnswer As New BindingList(Of PolledAnswer)
        Try
            Dim APIResponseList As List(Of DraneTo.ResponseSimple)
            Dim TargetResponses As New BindingList(Of Response)
            If DemoMode = True Then
                APIResponseList = CreateDemoResponses(50, MaximumDemoAnswerOrdinal, False, 0)
            Else
                APIResponseList = MyBaseController.GetResponses(LastResponsePerKeypad, TargetPollID)
            End If
            TargetResponses = FromAPIResponses(APIResponseList)

            ' Unlike the other getters there is no count check first, so an empty response list
            ' still yields ten empty buckets.
            If TargetResponses.Count > MaxKeypadResponses Then
                TargetResponses = New BindingList(Of Response)(TargetResponses.Distinct.Select(Function(rsps) rsps).Take(MaxKeypadResponses).ToList)
            End If

            For AnswerOrdinal = 1 To 10
                Dim NewPolledAnswer As New PolledAnswer
                NewPolledAnswer.AnswerOrdinal = AnswerOrdinal
                For Each Response In From rsp In TargetResponses Where rsp.SelectedAnswerOrdinal = AnswerOrdinal Select rsp
                    NewPolledAnswer.Responses.Add(Response)
                Next
                ResponsesByAnswer.Add(NewPolledAnswer)
            Next
        Catch ex As Exception
            HandleException(ex, "GetResponsesByAnswerForClosedPoll()")
        End Try
        Return ResponsesByAnswer
    End Function

    ''' <summary>
    ''' Disconnects every base on the controller; ReconnectHardware calls it before reconnecting.
    ''' </summary>
    Public Sub DisconnectAll()
        Try
            MyBaseController.DisconnectAllBases()

        Catch ex As Exception
            HandleException(ex, "DisconnectAll()")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the controller lists at least one base; with none, the function ends
    ''' without Return and yields False.
    ''' </summary>
    Public Function IsBaseConnected() As Boolean
        Try
            If Me.MyBaseController.GetBases(False).Count > 0 Then Return True
        Catch ex As Exception
            HandleException(ex, "IsBaseConnected()")
        End Try
    End Function

    ''' <summary>
    ''' Passes the settings straight to the controller and returns its success flag; a failure is
    ''' rethrown wrapped.
    ''' </summary>
    Public Function SetBaseProperties(ByVal portAddress As String, baseID As String, baseAddress As String, rfPower As Long, KeyIDMin As Long, KeyIDMax As Long) As Boolean
        Try
            Return MyBaseController.SetBaseProperties(portAddress, baseID, baseAddress, rfPower, KeyIDMin, KeyIDMax)
        Catch ex As Exception
            HandleException(ex, "SetBaseProperties()")
        End Try
    End Function

    ''' <summary>
    ''' The five flags fill the groups in order: 1-100, 101-200, 201-300, 301-400 and 401-500.
    ''' </summary>
    Public Function SetPollingGroups(portAddress As String, group1 As Boolean, group2 As Boolean, group3 As Boolean, group4 As Boolean, group5 As Boolean)
        MyBaseController.SetPollingGroups(portAddress, New PollingGroupsSimple With {.OneToHundred = group1, .HundredOneToTwoHundred = group2, .TwoHundredOneToThreeHundred = group3, .ThreeHundredOneToFourHundred = group4, .FourHundredOneToFiveHundred = group5})
    End Function

    ''' <summary>
    ''' The feature counts as enabled while the marker file from
    ''' GetProvoteClassicEnableStatusFilePath exists; its contents are never read.
    ''' </summary>
    Public Function IsProvoteClassicEnabled() As Boolean
        Try
            Return IO.File.Exists(GetProvoteClassicEnableStatusFilePath)
        Catch ex As Exception
            HandleException(ex, "IsProvoteClassicEnabled()")
        End Try
    End Function

    ''' <summary>
    ''' Creates the marker file only if it is absent, so calling this twice does not rewrite it. The
    ''' file is then marked hidden.
    ''' </summary>
    Public Sub EnableProvoteClassic()
        Try
            Dim EnableStatusFilePath As String = GetProvoteClassicEnableStatusFilePath()
            If IO.File.Exists(EnableStatusFilePath) = False Then
                Dim EnabledFileStreamWriter As IO.StreamWriter
                EnabledFileStreamWriter = IO.File.CreateText(EnableStatusFilePath)
                EnabledFileStreamWriter.Write("Provote Classic Activated")
                EnabledFileStreamWriter.Close()
                IO.File.SetAttributes(EnableStatusFilePath, IO.FileAttributes.Hidden)
            End If
        Catch ex As Exception
            HandleException(ex, "EnableProvoteClassic()")
        End Try
    End Sub

    ''' <summary>
    ''' Deleting the marker file is the only step needed to make IsProvoteClassicEnabled return
    ''' False.
    ''' </summary>
    Public Sub DisableProvoteClassic()
        Try
            Dim EnableStatusFilePath As String = GetProvoteClassicEnableStatusFilePath()
            If IO.File.Exists(EnableStatusFilePath) = True Then
                IO.File.Delete(EnableStatusFilePath)
            End If
        Catch ex As Exception
            HandleException(ex, "DisableProvoteClassic()")
        End Try
    End Sub

    ''' <summary>
    ''' Asks the controller to change channel automatically; does nothing while the controller is
    ''' Nothing. The result comes back through OnAutoChannelChanged.
    ''' </summary>
    Public Sub ChannelChange()

        If MyBaseController IsNot Nothing Then

            MyBaseController.AutoChannelChange(0)
        End If

    End Sub

    ''' <summary>
    ''' Raises AutoChannelChanged first, then writes the same base and channel text to the console
    ''' and the log.
    ''' </summary>
    Private Sub OnAutoChannelChanged(BaseID As Long, BaseChannel As Long)
        Try
            RaiseEvent AutoChannelChanged(BaseID, BaseChannel)
            Console.WriteLine(String.Format("BaseID({0}), BaseChannel({1})", BaseID, BaseChannel))
            _Loger.LogInformation("OnAutoChannelChanged", String.Format("BaseID({0}), BaseChannel({1})", BaseID, BaseChannel))
        Catch ex As Exception
            HandleException(ex, String.Format("HardwarePollingManager.OnAutoChannelChanged(BaseID({0}), BaseChannel({1}))", BaseID, BaseChannel))
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the controller's interference report as InterferenceDetected and logs the base and
    ''' channel.
    ''' </summary>
    Private Sub OnInterferenceDetected(BaseID As Long, BaseChannel As Long)
        Try
            RaiseEvent InterferenceDetected(BaseID, BaseChannel)
            _Loger.LogInformation("OnInterferenceDetected", String.Format("BaseID({0}), BaseChannel({1})", BaseID, BaseChannel))
        Catch ex As Exception
            HandleException(ex, String.Format("HardwarePollingManager.OnInterferenceDetected(BaseID(BaseID({0}), BaseChannel({1}))", BaseID, BaseChannel))
        End Try
    End Sub

    ''' <summary>
    ''' Forwards per-keypad status (input, charge, battery voltage, signal strength) as
    ''' OnKeyStatusEvent, then logs every value.
    ''' </summary>
    Private Sub Hardware_KeyStatusHandler(BaseTag As String, KeyID As Long, InputStatus As Long,
                                        ChargeStatus As Long, BatteryVoltage As Double, RfIntensity As Long)
        Try
            RaiseEvent OnKeyStatusEvent(BaseTag, KeyID, InputStatus, ChargeStatus, BatteryVoltage, RfIntensity)
            _Loger.LogInformation("OnInterferenceDetected", String.Format("BaseTag:{0}, KeyID:{1}, InputStatus:{2}, ChargeStatus:{3}, " &
                                                                          "BatteryVoltage:{4}, RfIntensity:{5}", BaseTag, KeyID, InputStatus, ChargeStatus,
                                                                          BatteryVoltage, RfIntensity))
        Catch ex As Exception
            HandleException(ex, String.Format("BaseTag:{0}, KeyID:{1}, InputStatus:{2}, ChargeStatus:{3}, " &
                                              "BatteryVoltage:{4}, RfIntensity:{5}", BaseTag, KeyID, InputStatus, ChargeStatus,
                                              BatteryVoltage, RfIntensity))
        End Try
    End Sub

#Region "Private Functions"
    ''' <summary>
    ''' Marker file for the ProVote Classic switch, placed in the folder PathsLocator returns for
    ''' ToCloudVote.
    ''' </summary>
    Private Function GetProvoteClassicEnableStatusFilePath() As String
        Return System.IO.Path.Combine(CloudVotePathsLocator.PathsLocator.GetFolderPath(CloudVotePathsLocator.PathsLocator.LocationNames.ToCloudVote), "ProvoteClicked.txt")
    End Function
    ''' <summary>
    ''' Always throws: it wraps the caught exception in a new Exception whose message is the context
    ''' text. Nested calls therefore build a chain of context messages, and methods that catch and
    ''' call this never return normally from their Catch.
    ''' </summary>
    Private Sub HandleException(ByVal TargetException As Exception, ByVal ContextMessage As String)
        Dim ExceptionContents As String
        Dim TargetInnerException As Exception = TargetException

        ExceptionContents = ContextMessage & vbCrLf
        Do Until TargetInnerException Is Nothing
            ExceptionContents &= TargetInnerException.Message & vbCrLf
            TargetInnerException = TargetInnerException.InnerException
        Loop
        Throw New Exception(ContextMessage, TargetException)

    End Sub

    ''' <summary>
    ''' Runs when the controller finishes connecting, or when InitializeSpecificHardware or
    ''' InitializeEthernetHardware call it after their waits. DemoMode is decided here before
    ''' InitializePollingSession, because the session name is written only outside demo mode. Errors
    ''' are logged rather than rethrown.
    ''' </summary>
    Private Sub OnAPIHardwareInitializationComplete(ByVal NumberOfEnabledBases As Integer, ByVal NumberOfDetectedBases As Integer)
        Try
            ' Only bases reported as connected count here; the serial-number lists and the MyVote
            ' check below are built from this list alone.
            Dim detectedBases = (From b As BaseSimple
                                    In MyBaseController.GetBases(True)
                                 Where b.IsConnected = True).ToList

            Dim Summary As String = String.Empty
            Dim BaseSerialNumbers As List(Of String) = New List(Of String)
            Dim DisabledBaseSerialNumbers As List(Of String) = New List(Of String)

            Summary = vbCrLf & vbCrLf & "Detected Bases:"
            If detectedBases.Count > 0 Then

                If (Me.IsMyVoteDeviceExists(detectedBases)) Then
                    _Loger.LogInformation("OnAPIHardwareInitializationComplete", "calling ExitBackgroundSignin using dispatcher")
                    Try
                        ' Queued on the Dispatcher of the thread running this handler
                        ' (Dispatcher.CurrentDispatcher creates one if it has none), so
                        ' ExitBackgroundSignin runs only when that dispatcher processes its queue.
                        ' A failure to queue is only logged.
                        Dispatcher.CurrentDispatcher.BeginInvoke(New Threading.ThreadStart(AddressOf MyBaseController.ExitBackgroundSignin), DispatcherPriority.Normal)
                    Catch ex As Exception
                        _Loger.LogException("OnAPIHardwareInitializationComplete", ex)
                    End Try
                    _Loger.LogInformation("OnAPIHardwareInitializationComplete", "called ExitBackgroundSignin")
                End If

                ' Licensed bases go to the first list of HardwareInitializationComplete and
                ' unlicensed ones to the second.
                For Each Base In detectedBases
                    If Base.Licensed Then
                        BaseSerialNumbers.Add(Base.SerialNumber)
                    Else
                        DisabledBaseSerialNumbers.Add(Base.SerialNumber)
                    End If
                    Summary &= vbCrLf & Base.SerialNumber
                Next
            Else
                Summary &= " none"
            End If


            ' Zero enabled bases switches the manager into demo mode, where the response getters
            ' make random data. For example, when InitializeSpecificHardware connects nothing, the
            ' count is 0 and DemoMode becomes True.
            If NumberOfEnabledBases < 1 Then
                Me.DemoMode = True
            Else
                Me.DemoMode = False
                ' An auto-resume requested by ReconnectHardware is carried out only when bases
                ' came back, and is then cleared. In demo mode the flag stays set for the next
                ' initialization.
                If (AutoResumePolling) Then
                    If (ResumeContext IsNot Nothing) Then
                        ResumeContext.Post(Sub() ResumePolling(), Nothing)
                    End If
                End If

                AutoResumePolling = False
            End If
            InitializePollingSession()

            ' The keypad features go to each base; the controller passes them on to MyVote bases only.
            For Each MelreTorBase In MyBaseController.GetBases(False)
                MyBaseController.SetBasicFeature(MelreTorBase.BaseID, 3, 0, 3, 0, 1)
            Next
            ' Raised last, after DemoMode, the session name and the keypad features are all in
            ' place.
            RaiseEvent HardwareInitializationComplete(BaseSerialNumbers, DisabledBaseSerialNumbers)

        Catch ex As Exception
            _Loger.LogException("OnAPIHardwareInitializationComplete", ex)
        End Try


    End Sub

    ''' <summary>
    ''' Returns True as soon as any listed base reports the MyVote type; a Nothing or empty list
    ''' gives False.
    ''' </summary>
    Private Function IsMyVoteDeviceExists(ByRef MelreTorBases As List(Of DraneTo.BaseSimple)) As Boolean
        Try

            If (MelreTorBases IsNot Nothing) Then
                For Each MelreTorBase In MelreTorBases
                    If MyBaseController.GetBaseType(MelreTorBase.BaseID) = DraneTo.EnumsSimple.BaseType.MyVote Then
                        Return True
                    End If
                Next
            End If

        Catch ex As Exception
            HandleException(ex, "HardwarePollingManager.IsMyVoteDeviceExists()")
        End Try

        Return False
    End Function
    ''' <summary>
    ''' Builds a BasePropertiesModel from the controller's report and raises OnBaseProperties, then
    ''' acts by base type. MyVote bases are asked for their configuration, which comes back through
    ''' OnMyVoteBaseConfigRecieved; ProVote and Enjoy bases raise their own connected events.
    ''' </summary>
    Private Sub OnBaseProperties_EventHandler(PortAddress As String, TargetBaseID As Long, TargetBaseAddress As Long, TargetBaseFirmwareMajor As Long, TargetBaseFirmwareMinor As Long, TargetBaseSerialNumber As String, PollingMode As Long, ByRef PollingGroups As DraneTo.PollingGroupsSimple)
        Try
            Dim BaseType As DraneTo.EnumsSimple.BaseType
            Dim IsEnabled As Boolean
            BaseType = MyBaseController.GetBaseType(PortAddress)
            ' IsBaseEnabled matches the port address against each base's BaseID, ignoring case;
            ' with no match the model says disabled.
            IsEnabled = IsBaseEnabled(PortAddress)
            Dim OnBasePropertiesModel As New BasePropertiesModel With
                {
                    .BaseType = BaseType,
                    .PortAddress = PortAddress,
                    .TargetBaseID = TargetBaseID,
                    .TargetBaseAddress = TargetBaseAddress,
                    .TargetBaseSerialNumber = TargetBaseSerialNumber,
                    .IsEnabled = IsEnabled,
                    .PollingGroups = PollingGroupString(PollingGroups),
                    .PollingMode = PollingMode
                }
            RaiseEvent OnBaseProperties(OnBasePropertiesModel)
            ' Other base types get only the generic OnBaseProperties event.
            If (BaseType = DraneTo.EnumsSimple.BaseType.MyVote) Then
                MyBaseController.GetConfig(TargetBaseID.ToString())

            ElseIf (BaseType = DraneTo.EnumsSimple.BaseType.ProVotePort) Then

                RaiseEvent ProVoteConnected(PortAddress, TargetBaseAddress, TargetBaseID, PollingGroups.OneToHundred, PollingGroups.HundredOneToTwoHundred, PollingGroups.TwoHundredOneToThreeHundred, PollingGroups.ThreeHundredOneToFourHundred, PollingGroups.FourHundredOneToFiveHundred)
            ElseIf (BaseType = DraneTo.EnumsSimple.BaseType.Enjoy) Then
                RaiseEvent EnjoyConnected(PortAddress, TargetBaseAddress, TargetBaseSerialNumber)
            End If

        Catch ex As Exception
            HandleException(ex, "HardwarePollingManager.OnBaseProperties()")
        End Try
    End Sub


    ''' <summary>
    ''' Turns the serial into hex with VB's Hex and left-pads it to six digits. For example, 255
    ''' gives "FF" and then "0000FF". Hex output longer than six digits gets one extra leading zero.
    ''' </summary>
    Private Function GetKeypadSerialNumberHEX(ByVal KeypadSerialNumber As String) As String
        Dim KeypadSerialNumberHEX As String = String.Empty

        Try
            Select Case Hex(KeypadSerialNumber).Length
                Case 1
                    KeypadSerialNumberHEX = "00000" & Hex(KeypadSerialNumber)
                Case 2
                    KeypadSerialNumberHEX = "0000" & Hex(KeypadSerialNumber)
                Case 3
                    KeypadSerialNumberHEX = "000" & Hex(KeypadSerialNumber)
                Case 4
                    KeypadSerialNumberHEX = "00" & Hex(KeypadSerialNumber)
                Case 5
                    KeypadSerialNumberHEX = "0" & Hex(KeypadSerialNumber)
                Case 6
                    KeypadSerialNumberHEX = Hex(KeypadSerialNumber)
                Case Else
                    KeypadSerialNumberHEX = "0" & Hex(KeypadSerialNumber)
            End Select

        Catch ex As Exception
            HandleException(ex, "HardwarePollingManager.GetKeypadSerialNumberHEX()")
        End Try

        Return KeypadSerialNumberHEX
    End Function

    ''' <summary>
    ''' Handles responses pushed by the controller as they arrive: builds a Response with a
    ''' zero-padded hex serial, decodes the answer for the active slide type and raises
    ''' KeypadResponseReceived only when the answer passes the same limits FromAPIResponses applies.
    ''' </summary>
    Private Sub OnKeypadResponse(sessionID As String, portAddress As String, baseID As Long, baseAddress As Long, keypadAddress As Long, keypadSerialNumber As Long, timeStamp As Long, batteryLevel As Long, firmwareVersionMajor As Long, firmwareVersionMinor As Long, selectedOption As String)
        Try

            Dim ResponseReceived As New Response

            ' CInt throws OverflowException for IDs or timestamps outside the Int32 range, and
            ' HandleException then rethrows it wrapped back to the controller.
            ResponseReceived.BaseID = CInt(baseID)
            ResponseReceived.KeypadID = CInt(keypadAddress)
            ResponseReceived.KeypadSerialNumber = GetKeypadSerialNumberHEX(keypadSerialNumber)
            ' Pads to KeypadSerialNumberNormalizedLength. For example, "0000FF" from
            ' GetKeypadSerialNumberHEX becomes "00000FF", seven characters.
            If ResponseReceived.KeypadSerialNumber.Length < KeypadSerialNumberNormalizedLength Then
                For normalizationCount = 1 To KeypadSerialNumberNormalizedLength - ResponseReceived.KeypadSerialNumber.Length
                    ResponseReceived.KeypadSerialNumber = "0" & ResponseReceived.KeypadSerialNumber
                Next
            End If
            ResponseReceived.Timestamp = CInt(timeStamp)
            If ActiveSlideType = Slide.SlideTypeEnumeration.SlideTypeMultiVote Then
                SetAnswerOrdinalFromMultiDigitInput(selectedOption, ResponseReceived)
            Else
                SetAnswerOrdinalFromSingleDigitInput(selectedOption, ResponseReceived)
            End If
            ' Decoding sets the Response to Nothing for unreadable input, so that check comes
            ' first. The quota is only read here; this handler never increments
            ' RestrictedKeypadResponseCount.
            If ResponseReceived IsNot Nothing AndAlso RestrictedKeypadResponseCount < MaxKeypadResponses Then
                If ResponseReceived.SelectedAnswerOrdinal <= Me.MaximumDemoAnswerOrdinal Then
                    If ResponseReceived.SelectedAnswerOrdinal > 0 Then
                        RaiseEvent KeypadResponseReceived(ResponseReceived)
                    End If
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "HardwarePollingManager.OnKeypadResponse()")
        End Try
    End Sub

    Private Sub EnableDefaultLogging()
        Try
            ConfigSimple.LogTarget = DraneTo.EnumsSimple.Target.Text
            ConfigSimple.LogDirectoryPath = PathsLocator.GetFolderPath(PathsLocator.LocationNames.MelreTor)
        Catch ex As Exception
            HandleException(ex, "HardwarePollingManager.EnableDefaultLogging()")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True once the session-name step has finished, including in demo mode, where the name
    ''' is left unchanged.
    ''' </summary>
    Private Function InitializePollingSession() As Boolean
        Dim IsPollingSessionNameSet As Boolean = False
        Try
            SetPollingSessionName()
            IsPollingSessionNameSet = True
        Catch ex As Exception
            HandleException(ex, "HardwarePollingManager.InitializePollingSession()")
        End Try

        Return IsPollingSessionNameSet
    End Function

    ''' <summary>
    ''' Maps the running assembly's name to its licensing application ID; a name not listed keeps
    ''' the Undefined default.
    ''' </summary>
    Private Function GetLicensingAppID(ByVal TargetAssemblyName As String) As WebAppIdentifier.WebAppIDEnumeration
        Dim LicensingAppID As WebAppIdentifier.WebAppIDEnumeration = WebAppIdentifier.WebAppIDEnumeration.Undefined
        Try
            Select Case TargetAssemblyName
                Case "TestApp"
                    LicensingAppID = WebAppIdentifier.WebAppIDEnumeration.EZPresenter
                Case "EZPresenter"
                    LicensingAppID = WebAppIdentifier.WebAppIDEnumeration.EZPresenter
                Case "EZPoll-It"
                    LicensingAppID = WebAppIdentifier.WebAppIDEnumeration.EZPollIt
                Case "EZEval"
                    LicensingAppID = WebAppIdentifier.WebAppIDEnumeration.EZEval
                Case "EZCategories"
                    LicensingAppID = WebAppIdentifier.WebAppIDEnumeration.EZCategories
                Case "EZScholar"
                    LicensingAppID = WebAppIdentifier.WebAppIDEnumeration.EZScholar
                Case "EZTrivia"
                    LicensingAppID = WebAppIdentifier.WebAppIDEnumeration.EZTrivia
                Case "TownVote"
                    LicensingAppID = WebAppIdentifier.WebAppIDEnumeration.TownVote
                Case "TelveNex"
                    LicensingAppID = WebAppIdentifier.WebAppIDEnumeration.TelveNex
                Case "PresenterForDesktop"
                    LicensingAppID = WebAppIdentifier.WebAppIDEnumeration.PresenterForDesktop
                Case "SynelixPresenter"
                    LicensingAppID = WebAppIdentifier.WebAppIDEnumeration.SynelixPresenter
                Case "BrivoLorPresenter"
                    LicensingAppID = WebAppIdentifier.WebAppIDEnumeration.BrivoLorPresenter
                Case "CVPAdminTestApp"
                    LicensingAppID = WebAppIdentifier.WebAppIDEnumeration.TelveNex
                Case "XXXXXX"
                    LicensingAppID = WebAppIdentifier.WebAppIDEnumeration.KaMoWa
                Case "XXXXX"
                    LicensingAppID = WebAppIdentifier.WebAppIDEnumeration.QwikCount
            End Select

        Catch ex As Exception
            HandleException(ex, "HardwareResponseCollectionManager.GetLicensingAppID()")
        End Try

        Return LicensingAppID
    End Function

    ''' <summary>
    ''' Makes fake controller responses. Keypad IDs come from one of three sources: random values
    ''' from 1 to MaxRandomizedKeypadID, a cycle that continues DemoKeypadId across calls, or, when
    ''' the maximum is 0, simply 1 to the count. Every answer value is random between 1 and
    ''' MaximumAnswerOrdinal.
    ''' </summary>
    Private Function CreateDemoResponses(ByVal NumberOfResponsesToCreate As Integer, ByVal MaximumAnswerOrdinal As Integer, ByVal RandomizeKeypadID As Boolean, ByVal MaxRandomizedKeypadID As Integer) As List(Of DraneTo.ResponseSimple)
        Dim DemoResponses As New List(Of DraneTo.ResponseSimple)
        Dim NewResponse As DraneTo.ResponseSimple
        Try
            DemoResponses.Clear()
            ' Seeds VB's random generator from the current millisecond, so repeated demo batches
            ' differ.
            Randomize(Now.Millisecond)
            For ResponseCount = 1 To NumberOfResponsesToCreate
                NewResponse = New DraneTo.ResponseSimple
                If RandomizeKeypadID = True Then
                    NewResponse.KeypadID = Int(MaxRandomizedKeypadID * Rnd() + 1)
                Else
                    If MaxRandomizedKeypadID > 0 Then
                        NewResponse.KeypadID = DemoKeypadId

                        ' Wraps after the maximum. For example, with a maximum of 20, a batch of
                        ' 50 uses IDs 1-20, 1-20 and 1-10, and the next batch starts at 11.
                        DemoKeypadId = If(DemoKeypadId < MaxRandomizedKeypadID, DemoKeypadId + 1, 1)
                    Else
                        NewResponse.KeypadID = ResponseCount
                    End If

                End If
                ' The serial is the keypad ID, so demo keypads show distinct serials once
                ' FromAPIResponses copies them.
                NewResponse.KeypadSerial = NewResponse.KeypadID
                ' Rnd with a positive argument returns the next number in [0, 1). For example, a
                ' maximum of 4 and Rnd 0.6 give Int(2.4) + 1 = 3.
                NewResponse.ResponseValue = Int((MaximumAnswerOrdinal - 0) * Rnd(Now.Millisecond)) + 1
                ' Timestamps are offset by keypad ID, so each demo keypad gets its own value.
                NewResponse.Timestamp = CLng(17000 + NewResponse.KeypadID)
                DemoResponses.Add(NewResponse)
            Next
        Catch ex As Exception
            HandleException(ex, "HardwareResponseCollectionManager.CreateDemoResponses()")
        End Try
        Return DemoResponses
    End Function

    ''' <summary>
    ''' Converts controller responses into Response objects, decoding each value for the active
    ''' slide type. It keeps only those that decode to an ordinal from 1 to
    ''' MaximumDemoAnswerOrdinal, so values outside the poll are silently dropped.
    ''' </summary>
    Private Function FromAPIResponses(APIResponses As List(Of DraneTo.ResponseSimple)) As BindingList(Of Response)
        Dim MyResponses As New BindingList(Of Response)
        Dim NewResponse As Response
        Try
            ' A Nothing list makes For Each throw, and HandleException rethrows that wrapped.
            For Each APIResponse In APIResponses
                NewResponse = New Response
                NewResponse.KeypadID = APIResponse.KeypadID
                NewResponse.KeypadSerialNumber = APIResponse.KeypadSerial
                If NewResponse.KeypadSerialNumber.Length < KeypadSerialNumberNormalizedLength Then
                    NewResponse.KeypadSerialNumber = NewResponse.KeypadSerialNumber
                End If
                NewResponse.Timestamp = APIResponse.Timestamp
                If ActiveSlideType = Slide.SlideTypeEnumeration.SlideTypeMultiVote Then
                    SetAnswerOrdinalFromMultiDigitInput(APIResponse.ResponseValue, NewResponse)
                Else
                    SetAnswerOrdinalFromSingleDigitInput(APIResponse.ResponseValue, NewResponse)
                End If

                ' The decoders set NewResponse to Nothing through ByRef when the input cannot be
                ' read, which is why this test is needed before the range checks.
                If NewResponse IsNot Nothing Then
                    If NewResponse.SelectedAnswerOrdinal <= Me.MaximumDemoAnswerOrdinal Then
                        If NewResponse.SelectedAnswerOrdinal > 0 Then
                            MyResponses.Add(NewResponse)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            HandleException(ex, "HardwareResponseCollectionManager.FromAPIResponses()")
        End Try

        Return MyResponses
    End Function

    Private Sub SetAnswerOrdinalFromMultiDigitInput(ByVal responseValue As String, ByRef NewResponse As Response)
        Try
            responseValue = responseValue.ToUpper
            ' A lone "0" or "J" means answer 10 here, not 0. An empty string leaves the ordinal
            ' unchanged.
            If responseValue = "0" OrElse responseValue = "J" Then
                NewResponse.SelectedAnswerOrdinal = 10
            Else
                Dim CharValue As Integer
                For Inspect As Integer = 0 To responseValue.Length - 1
                    If responseValue(Inspect) >= "0" AndAlso responseValue(Inspect) <= "9" Then
                        CharValue = Asc(responseValue(Inspect)) - Asc("0")
                    ElseIf responseValue(Inspect) >= "A" AndAlso responseValue(Inspect) <= "I" Then
                        CharValue = Asc(responseValue(Inspect)) - Asc("A") + 1
                    ElseIf responseValue(Inspect) = "J" Then
                        CharValue = 0
                    Else
                        NewResponse = Nothing
                        Exit Sub
                    End If
                    ' Each character shifts the running value one decimal place. For example, "2"
                    ' then "5" gives 0*10+2 = 2, then 2*10+5 = 25.
                    NewResponse.SelectedAnswerOrdinal = NewResponse.SelectedAnswerOrdinal * 10 + CharValue
                Next
            End If
        Catch ex As Exception
            HandleException(ex, "SetAnswerOrdinalFromMultiDigitInput()")
        End Try
    End Sub

    ''' <summary>
    ''' Maps a single keypad key to ordinals 1 to 10, treating digits and letters A to J alike; "0",
    ''' "10" and "J" all mean 10. Any other value, such as "11" or "", makes the Response Nothing so
    ''' callers drop it.
    ''' </summary>
    Private Sub SetAnswerOrdinalFromSingleDigitInput(ByVal responseValue As String, ByRef NewResponse As Response)
        Try
            Select Case responseValue.ToUpper
                Case "1", "A"
                    NewResponse.SelectedAnswerOrdinal = 1
                Case "2", "B"
                    NewResponse.SelectedAnswerOrdinal = 2
                Case "3", "C"
                    NewResponse.SelectedAnswerOrdinal = 3
                Case "4", "D"
                    NewResponse.SelectedAnswerOrdinal = 4
                Case "5", "E"
                    NewResponse.SelectedAnswerOrdinal = 5
                Case "6", "F"
                    NewResponse.SelectedAnswerOrdinal = 6
                Case "7", "G"
                    NewResponse.SelectedAnswerOrdinal = 7
                Case "8", "H"
                    NewResponse.SelectedAnswerOrdinal = 8
                Case "9", "I"
                    NewResponse.SelectedAnswerOrdinal = 9
                Case "0", "10", "J"
                    NewResponse.SelectedAnswerOrdinal = 10
                Case Else
                    NewResponse = Nothing
            End Select
        Catch ex As Exception
            HandleException(ex, "SetAnswerOrdinalFromSingleDigitInput()")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the name as year, three-letter month, day, "@", hour and minute, with day, hour and
    ''' minute not zero-padded (minute 5 shows as "5"). Nothing is written in demo mode.
    ''' </summary>
    Private Sub SetPollingSessionName()
        Dim MonthString As String = String.Empty
        Try

            If DemoMode = False Then
                Select Case Now.Month
                    Case 1
                        MonthString = "Jan"
                    Case 2
                        MonthString = "Feb"
                    Case 3
                        MonthString = "Mar"
                    Case 4
                        MonthString = "Apr"
                    Case 5
                        MonthString = "May"
                    Case 6
                        MonthString = "Jun"
                    Case 7
                        MonthString = "Jul"
                    Case 8
                        MonthString = "Aug"
                    Case 9
                        MonthString = "Sep"
                    Case 10
                        MonthString = "Oct"
                    Case 11
                        MonthString = "Nov"
                    Case 12
                        MonthString = "Dec"
                End Select
                Me.PollingSessionName = Now.Year & "_" & MonthString & "_" & Now.Day & "@" & Now.Hour & "_" & Now.Minute
            End If
        Catch ex As Exception
            HandleException(ex, "SetPollingSessionName()")
        End Try
    End Sub

    ''' <summary>
    ''' Walks every base instead of stopping at the first match, so if several BaseIDs match the
    ''' port address ignoring case, the last one decides.
    ''' </summary>
    Private Function IsBaseEnabled(portAddress As String) As Boolean
        Dim BaseList As List(Of BaseSimple)
        Dim IsEnabled As Boolean = False
        Try
            BaseList = MyBaseController.GetBases(False)
            For Each Base In BaseList
                If Base.BaseID.ToLower = portAddress.ToLower Then
                    IsEnabled = Base.IsEnabled
                End If
            Next
        Catch ex As Exception
            HandleException(ex, "IsBaseEnabled()")
        End Try
        Return IsEnabled
    End Function

    ''' <summary>
    ''' Joins the enabled groups into text such as "1-100, 201-300". Each PollingGroupRange piece
    ''' ends with ", ", and the last two characters are cut off. With no group enabled the result is
    ''' "".
    ''' </summary>
    Private Function PollingGroupString(ByVal pollingGroups As DraneTo.PollingGroupsSimple) As String
        Dim GroupsAsString As String = String.Empty
        Try
            GroupsAsString = PollingGroupRange(0, pollingGroups.OneToHundred)
            GroupsAsString &= PollingGroupRange(1, pollingGroups.HundredOneToTwoHundred)
            GroupsAsString &= PollingGroupRange(2, pollingGroups.TwoHundredOneToThreeHundred)
            GroupsAsString &= PollingGroupRange(3, pollingGroups.ThreeHundredOneToFourHundred)
            GroupsAsString &= PollingGroupRange(4, pollingGroups.FourHundredOneToFiveHundred)
            If GroupsAsString.Length > 1 Then
                GroupsAsString = GroupsAsString.Substring(0, GroupsAsString.Length - 2)
            End If
        Catch ex As Exception
            HandleException(ex, "PollingGroupString()")
        End Try
        Return GroupsAsString
    End Function

    ''' <summary>
    ''' Formats group N (0 to 4) as its range of 100 keypad IDs followed by ", ". For example, index
    ''' 2 gives "201-300, ". A false flag gives "".
    ''' </summary>
    Private Function PollingGroupRange(ByVal IndexInteger As Integer, ByVal BitValue As Boolean) As String
        Dim GroupReturnString As String = String.Empty
        Try
            If BitValue = True Then
                If IndexInteger = 0 Then
                    GroupReturnString = String.Format("{0}-{1}, ", "1", (IndexInteger + 1) * 100)
                Else
                    GroupReturnString = String.Format("{0}-{1}, ", (IndexInteger * 100) + 1, (IndexInteger + 1) * 100)
                End If
            Else
                GroupReturnString = ""
            End If

        Catch ex As Exception
            HandleException(ex, "PollingGroupRange()")
        End Try

        Return GroupReturnString
    End Function

#End Region

    ''' <summary>
    ''' Async Sub: it returns to the caller at the first Await, so initialization finishes later in
    ''' the background. It sets licensing, connects only the chosen base type, waits a fixed time
    ''' for bases to report, then runs the completion handler itself instead of waiting for the
    ''' controller's event.
    ''' </summary>
    Public Async Sub InitializeSpecificHardware(ByVal EnforceLicensing As Boolean, BaseTypeToDetect As BaseType, Optional ByVal baseIds As String = "", Optional ByVal basesIps As String = "")

        Try
            SetupLicensingInformation(EnforceLicensing)
            ' Connect errors are only logged here, so the wait and the completion step below still
            ' run and, with no bases, switch DemoMode on.
            Try
                Select Case BaseTypeToDetect
                    Case BaseType.Ethernet
                        MyBaseController.InitializeEthernetHardware(baseIds, basesIps)
                        Await Threading.Tasks.Task.Delay(6500)
                    Case BaseType.MyVote
                        MyBaseController.ConnectAllMyVoteBases()
                        Await Threading.Tasks.Task.Delay(6000)

                    Case BaseType.Enjoy
                        MyBaseController.ConnectAllEnjoyBases()

                    Case BaseType.ProVotePort
                        ' ProVote connection runs on a thread-pool task and is awaited, so no
                        ' fixed delay follows it; Enjoy bases get no wait beyond the common 500
                        ' ms.
                        Await System.Threading.Tasks.Task.Run(Sub() MyBaseController.ConnectAllProVoteBases())
                    Case Else
                        MyBaseController.ConnectAllBases()
                        Await Threading.Tasks.Task.Delay(6000)


                End Select

            Catch ex As Exception
                _Loger.LogException("HardwarePollingManager.InitializeSpecificHardware", ex)
            End Try

            Await Threading.Tasks.Task.Delay(500)
            ' The GetBases(False) count is passed first, so it is the value
            ' OnAPIHardwareInitializationComplete uses to decide demo mode.
            Dim connectedBaseCount = MyBaseController.GetBases(False).Count
            Dim licensedBaseCount = MyBaseController.GetBases(True).Count
            OnAPIHardwareInitializationComplete(connectedBaseCount, licensedBaseCount)

        Catch ex As Exception
            ' An exception rethrown here leaves an Async Sub, so it is raised on the caller's
            ' SynchronizationContext, not returned to the caller.
            HandleException(ex, "HardwareResponseCollectionManager.InitializeSpecificHardware()")

        End Try
    End Sub
    ''' <summary>
    ''' Connects Ethernet bases by ID and address without licensing enforcement, waits 7 seconds,
    ''' then reports completion like InitializeSpecificHardware. Any exception in the connect, the
    ''' wait or the completion step is swallowed by the empty Catch.
    ''' </summary>
    Public Async Sub InitializeEthernetHardware(ByVal BaseIds As String, ByVal BaseIps As String)
        SetupLicensingInformation(False)
        Try
            MyBaseController.InitializeEthernetHardware(BaseIds, BaseIps)

            Await Threading.Tasks.Task.Delay(7000)
            Dim connectedBaseCount = MyBaseController.GetBases(False).Count
            Dim licensedBaseCount = MyBaseController.GetBases(True).Count
            OnAPIHardwareInitializationComplete(connectedBaseCount, licensedBaseCount)


        Catch ex As Exception

        End Try
    End Sub
End Class
