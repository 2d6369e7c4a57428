' Builds an Excel worksheet that breaks each question's answers down by participant filter. For
' every question it writes a bold title row, then a header row with each answer in a merged
' two-column block coloured by correctness and a Total column after them, then one row per filter
' with a percentage and a count under each answer and the filter's total at the end. A count comes
' from the response slides for that question and answer: their filter keypad serial numbers are
' pooled and intersected with the filter's own serial numbers. Output starts at row 8, a blank row
' follows each question, and the Finally block restores Excel state whether or not building
' succeeds.
Imports Microsoft.Office.Interop.Excel
Partial Public Class DataFilteringReport
    Inherits ReportClass
    ''' <summary>
    ''' Sets up object instantiation of data filtering report.
    ''' </summary>
    Public Sub New()
        ReportTitle = "Data Filtering"
    End Sub
    Public Overrides Sub CreateReport()
        ' There is no Catch, so the checks below and any Excel failure propagate to the caller
        ' after the Finally block has run.
        Try
            Dim AddRowCount As Integer
            Dim RowCount As Integer = 1
            Dim QuestionCount As Integer = 1
            Dim LastColumnLetter As String = "A"
            Dim NumberOfResponsesTotalInteger As Integer

            'verify there are responses
            If CheckResponseCount() = False Then Throw New NullReferenceException("No responses found.")

            'verify there are participants
            If IsNothing(CommonVariableDeclaration.lstParticipant) Then Throw New NullReferenceException("No participants found.")

            CreateExcelSheet()

            'speed up report creation
            ExcelSheet.Application.ScreenUpdating = False

            ' Row 8 is where the first question title goes.
            AddRowCount = 8
            ExcelSheet.Range("A1").ColumnWidth = 45
            ExcelSheet.Range("A1").EntireColumn.WrapText = True
            ' Per question the rows are: title, answer header, one row per filter, then a blank
            ' row added at the bottom of the loop.
            For Each ques In CommonVariableDeclaration.lstQuestions
                If ques IsNot Nothing Then
                    Dim arrTotals(0) As String
                    Dim arrCells(0) As String
                    Dim QuestionText As String = ques.QuestionText
                    Dim QuestionNumText As String = QuestionCount.ToString & ") "
                    Dim questionrange As Range = ExcelSheet.Range("A" & AddRowCount & ":D" & AddRowCount)
                    Dim NextCellAddress As String
                    Dim LetterIncrement As String
                    Dim lstAnswer As IEnumerable(Of Answer)

                    questionrange.Merge()
                    questionrange.Font.Bold = True
                    questionrange.Value = QuestionNumText & QuestionText
                    AddRowCount += 1
                    QuestionCount += 1

                    NextCellAddress = "B"
                    LetterIncrement = "C"
                    lstAnswer = Common_Functions.GetAnswerList(ques.QuestionOrdinal)

                    ' Answers fill the paired columns B:C, D:E, F:G and so on. After each answer
                    ' both pointers move two letters by character code, so after two answers
                    ' NextCellAddress is F, where "Total" is written.
                    For Each ans In lstAnswer
                        ExcelSheet.Range(NextCellAddress & AddRowCount).HorizontalAlignment = XlHAlign.xlHAlignCenter
                        ExcelSheet.Range(NextCellAddress & AddRowCount).ColumnWidth = 15
                        ExcelSheet.Range(NextCellAddress & AddRowCount).EntireColumn.WrapText = True
                        ExcelSheet.Range(NextCellAddress & AddRowCount).Value = ans.AnswerText

                        'set answer font color - red for incorrect, green for correct
                        If ans.IsCorrectAnswer = True Then
                            ' Only the font colour marks correctness; the text is the same either
                            ' way.
                            ExcelSheet.Range(NextCellAddress & AddRowCount, LetterIncrement & AddRowCount).Font.Color = RGB(0, 255, 0)
                        Else
                            ExcelSheet.Range(NextCellAddress & AddRowCount, LetterIncrement & AddRowCount).Font.Color = RGB(255, 0, 0)
                        End If

                        'merge cells
                        ExcelSheet.Range(NextCellAddress & AddRowCount, LetterIncrement & AddRowCount).Merge()
                        'increment cell addresses to get new address value
                        Dim charCode As Integer = Asc(LetterIncrement)
                        charCode += 1
                        NextCellAddress = Chr(charCode)
                        charCode += 1
                        LetterIncrement = Chr(charCode)
                    Next

                    If Asc(LastColumnLetter) < Asc(LetterIncrement) Then LastColumnLetter = LetterIncrement

                    ExcelSheet.Range(NextCellAddress & AddRowCount).Value = "Total"
                    ExcelSheet.Range(NextCellAddress & AddRowCount).HorizontalAlignment = XlHAlign.xlHAlignCenter
                    ExcelSheet.Range(NextCellAddress & AddRowCount).EntireColumn.AutoFit()

                    AddRowCount += 1
                    NextCellAddress = "A"

                    ' Each filter gets one row. Column A holds its name and the answer columns
                    ' hold the same pairs as the header above.
                    For Each fil In CommonVariableDeclaration.lstFilter
                        'get filter text
                        Dim txtFilter As String = fil.Text
                        'fill filter name in cell 'A[number]'
                        ExcelSheet.Cells(AddRowCount, 1) = txtFilter
                        'center the text
                        ExcelSheet.Range("A" & AddRowCount).HorizontalAlignment = XlHAlign.xlHAlignCenter

                        ' A Dim without an initializer inside a loop keeps its value from the
                        ' previous pass in VB, so the reset to 0 near the end of this loop is what
                        ' restarts the array index for each filter.
                        Dim RecordCount As Integer

                        For Each ans In lstAnswer
                            ' The And is not short-circuiting, so both comparisons are always
                            ' evaluated.
                            Dim ResponseList As List(Of ResponseSlide) = CommonVariableDeclaration.lstResponseSlide.Where(Function(res) res.AnswerOrdinal = ans.AnswerOrdinal And res.QuestionOrdinal = ques.QuestionOrdinal).ToList
                            Dim RegisteredFilterParticipantList As New List(Of String)

                            For Each Response As ResponseSlide In ResponseList
                                ' Intersect returns distinct items, so a serial number repeated
                                ' across several matching slides is counted once.
                                RegisteredFilterParticipantList.AddRange(Response.FilterKeypadSerialNumber)
                            Next

                            ' The shared NumberOfResponsesInteger is used as scratch storage here
                            ' and is cleared after it is written.
                            CommonVariableDeclaration.NumberOfResponsesInteger = Enumerable.Count(Enumerable.Intersect(RegisteredFilterParticipantList, fil.KeypadSerialNumber))
                            'move to first answer cell
                            Dim charCode As Integer = Asc(NextCellAddress)
                            charCode += 1
                            ' The cell this call returns becomes the percentage cell. The cell one
                            ' character code to its right is stored as the count cell, and the
                            ' second call below must land on that same cell, because the
                            ' percentage step reads the count back from arrCells.
                            NextCellAddress = GetNextCellString(NextCellAddress)

                            ' Both arrays grow by one slot per answer. They are reused for every
                            ' filter of the question, and the slots are overwritten because
                            ' RecordCount restarts at 0.
                            ReDim Preserve arrTotals(RecordCount)
                            ReDim Preserve arrCells(RecordCount)
                            Dim nextResponseCell As Integer = Asc(NextCellAddress)
                            'increment next response cell
                            nextResponseCell += 1
                            Dim cellAddress As String = Chr(nextResponseCell) & AddRowCount
                            arrCells(RecordCount) = cellAddress
                            Dim percentPieceValuesCellAddress As String = NextCellAddress & AddRowCount
                            arrTotals(RecordCount) = percentPieceValuesCellAddress
                            RecordCount += 1
                            'increment next response cell
                            charCode += 1
                            'go to next response cell
                            NextCellAddress = GetNextCellString(NextCellAddress)
                            ' The count is written as text. The division below reads it back from
                            ' the cell.
                            ExcelSheet.Range(NextCellAddress & AddRowCount).Value = CommonVariableDeclaration.NumberOfResponsesInteger.ToString
                            NumberOfResponsesTotalInteger += CommonVariableDeclaration.NumberOfResponsesInteger
                            'reset response total for next cell row
                            CommonVariableDeclaration.NumberOfResponsesInteger = 0
                        Next

                        'apply decimal formatting
                        For i = 0 To arrTotals.Length - 1
                            ' Percentages are computed only after all answers are counted, because
                            ' the divisor is the filter's total across every answer. For example,
                            ' counts of 3 and 1 give a total of 4, so 75% and 25%.
                            ExcelSheet.Range(arrTotals(i)).NumberFormat = DecimalPlaceSettingString
                            'prevent divide by 0
                            If NumberOfResponsesTotalInteger = 0 Then
                                ' A filter with no matches gets 0% in every answer instead of a
                                ' division by zero.
                                ExcelSheet.Range(arrTotals(i)).Value = FormatPercent(0, DecimalPlaceSetting)
                            Else
                                ExcelSheet.Range(arrTotals(i)).Value = FormatPercent(ExcelSheet.Range(arrCells(i)).Value / NumberOfResponsesTotalInteger, DecimalPlaceSetting)
                            End If
                            ExcelSheet.Range(arrTotals(i)).HorizontalAlignment = XlHAlign.xlHAlignCenter
                        Next

                        'move to first response column
                        Dim startResponseCell As Integer = Asc(NextCellAddress)
                        'go to total column
                        startResponseCell += 1
                        ' The pointer moves from the last count cell to the column that the header
                        ' labelled "Total".
                        NextCellAddress = GetNextCellString(NextCellAddress)
                        'fill the total in the last column(nextCellAddress)
                        ExcelSheet.Range(NextCellAddress & AddRowCount).Value = NumberOfResponsesTotalInteger.ToString
                        'center the total
                        ExcelSheet.Range(NextCellAddress & AddRowCount).HorizontalAlignment = XlHAlign.xlHAlignCenter

                        'reset total for next filter
                        NumberOfResponsesTotalInteger = 0
                        'reset cell pointer for filter name at A
                        NextCellAddress = "A"

                        'increment row fills filter text at next row in column 'A'
                        AddRowCount += 1

                        RecordCount = 0
                    Next
                End If
                RowCount += 1
                ' Adds the blank separator row. A Nothing entry in the question list still
                ' advances one row.
                AddRowCount += 1
            Next

            ShowReport()

        Finally

            'turn screen updates back on for xlsx sheet, no effect for xls sheet
            If ExportFileFormat.Equals(IExportManager.ExportFileTypeEnumeration.Xlsx) Then
                ' Screen updating is restored only for xlsx exports.
                ExcelSheet.Application.ScreenUpdating = True
            End If
            EndWaitMessage()
            ' The sheet is released last, after the wait message has been closed.
            Common_Functions.ReleaseObject(ExcelSheet)
        End Try
    End Sub
End Class
