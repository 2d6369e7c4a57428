Imports System.Diagnostics
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports MelreTor.ViewModels.Setting
Imports MelreTor.ViewModels.Subscription

''' <summary>
''' Starts the cloud API stand-in on a free loopback port and points CloudVoteAPIClient at it through
''' the file the client reads: appConfig.xml beside the test assembly.
''' </summary>
Public Class CloudApiServerFixture
    Implements IDisposable

    Public ReadOnly Url As String
    Private ReadOnly _server As Process

    Public Sub New()
        ' The client logs under local application data: keep that in a temp folder.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")))
        Url = FreeLoopbackUrl()
        _server = Process.Start(New ProcessStartInfo("dotnet", """" & CloudApiServerPath.Dll & """ --urls " & Url & " --test-hooks") With {.UseShellExecute = False})
        Using http As New HttpClient()
            For attempt = 1 To 150
                Try
                    If http.GetAsync(Url & "/api/values/latest").Result.IsSuccessStatusCode Then Exit For
                Catch ex As AggregateException
                    Threading.Thread.Sleep(200)
                End Try
            Next
        End Using
        PointClientsAt(Url)
    End Sub

    ''' <summary>An http address on a loopback port that nothing listens on.</summary>
    Public Shared Function FreeLoopbackUrl() As String
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreeLoopbackUrl = "http://127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>Points the clients made from now on at url, through appConfig.xml.</summary>
    Public Shared Sub PointClientsAt(url As String)
        Dim settings As New SubscriptionSettingsGetViewModel With {.Settings = New List(Of SettingGetViewModel) From {
            New SettingGetViewModel With {.Key = "MelreTorBaseURL", .Value = url},
            New SettingGetViewModel With {.Key = "DorravoWebAppURL", .Value = url}}}
        Call New ObjectSerializer().SerializeToFile(settings, AppDomain.CurrentDomain.BaseDirectory & "appConfig.xml")
    End Sub

    ''' <summary>
    ''' The test's own call to the stand-in: creates an account, with two-factor duty or a subscription.
    ''' </summary>
    Public Sub SetAccount(json As String)
        Using http As New HttpClient()
            Dim response = http.PostAsync(Url & "/test-hooks/account", New StringContent(json, Text.Encoding.UTF8, "application/json")).Result
            response.EnsureSuccessStatusCode()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _server.HasExited Then _server.Kill()
        _server.WaitForExit(10000)
    End Sub
End Class
