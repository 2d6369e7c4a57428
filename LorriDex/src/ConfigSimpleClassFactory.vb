' COM class factory for ConfigSimple. Each CreateInstance call makes a new object even though its
' properties are shared through NorroDex.Config, and it refuses aggregation and any ID other than
' ConfigSimple.ClassId, IDispatch or IUnknown.
Imports System.Runtime.InteropServices

Friend Class ConfigSimpleClassFactory
	Implements IClassFactory

	Public Function CreateInstance(pUnkOuter As System.IntPtr, ByRef riid As System.Guid, <Out()> ByRef ppvObject As System.IntPtr) As Integer Implements IClassFactory.CreateInstance
		ppvObject = IntPtr.Zero
		If pUnkOuter <> IntPtr.Zero Then
			' 0x80040110 is CLASS_E_NOAGGREGATION.
			Marshal.ThrowExceptionForHR(&H80040110)
		End If

		If riid = New Guid(ConfigSimple.ClassId) OrElse riid = New Guid("00020400-0000-0000-C000-000000000046") OrElse riid = New Guid("00000000-0000-0000-C000-000000000046") Then
			ppvObject = Marshal.GetComInterfaceForObject(New ConfigSimple(), GetType(ConfigSimple).GetInterface("_ConfigSimple"))
		Else
			Marshal.ThrowExceptionForHR(&H80004002)
		End If

		Return 0
	End Function

	Public Function LockServer(fLock As Boolean) As Integer Implements IClassFactory.LockServer
		Return 0
	End Function
End Class
