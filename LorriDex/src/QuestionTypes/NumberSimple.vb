' Holds the settings of a number-type question as a COM-visible object: start, number, modify and
' secrecy modes, plus Min, Max and DefaultN. Seven private fields carry the defaults, and
' properties read and write them without checking values. MarshallDataType copies all seven onto a
' new NorroDex.QuestionTypes.Number for use inside the assembly. The shared Register and
' Unregister routines hand the type to COMHelper during regasm.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Namespace QuestionTypes
<ComClass(NumberSimple.ClassId, NumberSimple.InterfaceId, NumberSimple.EventsId), ComVisible(True)>
Public Class [NumberSimple]
    Inherits ReferenceCountedObject


    ''' <summary>
    ''' ClassId, InterfaceId and EventsId feed the ComClass attribute and fix the COM identities of
    ''' this class and its generated interfaces. Once clients register against them, they must not
    ''' change.
    ''' </summary>
    Public Const ClassId As String = "1caa250f-0067-4e8d-8a04-bcc4c744abbe"

    Public Const InterfaceId As String = "0fb39e12-ef17-4e73-a802-cb244eaaa0ff"

    Public Const EventsId As String = "be7440c9-8e2e-4033-9f82-ec3094f1889f"

#Region "Class Members"

    ''' <summary>
    ''' Default modes for every new instance: StartAfresh, Numeric, Modifiable and Classified.
    ''' </summary>
    Private startModeObj As EnumsSimple.StartMode = EnumsSimple.StartMode.StartAfresh
    Private numberModeObj As EnumsSimple.NumberMode = EnumsSimple.NumberMode.Numeric
    Private modifyModeObj As EnumsSimple.ModifyMode = EnumsSimple.ModifyMode.Modifiable
    Private secracyModeObj As EnumsSimple.SecrecyMode = EnumsSimple.SecrecyMode.Classified
    ''' <summary>
    ''' The defaults give the range 1 to 9, with DefaultN 1 at its low end. The setters do not
    ''' enforce Min &lt;= DefaultN &lt;= Max, so, for example, Min 5 with Max 3 is stored as is.
    ''' </summary>
    Private minObj As Integer = 1
    Private maxObj As Integer = 9
    Private defaultNObj As Integer = 1

#End Region
    '''<exclude/>
    <ComRegisterFunction(), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shared Sub Register(ByVal t As Type)
        ' Runs during regasm registration. Failures are printed to the console and rethrown, so
        ' registration does not silently succeed.
        Try
            COMHelper.RegasmRegisterLocalServer(t)
        Catch e As Exception
            Console.WriteLine(e.Message)
            Throw e
        End Try
    End Sub

    '''<exclude/>
    <ComUnregisterFunction(), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shared Sub Unregister(ByVal t As Type)
        ' Unregistration counterpart, with the same print-and-rethrow handling.
        Try
            COMHelper.RegasmUnregisterLocalServer(t)
        Catch e As Exception
            Console.WriteLine(e.Message)
            Throw e
        End Try
    End Sub

#Region "UserCreatedCode"

    ''' <summary>
    ''' Friend conversion that copies every setting onto a new Number. A default instance passes Min
    ''' 1, Max 9, DefaultN 1 and the four default modes.
    ''' </summary>
    Friend Function MarshallDataType() As NorroDex.QuestionTypes.Number

        Dim retItem As New NorroDex.QuestionTypes.Number

        retItem.DefaultN = Me.DefaultN
        retItem.Max = Me.Max
        retItem.Min = Me.Min
        retItem.ModifyMode = Me.ModifyMode
        retItem.NumberMode = Me.NumberMode
        retItem.SecracyMode = Me.SecracyMode
        retItem.StartMode = Me.StartMode

        Return retItem

    End Function

#End Region

    ' BEGIN_INTERFACE_PROPERTIES
    Public Property StartMode() As EnumsSimple.StartMode
        Get
            Return Me.startModeObj
        End Get
        Set(ByVal propValue As EnumsSimple.StartMode)
            Me.startModeObj = propValue
        End Set
    End Property

    Public Property NumberMode() As EnumsSimple.NumberMode
        Get
            Return Me.numberModeObj
        End Get
        Set(ByVal propValue As EnumsSimple.NumberMode)
            Me.numberModeObj = propValue
        End Set
    End Property

    Public Property ModifyMode() As EnumsSimple.ModifyMode
        Get
            Return Me.modifyModeObj
        End Get
        Set(ByVal propValue As EnumsSimple.ModifyMode)
            Me.modifyModeObj = propValue
        End Set
    End Property

    Public Property SecracyMode() As EnumsSimple.SecrecyMode
        Get
            Return Me.secracyModeObj
        End Get
        Set(ByVal propValue As EnumsSimple.SecrecyMode)
            Me.secracyModeObj = propValue
        End Set
    End Property

    Public Property Min() As Integer
        Get
            Return Me.minObj
        End Get
        Set(ByVal propValue As Integer)
            ' Min, Max and DefaultN each change independently. Adjusting one never moves the
            ' others, so callers changing the range must update DefaultN themselves.
            Me.minObj = propValue
        End Set
    End Property

    Public Property Max() As Integer
        Get
            Return Me.maxObj
        End Get
        Set(ByVal propValue As Integer)
            Me.maxObj = propValue
        End Set
    End Property

    Public Property DefaultN() As Integer
        Get
            Return Me.defaultNObj
        End Get
        Set(ByVal propValue As Integer)
            Me.defaultNObj = propValue
        End Set
    End Property
    ' END_INTERFACE_PROPERTIES

End Class
End Namespace
