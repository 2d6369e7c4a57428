' Runs the control's animation storyboards, takes over the hardware polling manager, and drives
' game creation: a board template is copied and opened for editing, and its slides are then set up
' one at a time. The slide walk starts in ConfigureActiveSession_Begin.
' ConfigureActiveSession_Next loads each slide, SetNumberOfAnswers records the user's choices, and
' NextSlideSettingsButton_Click writes them into the slide through ApplySettingsToCurrentSlide
' before moving on. The walk shares the ConfigureActiveSession_* fields and
' MyTemplateSessionSlideForEditing across calls. When the index passes the last editable slide,
' ConfigureActiveSession_Completed saves the session. Every handler catches its own exceptions and
' passes them to HandleException.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports ARModels
Imports ARServiceForFileSystem
Imports PowerPointAutomation

Partial Public Class TriviaGameAppUserControl
    Inherits UserControl

#Region "Triva Game State Machine"

#Region "Slide Entrance Storyboard"
    ''' <summary>
    ''' Stop comes before Begin so a call made while the animation is running restarts it from its
    ''' first frame rather than being ignored. The storyboard's animations are resolved by name
    ''' against SlideViewGrid before it starts.
    ''' </summary>
    Private Sub StartSlideEntranceStoryboard()
        Try
            SlideEntranceStoryboard.Stop()
            Storyboard.SetTargetName(SlideEntranceStoryboard, "SlideViewGrid")
            SlideEntranceStoryboard.Begin()
        Catch ex As Exception
            ' UI animation failures pass False to HandleException, as every handler in this region
            ' does. InitializeHardware and ConfirmBaseHasBeenDetected pass True.
            HandleException(ex, "StartSlideEntranceStoryboard", False)
        End Try
    End Sub
#End Region

#Region "Countdown Timer Storyboard"
    ''' <summary>
    ''' Restarts the countdown animation from the beginning, targeting SlideViewGrid by name, the
    ''' same way the slide entrance storyboard is started.
    ''' </summary>
    Private Sub StartCountdownStoryboard()
        Try
            CountdownStoryboard.Stop()
            Storyboard.SetTargetName(CountdownStoryboard, "SlideViewGrid")
            CountdownStoryboard.Begin()
        Catch ex As Exception
            HandleException(ex, "StartCountdownStoryboard", False)
        End Try
    End Sub

    ''' <summary>
    ''' Stopping returns the animated properties to their values from before the storyboard began.
    ''' </summary>
    Private Sub StopCountdownStoryboard()
        Try
            CountdownStoryboard.Stop()
        Catch ex As Exception
            HandleException(ex, "StopCountdownStoryboard", False)
        End Try
    End Sub
#End Region

#Region "Slide Score Sound Effects Storyboard"
    ''' <summary>
    ''' These sound effect storyboards need no SetTargetName before Begin; they are only stopped and
    ''' then begun again, so they always play from the start.
    ''' </summary>
    Private Sub StartSlideScoreSoundEffectsStoryboard()
        Try
            SlideScoreSoundEffectsStoryboard.Stop()
            SlideScoreSoundEffectsStoryboard.Begin()
        Catch ex As Exception
            HandleException(ex, "StartSlideScoreSoundEffectsStoryboard", False)
        End Try
    End Sub

    Private Sub StopSlideScoreSoundEffectsStoryboard()
        Try
            SlideScoreSoundEffectsStoryboard.Stop()
        Catch ex As Exception
            HandleException(ex, "StopSlideScoreSoundEffectsStoryboard", False)
        End Try
    End Sub
#End Region

#Region "Leaderboard Sound Effects Storyboard"
    ''' <summary>
    ''' Stop then Begin, so a repeated call replays the leaderboard sound effects from the beginning
    ''' instead of overlapping them.
    ''' </summary>
    Private Sub StartLeaderboardSoundEffectsStoryboard()
        Try
            LeaderboardSoundEffectsStoryboard.Stop()
            LeaderboardSoundEffectsStoryboard.Begin()
        Catch ex As Exception
            HandleException(ex, "StartLeaderboardSoundEffectsStoryboard", False)
        End Try
    End Sub

    Private Sub StopLeaderboardSoundEffectsStoryboard()
        Try
            LeaderboardSoundEffectsStoryboard.Stop()
        Catch ex As Exception
            HandleException(ex, "StopLeaderboardSoundEffectsStoryboard", False)
        End Try
    End Sub
