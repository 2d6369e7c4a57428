' Wraps a SignalR hub connection that pushes notification lists to this desktop client and
' re-raises them as an event. The constructor reads the Windows user's SID and the hub URL from
' the app config XML, then builds an unstarted connection. Callers use EstablishConnection with an
' access key, which starts the connection if needed and then calls the server's Handshake.
' UpdateNotificationStateAsync sends actions back, tagged with the SID. The _isConnected and
' _isDisposed flags decide whether a start or a rebuild is needed, and RetryConnection disposes
' the connection and reconnects with the last key.
Imports System.Net.Http
Imports System.Runtime.CompilerServices
Imports System.Security.Principal
Imports Microsoft.AspNetCore.SignalR.Client
Imports LoggingLibrary
Imports MelreTor.ViewModels

Public Class NotificationHubProxy
    Public Event NotificationsReceived(notifications As List(Of SentNotificationDetailsGetViewModel))
    Public WithEvents CloudVoteProHubConnection As HubConnection
    Private _isConnected As Boolean = False
    Private _isDisposed As Boolean = False
    Private _systemID As String
    Private _hubURL As String
    Private _connection As HubConnection = Nothing
    Private _Loger As New Logging("NotificationHubProxy")
    Private _lastUsedAccessKey As String = String.Empty
    ''' <summary>
    ''' Guarded by _notificationsLock. It only ever holds the synthetic retry notice, because pushed
    ''' server notifications are raised directly and never stored here.
    ''' </summary>
    Private ReadOnly MyNotifications As New List(Of SentNotificationDetailsGetViewModel)()
    Private ReadOnly _notificationsLock As New Object()

    Public Sub New()
        InitializeHubConnection()
    End Sub

    Private Sub InitializeHubConnection()
        Try
            ' Retrieve system ID from the current Windows identity
            _systemID = WindowsIdentity.GetCurrent().User.Value

            ' Retrieve hub connection URL from app configuration
            _hubURL = GetHubConnectionURLFromAppConfig()
            CreateConnectionObject()
            ' CreateConnectionObject already attached this handler, so removing and re-adding
            ' leaves a single subscription.
            RemoveHandler _connection.Closed, AddressOf OnHubConnectionClosed
            AddHandler _connection.Closed, AddressOf OnHubConnectionClosed
        Catch ex As Exception
            ' Failures are logged and not rethrown, so construction always completes.
            HandleException(ex)
        End Try
    End Sub


    Private Sub CreateConnectionObject()
        ' Clear cached notifications
        ClearCachedNotifications()

        ' Build does not connect; StartConnectionAsync starts the connection later.
        _connection = New HubConnectionBuilder() _
            .WithUrl(_hubURL) _
            .Build()
        ' Resets _isConnected on close so the next EstablishConnection restarts the connection
        ' instead of only repeating the handshake.
        AddHandler _connection.Closed, AddressOf OnHubConnectionClosed

        ' Handle incoming notifications
        _connection.On(Of List(Of SentNotificationDetailsGetViewModel))("NotificationsReceived",
                                                                        Sub(data)
                                                                            RaiseEvent NotificationsReceived(data)
                                                                        End Sub)

        ' Cleared so StartConnectionAsync does not rebuild this fresh connection again.
        _isDisposed = False
    End Sub

    ''' <summary>
    ''' Closed expects a Func(Of Exception, Task), so a completed task is returned and the close
    ''' reason is ignored.
    ''' </summary>
    Private Function OnHubConnectionClosed(arg As Exception) As Task
        _isConnected = False
        Return Task.CompletedTask
    End Function


    Private Function GetHubConnectionURLFromAppConfig() As String
        Dim hubConnectionURL As String = String.Empty
        Try
            Dim mySerializer As New ObjectSerializer()
            Dim Appconfigsetting As List(Of Setting.SettingGetViewModel) = mySerializer.DeserializeFromFile(Of Subscription.SubscriptionSettingsGetViewModel)(CommonComponents.AppConfigXMLFilePath).Settings
            ' Key matching is case-sensitive; if no setting matches, the method returns an empty
            ' string.
            Dim HubConnectionURLSetting As IEnumerable(Of Setting.SettingGetViewModel) = (From setting In Appconfigsetting Where setting.Key.Equals("NotificationHubConnectionURL"))

            If HubConnectionURLSetting IsNot Nothing AndAlso HubConnectionURLSetting.Count > 0 Then
                hubConnectionURL = HubConnectionURLSetting(0).Value
            End If
        Catch ex As Exception
            HandleException(ex)
            ' The default URL is used only when reading or parsing the file throws.
            hubConnectionURL = "http://hub-service.example/notificationHub"
        End Try

        Return hubConnectionURL
    End Function

    ''' <summary>
    ''' Handles exceptions by logging the issue.
    ''' </summary>
    ''' <param name="targetException">The exception that occurred.</param>
    Private Sub HandleException(targetException As Exception, <CallerMemberName> Optional CallerMessage As String = "")
        ' Logging errors are swallowed so exception handling can never throw itself;
        ' CallerMemberName supplies the calling method's name.
        Try
            _Loger.LogException(CallerMessage, targetException)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub SendRetryConnectionNotification()
        ' ActionTypeId -1 marks this as the client-generated retry notice.
        Dim retryConnectionNotification As New SentNotificationDetailsGetViewModel With {
    .ActionTypeId = -1,
    .Title = "Retry Connection",
    .Message = "Unable to retrieve notifications from the server. Please check your internet connection and retry.",
    .NotificationId = 1,
    .SentNotificationId = -1
}

        Dim notificationsSnapshot As List(Of SentNotificationDetailsGetViewModel)

        SyncLock _notificationsLock
            ' Dropping earlier -1 entries means repeated failures still leave exactly one retry
            ' notice.
            MyNotifications.RemoveAll(Function(n) n.ActionTypeId = -1)
            MyNotifications.Add(retryConnectionNotification)
            ' The copy is taken inside the lock and the event is raised outside it, so subscribers
            ' get a list that later changes cannot alter.
            notificationsSnapshot = MyNotifications.ToList()
        End SyncLock

        RaiseEvent NotificationsReceived(notificationsSnapshot)
    End Sub

    Private Sub ClearCachedNotifications()
        SyncLock _notificationsLock
            MyNotifications.Clear()
        End SyncLock
    End Sub


    ' Private method to start the connection
    Private Async Function StartConnectionAsync() As Task
        Try
            ' A connection disposed by DisposeConnectionAsync cannot be restarted, so a new one is
            ' built.
            If _isDisposed Then
                CreateConnectionObject()
            End If
            Await _connection.StartAsync()
            _isConnected = True
        Catch ex As HttpRequestException
            SendRetryConnectionNotification()
            _isConnected = False
            HandleException(ex)
        Catch ex As Exception
            _isConnected = False
            HandleException(ex)
        End Try
    End Function


    ' Private method to perform the handshake
    Private Async Function HandshakeAsync(accessKey As String) As Task
        Try

            ' Stored before the invoke so RetryConnection can reuse the key even if the handshake
            ' fails.
            _lastUsedAccessKey = accessKey
            Await _connection.InvokeAsync("Handshake", _systemID, accessKey, "Desktop")

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Function


    ' Public method to establish the connection and perform the handshake
    Public Async Function EstablishConnection(accessKey As String) As Task
        Try
            If _isConnected = False Then
                Await StartConnectionAsync()
            End If

            ' Runs even if the start failed; HandshakeAsync then logs the resulting error.
            Await HandshakeAsync(accessKey)

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Function


    Public Async Function UpdateNotificationStateAsync(notification As SentNotificationUpdateViewModel) As Task
        Try
            ' Sets DeviceUUId on the caller's object itself.
            notification.DeviceUUId = _systemID
            Await _connection.InvokeAsync("TakeActionAgainstNotification", notification)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Function


    ''' <summary>
    ''' Async Sub cannot be awaited. The flags and handler removal still run synchronously before
    ''' the first Await.
    ''' </summary>
    Public Async Sub DisposeConnectionAsync()
        Try
            _isDisposed = True
            _isConnected = False
            ClearCachedNotifications()
            RemoveHandler _connection.Closed, AddressOf OnHubConnectionClosed
            Await _connection.DisposeAsync()
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


    ' Public method to retry connection
    Public Async Function RetryConnection() As Task
        ' No retry is attempted for the demo key or when no handshake has happened yet.
        If _lastUsedAccessKey.Equals("demo", StringComparison.OrdinalIgnoreCase) OrElse String.IsNullOrEmpty(_lastUsedAccessKey) Then
            Return
        End If
        ' This call is not awaited, but _isDisposed is already True when it returns.
        ' EstablishConnection then sees _isConnected False, and StartConnectionAsync builds a new
        ' connection before starting it.
        Me.DisposeConnectionAsync()
        Await Me.EstablishConnection(_lastUsedAccessKey)
    End Function
End Class
