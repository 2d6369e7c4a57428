' Part of the Excel stand-in (Excel, a host program that is not here), not the real thing: writes a
' workbook's first sheet as CSV or an HTML table, or all sheets as .xlsx, and reads .csv or .xlsx.
Imports System.Net
Imports System.Text
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports X = DocumentFormat.OpenXml.Spreadsheet

Namespace Microsoft.Office.Interop.Excel

    Friend Module WorkbookFiles

        Friend Sub Save(ByVal book As Workbook, ByVal fileName As String, ByVal format As XlFileFormat)
            Select Case format
                Case XlFileFormat.xlCSVWindows
                    ' This writes the first sheet, where Excel's CSV save writes the active sheet.
                    File.WriteAllLines(fileName, SheetRows(book.Worksheets(1)).Select(Function(cells) String.Join(",", cells.Select(AddressOf CsvField))))
                Case XlFileFormat.xlHtml
                    ' Only the first sheet's values go into a bare table, without the formatting
                    ' or other sheets that Excel's HTML save includes.
                    Dim html As New StringBuilder("<html><body><table>")
                    For Each cells In SheetRows(book.Worksheets(1))
                        html.Append("<tr>").Append(String.Concat(cells.Select(Function(c) "<td>" & WebUtility.HtmlEncode(c) & "</td>"))).Append("</tr>")
                    Next
                    File.WriteAllText(fileName, html.Append("</table></body></html>").ToString())
                Case Else
                    SaveXlsx(book, fileName)
            End Select
        End Sub

        Private Function SheetRows(ByVal sheet As Worksheet) As List(Of List(Of String))
            Dim used As Range = sheet.UsedRange
            Dim rows As New List(Of List(Of String))
            For row As Integer = 1 To used.LastRow
                Dim cells As New List(Of String)
                For column As Integer = 1 To used.LastColumn
                    Dim cellValue As Object = Nothing
                    sheet.CellValues.TryGetValue((row, column), cellValue)
                    cells.Add(Convert.ToString(cellValue, Globalization.CultureInfo.CurrentCulture))
                Next
                rows.Add(cells)
            Next
            Return rows
        End Function

        Private Function CsvField(ByVal text As String) As String
            If text.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then Return text
            Return """" & text.Replace("""", """""") & """"
        End Function

        Private Sub SaveXlsx(ByVal book As Workbook, ByVal fileName As String)
            Using document As SpreadsheetDocument = SpreadsheetDocument.Create(fileName, SpreadsheetDocumentType.Workbook)
                Dim bookPart As WorkbookPart = document.AddWorkbookPart()
                Dim sheets As New X.Sheets
                For index As Integer = 1 To book.Worksheets.Count
                    Dim sheetPart As WorksheetPart = bookPart.AddNewPart(Of WorksheetPart)()
                    Dim data As New X.SheetData
                    Dim rowNumber As UInteger = 0
                    For Each cells In SheetRows(book.Worksheets(index))
                        rowNumber += 1UI
                        Dim rowIndex As UInteger = rowNumber
                        ' Every value is written as an inline string, so numbers come back as
                        ' text, unlike Excel, which stores them as numbers.
                        data.Append(New X.Row(cells.Select(Function(text, column) New X.Cell With {.CellReference = ColumnLetters(column + 1) & rowIndex, .DataType = X.CellValues.InlineString, .InlineString = New X.InlineString(New X.Text(text))})) With {.RowIndex = rowNumber})
                    Next
                    sheetPart.Worksheet = New X.Worksheet(data)
                    sheets.Append(New X.Sheet With {.Name = book.Worksheets(index).Name, .SheetId = CUInt(index), .Id = bookPart.GetIdOfPart(sheetPart)})
                Next
                bookPart.Workbook = New X.Workbook(sheets)
            End Using
        End Sub

        Private Function ColumnLetters(ByVal column As Integer) As String
            Dim letters As String = ""
            While column > 0
                letters = ChrW(AscW("A"c) + (column - 1) Mod 26) & letters
                column = (column - 1) \ 26
            End While
            Return letters
        End Function

        Friend Sub Load(ByVal book As Workbook, ByVal fileName As String)
            If Path.GetExtension(fileName).Equals(".csv", StringComparison.OrdinalIgnoreCase) Then
                Dim sheet As Worksheet = book.Worksheets.Add()
                sheet.Name = Path.GetFileNameWithoutExtension(fileName)
                Dim rowNumber As Integer = 0
                Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(fileName) With {.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited, .Delimiters = {","}}
                    While Not parser.EndOfData
                        rowNumber += 1
                        Dim fields As String() = parser.ReadFields()
                        For column As Integer = 1 To fields.Length
                            If fields(column - 1) <> "" Then sheet.CellValues((rowNumber, column)) = fields(column - 1)
                        Next
                    End While
                End Using
                Return
            End If

            ' Any extension other than .csv is read as .xlsx, where Excel opens many other
            ' formats.
            Using document As SpreadsheetDocument = SpreadsheetDocument.Open(fileName, False)
                Dim bookPart As WorkbookPart = document.WorkbookPart
                Dim sharedStrings = bookPart.SharedStringTablePart?.SharedStringTable.Elements(Of X.SharedStringItem)().Select(Function(s) s.InnerText).ToList()
                For Each sheetEntry As X.Sheet In bookPart.Workbook.Descendants(Of X.Sheet)()
                    Dim sheet As Worksheet = book.Worksheets.Add(After:=If(book.Worksheets.Count = 0, Nothing, book.Worksheets(book.Worksheets.Count)))
                    sheet.Name = sheetEntry.Name
                    Dim sheetPart = CType(bookPart.GetPartById(sheetEntry.Id), WorksheetPart)
                    For Each cell As X.Cell In sheetPart.Worksheet.Descendants(Of X.Cell)()
                        Dim location As Range = Range.FromAddress(sheet, cell.CellReference.Value)
                        Dim text As String = cell.InnerText
                        If cell.DataType IsNot Nothing AndAlso cell.DataType.Value = X.CellValues.SharedString AndAlso sharedStrings IsNot Nothing Then text = sharedStrings(Integer.Parse(text))
                        ' Values are kept as strings, while Excel gives numeric cells back as
                        ' Doubles.
                        If text <> "" Then sheet.CellValues((location.FirstRow, location.FirstColumn)) = text
                    Next
                Next
            End Using
        End Sub
    End Module

End Namespace
