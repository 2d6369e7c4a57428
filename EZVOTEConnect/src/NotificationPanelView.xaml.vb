' Keeps a collapsible notification list and its toggle button in step. The button shows a
' pluralized item count while the list is collapsed, and "Hide ▲" while it is expanded. The
' constructor subscribes to the list's item-change notifications. The click handler toggles the
' list. The change handler shows or collapses the button as items come and go, and it refreshes
' the count text only while the list is collapsed.
Imports System.Collections.Specialized
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for NotificationPanelView.xaml
''' </summary>
Public Class NotificationPanelView
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.


        RemoveHandler CType(NotificationPanel.Items, INotifyCollectionChanged).CollectionChanged, AddressOf Notification_CollectionChanged
        AddHandler CType(NotificationPanel.Items, INotifyCollectionChanged).CollectionChanged, AddressOf Notification_CollectionChanged
    End Sub

    Private Sub NotificationExanpderBtn_Click(sender As Object, e As RoutedEventArgs)
        ' 0 is Visibility.Visible and 2 is Visibility.Collapsed; collapsing with 3 items gives "3
        ' Notifications ▼", and with 1 item gives "1 Notification ▼".
        If NotificationPanel.Visibility = 0 Then
            NotificationPanel.Visibility = 2
            NotificationExanpderBtn.Content = CType(NotificationPanel.Items.Count, String) & " Notification" & If(NotificationPanel.Items.Count > 1, "s", "") & " ▼"
        Else
            NotificationPanel.Visibility = 0
            NotificationExanpderBtn.Content = "Hide ▲"
        End If
    End Sub

    Private Sub Notification_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        ' Only Add, Remove and Reset are handled; Replace and Move leave the button untouched.
        If e.Action = NotifyCollectionChangedAction.Add Then
            NotificationExanpderBtn.Visibility = 0
            If NotificationPanel.Visibility = Visibility.Collapsed Then
                NotificationExanpderBtn.Content = CType(NotificationPanel.Items.Count, String) & " Notification" & If(NotificationPanel.Items.Count > 1, "s", "") & " ▼"
            End If
        ElseIf e.Action = NotifyCollectionChangedAction.Remove Then
            ' The sender is the list's ItemCollection. When it is empty the button collapses;
            ' otherwise the count is rewritten only if the list is collapsed, because the expanded
            ' state keeps "Hide ▲".
            If CType(sender, ItemCollection).Count <= 0 Then
                NotificationExanpderBtn.Visibility = 2
            ElseIf NotificationPanel.Visibility = Visibility.Collapsed Then
                NotificationExanpderBtn.Content = CType(NotificationPanel.Items.Count, String) & " Notification" & If(NotificationPanel.Items.Count > 1, "s", "") & " ▼"
            End If
        ElseIf e.Action = NotifyCollectionChangedAction.Reset Then
            ' Reset collapses the button and returns the list to expanded with "Hide ▲". The next
            ' Add then shows the button with text that already matches the expanded list.
            NotificationExanpderBtn.Visibility = 2
            NotificationExanpderBtn.Content = "Hide ▲"
            NotificationPanel.Visibility = 0
        End If
    End Sub

End Class
