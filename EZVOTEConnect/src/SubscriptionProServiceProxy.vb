Imports System.Text
Imports System.Runtime.CompilerServices

Imports LoggingLibrary

Imports SubscriptionModels

Imports PollModels

Imports CloudVoteAPIViewModels

Imports CloudVoteAPIClientLibrary

''' <summary>
''' Wraps the API client so every failure is logged and then surfaces as a single exception carrying
''' the chained messages.
''' </summary>
Public Class SubscriptionProServiceProxy

#Region "INSTANCE MEMBERS"

    ''' <summary>
    ''' NOTE: Dependency Injected by INSTANTIATOR of this ProxyServices Class. unlike TriviaGameAppControl (which instantiates it's own instance of Logging to inject into it's ProxyServices Class)
    ''' </summary>
    ''' <remarks></remarks>
    Private _CloudVoteAPIClientObj As CloudVoteAPIClient = New CloudVoteAPIClient()
    Private _Logger As Logging


#End Region

#Region "CONSTRUCTOR"

    ''' <summary>
    ''' The logger must be set. HandleException calls it before throwing, so a Nothing logger turns
    ''' every failure into a NullReferenceException.
    ''' </summary>
    Public Sub New(logger As Logging)
        _Logger = logger

    End Sub

#End Region

#Region "EVENTS"

    Public Event TwoFactorAuthValueChanged(TwoFactorAuth As CloudVoteAPIClientLibrary.LoginResponseViewModel)

    Public Sub SetTwoFactorAuthValue(TwoFactorAuth As CloudVoteAPIClientLibrary.LoginResponseViewModel)
        RaiseEvent TwoFactorAuthValueChanged(TwoFactorAuth)
    End Sub
#End Region

#Region "FUNCTIONS"


    ''' <summary>
    ''' Not passing-thru the Real Exception bcuz I feel that the APP Programmers have no use for it, but they can get it if required within the PROXY-SERVICES Layer's Function-Member (that produced the Exception)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub HandleException(TargetException As Exception, <CallerMemberName> Optional methodName As String = "")

        _Logger.LogException(methodName, TargetException)

        Dim ReturnException As Exception = TargetException
        Dim CompleteExceptionMessage As New StringBuilder(String.Empty)

        Do Until (ReturnException Is Nothing)
            CompleteExceptionMessage.Append(ReturnException.Message)
            CompleteExceptionMessage.Append(vbNewLine)
            ReturnException = ReturnException.InnerException
        Loop

        Throw New Exception(CompleteExceptionMessage.ToString())

    End Sub

    Public Function ToModelCredential(ByVal credentialModelObj As CloudVoteAPIClientLibrary.CredentialModel) As PollModels.Credential

        Dim RetObj = New PollModels.Credential()

        Try

            RetObj.AssemblyName = credentialModelObj.AssemblyName
            RetObj.AuthenticationDateTime = credentialModelObj.AuthenticationDateTime
            RetObj.CredentialType = credentialModelObj.CredentialType
            RetObj.IsAuthenticated = credentialModelObj.IsAuthenticated
            RetObj.ParticipantKey = credentialModelObj.ParticipantKey
            RetObj.SessionKey = credentialModelObj.SessionKey
            RetObj.SubscriptionKey = credentialModelObj.SubscriptionKey
            RetObj.WebAppID = credentialModelObj.WebAppID
            RetObj.AdHocOptions = credentialModelObj.AdHocOptions
            RetObj.Token = credentialModelObj.Token

            RetObj.AccessKey = credentialModelObj.AccessKey
            RetObj.SubscriptionId = credentialModelObj.SubscriptionId
            RetObj.BrandLogoImagePath = credentialModelObj.BrandLogoImagePath
            RetObj.JoinAccessKey = credentialModelObj.JoinAccessKey
            RetObj.MaxParticipants = credentialModelObj.MaxParticipants
            RetObj.EnableTimeline = credentialModelObj.EnableTimeline

            RetObj.ExpirationDate = credentialModelObj.ExpirationDate
            RetObj.SubscriptionType = credentialModelObj.SubscriptionTypeId
            RetObj.SubscriptionPlan = credentialModelObj.SubscriptionPlanId

        Catch ex As Exception
            ' The explicit name overrides CallerMemberName, so the log shows "ToCredential()".
            HandleException(ex, "ToCredential()")
        End Try

        ' Reached only on success, since HandleException always throws. A Nothing argument fails
        ' inside the Try and is thrown as the flattened exception.
        Return RetObj
    End Function
#End Region

#Region "VARIOUS LOGIN FUNCTIONS"

    ''' <summary>
    ''' Call this one to authenticate the SessionAdministrator/User for RUN or DESIGN Mode. When successful a Token is Returned inside the LoginResponseViewModel
    ''' </summary>
    ''' <param name="targetAccessKey">Registered Email Address which is associated to the Subscription obtained upon Registration.</param>
    ''' <param name="targetPassword">Password obtained at time of Registration.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AuthenticateSessionAdminUsingAccessKey(targetAccessKey As String, targetPassword As String) As PollModels.Credential

        Try

            ' Removing before adding keeps exactly one subscription across repeated logins. Each
            ' two-factor prompt is therefore forwarded once, not once per earlier call. Removing
            ' an unattached handler does nothing.
            RemoveHandler _CloudVoteAPIClientObj.TwoFactorEnabled, AddressOf SetTwoFactorAuthValue
            AddHandler _CloudVoteAPIClientObj.TwoFactorEnabled, AddressOf SetTwoFactorAuthValue

            Return ToModelCredential(_CloudVoteAPIClientObj.AuthenticateSessionAdminUsingAccessKey(targetAccessKey, targetPassword))

        Catch ex As Exception
            HandleException(ex, "AuthenticateSessionAdminUsingAccessKey")
            ' Never reached, because HandleException throws. A failure in ToModelCredential is
            ' logged there and then logged again under this name.
            Return Nothing
        End Try

    End Function

#End Region


End Class
