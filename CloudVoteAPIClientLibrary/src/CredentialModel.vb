''' <summary>
''' What a completed sign-in gives the program: who is signed in, the bearer token and the
''' subscription's limits, filled by PopulateCredientialsData.
''' </summary>
Public Class CredentialModel

    ''' <summary>
    ''' SessionAdmin, value 0, is the enumeration's only member, so every CredentialModel carries
    ''' it.
    ''' </summary>
    Public Enum CredentialTypeEnumeration
        SessionAdmin = 0
    End Enum

    Public Property CredentialType As CredentialTypeEnumeration = CredentialTypeEnumeration.SessionAdmin
    ''' <summary>
    ''' Until set, IsAuthenticated is False and the two Date properties hold Date.MinValue.
    ''' </summary>
    Public Property IsAuthenticated As Boolean
    Public Property AuthenticationDateTime As Date
    ''' <summary>
    ''' Each String property starts as String.Empty rather than Nothing, so it can be read before
    ''' any sign-in data is filled in.
    ''' </summary>
    Public Property AssemblyName As String = String.Empty
    Public Property Token As String = String.Empty
    Public Property AccessKey As String = String.Empty
    Public Property JoinAccessKey As String = String.Empty
    Public Property SessionAdminKey As String = String.Empty
    Public Property SessionKey As String = String.Empty
    Public Property ParticipantKey As String = String.Empty
    Public Property SubscriptionKey As String = String.Empty
    ''' <summary>
    ''' The subscription numbers and MaxParticipants read 0 until set.
    ''' </summary>
    Public Property SubscriptionId As Integer
    Public Property SubscriptionTypeId As Integer
    Public Property SubscriptionPlanId As Integer
    ''' <summary>
    ''' Unknown marks that no web app has been recorded yet.
    ''' </summary>
    Public Property WebAppID As WebAppIdentifierModel.WebAppIDEnumeration = WebAppIdentifierModel.WebAppIDEnumeration.Unknown
    Public Property AdHocOptions As String = String.Empty
    Public Property BrandLogoImagePath As String = String.Empty
    Public Property MaxParticipants As Integer
    Public Property EnableTimeline As Boolean
    Public Property ExpirationDate As Date

End Class
