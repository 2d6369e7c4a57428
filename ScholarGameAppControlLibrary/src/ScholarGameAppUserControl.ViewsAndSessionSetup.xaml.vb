' Wires the control's views to their view models, switches between the app's tabbed views and
' animated game panels, and runs the guided setup that turns an imported slide deck into a scored
' question session. ActivateAppViewByType is the hub. It reads the view model's current view and
' stops the sound and instructional storyboards. It then either selects a tab or, only when the
' view actually changes, plays the map, gameboard or polling-slide storyboards.
' InitializeStoryboards fetches the storyboards from the control's resources into fields, and it
' must run before any Start, Stop or Fly helper. Session setup is a loop over a shared slide
' index: ConfigureActiveSession_Begin resets it, each Next click applies the chosen answer count
' and correct answer and then skips ahead two slides, and ConfigureActiveSession_Completed saves
' the session and returns to the play view.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports ARModels
Imports ARService = ARServiceForFileSystem.ARServiceForFileSystem
Imports System.Windows.Threading

Partial Public Class ScholarGameAppUserControl
    Inherits UserControl

    ''' <summary>
    ''' Each view model gets its starting values before it becomes a DataContext, so bindings first
    ''' read the prepared state: white-smoke presenter text, collapsed countdown and response count,
    ''' and the score writer and eraser controls. The team scores model serves both score views, and
    ''' the game app model serves the lists, the tip text and the control itself. If any assignment
    ''' throws, the remaining bindings are skipped and the error goes to HandleException.
    ''' </summary>
    Private Sub InitializeDataBinding()
        Try
            FramePresenterMessageContentControl.DataContext = MyPresenterMessageViewModel
            MyPresenterMessageViewModel.MessageTextForeground = New SolidColorBrush(Windows.Media.Colors.WhiteSmoke)
            MyCountdownViewModel.Visibility = Windows.Visibility.Collapsed
            FrameCountdownContentControl.DataContext = MyCountdownViewModel
            MyResponseCountViewModel.Visibility = Windows.Visibility.Collapsed
            FrameResponseCountContentControl.DataContext = MyResponseCountViewModel
            MyTeamScoresViewModel.ScoreWriter = ScoreWriterControl
            MyTeamScoresViewModel.ScoreEraser = ScoreEraserControl
            ScoresViewMainElement.DataContext = MyTeamScoresViewModel
            ScoresMsgViewMainElement.DataContext = MyTeamScoresViewModel
            TeamScoresListBox.DataContext = MyGameAppViewModel
            WinningTeamScoresListBox.DataContext = MyGameAppViewModel
            ThisScholarGameAppUserControl.DataContext = MyGameAppViewModel
            SessionsListBox.ItemsSource = MyTemplateSessionHeaders
            SessionSettingsView.DataContext = MySessionSettingsViewModel
            SessionSettingsConfirmationView.DataContext = MySessionSettingsViewModel
            LoadQuestionsTipTextBlock.DataContext = MyGameAppViewModel
            ' The Play Game tab is the tab shown first.
            PlayGameTabItem.IsSelected = True
            DataContext = MyGameAppViewModel
        Catch ex As Exception
            Me.HandleException(ex, "InitializeDataBinding", False)
        End Try
    End Sub

    Private Sub ShowSplashScreen()
    End Sub

    Private Sub HideSplashScreen()
    End Sub

    ''' <summary>
    ''' Starts the background clip from its beginning when the element loads; together with the
    ''' MediaEnded handler this keeps it looping. sender is used late-bound, so at run time it must
    ''' be an element with Position and Play members.
    ''' </summary>
    Private Sub BackgroundMediaElement_Loaded(sender As Object, e As Windows.RoutedEventArgs)
        sender.position = New TimeSpan(0) ' rewind to the beginning
        sender.play
    End Sub

    ''' <summary>
    ''' Rewinding and replaying at each end makes the background clip loop indefinitely.
    ''' </summary>
    Private Sub BackgroundMediaElement_MediaEnded(sender As Object, e As Windows.RoutedEventArgs)
        sender.position = New TimeSpan(0) ' rewind to the beginning
        sender.play
    End Sub

    ''' <summary>
    ''' Switches the app to a view and plays the transitions for it. The view model's CurrentView is
    ''' read before it is overwritten, so the panel storyboards run only on a real change: calling
    ''' twice with PollingView slides the polling panel down once. The three tab views only select a
    ''' tab, and any view type not listed only updates CurrentView.
    ''' </summary>
    Private Sub ActivateAppViewByType(ByVal TargetAppViewType As GameAppViewModel.AppViewTypeEnumeration)
        Try
            Dim PreviousAppViewType As GameAppViewModel.AppViewTypeEnumeration = MyGameAppViewModel.CurrentView
            ' Only the sound-effect and instructional-slide storyboards are stopped here; the
            ' panel movement storyboards are left as they are.
            StopAllStoryboards()
            MyGameAppViewModel.CurrentView = TargetAppViewType
            Select Case TargetAppViewType
                Case GameAppViewModel.AppViewTypeEnumeration.CreateQuestionsView
                    CreateQuestionsTabItem.IsSelected = True
                Case GameAppViewModel.AppViewTypeEnumeration.LoadQuestionsView
                    LoadQuestionsTabItem.IsSelected = True
                Case GameAppViewModel.AppViewTypeEnumeration.PlayGameView
                    ' When AutoDisplayPlayGameTab is False, this one request does not switch tabs,
                    ' and the flag is set back to True so the next request selects the Play Game
                    ' tab.
                    If AutoDisplayPlayGameTab Then
                        PlayGameTabItem.IsSelected = True
                    Else
                        AutoDisplayPlayGameTab = True
                    End If
                Case GameAppViewModel.AppViewTypeEnumeration.TeamSlidePollingView
                    If PreviousAppViewType <> TargetAppViewType Then
                        StartMapUpStoryboard()
                        StartPollingSlideDownStoryboard()
                    End If
                Case GameAppViewModel.AppViewTypeEnumeration.QuestionListView
                    If PreviousAppViewType <> TargetAppViewType Then
                        StartPollingSlideUpStoryboard()
                        StartGameboardDownStoryboard()
                    End If
                Case GameAppViewModel.AppViewTypeEnumeration.PollingView
                    If PreviousAppViewType <> TargetAppViewType Then
                        StartGameboardUpStoryboard()
                        StartPollingSlideDownStoryboard()
                    End If
                Case GameAppViewModel.AppViewTypeEnumeration.ScoresView
                    If PreviousAppViewType <> TargetAppViewType Then
                        StartPollingSlideUpStoryboard()
                    End If
            End Select
        Catch exc As Exception
            Me.HandleException(exc, "ActivateAppViewByType", False)
        End Try
    End Sub

    ''' <summary>
    ''' Caches the named storyboards from the control's resources into fields, which the Start, Stop
    ''' and Fly helpers then use directly. An exception here skips every assignment after it.
    ''' </summary>
    Private Sub InitializeStoryboards()
        Try
            FlyInFromLeftStoryboard = Me.Resources("FlyInFromLeftStoryboard")
            FlyOutToLeftStoryboard = Me.Resources("FlyOutToLeftStoryboard")
            MapDownStoryboard = Me.Resources("MapDownStoryboard")
            MapUpStoryboard = Me.Resources("MapUpStoryboard")
            GameboardDownStoryboard = Me.Resources("GameboardDownStoryboard")
            GameboardUpStoryboard = Me.Resources("GameboardUpStoryboard")
            PollingSlideUpStoryboard = Me.Resources("PollingSlideUpStoryboard")
            PollingSlideDownStoryboard = Me.Resources("PollingSlideDownStoryboard")
            CountdownStoryboard = Me.Resources("CountdownStoryboard")
            SlideScoreSoundEffectsStoryboard = Me.Resources("SlideScoreSoundEffectsStoryboard")
            LeaderboardSoundEffectsStoryboard = Me.Resources("LeaderboardSoundEffectsStoryboard")
            InstructionalSlidesStoryboard = CType(Me.Resources("InstructionalSlidesStoryboard"), Storyboard)
        Catch exc As Exception
            Me.HandleException(exc, "InitializeStoryboards", False)
        End Try
    End Sub

    ''' <summary>
    ''' Stops only the storyboards that play sounds or instructional slides, so every view change
    ''' silences them.
    ''' </summary>
    Private Sub StopAllStoryboards()
        Try
            SlideScoreSoundEffectsStoryboard.Stop()
            LeaderboardSoundEffectsStoryboard.Stop()
            InstructionalSlidesStoryboard.Stop()
        Catch exc As Exception
            Me.HandleException(exc, "StopAllStoryboards", False)
        End Try
    End Sub

    ''' <summary>
    ''' Plays the fly-in animation on the given control. The storyboard is stopped first so that
    ''' retargeting and restarting begin from its start even if it was mid-run. The target is found
    ''' by name, so the control must have a Name.
    ''' </summary>
    Private Sub FlyInContentControl(ByVal TargetContentControl As ContentControl)
        Try
            FlyInFromLeftStoryboard.Stop()
            Animation.Storyboard.SetTargetName(FlyInFromLeftStoryboard, TargetContentControl.Name)
            FlyInFromLeftStoryboard.Begin()
        Catch exc As Exception
            Me.HandleException(exc, "FlyInContentControl", False)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same stop, retarget and begin steps as FlyInContentControl, but with the
    ''' separate fly-out storyboard.
    ''' </summary>
    Private Sub FlyOutContentControl(ByVal TargetContentControl As ContentControl)
        Try
            FlyOutToLeftStoryboard.Stop()
            Animation.Storyboard.SetTargetName(FlyOutToLeftStoryboard, TargetContentControl.Name)
            FlyOutToLeftStoryboard.Begin()
        Catch exc As Exception
            Me.HandleException(exc, "FlyOutContentControl", False)
        End Try
    End Sub

    ''' <summary>
    ''' The map, gameboard and polling-slide helpers below share one pattern: stop the storyboard,
    ''' point it at a fixed element name, and begin again, so a repeated call restarts the animation
    ''' from its start.
    ''' </summary>
    Private Sub StartMapDownStoryboard()
        Try
            MapDownStoryboard.Stop()
            Animation.Storyboard.SetTargetName(MapDownStoryboard, "MapGrid")
            MapDownStoryboard.Begin()
        Catch exc As Exception
            Me.HandleException(exc, "StartMapDownStoryboard", False)
        End Try
    End Sub

    Private Sub StartMapUpStoryboard()
        Try
            MapUpStoryboard.Stop()
            Animation.Storyboard.SetTargetName(MapUpStoryboard, "MapGrid")
            MapUpStoryboard.Begin()
        Catch exc As Exception
            Me.HandleException(exc, "StartMapUpStoryboard", False)
        End Try
    End Sub

    Private Sub StartGameboardDownStoryboard()
        Try
            GameboardDownStoryboard.Stop()
            Animation.Storyboard.SetTargetName(GameboardDownStoryboard, "GameboardElement")
            GameboardDownStoryboard.Begin()
        Catch exc As Exception
            Me.HandleException(exc, "StartGameboardDownStoryboard", False)
        End Try
    End Sub

    Private Sub StartGameboardUpStoryboard()
        Try
            GameboardUpStoryboard.Stop()
            Animation.Storyboard.SetTargetName(GameboardUpStoryboard, "GameboardElement")
            GameboardUpStoryboard.Begin()
        Catch exc As Exception
            Me.HandleException(exc, "StartGameboardUpStoryboard", False)
        End Try
    End Sub

    Private Sub StartPollingSlideDownStoryboard()
        Try
            PollingSlideDownStoryboard.Stop()
            Animation.Storyboard.SetTargetName(PollingSlideDownStoryboard, "PollingSlideElement")
            PollingSlideDownStoryboard.Begin()
        Catch exc As Exception
            Me.HandleException(exc, "StartPollingSlideDownStoryboard", False)
        End Try
    End Sub

    Private Sub StartPollingSlideUpStoryboard()
        Try
            PollingSlideUpStoryboard.Stop()
            Animation.Storyboard.SetTargetName(PollingSlideUpStoryboard, "PollingSlideElement")
            PollingSlideUpStoryboard.Begin()
        Catch exc As Exception
            Me.HandleException(exc, "StartPollingSlideUpStoryboard", False)
        End Try
    End Sub

    ''' <summary>
    ''' The countdown storyboard is aimed at the slide view grid; StopCountdownStoryboard ends it
    ''' without retargeting.
    ''' </summary>
    Private Sub StartCountdownStoryboard()
        Try
            CountdownStoryboard.Stop()
            Animation.Storyboard.SetTargetName(CountdownStoryboard, "SlideViewGrid")
            CountdownStoryboard.Begin()
        Catch exc As Exception
            Me.HandleException(exc, "StartCountdownStoryboard", False)
        End Try
    End Sub

    Private Sub StopCountdownStoryboard()
        Try
            CountdownStoryboard.Stop()
        Catch exc As Exception
            Me.HandleException(exc, "StopCountdownStoryboard", False)
        End Try
    End Sub

    ''' <summary>
    ''' Sound storyboards are never retargeted; they are stopped and begun so that each call plays
    ''' them from the beginning.
    ''' </summary>
    Private Sub StartSlideScoreSoundEffectsStoryboard()
        Try
            SlideScoreSoundEffectsStoryboard.Stop()
            SlideScoreSoundEffectsStoryboard.Begin()
        Catch exc As Exception
            Me.HandleException(exc, "StartSlideScoreSoundEffectsStoryboard", False)
        End Try
    End Sub

    Private Sub StopSlideScoreSoundEffectsStoryboard()
        Try
            SlideScoreSoundEffectsStoryboard.Stop()
        Catch exc As Exception
            Me.HandleException(exc, "StopSlideScoreSoundEffectsStoryboard", False)
        End Try
    End Sub

    Private Sub StartLeaderboardSoundEffectsStoryboard()
        Try
            LeaderboardSoundEffectsStoryboard.Stop()
            LeaderboardSoundEffectsStoryboard.Begin()
        Catch exc As Exception
            Me.HandleException(exc, "StartLeaderboardSoundEffectsStoryboard", False)
        End Try
    End Sub

    Private Sub StopLeaderboardSoundEffectsStoryboard()
        Try
            LeaderboardSoundEffectsStoryboard.Stop()
        Catch exc As Exception
            Me.HandleException(exc, "StopLeaderboardSoundEffectsStoryboard", False)
        End Try
    End Sub

    ''' <summary>
    ''' Restarts the instructional slides from their first frame; StopAllStoryboards also stops them
    ''' on every view change.
    ''' </summary>
    Private Sub StartInstructionalSlidesStoryboard()
        Try
            InstructionalSlidesStoryboard.Stop()
            InstructionalSlidesStoryboard.Begin()
        Catch exc As Exception
            Me.HandleException(exc, "StartInstructionalSlidesStoryboard", False)
        End Try
    End Sub

    Private Sub StopInstructionalSlidesStoryboard()
        Try
            InstructionalSlidesStoryboard.Stop()
        Catch exc As Exception
            Me.HandleException(exc, "StopInstructionalSlidesStoryboard", False)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the passed polling manager for later use. ConfirmBaseHasBeenDetected reads its
    ''' DemoMode, so this must be called first.
    ''' </summary>
    Private Sub InitializeHardware(ByRef TargetHardwarePollingManager As HardwarePollingManager.HardwarePollingManager)
        Try
            MyHardwarePollingManager = TargetHardwarePollingManager
        Catch ex As Exception
            HandleException(ex, "InitializeHardware()", True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs once the hardware base is found: it shows the demo indicator if needed, sets up the
    ''' timer through AutoDetectBase_Completed, then starts the game. Any failure, including an
    ''' unset polling manager, goes to HandleException with the message shown here.
    ''' </summary>
    Public Sub ConfirmBaseHasBeenDetected()
        Try
            ' The demo indicator is collapsed as soon as timer setup returns, before
            ' StartScholarGame, unless the manager is in demo mode.
            If MyHardwarePollingManager.DemoMode Then
                DemoModeIndicatorElement.Visibility = Windows.Visibility.Visible
            End If
            AutoDetectBase_Completed()
            If Not MyHardwarePollingManager.DemoMode Then DemoModeIndicatorElement.Visibility = Windows.Visibility.Collapsed
            StartScholarGame()
        Catch ex As Exception
            HandleException(ex, "Unable to initialize.", True)
        End Try
    End Sub

    ''' <summary>
    ''' Detection completing triggers only the timer setup.
    ''' </summary>
    Private Sub AutoDetectBase_Completed()
        InitializeTimer()
    End Sub

    ''' <summary>
    ''' Copies the question template to a new time-stamped file in a folder on the desktop and opens
    ''' it in the presentation application. It then moves to the Load Questions tab so the saved
    ''' file can be imported next. Choosing Cancel in the instructions box returns before anything
    ''' is copied.
    ''' </summary>
    Private Sub LaunchTemplateInPowerPointButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim MyMsgBoxResult As MsgBoxResult = MsgBox("When you click OK, PowerPoint will open a presentation (as reflected in the Windows taskbar)." & vbCrLf & vbCrLf &
            "1. Edit the slides to reflect your questions, answers, and categories.  Do not insert/delete/move slides." & vbCrLf & vbCrLf &
            "2. When your slides are just as you want them, save the presentation (remember the name/location), and close PowerPoint." & vbCrLf & vbCrLf &
            "You will then return here to import that presentation (Load Questions step).", MsgBoxStyle.OkCancel)
            If MyMsgBoxResult <> MsgBoxResult.Ok Then
                Return
            End If
            Dim TargetPowerPointTemplateRelativeFileName As String = String.Empty
            Dim TargetPowerPointTemplateFileName As String = String.Empty
            ' HH is the 24-hour clock and the stamp runs to seconds, so each launch gets its
            ' own file name.
            Dim TimeStamp As String = Now.ToString("yyyy_MMM_dd@HH_mm_ss")
            ' All three board sizes copy the same template to the same destination pattern.
            Select Case MyGameAppViewModel.GameBoardStyle
                Case GameBoardStyle.GameBoardStyleEnumeration._3x3
                    TargetPowerPointTemplateRelativeFileName = "Resources\" & "EZScholarTemplate.pptx"
                    TargetPowerPointTemplateFileName = My.Computer.FileSystem.SpecialDirectories.Desktop & "\Dorravo Audience Response\" & "EZScholarGameCreated" & TimeStamp & ".pptx"
                Case GameBoardStyle.GameBoardStyleEnumeration._4x4
                    TargetPowerPointTemplateRelativeFileName = "Resources\" & "EZScholarTemplate.pptx"
                    TargetPowerPointTemplateFileName = My.Computer.FileSystem.SpecialDirectories.Desktop & "\Dorravo Audience Response\" & "EZScholarGameCreated" & TimeStamp & ".pptx"
                Case GameBoardStyle.GameBoardStyleEnumeration._5x5
                    TargetPowerPointTemplateRelativeFileName = "Resources\" & "EZScholarTemplate.pptx"
                    TargetPowerPointTemplateFileName = My.Computer.FileSystem.SpecialDirectories.Desktop & "\Dorravo Audience Response\" & "EZScholarGameCreated" & TimeStamp & ".pptx"
            End Select
            ' The template path is relative, so it is resolved against the process's current
            ' directory; the copy must succeed before the presentation is opened from the new
            ' file.
            My.Computer.FileSystem.CopyFile(TargetPowerPointTemplateRelativeFileName, TargetPowerPointTemplateFileName)
            MyPowerPointApplication.OpenPresentation(TargetPowerPointTemplateFileName)
            ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.LoadQuestionsView)
        Catch exc As Exception
            Me.HandleException(exc, "LaunchTemplateInPowerPointButton_Click", False)
        End Try
    End Sub

    ''' <summary>
    ''' OnCreateSession builds the session; this handler only reports failures.
    ''' </summary>
    Private Sub CreateSessionButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            OnCreateSession()
        Catch ex As Exception
            Me.HandleException(ex, "CreateSessionButton_Click", False)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the per-slide setup. The index is set to 0 so that the first Next call lands on slide
    ''' 1, the first slide this loop edits.
    ''' </summary>
    Private Sub ConfigureActiveSession_Begin()
        Try
            CreateGameStatusMessage.Text = "Please choose # of answers and correct answer for each question:"
            SlideSettingsPanel.Visibility = Windows.Visibility.Visible
            ConfigureActiveSession_SlideIndex = 0
            ConfigureActiveSession_Next()
        Catch ex As Exception
            HandleException(ex, "ConfigureActiveSession", False)
        End Try
    End Sub

    ''' <summary>
    ''' Moves to the next slide to edit and resets the editing defaults to 10 answers with the first
    ''' answer correct. The correct-answer controls and the Next button are set to Hidden rather
    ''' than Collapsed, so they keep their layout space.
    ''' </summary>
    Private Sub ConfigureActiveSession_Next()
        Try
            CorrectAnswerTextBlock.Visibility = Visibility.Hidden
            CorrectAnswerGrid.Visibility = Visibility.Hidden
            NextSlideSettingsButton.Visibility = Visibility.Hidden
            ConfigureActiveSession_NumberOfAnswers = 10
            ConfigureActiveSession_CorrectAnswerIndex = 0
            ConfigureActiveSession_SlideIndex += 1
            ' After the +1 above, even indexes are bumped once more, so only odd slides are
            ' edited. Begin's 0 becomes 1 and stays 1, the next call makes 2 and bumps it to 3,
            ' then 4 becomes 5, and so on. Past 21 every index is bumped, so 22 becomes 23.
            ' SlidePoints depends on these odd indexes.
            Select Case ConfigureActiveSession_SlideIndex
                Case 0, 2, 4, 6, 8, 10, 12, 14, 16, 18, 20, Is > 21 ' Move ahead every other time since we are processing one Q/A at a time
                    ConfigureActiveSession_SlideIndex += 1
            End Select
            ' The slide at Slides.Count - 1 is never edited. With 20 slides the loop edits 1, 3, …
            ' 17 and finishes when the index reaches 19. A session with two slides or fewer
            ' finishes at once, without picking a slide.
            If ConfigureActiveSession_SlideIndex >= MyTemplateSessionForEditing.Slides.Count - 1 Then
                ConfigureActiveSession_Completed()
                Return
            End If
            ' This slide becomes both the editing target that ApplySettingsToCurrentSlide changes
            ' and the settings view's DataContext.
            MyTemplateSessionSlideForEditing = MyTemplateSessionForEditing.Slides(ConfigureActiveSession_SlideIndex)
            SlideSettingsView.DataContext = MyTemplateSessionSlideForEditing
            ResetNumberOfAnswersViewModel()
            ResetCorrectAnswersViewModel()
        Catch ex As Exception
            HandleException(ex, "ConfigureActiveSession", False)
        End Try
    End Sub

    ''' <summary>
    ''' Ends the setup loop. The zero duration leaves no wait before the next state step, and both
    ''' states are set to choosing a session. The edited session is saved before the header list is
    ''' reloaded, so the list includes it; then the play view is shown.
    ''' </summary>
    Private Sub ConfigureActiveSession_Completed()
        Try
            CurrentStateDuration = 0 ' no need to delay, go again!
            CurrentStateSecondsRemaining = CurrentStateDuration
            CurrentState = StateEnumeration.ChooseGameSession
            NextState = StateEnumeration.ChooseGameSession
            MyARServiceForFileSystem.PutTemplateSession(MyTemplateSessionForEditing)
            ReloadSessionHeaders()
            ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PlayGameView)
        Catch ex As Exception
            HandleException(ex, "ConfigureActiveSession", False)
        End Try
    End Sub

    ''' <summary>
    ''' Asks before abandoning the session being configured. On Yes, its header is looked up by
    ''' session key and the session is deleted, then the play view is shown. On No nothing changes
    ''' and configuration continues.
    ''' </summary>
    Private Sub GoBackToLoadQuestionsViewButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim MyMsgBoxResult As MsgBoxResult = MsgBox("Are you sure you want to cancel the creation of this game?", MsgBoxStyle.YesNo)
            If MyMsgBoxResult = MsgBoxResult.Yes Then
                DeleteTemplateSession(MyARServiceForFileSystem.GetTemplateSessionHeader(MyTemplateSessionForEditing.SessionKey))
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PlayGameView)
            End If
        Catch ex As Exception
            HandleException(ex, "GoBackToLoadQuestionsViewButton_Click", False)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the selected tab's caption in white and the other two in gray. Indexes 0, 1 and 2 must
    ''' match the Create, Load and Play tab order; any other index leaves the colors as they are.
    ''' </summary>
    Private Sub TabControl_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Select Case CType(sender, TabControl).SelectedIndex
            Case 0
                CreateQuestionsTabText.Foreground = New SolidColorBrush(Colors.White)
                LoadQuestionsTabText.Foreground = New SolidColorBrush(Colors.Gray)
                PlayGameTabText.Foreground = New SolidColorBrush(Colors.Gray)
            Case 1
                CreateQuestionsTabText.Foreground = New SolidColorBrush(Colors.Gray)
                LoadQuestionsTabText.Foreground = New SolidColorBrush(Colors.White)
                PlayGameTabText.Foreground = New SolidColorBrush(Colors.Gray)
            Case 2
                CreateQuestionsTabText.Foreground = New SolidColorBrush(Colors.Gray)
                LoadQuestionsTabText.Foreground = New SolidColorBrush(Colors.Gray)
                PlayGameTabText.Foreground = New SolidColorBrush(Colors.White)
        End Select
    End Sub

    Private Sub ShowMeCreateQuestionsMediaElementButton_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub ShowMeLoadQuestionsMediaElementButton_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Settings are applied first, while the slide index and answer choices still refer to the
    ''' current slide, because ConfigureActiveSession_Next resets the choices to their defaults and
    ''' advances the index.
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
    ''' Makes the current slide's answer list match the chosen count, then marks exactly one answer
    ''' correct and gives it the slide's points. Extra answers are removed from the end. Missing
    ''' answers are appended with 1-based ordinals and placeholder text, so growing 2 answers to 4
    ''' adds "Answer 3" and "Answer 4" with 0 points.
    ''' </summary>
    Private Sub ApplySettingsToCurrentSlide()
        Try
            If ConfigureActiveSession_NumberOfAnswers < MyTemplateSessionSlideForEditing.Question.Answers.Count Then
                ' Removing from the highest index down keeps the lower indexes valid; trimming 6
                ' answers to 4 removes index 5, then index 4.
                For index As Integer = MyTemplateSessionSlideForEditing.Question.Answers.Count - 1 To ConfigureActiveSession_NumberOfAnswers Step -1
                    MyTemplateSessionSlideForEditing.Question.Answers.RemoveAt(index)
                Next
            End If
            If ConfigureActiveSession_NumberOfAnswers > MyTemplateSessionSlideForEditing.Question.Answers.Count Then
                For index As Integer = MyTemplateSessionSlideForEditing.Question.Answers.Count + 1 To ConfigureActiveSession_NumberOfAnswers
                    Dim MyAnswer As New Answer
                    MyAnswer.AnswerOrdinal = index
                    MyAnswer.AnswerPoints = 0
                    MyAnswer.AnswerText = "Answer " & index
                    MyTemplateSessionSlideForEditing.Question.Answers.Add(MyAnswer)
                Next
            End If
            ' Every flag is cleared first, so only one answer ends up correct even if an earlier
            ' pass marked a different one.
            For Each MyAnswer In MyTemplateSessionSlideForEditing.Question.Answers
                MyAnswer.AnswerIsCorrect = False
            Next
            ' The correct-answer index is 0-based into the list, while ordinals are 1-based. An
            ' index at or past the count throws and goes to HandleException, which leaves every
            ' flag cleared.
            MyTemplateSessionSlideForEditing.Question.Answers(ConfigureActiveSession_CorrectAnswerIndex).AnswerIsCorrect = True
            MyTemplateSessionSlideForEditing.Question.Answers(ConfigureActiveSession_CorrectAnswerIndex).AnswerPoints = SlidePoints(ConfigureActiveSession_SlideIndex)
        Catch ex As Exception
            HandleException(ex, "ApplySettingsToCurrentSlide", False)
        End Try
    End Sub

    ''' <summary>
    ''' Maps an edited slide index to the points for its correct answer. Each pair of odd indexes
    ''' shares a value, rising by 100 from 100 for slides 1 and 3 to 500 for slides 17 and 19. Any
    ''' other index, including 21 and above, gives 0.
    ''' </summary>
    Private Function SlidePoints(SlideIndex As Integer) As Integer
        Try
            Select Case SlideIndex
                Case 1, 3
                    Return 100
                Case 5, 7
                    Return 200
                Case 9, 11
                    Return 300
                Case 13, 15
                    Return 400
                Case 17, 19
                    Return 500
                Case Else
                    Return 0
            End Select
        Catch
        End Try
    End Function

End Class
