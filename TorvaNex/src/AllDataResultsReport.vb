' Builds an Excel worksheet with one row per keypad, showing each keypad's answers to every
' question and its texting-slide text under a bold header row. The constructor seeds the
' descriptor columns, and CreateReport adjusts them from the shared settings in
' CommonVariableDeclaration. It then picks one of two layouts. When participants exist, it writes
' descriptor and weight columns and sends question answers through a CellData buffer in one range
' write. Otherwise it writes only the keypad column and answer ordinals, cell by cell. The Finally
' block always ends the wait message and releases the sheet, even when building the report throws.
Imports Microsoft.Office.Interop.Excel

Public Class AllDataResultsReport
    Inherits ReportClass

    ''' <summary>
    ''' The order of these Add calls sets the order of the descriptor columns after the keypad
    ''' column in participant mode.
    ''' </summary>
    Public Sub New()
        ReportTitle = "All Data Results"
        _allowedDescriptors.Add("First Name")
        _allowedDescriptors.Add("Last Name")
        _allowedDescriptors.Add("Tag")
    End Sub

    Public Overrides Sub CreateReport()
        Try
            'Remove Tag Descriptors if TagDescriptor disabled
            If CommonVariableDeclaration.disableTagDescriptor AndAlso _allowedDescriptors.Contains("Tag") Then
                _allowedDescriptors.Remove("Tag")
            End If

            'Add additional descriptors
            For Each itm As String In CommonVariableDeclaration.descriptorsList
                _allowedDescriptors.Add(itm)
                ' Distinct runs after each Add and keeps the first occurrence, so a descriptor
                ' that is already present is not added twice and the order is kept. For example,
                ' adding "Last Name" again leaves First Name, Last Name, Tag.
                _allowedDescriptors = _allowedDescriptors.Distinct().ToList()
            Next

            Dim iRow As Integer = 0
            Dim index As Integer = 1
            Dim blnIsParticipant As Boolean = True
            ' This throws before any sheet is created when CheckResponseCount reports false, so no
            ' rows are written, but the Finally block still runs.
            If CheckResponseCount() = False Then
                Throw New NullReferenceException("No responses found.")
            End If

            Dim iTotalKeypads As Integer = 0

            ' Participant mode needs at least one entry in lstParticipant. This flag decides both
            ' the header layout and which row-building branch runs.
            If IsNothing(CommonVariableDeclaration.lstParticipant) OrElse CommonVariableDeclaration.lstParticipant.Count < 1 Then
                blnIsParticipant = False
            End If

            CreateExcelSheet()
            ExcelSheet.Application.ScreenUpdating = False
            ' Header row 8 means keypad data starts on row 9.
            Dim iHeaderRow As Integer = 8
            iRow = iHeaderRow
            Dim iColumn As Integer = 1
            ' In participant layout the keypad goes in column 1, then one column per descriptor,
            ' then weight. With three descriptors they fill B to D, weight goes in E, and the
            ' first question starts in F.
            If blnIsParticipant Then

                ExcelSheet.Cells(iHeaderRow, 1) = CommonVariableDeclaration.KeypadSNLabel
                iColumn = 2

                For Each Field As String In _allowedDescriptors
                    ExcelSheet.Cells(iHeaderRow, iColumn) = Field
                    iColumn += 1
                Next

                ExcelSheet.Cells(iHeaderRow, iColumn) = CommonVariableDeclaration.WeightLabel
                iColumn += 1
            Else
                ExcelSheet.Cells(iHeaderRow, iColumn) = CommonVariableDeclaration.KeypadSNLabel
                iColumn += 1
            End If

            'Add all question
            Common_Functions.GetResponseList()
            ' The number prefix continues from questions into texting slides, and skipped Nothing
            ' questions do not use up a number. Two questions and one slide are headed "1)", "2)",
            ' "3)".
            For Each q As Question In CommonVariableDeclaration.lstQuestions
                If IsNothing(q) = False Then
                    ExcelSheet.Cells(iHeaderRow, iColumn) = index.ToString & ") " & q.QuestionText
                    index += 1
                    iColumn += 1
                End If
            Next

            For Each ts As TextingSlide In CommonVariableDeclaration.lstTextingSlide
                If ts IsNot Nothing Then
                    ExcelSheet.Cells(iHeaderRow, iColumn) = index.ToString & ") " & ts.Title
                    index += 1
                    iColumn += 1
                End If
            Next

            ExcelSheet.Range("A" & iHeaderRow).EntireRow.Font.Bold = True
            iRow = iRow + 1
            If blnIsParticipant Then
                Dim kpstr = New List(Of String)
                ' Keypads are the union of participant and texting-slide serial numbers, without
                ' duplicates, sorted as strings, so "10" comes before "9".
                kpstr = Common_Functions.GetListOfParticipantKeypadSerialNumbers
                kpstr = kpstr.Concat(Common_Functions.GetListOfTextingSlideKeypadSerialNumbers).ToList()
                kpstr = kpstr.Distinct().OrderBy(Function(s) s).ToList()

                iTotalKeypads = kpstr.Count
                ' Question-answer cells for every keypad are collected here and written later in
                ' one assignment. Descriptor, weight and texting cells are written directly.
                Dim lstCellData As New List(Of CellData)
                For Each kpid As String In kpstr
                    ExcelSheet.Cells(iRow, 1) = kpid

                    ' Starting at 1 and incrementing before each write puts descriptors in column
                    ' 2 onward, matching the header. The column still advances when no participant
                    ' matches, so later columns stay aligned.
                    iColumn = 1
                    Dim objParticipant As Participant = CommonVariableDeclaration.lstParticipant.FirstOrDefault(Function(p As Participant) p.KeypadSerialNumber = kpid)
                    For Each Fild As String In _allowedDescriptors
                        iColumn = iColumn + 1
                        If objParticipant IsNot Nothing Then
                            ExcelSheet.Cells(iRow, iColumn) = objParticipant.TargetKeyValuePair.FirstOrDefault(Function(f) f.Key.Equals(Fild)).Value
                        End If
                    Next
                    iColumn = iColumn + 1

                    If objParticipant IsNot Nothing Then
                        ExcelSheet.Cells(iRow, iColumn) = objParticipant.Weight
                    End If

                    For Each q As Question In CommonVariableDeclaration.lstQuestions
                        iColumn = iColumn + 1
                        Dim lstAnswers = Common_Functions.GetAnswerList(q.QuestionOrdinal)
                        ' ToDictionary throws if a question has two answers with the same
                        ' AnswerOrdinal.
                        Dim dictAnswers As Dictionary(Of Integer, String) = lstAnswers.ToDictionary(Function(a) a.AnswerOrdinal, Function(a) a.AnswerText)
                        ' This selects the responses to this question whose
                        ' FilterKeypadSerialNumber includes the current keypad. One keypad can
                        ' have several matches.
                        Dim quesResp As IEnumerable(Of ResponseSlide) = CommonVariableDeclaration.lstResponseSlide.Where(Function(r As ResponseSlide) r.QuestionOrdinal = q.QuestionOrdinal AndAlso r.FilterKeypadSerialNumber.Contains(kpid))

                        Dim lstAnswerText = New List(Of String)
                        For Each ansr As ResponseSlide In quesResp
                            Dim ansOrdinal As Integer = ansr.AnswerOrdinal
                            Dim strAnswer As String = ansOrdinal.ToString
                            ' The ordinal is shown by default. Full text replaces it only when the
                            ' setting is on and the ordinal is a known answer. For example,
                            ' ordinal 2 with answer text "Yes" shows "Yes"; otherwise it shows
                            ' "2".
                            If CommonVariableDeclaration.votingReportSetting.ShowFullAnswerText AndAlso dictAnswers.ContainsKey(ansr.AnswerOrdinal) Then
                                strAnswer = dictAnswers(ansr.AnswerOrdinal)
                            End If
                            lstAnswerText.Add(strAnswer)
                        Next

                        If lstAnswerText IsNot Nothing Then
                            Dim itmCnt As Integer = lstAnswerText.Count

                            ' Exactly one response to a question whose first answer is "Hand/Voice
                            ' vote" is shown as that text, not the ordinal.
                            If itmCnt = 1 AndAlso lstAnswers(0).AnswerText = "Hand/Voice vote" Then
                                lstCellData.Add(New CellData(iRow, iColumn, "Hand/Voice vote"))
                            ElseIf q.IsAnonymous And itmCnt <> 0 Then
                                lstCellData.Add(New CellData(iRow, iColumn, "Anonymous"))
                            Else
                                ' Multiple responses are joined with commas without spaces, for
                                ' example "1,3".
                                lstCellData.Add(New CellData(iRow, iColumn, String.Join(",", lstAnswerText)))
                            End If
                        Else
                            lstCellData.Add(New CellData(iRow, iColumn, String.Empty))
                        End If

                    Next

                    For Each ts As TextingSlide In CommonVariableDeclaration.lstTextingSlide
                        iColumn = iColumn + 1
                        Dim textingSlidetxt As TextingResponse = ts.LstOFTextingSlideText.FirstOrDefault(Function(tk As TextingResponse) tk.KeypadSerialNumber = kpid)
                        If textingSlidetxt IsNot Nothing Then
                            ExcelSheet.Cells(iRow, iColumn) = textingSlidetxt.Text
                        Else
                            ExcelSheet.Cells(iRow, iColumn) = String.Empty
                        End If
                    Next

                    iRow += 1
                Next

                If lstCellData.Count > 0 Then
                ' These find the bounding box of the buffered cells. For keypads on rows 9 to 11
                ' and questions in columns 6 to 8, the box is 3 by 3.
                Dim iFirstRow As Integer = lstCellData.Min(Function(c) c.Row)
                Dim iLastRow As Integer = lstCellData.Max(Function(c) c.Row)
                Dim iFirstColumn As Integer = lstCellData.Min(Function(c) c.Column)
                Dim iLastColumn As Integer = lstCellData.Max(Function(c) c.Column)

                Dim iTotalRow As Integer = iLastRow - iFirstRow + 1
                Dim iTotalColumn As Integer = iLastColumn - iFirstColumn + 1

                ' VB array bounds are upper indexes, so subtracting 1 gives exactly iTotalRow by
                ' iTotalColumn elements, offset so the first cell maps to index 0,0.
                Dim objValue(iTotalRow - 1, iTotalColumn - 1) As Object
                For Each cd As CellData In lstCellData
                    objValue(cd.Row - iFirstRow, cd.Column - iFirstColumn) = cd.Value
                Next

                ' A single Value2 assignment over the whole range sends every answer in one
                ' interop call instead of one call per cell.
                Dim firstCell As Range = ExcelSheet.Cells(iFirstRow, iFirstColumn)
                Dim lastCell As Range = ExcelSheet.Cells(iLastRow, iLastColumn)
                '' set value of this range
                ExcelSheet.Range(firstCell, lastCell).Value2 = objValue
                End If

            End If

            ' The non-participant layout has only the keypad column before the questions, so
            ' question columns start at 2. This matches the header built when blnIsParticipant is
            ' False.
            If blnIsParticipant = False Then
                'Add all non participant in report
                Dim responseKeypads = New List(Of String)
                ' Keypads here come from the responses, plus texting respondents when texting
                ' slides exist. They are not sorted, unlike the participant branch.
                responseKeypads = Common_Functions.GetAllResponseKeypadList()

                If CommonVariableDeclaration.lstTextingSlide.Count > 0 Then
                    responseKeypads = responseKeypads.Concat(Common_Functions.GetListOfTextingSlideKeypadSerialNumbers).ToList()
                    responseKeypads = responseKeypads.Distinct().ToList()
                End If

                iTotalKeypads = responseKeypads.Count

                For Each kpid As String In responseKeypads
                    ExcelSheet.Cells(iRow, 1) = kpid
                    iColumn = 1
                    For Each q As Question In CommonVariableDeclaration.lstQuestions
                        iColumn = iColumn + 1
                        Dim lstAnswers = Common_Functions.GetAnswerList(q.QuestionOrdinal)
                        Dim quesResp As IEnumerable(Of ResponseSlide) = CommonVariableDeclaration.lstResponseSlide.Where(Function(r As ResponseSlide) r.QuestionOrdinal = q.QuestionOrdinal And r.FilterKeypadSerialNumber.Any(Function(f) f = kpid))

                        ' This branch writes raw answer ordinals only. It ignores
                        ' ShowFullAnswerText and the anonymous setting.
                        Dim answerOrdinals As List(Of Integer) = quesResp.Select(Function(f) f.AnswerOrdinal).ToList()

                        If answerOrdinals IsNot Nothing Then
                            If answerOrdinals.Count = 1 AndAlso lstAnswers(0).AnswerText = "Hand/Voice vote" Then
                                ExcelSheet.Cells(iRow, iColumn) = "Hand/Voice vote"
                            Else
                                ExcelSheet.Cells(iRow, iColumn) = String.Join(",", answerOrdinals)
                            End If
                        Else
                            ExcelSheet.Cells(iRow, iColumn) = String.Empty
                        End If
                    Next

                    For Each ts As TextingSlide In CommonVariableDeclaration.lstTextingSlide
                        iColumn = iColumn + 1
                        Dim textingSlidetxt As TextingResponse = ts.LstOFTextingSlideText.FirstOrDefault(Function(tk As TextingResponse) tk.KeypadSerialNumber = kpid)
                        If textingSlidetxt IsNot Nothing Then
                            ExcelSheet.Cells(iRow, iColumn) = textingSlidetxt.Text
                        Else
                            ExcelSheet.Cells(iRow, iColumn) = String.Empty
                        End If
                    Next
                    iRow += 1
                Next
            End If

            ' The row range runs from the header to the last keypad row. With header 8 and five
            ' keypads this is "8:13", which is centered, and its columns are autofitted.
            ExcelSheet.Range(iHeaderRow & ":" & iTotalKeypads + iHeaderRow).HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenter
            ExcelSheet.Range(iHeaderRow & ":" & iTotalKeypads + iHeaderRow).EntireColumn.AutoFit()

            ShowReport()
        Finally
            ' Screen updating is turned back on only for Xlsx exports.
            If ExportFileFormat.Equals(IExportManager.ExportFileTypeEnumeration.Xlsx) Then
                ExcelSheet.Application.ScreenUpdating = True
            End If

            EndWaitMessage()
            ' The sheet is released after ShowReport, and also on the exception path, because this
            ' is in Finally.
            Common_Functions.ReleaseObject(ExcelSheet)
        End Try
    End Sub

    Public Property ExportPath As String
    Public Property ExportInCSVFormat As Boolean

End Class
