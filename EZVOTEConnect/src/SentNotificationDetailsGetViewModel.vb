''' <summary>
''' Carries one sent notification's details: identifiers, title, message, action type, whether
''' action was taken, dismiss count, criticality, observer type and a list of key-value metadata
''' entries.
''' </summary>
Public Class SentNotificationDetailsGetViewModel
    Public Property SentNotificationId As Integer
    Public Property NotificationSubscriptionAssociationId As Integer
    Public Property Title As String
    Public Property Message As String
    Public Property ActionTypeId As Integer
    Public Property HasActionTaken As Boolean
    Public Property DismissCount As Integer
    Public Property IsCritical As Boolean
    Public Property NotificationObserverTypeId As Integer
    Public Property NotificationId As Integer

    Public Property MetaData As List(Of NotificationMetaDataGetViewModel)
End Class
