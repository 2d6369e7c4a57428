' Builds a two-sheet Excel vote report from the shared question, answer, response-slide and
' participant lists held in CommonVariableDeclaration. CreateReport first fills an in-memory grid
' with one row per keypad response and writes it to a "Vote History" sheet in a single range
' assignment. It then writes one row per question to a "Vote Summary" sheet. For each summary row
' it calls CalculateTopicResult, which refills the per-answer count and percentage dictionaries
' that the row text is read from, so the two must run in that order for each question. The
' percentage total comes from the voting rule and the weighting setting, and a keypad-to-weight
' map is built once and reused for the life of the instance.
Imports Microsoft.Office.Interop

Public Class CustomReport
    Inherits ReportClass

    ''' <summary>
    ''' Maps keypad serial number to participant weight. It is built lazily on the first weighted
    ''' lookup and then kept for the instance, so later changes to the participant list are not
    ''' reflected.
    ''' </summary>
    Private _keypadWeights As Dictionary(Of String, Decimal)
    ''' <summary>
    ''' Per-answer totals for the question last passed to CalculateTopicResult, keyed 1..N by answer
    ''' position; these are head counts or weight sums depending on ShowWeightedResult.
    ''' </summary>
    Private _resultsPerAnswer As New Dictionary(Of Integer, Decimal)
    ''' <summary>
    ''' Percentages matching _resultsPerAnswer under the same keys, computed against the rule-based
    ''' total.
    ''' </summary>
    Private _percentResultsPerAnswer As New Dictionary(Of Integer, Decimal)

    ''' <summary>
    ''' Every report starts with First Name and Last Name columns; CreateReport appends the
    ''' configured descriptors after them.
    ''' </summary>
    Public Sub New()
        ReportTitle = "Custom Report"

        _allowedDescriptors.Add("First Name")
        _allowedDescriptors.Add("Last Name")
    End Sub


    Public Overrides Sub CreateReport()

        Try
            ' Tag is removed before the configured descriptors are appended, so a Tag listed in
            ' descriptorsList is still added.
            If (CommonVariableDeclaration.disableTagDescriptor) Then
                If _allowedDescriptors.Contains("Tag") Then
                    _allowedDescriptors.Remove("Tag")
                End If
            End If

            For Each descriptor In CommonVariableDeclaration.descriptorsList
                _allowedDescriptors.Add(descriptor)
            Next

            ' This stops before any sheet is created; the Finally block still ends the wait
            ' message and releases ExcelSheet.
            If Not CheckResponseCount() Then
                Throw New NullReferenceException("No responses found.")
            End If

            Dim hasParticipantData As Boolean = CommonVariableDeclaration.lstParticipant IsNot Nothing AndAlso CommonVariableDeclaration.lstParticipant.Count > 0

            Dim rowCursor = 1
            Dim startWriteRow = 8
            Dim headerSeparatorRowIndex = startWriteRow

            ' Grid capacity is questions × response slides, not the number of keypad responses;
            ' e.g. 2 questions and 3 slides give 6 rows. Columns are the descriptors plus the
            ' sequence and vote columns.
            Dim rowCount = CommonVariableDeclaration.lstQuestions.Count * CommonVariableDeclaration.lstResponseSlide.Count
            Dim columnCount = _allowedDescriptors.Count + 2

            Dim data = New Object(rowCount - 1, columnCount - 1) {}

            For Each questionItem As Question In CommonVariableDeclaration.lstQuestions
                Dim questionSlides = From x In CommonVariableDeclaration.lstResponseSlide Where x.QuestionOrdinal = questionItem.QuestionOrdinal
                For Each ans As ResponseSlide In questionSlides
                    ' One grid row is written per keypad that answered this slide, in
                    ' serial-number order.
                    For Each keyPadSerialNumber In ans.FilterKeypadSerialNumber.OrderBy(Function(x) x)
                        Dim colCursor = 0
                        ' The row index is the offset from the header row, starting at 0; once it
                        ' reaches rowCount, further responses are dropped instead of overflowing
                        ' the array, and unused rows stay empty.
                        If startWriteRow - headerSeparatorRowIndex >= rowCount Then
                            Continue For
                        End If

                        ' The sequence column holds the question's 1-based position, so every
                        ' response to the same question shares it.
                        data(startWriteRow - headerSeparatorRowIndex, colCursor) = rowCursor.ToString()
                        colCursor += 1

                        For Each fld In _allowedDescriptors
                            ' Descriptor values come from the participant with this keypad serial;
                            ' when there is no such participant, the cell is an empty string.
                            Dim targetParticipant = CommonVariableDeclaration.lstParticipant.FirstOrDefault(Function(x) x.KeypadSerialNumber = keyPadSerialNumber)
                            data(startWriteRow - headerSeparatorRowIndex, colCursor) = If(targetParticipant Is Nothing, "", targetParticipant.TargetKeyValuePair.FirstOrDefault(Function(f) f.Key.Equals(fld)).Value)

                            colCursor += 1
                        Next

                        Dim ansText As String = CommonVariableDeclaration.lstAnswers.FirstOrDefault(Function(x) x.QuestionOrdinal = ans.QuestionOrdinal AndAlso x.AnswerOrdinal = ans.AnswerOrdinal)?.AnswerText
                        ' Anonymous questions hide the answer text; a missing or empty text is
                        ' written unchanged.
                        data(startWriteRow - headerSeparatorRowIndex, colCursor) = If(questionItem.IsAnonymous AndAlso ansText <> "", "Anonymous", ansText)

                        startWriteRow += 1
                    Next
                Next

                rowCursor += 1
            Next

            CreateExcelSheet("Vote History")

            ExcelSheet.Application.ScreenUpdating = False

            startWriteRow = headerSeparatorRowIndex
            Dim headers As Object() = {"Vote Sequence Number"}.Concat(_allowedDescriptors).Concat({"Vote"}).ToArray()
            ' The header sits at row 8, leaving the rows above it free, and its column order
            ' matches the grid's.
            ExcelSheet.Cells(startWriteRow, 1).Resize(1, headers.Length).Value = headers

            Dim topLeft As Excel.Range = ExcelSheet.Cells(headerSeparatorRowIndex + 1, 1)
            Dim bottomRight As Excel.Range = ExcelSheet.Cells(headerSeparatorRowIndex + rowCount, columnCount)
            ' Assigning the whole array through Value2 fills rows 9 to 8 + rowCount in one interop
            ' call.
            ExcelSheet.Range(topLeft, bottomRight).Value2 = data

            ExcelSheet.Range(headerSeparatorRowIndex & ":" & (headerSeparatorRowIndex + rowCount)).HorizontalAlignment = Excel.Constants.xlCenter
            ExcelSheet.Range(headerSeparatorRowIndex & ":" & (headerSeparatorRowIndex + rowCount)).EntireColumn.AutoFit()

            CreateSecondExcelSheetSlide()

            Dim secondExcelSheetIndex = 2
            SwitchExcelSheet(secondExcelSheetIndex)
            SetSheetName("Vote Summary")
            AddTitle()
            ' Turned off again before the summary rows are written.
            ExcelSheet.Application.ScreenUpdating = False

            startWriteRow = 8
            headerSeparatorRowIndex = startWriteRow

            Dim headers2 As Object() = {"Vote Sequence Number", "Question Motion", "Subtotals"}
            ExcelSheet.Cells(startWriteRow, 1).Resize(1, headers2.Length).Value = headers2

            startWriteRow += 1

            rowCursor = 1
            For Each questionItem As Question In CommonVariableDeclaration.lstQuestions

                Dim currentQuestionAnsResult As IEnumerable(Of Answer) = CommonVariableDeclaration.lstAnswers.Where(Function(a) a.QuestionOrdinal = questionItem.QuestionOrdinal)

                ' This must run before the row is built, because it refills the dictionaries read
                ' below with this question's values only.
                CalculateTopicResult(questionItem.QuestionOrdinal)

                Dim pctLabel As String = If(CommonVariableDeclaration.votingReportSetting.ShowPercentageResult, "%", String.Empty)

                Dim resultList As New List(Of String) From {rowCursor.ToString(), questionItem.QuestionText}

                For ansLine = 0 To currentQuestionAnsResult.Count - 1

                    If currentQuestionAnsResult(ansLine).AnswerText <> "Hand/Voice vote" Then
                        ' The lookup uses AnswerOrdinal against dictionaries keyed by position
                        ' 1..N, so ordinals must run from 1 without gaps or it throws. The "0.##"
                        ' format keeps up to two decimals, e.g. 1 vote out of 3 shown as a
                        ' percentage reads "Yes (33.33%)".
                        resultList.Add(currentQuestionAnsResult(ansLine).AnswerText & " (" & If(CommonVariableDeclaration.votingReportSetting.ShowPercentageResult, _percentResultsPerAnswer(currentQuestionAnsResult(ansLine).AnswerOrdinal), _resultsPerAnswer(currentQuestionAnsResult(ansLine).AnswerOrdinal)).ToString("0.##") & pctLabel & ")")
                    Else
                        ' The hand/voice answer shows the recorded status instead of a count; any
                        ' status other than "passed" gives (F).
                        resultList.Add(If(questionItem.resultStatus = "passed", currentQuestionAnsResult(ansLine).AnswerText & "(P)", currentQuestionAnsResult(ansLine).AnswerText & "(F)"))
                    End If
                Next

                ExcelSheet.Cells(startWriteRow, 1).Resize(1, resultList.Count).Value = resultList.ToArray()

                startWriteRow += 1
                rowCursor += 1
            Next

            ExcelSheet.Range(headerSeparatorRowIndex & ":" & startWriteRow).HorizontalAlignment = Excel.Constants.xlCenter
            ExcelSheet.Range(headerSeparatorRowIndex & ":" & startWriteRow).EntireColumn.AutoFit()

            ' Only the summary header is bolded here, because ExcelSheet now points at the second
            ' sheet.
            ExcelSheet.Rows(8).Font.Bold = True
            ShowReport()
        Finally
            ' Runs on success and on failure; screen updating is restored only for Xlsx export,
            ' then the wait message is closed and the sheet's COM reference released.
            If ExportFileFormat.Equals(IExportManager.ExportFileTypeEnumeration.Xlsx) Then
                ExcelSheet.Application.ScreenUpdating = True
            End If

            EndWaitMessage()

            Common_Functions.ReleaseObject(ExcelSheet)
        End Try
    End Sub

    Private Sub CalculateTopicResult(ordinal As Integer)
        ' Cleared on each call so values from the previous question never carry into this one.
        _resultsPerAnswer.Clear()
        _percentResultsPerAnswer.Clear()

        Dim topicResultWhenIgnoreNonVotersOn As New Dictionary(Of Integer, Decimal)

        Dim currentQuestion As Question = CommonVariableDeclaration.lstQuestions.FirstOrDefault(Function(q) q.QuestionOrdinal = ordinal)
        Dim topicVotingRule As VotingRule = CommonVariableDeclaration.lstVotingRule.FirstOrDefault(Function(v) v.QuestionOrdinal = ordinal)

        ' When a question has no rule of its own, the rule last stored globally stays in effect.
        If Not topicVotingRule Is Nothing Then
            CommonVariableDeclaration.topicVotingRule = topicVotingRule
        End If

        If currentQuestion IsNot Nothing AndAlso CommonVariableDeclaration.topicVotingRule IsNot Nothing Then

            Dim totalCurrentQuesAns As Integer = 0

            ' The shared list is rebuilt with this question's answers, and their count N sets how
            ' many positions are computed.
            CommonVariableDeclaration.currentquestionAnswers.Clear()

            For Each a As Answer In CommonVariableDeclaration.lstAnswers
                If a.QuestionOrdinal = ordinal Then
                    totalCurrentQuesAns += 1
                    CommonVariableDeclaration.currentquestionAnswers.Add(a)
                End If
            Next

            Dim topicResult = New List(Of Decimal)
            Dim showWeightedResult As Boolean = CommonVariableDeclaration.votingReportSetting.ShowWeightedResult
            ' Positions 1..N are passed as answer ordinals to the response lookups.
            For index = 1 To totalCurrentQuesAns

                Dim value As Decimal = If(showWeightedResult, GetWeightedResponsePerAnswer(ordinal, index), CDec(GetResponsePerAnswer(ordinal, index)))
                topicResult.Add(value)

                _resultsPerAnswer.Add(index, value)
                ' Seeded with 0 (total 0) so every key exists before the real total is known.
                _percentResultsPerAnswer.Add(index, GetPercentageResponse(value, 0))
            Next

            ' The total depends on the results of all answers, so the percentages are filled in a
            ' second pass.
            Dim total = GetTotalForResultCalculation(ordinal, CommonVariableDeclaration.topicVotingRule, topicResult, currentQuestion.IsVotingTopic)
            For index = 1 To totalCurrentQuesAns
                _percentResultsPerAnswer(index) = GetPercentageResponse(_resultsPerAnswer(index), total)
            Next

            If currentQuestion.IsVotingTopic AndAlso CommonVariableDeclaration.topicVotingRule.IgnoreNonVoters Then
                For index = 1 To totalCurrentQuesAns
                    _percentResultsPerAnswer(index) = GetPercentageResponse(_resultsPerAnswer(index), total)

                    Dim totalIgnoringNonVoters = GetTotalForResultCalculationWhenIgnoreNonVotersOn(ordinal, CommonVariableDeclaration.topicVotingRule, topicResult, currentQuestion.IsVotingTopic, currentQuestion.Count3rdAnswerVote)
                    topicResultWhenIgnoreNonVotersOn.Add(index, GetPercentageResponse(_resultsPerAnswer(index), totalIgnoringNonVoters))
                Next
            End If
        End If
    End Sub

    Private Function GetTotalForResultCalculationWhenIgnoreNonVotersOn(ordinal As Integer, topicRule As VotingRule, topicResult As List(Of Decimal), isVotingTopic As Boolean, count3rdAnswerVote As Boolean) As Decimal
        Dim result As Decimal = topicResult.Sum
        ' Only a three-answer voting topic changes the total. When non-voters are ignored, results
        ' 10, 5 and 3 give 15 with count3rdAnswerVote off and 18 with it on. Otherwise the total
        ' is every participant's weight or head count.
        If isVotingTopic AndAlso topicResult.Count = 3 Then
            If CommonVariableDeclaration.votingReportSetting.ShowWeightedResult Then
                result = If(Not If(topicRule?.IgnoreNonVoters, False), CommonVariableDeclaration.lstParticipant.Sum(Function(p) p.Weight), If(count3rdAnswerVote, topicResult.Sum, topicResult.Take(2).Sum))
            Else
                result = If(topicRule?.IgnoreNonVoters, If(count3rdAnswerVote, topicResult.Sum(), topicResult.Take(2).Sum()), CommonVariableDeclaration.lstParticipant.Count)
            End If
        End If

        Return result
    End Function

    Private Function GetPercentageResponse(responsePerAnswer As Decimal, total As Decimal) As Decimal
        ' A zero total yields 0 rather than a division error; e.g. 3 out of 12 gives 25.
        Return If(total = 0, 0, (responsePerAnswer / total) * 100)
    End Function

    Private Function GetResponsePerAnswer(quesOrdinal As Integer, ansOrdinal As Integer) As Integer
        ' Counts keypad serials on every slide for this question and answer, so a keypad that
        ' appears on two such slides counts twice.
        Return CommonVariableDeclaration.lstResponseSlide.Where(Function(r) r.QuestionOrdinal = quesOrdinal AndAlso r.AnswerOrdinal = ansOrdinal).Sum(Function(s) s.FilterKeypadSerialNumber.Count)
    End Function

    Private Function GetWeightedResponsePerAnswer(quesOrdinal As Integer, ansOrdinal As Integer) As Decimal
        If _keypadWeights Is Nothing Then
            ' Duplicate serials keep the first participant's weight, which avoids repeated-key
            ' failures in ToDictionary.
            _keypadWeights = CommonVariableDeclaration.lstParticipant.GroupBy(Function(x) x.KeypadSerialNumber).ToDictionary(Function(x) x.FirstOrDefault.KeypadSerialNumber, Function(p) p.FirstOrDefault.Weight)
        End If
        Dim resultList As IEnumerable(Of ResponseSlide) = CommonVariableDeclaration.lstResponseSlide.Where(Function(r) r.QuestionOrdinal = quesOrdinal AndAlso r.AnswerOrdinal = ansOrdinal)
        ' Keypads with no participant record add nothing to the weighted sum.
        Return resultList.SelectMany(Function(res) res.FilterKeypadSerialNumber).Where(Function(keypadSerialNumber) _keypadWeights.ContainsKey(keypadSerialNumber)).Sum(Function(keypadSerialNumber) _keypadWeights(keypadSerialNumber))
    End Function

    Private Function GetPercentageResponsePerAnswer(responsePerAnswer As List(Of Decimal), total As Decimal) As List(Of Decimal)
        ' A zero total is replaced by 1, so each item comes out as item × 100 instead of causing a
        ' division error.
        total = If(total = 0, 1, total)
        Dim output As New List(Of Decimal)
        For Each item As Decimal In responsePerAnswer
            output.Add((item * 100) / total)
        Next

        Return output
    End Function

    Private Function GetTotalForResultCalculation(ordinal As Integer, topicRule As VotingRule, topicResult As List(Of Decimal), isVotingTopic As Boolean) As Decimal
        Dim result As Decimal = topicResult.Sum

        ' For three-answer voting topics, ignoring non-voters uses the sum of all three results;
        ' otherwise it uses every participant's weight or head count. E.g. with 10 participants,
        ' unweighted and not ignoring, the total is 10, so 3 votes show 30%.
        If isVotingTopic AndAlso topicResult.Count = 3 Then
            If CommonVariableDeclaration.votingReportSetting.ShowWeightedResult Then
                result = If(Not If(topicRule?.IgnoreNonVoters, False), CommonVariableDeclaration.lstParticipant.Sum(Function(p) p.Weight), topicResult.Sum())
            Else
                result = If(topicRule?.IgnoreNonVoters, topicResult.Sum(), CommonVariableDeclaration.lstParticipant.Count)
            End If
        Else
            If CommonVariableDeclaration.votingReportSetting.ShowWeightedResult Then
                ' For other questions, weighted totals that do not ignore non-voters come from
                ' GetTotalVotersWeight, which adds non-voting participants' weight to the voters'
                ' weight.
                result = If(topicRule?.IgnoreNonVoters, topicResult.Sum(), GetTotalVotersWeight(ordinal, False))
            Else
                ' When non-voters are ignored, unweighted totals count every keypad response on
                ' the question's slides rather than the participant count.
                result = If(topicRule?.IgnoreNonVoters, GetTotalVotersCount(ordinal), CommonVariableDeclaration.lstParticipant.Count)
            End If
        End If

        Return result
    End Function

    Private Function GetTotalVotersCount(questionOrdinal As Integer) As Integer
        Return CommonVariableDeclaration.lstResponseSlide.Where(Function(res) res.QuestionOrdinal = questionOrdinal).Select(Function(res) res.FilterKeypadSerialNumber).Sum(Function(res) res.Count)
    End Function

    Private Function GetTotalVotersWeight(questionOrdinal As Integer, ignoreNonVoters As Boolean) As Decimal
        If _keypadWeights Is Nothing Then
            ' Same map as the weighted lookup builds; whichever method runs first creates it.
            _keypadWeights = CommonVariableDeclaration.lstParticipant.GroupBy(Function(p) p.KeypadSerialNumber).ToDictionary(Function(g) g.Key, Function(g) g.First.Weight)
        End If
        Dim keypadSerialNumbers = CommonVariableDeclaration.lstResponseSlide.Where(Function(res) res.QuestionOrdinal = questionOrdinal).SelectMany(Function(res) res.FilterKeypadSerialNumber).ToList
        ' One weight is added per response, so a keypad on several slides of the question adds its
        ' weight each time.
        Dim topicVotersWeight As Decimal = keypadSerialNumbers.Where(Function(kp) _keypadWeights.ContainsKey(kp)).Sum(Function(kp) _keypadWeights(kp))

        If Not ignoreNonVoters Then
            ' Participants whose keypad never responded to this question add their weight; e.g.
            ' voters weighing 1.5 and 2 plus a silent participant of 0.25 give 3.75.
            Dim votedKeypads = keypadSerialNumbers.Distinct.ToHashSet
            Dim nonVotedAttendeeWeight = (From p In CommonVariableDeclaration.lstParticipant
                                          Where Not votedKeypads.Contains(p.KeypadSerialNumber)).Sum(Function(p) p.Weight)
            topicVotersWeight = topicVotersWeight + nonVotedAttendeeWeight
        End If

        ' Decimal.Round to two places rounds midpoints to the even digit.
        topicVotersWeight = Decimal.Round(topicVotersWeight, 2)

        Return topicVotersWeight
    End Function

    Private Function GetAnswers(questionOrdinal As Integer) As List(Of Answer)
        Return CommonVariableDeclaration.lstAnswers.Where(Function(x) x.QuestionOrdinal = CommonVariableDeclaration.lstQuestions.Select(Function(y) y.QuestionOrdinal).Min()).ToList()
    End Function
End Class
