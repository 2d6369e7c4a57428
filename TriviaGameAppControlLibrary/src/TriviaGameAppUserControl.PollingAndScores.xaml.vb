' Runs the play side of the trivia game: it marks a slide's correct answer and validates its
' points, starts a game from a chosen template session, opens and closes polling on slides, builds
' the team-choice slide with matching team filters, and shows scores. StartTriviaGame loads the
' template and seeds the ten team view models. PlayGameButton_Click shows the title screen with
' StartGame queued as the next state. StartGame creates and stores the polling session, then polls
' the team slide first. Each poll runs from OpenPolling to ClosePolling; ClosePolling moves keypad
' responses into the session and recalculates team scores, which ShowScores then displays.
' Progress is tracked through CurrentState, NextState and CurrentStateDuration, and
' MyPollingSession is reassigned from the result of each service call.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports ARModels
Imports HardwarePollingManager
Imports System.ComponentModel
Imports System.Windows.Controls

Partial Public Class TriviaGameAppUserControl
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Turns the pressed button's name into a zero-based correct-answer index, from
    ''' CorrectAnswer1Button as 0 to CorrectAnswer10Button as 9, and shows that button's selection
    ''' marker. If the name matches no case, the index keeps its previous value.
    ''' </summary>
    Private Sub CorrectAnswerButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim releasedButton As Button = sender

            ' Clears the earlier selection first, so only the newly chosen marker is visible
            ' afterwards.
            ResetCorrectAnswersViewModel()

            Select Case releasedButton.Name
                Case "CorrectAnswer1Button"
                    ConfigureActiveSession_CorrectAnswerIndex = 0
                    SelectedCorrectAnswer1Button.Visibility = Windows.Visibility.Visible
                Case "CorrectAnswer2Button"
                    ConfigureActiveSession_CorrectAnswerIndex = 1
                    SelectedCorrectAnswer2Button.Visibility = Windows.Visibility.Visible
                Case "CorrectAnswer3Button"
                    ConfigureActiveSession_CorrectAnswerIndex = 2
                    SelectedCorrectAnswer3Button.Visibility = Windows.Visibility.Visible
                Case "CorrectAnswer4Button"
                    ConfigureActiveSession_CorrectAnswerIndex = 3
                    SelectedCorrectAnswer4Button.Visibility = Windows.Visibility.Visible
                Case "CorrectAnswer5Button"
                    ConfigureActiveSession_CorrectAnswerIndex = 4
                    SelectedCorrectAnswer5Button.Visibility = Windows.Visibility.Visible
                Case "CorrectAnswer6Button"
                    ConfigureActiveSession_CorrectAnswerIndex = 5
                    SelectedCorrectAnswer6Button.Visibility = Windows.Visibility.Visible
                Case "CorrectAnswer7Button"
                    ConfigureActiveSession_CorrectAnswerIndex = 6
                    SelectedCorrectAnswer7Button.Visibility = Windows.Visibility.Visible
                Case "CorrectAnswer8Button"
                    ConfigureActiveSession_CorrectAnswerIndex = 7
                    SelectedCorrectAnswer8Button.Visibility = Windows.Visibility.Visible
                Case "CorrectAnswer9Button"
                    ConfigureActiveSession_CorrectAnswerIndex = 8
                    SelectedCorrectAnswer9Button.Visibility = Windows.Visibility.Visible
                Case "CorrectAnswer10Button"
                    ConfigureActiveSession_CorrectAnswerIndex = 9
                    SelectedCorrectAnswer10Button.Visibility = Windows.Visibility.Visible
            End Select

            ' Raises the answer count so it includes the correct answer. For example, choosing
            ' CorrectAnswer7Button gives index 6; with 4 answers configured, 7 > 4, so
            ' SetNumberOfAnswers("NumberOfAnswers7Button") is called.
            If ConfigureActiveSession_CorrectAnswerIndex + 1 > ConfigureActiveSession_NumberOfAnswers Then
                SetNumberOfAnswers("NumberOfAnswers" + CStr(ConfigureActiveSession_CorrectAnswerIndex + 1) + "Button")
            End If

            ' The points entry and the Next button are revealed only once a correct answer has
            ' been picked.
            AnswerPointsTextBlock.Visibility = Windows.Visibility.Visible
            AnswerPointsGrid.Visibility = Windows.Visibility.Visible
            NextSlideSettingsButton.Visibility = Windows.Visibility.Visible

        Catch ex As Exception
            HandleException(ex, NameOf(CorrectAnswerButton_Click), False)
        End Try
    End Sub
    ''' <summary>
    ''' Re-validates on every key release. Invalid input gets a red border and a visible message,
    ''' and moving on to the next settings page is blocked until the value is valid again.
    ''' </summary>
    Private Sub AnswerPointsTextBox_KeyUp(sender As Object, e As KeyEventArgs)
        Try
            If IsValidAnswerPoints() Then
                AnswerPointsTextBox.BorderBrush = Media.Brushes.Gray
                AnswerPointsValidationMsg.Visibility = Visibility.Hidden
                NextSlideSettingsButton.IsEnabled = True
            Else
                AnswerPointsTextBox.BorderBrush = Media.Brushes.Red
                AnswerPointsValidationMsg.Visibility = Visibility.Visible
                NextSlideSettingsButton.IsEnabled = False
            End If

        Catch ex As Exception
            HandleException(ex, NameOf(AnswerPointsTextBox_KeyUp), False)
        End Try
    End Sub
    ''' <summary>
    ''' Valid means non-blank, accepted by IsNumeric, containing no decimal point, and within 0 to
    ''' 10000 inclusive. For example, "12.5" fails the dot check, "-3" fails the range check,
    ''' "10000" passes and "10001" fails.
    ''' </summary>
    Private Function IsValidAnswerPoints() As Boolean
        Dim IsValid As Boolean = True

        Try
            If String.IsNullOrWhiteSpace(AnswerPointsTextBox.Text) Then
                IsValid = False
            ElseIf Not IsNumeric(AnswerPointsTextBox.Text) Then
                IsValid = False
            ElseIf AnswerPointsTextBox.Text.Contains(".") Then
                IsValid = False
            Else
                ' This implicit conversion can throw for numeric text that does not fit an
                ' Integer; the Catch below then reports the value as invalid rather than raising
                ' an error.
                Dim intAnswerPoints As Integer = AnswerPointsTextBox.Text
                If intAnswerPoints < 0 Or intAnswerPoints > 10000 Then
                    IsValid = False
                End If
            End If
        Catch ex As Exception
            IsValid = False
        End Try

        Return IsValid

    End Function
    Private Sub ShowQuestionsButton_Click(sender As Object, e As RoutedEventArgs)
        ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.QuestionListView)
    End Sub

    ''' <summary>
    ''' Does nothing when there are no sessions, and falls back to the first session when none is
    ''' selected. The answers on the template's last slide are treated as the team list.
    ''' </summary>
    Private Sub StartTriviaGame()
        Try
            If SessionsListBox.Items.Count > 0 Then
                If SessionsListBox.SelectedItems.Count = 0 Then
                    SessionsListBox.SelectedIndex = 0
                End If

                Dim TargetTemplateSessionHeader As SessionHeader = SessionsListBox.SelectedItem
                ' Loads the full template by its key, because the list box holds only headers.
                MyTemplateSessionForEditing = MyARServiceForFileSystem.GetTemplateSession(TargetTemplateSessionHeader.SessionKey)
                MySessionSettingsViewModel.SessionName = MyTemplateSessionForEditing.SessionName
                MySessionSettingsViewModel.GameBoardStyle = MyGameAppViewModel.GameBoardStyle

                ' Resets all ten team entries to disabled, unchecked and named "Team n", where n =
                ' t + 1, before the template's teams are applied.
                For t As Integer = 0 To 9
                    MySessionSettingsViewModel.TeamConfigurationViewModels(t).IsEnabled = False
                    MySessionSettingsViewModel.TeamConfigurationViewModels(t).IsChecked = False
                    MySessionSettingsViewModel.TeamConfigurationViewModels(t).Ordinal = t + 1
                    MySessionSettingsViewModel.TeamConfigurationViewModels(t).TeamName = "Team " & CStr(t + 1)
                Next

                ' AnswerOrdinal is 1-based, so answer 3 enables TeamConfigurationViewModels(2). An
                ' ordinal outside 1 to 10 throws, and the exception handler takes over.
                For Each teamAnswer In MyTemplateSessionForEditing.Slides.Last.Question.Answers
                    MySessionSettingsViewModel.TeamConfigurationViewModels(teamAnswer.AnswerOrdinal - 1).IsEnabled = True
                    MySessionSettingsViewModel.TeamConfigurationViewModels(teamAnswer.AnswerOrdinal - 1).TeamName = teamAnswer.AnswerText
                Next

                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PlayGameSetupConfirmationView)

                TriviaGridItemsControl.ItemsSource = MyGameAppViewModel.SlideTiles

            End If

        Catch ex As Exception
            HandleException(ex, NameOf(StartTriviaGame), False)
        End Try
    End Sub
    ''' <summary>
    ''' Only raises GameStart; whatever handles that event decides what happens next.
    ''' </summary>
    Private Sub StartGameButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            RaiseEvent GameStart()
        Catch ex As Exception
            HandleException(ex, NameOf(StartGameButton_Click), False)
        End Try
    End Sub
    ''' <summary>
    ''' Queues StartGame to follow the title screen, binds the title view to the session settings,
    ''' and starts the instructional slides.
    ''' </summary>
    Private Sub PlayGameButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            CurrentStateDuration = 0
            CurrentState = StateEnumeration.ShowGameTitle
            NextState = StateEnumeration.StartGame
            TitleScreenViewContent.DataContext = MySessionSettingsViewModel
            ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.TitleScreenView)

            StartInstructionalSlidesStoryboard()
        Catch ex As Exception
            HandleException(ex, NameOf(PlayGameButton_Click), False)
        End Try
    End Sub
    ''' <summary>
    ''' The order matters here. The team slide and filters are added to the session object, then
    ''' stored with PutPollingSession, and only then polled. This is because the service's
    ''' OpenPolling works from the session key and the slide ordinal.
    ''' </summary>
    Private Sub StartGame()
        Try
            MyPollingSession = MyARServiceForFileSystem.CreatePollingSession(MyTemplateSessionForEditing.SessionKey)

            TriviaGridItemsControl.DataContext = MyGameAppViewModel

            MyGameAppViewModel.OrderSlidesToGameView(MyPollingSession.Slides)

            Dim teamNames As New List(Of String)

            For Each Team As TeamConfigurationViewModel In MySessionSettingsViewModel.TeamConfigurationViewModels
                If Team.IsEnabled Then
                    ' A blank or whitespace-only name falls back to the team's ordinal; for
                    ' example, ordinal 3 becomes "Team 3".
                    If Team.TeamName.Trim = "" Then
                        teamNames.Add("Team " & CStr(Team.Ordinal))
                    Else
                        teamNames.Add(Team.TeamName)
                    End If
                End If
            Next

            RecreateTeams(MyPollingSession, teamNames)
            MyARServiceForFileSystem.PutPollingSession(MyPollingSession)

            PollTeamSlide()

            TriviaGridItemsControl.ItemsSource = MyGameAppViewModel.SlideTiles

        Catch ex As Exception
            HandleException(ex, NameOf(StartGame), False)
        End Try
    End Sub


    ''' <summary>
    ''' If no polling session exists, the resulting exception is passed to HandleException instead
    ''' of propagating.
    ''' </summary>
    Public Sub DiscardPollingSession()
        Try
            MyARServiceForFileSystem.DiscardPollingSession(MyPollingSession.SessionKey)
        Catch ex As Exception
            HandleException(ex, NameOf(DiscardPollingSession), False)
        End Try
    End Sub
    Private Sub GoBackToMainSessionListViewButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PlayGameView)
        Catch ex As Exception
            HandleException(ex, "CancelStartGameButton_Click", False)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes only when a session is selected and the user confirms with OK.
    ''' </summary>
    Private Sub DeleteGameButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            If SessionsListBox.SelectedItems.Count > 0 Then
                If MsgBox("Permanently delete selected template session?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                    DeleteTemplateSession(SessionsListBox.SelectedItem)
                End If
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(DeleteGameButton_Click), False)
        End Try
    End Sub
    ''' <summary>
    ''' Parks the state machine on ChooseGameSession for both the current and the next state with
    ''' zero duration. It then deletes the full template fetched by key, refreshes the list and
    ''' returns to the session list view.
    ''' </summary>
    Private Sub DeleteTemplateSession(TargetSessionHeader As SessionHeader)
        Try
            CurrentStateDuration = 0
            CurrentStateSecondsRemaining = CurrentStateDuration
            CurrentState = StateEnumeration.ChooseGameSession
            NextState = StateEnumeration.ChooseGameSession
            MyARServiceForFileSystem.DeleteTemplateSession(MyARServiceForFileSystem.GetTemplateSession(TargetSessionHeader.SessionKey))
            ReloadSessionHeaders()
            ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PlayGameView)
        Catch ex As Exception
            HandleException(ex, NameOf(DeleteTemplateSession), False)
        End Try
    End Sub
    Private Sub InvokePollingQuestionButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim invokePollingButton As Button = sender
            ' Tag holds a 1-based slide number; subtracting 1 gives the zero-based index that
            ' OpenPolling expects. Tag is late-bound and converted at run time.
            OpenPolling(invokePollingButton.Tag - 1)
        Catch ex As Exception
            HandleException(ex, NameOf(InvokePollingQuestionButton_Click), False)
        End Try
    End Sub
    ''' <summary>
    ''' SlideOrdinal is 1-based, so used as a zero-based index it points at the following slide. For
    ''' example, with 5 slides, slide 3 leads to index 3 (slide 4), while slide 5 equals the count
    ''' and wraps to index 0.
    ''' </summary>
    Private Sub PollNextSlide()
        Try
            Dim slideOrdinal As Integer = MyPollingSlide.SlideOrdinal
            If MyPollingSlide.SlideOrdinal = MyPollingSession.Slides.Count Then
                slideOrdinal = 0
            End If
            OpenPolling(slideOrdinal)
        Catch ex As Exception
            HandleException(ex, NameOf(PollNextSlide), False)
        End Try
    End Sub
    ''' <summary>
    ''' TargetSlideIndex is zero-based. The service opens the poll by the slide's 1-based ordinal,
    ''' and the hardware poll is opened for that slide's answer count. The result becomes True once
    ''' the hardware poll has opened and the event has been raised, even if a later view or message
    ''' step fails.
    ''' </summary>
    Private Function OpenPolling(TargetSlideIndex As Integer) As Boolean
        Dim pollingIsOpen As Boolean = False

        Try
            MyGameAppViewModel.ActiveSlideTile.Slide = MyPollingSession.Slides(TargetSlideIndex)

            MyGameAppViewModel.SlideTiles(TargetSlideIndex).IsPolled = True

            MyPollingSession = MyARServiceForFileSystem.OpenPolling(MyPollingSession.SessionKey, MyGameAppViewModel.ActiveSlideTile.Slide.SlideOrdinal)

            ' Both ordinals are 1-based. For example, if MostRecentPollOrdinal is 2, Polls(1) is
            ' read; if its SlideOrdinal is 4, Slides(3) becomes the polling slide.
            MyPollingSlide = MyPollingSession.Slides(MyPollingSession.Polls(MyPollingSession.MostRecentPollOrdinal - 1).SlideOrdinal - 1)

            Dim openedPollHeader As HardwarePollingManager.PollHeader = MyHardwarePollingManager.OpenPolling(MyPollingSlide.Question.Answers.Count)

            RaiseEvent PollingSessionStarted(openedPollHeader)

            pollingIsOpen = True

            ' CurrentState is checked here before being overwritten below. This is why
            ' PollTeamSlide sets PollTeamQuestion before calling in, which selects the team-slide
            ' view.
            If CurrentState = StateEnumeration.PollTeamQuestion Then
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.TeamSlidePollingView)
            Else
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PollingView)
            End If

            StartSlideEntranceStoryboard()

            ' After the view appears, the state becomes OpenPolling with StartCountdown next,
            ' which the presenter triggers with the space bar.
            CurrentStateDuration = 0
            CurrentStateSecondsRemaining = CurrentStateDuration
            CurrentState = StateEnumeration.OpenPolling
            NextState = StateEnumeration.StartCountdown

            ShowResponseCounter()
            ShowAudienceMessage("Please Vote Now")
            ShowPresenterMessage("Polling open.  Press space bar to start countdown...")

        Catch ex As Exception
            HandleException(ex, NameOf(OpenPolling) & "()", False)
        End Try

        Return pollingIsOpen

    End Function
    ''' <summary>
    ''' Closes the hardware poll first, then collects its responses by poll ID. Responses are
    ''' written to the session only if there are any, and this happens before the service closes the
    ''' session's poll and recomputes team scores.
    ''' </summary>
    Private Sub ClosePolling()
        Try
            Dim closedPollHeader As HardwarePollingManager.PollHeader = MyHardwarePollingManager.ClosePolling()

            RaiseEvent PollingClosed(closedPollHeader)

            Dim Responses As New BindingList(Of ARModels.Response)

            Dim HardwarePollingManagerResponses As BindingList(Of HardwarePollingManager.Response) = MyHardwarePollingManager.GetAllResponsesForPollID(closedPollHeader.PollID, True)

            Dim newResponse As ARModels.Response
            For Each HardwarePollingManagerResponse In HardwarePollingManagerResponses
                newResponse = New ARModels.Response
                ' The keypad serial number is used as the participant key, so each keypad counts
                ' as one participant.
                newResponse.ParticipantKey = HardwarePollingManagerResponse.KeypadSerialNumber
                newResponse.SelectedAnswerOrdinal = HardwarePollingManagerResponse.SelectedAnswerOrdinal
                ' The recorded time is when the responses are transferred at close, not when each
                ' keypad answered.
                newResponse.RecordedDateTime = Now()
                newResponse.KeypadID = HardwarePollingManagerResponse.KeypadID
                Responses.Add(newResponse)
            Next

            If Responses.Count > 0 Then MyARServiceForFileSystem.PutResponses(MyPollingSession.SessionKey, Responses)

            MyPollingSession = MyARServiceForFileSystem.ClosePolling(MyPollingSession.SessionKey)
            MyPollingSession = MyARServiceForFileSystem.ReCaclulateTeamScores(MyPollingSession.SessionKey)

        Catch ex As Exception
            HandleException(ex, "CloseTriviaPolling()", False)
        End Try
    End Sub
    ''' <summary>
    ''' Tag gives the team count; a non-numeric Tag means all ten. For example, Tag 4 enables
    ''' entries 0 to 3 and disables 4 to 9. A Tag above 10 throws on the index, and the exception
    ''' handler takes over.
    ''' </summary>
    Private Sub TeamSettingsRadioButton_Checked(sender As Object, e As RoutedEventArgs)
        Try
            Dim TeamSettingsRadioButton As RadioButton = sender
            Dim NumberOfTeams As Integer
            If Not IsNumeric(TeamSettingsRadioButton.Tag) Then
                NumberOfTeams = 10
            Else
                NumberOfTeams = TeamSettingsRadioButton.Tag
            End If
            For iTeam As Integer = 0 To NumberOfTeams - 1
                MySessionSettingsViewModel.TeamConfigurationViewModels(iTeam).IsEnabled = True
            Next
            If NumberOfTeams < 10 Then
                For iTeam As Integer = NumberOfTeams To 9
                    MySessionSettingsViewModel.TeamConfigurationViewModels(iTeam).IsEnabled = False
                Next
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(TeamSettingsRadioButton_Checked) & "()", False)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the session's teams and appends a team-choice slide with ordinal Count + 1. That
    ''' slide has one answer per name, each worth 0 points and marked not correct. A Nothing list
    ''' gives a slide with no answers and no filters. The session is passed ByRef.
    ''' </summary>
    Private Sub RecreateTeams(ByRef TargetSession As Session, TeamNames As List(Of String))
        Try
            TargetSession.DeleteTeams()

            If TeamNames Is Nothing Then
                TeamNames = New List(Of String)
            End If

            Dim LastSlide As New Slide
            LastSlide.SlideOrdinal = TargetSession.Slides.Count + 1
            LastSlide.Question.QuestionText = "Please choose your team..."

            ' For example, the names {"Red", "Blue"} with 6 existing slides produce slide 7, with
            ' answer 1 "Red" and answer 2 "Blue".
            For answerOrdinal As Integer = 1 To TeamNames.Count
                Dim teamAnswer As New Answer
                teamAnswer.AnswerOrdinal = answerOrdinal
                teamAnswer.AnswerText = TeamNames(answerOrdinal - 1)
                teamAnswer.AnswerPoints = 0
                teamAnswer.AnswerIsCorrect = False
                LastSlide.Question.Answers.Add(teamAnswer)
            Next
            ' The background path comes from the template's resource folder, not from the polling
            ' session.
            LastSlide.BackgroundImageFileFullPath = MyARServiceForFileSystem.TemplateSessionResourcesPathAbsolute(MyTemplateSessionForEditing.SessionKey) & "\DefaultSlideBackground.jpg"
            TargetSession.Slides.Add(LastSlide)

            ' This is the slide just appended, so every filter built below refers to the
            ' team-choice slide.
            Dim TargetSlide As Slide = TargetSession.Slides.Last
            ' Each team filter matches the answer at position t + 1 on the team slide, whose
            ' QuestionID is that slide's ordinal. For example, the "Red" filter matches answer 1
            ' of question 7.
            For t As Integer = 0 To TargetSlide.Question.Answers.Count - 1
                Dim teamFilter As New Filter
                teamFilter.FilterName = TargetSlide.Question.Answers(t).AnswerText
                teamFilter.IsTeam = True
                teamFilter.TeamName = teamFilter.FilterName
                Dim teamFilterQuestion As New FilterQuestion
                teamFilterQuestion.QuestionID = TargetSlide.SlideOrdinal
                teamFilterQuestion.AnswerOrdinals.Add(t + 1)
                teamFilter.FilterQuestions.Add(teamFilterQuestion)
                TargetSession.Filters.Add(teamFilter)
            Next

        Catch ex As Exception
            HandleException(ex, NameOf(RecreateTeams) & "()", False)
        End Try
    End Sub
    ''' <summary>
    ''' The team slide is always the last one appended, so its index is Count - 1. CurrentState must
    ''' be set before the call because OpenPolling reads it to pick the view; OpenPolling then
    ''' replaces both states with OpenPolling and StartCountdown.
    ''' </summary>
    Private Sub PollTeamSlide()
        Try
            CurrentState = StateEnumeration.PollTeamQuestion
            NextState = StateEnumeration.ChooseNextSlide

            OpenPolling(MyPollingSession.Slides.Count - 1)

        Catch ex As Exception
            HandleException(ex, NameOf(PollTeamSlide) & "()", False)
        End Try
    End Sub
    Private Sub RecalculateScores()
        Try
            ' Replaces the in-memory session with the one returned after recalculation, so later
            ' score displays use the new totals.
            MyPollingSession = MyARServiceForFileSystem.ReCaclulateTeamScores(MyPollingSession.SessionKey)
        Catch ex As Exception
            HandleException(ex, NameOf(RecalculateScores) & "()", False)
        End Try
    End Sub
    ''' <summary>
    ''' Shows scores only when the polled slide has a correct answer. The team-choice slide has
    ''' none, so nothing is shown after it. LastScore drives the score shooter and TotalScore drives
    ''' the scoring wheel, both fed from the session's team filters.
    ''' </summary>
    Private Sub ShowScores(TargetScoreDislpayType As TeamScoresViewModel.ScoreDislpayTypeEnumeration)
        Try
            Dim hasCorrectAnswer As Boolean = False
            For Each slideAnswer In MyPollingSlide.Question.Answers
                If slideAnswer.AnswerIsCorrect Then
                    hasCorrectAnswer = True
                End If
            Next

            If hasCorrectAnswer Then
                MyTeamScoresViewModel.LoadTeamScoreViewModels(MyPollingSession.TeamFilters, TargetScoreDislpayType)
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.ScoresView)

                TeamScoresListBox.ItemsSource = MyTeamScoresViewModel.TeamScoreListBox.ItemsSource

                Select Case TargetScoreDislpayType
                    Case TeamScoresViewModel.ScoreDislpayTypeEnumeration.LastScore
                        ScoreShooterControl.Visibility = Visibility.Visible
                        StartSlideScoreSoundEffectsStoryboard()
                        ' Teams are copied by position, and t ends as the team count, which caps
                        ' how many entries the control displays. For example, 3 teams fill
                        ' Teams(0) to Teams(2) and set the cap to 3.
                        Dim t As Integer = 0
                        For Each TeamScore As TeamScoreViewModel In MyTeamScoresViewModel.TeamScoreViewModels
                            ScoreShooterControl.Teams(t).TeamOrdinal = t + 1
                            ScoreShooterControl.Teams(t).TeamName = TeamScore.TeamName
                            ' ScoreValueToDisplay is converted to Double for the animation
                            ' controls.
                            ScoreShooterControl.Teams(t).Score = CDbl(TeamScore.ScoreValueToDisplay)
                            t = t + 1
                        Next
                        ScoreShooterControl.MaxTeamOrdinalToDisplay = t
                        ScoreShooterControl.Start()
                    Case TeamScoresViewModel.ScoreDislpayTypeEnumeration.TotalScore
                        ScoringWheelControl.Visibility = Visibility.Visible
                        StartLeaderboardSoundEffectsStoryboard()
                        Dim t As Integer = 0
                        For Each TeamScore As TeamScoreViewModel In MyTeamScoresViewModel.TeamScoreViewModels
                            ScoringWheelControl.Teams(t).TeamOrdinal = t + 1
                            ScoringWheelControl.Teams(t).TeamName = TeamScore.TeamName
                            ScoringWheelControl.Teams(t).Score = CDbl(TeamScore.ScoreValueToDisplay)
                            t = t + 1
                        Next
                        ScoringWheelControl.MaxTeamOrdinalToDisplay = t
                        ScoringWheelControl.Start()
                End Select
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(ShowScores) & "()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Changes only NextState; CurrentState stays as it was. The audience and presenter messages
    ''' are shown even when ShowScores displays nothing.
    ''' </summary>
    Private Sub ShowLeaderboard()
        Try
            CurrentStateDuration = 0
            NextState = StateEnumeration.ChooseNextSlide
            ShowScores(TeamScoresViewModel.ScoreDislpayTypeEnumeration.TotalScore)
            ShowAudienceMessage("Leader Board")
            ShowPresenterMessage("Press space bar when done...")
        Catch ex As Exception
            HandleException(ex, NameOf(ShowLeaderboard) & "()", False)
        End Try
    End Sub
    Private Sub ShowPresenterMessage(TargetMessage As String)
        MyPresenterMessageViewModel.ShowMessage(TargetMessage)
    End Sub
    Private Sub HideMessage()
        MyPresenterMessageViewModel.HideMessage()
    End Sub
    ''' <summary>
    ''' Re-assigns the DataContext after setting the text, so the frame always binds to the current
    ''' message view model.
    ''' </summary>
    Private Sub ShowAudienceMessage(TargetMessage As String)
        MyAudienceMessageViewModel.MessageText = TargetMessage
        FrameAudienceMessageContentControl.DataContext = MyAudienceMessageViewModel
    End Sub

End Class
