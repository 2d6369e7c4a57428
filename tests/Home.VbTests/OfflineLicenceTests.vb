Imports EZVOTEConnect
Imports Newtonsoft.Json

''' <summary>
''' The offline licence as the home window loads it (MainWindow.LoadLicense): a lockbox file holding the
''' subscription, bound to this computer's domain or thumbprint.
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
    Public Sub LicenceBoundToThisComputerSignsInOffline()
        Dim programLockbox As New LockboxManager.LockboxManager(NewFolder())

        Assert.True(New OfflineLicenseManager(programLockbox).LoadLicense(WriteLicence(Environment.UserDomainName, "")))
        Assert.Equal("True", programLockbox.GetString("IsAuthenticated"))
        Assert.Equal("OFFLINE-7", programLockbox.GetString("MostRecentAccessKey"))
        Assert.Equal("True", programLockbox.GetString("ForceOffline"))

        ' A licence for another domain holds when it was requested from this computer (its thumbprint).
        Assert.True(New OfflineLicenseManager(programLockbox).LoadLicense(WriteLicence("other-domain.example", ThumbPrint.Value)))
    End Sub

    <Fact>
    Public Sub LicenceIsRefusedWhenAbsentForeignOrTampered()
        Dim programLockbox As New LockboxManager.LockboxManager(NewFolder())
        Dim manager As New OfflineLicenseManager(programLockbox)

        Assert.False(manager.LoadLicense(Path.Combine(NewFolder(), "Common.xml")))
        Assert.False(manager.LoadLicense(WriteLicence("other-domain.example", "0000")))

        Dim licencePath = WriteLicence(Environment.UserDomainName, "")
        Dim bytes = File.ReadAllBytes(licencePath)
        Dim middle = bytes.Length \ 2
        bytes(middle) = If(bytes(middle) = AscW("A"c), CByte(AscW("B"c)), CByte(AscW("A"c)))
        File.WriteAllBytes(licencePath, bytes)
        Assert.False(manager.LoadLicense(licencePath))

        Assert.True(String.IsNullOrEmpty(programLockbox.GetString("IsAuthenticated")))
    End Sub
End Class
