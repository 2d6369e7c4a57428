Imports ProxyAwareComponents

Public Class ProxyAwareComponentsTests
    ''' <summary>
    ''' A one-request HTTP proxy on 127.0.0.1: it records the request line it receives and
    ''' answers with the given body.
    ''' </summary>
    Private Class LoopbackProxy
        ''' <summary>
        ''' Port 0 lets the system pick a free port, which Port reads back from the bound endpoint.
        ''' </summary>
        Private ReadOnly _Listener As New TcpListener(IPAddress.Loopback, 0)
        Public ReadOnly RequestLine As Task(Of String)

        Public Sub New(body As String)
            _Listener.Start()
            ' The listener is already started, so a client connecting before Serve runs waits in
            ' the backlog; RequestLine completes when the one request is answered.
            RequestLine = Task.Run(Function() Serve(body))
        End Sub

        Public ReadOnly Property Port As String
            Get
                Return CType(_Listener.LocalEndpoint, IPEndPoint).Port.ToString()
            End Get
        End Property

        Private Function Serve(body As String) As String
            Using client = _Listener.AcceptTcpClient(), stream = client.GetStream()
                Dim reader As New StreamReader(stream)
                Dim firstLine = reader.ReadLine()
                ' Skips the header lines up to the blank line; in VB a Nothing string equals
                ' String.Empty, so the loop also ends if the stream closes first.
                Do While reader.ReadLine() <> String.Empty
                Loop
                ' Content-Length counts characters, which equals the byte count for these ASCII
                ' bodies.
                Dim reply = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & body)
                stream.Write(reply, 0, reply.Length)
                ' Only one request is served; the listener stops after answering it.
                _Listener.Stop()
                Return firstLine
            End Using
        End Function
    End Class

    <Fact>
    Public Sub WebClientDownloadsTheFileThroughTheGivenProxy()
        Dim proxy As New LoopbackProxy("slide-bytes")
        Dim target = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".png")

        Using client As New ProxyAwareWebClient(False, "127.0.0.1", proxy.Port, "", "", False)
            client.DownloadFile(New Uri("http://media.invalid/slides/Slide1.png?sv=1"), target)
        End Using

        ' A request sent through a proxy carries the full URL in its request line, so this shows
        ' the proxy received it instead of the host, whose .invalid name cannot resolve.
        Assert.Equal("GET http://media.invalid/slides/Slide1.png?sv=1 HTTP/1.1", proxy.RequestLine.Result)
        Assert.Equal("slide-bytes", File.ReadAllText(target))
    End Sub

    <Fact>
    Public Sub HttpClientSendsTheApiCallThroughTheGivenProxy()
        Dim proxy As New LoopbackProxy("{""status"":""Success""}")

        ' Here the proxy address includes the scheme, unlike the bare host given to the web
        ' client.
        Using client As New ProxyAwareHttpClient(False, New HttpClientHandler, "http://127.0.0.1", proxy.Port, "", "", True)
            client.BaseAddress = New Uri("http://api.invalid/")
            Assert.Equal("{""status"":""Success""}", client.GetStringAsync("api/values/latest").Result)
        End Using

        Assert.Equal("GET http://api.invalid/api/values/latest HTTP/1.1", proxy.RequestLine.Result)
    End Sub
End Class
