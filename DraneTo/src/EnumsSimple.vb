''' <summary>
''' Groups the numbered enumerations used across this library: hardware and serial line choices,
''' question and answer modes read by the QuestionTypes classes, the log target, and Friend-only
''' message and payload codes. Every member has an explicit number, so values can be stored as
''' integers and converted back, and renumbering a member changes what stored numbers mean. Where an
''' enumeration has no member at 0, a variable declared without assignment holds a value that
''' matches no member.
''' </summary>
Public NotInheritable Class EnumsSimple

    ''' <summary>
    ''' Starts at 0, so an unassigned BaseMatchMode variable is DefaultMatchMode.
    ''' </summary>
    Public Enum BaseMatchMode As Integer
        DefaultMatchMode = 0
        FixedMatch = 1
        DynamicMatch = 2
        FreeNoMatch = 3
    End Enum

    ''' <summary>
    ''' No member is 0, so an unassigned BaseStatus holds an unnamed value. None here is 5, not 0 as
    ''' in the other enumerations that have a None member.
    ''' </summary>
    Public Enum BaseStatus As Integer
        Connected = 1
        Disconnected = 2
        Enabled = 3
        Disabled = 4
        None = 5
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so 0 matches no member.
    ''' </summary>
    Public Enum BaseType As Integer
        ProVotePort = 1
        Ethernet = 2
        MyVote = 3
        Enjoy = 4
    End Enum

    ''' <summary>
    ''' TCPIP is 3 here but 2 in MyVoteBaseType, so convert between the two by name, not by number.
    ''' </summary>
    Public Enum EnjoyBaseType As Integer
        HID = 1
        SERIAL = 2
        TCPIP = 3
    End Enum

    Public Enum EnjoyDeviceType As Integer
        rf217 = 1
        rf218 = 2
        rf219 = 3
    End Enum

    ''' <summary>
    ''' QT_Unknow at 0 is the default, and the members go up by one to 8.
    ''' </summary>
    Public Enum EnjoyQuizType As Integer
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

    Public Enum HandShake As Integer
        None = 0
        XOnXOff = 1
        RequestToSend = 2
        RequestToSendXOnXOff = 3
    End Enum

    ''' <summary>
    ''' Allowed at 0 is the default, and ChoiceSimple and SequenceSimple also set it explicitly as
    ''' their initial value.
    ''' </summary>
    Public Enum LessEnabled As Integer
        Allowed = 0
        Disallowed = 1
        Repeated = 2
    End Enum

    ''' <summary>
    ''' Friend, so visible only inside this assembly. The numbers are neither in listed order nor
    ''' consecutive (1, 2, 3, 4, 8, 16 when sorted), so convert by value, never by position in the
    ''' list.
    ''' </summary>
    Friend Enum LogType As Integer
        Errors = 1
        FailureAudit = 16
        Information = 4
        SuccessAudit = 8
        Warning = 2
        Enhanced = 3
    End Enum

    Friend Enum MessageFieldCodes As Integer
        MFC_StartOfTransmission = 1
        MFC_MessageTypeCode = 2
        MFC_PayloadByteLength = 3
        MFC_Payload = 4
        MFC_CRC = 5
    End Enum

    Friend Enum MessageStatusCodes As Integer
        MessageComplete = 1
        MessageInvalid = 2
        InternalError = 3
    End Enum

    ''' <summary>
    ''' UnknownCode at 0 is the default. The numbers leave gaps (4 to 16, 22 to 128, 145 to 255), so
    ''' a number in a gap, such as 5, is not a member. The largest value, 255, still fits in one
    ''' unsigned Byte.
    ''' </summary>
    Friend Enum MessageTypeCodes As Integer
        UnknownCode = 0
        BaseReset = 1
        RequestBaseInformation = 2
        BaseIdentificationProperties = 3
        AdvancedBaseDefaultBehavior = 4
        SessionKeypadOptions = 16
        SessionPollingControl = 17
        TimestampReset = 18
        AddressCounterReset = 19
        RequestLastAddress = 20
        BaseInformationReporting = 21
        BaseHardwareOptions = 22
        BaseAcknowledge = 128
        BasePropertiesAndDefaultOperation = 129
        KeypadAddressAssignment = 130
        KeypadResponseData = 144
        ReportKeypadSerialNumbers = 145
        ErrorReport = 255
    End Enum

    ''' <summary>
    ''' NotModifiable at 0 is the default value, but every QuestionTypes class with a ModifyMode
    ''' starts at Modifiable.
    ''' </summary>
    Public Enum ModifyMode As Integer
        NotModifiable = 0
        Modifiable = 1
    End Enum

    Public Enum MyVoteBaseType As Integer
        USB = 1
        TCPIP = 2
    End Enum

    Public Enum NumberMode As Integer
        NoRule = 0
        Numeric = 1
    End Enum

    ''' <summary>
    ''' Letter at 0 is the default, while ChoiceSimple and SequenceSimple start at Number.
    ''' </summary>
    Public Enum OptionsMode As Integer
        Letter = 0
        Number = 1
    End Enum

    Public Enum Parity As Integer
        None = 0
        Odd = 1
        Even = 2
        Mark = 3
        Space = 4
    End Enum

    Friend Enum ParsingState As Integer
        IDLE = 0
        READING = 1
        PARSING = 2
    End Enum

    ''' <summary>
    ''' Numbered 1 to 68 without gaps, and 0 is unnamed. Members sharing a prefix are not always
    ''' adjacent: BaseIdentificationProperties_Reserved is 43 while
    ''' BaseIdentificationProperties_BaseID is 52. A prefix group therefore cannot be treated as one
    ''' numeric range.
    ''' </summary>
    Friend Enum PayloadByte As Integer
        ErrorReport_LastReceivedMTC = 1
        ErrorReport_ErrorCode = 2
        ErrorReport_Reserved = 3
        KeypadResponseData_BaseID = 4
        KeypadResponseData_BaseAddress = 5
        KeypadResponseData_KeypadGroup = 6
        KeypadResponseData_KeypadAddress = 7
        KeypadResponseData_SerialNumberMSB = 8
        KeypadResponseData_SerialNumber = 9
        KeypadResponseData_SerialNumberLSB = 10
        KeypadResponseData_TimestampMSB = 11
        KeypadResponseData_TimestampLSB = 12
        KeypadResponseData_BatteryLevel = 13
        KeypadResponseData_FirmwareVersionMajor = 14
        KeypadResponseData_FirmwareVersionMinor = 15
        KeypadResponseData_SpareA = 16
        KeypadResponseData_SpareB = 17
        KeypadResponseData_SelectedOption = 18
        KeypadResponseData_UserData1 = 19
        KeypadResponseData_UserData2 = 20
        KeypadResponseData_UserData3 = 21
        KeypadResponseData_UserData4 = 22
        KeypadResponseData_UserData5 = 23
        KeypadResponseData_UserData6 = 24
        KeypadResponseData_UserData7 = 25
        KeypadResponseData_UserData8 = 26
        KeypadResponseData_UserData9 = 27
        BasePropertiesAndDefaultOperation_BaseID = 28
        BasePropertiesAndDefaultOperation_BaseAddress = 29
        BasePropertiesAndDefaultOperation_BaseFirmwareMajor = 30
        BasePropertiesAndDefaultOperation_BaseFirmwareMinor = 31
        BasePropertiesAndDefaultOperation_BaseSerialNumberMSB = 32
        BasePropertiesAndDefaultOperation_BaseSerialNumber = 33
        BasePropertiesAndDefaultOperation_BaseSerialNumberLSB = 34
        BasePropertiesAndDefaultOperation_StartupPollingMode = 35
        BasePropertiesAndDefaultOperation_DynamicRollover = 36
        BasePropertiesAndDefaultOperation_MaximumKeypadAddress = 37
        BasePropertiesAndDefaultOperation_Timers = 38
        BasePropertiesAndDefaultOperation_LinkTimeout = 39
        BasePropertiesAndDefaultOperation_StatusLED = 40
        BasePropertiesAndDefaultOperation_PollingGroups = 41
        BasePropertiesAndDefaultOperation_Reserved = 42
        BaseIdentificationProperties_Reserved = 43
        BaseInformationReporting_Reporting = 44
        KeypadAddressAssignment_LastGroupAssigned = 45
        KeypadAddressAssignment_LastAddressAssigned = 46
        ReportKeypadSerialNumbers_BaseID = 47
        ReportKeypadSerialNumbers_BaseAddress = 48
        ReportKeypadSerialNumbers_SerialNumberMSB = 49
        ReportKeypadSerialNumbers_SerialNumber = 50
        ReportKeypadSerialNumbers_SerialNumberLSB = 51
        BaseIdentificationProperties_BaseID = 52
        BaseIdentificationProperties_BaseAddress = 53
        AdvancedBaseDefaultBehavior_Reserved = 54
        AdvancedBaseDefaultBehavior_DynamicRollover = 55
        AdvancedBaseDefaultBehavior_StatusLED = 56
        SessionKeypadOptions_KeypadMaskA = 57
        SessionKeypadOptions_KeypadMaskB = 58
        SessionKeypadOptions_ConfigurationOptions1 = 59
        SessionKeypadOptions_ReservedByte3 = 60
        SessionKeypadOptions_PollingGroups = 61
        SessionKeypadOptions_ReservedByte5 = 62
        SessionKeypadOptions_ReservedByte6 = 63
        SessionPollingControl_PollingMode = 64
        SessionPollingControl_MaximumKeypadAddress = 65
        SessionPollingControl_Timers = 66
        SessionPollingControl_LinkTimeout = 67
        BaseHardwareOptions_HardwareOptions = 68
    End Enum

    Public Enum QuestionType As Integer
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

    Public Enum RFPower As Integer
        RF_Default = 0
        RF_FullPower = 1
        RF_MediumPower = 2
        RF_LowPower = 3
    End Enum

    ''' <summary>
    ''' Unclassified at 0 is the default value, but every question class with a secrecy setting
    ''' starts at Classified.
    ''' </summary>
    Public Enum SecrecyMode As Integer
        Unclassified = 0
        Classified = 1
    End Enum

    Public Enum SignInMode As Integer
        PressKey = 0
        PressCode = 1
        ICCard = 2
    End Enum

    ''' <summary>
    ''' Continues at 0 is the default value, and MessageSimple starts with it because it sets no
    ''' initial value. The other question classes start at StartAfresh.
    ''' </summary>
    Public Enum StartMode As Integer
        Continues = 0
        StartAfresh = 1
        Resubmit = 2
    End Enum

    Public Enum StopBits As Integer
        None = 0
        One = 1
        Two = 2
        OnePointFive = 3
    End Enum

    ''' <summary>
    ''' Type of ConfigSimple.LogTarget, where None at 0 is the default value.
    ''' </summary>
    Public Enum Target As Integer
        None = 0
        Logging = 1
        Text = 2
        XML = 3
        Database = 4
    End Enum

    ''' <summary>
    ''' No member is 0, and TrueFalseSimple starts at YesNo, so it holds a named value unless an
    ''' unnamed number is assigned.
    ''' </summary>
    Public Enum TrueFalseMode As Integer
        TrueFalse = 1
        YesNo = 2
        YesNoAbstain = 3
    End Enum

    Public Enum VersionType As Integer
        NoLicense = 0
        ProLicenseBaseConnected = 1
        ProLicenseBaseNotConnected = 2
        EssentialLicenseBaseConnected = 3
        EssentialLicenseBaseNotConnected = 4
    End Enum

End Class
