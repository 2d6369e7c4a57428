' Declares MelreTorPollingSimple, a COM-visible class built like MelreTorPollIDSimple: no state,
' registration hooks, and a constructor whose base call takes a server lock that is released when
' the object is finalized.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

<ComClass(MelreTorPollingSimple.ClassId, MelreTorPollingSimple.InterfaceId, MelreTorPollingSimple.EventsId)>
<ComVisible(True)> _
Public Class MelreTorPollingSimple
	Inherits ReferenceCountedObject

	Public Const ClassId As String = "561f59b1-9361-4bc6-8dc6-54e9ede98a0f"
	Public Const InterfaceId As String = "92224242-6acc-4017-82d2-8fc81526f570"
	Public Const EventsId As String = "f0296059-9e74-45a5-9c10-2612393e0f0d"

#Region "Registration"
	<ComRegisterFunction(), EditorBrowsable(EditorBrowsableState.Never)>
	Public Shared Sub Register(ByVal t As Type)
		Try
			' Registration errors are echoed to the console and rethrown, so the registration tool
			' still sees the failure.
			COMHelper.RegasmRegisterLocalServer(t)
		Catch e As Exception
			Console.WriteLine(e.Message)
			Throw e
		End Try
	End Sub

	<EditorBrowsable(EditorBrowsableState.Never), ComUnregisterFunction()>
	Public Shared Sub Unregister(ByVal t As Type)
		Try
			COMHelper.RegasmUnregisterLocalServer(t)
		Catch e As Exception
			Console.WriteLine(e.Message)
			Throw e
		End Try
	End Sub
#End Region

#Region "Default Interface"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

End Class
