''' <summary>
''' Holds a snapshot of one base's ID, serial number, licence flag, and connected and enabled
''' states, built from LorriDex.BaseSimple items. The shared ConvertToBaseSimple creates one new
''' instance per source item and fills it through the properties. The properties store values as
''' given, with no checks.
''' </summary>
Public Class BaseSimple

    Private _baseID As String
    Private _serialNumber As String
    Private _licensed As Boolean
    Private _isConnected As Boolean
    Private _isEnabled As Boolean

    ''' <summary>
    ''' Returns a new list in source order, with one new BaseSimple per source item. An empty input
    ''' gives an empty list, and Nothing makes the For Each throw NullReferenceException. The ByRef
    ''' list is only read and never reassigned.
    ''' </summary>
    Friend Shared Function ConvertToBaseSimple(ByRef lstResponse As List(Of LorriDex.BaseSimple)) As List(Of BaseSimple)
        Dim result As New List(Of BaseSimple)
        Dim obj As BaseSimple
        For Each objResponse As LorriDex.BaseSimple In lstResponse
            obj = New BaseSimple
            obj.BaseID = objResponse.BaseID
            obj.IsConnected = objResponse.IsConnected
            obj.IsEnabled = objResponse.IsEnabled
            obj.Licensed = objResponse.Licensed
            obj.SerialNumber = objResponse.SerialNumber
            result.Add(obj)
        Next
        Return result
    End Function

    Property BaseID As String
        Get
            Return _baseID
        End Get
        Set(value As String)
            _baseID = value
        End Set
    End Property
    Property SerialNumber As String
        Get
            Return _serialNumber
        End Get
        Set(value As String)
            _serialNumber = value
        End Set
    End Property
    Property Licensed As Boolean
        Get
            Return _licensed
        End Get
        Set(value As Boolean)
            _licensed = value
        End Set
    End Property
    Property IsConnected As Boolean
        Get
            Return _isConnected
        End Get
        Set(value As Boolean)
            _isConnected = value
        End Set
    End Property
    Property IsEnabled As Boolean
        Get
            Return _isEnabled
        End Get
        Set(value As Boolean)
            _isEnabled = value
        End Set
    End Property
End Class
