Imports System.ComponentModel
Imports NorroDex
Imports NorroDex.QuestionTypes

Namespace QuestionTypes
''' <summary>
''' Keep the first ComClass argument and ClassId equal. ComClass produces
''' _RushAnswerSimple, and RushAnswerSimpleClassFactory asks for that name.
''' </summary>
<ComClass("519002d0-6b6c-4999-970f-0cc26a185c52", "6090bc54-1228-4803-962e-06c5a2b88923", "8b864c1c-63ae-4e43-bd19-684f5ca63b51")>
<Runtime.InteropServices.ComVisible(True)>
Public Class RushAnswerSimple : Inherits ReferenceCountedObject


#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "519002d0-6b6c-4999-970f-0cc26a185c52"
    Public Const InterfaceId As String = "6090bc54-1228-4803-962e-06c5a2b88923"
    Public Const EventsId As String = "8b864c1c-63ae-4e43-bd19-684f5ca63b51"
#End Region

#Region "COM Registration Function"
    <Runtime.InteropServices.ComRegisterFunction()>
    <EditorBrowsableAttribute(EditorBrowsableState.Never)>
    Public Shared Sub Register(ByVal t As Type)
        Try
            ' Rethrown after printing so regasm fails visibly instead of finishing the run.
            COMHelper.RegasmRegisterLocalServer(t)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Throw ex
        End Try
    End Sub

    <EditorBrowsableAttribute(EditorBrowsableState.Never)>
    <Runtime.InteropServices.ComUnregisterFunction()>
    Public Shared Sub Unregister(ByVal t As Type)
        Try
            COMHelper.RegasmUnregisterLocalServer(t)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Throw ex
        End Try
    End Sub
#End Region


    'Com forces default parameters to be true for all methods, hence, any parameters with default values set
    'will have to be created here

    'RushAnswer
    Private startModeObj As EnumsSimple.StartMode = EnumsSimple.StartMode.StartAfresh


#Region "Data Marshalling"
    ''--class data marshalling

    Friend Function MarshallDataType() As RushAnswer
        ' A new RushAnswer is built on every call, so later edits to it never flow back here. If
        ' StartMode was never set, StartAfresh is sent.
        Dim rush As New RushAnswer
        rush.StartMode = StartMode
        Return rush
    End Function

#End Region


    ''' <summary>
    ''' Property names make up the COM interface. Renaming one breaks clients that bind to the old
    ''' name.
    ''' </summary>
    Public Property StartMode() As EnumsSimple.StartMode
        Get
            Return startModeObj
        End Get
        Set(ByVal value As EnumsSimple.StartMode)
            startModeObj = value
        End Set
    End Property

End Class
End Namespace
