Imports System.ComponentModel
Imports NorroDex

''' <summary>
''' ComClass generates the _ResponseSimple interface, which ResponseSimpleClassFactory looks up by
''' that exact name. Renaming the class changes the generated name. The first ComClass argument
''' must match ClassId.
''' </summary>
<ComClass("a481a29a-921a-408c-a371-a39d81a754e5", "02f13362-490a-4089-9237-52c1a73424ac", "6916a605-c538-44aa-99ac-dc72246c41a1")>
<Runtime.InteropServices.ComVisible(True)>
Public Class ResponseSimple : Inherits ReferenceCountedObject

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "a481a29a-921a-408c-a371-a39d81a754e5"
    Public Const InterfaceId As String = "02f13362-490a-4089-9237-52c1a73424ac"
    Public Const EventsId As String = "6916a605-c538-44aa-99ac-dc72246c41a1"
#End Region

#Region "COM Registration Function"
    <Runtime.InteropServices.ComRegisterFunction()>
    <EditorBrowsableAttribute(EditorBrowsableState.Never)>
    Public Shared Sub Register(ByVal t As Type)
        Try
            ' Printed and then rethrown so regasm stops and shows why registration failed.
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


    ''--temporary variables
    Private _responseValue As String
    ''' <summary>
    ''' Until they are set, the string fields hold Nothing and the numeric fields hold 0.
    ''' </summary>
    Private _keypadSerial As String
    Private _timestamp As Long
    Private _keypadID As Integer



#Region "Data Marshalling"
    ''' <summary>
    ''' Produces one ResponseSimple per Response, in the same order. An empty list gives an empty
    ''' list, and a Nothing list throws at the For Each. The input list is only read and never
    ''' reassigned.
    ''' </summary>
    Friend Shared Function ConvertToResponseSimple(ByRef lstResponse As List(Of Response)) As List(Of ResponseSimple)
        '---this is used for data marshalling to response
        Dim lstRes As New List(Of ResponseSimple)
        Dim res As ResponseSimple
        For Each response As Response In lstResponse
            ' A new instance for every item, so no two result entries share state.
            res = New ResponseSimple
            res.KeypadID = response.KeypadID
            res.KeypadSerial = response.KeypadSerial
            res.ResponseValue = response.ResponseValue
            res.Timestamp = response.Timestamp
            lstRes.Add(res)
        Next
        Return lstRes
    End Function
#End Region


    'COM properties
    Public Property ResponseValue() As String
        Get
            Return _responseValue
        End Get
        Set(ByVal value As String)
            _responseValue = value
        End Set
    End Property

    Public Property KeypadID() As Integer
        Get
            Return _keypadID
        End Get
        Set(ByVal value As Integer)
            _keypadID = value
        End Set
    End Property

    Public Property KeypadSerial() As String
        Get
            Return _keypadSerial
        End Get
        Set(ByVal value As String)
            Try
                _keypadSerial = value
            Catch
                _keypadSerial = ""
            End Try
        End Set
    End Property


    Public Property Timestamp() As Long
        Get
            Return _timestamp
        End Get
        Set(ByVal value As Long)
            _timestamp = value
        End Set
    End Property

End Class
