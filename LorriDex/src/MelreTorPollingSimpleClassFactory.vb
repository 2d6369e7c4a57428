' COM class factory for MelreTorPollingSimple, following the same steps as the other factories:
' refuse aggregation, accept MelreTorPollingSimple.ClassId, IDispatch or IUnknown, and hand back a
' new object's class interface.
Imports System.Runtime.InteropServices

Friend Class MelreTorPollingSimpleClassFactory
	Implements IClassFactory

	Public Function CreateInstance(pUnkOuter As System.IntPtr, ByRef riid As System.Guid, <Out()> ByRef ppvObject As System.IntPtr) As Integer Implements IClassFactory.CreateInstance
		ppvObject = IntPtr.Zero
		If pUnkOuter <> IntPtr.Zero Then
			Marshal.ThrowExceptionForHR(&H80040110)
		End If

		If riid = New Guid(MelreTorPollingSimple.ClassId) OrElse riid = New Guid("00020400-0000-0000-C000-000000000046") OrElse riid = New Guid("00000000-0000-0000-C000-000000000046") Then
			' _MelreTorPollingSimple is the class interface generated from the ComClass attribute.
			ppvObject = Marshal.GetComInterfaceForObject(New MelreTorPollingSimple(), GetType(MelreTorPollingSimple).GetInterface("_MelreTorPollingSimple"))
		Else
			Marshal.ThrowExceptionForHR(&H80004002)
		End If

		Return 0
	End Function

	Public Function LockServer(fLock As Boolean) As Integer Implements IClassFactory.LockServer
		Return 0
	End Function
End Class
