Namespace QuestionTypes
Public Class TrueFalse
    Inherits Question

    ''' <summary>
    ''' The three shared settings default as they do in Choice, Grade and Number, and the answer
    ''' style defaults to YesNo.
    ''' </summary>
    Private startModeObj As Enums.StartMode = Enums.StartMode.StartAfresh
    Private modifyModeObj As Enums.ModifyMode = Enums.ModifyMode.Modifiable
    Private secracyModeObj As Enums.SecrecyMode = Enums.SecrecyMode.Classified
    ''' <summary>
    ''' Stored as given; nothing here limits which TrueFalseMode values are allowed.
    ''' </summary>
    Private trueFalseModeObj As Enums.TrueFalseMode = Enums.TrueFalseMode.YesNo

    ''' <summary>
    ''' Field initializers run after MyBase.New, so a new instance starts with the four defaults
    ''' above.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Property StartMode() As Enums.StartMode
        Get
            Return startModeObj
        End Get
        Set(ByVal Value As Enums.StartMode)
            startModeObj = Value
        End Set
    End Property

    Public Property ModifyMode() As Enums.ModifyMode
        Get
            Return modifyModeObj
        End Get
        Set(ByVal Value As Enums.ModifyMode)
            modifyModeObj = Value
        End Set
    End Property

    ''' <summary>
    ''' Spelled SecracyMode over an Enums.SecrecyMode value, so reflection or data binding by name
    ''' must use this spelling.
    ''' </summary>
    Public Property SecracyMode() As Enums.SecrecyMode
        Get
            Return secracyModeObj
        End Get
        Set(ByVal Value As Enums.SecrecyMode)
            secracyModeObj = Value
        End Set
    End Property

    Public Property TrueFalseMode() As Enums.TrueFalseMode
        Get
            Return trueFalseModeObj
        End Get
        Set(ByVal Value As Enums.TrueFalseMode)
            trueFalseModeObj = Value
        End Set
    End Property

End Class
End Namespace
