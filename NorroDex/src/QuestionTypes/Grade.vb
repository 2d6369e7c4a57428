Namespace QuestionTypes
''' <summary>
''' No constructor is declared, so Visual Basic supplies a public parameterless one that calls the
''' base constructor and then applies the field defaults below.
''' </summary>
Public Class Grade
    Inherits Question

    ''' <summary>
    ''' These defaults match Choice and Number: StartAfresh, Modifiable and Classified.
    ''' </summary>
    Private startModeObj As Enums.StartMode = Enums.StartMode.StartAfresh
    Private modifyModeObj As Enums.ModifyMode = Enums.ModifyMode.Modifiable
    Private secracyModeObj As Enums.SecrecyMode = Enums.SecrecyMode.Classified
    ''' <summary>
    ''' Defaults to 9 and accepts any Integer, because the setter does no range check.
    ''' </summary>
    Private numericalGradeObj As Integer = 9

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
    ''' Named SecracyMode although its type is Enums.SecrecyMode, so binding by name needs this
    ''' spelling.
    ''' </summary>
    Public Property SecracyMode() As Enums.SecrecyMode
        Get
            Return secracyModeObj
        End Get
        Set(ByVal Value As Enums.SecrecyMode)
            secracyModeObj = Value
        End Set
    End Property

    Public Property NumericalGrade() As Integer
        Get
            Return numericalGradeObj
        End Get
        Set(ByVal Value As Integer)
            numericalGradeObj = Value
        End Set
    End Property

End Class
End Namespace
