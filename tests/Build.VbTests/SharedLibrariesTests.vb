Imports CloudVotePathsLocator
Imports CSVLibrary
Imports LoggingLibrary

Public Class SharedLibrariesTests
    ''' <summary>
    ''' Each call makes a new folder under the temp path, named by a GUID in N format (32 hex
    ''' digits, no dashes), so tests do not see each other's files.
    ''' </summary>
    Private Shared Function NewTempFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    <Fact>
    Public Sub CsvFileSavedWithHeaderReadsBackItsRecords()
        Dim folder = NewTempFolder()
        Dim saved As New CSVFile With {.Path = folder, .FileName = "people.csv", .Header = "Key,Tag"}
        saved.Records.Add("1,Ann")
        saved.Records.Add("2,Bob")
        ' The header is written first, so a second instance loading with True takes the first line
        ' as its Header and returns only the two records after it.
        saved.SaveRecordsAsFile(True)

        Dim loaded As New CSVFile With {.Path = folder, .FileName = "people.csv"}
        Assert.Equal({"1,Ann", "2,Bob"}, loaded.LoadRecordsFromFile(True))
        Assert.Equal("Key,Tag", loaded.Header)
    End Sub

    <Fact>
    Public Sub CsvFileSavedAgainReplacesTheFileAndWritesTheHeaderOnlyWhenAsked()
        Dim folder = NewTempFolder()
        Dim first As New CSVFile With {.Path = folder, .FileName = "r.csv", .Header = "H"}
        first.Records.Add("a")
        first.SaveRecordsAsFile(True)
        Dim second As New CSVFile With {.Path = folder, .FileName = "r.csv", .Header = "H"}
        second.Records.Add("b")
        ' The second save uses the same name and skips the header, and only its one record may
        ' remain, so the save replaces the file instead of appending to it.
        second.SaveRecordsAsFile(False)

        Assert.Equal({"b"}, File.ReadAllLines(Path.Combine(folder, "r.csv")))
    End Sub

    <Fact>
    Public Sub LoggingWritesInformationAndExceptionLines()
        Dim folder = NewTempFolder()
        Dim logger As New Logging("UnitTest", folder)
        logger.LogInformation("Caller()", "Start")
        logger.LogException("Caller()", New InvalidOperationException("boom"))

        ' The log file is named after the logger's name plus .log; each line holds the level and
        ' the caller in brackets, and exceptions show their full type name and message.
        Dim lines = File.ReadAllText(Path.Combine(folder, "UnitTest.log"))
        Assert.Contains("INFO [Caller()] Start", lines)
        Assert.Contains("ERROR [Caller()] System.InvalidOperationException: boom", lines)
    End Sub

    <Fact>
    Public Sub ObjectSerializerReadsBackWhatItSavedAndNothingForAMissingFile()
        Dim folder = NewTempFolder()
        Dim file = Path.Combine(folder, "settings.xml")
        Dim serializer As New ObjectSerializer()
        ' A successful save returns True, and reading a file that does not exist is expected to
        ' give Nothing instead of throwing.
        Assert.True(serializer.SerializeToFile(New List(Of String) From {"PollingHubConnectionURL", "http://127.0.0.1:5080/"}, file))

        Assert.Equal({"PollingHubConnectionURL", "http://127.0.0.1:5080/"}, serializer.DeserializeFromFile(Of List(Of String))(file))
        Assert.Null(serializer.DeserializeFromFile(Of List(Of String))(Path.Combine(folder, "missing.xml")))
    End Sub

    <Fact>
    Public Sub PathsLocatorMapsCallerNamesToTheirFolders()
        ' Two pairs of location names must resolve to the same folder, None must give the empty
        ' string, and the Logs path ends with a trailing backslash.
        Dim logs = PathsLocator.GetFolderPath(PathsLocator.LocationNames.Logs)
        Assert.Equal(PathsLocator.GetFolderPath(PathsLocator.LocationNames.CloudVoteLogging), logs)
        Assert.EndsWith("\Dorravo\EZ-VOTE Connect\Logs\", logs)
        Assert.Equal(PathsLocator.GetFolderPath(PathsLocator.LocationNames.LockboxLocation), PathsLocator.GetFolderPath(PathsLocator.LocationNames.DorravoLockboxPath))
        Assert.Equal(String.Empty, PathsLocator.GetFolderPath(PathsLocator.LocationNames.None))
    End Sub
End Class
