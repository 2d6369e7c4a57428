''' <summary>
''' Holds one cell's position and content: a row and column index plus an arbitrary Object value,
''' all set through the constructor and changeable afterwards through plain properties. No range
''' check is made, so negative or out-of-bounds indices are stored as given.
''' </summary>
Public Class CellData

    Private _Row As Integer
    Public Property Row() As Integer
        Get
            Return _Row
        End Get
        Set(ByVal value As Integer)
            _Row = value
        End Set
    End Property

    Private _Column As Integer
    Public Property Column() As Integer
        Get
            Return _Column
        End Get
        Set(ByVal value As Integer)
            _Column = value
        End Set
    End Property

    Private _Value As Object
    Public Property Value() As Object
        Get
            Return _Value
        End Get
        Set(ByVal value As Object)
            _Value = value
        End Set
    End Property

    Public Sub New(row As Integer, column As Integer, value As Object)
        Me.Row = row
        Me.Column = column
        Me.Value = value
    End Sub
End Class
