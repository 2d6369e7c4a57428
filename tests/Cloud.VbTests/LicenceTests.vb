Imports AppCenterServiceProxy

Public Class LicenceTests
    ''' <summary>
    ''' The exported 3PL file licenses its base for the app until its date; once its content no longer
    ''' matches the checksum in its name, the check refuses it.
    ''' </summary>
    <Fact>
    Public Sub CsvLicenceHoldsUntilTheFileIsTampered()
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim app As New AppIdentifier With {.AppID = AppIdentifier.AppIDEnumeration.EZVotePro_v1}
        Dim licence As New License With {.ExpirationDate = New Date(2030, 1, 31), .LicenseState = AppCenterServiceReference.License.LicenseStateEnumeration.Full}
        licence.BaseSerialNumbers.Add("BASE-7")
        licence.AppIdentifiers.Add(app)
        Dim store As New LicenseDataStore(False)
        store.Licenses.Add(licence)
        store.Export(folder)

        ' The program keeps its licence files under My Documents; the check is pointed at the temp folder.
        Dim proxy As New AppCenterServiceProxy.AppCenterServiceProxy(False)
        GetType(AppCenterServiceProxy.AppCenterServiceProxy).GetField("LicenseDataStorePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(proxy, folder)

        Assert.True(proxy.IsBaseCSVLicensed("base-7", app, New Date(2030, 1, 31)))
        Assert.False(proxy.IsBaseCSVLicensed("BASE-7", app, New Date(2030, 2, 1)))

        Dim file = Directory.GetFiles(folder, "3PL*.csv").Single()
        IO.File.AppendAllText(file, "BASE-8," & CInt(app.AppID) & ",12/31/2099" & Environment.NewLine)
        Dim refused = Assert.Throws(Of Exception)(Function() proxy.IsBaseCSVLicensed("BASE-8", app, Date.Today))
        Assert.Contains("CheckSum inconsistency", refused.InnerException.Message)
    End Sub
End Class
