Imports System.Runtime.InteropServices
Imports System.Threading
Imports Microsoft.Win32

''' <summary>
''' IClassFactory, the standard COM interface through which the *ClassFactory classes hand out
''' the objects of this out-of-process server.
''' </summary>
<ComImport(), ComVisible(False), Guid("00000001-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IClassFactory
    <PreserveSig()>
    Function CreateInstance(pUnkOuter As IntPtr, ByRef riid As Guid, <Out()> ByRef ppvObject As IntPtr) As Integer
    <PreserveSig()>
    Function LockServer(fLock As Boolean) As Integer
End Interface

''' <summary>
''' The lock count of the COM server: every ReferenceCountedObject holds one lock while it lives.
''' Loaded in-process (as DraneTo does) the count only keeps track; there is no server to end.
''' </summary>
<ComVisible(False)>
Public NotInheritable Class ExeCOMServer
    Private Shared ReadOnly _instance As New ExeCOMServer
    Private _lockCount As Integer

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Instance As ExeCOMServer
        Get
            Return _instance
        End Get
    End Property

    Public ReadOnly Property LockCount As Integer
        Get
            Return _lockCount
        End Get
    End Property

    Public Function Lock() As Integer
        Return Interlocked.Increment(_lockCount)
    End Function

    Public Function Unlock() As Integer
        Return Interlocked.Decrement(_lockCount)
    End Function
End Class

''' <summary>
''' Registration of a class as a LocalServer32 COM class (called by the ComRegisterFunction and
''' ComUnregisterFunction methods when regasm runs): the class is served by this executable
''' instead of mscoree's in-process server.
''' </summary>
<ComVisible(False)>
Public NotInheritable Class COMHelper
    Public Shared Sub RegasmRegisterLocalServer(ByVal t As Type)
        Using keyCLSID As RegistryKey = Registry.ClassesRoot.OpenSubKey("CLSID\" & t.GUID.ToString("B"), True)
            keyCLSID.DeleteSubKeyTree("InprocServer32", False)
            Using subkey As RegistryKey = keyCLSID.CreateSubKey("LocalServer32")
                subkey.SetValue("", t.Assembly.Location, RegistryValueKind.String)
            End Using
        End Using
    End Sub

    Public Shared Sub RegasmUnregisterLocalServer(ByVal t As Type)
        Registry.ClassesRoot.DeleteSubKeyTree("CLSID\" & t.GUID.ToString("B"), False)
    End Sub
End Class
