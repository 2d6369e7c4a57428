''' <summary>
''' A WebClient whose requests go through the proxy settings it is given.
''' </summary>
Public Class ProxyAwareWebClient
    Inherits WebClient

    Public Sub New(isAutoProxy As Boolean, proxyAddress As String, port As String, username As String, password As String, useDefaultCredentials As Boolean)
        MyBase.New()
        Dim settingsProxy As IWebProxy = ProxySettings.CreateProxy(isAutoProxy, proxyAddress, port, username, password, useDefaultCredentials)
        ' With no proxy the requests go straight to the server, not to the system proxy.
        Proxy = If(settingsProxy, New WebProxy())
    End Sub

End Class
