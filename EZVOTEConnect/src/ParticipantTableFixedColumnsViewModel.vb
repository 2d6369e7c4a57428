''' <summary>
''' Public fields describe one fixed column, defaulting to an empty name, no checkbox and hidden.
''' </summary>
Public Class ParticipantTableFixedColumnsViewModel
    Public ColumnName As String = String.Empty
    Public IsCheckbox As Boolean = False
    Public IsVisible As Boolean = False
End Class
