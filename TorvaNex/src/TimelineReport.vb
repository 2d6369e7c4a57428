' Builds the Timeline report in the inherited Excel worksheet. It writes a bold header row at row
' 8, then one row for each distinct keypad serial number taken from participants and texting
' slides. The header loop and the data loop must move their column counters in the same way,
' because the data cells depend on the header layout. A question whose text is "timeline" spreads
' across one column per second of its video, and each answer lands in the column for its response
' time. Other questions and each texting slide get one column. SetDataLabels is a separate chart
' helper.
Imports Microsoft.Office.Interop

Public Class TimelineReport
    Inherits ReportClass

    Private ExcelSheet1 As Excel.Worksheet = Nothing

    Public Sub New()
        ReportTitle = "Timeline"
    End Sub

    ''' <summary>
    ''' Fills ExcelSheet and then shows it. The Finally block ends the wait message and releases the
    ''' sheet even when an exception is thrown.
    ''' </summary>
    Public Overrides Sub CreateReport()

        Try

            Dim recordCounter As Integer
            Dim recordCounter1 As Integer
            Dim columnCounter As Integer = 1
            Dim videoQuestionCount As Integer = 1

            Dim showKeypadSerialNum As Boolean = True

            ' Stops before any worksheet is created when there are no responses, but the Finally
            ' block still runs.
            If CheckResponseCount() = False Then
                Throw New System.NullReferenceException("No responses found.")
            End If

            Dim sAnswerValue As String = String.Empty


            Dim lstResponses As List(Of ResponseSlide) = Nothing
            Dim lstResponseSpecificDetails As List(Of ResponseSpecificDetail) = Nothing

            ' Descriptor header columns are written only when participants exist; otherwise the
            ' keypad label stands alone in column 1.
            If IsNothing(CommonVariableDeclaration.lstParticipant) = True OrElse CommonVariableDeclaration.lstParticipant.Count < 1 Then
                showKeypadSerialNum = False
            End If

            Dim rowIndex As Integer = 0

            Dim totalVideoQuestionSeconds As UInteger = 0

            CreateExcelSheet() ''builds the Excel Object if it doesn't already exist

            ' Screen updating is off while cells are written one at a time; Finally turns it back
            ' on only for Xlsx export.
            ExcelSheet.Application.ScreenUpdating = False

            ' recordCounter1 keeps the header row so that the formatting range at the end starts
            ' there.
            recordCounter = 8
            recordCounter1 = recordCounter


            columnCounter = 1

            If showKeypadSerialNum = True Then
                ExcelSheet.Cells(recordCounter, 1) = CommonVariableDeclaration.KeypadSNLabel
                columnCounter = 2

                For Each lclDisc As Discriptor In CommonVariableDeclaration.lstDiscriptor
                    ExcelSheet.Cells(recordCounter, columnCounter) = lclDisc.Name
                    columnCounter = columnCounter + 1
                Next
            Else

                ExcelSheet.Cells(recordCounter, columnCounter) = CommonVariableDeclaration.KeypadSNLabel
                columnCounter = columnCounter + 1

            End If

            'DISPLAY QUESTION TEXT IN TIME SEQUENCE
            For Each question As Question In CommonVariableDeclaration.lstQuestions
                If IsNothing(question) = False Then

                    ' For example, a 3-second video gives headers "00:00:01", "00:00:02" and
                    ' "00:00:03" in three columns that follow each other.
                    If question.QuestionText.Equals("timeline", StringComparison.CurrentCultureIgnoreCase) = True Then

                        For vCounter As UInteger = 1 To question.VideoLengthInSeconds
                            ExcelSheet.Cells(recordCounter, columnCounter) = New TimeSpan(0, 0, vCounter).ToString
                            columnCounter = columnCounter + 1

                        Next

                        ' The running number still advances, so the numbered headers that come
                        ' later count timeline questions too.
                        videoQuestionCount = videoQuestionCount + 1

                    Else
                        ExcelSheet.Cells(recordCounter, columnCounter) = videoQuestionCount.ToString & ") " & question.QuestionText
                        videoQuestionCount = videoQuestionCount + 1
                        columnCounter = columnCounter + 1
                    End If
                End If
            Next

            'DISPLAY TEXTING SLIDE TITLES
            For Each tSlide As TextingSlide In CommonVariableDeclaration.lstTextingSlide
                If IsNothing(tSlide) = False Then
                    ' Texting slide titles carry on the numbering after the questions.
                    ExcelSheet.Cells(recordCounter, columnCounter) = videoQuestionCount.ToString & ") " & tSlide.Title
                    videoQuestionCount = videoQuestionCount + 1
                    columnCounter = columnCounter + 1
                End If
            Next

            ExcelSheet.Range("A" & recordCounter).EntireRow.Font.Bold = True     '' 03-08-2017  ' bold first row .. labels

            recordCounter = recordCounter + 1
            Dim totalRowcount As Integer

            Dim keypadSNList As New List(Of String)

            keypadSNList = Common_Functions.GetListOfParticipantKeypadSerialNumbers

            ' Texting keypads are added after the participant keypads.
            keypadSNList = keypadSNList.Concat(Common_Functions.GetListOfTextingSlideKeypadSerialNumbers).ToList

            ' Distinct gives a keypad that both answered and texted a single row.
            keypadSNList = keypadSNList.Distinct().ToList()

            totalRowcount = keypadSNList.Count

            For Each strKeypadSN As String In keypadSNList
                ExcelSheet.Cells(recordCounter, 1) = strKeypadSN

                columnCounter = 2

                For Each disc As Discriptor In CommonVariableDeclaration.lstDiscriptor
                    'DISPLAY DISCRIPTOR VALUE

                    Dim targetRecord As Participant = CommonVariableDeclaration.lstParticipant.FirstOrDefault(Function(p) p.KeypadSerialNumber = strKeypadSN And p.TargetKeyValuePair.Any(Function(k) k.Key.Equals(disc.Name, StringComparison.CurrentCultureIgnoreCase) = True))

                    If Not (targetRecord Is Nothing) Then
                        ExcelSheet.Cells(recordCounter, columnCounter) = targetRecord.TargetKeyValuePair.FirstOrDefault(Function(f) f.Key.Equals(disc.Name, StringComparison.CurrentCultureIgnoreCase) = True).Value
                    Else
                        ExcelSheet.Cells(recordCounter, columnCounter) = String.Empty
                    End If
                    columnCounter += 1
                Next


                ' The timeline offset is rebuilt for each keypad row because the column walk
                ' starts again at the descriptors.
                rowIndex = 0
                totalVideoQuestionSeconds = 0
                For Each question In CommonVariableDeclaration.lstQuestions
                    ' Here columnCounter is the first column of this question.
                    lstResponses = CommonVariableDeclaration.lstResponseSlide.Where(Function(r) r.QuestionOrdinal = question.QuestionOrdinal).ToList()
                    For Each sResponse In lstResponses
                        Dim answerTexts = From ans In CommonVariableDeclaration.lstAnswers
                                          Where ans.AnswerOrdinal = sResponse.AnswerOrdinal AndAlso ans.QuestionOrdinal = question.QuestionOrdinal
                                          Select ans.AnswerText

                        ' When no answer text matches, sAnswerValue keeps the value from the
                        ' previous response or row.
                        If answerTexts.Count > 0 Then
                            sAnswerValue = answerTexts(0)
                        End If

                        ' For example, "Answer 3" becomes "3".
                        sAnswerValue = sAnswerValue.Replace("Answer ", "")
                        sAnswerValue = sAnswerValue.Replace("Answer", "")


                        lstResponseSpecificDetails = sResponse.ResponseSpecificDetails.Where(Function(responseDet) responseDet.KeypadSerialNumber.Equals(strKeypadSN)).Select(Function(responseDet) responseDet).ToList()

                        For Each respDetails As ResponseSpecificDetail In lstResponseSpecificDetails
                            ' ResponseVideoTime is in milliseconds, and seconds minus one gives
                            ' the column offset within the question. For example, with a base
                            ' column of 5 and no earlier timeline, 3000 ms goes to column 7, which
                            ' is under "00:00:03". totalVideoQuestionSeconds adds the extra
                            ' columns taken by earlier timelines.
                            If respDetails.ResponseVideoTime > 0 AndAlso totalVideoQuestionSeconds > 0 Then


                                ExcelSheet.Cells(recordCounter, columnCounter + ((respDetails.ResponseVideoTime / 1000) - 1) + totalVideoQuestionSeconds) = sAnswerValue

                            ElseIf respDetails.ResponseVideoTime > 0 Then

                                ExcelSheet.Cells(recordCounter, columnCounter + ((respDetails.ResponseVideoTime / 1000) - 1)) = sAnswerValue

                            ElseIf totalVideoQuestionSeconds > 0 Then

                                ' A response with no video time goes in the question's first
                                ' column, shifted past earlier timelines.
                                ExcelSheet.Cells(recordCounter, columnCounter + totalVideoQuestionSeconds) = sAnswerValue
                            Else

                                ExcelSheet.Cells(recordCounter, columnCounter) = sAnswerValue

                            End If
                        Next

                    Next

                    ' columnCounter moves only one column per question, so the other length minus
                    ' 1 seconds go into the offset. For example, a 10-second timeline that starts
                    ' at column 5 fills columns 5 to 14. The counter then becomes 6 and the offset
                    ' 9, so the next question lands in column 15, which matches its header.
                    If question.QuestionText.Equals("Timeline", StringComparison.CurrentCultureIgnoreCase) Then
                        rowIndex = rowIndex + 1
                        totalVideoQuestionSeconds = totalVideoQuestionSeconds + (question.VideoLengthInSeconds - 1)

                    End If

                    columnCounter += 1


                Next

                'DISPLAY Quesntion Texting Response 
                For Each tSlide As TextingSlide In CommonVariableDeclaration.lstTextingSlide

                    ' The texting headers follow every time column of the timeline questions.
                    Dim tResponse = tSlide.LstOFTextingSlideText.FirstOrDefault(Function(tk) tk.KeypadSerialNumber = strKeypadSN)

                    If Not (tResponse Is Nothing) Then
                        ' Uses the first text entry from this keypad, shifted by the same offset
                        ' so that it sits under its texting header.
                        ExcelSheet.Cells(recordCounter, columnCounter + totalVideoQuestionSeconds) = tResponse.Text
                    Else
                        ExcelSheet.Cells(recordCounter, columnCounter + totalVideoQuestionSeconds) = String.Empty
                    End If
                    columnCounter = columnCounter + 1
                Next


                recordCounter = recordCounter + 1

            Next

            ' Covers the header row and every data row. Cells are centred and the columns are
            ' sized to fit.
            ExcelSheet.Range(recordCounter1 & ":" & totalRowcount + recordCounter1).HorizontalAlignment = Excel.Constants.xlCenter
            ExcelSheet.Range(recordCounter1 & ":" & totalRowcount + recordCounter1).EntireColumn.AutoFit()

            ShowReport()

        Finally
            If (Me.ExportFileFormat.Equals(IExportManager.ExportFileTypeEnumeration.Xlsx)) Then
                ExcelSheet.Application.ScreenUpdating = True
            End If

            EndWaitMessage()
            ' The sheet is released whether the report succeeded or failed.
            Common_Functions.ReleaseObject(ExcelSheet)
        End Try

    End Sub

    ''' <summary>
    ''' Counts the responses whose AnswerOrdinal is 0. When all of them, or all but one, are zero,
    ''' the labels of the chart's first series move outside the end. For example, 5 responses with 4
    ''' zeros give 4 = 5 - 1, so the labels move. An empty list also meets the condition, since 0 =
    ''' 0.
    ''' </summary>
    Public Sub SetDataLabels(ByRef slideResponseList As List(Of ResponseSlide), ByRef ExcelChart As Excel.Chart)
        Dim NullCount As Integer = 0
        For i = 0 To slideResponseList.Count - 1
            'count the null values in the current series
            If slideResponseList(i).AnswerOrdinal = 0 Then
                NullCount += 1
            End If
        Next
        If (NullCount = slideResponseList.Count OrElse NullCount = slideResponseList.Count - 1) Then
            'set data labels for the current series to be outside and end
            ExcelChart.SeriesCollection(1).DataLabels.Position = Graph.XlDataLabelPosition.xlLabelPositionOutsideEnd
        End If
    End Sub


End Class
