' Builds an Excel worksheet that compares the responses to the first two questions in
' CommonVariableDeclaration.lstQuestions. For each question it writes a table of answer options
' with percent and count columns and a totals row. It then draws a clustered bar chart from a copy
' of those percentages on the second worksheet, and can add a table of percentage-point changes
' between the two questions. When ComparingResponses_BreakDown is set, all of this is handed to
' PerceptionChangeReport instead. The per-question loop fills the state that later steps read:
' first and last data rows per question, integer percentages, and the counts and answer texts of
' both questions in order.
Imports Microsoft.Office.Interop.Excel

Partial Public Class CompareResponsesReport

    Inherits ReportClass

    ''' <summary>
    ''' Creates a report and stores it in an excel worksheet.
    ''' </summary>
    Public Overrides Sub CreateReport()
        Try
            Dim intRow As Integer

            Dim intQuestionIndex As Integer
            Dim intAnswersCounted As Integer
            Dim intResponsesCounted As Integer
            ' Never assigned in this method, so it stays 0 and FormatPercent shows whole-number
            ' percentages with no decimal places.
            Dim intTotRespPars As Integer

            Dim objChartRange As Microsoft.Office.Interop.Excel.Range

            Dim TopLocationOfChartInSheet As Integer
            Dim LeftLocationOfChartInSheet As Integer
            Dim HeightLocationOfChartInSheet As Integer
            Dim WidthLocationOfChartInSheet As Integer

            Dim objNewChartObject As Microsoft.Office.Interop.Excel.ChartObject
            Dim objNewChart As Microsoft.Office.Interop.Excel.Chart

            Dim minChartRow As Int32
            Dim MaxChartSourceDataRow As Int32
            ' Declared with upper bound 1, so it has slots 0 and 1, one per compared question,
            ' indexed by intQuestionIndex; Q2MVArray holds the matching last rows, and both drive
            ' the chart copy below.
            Dim Q1MVArray(1) As Integer  '(row starting data of each question)
            Dim Q2MVArray(1) As Integer  '(row ending data of each question)

            Dim objQList As List(Of Question)

            Dim y As Integer

            Dim percentageArray As List(Of Integer)
            ' Despite its note, this gets the vote count of every answer of both questions, first
            ' question's answers first; the perception-change table reads the second question's
            ' entries at offset X.
            Dim AllSingleCounts As New List(Of String) 'meant to store count of single responses
            ' Collects each answer's text in the same order as AllSingleCounts, so both lists
            ' share one index.
            Dim AllMultiCounts As New List(Of String)

            Dim X As Integer
            Dim I As Integer

            ' No Catch follows, so this exception and any other reach the caller only after the
            ' Finally cleanup has run.
            If Not CheckResponseCount() Then
                Throw New System.NullReferenceException("No responses found.")
            End If

            ' The worksheet has to exist before its Application is used to switch off screen
            ' updating on the next line.
            Call CreateExcelSheet()
            'Turn off screen updating while working with the worksheets and charts
            ExcelSheet.Application.ScreenUpdating = False

            'Initialize required variables
            intRow = 8

            'pass on the questions to be diplayed from the main screen to the bar charts.
            objQList = New List(Of Question)

            ' Only the ordinal and text of the first two questions are copied, so lstQuestions
            ' must hold at least two entries; any further questions are ignored by this report.
            objQList.Add(New Question() With {.QuestionOrdinal = CommonVariableDeclaration.lstQuestions(0).QuestionOrdinal, .QuestionText = CommonVariableDeclaration.lstQuestions(0).QuestionText}) 'first item of first array
            objQList.Add(New Question() With {.QuestionOrdinal = CommonVariableDeclaration.lstQuestions(1).QuestionOrdinal, .QuestionText = CommonVariableDeclaration.lstQuestions(1).QuestionText}) 'first item of second array
            _questionList = objQList

            ' Or evaluates both lookups, and the report stops unless each of the two questions has
            ' at least one response.
            If (GetQuestionResponses(objQList(0).QuestionOrdinal).Count < 1) Or (GetQuestionResponses(objQList(1).QuestionOrdinal).Count < 1) Then
                Throw New System.NullReferenceException("No responses found.")
            End If

            Dim percentsPerQuestion As New List(Of List(Of Integer))

            Dim dicMF As New Dictionary(Of String, Integer)
            Dim dicMS As New Dictionary(Of String, Integer)

            Dim QuestionRespCount As Integer = 0
            Dim q_resp_answers As List(Of String)

            Dim intResponse As Integer

            ' When the break-down option is on, the tables, chart and change table below are all
            ' skipped and only PerceptionChangeReport writes to the sheet.
            If ComparingResponses_BreakDown Then

                Call PerceptionChangeReport(objQList, PresentationNameString, intRow, CommonVariableDeclaration.lstParticipant)

            Else

                For Each objQuestion As Question In objQList

                    ' Becomes 1 for the first question and 2 for the second, which the
                    ' single-voter filter uses to pick the list to compare against.
                    QuestionRespCount += 1

                    Dim strDeviser As String = String.Empty
                    Dim strCurrentQuestionText As String = String.Empty
                    Dim OrdinalPrefix As String = String.Empty
                    Dim objCurrQ As Question = GetQuestion(objQuestion.QuestionOrdinal)
                    Dim objReportCells As Range

                    ' Keeps only the part of the ordinal before the first dot, so an ordinal of
                    ' "3.1" gives the prefix "3.) ".
                    OrdinalPrefix = objCurrQ.QuestionOrdinal.ToString.Split(".")(0) & ".) "
                    strCurrentQuestionText = objCurrQ.QuestionText


                    ' The question title is merged across columns A to D on the current row.
                    objReportCells = ExcelSheet.Range("A" & intRow & ":" & "D" & intRow)

                    objReportCells.Merge()
                    objReportCells.Font.Bold = True
                    objReportCells.Value = OrdinalPrefix & strCurrentQuestionText    ' the index of 0 pick up the "1.)" part of the ordinal.
                    objReportCells.EntireColumn.AutoFit()

                    intRow += 1

                    With ExcelSheet
                        '' add border

                        .Range("B" & intRow & ":" & "C" & intRow).BorderAround()
                        .Range("B" & intRow & ":" & "C" & intRow).Merge()
                        .Range("B" & intRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                        .Range("B" & intRow).Font.Bold = True
                        .Range("B" & intRow).Value = "Responses"
                        .Range("B" & intRow).EntireColumn.AutoFit()

                        ' The Answer Options header spans two rows to line up with the two-row
                        ' Responses header, where B:C are merged above the separate "(Percent)"
                        ' and "(Count)" cells.
                        .Range("D" & intRow & ":" & "D" & intRow + 1).BorderAround()
                        .Range("D" & intRow & ":" & "D" & intRow + 1).Merge()
                        .Range("D" & intRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                        .Range("D" & intRow).Font.Bold = True
                        .Range("D" & intRow).BorderAround()
                        .Range("D" & intRow).Value = "Answer Options"
                        .Range("D" & intRow).EntireColumn.AutoFit()

                        intRow += 1
                        .Range("B" & intRow).BorderAround()
                        .Range("B" & intRow).Font.Bold = True
                        .Range("B" & intRow).Value = "(Percent)"
                        .Range("B" & intRow).EntireColumn.AutoFit()

                        .Range("C" & intRow).BorderAround()
                        .Range("C" & intRow).Font.Bold = True
                        .Range("C" & intRow).Value = "(Count)"
                        .Range("C" & intRow).EntireColumn.AutoFit()
                    End With

                    'Set the Min and Max chart options with their initial values
                    intRow += 1
                    intAnswersCounted = 0

                    ' minChartRow marks the first answer row, used for borders and for the percent
                    ' sum in the totals row.
                    minChartRow = intRow  ' used in setting up the source data for charting
                    Q1MVArray(intQuestionIndex) = intRow   'first data row of this question

                    Dim colAnswers As IEnumerable(Of Answer) = GetAnswerList(objCurrQ.QuestionOrdinal)
                    q_resp_answers = GetQuestionResponses(objCurrQ.QuestionOrdinal)
                    intResponsesCounted = q_resp_answers.Count

                    ' Each question keeps only responses that are also present in the other
                    ' question's list. QuestionRespCount picks the other list: 1 compares
                    ' against the second question, 2 against the first.
                    If ComparingResponses_IgnoreSingleVoters Then
                        Dim qr1 As List(Of String) = GetQuestionResponses(objQList(0).QuestionOrdinal)
                        Dim qr2 As List(Of String) = GetQuestionResponses(objQList(1).QuestionOrdinal)

                        If QuestionRespCount > 1 Then
                            q_resp_answers.RemoveAll(Function(value) Not qr1.Contains(value))
                        Else
                            q_resp_answers.RemoveAll(Function(value) Not qr2.Contains(value))
                        End If
                        intResponsesCounted = q_resp_answers.Count
                        ' When filtering leaves no responses, the divisor becomes 1 so the percent
                        ' divisions below stay finite; the totals count still reads 0 from
                        ' q_resp_answers.Count.
                        If intResponsesCounted = 0 Then
                            intResponsesCounted = 1
                        End If
                    End If

                    percentageArray = New List(Of Integer)
                    For Each objAnswer As Answer In colAnswers
                        Dim objCurrSlide As ResponseSlide
                        Dim objKeyPadItems As Object = Nothing
                        ' Matches on both the question and answer ordinal; when no slide matches,
                        ' an empty list is used so the answer shows a count of 0.
                        objCurrSlide = CommonVariableDeclaration.lstResponseSlide.Find(Function(itm) itm.QuestionOrdinal = objQuestion.QuestionOrdinal AndAlso
                                                                                            itm.AnswerOrdinal = objAnswer.AnswerOrdinal)

                        If objCurrSlide Is Nothing Then
                            objKeyPadItems = New List(Of String)
                        Else
                            ' objKeyPadItems is typed Object, so the Count calls below are
                            ' resolved late-bound at run time.
                            objKeyPadItems = objCurrSlide.FilterKeypadSerialNumber

                        End If

                        ' Three divisors are possible: the participant count for "# of Keypads"
                        ' (or a fixed 5 when no participant list exists), otherwise the number of
                        ' responses counted for this question.
                        If MultipleResponseDevisorTypeString.Equals("# of Keypads") Then
                            If IsNothing(CommonVariableDeclaration.lstParticipant) Then

                                ExcelSheet.Range("B" & intRow).Value = FormatPercent(objKeyPadItems.Count / 5, intTotRespPars, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

                            Else

                                ExcelSheet.Range("B" & intRow).Value = FormatPercent(objKeyPadItems.Count / CommonVariableDeclaration.lstParticipant.Count, intTotRespPars, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

                            End If

                        Else

                            ' Example: 3 keypads out of 12 counted responses gives 0.25, written
                            ' as "25%".
                            ExcelSheet.Range("B" & intRow).Value = FormatPercent(objKeyPadItems.Count / intResponsesCounted, intTotRespPars, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

                        End If

                        ' This stored integer always divides by intResponsesCounted, whatever
                        ' divisor column B used. Convert.ToInt32 rounds halves to even, so 12.5
                        ' becomes 12. These values feed only the perception-change differences.
                        intResponse = Convert.ToInt32((objKeyPadItems.Count / intResponsesCounted) * 100)

                        percentageArray.Add(intResponse)

                        ExcelSheet.Range("B" & intRow).EntireColumn.AutoFit()

                        ExcelSheet.Range("B" & intRow).HorizontalAlignment = XlHAlign.xlHAlignCenter

                        ' A division result of NaN would appear as "NaN%", so the cell is replaced
                        ' with "0%".
                        If ExcelSheet.Range("B" & intRow).Value.Equals("NaN%") Then
                            ExcelSheet.Range("B" & intRow).Value = "0%"
                            ExcelSheet.Range("B" & intRow).EntireColumn.AutoFit()
                        End If

                        ' handle the voted counts
                        If Not IsNumeric(objKeyPadItems.Count) Then
                            ExcelSheet.Range("C" & intRow).NumberFormat = "@"
                        End If
                        ExcelSheet.Range("C" & intRow).Value = objKeyPadItems.Count.ToString

                        ExcelSheet.Range("C" & intRow).HorizontalAlignment = XlHAlign.xlHAlignCenter

                        ExcelSheet.Range("C" & intRow).EntireColumn.AutoFit()

                        ' The count is also kept as text for the perception-change table, which
                        ' reads the second question's counts from here.
                        AllSingleCounts.Add(objKeyPadItems.Count.ToString)

                        ' Non-numeric answer texts get text format "@" so Excel stores them
                        ' exactly as written; numeric ones keep the default format.
                        If IsNumeric(objAnswer.AnswerText) Then
                            ' do nothing
                        Else
                            ExcelSheet.Range("D" & intRow).NumberFormat = "@"
                        End If
                        ' Column D gets a fixed width with wrapping so long answer texts grow in
                        ' height rather than widening the column.
                        ExcelSheet.Range("D" & intRow).ColumnWidth = 45
                        ExcelSheet.Range("D" & intRow).EntireColumn.WrapText = True
                        ExcelSheet.Range("D" & intRow).Value = objAnswer.AnswerText
                        ExcelSheet.Range("D" & intRow).HorizontalAlignment = XlHAlign.xlHAlignCenter

                        AllMultiCounts.Add(objAnswer.AnswerText)

                        intAnswersCounted += 1
                        intRow += 1
                    Next objAnswer

                    percentsPerQuestion.Add(percentageArray)

                    ' intRow has already moved past the last answer, so the last data row is one
                    ' less; with no answers this falls before the first data row.
                    Q2MVArray(intQuestionIndex) = intRow - 1   'last data row of this question

                    MaxChartSourceDataRow = intRow - 1

                    With ExcelSheet
                        .Range("B" & minChartRow & ":" & "D" & MaxChartSourceDataRow).BorderAround()

                        .Range("A" & intRow).Font.Bold = True
                        .Range("A" & intRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                        .Range("A" & intRow).Value = "Totals"
                        .Range("A" & intRow).EntireColumn.AutoFit()
                        .Range("B" & intRow).HorizontalAlignment = XlHAlign.xlHAlignCenter



                    End With

                    ' Declared inside the loop without an initializer, so VB keeps its value
                    ' across iterations; resetting it to 0 after use keeps the second question's
                    ' total separate from the first.
                    Dim sum As Double

                    For RowNumber As Integer = minChartRow To MaxChartSourceDataRow
                        ' Sums what Excel holds in column B for each answer row; the result is
                        ' multiplied by 100 below to show the total in percent units.
                        sum += ExcelSheet.Range("B" & RowNumber).Value
                    Next


                    ExcelSheet.Range("B" & intRow).NumberFormat = strDeviser
                    ExcelSheet.Range("B" & intRow).Value = sum * 100
                    ExcelSheet.Range("B" & intRow).EntireColumn.AutoFit()

                    sum = 0
                    ExcelSheet.Range("C" & intRow).HorizontalAlignment = XlHAlign.xlHAlignCenter

                    ' The count total is the number of kept responses for the question, not the
                    ' sum of column C, so it can differ when a keypad votes for several answers.
                    ExcelSheet.Range("C" & intRow).Value = q_resp_answers.Count.ToString()
                    ExcelSheet.Range("C" & intRow).EntireColumn.AutoFit()

                    With ExcelSheet

                        .Range("B" & minChartRow & ":" & "D" & intRow).BorderAround()
                        .Range("C" & minChartRow & ":" & "C" & intRow).BorderAround()
                    End With
                    ' Leaves one empty row between the two question tables, and intQuestionIndex
                    ' moves to the second slot of the row arrays.
                    intRow += 2
                    intQuestionIndex += 1
                Next objQuestion


                ' Cells F8:K18 are used only to get a position and size in points, so the chart
                ' sits beside the tables.
                objChartRange = ExcelSheet.Range("F" & 8, "K" & 18)
                TopLocationOfChartInSheet = CType(objChartRange.Top, Integer)
                LeftLocationOfChartInSheet = CType(objChartRange.Left, Integer)
                HeightLocationOfChartInSheet = CType(objChartRange.Height, Integer)
                WidthLocationOfChartInSheet = CType(objChartRange.Width, Integer)
                objChartRange = Nothing
                objNewChartObject = CType(ExcelSheet.ChartObjects, ChartObjects).Add(LeftLocationOfChartInSheet, TopLocationOfChartInSheet, WidthLocationOfChartInSheet, HeightLocationOfChartInSheet)
                objNewChart = objNewChartObject.Chart
                objNewChartObject.RoundedCorners = True


                Dim ChartPasteRow As Integer = 23

                ' A second worksheet is created when missing to hold the chart's source data, and
                ' the report sheet is selected again so it stays active.
                If ExcelApplication.Worksheets.Count < 2 Then
                    ExcelApplication.Worksheets.Add(After:=ExcelApplication.Worksheets(1))

                    ExcelSheet.Select()
                End If

                ExcelSheet1 = ExcelApplication.Worksheets.Item(2)   'switching to the sheet that holds the chart data


                ' Copies the first question's column B values into column O of the second sheet,
                ' starting at row 23, one row per answer.
                For y = Q1MVArray(0) To Q2MVArray(0)
                    ExcelSheet1.Range("O" & ChartPasteRow).NumberFormat = "0%"
                    ExcelSheet1.Range("O" & ChartPasteRow).Value = ExcelSheet.Range("B" & y).Value
                    ChartPasteRow += 1
                Next y

                '' setting to the state before the chart as to set up q2 after this.
                ChartPasteRow = 23
                For y = Q1MVArray(1) To Q2MVArray(1)
                    ExcelSheet1.Range("P" & ChartPasteRow).NumberFormat = "0%"
                    ' If reading or writing a value throws, 0 is written instead so the chart
                    ' series keeps its row.
                    Try
                        ExcelSheet1.Range("P" & ChartPasteRow).Value = ExcelSheet.Range("B" & y).Value


                    Catch ex As Exception
                        ExcelSheet1.Range("P" & ChartPasteRow).Value = 0

                    End Try

                    ChartPasteRow += 1
                Next y

                Dim Q1Count As Integer
                Dim Q2Count As Integer
                Dim ChartLastRowCheck As Integer


                ' Each count is one less than the answer total. Example: four answers in rows 11
                ' to 14 give 3, so the chart range ends at row 26 and covers rows 23 to 26.
                Q1Count = Q2MVArray(0) - Q1MVArray(0)
                Q2Count = Q2MVArray(1) - Q1MVArray(1)

                If Q1Count >= Q2Count Then
                    ChartLastRowCheck = 23 + Q1Count
                Else
                    ChartLastRowCheck = 23 + Q2Count
                End If

                With objNewChart

                    objChartRange = ExcelSheet1.Range("O" & 23, "P" & ChartLastRowCheck)

                    .ChartType = XlChartType.xlBarClustered

                    ' With xlColumns, column O becomes one series for the first question and
                    ' column P one for the second.
                    .SetSourceData(objChartRange, XlRowCol.xlColumns)

                    .HasLegend = True
                    .Legend.Position = XlLegendPosition.xlLegendPositionRight

                End With

                ' The change table continues below both question tables, starting at the row after
                ' the second table's gap.
                If ComparingResponses_PerceptionChange Then


                    ExcelSheet.Range("A" & intRow & ":" & "D" & intRow).Merge()
                    ExcelSheet.Range("A" & intRow & ":" & "D" & intRow).Value = "Perspective Change"
                    ExcelSheet.Range("A" & intRow & ":" & "D" & intRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                    ExcelSheet.Range("A" & intRow & ":" & "D" & intRow).EntireColumn.AutoFit()

                    intRow += 1

                    ' X is the first question's answer count; it sets the number of rows in the
                    ' change table and the offset of the second question's entries in
                    ' AllSingleCounts and AllMultiCounts.
                    X = percentsPerQuestion(0).Count

                    Dim strFirstQuestionOrdinal As String = objQList(0).QuestionOrdinal
                    Dim objQuestion1 As Question
                    Dim strQuestionText As String = String.Empty
                    objQuestion1 = Common_Functions.GetQuestion(strFirstQuestionOrdinal)

                    strQuestionText = objQuestion1.QuestionText

                    ' Titles longer than 31 characters are cut to 31 and followed by "...", giving
                    ' at most 34 characters.
                    If strQuestionText.Length > 31 Then
                        strQuestionText = strQuestionText.Substring(0, 31)
                        strQuestionText += "..."
                    End If

                    ExcelSheet.Range("A" & intRow & ":" & "D" & intRow).Merge()
                    ExcelSheet.Range("A" & intRow & ":" & "D" & intRow).Font.Bold = True
                    ExcelSheet.Range("A" & intRow & ":" & "D" & intRow).Value = strQuestionText
                    ExcelSheet.Range("A" & intRow & ":" & "D" & intRow).EntireColumn.AutoFit()

                    intRow += 1


                    ' This takes the text between the first and second ".", or the whole
                    ' second question's text when it has no ".".
                    Dim secondQuestionParts As String() = objQList(1).QuestionText.Split(".")
                    Dim secondQuestionText As String = secondQuestionParts(Math.Min(1, secondQuestionParts.Length - 1))

                    ' The "Vs" line and the second title are written only when that text differs
                    ' from the first question's full text.
                    If objQuestion1.QuestionText <> secondQuestionText Then



                        If secondQuestionText.Length > 31 Then
                            secondQuestionText = secondQuestionText.Substring(0, 31)
                            secondQuestionText += "..."
                        End If

                        ExcelSheet.Range("A" & intRow & ":" & "D" & intRow).Merge()
                        ExcelSheet.Range("A" & intRow & ":" & "D" & intRow).Font.Bold = True
                        ExcelSheet.Range("A" & intRow & ":" & "D" & intRow).Value = "Vs"
                        ExcelSheet.Range("A" & intRow & ":" & "D" & intRow).EntireColumn.AutoFit()

                        intRow += 1


                        ExcelSheet.Range("A" & intRow & ":" & "D" & intRow).Merge()
                        ExcelSheet.Range("A" & intRow & ":" & "D" & intRow).Font.Bold = True
                        ExcelSheet.Range("A" & intRow & ":" & "D" & intRow).Value = secondQuestionText
                        ExcelSheet.Range("A" & intRow & ":" & "D" & intRow).EntireColumn.AutoFit()

                        intRow += 1
                    End If

                    With ExcelSheet

                        '' add border

                        .Range("B" & intRow & ":" & "C" & intRow).BorderAround()
                        .Range("B" & intRow & ":" & "C" & intRow).Merge()
                        .Range("B" & intRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                        .Range("B" & intRow).Font.Bold = True
                        .Range("B" & intRow).Value = "Responses"
                        .Range("B" & intRow).EntireColumn.AutoFit()

                        .Range("D" & intRow & ":" & "D" & intRow + 1).BorderAround()
                        .Range("D" & intRow & ":" & "D" & intRow + 1).Merge()
                        .Range("D" & intRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                        .Range("D" & intRow).Font.Bold = True
                        .Range("D" & intRow).BorderAround()
                        .Range("D" & intRow).Value = "Answer Options"
                        .Range("D" & intRow).EntireColumn.AutoFit()

                        intRow += 1
                        .Range("B" & intRow).BorderAround()
                        .Range("B" & intRow).Font.Bold = True
                        .Range("B" & intRow).Value = "(Percent)"
                        .Range("B" & intRow).EntireColumn.AutoFit()

                        .Range("C" & intRow).BorderAround()
                        .Range("C" & intRow).Font.Bold = True
                        .Range("C" & intRow).Value = "(Count)"
                        .Range("C" & intRow).EntireColumn.AutoFit()
                    End With

                    intRow += 1
                    ' minChartRow now marks the first row of the change table for the totals
                    ' formula and the borders.
                    minChartRow = intRow

                    Dim CountDifference As Integer
                    ' This assumes the second question has at least as many answers as the
                    ' first, since percentsPerQuestion(1)(I), AllSingleCounts(X + I) and
                    ' AllMultiCounts(X + I) are indexed by the first question's answer count.
                    For I = 0 To X - 1
                        ' The difference is in percentage points, second minus first. Example: 40
                        ' and 25 give "15%".
                        CountDifference = percentsPerQuestion(1)(I) - percentsPerQuestion(0)(I)
                        With ExcelSheet
                            .Range("B" & intRow).Value = CountDifference & "%"
                            .Range("B" & intRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                            .Range("B" & intRow).EntireColumn.AutoFit()
                            .Range("C" & intRow).Value = AllSingleCounts(X + I)
                            .Range("C" & intRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                            .Range("C" & intRow).EntireColumn.AutoFit()
                            .Range("D" & intRow).Value = AllMultiCounts(X + I)
                            .Range("D" & intRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                            .Range("D" & intRow).EntireColumn.AutoFit()
                        End With
                        intRow += 1

                    Next

                    ExcelSheet.Range("A" & intRow).Font.Bold = True
                    ExcelSheet.Range("A" & intRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                    ExcelSheet.Range("A" & intRow).Value = "Totals"
                    ExcelSheet.Range("A" & intRow).EntireColumn.AutoFit()
                    ' The percent total is left as an Excel SUM formula over the change rows,
                    ' unlike the first tables, whose totals are computed here.
                    ExcelSheet.Range("B" & intRow).Value = "=Sum(" & "B" & minChartRow & ":" & "B" & (intRow - 1) & ")"
                    ExcelSheet.Range("B" & intRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                    ExcelSheet.Range("B" & intRow).EntireColumn.AutoFit()

                    Dim sum2 As Double


                    ' Adds up the X count cells just written, which are the second question's vote
                    ' counts.
                    For RowNumber As Integer = (intRow - X) To intRow - 1
                        sum2 += ExcelSheet.Range("C" & RowNumber).Value
                    Next

                    ExcelSheet.Range("C" & intRow).Value = sum2
                    ExcelSheet.Range("C" & intRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                    ExcelSheet.Range("C" & intRow).EntireColumn.AutoFit()

                    With ExcelSheet
                        .Range("B" & minChartRow & ":" & "D" & (intRow - 1)).BorderAround()
                        .Range("C" & minChartRow & ":" & "C" & (intRow - 1)).BorderAround()
                        .Range("B" & intRow & ":" & "D" & intRow).BorderAround()
                        .Range("C" & intRow & ":" & "C" & intRow).BorderAround()
                    End With
                    ' Leaves a blank row after the change table, the same spacing used after each
                    ' question table.
                    intRow += 2
                End If

            End If

            ' The report is shown only if every step above completed; any exception skips it and
            ' goes to the Finally block.
            Call ShowReport()
        Finally
            ' Screen updating is switched back on only for Xlsx exports. The wait message is ended
            ' and the worksheet released in every case, including after an exception.
            If ExportFileFormat.Equals(IExportManager.ExportFileTypeEnumeration.Xlsx) Then ExcelSheet.Application.ScreenUpdating = True

            Call EndWaitMessage()
            Call ReleaseObject(ExcelSheet)


        End Try
    End Sub

End Class
