''' <summary>
''' Turns the proxy settings the program keeps (automatic flag, address, port, user name,
''' password, use-default-credentials flag) into the proxy that a web request goes through.
''' </summary>
Friend Module ProxySettings

    ''' <summary>
    ''' Automatic: the system proxy. Otherwise the given address and port, or no proxy when no
    ''' address is given. A user name gives the proxy those credentials; without one the
    ''' default credentials are used when useDefaultCredentials is set.
    ''' </summary>
    Friend Function CreateProxy(isAutoProxy As Boolean, proxyAddress As String, port As String, username As String, password As String, useDefaultCredentials As Boolean) As IWebProxy
        Dim proxy As IWebProxy
        If isAutoProxy Then
            proxy = WebRequest.GetSystemWebProxy()
        ElseIf String.IsNullOrWhiteSpace(proxyAddress) Then
            Return Nothing
        Else
            Dim address As New UriBuilder(proxyAddress.Trim())
            Dim portNumber As Integer
            If Integer.TryParse(port, portNumber) Then address.Port = portNumber
            proxy = New WebProxy(address.Uri)
        End If

        If Not String.IsNullOrEmpty(username) Then
            proxy.Credentials = New NetworkCredential(username, password)
        ElseIf useDefaultCredentials Then
            proxy.Credentials = CredentialCache.DefaultCredentials
        End If
        Return proxy
    End Function

End Module