#End Region

#Region "Instructional Slides Storyboard Functions"
    ''' <summary>
    ''' Restarts the instructional slides storyboard from its first frame.
    ''' StopInstructionalSlidesStoryboard halts it.
    ''' </summary>
    Private Sub StartInstructionalSlidesStoryboard()
        Try
            InstructionalSlidesStoryboard.Stop()
            InstructionalSlidesStoryboard.Begin()
        Catch ex As Exception
            HandleException(ex, "StartInstructionalSlidesStoryboard", False)
        End Try
    End Sub

    Private Sub StopInstructionalSlidesStoryboard()
        Try
            InstructionalSlidesStoryboard.Stop()
        Catch ex As Exception
            HandleException(ex, "StopInstructionalSlidesStoryboard", False)
        End Try
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Only stores the reference to the polling manager. ConfirmBaseHasBeenDetected reads DemoMode
    ''' from it, so this must run first, or that read throws and is reported through
    ''' HandleException.
    ''' </summary>
    Private Sub InitializeHardware(ByRef TargetHardwarePollingManager As HardwarePollingManager.HardwarePollingManager)
        Try
            ' Save a reference to the object that will handle USB communications with the base station.
            MyHardwarePollingManager = TargetHardwarePollingManager
        Catch ex As Exception
            HandleException(ex, "InitializeHardware()", True)
        End Try
    End Sub

    ''' <summary>
    ''' Order matters: the timer is initialized through AutoDetectBase_Completed before
    ''' StartTriviaGame runs. A failure anywhere in this sequence is reported with True, unlike the
    ''' UI handlers.
    ''' </summary>
    Public Sub ConfirmBaseHasBeenDetected()
        ' The base has been mounted to the app.  Initialize the app.
        Dim DemoModeActive As Boolean

        Try
            DemoModeActive = MyHardwarePollingManager.DemoMode

            AutoDetectBase_Completed()
            StartTriviaGame()
        Catch ex As Exception
            HandleException(ex, "Unable to initialize.", True)
        End Try
    End Sub

    ''' <summary>
    ''' Called once the hardware poll has finished; its only step is InitializeTimer.
    ''' </summary>
    Private Sub AutoDetectBase_Completed()

        ' The poll of the hardware is complete.
        InitializeTimer()

    End Sub

#Region "Create Session"
    ''' <summary>
    ''' Cancel in the message box does nothing. OK copies the template for the current board style
    ''' to a timestamped file on the desktop, opens that copy for editing, and switches to the Load
    ''' Questions view.
    ''' </summary>
    Private Sub LaunchTemplateInPowerPointButton_Click(sender As Object, e As RoutedEventArgs)
        Dim ClassRoomTemplateSessionSourcePPTXFilespec As String = String.Empty
        Dim ClassRoomTemplateSessionDestinationPPTXFilespec As String = String.Empty
        Dim TimeStamp As String

        Try

            If MsgBox("When you click OK, PowerPoint will open a presentation." & ControlChars.NewLine & ControlChars.NewLine &
                      "1. Edit the slides to reflect your questions, answers, and categories.  Do not insert/delete/move slides." & ControlChars.NewLine & ControlChars.NewLine &
                      "2. When your slides are just as you want them, save the presentation (remember the name/location), and close PowerPoint." & ControlChars.NewLine & ControlChars.NewLine &
                      "You will then return here to import that presentation (Load Questions step).", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then

                ' HH is the 24-hour clock and the stamp runs to seconds, so each copy gets its own
                ' name. MMM follows the current culture.
                TimeStamp = Now.ToString("yyyy_MMM_dd@HH_mm_ss")
                ' If the board style matches none of the three cases, both filespecs stay
                ' String.Empty, CopyFile throws, and the exception is reported without opening
                ' anything.
                Select Case MyGameAppViewModel.GameBoardStyle
                    Case GameBoardStyle.GameBoardStyleEnumeration._3x3
                        ' The source is a relative path, so it resolves against the process's
                        ' current directory and not against the location of this library.
                        ClassRoomTemplateSessionSourcePPTXFilespec = "Resources\3x3EZCategoryTemplate.pptx"
                        ClassRoomTemplateSessionDestinationPPTXFilespec = My.Computer.FileSystem.SpecialDirectories.Desktop & "\Dorravo Audience Response\3x3GameCreated" & TimeStamp & ".pptx"
                    Case GameBoardStyle.GameBoardStyleEnumeration._4x4
                        ClassRoomTemplateSessionSourcePPTXFilespec = "Resources\4x4EZCategoryTemplate.pptx"
                        ClassRoomTemplateSessionDestinationPPTXFilespec = My.Computer.FileSystem.SpecialDirectories.Desktop & "\Dorravo Audience Response\4x4GameCreated" & TimeStamp & ".pptx"
                    Case GameBoardStyle.GameBoardStyleEnumeration._5x5
                        ClassRoomTemplateSessionSourcePPTXFilespec = "Resources\5x5EZCategoryTemplate.pptx"
                        ClassRoomTemplateSessionDestinationPPTXFilespec = My.Computer.FileSystem.SpecialDirectories.Desktop & "\Dorravo Audience Response\5x5GameCreated" & TimeStamp & ".pptx"
                End Select

                ' The template itself is never opened; only the timestamped copy is, so the
                ' bundled template stays unchanged for the next game.
                My.Computer.FileSystem.CopyFile(ClassRoomTemplateSessionSourcePPTXFilespec, ClassRoomTemplateSessionDestinationPPTXFilespec)
                MyPowerPointApplication.OpenPresentation(ClassRoomTemplateSessionDestinationPPTXFilespec)
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.LoadQuestionsView)
            End If

        Catch ex As Exception
            HandleException(ex, "LaunchTemplateInPowerPointButton_Click", False)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the selected theme in the view model and then points the background video at that
    ''' theme's source. The source string must be an absolute URI, or New Uri throws.
    ''' </summary>
    Private Sub ThemesComboBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        MyGameAppViewModel.ActiveTheme = ThemesComboBox.SelectedItem
        GameBackgroundMediaElement.Source = New Uri(MyGameAppViewModel.ActiveTheme.GameBackgroundVideoSource)
    End Sub

    ''' <summary>
    ''' All session creation work is delegated to OnCreateSession; this handler only adds exception
    ''' reporting.
    ''' </summary>
    Private Sub CreateSessionButton_Click(sender As Object, e As RoutedEventArgs)
        Try

            OnCreateSession()

        Catch ex As Exception
            HandleException(ex, "CreateSessionButton_Click", False)
        End Try
    End Sub

    ' Prompt the user for settings to apply to each slide template.
    Private Sub ConfigureActiveSession_Begin()
        ' The index starts at -1 because ConfigureActiveSession_Next increments it before use, so
        ' the first slide edited is index 0.
        Try

            CreateGameStatusMessage.Text = "Please choose # of answers and correct answer for each question:"
            SlideSettingsPanel.Visibility = Visibility.Visible
            ConfigureActiveSession_SlideIndex = -1
            ConfigureActiveSession_Next()

        Catch ex As Exception
            HandleException(ex, "ConfigureActiveSession", False)
        End Try
    End Sub

    ' Prepare the next slide for editing.
    Private Sub ConfigureActiveSession_Next()
        ' Each slide starts from the same defaults: 10 answers, correct answer index 0, and the
        ' correct answer and points prompts hidden until the user picks a number of answers.
        Try
            CorrectAnswerTextBlock.Visibility = Visibility.Hidden
            CorrectAnswerGrid.Visibility = Visibility.Hidden

            AnswerPointsTextBlock.Visibility = Visibility.Hidden
            AnswerPointsGrid.Visibility = Visibility.Hidden
            NextSlideSettingsButton.Visibility = Visibility.Hidden
            ConfigureActiveSession_NumberOfAnswers = 10
            ConfigureActiveSession_CorrectAnswerIndex = 0

            ' Go to the next slide.
            ConfigureActiveSession_SlideIndex += 1

            ' The walk stops one short of the slide count, so the last slide in the list is never
            ' offered for editing. For example, with 10 slides, indices 0 through 8 are edited,
            ' and when the index reaches 9 the session is completed.
            If ConfigureActiveSession_SlideIndex >= MyTemplateSessionForEditing.Slides.Count - 1 Then
                ' All the slides have been configured.  Save the template session, launch the active session, and begin the game.
                ConfigureActiveSession_Completed()
                Exit Sub
            End If

            ' Get the slide for editing.
            MyTemplateSessionSlideForEditing = MyTemplateSessionForEditing.Slides(ConfigureActiveSession_SlideIndex)

            ' Display the slide for editing.
            SlideSettingsView.DataContext = MyTemplateSessionSlideForEditing

            ' Both resets run after DataContext is set. This clears the selection markers left by
            ' the previous slide and puts the points box back to "100".
            ResetNumberOfAnswersViewModel()
            ResetCorrectAnswersViewModel()

        Catch ex As Exception
            HandleException(ex, "ConfigureActiveSession", False)
        End Try
    End Sub

    Private Sub ConfigureActiveSession_Completed()
        Try

            ' Zero duration and identical current and next states leave the state machine idle in
            ' ChooseGameSession, waiting for the user to pick a session.
            CurrentStateDuration = 0
            CurrentStateSecondsRemaining = CurrentStateDuration
            CurrentState = StateEnumeration.ChooseGameSession
            NextState = StateEnumeration.ChooseGameSession

            ' Write the template session to the file system.
            MyARServiceForFileSystem.PutTemplateSession(MyTemplateSessionForEditing)
            ' Headers are reloaded only after the edited session has been written, then the Play
            ' Game view is shown.
            ReloadSessionHeaders()

            ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PlayGameView)

        Catch ex As Exception
            HandleException(ex, "ConfigureActiveSession", False)
        End Try
    End Sub

    ''' <summary>
    ''' On Yes, the session being edited is found by its SessionKey, its header is looked up, and
    ''' the session is deleted before the Play Game view is shown. On No, editing continues
    ''' unchanged.
    ''' </summary>
    Private Sub GoBackToLoadQuestionsViewButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            If MsgBox("Are you sure you want to cancel the creation of this game?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                DeleteTemplateSession(MyARServiceForFileSystem.GetTemplateSessionHeader(MyTemplateSessionForEditing.SessionKey))
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PlayGameView)
            End If
        Catch ex As Exception
            HandleException(ex, "GoBackToLoadQuestionsViewButton_Click", False)
        End Try
    End Sub
    ''' <summary>
    ''' Highlights the text of the selected tab in white and greys out the other two. A selected
    ''' index other than 0 to 2 leaves the colours as they were.
    ''' </summary>
    Private Sub TabControl_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        Select Case DirectCast(sender, TabControl).SelectedIndex

            Case 0 ' Create Questions
                CreateQuestionsTabText.Foreground = New SolidColorBrush(Colors.White)
                LoadQuestionsTabText.Foreground = New SolidColorBrush(Colors.Gray)
                PlayGameTabText.Foreground = New SolidColorBrush(Colors.Gray)

            Case 1 ' Load Questions
                CreateQuestionsTabText.Foreground = New SolidColorBrush(Colors.Gray)
                LoadQuestionsTabText.Foreground = New SolidColorBrush(Colors.White)
                PlayGameTabText.Foreground = New SolidColorBrush(Colors.Gray)

            Case 2 ' Play Game
                CreateQuestionsTabText.Foreground = New SolidColorBrush(Colors.Gray)
                LoadQuestionsTabText.Foreground = New SolidColorBrush(Colors.Gray)
                PlayGameTabText.Foreground = New SolidColorBrush(Colors.White)

        End Select


    End Sub

    ''' <summary>
    ''' ApplySettingsToCurrentSlide catches its own errors, so the walk still moves to the next
    ''' slide even when, for example, the points text is not a number.
    ''' </summary>
    Private Sub NextSlideSettingsButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ApplySettingsToCurrentSlide()
            ConfigureActiveSession_Next()

        Catch ex As Exception
            HandleException(ex, "ConfigureActiveSession", False)
        End Try
    End Sub

    ''' <summary>
    ''' Makes the slide's answer list exactly ConfigureActiveSession_NumberOfAnswers long, marks
    ''' only the answer at ConfigureActiveSession_CorrectAnswerIndex as correct, and gives it the
    ''' typed points. Other answers keep the points they already had.
    ''' </summary>
    Private Sub ApplySettingsToCurrentSlide()

        ' Add/delete answers to/from the slide.
        Dim Answer As Answer
        Dim NewIndex As Integer
        Dim OldIndex As Integer
        Dim AnswerPoints As Integer

        Try
            ' 1. Remove any extra answers from the end of the list.
            If ConfigureActiveSession_NumberOfAnswers < MyTemplateSessionSlideForEditing.Question.Answers.Count Then
                ' Removes from the end backwards so the remaining indices stay valid. With 10
                ' answers and a count of 4, indices 9 down to 4 are removed, leaving 4.
                For OldIndex = MyTemplateSessionSlideForEditing.Question.Answers.Count - 1 To ConfigureActiveSession_NumberOfAnswers Step -1
                    MyTemplateSessionSlideForEditing.Question.Answers.RemoveAt(OldIndex)
                Next
            End If

            ' 2. Add a sufficient # of times to the end of the list.
            If ConfigureActiveSession_NumberOfAnswers > MyTemplateSessionSlideForEditing.Question.Answers.Count Then
                ' Ordinals carry on from the existing count. With 2 answers and a count of 4, this
                ' adds ordinals 3 and 4 with the texts "Answer 3" and "Answer 4".
                For NewIndex = MyTemplateSessionSlideForEditing.Question.Answers.Count + 1 To ConfigureActiveSession_NumberOfAnswers

                    ' Create a new answer.
                    Answer = New Answer
                    Answer.AnswerOrdinal = NewIndex        ' Ordinals: 1, 2, 3, ... This value will be charted.
                    Answer.AnswerPoints = 0
                    Answer.AnswerText = "Answer " & NewIndex

                    ' Add the new answer to the list of answers.
                    MyTemplateSessionSlideForEditing.Question.Answers.Add(Answer)
                Next
            End If

            ' 3. Set all answers to not correct, and then set the correct anwer correctly.
            For Each Answer In MyTemplateSessionSlideForEditing.Question.Answers
                Answer.AnswerIsCorrect = False
            Next
            ' The index is zero based, so index 0 is the answer with ordinal 1. An index at or
            ' past the new count throws here and is reported, and no points are set.
            MyTemplateSessionSlideForEditing.Question.Answers(ConfigureActiveSession_CorrectAnswerIndex).AnswerIsCorrect = True

            ' 4. Set the correct answer's points.

            AnswerPoints = CInt(AnswerPointsTextBox.Text)
            MyTemplateSessionSlideForEditing.Question.Answers(ConfigureActiveSession_CorrectAnswerIndex).AnswerPoints = AnswerPoints
        Catch ex As Exception
            HandleException(ex, "ApplySettingsToCurrentSlide", False)
        End Try
    End Sub

    ''' <summary>
    ''' Gives 100 points for each step across a board row of rows-plus-one slides, starting again at
    ''' 0 for each row. For 3x3, index 5 falls in the "&lt; 8" case: (5 - 4) * 100 = 100. Index 4
    ''' gives 0. Indices past the board, an unrecognised style, and any caught exception all return
    ''' the Integer default of 0.
    ''' </summary>
    Private Function SlidePoints(ByVal SlideIndex As Integer) As Integer
        Try
            Select Case MyGameAppViewModel.GameBoardStyle
                Case GameBoardStyle.GameBoardStyleEnumeration._3x3
                    Select Case SlideIndex
                        Case Is < 4
                            Return SlideIndex * 100
                        Case Is < 8
                            Return (SlideIndex - 4) * 100
                        Case Is < 12
                            Return (SlideIndex - 8) * 100
                        Case Else
                            Return 0
                    End Select
                Case GameBoardStyle.GameBoardStyleEnumeration._4x4
                    Select Case SlideIndex
                        Case Is < 5
                            Return SlideIndex * 100
                        Case Is < 10
                            Return (SlideIndex - 5) * 100
                        Case Is < 15
                            Return (SlideIndex - 10) * 100
                        Case Is < 20
                            Return (SlideIndex - 15) * 100
                        Case Else
                            Return 0
                    End Select
                Case GameBoardStyle.GameBoardStyleEnumeration._5x5
                    Select Case SlideIndex
                        Case Is < 6
                            Return SlideIndex * 100
                        Case Is < 12
                            Return (SlideIndex - 6) * 100
                        Case Is < 18
                            Return (SlideIndex - 12) * 100
                        Case Is < 24
                            Return (SlideIndex - 18) * 100
                        Case Is < 30
                            Return (SlideIndex - 24) * 100
                        Case Else
                            Return 0
                    End Select
            End Select
        Catch ex As Exception
        End Try
    End Function

    ' Modify the view model of the number of answers buttons to show which one the user has selected.
    Private Sub ResetNumberOfAnswersViewModel()
        ' Hides all ten selection markers. SetNumberOfAnswers then shows the single marker for the
        ' choice that was clicked.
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

    ' Modify the view model of the correct answers buttons to show which one the user has selected.
    Private Sub ResetCorrectAnswersViewModel()
        ' Along with clearing the correct answer markers, this puts the points entry back to its
        ' default: gray border, no validation message, Next enabled, and "100".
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

        AnswerPointsTextBox.BorderBrush = Brushes.Gray
        AnswerPointsValidationMsg.Visibility = Visibility.Hidden
        NextSlideSettingsButton.IsEnabled = True
        AnswerPointsTextBox.Text = "100"
    End Sub

    ''' <summary>
    ''' The clicked button's Name selects the count. A sender that is not a Button fails the
    ''' implicit conversion and is reported.
    ''' </summary>
    Private Sub NumberOfAnswersButton_Click(sender As Object, e As RoutedEventArgs)
        Dim NumberOfAnswersButton As Button
        Try
            NumberOfAnswersButton = sender
            SetNumberOfAnswers(NumberOfAnswersButton.Name)
        Catch ex As Exception
            HandleException(ex, "NumberOfAnswersButton_Click", False)
        End Try
    End Sub

    ''' <summary>
    ''' Picking a count always reveals the correct answer prompt. A button name matching no case
    ''' clears the markers but leaves the stored count as it was.
    ''' </summary>
    Private Sub SetNumberOfAnswers(ByVal ClickedButtonName As String)
        Try
            ResetNumberOfAnswersViewModel()

            ' Set the state of the configuration process.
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

            CorrectAnswerTextBlock.Visibility = Visibility.Visible
            CorrectAnswerGrid.Visibility = Visibility.Visible

            ' If the correct answer is no longer visible the reset the points for the correct answer back to the default 100 and hide the answer points question.
            If ConfigureActiveSession_CorrectAnswerIndex + 1 > ConfigureActiveSession_NumberOfAnswers Then
                ResetCorrectAnswersViewModel()
                AnswerPointsTextBlock.Visibility = Visibility.Hidden
                AnswerPointsGrid.Visibility = Visibility.Hidden
                NextSlideSettingsButton.Visibility = Visibility.Hidden
            End If
        Catch ex As Exception
            HandleException(ex, "SetNumberOfAnswers", False)
        End Try
    End Sub

#End Region

End Class
