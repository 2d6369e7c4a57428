' Drives slide setup, game start and keypad polling for the game screen. On the setup screen,
' SetNumberOfAnswers and CorrectAnswerButton_Click share ConfigureActiveSession_NumberOfAnswers
' and ConfigureActiveSession_CorrectAnswerIndex, and each calls the other's checks so the chosen
' correct answer never lies beyond the answer count. StartScholarGame loads the selected template
' and fills the ten team slots. PlayGameButton_Click moves to the title state, and StartGame then
' builds a polling session from that same template. OpenPolling and ClosePolling pair the
' file-system service with the hardware manager, and each replaces MyPollingSession with the
' session the service returns. Every handler sends failures to HandleException with False.
Imports System.ComponentModel
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports ARModels
Imports ARServiceForFileSystem
Imports HardwarePollingManager
Imports PowerPointAutomation
Imports ScoringControlsLibrary

Partial Public Class ScholarGameAppUserControl
    Inherits UserControl

    '<Summary>
    'Resets NumberOfAnswersViewModel
    '</Summary>
    Private Sub ResetNumberOfAnswersViewModel()
        ' Hides all ten answer-count markers so that only the one SetNumberOfAnswers shows next
        ' stays visible; a new count button needs its marker added here as well.
        SelectedNumberOfAnswers1Button.Visibility = Visibility.Hidden
        SelectedNumberOfAnswers2Button.Visibility = Visibility.Hidden
        SelectedNumberOfAnswers3Button.Visibility = Visibility.Hidden
        SelectedNumberOfAnswers4Button.Visibility = Visibility.Hidden
        SelectedNumberOfAnswers5Button.Visibility = Visibility.Hidden
        SelectedNumberOfAnswers6Button.Visibility = Visibility.Hidden
        SelectedNumberOfAnswers7Button.Visibility = Visibility.Hidden
        SelectedNumberOfAnswers8Button.Visibility = Visibility.Hidden
        SelectedNumberOfAnswers9Button.Visibility = Visibility.Hidden
        SelectedNumberOfAnswers10Button.Visibility = Visibility.Hidden
    End Sub

    '<Summary>
    'Resets CorrectAnswersViewModel
    '</Summary>
    Private Sub ResetCorrectAnswersViewModel()
        ' Hides all ten correct-answer markers. Callers use it before showing a new choice and
        ' when a smaller answer count leaves the chosen answer out of range.
        SelectedCorrectAnswer1Button.Visibility = Visibility.Hidden
        SelectedCorrectAnswer2Button.Visibility = Visibility.Hidden
        SelectedCorrectAnswer3Button.Visibility = Visibility.Hidden
        SelectedCorrectAnswer4Button.Visibility = Visibility.Hidden
        SelectedCorrectAnswer5Button.Visibility = Visibility.Hidden
        SelectedCorrectAnswer6Button.Visibility = Visibility.Hidden
        SelectedCorrectAnswer7Button.Visibility = Visibility.Hidden
        SelectedCorrectAnswer8Button.Visibility = Visibility.Hidden
        SelectedCorrectAnswer9Button.Visibility = Visibility.Hidden
        SelectedCorrectAnswer10Button.Visibility = Visibility.Hidden
    End Sub

    Private Sub NumberOfAnswersButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' The button's Name, not its content, picks the count, so the XAML names must match
            ' the Case strings in SetNumberOfAnswers exactly.
            Dim ClickedButton As Button = sender
            SetNumberOfAnswers(ClickedButton.Name)
        Catch ex As Exception
            HandleException(ex, "NumberOfAnswersButton_Click", False)
        End Try
    End Sub


    '<Summary>
    'Sets the number of answers and makes appropriate UI changes
    '</Summary>
    Private Sub SetNumberOfAnswers(ClickedButtonName As String)
        Try

            ' Markers are cleared first and then one is shown. A name that matches no case leaves
            ' the count unchanged with every marker hidden.
            ResetNumberOfAnswersViewModel()

            ' Maps the button name to a one-based count, so "NumberOfAnswers4Button" gives 4 and
            ' shows marker 4. CorrectAnswerButton_Click also calls this with a name built from the
            ' correct index.
            Select Case ClickedButtonName
                Case "NumberOfAnswers1Button"
                    ConfigureActiveSession_NumberOfAnswers = 1
                    SelectedNumberOfAnswers1Button.Visibility = Visibility.Visible
                Case "NumberOfAnswers2Button"
                    ConfigureActiveSession_NumberOfAnswers = 2
                    SelectedNumberOfAnswers2Button.Visibility = Visibility.Visible
                Case "NumberOfAnswers3Button"
                    ConfigureActiveSession_NumberOfAnswers = 3
                    SelectedNumberOfAnswers3Button.Visibility = Visibility.Visible
                Case "NumberOfAnswers4Button"
                    ConfigureActiveSession_NumberOfAnswers = 4
                    SelectedNumberOfAnswers4Button.Visibility = Visibility.Visible
                Case "NumberOfAnswers5Button"
                    ConfigureActiveSession_NumberOfAnswers = 5
                    SelectedNumberOfAnswers5Button.Visibility = Visibility.Visible
                Case "NumberOfAnswers6Button"
                    ConfigureActiveSession_NumberOfAnswers = 6
                    SelectedNumberOfAnswers6Button.Visibility = Visibility.Visible
                Case "NumberOfAnswers7Button"
                    ConfigureActiveSession_NumberOfAnswers = 7
                    SelectedNumberOfAnswers7Button.Visibility = Visibility.Visible
                Case "NumberOfAnswers8Button"
                    ConfigureActiveSession_NumberOfAnswers = 8
                    SelectedNumberOfAnswers8Button.Visibility = Visibility.Visible
                Case "NumberOfAnswers9Button"
                    ConfigureActiveSession_NumberOfAnswers = 9
                    SelectedNumberOfAnswers9Button.Visibility = Visibility.Visible
                Case "NumberOfAnswers10Button"
                    ConfigureActiveSession_NumberOfAnswers = 10
                    SelectedNumberOfAnswers10Button.Visibility = Visibility.Visible

            End Select
            ' Once a count is set, the correct-answer picker appears.
            CorrectAnswerTextBlock.Visibility = Visibility.Visible
            CorrectAnswerGrid.Visibility = Visibility.Visible
            ' The index is zero-based and the count one-based, so index + 1 is the chosen answer's
            ' number. With answer 5 chosen (index 4) and the count cut to 3, 5 > 3, so the markers
            ' clear and Next hides until a new pick. The index itself stays 4.
            If ConfigureActiveSession_CorrectAnswerIndex + 1 > ConfigureActiveSession_NumberOfAnswers Then
                'if we are reducing the number of answers the program an answer prompt is displayed for a choice that no longer exists
                'need to reset those choices so there is no confusion
                ResetCorrectAnswersViewModel()
                NextSlideSettingsButton.Visibility = Visibility.Hidden
            End If
        Catch ex As Exception
            HandleException(ex, "SetNumberOfAnswers", False)
        End Try

    End Sub

    Private Sub CorrectAnswerButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' As with the count buttons, the button Name selects the value, here a zero-based
            ' index, so CorrectAnswer1Button gives 0.
            Dim ClickedButton As Button = sender
            ResetCorrectAnswersViewModel()
            Select Case ClickedButton.Name
                Case "CorrectAnswer1Button"
                    ConfigureActiveSession_CorrectAnswerIndex = 0
                    SelectedCorrectAnswer1Button.Visibility = Visibility.Visible
                Case "CorrectAnswer2Button"
                    ConfigureActiveSession_CorrectAnswerIndex = 1
                    SelectedCorrectAnswer2Button.Visibility = Visibility.Visible
                Case "CorrectAnswer3Button"
                    ConfigureActiveSession_CorrectAnswerIndex = 2
                    SelectedCorrectAnswer3Button.Visibility = Visibility.Visible
                Case "CorrectAnswer4Button"
                    ConfigureActiveSession_CorrectAnswerIndex = 3
                    SelectedCorrectAnswer4Button.Visibility = Visibility.Visible
                Case "CorrectAnswer5Button"
                    ConfigureActiveSession_CorrectAnswerIndex = 4
                    SelectedCorrectAnswer5Button.Visibility = Visibility.Visible
                Case "CorrectAnswer6Button"
                    ConfigureActiveSession_CorrectAnswerIndex = 5
                    SelectedCorrectAnswer6Button.Visibility = Visibility.Visible
                Case "CorrectAnswer7Button"
                    ConfigureActiveSession_CorrectAnswerIndex = 6
                    SelectedCorrectAnswer7Button.Visibility = Visibility.Visible
                Case "CorrectAnswer8Button"
                    ConfigureActiveSession_CorrectAnswerIndex = 7
                    SelectedCorrectAnswer8Button.Visibility = Visibility.Visible
                Case "CorrectAnswer9Button"
                    ConfigureActiveSession_CorrectAnswerIndex = 8
                    SelectedCorrectAnswer9Button.Visibility = Visibility.Visible
                Case "CorrectAnswer10Button"
                    ConfigureActiveSession_CorrectAnswerIndex = 9
                    SelectedCorrectAnswer10Button.Visibility = Visibility.Visible
            End Select
            ' With a count of 3, clicking CorrectAnswer6Button sets index 5, and 6 > 3 calls
            ' SetNumberOfAnswers("NumberOfAnswers6Button"). The count becomes 6, and that method's
            ' own check, 6 > 6, is false, so the new correct marker is not cleared.
            If ConfigureActiveSession_CorrectAnswerIndex + 1 > ConfigureActiveSession_NumberOfAnswers Then
                'if the user selects a correct answer that is greater than the number of questions, bump up the number of questions
                SetNumberOfAnswers("NumberOfAnswers" & (ConfigureActiveSession_CorrectAnswerIndex + 1) & "Button")
            End If
            ' Next is shown only after a correct answer is picked; SetNumberOfAnswers hides it
            ' again when that pick falls out of range.
            NextSlideSettingsButton.Visibility = Visibility.Visible
        Catch ex As Exception
            HandleException(ex, "CorrectAnswerButton_Click", False)
        End Try
    End Sub

    Private Sub ShowQuestionsButton_Click(sender As Object, e As RoutedEventArgs)
        ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.QuestionListView)
    End Sub


    Private Sub StartScholarGame()
        Try
            ' Does nothing when the list is empty, and uses the first session when none is
            ' selected.
            If SessionsListBox.Items.Count > 0 Then
                If SessionsListBox.SelectedItems.Count = 0 Then SessionsListBox.SelectedIndex = 0
                Dim SelectedSessionHeader As SessionHeader = SessionsListBox.SelectedItem
                ' The full template is loaded by key and kept in MyTemplateSessionForEditing,
                ' which StartGame later reads, so this must run before StartGame.
                MyTemplateSessionForEditing = MyARServiceForFileSystem.GetTemplateSession(SelectedSessionHeader.SessionKey)

                'Setup the sessionsettings view model
                MySessionSettingsViewModel.SessionName = MyTemplateSessionForEditing.SessionName
                MySessionSettingsViewModel.GameBoardStyle = MyGameAppViewModel.GameBoardStyle
                ' Resets every one of the ten team slots to disabled, unchecked, ordinal i + 1 and
                ' the name "Team i+1". TeamConfigurationViewModels must hold at least ten entries.
                For i As Integer = 0 To 9
                    MySessionSettingsViewModel.TeamConfigurationViewModels(i).IsEnabled = False
                    MySessionSettingsViewModel.TeamConfigurationViewModels(i).IsChecked = False
                    MySessionSettingsViewModel.TeamConfigurationViewModels(i).Ordinal = i + 1
                    MySessionSettingsViewModel.TeamConfigurationViewModels(i).TeamName = "Team " & i + 1
                Next

                ' Teams come from the answers of the last slide's question. Each one-based
                ' AnswerOrdinal picks a slot, so answer 3 with text "Red" enables slot 2 and names
                ' it Red. An ordinal outside 1 to 10 throws, and so does Last on an empty slide
                ' list, and the error goes to HandleException.
                For Each TargetAnswer In MyTemplateSessionForEditing.Slides.Last.Question.Answers
                    MySessionSettingsViewModel.TeamConfigurationViewModels(TargetAnswer.AnswerOrdinal - 1).IsEnabled = True
                    MySessionSettingsViewModel.TeamConfigurationViewModels(TargetAnswer.AnswerOrdinal - 1).TeamName = TargetAnswer.AnswerText
                Next
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PlayGameSetupConfirmationView)

                GameboardATilesItemsControl.ItemsSource = MyGameAppViewModel.ASlideTiles
                GameboardBTilesItemsControl.ItemsSource = MyGameAppViewModel.BSlideTiles
                GameboardLevelIndicatorListBox.ItemsSource = MyGameAppViewModel.LevelIndicators
            End If
        Catch ex As Exception
            HandleException(ex, "StartScholarGame", False)
        End Try
    End Sub

    Private Sub StartGameButton_Click(sender As Object, e As RoutedEventArgs)
        RaiseEvent GameStart()
    End Sub

    Private Sub PlayGameButton_Click(sender As Object, e As RoutedEventArgs)
        Try


            ' Sets up the title state with StartGame as the next state and zero duration. The
            ' title screen is bound to the session settings filled by StartScholarGame.
            CurrentStateDuration = 0
            CurrentState = StateEnumeration.ShowGameTitle
            NextState = StateEnumeration.StartGame
            TitleScreenViewContent.DataContext = MySessionSettingsViewModel
            ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.TitleScreenView)
            StartInstructionalSlidesStoryboard()
        Catch ex As Exception
            HandleException(ex, "PlayGameButton_Click", False)
        End Try
    End Sub

    Private Sub StartGame()
        Try

            ' Creates a polling session from the template that StartScholarGame loaded;
            ' MyPollingSession then serves every later poll.
            MyPollingSession = MyARServiceForFileSystem.CreatePollingSession(MyTemplateSessionForEditing.SessionKey)
            GameboardATilesItemsControl.DataContext = MyGameAppViewModel
            GameboardBTilesItemsControl.DataContext = MyGameAppViewModel
            GameboardLevelIndicatorListBox.ItemsSource = MyGameAppViewModel.LevelIndicators


            ' The session's slides are ordered into the board tiles before the teams are built and
            ' the boards are rebound below.
            MyGameAppViewModel.OrderSlidesToGameView(MyPollingSession.Slides)
            ' Names come only from enabled slots, in slot order. A blank or whitespace-only name
            ' falls back to "Team" plus the slot ordinal, so an emptied slot 3 becomes "Team 3".
            Dim FinalTeamDescriptions As New List(Of String)
            For Each TargetTeam In MySessionSettingsViewModel.TeamConfigurationViewModels
                If TargetTeam.IsEnabled Then
                    If TargetTeam.TeamName.Trim = "" Then
                        FinalTeamDescriptions.Add("Team " & TargetTeam.Ordinal)
                    Else
                        FinalTeamDescriptions.Add(TargetTeam.TeamName)
                    End If
                End If
            Next
            ' The teams are replaced first and the session is saved before the first poll, so the
            ' stored session holds the final team names.
            RecreateTeams(MyPollingSession, FinalTeamDescriptions)
            MyARServiceForFileSystem.PutPollingSession(MyPollingSession)

            ' The team slide poll starts before the three board bindings are set again.
            PollTeamSlide()
            GameboardATilesItemsControl.ItemsSource = MyGameAppViewModel.ASlideTiles
            GameboardBTilesItemsControl.ItemsSource = MyGameAppViewModel.BSlideTiles
            GameboardLevelIndicatorListBox.ItemsSource = MyGameAppViewModel.LevelIndicators
        Catch ex As Exception
            HandleException(ex, "StartGame", False)
        End Try
    End Sub

    Private Sub GoBackToMainSessionListViewButton_Click(sender As Object, e As RoutedEventArgs)
        Try

            ' This returns to PlayGameView, which is the session list that DeleteTemplateSession
            ' also shows.
            ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PlayGameView)
        Catch ex As Exception
            HandleException(ex, "CancelStartGameButton_Click", False)
        End Try
    End Sub


    Private Sub DeleteGameButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            If SessionsListBox.SelectedItems.Count > 0 Then
                ' Deletes only after the user confirms with OK; Cancel leaves everything as it
                ' was.
                If MsgBox("permanently delete selected template session?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                    DeleteTemplateSession(SessionsListBox.SelectedItem)
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "DeleteGameButton_Click", False)
        End Try
    End Sub

    Private Sub DeleteTemplateSession(TargetSessionHeader As SessionHeader)
        Try

            ' Sets both current and next state to ChooseGameSession with no time left. The full
            ' template is loaded by key because the delete call takes a session, not a header. The
            ' headers are then reloaded so the list drops the deleted entry.
            CurrentStateDuration = 0
            CurrentStateSecondsRemaining = CurrentStateDuration
            CurrentState = StateEnumeration.ChooseGameSession
            NextState = StateEnumeration.ChooseGameSession
            MyARServiceForFileSystem.DeleteTemplateSession(MyARServiceForFileSystem.GetTemplateSession(TargetSessionHeader.SessionKey))
            ReloadSessionHeaders()
            ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PlayGameView)
        Catch ex As Exception
            HandleException(ex, "DeleteTemplateSession", False)
        End Try
    End Sub

    Private Sub InvokePollingQuestionButton_Click(sender As Object, e As RoutedEventArgs)

        Try
            Dim ActivationButton As Button = sender
            ' Tag holds the tile's polling slide ordinal, which is 1-based: less 1 it is the Slides index
            ' OpenPolling expects. A Tag that does not convert to Integer throws and is handled below.
            OpenPolling(ActivationButton.Tag - 1)
        Catch ex As Exception
            HandleException(ex, "InvokePollingQuestionButton_Click", False)
        End Try
    End Sub


    'key handling

    Public Sub GoToHomeScreen()
        Try


            ' No view is activated here; only NextState and a negative
            ' CurrentStateSecondsRemaining change, so the move to session choice depends on the
            ' code that reads them.
            NextState = StateEnumeration.ChooseGameSession
            CurrentStateSecondsRemaining = -99


        Catch ex As Exception
            HandleException(ex, "GoToHomeScreen()", False)
        End Try
    End Sub


    Private Function OpenPolling(TargetPollingSlideIndex As Integer) As Boolean
        Dim success As Boolean = False

        Try

            ' Takes a zero-based index into Slides. An index out of range throws and the function
            ' returns False.
            MyGameAppViewModel.ActiveSlideTile.PollingSlide = MyPollingSession.Slides(TargetPollingSlideIndex)
            ' Two consecutive slides share a tile, alternating boards A and B from tile 4 down to
            ' tile 0. Index 6 or 7 marks BSlideTiles(3), and 19 marks BSlideTiles(0). An index
            ' above 19 marks no tile.
            Select Case TargetPollingSlideIndex
                Case 0, 1
                    MyGameAppViewModel.ASlideTiles(4).IsPolled = True
                Case 2, 3
                    MyGameAppViewModel.BSlideTiles(4).IsPolled = True
                Case 4, 5
                    MyGameAppViewModel.ASlideTiles(3).IsPolled = True
                Case 6, 7
                    MyGameAppViewModel.BSlideTiles(3).IsPolled = True
                Case 8, 9
                    MyGameAppViewModel.ASlideTiles(2).IsPolled = True
                Case 10, 11
                    MyGameAppViewModel.BSlideTiles(2).IsPolled = True
                Case 12, 13
                    MyGameAppViewModel.ASlideTiles(1).IsPolled = True
                Case 14, 15
                    MyGameAppViewModel.BSlideTiles(1).IsPolled = True
                Case 16, 17
                    MyGameAppViewModel.ASlideTiles(0).IsPolled = True
                Case 18, 19
                    MyGameAppViewModel.BSlideTiles(0).IsPolled = True
            End Select

            ' The service opens polling for the tile's slide ordinal and returns the updated
            ' session, which replaces MyPollingSession.
            MyPollingSession = MyARServiceForFileSystem.OpenPolling(MyPollingSession.SessionKey, MyGameAppViewModel.ActiveSlideTile.PollingSlide.SlideOrdinal)
            'need to map the open polling question to the proper table header
            MyPollingSlide = MyPollingSession.Slides(MyPollingSession.Polls(MyPollingSession.MostRecentPollOrdinal - 1).SlideOrdinal - 1)

            ' The hardware poll opens with the slide's answer count, and its header goes to
            ' PollingSessionStarted listeners.
            Dim TempPollHeader = MyHardwarePollingManager.OpenPolling(MyPollingSlide.Question.Answers.Count)
            RaiseEvent PollingSessionStarted(TempPollHeader)
            ' success is set before the view and state changes, so a failure after this line still
            ' returns True.
            success = True
            ' The team question view is used only when the current state is PollTeamQuestion; all
            ' other polls use the standard view.
            If CurrentState = StateEnumeration.PollTeamQuestion Then
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.TeamSlidePollingView)
            Else
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PollingView)
            End If
            Me.StartPollingSlideDownStoryboard()
            ' The state becomes OpenPolling with StartCountdown next and no time set, matching the
            ' presenter prompt to press the space bar.
            CurrentStateDuration = 0
            CurrentStateSecondsRemaining = CurrentStateDuration
            CurrentState = StateEnumeration.OpenPolling
            NextState = StateEnumeration.StartCountdown
            ShowResponseCounter()
            'change the audience and presenter messages
            ShowAudienceMessage("Please Vote Now")
            ShowPresenterMessage("Polling open.  Press space bar to start countdown...")
        Catch ex As Exception
            HandleException(ex, "OpenPolling()", False)
        End Try
        Return success
    End Function

    '<summary>
    'Close polling maps responses that were selected on the keypads into semantic responses
    '</summary>
    Private Sub ClosePolling()

        Try
            ' The hardware poll closes first, and its header's PollID is then used to fetch that
            ' poll's responses.
            Dim TempPollHeader = MyHardwarePollingManager.ClosePolling()
            RaiseEvent PollingClosed(TempPollHeader)

            Dim RawResponses As New BindingList(Of ARModels.Response)
            Dim TempResponse As ARModels.Response

            'here we map the raw keypad choices to the semantic answers
            Dim TempHardwarePollingResponses = MyHardwarePollingManager.GetAllResponsesForPollID(TempPollHeader.PollID, True)

            ' Each keypad response is copied into a model Response, with the keypad serial number
            ' as ParticipantKey. RecordedDateTime is the close time from Now, not the moment the
            ' keypad voted.
            For Each TargetResponse In TempHardwarePollingResponses
                TempResponse = New ARModels.Response
                With TargetResponse
                    TempResponse.ParticipantKey = TargetResponse.KeypadSerialNumber
                    TempResponse.SelectedAnswerOrdinal = TargetResponse.SelectedAnswerOrdinal
                    TempResponse.RecordedDateTime = Now
                    TempResponse.KeypadID = TargetResponse.KeypadID
                End With
                RawResponses.Add(TempResponse)
            Next

            ' A poll with no responses skips PutResponses but is still closed and rescored.
            If RawResponses.Count > 0 Then
                MyARServiceForFileSystem.PutResponses(MyPollingSession.SessionKey, RawResponses)
            End If

            ' Close comes before the score recalculation, and each call returns a session that
            ' replaces MyPollingSession, so it ends up holding the new team scores.
            MyPollingSession = MyARServiceForFileSystem.ClosePolling(MyPollingSession.SessionKey)
            MyPollingSession = MyARServiceForFileSystem.ReCaclulateTeamScores(MyPollingSession.SessionKey)
        Catch ex As Exception
            HandleException(ex, "CloseTriviaPolling()", False)
        End Try
    End Sub

    Private Sub TeamSettingsRadioButton_Checked(sender As Object, e As RoutedEventArgs)
        Try
            Dim SelectedRadioButton As RadioButton = sender
            Dim NumberOfTeams As Integer
            ' A Tag that is not numeric means all ten teams. Tag 4 enables slots 0 to 3 and
            ' disables 4 to 9. A Tag above 10 indexes past the slots and goes to HandleException.
            If Not IsNumeric(SelectedRadioButton.Tag) Then
                NumberOfTeams = 10
            Else
                NumberOfTeams = SelectedRadioButton.Tag
            End If

            For i As Integer = 0 To NumberOfTeams - 1
                MySessionSettingsViewModel.TeamConfigurationViewModels(i).IsEnabled = True
            Next
            If NumberOfTeams < 10 Then
                For i As Integer = NumberOfTeams To 9
                    MySessionSettingsViewModel.TeamConfigurationViewModels(i).IsEnabled = False
                Next
            End If
        Catch ex As Exception
            HandleException(ex, "TeamSettingsRadioButton_Checked()", False)
        End Try
    End Sub


End Class
