' Defines settings objects for each kind of question: choice, grade, message, number, rush answer,
' sequence, sign-in and true/false. Every class follows the same pattern: private fields with
' initial values, plain properties that read and write them with no checks, and a Friend
' MarshallDataType. That method copies every property into a new object of the same-named class
' under LorriDex.QuestionTypes. Set properties before marshalling, because the returned object is
' a separate copy that later changes here do not reach.
Namespace QuestionTypes
''' <summary>
''' Choice-question settings. A new instance starts as StartAfresh, LessEnabled.Allowed, Modifiable,
''' Classified and OptionsMode.Number, with MaxOption 1, OptionalN 1 and Options 9.
''' </summary>
Public Class ChoiceSimple
    ''' <summary>
    ''' Field initializers run on construction, so a new instance carries these values before any
    ''' property is set.
    ''' </summary>
    Private startModeObj As EnumsSimple.StartMode = EnumsSimple.StartMode.StartAfresh 'DefaultValue
    Private lessEnabledObj As EnumsSimple.LessEnabled = EnumsSimple.LessEnabled.Allowed
    Private modifyModeObj As LorriDex.EnumsSimple.ModifyMode = EnumsSimple.ModifyMode.Modifiable
    Private secracyModeObj As EnumsSimple.SecrecyMode = EnumsSimple.SecrecyMode.Classified
    Private optionModeObj As EnumsSimple.OptionsMode = EnumsSimple.OptionsMode.Number
    ''' <summary>
    ''' The three counts take any Integer, including zero or negatives, and are passed on unchanged.
    ''' Nothing here relates MaxOption or OptionalN to Options.
    ''' </summary>
    Private maxOptionObj As Integer = 1
    Private optionalNObj As Integer = 1
    Private optionsObj As Integer = 9

    Property StartMode As EnumsSimple.StartMode
        Get
            Return startModeObj
        End Get
        Set(value As EnumsSimple.StartMode)
            startModeObj = value
        End Set
    End Property
    Property lessEnabled As EnumsSimple.LessEnabled
        Get
            Return lessEnabledObj
        End Get
        Set(value As EnumsSimple.LessEnabled)
            lessEnabledObj = value
        End Set
    End Property
    Property ModifyMode As EnumsSimple.ModifyMode
        Get
            Return modifyModeObj
        End Get
        Set(value As EnumsSimple.ModifyMode)
            modifyModeObj = value
        End Set
    End Property
    Property SecracyMode As EnumsSimple.SecrecyMode
        Get
            Return secracyModeObj
        End Get
        Set(value As EnumsSimple.SecrecyMode)
            secracyModeObj = value
        End Set
    End Property
    Property OptionMode As EnumsSimple.OptionsMode
        Get
            Return optionModeObj
        End Get
        Set(value As EnumsSimple.OptionsMode)
            optionModeObj = value
        End Set
    End Property
    Property MaxOption As Integer
        Get
            Return maxOptionObj
        End Get
        Set(value As Integer)
            maxOptionObj = value
        End Set
    End Property
    Property OptionalN As Integer
        Get
            Return optionalNObj
        End Get
        Set(value As Integer)
            optionalNObj = value
        End Set
    End Property
    Property Options As Integer
        Get
            Return optionsObj
        End Get
        Set(value As Integer)
            optionsObj = value
        End Set
    End Property

    ''' <summary>
    ''' Copies all eight properties, so a property added to this class must also be added here, or
    ''' its value will not reach the LorriDex object.
    ''' </summary>
    Friend Function MarshallDataType() As LorriDex.QuestionTypes.ChoiceSimple
        Return New LorriDex.QuestionTypes.ChoiceSimple() With {.lessEnabled = Me.lessEnabled, .MaxOption = Me.MaxOption, .ModifyMode = Me.ModifyMode, .OptionalN = Me.OptionalN, .OptionMode = Me.OptionMode, .Options = Me.Options, .StartMode = Me.StartMode, .SecracyMode = Me.SecracyMode}
    End Function

