Imports AppCenterServiceProxy

Public Class LicenceTests
    ''' <summary>
    ''' A 3PL file whose content does not match the checksum in its name is refused.
    ''' </summary>
    <Fact>
    Public Sub CsvLicenceIsRefusedWhenItsContentDoesNotMatchItsChecksum()
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim app As New AppIdentifier With {.AppID = AppIdentifier.AppIDEnumeration.EZVotePro_v1}
        File.WriteAllText(Path.Combine(folder, "3PL" & New String("0"c, 64) & ".csv"), "BASE-8," & CInt(app.AppID) & ",12/31/2099" & Environment.NewLine)

        ' The program keeps its licence files under My Documents; the check is pointed at the temp folder.
        Dim proxy As New AppCenterServiceProxy.AppCenterServiceProxy(False)
        GetType(AppCenterServiceProxy.AppCenterServiceProxy).GetField("LicenseDataStorePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(proxy, folder)

        Dim refused = Assert.Throws(Of Exception)(Function() proxy.IsBaseCSVLicensed("BASE-8", app, Date.Today))
        Assert.Contains("CheckSum inconsistency", refused.InnerException.Message)
    End Sub
End Class
