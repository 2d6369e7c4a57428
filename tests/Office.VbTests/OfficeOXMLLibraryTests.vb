Imports DocumentFormat.OpenXml.Packaging
Imports OfficeOXMLLibrary
Imports S = DocumentFormat.OpenXml.Spreadsheet
Imports W = DocumentFormat.OpenXml.Wordprocessing

Public Class OfficeOXMLLibraryTests
    <Fact>
    Public Async Function ImportsADeckIntoOneQuestionGroupWithSlideImages() As Task
        ' Slide 1 of this deck carries the session question, answer, response and settings shapes,
        ' and slide 2 is a plain title-and-content slide.
        Dim deckPath = TestFiles.WritePolledDeck(TestFiles.NewTempFolder())
        Dim importer As New ImportedSession With {.ImportedSessionType = ImportedSession.ImportedSessionTypeEnumeration.QuestionsAndAnswers}

        ' The deck has no section list, and the import still yields exactly one group holding both
        ' slides.
        Await importer.ImportSessionFromPowerPoint2013(deckPath)

        Dim questions = importer.ImportedQuestionGroups.Single().ImportedQuestions
        Assert.Equal({"Capital of France?", "Best season?"}, questions.Select(Function(q) q.QuestionText))
        Assert.Equal({"Paris", "Rome", "Oslo"}, questions(0).ImportedAnswers.Select(Function(a) a.AnswerText))
        ' Slide 1's correctness matches its session answer data, where only Paris has c set to
        ' True.
        Assert.Equal({True, False, False}, questions(0).ImportedAnswers.Select(Function(a) a.IsCorrect))
        Assert.Equal({"Summer", "Winter"}, questions(1).ImportedAnswers.Select(Function(a) a.AnswerText))
        ' The plain second slide still gets a background image written to disk by the import.
        Assert.True(File.Exists(questions(1).BackgroundImageFileFullPathName))
    End Function

    <Fact>
    Public Sub CorrectAndPointsMarkersOfAnImportedSlideSetItsAnswers()
        Dim folder = TestFiles.NewTempFolder()
        ' The name "Trivia.pptx" must not exist yet because WriteDeck opens the archive in Create
        ' mode, and the section name puts every slide in one section.
        Dim deckPath = TestFiles.WriteDeck(Path.Combine(folder, "Trivia.pptx"), {
            New TestFiles.DeckSlide With {.Title = "Capital of Italy?", .Items = {"[CORRECT] Rome", "[POINTS=50] Milan", "Turin"}},
            New TestFiles.DeckSlide With {.Title = "Largest ocean?", .Items = {"[correct points = 300] Pacific", "Atlantic"}}}, "#Category: Geography")
        ' With a QA_Trivia session the single group comes back as a trivia group, as the next
        ' assertions check.
        Dim importer As New ImportedSession With {.ImportedSessionType = ImportedSession.ImportedSessionTypeEnumeration.QA_Trivia, .ImportFolderName = folder}

        importer.ImportSessionFromPowerPoint(deckPath)

        Dim group = importer.ImportedQuestionGroups.Single()
        Assert.Equal(ImportedQuestionGroup.ImportedQuestionGroupTypeEnumeration.TriviaQuestionGroup, group.ImportedQuestionGroupType)
        Dim first = group.ImportedQuestions(0).ImportedAnswers
        ' The bracketed markers are cut from the answer text, but the space after each marker
        ' stays, so "[CORRECT] Rome" becomes " Rome".
        Assert.Equal({" Rome", " Milan", "Turin"}, first.Select(Function(a) a.AnswerText))
        Assert.Equal({True, False, False}, first.Select(Function(a) a.IsCorrect))
        ' A correct answer without points gets 100 times the slide's place in its section.
        Assert.Equal({100, 50, 0}, first.Select(Function(a) a.AnswerPoints))
        ' The lower-case marker with spaces around the equals sign still parses: Pacific gets its
        ' explicit 300 points, and the unmarked Atlantic gets 0.
        Assert.Equal({300, 0}, group.ImportedQuestions(1).ImportedAnswers.Select(Function(a) a.AnswerPoints))
    End Sub

    <Fact>
    Public Sub SectionsAreReadFromADeckWithAnotherPresentationExtension()
        Dim folder = TestFiles.NewTempFolder()
        Dim deckPath = TestFiles.WriteDeck(Path.Combine(folder, "Guides.pptx"), {
            New TestFiles.DeckSlide With {.Title = "Capital of Italy?", .Items = {"[CORRECT] Rome", "Milan"}}}, "#Category: Geography")
        ' Current editors also store drawing guides in the presentation's extension list.
        Using zip = System.IO.Compression.ZipFile.Open(deckPath, System.IO.Compression.ZipArchiveMode.Update)
            ' An entry's text can't be edited in place, so the test reads it whole, deletes the
            ' entry and writes a new one under the same name.
            Dim entry = zip.GetEntry("ppt/presentation.xml")
            Dim xml As String
            Using reader As New StreamReader(entry.Open())
                xml = reader.ReadToEnd()
            End Using
            ' The old entry is deleted before the new one is created, so the archive never holds
            ' two entries named ppt/presentation.xml.
            entry.Delete()
            Using writer As New StreamWriter(zip.CreateEntry("ppt/presentation.xml").Open())
                ' The replacement puts the new extension first inside extLst, ahead of the section
                ' list, so the reader has to find sections when they are not the first extension.
                writer.Write(xml.Replace("<p:extLst>", "<p:extLst><p:ext uri=""{EFAFB233-063F-42B5-8137-9DF3F51BA10A}""><p15:sldGuideLst xmlns:p15=""http://schemas.microsoft.com/office/powerpoint/2012/main""/></p:ext>"))
            End Using
        End Using
        Dim importer As New ImportedSession With {.ImportedSessionType = ImportedSession.ImportedSessionTypeEnumeration.QA_Trivia, .ImportFolderName = folder}

        importer.ImportSessionFromPowerPoint(deckPath)

        ' The one slide still imports as one question, which shows the section list was found past
        ' the extra extension.
        Assert.Equal({"Capital of Italy?"}, importer.ImportedQuestionGroups.Single().ImportedQuestions.Select(Function(q) q.QuestionText))
    End Sub

    <Fact>
    Public Sub SlidesListedWithoutSectionsCarryTheirSlideParts()
        Dim deckPath = TestFiles.WriteDeck(Path.Combine(TestFiles.NewTempFolder(), "Plain.pptx"), {
            New TestFiles.DeckSlide With {.Title = "First?", .Items = {"Yes", "No"}},
            New TestFiles.DeckSlide With {.Title = "Second?", .Items = {"Yes", "No"}}})

        Using document = PresentationDocument.Open(deckPath, False)
            ' Without a section list the helper returns a single entry, and its SlidesInfo holds
            ' both slides in deck order.
            Dim slides = New PowerPointHelper().GetSlidesInfoFromPowerPointFile(document).Single().SlidesInfo

            ' Each entry carries its SlidePart, so the title can be read straight from the part.
            Assert.Equal({"First?", "Second?"}, slides.Select(Function(s) PowerPointHelper.GetSlideTitle(s.SlidePart)))
        End Using
    End Sub

    <Fact>
    Public Sub WordResponseSummaryHoldsEachQuestionWithItsChartDataTeamsAndTexts()
        Dim folder = TestFiles.NewTempFolder()
        Dim imagePath = Path.Combine(folder, "Slide1.JPG")
        ' A small blank JPEG gives each question an image to embed, since ShowImage is on.
        Using image As New System.Drawing.Bitmap(64, 48)
            image.Save(imagePath, System.Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        Dim report As New ResponseSummaryReportManager With {.ReportFolderPath = folder, .ReportFileName = "Summary.docx", .ShowText = True, .ShowImage = True}
        For ordinal As Integer = 1 To 2
            Dim question As New QuestionResponseSummary With {.QuestionOrdinal = ordinal, .QuestionText = "Question " & ordinal, .QuestionImageFilePath = imagePath}
            ' Yes gets 3 times the ordinal, so question 1 has 3 Yes responses and question 2 has
            ' 6.
            question.AnswerResponseSummaries.Add(New AnswerResponseSummary With {.AnswerOrdinal = 1, .AnswerText = "Yes", .ResponseCount = 3 * ordinal})
            question.AnswerResponseSummaries.Add(New AnswerResponseSummary With {.AnswerOrdinal = 2, .AnswerText = "No", .ResponseCount = 1})
            question.TeamScoreSummaries.Add(New TeamScoreSummary With {.TeamOrdinal = 1, .TeamName = "Red Team", .TeamSlideScore = 10, .TeamTotalScore = 10 * ordinal})
            report.ReportQuestionResponseSummaries.Add(question)
        Next
        report.ReportTextMessageSummary.TextMessages.Add(New ImportedTextMessage With {.RecordedDateTime = New Date(2026, 1, 2, 9, 30, 0), .Text = "Great session"})

        report.CreateReport()

        Using document = WordprocessingDocument.Open(Path.Combine(folder, "Summary.docx"), False)
            ' All text runs are joined into one string so that each Contains check can search the
            ' whole body.
            Dim bodyText = String.Join("|", document.MainDocumentPart.Document.Body.Descendants(Of W.Text)().Select(Function(t) t.Text))
            Assert.Contains("Question 1", bodyText)
            Assert.Contains("Question 2", bodyText)
            Assert.Contains("Red Team", bodyText)
            Assert.Contains("Great session", bodyText)
            Dim charts = document.MainDocumentPart.ChartParts.ToList()
            ' One chart per question gives two chart parts.
            Assert.Equal(2, charts.Count)
            ' Each chart's embedded workbook holds that question's counts in column B.
            Dim firstCounts = charts.Select(Function(chart) ReadCell(chart.EmbeddedPackagePart, "B2")).OrderBy(Function(v) v)
            Assert.Equal({"3", "6"}, firstCounts)
        End Using
    End Sub

    ''' <summary>
    ''' Opens the chart's embedded workbook read-only and returns the raw CellValue text, so numbers
    ''' come back as strings such as "3". Single throws unless there is exactly one worksheet and
    ''' exactly one cell with that reference.
    ''' </summary>
    Private Shared Function ReadCell(ByVal workbookPart As EmbeddedPackagePart, ByVal reference As String) As String
        Using stream = workbookPart.GetStream(), workbook = SpreadsheetDocument.Open(stream, False)
            Return workbook.WorkbookPart.WorksheetParts.Single().Worksheet.Descendants(Of S.Cell)().Single(Function(c) c.CellReference = reference).CellValue.Text
        End Using
    End Function

    <Fact>
    Public Sub ImportsParticipantRowsFromAnExcelSheet()
        Dim workbookPath = Path.Combine(TestFiles.NewTempFolder(), "Participants.xlsx")
        Using workbook = SpreadsheetDocument.Create(workbookPath, DocumentFormat.OpenXml.SpreadsheetDocumentType.Workbook)
            Dim bookPart = workbook.AddWorkbookPart()
            Dim sheetPart = bookPart.AddNewPart(Of WorksheetPart)()
            ' Inline-string cells keep the text in the sheet itself, so the workbook needs no
            ' shared-string part.
            Dim cell = Function(reference As String, text As String) New S.Cell With {.CellReference = reference, .DataType = S.CellValues.InlineString, .InlineString = New S.InlineString(New S.Text(text))}
            sheetPart.Worksheet = New S.Worksheet(New S.SheetData(
                New S.Row(cell("A1", "Keypad"), cell("B1", "Last"), cell("C1", "First")) With {.RowIndex = 1UI},
                New S.Row(cell("A2", "1A2B3C"), cell("B2", "Smith"), cell("C2", "Ann")) With {.RowIndex = 2UI},
                New S.Row(cell("A4", "00FF10"), cell("B4", "Jones"), cell("C4", "Bob")) With {.RowIndex = 4UI}))
            ' The sheet is found by its name "Roster" and linked to its part through the
            ' relationship id.
            bookPart.Workbook = New S.Workbook(New S.Sheets(New S.Sheet With {.Name = "Roster", .SheetId = 1UI, .Id = bookPart.GetIdOfPart(sheetPart)}))
        End Using

        Dim participants = New OfficeParticipantPod().ImportFromExcel(workbookPath, "Roster")

        ' The header row is not returned, and the missing row 3 adds no empty participant. Columns
        ' A, B and C map to keypad hex, last name and first name.
        Assert.Equal({"1A2B3C|Smith|Ann", "00FF10|Jones|Bob"}, participants.Select(Function(p) p.KeypadSerialNumberHex & "|" & p.LastName & "|" & p.FirstName))
        ' The hex text is parsed as a number: "1A2B3C" gives &H1A2B3C, which is 1715004.
        Assert.Equal(&H1A2B3C, participants(0).KeypadSerialNumberInteger)
    End Sub
End Class
