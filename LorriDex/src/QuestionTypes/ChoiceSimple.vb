' Holds the settings of a choice-type question as a COM-visible object: start, less-enabled,
' modify, secrecy and option-display modes, plus three integer limits. The state sits in eight
' private fields with defaults. Pass-through properties reach those fields and store whatever they
' are given, with no range checks. MarshallDataType copies all eight onto a new
' NorroDex.QuestionTypes.Choice for use inside the assembly. ChoiceSimpleClassFactory creates a
' fresh default instance for each COM activation and returns its _ChoiceSimple interface.
' Registration is delegated to COMHelper's local-server routines.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Namespace QuestionTypes
<ComClass(ChoiceSimple.ClassId, ChoiceSimple.InterfaceId, ChoiceSimple.EventsId), ComVisible(True)>
Public Class [ChoiceSimple]
    Inherits ReferenceCountedObject


    ''' <summary>
    ''' ClassId is repeated as a literal in ChoiceSimpleClassFactory.CreateInstance. The two must
    ''' match, or a request for this CLSID as the IID is rejected.
    ''' </summary>
    Public Const ClassId As String = "3ffd735e-1217-4e6a-83a4-293058d7d7cb"

    ''' <summary>
    ''' InterfaceId and EventsId are the IDs ComClass gives the generated class interface and event
    ''' interface.
    ''' </summary>
    Public Const InterfaceId As String = "436efb76-990a-456d-b0f2-c350a1226af4"

    Public Const EventsId As String = "9a52cd67-7675-4b70-a510-9752ed801e54"

#Region "Class Members"

    ''' <summary>
    ''' Every new instance starts with these modes, including instances built by the class factory:
    ''' StartAfresh, Allowed, Modifiable, Classified and Number.
    ''' </summary>
    Private startModeObj As EnumsSimple.StartMode = EnumsSimple.StartMode.StartAfresh
    Private lessEnabledObj As EnumsSimple.LessEnabled = EnumsSimple.LessEnabled.Allowed
    Private modifyModeObj As EnumsSimple.ModifyMode = EnumsSimple.ModifyMode.Modifiable
    Private secracyModeObj As EnumsSimple.SecrecyMode = EnumsSimple.SecrecyMode.Classified
    Private optionModeObj As EnumsSimple.OptionsMode = EnumsSimple.OptionsMode.Number
    ''' <summary>
    ''' The three integers default to 1, 1 and 9, and nothing ties them together. A caller can set
    ''' MaxOption above Options, or OptionalN to zero or a negative number, and the object keeps the
    ''' value.
    ''' </summary>
    Private maxOptionObj As Integer = 1
    Private optionalNObj As Integer = 1
    Private optionsObj As Integer = 9

#End Region
    '''<exclude/>
    <ComRegisterFunction(), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shared Sub Register(ByVal t As Type)
        ' Runs during regasm registration. Errors are printed and rethrown, so the registration
        ' step fails visibly.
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
    ''' Friend conversion that copies all eight settings onto a new NorroDex.QuestionTypes.Choice.
    ''' For example, a default instance passes StartAfresh, Allowed, Modifiable, Classified, Number,
    ''' MaxOption 1, OptionalN 1 and Options 9.
    ''' </summary>
    Friend Function MarshallDataType() As NorroDex.QuestionTypes.Choice

        Dim retItem As New NorroDex.QuestionTypes.Choice

        ' The lowercase spelling lessEnabled still binds, because VB resolves names without regard
        ' to case.
        retItem.lessEnabled = Me.lessEnabled
        retItem.MaxOption = Me.MaxOption
        retItem.ModifyMode = Me.ModifyMode
        retItem.OptionalN = Me.OptionalN
        retItem.OptionMode = Me.OptionMode
        retItem.Options = Me.Options
        retItem.StartMode = Me.StartMode
        retItem.SecracyMode = Me.SecracyMode

        Return retItem

    End Function

