' Drives the scoring and results side of the game control. It rebuilds the team-pick slide and its
' team filters, opens polling on that slide, asks the file-system service to recalculate team
' scores, and shows either per-slide scores or a leaderboard with timed sound effects. It also
' manages the countdown, the response counter, the audience and presenter messages, and the
' per-answer results panel. Most methods read the shared fields MyPollingSession and
' MyPollingSlide, so those must be set before scores or results are shown. Many methods catch
' exceptions and pass them to HandleException instead of rethrowing them.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports HardwarePollingManagerService
Imports ARModels
Imports ARServiceForFileSystem
Imports ScoringControlsLibrary.ScoreWriter

Partial Public Class ScholarGameAppUserControl
    Inherits Global.System.Windows.Controls.UserControl

#Region "Answer View Model Methods"

#Region "Pick Team"
    ''' <summary>
    ''' Replaces the session's teams with one new "choose your team" slide appended at the end, with
    ''' one answer per team name, plus one team filter per answer. The filter is tied to that
    ''' slide's ordinal and its answer ordinal. For example, with 3 existing slides and names
    ''' {"Red","Blue"}, the slide gets ordinal 4, and the filters are Red→(question 4, answer 1) and
    ''' Blue→(question 4, answer 2).
    ''' </summary>
    Private Sub RecreateTeams(ByRef TargetSession As Session,
                              ByVal TeamNames As List(Of String))
        Try
            ' Existing teams are removed first, so calling this again adds a fresh set of team
            ' filters instead of duplicating them.
            TargetSession.DeleteTeams()

            ' A Nothing list is treated as empty: the slide is still added, but with no answers
            ' and no filters.
            If TeamNames Is Nothing Then TeamNames = New List(Of String)

            Dim NewSlide As New Slide

            ' The ordinal is one past the current count, which matches the slide's position once
            ' it is added at the end.
            NewSlide.SlideOrdinal = TargetSession.Slides.Count + 1 'Create the new slide and assign properties.
            NewSlide.Question.QuestionText = "Please choose your team..."

            ' Answer ordinals are 1-based while the list index is 0-based, hence the minus one.
            ' Team answers carry no points and are never marked correct.
            For AnswerCounter = 1 To TeamNames.Count
                Dim NewAnswer As New Answer
                NewAnswer.AnswerOrdinal = AnswerCounter
                NewAnswer.AnswerText = TeamNames(AnswerCounter - 1)
                NewAnswer.AnswerPoints = 0
                NewAnswer.AnswerIsCorrect = False
                NewSlide.Question.Answers.Add(NewAnswer)
            Next

            ' The background path is built from the template session's key, not from
            ' TargetSession's key.
            NewSlide.BackgroundImageFileFullPath =
                MyARServiceForFileSystem.TemplateSessionResourcesPathAbsolute(
                    MyTemplateSessionForEditing.SessionKey) & "\DefaultSlideBackground.jpg"
            TargetSession.Slides.Add(NewSlide)

            Dim TargetSlide As Slide = TargetSession.Slides.Last
            Dim NewFilter As Filter
            Dim NewFilterQuestion As FilterQuestion

            ' Answer ordinals are rebuilt from the loop index (TeamCounter + 1), which matches the
            ' 1-based ordinals assigned above.
            For TeamCounter = 0 To TargetSlide.Question.Answers.Count - 1
                'Add a team pick filter for each team name.
                NewFilter = New Filter
                NewFilter.FilterName = TargetSlide.Question.Answers(TeamCounter).AnswerText
                NewFilter.IsTeam = True
                NewFilter.TeamName = NewFilter.FilterName
                NewFilterQuestion = New FilterQuestion
                NewFilterQuestion.QuestionID = TargetSlide.SlideOrdinal
                NewFilterQuestion.AnswerOrdinals.Add(TeamCounter + 1)
                NewFilter.FilterQuestions.Add(NewFilterQuestion)

                TargetSession.Filters.Add(NewFilter)
            Next

        Catch ex As Exception
            HandleException(ex, "RecreateTeams()", False)
        End Try
    End Sub
#End Region

#Region "Polling"

    ''' <summary>
    ''' Sets the state machine so that, once the team question has been polled, the next state is
    ''' choosing the next slide. It passes Slides.Count - 1, one less than the ordinal RecreateTeams
    ''' gives the team slide it appends last.
    ''' </summary>
    Private Sub PollTeamSlide()
        Try
            CurrentState = StateEnumeration.PollTeamQuestion
            NextState = StateEnumeration.ChooseNextSlide
            OpenPolling(MyPollingSession.Slides.Count - 1)
        Catch ex As Exception
            HandleException(ex, "PollTeamSlide()", False)
        End Try
    End Sub

