' Drives local report export for the polling sessions selected in the main window. OnChooseReport
' loads the first selected session into PollingSessionToExport, builds ExportQuestions from its
' polls and opens the report popup; in step-by-step mode it instead exports graded results
' straight to landscape Excel for every selected poll. Picking a report tab sets
' ReportTypeToExport and binds the question combo boxes. OnCreateReport runs GenerateReport on a
' pool thread and shows a spinner that a continuation hides. ExportLocalReport configures
' MyExportManager, fills it through a per-type SetupExportManagerData routine, and calls Export
' only when that setup reports the data is ready.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports TorvaNex
Imports ClassConverter
Imports OfficeLibrary
Imports PollDataStore
Imports PollModels
Imports PollServiceLibrary
Imports System.Windows.Threading


Partial Public Class MainWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Not assigned in this code; it must hold an instance before ExportLocalReport runs, and each
    ''' export re-initialises it with Initialize.
    ''' </summary>
    Private MyExportManager As ExportManager

    ''' <summary>
    ''' Replaced by each ResultsByQuestion setup with the participants of the session being
    ''' exported.
    ''' </summary>
    Private UniqueParticipants As List(Of PollModels.Participant)

    ''' <summary>
    ''' The same collection instances stay bound to the Timeline and Demographic combo boxes;
    ''' LoadExportQuestions clears and refills them rather than replacing them.
    ''' </summary>
    Private TimelineExportQuestions As New ObservableCollection(Of ExportQuestion)

    Private DemographicExportQuestions As New ObservableCollection(Of ExportQuestion)

    Private Const OFFICE_MISSING_MSG As String = "Please make sure Office is installed on this system or contact your system administrator."


#Region "Upload Polling Session Collection"

    ''' <summary>
    ''' Counts the active sessions that are pending upload; if the lookup throws, the error goes to
    ''' HandleException and 0 is returned.
    ''' </summary>
    Private Function CountUploadPollingSessions() As Integer
        Dim SessionCount As Integer = 0
        Try
            Dim UploadSessionHeaders As New BindingList(Of SessionHeader)
            SessionCount = MyLocalPollService.GetSessionHeaders(CommonComponents.MyLocalCredential, Session.SessionTypeEnumeration.PendingUpload, Session.SessionState.Active).Count
        Catch ex As Exception
            HandleException("MainWindow.CountUploadPollingSessions", ex)
        End Try
        Return SessionCount
    End Function

#End Region


