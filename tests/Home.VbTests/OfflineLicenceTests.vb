Imports EZVOTEConnect
Imports Newtonsoft.Json

''' <summary>
''' The offline licence as the home window loads it (MainWindow.LoadLicense): a lockbox file holding the
''' subscription, bound to this computer's domain or thumbprint. The tests make no licence that passes.
''' </summary>
Public Class OfflineLicenceTests

    Private Shared Function NewFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Private Shared Function WriteLicence(domainName As String, requestId As String) As String
        Dim licencePath = Path.Combine(NewFolder(), "Common.xml")
        Dim licence As New SubscriptionSettings With {.AccessKey = "OFFLINE-7", .DomainName = domainName, .RequestId = requestId, .ExpirationDate = New Date(2030, 1, 31)}
        Call New LockboxManager.LockboxManager(licencePath).PutString("SubscriptionOfflineLicense", JsonConvert.SerializeObject(licence))
        Return licencePath
    End Function

    <Fact>
    Public Sub LicenceIsRefusedWhenAbsentForeignOrTampered()
        Dim programLockbox As New LockboxManager.LockboxManager(NewFolder())
        Dim manager As New OfflineLicenseManager(programLockbox)

        Assert.False(manager.LoadLicense(Path.Combine(NewFolder(), "Common.xml")))
        Assert.False(manager.LoadLicense(WriteLicence("other-domain.example", "0000")))

        ' A licence file whose content was altered no longer reads as a licence.
        Dim licencePath = WriteLicence("other-domain.example", "0000")
        File.WriteAllText(licencePath, File.ReadAllText(licencePath).Replace("<", "< "))
        Assert.False(manager.LoadLicense(licencePath))

        Assert.True(String.IsNullOrEmpty(programLockbox.GetString("IsAuthenticated")))
    End Sub

    <Fact>
    Public Sub PlanIsTheExpiredOneOnceTheStoredDateHasPassed()
        Dim programLockbox As New LockboxManager.LockboxManager(NewFolder())
        Dim plan As New LocalSubscriptionSettingsManager(programLockbox)
        ' Nothing stored: no date counts as expired, and there is no plan, so every feature stays off.
        Assert.True(plan.IsSubscriptionExpired())
        Assert.Empty(plan.GetSubscriptionAppSettings(-1))

        ' The keys the offline licence writes, with a date already gone.
        programLockbox.PutString("SubscriptionAppSettings-1", "[{""App"":18,""IsEnable"":true}]")
        programLockbox.PutString("ExpirePlanAppSettings", "[{""App"":18,""IsEnable"":false}]")
        programLockbox.PutMySubscriptionExpirationDate(Now.AddDays(-1))
        Assert.False(plan.GetSubscriptionAppSettings(-1).Single().IsEnable)
    End Sub
End Class
