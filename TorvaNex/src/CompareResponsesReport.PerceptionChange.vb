Imports Microsoft.Office.Interop.Excel

Partial Public Class CompareResponsesReport
    Inherits ReportClass
    ''' <summary>
    ''' Writes one block per poll: answer text, share and count for each answer. Then a "Perspective
    ''' Change" block with the change in whole-percent share per answer. When
    ''' ComparingResponses_BreakDown is on, it also writes blocks for voters who kept or changed
    ''' their answer. The two arrays below have two slots each and are indexed by c, so the loop
    ''' must run over exactly two questions.
    ''' </summary>
    Private Sub PerceptionChangeReport(ByVal questionList As List(Of Question), ByVal PresentationID As String, ByVal RowIndexInteger As Integer, ByVal lstParticipant As List(Of Participant))
        ' r counts passes from 1 and is bumped at the top of the loop, while c counts from 0 and
        ' is bumped at the bottom. Inside the loop body c is therefore always r - 1, and it
        ' selects this poll's slot in the two-element arrays.
        Dim r As Integer
        Dim c As Integer
        ' displayFormat is never assigned, so it keeps the Integer default of 0. Every answer
        ' share in the poll blocks is therefore formatted by FormatPercent with no decimal places,
        ' for example 1 of 4 shows "25%". The breakdown section uses DecimalPlaceSetting instead.
        Dim displayFormat As Integer
        ' Both arrays have upper bound 1, so they hold indexes 0 and 1. For poll c,
        ' colIndexOfSelectedCopy(c) holds its first answer row on the report sheet and
        ' rowIndexOfCompareBySlide(c) its last. The copy to the second sheet reads exactly that
        ' row range.
        Dim rowIndexOfCompareBySlide(1) As Integer
        Dim colIndexOfSelectedCopy(1) As Integer
        ' Holds one row per keypad that answered the first poll. The first-poll answer code goes
        ' in CompareSlideOption, and the second-poll answer code is filled into
        ' CompareBySlideOption on the second pass. The breakdown counts same and changed votes by
        ' querying these two columns.
        Dim ChartDataTable As New DataTable
        Dim RespondentsNumber As Integer
        ChartDataTable.Columns.Add("KeypadSerialNumber")
        ChartDataTable.Columns.Add("CompareSlideOption")
        ChartDataTable.Columns.Add("CompareBySlideOption")
        Dim lstTotalUniqueResponse As New List(Of List(Of Integer))
        Dim questionOrdinal As String
        Dim DicResponseTextCount As New Dictionary(Of String, Integer)
        Dim UniqueSingularTextResponses As New Dictionary(Of String, Integer)
        ' lstTextWithNumber and lstPureText each grow by one entry per answer across both passes,
        ' with the first poll's answers followed by the second's. The change table reads the
        ' second half by offset, and the breakdown uses half the length as the number of answer
        ' codes.
        Dim lstTextWithNumber As New List(Of String)
        Dim lstPureText As New List(Of String)
        ' Maps a response answer code to an answer label. It is filled while walking each answer's
        ' voters and later completed for codes nobody chose, so the breakdown can label every code
        ' from 1 upward.
        Dim dicQuestionResponse As New Dictionary(Of Integer, String)

        ' Iterates the _questionList field, not the questionList parameter, although the
        ' single-voter filter below reads questionList(0) and (1). r is 1 for the first poll and 2
        ' for the second, and the chart table and filter branch on it.
        For Each tmpQuestion As Question In _questionList
            Dim selectedPageRowIndex As Integer
            r += 1
            Dim questionOrd As String = tmpQuestion.QuestionOrdinal
            Dim displayText As String = String.Empty
            Dim displayNumberFormat As String = String.Empty
            Dim SingularView As String = String.Empty
            ' CInt throws when the ordinal text is not numeric. The looked-up question supplies
            ' the title text and the ordinal for the answer and response lists, while the slide
            ' lookup below still matches on tmpQuestion's own ordinal.
            Dim QuestionForSingularView As Question = Common_Functions.GetQuestion(CInt(questionOrd))
            ' Keeps the text before the first period and appends ".) ", so "Q3. Colour?" becomes
            ' "Q3.) ". A title with no period keeps its whole text, because Split then returns the
            ' full string as element 0.
            questionOrdinal = String.Concat(tmpQuestion.QuestionText.Split("."c)(0), ".) ")
            displayText = QuestionForSingularView.QuestionText
            ' VB names are case-insensitive, so rowIndexInteger is the RowIndexInteger parameter.
            ' It is passed ByVal, so every row advance in this method stays local and the caller's
            ' row value is unchanged.
            Dim questionRange = excelSheet.Range("A" & rowIndexInteger)
            questionRange.Font.Bold = True
            questionRange.Font.Color = XlRgbColor.rgbRed
            questionRange.Value = displayText
            questionRange.EntireColumn.AutoFit()
            ' Each poll block takes a title row, a header row ("Answer Options"/"Responses"), a
            ' sub-header row ("(Percent)"/"(Count)"), one row per answer and a total row. With
            ' four answers starting at row 1, that is rows 1 to 8, row 9 stays blank and the next
            ' block starts at row 10.
            rowIndexInteger += 1
            ' Medium top, bottom and right edges frame the "Responses" header across B:C. The left
            ' side of this frame comes from the right edge set on column A just below.
            With excelSheet.Range("B" & rowIndexInteger & ":" & "C" & rowIndexInteger)
                .Borders(XlBordersIndex.xlEdgeTop).LineStyle = XlLineStyle.xlContinuous
                .Borders(XlBordersIndex.xlEdgeTop).Weight = XlBorderWeight.xlMedium
                .Borders(XlBordersIndex.xlEdgeBottom).LineStyle = XlLineStyle.xlContinuous
                .Borders(XlBordersIndex.xlEdgeBottom).Weight = XlBorderWeight.xlMedium
                .Borders(XlBordersIndex.xlEdgeRight).LineStyle = XlLineStyle.xlContinuous
                .Borders(XlBordersIndex.xlEdgeRight).Weight = XlBorderWeight.xlMedium
            End With
            'responses
            With excelSheet.Range("B" & rowIndexInteger)
                .HorizontalAlignment = XlHAlign.xlHAlignLeft
                .Font.Bold = True
                .Value = "Responses"
                .EntireColumn.AutoFit()
            End With

            ''answer options
            With excelSheet.Range("A" & rowIndexInteger)
                .Borders(XlBordersIndex.xlEdgeTop).LineStyle = XlLineStyle.xlContinuous
                .Borders(XlBordersIndex.xlEdgeTop).Weight = XlBorderWeight.xlMedium
                ' The right edge on column A spans both the header row and the sub-header row, so
                ' the "Answer Options" label cell reads as one framed cell across the two rows.
                excelSheet.Range("A" & rowIndexInteger & ":" & "A" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeRight).LineStyle = XlLineStyle.xlContinuous
                excelSheet.Range("A" & rowIndexInteger & ":" & "A" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeRight).Weight = XlBorderWeight.xlMedium
                .HorizontalAlignment = XlHAlign.xlHAlignLeft
                .Font.Bold = True
                .Value = "Answer Options"
                .EntireColumn.AutoFit()
            End With
            rowIndexInteger += 1
            'responses percent
            excelSheet.Range("B" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
            With excelSheet.Range("B" & rowIndexInteger)
                .Font.Bold = True
                .Value = "(Percent)"
                .EntireColumn.AutoFit()
                .HorizontalAlignment = XlHAlign.xlHAlignLeft
            End With
            ''responses count
            excelSheet.Range("C" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
            With excelSheet.Range("C" & rowIndexInteger)
                .Font.Bold = True
                .Value = "(Count)"
                .EntireColumn.AutoFit()
                .HorizontalAlignment = XlHAlign.xlHAlignLeft
            End With

            rowIndexInteger += 1
            ''start answer
            Dim intCount As Integer = 0 'answer option
            Dim lstNumberPercent As New List(Of Integer)
            Dim total As Double
            Dim firstAnswerRow As Integer = rowIndexInteger
            ' First answer row of this poll, used later to copy its shares to the second sheet.
            colIndexOfSelectedCopy(c) = rowIndexInteger

            ' The answer list fixes how many answer rows this block gets and in what order. The
            ' response list holds one entry per voter, and its count is the default divisor for
            ' the shares.
            Dim lstAnswer As IEnumerable(Of Answer) = Common_Functions.GetAnswerList(QuestionForSingularView.QuestionOrdinal)
            Dim lstQuestionResponse As List(Of String) = Common_Functions.GetQuestionResponses(QuestionForSingularView.QuestionOrdinal)
            Dim counter As Integer = lstQuestionResponse.Count
            ' When this option is off, counter stays the unfiltered response count, which may be
            ' 0, and RespondentsNumber is not assigned on this pass.
            If ComparingResponses_IgnoreSingleVoters = True Then
                Dim lstTModel1Question1Responses As List(Of String)
                Dim lstTModel1Question2Responses As List(Of String)

                ' Both polls' responses are re-read on every pass. Only lstQuestionResponse, the
                ' current poll's list, is narrowed by the filter below.
                Dim tModelPresQuestionOrdinal As String = questionList(0).QuestionOrdinal
                lstTModel1Question1Responses = Common_Functions.GetQuestionResponses(questionList(0).QuestionOrdinal)
                Dim tModelPresQuestionOrdinal1 As String = questionList(1).QuestionOrdinal
                lstTModel1Question2Responses = Common_Functions.GetQuestionResponses(questionList(1).QuestionOrdinal)
                ' Cross-filter: keep only voters who answered both polls. The second poll is
                ' checked against the first poll's voters, and the first poll against the
                ' second's.
                If r > 1 Then
                    ' Example: first-poll voters {A, B, C} and second-poll voters {B, C, D}. On
                    ' pass 2, D is removed and {B, C} remains. On pass 1, A is removed. Both
                    ' passes end with counter 2.
                    lstQuestionResponse.RemoveAll(Function(voter) Not lstTModel1Question1Responses.Contains(voter))
                Else
                    lstQuestionResponse.RemoveAll(Function(voter) Not lstTModel1Question2Responses.Contains(voter))
                End If
                counter = lstQuestionResponse.Count
                ' Floor of 1 keeps the share divisions below away from 0/0 when nobody voted in
                ' both polls.
                If counter = 0 Then
                    counter = 1
                End If
                ' The breakdown percentages divide by RespondentsNumber. It is written on each
                ' pass, so the value left is the second poll's filtered voter count.
                RespondentsNumber = counter
            End If
            'end if ignoreSingleVoter

            For Each tmpAns As Answer In lstAnswer

                Dim tmpResSlide As ResponseSlide

                ' Each answer's voters are taken from the shared response-slide list by matching
                ' both the question ordinal and the answer ordinal. List.Find returns Nothing when
                ' no slide matches, and the next branch handles that case.
                tmpResSlide = CommonVariableDeclaration.lstResponseSlide.Find(Function(tmpSlide) tmpSlide.QuestionOrdinal = tmpQuestion.QuestionOrdinal AndAlso tmpSlide.AnswerOrdinal = tmpAns.AnswerOrdinal)

                ' Declared without a type, this variable is Object. Count, indexing, and the
                ' keyPadSerialNumber and responseAnswer members used below are therefore resolved
                ' late, at run time.
                Dim tModel1SlideResponseVoters
                If tmpResSlide Is Nothing Then
                    tModel1SlideResponseVoters = New List(Of String)
                Else
                    ' These per-answer voters come from the slide data, not from
                    ' lstQuestionResponse. The single-voter filter therefore changes only the
                    ' divisor counter, not the per-answer counts written in column C.
                    tModel1SlideResponseVoters = tmpResSlide.FilterKeypadSerialNumber
                End If
                ' Displayed share divisor: participant count, or 5 when no participant list is
                ' passed, in "# of Keypads" mode. Otherwise it is the (possibly filtered) response
                ' count.
                If MultipleResponseDevisorTypeString.Equals("# of Keypads") Then
                    If IsNothing(lstParticipant) Then
                        ' With no participant list, 2 voters for this answer give 2 / 5, which is
                        ' written as "40%".
                        excelSheet.Range("B" & rowIndexInteger).Value = FormatPercent(tModel1SlideResponseVoters.Count / 5, displayFormat, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                        excelSheet.Range("B" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                    Else
                        ' The share is taken against everyone in the participant list. For
                        ' example, 3 voters out of 12 participants show "25%".
                        excelSheet.Range("B" & rowIndexInteger).Value = FormatPercent(tModel1SlideResponseVoters.Count / lstParticipant.Count, displayFormat, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                        excelSheet.Range("B" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                    End If
                Else
                    ' counter is this poll's response count, cross-filtered when that option is
                    ' on. For example, 3 voters out of a counter of 12 show "25%".
                    excelSheet.Range("B" & rowIndexInteger).Value = FormatPercent(tModel1SlideResponseVoters.Count / counter, displayFormat, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                    excelSheet.Range("B" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                End If

                ' Whole-percent share kept for the change table, always against counter even in "#
                ' of Keypads" mode. Convert.ToInt16 rounds halves to even: 3 of 8 = 37.5 gives 38,
                ' 1 of 8 = 12.5 gives 12.
                Dim intVoterNumber As Integer = Convert.ToInt16(((tModel1SlideResponseVoters.Count) / counter) * 100)
                ' Appended in answer order, so position k in this list matches the k-th answer row
                ' of this poll's block.
                lstNumberPercent.Add(intVoterNumber)
                ''for excel chart

                If r = 1 Then
                    For Each singleResponse In tModel1SlideResponseVoters
                        ChartDataTable.Rows.Add(singleResponse.keyPadSerialNumber, singleResponse.responseAnswer, "")
                    Next
                Else
                    Dim intRow As Integer = 0
                    For Each singleResponse In tModel1SlideResponseVoters
                        ' Precondition: every second-poll voter already has a row from the first
                        ' poll; tmpRow(0) fails on an empty match. intRow walks the same list, so
                        ' it refers to singleResponse itself.
                        Dim tmpRow = ChartDataTable.Select("KeypadSerialNumber ='" & singleResponse.keyPadSerialNumber & "'")
                        ' When a keypad has several rows in the table, only the first match
                        ' receives the second-poll answer code.
                        tmpRow(0).Item("CompareBySlideOption") = tModel1SlideResponseVoters(intRow).responseAnswer

                        intRow += 1
                    Next
                End If

                For Each singleResponse In tModel1SlideResponseVoters
                    ' First occurrence wins, so an answer code keeps the first poll's answer text
                    ' as its label.
                    If (Not dicQuestionResponse.ContainsKey(singleResponse.responseAnswer)) Then
                        ' The key is Integer, so the late-bound responseAnswer value is converted
                        ' to an Integer when it is stored. The breakdown later queries these keys
                        ' as numeric codes.
                        dicQuestionResponse.Add(singleResponse.responseAnswer, tmpAns.AnswerText)
                    End If
                Next
                ''for excel chart

                excelSheet.Range("B" & rowIndexInteger).EntireColumn.AutoFit()
                ' The share in column B is right-aligned, while the count in column C is
                ' left-aligned.
                excelSheet.Range("B" & rowIndexInteger).HorizontalAlignment = XlHAlign.xlHAlignRight
                excelSheet.Range("B" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                ' 0/0 with no responses formats as "NaN%"; show 0% instead.
                If excelSheet.Range("B" & rowIndexInteger).Value.Equals("NaN%") Then
                    excelSheet.Range("B" & rowIndexInteger).Value = "0%"
                    excelSheet.Range("B" & rowIndexInteger).EntireColumn.AutoFit()
                End If
                If Not IsNumeric(tModel1SlideResponseVoters.Count) Then
                    excelSheet.Range("C" & rowIndexInteger).NumberFormat = "@"
                End If

                excelSheet.Range("C" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                ' The count is written as the text of the number. The same string is also kept in
                ' lstTextWithNumber, so the change table can copy the second poll's counts later.
                excelSheet.Range("C" & rowIndexInteger).Value = tModel1SlideResponseVoters.Count.ToString
                excelSheet.Range("C" & rowIndexInteger).HorizontalAlignment = XlHAlign.xlHAlignLeft
                excelSheet.Range("C" & rowIndexInteger).EntireColumn.AutoFit()
                ' Appended once per answer, in the same step as lstPureText, so index k in both
                ' lists refers to the same answer row.
                lstTextWithNumber.Add(tModel1SlideResponseVoters.Count.ToString)

                Dim strColumnName As String = "A"
                ' The text format is applied before the value is written, so non-numeric answer
                ' text is kept as entered. Numeric-looking answer text keeps its existing number
                ' format.
                If Not IsNumeric(tmpAns.AnswerText) Then
                    excelSheet.Range(strColumnName & rowIndexInteger).NumberFormat = "@"
                End If
                excelSheet.Range(strColumnName & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                ' The fixed width of 45 with wrapping overrides the AutoFit done on column A for
                ' the title. Long answer texts wrap inside the column until a later AutoFit on
                ' column A resizes it.
                excelSheet.Range(strColumnName & rowIndexInteger).ColumnWidth = 45
                excelSheet.Range(strColumnName & rowIndexInteger).EntireColumn.WrapText = True
                excelSheet.Range(strColumnName & rowIndexInteger).Value = tmpAns.AnswerText
                excelSheet.Range(strColumnName & rowIndexInteger).HorizontalAlignment = XlHAlign.xlHAlignLeft

                excelSheet.Range(strColumnName & rowIndexInteger).Font.Bold = True

                lstPureText.Add(tmpAns.AnswerText)
                intCount += 1


                rowIndexInteger += 1

            Next

            ' One list of whole-percent shares per poll, in answer order. Index 0 is the first
            ' poll and index 1 the second.
            lstTotalUniqueResponse.Add(lstNumberPercent)


            ' Last answer row of this poll; together with the first answer row it bounds the copy
            ' to the second sheet.
            rowIndexOfCompareBySlide(c) = rowIndexInteger - 1
            ' With four answers starting at row 4, the answer loop leaves rowIndexInteger at 8.
            ' The last answer row is then 7, and row 8 becomes this poll's total row.
            selectedPageRowIndex = rowIndexInteger - 1

            ' Sums the share cells just written, which Excel holds as fractions. 25% + 75% gives 1
            ' on the total row.
            For i As Integer = firstAnswerRow To selectedPageRowIndex
                total += excelSheet.Range("B" & i).Value
            Next
            excelSheet.Range("B" & rowIndexInteger).NumberFormat = displayNumberFormat
            excelSheet.Range("B" & rowIndexInteger).Value = total
            excelSheet.Range("B" & rowIndexInteger).EntireColumn.AutoFit()

            ' total is declared inside the loop without an initializer, and VB keeps such a
            ' local's value from one iteration to the next. Without this reset, the second poll's
            ' total would start from the first poll's sum.
            total = 0

            excelSheet.Range("C" & rowIndexInteger).HorizontalAlignment = XlHAlign.xlHAlignLeft
            ' Total count is the number of voters after the optional cross-filter, not the sum of
            ' the per-answer counts.
            excelSheet.Range("C" & rowIndexInteger).Value = lstQuestionResponse.Count.ToString
            excelSheet.Range("C" & rowIndexInteger).EntireColumn.AutoFit()
            ' Applies medium borders to every cell of A:C, from the first answer row through the
            ' total row.
            excelSheet.Range("A" & firstAnswerRow & ":" & "C" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
            excelSheet.Range("C" & firstAnswerRow & ":" & "C" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium

            ' Leaves one blank row between poll blocks.
            rowIndexInteger += 2
            ' c advances only after both arrays have been filled for this poll, so the next pass
            ' writes slot 1.
            c += 1
        Next

        ' Fixed first row on the second sheet for the copied shares.
        Dim perStartRowIndex As Integer = 23
        ' Worksheets.Add activates the new sheet, so the report sheet is selected again.
        If excelApplication.Worksheets.Count < 2 Then
            ' Add's second argument is After, so the new sheet is placed right after the first and
            ' becomes Worksheets(2).
            excelApplication.Worksheets.Add(, excelApplication.Worksheets(1))
            excelSheet.Select()
        End If
        ' Whether it was just added or already existed, the second sheet is the one that receives
        ' the copied shares.
        excelSheet1 = excelApplication.Worksheets(2)

        ' Column O from row 23 gets the first poll's shares and column P the second's, one row per
        ' answer. Four answers fill rows 23 to 26.
        For i As Integer = colIndexOfSelectedCopy(0) To rowIndexOfCompareBySlide(0)


            excelSheet1.Range("O" & perStartRowIndex).NumberFormat = "0%"
            ' Copies the stored value, a fraction such as 0.25, and formats it as "0%". The chart
            ' cell then reads 25% regardless of how the report cell displays it.
            excelSheet1.Range("O" & perStartRowIndex).Value = excelSheet.Range("B" & i).Value

            perStartRowIndex += 1
        Next
        perStartRowIndex = 23
        ' Does the same copy for the second poll into column P, restarting at row 23. Answer k of
        ' both polls then sits on the same row of the second sheet.
        For i As Integer = colIndexOfSelectedCopy(1) To rowIndexOfCompareBySlide(1)


            excelSheet1.Range("P" & perStartRowIndex).NumberFormat = "0%"
            ' A failed copy leaves 0 in that chart cell so the rest of the column is still
            ' written.
            Try
                excelSheet1.Range("P" & perStartRowIndex).Value = excelSheet.Range("B" & i).Value
            Catch ex As Exception
                excelSheet1.Range("P" & perStartRowIndex).Value = 0
            End Try
            perStartRowIndex += 1

        Next
        ' Each range is the row distance from the first to the last answer row, which is the
        ' answer count minus one. With 4 and 5 answers, the ranges are 3 and 4, and maxCopyRang is
        ' 23 + 4 = 27, the last filled row on the second sheet.
        Dim copyRange1 As Integer = rowIndexOfCompareBySlide(0) - colIndexOfSelectedCopy(0)
        Dim copyRange2 As Integer = rowIndexOfCompareBySlide(1) - colIndexOfSelectedCopy(1)
        Dim maxCopyRang As Integer
        If copyRange1 >= copyRange2 Then
            maxCopyRang = 23 + copyRange1
        Else : maxCopyRang = 23 + copyRange2
        End If
        With excelSheet
            ' The change block starts right after the blank row left by the second poll block.
            .Range("A" & rowIndexInteger).Font.Color = XlRgbColor.rgbRed
            .Range("A" & rowIndexInteger).Value = "Perspective Change"
            .Range("A" & rowIndexInteger).HorizontalAlignment = XlHAlign.xlHAlignLeft
            .Range("A" & rowIndexInteger).EntireColumn.AutoFit()
            .Range("A" & rowIndexInteger).Font.Bold = True
        End With
        rowIndexInteger += 1

        ' Answer count of the first poll; the change table assumes the second poll has at least as
        ' many answers, in the same order.
        Dim intCount1 As Integer = lstTotalUniqueResponse(0).Count
        Dim questionOrdinal1 As String = questionList(0).QuestionOrdinal

        'create header in right
        With excelSheet.Range("B" & rowIndexInteger & ":" & "C" & rowIndexInteger)
            .Borders(XlBordersIndex.xlEdgeTop).LineStyle = XlLineStyle.xlContinuous
            .Borders(XlBordersIndex.xlEdgeTop).Weight = XlBorderWeight.xlMedium
            .Borders(XlBordersIndex.xlEdgeBottom).LineStyle = XlLineStyle.xlContinuous
            .Borders(XlBordersIndex.xlEdgeBottom).Weight = XlBorderWeight.xlMedium
            .Borders(XlBordersIndex.xlEdgeRight).LineStyle = XlLineStyle.xlContinuous
            .Borders(XlBordersIndex.xlEdgeRight).Weight = XlBorderWeight.xlMedium
        End With
        'responses
        With excelSheet.Range("B" & rowIndexInteger)
            .HorizontalAlignment = XlHAlign.xlHAlignLeft
            .Font.Bold = True
            .Value = "Responses"
            .EntireColumn.AutoFit()
        End With
        ''answer options
        With excelSheet.Range("A" & rowIndexInteger)
            .Borders(XlBordersIndex.xlEdgeTop).LineStyle = XlLineStyle.xlContinuous
            .Borders(XlBordersIndex.xlEdgeTop).Weight = XlBorderWeight.xlMedium
            excelSheet.Range("A" & rowIndexInteger & ":" & "A" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeRight).LineStyle = XlLineStyle.xlContinuous
            excelSheet.Range("A" & rowIndexInteger & ":" & "A" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeRight).Weight = XlBorderWeight.xlMedium
            .HorizontalAlignment = XlHAlign.xlHAlignLeft
            .Font.Bold = True
            .Value = "Answer Options"
            .EntireColumn.AutoFit()
        End With
        rowIndexInteger += 1
        'responses percent
        excelSheet.Range("B" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
        With excelSheet.Range("B" & rowIndexInteger)
            .Font.Bold = True
            .Value = "(Percent)"
            .EntireColumn.AutoFit()
        End With
        ''responses count
        excelSheet.Range("C" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
        With excelSheet.Range("C" & rowIndexInteger)
            .Font.Bold = True
            .Value = "(Count)"
            .EntireColumn.AutoFit()
        End With


        rowIndexInteger += 1
        ' First change row, kept for the SUM formulas in the TOTAL row.
        Dim startRowIndexForCompBy As Integer = rowIndexInteger

        ' Runs over the first poll's answers only. Index i reads both percent lists and the second
        ' poll's entries at intCount1 + i.
        For i As Integer = 0 To intCount1 - 1 Step 1
            ' Second share minus first share, in whole percent. 25% then 40% gives "15%", and 40%
            ' then 25% gives "-15%".
            Dim perDifference As Integer = lstTotalUniqueResponse(1)(i) - lstTotalUniqueResponse(0)(i)

            With excelSheet
                .Range("B" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                ' The difference is written as text with a percent sign, which the SUM below
                ' totals. Each share was rounded separately, so the changes need not sum to 0.
                ' Shares of 33, 33, 33 followed by 50, 25, 25 give changes of 17, -8 and -8, and a
                ' total of 1%.
                .Range("B" & rowIndexInteger).Value = perDifference & "%"
                .Range("B" & rowIndexInteger).HorizontalAlignment = XlHAlign.xlHAlignRight
                .Range("B" & rowIndexInteger).EntireColumn.AutoFit()

                .Range("C" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                ' lstTextWithNumber and lstPureText hold both polls back to back, so intCount1 + i
                ' picks the second poll's entry for answer i.
                .Range("C" & rowIndexInteger).Value = lstTextWithNumber(intCount1 + i)
                .Range("C" & rowIndexInteger).HorizontalAlignment = XlHAlign.xlHAlignLeft
                .Range("C" & rowIndexInteger).EntireColumn.AutoFit()

                .Range("A" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                .Range("A" & rowIndexInteger).Value = lstPureText(intCount1 + i)
                .Range("A" & rowIndexInteger).HorizontalAlignment = XlHAlign.xlHAlignLeft
                .Range("A" & rowIndexInteger).EntireColumn.AutoFit()
                .Range("A" & rowIndexInteger).Font.Bold = True
            End With
            rowIndexInteger += 1
        Next
        With excelSheet
            .Range("A" & rowIndexInteger).Font.Bold = True
            .Range("A" & rowIndexInteger).HorizontalAlignment = XlHAlign.xlHAlignLeft
            .Range("A" & rowIndexInteger).Value = "TOTAL"
            .Range("A" & rowIndexInteger).EntireColumn.AutoFit()
            ' TOTAL is a live SUM over the change rows just written.
            .Range("B" & rowIndexInteger).Value = "=Sum(B" & startRowIndexForCompBy & ":" & "B" & rowIndexInteger - 1 & ")"
            .Range("B" & rowIndexInteger).HorizontalAlignment = XlHAlign.xlHAlignRight
            .Range("B" & rowIndexInteger).EntireColumn.AutoFit()

            ' The count column totals the second poll's per-answer counts copied above. For
            ' example, counts of 3, 5 and 4 give 12.
            .Range("C" & rowIndexInteger).Value = "=Sum(C" & startRowIndexForCompBy & ":" & "C" & rowIndexInteger - 1 & ")"
            .Range("C" & rowIndexInteger).HorizontalAlignment = XlHAlign.xlHAlignLeft
            .Range("C" & rowIndexInteger).EntireColumn.AutoFit()
            .Range("A" & rowIndexInteger & ":" & "C" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
            ' The gray fill marks the TOTAL row. The same RGB(217, 217, 217) shades the breakdown
            ' totals and stripes, and the final shading check compares against it.
            .Range("A" & rowIndexInteger & ":" & "C" & rowIndexInteger).Interior.Color = RGB(217, 217, 217)
        End With



        ' Leaves one blank row before the breakdown.
        rowIndexInteger += 2

        If ComparingResponses_BreakDown = True Then
            ' DicSameVoteCounts maps each answer code to how many keypads chose it in both polls.
            ' DicChangedVotes maps a destination code to its alternating list of counts and
            ' labels.
            Dim DicSameVoteCounts As New Dictionary(Of Integer, Integer)
            Dim DicChangedVotes As New Dictionary(Of Integer, List(Of String))
            Dim countSameVote As Integer = 0
            Dim countChangeVote As Integer = 0
            Dim startCell As Integer = 1
            ' Answer codes are taken to run 1 to n, where n is half of lstPureText (answers per
            ' poll).
            For i As Double = 1 To lstPureText.Count / 2 Step 1
                If dicQuestionResponse.ContainsKey(i) Then

                    ' Counts voters whose answer code is i in both polls.
                    countSameVote = ChartDataTable.Select("CompareSlideOption =" & i & " AND CompareBySlideOption =" & i).Count()
                    DicSameVoteCounts.Add(i, countSameVote)
                Else
                    ' No one chose code i, so it gets a zero count and takes its label from the
                    ' first poll's answer text.
                    DicSameVoteCounts.Add(i, 0)
                    ' lstPureText(i - 1) is the first poll's i-th answer text, so code 1 takes
                    ' index 0. After this loop, every code from 1 up to the bound has a label.
                    dicQuestionResponse.Add(i, lstPureText(i - 1))

                End If
                startCell += 2
            Next
            Dim lstchangeVote As List(Of String) = Nothing
            ' For each destination answer, collects voters who moved to it from every other code
            ' j. Entries alternate: count, then the source answer text.
            For Each answerItem As Integer In dicQuestionResponse.Keys
                lstchangeVote = New List(Of String)
                ' j runs from 1 to the number of labelled codes, so codes are taken to be numbered
                ' consecutively from 1.
                For j As Integer = 1 To dicQuestionResponse.Keys.Count
                    If Not answerItem = j Then
                        ' Rows whose first answer is j and second answer is answerItem.
                        countChangeVote = ChartDataTable.Select("CompareSlideOption =" & j & " AND CompareBySlideOption =" & answerItem).Count()
                        ' The count is an Integer stored in a List(Of String), so it is converted
                        ' to text here. It is converted back to an Integer when the write-out loop
                        ' reads it.
                        lstchangeVote.Add(countChangeVote)
                        If dicQuestionResponse.ContainsKey(j) Then
                            ' The source label comes from dicQuestionResponse, so it is the first
                            ' label stored for code j.
                            lstchangeVote.Add(dicQuestionResponse(j))

                        End If

                    End If
                Next
                ' Destinations with no other codes to compare get no entry.
                If lstchangeVote.Count > 0 Then
                    DicChangedVotes.Add(answerItem, lstchangeVote)
                End If
            Next


            ' Title of the breakdown section, red and bold like the poll titles.
            excelSheet.Range("A" & rowIndexInteger).Font.Bold = True
            excelSheet.Range("A" & rowIndexInteger).Font.Color = XlRgbColor.rgbRed
            excelSheet.Range("A" & rowIndexInteger).Value = "Voting Breakdown"
            excelSheet.Range("A" & rowIndexInteger).EntireColumn.AutoFit()

            rowIndexInteger += 1
            ' Column headers for the same-vote rows. Column A gets a border but no header text.
            With excelSheet
                .Range("A" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                .Range("B" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                .Range("B" & rowIndexInteger).Font.Bold = True
                .Range("B" & rowIndexInteger).Value = "Percentage"
                .Range("B" & rowIndexInteger).EntireColumn.AutoFit()
                .Range("C" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                .Range("C" & rowIndexInteger).Font.Bold = True
                .Range("C" & rowIndexInteger).Value = "Count"
                .Range("C" & rowIndexInteger).EntireColumn.AutoFit()
            End With

            rowIndexInteger += 1
            Dim responseCounter As Integer = 0
            Dim singularView As String = String.Empty
            Dim answerText As String = String.Empty
            ' One row per answer code: voters who chose it both times, as a share of
            ' RespondentsNumber and as a count.
            For Each tmpDicKeyResponse As KeyValuePair(Of Integer, Integer) In DicSameVoteCounts
                With excelSheet
                    .Range("A" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                    .Range("A" & rowIndexInteger).Font.Bold = True
                    ' The row label is the code's answer text followed by " 2x". For example, code
                    ' 2 labelled "Agree" gives "Agree 2x".
                    .Range("A" & rowIndexInteger).Value = dicQuestionResponse(tmpDicKeyResponse.Key) & " 2x"
                    .Range("A" & rowIndexInteger).EntireColumn.AutoFit()
                    .Range("A" & rowIndexInteger).HorizontalAlignment = XlHAlign.xlHAlignRight

                    .Range("C" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                    .Range("C" & rowIndexInteger).Value = tmpDicKeyResponse.Value
                    .Range("C" & rowIndexInteger).EntireColumn.AutoFit()
                    .Range("C" & rowIndexInteger).HorizontalAlignment = XlHAlign.xlHAlignLeft
                    ' Running sum feeds the "Voted Same 2x" total.
                    responseCounter += tmpDicKeyResponse.Value

                    .Range("B" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                    ' The share divides by RespondentsNumber, not by the answer's own count. For
                    ' example, 3 same votes with RespondentsNumber 12 give 25% when
                    ' DecimalPlaceSetting is 0.
                    .Range("B" & rowIndexInteger).Value = FormatPercent(tmpDicKeyResponse.Value / RespondentsNumber, DecimalPlaceSetting, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                    .Range("B" & rowIndexInteger).EntireColumn.AutoFit()
                    .Range("B" & rowIndexInteger).HorizontalAlignment = XlHAlign.xlHAlignRight
                    rowIndexInteger += 1
                End With
            Next

            Dim totalChangeCount As Integer = 0
            With excelSheet
                ' The TOTAL label takes two rows. The numbers go on the first row, and the second
                ' row holds "(Voted Same 2x)". Both rows are framed and shaded together.
                .Range("A" & rowIndexInteger & ":" & "A" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeTop).LineStyle = XlLineStyle.xlContinuous
                .Range("A" & rowIndexInteger & ":" & "A" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeTop).Weight = XlBorderWeight.xlMedium
                .Range("A" & rowIndexInteger & ":" & "A" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeBottom).LineStyle = XlLineStyle.xlContinuous
                .Range("A" & rowIndexInteger & ":" & "A" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeBottom).Weight = XlBorderWeight.xlMedium
                .Range("A" & rowIndexInteger & ":" & "A" & rowIndexInteger + 1).Font.Bold = True
                .Range("A" & rowIndexInteger).Value = "TOTAL "
                .Range("A" & rowIndexInteger + 1).Value = "(Voted Same 2x)"
                .Range("B" & rowIndexInteger & ":" & "B" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeTop).LineStyle = XlLineStyle.xlContinuous
                .Range("B" & rowIndexInteger & ":" & "B" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeTop).Weight = XlBorderWeight.xlMedium
                .Range("B" & rowIndexInteger & ":" & "B" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeBottom).LineStyle = XlLineStyle.xlContinuous
                .Range("B" & rowIndexInteger & ":" & "B" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeBottom).Weight = XlBorderWeight.xlMedium
                .Range("B" & rowIndexInteger & ":" & "B" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeLeft).LineStyle = XlLineStyle.xlContinuous
                .Range("B" & rowIndexInteger & ":" & "B" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeLeft).Weight = XlBorderWeight.xlMedium
                ' Shows responseCounter over RespondentsNumber. For example, 5 same votes out of
                ' 20 give 25% with no decimals.
                .Range("B" & rowIndexInteger).Value = FormatPercent(responseCounter / RespondentsNumber, DecimalPlaceSetting, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                .Range("B" & rowIndexInteger).EntireColumn.AutoFit()
                .Range("C" & rowIndexInteger & ":" & "C" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeTop).LineStyle = XlLineStyle.xlContinuous
                .Range("C" & rowIndexInteger & ":" & "C" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeTop).Weight = XlBorderWeight.xlMedium
                .Range("C" & rowIndexInteger & ":" & "C" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeBottom).LineStyle = XlLineStyle.xlContinuous
                .Range("C" & rowIndexInteger & ":" & "C" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeBottom).Weight = XlBorderWeight.xlMedium
                .Range("C" & rowIndexInteger & ":" & "C" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeLeft).LineStyle = XlLineStyle.xlContinuous
                .Range("C" & rowIndexInteger & ":" & "C" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeLeft).Weight = XlBorderWeight.xlMedium
                .Range("C" & rowIndexInteger & ":" & "C" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeRight).LineStyle = XlLineStyle.xlContinuous
                .Range("C" & rowIndexInteger & ":" & "C" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeRight).Weight = XlBorderWeight.xlMedium
                .Range("C" & rowIndexInteger).Value = responseCounter
                .Range("C" & rowIndexInteger).EntireColumn.AutoFit()
                .Range("C" & rowIndexInteger).HorizontalAlignment = XlHAlign.xlHAlignLeft
                .Range("A" & rowIndexInteger & ":" & "C" & rowIndexInteger + 1).Interior.Color = RGB(217, 217, 217)
            End With
            ' Skips the two total rows and leaves one blank row before the changed-vote section.
            rowIndexInteger += 3

            'this section from here break down when value changed
            If DicChangedVotes.Count > 1 Then
                With excelSheet
                    .Range("A" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                    .Range("B" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                    .Range("B" & rowIndexInteger).Font.Bold = True
                    .Range("B" & rowIndexInteger).Value = "Percentage"
                    .Range("B" & rowIndexInteger).EntireColumn.AutoFit()
                    .Range("C" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                    .Range("C" & rowIndexInteger).Font.Bold = True
                    .Range("C" & rowIndexInteger).Value = "Count"
                    .Range("C" & rowIndexInteger).EntireColumn.AutoFit()
                    ' Column D gets a border but no header. It later holds each block's total
                    ' share.
                    .Range("D" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                End With
                rowIndexInteger += 1
                Dim responseRealCount As Integer = 0
                Dim vote As String = String.Empty
                Dim answerOptions As String = String.Empty
                Dim changedVoteCount As Integer
                Dim startRow As Integer
                With excelSheet
                    For Each tmpDicKey As KeyValuePair(Of Integer, List(Of String)) In DicChangedVotes
                        ' Label of the destination code. Each block lists the moves into this
                        ' answer from every other answer.
                        answerOptions = dicQuestionResponse(tmpDicKey.Key)
                        responseRealCount = 0
                        ' startRow marks the block's first row. Column D can then be framed, and
                        ' the block shaded, from startRow to the last row written.
                        startRow = rowIndexInteger
                        ' Reads the alternating count/text pairs; the extra j += 1 below makes the
                        ' loop advance two entries per row. [3, "Yes", 1, "Maybe"] for "No" writes
                        ' "Yes to No" 3 and "Maybe to No" 1.
                        For j As Integer = 0 To tmpDicKey.Value.Count - 1 Step 1 'this section for calculate total change respoonse
                            ' The count was stored as text and is converted back to Integer here.
                            ' vote is the source label stored at the next index.
                            changedVoteCount = tmpDicKey.Value(j)
                            vote = tmpDicKey.Value(j + 1)

                            .Range("A" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                            .Range("A" & rowIndexInteger).Font.Bold = True
                            .Range("A" & rowIndexInteger).Value = vote & " to " & answerOptions
                            .Range("A" & rowIndexInteger).EntireColumn.AutoFit()
                            .Range("A" & rowIndexInteger).HorizontalAlignment = XlHAlign.xlHAlignRight

                            .Range("C" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                            .Range("C" & rowIndexInteger).Value = changedVoteCount
                            .Range("C" & rowIndexInteger).EntireColumn.AutoFit()
                            .Range("C" & rowIndexInteger).HorizontalAlignment = XlHAlign.xlHAlignLeft
                            responseRealCount += changedVoteCount

                            .Range("B" & rowIndexInteger).Borders.Weight = XlBorderWeight.xlMedium
                            ' Each move's share uses the same RespondentsNumber divisor as the
                            ' same-vote rows. For example, 2 moves out of 20 give 10% with no
                            ' decimals.
                            .Range("B" & rowIndexInteger).Value = FormatPercent(changedVoteCount / RespondentsNumber, DecimalPlaceSetting, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                            .Range("B" & rowIndexInteger).EntireColumn.AutoFit()
                            j += 1
                            rowIndexInteger += 1
                        Next
                        With excelSheet
                            ' Frames column D over the whole block as one group. Only the block's
                            ' first row, startRow, receives the total text.
                            .Range("D" & startRow & ":" & "D" & rowIndexInteger - 1).Borders(XlBordersIndex.xlEdgeTop).LineStyle = XlLineStyle.xlContinuous
                            .Range("D" & startRow & ":" & "D" & rowIndexInteger - 1).Borders(XlBordersIndex.xlEdgeTop).Weight = XlBorderWeight.xlMedium
                            .Range("D" & startRow & ":" & "D" & rowIndexInteger - 1).Borders(XlBordersIndex.xlEdgeBottom).LineStyle = XlLineStyle.xlContinuous
                            .Range("D" & startRow & ":" & "D" & rowIndexInteger - 1).Borders(XlBordersIndex.xlEdgeBottom).Weight = XlBorderWeight.xlMedium
                            .Range("D" & startRow & ":" & "D" & rowIndexInteger - 1).Borders(XlBordersIndex.xlEdgeRight).LineStyle = XlLineStyle.xlContinuous
                            .Range("D" & startRow & ":" & "D" & rowIndexInteger - 1).Borders(XlBordersIndex.xlEdgeRight).Weight = XlBorderWeight.xlMedium
                            ' Column D carries the block total for this destination: the sum of
                            ' its change counts over RespondentsNumber.
                            .Range("D" & startRow).Value = FormatPercent(responseRealCount / RespondentsNumber, DecimalPlaceSetting, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault) & " to " & answerOptions
                            ' Blocks for odd answer codes are shaded, which gives the changed-vote
                            ' blocks a striped look.
                            If tmpDicKey.Key Mod 2 = 1 Then 'i odd number
                                .Range("A" & startRow & ":" & "D" & rowIndexInteger - 1).Interior.Color = RGB(217, 217, 217)
                            End If
                        End With
                        ' Adds this destination's moves to the overall "Voted Changed 2x" total.
                        totalChangeCount += responseRealCount
                    Next
                End With
                With excelSheet
                    .Range("A" & rowIndexInteger & ":" & "A" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeTop).LineStyle = XlLineStyle.xlContinuous
                    .Range("A" & rowIndexInteger & ":" & "A" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeTop).Weight = XlBorderWeight.xlMedium
                    .Range("A" & rowIndexInteger & ":" & "A" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeBottom).LineStyle = XlLineStyle.xlContinuous
                    .Range("A" & rowIndexInteger & ":" & "A" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeBottom).Weight = XlBorderWeight.xlMedium
                    .Range("A" & rowIndexInteger & ":" & "A" & rowIndexInteger + 1).Font.Bold = True
                    .Range("A" & rowIndexInteger).Value = "TOTAL "
                    .Range("A" & rowIndexInteger + 1).Value = "(Voted Changed 2x)"
                    .Range("B" & rowIndexInteger & ":" & "B" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeTop).LineStyle = XlLineStyle.xlContinuous
                    .Range("B" & rowIndexInteger & ":" & "B" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeTop).Weight = XlBorderWeight.xlMedium
                    .Range("B" & rowIndexInteger & ":" & "B" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeBottom).LineStyle = XlLineStyle.xlContinuous
                    .Range("B" & rowIndexInteger & ":" & "B" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeBottom).Weight = XlBorderWeight.xlMedium
                    .Range("B" & rowIndexInteger & ":" & "B" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeLeft).LineStyle = XlLineStyle.xlContinuous
                    .Range("B" & rowIndexInteger & ":" & "B" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeLeft).Weight = XlBorderWeight.xlMedium
                    ' The changed total is divided by RespondentsNumber and shown in both B and D.
                    ' For example, 8 changed votes out of 20 give 40% with no decimals.
                    .Range("B" & rowIndexInteger).Value = FormatPercent(totalChangeCount / RespondentsNumber, DecimalPlaceSetting, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                    .Range("B" & rowIndexInteger).EntireColumn.AutoFit()

                    .Range("C" & rowIndexInteger & ":" & "C" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeTop).LineStyle = XlLineStyle.xlContinuous
                    .Range("C" & rowIndexInteger & ":" & "C" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeTop).Weight = XlBorderWeight.xlMedium
                    .Range("C" & rowIndexInteger & ":" & "C" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeBottom).LineStyle = XlLineStyle.xlContinuous
                    .Range("C" & rowIndexInteger & ":" & "C" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeBottom).Weight = XlBorderWeight.xlMedium
                    .Range("C" & rowIndexInteger & ":" & "C" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeLeft).LineStyle = XlLineStyle.xlContinuous
                    .Range("C" & rowIndexInteger & ":" & "C" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeLeft).Weight = XlBorderWeight.xlMedium
                    .Range("C" & rowIndexInteger & ":" & "C" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeRight).LineStyle = XlLineStyle.xlContinuous
                    .Range("C" & rowIndexInteger & ":" & "C" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeRight).Weight = XlBorderWeight.xlMedium
                    ' Total number of keypads that moved between different answer codes, summed
                    ' over all destination blocks.
                    .Range("C" & rowIndexInteger).Value = totalChangeCount
                    .Range("C" & rowIndexInteger).HorizontalAlignment = XlHAlign.xlHAlignLeft

                    .Range("D" & rowIndexInteger & ":" & "D" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeTop).LineStyle = XlLineStyle.xlContinuous
                    .Range("D" & rowIndexInteger & ":" & "D" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeTop).Weight = XlBorderWeight.xlMedium
                    .Range("D" & rowIndexInteger & ":" & "D" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeBottom).LineStyle = XlLineStyle.xlContinuous
                    .Range("D" & rowIndexInteger & ":" & "D" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeBottom).Weight = XlBorderWeight.xlMedium
                    .Range("D" & rowIndexInteger & ":" & "D" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeRight).LineStyle = XlLineStyle.xlContinuous
                    .Range("D" & rowIndexInteger & ":" & "D" & rowIndexInteger + 1).Borders(XlBordersIndex.xlEdgeRight).Weight = XlBorderWeight.xlMedium
                    .Range("D" & rowIndexInteger).Value = FormatPercent(totalChangeCount / RespondentsNumber, DecimalPlaceSetting, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                    .Range("D" & rowIndexInteger).EntireColumn.AutoFit()

                    ' Shades the total rows only when the last block is unshaded, so the stripes
                    ' keep alternating.
                    If Not (.Range("A" & rowIndexInteger - 1).Interior.Color = RGB(217, 217, 217)) Then
                        .Range("A" & rowIndexInteger & ":" & "D" & rowIndexInteger + 1).Interior.Color = RGB(217, 217, 217)
                    End If

                End With
            End If
        End If


    End Sub
End Class
