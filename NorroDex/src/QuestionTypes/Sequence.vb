Namespace QuestionTypes
Public Class Sequence
    Inherits Question

    ''' <summary>
    ''' The first five defaults match Choice; the integers differ, with OptionalN at 9 here and
    ''' OptionalCount at 1, against Choice's OptionalN of 1.
    ''' </summary>
    Private startModeObj As Enums.StartMode = Enums.StartMode.StartAfresh
    Private lessEnabledObj As Enums.LessEnabled = Enums.LessEnabled.Allowed
    Private modifyModeObj As Enums.ModifyMode = Enums.ModifyMode.Modifiable
    Private secracyModeObj As Enums.SecrecyMode = Enums.SecrecyMode.Classified
    Private optionModeObj As Enums.OptionsMode = Enums.OptionsMode.Number
    ''' <summary>
    ''' Accepts any Integer, and no link to OptionalCount is enforced.
    ''' </summary>
    Private optionalNObj As Integer = 9
    Private optionalCountObj As Integer = 1

    ''' <summary>
    ''' Field initializers run right after MyBase.New returns, so every new instance starts with the
    ''' values above.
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

    ''' <summary>
    ''' The lower-case spelling is kept as declared; Visual Basic callers may write it in any case,
    ''' but case-sensitive lookup by name needs it exactly.
    ''' </summary>
    Public Property lessEnabled() As Enums.LessEnabled
        Get
            Return lessEnabledObj
        End Get
        Set(ByVal Value As Enums.LessEnabled)
            lessEnabledObj = Value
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

    Public Property SecracyMode() As Enums.SecrecyMode
        Get
            Return secracyModeObj
        End Get
        Set(ByVal Value As Enums.SecrecyMode)
            secracyModeObj = Value
        End Set
    End Property

    Public Property OptionMode() As Enums.OptionsMode
        Get
            Return optionModeObj
        End Get
        Set(ByVal Value As Enums.OptionsMode)
            optionModeObj = Value
        End Set
    End Property

    Public Property OptionalN() As Integer
        Get
            Return optionalNObj
        End Get
        Set(ByVal Value As Integer)
            optionalNObj = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 1. A value above OptionalN is accepted, because neither setter checks the other.
    ''' </summary>
    Public Property OptionalCount() As Integer
        Get
            Return optionalCountObj
        End Get
        Set(ByVal Value As Integer)
            optionalCountObj = Value
        End Set
    End Property

End Class
End Namespace
