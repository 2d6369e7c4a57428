' Describes subscription state: per-app settings for the standard and expired plans, an expiration
' date and request, access and domain strings.
Imports DorravoCloudVoteEnums

Public Class SubscriptionAppSetting
    Public App As AppSetting
    Public AppState As AppSettingState
    Public IsEnable As Boolean
    Public Value As String
End Class

<System.Serializable>
Public Class SubscriptionSettings
    ''' <summary>
    ''' Both plan lists start empty, not Nothing, for each new instance.
    ''' </summary>
    Public StandardPlan As New List(Of SubscriptionAppSetting)
    Public ExpiredPlan As New List(Of SubscriptionAppSetting)
    Public ExpirationDate As DateTime
    Public RequestId As String
    Public AccessKey As String
    Public DomainName As String
End Class
