' Moves voting topics between the app's session model and files. JSON holds a whole
' TownVoteSessionViewModel, which Export writes and Import reads back, while Excel, driven through
' COM, gives a printable sheet (PrintTopicsList) that ImportExcelTopics can read again. Both Excel
' methods share one layout: session name in A1, headers in row 3, then one topic per row from row
' 4, with text, voting rule and grid type in columns 2 to 4. Both also use the ExcelApplication
' field, but only the import quits and releases it. Every failure goes through HandleException,
' and only Export rethrows.
Imports ElectionAppControlLibrary.ElectionAppUserControl
Imports Microsoft.Office.Interop
Imports PollModels.Models
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Windows.Input
Imports Newtonsoft.Json

Public Class TopicListImportExportManager
    ''' <summary>
    ''' Used by HandleException; each entry is tagged with this class name.
    ''' </summary>
    Dim _Loger As New LoggingLibrary.Logging("TopicListImportExportManager")
    Private Const USER_DEFINED_PASSING_PERCENTAGE_VALUE As Decimal = -9999D
    ''' <summary>
    ''' Returns the deserialized session, or Nothing when the file is missing or its JSON cannot be
    ''' read; the error is logged, not rethrown, so callers must check for Nothing.
    ''' </summary>
    Public Function Import(fileName As String) As TownVoteSessionViewModel

        Dim result As TownVoteSessionViewModel = Nothing
        Try
            If Not File.Exists(fileName) Then
                Throw New Exception("File does not exist [" & fileName & "].")
            End If

            Return JsonConvert.DeserializeObject(Of TownVoteSessionViewModel)(File.ReadAllText(fileName))

        Catch ex As Exception
            HandleException(ex, "TopicListImportExportManager.Import")
        End Try

        Return result
    End Function
    ''' <summary>
    ''' Has no declared return type, so the result is typed Object; on any failure the catch falls
    ''' through and Nothing is returned.
    ''' </summary>
    Public Function ImportExcelTopics(fileName As String)
        Try
            Dim forumResults As New TownVoteSessionViewModel
            forumResults.VotingQuestions = New List(Of GeneralElectionQuestion)
            ' These row values live outside the loop, so an empty cell keeps whatever the previous
            ' row held; only the topic text is guarded against this by the check before Add.
            Dim questionTopic As String
            Dim questionRule As String = ""
            Dim questionGridType As String = ""
            ' The default of 51 and SessionRule apply only until the first row sets them.
            Dim legacyCustomRulePercentage As Decimal = 51D
            Dim topicQuestionVoteRule As VotingRuleEnum = VotingRuleEnum.SessionRule
            Dim topicGridType As ElectionAppEnums.VotingGridTypeEnum = ElectionAppEnums.VotingGridTypeEnum.NoGrid

            ExcelApplication = New Excel.Application
            Dim xlWorkBook As Excel.Workbook
            Dim xlWorkSheet As Excel.Worksheet
            Dim range As Excel.Range

            xlWorkBook = ExcelApplication.Workbooks.Open(fileName)
            xlWorkSheet = xlWorkBook.Worksheets(1)
            range = xlWorkSheet.Cells(1, 1)
            ' A1 must hold the session name; if it is empty, Value is Nothing and ToString throws,
            ' which aborts the whole import.
            forumResults.SessionName = range.Value.ToString
            ' Data starts at row 4, below the title and header rows written by PrintTopicsList;
            ' the used-range row count serves as the last row index.
            For i As Integer = 4 To xlWorkSheet.UsedRange.Rows.Count

                Dim TopicTextRange As Excel.Range = xlWorkSheet.Cells(i, 2)
                Dim TopicIdRange As Excel.Range = xlWorkSheet.Cells(i, 3)
                Dim TopicGridRange As Excel.Range = xlWorkSheet.Cells(i, 4)
                If TopicTextRange.Value IsNot Nothing Then
                    questionTopic = TopicTextRange.Value.ToString
                End If
                If TopicIdRange.Value IsNot Nothing Then
                    questionRule = TopicIdRange.Value.ToString
                End If
                If TopicGridRange.Value IsNot Nothing Then
                    questionGridType = TopicGridRange.Value.ToString
                End If
                Try

                    If questionRule = "Simple Majority" Then
                        topicQuestionVoteRule = VotingRuleEnum.SimpleMajority
                        legacyCustomRulePercentage = 51D
                    ElseIf questionRule = "2/3 Majority" Then
                        topicQuestionVoteRule = VotingRuleEnum.TwoByThreeMajority
                        ' The pass string becomes "66.666666666666666666666666667%" when built
                        ' below.
                        legacyCustomRulePercentage = 66.666666666666666666666666667D
                    ElseIf questionRule = "Session Rule" Then
                        topicQuestionVoteRule = VotingRuleEnum.SessionRule
                        legacyCustomRulePercentage = 51D
                    Else
                        ' Split with no delimiter splits on spaces, so "75% Majority" gives "75%"
                        ' and "Majority", and the text before the last "%" yields 75. A one-word
                        ' rule such as "Unanimous" has no second element, throws, and becomes
                        ' "Invalid Voting Rule"; a second word other than "Majority" leaves the
                        ' rule from the previous row in place.
                        Dim strArray = Split(questionRule)
                        If strArray(1) = "Majority" Then
                            topicQuestionVoteRule = VotingRuleEnum.Custom
                            legacyCustomRulePercentage = CDec(questionRule.Substring(0, questionRule.LastIndexOf("%")))
                        End If
                    End If
                Catch ex As Exception
                    Throw New Exception("Invalid Voting Rule")
                End Try

                ' ParticipantGroupsGrid is accepted but stored as NoGrid. An unknown value throws,
                ' so an empty grid cell on the first data row ends the import, while on later rows
                ' it reuses the previous row's type.
                If questionGridType = "ParticipantsGrid" Then
                    topicGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid
                ElseIf questionGridType = "AnswersGrid" Then
                    topicGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid
                ElseIf questionGridType = "NoGrid" Then
                    topicGridType = ElectionAppEnums.VotingGridTypeEnum.NoGrid
                ElseIf questionGridType = "ParticipantGroupsGrid" Then
                    topicGridType = ElectionAppEnums.VotingGridTypeEnum.NoGrid
                Else
                    Throw New Exception("Invalid Grid Type")
                End If

                ' The check on the current cell keeps a blank row from adding the previous row's
                ' text a second time; blank rows still pass through the rule and grid checks
                ' above.
                If Not String.IsNullOrEmpty(questionTopic) And TopicTextRange.Value IsNot Nothing Then

                    'Deal with new agenda importing
                    forumResults.VotingQuestions.Add(New GeneralElectionQuestion With {.Title = questionTopic, .VotingGridType = topicGridType,
                                                                                       .VotingRule = New VotingRule With {.DefinedPassPercentag = legacyCustomRulePercentage,
                                                                                                                          .DefinedPassPercentageString = legacyCustomRulePercentage.ToString & "%",
                                                                                                                          .IgnoreNonVoters = True,
                                                                                                                          .Rule = topicQuestionVoteRule},
                                                                                       .Answers = New List(Of ElectionAnswer), .MultiVoteSettings = New MultiVoteSettings,
                                                                                       .GridSettings = New QuestionGridSettings, .NoGridLayout = New List(Of String)})
                End If


            Next
            If xlWorkSheet IsNot Nothing Then
                ' Released only when the runtime type is a raw COM wrapper.
                If xlWorkSheet.GetType().ToString.ToLower = "system.__comobject" Then
                    Marshal.ReleaseComObject(xlWorkSheet)
                End If
                xlWorkSheet = Nothing
            End If

            Return forumResults
        Catch ex As Exception
            HandleException(ex, "TopicListImportExportManager.ImportExcelTopics")

        Finally
            ' Runs on both success and failure. DisplayAlerts is switched off first so that Quit
            ' does not stop on a prompt about the open workbook, and the field is cleared so a
            ' later call starts a new instance.
            If ExcelApplication IsNot Nothing Then
                ExcelApplication.DisplayAlerts = False
                ExcelApplication.Quit()
                If Marshal.IsComObject(ExcelApplication) Then Marshal.ReleaseComObject(ExcelApplication)
                ExcelApplication = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Builds one text from the context line and each exception down the InnerException chain. That
    ''' text is shown only when IsFatal is set, which no caller in this class does, so normally the
    ''' error is only logged. Because this is an Async Sub, callers continue at once without waiting
    ''' for the log write.
    ''' </summary>
    Private Async Sub HandleException(TargetException As Exception, ContextMessage As String, Optional IsFatal As Boolean = False)


        Dim Message As String = ContextMessage & vbCrLf
        Dim tempTargetException As Exception = TargetException
        Do Until tempTargetException Is Nothing
            Message = Message & tempTargetException.Message & vbCrLf
            tempTargetException = tempTargetException.InnerException
        Loop
        Try
            ' Clears any WPF wait cursor; a failure here is ignored so the error can still be
            ' logged.
            Mouse.OverrideCursor = Nothing
        Catch ex As Exception
            'wtf
        End Try
        If IsFatal Then
            MsgBox(Message)
        End If
        ' Writes to the log on a thread-pool thread, passing the original exception rather than
        ' the built message.
        Await Task.Run(Sub()
                           _Loger.LogException(ContextMessage, TargetException)
                       End Sub)

    End Sub
    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Private Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
    End Function
    ''' <summary>
    ''' Writes one JSON document; the StreamWriter opened with False replaces any earlier content of
    ''' the file. Errors are logged and then rethrown to the caller.
    ''' </summary>
    Public Sub Export(topics As List(Of ElectionQuestion), sessionName As String, fileName As String, AppendToExistingFile As Boolean)

        Try
            ' With AppendToExistingFile True, the new topics are added to the existing document's
            ' topics, since Import reads the whole file as a single document.
            Dim exportModel As New TownVoteSessionViewModel With {.VotingQuestions = ConvertElectionQuestionstoGeneralQuestion(topics), .SessionName = sessionName}
            If AppendToExistingFile AndAlso File.Exists(fileName) Then
                ' A file that cannot be parsed throws here and aborts the export; a file that
                ' parses without a question list is simply overwritten.
                Dim existing = JsonConvert.DeserializeObject(Of TownVoteSessionViewModel)(File.ReadAllText(fileName))
                If existing IsNot Nothing AndAlso existing.VotingQuestions IsNot Nothing Then
                    existing.VotingQuestions.AddRange(exportModel.VotingQuestions)
                    exportModel.VotingQuestions = existing.VotingQuestions
                End If
            End If
            Using tw As New StreamWriter(fileName, False)
                Dim serialized = JsonConvert.SerializeObject(exportModel)
                tw.WriteLine(serialized)
            End Using
        Catch ex As Exception
            HandleException(ex, "TopicListImportExportManager.Export")
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Holds the running Excel instance for whichever of the two Excel methods is active.
    ''' </summary>
    Private WithEvents ExcelApplication As Excel.Application = Nothing
    ''' <summary>
    ''' Opens a new Excel instance and asks the user for a save path. It fills a "Topics List"
    ''' sheet, saves it as .xlsx and opens a print preview, then leaves Excel running and visible.
    ''' </summary>
    Public Sub PrintTopicsList(topics As List(Of ElectionQuestion), sessionName As String, fileName As String, orientation As String)

        Try
            ExcelApplication = New Excel.Application
            ExcelApplication.WindowState = Excel.XlWindowState.xlNormal

            BringExcelToFront()
            ' Excel returns the text "False" when the user cancels the dialog, so both that value
            ' and an empty one skip all the work.
            Dim xlFileName As String = ExcelApplication.GetSaveAsFilename(sessionName, "Excel Files (*.xlsx), *.xlsx")
            If Not String.IsNullOrEmpty(xlFileName) And xlFileName <> "False" Then
                ExcelApplication.Workbooks.Add()
                Dim PrintSheet = ExcelApplication.Worksheets(1)
                PrintSheet.Name = "Topics List"

                'hide any other worksheets
                If ExcelApplication.Sheets.Count > 1 Then
                    For i As Integer = 2 To ExcelApplication.Sheets.Count
                        ExcelApplication.Worksheets(i).Visible = Excel.XlSheetVisibility.xlSheetHidden
                    Next
                End If
                ' Only the exact value "portrait" gives portrait; any other text, including other
                ' casing, gives landscape.
                PrintSheet.PageSetup.Orientation = If(orientation = "portrait", Excel.XlPageOrientation.xlPortrait, Excel.XlPageOrientation.xlLandscape)

                With PrintSheet
                    .Range("A1:E1").Merge()
                    .Range("A1").Font.Bold = True
                    .Range("A1").HorizontalAlignment = Excel.Constants.xlCenter
                    .Range("A1").Value = sessionName

                End With
                ' Same header row and columns that ImportExcelTopics reads back, with data
                ' starting in row 4.
                PrintSheet.Cells(3, 1) = "index"
                PrintSheet.Cells(3, 2) = "Topic Text"
                PrintSheet.Cells(3, 3) = "Voting Rule"
                PrintSheet.Cells(3, 4) = "Grid Type"


                Dim startRow As Integer = 4
                Dim ColNum As Integer = 1
                Dim ListIndex As Integer = 1
                For Each topic In topics
                    ColNum = 1
                    PrintSheet.Cells(startRow, ColNum) = ListIndex.ToString
                    ColNum += 1
                    PrintSheet.Cells(startRow, ColNum) = topic.Title
                    ColNum += 1
                    ' The rule and grid are written through ToString, so a later import succeeds
                    ' only if these strings match the names that ImportExcelTopics expects.
                    PrintSheet.Cells(startRow, ColNum) = topic.VotingRule.ToString
                    ColNum += 1
                    PrintSheet.Cells(startRow, ColNum) = topic.VotingGridType.ToString
                    startRow += 1
                    ListIndex += 1
                Next

                PrintSheet.Columns.AutoFit()
                PrintSheet.Application.ScreenUpdating = True
                ExcelApplication.Visible = True

                ' Saved before the preview, so the file exists even if the preview is cancelled.
                ExcelApplication.ActiveWorkbook.SaveAs(xlFileName, Excel.XlFileFormat.xlOpenXMLWorkbook)


                PrintSheet.PrintPreview()

                If PrintSheet IsNot Nothing Then
                    If PrintSheet.GetType().ToString.ToLower = "system.__comobject" Then
                        Marshal.ReleaseComObject(PrintSheet)
                    End If
                    PrintSheet = Nothing
                End If

            End If
        Catch ex As Exception
            ' Errors here are logged under the Export context and swallowed.
            HandleException(ex, "TopicListImportExportManager.Export")
        End Try

    End Sub


    Private Sub BringExcelToFront()
        ' Finds any top-level window with class name XLMAIN, which need not be the instance just
        ' created; if none is found, nothing happens.
        Dim excelHandle As IntPtr = FindWindow("XLMAIN", Nothing)
        If excelHandle <> IntPtr.Zero Then
            SetForegroundWindow(excelHandle)
        End If
    End Sub
    ''' <summary>
    ''' VotingRule goes through Clone before ValidateCustomPassPercentageValue is turned off.
    ''' Answers are copied through JSON, so IsWinner is reset on the copy only; GridSettings,
    ''' MultiVoteSettings and NoGridLayout are assigned directly.
    ''' </summary>
    Private Function ConvertElectionQuestionstoGeneralQuestion(topics As List(Of ElectionQuestion)) As List(Of GeneralElectionQuestion)
        ' Output keeps the input order, one GeneralElectionQuestion per topic; a topic without a
        ' VotingRule throws at Clone and stops the conversion.
        Dim Result As New List(Of GeneralElectionQuestion)
        Dim tempQuestion As GeneralElectionQuestion
        For Each topic In topics
            tempQuestion = New GeneralElectionQuestion
            tempQuestion.Answers = JsonConvert.DeserializeObject(Of List(Of ElectionAnswer))(JsonConvert.SerializeObject(topic.Answers))
            tempQuestion.GridSettings = topic.GridSettings
            tempQuestion.MultiVoteSettings = topic.MultiVoteSettings
            tempQuestion.NoGridLayout = topic.NoGridLayout
            tempQuestion.VotingGridType = topic.VotingGridType
            tempQuestion.VotingRule = topic.VotingRule.Clone
            tempQuestion.Title = topic.Title
            tempQuestion.VotingRule.ValidateCustomPassPercentageValue = False
            tempQuestion.Answers.ForEach(Sub(answer)
                                             answer.IsWinner = False
                                         End Sub)
            Result.Add(tempQuestion)
        Next
        Return Result
    End Function
End Class
