Imports System.ComponentModel
Imports NorroDex
Imports NorroDex.QuestionTypes

Namespace QuestionTypes
''' <summary>
''' The first ComClass argument and ClassId stay one value. ComClass produces
''' _TrueFalseSimple, the name TrueFalseSimpleClassFactory asks for.
''' </summary>
<ComClass("31446077-e818-42fe-b81e-274228860cde", "a771318f-3de9-4892-824a-21b22ce40ed8", "26a5af0f-d034-4dc4-8373-0a66278855d7")>
<Runtime.InteropServices.ComVisible(True)>
Public Class TrueFalseSimple : Inherits ReferenceCountedObject

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "31446077-e818-42fe-b81e-274228860cde"
    Public Const InterfaceId As String = "a771318f-3de9-4892-824a-21b22ce40ed8"
    Public Const EventsId As String = "26a5af0f-d034-4dc4-8373-0a66278855d7"
#End Region

#Region "COM Registration Function"
    <Runtime.InteropServices.ComRegisterFunction()>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>
    Public Shared Sub Register(ByVal t As Type)
        Try
            ' Rethrown after printing so regasm shows the cause and registration does not
            ' complete.
            COMHelper.RegasmRegisterLocalServer(t)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Throw ex
        End Try
    End Sub

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>
    <Runtime.InteropServices.ComUnregisterFunction()>
    Public Shared Sub Unregister(ByVal t As Type)
        Try
            COMHelper.RegasmUnregisterLocalServer(t)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Throw ex
        End Try
    End Sub
#End Region


    'Com forces default parameters to be true for all methods, hence, any parameters with default values set
    'will have to be created here
    'TrueFalse
    Private startModeObj As EnumsSimple.StartMode = EnumsSimple.StartMode.StartAfresh
    Private modifyModeObj As EnumsSimple.ModifyMode = EnumsSimple.ModifyMode.Modifiable
    Private secracyModeObj As EnumsSimple.SecrecyMode = EnumsSimple.SecrecyMode.Classified
    ''' <summary>
    ''' With no properties set, a TrueFalse is sent as StartAfresh, Modifiable, Classified and
    ''' YesNo.
    ''' </summary>
    Private trueFalseModeObj As EnumsSimple.TrueFalseMode = EnumsSimple.TrueFalseMode.YesNo

#Region "Data Marshalling"
    ''--class data marshalling

    Friend Function MarshallDataType() As TrueFalse
        ' A new TrueFalse is created on every call, and all four properties are copied into it. A
        ' property added here but not copied keeps its default on the TrueFalse side.
        Dim tf As New TrueFalse
        tf.ModifyMode = ModifyMode
        tf.SecracyMode = SecracyMode
        tf.StartMode = StartMode
        tf.TrueFalseMode = TrueFalseMode
        Return tf

    End Function

#End Region


    Public Property StartMode() As EnumsSimple.StartMode
        Get
            Return startModeObj
        End Get
        Set(ByVal value As EnumsSimple.StartMode)
            startModeObj = value
        End Set
    End Property


    Public Property ModifyMode() As EnumsSimple.ModifyMode
        Get
            Return modifyModeObj
        End Get
        Set(ByVal value As EnumsSimple.ModifyMode)
            modifyModeObj = value
        End Set
    End Property

    Public Property SecracyMode() As EnumsSimple.SecrecyMode
        Get
            Return secracyModeObj
        End Get
        Set(ByVal value As EnumsSimple.SecrecyMode)
            secracyModeObj = value
        End Set
    End Property


    ''' <summary>
    ''' These names are the COM interface, so renaming any property breaks clients bound to the old
    ''' name.
    ''' </summary>
    Public Property TrueFalseMode() As EnumsSimple.TrueFalseMode
        Get
            Return trueFalseModeObj
        End Get
        Set(ByVal value As EnumsSimple.TrueFalseMode)
            trueFalseModeObj = value
        End Set
    End Property


End Class
End Namespace
