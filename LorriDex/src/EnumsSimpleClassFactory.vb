' COM class factory for EnumsSimple, which carries only nested enums; CreateInstance gives out a
' new instance's _EnumsSimple interface for EnumsSimple.ClassId, IDispatch or IUnknown and throws
' otherwise.
Imports System.Runtime.InteropServices

Friend Class EnumsSimpleClassFactory
	Implements IClassFactory

	Public Function CreateInstance(pUnkOuter As System.IntPtr, ByRef riid As System.Guid, <Out()> ByRef ppvObject As System.IntPtr) As Integer Implements IClassFactory.CreateInstance
		ppvObject = IntPtr.Zero
		If pUnkOuter <> IntPtr.Zero Then
			Marshal.ThrowExceptionForHR(&H80040110)
		End If

		If riid = New Guid(EnumsSimple.ClassId) OrElse riid = New Guid("00020400-0000-0000-C000-000000000046") OrElse riid = New Guid("00000000-0000-0000-C000-000000000046") Then
			ppvObject = Marshal.GetComInterfaceForObject(New EnumsSimple(), GetType(EnumsSimple).GetInterface("_EnumsSimple"))
		Else
			' 0x80004002 is E_NOINTERFACE; the exception carries this code back to the caller.
			Marshal.ThrowExceptionForHR(&H80004002)
		End If

		Return 0
	End Function

	Public Function LockServer(fLock As Boolean) As Integer Implements IClassFactory.LockServer
		Return 0
	End Function
End Class
