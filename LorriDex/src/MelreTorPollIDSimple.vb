' Declares MelreTorPollIDSimple, a COM-visible class with no members of its own beyond
' registration hooks and a constructor. Creating one takes a server lock through
' ReferenceCountedObject, released only at finalization.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

<ComClass(MelreTorPollIDSimple.ClassId, MelreTorPollIDSimple.InterfaceId, MelreTorPollIDSimple.EventsId)>
<ComVisible(True)> _
Public Class MelreTorPollIDSimple
	Inherits ReferenceCountedObject

	Public Const ClassId As String = "51d429b9-2c0e-41c5-bbe5-9f11717d6456"
	Public Const InterfaceId As String = "bcebc05a-5352-4369-a372-72ae7e9cdfed"
	Public Const EventsId As String = "d2171582-63df-45e0-8860-51593a3f32f7"

#Region "Registration"
	<ComRegisterFunction(), EditorBrowsable(EditorBrowsableState.Never)>
	Public Shared Sub Register(ByVal t As Type)
		Try
			' Printing then rethrowing keeps registration failing while still showing the message.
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
    ''' <summary>
    ''' The base constructor call takes the server lock.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

End Class
