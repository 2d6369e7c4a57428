' Writes the texting report into an Excel worksheet. Each slide in
' CommonVariableDeclaration.lstTextingSlide that has responses gets a numbered title row, followed
' by one row per response with the keypad serial, the response text cut to the configured length
' and, optionally, its timestamp. CreateReport checks that there is data before any sheet is
' created, then names the sheet and the title after the response order. It walks the slides while
' tracking the next free row on each sheet and the number of blocks written, which drives page
' breaks. ShowReport runs only after the slides are written, and the Finally block restores screen
' updating and releases the sheet whether or not an exception escapes.
Imports Microsoft.Office.Interop

''' <summary>
''' ReportFactory creates this class by reflection for the Texting export type, so the class name
''' and its public parameterless constructor must stay as they are.
''' </summary>
Public Class TextingReport
    Inherits TorvaNex.ReportClass

#Region "Properties"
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
#End Region

    ''' <summary>
    ''' Sets only a provisional title; CreateReport replaces it with one that names the response
    ''' order.
    ''' </summary>
    Public Sub New()
        Me.ReportTitle = "Texting Report"
    End Sub

    Public Overrides Sub CreateReport()
        Dim Question_Cnt As Integer
        Dim Row_Cnt As Integer = 0
        Dim textingSlidesFound As Boolean = False
        Dim RptRowNum As Integer = 1
        Dim textingResponsesFound As Boolean = False
        Dim txtPresName As String = Me.PresentationNameString
        Dim lstResponse As List(Of TextingResponse) = Nothing
        Dim TextResponse As String

        Try

            Me.PresentationNameString = Me.PresentationNameString

            TextResponse = String.Empty
            ' A missing or empty slide list, or one whose slides all have zero responses, is
            ' rejected below with NullReferenceException before CreateExcelSheet runs, so in those
            ' cases no sheet is created here and ShowReport is never reached.
            If (Not CommonVariableDeclaration.lstTextingSlide Is Nothing AndAlso CommonVariableDeclaration.lstTextingSlide.Count > 0) Then
                textingSlidesFound = True
                textingResponsesFound = CommonVariableDeclaration.lstTextingSlide.Any(Function(sld) sld.LstOFTextingSlideText.Count > 0)
            End If

            If textingSlidesFound = False Then
                Throw New NullReferenceException("No texting slides found.")
            End If

            If textingResponsesFound = False Then
                Throw New NullReferenceException("No responses found.")
            End If

            Dim responseOrder As String = String.Empty
            ' Any order other than Alpha, including unrecognised values, is treated as
            ' chronological. The chosen word goes into both the report title and the sheet name,
            ' so Alpha gives the sheet name "Texting - Alphabetical".
            Select Case Me.Texting_ResponseOrder
                Case TextingResponseOrder.Alpha
                    responseOrder = "Alphabetical"
                Case Else
                    responseOrder = "Chronological"
            End Select

            Me.ReportTitle = "Texting Report (" & responseOrder & " Order)"

            Dim responseSheetName As String = "Texting - " & responseOrder
            CreateExcelSheet(responseSheetName)

            ' Turning screen updating off avoids redrawing Excel for every cell write; the Finally
            ' block turns it back on, but only for Xlsx exports.
            Me.ExcelSheet.Application.ScreenUpdating = False

            ' Rows are tracked per sheet: Firstsheet_Cnt and SecondSheet_Cnt hold the row where
            ' the next slide block starts on each sheet, and Question_Cnt is the row being written
            ' now, so the first block on sheet 1 begins at row 7.
            Dim FirstSheet As Boolean = True
            Dim Firstsheet_Cnt As Integer = 7
            Dim SecondSheet_Cnt As Integer = 0
            Dim PresentOrder_Value As Boolean = False
            Question_Cnt = 8

            For Each sld In CommonVariableDeclaration.lstTextingSlide

                Dim currentOrder = String.Empty

                ' Null slides and slides without responses are skipped entirely, so they use up
                ' neither a report number nor a page-break count.
                If Not sld Is Nothing Then
                    If sld.LstOFTextingSlideText.Count > 0 Then
                        Select Case Me.Texting_ResponseOrder
                            Case TextingResponseOrder.Alpha
                                currentOrder = "Alphabetical"
                            Case Else
                                currentOrder = "Chronological"
                        End Select

                        ' PresentOrder_Value records which sheet this block goes to, so the row
                        ' reached after the block can be saved into that sheet's counter.
                        If Not currentOrder.Equals(responseOrder) Then
                            PresentOrder_Value = False
                            CreateSecondExcelSheetSlide()

                            SwitchExcelSheet(2)
                            Question_Cnt = SecondSheet_Cnt
                            If FirstSheet Then
                                Me.ExcelSheet.Name = "Texting - " & currentOrder
                                Me.ReportTitle = "Texting Report (" & currentOrder & " Order)"
                                AddTitle()
                                Question_Cnt = 7
                            End If

                            FirstSheet = False
                        Else
                            ' Resumes at the row saved after the previous block on sheet 1, so
                            ' consecutive blocks stack down the sheet.
                            PresentOrder_Value = True
                            Question_Cnt = Firstsheet_Cnt
                            SwitchExcelSheet(1)
                        End If

                        ' Row_Cnt counts the slide blocks written so far and drives the page
                        ' breaks below.
                        Row_Cnt = Row_Cnt + 1

                        If Not sld Is Nothing Then
                            Dim SlideTitle As String = String.Empty
                            Dim Question_Slide As String = String.Empty

                            With Me.ExcelSheet
                                Try
                                    ' A page break goes above this block's header row so each
                                    ' printed page holds a fixed number of blocks. With the
                                    ' HORIZONTAL layout, (Row_Cnt - 1) Mod 2 = 0 breaks before
                                    ' blocks 3, 5, 7 and so on, giving two per page; any other
                                    ' layout uses Mod 3 and breaks before blocks 4, 7, 10, giving
                                    ' three per page.
                                    If (CommonVariableDeclaration.ExcelReportLayout.Equals("HORIZONTAL", StringComparison.CurrentCultureIgnoreCase) = True) Then
                                        If Not Row_Cnt = 1 And ((Row_Cnt - 1) Mod 2 = 0) Then
                                            .HPageBreaks.Add(Me.ExcelSheet.Range("A" & Question_Cnt))
                                        End If
                                    Else
                                        If Not Row_Cnt = 1 And ((Row_Cnt - 1) Mod 3 = 0) Then
                                            .HPageBreaks.Add(Me.ExcelSheet.Range("A" & Question_Cnt))
                                        End If
                                    End If
                                Catch exx As Exception
                                    ' If reading or comparing the layout setting throws, the
                                    ' two-per-page test is tried first and the three-per-page test
                                    ' only when it fails. Breaks then fall before blocks 3, 4, 5,
                                    ' 7, 9, 10 and so on.
                                    If Not Row_Cnt = 1 And ((Row_Cnt - 1) Mod 2 = 0) Then
                                        .HPageBreaks.Add(Me.ExcelSheet.Range("A" & Question_Cnt))
                                    ElseIf Not Row_Cnt = 1 And ((Row_Cnt - 1) Mod 3 = 0) Then
                                        .HPageBreaks.Add(Me.ExcelSheet.Range("A" & Question_Cnt))
                                    End If
                                End Try
                            End With

                            ' The header row puts a bold Keypad ID label in column A and the
                            ' numbered slide title in merged cells B to E, for example "3) " plus
                            ' the title for the third block written. Setting ColumnWidth through
                            ' one cell sets the width of the whole column.
                            With Me.ExcelSheet.Range("A" & Question_Cnt)
                                .Value = "Keypad ID"
                                .Font.Bold = True
                                .ColumnWidth = 18
                            End With

                            SlideTitle = sld.Title
                            Question_Slide = RptRowNum.ToString() & ") "

                            With Me.ExcelSheet.Range("B" & Question_Cnt & ":" & "E" & Question_Cnt)
                                .Merge()
                                .Font.Bold = True
                                .Value = Question_Slide & SlideTitle
                                .HorizontalAlignment = Excel.Constants.xlLeft
                            End With

                            Question_Cnt = Question_Cnt + 1

                            lstResponse = New List(Of TextingResponse)()
                            ' Responses are looked up again by TextingSlideOrdinal. Find returns
                            ' the first slide with that ordinal, so this is sld's own list unless
                            ' an earlier slide shares the same ordinal.
                            lstResponse = CommonVariableDeclaration.lstTextingSlide.Find(Function(rs) rs.TextingSlideOrdinal = sld.TextingSlideOrdinal).LstOFTextingSlideText

                            ' OrderBy is stable, so responses with equal text or equal timestamps
                            ' keep their stored order. ToList makes a sorted copy and leaves the
                            ' slide's own list unchanged.
                            If currentOrder.Equals("Alphabetical") Then
                                lstResponse = lstResponse.OrderBy(Function(f) f.Text).ToList()
                            Else
                                lstResponse = lstResponse.OrderBy(Function(f) f.TextDateTime).ToList()
                            End If

                            With Me.ExcelSheet
                                If Me.Texting_ShowTimeStamp Then
                                    For Res_cnt = 0 To lstResponse.Count - 1
                                        .Range("A" & Question_Cnt).HorizontalAlignment = Excel.Constants.xlCenter
                                        ' The serial is written between literal double-quote
                                        ' characters, so the cell value is text that starts and
                                        ' ends with a quote mark.
                                        .Range("A" & Question_Cnt).Value = """" & lstResponse(Res_cnt).KeypadSerialNumber & """"
                                        .Range("B" & Question_Cnt).HorizontalAlignment = Excel.Constants.xlLeft
                                        .Range("B" & Question_Cnt).ColumnWidth = 30
                                        .Range("B" & Question_Cnt).WrapText = True
                                        TextResponse = lstResponse(Res_cnt).Text
                                        ' Text longer than NumberOfCharacters is cut only when
                                        ' that limit is 20, 60 or 120; any other limit leaves the
                                        ' text whole. With a limit of 60, a 75-character response
                                        ' keeps its first 60 characters.
                                        If TextResponse.Length > NumberOfCharacters Then
                                            Select Case NumberOfCharacters
                                                Case 20
                                                    TextResponse = lstResponse(Res_cnt).Text.Substring(0, 20)
                                                Case 60
                                                    TextResponse = lstResponse(Res_cnt).Text.Substring(0, 60)
                                                Case 120
                                                    TextResponse = lstResponse(Res_cnt).Text.Substring(0, 120)
                                            End Select
                                        End If
                                        .Range("B" & Question_Cnt).Value = TextResponse
                                        .Range("C" & Question_Cnt).HorizontalAlignment = Excel.Constants.xlLeft

                                        .Range("C" & Question_Cnt).ColumnWidth = 30
                                        ' Timestamps go into column C as date values, shown as
                                        ' month/day/year with 24-hour time to the second.
                                        .Range("C" & Question_Cnt).NumberFormat = "MM/dd/yyyy HH:mm:ss"
                                        .Range("C" & Question_Cnt).Value = lstResponse(Res_cnt).TextDateTime

                                        Question_Cnt = Question_Cnt + 1
                                    Next
                                Else
                                    ' Without timestamps, each response row fills only columns A
                                    ' and B, using the same quoting and truncation rules as the
                                    ' timestamp branch.
                                    For Res_cnt = 0 To lstResponse.Count - 1
                                        .Range("A" & Question_Cnt).HorizontalAlignment = Excel.Constants.xlCenter
                                        .Range("A" & Question_Cnt).Value = """" & lstResponse(Res_cnt).KeypadSerialNumber & """"
                                        .Range("B" & Question_Cnt).HorizontalAlignment = Excel.Constants.xlLeft
                                        TextResponse = lstResponse(Res_cnt).Text
                                        If TextResponse.Length > NumberOfCharacters Then
                                            If (NumberOfCharacters.Equals(20)) Then
                                                TextResponse = lstResponse(Res_cnt).Text.Substring(0, 20)
                                            ElseIf (NumberOfCharacters.Equals(60)) Then
                                                TextResponse = lstResponse(Res_cnt).Text.Substring(0, 60)
                                            ElseIf (NumberOfCharacters.Equals(120)) Then
                                                TextResponse = lstResponse(Res_cnt).Text.Substring(0, 120)
                                            End If
                                        End If
                                        .Range("B" & Question_Cnt).Value = TextResponse
                                        .Range("B" & Question_Cnt).ColumnWidth = 30
                                        .Range("B" & Question_Cnt).WrapText = True
                                        Question_Cnt = Question_Cnt + 1
                                    Next
                                End If
                            End With
                        End If

                        ' Advancing three rows leaves three blank rows before the next block. A
                        ' block headed at row 7 with three responses ends at row 10, Question_Cnt
                        ' moves from 11 to 14, and the next block on that sheet starts at row 14.
                        Question_Cnt = Question_Cnt + 3
                        If PresentOrder_Value Then
                            Firstsheet_Cnt = Question_Cnt
                        Else
                            SecondSheet_Cnt = Question_Cnt
                        End If

                        currentOrder = "Chrono"
                        ' RptRowNum gives the next block's number and counts only the slides
                        ' actually written.
                        RptRowNum = RptRowNum + 1
                    End If
                End If

            Next

            ' Any exception above skips ShowReport and propagates after the Finally block has run.
            ShowReport()
        Finally
            ' The sheet is released even when the report fails. Screen updating is restored only
            ' for Xlsx exports that have a sheet.
            If Me.ExportFileFormat.Equals(IExportManager.ExportFileTypeEnumeration.Xlsx) AndAlso Me.ExcelSheet IsNot Nothing Then
                Me.ExcelSheet.Application.ScreenUpdating = True
            End If

            Common_Functions.ReleaseObject(Me.ExcelSheet)
        End Try
    End Sub
End Class
