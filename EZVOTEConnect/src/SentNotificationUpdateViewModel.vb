''' <summary>
''' Carries changes to a sent notification: its IDs, dismiss count, action-taken flag and device
''' UUID.
''' </summary>
Public Class SentNotificationUpdateViewModel
    Public Property SentNotificationId As Integer
    Public Property NotificationSubscriptionAssociationId As Integer
    Public Property DismissCount As Integer
    Public Property HasActionTaken As Boolean
    Public Property DeviceUUId As String
End Class