#Region "Reports"
    ''' <summary>
    ''' REPORTS on the Active polls tab: the report of the polls selected there.
    ''' </summary>
    Private Sub btnReportsActive_Click(sender As Object, e As RoutedEventArgs)
        OnChooseReport()
    End Sub

#Region "OnChooseReport"

    ''' <summary>
    '''     Choose report handler.
    ''' </summary>
    ''' <remarks>User choose report to be generated</remarks>
    Private Sub OnChooseReport()
        ' Needs at least one selected poll. The popup path uses only SelectedItems(0); the
        ' step-by-step path loops over every selected item.
        Try

            ' Make sure popup is closed
            HidePopup()

            If PollsListViewerControl.SelectedItems Is Nothing OrElse
               PollsListViewerControl.SelectedItems.Count = 0 Then
                ShowToastMessage("Please select a poll from the list.", "Alert", 3000)
                Return
            End If

            ' Set easy step by step view like.. Just export without any popup for config otherwise....
            If _MainWindowViewModelObj.ShowStepByStepView Then

                ' Step-by-step mode skips the config popup entirely, so report type, file type and
                ' orientation are fixed here: graded results, Excel, landscape.
                ReportTypeToExport = IExportManager.ExportTypeEnumeration.GradedResults

                Dim exportFileTypeObj As New ExportFileType(IExportManager.ExportFileTypeEnumeration.Excel)
                Dim exportFileOrientationObj As New ExportFileOrientation(IExportManager.ExportFileOrientationEnumeration.Landscape)

                For Each myitem As ListViewerControl.ListItemViewModel In PollsListViewerControl.SelectedItems
                    ' PollingSessionToExport is overwritten on each pass, so after the loop it
                    ' holds the last selected session.
                    PollingSessionToExport = MyLocalPollService.GetPollingSession(CommonComponents.MyLocalCredential, myitem.ID)
                    ExportLocalReport(PollingSessionToExport, ReportTypeToExport, exportFileTypeObj.ID, exportFileOrientationObj.ID)
                Next
                Return
            End If

            Dim MySessionItem As ListViewerControl.ListItemViewModel

            MySessionItem = PollsListViewerControl.SelectedItems(0)

            PollingSessionToExport = MyLocalPollService.GetPollingSession(CommonComponents.MyLocalCredential, MySessionItem.ID)
            ' ExportQuestions must be loaded before any report tab is selected, because
            ' OnReportTypeTabItemSelected binds the compare and filter combo boxes to it.
            ExportQuestions = LoadExportQuestions()
            ' Resetting to the first tab makes the popup open on a known report type for each
            ' session.
            ReportTypeTabControl.SelectedIndex = 0
            ShowLongOperationPopup(DorravoCloudVoteEnums.LongOperationType.LocalReports)

        Catch ex As Exception
            HandleException("MainWindow.InitializeExportFileOrientationList", ex)
        End Try
    End Sub

#End Region

#Region "OnReportTypeTabItemSelected"

    ''' <summary>
    ''' Maps the selected tab's Tag string to ReportTypeToExport; a Tag not listed here leaves the
    ''' previous report type unchanged.
    ''' </summary>
    Private Sub OnReportTypeTabItemSelected()
        Try

            Select Case ReportTypeTabControl.SelectedItem.Tag

                Case "AllData"
                    ReportTypeToExport = IExportManager.ExportTypeEnumeration.AllData

                Case "CompareResponses"
                    ReportTypeToExport = IExportManager.ExportTypeEnumeration.CompareResponses
                    ' Both comparison combo boxes share one question list, so the same question
                    ' can be chosen in each.
                    CompareResponsesQ1ComboBox.ItemsSource = ExportQuestions
                    CompareResponsesQ2ComboBox.ItemsSource = ExportQuestions

                Case "DataFiltering"
                    ReportTypeToExport = IExportManager.ExportTypeEnumeration.DataFiltering
                    DataFilteringQuestionComboBox.ItemsSource = ExportQuestions

                Case "GradedResults"
                    ReportTypeToExport = IExportManager.ExportTypeEnumeration.GradedResults

                Case "ResultsByQuestion"
                    ReportTypeToExport = IExportManager.ExportTypeEnumeration.ResultsByQuestion

                Case "Texting"
                    ReportTypeToExport = IExportManager.ExportTypeEnumeration.Texting

                Case "Timeline"
                    ReportTypeToExport = IExportManager.ExportTypeEnumeration.Timeline

                Case "Voting"
                    ReportTypeToExport = IExportManager.ExportTypeEnumeration.Voting
                    ' Only Voting and Custom touch DisableReportTypeDropdown; the other tabs leave
                    ' it as the last of these two set it.
                    _MainWindowViewModelObj.ExportSettings.DisableReportTypeDropdown = False

                Case "Custom"
                    ReportTypeToExport = IExportManager.ExportTypeEnumeration.Custom
                    ' Custom forces the file type to the first entry and locks the dropdown, so a
                    ' custom report always uses that file type until Voting unlocks it.
                    _MainWindowViewModelObj.ExportSettings.ExportFileTypeSelectedIndex = 0
                    _MainWindowViewModelObj.ExportSettings.DisableReportTypeDropdown = True

            End Select ' Report Selector

        Catch ex As Exception
            HandleException("MainWindow.OnReportTypeTabItemSelected", ex)
        End Try
    End Sub

#End Region

#Region "Export File Type Handler"

    Private Sub OnSelectExportFileType()

    End Sub

#End Region

#Region "Export File Orientation Handler"

    Private Sub OnSelectExportFileOrientation()

    End Sub

#End Region

#Region "Export File Question Handler"

    ''' <summary>
    ''' Builds one ExportQuestion per poll of PollingSessionToExport, which must already be loaded.
    ''' The same object is also added to the timeline or demographic list when its slide has that
    ''' type.
    ''' </summary>
    Private Function LoadExportQuestions() As BindingList(Of ExportQuestion)
        Dim MyExportQuestions As New BindingList(Of ExportQuestion)
        Dim MyExportQuestion As ExportQuestion
        Try
            ' Cleared first so that reopening reports for another session does not keep questions
            ' from the previous one.
            TimelineExportQuestions.Clear()
            DemographicExportQuestions.Clear()

            For Each MyPoll As Poll In PollingSessionToExport.Polls
                MyExportQuestion = New ExportQuestion()
                MyExportQuestion.PollOrdinal = MyPoll.PollOrdinal
                ' Slides is indexed by the 1-based slide ordinal minus one. For example, a poll on
                ' slide 3 asking "Which option?" reads Slides(2) and gets the label "3. Which
                ' option?".
                MyExportQuestion.QuestionText = CStr(MyPoll.SlideOrdinal) & ". " & PollingSessionToExport.Slides(MyPoll.SlideOrdinal - 1).Question.QuestionText
                MyExportQuestion.SlideOrdinal = MyPoll.SlideOrdinal
                MyExportQuestions.Add(MyExportQuestion)

                If PollingSessionToExport.Slides(MyPoll.SlideOrdinal - 1).SlideType = Slide.SlideTypeEnumeration.Timeline Then
                    TimelineExportQuestions.Add(MyExportQuestion)
                ElseIf PollingSessionToExport.Slides(MyPoll.SlideOrdinal - 1).SlideType = Slide.SlideTypeEnumeration.Demographic Then
                    DemographicExportQuestions.Add(MyExportQuestion)
                End If
            Next ' Each Poll

            TimelineQuestionCombobox.ItemsSource = TimelineExportQuestions
            DemographicQuestionCombobox.ItemsSource = DemographicExportQuestions

        Catch ex As Exception
            ' Wraps the error with the method name and rethrows, so OnChooseReport's handler
            ' reports it and the popup is not shown.
            Throw New Exception("MainWindow.LoadExportQuestions", ex)
        End Try
        Return MyExportQuestions
    End Function

