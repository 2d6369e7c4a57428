' Defines BaseSimple, a COM-visible data holder that mirrors five fields of NorroDex.Base, plus
' the ReferenceCountedObject base it shares with the other COM classes. Every instance takes a
' server lock in its base constructor and gives it back only when the garbage collector finalizes
' it, so objects that are live or not yet collected keep the server locked. Register and
' Unregister run during COM registration and rethrow any error after printing it.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports NorroDex


<ComVisible(False)> _
Public Class ReferenceCountedObject
	Public Sub New()
		' Paired with Unlock in Finalize; each constructed object adds exactly one lock.
		ExeCOMServer.Instance.Lock()
	End Sub
	Protected Overrides Sub Finalize()
		ExeCOMServer.Instance.Unlock()
		MyBase.Finalize()
	End Sub
End Class

<ComClass(BaseSimple.ClassId, BaseSimple.InterfaceId, BaseSimple.EventsId)>
<ComVisible(True)>
Public Class BaseSimple
	Inherits ReferenceCountedObject

	Public Const ClassId As String = "df693796-acc7-4819-a399-f1db42b00032"
	Public Const InterfaceId As String = "bcea746b-f429-478a-9f94-ea5a6bb8d97e"
	Public Const EventsId As String = "1d6bc725-7adf-4ac1-8fc1-97dee8e7cf90"

	Private _baseID As String
	Private _serialNumber As String
	Private _licensed As Boolean
	Private _isConnected As Boolean
	Private _isEnabled As Boolean


#Region "Registration"
	<ComRegisterFunction(), EditorBrowsable(EditorBrowsableState.Never)>
	Public Shared Sub Register(ByVal t As Type)
		Try
			' Any failure is printed and then rethrown, so registration still fails.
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

	''' <summary>
	''' Copies each entry field by field into a new BaseSimple, keeping list order; an empty list
	''' yields an empty list, and every copy takes its own server lock.
	''' </summary>
	Friend Shared Function ConvertToBaseSimple(ByRef lstResponse As List(Of NorroDex.Base)) _
	As List(Of BaseSimple)

		Dim lstBaseSimple As List(Of BaseSimple) = New List(Of BaseSimple)
		Dim baseSimple As BaseSimple
		For Each baseResponse As NorroDex.Base In lstResponse
			baseSimple = New BaseSimple
			baseSimple.BaseID = baseResponse.BaseID
			baseSimple.IsConnected = baseResponse.IsConnected
			baseSimple.IsEnabled = baseResponse.IsEnabled
			baseSimple.Licensed = baseResponse.Licensed
			baseSimple.SerialNumber = baseResponse.SerialNumber
			lstBaseSimple.Add(baseSimple)
		Next
		Return lstBaseSimple
	End Function

	Public Property BaseID As String
		Get
			Return _baseID
		End Get
		Set(value As String)
			_baseID = value
		End Set
	End Property

	Public Property SerialNumber As String
		Get
			Return _serialNumber
		End Get
		Set(value As String)
			_serialNumber = value
		End Set
	End Property

	Public Property Licensed As Boolean
		Get
			Return _licensed
		End Get
		Set(value As Boolean)
			_licensed = value
		End Set
	End Property

	Public Property IsConnected As Boolean
		Get
			Return _isConnected
		End Get
		Set(value As Boolean)
			_isConnected = value
		End Set
	End Property

	Public Property IsEnabled As Boolean
		Get
			Return _isEnabled
		End Get
		Set(value As Boolean)
			_isEnabled = value
		End Set
	End Property
#End Region

End Class
