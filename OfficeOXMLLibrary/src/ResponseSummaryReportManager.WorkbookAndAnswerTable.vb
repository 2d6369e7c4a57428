' Builds the parts of a Word response-summary report for one question. It fills the Excel workbook
' embedded behind a chart with per-answer response counts, and it builds a Word table that lists
' each answer's label, count, percentage and text. UpdateChartWorkbookData writes each count into
' column B of Sheet1, using InsertCellInWorksheet to find or create the target cell.
' CreateResponseSummaryByAnswerTable emits a header row, one body row per answer and a footer with
' totals, and it builds every row through CreateAnswerResponseSummaryRow. Each method wraps any
' failure in a new Exception whose message names the method and whose inner exception is the
' original.
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Spreadsheet
Imports System.IO

Partial Public Class ResponseSummaryReportManager
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "Variables"

#End Region

#Region "Chart Generation Routines"

    ''' <summary>
    ''' Fills an embedded package part with binary content decoded from the base64 text in
    ''' EmbeddedPackagePartChartData.
    ''' </summary>
    Private Sub GenerateEmbeddedPackagePartContent(ByVal TargetEmbeddedPackagePart As EmbeddedPackagePart)

        Dim TargetDataStream As Stream

        TargetDataStream = GetBinaryDataStream(EmbeddedPackagePartChartData)
        ' FeedData reads the whole stream into the part, so the stream can be closed straight
        ' afterwards.
        TargetEmbeddedPackagePart.FeedData(TargetDataStream)
        TargetDataStream.Close()

    End Sub

    ''' <summary>
    ''' Decodes the base64 text into bytes and wraps them in a MemoryStream positioned at the start;
    ''' text that is not valid base64 makes Convert throw a FormatException.
    ''' </summary>
    Private Function GetBinaryDataStream(ByVal base64String As String) As Stream

        Return New MemoryStream(Convert.FromBase64String(base64String))

    End Function

    ''' <summary>
    ''' Writes each answer's ResponseCount into column B of the chart's embedded workbook, at row
    ''' AnswerOrdinal + 1. For example, an answer with ordinal 3 and 7 responses sets B4 to 7. If
    ''' the workbook has no sheet named Sheet1, nothing is written and no error is raised.
    ''' </summary>
    Private Sub UpdateChartWorkbookData(ByVal TargetChartPart As ChartPart, ByVal TargetQuestionResponseSummary As QuestionResponseSummary)

        Dim ExcelFileStream As Stream
        Dim TargetSpreadSheetWorkbookPart As WorkbookPart
        Dim TargetSpreadSheet As DocumentFormat.OpenXml.Spreadsheet.Sheet
        Dim TargetWorksheet As DocumentFormat.OpenXml.Spreadsheet.Worksheet
        Dim TargetAnswerResponseSummary As AnswerResponseSummary

        Try

            'Open embedded Chart workbook part as stream
            ExcelFileStream = TargetChartPart.EmbeddedPackagePart.GetStream

            'Convert to EXCEL Spreadsheet document
            Using TargetSpreadSheetDoc As SpreadsheetDocument = SpreadsheetDocument.Open(ExcelFileStream, True)

                'Capture the workbook part
                TargetSpreadSheetWorkbookPart = TargetSpreadSheetDoc.WorkbookPart

                'The Sheet 1 Spreadsheet node contains the name and relationship id
                TargetSpreadSheet = TargetSpreadSheetWorkbookPart.Workbook.Descendants(Of DocumentFormat.OpenXml.Spreadsheet.Sheet)().FirstOrDefault(Function(s) s.Name = "Sheet1")

                'Insert cell into workbook
                If TargetSpreadSheet IsNot Nothing Then

                    'Retrieve a reference to the worksheet part
                    TargetWorksheet = CType(TargetSpreadSheetWorkbookPart.GetPartById(TargetSpreadSheet.Id), WorksheetPart).Worksheet

                    ' The +1 row offset places ordinal 0 in row 1; cells that already exist are
                    ' reused and overwritten.
                    For Each TargetAnswerResponseSummary In TargetQuestionResponseSummary.AnswerResponseSummaries

                        Dim TargetCell As Cell = InsertCellInWorksheet("B", CUInt(TargetAnswerResponseSummary.AnswerOrdinal + 1), TargetWorksheet)
                        TargetCell.CellValue = New CellValue(CStr(TargetAnswerResponseSummary.ResponseCount))
                        ' Marking the cell as Number stores the count as a numeric value rather
                        ' than text.
                        TargetCell.DataType = CellValues.Number

                    Next

                    'Save changes to new worksheet
                    TargetWorksheet.Save()

                End If

            End Using

            ' The Using block has already disposed the spreadsheet document and written its
            ' changes back into the part's stream, so only the stream itself is closed here.
            ExcelFileStream.Close()

        Catch ex As Exception

            ' The original exception is kept as the inner exception.
            Throw New Exception("UpdateChartWorkbookData() ", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Returns the cell at columnName plus rowIndex, creating the row and the cell if either is
    ''' missing. A missing row is appended after the existing rows in SheetData. A missing cell is
    ''' inserted at its place in the row, ordered by cell reference.
    ''' </summary>
    Private Shared Function InsertCellInWorksheet(ByVal columnName As String, ByVal rowIndex As UInteger, ByVal worksheet As Worksheet) As Cell

        Dim TargetCell As New Cell

        Try

            ' Get the SheetData cell table.
            Dim sheetData As SheetData = worksheet.GetFirstChild(Of SheetData)()
            ' For example, "B" and 3 give the reference "B3".
            Dim cellReference = columnName + CStr(rowIndex)

            ' If the worksheet does not contain a row with the specified 
            ' row index, insert one. 
            Dim row As Row
            ' Reuses the first existing row with this index.
            If (sheetData.Elements(Of Row)().Where(Function(r) r.RowIndex.Value = rowIndex).Count <> 0) Then
                row = sheetData.Elements(Of Row)().Where(Function(r) r.RowIndex.Value = rowIndex).First
            Else
                row = New Row() With {
                    .RowIndex = rowIndex
                }
                sheetData.Append(row)
            End If

            ' If there is not a cell with the specified reference, insert one.  
            If row.Elements(Of Cell)().Where(Function(c) c.CellReference.Value = cellReference).Count > 0 Then
                TargetCell = row.Elements(Of Cell)().Where(Function(c) c.CellReference.Value = cellReference).First
            Else
                ' Cells must be in sequential order according to CellReference. Determine where to insert the new cell.
                Dim refCell As Cell = Nothing
                ' Finds the first cell whose reference sorts after the new one, using a
                ' case-insensitive string comparison. For example, in a row holding A3 and C3,
                ' inserting B3 stops at C3.
                For Each cell As Cell In row.Elements(Of Cell)()
                    If String.Compare(cell.CellReference.Value, cellReference, True) > 0 Then
                        refCell = cell
                        Exit For
                    End If
                Next

                Dim newCell As New Cell() With {
                    .CellReference = cellReference
                }

                ' When no later cell was found, refCell is Nothing and InsertBefore appends the
                ' new cell at the end of the row.
                row.InsertBefore(newCell, refCell)
                ' Saves the worksheet after each new cell; the caller saves again once values are
                ' set.
                worksheet.Save()
                TargetCell = newCell
            End If

        Catch ex As Exception

            Throw New Exception("InsertCellInWorksheet() ", ex)

        End Try

        Return TargetCell

    End Function

