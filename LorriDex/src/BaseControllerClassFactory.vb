' COM class factory that builds BaseControllerSimple objects. CreateInstance refuses aggregation,
' hands back a new object's _BaseControllerSimple class interface for three accepted request IDs
' (including IDispatch and IUnknown), and throws for every other one; LockServer only reports
' success.
Imports System.Runtime.InteropServices

Friend Class BaseControllerClassFactory
	Implements IClassFactory

	Public Function CreateInstance(pUnkOuter As System.IntPtr, ByRef riid As System.Guid, <Out()> ByRef ppvObject As System.IntPtr) As Integer Implements IClassFactory.CreateInstance
		ppvObject = IntPtr.Zero
		If pUnkOuter <> IntPtr.Zero Then
			Marshal.ThrowExceptionForHR(&H80040110)
		End If

		If riid = New Guid("9b5a0579-4f03-4a48-8d29-79dbbdbd32a9") OrElse riid = New Guid("00020400-0000-0000-C000-000000000046") OrElse riid = New Guid("00000000-0000-0000-C000-000000000046") Then
			ppvObject = Marshal.GetComInterfaceForObject(New BaseControllerSimple(False, 20), GetType(BaseControllerSimple).GetInterface("_BaseControllerSimple"))
		Else
			Marshal.ThrowExceptionForHR(&H80004002)
		End If

		' Reached only on success; failures leave through the thrown exception.
		Return 0
	End Function

    Public Function LockServer(ByVal fLock As Boolean) As Integer Implements IClassFactory.LockServer
        Return 0
    End Function
End Class
