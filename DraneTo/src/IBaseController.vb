' Declares the contract a controller exposes for hardware bases that are addressed by port address
' or base ID. Through it, callers connect, enable and configure those bases, open and close
' polling sessions for several question types, and collect keypad responses as ResponseSimple
' lists or XML files. Being Friend, the interface is visible only inside its own assembly. Many
' Get and Request members are Subs that return nothing. The data they produce can therefore reach
' callers only through the events declared here or through other members.
#Region " Imports "
Imports LorriDex
#End Region
Friend Interface IBaseController
#Region " Events "
    ''' <summary>
    ''' pollingGroups is passed ByRef, so a handler can assign a different PollingGroupsSimple that
    ''' the raising code then sees in its own variable.
    ''' </summary>
    Event OnBaseProperties(ByVal portName As String, ByVal baseID As Long, ByVal baseAddress As Long, ByVal baseFirmwareMajor As Long, ByVal baseFirmwareMinor As Long, ByVal baseSerialNumber As String, ByVal pollingMode As Long, ByRef pollingGroups As PollingGroupsSimple)
    Event OnKeypadResponse(ByVal sessionID As String, ByVal portAddress As String, ByVal baseID As Long, ByVal baseAddress As Long, ByVal keypadAddress As Long, ByVal keypadSerialNumber As Long, ByVal timeStamp As Long, ByVal batteryLevel As Long, ByVal firmwareVersionMajor As Long, ByVal firmwareVersionMinor As Long, ByVal selectedOption As String)
    ''' <summary>
    ''' The two counts are reported separately, so callers can compare how many bases were detected
    ''' with how many ended up enabled.
    ''' </summary>
    Event HardwareInitializationComplete(ByVal numberOfEnabledBases As Integer, ByVal numberOfDetectedBases As Integer)
    Event OnBaseDisconnect(ByVal baseID As Long, ByVal baseSerial As String)
    Event BaseConfig(ByVal BaseID As Long, ByVal BaseChannel As Long, ByVal KeyIDMin As Long, ByVal KeyIDMax As Long, ByVal RFPower As Long)
    Event BasicFeature(ByVal baseID As Long, ByVal keyReportMode As Long, ByVal keyOffTime As Long, ByVal backLightMode As Long, ByVal buzzerMode As Long, ByVal commitMode As Long)
    Event MatchStatus(ByVal KeyID As Long, ByVal HModel As Long, ByVal HVer As Long, ByVal SVer As Long, ByVal HSerial As String)
    Event KeyConfig(ByVal KeyID As Long, ByVal OffTime As Long)
    Event KeyModelInfo(ByVal KeyID As Long, ByVal HModel As Long, ByVal HVer As Long, ByVal SVer As Long, ByVal HSerial As String)
#End Region
#Region " Declarations "
    Property LicenseFolderPath As String
    Property EnforceLicensing As Boolean
    ReadOnly Property HigherAppID As Integer
    ''' <summary>
    ''' ReadOnly stops callers from assigning a new list through the interface, but it says nothing
    ''' about whether the returned list can be modified.
    ''' </summary>
    ReadOnly Property ResponseList As List(Of ResponseSimple)
