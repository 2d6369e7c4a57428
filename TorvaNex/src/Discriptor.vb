''' <summary>
''' Pairs a name with a list of strings; Values starts as Nothing and the setter keeps the caller's
''' list reference, so outside edits to that list show through.
''' </summary>
Public Class Discriptor
    Private _name As String
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property
    Private _values As List(Of String)
    Public Property Values() As List(Of String)
        Get
            Return _values
        End Get
        Set(value As List(Of String))
            _values = value
        End Set
    End Property
End Class