#End Region

#Region "Report Generation"

    '---------------------------------------------------------------------------------------------------------------------
    ' Report Generation – General Process
    '
    ' Generating a local report has two distinct steps. The first step is gathering the data requested by the user
    ' and prepare it for export. This is handled by the Report Manager. Once the data is setup for export, the second
    ' step is to call the Export function which actually creates the Office files.
    '
    ' Exporting a report requires the following:
    '   a) User selects the type of Report from a list.
    '   b) Some reports require additional information, like which desired poll questions to use for comparison reports.
    '      Typically this “configuration” is handled through a pop-up dialog that presents “config” options.
    '   c) For the report, the data to be exported must be assembled and an Export Object created to hold the collection
    '      of the data. The data object is populated with the requested data. This uses the PollService to obtain
    '      slides, questions and answers, and responses.
    '   d) Once the Export Object is created and filled it is then given to the office component to produce the required
    '      Office files (Excel, Word or PowerPoint file types).
    '---------------------------------------------------------------------------------------------------------------------
#Region "Report Generation Threaded Task"

    ''' <summary>
    ''' Holds the most recent generation task; each click replaces it without waiting for an earlier
    ''' one.
    ''' </summary>
    Private _reportGenerationTask As Task

    Private _targetExportFileType As ExportFileType

    Private _targetExportFileOrientation As ExportFileOrientation

    ''' <summary>
    ''' The screenshot tab needs no generated data, so it only opens a folder; every other tab
    ''' starts background generation.
    ''' </summary>
    Private Sub OnCreateReport()
        Try
            If ScreenShot_Tab.IsSelected Then
                ExportScreenShotsForSession()
                Return
            End If

            ' The spinner is started on its own pool task, so it is not ordered with respect to
            ' the generation task started below.
            Task.Run(AddressOf ShowReportLoadingSpinner)
            ' The export settings are read here, on the UI thread, at the moment the report is
            ' requested, before the background task starts.
            _targetExportFileType = _MainWindowViewModelObj.ExportSettings.SelectedExportFileType
            _targetExportFileOrientation = _MainWindowViewModelObj.ExportSettings.SelectedExportFileOrientation
            _reportGenerationTask = Task.Run(AddressOf GenerateReport)
            ' ContinueWith with no options runs whether GenerateReport finishes normally or
            ' faults, so the spinner is hidden in either case.
            _reportGenerationTask.ContinueWith(AddressOf ReportGenerationCompleted)

        Catch ex As Exception
            HandleException("MainWindow.OnCreateReport", ex)
        End Try
    End Sub

    Private Sub ExportScreenShotsForSession()
        ' Uses PollingSessionToExport, so OnChooseReport must have loaded a session first.
        Dim ScreenShotsFolderPath As String = MyLocalPollService.GetPollingSessionResourcesFolderAbsolutePath(CommonComponents.MyLocalCredential, PollingSessionToExport.SessionKey, "\", Session.SessionState.Active)
        If Directory.Exists(ScreenShotsFolderPath) Then
            ' Passing a folder path to Process.Start lets the Windows shell open the folder.
            Process.Start(ScreenShotsFolderPath)
            ShowToastMessage("Screenshots folder opened successfully.", "", 3000)
            Return
        End If
        ShowToastMessage("Screenshots doesn't exist.", "", 3000)
    End Sub

    Private Sub ReportGenerationCompleted()
        ' The continuation runs on a pool thread, and WPF controls may only be touched on their
        ' own thread, so hiding the spinner is queued through the window's Dispatcher.
        Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(Sub() LoadingSpinner.HideSpinner()))
    End Sub

