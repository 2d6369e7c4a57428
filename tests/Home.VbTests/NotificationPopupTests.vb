''' <summary>
''' The notifications of the home window as its panel and popup drive them: the commands the
''' panel's items and the ShowNotification popup are bound to, through the home view model that
''' joins them to the notification manager.
''' </summary>
Public Class NotificationPopupTests

    ''' <summary>A notification as the hub sends it, and as the panel lists it (NotificationPanelViewModel.AddNotifications).</summary>
    Private Shared Function ReceiveTemplateSyncNotice(home As EZVOTEConnect.MainWindowViewModel) As EZVOTEConnect.NotificationViewModel
        ' The panel item below carries the sent id 7 rather than the notification id 70, and
        ' dismissal later matches on it.
        Dim sent As New EZVOTEConnect.SentNotificationDetailsGetViewModel With {.SentNotificationId = 7, .NotificationId = 70, .Title = "Templates changed",
                                                                               .Message = "<p>Sync your templates.</p>", .ActionTypeId = 2, .IsCritical = False}
        ' Added to both the manager's list and the panel's list so the dismiss test can check that
        ' both are emptied.
        home.NotificationsManager.Notifications.Add(sent)
        ' StripHTML gives the plain message while HtmlMessage keeps the markup; IsDismissable is
        ' true because the notice is not critical.
        Dim listed As New EZVOTEConnect.NotificationViewModel With {.Title = sent.Title, .Message = EZVOTEConnect.NotificationPanelViewModel.StripHTML(sent.Message),
                                                                    .HtmlMessage = sent.Message, .ActionTypeId = sent.ActionTypeId, .ActionText = "Sync Templates",
                                                                    .NotificationId = sent.SentNotificationId, .CreatedDate = Now, .IsDismissable = Not sent.IsCritical, .HasAction = True}
        home.NotificationPanelViewModel.Notifications.Add(listed)
        Return listed
    End Function

    <Fact>
    Public Sub PickingANotificationInThePanelOpensItInThePopup()
        Dim home As New EZVOTEConnect.MainWindowViewModel()
        Dim notice = ReceiveTemplateSyncNotice(home)
        Dim opened As New List(Of EZVOTEConnect.DorravoCloudVoteEnums.LongOperationType)
        ' Attached before the command runs so the popup request it raises is recorded.
        AddHandler home.ShowPopup, Sub(popup) opened.Add(popup)

        home.NotificationPanelViewModel.ShowNotificationCommand.Execute(notice)

        Assert.Same(notice, home.Notification)
        ' Assert.Single fails on zero or several popups and returns the one raised for comparison.
        Assert.Equal(EZVOTEConnect.DorravoCloudVoteEnums.LongOperationType.ViewNotification, Assert.Single(opened))
    End Sub

    <Fact>
    Public Sub DismissingFromThePopupClosesItAndDropsTheNotice()
        Dim home As New EZVOTEConnect.MainWindowViewModel()
        Dim notice = ReceiveTemplateSyncNotice(home)
        Dim closed As Integer = 0
        AddHandler home.HidePopup, Sub() closed += 1

        ' Passes 7, the SentNotificationId the panel item carries, not the NotificationId 70.
        home.DismissNotificationCommand.Execute(notice.NotificationId)

        Assert.Equal(1, closed)
        Assert.Empty(home.NotificationPanelViewModel.Notifications)
        Assert.Empty(home.NotificationsManager.Notifications)
    End Sub

    <Fact>
    Public Sub TheActionButtonsOfPanelAndPopupRunTheNoticesAction()
        Dim home As New EZVOTEConnect.MainWindowViewModel()
        Dim notice = ReceiveTemplateSyncNotice(home)
        Dim actions As New List(Of EZVOTEConnect.DorravoCloudVoteEnums.NotificationAction)
        AddHandler home.TakeAction, Sub(action) actions.Add(action)

        ' Both commands are given action type 2; each raises TakeAction once, as SyncTemplates
        ' according to the assertions below.
        home.NotificationPanelViewModel.TakeActionAgainstNotificationCommand.Execute(notice.ActionTypeId)
        home.TakeActionAgainstNotificationCommand.Execute(notice.ActionTypeId)

        Assert.Equal(2, actions.Count)
        Assert.All(actions, Sub(action) Assert.Equal(EZVOTEConnect.DorravoCloudVoteEnums.NotificationAction.SyncTemplates, action))
    End Sub

    <Fact>
    Public Sub ATemplateNoticeWhoseMetadataHasNoMessageIsStillKeptAndShown()
        ' A manager on its own, without the home view model, to test how it keeps incoming
        ' notices.
        Dim manager As New EZVOTEConnect.NotificationsManager()
        Dim shown As New List(Of EZVOTEConnect.SentNotificationDetailsGetViewModel)
        AddHandler manager.NotificationsReceived, Sub(notices) shown.AddRange(notices)
        ' The notice has no Message, and its only metadata entry is a TemplateId, so nothing
        ' carries message text.
        Dim sent As New EZVOTEConnect.SentNotificationDetailsGetViewModel With {.SentNotificationId = 8, .NotificationId = 80, .Title = "Templates changed", .ActionTypeId = 2,
                                                                               .MetaData = New List(Of EZVOTEConnect.NotificationMetaDataGetViewModel) From {New EZVOTEConnect.NotificationMetaDataGetViewModel With {.MetaDataKey = "TemplateId", .MetaDataValue = "12"}}}

        manager.OnNotificationsReceived(New List(Of EZVOTEConnect.SentNotificationDetailsGetViewModel) From {sent})

        ' Assert.Same shows that the very instance passed in is stored and raised, not a rebuilt
        ' copy.
        Assert.Same(sent, Assert.Single(manager.Notifications))
        Assert.Same(sent, Assert.Single(shown))
    End Sub

End Class
