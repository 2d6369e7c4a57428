Imports System.Net.Sockets
Imports System.Reflection

''' <summary>
''' The Ethernet twin of SerialPortManager: it frames the same protocol messages for a base reached
''' over TCP (through EthernetComm) and decodes what the base sends back into events.
''' </summary>
Friend Class EthernetPortManager
    Private objEthernetComm As EthernetComm
    Private objDTOBaseProps As DTOEthernetBaseProperties
    ''' <summary>
    ''' Messages to the base are built in objPayload; received bytes are loaded into objReceivePayload,
    ''' because the timer thread of EthernetComm parses while the caller may be sending.
    ''' </summary>
    Private objPayload As New Payload
    Private objReceivePayload As New Payload
    Private gRaiseVoteEventsFlag As Boolean = True
    Private _maxValidAnswerNumber As Integer
    Private _invalidVotes As Integer = 0

    Public Event OnKeypadResponse(ByVal responseSlideIndex As String, ByVal baseID As Long, ByVal baseAddress As Long, ByVal keypadAddress As Long, ByVal keypadSerialNumber As Long, ByVal TimeStamp As Long, ByVal BatteryLevel As Long, ByVal FirmwareVersionMajor As Long, ByVal FirmwareVersionMinor As Long, ByVal selectedOption As Long)
    Public Event OnBaseAcknowledge()
    Public Event OnBaseProperties(ByVal baseID As Long, ByVal baseAddress As Long, ByVal baseFirmwareMajor As Long, ByVal baseFirmwareMinor As Long, ByVal baseSerialNumber As Long, ByVal PollingMode As Long, ByVal pollingGroups As Long)

    Public ReadOnly Property InvalidVotes As Integer
        Get
            Return _invalidVotes
        End Get
    End Property

    Public Sub New(ByVal objDTOBaseProps As DTOEthernetBaseProperties)
        Me.objDTOBaseProps = objDTOBaseProps
        objEthernetComm = New EthernetComm(Me, objDTOBaseProps.IPAddress, objDTOBaseProps.PortNumber, objDTOBaseProps.Interval.ToString)
    End Sub

    Public Sub Connect()
        objEthernetComm.Connect()
        ' As on a serial base, the base is asked to identify itself as soon as the link is up.
        RequestBaseInformation(Enums.MessageTypeCodes.RequestBaseInformation)
    End Sub

    Public Sub DisConnect()
        objEthernetComm.Disconnect()
    End Sub

    Public Sub SetBaseIdentificationProperties(ByVal messageType As Enums.MessageTypeCodes, ByVal baseID As String, ByVal baseAddress As String)
        objPayload.MessageTypeCode = messageType
        objPayload.Byte(Enums.PayloadByte.BaseIdentificationProperties_BaseID) = baseID
        objPayload.Byte(Enums.PayloadByte.BaseIdentificationProperties_BaseAddress) = baseAddress
        SendMessage(messageType)
    End Sub

    Public Sub SetPollingGroups(ByVal messageType As Enums.MessageTypeCodes, ByVal objPollingGroup As PollingGroup)
        objPayload.MessageTypeCode = messageType
        objPayload.Byte(Enums.PayloadByte.SessionKeypadOptions_PollingGroups) = CByte(Utility.ChangePollingGroupsToLong(objPollingGroup))
        objPayload.Byte(Enums.PayloadByte.SessionKeypadOptions_KeypadMaskA) = &H0
        objPayload.Byte(Enums.PayloadByte.SessionKeypadOptions_KeypadMaskB) = &H0
        objPayload.Byte(Enums.PayloadByte.SessionKeypadOptions_ConfigurationOptions1) = &H0
        SendMessage(messageType)
    End Sub

    Public Sub SendSessionPollingControl(ByVal messageType As Enums.MessageTypeCodes)
        objPayload.MessageTypeCode = messageType
        objPayload.Byte(Enums.PayloadByte.SessionPollingControl_PollingMode) = &H0
        objPayload.Byte(Enums.PayloadByte.SessionPollingControl_MaximumKeypadAddress) = &H4
        objPayload.Byte(Enums.PayloadByte.SessionPollingControl_Timers) = &H0
        objPayload.Byte(Enums.PayloadByte.SessionPollingControl_LinkTimeout) = &H1
        ' Votes are taken again from here on.
        _invalidVotes = 0
        gRaiseVoteEventsFlag = True
        SendMessage(messageType)
    End Sub

    Public Sub SendClosePollingMessage()
        ' As on a serial base: pending bytes are thrown away and votes are no longer raised.
        _invalidVotes = 0
        gRaiseVoteEventsFlag = False
        objEthernetComm.SendClosePollingMessageToBase()
    End Sub

    ''' <summary>
    ''' Same masks as SerialPortManager.SendSessionKeypadOptions: mask A and B shut off the keys above
    ''' maxValidAnswerNumber, and configuration options 1 is 11000000.
    ''' </summary>
    Public Sub SendSessionKeypadOptions(ByVal messageType As Enums.MessageTypeCodes, ByVal maxValidAnswerNumber As Integer, ByVal pollingGroups As Long)
        _maxValidAnswerNumber = maxValidAnswerNumber
        objPayload.MessageTypeCode = messageType
        objPayload.Byte(Enums.PayloadByte.SessionKeypadOptions_PollingGroups) = CByte(pollingGroups)
        Dim maskA As Integer = 0
        If maxValidAnswerNumber >= 1 AndAlso maxValidAnswerNumber <= 7 Then maskA = (&HFF << maxValidAnswerNumber) And &HFF
        objPayload.Byte(Enums.PayloadByte.SessionKeypadOptions_KeypadMaskA) = CByte(maskA)
        Dim maskB As Integer
        Select Case maxValidAnswerNumber
            Case 9
                maskB = 6
            Case 10
                maskB = 4
            Case Else
                maskB = 7
        End Select
        objPayload.Byte(Enums.PayloadByte.SessionKeypadOptions_KeypadMaskB) = CByte(maskB)
        objPayload.Byte(Enums.PayloadByte.SessionKeypadOptions_ConfigurationOptions1) = CByte(192)
        SendMessage(messageType)
    End Sub

    Public Sub RequestBaseInformation(ByVal messageType As Enums.MessageTypeCodes)
        objPayload.MessageTypeCode = messageType
        SendMessage(messageType)
    End Sub

    ''' <summary>
    ''' Reads the bytes that have arrived and loads them one by one into the receive payload; each
    ''' complete message is raised as its event. Frames split over two reads are finished on the next.
    ''' </summary>
    Public Sub ParseMessage(ByVal stream As NetworkStream, ByVal dataAvailable As Integer)
        Dim data(dataAvailable - 1) As Byte
        Dim count As Integer = stream.Read(data, 0, dataAvailable)
        For i As Integer = 0 To count - 1
            If objReceivePayload.LoadNextByte(data(i)) Then
                Select Case objReceivePayload.objMessageStatusCode
                    Case Enums.MessageStatusCodes.MessageComplete
                        RaiseMessageReceivedEvent()
                    Case Enums.MessageStatusCodes.MessageInvalid
                        _invalidVotes += 1
                End Select
            End If
        Next
    End Sub

    Private Sub RaiseMessageReceivedEvent()
        Dim p As Payload = objReceivePayload
        Select Case p._messageTypeCode
            Case Enums.MessageTypeCodes.BaseAcknowledge
                RaiseEvent OnBaseAcknowledge()
            Case Enums.MessageTypeCodes.BasePropertiesAndDefaultOperation
                RaiseEvent OnBaseProperties(p.Byte(Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseID), p.Byte(Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseAddress), p.Byte(Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseFirmwareMajor), p.Byte(Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseFirmwareMinor), BytesToLong(0, p.Byte(Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseSerialNumberMSB), p.Byte(Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseSerialNumber), p.Byte(Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseSerialNumberLSB)), p.Byte(Enums.PayloadByte.BasePropertiesAndDefaultOperation_StartupPollingMode), p.Byte(Enums.PayloadByte.BasePropertiesAndDefaultOperation_PollingGroups))
            Case Enums.MessageTypeCodes.KeypadResponseData
                If Not gRaiseVoteEventsFlag Then Return
                ' As on a serial base: keypad ID = group * 100 + address, the option byte is ASCII and
                ' an answer above the maximum valid answer number or a byte below '0' is dropped.
                Dim keypadID As Integer = CInt(p.Byte(Enums.PayloadByte.KeypadResponseData_KeypadGroup)) * 100 + p.Byte(Enums.PayloadByte.KeypadResponseData_KeypadAddress)
                Dim selectedOption As Integer = p.Byte(Enums.PayloadByte.KeypadResponseData_SelectedOption)
                If selectedOption >= 48 AndAlso selectedOption - 48 <= _maxValidAnswerNumber Then
                    RaiseEvent OnKeypadResponse(Config.SessionID,
                                                p.Byte(Enums.PayloadByte.KeypadResponseData_BaseID),
                                                p.Byte(Enums.PayloadByte.KeypadResponseData_BaseAddress),
                                                keypadID,
                                                BytesToLong(0, p.Byte(Enums.PayloadByte.KeypadResponseData_SerialNumberMSB), p.Byte(Enums.PayloadByte.KeypadResponseData_SerialNumber), p.Byte(Enums.PayloadByte.KeypadResponseData_SerialNumberLSB)),
                                                BytesToLong(0, 0, p.Byte(Enums.PayloadByte.KeypadResponseData_TimestampMSB), p.Byte(Enums.PayloadByte.KeypadResponseData_TimestampLSB)),
                                                p.Byte(Enums.PayloadByte.KeypadResponseData_BatteryLevel),
                                                p.Byte(Enums.PayloadByte.KeypadResponseData_FirmwareVersionMajor),
                                                p.Byte(Enums.PayloadByte.KeypadResponseData_FirmwareVersionMinor),
                                                selectedOption)
                End If
        End Select
    End Sub

    Private Function BytesToLong(ByVal byte1 As Byte, ByVal byte2 As Byte, ByVal byte3 As Byte, ByVal byte4 As Byte) As Long
        Return (CLng(byte1 And &H7F) << 24) + (CLng(byte2) << 16) + (CLng(byte3) << 8) + byte4
    End Function

    Private Sub SendMessage(ByVal messageType As Enums.MessageTypeCodes)
        Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Sending Message '" + messageType.ToString + "'", String.Empty, Enums.LogType.Information)
        SyncLock objPayload
            objPayload.MessageTypeCode = messageType
            objEthernetComm.Write(objPayload.FormatForSending)
        End SyncLock
    End Sub
End Class