#End Region

#Region "Export ""Local""  Report to target export types"

    ''' <summary>
    ''' Configures the export manager, runs the data setup for the requested report type and then
    ''' exports. Excel is checked first; when it is missing, a message is shown and nothing is
    ''' exported.
    ''' </summary>
    Private Sub ExportLocalReport(TargetPollingSession As Session, TargetExportType As IExportManager.ExportTypeEnumeration, TargetExportFileType As IExportManager.ExportFileTypeEnumeration, TargetExportFileOrientation As IExportManager.ExportFileOrientationEnumeration)
        Try
            Dim ExportDataReady As Boolean = False

            If Not RegistryHelper.IsExcelInstalled() Then
                MsgBox(OFFICE_MISSING_MSG, MsgBoxStyle.OkOnly)
                Return
            End If

            ' Initialize must come first with the export type; the file type, orientation, name,
            ' start time and metadata setters follow it, and the type-specific data setters come
            ' after that.
            MyExportManager.Initialize(TargetExportType)
            MyExportManager.SetExportFileType(TargetExportFileType)
            MyExportManager.SetExportFileOrientation(TargetExportFileOrientation)
            MyExportManager.SetPresentationName(TargetPollingSession.SessionName)
            MyExportManager.SetPollStartedDateTime(TargetPollingSession.DatePollStarted)
            MyExportManager.SetMetaData(TargetPollingSession.MetaDataString())

            Select Case TargetExportType
                Case IExportManager.ExportTypeEnumeration.AllData
                    ExportDataReady = SetupExportManagerData_AllData(TargetPollingSession)

                Case IExportManager.ExportTypeEnumeration.CompareResponses
                    ' Compare needs both questions chosen; otherwise a message is shown and
                    ' ExportDataReady stays False, so no file is written.
                    If CompareResponsesQ1ComboBox.SelectedItem IsNot Nothing And CompareResponsesQ2ComboBox.SelectedItem IsNot Nothing Then
                        ' SelectedItem is used late-bound here; its PollOrdinal is the
                        ' ExportQuestion property filled by LoadExportQuestions.
                        Dim PollOrdinal1 As Integer = CInt(CompareResponsesQ1ComboBox.SelectedItem.PollOrdinal)
                        Dim PollOrdinal2 As Integer = CInt(CompareResponsesQ2ComboBox.SelectedItem.PollOrdinal)
                        SetupExportManagerData_CompareResponses(TargetPollingSession, PollOrdinal1, PollOrdinal2)
                        ExportDataReady = True
                    Else
                        MsgBox("Please select questions to compare.", MsgBoxStyle.OkOnly)
                    End If

                Case IExportManager.ExportTypeEnumeration.DataFiltering
                    If DataFilteringQuestionComboBox.SelectedItem IsNot Nothing Then
                        Dim FilterPollOrdinal As Integer = CInt(DataFilteringQuestionComboBox.SelectedItem.PollOrdinal)
                        SetupExportManagerData_DataFiltering(TargetPollingSession, FilterPollOrdinal)
                        ExportDataReady = True
                    Else
                        MsgBox("Please select filter question.", MsgBoxStyle.OkOnly)
                    End If

                Case IExportManager.ExportTypeEnumeration.GradedResults
                    ExportDataReady = SetupExportManagerData_GradedResults(TargetPollingSession)

                ' This setup returns nothing and handles its own errors, so the data is marked
                ' ready unconditionally.
                Case IExportManager.ExportTypeEnumeration.ResultsByQuestion
                    SetupExportManagerData_ResultsByQuestion(TargetPollingSession)
                    ExportDataReady = True

                Case IExportManager.ExportTypeEnumeration.Texting
                    ' Texting needs no data setup here; the manager exports with only the
                    ' session-level values set above.
                    ExportDataReady = True

                Case IExportManager.ExportTypeEnumeration.Timeline
                    ExportDataReady = SetupExportManagerData_Timeline(TargetPollingSession)

                Case IExportManager.ExportTypeEnumeration.Voting
                    ExportDataReady = SetupExportManagerData_Voting(TargetPollingSession)

                Case IExportManager.ExportTypeEnumeration.Custom
                    ExportDataReady = SetupExportManagerData_Custom(TargetPollingSession)

            End Select ' Export Type

            ' Export runs only when the chosen setup reports success; a missing selection or a
            ' False setup result ends the call without any file.
            If ExportDataReady Then
                MyExportManager.Export()
            End If

        Catch ex As Exception
            ' The message text "No responses found." is matched exactly and turned into a toast;
            ' any other failure goes to HandleException.
            If ex.Message.Equals("No responses found.") Then
                ShowToastMessage("Sorry, unable to generate report. No participant exist", "Alert", 3000)
            Else
                HandleException("MainWindow.ExportLocalReport", ex)
            End If
        End Try
    End Sub

#End Region


#Region "Setup Export Manager Data"

    '---------------------------------------------------------------------------------------------------------------------
    '
    ' Setup Export Manager Data
    ' Once the Export Manager has been initialized with the desired ExportType, the next step is to pass the interpreted
    ' data in a generic fashion. This is accomplished by calling all of the appropriate data setter methods of the
    ' Export Manager.
    '
    ' The Presenter must do the following before calling Export:
    '   A) Optional - Set Export File Type
    '   B) Optional - Set Export File Orientation
    '   C) Optional - Set the Export Presentation Name (Usually Session Name)
    '   D) Optional - Set the Export Poll Start DateTime
    '---------------------------------------------------------------------------------------------------------------------


    Private ReportTypeToExport As IExportManager.ExportTypeEnumeration

    ''' <summary>
    '''     Poll Session to be exported.
    ''' </summary>
    Private PollingSessionToExport As Session

    ''' <summary>
    '''     User defined questions for export.
    ''' </summary>
    Private ExportQuestions As BindingList(Of ExportQuestion)

#End Region

#Region "SetupExportManagerData_ResultsByQuestion"

    ''' <summary>
    ''' Adds every poll's question, answers and per-answer responder keys to the manager. It then
    ''' adds each poll's voting rule and finally one participant row per participant with their
    ''' descriptor values.
    ''' </summary>
    Private Sub SetupExportManagerData_ResultsByQuestion(TargetPollingSession As Session)
        Try

            Dim AnswerCount As Integer = 0

            For Each MyPoll As Poll In TargetPollingSession.Polls

                ' AnswerCount sets how many answer buckets exist and which response ordinals fall
                ' inside them.
                AnswerCount = TargetPollingSession.Slides(MyPoll.SlideOrdinal - 1).Question.Answers.Count

                Dim slideWithQuestionRelation As Slide = GetSpecifiedSlide(TargetPollingSession, MyPoll.SlideOrdinal)
                Dim questionText As String = slideWithQuestionRelation.Question.QuestionText
                ' Add Topic info changes for Graphical Export
                If TargetPollingSession.Slides(MyPoll.SlideOrdinal - 1).IsTopicResaved Then
                    questionText &= "[Edited Topic (Editor Name: " & slideWithQuestionRelation.EditorName & " ,initials: " & slideWithQuestionRelation.initials & ")]"
                End If
                MyExportManager.SetQuestion(MyPoll.PollOrdinal, questionText, 0, False, False, slideWithQuestionRelation.MotionPersonName, slideWithQuestionRelation.SecondPersonName, slideWithQuestionRelation.notes, slideWithQuestionRelation.PreVotedResult, False)

                Dim AnswerTable As New List(Of List(Of String))

                For Each MyAnswer As PollModels.Answer In TargetPollingSession.Slides(MyPoll.SlideOrdinal - 1).Question.Answers
                    MyExportManager.SetAnswerText(MyPoll.PollOrdinal, MyAnswer.AnswerOrdinal, MyAnswer.AnswerText)
                    MyExportManager.SetAnswerIsCorrect(MyPoll.PollOrdinal, MyAnswer.AnswerOrdinal, MyAnswer.AnswerIsCorrect)
                    MyExportManager.SetAnswerPoints(MyPoll.PollOrdinal, MyAnswer.AnswerOrdinal, MyAnswer.AnswerPoints)
                    ' One empty list per answer, so AnswerTable(i) holds the participant keys that
                    ' chose answer ordinal i + 1.
                    AnswerTable.Add(New List(Of String))
                Next ' Answers

                Dim MyResponses As BindingList(Of Response)

                ' Live survey slides read their responses from the live-survey collection; every
                ' other slide type uses the polling-question collection.
                Select Case TargetPollingSession.Slides(MyPoll.SlideOrdinal - 1).SlideType
                    Case Slide.SlideTypeEnumeration.LiveSurvey
                        MyResponses = MyLocalPollService.GetPollResponsesFromDataStore(CommonComponents.MyLocalCredential.SubscriptionKey, CommonComponents.MyLocalCredential.WebAppID, TargetPollingSession.SessionKey,
                                                                                       MyPoll.PollOrdinal, Slide.ResponseCollectionTypeEnumeration.LiveSurveyQuestionResponses, Nothing)
                    Case Else
                        MyResponses = MyLocalPollService.GetPollResponsesFromDataStore(CommonComponents.MyLocalCredential.SubscriptionKey, CommonComponents.MyLocalCredential.WebAppID, TargetPollingSession.SessionKey,
                                                                                       MyPoll.PollOrdinal, Slide.ResponseCollectionTypeEnumeration.PollingQuestionResponses, Nothing)
                End Select ' Slide Type

                For Each MyResponse As Response In MyResponses
                    ' A response whose ordinal is above the answer count is dropped. For example,
                    ' with 4 answers, ordinal 2 adds the key to AnswerTable(1) and ordinal 5 is
                    ' ignored.
                    If MyResponse.SelectedAnswerOrdinal <= AnswerCount Then
                        AnswerTable(MyResponse.SelectedAnswerOrdinal - 1).Add(MyResponse.ParticipantKey)
                    End If
                Next ' Responses

                ' The loop runs to AnswerCount + 1, but AnswerTable holds only AnswerCount lists,
                ' so the Count check skips the last pass. Only answers that received at least one
                ' response are sent.
                For A = 1 To AnswerCount + 1
                    If AnswerTable.Count >= A Then
                        If AnswerTable(A - 1).Count > 0 Then
                            MyExportManager.SetAnswerKeypadSerialNumbers(MyPoll.PollOrdinal, A, AnswerTable(A - 1), Nothing)
                        End If
                    End If
                Next '  Answer List Items

            Next ' Each Poll

            ' Voting rules are added in a second pass over the polls; a slide with no VotingRule
            ' (or none found) gets no rule.
            For Each MyPoll As Poll In TargetPollingSession.Polls
                Dim MySlide As Slide = GetSpecifiedSlide(TargetPollingSession, MyPoll.SlideOrdinal)
                Dim VotingRuleLocal = MySlide?.VotingRule
                ' Insert voting rule
                If VotingRuleLocal IsNot Nothing Then
                    MyExportManager.SetVotingRule(MyPoll.PollOrdinal, VotingRuleLocal.Rule, VotingRuleLocal.DefinedPassPercentage, VotingRuleLocal.IsCustomSubRulePercent, VotingRuleLocal.IgnoreNonVoters)
                End If
            Next

            ' Add the Users (Participants) Data into the Participants Tab
            UniqueParticipants = GetParticipants(TargetPollingSession.SessionKey)
            ' Column keys come from the participant with the most descriptors. For example,
            ' participants with 2 and 3 descriptors give the 3 keys of the second one. The result
            ' is Nothing when no participant has descriptors, and then the header loop below never
            ' runs.
            Dim descriptorList As List(Of String) = UniqueParticipants.Where(Function(p) p.Descriptors IsNot Nothing).OrderByDescending(Function(p) p.Descriptors.Count).FirstOrDefault()?.Descriptors?.Keys.ToList()
            ' Participant rows are numbered from 1 in list order.
            Dim dataRowIndex As Integer = 1
            For Each MyParticipant As PollModels.Participant In UniqueParticipants
                Dim CurrentParticipantStatus = GetParticipantStatus(MyParticipant)
                MyExportManager.SetParticipant(dataRowIndex, MyParticipant.ParticipantKey, MyParticipant.Weight)
                If MyParticipant.Descriptors IsNot Nothing AndAlso MyParticipant.Descriptors.Count > 0 Then
                    ' The descriptor headers are cleared and re-added for each participant that
                    ' has descriptors, so the manager ends with the key list from descriptorList.
                    MyExportManager.clearDescriptors()
                    For Each descriptorKey As String In descriptorList
                        MyExportManager.AddDescriptor(descriptorKey)
                    Next
                End If
                ' A Tag of "-1" removes the tag column from the manager's descriptor set.
                If MyParticipant.Tag = "-1" Then
                    MyExportManager.removeTagDescriptor()
                End If

                ' When the status converts to True and descriptors exist, all of them are written
                ' as they are. Otherwise the first name, last name and tag are written under the
                ' labels held by the view model.
                If CBool(CurrentParticipantStatus) AndAlso MyParticipant.Descriptors IsNot Nothing Then
                    For Each element In MyParticipant.Descriptors
                        MyExportManager.SetParticipantDescriptorValue(dataRowIndex, element)
                    Next
                Else
                    MyExportManager.SetParticipantDescriptorValue(dataRowIndex, New KeyValuePair(Of String, String)(_MainWindowViewModelObj.FirstName, MyParticipant.FirstName))
                    MyExportManager.SetParticipantDescriptorValue(dataRowIndex, New KeyValuePair(Of String, String)(_MainWindowViewModelObj.LastName, MyParticipant.LastName))
                    MyExportManager.SetParticipantDescriptorValue(dataRowIndex, New KeyValuePair(Of String, String)(_MainWindowViewModelObj.EmployeeTagLabelText, MyParticipant.Tag))
                End If
                dataRowIndex += 1
            Next

        Catch ex As Exception
            HandleException("MainWindow.SetupExportManagerData_ResultsByQuestion", ex)
        End Try
    End Sub

