''' <summary>
''' Groups the numeric codes the library uses for two kinds of data: the base protocol's message
''' frames and the settings and question modes in its public API. Friend enums hold the protocol
''' side: message status, message type codes, frame field identifiers, payload byte identifiers, log
''' types and parser states. Public enums are the ones callers and the COM wrapper see. The COM
''' wrapper turns several of its own EnumsSimple values into these purely by number. Because of
''' that, those members must keep their numbers. The serial defaults in DTOSerialBaseProperties are
''' also taken from here.
''' </summary>
Public NotInheritable Class Enums

#Region " Protocol Enums "

    ''' <summary>
    ''' Numbering starts at 1, so a variable of this type left at its default of 0 holds no named
    ''' member.
    ''' </summary>
    Friend Enum MessageStatusCodes
        MessageComplete = &H1
        MessageInvalid = &H2
        InternalError = &H3
    End Enum

    ''' <summary>
    ''' The decimal MTC numbers in PayloadByte's group comments are these hex values. For example,
    ''' &amp;H90 is 144 (KeypadResponseData), &amp;H81 is 129, &amp;H91 is 145 and &amp;HFF is 255
    ''' (ErrorReport). UnknownCode is 0, the value an unset variable holds.
    ''' </summary>
    Friend Enum MessageTypeCodes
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

    ''' <summary>
    ''' Runs from 1 to 5 with no zero member, so a default-initialized field code matches none of
    ''' them.
    ''' </summary>
    Friend Enum MessageFieldCodes
        MFC_StartOfTransmission = 1
        MFC_MessageTypeCode = 2
        MFC_PayloadByteLength = 3
        MFC_Payload = 4
        MFC_CRC = 5
    End Enum

    ''' <summary>
    ''' Numbering continues from one message group to the next instead of starting again, so each
    ''' member's value is distinct across the whole enum. KeypadResponseData_BaseID is 4 only
    ''' because the error-report group already uses 1 to 3. Inserting a member shifts every value
    ''' after it.
    ''' </summary>
    Friend Enum PayloadByte
        ' MTC: 255 Error report
        ErrorReport_LastReceivedMTC = 1
        ErrorReport_ErrorCode = 2
        ErrorReport_Reserved = 3

        ' MTC: 144 KeypadResponseData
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

        ' MTC 129 BasePropertiesAndDefaultOperation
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

        ' MTC 3 BaseIdentificationProperties
        BaseIdentificationProperties_Reserved = 43

        ' MTC 21 BaseInformationReporting
        BaseInformationReporting_Reporting = 44

        ' MTC 130 KeypadAddressAssignment
        KeypadAddressAssignment_LastGroupAssigned = 45
        KeypadAddressAssignment_LastAddressAssigned = 46

        ' MTC 145 ReportKeypadSerialNumbers
        ReportKeypadSerialNumbers_BaseID = 47
        ReportKeypadSerialNumbers_BaseAddress = 48
        ReportKeypadSerialNumbers_SerialNumberMSB = 49
        ReportKeypadSerialNumbers_SerialNumber = 50
        ReportKeypadSerialNumbers_SerialNumberLSB = 51

        ' MTC 2 RequestBaseInformation
        BaseIdentificationProperties_BaseID = 52
        BaseIdentificationProperties_BaseAddress = 53

        ' MTC 4 AdvancedBaseDefaultBehavior
        AdvancedBaseDefaultBehavior_Reserved = 54
        AdvancedBaseDefaultBehavior_DynamicRollover = 55
        AdvancedBaseDefaultBehavior_StatusLED = 56

        ' MTC 16 SessionKeypadOptions
        SessionKeypadOptions_KeypadMaskA = 57
        SessionKeypadOptions_KeypadMaskB = 58
        SessionKeypadOptions_ConfigurationOptions1 = 59
        SessionKeypadOptions_ReservedByte3 = 60
        SessionKeypadOptions_PollingGroups = 61
        SessionKeypadOptions_ReservedByte5 = 62
        SessionKeypadOptions_ReservedByte6 = 63

        ' MTC 17 SessionPollingControl
        SessionPollingControl_PollingMode = 64
        SessionPollingControl_MaximumKeypadAddress = 65
        SessionPollingControl_Timers = 66
        SessionPollingControl_LinkTimeout = 67

        ' MTC 22 BaseHardwareOptions
        BaseHardwareOptions_HardwareOptions = 68
    End Enum

#End Region

