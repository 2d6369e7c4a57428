Imports System.IO
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports W = DocumentFormat.OpenXml.Wordprocessing

Partial Public Class ResponseSummaryReportManager

    ''' <summary>
    ''' Plain document settings: 100% zoom and half-inch tab stops.
    ''' </summary>
    Private Sub GenerateDocumentSettingsPartContent(ByVal TargetDocumentSettingsPart As DocumentSettingsPart)
        TargetDocumentSettingsPart.Settings = New W.Settings(New W.Zoom With {.Percent = "100"},
                                                             New W.DefaultTabStop With {.Val = 720},
                                                             New W.CharacterSpacingControl With {.Val = W.CharacterSpacingValues.DoNotCompress})
    End Sub

    ''' <summary>
    ''' A workbook with one sheet, Sheet1, holding the header row of the chart data: answers in
    ''' column A and response counts in column B (rows 2 to 11), which UpdateChartWorkbookData fills.
    ''' Returned as base64, as GenerateEmbeddedPackagePartContent reads it.
    ''' </summary>
    Private Shared Function CreateChartWorkbookData() As String
        Using workbookStream As New MemoryStream
            Using workbookDocument As SpreadsheetDocument = SpreadsheetDocument.Create(workbookStream, SpreadsheetDocumentType.Workbook)
                Dim workbookPart As WorkbookPart = workbookDocument.AddWorkbookPart()
                Dim worksheetPart As WorksheetPart = workbookPart.AddNewPart(Of WorksheetPart)()
                Dim headerRow As New Row With {.RowIndex = 1UI}
                headerRow.Append(New Cell With {.CellReference = "A1", .DataType = CellValues.InlineString, .InlineString = New InlineString(New Text("Answer"))},
                                 New Cell With {.CellReference = "B1", .DataType = CellValues.InlineString, .InlineString = New InlineString(New Text("Responses"))})
                worksheetPart.Worksheet = New Worksheet(New SheetData(headerRow))
                workbookPart.Workbook = New Workbook(New Sheets(New Sheet With {.Name = "Sheet1", .SheetId = 1UI, .Id = workbookPart.GetIdOfPart(worksheetPart)}))
            End Using
            Return Convert.ToBase64String(workbookStream.ToArray())
        End Using
    End Function

End Class