#End Region
#Region " Subs "
    Sub ConnectAllBases()
    Sub Connect(ByVal portAddress As String)
    Sub ConnectAllProVoteBases()
    ''' <summary>
    ''' Unlike the Connect Subs, this overload reports its outcome as a Boolean and also takes a key
    ''' ID range through minID and maxID.
    ''' </summary>
    Function ConnectEnjoy(ByVal deviceType As EnumsSimple.EnjoyDeviceType, ByVal portAddress As String, ByVal minID As Integer, ByVal maxID As Integer) As Boolean
    Sub ConnectAllMyVoteBases()
    Sub ConnectAllEnjoyBases()
    Sub DisconnectBase(ByVal portAddress As String)
    Sub DisconnectAllEnjoyBases()
    Sub DisconnectAllMyVoteBases()
    Sub DisconnectAllProVoteBases()
    Function EnableBase(ByVal portAddress As String) As Boolean
    Sub EnableAllBases()
    Sub EnableAllProVoteBases()
    Sub EnableAllMyVoteBases()
    Sub EnableAllEnjoyBases()
    Sub EnableAllEthernetBases()
    Sub DisableBase(ByVal portAddress As String)
    Sub DisableAllBases()
    Sub DisableAllProVoteBases()
    Sub DisableAllMyVoteBases()
    Sub DisableAllEnjoyBases()
    Sub DisableAllEthernetBases()
    Sub OpenPolling(ByVal pollID As String)
    ''' <summary>
    ''' The Sub overloads take a caller-supplied pollID, while the matching Function overloads below
    ''' take none and return a String instead. Overload resolution picks among them by the type of
    ''' the first argument.
    ''' </summary>
    Sub OpenPolling(ByVal maxResponseValue As Integer, ByVal pollID As String)
    Sub OpenPolling(ByVal Choice As LorriDex.QuestionTypes.ChoiceSimple, ByVal pollID As String)
    Sub OpenPolling(ByVal Grade As LorriDex.QuestionTypes.GradeSimple, ByVal pollID As String)
    Sub OpenPolling(ByVal RushAnswer As LorriDex.QuestionTypes.RushAnswerSimple, ByVal pollID As String)
    Sub OpenPolling(ByVal Sequence As LorriDex.QuestionTypes.SequenceSimple, ByVal pollID As String)
    Sub OpenPolling(ByVal SignIn As LorriDex.QuestionTypes.SignInSimple, ByVal pollID As String)
    Sub OpenPolling(ByVal Number As LorriDex.QuestionTypes.NumberSimple, ByVal pollID As String)
    Sub OpenPolling(ByVal Message As LorriDex.QuestionTypes.MessageSimple, ByVal pollID As String)
    Sub OpenPolling(ByVal TrueFalse As LorriDex.QuestionTypes.TrueFalseSimple, ByVal pollID As String)
    Function OpenPolling() As String
    Function OpenPolling(ByVal maxResponseValue As Integer) As String
    Function OpenPolling(ByVal Choice As LorriDex.QuestionTypes.ChoiceSimple) As String
    Function OpenPolling(ByVal Grade As LorriDex.QuestionTypes.GradeSimple) As String
    Function OpenPolling(ByVal RushAnswer As LorriDex.QuestionTypes.RushAnswerSimple) As String
    Function OpenPolling(ByVal Sequence As LorriDex.QuestionTypes.SequenceSimple) As String
    Function OpenPolling(ByVal SignIn As LorriDex.QuestionTypes.SignInSimple) As String
    Function OpenPolling(ByVal Number As LorriDex.QuestionTypes.NumberSimple) As String
    Function OpenPolling(ByVal Message As LorriDex.QuestionTypes.MessageSimple) As String
    Function OpenPolling(ByVal TrueFalse As LorriDex.QuestionTypes.TrueFalseSimple) As String
    ''' <summary>
    ''' Takes five flags, one for each hundred-wide range named by the parameters. The result is
    ''' typed Object, so callers must cast it before passing it on as a PollingGroupsSimple.
    ''' </summary>
    Function CreatePollingGroup(ByVal OneToHundred As Boolean, ByVal HundredOneToTwoHundred As Boolean, ByVal TwoHundredOneToThreeHundred As Boolean, ByVal ThreeHundredOneToFourHundred As Boolean, ByVal FourHundredOneToFiveHundred As Boolean) As Object
    Function GetPollingGroups(ByVal portAddress As String) As PollingGroupsSimple
    Sub SetPollingGroups(ByVal portAddress As String, ByVal pollingGroup As PollingGroupsSimple)
    ''' <summary>
    ''' The three WriteXML functions differ only in which responses they select, whether all of
    ''' them, one poll ID or those after the marker. Each reports its result as a Short rather than
    ''' throwing or returning a Boolean.
    ''' </summary>
    Function WriteXMLAllResponses(ByVal TargetXMLFile As String, ByVal OnlyMostRecentPerKeypad As Boolean) As Short
    Function WriteXMLAgainstPollID(ByVal TargetXMLFile As String, ByVal PollID As String, ByVal OnlyMostRecentPerKeypad As Boolean) As Short
    Function WriteXMLAfterMarker(ByVal TargetXMLFile As String, ByVal OnlyMostRecentPerKeypad As Boolean) As Short
    Function CanWriteXML() As Short
    Function GetResponses(ByVal OnlyMostRecentPerKeypad As Boolean) As List(Of ResponseSimple)
    Function GetResponses(ByVal OnlyMostRecentPerKeypad As Boolean, ByVal PollID As String) As List(Of ResponseSimple)
    ''' <summary>
    ''' This overload differs from the PollID overload only by the type of its second argument.
    ''' Passing a Boolean selects this one and passing a String selects the poll filter.
    ''' </summary>
    Function GetResponses(ByVal OnlyMostRecentPerKeypad As Boolean, ByVal SetMarker As Boolean) As List(Of ResponseSimple)
    Function GetResponsesAfterMarker(ByVal OnlyMostRecentPerKeypad As Boolean) As List(Of ResponseSimple)
    Function GetResponsesAgainstPollID(ByVal OnlyMostRecentPerKeypad As Boolean, ByVal PollID As String) As List(Of ResponseSimple)
    Sub SetResponseMarker()
    Function GetAllResponses(ByVal OnlyMostRecentPerKeypad As Boolean) As List(Of ResponseSimple)
    Sub ClearAllResponses()
    ''' <summary>
    ''' baseID and baseAddress are Strings here, while the events report them as Long. Both trailing
    ''' parameters are Optional, so callers may omit them.
    ''' </summary>
    Function SetBaseProperties(ByVal portAddress As String, ByVal baseID As String, Optional ByVal baseAddress As String = "", Optional ByVal rfPower As EnumsSimple.RFPower = EnumsSimple.RFPower.RF_Default) As Boolean
    Sub RequestBaseInformation(ByVal portAddress As String)
    ''' <summary>
    ''' The serial number comes back through the ByRef argument, and the Boolean result reports
    ''' success separately.
    ''' </summary>
    Function ReadDeviceSerialNumber(ByVal port As String, ByRef serialNumber As String, ByVal isDefault As Boolean) As Boolean
    Sub RequestAllBasesInformation()
    Function IsPollingOpened(ByVal portAddress As String) As Boolean
    Function GetBases(ByVal includeDisabledBases As Boolean) As List(Of BaseSimple)
    ''' <summary>
    ''' portAddress is ByRef, so an implementation may overwrite the caller's variable.
    ''' </summary>
    Function GetBaseType(ByRef portAddress As String) As EnumsSimple.BaseType
    Sub SetBasicFeature(ByVal portAddress As String, ByVal KeyReportMode As Long, ByVal KeyOffTime As Long, ByVal BackLightMode As Long, ByVal BuzzerMode As Long, ByVal CommitMode As Long)
    Sub GetConfig(ByVal portAddress As String)
    Sub KeypadRemoteOff(ByVal keypadID As Long)
    Sub GetBasicFeature(ByVal baseID As String)
    Function StartMatch(ByVal baseID As String) As Boolean
    Function StopMatch() As Boolean
    ''' <summary>
    ''' portAddress is Optional here, so callers may target a keypad without naming a port.
    ''' </summary>
    Function KeypadSetConfig(ByVal keyID As Long, ByVal offTime As Long, Optional ByVal portAddress As String = "") As Boolean
    Sub KeypadGetModelInfo()
    Function ResetDeviceSerialNumber(ByVal port As String) As Boolean
    Sub SetBaseMatchMode(ByVal baseID As Long, ByVal matchMode As EnumsSimple.BaseMatchMode, ByVal baseName As String)
    Sub GetBaseMatchMode(ByVal baseID As Long)
    Sub DisconnectAllBases()
    ''' <summary>
    ''' ParamArray lets callers pass any number of IDs, including none, as separate arguments or as
    ''' one array.
    ''' </summary>
    Sub SetAppID(ByVal ParamArray appIDs() As Integer)
    Sub SetLoggingDirectoryPath(ByVal path As String)
    Sub ClosePolling()
#End Region
End Interface
