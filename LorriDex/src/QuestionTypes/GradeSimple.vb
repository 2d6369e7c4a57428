Imports System.ComponentModel
Imports System.Runtime.InteropServices
Namespace QuestionTypes
''' <summary>
''' These GUIDs are the class's COM identity, and ClassId is repeated as a literal in
''' GradeSimpleClassFactory.CreateInstance.
''' </summary>
<ComClass(GradeSimple.ClassId, GradeSimple.InterfaceId, GradeSimple.EventsId), ComVisible(True)>
Public Class [GradeSimple]
    Inherits ReferenceCountedObject


    Public Const ClassId As String = "cc87fc77-6367-40fa-a924-536e7b2ed93f"

    Public Const InterfaceId As String = "f604798f-84c0-46ae-a297-015787cfa380"

    Public Const EventsId As String = "7b3b74c6-c671-4ee5-bb3b-64e08f324581"

#Region "Class Members"

    ''' <summary>
    ''' A new Grade question starts with NumericalGrade 9 and the same mode defaults as Choice and
    ''' Number.
    ''' </summary>
    Private startModeObj As EnumsSimple.StartMode = EnumsSimple.StartMode.StartAfresh
    Private modifyModeObj As EnumsSimple.ModifyMode = EnumsSimple.ModifyMode.Modifiable
    Private secracyModeObj As EnumsSimple.SecrecyMode = EnumsSimple.SecrecyMode.Classified
    ''' <summary>
    ''' The setter accepts any Integer, zero and negatives included.
    ''' </summary>
    Private numericalGradeObj As Integer = 9

#End Region
    '''<exclude/>
    <ComRegisterFunction(), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shared Sub Register(ByVal t As Type)
        ' Failures are printed and rethrown, so regasm does not report a successful registration.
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
        Try
            COMHelper.RegasmUnregisterLocalServer(t)
        Catch e As Exception
            Console.WriteLine(e.Message)
            Throw e
        End Try
    End Sub

#Region "UserCreatedCode"

    ''' <summary>
    ''' This is a field-by-field copy into a new API Grade. The order of the assignments does not
    ''' matter, since none reads another.
    ''' </summary>
    Friend Function MarshallDataType() As NorroDex.QuestionTypes.Grade

        Dim retItem As New NorroDex.QuestionTypes.Grade

        retItem.ModifyMode = Me.ModifyMode
        retItem.NumericalGrade = Me.NumericalGrade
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

    Public Property NumericalGrade() As Integer
        Get
            Return Me.numericalGradeObj
        End Get
        Set(ByVal propValue As Integer)
            Me.numericalGradeObj = propValue
        End Set
    End Property
    ' END_INTERFACE_PROPERTIES

End Class

''' <summary>
''' Class creation support.
''' </summary>
Class GradeSimpleClassFactory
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
        ppvObject = System.IntPtr.Zero
        ' Aggregation is refused by throwing, which is why pUnkOuter must be a null reference.
        If (pUnkOuter <> System.IntPtr.Zero) Then
            Marshal.ThrowExceptionForHR(-2147221232)
        End If
        ' The first GUID must stay equal to ClassId above, or clients asking for the class ID get
        ' the exception below.
        If (riid = New Guid("cc87fc77-6367-40fa-a924-536e7b2ed93f")) OrElse (riid = New Guid("00020400-0000-0000-C000-000000000046")) OrElse (riid = New Guid("00000000-0000-0000-C000-000000000046")) Then
            ' "_GradeSimple" must match the interface ComClass generates from the class name.
            ppvObject = Marshal.GetComInterfaceForObject(New GradeSimple(), GetType([GradeSimple]).GetInterface("_GradeSimple"))
        Else
            Marshal.ThrowExceptionForHR(-2147467262)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Increases or decreases server reference counter.
    ''' </summary>
    ''' <param name="fLock">If TRUE the function increases the server reference counter; if FALSE - decreases.</param>
    ''' <returns>The function returns zero if successful or error code in other case.</returns>
    ''' <remarks>This function is automatically called by system.</remarks>
    Public Function LockServer(ByVal fLock As Boolean) As Integer Implements IClassFactory.LockServer
        Return 0
    End Function

End Class
End Namespace
