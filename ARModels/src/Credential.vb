''' <summary>
''' What ARServiceForFileSystem.Authenticate hands back: the account and the licensed app whose
''' folders the session files go in.
''' </summary>
<Serializable()>
Public Class Credential
    Public Property AccountKey As String = String.Empty
    Public Property AccountName As String = String.Empty
    ''' <summary>
    ''' The number of the app (AppCenterServiceProxy.AppIdentifier.AppIDEnumeration).
    ''' </summary>
    Public Property AppID As Integer
    Public Property IsAuthenticated As Boolean
    Public Property AuthenticationDateTime As Date
End Class
