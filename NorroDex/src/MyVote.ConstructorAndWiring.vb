Imports TorteNix
Imports NorroDex.Enums

''' <summary>
''' The rest of MyVote: its constructor, which creates the TorteNix objects and wires their events
''' to the handlers of MyVote.vb, the Ethernet (TCP/IP) connect, and the wiring of the KeyStatus
''' event of the question type in use.
''' </summary>
Partial Class MyVote

    Public Sub New(ByVal baseConnectionMode As MyVoteBaseType, ByVal baseID As String)
        _baseConnectionMode = baseConnectionMode
        _baseID = baseID
        _status = Enums.BaseStatus.Disconnected
        _voteList = New List(Of Response)
        connectedIDList = New List(Of String)
        enabledIDList = New List(Of String)
        responseList = New List(Of String)
        basePropertiesEventRaisedDic = New Dictionary(Of String, Boolean)
        _lstOfBaseKeypadIDRanges = New Dictionary(Of String, String)
        AddToList()

        _baseConnection = New BaseConnection
        _baseManage = New BaseManage
        _keypadManage = New KeypadManage
        _hardwareMonitor = New HardwareMonitor
        _baseManage.BaseConnection = _baseConnection
        _keypadManage.BaseConnection = _baseConnection
        _hardwareMonitor.Let_BaseConnection(_baseConnection)

        BaseConnectionDelegate = AddressOf BaseConnection_BaseOnLine
        BaseConfigDelegate = AddressOf BaseManage_BaseConfig
        BaseModelInfoDelegate = AddressOf BaseManage_BaseModelInfo
        BaseModelInfoExDelegate = AddressOf BaseManage_BaseModelInfoEx
        BasicFeatureDelegate = AddressOf BaseManage_BasicFeature
        MatchStatusDelegate = AddressOf BaseManage_MatchStatus
        BaseMatchModeDelegate = AddressOf BaseManage_MatchMode
        channelInterferenceDelegate = AddressOf BaseManage_ChannelInterference
        channelAutoChangeDelegate = AddressOf BaseManage_AutoChannelChange
        HardwareKeyStatusDelegate = AddressOf Hardware_KeyStatusHandler
        KeyConfigDelegate = AddressOf KeyManage_KeyConfig
        KeyModelInfoDelegate = AddressOf KeyManage_KeyModelInfo

        AddHandler _baseConnection.BaseOnLine, BaseConnectionDelegate
        AddBaseManageHandlers()
        AddHandler _baseManage.BaseSoftDog, AddressOf BaseManage_BaseSoftDog
        AddHandler _baseManage.ChannelEvaluate, AddressOf BaseManage_ChannelEvaluate
        AddHandler _baseManage.BaseIPAddress, AddressOf BaseManage_BaseIPAddress
        AddHandler _baseManage.BaseIPAddress, AddressOf IpAddressCaptured
        AddHandler _baseManage.BaseSubnetMask, AddressOf SubnetAddressCaptured
        AddHandler _baseManage.BaseGatewayAddress, AddressOf GatewayAddressCaptured
        AddHandler _keypadManage.KeyConfig, KeyConfigDelegate
        AddHandler _keypadManage.KeyModelInfo, KeyModelInfoDelegate
        AddHandler _keypadManage.KeyCommTest, AddressOf KeyManage_KeyCommTest
    End Sub

    ''' <summary>
    ''' Connects the MyVote bases reached over TCP/IP: the base IDs and their IP addresses (comma
    ''' separated, in the same order) go to the base connection, and each base that comes online
    ''' reports its model information as OnBaseProperties.
    ''' </summary>
    Public Sub ConnectEthernet(ByVal baseIds As String, ByVal baseIps As String)
        _baseConnectionMode = MyVoteBaseType.TCPIP
        _baseID = baseIds
        _baseIP = baseIps
        connectedIDList.Clear()
        basePropertiesEventRaisedDic.Clear()
        countZero = 0
        raiseOnBaseProperty = True
        Connect()
    End Sub

    Private Sub MyVote_ReopenBaseConnection() Handles Me.ReopenBaseConnection
        OpenBaseConnection()
    End Sub

    ''' <summary>
    ''' Forgets the question type in use (its KeyStatus handler is taken off) before another is set.
    ''' </summary>
    Private Sub ResetPreviousQuestionType(ByVal questionType As Enums.QuestionType)
        DisableQuestionType()
        previousQuestionType = currentQuestionType
        currentQuestionType = questionType
        _isQuestionTypeSet = False
    End Sub

    ''' <summary>
    ''' Puts the KeyStatus handler on the question object in use; votes reach the vote list only
    ''' through it. Called once per base that is enabled, so the handler is added only once.
    ''' </summary>
    Private Sub EnableQuestionType()
        If handlerAdded OrElse Not _isQuestionTypeSet Then Return
        Select Case currentQuestionType
            Case Enums.QuestionType.SignIn
                AddHandler signIn.KeyStatus, AddressOf SignIn_KeyStatus
            Case Enums.QuestionType.Choices
                AddHandler choices.KeyStatus, AddressOf Choices_KeyStatus
            Case Enums.QuestionType.TrueFalse
                AddHandler trueFalse.KeyStatus, AddressOf TrueFalse_KeyStatus
            Case Enums.QuestionType.Grade
                AddHandler grade.KeyStatus, AddressOf Grade_KeyStatus
            Case Enums.QuestionType.Sequence
                AddHandler sequence.KeyStatus, AddressOf Sequence_KeyStatus
            Case Enums.QuestionType.Number
                AddHandler number.KeyStatus, AddressOf Number_KeyStatus
            Case Enums.QuestionType.RushAnswer
                AddHandler rushAnswer.KeyStatus, AddressOf RushAnswer_KeyStatus
            Case Enums.QuestionType.Message
                AddHandler message.KeyStatus, AddressOf Message_KeyStatus
        End Select
        handlerAdded = True
    End Sub

    Private Sub DisableQuestionType()
        If Not handlerAdded Then Return
        Select Case currentQuestionType
            Case Enums.QuestionType.SignIn
                RemoveHandler signIn.KeyStatus, AddressOf SignIn_KeyStatus
            Case Enums.QuestionType.Choices
                RemoveHandler choices.KeyStatus, AddressOf Choices_KeyStatus
            Case Enums.QuestionType.TrueFalse
                RemoveHandler trueFalse.KeyStatus, AddressOf TrueFalse_KeyStatus
            Case Enums.QuestionType.Grade
                RemoveHandler grade.KeyStatus, AddressOf Grade_KeyStatus
            Case Enums.QuestionType.Sequence
                RemoveHandler sequence.KeyStatus, AddressOf Sequence_KeyStatus
            Case Enums.QuestionType.Number
                RemoveHandler number.KeyStatus, AddressOf Number_KeyStatus
            Case Enums.QuestionType.RushAnswer
                RemoveHandler rushAnswer.KeyStatus, AddressOf RushAnswer_KeyStatus
            Case Enums.QuestionType.Message
                RemoveHandler message.KeyStatus, AddressOf Message_KeyStatus
        End Select
        handlerAdded = False
    End Sub
End Class
