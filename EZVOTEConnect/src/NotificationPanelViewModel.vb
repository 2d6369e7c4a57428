Imports System.Collections.ObjectModel
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Threading
Imports CloudVoteAPIViewModels

''' <summary>
''' Every change to Notifications from outside a UI command is queued on the WPF dispatcher, because
''' a bound ObservableCollection must be changed on the UI thread.
''' </summary>
Public Class NotificationPanelViewModel

    ''' <summary>
    ''' Entry 0 serves action type -1, and entries 1 and 2 serve ids 1 and 2. Id 0 gets no text.
    ''' Empty text means no action button is shown.
    ''' </summary>
    Private ReadOnly _ActionTexts As String() = {"Retry Connection", "", "Sync Templates"}
    ''' <summary>
    ''' Event that will be raised if a notification is dismissed via the UI.
    ''' </summary>
    ''' <param name="notificationId">Id of the notification that was dismissed.</param>
    Public Event NotificationDismissed(notificationId As Integer)
    ''' <summary>
    ''' Event that will be raised if the UI wants to take action against a specific notification, such as retrying a failed connection.
    ''' </summary>
    ''' <param name="actionTypeId">The identifier of the action type associated with the notification's Action button.</param>
    Public Event TakeActionAgainstNotification(actionTypeId As Integer)
    ''' <summary>
    ''' Event that will be raised when an action has been taken and we want to update the listing of notifications, clearing any notifications that have been processed.
    ''' </summary>
    ''' <param name="actionTypeId">The identifier of the action taken</param>
    Public Event NotificationActionTaken(actionTypeId As Integer)
    ''' <summary>
    ''' Event that will be raised when a notification is clicked within the UI, indicating it should be shown to the user.
    ''' </summary>
    ''' <param name="notification"></param>
    Public Event ShowNotification(notification As NotificationViewModel)
    Private _Notifications As New ObservableCollection(Of NotificationViewModel)
    Private _DismissNotificationCommand As RelayCommand
    Private _TakeActionAgainstNotificationCommand As RelayCommand
    Private _ShowNotificationCommand As RelayCommand
    ''' <summary>
    ''' All of the current notifications to display.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Notifications As ObservableCollection(Of NotificationViewModel)
        Get
            Return _Notifications
        End Get
    End Property
    ''' <summary>
    ''' Indicates an intent to dismiss a notification within the UI.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property DismissNotificationCommand As RelayCommand
        Get
            If IsNothing(_DismissNotificationCommand) Then
                ' The command parameter must convert to Integer, for example a bound
                ' NotificationId.
                _DismissNotificationCommand = New RelayCommand(Sub(notificationId As Object)
                                                                   DismissNotification(CInt(notificationId))
                                                               End Sub)
            End If

            Return _DismissNotificationCommand
        End Get
    End Property
    ''' <summary>
    ''' Indicates the desire to take an action against a notification.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property TakeActionAgainstNotificationCommand As RelayCommand
        Get
            If IsNothing(_TakeActionAgainstNotificationCommand) Then
                _TakeActionAgainstNotificationCommand = New RelayCommand(Sub(actionTypeId As Object)
                                                                             ' This only raises the event. The matching
                                                                             ' notifications are removed later, when ActionTaken
                                                                             ' is called.
                                                                             RaiseEvent TakeActionAgainstNotification(CInt(actionTypeId))
                                                                         End Sub)
            End If

            Return _TakeActionAgainstNotificationCommand
        End Get
    End Property

    ''' <summary>
    ''' Show the notification details in a popup.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property ShowNotificationCommand As RelayCommand
        Get
            If IsNothing(_ShowNotificationCommand) Then
                _ShowNotificationCommand = New RelayCommand(Sub(notification As Object)
                                                                RaiseEvent ShowNotification(CType(notification, NotificationViewModel))
                                                            End Sub)
            End If

            Return _ShowNotificationCommand
        End Get
    End Property

    ''' <summary>
    ''' Adds a set of notifications to the list of currently active notifications. This is used to restore any active notifications that were present from prior activity.
    ''' </summary>
    ''' <param name="newNotifications">The list of notifications to add.</param>
    Public Sub AddNotifications(newNotifications As List(Of SentNotificationDetailsGetViewModel))
        ' Move to the UI thread
        Try
            ' BeginInvoke queues the work and returns at once. The Try catches only failures while
            ' queueing, such as Application.Current being Nothing, and not exceptions inside the
            ' loop.
            Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.Normal,
        Sub()
            For Each newNotification As SentNotificationDetailsGetViewModel In newNotifications
                ' Ids at or above the array length are dropped, while negative ids pass through.
                ' For example, ids -1, 2 and 5 add two notifications and skip 5.
                If newNotification.ActionTypeId < _ActionTexts.Length Then
                    ' HasAction reads .ActionText from this same initializer, so ActionText must
                    ' be assigned first. CreatedDate is the local arrival time, and ActionTaken
                    ' compares against it.
                    Notifications.Add(New NotificationViewModel With {
                                         .Title = newNotification.Title,
                                         .Message = StripHTML(newNotification.Message),
                                         .HtmlMessage = newNotification.Message,
                                         .ActionTypeId = newNotification.ActionTypeId,
                                         .ActionText = GetActionText(newNotification.ActionTypeId),
                                         .NotificationId = newNotification.SentNotificationId,
                                         .CreatedDate = Now,
                                         .IsDismissable = Not newNotification.IsCritical,
                                         .HasAction = Not String.IsNullOrEmpty(.ActionText)
                                         })
                End If
            Next
        End Sub)
        Catch ex As Exception

        End Try
    End Sub

    Private Function GetActionText(actionTypeId As Integer) As String
        If actionTypeId > 0 AndAlso actionTypeId < _ActionTexts.Length Then
            Return _ActionTexts(actionTypeId)
        ElseIf actionTypeId = -1 Then
            Return _ActionTexts(0)
        Else
            Return String.Empty
        End If

    End Function

    Public Sub DismissNotification(notificationId As Integer)
        ' Only the first notification with this id is removed. The event is raised only when a
        ' match was found.
        Dim existingNotification = Notifications.FirstOrDefault(Function(n) n.NotificationId = notificationId)
        If Not IsNothing(existingNotification) Then
            Notifications.Remove(existingNotification)
            RaiseEvent NotificationDismissed(notificationId)
        End If
    End Sub

    Friend Sub ActionTaken(actionTypeId As Integer, startTime As DateTime)
        Try
            ' Only notifications created at or before startTime are removed. An alert that arrives
            ' during a retry survives: one created 5 seconds after startTime is kept.
            Dim notificationsToRemove = Notifications.Where(Function(n) n.ActionTypeId = actionTypeId AndAlso n.CreatedDate <= startTime).ToList()
            If notificationsToRemove.Count > 0 Then
                Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.Normal,
                                                    Sub()
                                                        For Each notification As NotificationViewModel In notificationsToRemove
                                                            Notifications.Remove(notification)
                                                        Next
                                                    End Sub)
                ' This is raised right after the removal is queued, so handlers may still see the
                ' old items in the list.
                RaiseEvent NotificationActionTaken(actionTypeId)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Friend Sub ClearNotifications()
        ' Clearing is queued at the same priority as AddNotifications, so additions queued earlier
        ' are applied first and then cleared.
        Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.Normal,
                                              Sub()
                                                  Notifications.Clear()
                                              End Sub)
    End Sub
    ''' <summary>
    '''Function will remove all of the HTML tags from the notification text, since we just want the text display stripped of any tags from
    '''CKEditor.
    ''' </summary>
    ''' <param name="HTMLText"></param>
    ''' <returns></returns>
    Public Shared Function StripHTML(HTMLText As String, Optional decode As Boolean = True) As String
        ' The pattern removes everything from a < to the next >, so "a < b > c" loses " b ".
        ' Decoding happens after stripping, so &lt;b&gt; survives as the text "<b>". A null
        ' HTMLText makes Replace throw.
        Dim reg As New Regex("<[^>]+>", RegexOptions.IgnoreCase)
        Dim output As String = reg.Replace(HTMLText, "")

        If decode Then
            Return WebUtility.HtmlDecode(output)
        Else
            Return output
        End If
    End Function

End Class
