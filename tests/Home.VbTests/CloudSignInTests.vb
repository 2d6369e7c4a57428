Imports System.Diagnostics
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports EZVOTEConnect
Imports MelreTor.ViewModels.Setting
Imports MelreTor.ViewModels.Subscription

''' <summary>
''' The cloud sign-in as the home window runs it (MainWindow.ServerAuthenticate through
''' SubscriptionProServiceProxy), against the cloud API stand-in started on this machine.
''' </summary>
Public Class CloudSignInTests
    Implements IDisposable

    Private ReadOnly _url As String
    Private ReadOnly _server As Process

    Public Sub New()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        _url = "http://127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        _server = Process.Start(New ProcessStartInfo("dotnet", """" & CloudApiServerPath.Dll & """ --urls " & _url & " --test-hooks") With {.UseShellExecute = False})
        Using http As New HttpClient()
            For attempt = 1 To 150
                Try
                    If http.GetAsync(_url & "/api/values/latest").Result.IsSuccessStatusCode Then Exit For
                Catch ex As AggregateException
                    Threading.Thread.Sleep(200)
                End Try
            Next
        End Using
        ' The client reads the service address from appConfig.xml beside the program (here: the tests).
        Dim settings As New SubscriptionSettingsGetViewModel With {.Settings = New List(Of SettingGetViewModel) From {
            New SettingGetViewModel With {.Key = "MelreTorBaseURL", .Value = _url},
            New SettingGetViewModel With {.Key = "DorravoWebAppURL", .Value = _url}}}
        Call New ObjectSerializer().SerializeToFile(settings, AppDomain.CurrentDomain.BaseDirectory & "appConfig.xml")
    End Sub

    Private Sub SetAccount(json As String)
        Using http As New HttpClient()
            http.PostAsync(_url & "/test-hooks/account", New StringContent(json, Text.Encoding.UTF8, "application/json")).Result.EnsureSuccessStatusCode()
        End Using
    End Sub

    <Fact>
    Public Sub SignInIsRefusedUntilTheSubscriptionIsPaid()
        SetAccount("{""AccessKey"":""clerk@example.org"",""Password"":""pw""}")
        Dim proxy As New SubscriptionProServiceProxy(New LoggingLibrary.Logging("HomeTests", Path.GetTempPath()))

        Assert.ThrowsAny(Of Exception)(Function() proxy.AuthenticateSessionAdminUsingAccessKey("clerk@example.org", "pw"))

        SetAccount("{""AccessKey"":""clerk@example.org"",""Subscription"":{""SubscriptionKey"":""SUB-9"",""ExpirationDate"":""2030-01-31T00:00:00"",""MaximumParticipants"":250,""AccessKeyNew"":""JOIN9"",""Timezone"":""UTC"",""WebAppIdentifier"":13,""SubscriptionPlanId"":2}}")
        Dim credential = proxy.AuthenticateSessionAdminUsingAccessKey("clerk@example.org", "pw")
        Assert.True(credential.IsAuthenticated)
        Assert.Equal("JOIN9", credential.JoinAccessKey)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _server.HasExited Then _server.Kill()
        _server.WaitForExit(10000)
    End Sub
End Class