#End Region

    ' BEGIN_INTERFACE_PROPERTIES
    Public Property [StartMode]() As EnumsSimple.StartMode
        Get
            Return Me.startModeObj
        End Get
        Set(ByVal propValue As EnumsSimple.StartMode)
            ' Setters store the value as given. An enum value outside the declared members is kept
            ' too, since VB does not check enum ranges on assignment.
            Me.startModeObj = propValue
        End Set
    End Property

    Public Property lessEnabled() As EnumsSimple.LessEnabled
        Get
            Return Me.lessEnabledObj
        End Get
        Set(ByVal propValue As EnumsSimple.LessEnabled)
            Me.lessEnabledObj = propValue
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

    Public Property OptionMode() As EnumsSimple.OptionsMode
        Get
            Return Me.optionModeObj
        End Get
        Set(ByVal propValue As EnumsSimple.OptionsMode)
            Me.optionModeObj = propValue
        End Set
    End Property

    ''' <summary>
    ''' MaxOption, OptionalN and Options accept any Integer, so callers must keep them consistent
    ''' with one another.
    ''' </summary>
    Public Property MaxOption() As Integer
        Get
            Return Me.maxOptionObj
        End Get
        Set(ByVal propValue As Integer)
            Me.maxOptionObj = propValue
        End Set
    End Property

    Public Property OptionalN() As Integer
        Get
            Return Me.optionalNObj
        End Get
        Set(ByVal propValue As Integer)
            Me.optionalNObj = propValue
        End Set
    End Property

    Public Property Options() As Integer
        Get
            Return Me.optionsObj
        End Get
        Set(ByVal propValue As Integer)
            Me.optionsObj = propValue
        End Set
    End Property
    ' END_INTERFACE_PROPERTIES

End Class

''' <summary>
''' Class creation support.
''' </summary>
Class ChoiceSimpleClassFactory
    Implements IClassFactory


    ''' <summary>
    ''' Creates instance of the coclass.
    ''' </summary>
    ''' <param name="pUnkOuter">This parameter must be null reference.</param>
    ''' <param name="riid">Identifier of the requested interface.</param>
    ''' <param name="ppvObject">Pointer that receives requested interface.</param>
    ''' <returns>The function returns zero if successful or error code in other case.</returns>
    ''' <remarks>This function is automatically called by system.</remarks>
    Public Function CreateInstance(ByVal pUnkOuter As IntPtr, ByRef riid As Guid, <Out()> ByRef ppvObject As IntPtr) As Integer Implements IClassFactory.CreateInstance
        ' Null the out pointer first, so it stays null if either throw below fires.
        ppvObject = System.IntPtr.Zero
        ' A non-null outer unknown asks for aggregation, and the factory refuses it by throwing a
        ' COM exception from that HRESULT.
        If (pUnkOuter <> System.IntPtr.Zero) Then
            Marshal.ThrowExceptionForHR(-2147221232)
        End If
        ' Only the ClassId literal and two fixed IIDs are accepted. Any other riid throws in the
        ' Else branch.
        If (riid = New Guid("3ffd735e-1217-4e6a-83a4-293058d7d7cb")) OrElse (riid = New Guid("00020400-0000-0000-C000-000000000046")) OrElse (riid = New Guid("00000000-0000-0000-C000-000000000046")) Then
            ' The _ChoiceSimple interface is found by name through reflection, so renaming the
            ' class breaks activation.
            ppvObject = Marshal.GetComInterfaceForObject(New ChoiceSimple(), GetType([ChoiceSimple]).GetInterface("_ChoiceSimple"))
        Else
            Marshal.ThrowExceptionForHR(-2147467262)
        End If
        ' 0 signals success. Errors leave this method as exceptions, never as return codes.
        Return 0
    End Function

    ''' <summary>
    ''' Increases or decreases server reference counter.
    ''' </summary>
    ''' <param name="fLock">If TRUE the function increases the server reference counter; if FALSE - decreases.</param>
    ''' <returns>The function returns zero if successful or error code in other case.</returns>
    ''' <remarks>This function is automatically called by system.</remarks>
    Public Function LockServer(ByVal fLock As Boolean) As Integer Implements IClassFactory.LockServer
        ' fLock is ignored and 0 is always returned.
        Return 0
    End Function

End Class
End Namespace
