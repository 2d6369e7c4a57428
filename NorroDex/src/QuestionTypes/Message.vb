Namespace QuestionTypes
Public Class Message
    Inherits Question

    ''' <summary>
    ''' Unlike the other question types, these fields have no initializers: StartMode holds the
    ''' enum's zero value and both strings are Nothing until set.
    ''' </summary>
    Private startModeObj As Enums.StartMode
    Private messgaeKeyIDObj As String
    Private messageTxtObj As String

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
    ''' Spelled MessgaeKeyID, so callers and any name-based binding must use that exact spelling.
    ''' </summary>
    Public Property MessgaeKeyID() As String
        Get
            Return messgaeKeyIDObj
        End Get
        Set(ByVal Value As String)
            messgaeKeyIDObj = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing rather than an empty string if it was never assigned.
    ''' </summary>
    Public Property MessageTxt() As String
        Get
            Return messageTxtObj
        End Get
        Set(ByVal Value As String)
            messageTxtObj = Value
        End Set
    End Property

End Class
End Namespace
