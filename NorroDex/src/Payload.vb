' Builds outbound frames for a base unit and decodes inbound frames from it, byte by byte. Each
' frame is an STX byte, a message type code, a payload length, the payload and a two-byte CRC.
' Sending, decoding and named byte access all share one payload array and one length, so an
' instance used in both directions holds whichever message was last set or received. To send,
' assign MessageTypeCode, set bytes through the default property, then call FormatForSending. To
' receive, feed every byte to LoadNextByte and read StatusCode each time it returns True.
Imports NorroDex.Enums

Friend Class Payload

#Region "Constants"
    Private Const MAXMESSAGESIZE As Integer = 30
    Private Const STXValue As Byte = &H2
    Private Const STXStartByte As Integer = 0
    Private Const STXByteLength As Integer = 1
    Private Const MTCStartByte As Integer = 1
    Private Const MTCByteLength As Integer = 1
    Private Const PBLStartByte As Integer = 2
    Private Const PBLByteLength As Integer = 1

    ''' <summary>
    ''' The payload begins at byte 3, after three one-byte header fields (STX, type code, length).
    ''' </summary>
    Private Const PayloadStartByte As Integer = 3
    ''' <summary>
    ''' The CRC trails the payload, high byte first; it covers the type code, length and payload but
    ''' not the STX.
    ''' </summary>
    Private Const CRCByteLength As Integer = 2
#End Region

#Region "Private Members"
    ''' <summary>
    ''' Current state of the receive state machine in LoadNextByte; it starts by waiting for STX.
    ''' </summary>
    Private MessageFieldBeingLoaded As MessageFieldCodes = MessageFieldCodes.MFC_StartOfTransmission
    ''' <summary>
    ''' Lookup table with one 16-bit entry per byte value, filled once by the constructor before any
    ''' CRC is computed.
    ''' </summary>
    Private CRCTable(0 To 255) As Int64
    ''' <summary>
    ''' Indices 1 and 2 hold the received CRC high and low bytes, filled in arrival order; index 0
    ''' is only ever set to zero.
    ''' </summary>
    Private crc(2) As Byte
    ''' <summary>
    ''' One-based position within the field being received; SetMessageFieldBeingLoaded sets it back
    ''' to 1 on every field change.
    ''' </summary>
    Private MessageFieldByteBeingLoaded As Integer = 1
    Private NextField As MessageFieldCodes
    ''' <summary>
    ''' Rebuilt with ReDim on each FormatForSending call, so each call allocates a new array and
    ''' arrays returned earlier are not overwritten.
    ''' </summary>
    Private messageSendBuffer() As Byte
    Private payload(8200) As Byte 'This should be good for now, Trying to preserve as much information as may be necessary
    ''' <summary>
    ''' Set from the table in the MessageTypeCode setter when sending, or from the length byte when
    ''' receiving; it drives the payload copy and the CRC loop.
    ''' </summary>
    Private payloadByteLength As Byte
    Private ThisFieldByteLength As Integer
    ''' <summary>
    ''' Integer copy of the received length that serves as the payload field's size; it stays 0
    ''' until the length byte has been taken.
    ''' </summary>
    Private payloadByteLengthInt As Integer
#End Region

