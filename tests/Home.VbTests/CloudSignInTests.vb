Imports EZVOTEConnect

''' <summary>
''' The cloud sign-in as the home window runs it (MainWindow.ServerAuthenticate through
''' SubscriptionProServiceProxy), against the cloud API stand-in started on this machine.
''' </summary>
Public Class CloudSignInTests
    Implements IClassFixture(Of CloudApiServerFixture)

    Private ReadOnly _cloud As CloudApiServerFixture

    Public Sub New(cloud As CloudApiServerFixture)
        _cloud = cloud
    End Sub

    <Fact>
    Public Sub SignInIsRefusedUntilTheSubscriptionIsPaid()
        ' The account has the access key and password but no subscription.
        _cloud.SetAccount("{""AccessKey"":""clerk@example.org"",""Password"":""pw""}")
        Dim proxy As New SubscriptionProServiceProxy(New LoggingLibrary.Logging("HomeTests", Path.GetTempPath()))

        ' Any exception type passes; the refusal is only checked to throw.
        Assert.ThrowsAny(Of Exception)(Function() proxy.AuthenticateSessionAdminUsingAccessKey("clerk@example.org", "pw"))

        _cloud.SetAccount("{""AccessKey"":""clerk@example.org"",""Subscription"":{""SubscriptionKey"":""SUB-9"",""ExpirationDate"":""2030-01-31T00:00:00"",""MaximumParticipants"":250,""AccessKeyNew"":""JOIN9"",""Timezone"":""UTC"",""WebAppIdentifier"":13,""SubscriptionPlanId"":2}}")
        Dim credential = proxy.AuthenticateSessionAdminUsingAccessKey("clerk@example.org", "pw")
        Assert.True(credential.IsAuthenticated)
        ' JoinAccessKey is taken from the subscription's AccessKeyNew, "JOIN9".
        Assert.Equal("JOIN9", credential.JoinAccessKey)
    End Sub
End Class