#End Region

#Region "Score Display"

    Private Sub RecalculateScores()
        Try
            ' The session object returned by the service replaces the field. If the call throws,
            ' the previous session object is kept.
            MyPollingSession = MyARServiceForFileSystem.ReCaclulateTeamScores(MyPollingSession.SessionKey)

        Catch ex As Exception
            HandleException(ex, "RecalculateScores()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Shows scores only when the current slide has at least one correct answer; otherwise nothing
    ''' changes on screen. LastScore reveals the latest scores slowly through the writer control.
    ''' TotalScore runs the eraser control instead.
    ''' </summary>
    Private Sub ShowScores(ByVal TargetScoreDislpayType As TeamScoresViewModel.ScoreDislpayTypeEnumeration)
        Try

            'Check correct answer.
            Dim HasCorrectAnswer As Boolean = False

            For Each TargetAnswer In MyPollingSlide.Question.Answers
                If TargetAnswer.AnswerIsCorrect Then
                    HasCorrectAnswer = True
                End If
            Next

            ' The list box is hidden in both display types and only shares the view model's items
            ' source.
            If HasCorrectAnswer Then
                'Load the team placement viewmodels.
                MyTeamScoresViewModel.LoadTeamScoreViewModels(MyPollingSession.TeamFilters, TargetScoreDislpayType)

                'Ensure the scores view is active.
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.ScoresView)

                'Determine which workspace to activate.
                TeamScoresListBox.ItemsSource = MyTeamScoresViewModel.TeamScoreListBox.ItemsSource

                Select Case TargetScoreDislpayType
                    Case TeamScoresViewModel.ScoreDislpayTypeEnumeration.LastScore
                        TeamScoresListBox.Visibility = Visibility.Hidden
                        ScoreWriterControl.Visibility = Visibility.Visible
                        ScoreEraserControl.Visibility = Visibility.Hidden
                        ScoreWriterControl.ShowBars = False
                        ScoreWriterControl.ScoreRevealType = ScoreRevealTypeEnumeration.RevealScoreSlowly
                        ScoreWriterControl.Start()
                        StartSlideScoreSoundEffectsStoryboard()
                    Case TeamScoresViewModel.ScoreDislpayTypeEnumeration.TotalScore
                        TeamScoresListBox.Visibility = Visibility.Hidden
                        ScoreWriterControl.Visibility = Visibility.Hidden
                        ScoreEraserControl.Visibility = Visibility.Visible
                        ScoreEraserControl.Start()
                        ' Both timings equal MaxTeamOrdinalToDisplay - 1 seconds. For example,
                        ' with 5 teams displayed, the primary sound lasts 4 seconds and the
                        ' secondary sound starts at 4 seconds, so the second sound follows the
                        ' first.
                        MyGameAppViewModel.LeaderboardSoundEffectsStoryboardPrimarySoundDuration = New Duration(New TimeSpan(0, 0, ScoreEraserControl.MaxTeamOrdinalToDisplay - 1))
                        MyGameAppViewModel.LeaderboardSoundEffectsStoryboardSecondarySoundBeginTime = New TimeSpan(0, 0, ScoreEraserControl.MaxTeamOrdinalToDisplay - 1)
                        StartLeaderboardSoundEffectsStoryboard()
                End Select
            End If
        Catch ex As Exception
            HandleException(ex, "ShowScores()", False)
        End Try
    End Sub

    Private Sub ShowLeaderboard()
        Try
            ' A zero duration means this state does not count down. The leaderboard stays up until
            ' the state moves to ChooseNextSlide.
            CurrentStateDuration = 0
            NextState = StateEnumeration.ChooseNextSlide

            ShowScores(TeamScoresViewModel.ScoreDislpayTypeEnumeration.TotalScore)

            ShowAudienceMessage("Leader Board")
            ShowPresenterMessage("Press space bar when done...")
        Catch ex As Exception
            HandleException(ex, "ShowLeaderboard()", False)
        End Try
    End Sub

#Region "Audience and presenter message"

    Private Sub ShowPresenterMessage(ByVal TargetMessage As String)
        MyPresenterMessageViewModel.ShowMessage(TargetMessage)
    End Sub

    Private Sub HideMessage()
        MyPresenterMessageViewModel.HideMessage()
    End Sub

    ''' <summary>
    ''' Re-assigning the DataContext on every call pushes the new text to the frame, even when the
    ''' same view model instance is reused.
    ''' </summary>
    Private Sub ShowAudienceMessage(ByVal TargetMessage As String)
        MyAudienceMessageViewModel.MessageText = TargetMessage
        FrameAudienceMessageContentControl.DataContext = MyAudienceMessageViewModel
    End Sub

#End Region

#Region "Countdown"

    ''' <summary>
    ''' Only values from 1 to 98 inclusive are accepted; anything else, including 0 and 99, is
    ''' silently ignored. An accepted value also resets the state's duration and its remaining
    ''' seconds, and it becomes the default only when SetAsDefault is True.
    ''' </summary>
    Private Sub SetCountdownValue(ByVal TargetCountdownValue As Integer,
                                  ByVal SetAsDefault As Boolean)

        If TargetCountdownValue > 0 And TargetCountdownValue < 99 Then
            If SetAsDefault Then MyCountdownViewModel.DefaultCountdownValue = TargetCountdownValue
            MyCountdownViewModel.CountdownValue = TargetCountdownValue
            CurrentStateDuration = TargetCountdownValue
            CurrentStateSecondsRemaining = TargetCountdownValue
        End If

    End Sub

    Private Sub ShowCountdown()
        Try
            'Ensure the countdown is visible.
            MyCountdownViewModel.Visibility = Visibility.Visible

            'Start the countdown.
            MyCountdownViewModel.StartCountdown()
            StartCountdownStoryboard()
        Catch ex As Exception
            HandleException(ex, "ShowCountdown()", False)
        End Try
    End Sub

    Private Sub StopCountDown()
        Try
            StopCountdownStoryboard()
        Catch ex As Exception
            HandleException(ex, "StopCountDown()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Stops the storyboard before collapsing, so a hidden countdown does not keep animating.
    ''' </summary>
    Private Sub HideCountDown()
        Try
            StopCountDown()
            MyCountdownViewModel.Visibility = Visibility.Collapsed
        Catch ex As Exception
            HandleException(ex, "ShowCountdown()", False)
        End Try
    End Sub


#Region "Response Count"

    ''' <summary>
    ''' Resets the count to zero each time it is shown, so counts from a previous poll never carry
    ''' over.
    ''' </summary>
    Private Sub ShowResponseCounter()
        Try
            MyResponseCountViewModel.ResponseCountValue = 0
            MyResponseCountViewModel.Visibility = Visibility.Visible
        Catch ex As Exception
            HandleException(ex, "ShowResponseCounter()", False)
        End Try
    End Sub

    Private Sub HideResponseCounter()
        MyResponseCountViewModel.Visibility = Visibility.Collapsed
    End Sub

#End Region

#End Region

#Region "Polling Results"
    ''' <summary>
    ''' Flies the results panel in only in normal mode and only when the slide has a correct answer,
    ''' and only if the panel is fully transparent or a fly-in is forced. In skip mode it flies the
    ''' panel out if the panel is fully opaque or a fly-out is forced. In every case the results are
    ''' then recalculated, so the content stays current even while the panel is hidden.
    ''' </summary>
    Public Sub ShowResults(ByVal AnswerOrdinalToHighlight As Integer)

        'Only show if there is a correct answer.
        If SkipResultsMode = False Then
            'Check correct answer.
            Dim HasCorrectAnswer As Boolean = False

            For Each TargetAnswer In MyPollingSlide.Question.Answers
                If TargetAnswer.AnswerIsCorrect Then
                    HasCorrectAnswer = True
                End If
            Next

            If HasCorrectAnswer Then
                If (PollingResultsContentControl.Opacity = 0.0) Or (ForceFlyIn = True) Then
                    FlyInContentControl(PollingResultsContentControl)
                    ' Force flags are cleared after use, so a forced fly-in or fly-out applies to
                    ' one call only.
                    ForceFlyIn = False
                End If
            End If
        Else
            If (PollingResultsContentControl.Opacity = 1.0) Or (ForceFlyOut = True) Then
                FlyOutContentControl(PollingResultsContentControl)
                ForceFlyOut = False
            End If
        End If

        UpdateResults(AnswerOrdinalToHighlight)
    End Sub

    Public Sub HideResults()
        If (PollingResultsContentControl.Opacity = 1.0) Or (ForceFlyOut = True) Then
            FlyOutContentControl(PollingResultsContentControl)
            ForceFlyOut = False
        End If
    End Sub

    ''' <summary>
    ''' CalculateResponseSummary must run before the assignment, because it refills the list that
    ''' becomes the panel's content.
    ''' </summary>
    Public Sub UpdateResults(ByVal AnswerOrdinalToHighlight As Integer)
        Try
            CalculateResponseSummary()
            MySlideResponseSummaryViewModel.AnswerResponseSummaryViewModels = ActiveAnswerResponseSummaryViewModels
            PollingResultsContentControl.Content = MySlideResponseSummaryViewModel
        Catch ex As Exception
            HandleException(ex, "UpdateResults()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one summary per answer on the current slide, in answer order. Answers that received
    ''' no responses keep 0 and 0%.
    ''' </summary>
    Private Sub CalculateResponseSummary()
        Try
            Dim responsesByTeam As New BindingList(Of String)
            Dim asSummary As AnswerResponseSummaryViewModel = New AnswerResponseSummaryViewModel
            'Get the poll results.
            ActiveAnswerResponseSummaryViewModels.Clear()
            Dim results As ARServiceForFileSystem.QuestionAnswerResponseCounts
            ' While polling is active the service is asked with poll ordinal 0; otherwise it is
            ' asked for the session's most recent poll ordinal.
            If MyPollingSession.IsPolling Then
                results = MyARServiceForFileSystem.GetQuestionAnswerResponseCounts(MyPollingSession.SessionKey, 0, False, responsesByTeam)
            Else
                results = MyARServiceForFileSystem.GetQuestionAnswerResponseCounts(MyPollingSession.SessionKey, MyPollingSession.MostRecentPollOrdinal, False, responsesByTeam)
            End If

            'Calculate the statistics.
            For Each TargetAnswer As Answer In MyPollingSlide.Question.Answers
                asSummary = New AnswerResponseSummaryViewModel
                ' The cast converts between two different enums by underlying value, so both enums
                ' must keep matching member values.
                asSummary.OrdinalLabelType = CType(MySlideResponseSummaryViewModel.OrdinalLabelType, AnswerResponseSummaryViewModel.OrdinalLabelTypeEnumeration)
                asSummary.ResultsType = MySlideResponseSummaryViewModel.ResultsType
                asSummary.Ordinal = TargetAnswer.AnswerOrdinal
                asSummary.IsCorrect = TargetAnswer.AnswerIsCorrect
                asSummary.PercentResponses = 0
                asSummary.AbsoluteResponses = 0
                For Each targetCount As ARServiceForFileSystem.AnswerResponseCount In results.AnswerResponseCounts
                    If targetCount.AnswerOrdinal = TargetAnswer.AnswerOrdinal Then
                        ' The percent is stored as a fraction. For example, 3 responses out of a
                        ' total of 12 gives 0.25. If several counts share the same ordinal, the
                        ' last one wins.
                        asSummary.PercentResponses = CSng(targetCount.ResponseCount / results.TotalResponseCount())
                        asSummary.AbsoluteResponses = targetCount.ResponseCount
                    End If
                Next
                ActiveAnswerResponseSummaryViewModels.Add(asSummary)
            Next

        Catch ex As Exception
            HandleException(ex, "CalculatePollingResults()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Flips between Alpha and Numeric. Any value other than Alpha becomes Alpha.
    ''' </summary>
    Private Sub ToggleAnswerOrdinalLabelType()
        If MySlideResponseSummaryViewModel.OrdinalLabelType =
            SlideResponseSummaryViewModel.OrdinalLabelTypeEnumeration.Alpha Then

            MySlideResponseSummaryViewModel.OrdinalLabelType = SlideResponseSummaryViewModel.OrdinalLabelTypeEnumeration.Numeric
        Else
            MySlideResponseSummaryViewModel.OrdinalLabelType = SlideResponseSummaryViewModel.OrdinalLabelTypeEnumeration.Alpha
        End If
    End Sub

    ''' <summary>
    ''' Flips between Percent and Numeric. Any value other than Percent becomes Percent.
    ''' </summary>
    Private Sub ToggleResultsType()
        If MySlideResponseSummaryViewModel.ResultsType = SlideResponseSummaryViewModel.ResultsTypeEnum.Percent Then
            MySlideResponseSummaryViewModel.ResultsType = SlideResponseSummaryViewModel.ResultsTypeEnum.Numeric
        Else
            MySlideResponseSummaryViewModel.ResultsType = SlideResponseSummaryViewModel.ResultsTypeEnum.Percent
        End If
    End Sub

#End Region

#End Region

#End Region

End Class