#End Region


#Region "SetupExportManagerData_CompareResponses"

    ''' <summary>
    ''' Like the results-by-question setup, but only for the polls whose ordinal equals PollOrdinal1
    ''' or PollOrdinal2. If both ordinals are the same, only that one poll is exported.
    ''' </summary>
    Private Sub SetupExportManagerData_CompareResponses(TargetPollingSession As Session, PollOrdinal1 As Integer, PollOrdinal2 As Integer)
        Try

            Dim AnswerCount As Integer = 0

            For Each MyPoll As Poll In TargetPollingSession.Polls

                AnswerCount = TargetPollingSession.Slides(MyPoll.SlideOrdinal - 1).Question.Answers.Count

                If MyPoll.PollOrdinal = PollOrdinal1 Or MyPoll.PollOrdinal = PollOrdinal2 Then

                    ' The comparison export sends empty person and notes fields and "none" as the
                    ' pre-voted result, and it never appends an edited-topic suffix.
                    MyExportManager.SetQuestion(MyPoll.PollOrdinal, TargetPollingSession.Slides(MyPoll.SlideOrdinal - 1).Question.QuestionText,
                                             0, False, False, "", "", "", "none", False)

                    Dim AnswerTable As New List(Of List(Of String))

                    For Each MyAnswer As PollModels.Answer In TargetPollingSession.Slides(MyPoll.SlideOrdinal - 1).Question.Answers
                        MyExportManager.SetAnswerText(MyPoll.PollOrdinal, MyAnswer.AnswerOrdinal, MyAnswer.AnswerText)
                        MyExportManager.SetAnswerIsCorrect(MyPoll.PollOrdinal, MyAnswer.AnswerOrdinal, MyAnswer.AnswerIsCorrect)
                        MyExportManager.SetAnswerPoints(MyPoll.PollOrdinal, MyAnswer.AnswerOrdinal, MyAnswer.AnswerPoints)
                        AnswerTable.Add(New List(Of String))
                    Next ' Answers

                    Dim MyResponses As BindingList(Of Response)

                    ' Responses always come from the polling-question collection here, whatever
                    ' the slide type.
                    MyResponses = MyLocalPollService.GetPollResponsesFromDataStore(CommonComponents.MyLocalCredential.SubscriptionKey, CommonComponents.MyLocalCredential.WebAppID, TargetPollingSession.SessionKey,
                                                                                   MyPoll.PollOrdinal, Slide.ResponseCollectionTypeEnumeration.PollingQuestionResponses, Nothing)

                    For Each MyResponse As Response In MyResponses
                        ' Same bucketing as in the results-by-question setup: ordinal n goes to
                        ' AnswerTable(n - 1), and ordinals above the answer count are dropped.
                        If MyResponse.SelectedAnswerOrdinal <= AnswerCount Then
                            AnswerTable(MyResponse.SelectedAnswerOrdinal - 1).Add(MyResponse.ParticipantKey)
                        End If
                    Next ' Responses

                    ' The final pass (A = AnswerCount + 1) is skipped by the Count check; empty
                    ' answers send no key list.
                    For A = 1 To AnswerCount + 1
                        If AnswerTable.Count >= A Then
                            If AnswerTable(A - 1).Count > 0 Then
                                MyExportManager.SetAnswerKeypadSerialNumbers(MyPoll.PollOrdinal, A, AnswerTable(A - 1), Nothing)
                            End If
                        End If
                    Next '  Answer List Items
                End If
            Next ' Each Poll
        Catch ex As Exception
            HandleException("MainWindow.SetupExportManagerData_CompareResponses", ex)
        End Try
    End Sub

#End Region

#End Region

#Region "Reports Config CancelButton Click"

    ''' <summary>
    ''' Closes the report popup without exporting; PollingSessionToExport and ExportQuestions keep
    ''' their values until the next OnChooseReport.
    ''' </summary>
    Private Sub ReportsConfigCancelButton_Click()
        Try
            HideLongOperationPopup()
        Catch ex As Exception
            HandleException("MainWindow.ReportsConfigCancelButton_Click", ex)
        End Try
    End Sub

#End Region


#End Region


End Class
