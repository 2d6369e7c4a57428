Imports EZVOTEConnect
Imports LoggingLibrary
Imports PollDataStore
Imports PollModels
Imports PollServiceLibrary
Imports SubscriptionModels
Imports TorvaNex

' The tests of this project move the local application data folder; run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Participants registered to the active polling session as the slide show registers them (key and
''' tag only), read back from the local store and handed to the All Data export as the home window
''' hands them on.
''' </summary>
Public Class ParticipantExportTests
    Private Shared ReadOnly AppDataFolder As String = PrepareAppDataFolder()

    Private Shared Function PrepareAppDataFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "PresenterExportTests" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", folder)
        Return folder
    End Function

    <Fact>
    Public Sub AllDataExportWritesWeightAndTagOfRegisteredParticipants()
        Dim store As New PollService(New LiteDBRepository(New Logging("Litedb")), "", "", GenericDataStore.DataStoreLocationEnumeration.Local, "v1", True)
        Dim credential As New Credential With {.SubscriptionKey = "78", .WebAppID = WebAppIdentifier.WebAppIDEnumeration.EZVotePro_v1}
        For Each row In {({"000101", "ANN"}), ({"000102", "BOB"})}
            store.RegisterParticipantToPollingSession(credential, New PollModels.Participant With {.ParticipantKey = row(0), .Tag = row(1), .IsLatecomer = False})
        Next

        Dim exporter As New ExportManager
        exporter.Initialize(IExportManager.ExportTypeEnumeration.AllData)
        exporter.SetExportFileType(IExportManager.ExportFileTypeEnumeration.CSV)
        exporter.SetExportFileOrientation(IExportManager.ExportFileOrientationEnumeration.Portrait)
        exporter.SetPresentationName("Staff Meeting")
        exporter.SetPollStartedDateTime(New Date(2026, 3, 1, 9, 0, 0))
        exporter.SetMetaData("")
        exporter.SetQuestion(1, "Lunch at noon?", 0, False, False, "", "", "", "none", False)
        exporter.SetAnswerText(1, 1, "Yes")
        exporter.SetAnswerText(1, 2, "No")
        exporter.SetAnswerKeypadSerialNumbers(1, 1, New List(Of String) From {"000101"})
        exporter.SetAnswerKeypadSerialNumbers(1, 2, New List(Of String) From {"000102"})
        Dim tagLabel = New MainWindowViewModel().EmployeeTagLabelText
        Dim ordinal = 0
        For Each registered In store.GetPollingSessionParticipants(credential, "0")
            ordinal += 1
            exporter.SetParticipant(ordinal, registered.ParticipantKey, registered.Weight)
            exporter.SetParticipantDescriptorValue(ordinal, New KeyValuePair(Of String, String)(tagLabel, registered.Tag))
        Next
        exporter.Export()

        ' Where the report goes: the paths locator reads the data folder once, when the first test class uses it.
        Dim reportsFolder = CloudVotePathsLocator.PathsLocator.GetFolderPath(CloudVotePathsLocator.PathsLocator.LocationNames.ExcelHTMLReportsDirectory).Replace("\"c, Path.DirectorySeparatorChar)
        Dim csvLines = File.ReadAllLines(Directory.GetFiles(reportsFolder, "*.csv").Single())
        Assert.Contains("Keypad Serial Number,First Name,Last Name,Tag,Weighted Response,1) Lunch at noon?", csvLines)
        Assert.Contains("000101,,,ANN,1,Yes", csvLines)
        Assert.Contains("000102,,,BOB,1,No", csvLines)
    End Sub
End Class