#End Region

#Region "Summary Table Routines"

    ''' <summary>
    ''' Builds a four-column Word table for one question: a header row, one body row per answer in
    ''' collection order, and a Total footer. The body rows alternate shading and highlight correct
    ''' answers. When IncludeRating is True and there are responses, the footer also shows an
    ''' average rating weighted by answer ordinal.
    ''' </summary>
    Private Function CreateResponseSummaryByAnswerTable(ByVal TargetQuestionResposneSummary As QuestionResponseSummary, ByVal IncludeRating As Boolean) As Wordprocessing.Table

        Dim RowIsShaded As Boolean
        Dim TargetAnswerResponseSummary As AnswerResponseSummary

        Dim TargetTable As New Wordprocessing.Table

        Try

            Dim tblPr As New TableProperties()
            Dim tblStyle As New Wordprocessing.TableStyle() With {
                .Val = "TableGrid"
            }
            ' The table width is 9087 twentieths of a point, which equals the sum of the four grid
            ' column widths below: 810 + 1005 + 1048 + 6224.
            Dim tblW As New TableWidth() With {
                .Width = "9087",
                .Type = TableWidthUnitValues.Dxa
            }
            Dim jc As New TableJustification() With {
                .Val = TableRowAlignmentValues.Center
            }
            ' Shading is flipped before each body row is added, so the first answer row is shaded
            ' and the rows alternate after it.
            RowIsShaded = False
            ' All six border edges are set to None with zero size, so the table draws no border
            ' lines of its own.
            Dim tblBorders As New TableBorders()
            Dim tblBorderTop1 As New Wordprocessing.TopBorder() With {
                .Val = BorderValues.None,
                .Color = "auto",
                .Size = CType(0, UInt32Value),
                .Space = CType(0, UInt32Value)
            }
            Dim tblBorderLeft1 As New Wordprocessing.LeftBorder() With {
                .Val = BorderValues.None,
                .Color = "auto",
                .Size = CType(0, UInt32Value),
                .Space = CType(0, UInt32Value)
            }
            Dim tblBorderBottom1 As New Wordprocessing.BottomBorder() With {
                .Val = BorderValues.None,
                .Color = "auto",
                .Size = CType(0, UInt32Value),
                .Space = CType(0, UInt32Value)
            }
            Dim tblBorderRight1 As New Wordprocessing.RightBorder() With {
                .Val = BorderValues.None,
                .Color = "auto",
                .Size = CType(0, UInt32Value),
                .Space = CType(0, UInt32Value)
            }
            Dim tblBorderH1 As New InsideHorizontalBorder() With {
                .Val = BorderValues.None,
                .Color = "auto",
                .Size = CType(0, UInt32Value),
                .Space = CType(0, UInt32Value)
            }
            Dim tblBorderV1 As New InsideVerticalBorder() With {
                .Val = BorderValues.None,
                .Color = "auto",
                .Size = CType(0, UInt32Value),
                .Space = CType(0, UInt32Value)
            }

            tblBorders.Append(tblBorderTop1)
            tblBorders.Append(tblBorderLeft1)
            tblBorders.Append(tblBorderBottom1)
            tblBorders.Append(tblBorderRight1)
            tblBorders.Append(tblBorderH1)
            tblBorders.Append(tblBorderV1)
            ' Turns on the first-row and first-column style formatting and turns off vertical
            ' banding.
            Dim tblLook As New TableLook() With {
                .Val = "04A0",
                .FirstRow = True,
                .LastRow = False,
                .FirstColumn = True,
                .LastColumn = False,
                .NoHorizontalBand = False,
                .NoVerticalBand = True
            }
            tblPr.Append(tblStyle)
            tblPr.Append(tblW)
            tblPr.Append(jc)
            tblPr.Append(tblBorders)
            tblPr.Append(tblLook)

            TargetTable.Append(tblPr)

            ' Table Grid
            Dim tblGrid As New TableGrid()
            ' The four columns hold, in order, the label, count, percent and answer text; rows
            ' must supply their cells in this same order.
            Dim gridCol1 As New GridColumn() With {
                .Width = "810"
            }
            Dim gridCol2 As New GridColumn() With {
                .Width = "1005"
            }
            Dim gridCol3 As New GridColumn() With {
                .Width = "1048"
            }
            Dim gridCol4 As New GridColumn() With {
                .Width = "6224"
            }

            tblGrid.Append(gridCol1)
            tblGrid.Append(gridCol2)
            tblGrid.Append(gridCol3)
            tblGrid.Append(gridCol4)

            TargetTable.Append(tblGrid)

            'Add table header row
            TargetTable.Append(CreateAnswerResponseSummaryRow(AnswerResponseSummaryRowTypeEnumeration.Header, "Label", "Count", "Percent", "Answer", True, False))

            ' Accumulates count times ordinal for the rating. For example, ordinals 1, 2 and 3
            ' with counts 2, 0 and 3 give 2 + 0 + 9 = 11.
            Dim TotalCount As Integer = 0

            For Each TargetAnswerResponseSummary In TargetQuestionResposneSummary.AnswerResponseSummaries

                If RowIsShaded Then
                    RowIsShaded = False
                Else
                    RowIsShaded = True
                End If

                Dim AnswerResponsePercent As String = String.Empty
                ' Guards the division against a zero total. The percent keeps one decimal and no
                ' leading zero, so 3 of 8 shows "37.5%" and 1 of 250 shows ".4%". With no
                ' responses, every row shows "0.0%" and nothing is added to TotalCount.
                If TargetQuestionResposneSummary.TotalResponseCount > 0 Then
                    AnswerResponsePercent = FormatPercent(CDbl(TargetAnswerResponseSummary.ResponseCount) / CDbl(TargetQuestionResposneSummary.TotalResponseCount), 1, TriState.False, TriState.False, TriState.False)

                    TotalCount += TargetAnswerResponseSummary.ResponseCount * TargetAnswerResponseSummary.AnswerOrdinal
                Else
                    AnswerResponsePercent = "0.0%"
                End If

                Dim AnswerText As String = String.Empty
                ' When ShowText is False, the answer column is left blank while the other cells
                ' are still filled.
                If ShowText Then
                    AnswerText = TargetAnswerResponseSummary.AnswerText
                End If

                Dim RowType As AnswerResponseSummaryRowTypeEnumeration = AnswerResponseSummaryRowTypeEnumeration.BodyNormal
                ' Rows for correct answers use the highlighted body style instead of the normal
                ' one.
                If TargetAnswerResponseSummary.AnswerIsCorrect Then
                    RowType = AnswerResponseSummaryRowTypeEnumeration.BodyHighlighted
                End If

                TargetTable.Append(CreateAnswerResponseSummaryRow(RowType, TargetAnswerResponseSummary.AnswerLabel, CStr(TargetAnswerResponseSummary.ResponseCount), AnswerResponsePercent, AnswerText, False, RowIsShaded))

            Next

            'Add table footer row with totals
            Dim ratingValue As String = String.Empty
            ' Dividing two Integers with "/" gives a Double. For example, TotalCount 11 over 5
            ' responses gives "Rating: 2.2". With no responses, the rating cell stays empty and no
            ' division happens.
            If IncludeRating AndAlso TargetQuestionResposneSummary.TotalResponseCount > 0 Then
                ratingValue = "Rating: " + (TotalCount / TargetQuestionResposneSummary.TotalResponseCount).ToString("F1")
            End If

            ' The footer shows the overall response total, leaves the percent cell empty and is
            ' never shaded.
            TargetTable.Append(CreateAnswerResponseSummaryRow(AnswerResponseSummaryRowTypeEnumeration.Footer, "Total", CStr(TargetQuestionResposneSummary.TotalResponseCount), "", ratingValue, True, False))

        Catch ex As Exception

            ' The original exception is kept as the inner exception.
            Throw New Exception("CreateResponseSummaryByAnswerTable() ", ex)

        End Try

        Return TargetTable

    End Function

    ''' <summary>
    ''' Builds one table row with a fixed height of 295 twentieths of a point and centred alignment.
    ''' It then adds four cells in grid column order: label, count, percent and answer text. Each
    ''' cell gets the row type, its own field type and the shading flag, and
    ''' CreateAnswerResponseSummaryTableCell uses these to format it.
    ''' </summary>
    Private Function CreateAnswerResponseSummaryRow(ByVal TargetAnswerResponseSummaryRowType As AnswerResponseSummaryRowTypeEnumeration, ByVal AnswerLabelValue As String, ByVal ResponseCountValue As String, ByVal ResponsePercentValue As String, ByVal AnswerTextValue As String, ByVal IsBold As Boolean, ByVal IsShaded As Boolean) As TableRow

        Dim TargetTableRow As New TableRow

        Try

            TargetTableRow = New TableRow() With {
                .RsidTableRowMarkRevision = "00A73063",
                .RsidTableRowAddition = "0005513C",
                .RsidTableRowProperties = "006E3C02"
            }

            Dim tableRowProperties1 As New TableRowProperties()
            Dim tableRowHeight1 As New TableRowHeight() With {
                .Val = CType(295, UInt32Value)
            }
            Dim jc1 As New TableJustification() With {
                .Val = TableRowAlignmentValues.Center
            }
            tableRowProperties1.Append(tableRowHeight1)
            tableRowProperties1.Append(jc1)

            ' Row properties are appended before any cell, as the row element order requires.
            TargetTableRow.Append(tableRowProperties1)

            'Add fld_1
            TargetTableRow.Append(CreateAnswerResponseSummaryTableCell(TargetAnswerResponseSummaryRowType, AnswerResponseSummaryFieldTypeEnumeration.AnswerLabelField, AnswerLabelValue, IsShaded))

            'Add fld_2 
            TargetTableRow.Append(CreateAnswerResponseSummaryTableCell(TargetAnswerResponseSummaryRowType, AnswerResponseSummaryFieldTypeEnumeration.ResponseCountField, ResponseCountValue, IsShaded))

            'Add fld_3
            TargetTableRow.Append(CreateAnswerResponseSummaryTableCell(TargetAnswerResponseSummaryRowType, AnswerResponseSummaryFieldTypeEnumeration.ResponsePercentField, ResponsePercentValue, IsShaded))

            'Add fld_4
            TargetTableRow.Append(CreateAnswerResponseSummaryTableCell(TargetAnswerResponseSummaryRowType, AnswerResponseSummaryFieldTypeEnumeration.AnswerTextField, AnswerTextValue, IsShaded))

        Catch ex As Exception

            ' The original exception is kept as the inner exception.
            Throw New Exception("CreateAnswerResponseSummaryRow() ", ex)

        End Try

        Return TargetTableRow

    End Function

#End Region

End Class
