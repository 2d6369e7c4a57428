' Builds an Excel "Result By Question" worksheet with one block per question: a bold heading row,
' a two-row column header, one row per answer with percent, count and numbered answer text, and a
' totals row with the question notes. A pie chart of the counts sits beside each block. Cell
' values go into one object buffer, indexed by sheet row minus 8, and are written to the sheet in
' a single assignment after the loop. Formatting and charts are applied to live ranges as each
' block is laid out. The voting rule of each question is stored in the shared
' CommonVariableDeclaration.topicVotingRule, which then decides its percent divisor.
Imports Microsoft.Office.Interop.Excel
Public Class QuestionReport
    Inherits ReportClass
    Dim ExcelSheet1 As Microsoft.Office.Interop.Excel.Worksheet = Nothing
    Public Sub New()
        MyBase.New()
        Me.ReportTitle = "Result By Question"
    End Sub

    Public Overrides Sub CreateReport()
        Try
            Dim DisplaySeq As Integer = 1
            Dim VoterCount As Integer = 0
            Dim rng As Microsoft.Office.Interop.Excel.Range
            Dim chrt As Microsoft.Office.Interop.Excel.Chart
            ' Reporting with no responses is rejected before any sheet is created. The exception
            ' reaches the outer Catch, which rethrows it, and the Finally block still runs.
            If CheckResponseCount() = False Then
                Throw New NullReferenceException("No responses found.")
            End If
            ' Creating The Templates
            CreateExcelSheet()
            ExcelSheet.Application.ScreenUpdating() = False
            SetPageSetupProperties()
            ExcelApplication.ActiveWindow.View = 1
            ExcelSheet.DisplayPageBreaks = True
            ' Table content starts at sheet row 8. Every buffer index below is ExportAtRow - 8, so
            ' row 8 maps to buffer row 0.
            Dim ExportAtRow As Integer = 8
            Dim totalRows As Integer = GetTotalRows(CommonVariableDeclaration.lstQuestions)
            Dim totalColumn As Integer = 4
            ' VB array bounds are inclusive, so the buffer has totalRows + 1 rows and 5 columns.
            ' Only the first totalRows rows and the first 4 columns (A to D) reach the sheet.
            Dim tableArray(totalRows, totalColumn) As Object

            For Each qddraw As Question In CommonVariableDeclaration.lstQuestions

                ' If a question has no matching rule, the shared topicVotingRule keeps the rule of
                ' an earlier question, or whatever value it held before, and
                ' GetTotalForResultCalculation uses that.
                Dim topicVotingRule As VotingRule = CommonVariableDeclaration.lstVotingRule.FirstOrDefault(Function(v) v.QuestionOrdinal = qddraw.QuestionOrdinal)
                If Not topicVotingRule Is Nothing Then
                    CommonVariableDeclaration.topicVotingRule = topicVotingRule
                End If
                Dim iQuesOrdinal As Integer = qddraw.QuestionOrdinal
                Dim qd As Question = GetQuestion(iQuesOrdinal)
                ' A question that GetQuestion cannot find adds no rows and does not advance
                ' DisplaySeq, so the visible numbering stays consecutive.
                If Not qd Is Nothing Then
                    Dim strQuestionText As String = String.Empty
                    Dim strQuestionNumber As String = String.Empty

                    Try
                        ' Page breaks go before every 2nd question in the HORIZONTAL layout,
                        ' before questions 3, 5 and 7. In the Board layout they go before every
                        ' 3rd, before questions 4 and 7. Any failure while adding a break is
                        ' swallowed, and the block is still written.
                        If CommonVariableDeclaration.ExcelReportLayout.Equals("HORIZONTAL", StringComparison.CurrentCultureIgnoreCase) Then
                            If Not DisplaySeq = 1 And (DisplaySeq - 1) Mod 2 = 0 Then
                                ExcelSheet.HPageBreaks.Add(ExcelSheet.Range("A" & ExportAtRow))
                            End If
                        ElseIf CommonVariableDeclaration.ExcelReportLayout.Equals("Board", StringComparison.CurrentCultureIgnoreCase) Then
                            If Not DisplaySeq = 1 And (DisplaySeq - 1) Mod 3 = 0 Then
                                ExcelSheet.HPageBreaks.Add(ExcelSheet.Range("A" & ExportAtRow))
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                    strQuestionText = qd.QuestionText
                    strQuestionNumber = DisplaySeq.ToString & ") "
                    Dim QuestionRng As Microsoft.Office.Interop.Excel.Range = ExcelSheet.Range("A" & ExportAtRow & ":" & "D" & ExportAtRow)
                    QuestionRng.Merge()
                    QuestionRng.Font.Bold = True
                    tableArray(ExportAtRow - 8, 0) = String.Concat(strQuestionNumber, strQuestionText)
                    ExportAtRow += 1
                    ' responseRow marks the header row and later sets the top edge of the chart.
                    Dim responseRow As Integer = ExportAtRow
                    tableArray(ExportAtRow - 8, 1) = "Responses"
                    tableArray(ExportAtRow - 8, 3) = "Answer Options"
                    ExportAtRow += 1
                    tableArray(ExportAtRow - 8, 1) = "(Percent)"
                    tableArray(ExportAtRow - 8, 2) = "(Count)"
                    ' Steps back to the "Responses" row so that B:C can be merged across it and D
                    ' can be merged down over both header rows.
                    ExportAtRow -= 1
                    With ExcelSheet
                        .Range("B" & ExportAtRow & ":" & "C" & ExportAtRow).BorderAround()
                        .Range("B" & ExportAtRow & ":" & "C" & ExportAtRow).Merge()
                        .Range("B" & ExportAtRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                        .Range("B" & ExportAtRow).Font.Bold = True
                        .Range("D" & ExportAtRow & ":" & "D" & ExportAtRow + 1).BorderAround()
                        .Range("D" & ExportAtRow & ":" & "D" & ExportAtRow + 1).Merge()
                        .Range("D" & ExportAtRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                        .Range("D" & ExportAtRow).Font.Bold = True
                    End With
                    ExportAtRow += 1
                    With ExcelSheet
                        .Range("B" & ExportAtRow).BorderAround()
                        .Range("B" & ExportAtRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                        .Range("B" & ExportAtRow).Font.Bold = True

                        .Range("C" & ExportAtRow).BorderAround()
                        .Range("C" & ExportAtRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                        .Range("C" & ExportAtRow).Font.Bold = True
                    End With
                    ExportAtRow += 1
                    Dim loopCount As Integer = 0
                    ' firstRow is the first answer row. firstRow - 1 is the "(Count)" header cell,
                    ' which becomes the series name of the pie chart.
                    Dim firstRow As Integer = ExportAtRow
                    Dim answerList As IEnumerable(Of Answer) = GetAnswerList(qddraw.QuestionOrdinal)
                    Dim lstResponseSlides As List(Of ResponseSlide) = GetSlideResponses(qddraw.QuestionOrdinal)
                    VoterCount = GetAllResponseOnQuestion(qddraw.QuestionOrdinal).Count
                    Dim totalChoices As Integer = 0
                    ' totalChoices counts the entries in lstAnswers for this question, and answer
                    ' ordinals 1 to totalChoices are then summed. Responses on any other ordinal
                    ' do not enter topicResult.
                    For Each item In lstAnswers
                        If item.QuestionOrdinal = qd.QuestionOrdinal Then
                            totalChoices += 1
                        End If
                    Next
                    Dim topicResult As New List(Of Decimal)
                    Dim showWeighted As Boolean = CommonVariableDeclaration.votingReportSetting.ShowWeightedResult
                    For count = 1 To totalChoices
                        Dim _responsePerAnswer = GetResponsePerAnswer(qd.QuestionOrdinal, count)
                        topicResult.Add(_responsePerAnswer)
                    Next
                    ' With IgnoreNonVoters the divisor is the number of responses on the answers.
                    ' Otherwise it is the number of participants. For example, with 4, 2 and 0
                    ' responses and 10 participants, the first answer shows 4/6 = 66.67% in the
                    ' first case and 4/10 = 40% in the second.
                    Dim totalForResultCalc = GetTotalForResultCalculation(CommonVariableDeclaration.topicVotingRule, topicResult)
                    For Each ans As Answer In answerList
                        ' Find takes the first slide for this question and answer. The ?. operator
                        ' yields Nothing when there is none, and the replacement below turns that
                        ' into an empty list, so the answer shows a count of 0.
                        Dim filterKeypadSerialList As List(Of String) = lstResponseSlide.Find(Function(res As ResponseSlide) res.QuestionOrdinal = iQuesOrdinal AndAlso res.AnswerOrdinal = ans.AnswerOrdinal)?.FilterKeypadSerialNumber
                        If filterKeypadSerialList Is Nothing Then
                            filterKeypadSerialList = New List(Of String)
                        End If
                        ' In "# of Keypads" mode the percent is this answer's keypad count over
                        ' the participant count, or over a fixed 5 when no participant list
                        ' exists. VoterCount and the voting rule play no part here.
                        If MultipleResponseDevisorTypeString.Equals("# of Keypads") Then
                            If CommonVariableDeclaration.lstParticipant Is Nothing Then
                                tableArray(ExportAtRow - 8, 1) = FormatPercent(filterKeypadSerialList.Count / 5, DecimalPlaceSetting)
                            Else
                                tableArray(ExportAtRow - 8, 1) = FormatPercent(filterKeypadSerialList.Count / CommonVariableDeclaration.lstParticipant.Count, DecimalPlaceSetting)
                            End If
                        Else
                            ' A zero divisor (no participants, or with IgnoreNonVoters no
                            ' response on answers 1 to totalChoices) shows 0%, as no responses do.
                            If VoterCount = 0 OrElse totalForResultCalc = 0 Then
                                tableArray(ExportAtRow - 8, 1) = "0%"
                            Else
                                tableArray(ExportAtRow - 8, 1) = FormatPercent(Decimal.Divide(filterKeypadSerialList.Count, totalForResultCalc), DecimalPlaceSetting)
                            End If
                        End If

                        ExcelSheet.Range("B" & ExportAtRow).NumberFormat = DecimalPlaceSettingString
                        ExcelSheet.Range("B" & ExportAtRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                        ' A percent that formatted as the text "NaN%" is shown as 0%.
                        If tableArray(ExportAtRow - 8, 1).Equals("NaN%") Then
                            tableArray(ExportAtRow - 8, 1) = "0%"
                        End If
                        ExcelSheet.Range("C" & ExportAtRow).NumberFormat = "@"
                        tableArray(ExportAtRow - 8, 2) = filterKeypadSerialList.Count
                        ExcelSheet.Range("C" & ExportAtRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                        ExcelSheet.Range("D" & ExportAtRow).NumberFormat = "@"
                        ' Answers are numbered by their position in answerList, not by their
                        ' AnswerOrdinal.
                        tableArray(ExportAtRow - 8, 3) = CStr(loopCount + 1) & ") " & ans.AnswerText
                        ExcelSheet.Range("D" & ExportAtRow).HorizontalAlignment = XlHAlign.xlHAlignLeft
                        ExcelSheet.Range("D" & ExportAtRow).ColumnWidth = 45
                        ExcelSheet.Range("D" & ExportAtRow).EntireColumn.WrapText = True
                        loopCount = loopCount + 1
                        ExportAtRow += 1
                    Next
                    Dim lastRow As Integer = ExportAtRow - 1
                    With ExcelSheet
                        .Range("B" & firstRow & ":" & "D" & lastRow).BorderAround()
                        .Range("A" & ExportAtRow).Font.Bold = True
                        .Range("A" & ExportAtRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                        ' The totals row shows "100%" as fixed text, not a sum of the rows above.
                        ' Its count is VoterCount, not the sum of the answer counts.
                        tableArray(ExportAtRow - 8, 0) = "Totals"
                        .Range("B" & ExportAtRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                        tableArray(ExportAtRow - 8, 1) = "100%"
                        tableArray(ExportAtRow - 8, 2) = VoterCount.ToString()
                        tableArray(ExportAtRow - 8, 3) = "Comments: " & " " & qd.notes
                        .Range("B" & ExportAtRow).NumberFormat = DecimalPlaceSettingString
                        .Range("C" & ExportAtRow).HorizontalAlignment = XlHAlign.xlHAlignCenter
                        .Range("B" & firstRow & ":" & "D" & ExportAtRow).BorderAround()
                        .Range("C" & firstRow & ":" & "C" & ExportAtRow).BorderAround()
                        .Range("D" & ExportAtRow).HorizontalAlignment = XlHAlign.xlHAlignLeft
                        .Range("D" & ExportAtRow).VerticalAlignment = XlVAlign.xlVAlignTop
                        .Range("D" & ExportAtRow).Font.Bold = True
                        .Range("D" & ExportAtRow).ColumnWidth = 45
                        .Range("D" & ExportAtRow).EntireColumn.WrapText = True
                        ' The comment cell in D is merged down over the totals row and the next
                        ' two rows. Those rows are the ones skipped by ExportAtRow += 4 below.
                        .Range("D" & ExportAtRow & ":" & "D" & ExportAtRow + 2).Merge()
                        .Range("D" & ExportAtRow).BorderAround()
                        .Range("D" & ExportAtRow + 1).BorderAround()
                        .Range("D" & ExportAtRow + 2).BorderAround()
                        ' The chart is laid over columns F to I, from the header row down to the
                        ' totals row, so it matches the height of the block.
                        rng = .Range("F" & responseRow, "I" & ExportAtRow)
                        Dim tblTop As Integer = rng.Top
                        Dim tblLeft As Integer = rng.Left
                        tblTop = rng.Top
                        tblLeft = rng.Left
                        Dim tblHeight As Integer = rng.Height
                        Dim tblWidth As Integer = rng.Width
                        rng = Nothing

                        Dim chrtObject As Microsoft.Office.Interop.Excel.ChartObject = CType(.ChartObjects(), Microsoft.Office.Interop.Excel.ChartObjects).Add(tblLeft, tblTop, tblWidth, tblHeight)
                        chrt = chrtObject.Chart
                        chrtObject.RoundedCorners = True

                        With chrt
                            ' The chart range points at column C cells that are still empty here.
                            ' They are filled only when the buffer is written after the loop, and
                            ' the chart reads them then.
                            rng = ExcelSheet.Range("C" & firstRow - 1, "C" & lastRow)
                            .ChartType = XlChartType.xlPie
                            .HasTitle = False
                            .SetSourceData(rng, XlRowCol.xlColumns)
                            .HasLegend = True
                            .ChartTitle.Delete()
                            .Legend.Position = XlLegendPosition.xlLegendPositionLeft
                        End With
                        chrt.SeriesCollection(1).ApplyDataLabels(Type:=XlDataLabelsType.xlDataLabelsShowPercent)

                        SetDataLabels(lstResponseSlides, chrt)


                    End With
                    ' Moves past the totals row and three more rows, giving each question N + 7
                    ' rows in total. GetTotalRows sizes the buffer with the same count.
                    ExportAtRow += 4
                    DisplaySeq += 1
                End If
            Next
            ' A single Range assignment writes every buffered value. Cell formats already set per
            ' range, such as "@" on columns C and D, apply to the values written here.
            ExcelSheet.Range("A8").Resize(totalRows, totalColumn).Value = tableArray


            ShowReport()

        Catch ex As Exception
            Throw
        Finally
            ' Screen updating is turned back on only for Xlsx output. The wait message is always
            ' ended and the worksheet released, even after a failure.
            If ExportFileFormat.Equals(IExportManager.ExportFileTypeEnumeration.Xlsx) Then
                ExcelSheet.Application.ScreenUpdating() = True
            End If
            EndWaitMessage()
            ReleaseObject(ExcelSheet)
        End Try

    End Sub
    ''' <summary>
    ''' Gives the same N + 7 rows per question that CreateReport uses, plus 7 extra rows. For
    ''' example, questions with 3 and 4 answers give 7 + 10 + 11 = 28.
    ''' </summary>
    Private Function GetTotalRows(lstQuestions As List(Of Question)) As Integer
        Dim total As Integer = 7
        For Each qddraw As Question In lstQuestions
            total += (GetAnswerList(qddraw.QuestionOrdinal).Count + 7)
        Next
        Return total
    End Function
    ''' <summary>
    ''' Counts the response slides whose AnswerOrdinal is 0. When all slides, or all but one, have
    ''' that ordinal, the percent labels go outside the pie. Both parameters are ByRef but neither
    ''' is reassigned.
    ''' </summary>
    Public Sub SetDataLabels(ByRef slideResponseList As List(Of ResponseSlide), ByRef ExcelChart As Microsoft.Office.Interop.Excel.Chart)
        Dim count As Integer = 0
        For i As Integer = 0 To slideResponseList.Count - 1
            If slideResponseList(i).AnswerOrdinal = 0 Then
                count += 1
            End If
        Next
        If (count = slideResponseList.Count) OrElse (count = slideResponseList.Count - 1) Then
            ExcelChart.SeriesCollection(1).DataLabels.Position = Microsoft.Office.Interop.Graph.XlDataLabelPosition.xlLabelPositionOutsideEnd
        End If
    End Sub

    ''' <summary>
    ''' A missing rule counts as IgnoreNonVoters = False. Then lstParticipant.Count is the divisor,
    ''' so CreateReport turns a count of 0 into "0%".
    ''' </summary>
    Private Function GetTotalForResultCalculation(votingRule As VotingRule, topicResult As List(Of Decimal)) As Decimal
        Dim ignoreNonVoters As Boolean = If(Not votingRule Is Nothing, votingRule.IgnoreNonVoters, False)
        If ignoreNonVoters Then
            Return topicResult.Sum()
        Else
            Return lstParticipant.Count
        End If
    End Function

    ''' <summary>
    ''' Sums the keypad serial counts of every response slide for the question, across all answers.
    ''' </summary>
    Private Function GetTotalVotersCount(questionOrdinal As Integer) As Integer
        Return (From res As ResponseSlide In lstResponseSlide Where res.QuestionOrdinal = questionOrdinal Select res.FilterKeypadSerialNumber).Sum(Function(res) res.Count)
    End Function

    ''' <summary>
    ''' Returns a 0 to 100 value, not a fraction, and returns 0 when total is 0. For example, 3 of
    ''' 12 gives 25.
    ''' </summary>
    Private Function GetPercentageResponse(responsePerAnswer As Decimal, total As Decimal) As Decimal
        If total = 0 Then
            Return 0
        Else
            Return (responsePerAnswer / total) * 100
        End If
    End Function

    ''' <summary>
    ''' Counts responses as keypad serials across every slide that matches both ordinals. No
    ''' matching slide gives 0.
    ''' </summary>
    Private Function GetResponsePerAnswer(quesOrdinal As Integer, ansOrdinal As Integer) As Integer
        Return lstresponseslide.Where(Function(r) r.QuestionOrdinal = quesOrdinal AndAlso r.AnswerOrdinal = ansOrdinal).Sum(Function(s) s.FilterKeypadSerialNumber.Count)
    End Function
End Class
