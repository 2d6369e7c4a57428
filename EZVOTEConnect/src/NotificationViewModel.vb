''' <summary>
''' Plain record for one notification in the panel, holding stripped text and raw HTML; its
''' properties raise no change notifications.
''' </summary>
Public Class NotificationViewModel
    Public Property NotificationId As Integer
    Public Property Title As String
    Public Property Message As String
    Public Property HtmlMessage As String
    Public Property HasAction As Boolean
    Public Property ActionText As String
    Public Property ActionTypeId As Integer
    Public Property CreatedDate As DateTime
    Public Property IsDismissable As Boolean

End Class
