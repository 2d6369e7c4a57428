''' <summary>
''' One key-value string pair, listed in a sent notification's MetaData.
''' </summary>
Public Class NotificationMetaDataGetViewModel
    Public Property MetaDataKey As String
    Public Property MetaDataValue As String
End Class
