' COM class factory for BaseSimple: CreateInstance rejects aggregation with CLASS_E_NOAGGREGATION,
' returns a fresh object's _BaseSimple interface when the requested ID is BaseSimple.ClassId,
' IDispatch or IUnknown, and throws E_NOINTERFACE otherwise.
Imports System.Runtime.InteropServices

Friend Class BaseSimpleClassFactory
	Implements IClassFactory

	Public Function CreateInstance(pUnkOuter As System.IntPtr, ByRef riid As System.Guid, <Out()> ByRef ppvObject As System.IntPtr) As Integer Implements IClassFactory.CreateInstance
		ppvObject = IntPtr.Zero
		If pUnkOuter <> IntPtr.Zero Then
			Marshal.ThrowExceptionForHR(&H80040110)
		End If

		If riid = New Guid(BaseSimple.ClassId) OrElse riid = New Guid("00020400-0000-0000-C000-000000000046") OrElse riid = New Guid("00000000-0000-0000-C000-000000000046") Then
			ppvObject = Marshal.GetComInterfaceForObject(New BaseSimple(), GetType(BaseSimple).GetInterface("_BaseSimple"))
		Else
			Marshal.ThrowExceptionForHR(&H80004002)
		End If

		Return 0
	End Function

	''' <summary>
	''' Does nothing with fLock; server lifetime rests on the locks each BaseSimple holds.
	''' </summary>
	Public Function LockServer(fLock As Boolean) As Integer Implements IClassFactory.LockServer
		Return 0
	End Function
End Class
