Namespace QuestionTypes
Public Class SignIn
    Inherits Question

    ''' <summary>
    ''' Defaults to StartAfresh and PressKey, and both setters store whatever enum value they
    ''' receive.
    ''' </summary>
    Private startModeObj As Enums.StartMode = Enums.StartMode.StartAfresh
    Private signInModeObj As Enums.SignInMode = Enums.SignInMode.PressKey

    ''' <summary>
    ''' Forwards to the base constructor; the two defaults above are applied right after it returns.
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

    Public Property SignInMode() As Enums.SignInMode
        Get
            Return signInModeObj
        End Get
        Set(ByVal Value As Enums.SignInMode)
            signInModeObj = Value
        End Set
    End Property

End Class
End Namespace
