' Runs the trivia game's presentation as a state machine that a DispatcherTimer drives once per
' tick. InitializeApp sets up the data folder, themes, view models, bindings and the list of saved
' game sessions, and InitializeTimer starts the clock. On each tick, UpdateCurrentState advances
' the countdown and refreshes the response counters. It then calls InvokeNextState either when a
' timed state's seconds run out, or when a waiting state has been given the -99 sentinel. Key
' presses in HandleKeyDownEvent choose what happens next by setting that sentinel. InvokeNextState
' then promotes NextState to CurrentState, sets up the screen, and picks the following state and
' its duration.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports HardwarePollingManager
Imports ARModels.ARModels
Imports System.Windows.Threading
Imports ARServiceForFileSystem.ARServiceForFileSystem
Imports System.Windows.Media.Animation

Partial Public Class TriviaGameAppUserControl
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Public entry point so a host window can forward key presses. Unlike the control's own
    ''' KeyDown handler, it wraps the shared handler in HandleException, so a failing key action
    ''' shows a message instead of propagating.
    ''' </summary>
    Public Sub HandleKeyDown(TargetKeyEventArgs As KeyEventArgs)

        Try

            HandleKeyDownEvent(TargetKeyEventArgs)

        Catch ex As Exception

            HandleException(ex, "HandleKeyDown()")

        End Try


    End Sub

    ''' <summary>
    ''' Requests a jump to the session chooser without waiting for the current state. NextState is
    ''' set and the -99 sentinel is written, so the next timer tick calls InvokeNextState. In a
    ''' timed state, the tick's decrement turns -99 into -100, which is still at or below zero, so
    ''' the jump happens there too.
    ''' </summary>
    Public Sub GoToHomeScreen()

        Try

            NextState = StateEnumeration.ChooseGameSession
            CurrentStateSecondsRemaining = -99

        Catch ex As Exception

            HandleException(ex, "GoToHomeScreen()")

        End Try

    End Sub
    ''' <summary>
    ''' Startup sequence, and the order matters. AppDataRootPath must be set before the view model
    ''' and themes load from it. The active theme must exist before InitializeAppSurface binds the
    ''' background video to it. SetupSampleGame must run before ReloadSessionHeaders so that a
    ''' freshly copied sample game appears in the session list.
    ''' </summary>
    Private Sub InitializeApp()

        Try

            ' BaseDirectory ends with a separator, so plain concatenation gives a valid folder
            ' path under the application directory.
            AppDataRootPath = System.AppDomain.CurrentDomain.BaseDirectory + "Resources\EZVOTETeamGames\EZTrivia"

            MyARServiceForFileSystem.Authenticate("", "EZTrivia")

            'Get the theme set and set App to default theme. 
            InitializeThemes()

            ' Sets the default board style before MyGameAppViewModel.Initialize runs, so
            ' initialization sees the linear layout.
            InitializeAppState()

            'Load default theme into state variables. Game data will come later.
            MyGameAppViewModel.Initialize(AppDataRootPath, Me.MyComputer)

            'The background Image, fonts, etc.
            InitializeAppSurface()

            SetupSampleGame()

            ' Fills SessionsListBox last, after any sample game has been copied into the template
            ' store.
            ReloadSessionHeaders()

        Catch ex As Exception

            Me.HandleException(ex, "InitializeApp")

        End Try

    End Sub
    ''' <summary>
    ''' Builds one message from the context text followed by the message of the exception and of
    ''' each nested InnerException, one per line. For example, a failure wrapping an IO error gives
    ''' three lines: context, outer message, inner message.
    ''' </summary>
    Private Sub HandleException(TargetException As Exception, ContextMessage As String, Optional IsFatal As Boolean = False)

        Dim ExceptionMessage As String = ContextMessage & vbNewLine,
            NextInnerException As Exception = TargetException

        ' Walks the InnerException chain until it ends, so every level of a wrapped failure is
        ' reported, not just the outermost.
        Do Until NextInnerException Is Nothing
            ExceptionMessage = ExceptionMessage & NextInnerException.Message & vbNewLine
            NextInnerException = NextInnerException.InnerException
        Loop

        ' Clears any application-wide cursor override before the message box appears, so a wait
        ' cursor set elsewhere is not left stuck after a failure.
        System.Windows.Input.Mouse.OverrideCursor = Nothing

        If IsFatal Then
            MsgBox(ExceptionMessage)
        Else
            MsgBox(ExceptionMessage)
        End If

    End Sub
    Private Sub InitializeThemes()
    End Sub
    ''' <summary>
    ''' Default settings applied at startup, before the game view model is initialized.
    ''' </summary>
    Private Sub InitializeAppState()
        'Set default values for 
        MyGameAppViewModel.GameBoardStyle = GameBoardStyle.GameBoardStyleEnumeration.Linear
    End Sub
    ''' <summary>
    ''' Creates and starts the master clock that drives UpdateCurrentState.
    ''' MasterTimerIntervalInSeconds is converted with CInt, so a fractional value is rounded to
    ''' whole seconds; for example, 1.4 becomes 1.
    ''' </summary>
    Public Sub InitializeTimer()

        ' Assigning a new instance to MasterTimer is what attaches MasterTimer_Tick, through its
        ' Handles clause, to this timer's Tick event.
        MasterTimer = New DispatcherTimer()
        MasterTimer.Interval = New TimeSpan(0, 0, CInt(MasterTimerIntervalInSeconds))
        MasterTimer.Start()

    End Sub
    ''' <summary>
    ''' Can be called before InitializeTimer or more than once. A missing or already stopped timer
    ''' is left alone.
    ''' </summary>
    Public Sub StopMasterTimer()

        If MasterTimer IsNot Nothing Then
            If MasterTimer.IsEnabled Then MasterTimer.Stop()
        End If

    End Sub
    ''' <summary>
    ''' Every tick runs one step of the state machine on the UI thread, because a DispatcherTimer
    ''' raises Tick through the dispatcher.
    ''' </summary>
    Private Sub MasterTimer_Tick(sender As Object, e As EventArgs) Handles MasterTimer.Tick

        UpdateCurrentState()

    End Sub
    ''' <summary>
    ''' One step of the state machine. The countdown state is updated first, then the response
    ''' counters are refreshed. Last, it decides whether to leave the current state. A positive
    ''' CurrentStateDuration marks a timed state that counts down once per tick. A duration of zero
    ''' marks a waiting state that only moves on when a key handler or GoToHomeScreen writes the -99
    ''' sentinel.
    ''' </summary>
    Private Sub UpdateCurrentState()

        Dim AllActiveResponses As BindingList(Of Global.HardwarePollingManager.Response)

        'First the current state gets updated. 

        Select Case CurrentState
            ' In the countdown state the visible countdown is decremented on every tick.
            ' StopCountDown runs once the countdown view model reports it is no longer counting.
            Case StateEnumeration.StartCountdown
                MyCountdownViewModel.DecrementCountdown()

                'Check if countdown is over.
                If Not MyCountdownViewModel.IsCountingDown Then
                    StopCountDown()
                End If
        End Select

        'On every seond, update all the responses and reset the Polling Count widget.

        AllActiveResponses = MyHardwarePollingManager.GetAllResponsesForOpenPoll(50)
        ' The response count is refreshed on every tick regardless of state. The same count is
        ' copied into the overall response value in the next step.
        MyResponseCountViewModel.ParticipantResponseCountValue = AllActiveResponses.Count

        'The update the total completed responses in the AR model.
        MyResponseCountViewModel.ResponseCountValue = MyResponseCountViewModel.ParticipantResponseCountValue

        'First check to see if we are waiting for input from user before changing state. 
        If CurrentStateDuration > 0 Then            'Indicates that current state is time-based.

            ' For example, ClosePolling sets a duration of 2. The first tick leaves 1 second, and
            ' the second tick reaches 0 and moves on to ShowResults.
            CurrentStateSecondsRemaining -= 1

            If CurrentStateSecondsRemaining <= 0 Then
                'Time to change state if current state is done.
                InvokeNextState()
            End If
        Else
            ' Waiting states advance only on this exact sentinel. Any other value, including the 0
            ' copied from the duration, keeps the screen as it is.
            If CurrentStateSecondsRemaining = -99 Then
                'Immediately go to the next state.
                InvokeNextState()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Moves the machine into NextState. Each Case configures the screen for the new state, names
    ''' the state that follows it, and sets CurrentStateDuration: a positive value means the state
    ''' ends after that many ticks, and 0 means it waits for a key. Because
    ''' CurrentStateSecondsRemaining is reset from the duration at the end, any leftover sentinel is
    ''' cleared on every transition.
    ''' </summary>
    Private Sub InvokeNextState()

        ' The Select below sets the new state's duration, and CurrentStateSecondsRemaining is
        ' set from it after the Select.
        CurrentState = NextState
        ' Clears any message left by the previous state before the new state shows its own.
        HideMessage()

        Select Case CurrentState

            ' Startup detection step. Whether or not demo mode is on, the splash screen is removed
            ' and the session chooser follows two ticks later. Demo mode only adds the visible
            ' demo indicator.
            Case StateEnumeration.AutoDetectingBases

                'Here's what happens after bases are detected: 
                CurrentStateDuration = 2
                NextState = StateEnumeration.AutoDetectingBases

                If MyHardwarePollingManager.DemoMode Then
                    DemoModeIndicatorElement.Visibility = Windows.Visibility.Visible
                    NextState = StateEnumeration.ChooseGameSession
                    SplashScreenGrid.Visibility = Windows.Visibility.Collapsed
                Else
                    NextState = StateEnumeration.ChooseGameSession
                    SplashScreenGrid.Visibility = Windows.Visibility.Collapsed
                End If

                ShowAudienceMessage("")

            ' Waits with a duration of 0 until a game is chosen and loaded. The background video
            ' is reset to the active theme's game video, which undoes the winners video set in
            ' ShowWinners.
            Case StateEnumeration.ChooseGameSession
                CurrentStateDuration = 0        'Wait for user to choose and load game.
                NextState = StateEnumeration.ShowGameTitle
                HideResults()

                GameBackgroundMediaElement.Source = New Uri(MyGameAppViewModel.ActiveTheme.GameBackgroundVideoSource)
                Me.ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PlayGameView)

            ' Clears both message areas before StartGame runs. ChooseNextSlide is queued and waits
            ' for a key.
            Case StateEnumeration.StartGame
                CurrentStateDuration = 0
                NextState = StateEnumeration.ChooseNextSlide

                ShowAudienceMessage("")
                ShowPresenterMessage("")

                StartGame()

            ' Branches on whether any questions are still unpolled. If some remain, the polling
            ' view is shown and the next question is polled, leading to OpenPolling. If none
            ' remain, the total scores are shown as a leader board, waiting for the space bar
            ' before moving on to the winners.
            Case StateEnumeration.ChooseNextSlide
                If MyGameAppViewModel.UnpolledSlidesCount() > 0 Then
                    'Get Ready to poll next question. 

                    NextState = StateEnumeration.OpenPolling
                    ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PollingView)
                    PollNextSlide()
                Else
                    'There are no more unpolled questions in the game. 
                    CurrentStateDuration = 0    'Indefinite state until user hits spacebar.
                    NextState = StateEnumeration.ShowWinners
                    ShowScores(TeamScoresViewModel.ScoreDislpayTypeEnumeration.TotalScore)
                    ShowAudienceMessage("Leader Board")
                    ShowPresenterMessage("Press space bar when done...")
                End If

            ' Countdown state. Its end is reached either by the tick-based expiry of
            ' CurrentStateDuration or when UpdateCurrentState sees the countdown view model stop.
            ' Digit keys can change the countdown itself while it runs.
            Case StateEnumeration.StartCountdown
                ' The countdown's own length is the state's duration, so the remaining seconds
                ' set after the Select give the countdown its full length.
                CurrentStateDuration = MyCountdownViewModel.DefaultCountdownValue
                NextState = StateEnumeration.EndCountdown

                ShowCountdown()
                ShowPresenterMessage("")

            ' Holds the expired countdown on screen until the presenter presses a key to close
            ' polling.
            Case StateEnumeration.EndCountdown
                CurrentStateDuration = 0 'Stay in this state until user calls for action
                NextState = StateEnumeration.ClosePolling
                ShowPresenterMessage("Press space bar to close polling...")

            ' Two-second timed pause that removes the countdown and response counter and announces
            ' that polling has closed, then moves on to ShowResults without a key press.
            Case StateEnumeration.ClosePolling

                CurrentStateDuration = 2
                NextState = StateEnumeration.ShowResults
                HideCountDown()
                HideResponseCounter()

                ShowAudienceMessage("Polling closed.")
                ShowPresenterMessage("")

            ' Closes the poll and then shows results with the question's correct answer
            ' highlighted. ClosePolling is called before ShowResults, so the shown results come
            ' after polling has ended.
            Case StateEnumeration.ShowResults
                CurrentStateDuration = 0
                NextState = StateEnumeration.ShowScores

                ClosePolling()
                'Highlight the correct answer only after a trivia question is answered.
                ShowResults(MyPollingSlide.Question.FirstAnswerOrdinalWithCorrect())
                ShowAudienceMessage("")

                ' With a single-question session the results screen moves on by itself after one
                ' tick. With several questions it waits for the space bar.
                If MyPollingSession.Polls.Count = 1 Then
                    'There is only one question in the game.
                    CurrentStateDuration = 1 'Move on after one second.
                    ShowPresenterMessage("")
                Else
                    'There are multiple polls in the session.
                    CurrentStateDuration = 0 'Stay in this state until the spacebar is hit.
                    ShowPresenterMessage("Press space bar to show scores... ")
                End If

            ' Shows the scores for the last question only, then returns to ChooseNextSlide. The
            ' same single-question rule as ShowResults decides between a one-tick auto-advance and
            ' waiting for the space bar.
            Case StateEnumeration.ShowScores
                CurrentStateDuration = 0
                NextState = StateEnumeration.ChooseNextSlide
                HideResults()
                ShowScores(TeamScoresViewModel.ScoreDislpayTypeEnumeration.LastScore)
                ShowAudienceMessage("")

                If MyPollingSession.Polls.Count = 1 Then
                    'There is only one question in the game.
                    CurrentStateDuration = 1 'Move on after one second.
                    ShowPresenterMessage("")
                Else
                    'There are multiple polls in the session.
                    CurrentStateDuration = 0 'Stay in this state until spacebar is hit.
                    ShowPresenterMessage("Press space bar to poll next question... ")
                End If

            ' Final screen of a session. It binds the winning teams, switches to the theme's
            ' winners video and view, then raises PollingSessionEnded so listeners know the
            ' session is over. The next key press leads back to the session chooser.
            Case StateEnumeration.ShowWinners
                CurrentStateDuration = 0
                NextState = StateEnumeration.ChooseGameSession

                WinningTeamScoresListBox.ItemsSource = MyTeamScoresViewModel.WinningTeamScoreViewModels()
                GameBackgroundMediaElement.Source = New Uri(MyGameAppViewModel.ActiveTheme.WinnersBackgroundVideoSource)
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.WinnersView)

                RaiseEvent PollingSessionEnded()

            ' Timed three-tick state that shows a saving message and then returns to the session
            ' chooser.
            Case StateEnumeration.ExportData
                CurrentStateDuration = 3        'Leave data export screen up for a 3 seconds.
                NextState = StateEnumeration.ChooseGameSession
                ShowAudienceMessage("")
                ShowPresenterMessage("Saving results...")

            ' Marks the exit as confirmed. NextState points back to CloseApp, so after two ticks
            ' the state is entered again with the same settings.
            Case StateEnumeration.CloseApp
                CurrentStateDuration = 2
                NextState = StateEnumeration.CloseApp
                UserHasConfirmedExitApp = True

        End Select

        ' Starts the new state's countdown. A duration of 0 leaves 0 here, which is not the -99
        ' sentinel, so a waiting state stays until a key handler sets it.
        CurrentStateSecondsRemaining = CurrentStateDuration

        ' Runs after every transition so the demo indicator never stays visible when demo mode is
        ' off.
        If Not MyHardwarePollingManager.DemoMode Then
            DemoModeIndicatorElement.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub
    ''' <summary>
    ''' Reads the trivia session headers from the file-system service and rebinds the list. When the
    ''' list has any items, it selects the first one.
    ''' </summary>
    Private Sub ReloadSessionHeaders()

        Try

            MyTemplateSessionHeaders = MyARServiceForFileSystem.GetTemplateSessionHeaders(DorravoGameType.GameTypeTrivia)

            'Rebind to list box. 
            SessionsListBox.ItemsSource = Nothing
            ' ItemsSource is cleared first, so the ListBox rebuilds its items even when the new
            ' collection is the same instance as the old one.
            SessionsListBox.ItemsSource = MyTemplateSessionHeaders

            If SessionsListBox.Items.Count > 0 Then SessionsListBox.SelectedIndex = 0

        Catch ex As Exception

            HandleException(ex, "ReloadSessionHeaders")

        End Try

    End Sub
    ''' <summary>
    ''' The control's own KeyDown handler calls the shared handler directly. Unlike HandleKeyDown,
    ''' it has no exception wrapper.
    ''' </summary>
    Private Sub TriviaGameAppUserControl_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        HandleKeyDownEvent(e)

    End Sub
    ''' <summary>
    ''' Key handling keyed on CurrentState. In every state the shift check comes first, so shifted
    ''' keys do nothing state-specific and are left to the global shortcuts below. Keys that advance
    ''' the game mostly write the -99 sentinel instead of changing state directly. The actual
    ''' transition happens on the next timer tick, which keeps all state changes inside
    ''' InvokeNextState.
    ''' </summary>
    Private Sub HandleKeyDownEvent(e As KeyEventArgs)

        Select Case CurrentState

            Case StateEnumeration.ShowGameTitle

                ' Select Case True runs the first Case whose expression is True. A pressed Shift
                ' therefore matches the empty branch and skips the unshifted key actions.
                Select Case True

                    Case IsShiftKeyPressed()

                    Case Else

                        Select Case e.Key
                            Case Key.Enter, Key.Space, Key.Right 'Show the list of questions for the selected game session.
                                ' The sentinel makes the next tick leave the title screen for
                                ' ShowGameTitle's NextState.
                                CurrentStateSecondsRemaining = -99
                        End Select

                End Select

            Case StateEnumeration.OpenPolling

                'NOTE: This only works if the Get Ready phase duration is set to 0.

                Select Case True

                    Case IsShiftKeyPressed()

                    Case Else

                        Select Case e.Key
                            Case Key.Enter, Key.Space, Key.Right  'Show countdown.
                                CurrentStateSecondsRemaining = -99
                        End Select

                End Select

            ' While the countdown runs, Enter, Space and Right call SetCountdownValue with 1 and
            ' False, and the digit keys restart it with a new length. Digits 3 to 9 map to that
            ' many seconds, while 1 maps to 10 and 2 maps to 20. For example, pressing 2 calls
            ' SetCountdownValue(20, True).
            Case StateEnumeration.StartCountdown

                Select Case True

                    Case IsShiftKeyPressed()

                    Case Else

                        Select Case e.Key
                            Case Key.Enter, Key.Space, Key.Right  'Show countdown.
                                SetCountdownValue(1, False)
                            Case Key.D3, Key.NumPad3
                                SetCountdownValue(3, True)
                            Case Key.D4, Key.NumPad4
                                SetCountdownValue(4, True)
                            Case Key.D5, Key.NumPad5
                                SetCountdownValue(5, True)
                            Case Key.D6, Key.NumPad6
                                SetCountdownValue(6, True)
                            Case Key.D7, Key.NumPad7
                                SetCountdownValue(7, True)
                            Case Key.D8, Key.NumPad8
                                SetCountdownValue(8, True)
                            Case Key.D9, Key.NumPad9
                                SetCountdownValue(9, True)
                            Case Key.D1, Key.NumPad1
                                SetCountdownValue(10, True)
                            Case Key.D2, Key.NumPad2
                                SetCountdownValue(20, True)
                        End Select

                End Select

            ' With the countdown ended, a key press moves on to ClosePolling.
            Case StateEnumeration.EndCountdown

                Select Case True

                    Case IsShiftKeyPressed()

                    Case Else

                        Select Case e.Key
                            Case Key.Enter, Key.Space, Key.Right  'Show results.
                                CurrentStateSecondsRemaining = -99
                        End Select

                End Select

            Case StateEnumeration.ShowResults

                Select Case True

                    Case IsShiftKeyPressed()

                    Case Else

                        'There are certain key strokes that work regardless of state
                        Select Case e.Key

                            Case Key.Enter, Key.Space, Key.Right
                                'Go to the Scores page.
                                CurrentStateSecondsRemaining = -99

                            'Keys to change appearance of the results page
                            Case Key.R
                                ' Flips the skip mode and redraws the results with ordinal 0, so
                                ' no answer is outlined.
                                SkipResultsMode = Not SkipResultsMode
                                ShowResults(0)
                            Case Key.L  'Turns on or off letters
                                ToggleAnswerOrdinalLabelType()
                                UpdateResults(0)   'Resets correct answer outlined to none.
                            Case Key.P  'Change percentages and votes count.
                                ToggleResultsType()
                                UpdateResults(0)   'Resets correct answer outlined to none.
                            Case Key.D1, Key.NumPad1, Key.A  'Shows results with correct answer outlined
                                UpdateResults(1)
                            Case Key.D2, Key.NumPad2, Key.B
                                UpdateResults(2)
                            Case Key.D3, Key.NumPad3, Key.C
                                UpdateResults(3)
                            Case Key.D4, Key.NumPad4, Key.D
                                UpdateResults(4)
                            Case Key.D5, Key.NumPad5, Key.E
                                UpdateResults(5)
                            Case Key.D6, Key.NumPad6, Key.F
                                UpdateResults(6)
                            Case Key.D7, Key.NumPad7, Key.G
                                UpdateResults(7)
                            Case Key.D8, Key.NumPad8, Key.H
                                UpdateResults(8)
                            Case Key.D9, Key.NumPad9, Key.I
                                UpdateResults(9)
                            Case Key.D0, Key.NumPad0, Key.J
                                UpdateResults(10)
                        End Select

                End Select


            ' From the scores, a key press returns to ChooseNextSlide, and T shows the leader
            ' board instead.
            Case StateEnumeration.ShowScores

                Select Case True

                    Case IsShiftKeyPressed()

                    Case Else
                        Select Case e.Key
                            Case Key.Enter, Key.Space, Key.Right  'Choose next slide
                                CurrentStateSecondsRemaining = -99
                            Case Key.T
                                ShowLeaderboard()
                        End Select

                End Select

            Case StateEnumeration.ShowLeaderBoard

                Select Case True

                    Case IsShiftKeyPressed()

                    Case Else

                        Select Case e.Key
                            Case Key.Enter, Key.Space, Key.Right  'Choose next slide
                                CurrentStateSecondsRemaining = -99
                        End Select

                End Select

            ' Here the sentinel triggers ChooseNextSlide's NextState. That is OpenPolling when
            ' questions remain, or ShowWinners when none do.
            Case StateEnumeration.ChooseNextSlide

                Select Case True

                    Case IsShiftKeyPressed()

                    Case Else

                        Select Case e.Key
                            Case Key.T
                                ShowLeaderboard()
                            Case Key.Enter, Key.Space, Key.Right  'Choose next slide
                                CurrentStateSecondsRemaining = -99
                            Case Else
                                'Empty Else clause to ensure there is always an else, so that Resharper won't suggest converting to If steatement

                        End Select

                End Select


            ' On the winners screen, a key press returns to the session chooser, and T shows the
            ' leader board.
            Case StateEnumeration.ShowWinners

                Select Case True

                    Case IsShiftKeyPressed()

                    Case Else

                        Select Case e.Key
                            Case Key.Enter, Key.Space, Key.Right 'Restart game
                                CurrentStateSecondsRemaining = -99

                            Case Key.T
                                'Go to the Winners page.
                                ShowLeaderboard()

                        End Select

                End Select

            Case StateEnumeration.CloseApp

                Select Case True

                    Case IsShiftKeyPressed()

                    Case Else

                        Select Case e.Key

                            Case Key.Enter, Key.Space, Key.Right
                            Case Key.T
                                ShowLeaderboard()

                        End Select

                End Select

        End Select


        ' Shortcuts checked after the state-specific handling, in every state.
        Select Case e.Key

            Case Key.D

                ' Shift+D toggles the demo indicator only while in demo mode. Outside demo mode it
                ' always collapses the indicator.
                If IsShiftKeyPressed() Then
                    If MyHardwarePollingManager.DemoMode Then
                        If DemoModeIndicatorElement.Visibility = Windows.Visibility.Visible Then
                            DemoModeIndicatorElement.Visibility = Windows.Visibility.Collapsed
                        Else
                            DemoModeIndicatorElement.Visibility = Windows.Visibility.Visible
                        End If
                    Else
                        DemoModeIndicatorElement.Visibility = Windows.Visibility.Collapsed
                    End If
                End If

            Case Key.F11
                Dim ToggleFullScreen As Boolean
                ToggleFullScreen = IsShiftKeyPressed()

            Case Else

                'Empty Else clause to ensure there is always an else, so that ReSharper won't suggest converting to If steatement

        End Select

        ' Keeps the demo indicator hidden whenever demo mode is off, whatever the keys above did.
        If Not MyHardwarePollingManager.DemoMode Then
            DemoModeIndicatorElement.Visibility = Windows.Visibility.Collapsed
        End If

        Select Case CurrentState
            Case StateEnumeration.ChooseGameSession
            Case Else
        End Select

    End Sub
    ''' <summary>
    ''' True when either Shift key is down at the moment of the call. It reads the live keyboard
    ''' state, not the key event's modifiers.
    ''' </summary>
    Private Function IsShiftKeyPressed() As Boolean

        If Keyboard.IsKeyDown(Key.LeftShift) Or Keyboard.IsKeyDown(Key.RightShift) Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Copies the bundled sample game into the template store only when no trivia session headers
    ''' exist yet. Headers that already exist are left untouched, so a store with sessions is never
    ''' overwritten.
    ''' </summary>
    Private Sub SetupSampleGame()

        Try

            'Import in case the folder data is not in place. 

            If MyARServiceForFileSystem.GetTemplateSessionHeaders(DorravoGameType.GameTypeTrivia).Count = 0 Then
                'Copy the sample game to the local file system for the first time. They can always be deleted by the user.
                MyARServiceForFileSystem.CopyTemplateSessionFromFolder(System.AppDomain.CurrentDomain.BaseDirectory + "Resources\Sample Game")
            End If

        Catch ex As Exception

            HandleException(ex, "Unable to setup sample game.")

        End Try

    End Sub
    ''' <summary>
    ''' Theme loading must run before InitializeDataBinding, which reads ActiveTheme for the
    ''' background video. InitializeStoryboards must also run before any view activation, because
    ''' ActivateAppViewByType stops storyboards held in those fields.
    ''' </summary>
    Private Sub InitializeAppSurface()

        InitializeThemes(AppDataRootPath)
        InitializeStoryboards()
        InitializeDataBinding()

        ShowSplashScreen()

    End Sub
    ''' <summary>
    ''' Passes the sound setting to the view model before loading themes from the data folder, then
    ''' makes the theme named "Standard" the active one.
    ''' </summary>
    Private Sub InitializeThemes(TargetAppDataRootPath As String)

        MyGameAppViewModel.SoundsEnabled = SoundsEnabled
        MyGameAppViewModel.LoadThemes(TargetAppDataRootPath)
        MyGameAppViewModel.ActivateTheme("Standard")

    End Sub
    ''' <summary>
    ''' Wires each on-screen frame to its view model and starts the countdown and response counter
    ''' collapsed, so they stay hidden until a state shows them. The list of sessions is bound here,
    ''' and ReloadSessionHeaders later replaces its contents.
    ''' </summary>
    Private Sub InitializeDataBinding()

        Try

            FramePresenterMessageContentControl.DataContext = MyPresenterMessageViewModel
            MyPresenterMessageViewModel.MessageTextForeground = New SolidColorBrush(Colors.WhiteSmoke)

            MyCountdownViewModel.Visibility = Windows.Visibility.Collapsed
            FrameCountdownContentControl.DataContext = MyCountdownViewModel

            MyResponseCountViewModel.Visibility = Windows.Visibility.Collapsed
            FrameResponseCountContentControl.DataContext = MyResponseCountViewModel

            ScoresViewMainElement.DataContext = MyTeamScoresViewModel

            TeamScoresListBox.DataContext = MyGameAppViewModel
            WinningTeamScoresListBox.DataContext = MyGameAppViewModel

            ThisTriviaGameAppUserControl.DataContext = MyGameAppViewModel

            SessionsListBox.ItemsSource = MyTemplateSessionHeaders

            ' Requires an active theme. If none is active, the exception is reported through
            ' HandleException and the remaining bindings in this block are skipped.
            GameBackgroundMediaElement.Source = New Uri(MyGameAppViewModel.ActiveTheme.GameBackgroundVideoSource)

            SessionSettingsView.DataContext = MySessionSettingsViewModel
            SessionSettingsConfirmationView.DataContext = MySessionSettingsViewModel
            LoadQuestionsTipTextBlock.DataContext = MyGameAppViewModel

            PlayGameTabItem.IsSelected = True

            Me.DataContext = MyGameAppViewModel

        Catch ex As Exception

            HandleException(ex, "InitializeDataBinding")

        End Try

    End Sub
    Private Sub ShowSplashScreen()

    End Sub
    ''' <summary>
    ''' Starts the background video from the beginning once the element loads. The sender is used
    ''' late-bound, so the position and play calls are resolved at run time.
    ''' </summary>
    Private Sub BackgroundMediaElement_Loaded(sender As Object, e As RoutedEventArgs)

        sender.position = New TimeSpan(0)
        sender.play()

    End Sub
    ''' <summary>
    ''' Rewinds and replays the video when it ends, so the background loops without stopping.
    ''' </summary>
    Private Sub BackgroundMediaElement_MediaEnded(sender As Object, e As RoutedEventArgs)

        sender.position = New TimeSpan(0)
        sender.play()

    End Sub
    ''' <summary>
    ''' Switches the visible view. It stops the sound-effect and instructional storyboards, hides
    ''' both scoring controls, records the view on the view model, and selects the matching tab.
    ''' </summary>
    Private Sub ActivateAppViewByType(TargetAppViewType As GameAppViewModel.AppViewTypeEnumeration)

        Try

            StopAllStoryboards()

            'By default, hide the two scoring controls on all slides.
            ScoreShooterControl.Visibility = Windows.Visibility.Collapsed
            ScoringWheelControl.Visibility = Windows.Visibility.Collapsed

            'Sets what view will be rendered as title, home, trivia, or a specific results graph
            MyGameAppViewModel.CurrentView = TargetAppViewType

            Select Case TargetAppViewType
                Case GameAppViewModel.AppViewTypeEnumeration.CreateQuestionsView
                    CreateQuestionsTabItem.IsSelected = True
                Case GameAppViewModel.AppViewTypeEnumeration.LoadQuestionsView
                    LoadQuestionsTabItem.IsSelected = True
                Case GameAppViewModel.AppViewTypeEnumeration.PlayGameView

                    ' If AutoDisplayPlayGameTab is False, the current tab is kept once and the
                    ' flag is then set back to True. The next PlayGameView activation switches
                    ' tabs again.
                    If AutoDisplayPlayGameTab Then
                        PlayGameTabItem.IsSelected = True
                    Else
                        'Stay on whatever content tab you are on
                        AutoDisplayPlayGameTab = True
                    End If
            End Select

        Catch ex As Exception

            HandleException(ex, "ActivateAppViewByType")

        End Try


    End Sub
    ''' <summary>
    ''' Loads the named storyboards from this control's resources into fields. These fields must be
    ''' filled before StopAllStoryboards or the fly-in and fly-out helpers use them.
    ''' </summary>
    Private Sub InitializeStoryboards()

        Try
            FlyInFromLeftStoryboard = DirectCast(Me.Resources.Item("FlyInFromLeftStoryboard"), Storyboard)
            FlyOutToLeftStoryboard = DirectCast(Me.Resources.Item("FlyOutToLeftStoryboard"), Storyboard)
            SlideEntranceStoryboard = DirectCast(Me.Resources.Item("SlideEntranceStoryboard"), Storyboard)
            CountdownStoryboard = DirectCast(Me.Resources.Item("CountdownStoryboard"), Storyboard)
            SlideScoreSoundEffectsStoryboard = DirectCast(Me.Resources.Item("SlideScoreSoundEffectsStoryboard"), Storyboard)
            LeaderboardSoundEffectsStoryboard = DirectCast(Me.Resources.Item("LeaderboardSoundEffectsStoryboard"), Storyboard)
            InstructionalSlidesStoryboard = DirectCast(Me.Resources.Item("InstructionalSlidesStoryboard"), Storyboard)

        Catch ex As Exception
            HandleException(ex, "InitializeStoryboards")

        End Try

    End Sub
    ''' <summary>
    ''' Stops only the slide-score sound, leader board sound and instructional storyboards. The fly,
    ''' slide entrance and countdown storyboards keep running.
    ''' </summary>
    Private Sub StopAllStoryboards()

        Try

            SlideScoreSoundEffectsStoryboard.Stop()
            LeaderboardSoundEffectsStoryboard.Stop()
            InstructionalSlidesStoryboard.Stop()

        Catch ex As Exception
            Me.HandleException(ex, "StopAllStoryboards")

        End Try

    End Sub
    ''' <summary>
    ''' Reuses the single fly-in storyboard for any content control. It stops the storyboard first,
    ''' then retargets it by the control's Name and starts it again. A control without a Name cannot
    ''' be targeted this way.
    ''' </summary>
    Private Sub FlyInContentControl(TargetContentControl As ContentControl)

        Try

            FlyInFromLeftStoryboard.Stop()
            Storyboard.SetTargetName(FlyInFromLeftStoryboard, TargetContentControl.Name)
            FlyInFromLeftStoryboard.Begin()

        Catch ex As Exception
            Me.HandleException(ex, "FlyInContentControl")

        End Try

    End Sub
    ''' <summary>
    ''' Same stop, retarget and begin pattern as FlyInContentControl, applied to the shared fly-out
    ''' storyboard.
    ''' </summary>
    Private Sub FlyOutContentControl(TargetContentControl As ContentControl)

        Try

            FlyOutToLeftStoryboard.Stop()
            Storyboard.SetTargetName(FlyOutToLeftStoryboard, TargetContentControl.Name)
            FlyOutToLeftStoryboard.Begin()

        Catch ex As Exception
            Me.HandleException(ex, "FlyOutContentControl")

        End Try

    End Sub

End Class