#Region "Public Members"

    ''' <summary>
    ''' Writing this field directly skips the length table in the MessageTypeCode setter, so
    ''' payloadByteLength keeps its old value.
    ''' </summary>
    Public _messageTypeCode As MessageTypeCodes
    ''' <summary>
    ''' Written only by LoadNextByte when a frame ends, so while a frame is still arriving
    ''' StatusCode still reports the previous outcome.
    ''' </summary>
    Public objMessageStatusCode As MessageStatusCodes

    ''' <summary>
    ''' The CRC table must exist before either FormatForSending or LoadNextByte computes a CRC,
    ''' which is why it is built here.
    ''' </summary>
    Public Sub New()
        GenerateCRCTable()
    End Sub

    Public Property MessageTypeCode
        Get
            Return _messageTypeCode
        End Get
        Set(value)
            Try

                _messageTypeCode = value

                ' Sets the fixed payload size of each outbound type; for example,
                ' SessionKeypadOptions gives 7. Unlisted types, such as the inbound ones, leave
                ' payloadByteLength at its previous value.
                Select Case _messageTypeCode

                    Case MessageTypeCodes.BaseReset : Me.payloadByteLength = 0
                    Case MessageTypeCodes.RequestBaseInformation : Me.payloadByteLength = 0
                    Case MessageTypeCodes.BaseIdentificationProperties : Me.payloadByteLength = 3
                    Case MessageTypeCodes.AdvancedBaseDefaultBehavior : Me.payloadByteLength = 3
                    Case MessageTypeCodes.SessionKeypadOptions : Me.payloadByteLength = 7
                    Case MessageTypeCodes.SessionPollingControl : Me.payloadByteLength = 4
                    Case MessageTypeCodes.TimestampReset : Me.payloadByteLength = 0
                    Case MessageTypeCodes.AddressCounterReset : Me.payloadByteLength = 0
                    Case MessageTypeCodes.RequestLastAddress : Me.payloadByteLength = 0
                    Case MessageTypeCodes.BaseInformationReporting : Me.payloadByteLength = 1
                    Case MessageTypeCodes.BaseHardwareOptions : Me.payloadByteLength = 1
                End Select

            Catch ex As Exception
                ' Logs the class and member name with the message and stack trace, then rethrows
                ' so the caller still sees the failure; the other handlers in this class follow
                ' the same pattern.
                Call Logging.Log(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, LogType.Errors)

                Throw ex
            End Try
        End Set
    End Property

    Public ReadOnly Property StatusCode As MessageStatusCodes
        Get
            Return objMessageStatusCode
        End Get
    End Property

    ''' <summary>
    ''' As the default property this is written obj(Enums.PayloadByte.X). The offset a name maps to
    ''' depends on the current message type, so the type must be set or received first.
    ''' </summary>
    Default Public Property PayloadByte(ByVal PayloadByteName As Enums.PayloadByte) As Byte
        Get
            Try
                ' Preset return value: a name that does not belong to the current type, or a type
                ' with no case here, such as SessionPollingControl, reads as 0.
                PayloadByte = 0

                Select Case Me._messageTypeCode
                    Case MessageTypeCodes.ErrorReport
                        Select Case PayloadByteName
                            Case Enums.PayloadByte.ErrorReport_LastReceivedMTC
                                Return payload(0)
                            Case Enums.PayloadByte.ErrorReport_ErrorCode
                                Return payload(1)
                            Case Enums.PayloadByte.ErrorReport_Reserved
                                Return payload(2)
                        End Select
                    Case MessageTypeCodes.BaseAcknowledge
                        PayloadByte = 0
                    ' KeypadResponseData spans offsets 0 to 23; for example, BatteryLevel is the
                    ' tenth payload byte, at offset 9.
                    Case MessageTypeCodes.KeypadResponseData
                        Select Case PayloadByteName
                            Case Enums.PayloadByte.KeypadResponseData_BaseID
                                Return payload(0)
                            Case Enums.PayloadByte.KeypadResponseData_BaseAddress
                                Return payload(1)
                            Case Enums.PayloadByte.KeypadResponseData_KeypadGroup
                                Return payload(2)
                            Case Enums.PayloadByte.KeypadResponseData_KeypadAddress
                                Return payload(3)
                            Case Enums.PayloadByte.KeypadResponseData_SerialNumberMSB
                                Return payload(4)
                            Case Enums.PayloadByte.KeypadResponseData_SerialNumber
                                Return payload(5)
                            Case Enums.PayloadByte.KeypadResponseData_SerialNumberLSB
                                Return payload(6)
                            Case Enums.PayloadByte.KeypadResponseData_TimestampMSB
                                Return payload(7)
                            Case Enums.PayloadByte.KeypadResponseData_TimestampLSB
                                Return payload(8)
                            Case Enums.PayloadByte.KeypadResponseData_BatteryLevel
                                Return payload(9)
                            Case Enums.PayloadByte.KeypadResponseData_FirmwareVersionMajor
                                Return payload(10)
                            Case Enums.PayloadByte.KeypadResponseData_FirmwareVersionMinor
                                Return payload(11)
                            Case Enums.PayloadByte.KeypadResponseData_SpareA
                                Return payload(12)
                            Case Enums.PayloadByte.KeypadResponseData_SpareB
                                Return payload(13)
                            Case Enums.PayloadByte.KeypadResponseData_SelectedOption
                                Return payload(14)
                            Case Enums.PayloadByte.KeypadResponseData_UserData1
                                Return payload(15)
                            Case Enums.PayloadByte.KeypadResponseData_UserData2
                                Return payload(16)
                            Case Enums.PayloadByte.KeypadResponseData_UserData3
                                Return payload(17)
                            Case Enums.PayloadByte.KeypadResponseData_UserData4
                                Return payload(18)
                            Case Enums.PayloadByte.KeypadResponseData_UserData5
                                Return payload(19)
                            Case Enums.PayloadByte.KeypadResponseData_UserData6
                                Return payload(20)
                            Case Enums.PayloadByte.KeypadResponseData_UserData7
                                Return payload(21)
                            Case Enums.PayloadByte.KeypadResponseData_UserData8
                                Return payload(22)
                            Case Enums.PayloadByte.KeypadResponseData_UserData9
                                Return payload(23)
                        End Select
                    Case MessageTypeCodes.BasePropertiesAndDefaultOperation
                        Select Case PayloadByteName
                            Case Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseID
                                Return payload(0)
                            Case Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseAddress
                                Return payload(1)
                            Case Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseFirmwareMajor
                                Return payload(2)
                            Case Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseFirmwareMinor
                                Return payload(3)
                            Case Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseSerialNumberMSB
                                Return payload(4)
                            Case Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseSerialNumber
                                Return payload(5)
                            Case Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseSerialNumberLSB
                                Return payload(6)
                            Case Enums.PayloadByte.BasePropertiesAndDefaultOperation_StartupPollingMode
                                Return payload(7)
                            Case Enums.PayloadByte.BasePropertiesAndDefaultOperation_DynamicRollover
                                Return payload(8)
                            Case Enums.PayloadByte.BasePropertiesAndDefaultOperation_MaximumKeypadAddress
                                Return payload(9)
                            Case Enums.PayloadByte.BasePropertiesAndDefaultOperation_Timers
                                Return payload(10)
                            Case Enums.PayloadByte.BasePropertiesAndDefaultOperation_LinkTimeout
                                Return payload(11)
                            Case Enums.PayloadByte.BasePropertiesAndDefaultOperation_StatusLED
                                Return payload(12)
                            Case Enums.PayloadByte.BasePropertiesAndDefaultOperation_PollingGroups
                                Return payload(13)
                            Case Enums.PayloadByte.BasePropertiesAndDefaultOperation_Reserved
                                Return payload(14)
                        End Select
                    Case MessageTypeCodes.KeypadAddressAssignment
                        Select Case PayloadByteName
                            Case Enums.PayloadByte.KeypadAddressAssignment_LastGroupAssigned
                                Return payload(0)
                            Case Enums.PayloadByte.KeypadAddressAssignment_LastAddressAssigned
                                Return payload(1)
                        End Select
                    Case MessageTypeCodes.ReportKeypadSerialNumbers
                        Select Case PayloadByteName
                            Case Enums.PayloadByte.ReportKeypadSerialNumbers_BaseID
                                Return payload(0)
                            Case Enums.PayloadByte.ReportKeypadSerialNumbers_BaseAddress
                                Return payload(1)
                            Case Enums.PayloadByte.ReportKeypadSerialNumbers_SerialNumberMSB
                                Return payload(2)
                            Case Enums.PayloadByte.ReportKeypadSerialNumbers_SerialNumber
                                Return payload(3)
                            Case Enums.PayloadByte.ReportKeypadSerialNumbers_SerialNumberLSB
                                Return payload(4)
                        End Select
                    ' Outbound types listed here can be read back after being set; for example,
                    ' BaseIdentificationProperties_BaseAddress reads offset 1.
                    Case MessageTypeCodes.BaseIdentificationProperties
                        Select Case PayloadByteName
                            Case Enums.PayloadByte.BaseIdentificationProperties_BaseID
                                Return payload(0)
                            Case Enums.PayloadByte.BaseIdentificationProperties_BaseAddress
                                Return payload(1)
                            Case Enums.PayloadByte.BaseIdentificationProperties_Reserved
                                Return payload(2)
                        End Select
                    Case MessageTypeCodes.AdvancedBaseDefaultBehavior
                        Select Case PayloadByteName
                            Case Enums.PayloadByte.AdvancedBaseDefaultBehavior_DynamicRollover
                                Return payload(0)
                            Case Enums.PayloadByte.AdvancedBaseDefaultBehavior_StatusLED
                                Return payload(1)
                            Case Enums.PayloadByte.AdvancedBaseDefaultBehavior_Reserved
                                Return payload(2)

                        End Select
                End Select

            Catch ex As Exception
                PayloadByte = 0
                Call Logging.Log(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, LogType.Errors)

                Throw ex
            End Try
        End Get
        Set(value As Byte)
            Try
                Select Case Me._messageTypeCode
                    Case MessageTypeCodes.ErrorReport
                        Select Case PayloadByteName
                            Case Enums.PayloadByte.ErrorReport_LastReceivedMTC
                                payload(0) = value
                            Case Enums.PayloadByte.ErrorReport_ErrorCode
                                payload(1) = value
                            Case Enums.PayloadByte.ErrorReport_Reserved
                                payload(2) = value
                        End Select
                    Case MessageTypeCodes.BaseAcknowledge
                        'BaseAcknowledge is an Empty Payload
                    Case MessageTypeCodes.KeypadResponseData
                        ' Only the names listed here are written; SpareA, SpareB and the UserData
                        ' names have no case, so a write to them is dropped.
                        Select Case PayloadByteName
                            Case Enums.PayloadByte.KeypadResponseData_BaseID
                                payload(0) = value
                            Case Enums.PayloadByte.KeypadResponseData_BaseAddress
                                payload(1) = value
                            Case Enums.PayloadByte.KeypadResponseData_KeypadGroup
                                payload(2) = value
                            Case Enums.PayloadByte.KeypadResponseData_KeypadAddress
                                payload(3) = value
                            Case Enums.PayloadByte.KeypadResponseData_SerialNumberMSB
                                payload(4) = value
                            Case Enums.PayloadByte.KeypadResponseData_SerialNumber
                                payload(5) = value
                            Case Enums.PayloadByte.KeypadResponseData_SerialNumberLSB
                                payload(6) = value
                            Case Enums.PayloadByte.KeypadResponseData_TimestampMSB
                                payload(7) = value
                            Case Enums.PayloadByte.KeypadResponseData_TimestampLSB
                                payload(8) = value
                            Case Enums.PayloadByte.KeypadResponseData_BatteryLevel
                                payload(9) = value
                            Case Enums.PayloadByte.KeypadResponseData_FirmwareVersionMajor
                                payload(10) = value
                            Case Enums.PayloadByte.KeypadResponseData_FirmwareVersionMinor
                                payload(11) = value
                            Case Enums.PayloadByte.KeypadResponseData_SelectedOption
                                payload(14) = value
                        End Select
                    Case MessageTypeCodes.BaseIdentificationProperties
                        Select Case PayloadByteName
                            Case Enums.PayloadByte.BaseIdentificationProperties_BaseID
                                ' An out-of-range value leaves the stored byte unchanged and
                                ' raises nothing; for example, 0 or 80 is ignored and the earlier
                                ' BaseID stays.
                                If value >= 1 And value <= 75 Then
                                    payload(0) = value
                                Else
                                    Exit Property
                                End If
                            Case Enums.PayloadByte.BaseIdentificationProperties_BaseAddress
                                ' Same silent rejection outside 0 to 15.
                                If value >= 0 And value <= 15 Then
                                    payload(1) = value
                                Else
                                    Exit Property
                                End If
                            Case Enums.PayloadByte.BaseIdentificationProperties_Reserved : payload(2) = value
                        End Select
                    Case MessageTypeCodes.BaseInformationReporting
                        Select Case PayloadByteName
                            Case Enums.PayloadByte.BaseInformationReporting_Reporting : payload(0) = value
                        End Select

                    ' These seven offsets, 0 to 6, fill exactly the 7 bytes that the
                    ' MessageTypeCode setter declares for this type.
                    Case MessageTypeCodes.SessionKeypadOptions
                        Select Case PayloadByteName
                            Case Enums.PayloadByte.SessionKeypadOptions_KeypadMaskA : payload(0) = value
                            Case Enums.PayloadByte.SessionKeypadOptions_KeypadMaskB : payload(1) = value
                            Case Enums.PayloadByte.SessionKeypadOptions_ConfigurationOptions1 : payload(2) = value
                            Case Enums.PayloadByte.SessionKeypadOptions_ReservedByte3 : payload(3) = value
                            Case Enums.PayloadByte.SessionKeypadOptions_PollingGroups : payload(4) = value
                            Case Enums.PayloadByte.SessionKeypadOptions_ReservedByte5 : payload(5) = value
                            Case Enums.PayloadByte.SessionKeypadOptions_ReservedByte6 : payload(6) = value
                        End Select
                    Case MessageTypeCodes.SessionPollingControl
                        Select Case PayloadByteName
                            Case Enums.PayloadByte.SessionPollingControl_PollingMode : payload(0) = value
                            Case Enums.PayloadByte.SessionPollingControl_MaximumKeypadAddress
                                ' Only 0 to 4 are stored; anything larger is silently dropped.
                                If value >= 0 And value <= 4 Then
                                    payload(1) = value
                                Else
                                    Exit Property
                                End If
                            Case Enums.PayloadByte.SessionPollingControl_Timers
                                ' Because the rejected ranges repeat every 64, the top two bits
                                ' are free and the low six bits must be 0 or 4 to 28. For example,
                                ' 70 (64 + 6) is stored, while 100 (64 + 36) is dropped.
                                Select Case value
                                    Case 1 To 3, 29 To 63, 65 To 67, 93 To 127, 129 To 131, 157 To 191, 193 To 195, 221 To 255
                                        Exit Property
                                End Select
                                payload(2) = value
                            Case Enums.PayloadByte.SessionPollingControl_LinkTimeout
                                payload(3) = value
                        End Select
                    Case MessageTypeCodes.BaseHardwareOptions
                        Select Case PayloadByteName
                            Case Enums.PayloadByte.BaseHardwareOptions_HardwareOptions : payload(0) = value

                        End Select
                End Select
            Catch ex As Exception
                Call Logging.Log(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, LogType.Errors)

                Throw ex
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Builds one outbound frame: STX, type code, length, payload, CRC high, CRC low. Its size is 5
    ''' + payloadByteLength. For example, SessionPollingControl with length 4 gives 9 bytes, and
    ''' BaseReset with length 0 gives 5.
    ''' </summary>
    ''' <summary>
    ''' The name under which SerialPortManager reads and writes the payload bytes; the same as the
    ''' default property PayloadByte.
    ''' </summary>
    Public Property [Byte](ByVal PayloadByteName As Enums.PayloadByte) As Byte
        Get
            Return PayloadByte(PayloadByteName)
        End Get
        Set(value As Byte)
            ' Goes through the default property's setter, so its range checks and silent drops
            ' apply here as well.
            PayloadByte(PayloadByteName) = value
        End Set
    End Property

    Public Function FormatForSending() As Byte()
        Dim CRCAsLong As Int64
        Dim PayloadLengthTally As Integer
        Call Logging.Log(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, " - Formatting Data For Sending to Base", String.Empty, Enums.LogType.Information)
        ReDim Me.messageSendBuffer(30)
        Me.messageSendBuffer(STXStartByte) = STXValue
        Me.messageSendBuffer(MTCStartByte) = _messageTypeCode
        ' The length byte is whatever MessageTypeCode last set, so the type must be assigned
        ' through the property before this call.
        Me.messageSendBuffer(PBLStartByte) = payloadByteLength
        ' Types in neither list, such as BaseReset, copy nothing and leave the tally at 0, so the
        ' CRC follows the length byte directly.
        Select Case Me._messageTypeCode
            Case MessageTypeCodes.BaseIdentificationProperties,
                    MessageTypeCodes.AdvancedBaseDefaultBehavior,
                    MessageTypeCodes.SessionKeypadOptions,
                    MessageTypeCodes.SessionPollingControl,
                    MessageTypeCodes.BaseInformationReporting,
                    MessageTypeCodes.BaseHardwareOptions

                Array.Copy(payload, 0, Me.messageSendBuffer, PayloadStartByte, Me.payloadByteLength)
                PayloadLengthTally += Me.payloadByteLength
            Case MessageTypeCodes.KeypadResponseData,
                    MessageTypeCodes.BasePropertiesAndDefaultOperation,
                    MessageTypeCodes.ErrorReport
                Array.Copy(payload, 0, Me.messageSendBuffer, PayloadStartByte, Me.payloadByteLength)
                PayloadLengthTally += Me.payloadByteLength

        End Select

        ' Recomputed from the current type code, length and payload, the same way LoadNextByte
        ' checks incoming frames.
        CRCAsLong = CalculateMyCRC()
        ' The CRC fits in 16 bits, so shifting right by 8 gives its high byte; for example, 0xC0C1
        ' gives 0xC0 here and 0xC1 on the next line.
        Me.messageSendBuffer(PayloadStartByte + PayloadLengthTally) = BitShift(CRCAsLong, 8)
        Me.messageSendBuffer(PayloadStartByte + PayloadLengthTally + 1) = CRCAsLong And &HFF
        ' Trims the buffer to the end of the CRC; for example, BaseHardwareOptions (length 1) puts
        ' the CRC at bytes 4 and 5, giving an upper bound of 5 and a 6-byte frame.
        ReDim Preserve Me.messageSendBuffer(PayloadStartByte + PayloadLengthTally + CRCByteLength - 1)

        Return messageSendBuffer

    End Function

    ''' <summary>
    ''' Consumes one received byte and advances the field state machine. It returns True when a
    ''' frame ends, whether valid or not, and otherwise falls through to the default False. A
    ''' zero-length frame (STX, type, 0, CRC high, CRC low) takes five calls: the first four return
    ''' False and the fifth returns True.
    ''' </summary>
    Public Function LoadNextByte(ByVal nextByteValue As Byte) As Boolean
        Select Case MessageFieldBeingLoaded
            Case MessageFieldCodes.MFC_StartOfTransmission
                NextField = MessageFieldCodes.MFC_MessageTypeCode
                Select Case nextByteValue
                    Case STXValue : SetMessageFieldBeingLoaded(NextField)
                    Case Else
                        ' A stray byte before STX is discarded and reported as MessageInvalid with
                        ' True, so each noise byte between frames produces its own True.
                        SetMessageFieldBeingLoaded(MessageFieldCodes.MFC_StartOfTransmission)

                        objMessageStatusCode = MessageStatusCodes.MessageInvalid
                        Return True
                End Select

            Case MessageFieldCodes.MFC_MessageTypeCode
                ThisFieldByteLength = MTCByteLength
                NextField = MessageFieldCodes.MFC_PayloadByteLength
                ' Accepts only these six inbound types. Any other code, including outbound ones
                ' such as BaseReset, sends the machine back to waiting for STX, and the rejected
                ' byte is not checked as a possible STX.
                Select Case nextByteValue
                    Case MessageTypeCodes.KeypadResponseData,
                        MessageTypeCodes.BasePropertiesAndDefaultOperation,
                        MessageTypeCodes.KeypadAddressAssignment,
                        MessageTypeCodes.ReportKeypadSerialNumbers,
                        MessageTypeCodes.ErrorReport,
                        MessageTypeCodes.BaseAcknowledge
                        Me._messageTypeCode = nextByteValue
                        MessageFieldByteBeingLoaded += 1
                        If MessageFieldByteBeingLoaded > ThisFieldByteLength Then SetMessageFieldBeingLoaded(NextField)

                    Case Else
                        SetMessageFieldBeingLoaded(MessageFieldCodes.MFC_StartOfTransmission)

                        objMessageStatusCode = MessageStatusCodes.MessageInvalid
                        Return True
                End Select

            Case MessageFieldCodes.MFC_PayloadByteLength
                ThisFieldByteLength = PBLByteLength
                NextField = MessageFieldCodes.MFC_Payload
                payloadByteLengthInt = 0

                Me.payloadByteLength = nextByteValue
                MessageFieldByteBeingLoaded += 1
                If MessageFieldByteBeingLoaded > ThisFieldByteLength Then
                    'moving on to next field
                    payloadByteLengthInt = payloadByteLength
                    ' A zero-length payload skips the payload state and goes straight to the CRC.
                    If payloadByteLengthInt = 0 Then
                        NextField = MessageFieldCodes.MFC_CRC
                    End If
                    SetMessageFieldBeingLoaded(NextField)
                End If

            Case MessageFieldCodes.MFC_Payload
                ThisFieldByteLength = payloadByteLengthInt
                NextField = MessageFieldCodes.MFC_CRC
                ' The first payload byte lands at index 0. With length 3, bytes go to indices 0, 1
                ' and 2; the position then reaches 4, which is more than 3, so the machine moves
                ' to the CRC.
                Me.payload(MessageFieldByteBeingLoaded - 1) = nextByteValue
                MessageFieldByteBeingLoaded += 1
                If MessageFieldByteBeingLoaded > ThisFieldByteLength Then SetMessageFieldBeingLoaded(NextField)

            Case MessageFieldCodes.MFC_CRC
                ThisFieldByteLength = CRCByteLength
                NextField = MessageFieldCodes.MFC_StartOfTransmission
                ' The first CRC byte arrives at position 1 and the second at 2, which MyCRCAsLong
                ' reads as high and low.
                crc(0) = 0
                crc(MessageFieldByteBeingLoaded) = nextByteValue
                MessageFieldByteBeingLoaded += 1
                If MessageFieldByteBeingLoaded > ThisFieldByteLength Then
                    ' The state is reset before the check, so the next byte starts a new frame
                    ' whether or not this frame passes.
                    SetMessageFieldBeingLoaded(NextField)

                    'If I have reached this point then I know that the Message is Complete.
                    'Now to verify the CRC
                    If Me.MyCRCAsLong <> Me.CalculateMyCRC Then
                        objMessageStatusCode = MessageStatusCodes.MessageInvalid
                        Return True
                    Else
                        objMessageStatusCode = MessageStatusCodes.MessageComplete
                        Return True
                    End If
                End If
            ' Any unexpected field state recovers by waiting for STX and reporting the frame as
            ' invalid.
            Case Else
                SetMessageFieldBeingLoaded(MessageFieldCodes.MFC_StartOfTransmission)
                Me.objMessageStatusCode = MessageStatusCodes.MessageInvalid
                Return True

        End Select
    End Function

    ''' <summary>
    ''' Every field change restarts the byte position at 1, which the length checks in LoadNextByte
    ''' rely on.
    ''' </summary>
    Private Sub SetMessageFieldBeingLoaded(ByVal targetField As MessageFieldCodes)
        MessageFieldBeingLoaded = targetField
        MessageFieldByteBeingLoaded = 1
    End Sub
    ''' <summary>
    ''' Runs the table-driven CRC from a starting value of zero over the type code, the length byte
    ''' and payloadByteLength payload bytes. The STX is not included, and with length 0 the loop
    ''' does not run.
    ''' </summary>
    Private Function CalculateMyCRC() As Int64
        Dim tally As Int64 = 0
        tally = AddToCRCValue(tally, _messageTypeCode)
        tally = AddToCRCValue(tally, payloadByteLength)
        For workValue As Integer = 0 To payloadByteLength - 1
            tally = AddToCRCValue(tally, payload(workValue))
        Next
        Return tally
    End Function

    ''' <summary>
    ''' One table step: the low byte of the running value is XORed with the new byte to pick a table
    ''' entry, which is then XORed with the high byte. For example, a running value of 0 plus byte 1
    ''' gives table entry 1, 0xC0C1. Since every entry fits in 16 bits, the high part always fits in
    ''' a Byte.
    ''' </summary>
    Private Function AddToCRCValue(ByVal currentCRCValue As Int64, ByVal byteValueToAdd As Byte) As Int64
        Dim LoByte As Byte = currentCRCValue And &HFF
        Dim HiByte As Byte = BitShift(currentCRCValue, 8)
        Dim intermediateValue As Integer = LoByte Xor byteValueToAdd
        Return HiByte Xor CRCTable(intermediateValue)
    End Function

    ''' <summary>
    ''' Shifts by repeated halving or doubling instead of a shift operator; positive counts shift
    ''' right and negative counts shift left.
    ''' </summary>
    Private Function BitShift(ByVal targetValue As Int64, ByVal bitsToShift As Integer) As Int64
        'Works for both Neg and Pos Values, though I havent thought through the Rollover cutoffs
        Dim counter As Integer
        Select Case bitsToShift
            Case Is > 0
                For counter = 1 To bitsToShift
                    ' Clearing the low bit first makes the value even, so dividing by 2 gives an
                    ' exact result when it is stored back as Int64.
                    targetValue = targetValue And &HFFFFFFFFFFFFFFFE
                    targetValue = targetValue / 2
                Next
            ' Used by MyCRCAsLong with -8, which multiplies the high CRC byte by 256.
            Case Is < 0
                bitsToShift = Math.Abs(bitsToShift)
                For counter = 1 To bitsToShift
                    targetValue = targetValue And &HFFFFFFFFBFFFFFFF
                    targetValue = targetValue * 2
                Next
        End Select
        Return targetValue
    End Function

    ''' <summary>
    ''' Fills all 256 entries, from index 0 through 255, once per instance.
    ''' </summary>
    Private Sub GenerateCRCTable()
        Call Logging.Log(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, " - Generating CRC Table", String.Empty, Enums.LogType.Information)
        Dim seedValue As Int64 = 0
        Do
            CRCTable(seedValue) = CRCKeyFromSeed(seedValue)
            seedValue += 1
        Loop While seedValue <= 255

    End Sub

    ''' <summary>
    ''' Computes one table entry bit by bit with the reflected CRC-16 polynomial 0xA001. Seed 0
    ''' gives 0. Seed 1 sets the low bit on the first pass, and the value then passes through
    ''' 0xA001, 0xF001, 0xD801 and so on, ending at 0xC0C1.
    ''' </summary>
    Private Function CRCKeyFromSeed(ByVal seedValue As Int64) As Int64
        Dim crcValue As Int64
        For counter As Integer = 1 To 8
            If ((seedValue Xor crcValue) And &H1) = &H1 Then
                crcValue = BitShift(crcValue, 1)
                crcValue = crcValue Xor &HA001
            Else
                crcValue = BitShift(crcValue, 1)
            End If
            seedValue = BitShift(seedValue, 1)

        Next
        Return crcValue
    End Function

    ''' <summary>
    ''' Joins the received CRC bytes, high first; for example, 0xC0 and 0xC1 give 0xC0C1, which
    ''' matches what FormatForSending writes.
    ''' </summary>
    Private Function MyCRCAsLong() As Int64
        Return (BitShift(crc(1), -8) + crc(2))
    End Function

#End Region

End Class
