' Builds an Excel sheet of graded results from the inherited report lists. It writes one header
' row, then one row per participant holding descriptor values, each question's chosen answer
' ordinals, blank texting slide cells and optional totals. CreateReport validates input, opens the
' sheet with CreateExcelSheet, writes headers on row 8 and data from row 9, then calls ShowReport.
' In the data loop, the column counter advances in the same order as the header loop so that each
' value lands under its heading. Screen updating is off while cells are written and is restored in
' the Finally block before the sheet is released.
Imports TorvaNex.Common_Functions
Imports TorvaNex.IExportManager.ExportFileTypeEnumeration
Public Class GradedReport
    Inherits ReportClass

    Public Sub New()
        ReportTitle = "Graded Results"
    End Sub

    Private _exportPath As String
    Public Property ExportPath() As String
        Get
            Return _exportPath
        End Get
        Set(ByVal value As String)
            _exportPath = value
        End Set
    End Property

    Private _exportInCSVFormat As Boolean
    Public Property ExportInCSVFormat() As Boolean
        Get
            Return _exportInCSVFormat
        End Get
        Set(ByVal value As Boolean)
            _exportInCSVFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Fills the sheet in one pass. Any exception is rethrown to the caller, and the Finally block
    ''' still restores screen updating and releases the sheet.
    ''' </summary>
    Public Overrides Sub CreateReport()
        Dim row As Integer
        Dim col As Integer
        Dim AnswerColStart As Integer
        Dim AnswerColEnd As Integer
        Dim TotalCorrectAnswers As Integer
        Dim keypadSerialNumber As String
        Dim colQuestion As Integer
        Dim totalAnswers As Integer
        Dim TotalCorrectAnswerCount As Integer
        Dim TotalEarnedPoints As Integer
        Dim i As Integer = 1
        Dim displayTotalAnswers As Boolean = True
        Dim questionOrdinal As Integer = 1
        Try
            ' Both checks run before any Excel object is created, so missing data fails without
            ' opening a sheet.
            If Not CheckResponseCount() Then
                Throw New NullReferenceException("No responses found.")
            End If

            If (IsNothing(lstParticipant) OrElse lstParticipant.Count < 1) Then
                Throw New NullReferenceException("No participants found.")
            End If


            ' ExcelSheet is used from here on, so this call must come before any cell is written.
            CreateExcelSheet()
            ' Set the screenupdating to false to speed up exporting
            ExcelSheet.Application.ScreenUpdating = False

            '----------Table Columns Start, Mandatory columns----------------
            'I.E,Keypad S/N | Name ..........
            row = 8
            col = 1
            ' i is set to 1 above, so column 1 always gets the keypad label and descriptor
            ' headings start at column 2.
            If i <> 0 Then
                '-----Keypad S./N Column reserved----------
                ExcelSheet.Cells(row, 1) = KeypadSNLabel
                colQuestion = 2
                For Each descrp In lstDiscriptor
                    ExcelSheet.Cells(row, colQuestion) = descrp.Name.ToString
                    colQuestion += 1
                Next
            End If

            'add Questions
            For Each Question As Question In lstQuestions
                If Question IsNot Nothing Then
                    ExcelSheet.Cells(row, colQuestion) = CStr(Question.QuestionOrdinal) & ") " & Question.QuestionText
                    colQuestion += 1
                    questionOrdinal += 1
                End If
            Next

            For Each Slide As TextingSlide In lstTextingSlide
                If Slide IsNot Nothing Then
                    ' Texting slides continue the question numbering: with three non-null
                    ' questions, questionOrdinal is 4 here, so the first slide is headed "4)
                    ' Title".
                    ExcelSheet.Cells(row, colQuestion) = CStr(questionOrdinal) & ") " & Slide.Title
                    questionOrdinal += 1
                    colQuestion += 1
                End If
            Next


            ' Counts the answers marked correct across the whole answer list. This is the
            ' denominator for every participant's percentage.
            TotalCorrectAnswers = lstAnswers.Where(Function(ans) ans.IsCorrectAnswer).Count
            ' With no answers, the three summary columns are left out of both the header and the
            ' data rows.
            If lstAnswers.Count < 1 Then
                displayTotalAnswers = False
            End If
            If displayTotalAnswers = True Then


                ExcelSheet.Cells(row, colQuestion) = "Total answers"
                colQuestion += 1
                ExcelSheet.Cells(row, colQuestion) = "% Correct"
                colQuestion += 1
                ExcelSheet.Cells(row, colQuestion) = "Points"
            End If

            ExcelSheet.Range("A" & row).EntireRow.Font.Bold = True
            ExcelSheet.Range("A" & row).EntireRow.HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenter
            ExcelSheet.Range(row & ":" & colQuestion).EntireColumn.AutoFit()
            '----------Table Columns End ----------------
            row = row + 1

            '--------record data starts------------------
            For Each par As Participant In lstParticipant
                ExcelSheet.Cells(row, 1) = par.KeypadSerialNumber
                Dim targetAnswers As New List(Of Answer)
                ' Starts out holding the participant's correct count as text, which is later
                ' replaced by the formatted percentage.
                Dim totalAnswerValue As String = 0

                Dim totalCorrectAnswerValue As Integer = 0
                Dim totalEarnedPointValue As Integer = 0

                targetAnswers = GetDistinctAnswerListByKeypadSerialNumber(par.KeypadSerialNumber)
                Dim correctAnswers = targetAnswers.Where(Function(ans) ans.IsCorrectAnswer)
                totalAnswerValue = CStr(correctAnswers.Count)
                totalEarnedPointValue = correctAnswers.Sum(Function(ans) ans.AnswerPoints)
                If totalAnswerValue > 0 Then
                    ' For example, 3 correct answers out of TotalCorrectAnswers = 4 gives 75%,
                    ' shown with DecimalPlaceSetting decimal places.
                    totalAnswerValue = FormatPercent(totalAnswerValue / TotalCorrectAnswers, DecimalPlaceSetting)
                Else
                    totalAnswerValue = "0%"
                End If
                col = 1
                For Each Descrp In lstDiscriptor
                    col = col + 1
                    ' Finds the participant with this serial number whose key/value pairs include
                    ' the descriptor name, matched without regard to case. If none matches, the
                    ' cell is left empty.
                    Dim targetParticipant As Participant = lstParticipant.FirstOrDefault(Function(p) p.KeypadSerialNumber = par.KeypadSerialNumber And p.TargetKeyValuePair.Any(Function(k) k.Key.Equals(Descrp.Name, StringComparison.CurrentCultureIgnoreCase)))
                    keypadSerialNumber = If(targetParticipant Is Nothing,
                                            String.Empty,
                                            targetParticipant.TargetKeyValuePair.FirstOrDefault(Function(kp) kp.Key.Equals(Descrp.Name, StringComparison.CurrentCultureIgnoreCase)).Value)
                    ExcelSheet.Cells(row, col) = keypadSerialNumber

                Next

                For Each Question As Question In lstQuestions
                    col = col + 1
                    ' Keeps responses to this question whose filter list contains the
                    ' participant's serial number.
                    Dim lstQuestionResponse = lstResponseSlide.Where(Function(r) r.QuestionOrdinal = Question.QuestionOrdinal And r.FilterKeypadSerialNumber.Any(Function(f) f = par.KeypadSerialNumber)).ToList

                    Dim lstAnswerResponse As New List(Of String)
                    For Each r In lstQuestionResponse
                        For Each k In r.FilterKeypadSerialNumber
                            If k = par.KeypadSerialNumber Then
                                ' Adds one for every response this participant gave, correct or
                                ' not. The sum is written under "Total answers".
                                totalCorrectAnswerValue += 1
                                Dim answer = lstAnswers.FirstOrDefault(Function(ans) ans.AnswerOrdinal = r.AnswerOrdinal And ans.QuestionOrdinal = Question.QuestionOrdinal)
                                ' Each response contributes its answer ordinal, plus " c" when the
                                ' matching answer is marked correct, so the cell reads like "2
                                ' c,4".
                                lstAnswerResponse.Add(CStr(r.AnswerOrdinal) & If(answer IsNot Nothing AndAlso answer.IsCorrectAnswer = True, " c", ""))
                            End If
                        Next
                    Next
                    If lstAnswerResponse IsNot Nothing Then
                        ExcelSheet.Cells(row, col) = String.Join(",", lstAnswerResponse)
                    Else
                        ExcelSheet.Cells(row, col) = String.Empty
                    End If

                Next

                ' Texting slide cells are written blank so that the summary columns after them
                ' still line up with their headers.
                For Each Question As TextingSlide In lstTextingSlide
                    col = col + 1
                    ExcelSheet.Cells(row, col) = String.Empty
                Next

                If displayTotalAnswers = True Then
                    ' col now points at the last slide column, so these three cells fall under
                    ' "Total answers", "% Correct" and "Points".
                    ExcelSheet.Cells(row, col + 1) = totalCorrectAnswerValue
                    ExcelSheet.Cells(row, col + 2) = totalAnswerValue
                    ExcelSheet.Cells(row, col + 3) = totalEarnedPointValue
                End If
                ExcelSheet.Range("A" & row).EntireRow.AutoFit()
                ExcelSheet.Range("A" & row).EntireRow.HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenter
                row = row + 1
            Next
            ShowReport()

        Catch ex As Exception
            Throw ex
        Finally
            'Set Application.Screenupdating to true
            If ExportFileFormat.Equals(Xlsx) Then
                If Not (ExcelSheet Is Nothing) Then
                    ExcelSheet.Application.ScreenUpdating = True
                End If
            End If
            ReleaseObject(ExcelSheet)
        End Try

    End Sub


End Class
