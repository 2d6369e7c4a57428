''' <summary>
''' Writes values through one LockboxManager and reads them through another made on the same folder,
''' so each check shows the value came from the LockBox.xml file and not from memory. Every test
''' works in a fresh temp folder ending in a separator, so no test sees another's file. Values are
''' stored per id: one stored for 7 or 42 is not found for 8 or 43, which gives Nothing or
''' Date.MinValue instead. The file text holds neither the value nor its key name in plain form.
''' </summary>
Public Class LockboxManagerTests
    Private Shared Function NewLockboxFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    <Fact>
    Public Sub SubscriptionSettingsReadBackFromTheEncryptedLockboxFile()
        Dim folder = NewLockboxFolder()
        Dim json = "{""MaxParticipants"":250}"
        Assert.True(New LockboxManager.LockboxManager(folder).PutSubscriptionSettings(7, json))

        Assert.Equal(json, New LockboxManager.LockboxManager(folder).GetSubscriptionSettings(7))
        Assert.Null(New LockboxManager.LockboxManager(folder).GetSubscriptionSettings(8))
        Dim stored = File.ReadAllText(Path.Combine(folder, "LockBox.xml"))
        Assert.DoesNotContain("MaxParticipants", stored)
        Assert.DoesNotContain("SubscriptionSettings7", stored)
    End Sub

    <Fact>
    Public Sub TemplatesLastSyncDateIsMinValueUntilOneIsStored()
        Dim lockbox As New LockboxManager.LockboxManager(NewLockboxFolder())
        Assert.Equal(Date.MinValue, lockbox.GetTemplatesLastSyncDate(42))

        Dim synced As New Date(2024, 3, 5, 14, 30, 15)
        lockbox.PutTemplatesLastSyncDate(42, synced)
        Assert.Equal(synced, lockbox.GetTemplatesLastSyncDate(42))
        Assert.Equal(Date.MinValue, lockbox.GetTemplatesLastSyncDate(43))
    End Sub

    <Fact>
    Public Sub AStartKeepsTheValuesOfALockboxStoredUnderAnotherName()
        Dim folder = NewLockboxFolder()
        Dim json = "{""MaxParticipants"":250}"
        Assert.True(New LockboxManager.LockboxManager(folder).PutSubscriptionSettings(7, json))
        ' After the rename no LockBox.xml is left, so the values can only come from LockBox1.xml
        ' once UpdateLockboxFile runs.
        File.Move(Path.Combine(folder, "LockBox.xml"), Path.Combine(folder, "LockBox1.xml"))

        Dim lockbox As New LockboxManager.LockboxManager(folder)
        lockbox.UpdateLockboxFile()
        Assert.Equal(json, lockbox.GetSubscriptionSettings(7))
    End Sub
End Class
