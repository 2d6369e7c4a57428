Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports NorroDex


<ComClass(ConfigSimple.ClassId, ConfigSimple.InterfaceId, ConfigSimple.EventsId)>
<ComVisible(True)> _
Public NotInheritable Class ConfigSimple
	Inherits ReferenceCountedObject

	Public Const ClassId As String = "deca9601-6f74-4789-a7d1-9d17543e7675"
	Public Const InterfaceId As String = "6adb7145-ae80-43eb-a395-14e51309e987"
	Public Const EventsId As String = "482c1ea8-c050-49a8-b2d8-5d296d1e5bd0"

	Private Shared _logDirectoryPath As String = System.IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.CodeBase)


#Region "Registration"
	<ComRegisterFunction(), EditorBrowsable(EditorBrowsableState.Never)>
	Public Shared Sub Register(ByVal t As Type)
		Try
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
    ''' Shared and backed by NorroDex.Config, so every instance and every caller in the process
    ''' reads and writes one value. The Target value is handed over unchanged, so its numbering must
    ''' match what the library expects.
    ''' </summary>
    Public Shared Property LogTarget As EnumsSimple.Target
        Get
            Return NorroDex.Config.LogTarget
        End Get
        Set(value As EnumsSimple.Target)
            NorroDex.Config.LogTarget = value
        End Set
    End Property

    ''' <summary>
    ''' The same process-wide state; the path is neither checked nor normalised here.
    ''' </summary>
    Public Shared Property LogDirectoryPath As String
        Get
            Return NorroDex.Config.LogDirectoryPath
        End Get
        Set(value As String)
            NorroDex.Config.LogDirectoryPath = value
        End Set
    End Property


#End Region

End Class
