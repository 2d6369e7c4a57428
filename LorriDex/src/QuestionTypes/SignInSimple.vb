Imports System.ComponentModel
Imports NorroDex
Imports NorroDex.QuestionTypes

Namespace QuestionTypes
''' <summary>
''' The first ComClass argument and ClassId have to match. ComClass generates
''' _SignInSimple, which SignInSimpleClassFactory requests by name.
''' </summary>
<ComClass("e2040423-ed3a-4dc4-bea9-853090f74700", "179be575-c50b-48c6-94c2-1d1ee1fa0096", "9600ac34-e917-4ff6-a750-af82f0f1113b")>
<Runtime.InteropServices.ComVisible(True)>
Public Class SignInSimple : Inherits ReferenceCountedObject

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "e2040423-ed3a-4dc4-bea9-853090f74700"
    Public Const InterfaceId As String = "179be575-c50b-48c6-94c2-1d1ee1fa0096"
    Public Const EventsId As String = "9600ac34-e917-4ff6-a750-af82f0f1113b"
#End Region

#Region "COM Registration Function"
    <Runtime.InteropServices.ComRegisterFunction()>
    <EditorBrowsableAttribute(EditorBrowsableState.Never)>
    Public Shared Sub Register(ByVal t As Type)
        Try
            ' The rethrow lets regasm fail and report this error after it is printed.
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
    Private startModeObj As EnumsSimple.StartMode = EnumsSimple.StartMode.StartAfresh
    ''' <summary>
    ''' If a client sets nothing, a SignIn goes out with StartAfresh and PressKey.
    ''' </summary>
    Private signInModeObj As EnumsSimple.SignInMode = EnumsSimple.SignInMode.PressKey

#Region "Data Marshalling"
    ''--class data marshalling
    Friend Function MarshallDataType() As SignIn
        ' A fresh SignIn on every call, so changes made to it later stay on that side only.
        Dim sign As New SignIn
        sign.SignInMode = SignInMode
        sign.StartMode = StartMode
        Return sign
    End Function
#End Region

    Public Property StartMode() As EnumsSimple.StartMode
        Get
            Return startModeObj
        End Get
        Set(ByVal value As EnumsSimple.StartMode)
            startModeObj = value
        End Set
    End Property

    ''' <summary>
    ''' The public property names are the COM member names. Renaming one breaks existing late-bound
    ''' callers.
    ''' </summary>
    Public Property SignInMode() As EnumsSimple.SignInMode
        Get
            Return signInModeObj
        End Get
        Set(ByVal value As EnumsSimple.SignInMode)
            signInModeObj = value
        End Set
    End Property


End Class
End Namespace
