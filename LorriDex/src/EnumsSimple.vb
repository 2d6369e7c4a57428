Imports System.ComponentModel
Imports System.Runtime.InteropServices


''' <summary>
''' A holder for the shared enumerations. Instances carry no state, but each still takes a server
''' lock like every ReferenceCountedObject.
''' </summary>
<ComClass(EnumsSimple.ClassId, EnumsSimple.InterfaceId, EnumsSimple.EventsId)>
<ComVisible(True)> _
Public NotInheritable Class EnumsSimple
	Inherits ReferenceCountedObject

	Public Const ClassId As String = "0d3db806-660c-4923-8e35-a8c0423191f7"
	Public Const InterfaceId As String = "e748da49-f2d4-4f48-858f-08aa76a1d937"
	Public Const EventsId As String = "9e870952-2eab-49dc-96f3-f0b73edc93b1"

    Public Enum BaseMatchMode
        DefaultMatchMode = 0
        FixedMatch = 1
        DynamicMatch = 2
        FreeNoMatch = 3
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so an unset value of 0 matches no member; None is 5, not 0.
    ''' </summary>
    Public Enum BaseStatus
        Connected = 1
        Disconnected = 2
        Enabled = 3
        Disabled = 4
        None = 5
    End Enum

    ''' <summary>
    ''' No member is 0, so a default value names no base type.
    ''' </summary>
    Public Enum BaseType
        ProVotePort = 1
        Ethernet = 2
        MyVote = 3
        Enjoy = 4
    End Enum

    ''' <summary>
    ''' TCPIP is 3 here but 2 in MyVoteBaseType; convert between them by name, not by number.
    ''' </summary>
    Public Enum EnjoyBaseType
        HID = 1
        SERIAL = 2
        TCPIP = 3
    End Enum

    Public Enum EnjoyDeviceType
        rf217 = 1
        rf218 = 2
        rf219 = 3
    End Enum

    Public Enum EnjoyQuizType
        QT_Unknow = 0
        QT_Rush = 1
        QT_Single = 2
        QT_Multiple = 3
        QT_Number = 4
        QT_Text = 5
        QT_Classify = 6
        QT_Sort = 7
        Qt_JudgeOrVote = 8
    End Enum

    ''' <summary>
    ''' The values match System.IO.Ports.Handshake one for one, so a numeric cast keeps its meaning.
    ''' </summary>
    Public Enum HandShake
		None = 0
		XOnXOff = 1
		RequestToSend = 2
		RequestToSendXOnXOff = 3
	End Enum

    Public Enum LessEnabled
		Allowed = 0
		Disallowed = 1
		Repeated = 2
	End Enum

	''' <summary>
	''' Values 1, 2, 4, 8 and 16 match System.Diagnostics.EventLogEntryType. Enhanced (3) has no
	''' counterpart there and equals Errors Or Warning as bits.
	''' </summary>
	Friend Enum LogType
		Errors = 1
		FailureAudit = &H10
		Information = 4
		SuccessAudit = 8
		Warning = 2
		Enhanced = 3
	End Enum

	Friend Enum MessageFieldCodes
		MFC_StartOfTransmission = 1  'Start of transmission byte (fixed)
		MFC_MessageTypeCode = 2      'Message type code
		MFC_PayloadByteLength = 3    'Payload byte length
		MFC_Payload = 4              'Payload (if MFC_PayloadByteLength > 0)
		MFC_CRC = 5                  'CRC value (2 bytes)
	End Enum

	Friend Enum MessageStatusCodes
		MessageComplete = 1
		MessageInvalid = 2
		InternalError = 3
	End Enum

	''' <summary>
	''' Codes fit in one byte, &amp;H00 to &amp;HFF. Gaps such as &amp;H05 to &amp;H0F and &amp;H17
	''' to &amp;H7F have no member, so a code received there maps to no name.
	''' </summary>
	Friend Enum MessageTypeCodes As Integer
		UnknownCode = &H0
		BaseReset = &H1
		RequestBaseInformation = &H2
		BaseIdentificationProperties = &H3
		AdvancedBaseDefaultBehavior = &H4
		SessionKeypadOptions = &H10
		SessionPollingControl = &H11
		TimestampReset = &H12
		AddressCounterReset = &H13
		RequestLastAddress = &H14
		BaseInformationReporting = &H15
		BaseHardwareOptions = &H16
		BaseAcknowledge = &H80
		BasePropertiesAndDefaultOperation = &H81
		KeypadAddressAssignment = &H82
		KeypadResponseData = &H90
		ReportKeypadSerialNumbers = &H91
		ErrorReport = &HFF
	End Enum

    Public Enum ModifyMode
        NotModifiable = 0
        Modifiable = 1
    End Enum

    Public Enum MyVoteBaseType
        USB = 1
        TCPIP = 2
    End Enum

    Public Enum NumberMode
        NoRule = 0
        Numeric = 1
    End Enum

    Public Enum OptionsMode
        Letter = 0
        Number = 1
    End Enum

	''' <summary>
	''' Matches System.IO.Ports.Parity value for value.
	''' </summary>
	Public Enum Parity
        None = 0
        Odd = 1
        Even = 2
        Mark = 3
        Space = 4
    End Enum

	Friend Enum ParsingState
		IDLE = 0
		READING = 1
		PARSING = 2
    End Enum

    ''' <summary>
    ''' These values form one running count across all message types, not byte offsets inside a
    ''' payload: KeypadResponseData_BaseID is 4 only because ErrorReport takes 1 to 3. Inserting a
    ''' member shifts every later value. Groups are not contiguous either;
    ''' BaseIdentificationProperties uses 43, 52 and 53.
    ''' </summary>
    Friend Enum PayloadByte
        ErrorReport_LastReceivedMTC = 1              'Message type code of last received message
        ErrorReport_ErrorCode = 2                    'Error code
        ErrorReport_Reserved = 3                     'Reserved
        KeypadResponseData_BaseID = 4                'Base ID number
        KeypadResponseData_BaseAddress = 5           'Base address
        KeypadResponseData_KeypadGroup = 6           'Keypad group number
        KeypadResponseData_KeypadAddress = 7         'Keypad address
        KeypadResponseData_SerialNumberMSB = 8       'Serial number (most significant byte)
        KeypadResponseData_SerialNumber = 9          'Serial number
        KeypadResponseData_SerialNumberLSB = 10      'Serial number (least significant byte)
        KeypadResponseData_TimestampMSB = 11         'Timestamp (most significant byte)
        KeypadResponseData_TimestampLSB = 12         'Timestamp (least significant byte)
        KeypadResponseData_BatteryLevel = 13         'Battery level
        KeypadResponseData_FirmwareVersionMajor = 14 'Firmware version (major)
        KeypadResponseData_FirmwareVersionMinor = 15 'Firmware version (minor)
        KeypadResponseData_SpareA = 16               'Spare
        KeypadResponseData_SpareB = 17               'Spare
        KeypadResponseData_SelectedOption = 18       'Selected option
        KeypadResponseData_UserData1 = 19            'User data 1
        KeypadResponseData_UserData2 = 20            'User data 2
        KeypadResponseData_UserData3 = 21            'User data 3
        KeypadResponseData_UserData4 = 22            'User data 4
        KeypadResponseData_UserData5 = 23            'User data 5
        KeypadResponseData_UserData6 = 24            'User data 6
        KeypadResponseData_UserData7 = 25            'User data 7
        KeypadResponseData_UserData8 = 26            'User data 8
        KeypadResponseData_UserData9 = 27            'User data 9
        BasePropertiesAndDefaultOperation_BaseID = 28                   'Base ID number
        BasePropertiesAndDefaultOperation_BaseAddress = 29              'Base address
        BasePropertiesAndDefaultOperation_BaseFirmwareMajor = 30        'Base firmware version (major)
        BasePropertiesAndDefaultOperation_BaseFirmwareMinor = 31        'Base firmware version (minor)
        BasePropertiesAndDefaultOperation_BaseSerialNumberMSB = 32      'Serial number (most significant byte)
        BasePropertiesAndDefaultOperation_BaseSerialNumber = 33         'Serial number
        BasePropertiesAndDefaultOperation_BaseSerialNumberLSB = 34      'Serial number (least significant byte)
        BasePropertiesAndDefaultOperation_StartupPollingMode = 35       'Startup polling mode
        BasePropertiesAndDefaultOperation_DynamicRollover = 36          'Dynamic rollover
        BasePropertiesAndDefaultOperation_MaximumKeypadAddress = 37     'Maximum keypad address
        BasePropertiesAndDefaultOperation_Timers = 38                   'Timers
        BasePropertiesAndDefaultOperation_LinkTimeout = 39              'Link timeout
        BasePropertiesAndDefaultOperation_StatusLED = 40                'Status LED behavior
        BasePropertiesAndDefaultOperation_PollingGroups = 41            'Polling groups enabled
        BasePropertiesAndDefaultOperation_Reserved = 42                 'Reserved for future use
        BaseIdentificationProperties_Reserved = 43                      'Reserved for future use
        BaseInformationReporting_Reporting = 44                         'Reporting events enabled
        KeypadAddressAssignment_LastGroupAssigned = 45                  'Last keypad group assigned
        KeypadAddressAssignment_LastAddressAssigned = 46                'Last keypad address assigned
        ReportKeypadSerialNumbers_BaseID = 47                           'Base ID number
        ReportKeypadSerialNumbers_BaseAddress = 48                      'Base address
        ReportKeypadSerialNumbers_SerialNumberMSB = 49                  'Serial number (most significant byte)
        ReportKeypadSerialNumbers_SerialNumber = 50                     'Serial number
        ReportKeypadSerialNumbers_SerialNumberLSB = 51                  'Serial number (least significant byte)
        BaseIdentificationProperties_BaseID = 52                        'Base ID number
        BaseIdentificationProperties_BaseAddress = 53                   'Base address
        AdvancedBaseDefaultBehavior_Reserved = 54                       'Reserved for future use
        AdvancedBaseDefaultBehavior_DynamicRollover = 55                'Dynamic rollover
        AdvancedBaseDefaultBehavior_StatusLED = 56                      'Status LED behavior
        SessionKeypadOptions_KeypadMaskA = 57                           'Keypad mask byte A
        SessionKeypadOptions_KeypadMaskB = 58                           'Keypad mask byte B
        SessionKeypadOptions_ConfigurationOptions1 = 59                 'Configuration options byte 1
        SessionKeypadOptions_ReservedByte3 = 60                         'Reserved byte 3
        SessionKeypadOptions_PollingGroups = 61                         'Polling groups (1 - 8, 9 - 16)
        SessionKeypadOptions_ReservedByte5 = 62                         'Reserved byte 5
        SessionKeypadOptions_ReservedByte6 = 63                         'Reserved byte 6
        SessionPollingControl_PollingMode = 64                          'Polling mode
        SessionPollingControl_MaximumKeypadAddress = 65                 'Maximum keypad address
        SessionPollingControl_Timers = 66                               'Timers
        SessionPollingControl_LinkTimeout = 67                          'Link timeout
        BaseHardwareOptions_HardwareOptions = 68                        'Hardware options
    End Enum

    Public Enum QuestionType
        None = 0
        SignIn = 1
        TrueFalse = 2
        Choices = 3
        Grade = 4
        Sequence = 5
        Number = 6
        RushAnswer = 7
        Message = 8
    End Enum

    Public Enum RFPower
        RF_Default = 0
        RF_FullPower = 1
        RF_MediumPower = 2
        RF_LowPower = 3
    End Enum

    Public Enum SecrecyMode
        Unclassified = 0
        Classified = 1
    End Enum

    Public Enum SignInMode
        PressKey = 0
        PressCode = 1
        ICCard = 2
    End Enum

    Public Enum StartMode
        Continues = 0
        StartAfresh = 1
        Resubmit = 2
    End Enum

    ''' <summary>
    ''' Matches System.IO.Ports.StopBits value for value; SerialPort itself rejects None.
    ''' </summary>
    Public Enum StopBits
        None = 0
        One = 1
        Two = 2
        OnePointFive = 3
    End Enum

    Public Enum Target
        None = 0
        Logging = 1
        Text = 2
        XML = 3
        Database = 4

    End Enum

    ''' <summary>
    ''' Starts at 1, so 0 matches no member.
    ''' </summary>
    Public Enum TrueFalseMode
        TrueFalse = 1
        YesNo = 2
        YesNoAbstain = 3
    End Enum

    ''' <summary>
    ''' Each value pairs a licence level with whether a base is connected; only NoLicense (0)
    ''' carries no connection state.
    ''' </summary>
    Public Enum VersionType
        NoLicense = 0
        ProLicenseBaseConnected = 1
        ProLicenseBaseNotConnected = 2
        EssentialLicenseBaseConnected = 3
        EssentialLicenseBaseNotConnected = 4
    End Enum

#Region "Registration"
    ''' <summary>
    ''' Runs under regasm. A failure is printed and rethrown so the registration does not complete
    ''' quietly.
    ''' </summary>
    <ComRegisterFunction(), EditorBrowsable(EditorBrowsableState.Never)>
    Public Shared Sub Register(ByVal t As Type)
        Try
            COMHelper.RegasmRegisterLocalServer(t)
        Catch e As Exception
            Console.WriteLine(e.Message)
            Throw e
        End Try
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never), ComUnregisterFunction()>
    Public Shared Sub Unregister(ByVal t As Type)
        Try
            COMHelper.RegasmUnregisterLocalServer(t)
        Catch e As Exception
            Console.WriteLine(e.Message)
            Throw e
        End Try
    End Sub
#End Region

#Region "Default Interface"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

End Class