#Region " Base Specific Enums "

    ''' <summary>
    ''' No explicit values, so the members are 0 to 4 in declaration order, and reordering them
    ''' changes their numbers.
    ''' </summary>
    Public Enum VersionType
        NoLicense
        ProLicenseBaseConnected
        ProLicenseBaseNotConnected
        EssentialLicenseBaseConnected
        EssentialLicenseBaseNotConnected
    End Enum

    ''' <summary>
    ''' The COM wrapper's GetBaseType hands this value out as EnumsSimple.BaseType by number.
    ''' Port_OnBaseProperties then compares the result with MyVote, so MyVote's 3 must match that
    ''' enum.
    ''' </summary>
    Public Enum BaseType
        ProVotePort = 1
        Ethernet = 2
        MyVote = 3
        Enjoy = 4
    End Enum

    Public Enum EnjoyBaseType
        HID = 1
        SERIAL = 2
        TCPIP = 3
    End Enum

    Public Enum MyVoteBaseType
        USB = 1
        TCPIP = 2
    End Enum

    ''' <summary>
    ''' ConnectEnjoy converts EnumsSimple.EnjoyDeviceType to this type with CType, which keeps the
    ''' number. Each device type must therefore have the same value, 1 to 3, in both enums.
    ''' </summary>
    Public Enum EnjoyDeviceType
        rf217 = 1
        rf218 = 2
        rf219 = 3
    End Enum

    Public Enum BaseStatus
        Connected = 1
        Disconnected = 2
        Enabled = 3
        Disabled = 4
        None = 5 ' Added for Enjoy. This enum is only for Dorravo's use, it can't be used by anyone else.
    End Enum

    ''' <summary>
    ''' DefaultMatchMode is 0, the value an unset variable of this type holds. BaseAddConfigHandler
    ''' and SetBaseMatchMode convert between this enum and EnumsSimple.BaseMatchMode by number.
    ''' </summary>
    Public Enum BaseMatchMode
        DefaultMatchMode = 0 ' Added for Enjoy ver 1.3
        FixedMatch = 1
        DynamicMatch = 2
        FreeNoMatch = 3
    End Enum

#End Region

#Region " Library Enums "

    Public Enum Target
        None = 0
        Logging = 1
        Text = 2
        XML = 3
        Database = 4
    End Enum

    ''' <summary>
    ''' Enhanced is 3, which equals Errors Or Warning, so these values cannot be combined bitwise
    ''' without Enhanced being mistaken for that pair.
    ''' </summary>
    Friend Enum LogType
        Errors = 1
        FailureAudit = 16
        Information = 4
        SuccessAudit = 8
        Warning = 2
        Enhanced = 3
    End Enum

    ''' <summary>
    ''' IDLE is 0, so a new parser state variable starts idle without being assigned.
    ''' </summary>
    Friend Enum ParsingState
        IDLE = 0
        READING = 1
        PARSING = 2
    End Enum

    Public Enum SignInMode

        PressKey
        PressCode
        ICCard

    End Enum


    Public Enum StartMode
        Continues
        StartAfresh
        Resubmit
    End Enum


    Public Enum NumberMode
        NoRule
        Numeric
    End Enum

    Public Enum OptionsMode
        Letter
        Number
    End Enum


    Public Enum ModifyMode
        NotModifiable
        Modifiable
    End Enum


    Public Enum LessEnabled
        Allowed
        Disallowed
        Repeated
    End Enum

    ''' <summary>
    ''' Starts at 1, so 0 is not a mode.
    ''' </summary>
    Public Enum TrueFalseMode
        TrueFalse = 1
        YesNo = 2
        YesNoAbstain = 3
    End Enum

    Public Enum SecrecyMode
        Unclassified
        Classified
    End Enum

    ''' <summary>
    ''' Implicit values run from 0 (None) to 8 (Message). The numbering differs from
    ''' EnjoyQuizType's, so a numeric cast between the two changes meaning: Sequence is 5 here but 5
    ''' there is QT_Text.
    ''' </summary>
    Public Enum QuestionType
        None
        SignIn
        TrueFalse
        Choices
        Grade
        Sequence
        Number
        RushAnswer
        Message
    End Enum

    ''' <summary>
    ''' RF_Default is 0. SetBaseProperties passes EnumsSimple.RFPower to the controller by number,
    ''' so the two enums must agree member by member.
    ''' </summary>
    Public Enum RFPower
        RF_Default
        RF_FullPower
        RF_MediumPower
        RF_LowPower

    End Enum

    ''' <summary>
    ''' Base Parity Type
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum Parity
        ''' <summary>
        ''' Numbered like System.IO.Ports.Parity, so a cast between the two keeps the meaning.
        ''' DTOSerialBaseProperties defaults to None.
        ''' </summary>
        None = 0
        Odd = 1
        Even = 2
        Mark = 3
        Space = 4
    End Enum

    ''' <summary>
    ''' Base StopBit Type
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum StopBits
        ''' <summary>
        ''' Numbered like System.IO.Ports.StopBits. DTOSerialBaseProperties defaults to One.
        ''' </summary>
        None = 0
        One = 1
        Two = 2
        OnePointFive = 3
    End Enum

    ''' <summary>
    ''' Base HandShake Type
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum HandShake
        ''' <summary>
        ''' Numbered like System.IO.Ports.Handshake. DTOSerialBaseProperties defaults to
        ''' RequestToSend (2).
        ''' </summary>
        None = 0
        XOnXOff = 1
        RequestToSend = 2
        RequestToSendXOnXOff = 3
    End Enum

    ''' <summary>
    ''' EEPulse Quiz Types
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum EnjoyQuizType
        ''' <summary>
        ''' QT_Unknow is 0, the value an unset quiz type holds.
        ''' </summary>
        QT_Unknow = 0
        QT_Rush = 1         '抢答
        QT_Single = 2       '单选题
        QT_Multiple = 3     '多选题
        QT_Number = 4   '数值型
        QT_Text = 5    '文本型
        QT_Classify = 6     '分类题
        QT_Sort = 7     '排序题
        Qt_JudgeOrVote = 8  '投票或者判断投票题
    End Enum

#End Region

End Class
