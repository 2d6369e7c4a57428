' COM class factory for MelreTorPollIDSimple: each CreateInstance makes a new object and returns
' its _MelreTorPollIDSimple class interface, refusing aggregation first.
Imports System.Runtime.InteropServices

Friend Class MelreTorPollIDSimpleClassFactory
	Implements IClassFactory

	Public Function CreateInstance(pUnkOuter As System.IntPtr, ByRef riid As System.Guid, <Out()> ByRef ppvObject As System.IntPtr) As Integer Implements IClassFactory.CreateInstance
		' Cleared first so the out pointer is null on every failure path.
		ppvObject = IntPtr.Zero
		If pUnkOuter <> IntPtr.Zero Then
			Marshal.ThrowExceptionForHR(&H80040110)
		End If

		' Accepts MelreTorPollIDSimple.ClassId, IDispatch or IUnknown; anything else throws
		' E_NOINTERFACE.
		If riid = New Guid(MelreTorPollIDSimple.ClassId) OrElse riid = New Guid("00020400-0000-0000-C000-000000000046") OrElse riid = New Guid("00000000-0000-0000-C000-000000000046") Then
			ppvObject = Marshal.GetComInterfaceForObject(New MelreTorPollIDSimple(), GetType(MelreTorPollIDSimple).GetInterface("_MelreTorPollIDSimple"))
		Else
			Marshal.ThrowExceptionForHR(&H80004002)
		End If

		' Only reached when no exception was thrown.
		Return 0
	End Function

	''' <summary>
	''' Always succeeds and keeps no count of fLock.
	''' </summary>
	Public Function LockServer(fLock As Boolean) As Integer Implements IClassFactory.LockServer
		Return 0
	End Function
End Class
