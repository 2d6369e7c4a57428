' Exposes five independent Boolean flags, named for the ranges 1–100 through 401–500, as a
' COM-visible object whose class, interface and events IDs come from the constants passed to
' ComClass. The instance data lives only in the five private fields, which plain properties read
' and write. The two MarshallDataType overloads copy those flags to NorroDex.PollingGroup and
' back. The class factory below builds a fresh instance for each COM activation request and hands
' back its _PollingGroupsSimple interface. The shared Register and Unregister routines run during
' regasm registration.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
<ComClass(PollingGroupsSimple.ClassId, PollingGroupsSimple.InterfaceId, PollingGroupsSimple.EventsId), ComVisible(True)>
Public Class [PollingGroupsSimple]
    Inherits ReferenceCountedObject


    ''' <summary>
    ''' ClassId is the CLSID given to ComClass, and it is also repeated as a literal in
    ''' CreateInstance as one of the accepted IIDs. If you change it here, change that literal too,
    ''' or activation stops matching.
    ''' </summary>
    Public Const ClassId As String = "2e0ccced-8818-4621-9966-162ddc022625"

    ''' <summary>
    ''' InterfaceId and EventsId identify the generated class interface and event interface. Once
    ''' clients are registered against these IDs, they must stay fixed.
    ''' </summary>
    Public Const InterfaceId As String = "685c4733-c8fb-4fc6-869f-9cad2ce851d1"

    Public Const EventsId As String = "0611ca76-082f-495b-9f75-1acf31700229"

    ''' <summary>
    ''' All five flags start False. A new instance, including one made by the class factory, has
    ''' every range cleared until a caller sets it.
    ''' </summary>
    Private _OneToHundred As Boolean = False
    Private _HundredOneToTwoHundred As Boolean = False
    Private _TwoHundredOneToThreeHundred As Boolean = False
    Private _ThreeHundredOneToFourHundred As Boolean = False
    Private _FourHundredOneToFiveHundred As Boolean = False


    '''<exclude/>
    <ComRegisterFunction(), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shared Sub Register(ByVal t As Type)
        ' regasm calls this routine because of ComRegisterFunction. COMHelper receives the type to
        ' record it as a local server. Any failure is printed to the console and rethrown, so
        ' registration fails instead of appearing to succeed.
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
        ' This mirrors Register: it removes the local-server registration, and it prints and
        ' rethrows any failure.
        Try
            COMHelper.RegasmUnregisterLocalServer(t)
        Catch e As Exception
            Console.WriteLine(e.Message)
            Throw e
        End Try
    End Sub

#Region "UserCreatedCode"

    ''' <summary>
    ''' Builds a new NorroDex.PollingGroup and copies each of the five flags onto it by name.
    ''' Because the function is Friend, only code inside this assembly can obtain the internal type
    ''' this way.
    ''' </summary>
    Friend Function MarshallDataType() As NorroDex.PollingGroup

        Dim retItem As New NorroDex.PollingGroup

        retItem.FourHundredOneToFiveHundred = Me.FourHundredOneToFiveHundred
        retItem.HundredOneToTwoHundred = Me.HundredOneToTwoHundred
        retItem.OneToHundred = Me.OneToHundred
        retItem.ThreeHundredOneToFourHundred = Me.ThreeHundredOneToFourHundred
        retItem.TwoHundredOneToThreeHundred = Me.TwoHundredOneToThreeHundred

        Return retItem

    End Function

    ''' <summary>
    ''' Reverse conversion. apiObj is typed Object, so each property is looked up by name at run
    ''' time through late binding. Any object exposing these five names works, and a missing member
    ''' only fails when its line executes.
    ''' </summary>
    Public Shared Function MarshallDataType(ByVal apiObj As Object) As PollingGroupsSimple

        Dim retItem As New PollingGroupsSimple

        retItem.FourHundredOneToFiveHundred = apiObj.FourHundredOneToFiveHundred
        retItem.HundredOneToTwoHundred = apiObj.HundredOneToTwoHundred
        retItem.OneToHundred = apiObj.OneToHundred
        retItem.ThreeHundredOneToFourHundred = apiObj.ThreeHundredOneToFourHundred
        retItem.TwoHundredOneToThreeHundred = apiObj.TwoHundredOneToThreeHundred

        Return retItem

    End Function

