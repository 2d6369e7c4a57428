' Lists closed EzVote polling sessions in a list viewer and builds reports for the one the user
' selects: a CSV of each participant's answers, a Word summary of responses per question, or a
' slide comparison. DisplayPollSessions fills the shared _PollListItemViewModels from the local
' poll service. ReportsButton_Click opens the settings popup only when exactly one session is
' selected, and SelectReport shows the settings view for the chosen report type.
' CreateReportButton_Click then loads the full session and calls the matching report builder.
' ReportTypeComboBox has no choices until InitializeReportTypeList has run, and every method hands
' its exceptions to HandleException with its own name instead of passing them up.
Imports ARModels
Imports ARServiceForFileSystem
Imports TorvaNex
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Imports CSVLibrary
Imports PollModels
Imports PollServiceLibrary
Imports ListViewerControl
Imports System.IO
Imports OfficeOXMLLibrary

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window



    ''' <summary>
    ''' Rebuilds the list from scratch. Each closed EzVote session header becomes a
    ''' ListItemViewModel keyed by SessionKey and numbered from 1 in the order the service returns
    ''' them, so three headers give ordinals 1, 2 and 3 and the message "3 polls to be uploaded".
    ''' </summary>
    Private Sub DisplayPollSessions()
        Dim sessionHeaders As BindingList(Of PollModels.SessionHeader)
        Dim pollListItemViewModel As ListItemViewModel
        Dim sessionOrdinal As Integer
        Try
            sessionHeaders = New BindingList(Of PollModels.SessionHeader)
            sessionOrdinal = 1
            sessionHeaders = _MyLocalPollService.GetSessionHeaders(MyLocalCredential, PollModels.Session.SessionTypeEnumeration.EzVote, PollModels.Session.SessionState.Closed)
            ' Clearing the shared collection before refilling it stops repeated calls from
            ' duplicating entries in the bound viewer.
            _PollListItemViewModels.Clear()
            For Each header As PollModels.SessionHeader In sessionHeaders
                pollListItemViewModel = New ListItemViewModel
                pollListItemViewModel.ID = header.SessionKey
                pollListItemViewModel.Ordinal = sessionOrdinal
                pollListItemViewModel.Caption = header.GetTrimmedSessionName
                pollListItemViewModel.Descriptor = header.SessionName
                pollListItemViewModel.DisplayDate = header.DatePollStarted
                ' The thumbnail is the closed session's resource folder plus "\Slide1.jpg", so
                ' each item shows its first slide. The separator argument is a backslash to match
                ' the part appended here.
                pollListItemViewModel.ImageSourcePath = _MyLocalPollService.GetPollingSessionResourcesFolderAbsolutePath(MyLocalCredential, header.SessionKey, "\", PollModels.Session.SessionState.Closed) & "\Slide1.jpg"
                _PollListItemViewModels.Add(pollListItemViewModel)
                sessionOrdinal += 1
            Next
            PollListViewerControl.ItemsSource = _PollListItemViewModels
            ApplyListViewersDefaultSettings()
            PollListViewerControl.SetTitle("")
            PollsToBeUploadedMessage.Text = _PollListItemViewModels.Count & " polls to be uploaded"
        Catch ex As Exception
            HandleException(ex, "DisplayPollSessions")
        End Try
    End Sub

    Private Sub DeleteMalFormedPollingSessions()
    End Sub
    ''' <summary>
    ''' Counts the same closed EzVote headers that DisplayPollSessions shows. The result is set to 0
    ''' first and changes only after the service call succeeds, so a failure returns 0.
    ''' </summary>
    Private Function CountUploadPollingSessions() As Integer
        Dim sessionHeaders As BindingList(Of PollModels.SessionHeader)
        CountUploadPollingSessions = 0
        Try
            sessionHeaders = New BindingList(Of PollModels.SessionHeader)
            sessionHeaders = _MyLocalPollService.GetSessionHeaders(MyLocalCredential, PollModels.Session.SessionTypeEnumeration.EzVote, PollModels.Session.SessionState.Closed)
            CountUploadPollingSessions = sessionHeaders.Count
        Catch ex As Exception
            HandleException(ex, "CountUploadPollingSessions")
        End Try
        Return CountUploadPollingSessions
    End Function

    Private Sub UploadEzVotePolls()
    End Sub

    ''' <summary>
    ''' Adds the three report types in combo box order. The list is not cleared, so a second call
    ''' would add them again.
    ''' </summary>
    Private Sub InitializeReportTypeList()
        Try
            ReportTypeList.Add(New ReportType(ReportType.ReportTypeEnumeration.AllData))
            ReportTypeList.Add(New ReportType(ReportType.ReportTypeEnumeration.ResponsesByQuestion))
            ReportTypeList.Add(New ReportType(ReportType.ReportTypeEnumeration.SlideComparison))
            ReportTypeComboBox.ItemsSource = ReportTypeList
        Catch ex As Exception
            HandleException(ex, "InitializeReportTypeList()")
        End Try
    End Sub

    ''' <summary>
    ''' No selection and a multiple selection both get the same message; only a single selected
    ''' session opens the popup.
    ''' </summary>
    Private Sub ReportsButton_Click()
        Try
            If Not IsNothing(PollListViewerControl.SelectedItems) Then
                If PollListViewerControl.SelectedItems.Count = 1 Then
                    ShowReportSettingsPopup()
                Else
                    MsgBox("Must select a session.")
                End If
            Else
                MsgBox("Must select a session.")
            End If
        Catch ex As Exception
            HandleException(ex, "ReportsButton_Click()")
        End Try
    End Sub

    ''' <summary>
    ''' After ShowReportSettingsPopup resets the combo box, SelectedItem can be Nothing.
    ''' DisplayReportSettings ignores Nothing.
    ''' </summary>
    Private Sub SelectReport()
        Try
            DisplayReportSettings(ReportTypeComboBox.SelectedItem)

        Catch ex As Exception
            HandleException(ex, "SelectReport()")
        End Try
    End Sub

    ''' <summary>
    ''' Clearing the report choice and collapsing every settings view means a newly opened popup
    ''' never shows settings left from an earlier session or report type.
    ''' </summary>
    Private Sub ShowReportSettingsPopup()
        Try
            ReportSettingsPopup.Visibility = Visibility.Visible
            ReportTypeComboBox.SelectedItem = Nothing
            HideAllReportSettingViews()
        Catch ex As Exception
            HandleException(ex, "ShowReportSettingsPopup()")
        End Try
    End Sub

    ''' <summary>
    ''' Hidden keeps the popup's layout space, unlike the Collapsed state used for the settings
    ''' views.
    ''' </summary>
    Private Sub HideReportSettingsPopup()
        Try
            ReportSettingsPopup.Visibility = Visibility.Hidden
        Catch ex As Exception
            HandleException(ex, "HideReportSettingsPopup()")
        End Try
    End Sub

    ''' <summary>
    ''' Hides every view before showing one, so at most one settings view is visible. An Id that
    ''' matches no case leaves all of them hidden.
    ''' </summary>
    Private Sub DisplayReportSettings(targetReportType As ReportType)
        Try
            If Not IsNothing(targetReportType) Then
                HideAllReportSettingViews()
                Select Case targetReportType.Id
                    Case ReportType.ReportTypeEnumeration.AllData
                        ShowAllDataReportSettingsView()
                    Case ReportType.ReportTypeEnumeration.ResponsesByQuestion
                        ShowResultsPerQuestionReportSettingsView()
                    Case ReportType.ReportTypeEnumeration.SlideComparison
                        ShowSlideComparisonReportSettingsView()
                End Select
            End If
        Catch ex As Exception
            HandleException(ex, "DisplayReportSettings()")
        End Try
    End Sub

    Private Sub ShowAllDataReportSettingsView()
        Try
            AllDataReportSettingsView.Visibility = Visibility.Visible
        Catch ex As Exception
            HandleException(ex, "ShowAllDataReportSettingsView()")
        End Try
    End Sub

    Private Sub ShowResultsPerQuestionReportSettingsView()
        Try
            ResultsPerQuestionReportSettingsView.Visibility = Visibility.Visible
        Catch ex As Exception
            HandleException(ex, "ShowResultsPerQuestionReportSettingsView()")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the selected session and gives both slide combo boxes the same
    ''' PolledSlidesInPollingOrder list, so either slide can be picked from the polled slides. If
    ''' there is not exactly one selection, or the session is not found, the view stays collapsed.
    ''' </summary>
    Private Sub ShowSlideComparisonReportSettingsView()
        Try
            If Not IsNothing(PollListViewerControl.SelectedItems) Then
                If PollListViewerControl.SelectedItems.Count = 1 Then
                    Dim sessionKey As String
                    Dim pollingSession As PollModels.Session
                    sessionKey = PollListViewerControl.SelectedItems(0).ID
                    pollingSession = _MyLocalPollService.GetPollingSession(MyLocalCredential, sessionKey)
                    If pollingSession IsNot Nothing Then
                        SlideComparisonReportFirstSlideComboBox.ItemsSource = pollingSession.PolledSlidesInPollingOrder
                        SlideComparisonReportSecondSlideComboBox.ItemsSource = pollingSession.PolledSlidesInPollingOrder
                        SlideComparisonReportSettingsView.Visibility = Visibility.Visible
                    End If
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "ShowSlideComparisonReportSettingsView()")
        End Try
    End Sub

    ''' <summary>
    ''' Collapsed removes each view from layout, so the visible one takes the space.
    ''' </summary>
    Private Sub HideAllReportSettingViews()
        Try
            HideAllDataReportSettingsView()
            HideResultsPerQuestionReportSettingsView()
            HideSlideComparisonReportSettingsView()
        Catch ex As Exception
            HandleException(ex, "HideAllReportSettingViews()")
        End Try
    End Sub

    Private Sub HideAllDataReportSettingsView()
        Try
            AllDataReportSettingsView.Visibility = Visibility.Collapsed
        Catch ex As Exception
            HandleException(ex, "HideAllDataReportSettingsView()")
        End Try
    End Sub

    Private Sub HideResultsPerQuestionReportSettingsView()
        Try
            ResultsPerQuestionReportSettingsView.Visibility = Visibility.Collapsed
        Catch ex As Exception
            HandleException(ex, "HideResultsPerQuestionReportSettingsView()")
        End Try
    End Sub

    Private Sub HideSlideComparisonReportSettingsView()
        Try
            SlideComparisonReportSettingsView.Visibility = Visibility.Collapsed
        Catch ex As Exception
            HandleException(ex, "HideSlideComparisonReportSettingsView()")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the full session of the first selected list item and dispatches on the chosen report
    ''' type. The popup closes only after a report method returns. Both "Please select a report"
    ''' paths leave it open. The CSV and Word builders shown here catch their own exceptions, so the
    ''' popup closes even when one of them fails.
    ''' </summary>
    Private Sub CreateReportButton_Click()
        Try
            Dim targetSession As PollModels.Session
            targetSession = _MyLocalPollService.GetPollingSession(MyLocalCredential, PollListViewerControl.SelectedItems(0).ID)
            If Not IsNothing(targetSession) Then
                If IsNothing(ReportTypeComboBox.SelectedItem) Then
                    MsgBox("Please select a report.")
                Else
                    ' SelectedItem is typed Object, so ID is resolved late-bound at run time. VB
                    ' names ignore case, so it matches the Id compared in DisplayReportSettings.
                    Select Case ReportTypeComboBox.SelectedItem.ID
                        Case ReportType.ReportTypeEnumeration.AllData
                            CreateAllDataReport(targetSession)
                            HideReportSettingsPopup()
                        Case ReportType.ReportTypeEnumeration.ResponsesByQuestion
                            CreateResponseSummaryWordReport(targetSession)
                            HideReportSettingsPopup()
                        Case ReportType.ReportTypeEnumeration.SlideComparison
                            CreateSlideComparisonReport(targetSession)
                            HideReportSettingsPopup()
                        Case Else
                            MsgBox("Please select a report.")
                    End Select
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "CreateReportButton_Click()")
        End Try
    End Sub

    Private Sub CancelReportButton_Click()
        Try
            ReportSettingsPopup.Visibility = Visibility.Hidden
        Catch ex As Exception
            HandleException(ex, "CancelReportButton_Click()")
        End Try
    End Sub

    ''' <summary>
    ''' Asks the user for a .docx destination. It then builds one QuestionResponseSummary per poll,
    ''' holding one AnswerResponseSummary per answer of the polled slide's question, and hands them
    ''' to the report manager. Returns the folder and file joined with "/", or an empty string if
    ''' anything throws.
    ''' </summary>
    Private Function CreateResponseSummaryWordReport(targetSession As PollModels.Session) As String
        CreateResponseSummaryWordReport = String.Empty
        Dim reportManager As ResponseSummaryReportManager
        Dim questionSummary As QuestionResponseSummary
        Dim targetSlide As PollModels.Slide
        Dim answerSummary As AnswerResponseSummary
        Dim fileSettings As ReportFileSettings
        Try
            reportManager = New ResponseSummaryReportManager
            fileSettings = New ReportFileSettings
            fileSettings.PromptUserForOutputFileFullPathName(".docx")
            reportManager.ReportName = fileSettings.FileName
            reportManager.ReportFileName = fileSettings.FileNameWithExtension
            reportManager.ReportFolderPath = fileSettings.FolderPath
            ' Text and image are shown for each question, rating is turned off.
            reportManager.ShowText = True
            reportManager.ShowImage = True
            reportManager.ShowRating = False
            For Each targetPoll As PollModels.Poll In targetSession.Polls
                ' SlideOrdinal counts from 1 while Slides is indexed from 0, so a poll on slide 3
                ' reads Slides(2).
                targetSlide = targetSession.Slides(targetPoll.SlideOrdinal - 1)
                questionSummary = New QuestionResponseSummary
                questionSummary.QuestionOrdinal = targetPoll.PollOrdinal
                questionSummary.QuestionText = targetSlide.Question.QuestionText
                ' The image is the closed session's resource folder plus "Slide", the slide
                ' ordinal and ".JPG"; slide 4 gives "...\Slide4.JPG".
                questionSummary.QuestionImageFilePath = _MyLocalPollService.GetPollingSessionResourcesFolderAbsolutePath(MyLocalCredential, targetSession.SessionKey, "\", PollModels.Session.SessionState.Closed) & "\" & "Slide" & targetSlide.SlideOrdinal & ".JPG"
                ' Each answer defined on the question gets an entry, whatever
                ' ResponseCountForAnswer returns for its ordinal.
                For Each targetAnswer As PollModels.Answer In targetSlide.Question.Answers
                    answerSummary = New AnswerResponseSummary
                    answerSummary.AnswerOrdinal = targetAnswer.AnswerOrdinal
                    answerSummary.AnswerText = targetAnswer.AnswerText
                    answerSummary.ResponseCount = targetPoll.ResponseCountForAnswer(targetAnswer.AnswerOrdinal)
                    questionSummary.AnswerResponseSummaries.Add(answerSummary)
                Next
                reportManager.ReportQuestionResponseSummaries.Add(questionSummary)
            Next
            reportManager.CreateReport()
            CreateResponseSummaryWordReport = reportManager.ReportFolderPath & "/" & reportManager.ReportFileName
        Catch ex As Exception
            HandleException(ex, "CreateResponseSummaryWordReport()")
        End Try
    End Function

    ''' <summary>
    ''' Writes a CSV with a KeypadSerialNumber column followed by one column per poll in session
    ''' order, and one row per participant. Returns the saved path, or an empty string if anything
    ''' throws.
    ''' </summary>
    Private Function CreateAllDataReport(targetSession As PollModels.Session) As String
        CreateAllDataReport = String.Empty
        Dim reportFile As CSVFile
        Dim targetSlide As PollModels.Slide
        Dim participantsViewModel As SessionParticipantsViewModel
        Dim fileSettings As ReportFileSettings
        Try
            reportFile = New CSVFile
            participantsViewModel = New SessionParticipantsViewModel
            reportFile.Header = "KeypadSerialNumber"

            For Each targetPoll As PollModels.Poll In targetSession.Polls
                targetSlide = targetSession.Slides(targetPoll.SlideOrdinal - 1)
                ' A poll with ordinal 2 and question "Favorite color?" appends ",2) Favorite
                ' color?" to the header.
                reportFile.Header = reportFile.Header & "," & targetPoll.PollOrdinal & ") " & targetSlide.Question.QuestionText
                ' Only each keypad's most recent press is requested. Each response is filed in
                ' participantsViewModel under its poll ordinal, which groups the responses by
                ' participant for the rows below.
                For Each pollResponse As PollModels.Response In _MyLocalPollService.GetPollResponsesFromDataStore(MyLocalCredential.SubscriptionKey, MyLocalCredential.WebAppID, targetSession.SessionKey, targetPoll.PollOrdinal, PollModels.Slide.ResponseCollectionTypeEnumeration.MostRecentPressOnly, False)
                    participantsViewModel.SaveParticipantPollResponse(pollResponse, targetPoll.PollOrdinal)
                Next
            Next

            ' Builds one row per participant with one cell per poll, following the header's column
            ' order. A matching response view model adds the last entry of its AnswerOrdinals. For
            ' polls 1, 2 and 3, if participant K1 has {2} for poll 1, nothing for poll 2 and {1,
            ' 4} for poll 3, the row is "K1,2,,4".
            For Each participantResponses As ParticipantPollResponsesViewModel In participantsViewModel.ParticipantPollResponsesViewModels
                Dim record As String = String.Empty
                record &= participantResponses.ParticipantKey
                For Each targetPoll As PollModels.Poll In targetSession.Polls
                    ' The comma goes in before any match is looked for, so a poll with no answer
                    ' still makes an empty cell and later columns stay under their headers.
                    record &= ","
                    For Each responseViewModel As PollResponseViewModel In participantResponses.PollResponseViewModels
                        If responseViewModel.PollOrdinal = targetPoll.PollOrdinal Then
                            If responseViewModel.AnswerOrdinals.Count > 0 Then
                                record &= responseViewModel.AnswerOrdinals.Last
                            End If
                        End If
                    Next
                Next
                reportFile.Records.Add(record)
            Next

            ' The output location is asked for only after every record is built in memory.
            fileSettings = New ReportFileSettings
            fileSettings.PromptUserForOutputFileFullPathName(".csv")
            reportFile.Path = fileSettings.FolderPath
            reportFile.FileName = fileSettings.FileNameWithExtension
            reportFile.SaveRecordsAsFile(False)
            ' The returned path joins folder and name with "/", the same way as the Word report's
            ' return value.
            CreateAllDataReport = reportFile.Path & "/" & reportFile.FileName

        Catch ex As Exception
            HandleException(ex, "CreateAllDataReport()")
        End Try
    End Function

End Class
End Namespace
