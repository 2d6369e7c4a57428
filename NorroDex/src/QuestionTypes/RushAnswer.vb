Namespace QuestionTypes
Public Class RushAnswer
    Inherits Question

    ''' <summary>
    ''' This is the only setting the type adds, and like the other question types it defaults to
    ''' StartAfresh before any setter runs.
    ''' </summary>
    Private startModeObj As Enums.StartMode = Enums.StartMode.StartAfresh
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

End Class
End Namespace
