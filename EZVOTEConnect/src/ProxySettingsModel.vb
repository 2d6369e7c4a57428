''' <summary>
''' Proxy configuration as public fields, defaulting to automatic proxy and default credentials with
''' empty manual values.
''' </summary>
Public Class ProxySettingsModel
    Public IsAutoProxy As Boolean = True
    Public proxyAddress As String = ""
    Public Proxyport As String = ""
    Public Proxyusername As String = ""
    Public Proxypasswd As String = ""
    Public UseDefaultCreds As Boolean = True
End Class
