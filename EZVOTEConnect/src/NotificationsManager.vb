''' <summary>
''' Keeps a local list of notifications pushed by a NotificationHubProxy and reports them to the
''' client through two events. Each incoming batch is filtered against notifications already held,
''' scanned for template-sync metadata that raises BlockTemplate, appended to the list, and then
''' reduced to a set that raises NotificationsReceived. Dismissing or marking action taken sends an
''' update through the proxy, except for action type -1, and removes the item locally. Connection
''' setup, retry and teardown are passed to the proxy.
''' </summary>
Public Class NotificationsManager

    Private NotificationHubProxy As NotificationHubProxy

    Public Event NotificationsReceived(ByVal notifications As List(Of SentNotificationDetailsGetViewModel))
    Public Event BlockTemplate(ByVal templateId As String)

    ''' <summary>
    ''' Shared by every method here; the Notifications property returns this same list, so callers
    ''' see and can change the live contents.
    ''' </summary>
    Private _Notifications As New List(Of SentNotificationDetailsGetViewModel)

    Public ReadOnly Property Notifications() As List(Of SentNotificationDetailsGetViewModel)
        Get
            Return _Notifications
        End Get
    End Property

    Public Sub New()
        NotificationHubProxy = New NotificationHubProxy

        ' Removing before adding keeps this handler subscribed at most once.
        RemoveHandler NotificationHubProxy.NotificationsReceived, AddressOf OnNotificationsReceived
        AddHandler NotificationHubProxy.NotificationsReceived, AddressOf OnNotificationsReceived
    End Sub

    Public Function GetNotification(ByVal notificationId As Integer) As SentNotificationDetailsGetViewModel
        ' First throws InvalidOperationException when no item has this SentNotificationId; note
        ' that duplicate checks elsewhere compare NotificationId instead.
        Return Notifications.First(Function(n) n.SentNotificationId = notificationId)
    End Function

    Public Sub EndConnection()
        ' The returned task is not awaited, so the list is cleared without waiting for the
        ' disconnect to finish.
        NotificationHubProxy.DisposeConnectionAsync()
        Notifications.Clear()
    End Sub

    Public Sub OnNotificationsReceived(newNotifications As List(Of SentNotificationDetailsGetViewModel))
        Dim i As Integer = 0
        ' The caller's list is modified in place, and i advances only when an item is kept,
        ' because Remove shifts later items down. Example: with 5 held and incoming ids [5,7,5],
        ' index 0 is removed giving [7,5], 7 is kept, then the second 5 is removed, leaving [7].
        While i < newNotifications.Count
            'You have already received this notification
            If Notifications.Any(Function(n) n.NotificationId = newNotifications.Item(i).NotificationId) Then
                newNotifications.Remove(newNotifications.Item(i))
            Else
                i += 1
            End If
        End While

        TakeActionOnNotificationMetadata(newNotifications)

        If newNotifications.Count > 0 Then
            ' This must run before AddRange, since afterwards every type from this batch would
            ' already be found in Notifications and be filtered out.
            Dim uniqueActionNotifications = GetDistinctActionNotifications(newNotifications)

            Notifications.AddRange(newNotifications)

            If uniqueActionNotifications.Count > 0 Then
                RaiseEvent NotificationsReceived(uniqueActionNotifications)
            End If
        End If
    End Sub

    Private Function GetDistinctActionNotifications(newNotifications As List(Of SentNotificationDetailsGetViewModel))
        Dim uniqueActionNotifications As New List(Of SentNotificationDetailsGetViewModel)
        For Each n In newNotifications
            ' Types below 2, including -1, always pass. Higher types pass once per type and only
            ' when that type is not already held. Example: types [3,3,1] with none held gives
            ' [3,1].
            If n.ActionTypeId < 2 Then
                uniqueActionNotifications.Add(n)
            Else
                'If this unique n.ActionTypeId is not already in Notifications and is not already in uniqueActionNotifications
                If (Not Notifications.Any(Function(m) n.ActionTypeId = m.ActionTypeId) AndAlso
                    Not uniqueActionNotifications.Any(Function(m) n.ActionTypeId = m.ActionTypeId)) Then
                    uniqueActionNotifications.Add(n)
                End If
            End If
        Next

        Return uniqueActionNotifications
    End Function

    Private Sub TakeActionOnNotificationMetadata(newNotifications As List(Of SentNotificationDetailsGetViewModel))
        For Each notification In newNotifications
            ' Only action type 2 with Message equal to "Template Sync Required" and a TemplateId
            ' entry raises BlockTemplate, passing the raw metadata string.
            If notification.ActionTypeId = 2 AndAlso notification.MetaData IsNot Nothing AndAlso notification.MetaData.Any Then
                Dim message = notification.MetaData.FirstOrDefault(Function(data) data.MetaDataKey = "Message")
                If message IsNot Nothing AndAlso Not String.IsNullOrEmpty(message.MetaDataValue) Then
                    If message.MetaDataValue = "Template Sync Required" Then
                        'Find the template.id and block on the client for that id
                        Dim templateIdData = notification.MetaData.FirstOrDefault(Function(data) data.MetaDataKey = "TemplateId")
                        If templateIdData IsNot Nothing Then
                            RaiseEvent BlockTemplate(templateIdData.MetaDataValue)
                        End If
                    End If
                End If

            End If
        Next
    End Sub

    'note: Async sub is acceptable here; No need to return anything. 
    Public Async Sub DismissNotification(ByVal notificationId As Integer)
        ' Throws if the id is unknown; as an Async Sub, the exception cannot be caught by the
        ' caller.
        Dim notification = GetNotification(notificationId)

        'MetaData Notifications are not dismissable 
        If notification.ActionTypeId <> -1 Then
            Dim notificationDto = New SentNotificationUpdateViewModel With {.SentNotificationId = notificationId,
                                                                            .HasActionTaken = notification.HasActionTaken,
                                                                            .NotificationSubscriptionAssociationId = notification.NotificationSubscriptionAssociationId,
                                                                            .DismissCount = notification.DismissCount + 1}

            Await NotificationHubProxy.UpdateNotificationStateAsync(notificationDto)
        End If

        Notifications.Remove(notification)
    End Sub

    'note: Async sub is acceptable here; No need to return anything. 
    Public Async Sub SetNotificationActionTaken(actionTypeId As Integer)
        ' ToList takes a snapshot, because the loop removes from Notifications, and enumerating a
        ' live query over a list being changed throws.
        Dim actionTypeNotifications = Notifications.Where(Function(n) n.ActionTypeId = actionTypeId).ToList()

        For Each notification In actionTypeNotifications
            If notification.ActionTypeId <> -1 Then
                Dim notificationDto = New SentNotificationUpdateViewModel With {.SentNotificationId = notification.SentNotificationId,
                                                                                .HasActionTaken = True,
                                                                                .NotificationSubscriptionAssociationId = notification.NotificationSubscriptionAssociationId,
                                                                                .DismissCount = notification.DismissCount}
                ' Updates are awaited one at a time, in list order.
                Await NotificationHubProxy.UpdateNotificationStateAsync(notificationDto)
            End If

            Notifications.Remove(notification)
        Next
    End Sub

    'note: Async sub is acceptable here; No need to return anything. 
    Public Async Sub EstablishConnection(ByVal accessKey As String)
        ' As an Async Sub this returns at the first await, so callers cannot tell when the
        ' connection is ready.
        Await NotificationHubProxy.EstablishConnection(accessKey)
    End Sub

    Public Async Sub RetryConnection()
        Await NotificationHubProxy.RetryConnection()
    End Sub

End Class