End Class
''' <summary>
''' Grade-question settings, starting as StartAfresh, Modifiable and Classified with NumericalGrade
''' 9.
''' </summary>
Public Class GradeSimple
    Private startModeObj As EnumsSimple.StartMode = EnumsSimple.StartMode.StartAfresh 'DefaultValue
    Private modifyModeObj As LorriDex.EnumsSimple.ModifyMode = EnumsSimple.ModifyMode.Modifiable
    Private secracyModeObj As EnumsSimple.SecrecyMode = EnumsSimple.SecrecyMode.Classified
    ''' <summary>
    ''' Accepts any Integer, and no range is enforced before the value is copied to LorriDex.
    ''' </summary>
    Private numericalGradeObj As Integer = 9

    Property StartMode As EnumsSimple.StartMode
        Get
            Return startModeObj
        End Get
        Set(value As EnumsSimple.StartMode)
            startModeObj = value
        End Set
    End Property
    Property ModifyMode As EnumsSimple.ModifyMode
        Get
            Return modifyModeObj
        End Get
        Set(value As EnumsSimple.ModifyMode)
            modifyModeObj = value
        End Set
    End Property
    Property SecracyMode As EnumsSimple.SecrecyMode
        Get
            Return secracyModeObj
        End Get
        Set(value As EnumsSimple.SecrecyMode)
            secracyModeObj = value
        End Set
    End Property
    Property NumericalGrade As Integer
        Get
            Return numericalGradeObj
        End Get
        Set(value As Integer)
            numericalGradeObj = value
        End Set
    End Property



    ''' <summary>
    ''' Copies all four properties into a new LorriDex.QuestionTypes.GradeSimple.
    ''' </summary>
    Friend Function MarshallDataType() As LorriDex.QuestionTypes.GradeSimple
        Return New LorriDex.QuestionTypes.GradeSimple() With {.ModifyMode = Me.ModifyMode, .NumericalGrade = Me.NumericalGrade, .SecracyMode = Me.SecracyMode, .StartMode = Me.StartMode}
    End Function

End Class
''' <summary>
''' Message settings. Unlike the other classes it has no initial values, so StartMode starts at 0,
''' which is EnumsSimple.StartMode.Continues, and both strings start as Nothing.
''' </summary>
Public Class MessageSimple
    Private startModeObj As EnumsSimple.StartMode
    Private messgaeKeyIDObj As String
    Private messageTxtObj As String

    Public Property StartMode As EnumsSimple.StartMode
        Get
            Return startModeObj
        End Get
        Set(value As EnumsSimple.StartMode)
            startModeObj = value
        End Set
    End Property
    Public Property MessgaeKeyID As String
        Get
            Return messgaeKeyIDObj
        End Get
        Set(value As String)
            messgaeKeyIDObj = value
        End Set
    End Property
    Public Property MessageTxt As String
        Get
            Return messageTxtObj
        End Get
        Set(value As String)
            messageTxtObj = value
        End Set
    End Property


    ''' <summary>
    ''' Passes both strings unchanged, Nothing included, with no trimming or length check here.
    ''' </summary>
    Friend Function MarshallDataType() As LorriDex.QuestionTypes.MessageSimple
        Return New LorriDex.QuestionTypes.MessageSimple() With {.MessageTxt = Me.MessageTxt, .MessgaeKeyID = Me.MessgaeKeyID, .StartMode = Me.StartMode}
    End Function

End Class
''' <summary>
''' Number-question settings, starting as StartAfresh, NumberMode.Numeric, Modifiable and
''' Classified, with Min 1, Max 9 and DefaultN 1.
''' </summary>
Public Class NumberSimple
    Private startModeObj As EnumsSimple.StartMode = EnumsSimple.StartMode.StartAfresh 'DefaultValue
    Private numberModeObj As EnumsSimple.NumberMode = EnumsSimple.NumberMode.Numeric
    Private modifyModeObj As LorriDex.EnumsSimple.ModifyMode = EnumsSimple.ModifyMode.Modifiable
    Private secracyModeObj As EnumsSimple.SecrecyMode = EnumsSimple.SecrecyMode.Classified
    ''' <summary>
    ''' Each setter accepts any Integer on its own, so Min above Max, or DefaultN outside Min to
    ''' Max, is stored and marshalled as given. Nothing here keeps Min &lt;= DefaultN &lt;= Max.
    ''' </summary>
    Private minObj As Integer = 1
    Private maxObj As Integer = 9
    Private defaultNObj As Integer = 1

    Property StartMode As EnumsSimple.StartMode
        Get
            Return startModeObj
        End Get
        Set(value As EnumsSimple.StartMode)
            startModeObj = value
        End Set
    End Property
    Property NumberMode As EnumsSimple.NumberMode
        Get
            Return numberModeObj
        End Get
        Set(value As EnumsSimple.NumberMode)
            numberModeObj = value
        End Set
    End Property
    Property ModifyMode As EnumsSimple.ModifyMode
        Get
            Return modifyModeObj
        End Get
        Set(value As EnumsSimple.ModifyMode)
            modifyModeObj = value
        End Set
    End Property
    Property SecracyMode As EnumsSimple.SecrecyMode
        Get
            Return secracyModeObj
        End Get
        Set(value As EnumsSimple.SecrecyMode)
            secracyModeObj = value
        End Set
    End Property
    Property Min As Integer
        Get
            Return minObj
        End Get
        Set(value As Integer)
            minObj = value
        End Set
    End Property
    Property Max As Integer
        Get
            Return maxObj
        End Get
        Set(value As Integer)
            maxObj = value
        End Set
    End Property
    Property DefaultN As Integer
        Get
            Return defaultNObj
        End Get
        Set(value As Integer)
            defaultNObj = value
        End Set
    End Property

    ''' <summary>
    ''' Copies all seven properties into a new LorriDex object.
    ''' </summary>
    Friend Function MarshallDataType() As LorriDex.QuestionTypes.NumberSimple
        Return New LorriDex.QuestionTypes.NumberSimple() With {.DefaultN = Me.DefaultN, .Max = Me.Max, .Min = Me.Min, .ModifyMode = Me.ModifyMode, .NumberMode = Me.NumberMode, .SecracyMode = Me.SecracyMode, .StartMode = Me.StartMode}
    End Function

