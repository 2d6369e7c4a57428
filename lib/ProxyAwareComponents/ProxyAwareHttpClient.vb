''' <summary>
''' An HttpClient whose handler sends its requests through the proxy settings it is given.
''' </summary>
Public Class ProxyAwareHttpClient
    Inherits HttpClient

    Public Sub New(isAutoProxy As Boolean, handler As HttpClientHandler, proxyAddress As String, port As String, username As String, password As String, useDefaultCredentials As Boolean)
        MyBase.New(ApplyProxy(handler, ProxySettings.CreateProxy(isAutoProxy, proxyAddress, port, username, password, useDefaultCredentials)), True)
    End Sub

    Private Shared Function ApplyProxy(handler As HttpClientHandler, proxy As IWebProxy) As HttpClientHandler
        handler.UseProxy = proxy IsNot Nothing
        handler.Proxy = proxy
        Return handler
    End Function

End Class
