' Holds the settings of a sequence question as a COM-creatable object whose values a COM client
' sets one property at a time. Each property only stores into its backing field, and the field
' initializers supply the defaults a client gets when it sets nothing. MarshallDataType then
' copies the current values into a new Sequence for the library's own code.
' SequenceSimpleClassFactory creates instances and hands them out through the _SequenceSimple
' interface, while Register and Unregister run during COM registration of the assembly.
Imports System.ComponentModel
Imports NorroDex
Imports NorroDex.QuestionTypes

Namespace QuestionTypes
''' <summary>
''' The first ComClass argument and ClassId must hold the same value. ComClass generates
''' _SequenceSimple, the name SequenceSimpleClassFactory looks up.
''' </summary>
<ComClass("ae772e83-e01b-4fd4-a14d-bcfbae8c397f", "c23412d4-0448-4590-9454-054751caf317", "4f23b824-e135-49d4-b998-391642ee16e2")>
<Runtime.InteropServices.ComVisible(True)>
Public Class SequenceSimple : Inherits ReferenceCountedObject

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "ae772e83-e01b-4fd4-a14d-bcfbae8c397f"
    ''' <summary>
    ''' Matches the second ComClass argument, which ComClass uses as the Guid of the generated
    ''' _SequenceSimple interface; the third argument and EventsId likewise give the Guid of the
    ''' events interface.
    ''' </summary>
    Public Const InterfaceId As String = "c23412d4-0448-4590-9454-054751caf317"
    Public Const EventsId As String = "4f23b824-e135-49d4-b998-391642ee16e2"
#End Region

#Region "COM Registration Function"
    ''' <summary>
    ''' Called during COM registration with the type being registered; COMHelper does the local
    ''' server registration for that type.
    ''' </summary>
    <Runtime.InteropServices.ComRegisterFunction()>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>
    Public Shared Sub Register(ByVal t As Type)
        Try
            COMHelper.RegasmRegisterLocalServer(t)
        Catch ex As Exception
            ' Writing the message shows the cause in the registration tool's console output, and
            ' rethrowing makes the registration itself fail.
            Console.WriteLine(ex.Message)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of Register, run when the assembly is unregistered for COM.
    ''' </summary>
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

    'Sequence
    Private startModeObj As EnumsSimple.StartMode = EnumsSimple.StartMode.StartAfresh
    Private lessEnabledObj As EnumsSimple.LessEnabled = EnumsSimple.LessEnabled.Allowed
    Private modifyModeObj As EnumsSimple.ModifyMode = EnumsSimple.ModifyMode.Modifiable
    Private secracyModeObj As EnumsSimple.SecrecyMode = EnumsSimple.SecrecyMode.Classified
    Private optionModeObj As EnumsSimple.OptionsMode = EnumsSimple.OptionsMode.Number
    ''' <summary>
    ''' Plain integers with no range check, so whatever a client stores passes unchanged to the
    ''' Sequence built by MarshallDataType.
    ''' </summary>
    Private optionalNObj As Integer = 9
    Private optionalCountObj As Integer = 1


#Region "Data Marshalling"
    ' class data marshalling
    Friend Function MarshallDataType() As Sequence
        ' Returns a new Sequence on every call, filled from the seven public properties as they
        ' stand at that moment, so a client must set every property it wants before this runs.
        Dim sequence As New Sequence
        sequence.lessEnabled = lessEnabled
        sequence.ModifyMode = ModifyMode
        sequence.OptionalCount = OptionalCount
        sequence.OptionalN = OptionalN
        sequence.OptionMode = OptionMode
        sequence.SecracyMode = SecracyMode
        sequence.StartMode = StartMode
        Return sequence
    End Function

#End Region

    ''' <summary>
    ''' Each property below is a plain get and set over its field, with no validation or change
    ''' notification.
    ''' </summary>
    Public Property StartMode() As EnumsSimple.StartMode
        Get
            Return startModeObj
        End Get
        Set(ByVal value As EnumsSimple.StartMode)
            startModeObj = value
        End Set
    End Property

    Public Property lessEnabled() As EnumsSimple.LessEnabled
        Get
            Return lessEnabledObj
        End Get
        Set(ByVal value As EnumsSimple.LessEnabled)
            lessEnabledObj = value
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

    Public Property OptionMode() As EnumsSimple.OptionsMode
        Get
            Return optionModeObj
        End Get
        Set(ByVal value As EnumsSimple.OptionsMode)
            optionModeObj = value
        End Set
    End Property

    Public Property OptionalN() As Integer
        Get
            Return optionalNObj
        End Get
        Set(ByVal value As Integer)
            optionalNObj = value
        End Set
    End Property

    Public Property OptionalCount() As Integer
        Get
            Return optionalCountObj
        End Get
        Set(ByVal value As Integer)
            optionalCountObj = value
        End Set
    End Property

End Class
End Namespace
