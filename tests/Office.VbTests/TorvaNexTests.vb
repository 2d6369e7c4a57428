Imports TorvaNex

Public Class TorvaNexTests
    ' The folder ExportManager writes its reports to, emptied in a new temp root.
    Private Shared Function EmptyReportsFolder() As String
        ' This is called only for its side effect: it makes sure TestFiles' shared constructor has
        ' pointed XDG_DATA_HOME at AppDataFolder before the exporter resolves its paths.
        TestFiles.NewTempFolder()
        ' AppDataFolder is shared by every test in the run, so the folder is emptied to leave
        ' exactly one CSV for Single() to find.
        Dim reportsFolder = Path.Combine(TestFiles.AppDataFolder, "Dorravo", "EZ-VOTE Connect", "Reports")
        If Directory.Exists(reportsFolder) Then Directory.Delete(reportsFolder, True)
        Return reportsFolder
    End Function

    <Fact>
    Public Sub ResultsByQuestionExportsAsCsvInTheReportsFolder()
        Dim reportsFolder = EmptyReportsFolder()

        ' The calls 028 makes for a results-by-question export.
        Dim exporter As New ExportManager
        exporter.Initialize(IExportManager.ExportTypeEnumeration.ResultsByQuestion)
        exporter.SetExportFileType(IExportManager.ExportFileTypeEnumeration.CSV)
        exporter.SetExportFileOrientation(IExportManager.ExportFileOrientationEnumeration.Portrait)
        exporter.SetPresentationName("Town Meeting")
        exporter.SetPollStartedDateTime(New Date(2026, 3, 1, 19, 0, 0))
        exporter.SetMetaData("")
        ' The third argument is 0 for a plain poll. The timeline test passes 3 for a three-second
        ' timeline.
        exporter.SetQuestion(1, "Approve the budget?", 0, False, False, "", "", "", "none", False)
        exporter.SetAnswerText(1, 1, "Yes")
        exporter.SetAnswerText(1, 2, "No")
        For answer As Integer = 1 To 2
            exporter.SetAnswerIsCorrect(1, answer, False)
            exporter.SetAnswerPoints(1, answer, 0)
        Next
        exporter.SetAnswerKeypadSerialNumbers(1, 1, New List(Of String) From {"K1", "K2", "K3"}, Nothing)
        exporter.SetAnswerKeypadSerialNumbers(1, 2, New List(Of String) From {"K4"}, Nothing)
        ' Four participants make the percentages 3 of 4 = 75% and 1 of 4 = 25%.
        For participant As Integer = 1 To 4
            exporter.SetParticipant(participant, "K" & participant, 1D)
        Next
        exporter.Export()

        Dim csvLines = File.ReadAllLines(Directory.GetFiles(reportsFolder, "*.csv").Single())
        ' The title row is padded with trailing commas, which are trimmed before comparing.
        Assert.Equal("Result By Question", csvLines(0).TrimEnd(","c))
        Assert.Contains(csvLines, Function(line) line.StartsWith("Presentation Name: Town Meeting"))
        Assert.Contains(csvLines, Function(line) line.StartsWith("1) Approve the budget?"))
        ' An answer row has an empty first cell, then the percent, the count and "ordinal) text".
        Assert.Contains(csvLines, Function(line) line = ",75%,3,1) Yes")
        Assert.Contains(csvLines, Function(line) line = ",25%,1,2) No")
        ' The totals row adds the counts, 3 + 1 = 4, at 100%.
        Assert.Contains(csvLines, Function(line) line.StartsWith("Totals,100%,4,"))
    End Sub

    ' A results-by-question export of one question whose answers got 3 and 1 responses.
    Private Shared Function ResultsByQuestionExporter() As ExportManager
        Dim exporter As New ExportManager
        exporter.Initialize(IExportManager.ExportTypeEnumeration.ResultsByQuestion)
        exporter.SetExportFileType(IExportManager.ExportFileTypeEnumeration.CSV)
        exporter.SetExportFileOrientation(IExportManager.ExportFileOrientationEnumeration.Portrait)
        exporter.SetQuestion(1, "Approve the budget?", 0, False, False, "", "", "", "none", False)
        exporter.SetAnswerText(1, 1, "Yes")
        exporter.SetAnswerText(1, 2, "No")
        exporter.SetAnswerKeypadSerialNumbers(1, 1, New List(Of String) From {"K1", "K2", "K3"}, Nothing)
        exporter.SetAnswerKeypadSerialNumbers(1, 2, New List(Of String) From {"K4"}, Nothing)
        Return exporter
    End Function

    <Fact>
    Public Sub ResultsByQuestionWithoutParticipantsShowsZeroPercentWithTheCounts()
        Dim reportsFolder = EmptyReportsFolder()

        ' With no participants set, each answer shows 0% while still listing its counts, and the
        ' totals row stays at 100% with 4.
        ResultsByQuestionExporter().Export()

        Dim csvLines = File.ReadAllLines(Directory.GetFiles(reportsFolder, "*.csv").Single())
        Assert.Contains(csvLines, Function(line) line = ",0%,3,1) Yes")
        Assert.Contains(csvLines, Function(line) line = ",0%,1,2) No")
        Assert.Contains(csvLines, Function(line) line.StartsWith("Totals,100%,4,"))
    End Sub

    <Fact>
    Public Sub ResultsByQuestionExportThatFailsReachesTheCaller()
        Dim reportsFolder = EmptyReportsFolder()
        ' A file where the reports folder should be, so the report cannot be written.
        Directory.CreateDirectory(Path.GetDirectoryName(reportsFolder))
        File.WriteAllText(reportsFolder, "")

        Try
            Dim exporter = ResultsByQuestionExporter()
            exporter.SetParticipant(1, "K1", 1D)
            ' The IOException from writing the report propagates out of Export instead of being
            ' swallowed.
            Assert.Throws(Of IOException)(Sub() exporter.Export())
        Finally
            ' The file is removed because EmptyReportsFolder only checks for and deletes a
            ' directory, so a leftover file would break later tests.
            File.Delete(reportsFolder)
        End Try
    End Sub

    <Fact>
    Public Sub TimelineExportWritesEachKeypadsTagAndTextUnderTheirHeaders()
        Dim reportsFolder = EmptyReportsFolder()

        ' The calls 028 makes for a timeline export: a 3-second timeline poll, then a plain poll.
        Dim exporter As New ExportManager
        exporter.Initialize(IExportManager.ExportTypeEnumeration.Timeline)
        exporter.SetExportFileType(IExportManager.ExportFileTypeEnumeration.CSV)
        exporter.SetPresentationName("Training Video")
        exporter.SetPollStartedDateTime(New Date(2026, 3, 1, 10, 0, 0))
        exporter.SetMetaData("")
        ' A length of 3 gives three one-second columns, 00:00:01 to 00:00:03.
        exporter.SetQuestion(1, "Timeline", 3, False, False, "", "", "", "none", False)
        exporter.SetAnswerText(1, 1, "Answer 1")
        ' A response at video time 2000 lands in the 00:00:02 column, where K1's row shows 1.
        exporter.SetAnswerKeypadSerialNumbers(1, 1, New List(Of String) From {"K1"}, New List(Of ResponseSpecificDetail) From {New ResponseSpecificDetail With {.KeypadSerialNumber = "K1", .ResponseVideoTime = 2000}})
        exporter.SetQuestion(2, "Clear?", 0, False, False, "", "", "", "none", False)
        exporter.SetAnswerText(2, 1, "Yes")
        exporter.SetAnswerKeypadSerialNumbers(2, 1, New List(Of String) From {"K1"}, New List(Of ResponseSpecificDetail) From {New ResponseSpecificDetail With {.KeypadSerialNumber = "K1"}})
        ' The texting slide is numbered after the two questions, so its header is "3) Comments".
        exporter.SetTextingSlideTitle(1, "Comments")
        exporter.SetTextingSlideText(1, "K1", New Date(2026, 3, 1, 10, 5, 0), "Good")
        exporter.SetParticipant(1, "K1", 1D)
        ' The Tag descriptor becomes the column right after the keypad serial number.
        exporter.SetParticipantDescriptorValue(1, New KeyValuePair(Of String, String)("Tag", "ANN"))
        exporter.Export()

        Dim csvLines = File.ReadAllLines(Directory.GetFiles(reportsFolder, "*.csv").Single())
        Assert.Contains("Keypad Serial Number,Tag,00:00:01,00:00:02,00:00:03,2) Clear?,3) Comments", csvLines)
        ' K1's row has ANN, blanks at seconds 1 and 3 with 1 at second 2, then Yes for the plain
        ' poll and Good for the texting slide.
        Assert.Contains("K1,ANN,,1,,Yes,Good", csvLines)
    End Sub

    <Fact>
    Public Sub AllDataExportOfASessionWithOnlyATextingSlideListsItsTexts()
        Dim reportsFolder = EmptyReportsFolder()

        Dim exporter As New ExportManager
        exporter.Initialize(IExportManager.ExportTypeEnumeration.AllData)
        exporter.SetExportFileType(IExportManager.ExportFileTypeEnumeration.CSV)
        exporter.SetPresentationName("Feedback")
        exporter.SetPollStartedDateTime(New Date(2026, 3, 1, 10, 0, 0))
        exporter.SetMetaData("")
        ' With no questions at all, the texting slide is numbered 1 in its header.
        exporter.SetTextingSlideTitle(1, "Comments")
        exporter.SetTextingSlideText(1, "K1", New Date(2026, 3, 1, 10, 5, 0), "Good")
        exporter.SetParticipant(1, "K1", 1D)
        exporter.Export()

        Dim csvLines = File.ReadAllLines(Directory.GetFiles(reportsFolder, "*.csv").Single())
        Assert.Contains(csvLines, Function(line) line.EndsWith(",1) Comments"))
        ' K1's row ends with the text it sent.
        Assert.Contains(csvLines, Function(line) line.StartsWith("K1,") AndAlso line.EndsWith(",Good"))
    End Sub
End Class