#End Region

    ' BEGIN_INTERFACE_PROPERTIES
    Public Property OneToHundred() As Boolean
        Get
            Return Me._OneToHundred
        End Get
        Set(ByVal propVal As Boolean)
            Me._OneToHundred = propVal
        End Set
    End Property

    Public Property HundredOneToTwoHundred() As Boolean
        Get
            Return Me._HundredOneToTwoHundred
        End Get
        Set(ByVal propVal As Boolean)
            Me._HundredOneToTwoHundred = propVal
        End Set
    End Property

    Public Property TwoHundredOneToThreeHundred() As Boolean
        Get
            Return Me._TwoHundredOneToThreeHundred
        End Get
        Set(ByVal propVal As Boolean)
            Me._TwoHundredOneToThreeHundred = propVal
        End Set
    End Property

    Public Property ThreeHundredOneToFourHundred() As Boolean
        Get
            Return Me._ThreeHundredOneToFourHundred
        End Get
        Set(ByVal propVal As Boolean)
            Me._ThreeHundredOneToFourHundred = propVal
        End Set
    End Property

    Public Property FourHundredOneToFiveHundred() As Boolean
        Get
            Return Me._FourHundredOneToFiveHundred
        End Get
        Set(ByVal propVal As Boolean)
            Me._FourHundredOneToFiveHundred = propVal
        End Set
    End Property
    ' END_INTERFACE_PROPERTIES

End Class

''' <summary>
''' Class creation support.
''' </summary>
Class PollingGroupsSimpleClassFactory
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
        ' Clearing the out pointer first means the caller holds a null pointer whenever one of the
        ' throws below fires.
        ppvObject = System.IntPtr.Zero
        ' A non-null outer unknown is a request for aggregation, which this factory refuses by
        ' throwing a COM exception built from that HRESULT.
        If (pUnkOuter <> System.IntPtr.Zero) Then
            Marshal.ThrowExceptionForHR(-2147221232)
        End If
        ' Three identifiers are accepted: the class's own ClassId string and two fixed IIDs. Any
        ' other riid goes to the Else branch and throws.
        If (riid = New Guid("2e0ccced-8818-4621-9966-162ddc022625")) OrElse (riid = New Guid("00020400-0000-0000-C000-000000000046")) OrElse (riid = New Guid("00000000-0000-0000-C000-000000000046")) Then
            ' Every accepted request gets the same result: a new instance exposed through its
            ' _PollingGroupsSimple class interface. That interface is found by name through
            ' reflection, so renaming the class breaks this lookup.
            ppvObject = Marshal.GetComInterfaceForObject(New PollingGroupsSimple(), GetType([PollingGroupsSimple]).GetInterface("_PollingGroupsSimple"))
        Else
            Marshal.ThrowExceptionForHR(-2147467262)
        End If
        ' Success is reported as 0. Failures never reach this line; they surface as exceptions
        ' from ThrowExceptionForHR.
        Return 0
    End Function

    ''' <summary>
    ''' Increases or decreases server reference counter.
    ''' </summary>
    ''' <param name="fLock">If TRUE the function increases the server reference counter; if FALSE - decreases.</param>
    ''' <returns>The function returns zero if successful or error code in other case.</returns>
    ''' <remarks>This function is automatically called by system.</remarks>
    Public Function LockServer(ByVal fLock As Boolean) As Integer Implements IClassFactory.LockServer
        ' fLock is ignored and 0 is returned, so lock and unlock calls change no state here.
        Return 0
    End Function

End Class
