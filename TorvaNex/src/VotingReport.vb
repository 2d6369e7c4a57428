' Builds an Excel voting report from the base report's questions, answers, responses, participants
' and texting slides. CreateReport lays out the sheet from the top down. First comes an optional
' summary row per topic, which calls CalculateTopicResult. Then a header row. Then one row per
' keypad serial number, showing its choices and texting answers. CalculateTopicResult tallies
' votes as counts or weights and picks a denominator through the GetTotal helpers. It turns the
' percentages into a P/F verdict or a list of winning answers. It also leaves per-answer
' dictionaries behind, which the summary row reads right after the call for the same question. A
' lazily built keypad-weight cache and a shared append-mode log live across calls.
Imports CloudVotePathsLocator
Imports System.IO
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Graph
Imports Microsoft.VisualBasic.Logging
Public Class VotingReport
    Inherits ReportClass

    ''' <summary>
    ''' Map from keypad serial number to participant weight. It is built on first use by
    ''' GetWeightedResponsePerAnswer or GetTotalVotersWeight and reused after that for the life of
    ''' this instance.
    ''' </summary>
    Private _keypadWeights As Dictionary(Of String, Decimal)
    ''' <summary>
    ''' Raw tally (count or summed weight) per answer ordinal for the question last passed to
    ''' CalculateTopicResult. It is cleared at the start of every call, so it holds one question's
    ''' values at a time.
    ''' </summary>
    Private _resultsPerAnswer As New Dictionary(Of Integer, Decimal)
    ''' <summary>
    ''' Percentages under the same keys as _resultsPerAnswer, computed against the total chosen by
    ''' GetTotalForResultCalculation.
    ''' </summary>
    Private _percentResultsPerAnswer As New Dictionary(Of Integer, Decimal)
    ''' <summary>
    ''' Shared field initializers run in declaration order, so this path must be declared before
    ''' Logger, whose CreateLogger reads it.
    ''' </summary>
    Private Shared _LogDirectoryPath As String = CloudVotePathsLocator.PathsLocator.GetFolderPath(CloudVotePathsLocator.PathsLocator.LocationNames.LogFolder)
    ''' <summary>
    ''' One auto-flushing log shared by all instances. Only GetWinningAnswers writes to it.
    ''' </summary>
    Private Shared ReadOnly Logger As FileLogTraceListener = CreateLogger()
    Public Sub New()
        ReportTitle = "Voting Results"

        ' Add default fields
        _allowedDescriptors.Add("First Name")
        _allowedDescriptors.Add("Last Name")
        _allowedDescriptors.Add("Tag")

    End Sub
    ''' <summary>
    ''' With participants loaded (isConnected), the layout includes descriptor and weight columns.
    ''' Without them, rows are keyed only by the keypads that responded. The Finally block runs even
    ''' when the report throws, so screen updating is restored and the sheet is released.
    ''' </summary>
    Public Overrides Sub CreateReport()
        Try
            ' Tag is removed before descriptorsList is merged, so a descriptorsList that contains
            ' "Tag" puts it back.
            If disableTagDescriptor AndAlso _allowedDescriptors.Contains("Tag") Then
                _allowedDescriptors.Remove("Tag")
            End If
            If descriptorsList.Count > 0 Then
                For Each des As String In descriptorsList
                    _allowedDescriptors.Add(des)
                    ' Distinct after each add keeps descriptor columns unique in first-seen order.
                    ' For example, defaults First Name, Last Name, Tag plus a list of Tag, Dept
                    ' give First Name, Last Name, Tag, Dept.
                    _allowedDescriptors = _allowedDescriptors.Distinct.ToList
                Next
            End If
            Dim j As Integer = 0
            Dim i As Integer = 1
            Dim isConnected As Boolean = True
            Dim topicHeaderRow As Integer
            ' Stops before any workbook is created when CheckResponseCount fails; the Finally
            ' block still runs.
            If Not CheckResponseCount() Then Throw New NullReferenceException("No responses found.")
            Dim row As Integer = 0
            Dim columnCount As Integer = 0
            ' Without participants there are no descriptors or weights to show, so the rows later
            ' fall back to the keypads found in responses.
            If IsNothing(lstParticipant) OrElse lstParticipant.Count < 1 Then
                isConnected = False
            End If
            CreateExcelSheet()
            ' Turned off during the many single-cell writes; the Finally block turns it back on
            ' only for Xlsx exports.
            ExcelSheet.Application.ScreenUpdating = False
            ' j keeps the first header row (8) for the final alignment and autofit range, while
            ' topicHeaderRow advances as rows are written.
            topicHeaderRow = 8
            j = topicHeaderRow
            Dim columnIndex As Integer = 1
            ' Summary block: one row per question under fixed headers A to H, with one cell per
            ' answer starting in column H under Subtotals.
            If votingReportSetting.ShowSummary Then
                ExcelSheet.Cells(topicHeaderRow, columnIndex) = "Topics"
                columnIndex += 1
                ExcelSheet.Cells(topicHeaderRow, columnIndex) = "Result"
                columnIndex += 1
                ExcelSheet.Cells(topicHeaderRow, columnIndex) = "Voting Rule"
                columnIndex += 1
                ExcelSheet.Cells(topicHeaderRow, columnIndex) = "Ignore Non-Voters"
                columnIndex += 1
                ExcelSheet.Cells(topicHeaderRow, columnIndex) = "Motion"
                columnIndex += 1
                ExcelSheet.Cells(topicHeaderRow, columnIndex) = "Second"
                columnIndex += 1
                ExcelSheet.Cells(topicHeaderRow, columnIndex) = "Notes"
                columnIndex += 1
                ExcelSheet.Cells(topicHeaderRow, columnIndex) = "Subtotals"
                ExcelSheet.Range("A" & topicHeaderRow.ToString & ":H" & topicHeaderRow.ToString).Font.Bold = True
                For Each q In lstQuestions
                    columnIndex = 1
                    topicHeaderRow = topicHeaderRow + 1
                    ' topicVotingRule is replaced only when this question has a rule. Otherwise
                    ' the previous rule carries over, for both display and CalculateTopicResult.
                    Dim questionRule As VotingRule = lstVotingRule.FirstOrDefault(Function(v) v.QuestionOrdinal = q.QuestionOrdinal)
                    If questionRule IsNot Nothing Then
                        topicVotingRule = questionRule
                    End If
                    ExcelSheet.Cells(topicHeaderRow, columnIndex) = i.ToString & ") " & q.QuestionText
                    columnIndex += 1
                    ' Results entered as passed or failed are shown directly. Anything else is
                    ' computed, which also fills the two per-answer dictionaries read by the
                    ' answer cells below, so this call must come first.
                    If q.resultStatus = "passed" Or q.resultStatus = "failed" Then
                        ExcelSheet.Cells(topicHeaderRow, columnIndex) = If(q.resultStatus = "passed", "P", "F")
                    Else
                        ExcelSheet.Cells(topicHeaderRow, columnIndex) = CalculateTopicResult(q.QuestionOrdinal)
                    End If
                    columnIndex += 1
                    ' The leading apostrophe makes Excel store the rule as text instead of parsing
                    ' it as a number or formula.
                    ExcelSheet.Cells(topicHeaderRow, columnIndex) = "'" & (If(topicVotingRule?.ToString, "N/A"))
                    columnIndex += 1
                    ' With no rule, the null-conditional yields Nothing, so N/A is shown.
                    ExcelSheet.Cells(topicHeaderRow, columnIndex) = If(topicVotingRule?.IgnoreNonVoters.ToString, "N/A")
                    columnIndex += 1
                    ExcelSheet.Cells(topicHeaderRow, columnIndex) = q.motion
                    columnIndex += 1
                    ExcelSheet.Cells(topicHeaderRow, columnIndex) = q.second
                    columnIndex += 1
                    ExcelSheet.Cells(topicHeaderRow, columnIndex) = q.notes
                    Dim answers As List(Of Answer) = lstAnswers.Where(Function(a) a.QuestionOrdinal = q.QuestionOrdinal).ToList()
                    Dim percentageSignInExcel As String = If(votingReportSetting.ShowPercentageResult, "%", String.Empty)
                    ' columnIndex sits at the Notes column (7) here, so the first answer lands in
                    ' column 8 and later answers run to its right.
                    For answerIndex As Integer = 0 To answers.Count - 1
                        columnIndex += 1
                        If q.resultStatus = "passed" Or q.resultStatus = "failed" Then
                            ExcelSheet.Cells(topicHeaderRow, columnIndex) = "Hand/Voice vote"
                        Else
                            ' Reads the dictionaries just filled for this question, keyed by
                            ' AnswerOrdinal, with at most two decimals. For example, 2 of 3 votes
                            ' with percentages on shows "Yes (66.67%)".
                            ExcelSheet.Cells(topicHeaderRow, columnIndex) = answers(answerIndex).AnswerText & " (" & If(votingReportSetting.ShowPercentageResult, _percentResultsPerAnswer(answers(answerIndex).AnswerOrdinal), _resultsPerAnswer(answers(answerIndex).AnswerOrdinal)).ToString("0.##") & percentageSignInExcel & ")"
                        End If
                    Next
                    i = i + 1
                Next
                ' Leaves one blank row between the summary and the response header.
                topicHeaderRow = topicHeaderRow + 2
                columnIndex = 1
                ' Used only in the row span of the final formatting range; it stays 0 when the
                ' summary is off.
                columnCount = lstQuestions.Count + 2
            End If

            ' Connected header order is keypad serial, each descriptor, then weight; question
            ' columns follow in both layouts.
            If isConnected Then
                ExcelSheet.Cells(topicHeaderRow, columnIndex) = KeypadSNLabel
                columnIndex = 2
                For Each descriptor In _allowedDescriptors
                    ExcelSheet.Cells(topicHeaderRow, columnIndex) = descriptor
                    columnIndex += 1
                Next
                ExcelSheet.Cells(topicHeaderRow, columnIndex) = WeightLabel
                columnIndex += 1
            Else
                ExcelSheet.Cells(topicHeaderRow, columnIndex) = KeypadSNLabel
                columnIndex += 1
            End If
            GetResponseList()
            i = 1
            ' Questions and texting slides share the running number i, so texting slide headers
            ' continue the numbering after the questions.
            For Each q In lstQuestions
                If q Is Nothing Then Continue For
                ExcelSheet.Cells(topicHeaderRow, columnIndex) = i.ToString & ") " & q.QuestionText
                i = i + 1
                columnIndex += 1
            Next
            For Each tq In lstTextingSlide
                If tq Is Nothing Then Continue For
                ExcelSheet.Cells(topicHeaderRow, columnIndex) = i.ToString & ") " & tq.Title
                i = i + 1
                columnIndex += 1
            Next
            ExcelSheet.Range("A" & topicHeaderRow).EntireRow.Font.Bold = True
            'Fill In Excel File
            topicHeaderRow = topicHeaderRow + 1
            If isConnected Then
                ' Connected rows cover keypads of participants and of texting respondents,
                ' deduplicated and sorted as text.
                Dim kst As New List(Of String)
                kst = GetListOfParticipantKeypadSerialNumbers
                kst = kst.Concat(GetListOfTextingSlideKeypadSerialNumbers).ToList()
                kst = kst.Distinct.OrderBy(Function(s) s).ToList
                row = kst.Count
                ' Question cells for the connected layout are buffered and written in one block
                ' after all rows. Descriptors, weights and texting answers are written cell by
                ' cell.
                Dim data As New List(Of CellData)
                For Each ksn As String In kst
                    ExcelSheet.Cells(topicHeaderRow, 1) = ksn
                    columnIndex = 1
                    Dim keypadParticipant As Participant = lstParticipant.FirstOrDefault(Function(p) p.KeypadSerialNumber = ksn)
                    ' Descriptors are written in header order, so each value stays under its
                    ' label; keypads without a participant leave these cells blank.
                    For Each descriptor In _allowedDescriptors
                        columnIndex += 1
                        If keypadParticipant IsNot Nothing Then
                            ExcelSheet.Cells(topicHeaderRow, columnIndex) = keypadParticipant.TargetKeyValuePair.FirstOrDefault(Function(f) f.Key.Equals(descriptor)).Value ' Export participant dynamic fields
                        End If
                    Next
                    ' Moves to the weight column, which stays blank when no participant matches
                    ' the keypad.
                    columnIndex += 1
                    If keypadParticipant IsNot Nothing Then
                        ExcelSheet.Cells(topicHeaderRow, columnIndex) = keypadParticipant.Weight ' Export participant weight
                    End If
                    For Each q In lstQuestions
                        columnIndex += 1

                        Dim anList = GetAnswerList(q.QuestionOrdinal)
                        Dim ansDict = anList.ToDictionary(Function(a) a.AnswerOrdinal, Function(a) a.AnswerText)
                        ' One response row can carry several keypads, and a keypad that chose
                        ' several answers matches several rows, giving one value per row.
                        Dim repList = lstResponseSlide.Where(Function(r) r.QuestionOrdinal = q.QuestionOrdinal AndAlso r.FilterKeypadSerialNumber.Contains(ksn))
                        Dim responseValues As New List(Of String)
                        For Each r In repList
                            Dim answerOrdinal = r.AnswerOrdinal
                            Dim responseValue = answerOrdinal.ToString
                            ' ShowFullAnswerText swaps the ordinal for the answer text, keeping
                            ' the ordinal when the question has no such answer.
                            If votingReportSetting.ShowFullAnswerText AndAlso ansDict.ContainsKey(r.AnswerOrdinal) Then
                                responseValue = ansDict(r.AnswerOrdinal)
                            End If
                            responseValues.Add(responseValue)
                        Next
                        If responseValues IsNot Nothing Then
                            Dim c As Integer = responseValues.Count
                            ' A single response on a question whose first answer is the hand/voice
                            ' placeholder shows that label. Anonymous questions hide any non-empty
                            ' choice. Otherwise choices are comma-joined, e.g. "1,3", or empty
                            ' when the keypad did not respond.
                            If c = 1 AndAlso anList.ElementAtOrDefault(0).AnswerText = "Hand/Voice vote" Then
                                data.Add(New CellData(topicHeaderRow, columnIndex, "Hand/Voice vote"))
                            ElseIf q.IsAnonymous And c <> 0 Then
                                data.Add(New CellData(topicHeaderRow, columnIndex, "Anonymous"))
                            Else
                                data.Add(New CellData(topicHeaderRow, columnIndex, String.Join(",", responseValues)))
                            End If
                        Else
                            data.Add(New CellData(topicHeaderRow, columnIndex, String.Empty))
                        End If
                    Next

                    For Each tq In lstTextingSlide
                        columnIndex += 1
                        Dim tr As TextingResponse = tq.LstOFTextingSlideText.FirstOrDefault(Function(tk) tk.KeypadSerialNumber = ksn)
                        If tr IsNot Nothing Then
                            ExcelSheet.Cells(topicHeaderRow, columnIndex) = tr.Text
                        Else
                            ExcelSheet.Cells(topicHeaderRow, columnIndex) = String.Empty
                        End If
                    Next
                    topicHeaderRow += 1
                Next
                If data.Count > 0 Then
                    ' Each keypad row gets one CellData per question, so the bounding box of the
                    ' buffer is fully covered by question cells.
                    Dim minRow As Integer = data.Min(Function(c) c.Row)
                    Dim maxRow As Integer = data.Max(Function(c) c.Row)
                    Dim minColumn As Integer = data.Min(Function(c) c.Column)
                    Dim maxColumn As Integer = data.Max(Function(c) c.Column)
                    Dim rowCount As Integer = maxRow - minRow + 1
                    Dim colCount As Integer = maxColumn - minColumn + 1
                    ' Zero-based array offset by minRow and minColumn. For example, rows 12 to 15
                    ' and columns 6 to 8 give a 4 by 3 array.
                    Dim values(rowCount - 1, colCount - 1) As Object
                    For Each c As CellData In data
                        values(c.Row - minRow, c.Column - minColumn) = c.Value
                    Next

                    Dim startRange As Microsoft.Office.Interop.Excel.Range = ExcelSheet.Cells(minRow, minColumn)
                    Dim endRange As Microsoft.Office.Interop.Excel.Range = ExcelSheet.Cells(maxRow, maxColumn)

                    ' A single Value2 assignment writes the whole block in one interop call.
                    ExcelSheet.Range(startRange, endRange).Value2 = values
                End If
            End If

            ' Disconnected rows list response keypads, then texting keypads, in first-seen order.
            ' They show raw answer ordinals; full answer text and anonymity are not applied here.
            If Not isConnected Then
                Dim kst As New List(Of String)
                kst = GetAllResponseKeypadList()
                If lstTextingSlide.Count > 0 Then
                    kst = kst.Concat(GetListOfTextingSlideKeypadSerialNumbers).ToList
                    kst = kst.Distinct.ToList
                End If
                row = kst.Count
                For Each ksn As String In kst
                    ExcelSheet.Cells(topicHeaderRow, 1) = ksn
                    columnIndex = 1
                    For Each q In lstQuestions
                        columnIndex += 1
                        Dim anList = GetAnswerList(q.QuestionOrdinal)
                        Dim anOrd = lstResponseSlide.Where(Function(r) r.QuestionOrdinal = q.QuestionOrdinal And r.FilterKeypadSerialNumber.Any(Function(f) f = ksn)).Select(Function(f) f.AnswerOrdinal).ToList
                        If anOrd IsNot Nothing Then
                            If anOrd.Count = 1 AndAlso anList.ElementAtOrDefault(0).AnswerText = "Hand/Voice vote" Then
                                ExcelSheet.Cells(topicHeaderRow, columnIndex) = "Hand/Voice vote"
                            Else
                                ExcelSheet.Cells(topicHeaderRow, columnIndex) = String.Join(",", anOrd)
                            End If
                        Else
                            ExcelSheet.Cells(topicHeaderRow, columnIndex) = String.Empty
                        End If
                    Next

                    For Each tq In lstTextingSlide
                        columnIndex += 1
                        Dim tr As TextingResponse = tq.LstOFTextingSlideText.FirstOrDefault(Function(tk) tk.KeypadSerialNumber = ksn)
                        If tr IsNot Nothing Then
                            ExcelSheet.Cells(topicHeaderRow, columnIndex) = tr.Text
                        Else
                            ExcelSheet.Cells(topicHeaderRow, columnIndex) = String.Empty
                        End If
                    Next
                    topicHeaderRow += 1
                Next
            End If

            ' Covers whole rows from j to j + row + columnCount. For example, 5 keypads and 3
            ' questions with the summary on give rows 8 to 18.
            ExcelSheet.Range(j & ":" & row + columnCount + j).HorizontalAlignment = Excel.Constants.xlCenter

            ' Autofits every column that has cells in that row range.
            ExcelSheet.Range(j & ":" & row + columnCount + j).EntireColumn.AutoFit() 'AutoFit Column width for the rows.
            ShowReport()
        Finally
            If ExportFileFormat.Equals(IExportManager.ExportFileTypeEnumeration.Xlsx) Then
                ExcelSheet.Application.ScreenUpdating = True
            End If
            EndWaitMessage()
            ' Release the worksheet so that no thread keeps holding it.
            ReleaseObject(ExcelSheet)
        End Try
    End Sub
    ''' <summary>
    ''' Returns N/A when no question has this ordinal. Otherwise it refills currentquestionAnswers
    ''' and both per-answer dictionaries as side effects, which the caller and GetWinningAnswers
    ''' then read.
    ''' </summary>
    Private Function CalculateTopicResult(ordinal As Integer) As String
        ' Clear the dictionaries for the current question
        _resultsPerAnswer.Clear()
        _percentResultsPerAnswer.Clear()
        Dim winnerAnswerPercentage As New KeyValuePair(Of Integer, Decimal)
        Dim percentsIgnoringNonVoters As New Dictionary(Of Integer, Decimal)
        Dim result As String = "N/A"
        Dim q As Question = lstQuestions.FirstOrDefault(Function(n) n.QuestionOrdinal = ordinal)

        If q IsNot Nothing Then
            Dim count As Integer = 0
            ' GetWinningAnswers maps winning ordinals back to text through this list, so it must
            ' hold the current question's answers.
            currentquestionAnswers.Clear()
            ' Tally responses per answer
            For Each ans In lstAnswers
                If ans.QuestionOrdinal = ordinal Then
                    count = count + 1
                    currentquestionAnswers.Add(ans)
                End If
            Next

            Dim resultPerAnswer As New List(Of Decimal)
            Dim showWeighted As Boolean = votingReportSetting.ShowWeightedResult

            ' Ordinals 1 to count are tallied, so each answer's AnswerOrdinal is taken to equal
            ' its position; for example, three answers give keys 1, 2, 3.
            For i As Integer = 1 To count
                Dim rpa As Decimal = If(showWeighted,
                                        GetWeightedResponsePerAnswer(ordinal, i),
                                        GetResponsePerAnswer(ordinal, i))
                resultPerAnswer.Add(rpa)
                _resultsPerAnswer.Add(i, rpa)
                ' Placeholder entry: a zero total yields 0. It is overwritten below once the real
                ' total is known.
                _percentResultsPerAnswer.Add(i, GetPercentageResponse(rpa, 0))
            Next

            ' The denominator depends on weighting, IgnoreNonVoters, and whether the question is a
            ' three-answer voting topic.
            Dim total As Decimal = GetTotalForResultCalculation(ordinal, topicVotingRule, resultPerAnswer, q.IsVotingTopic)

            For index As Integer = 1 To count
                ' For example, tallies 6, 3, 1 on a three-answer voting topic with 20 participants
                ' and IgnoreNonVoters off give 30, 15 and 5 percent.
                _percentResultsPerAnswer(index) = GetPercentageResponse(_resultsPerAnswer(index), total)
            Next

            If q.IsVotingTopic Then
                ' With IgnoreNonVoters on, answers 1 to count-1 get a second percentage whose
                ' denominator drops the third answer unless Count3rdAnswerVote is set. For
                ' example, tallies 6, 3, 1 give answer 1 6/9, about 66.67 percent.
                If If(topicVotingRule?.IgnoreNonVoters, False) Then
                    For index As Integer = 1 To count - 1
                        _percentResultsPerAnswer(index) = GetPercentageResponse(_resultsPerAnswer(index), total)
                        Dim total4ResultCalculationWhenIgnorenonvotersOn As Decimal = GetTotalForResultCalculationWhenIgnoreNonVotersOn(ordinal, topicVotingRule, resultPerAnswer, q.IsVotingTopic, q.Count3rdAnswerVote)
                        percentsIgnoringNonVoters.Add(index, GetPercentageResponse(_resultsPerAnswer(index), total4ResultCalculationWhenIgnorenonvotersOn))
                    Next
                    ' GetWinnerAnswerPercentage takes the first entry enumerated, and
                    ' GetWinningOption passes only when that entry is answer 1.
                    winnerAnswerPercentage = GetWinnerAnswerPercentage(percentsIgnoringNonVoters)
                Else
                    winnerAnswerPercentage = GetWinnerAnswerPercentage(_percentResultsPerAnswer)
                End If

                ' Voting topics yield P or F; other topics yield a bracketed list of answers that
                ' clear the threshold.
                result = GetWinningOption(winnerAnswerPercentage, topicVotingRule, _resultsPerAnswer)
            Else
                result = GetWinningAnswers(topicVotingRule, _resultsPerAnswer, _percentResultsPerAnswer)
            End If
        End If

        Return result
    End Function
    ''' <summary>
    ''' Runs once during shared initialization. It creates the log folder if missing and names the
    ''' file with the short date at that moment, with slashes replaced by dashes so the name forms a
    ''' valid file name.
    ''' </summary>
    Private Shared Function CreateLogger() As FileLogTraceListener
        Dim logsPath As String = _LogDirectoryPath
        If Not Directory.Exists(logsPath) Then Directory.CreateDirectory(logsPath)
        Return New FileLogTraceListener With
        {
            .Location = LogFileLocation.Custom,
            .CustomLocation = logsPath,
            .BaseFileName = "VotingReportLog_" & Today.ToShortDateString.Replace("/", "-"),
            .Append = True,
            .AutoFlush = True
            }
    End Function
    ''' <summary>
    ''' Every answer whose value clears the rule wins. SimpleMajority needs strictly more than 50.
    ''' Two-thirds and custom rules need at least the threshold, with both sides rounded to two
    ''' decimals. Custom count rules compare raw tallies instead of percentages. For example, 55,
    ''' 30, 15 percent under SimpleMajority gives only the first answer's text.
    ''' </summary>
    Private Function GetWinningAnswers(ByVal topicRule As VotingRule, ByVal resultsPerAnswer As Dictionary(Of Integer, Decimal), ByVal percentResultsPerAnswer As Dictionary(Of Integer, Decimal)) As String
        Try
            Logger.WriteLine("GetWinningAnswers started.")
            ' If topicRule is Nothing this line throws, and the Catch returns [Inconclusive].
            Logger.WriteLine("Voting Rule: " & topicRule.Rule.ToString)
            Dim winnerAnswers As New List(Of String)
            Dim threshold As Decimal = 50
            Dim isEqual As Boolean = False
            Dim usePercentResults As Boolean = True
            Select Case topicRule.Rule
                Case VotingRule.VotingRuleType.SimpleMajority
                    threshold = CDec(50)
                    isEqual = False
                Case VotingRule.VotingRuleType.TwoByThreeMajority
                    threshold = 66.67D
                    isEqual = True
                Case VotingRule.VotingRuleType.Custom
                    threshold = topicRule.PassPercentag
                    isEqual = True
                    usePercentResults = topicRule.IsCustomSubRulePercent
            End Select
            Logger.WriteLine($"Threshold: {threshold}, UseEqual: {isEqual}")
            Logger.WriteLine("Use Percent Results: " & usePercentResults.ToString)
            ' Raw tallies are copied into a new dictionary; the percentage dictionary is used as
            ' passed.
            Dim resultsToEvaluate As Dictionary(Of Integer, Decimal) = If(Not usePercentResults, resultsPerAnswer.ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value), percentResultsPerAnswer)
            Logger.WriteLine("Results Evaluated: " & String.Join(", ", resultsToEvaluate.Select(Function(r) $"[{r.Key}: {r.Value}]")))
            winnerAnswers = resultsToEvaluate.Where(
                    Function(a)
                        If isEqual Then
                            Return Math.Round(a.Value, 2) >= Math.Round(threshold, 2)
                        End If
                        Return a.Value > threshold
                    End Function).Select(Function(a) currentquestionAnswers.FirstOrDefault(Function(ans) ans.AnswerOrdinal = a.Key)?.AnswerText).Where(Function(text) text IsNot Nothing).ToList()
            Logger.WriteLine("Winning Answers: " & If(winnerAnswers.Any(), String.Join(", ", winnerAnswers), "None"))
            Return If(winnerAnswers.Any(), "[" & String.Join(", ", winnerAnswers) & "]", "[Inconclusive]")
        Catch ex As Exception
            Logger.WriteLine("Exception in GetWinningAnswers: " & ex.ToString())
            Return "[Inconclusive]"
        End Try
    End Function
    ''' <summary>
    ''' Passes only when the given entry is answer 1 and its percentage clears the threshold. For
    ''' example, 66.666 rounds to 66.67 and passes two-thirds, while exactly 50 fails a simple
    ''' majority. Custom count rules instead need answer 1's raw tally to be at least PassPercentag.
    ''' Any exception, such as a missing rule, yields F.
    ''' </summary>
    Private Function GetWinningOption(ByVal winnerAnswerPercentage As KeyValuePair(Of Integer, Decimal),
                                     ByVal topicRule As VotingRule, ByVal resultsPerAnswer As Dictionary(Of Integer, Decimal)) As String
        Try
            Dim threshold As Decimal = 50
            Dim isEqual As Boolean = False
            Select Case topicRule.Rule
                Case VotingRule.VotingRuleType.SimpleMajority
                    threshold = CDec(50)
                    isEqual = False
                Case VotingRule.VotingRuleType.TwoByThreeMajority
                    threshold = 66.67D
                    isEqual = True
                Case VotingRule.VotingRuleType.Custom
                    threshold = topicRule.PassPercentag
                    isEqual = True
            End Select
            If topicRule.Rule = VotingRule.VotingRuleType.Custom Then
                ' Custom rule
                If topicRule.IsCustomSubRulePercent Then
                    ' Number set as percentage
                    Return If(winnerAnswerPercentage.Key = 1 AndAlso If(isEqual, Math.Round(winnerAnswerPercentage.Value, 2) >= Math.Round(threshold, 2), winnerAnswerPercentage.Value > threshold),
                              "P", "F")
                Else
                    ' Number set as count
                    Return If(resultsPerAnswer.ContainsKey(1) AndAlso resultsPerAnswer(1) >= threshold, "P", "F")
                End If
            Else
                Return If(winnerAnswerPercentage.Key = 1 AndAlso If(isEqual, Math.Round(winnerAnswerPercentage.Value, 2) >= Math.Round(threshold, 2), winnerAnswerPercentage.Value > threshold),
                          "P", "F")
            End If
        Catch ex As Exception
            Return "F"
        End Try
    End Function
    ''' <summary>
    ''' Two passes: find the highest value, then collect every entry equal to it, so ties return
    ''' several entries and an empty input returns an empty dictionary.
    ''' </summary>
    Private Function GetWinnerAnswersPercentage(ByVal percentResultsPerAnswer As Dictionary(Of Integer, Decimal)) As Dictionary(Of Integer, Decimal)
        Dim highestValue As Decimal = Decimal.MinValue
        Dim winnerAnswersPercentage As New Dictionary(Of Integer, Decimal)
        For Each kpv As KeyValuePair(Of Integer, Decimal) In percentResultsPerAnswer
            If kpv.Value > highestValue Then
                highestValue = kpv.Value
            End If
        Next
        For Each kpv As KeyValuePair(Of Integer, Decimal) In percentResultsPerAnswer
            If kpv.Value = highestValue Then
                winnerAnswersPercentage.Add(kpv.Key, kpv.Value)
            End If
        Next
        Return winnerAnswersPercentage
    End Function
    ''' <summary>
    ''' Returns the first entry enumerated, not the largest. Nothing or an empty input gives a
    ''' default pair with key 0, which never matches answer 1 in GetWinningOption.
    ''' </summary>
    Private Function GetWinnerAnswerPercentage(ByVal percentResultsPerAnswer As Dictionary(Of Integer, Decimal)) As KeyValuePair(Of Integer, Decimal)
        If percentResultsPerAnswer Is Nothing OrElse percentResultsPerAnswer.Count = 0 Then Return New KeyValuePair(Of Integer, Decimal)
        Return percentResultsPerAnswer.First
    End Function
    ''' <summary>
    ''' A zero total returns 0 instead of dividing; for example, 3 of 12 gives 25.
    ''' </summary>
    Private Function GetPercentageResponse(responsePerAnswer As Decimal, total As Decimal) As Decimal
        If total = 0 Then Return 0
        Return responsePerAnswer / total * 100
    End Function
    ''' <summary>
    ''' Counts keypad serials rather than response rows, since one row can carry several keypads.
    ''' </summary>
    Private Function GetResponsePerAnswer(ByVal quesOrdinal As Integer, ByVal ansOrdinal As Integer) As Integer
        Return lstResponseSlide.Where(Function(r) r.QuestionOrdinal = quesOrdinal AndAlso r.AnswerOrdinal = ansOrdinal).Sum(Function(s) s.FilterKeypadSerialNumber.Count)
    End Function
    ''' <summary>
    ''' Sums the weight of every keypad that chose this answer; keypads absent from the weight map
    ''' add nothing. When participants share a serial, the first one's weight is used.
    ''' </summary>
    Private Function GetWeightedResponsePerAnswer(ByVal quesOrdinal As Integer, ByVal ansOrdinal As Integer) As Decimal
        ' Check to see if keypad weights dictionary is nothing
        ' If so, create a dictionary to store the weights
        If _keypadWeights Is Nothing Then
            _keypadWeights = lstParticipant _
                .GroupBy(Function(x) x.KeypadSerialNumber) _
                .ToDictionary(Function(x) x.FirstOrDefault().KeypadSerialNumber, Function(p) p.FirstOrDefault().Weight)
        End If
        ' Calculate the sum of weighted response per answer
        Return lstResponseSlide.Where(Function(r) r.QuestionOrdinal = quesOrdinal AndAlso r.AnswerOrdinal = ansOrdinal). _
            SelectMany(Function(f) f.FilterKeypadSerialNumber). _
            Where(Function(keypadSerialNumber) _keypadWeights.ContainsKey(keypadSerialNumber)). _
            Sum(Function(keypadSerialNumber) _keypadWeights(keypadSerialNumber))
    End Function
    ''' <summary>
    ''' A zero total is treated as 1, so values come back multiplied by 100. Otherwise, for example,
    ''' 2 and 6 over 8 give 25 and 75.
    ''' </summary>
    Private Function GetPercentageResponsePerAnswer(ByVal responsePerAnswer As List(Of Decimal), ByVal total As Decimal) As List(Of Decimal)
        total = If(total = 0, 1, total)
        Dim percentageResponsePerAnswer As New List(Of Decimal)
        For Each d As Decimal In responsePerAnswer
            percentageResponsePerAnswer.Add((d * 100) / total)
        Next
        Return percentageResponsePerAnswer
    End Function
    ''' <summary>
    ''' With a rule and at least one participant, three-answer voting topics use all participants'
    ''' weight or count regardless of IgnoreNonVoters, and other topics defer to
    ''' GetTotalForResultCalculation. Otherwise it returns the tally sum.
    ''' </summary>
    Private Function GetTotal(ordinal As Integer, topicRule As VotingRule, topicResult As List(Of Decimal), isVotingTopic As Boolean) As Decimal
        Dim total As Decimal = topicResult.Sum
        If topicRule IsNot Nothing AndAlso
            lstParticipant.Count > 0 Then
            If isVotingTopic AndAlso
                topicResult.Count = 3 Then
                If votingReportSetting.ShowWeightedResult Then
                    total = lstParticipant.Sum(Function(p) p.Weight)
                Else
                    total = lstParticipant.Count
                End If
            Else
                Return GetTotalForResultCalculation(ordinal, topicRule, topicResult, isVotingTopic)
            End If
        End If
        Return total
    End Function
    ''' <summary>
    ''' Picks the percentage denominator; a missing rule counts as IgnoreNonVoters off. Three-answer
    ''' voting topics use all participants' weight or count, or the tally sum when IgnoreNonVoters
    ''' is on. Other topics with IgnoreNonVoters on use the tally sum when weighted or the
    ''' responding keypad count when not. With it off they use GetTotalVotersWeight or the
    ''' participant count.
    ''' </summary>
    Private Function GetTotalForResultCalculation(ordinal As Integer, topicRule As VotingRule, topicResult As List(Of Decimal), isVotingTopic As Boolean) As Decimal
        Dim total As Decimal = topicResult.Sum
        If isVotingTopic AndAlso
            topicResult.Count = 3 Then
            If votingReportSetting.ShowWeightedResult Then
                ' In this case, make total weight of all participants
                total = If(Not If(topicRule?.IgnoreNonVoters, False), lstParticipant.Sum(Function(p) p.Weight), topicResult.Sum)
            Else
                ' Total participants should be displayed
                total = If(If(topicRule?.IgnoreNonVoters, False), topicResult.Sum, lstParticipant.Count)
            End If
        Else
            If votingReportSetting.ShowWeightedResult Then
                ' In this case, make total weight of all participants
                total = If(If(topicRule?.IgnoreNonVoters, False), topicResult.Sum, GetTotalVotersWeight(ordinal, False))

            Else
                ' total participants should be displayed
                total = If(If(topicRule?.IgnoreNonVoters, False), GetTotalVotersCount(ordinal), lstParticipant.Count)

            End If
        End If
        Return total
    End Function
    ''' <summary>
    ''' Differs from GetTotalForResultCalculation only for three-answer voting topics with
    ''' IgnoreNonVoters on. There the third answer is left out unless count3rdAnswerVote is set, so
    ''' tallies 6, 3, 1 give 10 or 9. Other topics get the plain tally sum.
    ''' </summary>
    Private Function GetTotalForResultCalculationWhenIgnoreNonVotersOn(ordinal As Integer, topicRule As VotingRule, topicResult As List(Of Decimal), isVotingTopic As Boolean, count3rdAnswerVote As Boolean) As Decimal
        Dim total As Decimal = topicResult.Sum
        If isVotingTopic AndAlso
            topicResult.Count = 3 Then
            If votingReportSetting.ShowWeightedResult Then
                ' In this case, make total weight of all participants
                total = If(Not If(topicRule?.IgnoreNonVoters, False),
                    lstParticipant.Sum(Function(p) p.Weight),
                    If(count3rdAnswerVote, topicResult.Sum, topicResult.Take(2).Sum))
            Else
                ' total participants should be displayed
                total = If(If(topicRule?.IgnoreNonVoters, False),
                    If(count3rdAnswerVote, topicResult.Sum, topicResult.Take(2).Sum),
                    lstParticipant.Count)
            End If
        End If
        Return total
    End Function
    ''' <summary>
    ''' Counts keypad entries across all of the question's response rows, so a keypad that appears
    ''' in two rows is counted twice.
    ''' </summary>
    Private Function GetTotalVotersCount(ByVal questionOrdinal As Integer) As Integer
        Return lstResponseSlide.Where(Function(res) res.QuestionOrdinal = questionOrdinal). _
            Select(Function(res) res.FilterKeypadSerialNumber). _
            Sum(Function(res) res.Count)
    End Function
    ''' <summary>
    ''' Builds the weight cache if no earlier call did. It then sums voter weights, once per
    ''' response row a keypad appears in. Unless ignoreNonVoters, it adds the weight of participants
    ''' who never appear, and it rounds the total to two decimals.
    ''' </summary>
    Private Function GetTotalVotersWeight(ByVal questionOrdinal As Integer, ByVal ignoreNonVoters As Boolean) As Decimal
        ' Check to see if keypad weights dictionary is nothing
        ' If so, create a dictionary to store the weights
        If _keypadWeights Is Nothing Then
            _keypadWeights = lstParticipant.
                GroupBy(Function(p) p.KeypadSerialNumber).
                ToDictionary(Function(g) g.Key, Function(g) g.First.Weight)
        End If

        ' Calculate the total weight of all participants who voted
        Dim keypadList As List(Of String) = lstResponseSlide.Where(Function(r) r.QuestionOrdinal = questionOrdinal).SelectMany(Function(res) res.FilterKeypadSerialNumber).ToList()

        Dim totalWeight As Decimal = keypadList.
            Where(Function(kp) _keypadWeights.ContainsKey(kp)).
            Sum(Function(kp) _keypadWeights(kp))

        If Not ignoreNonVoters Then
            ' Add the total weight of all participants who did not vote
            Dim keypadHashSet As HashSet(Of String) = keypadList.Distinct.ToHashSet()
            totalWeight += lstParticipant.
                Where(Function(p) Not keypadHashSet.Contains(p.KeypadSerialNumber)).
                Sum(Function(p) p.Weight)
        End If

        ' Round the total weight to 2 decimal places
        totalWeight = Math.Round(totalWeight, 2)

        Return totalWeight
    End Function

End Class
