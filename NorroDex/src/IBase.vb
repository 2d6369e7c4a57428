''' <summary>
''' What BaseController asks of every kind of base (serial, Ethernet, MyVote, Enjoy) that it keeps
''' in its base dictionary.
''' </summary>
Friend Interface IBase
    ''' <summary>
    ''' Every event names the port address of the base that raised it, so one handler attached to
    ''' all bases in the dictionary can tell them apart; the selected option arrives as a String,
    ''' not a number.
    ''' </summary>
    Event OnKeypadResponse(ByVal sessionID As String, ByVal portAddress As String, ByVal baseID As Long, ByVal baseAddress As Long, ByVal keypadAddress As Long, ByVal keypadSerialNumber As Long, ByVal timeStamp As Long, ByVal batteryLevel As Long, ByVal firmwareVersionMajor As Long, ByVal firmwareVersionMinor As Long, ByVal selectedOption As String)
    ''' <summary>
    ''' pollingGroups is passed ByRef, so a handler may assign a different PollingGroup and the
    ''' raising base sees that object once RaiseEvent returns.
    ''' </summary>
    Event OnBaseProperties(ByVal portAddress As String, ByVal baseID As Long, ByVal baseAddress As Long, ByVal baseFirmwareMajor As Long, ByVal baseFirmwareMinor As Long, ByVal baseSerialNumber As String, ByVal pollingMode As Long, ByRef pollingGroups As PollingGroup)
    Event OnBaseAcknowledge(ByVal portAddress As String)

    Property BaseID As Integer
    Property BaseStatus As Enums.BaseStatus
    ReadOnly Property SerialNumber As String
    ReadOnly Property IsPollingOpened As Boolean
    ReadOnly Property KeypadPollingGroups As PollingGroup
    ReadOnly Property VoteList As List(Of Response)

    Function Connect() As Boolean
    Sub DisConnect()
    Sub Enable()
    Sub Disable()
    Sub RequestBaseInformation()
    Sub SetBaseIdentificationProperties(ByVal baseID As String, ByVal baseAddress As String)
    Sub SetGroups(ByVal objPollingGroup As PollingGroup)
    Sub SendOpenPollingMessageToBase(ByVal maxValidAnswerNumber As Integer, ByVal pollID As String)
    Sub SendClosePollingMessageToBase()
End Interface
