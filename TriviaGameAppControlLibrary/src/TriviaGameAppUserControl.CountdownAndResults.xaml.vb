Partial Public Class TriviaGameAppUserControl
    Inherits System.Windows.Controls.UserControl

#Region "Countdown and Response Count"

    ''' <summary>
    ''' Accepts 1 to 98 seconds; other values are ignored. Setting both the duration and the
    ''' remaining seconds restarts the state timer from the new value.
    ''' </summary>
    Private Sub SetCountdownValue(ByVal TargetCountdownValue As Integer, ByVal SetAsDefault As Boolean)
        If TargetCountdownValue > 0 And TargetCountdownValue < 99 Then
            If SetAsDefault Then MyCountdownViewModel.DefaultCountdownValue = TargetCountdownValue
            MyCountdownViewModel.CountdownValue = TargetCountdownValue
            CurrentStateDuration = TargetCountdownValue
            CurrentStateSecondsRemaining = TargetCountdownValue
        End If
    End Sub

    Private Sub ShowCountdown()
        Try
            MyCountdownViewModel.Visibility = System.Windows.Visibility.Visible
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

    Private Sub HideCountDown()
        Try
            StopCountDown()
            MyCountdownViewModel.Visibility = System.Windows.Visibility.Collapsed
        Catch ex As Exception
            HandleException(ex, "HideCountDown()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the shown count to 0 when a poll opens. UpdateCurrentState overwrites it every tick.
    ''' </summary>
    Private Sub ShowResponseCounter()
        Try
            MyResponseCountViewModel.ResponseCountValue = 0
            MyResponseCountViewModel.Visibility = System.Windows.Visibility.Visible
        Catch ex As Exception
            HandleException(ex, "ShowResponseCounter()", False)
        End Try
    End Sub

    Private Sub HideResponseCounter()
        MyResponseCountViewModel.Visibility = System.Windows.Visibility.Collapsed
    End Sub

#End Region

#Region "Polling Results"

    ''' <summary>
    ''' SkipResultsMode hides the results. The results fly in only for a slide with a correct
    ''' answer, so the team poll shows none. ForceFlyIn and ForceFlyOut make a fly happen once
    ''' whatever the opacity.
    ''' </summary>
    Public Sub ShowResults(ByVal AnswerOrdinalToHighlight As Integer)
        If SkipResultsMode = False Then
            Dim HasCorrectAnswer As Boolean = False
            For Each TargetAnswer In MyPollingSlide.Question.Answers
                If TargetAnswer.AnswerIsCorrect Then HasCorrectAnswer = True
            Next
            If HasCorrectAnswer Then
                If PollingResultsContentControl.Opacity = 0 Or ForceFlyIn Then
                    FlyInContentControl(PollingResultsContentControl)
                    ForceFlyIn = False
                End If
            End If
        Else
            If PollingResultsContentControl.Opacity = 1 Or ForceFlyOut Then
                FlyOutContentControl(PollingResultsContentControl)
                ForceFlyOut = False
            End If
        End If
        UpdateResults(AnswerOrdinalToHighlight)
    End Sub

    Public Sub HideResults()
        If PollingResultsContentControl.Opacity = 1 Or ForceFlyOut Then
            FlyOutContentControl(PollingResultsContentControl)
            ForceFlyOut = False
        End If
    End Sub

    Public Sub UpdateResults(ByVal AnswerOrdinalToHighlight As Integer)
        Try
            CalculateResponseSummary()
            MySlideResponseSummaryViewModel.AnswerResponseSummaryViewModels = ActiveAnswerResponseSummaryViewModels
            ' 0 clears the highlight; the same ordinal twice in a row highlights every answer.
            MySlideResponseSummaryViewModel.HighlightedAnswerOrdinal = AnswerOrdinalToHighlight
            ' The results are handed to the control as its data context: its content is the frame
            ' that holds the messages, the response count and the countdown, which must stay.
            PollingResultsContentControl.DataContext = MySlideResponseSummaryViewModel
        Catch ex As Exception
            HandleException(ex, "UpdateResults()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Counts the responses to each answer of the polled slide. PercentResponses is a fraction of
    ''' all responses: 3 of 12 gives 0.25.
    ''' </summary>
    Private Sub CalculateResponseSummary()
        Try
            Dim IgnoredReasons As New System.ComponentModel.BindingList(Of String)
            Dim AnswerSummary As AnswerResponseSummaryViewModel
            Dim ResponseCounts As ARServiceForFileSystem.QuestionAnswerResponseCounts
            ActiveAnswerResponseSummaryViewModels.Clear()

            ' While a poll is open, counts are asked for with poll ordinal 0; after it closes, with
            ' the most recent poll's ordinal.
            If MyPollingSession.IsPolling Then
                ResponseCounts = MyARServiceForFileSystem.GetQuestionAnswerResponseCounts(MyPollingSession.SessionKey, 0, False, IgnoredReasons)
            Else
                ResponseCounts = MyARServiceForFileSystem.GetQuestionAnswerResponseCounts(MyPollingSession.SessionKey, MyPollingSession.MostRecentPollOrdinal, False, IgnoredReasons)
            End If

            For Each TargetAnswer As ARModels.Answer In MyPollingSlide.Question.Answers
                AnswerSummary = New AnswerResponseSummaryViewModel
                AnswerSummary.OrdinalLabelType = MySlideResponseSummaryViewModel.OrdinalLabelType
                AnswerSummary.ResultsType = MySlideResponseSummaryViewModel.ResultsType
                AnswerSummary.Ordinal = TargetAnswer.AnswerOrdinal
                AnswerSummary.IsCorrect = TargetAnswer.AnswerIsCorrect
                AnswerSummary.PercentResponses = 0
                AnswerSummary.AbsoluteResponses = 0
                For Each TargetCount As ARServiceForFileSystem.AnswerResponseCount In ResponseCounts.AnswerResponseCounts
                    If TargetCount.AnswerOrdinal = TargetAnswer.AnswerOrdinal Then
                        AnswerSummary.PercentResponses = CSng(TargetCount.ResponseCount / ResponseCounts.TotalResponseCount())
                        AnswerSummary.AbsoluteResponses = TargetCount.ResponseCount
                    End If
                Next
                ActiveAnswerResponseSummaryViewModels.Add(AnswerSummary)
            Next
        Catch ex As Exception
            HandleException(ex, "CalculateResponseSummary()", False)
        End Try
    End Sub

    Private Sub ToggleAnswerOrdinalLabelType()
        If MySlideResponseSummaryViewModel.OrdinalLabelType = SlideResponseSummaryViewModel.OrdinalLabelTypeEnumeration.Alpha Then
            MySlideResponseSummaryViewModel.OrdinalLabelType = SlideResponseSummaryViewModel.OrdinalLabelTypeEnumeration.Numeric
        Else
            MySlideResponseSummaryViewModel.OrdinalLabelType = SlideResponseSummaryViewModel.OrdinalLabelTypeEnumeration.Alpha
        End If
    End Sub

    Private Sub ToggleResultsType()
        If MySlideResponseSummaryViewModel.ResultsType = SlideResponseSummaryViewModel.ResultsTypeEnum.Percent Then
            MySlideResponseSummaryViewModel.ResultsType = SlideResponseSummaryViewModel.ResultsTypeEnum.Numeric
        Else
            MySlideResponseSummaryViewModel.ResultsType = SlideResponseSummaryViewModel.ResultsTypeEnum.Percent
        End If
    End Sub

#End Region

End Class
