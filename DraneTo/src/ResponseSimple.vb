' Holds one keypad response (its value, keypad serial, keypad ID and timestamp) and converts lists
' of LorriDex.ResponseSimple into lists of this class. ConvertToResponseSimple copies the four
' fields of each source item into a new instance. The properties store values as given, so the
' result is a detached copy.
Imports System.Runtime.InteropServices

Public Class ResponseSimple
    Private _responseValue As String
    Private _keypadSerial As String
    Private _timestamp As Long
    Private _keypadID As Integer

    ''' <summary>
    ''' Keeps source order and returns an empty list for an empty input, while a Nothing list makes
    ''' the For Each throw NullReferenceException. The ByRef list is read and never reassigned.
    ''' </summary>
    Friend Shared Function ConvertToResponseSimple(ByRef lstResponse As List(Of LorriDex.ResponseSimple)) As List(Of ResponseSimple)
        Dim result As New List(Of ResponseSimple)
        Dim obj As ResponseSimple
        For Each objResponse As LorriDex.ResponseSimple In lstResponse
            obj = New ResponseSimple
            obj.KeypadID = objResponse.KeypadID
            obj.KeypadSerial = objResponse.KeypadSerial
            obj.ResponseValue = objResponse.ResponseValue
            obj.Timestamp = objResponse.Timestamp
            result.Add(obj)
        Next
        Return result
    End Function

    Property ResponseValue As String
        Get
            Return _responseValue
        End Get
        Set(value As String)
            _responseValue = value
        End Set
    End Property
    Property KeypadID As Integer
        Get
            Return _keypadID
        End Get
        Set(value As Integer)
            _keypadID = value
        End Set
    End Property
    Property KeypadSerial As String
        Get
            Return _keypadSerial
        End Get
        Set(value As String)
            Try
                _keypadSerial = value
            Catch
                _keypadSerial = ""
            End Try
        End Set
    End Property
    Property Timestamp As Long
        Get
            Return _timestamp
        End Get
        Set(value As Long)
            _timestamp = value
        End Set
    End Property

End Class
