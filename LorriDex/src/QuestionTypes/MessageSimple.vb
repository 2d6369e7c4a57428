Imports System.ComponentModel
Imports System.Runtime.InteropServices
Namespace QuestionTypes
''' <summary>
''' These are the COM identity of the class. The ClassId literal is repeated in the factory's
''' interface check.
''' </summary>
<ComClass(MessageSimple.ClassId, MessageSimple.InterfaceId, MessageSimple.EventsId), ComVisible(True)>
Public Class [MessageSimple]
    Inherits ReferenceCountedObject


    Public Const ClassId As String = "5f69d1f7-80b8-4898-b349-2b1170e2f569"

    Public Const InterfaceId As String = "17bf65a0-3167-46dd-ab15-e9e881ffb833"

    Public Const EventsId As String = "ef28f8ee-dd02-4fa0-b0a0-97803bf01280"

#Region "Class Members"

    ''' <summary>
    ''' Unlike the other question types, none of these fields is initialised. StartMode begins at
    ''' the enum's zero value and both strings begin as Nothing.
    ''' </summary>
    Private startModeObj As EnumsSimple.StartMode
    Private messgaeKeyIDObj As String
    Private messageTxtObj As String

#End Region
    '''<exclude/>
    <ComRegisterFunction(), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shared Sub Register(ByVal t As Type)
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
    ''' Strings never set by a client are passed to the API as Nothing, not as empty strings.
    ''' </summary>
    Friend Function MarshallDataType() As NorroDex.QuestionTypes.Message

        Dim retItem As New NorroDex.QuestionTypes.Message

        retItem.MessageTxt = Me.MessageTxt
        ' MessgaeKeyID is spelled this way on both sides. It is also the COM-visible member name,
        ' so renaming it changes what clients call.
        retItem.MessgaeKeyID = Me.MessgaeKeyID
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

    Public Property MessgaeKeyID() As String
        Get
            Return Me.messgaeKeyIDObj
        End Get
        Set(ByVal propValue As String)
            Me.messgaeKeyIDObj = propValue
        End Set
    End Property

    Public Property MessageTxt() As String
        Get
            Return Me.messageTxtObj
        End Get
        Set(ByVal propValue As String)
            Me.messageTxtObj = propValue
        End Set
    End Property
    ' END_INTERFACE_PROPERTIES

End Class

''' <summary>
''' Class creation support.
''' </summary>
Class MessageSimpleClassFactory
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
        ' Cleared up front so a thrown exception leaves the out pointer zero.
        ppvObject = System.IntPtr.Zero
        If (pUnkOuter <> System.IntPtr.Zero) Then
            Marshal.ThrowExceptionForHR(-2147221232)
        End If
        ' The first GUID must match ClassId. Any other ID throws below.
        If (riid = New Guid("5f69d1f7-80b8-4898-b349-2b1170e2f569")) OrElse (riid = New Guid("00020400-0000-0000-C000-000000000046")) OrElse (riid = New Guid("00000000-0000-0000-C000-000000000046")) Then
            ' The interface name must follow the class name as ComClass generates it.
            ppvObject = Marshal.GetComInterfaceForObject(New MessageSimple(), GetType([MessageSimple]).GetInterface("_MessageSimple"))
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
