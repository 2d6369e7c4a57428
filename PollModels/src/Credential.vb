''' <summary>
''' Who is signed in and to what: the subscription, the app, the session being run and, for a
''' participant, the participant's key.
''' </summary>
<Serializable()>
Public Class Credential

    ''' <summary>
    ''' The explicit numbers fix each kind's value, so a serialized credential reads back as the
    ''' same kind even if names are reordered or added.
    ''' </summary>
    Public Enum CredentialTypeEnumeration
        SessionAdminCredential = 0
        ParticipantCredential = 1
        GuestMode = 2
        Free = 3
    End Enum

    Public Enum SubscriptionTypeEnumeration
        Standard = 0
        Child = 1
        Limited = 2
        TownVote = 3
    End Enum

    Public Enum SubscriptionPlanEnum
        None = 0
        EzVoteConnectSS = 1
    End Enum

    ''' <summary>
    ''' A new credential counts as a session admin credential, value 0, until the type is set.
    ''' </summary>
    Public Property CredentialType As CredentialTypeEnumeration = CredentialTypeEnumeration.SessionAdminCredential
    ''' <summary>
    ''' String members start as String.Empty rather than Nothing, so they can be concatenated or
    ''' measured without a null check.
    ''' </summary>
    Public Property SubscriptionKey As String = String.Empty
    Public Property Token As String = String.Empty
    Public Property BrandLogoImagePath As String = String.Empty
    Public Property SubscriptionId As Integer
    Public Property SubscriptionType As SubscriptionTypeEnumeration = SubscriptionTypeEnumeration.Standard
    Public Property SubscriptionPlan As SubscriptionPlanEnum = SubscriptionPlanEnum.None
    ''' <summary>
    ''' Starts as Unknown until the web app is identified.
    ''' </summary>
    Public Property WebAppID As SubscriptionModels.WebAppIdentifier.WebAppIDEnumeration = SubscriptionModels.WebAppIdentifier.WebAppIDEnumeration.Unknown
    Public Property AssemblyName As String = String.Empty
    Public Property AccessKey As String = String.Empty
    Public Property JoinAccessKey As String = String.Empty
    Public Property SessionAdminKey As String = String.Empty
    Public Property SessionKey As String = String.Empty
    Public Property ParticipantKey As String = String.Empty
    Public Property AdHocOptions As String = String.Empty
    ''' <summary>
    ''' A new credential is unauthenticated, and both dates below hold Date.MinValue until assigned.
    ''' </summary>
    Public Property IsAuthenticated As Boolean
    Public Property AuthenticationDateTime As Date
    Public Property ExpirationDate As Date
    Public Property MaxParticipants As Integer
    Public Property EnableTimeline As Boolean
End Class
