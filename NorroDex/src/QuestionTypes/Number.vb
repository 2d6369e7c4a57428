Namespace QuestionTypes
''' <summary>
''' No constructor is declared, so the implicit parameterless one calls the base constructor and
''' then applies these field defaults.
''' </summary>
Public Class Number
    Inherits Question

    Private startModeObj As Enums.StartMode = Enums.StartMode.StartAfresh
    ''' <summary>
    ''' NumberMode defaults to Numeric; the other three modes share their defaults with Choice and
    ''' Grade.
    ''' </summary>
    Private numberModeObj As Enums.NumberMode = Enums.NumberMode.Numeric
    Private modifyModeObj As Enums.ModifyMode = Enums.ModifyMode.Modifiable
    Private secracyModeObj As Enums.SecrecyMode = Enums.SecrecyMode.Classified
    ''' <summary>
    ''' The defaults are Min 1, Max 9 and DefaultN 1, so DefaultN starts at the lower bound.
    ''' </summary>
    Private minObj As Integer = 1
    Private maxObj As Integer = 9
    Private defaultNObj As Integer = 1

    Public Property StartMode() As Enums.StartMode
        Get
            Return startModeObj
        End Get
        Set(ByVal Value As Enums.StartMode)
            startModeObj = Value
        End Set
    End Property

    Public Property NumberMode() As Enums.NumberMode
        Get
            Return numberModeObj
        End Get
        Set(ByVal Value As Enums.NumberMode)
            numberModeObj = Value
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

    ''' <summary>
    ''' Min, Max and DefaultN are stored separately, so setting Min above Max, or DefaultN outside
    ''' the two, raises no error.
    ''' </summary>
    Public Property Min() As Integer
        Get
            Return minObj
        End Get
        Set(ByVal Value As Integer)
            minObj = Value
        End Set
    End Property

    Public Property Max() As Integer
        Get
            Return maxObj
        End Get
        Set(ByVal Value As Integer)
            maxObj = Value
        End Set
    End Property

    ''' <summary>
    ''' For example, after Min = 5 the defaults leave DefaultN at 1, below the new minimum, unless
    ''' it is also set.
    ''' </summary>
    Public Property DefaultN() As Integer
        Get
            Return defaultNObj
        End Get
        Set(ByVal Value As Integer)
            defaultNObj = Value
        End Set
    End Property

End Class
End Namespace