End Class
''' <summary>
''' Rush-answer settings, holding only a start mode that is initially StartAfresh.
''' </summary>
Public Class RushAnswerSimple
    Private startModeObj As EnumsSimple.StartMode = EnumsSimple.StartMode.StartAfresh 'DefaultValue

    Property StartMode As EnumsSimple.StartMode
        Get
            Return startModeObj
        End Get
        Set(value As EnumsSimple.StartMode)
            startModeObj = value
        End Set
    End Property

    ''' <summary>
    ''' Copies StartMode alone into a new LorriDex object.
    ''' </summary>
    Friend Function MarshallDataType() As LorriDex.QuestionTypes.RushAnswerSimple
        Return New LorriDex.QuestionTypes.RushAnswerSimple() With {.StartMode = Me.StartMode}
    End Function

End Class
''' <summary>
''' Sequence-question settings, starting as StartAfresh, LessEnabled.Allowed, Modifiable, Classified
''' and OptionsMode.Number, with OptionalN 9 and OptionalCount 1.
''' </summary>
Public Class SequenceSimple
    Private startModeObj As EnumsSimple.StartMode = EnumsSimple.StartMode.StartAfresh 'DefaultValue
    Private lessEnabledObj As EnumsSimple.LessEnabled = EnumsSimple.LessEnabled.Allowed
    Private modifyModeObj As EnumsSimple.ModifyMode = EnumsSimple.ModifyMode.Modifiable
    Private secracyModeObj As EnumsSimple.SecrecyMode = EnumsSimple.SecrecyMode.Classified
    Private optionModeObj As EnumsSimple.OptionsMode = EnumsSimple.OptionsMode.Number
    ''' <summary>
    ''' Here OptionalN starts at 9, whereas in ChoiceSimple it starts at 1. Equal property names
    ''' therefore do not share defaults across classes.
    ''' </summary>
    Private optionalNObj As Integer = 9
    Private optionalCountObj As Integer = 1

    Property StartMode As EnumsSimple.StartMode
        Get
            Return startModeObj
        End Get
        Set(value As EnumsSimple.StartMode)
            startModeObj = value
        End Set
    End Property
    Property lessEnabled As EnumsSimple.LessEnabled
        Get
            Return lessEnabledObj
        End Get
        Set(value As EnumsSimple.LessEnabled)
            lessEnabledObj = value
        End Set
    End Property
    Property ModifyMode As EnumsSimple.ModifyMode
        Get
            Return modifyModeObj
        End Get
        Set(value As EnumsSimple.ModifyMode)
            modifyModeObj = value
        End Set
    End Property
    Property SecracyMode As EnumsSimple.SecrecyMode
        Get
            Return secracyModeObj
        End Get
        Set(value As EnumsSimple.SecrecyMode)
            secracyModeObj = value
        End Set
    End Property
    Property OptionMode As EnumsSimple.OptionsMode
        Get
            Return optionModeObj
        End Get
        Set(value As EnumsSimple.OptionsMode)
            optionModeObj = value
        End Set
    End Property
    Property OptionalN As Integer
        Get
            Return optionalNObj
        End Get
        Set(value As Integer)
            optionalNObj = value
        End Set
    End Property
    Property OptionalCount As Integer
        Get
            Return optionalCountObj
        End Get
        Set(value As Integer)
            optionalCountObj = value
        End Set
    End Property

    ''' <summary>
    ''' Copies all seven properties into a new LorriDex object.
    ''' </summary>
    Friend Function MarshallDataType() As LorriDex.QuestionTypes.SequenceSimple
        Return New LorriDex.QuestionTypes.SequenceSimple() With {.lessEnabled = Me.lessEnabled, .ModifyMode = Me.ModifyMode, .OptionalCount = Me.OptionalCount, .OptionalN = Me.OptionalN, .OptionMode = Me.OptionMode, .SecracyMode = Me.SecracyMode, .StartMode = Me.StartMode}
    End Function

End Class
''' <summary>
''' Sign-in settings: a start mode and a SignInMode, initially StartAfresh and PressKey.
''' </summary>
Public Class SignInSimple
    Private startModeObj As EnumsSimple.StartMode = EnumsSimple.StartMode.StartAfresh 'DefaultValue
    Private signInModeObj As EnumsSimple.SignInMode = EnumsSimple.SignInMode.PressKey

    Property StartMode As EnumsSimple.StartMode
        Get
            Return startModeObj
        End Get
        Set(value As EnumsSimple.StartMode)
            startModeObj = value
        End Set
    End Property
    Property SignInMode As EnumsSimple.SignInMode
        Get
            Return signInModeObj
        End Get
        Set(value As EnumsSimple.SignInMode)
            signInModeObj = value
        End Set
    End Property


    ''' <summary>
    ''' Copies both properties into a new LorriDex object.
    ''' </summary>
    Friend Function MarshallDataType() As LorriDex.QuestionTypes.SignInSimple
        Return New LorriDex.QuestionTypes.SignInSimple() With {.SignInMode = Me.SignInMode, .StartMode = Me.StartMode}
    End Function
End Class
''' <summary>
''' True/false question settings, starting as StartAfresh, Modifiable, Classified and
''' TrueFalseMode.YesNo.
''' </summary>
Public Class TrueFalseSimple
    Private startModeObj As EnumsSimple.StartMode = EnumsSimple.StartMode.StartAfresh 'DefaultValue
    Private modifyModeObj As LorriDex.EnumsSimple.ModifyMode = EnumsSimple.ModifyMode.Modifiable
    Private secracyModeObj As EnumsSimple.SecrecyMode = EnumsSimple.SecrecyMode.Classified
    ''' <summary>
    ''' The initial value is YesNo (2), even though TrueFalse (1) is listed first and no member of
    ''' TrueFalseMode is 0.
    ''' </summary>
    Private trueFalseModeObj As EnumsSimple.TrueFalseMode = EnumsSimple.TrueFalseMode.YesNo

    Property StartMode As EnumsSimple.StartMode
        Get
            Return startModeObj
        End Get
        Set(value As EnumsSimple.StartMode)
            startModeObj = value
        End Set
    End Property
    Property ModifyMode As EnumsSimple.ModifyMode
        Get
            Return modifyModeObj
        End Get
        Set(value As EnumsSimple.ModifyMode)
            modifyModeObj = value
        End Set
    End Property
    Property SecracyMode As EnumsSimple.SecrecyMode
        Get
            Return secracyModeObj
        End Get
        Set(value As EnumsSimple.SecrecyMode)
            secracyModeObj = value
        End Set
    End Property
    Property TrueFalseMode As EnumsSimple.TrueFalseMode
        Get
            Return trueFalseModeObj
        End Get
        Set(value As EnumsSimple.TrueFalseMode)
            trueFalseModeObj = value
        End Set
    End Property


    ''' <summary>
    ''' Copies all four properties into a new LorriDex object.
    ''' </summary>
    Friend Function MarshallDataType() As LorriDex.QuestionTypes.TrueFalseSimple
        Return New LorriDex.QuestionTypes.TrueFalseSimple() With {.ModifyMode = Me.ModifyMode, .SecracyMode = Me.SecracyMode, .StartMode = Me.StartMode, .TrueFalseMode = Me.TrueFalseMode}
    End Function
End Class
End Namespace
