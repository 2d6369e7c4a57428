Imports System.Text
Imports System.Threading
Imports System.IO.Ports
Imports System.ComponentModel
Imports System.Reflection

''' <summary>
''' Owns the serial link to the base and decodes what it receives. SerialPortComm hands in raw
''' chunks through AddToList. One worker thread moves them into ParsingBuffer and feeds them byte by
''' byte to the shared objPayload. Completed messages become events.
''' </summary>
Friend Class SerialPortManager
    ' *****************************************************************************
    ' ** Class:           SerialPortManager
    ' **
    ' ** Date:            2008-04-10
    ' **
    ' ** Purpose:         The SerialPortManager class handles the interactions with
    ' **                  the serial port.
    ' *****************************************************************************
    Private objSerialPortManager As SerialPortComm
    Private tParseMessage As Thread
    Private parseWorkerActive As Boolean

    ''' <summary>
    ''' Chunks wait here until the worker thread takes them. Every access is under SyncLock on this
    ''' list.
    ''' </summary>
    Private parsingQueue As Generic.LinkedList(Of Byte())
    Private gRaiseVoteEventsFlag As Boolean = True

    ''' <summary>
    ''' Indexes start at 1 and index 0 is never written. ParsingFirst is the start of the message
    ''' being parsed, ParsingCurrent is the next byte to feed, and ParsingLast is the last filled
    ''' index.
    ''' </summary>
    Private ParsingBuffer(100000) As Byte
    Private ParsingFirst As Integer
    Private ParsingCurrent As Integer
    Private ParsingLast As Integer
    Private _invalidVotes As Integer = 0

    Private objPayload As Payload
    ''' <summary>
    ''' Holds the flag value saved by RequestBaseInformation. RaiseMessageReceivedEvent restores it
    ''' when the base properties message arrives.
    ''' </summary>
    Dim savedRaiseVoteEventsFlag = True
    ''' <summary>
    ''' Stays 0 until SendSessionKeypadOptions sets it. Until then, only the option byte "0" (48)
    ''' passes.
    ''' </summary>
    Private _maxValidAnswerNumber As Integer


    Public ReadOnly Property InvalidVotes As Integer
        Get
            Return _invalidVotes
        End Get
    End Property

    Public Sub New(objDTOBaseProps As DTOSerialBaseProperties)
        '----------------------------------------------------------
        ' Purpose   : constructor
        ' Inputs    : objDTOBaseProps - serial properties (such as port name, baud rate, etc.)
        ' Outputs   : None
        '----------------------------------------------------------
        objSerialPortManager = New SerialPortComm(objDTOBaseProps, Me)
        AddHandler objSerialPortManager.OnBaseDisconnect, AddressOf RaiseBaseDisconnectEvent
        parsingQueue = New LinkedList(Of Byte())()
        objPayload = New Payload
        ' Init Parsing Index
        ParsingFirst = 1
        ParsingCurrent = 1
        ParsingLast = 0

    End Sub
    Public Sub AddToList(ByVal inputStream As Byte())
        '----------------------------------------------------------
        ' Purpose   : This function is used process the received messages from the serial port
        ' Inputs    : inputStream - The received bytes
        ' Outputs   : None
        '----------------------------------------------------------
        If inputStream IsNot Nothing Then
            Dim startWorker As Boolean = False
            SyncLock parsingQueue
                ' While vote events are off, received chunks are dropped here and never reach the
                ' parser.
                If gRaiseVoteEventsFlag Then
                    parsingQueue.AddLast(inputStream)
                End If
                If Not parseWorkerActive Then
                    parseWorkerActive = True
                    startWorker = True
                End If
            End SyncLock

            ' A finished Thread cannot be restarted, so a fresh one is created once the previous
            ' worker has given up the queue.
            If startWorker Then
                tParseMessage = New Thread(New ThreadStart(AddressOf Me.ThreadProcessBuffer))
                tParseMessage.Start()
            End If
            If tParseMessage.ThreadState <> Threading.ThreadState.Running AndAlso tParseMessage.ThreadState <> Threading.ThreadState.WaitSleepJoin AndAlso tParseMessage.ThreadState <> Threading.ThreadState.Stopped Then
                tParseMessage.Start()
            End If

        End If
    End Sub
    Public Sub Connect()
        '----------------------------------------------------------
        ' Purpose   : Connect to serial port
        ' Inputs    : None
        ' Outputs   : None
        '----------------------------------------------------------
        objSerialPortManager.Connect()
        ' The base is asked to identify itself as soon as the port opens.
        SendMessage(Enums.MessageTypeCodes.RequestBaseInformation)
    End Sub

    Public Sub DisConnect()
        '----------------------------------------------------------
        ' Purpose   : Disconnect serial port
        ' Inputs    : None
        ' Outputs   : None
        '----------------------------------------------------------
        objSerialPortManager.Disconnect()
    End Sub

    Public Sub SetBaseIdentificationProperties(ByVal messageType As Enums.MessageTypeCodes, ByVal baseID As String, ByVal baseAddress As String)
        '----------------------------------------------------------
        ' Purpose   : Sets the base identification properties
        ' Inputs    : baseID - The base ID
        '             baseAddress - The base address
        ' Outputs   : None
        '----------------------------------------------------------
        objPayload.MessageTypeCode = messageType

        objPayload.Byte(Enums.PayloadByte.BaseIdentificationProperties_BaseID) = baseID
        objPayload.Byte(Enums.PayloadByte.BaseIdentificationProperties_BaseAddress) = baseAddress

        SendMessage(messageType)
    End Sub

    Public Sub SetPollingGroups(ByVal messageType As Enums.MessageTypeCodes, ByVal objPollingGroup As PollingGroup)
        objPayload.MessageTypeCode = messageType
        ' One bit per block of 100 keypads. For example, 1-100 plus 201-300 gives &H1 + &H4 =
        ' &H05.
        Dim tempBitmask As Long = 0

        If (objPollingGroup.OneToHundred = True) Then
            tempBitmask += &H1
        End If

        If (objPollingGroup.HundredOneToTwoHundred = True) Then
            tempBitmask += &H2
        End If

        If (objPollingGroup.TwoHundredOneToThreeHundred = True) Then
            tempBitmask += &H4
        End If

        If (objPollingGroup.ThreeHundredOneToFourHundred = True) Then
            tempBitmask += &H8
        End If

        If (objPollingGroup.FourHundredOneToFiveHundred = True) Then
            tempBitmask += &H10
        End If

        objPayload.Byte(Enums.PayloadByte.SessionKeypadOptions_PollingGroups) = CByte(tempBitmask)
        ' Masks and options are zeroed so values from an earlier SendSessionKeypadOptions are not
        ' sent with this message.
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


        SendMessage(messageType)
    End Sub

    Public Sub SendOpenPollingMessageToBase()
        ' Only turns vote events on and zeroes the invalid count. No bytes are written to the
        ' base.
        RaiseVoteReceivedEvents(True)
    End Sub
    Public Sub SendClosePollingMessage()
        ' Clean Serial Port
        objSerialPortManager.DiscardInBuffer()
        RaiseVoteReceivedEvents(False)
    End Sub


    ''' <summary>
    ''' Only updates the payload byte. Nothing is sent until a later SendMessage.
    ''' </summary>
    Public Sub SetSessionKeypadOptions(ByVal pollingGroups As Integer)
        objPayload.Byte(Enums.PayloadByte.SessionKeypadOptions_PollingGroups) = CByte(pollingGroups)
    End Sub
    ''' <summary>
    ''' tempBitmask arrives as the polling group bitmask. After that it is reused as scratch for the
    ''' mask bytes.
    ''' </summary>
    Public Sub SendSessionKeypadOptions(ByVal messageType As Enums.MessageTypeCodes, ByVal maxValidAnswerNumber As Integer, tempBitmask As Long)

        ' - Get max valid answer number to get potentially valid answers from bases (This number could be : 1,2,3...10)
        _maxValidAnswerNumber = maxValidAnswerNumber

        objPayload.MessageTypeCode = messageType
        objPayload.Byte(Enums.PayloadByte.SessionKeypadOptions_PollingGroups) = CByte(tempBitmask)

        ' Get KeypadMaskA for Maximun Valid Answer Number 
        Select Case maxValidAnswerNumber
            Case 1
                tempBitmask = 254 'To pull in binary - 11111110
            Case 2
                tempBitmask = 252
            Case 3
                tempBitmask = 248
            Case 4
                tempBitmask = 240
            Case 5
                tempBitmask = 224
            Case 6
                tempBitmask = 192
            Case 7
                tempBitmask = 128
            Case 8
                tempBitmask = 0
            Case Else
                tempBitmask = 0
        End Select
        objPayload.Byte(Enums.PayloadByte.SessionKeypadOptions_KeypadMaskA) = CByte(tempBitmask)

        ' Get KeypadMaskB for Maximun Valid Answer Number 
        Select Case maxValidAnswerNumber
            Case 9
                tempBitmask = 6 'To pull in binary - 00000110
            Case 10
                tempBitmask = 4 'To pull in binary - 00000100
            Case Else
                tempBitmask = 7
        End Select
        objPayload.Byte(Enums.PayloadByte.SessionKeypadOptions_KeypadMaskB) = CByte(tempBitmask)

        ' Calculating configuration options 1 : 11000000 means there is no checking for duplicate keypad messages and bases always will Respond to polls (Respond willingness)
        tempBitmask = 192
        objPayload.Byte(Enums.PayloadByte.SessionKeypadOptions_ConfigurationOptions1) = CByte(tempBitmask)
        SendMessage(messageType)
    End Sub

    Public Sub RequestBaseInformation(ByVal messageType As Enums.MessageTypeCodes)
        objPayload.MessageTypeCode = messageType

        ' NOTE: 
        ' 1- Prevent race condition. The base sends responce messages immediately after "RequestBaseInformation" command
        ' 2- These messages are in serial port buffer and arent moved to parsing buffer yet. 
        ' 3- Consideration : When the response for "RequestBaseInformation" comes, it disable all other messages. And the previous Responce messages aren't processes.
        ' 4- That's why the base stop sending anything after initial data request.
        ' 5- To solve the problem, Keep the messageis in the parsing buffer until the message for "RequestBaseInformation" comes.
        savedRaiseVoteEventsFlag = gRaiseVoteEventsFlag
        gRaiseVoteEventsFlag = True

        SendMessage(messageType)
    End Sub

    ''' <summary>
    ''' Worker loop. It takes one chunk at a time, appends it to ParsingBuffer and parses it. It
    ''' ends when the queue is empty or vote events are off, and in the second case it clears the
    ''' queue. AddToList starts a new worker for the next chunk.
    ''' </summary>
    Private Sub ThreadProcessBuffer()
        Try
            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Thread to Process Messages Is Started", String.Empty, Enums.LogType.Information)

            Do
                ' Exit If nothing in parsing queue
                SyncLock parsingQueue
                    ' Exit Do inside SyncLock still releases the lock.
                    If parsingQueue.Count = 0 Then
                        parseWorkerActive = False
                        Exit Do
                    End If
                End SyncLock

                ' Exit If Voting FLag is RESET
                If Not gRaiseVoteEventsFlag Then
                    SyncLock parsingQueue
                        parsingQueue.Clear()
                        parseWorkerActive = False
                    End SyncLock
                    Exit Do
                End If
                Try

                    Dim oldestBATdata As Byte()
                    SyncLock parsingQueue
                        oldestBATdata = parsingQueue.First.Value
                        parsingQueue.RemoveFirst()
                    End SyncLock

                    If oldestBATdata IsNot Nothing Then

                        SyncLock ParsingBuffer

                            If oldestBATdata.Length > ParsingBuffer.Length Then
                                ReDim Preserve ParsingBuffer(oldestBATdata.Length)
                            End If

                            If oldestBATdata.Length > 0 Then

                                ' New bytes go right after the last filled index, so the unparsed
                                ' bytes already there stay in front of them.
                                oldestBATdata.CopyTo(ParsingBuffer, ParsingLast + 1)

                                ParsingLast += oldestBATdata.Length
                            End If
                        End SyncLock
                        ' The flag is checked again because it may have been cleared while the
                        ' chunk was copied.
                        If gRaiseVoteEventsFlag Then
                            ProcessBuffer()
                        Else
                            SyncLock parsingQueue
                                parseWorkerActive = False
                            End SyncLock
                            Exit Do
                        End If
                    End If
                Catch ex As Exception

                    Throw ex
                End Try
            Loop

        Catch ex As Exception

            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)

            SyncLock parsingQueue
                parseWorkerActive = False
            End SyncLock
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Feeds bytes from ParsingCurrent to ParsingLast into objPayload, acts on each returned
    ''' status, then moves the unparsed tail to the front of the buffer.
    ''' </summary>
    Private Sub ProcessBuffer()
        Dim rt As Boolean
        Dim DoneFlag As Boolean
        Dim i As Integer
        DoneFlag = False

        While Not DoneFlag
            ' ---------
            ' Try Parsing
            ' ---------
            Try
                Dim tmpByte As Byte

                SyncLock ParsingBuffer
                    tmpByte = ParsingBuffer(ParsingCurrent)
                End SyncLock

                If gRaiseVoteEventsFlag Then
                    rt = objPayload.LoadNextByte(tmpByte)
                Else
                    ' If vote events are turned off mid-parse, every buffered byte is discarded
                    ' rather than parsed later.
                    ResetBase()
                    Exit While
                End If
                ParsingCurrent = ParsingCurrent + 1
            Catch ex As Exception
                Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Exception: " & ex.Message, "Details: " & ex.StackTrace, Enums.LogType.Errors)
            End Try

            ' ----------------------
            ' Check if Parsing is OK
            ' ----------------------
            If rt Then

                ' -----------------------------------------------
                ' Process Parsing taks (Remove recognized bytes)
                ' -----------------------------------------------
                Select Case objPayload.objMessageStatusCode
                    ' --------
                    ' Complete
                    ' --------
                    Case Enums.MessageStatusCodes.MessageComplete
                        ' The next message starts right after the completed one, so its bytes are
                        ' no longer kept for compaction.
                        ParsingFirst = ParsingCurrent        ' This will update the start of the buffer to next message
                        If gRaiseVoteEventsFlag OrElse objPayload._messageTypeCode <> Enums.MessageTypeCodes.KeypadResponseData Then
                            ' Every completed message is raised here, while the payload still
                            ' holds it; keypad responses only while vote events are on.
                            RaiseMessageReceivedEvent()
                        End If
                    ' =================================================
                    Case Enums.MessageStatusCodes.MessageInvalid
                        ' =================================================
                        _invalidVotes += 1
                        ' Disconnect Base , 
                        ' For Resetting Base and disable operation , during connection Diconnect and reconnect
                        '-----------------------------------------------------
                        If BaseController.isPVCConnectCalled AndAlso Not String.IsNullOrEmpty(BaseController.portName) Then
                            Dim CallUSBBaseController As New BaseController(False, 20)
                            CallUSBBaseController.DisconnectBase(BaseController.portName)
                            BaseController.isDetectedBasePVC = False
                            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Disconect Device from Port : " & BaseController.portName & "Invalid Responses : " & ParsingBuffer(ParsingCurrent - 1) & "," & ParsingBuffer(ParsingCurrent) & "," & ParsingBuffer(ParsingCurrent + 1) & "," & ParsingBuffer(ParsingCurrent + 2) & "," & ParsingBuffer(ParsingCurrent + 3) & "," & ParsingBuffer(ParsingCurrent + 4) & "," & ParsingBuffer(ParsingCurrent + 5) & "," & ParsingBuffer(ParsingCurrent + 6) & "," & ParsingBuffer(ParsingCurrent + 7) & "," & ParsingBuffer(ParsingCurrent + 8) & "," & ParsingBuffer(ParsingCurrent + 9) & "," & ParsingBuffer(ParsingCurrent + 10), String.Empty, Enums.LogType.Information)
                            ' Change PVCConnectCalled to false to prevent race condition ' If error happens, don't affect other commands
                            BaseController.isPVCConnectCalled = False
                        End If
                        ' ============================================================
                        ' Throw out until next Less than or equal SOM is encountered
                        ' ============================================================
                        ParsingFirst += 1
                        ' Resynchronise one byte past the start of the rejected message. For
                        ' example, a bad message starting at 5 is rescanned from 6.
                        ParsingCurrent = ParsingFirst
                    ' ==========================================
                    Case Enums.MessageStatusCodes.InternalError
                        ' ==========================================
                        ' Disconnect Base , 
                        ' For Resetting Base and disable operation , during connection Diconnect and reconnect
                        '-----------------------------------------------------
                        If BaseController.isPVCConnectCalled AndAlso Not String.IsNullOrEmpty(BaseController.portName) Then
                            Dim CallUSBBaseController As New BaseController(False, 20)
                            CallUSBBaseController.DisconnectBase(BaseController.portName)
                            BaseController.isDetectedBasePVC = False
                            Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name, " - Disconect Device from Port : " & BaseController.portName & "Invalid Responses : " & ParsingBuffer(ParsingCurrent - 1) & "," & ParsingBuffer(ParsingCurrent) & "," & ParsingBuffer(ParsingCurrent + 1) & "," & ParsingBuffer(ParsingCurrent + 2) & "," & ParsingBuffer(ParsingCurrent + 3) & "," & ParsingBuffer(ParsingCurrent + 4) & "," & ParsingBuffer(ParsingCurrent + 5) & "," & ParsingBuffer(ParsingCurrent + 6) & "," & ParsingBuffer(ParsingCurrent + 7) & "," & ParsingBuffer(ParsingCurrent + 8) & "," & ParsingBuffer(ParsingCurrent + 9) & "," & ParsingBuffer(ParsingCurrent + 10), String.Empty, Enums.LogType.Information)
                            ' Change PVCConnectCalled to false to prevent race condition ' If error happens, don't affect other commands
                            BaseController.isPVCConnectCalled = False
                        End If


                    ' Any other status means the message is still incomplete, so feeding simply
                    ' continues.
                    Case Else
                End Select
            End If

            ' Check if parsing is done
            If ParsingCurrent > ParsingLast Then

                ' Moves the unparsed bytes from ParsingFirst..ParsingLast down to index 1. For
                ' example, First = 40 and Last = 45 gives ll = 6, and bytes 40-45 move to 1-6.
                ' When ll is 0 or less, nothing moves.
                Dim ll As Integer = ParsingLast - ParsingFirst + 1
                i = 1
                Do While i <= ll
                    SyncLock ParsingBuffer
                        ParsingBuffer(i) = ParsingBuffer(ParsingFirst + i - 1)
                    End SyncLock
                    i += 1
                Loop
                ParsingFirst = 1
                ' i equals ll + 1 here, and both ParsingLast and ParsingCurrent are derived from
                ' it.
                ParsingLast = i - 1
                ParsingCurrent = ParsingLast + 1
                DoneFlag = True

            End If
        End While
    End Sub

    ''' <summary>
    ''' Throws away all buffered bytes. ReDim without Preserve gives a new zeroed array of 100001
    ''' bytes, and the indexes go back to the empty state.
    ''' </summary>
    Private Sub ResetBase()
        '----------------------------------------------------------
        ' Purpose   : Reset the base recognition on the data being processed.
        ' Inputs    : None
        ' Outputs   : None
        '----------------------------------------------------------
        SyncLock ParsingBuffer
            ReDim ParsingBuffer(0)
            ReDim ParsingBuffer(100000)
            ParsingFirst = 1
            ParsingCurrent = 1
            ParsingLast = 0
        End SyncLock
    End Sub


    ''' <summary>
    ''' Returns False for message types it does not handle. The callers here ignore the result.
    ''' </summary>
    Private Function RaiseMessageReceivedEvent() As Boolean
        Dim rt As Boolean = True
        Select Case objPayload._messageTypeCode
            Case Enums.MessageTypeCodes.BaseAcknowledge
                RaiseEvent OnBaseAcknowledge()
            Case Enums.MessageTypeCodes.BasePropertiesAndDefaultOperation

                ' Puts back the flag saved by RequestBaseInformation, now that its reply has
                ' arrived.
                gRaiseVoteEventsFlag = savedRaiseVoteEventsFlag
                RaiseEvent OnBaseProperties(objPayload.Byte(Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseID), objPayload.Byte(Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseAddress), objPayload.Byte(Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseFirmwareMajor), objPayload.Byte(Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseFirmwareMinor), BytesToLong(0, objPayload.Byte(Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseSerialNumberMSB), objPayload.Byte(Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseSerialNumber), objPayload.Byte(Enums.PayloadByte.BasePropertiesAndDefaultOperation_BaseSerialNumberLSB)), objPayload.Byte(Enums.PayloadByte.BasePropertiesAndDefaultOperation_StartupPollingMode), objPayload.Byte(Enums.PayloadByte.BasePropertiesAndDefaultOperation_PollingGroups))

            Case Enums.MessageTypeCodes.KeypadResponseData
                ' -----------------------------------------------------------
                ' -  Make Check on the response , otherwise it is not a valid
                ' -  response
                ' -----------------------------------------------------------

                ' Each keypad is uniquely defined by its group number (0-4) and address (0-99). Since some bases do not support keypad groups, you
                ' may ignore the KeypadGroup field if it is empty or zero and simply use the keypad address.

                ' Since group containes 100 members, It should multiply by 100 as following formula:
                Dim NumberOfMembersInEachGroup As Integer = 100

                ' Get keypad group
                Dim keypadGroup As Byte = objPayload.Byte(Enums.PayloadByte.KeypadResponseData_KeypadGroup)

                ' Get keypad address
                Dim keypadAddress As Byte = objPayload.Byte(Enums.PayloadByte.KeypadResponseData_KeypadAddress)

                ' Keypad ID from group and address
                Dim _keypadID As Integer = (keypadGroup * NumberOfMembersInEachGroup) + (keypadAddress)

                ' Get selected option
                Dim SelectedOption As Integer = CInt(objPayload.Byte(Enums.PayloadByte.KeypadResponseData_SelectedOption))

                ' ========================================================================================
                ' If Selected option is not 0 and its number does not exceed the max valid answer number,
                ' raise the event, otherwise it is dropped
                ' ========================================================================================

                If SelectedOption <> 0 Then
                    'Convert ASCII code into actual number. 
                    Dim answerNumber As Integer = SelectedOption - 48

                    ' The option byte is ASCII, so '3' (51) becomes 3. A byte below '0' is dropped,
                    ' while '0' passes (the caller reads it as answer 10). The keypad ID is group
                    ' * 100 + address, so group 2, address 15 gives 215.
                    If answerNumber >= 0 AndAlso answerNumber <= _maxValidAnswerNumber Then
                        ' The event gets Config.SessionID as its first argument and the raw ASCII
                        ' option byte, not answerNumber.
                        RaiseEvent OnKeypadResponse(Config.SessionID,
                                                    objPayload.Byte(Enums.PayloadByte.KeypadResponseData_BaseID),
                                                    objPayload.Byte(Enums.PayloadByte.KeypadResponseData_BaseAddress),
                                                    _keypadID,
                                                    BytesToLong(0, objPayload.Byte(Enums.PayloadByte.KeypadResponseData_SerialNumberMSB), objPayload.Byte(Enums.PayloadByte.KeypadResponseData_SerialNumber), objPayload.Byte(Enums.PayloadByte.KeypadResponseData_SerialNumberLSB)),
                                                    BytesToLong(0, 0, objPayload.Byte(Enums.PayloadByte.KeypadResponseData_TimestampMSB), objPayload.Byte(Enums.PayloadByte.KeypadResponseData_TimestampLSB)),
                                                    objPayload.Byte(Enums.PayloadByte.KeypadResponseData_BatteryLevel),
                                                    objPayload.Byte(Enums.PayloadByte.KeypadResponseData_FirmwareVersionMajor),
                                                    objPayload.Byte(Enums.PayloadByte.KeypadResponseData_FirmwareVersionMinor),
                                                    objPayload.Byte(Enums.PayloadByte.KeypadResponseData_SelectedOption))
                    End If
                End If

            Case Else
                ' Do nothing
                rt = False
        End Select
        Return rt
    End Function

    ''' <summary>
    ''' Big-endian join of four bytes. For example, (0, 1, 2, 3) gives &amp;H010203 = 66051. Masking
    ''' the top bit keeps byte1 * &amp;H1000000 within Integer range (at most 127 * 16777216), which
    ''' would otherwise overflow before the Long sum.
    ''' </summary>
    Private Function BytesToLong(ByVal byte1 As Byte, ByVal byte2 As Byte, ByVal byte3 As Byte, ByVal byte4 As Byte) As Long
        Dim rt As Long = 0
        byte1 = byte1 And &H7F
        rt += byte1 * &H1000000
        rt += byte2 * &H10000
        rt += byte3 * &H100
        rt += byte4 * 1
        Return rt
    End Function

    ''' <summary>
    ''' Opening and closing polling both zero the invalid message count.
    ''' </summary>
    Private Sub RaiseVoteReceivedEvents(ByVal bRaiseVoteEventsFlag As Boolean)
        '----------------------------------------------------------
        ' Purpose   : Controls Raising of the Vote Received Events
        ' Inputs    : bRaiseVoteEventsFlag - True : Enabled , False : Disabled
        ' Outputs   : None
        '----------------------------------------------------------
        _invalidVotes = 0
        gRaiseVoteEventsFlag = bRaiseVoteEventsFlag
    End Sub


    ''' <summary>
    ''' Sends whatever is currently set on the shared objPayload. Bytes set by earlier calls stay in
    ''' it unless overwritten.
    ''' </summary>
    Private Sub SendMessage(ByVal messageType As Enums.MessageTypeCodes)
        '----------------------------------------------------------
        ' Purpose   : Format and send the message to the serial port
        ' Inputs    : messageType - The message type code
        ' Outputs   : None
        '----------------------------------------------------------

        ' Log
        Logging.Log(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, " - Sending Message '" + messageType.ToString + "'", String.Empty, Enums.LogType.Information)

        objPayload.MessageTypeCode = messageType
        Dim bytesToSend As Byte()
        bytesToSend = objPayload.FormatForSending
        objSerialPortManager.Write(bytesToSend)

    End Sub

    ''' <summary>
    ''' The last argument is the raw option byte, and keypadAddress carries the group * 100 +
    ''' address ID.
    ''' </summary>
    Public Event OnKeypadResponse(ByVal responseSlideIndex As String, ByVal baseID As Long, ByVal baseAddress As Long, ByVal keypadAddress As Long, ByVal keypadSerialNumber As Long, ByVal TimeStamp As Long, ByVal BatteryLevel As Long, ByVal FirmwareVersionMajor As Long, ByVal FirmwareVersionMinor As Long, ByVal selectedOption As Long)
    Public Event OnBaseAcknowledge()
    Public Event OnBaseProperties(ByVal baseID As Long, ByVal baseAddress As Long, ByVal baseFirmwareMajor As Long, ByVal baseFirmwareMinor As Long, ByVal baseSerialNumber As Long, ByVal PollingMode As Long, ByVal pollingGroups As Long)
    Public Event OnBaseDisconnect(ByVal COMPort As String)

    ''' <summary>
    ''' Passes on the disconnect raised by SerialPortComm unchanged.
    ''' </summary>
    Private Sub RaiseBaseDisconnectEvent(ByVal COMPort As String)
        RaiseEvent OnBaseDisconnect(COMPort)
    End Sub
End Class
