' Plain holder pairing a member path with an ascending or descending sort order.
Imports System.ComponentModel

Public Class SortDescriptionModel
    Public Property SortMemberPath As String
    Public Property SortDirection As ListSortDirection
End Class
