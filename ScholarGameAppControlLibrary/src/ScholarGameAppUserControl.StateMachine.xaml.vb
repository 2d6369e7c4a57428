' Runs a presenter-driven quiz game as a state machine that a dispatcher timer advances. On each
' tick, UpdateCurrentState refreshes the response count from the polling manager's open poll and
' counts down the current state's remaining ticks. When the count reaches zero, or a key press has
' set it to -99, InvokeNextState moves to NextState. There it sets up that state's views and
' messages, picks the state that follows, and picks how many ticks the new state lasts. A duration
' of 0 makes a state wait for the presenter's Enter, Space or Right key. Startup goes through
' Initialize_app, which builds its own polling manager, or through Initialize, which takes an
' existing one; InitializeTimer must then be called for any state to advance.
Imports System.ComponentModel
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Threading
Imports ARModels
Imports ARServiceForFileSystem
Imports HardwarePollingManager

Partial Public Class ScholarGameAppUserControl
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Raised when the state machine enters ShowWinners, after the winners view has been activated.
    ''' </summary>
    Public Event PollingSessionEnded As PollingSessionEndedEventHandler
    Public Event GameStart As GameStartEventHandler


#Region " Declarations"

    ''' <summary>
    ''' File-system service for game sessions. InitializeApp authenticates it before SetupSampleGame
    ''' and ReloadSessionHeaders query its template session headers.
    ''' </summary>
    Private MyARServiceForFileSystem As New ARServiceForFileSystem.ARServiceForFileSystem

    ''' <summary>
    ''' Replaced as a whole by ReloadSessionHeaders and bound to SessionsListBox, so no code keeps a
    ''' lasting reference to one instance.
    ''' </summary>
    Private MyTemplateSessionHeaders As New BindingList(Of SessionHeader)

    Private SampleGameSessionName As String = "Mock-up Questions"

    Private MyGameAppViewModel As New GameAppViewModel

    ''' <summary>
    ''' Converted with CInt when the timer is built, so only whole seconds take effect. State
    ''' durations are counted in ticks, so changing this interval also changes how long every timed
    ''' state lasts.
    ''' </summary>
    Private MasterTimerIntervalInSeconds As Double = 1

    Private AutoDisplayPlayGameTab As Boolean = False

    ''' <summary>
    ''' The first state, StartApp, lasts CurrentStateSecondsRemaining ticks (2). Once they have
    ''' passed, the machine moves to NextState, AutoDetectingBases.
    ''' </summary>
    Private CurrentState As StateEnumeration = StateEnumeration.StartApp

    ''' <summary>
    ''' Duration selects the advance mode: a value above 0 counts down that many ticks, and 0 waits
    ''' for a key. Remaining is the live counter, and the key handler sets it to -99 as a request to
    ''' advance.
    ''' </summary>
    Private CurrentStateDuration As Integer = 2
    Private CurrentStateSecondsRemaining As Integer = 2

    ''' <summary>
    ''' The state that InvokeNextState will enter next. Each state's setup overwrites it, and some
    ''' states point it at themselves.
    ''' </summary>
    Private NextState As StateEnumeration = StateEnumeration.AutoDetectingBases

    Private OutcomesFolderName As String = "Dorravo Audience Response"

    ''' <summary>
    ''' Set when the CloseApp state is entered.
    ''' </summary>
    Private UserHasConfirmedExitApp As Boolean = False

    Private ConfigureActiveSession_SlideIndex As Integer = 0
    Private ConfigureActiveSession_NumberOfAnswers As Integer = 10
    Private ConfigureActiveSession_CorrectAnswerIndex As Integer = 0

#End Region

    Private AutoDetectPeriod As Double = 2

    Public Sub New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Creates a new polling manager instead of taking one from the host, then runs the full app
    ''' setup (themes, view model, sample game, session list). Any failure is shown as fatal under
    ''' the context name Initialize. The timer is not started here.
    ''' </summary>
    Public Sub Initialize_app(ByRef TargetMyApplicationInfo As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo,
                              ByRef TargetMyComputer As Microsoft.VisualBasic.Devices.Computer)

        Try
            MyHardwarePollingManager = New HardwarePollingManager.HardwarePollingManager
            MyApplicationInfo = TargetMyApplicationInfo
            MyComputer = TargetMyComputer
            InitializeApp()

        Catch AppException As Exception

            HandleException(AppException, NameOf(Initialize), True)

        End Try

    End Sub

    ''' <summary>
    ''' Hands an existing polling manager to InitializeHardware. It stores the host's application
    ''' info and computer objects but does not run InitializeApp.
    ''' </summary>
    Public Sub Initialize(ByRef TargetHardwarePollingManager As HardwarePollingManager.HardwarePollingManager,
                          ByRef TargetMyApplicationInfo As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo,
                          ByRef TargetMyComputer As Microsoft.VisualBasic.Devices.Computer)

        Try
            MyApplicationInfo = TargetMyApplicationInfo
            MyComputer = TargetMyComputer
            InitializeHardware(TargetHardwarePollingManager)

        Catch AppException As Exception

            HandleException(AppException, NameOf(Initialize), True)

        End Try

    End Sub

    ''' <summary>
    ''' Entry point for a host window that forwards its own key events. It runs the same handling as
    ''' the control's KeyDown handler and reports exceptions as non-fatal.
    ''' </summary>
    Public Sub HandleKeyDown(ByVal TargetKeyEventArgs As KeyEventArgs)

        Try
            HandleKeyDownEvent(TargetKeyEventArgs)

        Catch AppException As Exception

            HandleException(AppException, NameOf(HandleKeyDown) & "()", False)
        End Try

    End Sub

    ''' <summary>
    ''' Discards the session identified by the current MyPollingSession's key. Any exception,
    ''' including one caused by having no current session, is caught and shown.
    ''' </summary>
    Public Sub DiscardPollingSession()

        Try
            MyARServiceForFileSystem.DiscardPollingSession(MyPollingSession.SessionKey)
        Catch AppException As Exception

            HandleException(AppException, NameOf(DiscardPollingSession), False)


        End Try

    End Sub

    ''' <summary>
    ''' Builds the report from the context text, a line break, and the outer exception's stack
    ''' trace, then appends each message down the InnerException chain, each ending in a line break.
    ''' Both the fatal and the non-fatal path show the text in a message box; IsFatal only causes an
    ''' early exit.
    ''' </summary>
    Private Sub HandleException(ByVal TargetException As Exception, ByVal ContextMessage As String, ByVal IsFatal As Boolean)

        Dim CurrentException As Exception = TargetException

        Dim ExceptionMessage As String = ContextMessage & vbCrLf & TargetException.StackTrace

        While Not CurrentException Is Nothing
            ExceptionMessage = ExceptionMessage & CurrentException.Message & vbCrLf
            CurrentException = CurrentException.InnerException
        End While

        ' Clears any override cursor so that a wait cursor set before the failure does not stay on
        ' screen.
        System.Windows.Input.Mouse.OverrideCursor = Nothing

        If IsFatal = True Then
            MsgBox(ExceptionMessage)
            Exit Sub
        End If

        MsgBox(ExceptionMessage)

    End Sub

    ''' <summary>
    ''' The order matters. AppDataRootPath must be set before the view model and the app surface,
    ''' which read it. The service is authenticated before any session query. SetupSampleGame runs
    ''' before ReloadSessionHeaders, so a freshly copied sample game already appears in the list.
    ''' </summary>
    Private Sub InitializeApp()

        Try
            AppDataRootPath = System.AppDomain.CurrentDomain.BaseDirectory & "Resources\EZVOTETeamGames\EZScholar"

            InitializeThemes()
            InitializeAppState()
            MyARServiceForFileSystem.Authenticate("", "EZScholar")
            MyGameAppViewModel.Initialize(AppDataRootPath, MyComputer)

            InitializeAppSurface()
            SetupSampleGame()
            ReloadSessionHeaders()

        Catch AppException As Exception

            HandleException(AppException, NameOf(InitializeApp), False)

        End Try

    End Sub

    ''' <summary>
    ''' Empty overload; the theme work is done by the overload that takes a path, which
    ''' InitializeAppSurface calls.
    ''' </summary>
    Private Sub InitializeThemes()

    End Sub

    ''' <summary>
    ''' The board style is set before the view model is initialized and themes are loaded.
    ''' </summary>
    Private Sub InitializeAppState()
        MyGameAppViewModel.GameBoardStyle = GameBoardStyle.GameBoardStyleEnumeration._5x5
    End Sub

    ''' <summary>
    ''' Creates a new timer on each call, with an interval of whole seconds. A DispatcherTimer
    ''' raises Tick on the UI thread, so state changes can update visual elements directly.
    ''' </summary>
    Public Sub InitializeTimer()

        MasterTimer = New DispatcherTimer With {.Interval = New TimeSpan(0, 0, CInt(MasterTimerIntervalInSeconds))}
        MasterTimer.Start()

    End Sub

    Public Sub StopMasterTimer()

        If Not MasterTimer Is Nothing Then
            If MasterTimer.IsEnabled = True Then
                MasterTimer.Stop()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Each tick is one step of the state machine.
    ''' </summary>
    Private Sub MasterTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles MasterTimer.Tick
        UpdateCurrentState()
    End Sub

    ''' <summary>
    ''' The order within a tick is: count down the on-screen countdown, then refresh the response
    ''' count, then age the current state. For example, ClosePolling has duration 2: the first tick
    ''' leaves 1, and the second leaves 0 and calls InvokeNextState, which enters ShowResults.
    ''' </summary>
    Private Sub UpdateCurrentState()

        Select Case CurrentState

            Case StateEnumeration.StartCountdown

                ' Only in StartCountdown does the view model's own countdown step once per tick,
                ' and StopCountDown runs when it reports it is no longer counting.
                MyCountdownViewModel.DecrementCountdown()

                If MyCountdownViewModel.IsCountingDown = False Then

                    StopCountDown()
                End If
            Case Else

        End Select

        Dim ParticipantResponses As BindingList(Of Global.HardwarePollingManager.Response) = MyHardwarePollingManager.GetAllResponsesForOpenPoll(50)
        ' Both counter values are set from the same count of responses to the open poll, which is
        ' re-read on every tick.
        MyResponseCountViewModel.ParticipantResponseCountValue = ParticipantResponses.Count
        MyResponseCountViewModel.ResponseCountValue = MyResponseCountViewModel.ParticipantResponseCountValue

        ' When the duration is 0, Remaining is never decremented, so the state stays until a key
        ' sets the -99 request. When the duration is positive, a -99 request also ends the state,
        ' because -100 is at most 0.
        If CurrentStateDuration > 0 Then
            CurrentStateSecondsRemaining -= 1
            If CurrentStateSecondsRemaining <= 0 Then
                InvokeNextState()
                Exit Sub
            End If
        ElseIf CurrentStateSecondsRemaining = -99 Then
            InvokeNextState()
            Exit Sub
        End If
    End Sub

    Private Sub InvokeNextState()

        ' The Select below sets the new state's duration, and CurrentStateSecondsRemaining is
        ' set from it after the Select.
        CurrentState = NextState
        ' Clears the previous state's message before the new state shows its own.
        HideMessage()

        Select Case CurrentState

            ' Both branches move to ChooseGameSession and hide the splash screen. The demo-mode
            ' branch also shows the demo indicator. The state lasts 2 ticks.
            Case StateEnumeration.AutoDetectingBases

                CurrentStateDuration = 2
                NextState = StateEnumeration.AutoDetectingBases

                If MyHardwarePollingManager.DemoMode = True Then

                    DemoModeIndicatorElement.Visibility = Windows.Visibility.Visible
                    NextState = StateEnumeration.ChooseGameSession
                    SplashScreenGrid.Visibility = Windows.Visibility.Collapsed

                Else

                    NextState = StateEnumeration.ChooseGameSession
                    SplashScreenGrid.Visibility = Windows.Visibility.Collapsed

                End If

                ShowAudienceMessage("")

            ' Waits for the presenter (duration 0). It clears any results and shows the play-game
            ' view.
            Case StateEnumeration.ChooseGameSession

                CurrentStateDuration = 0
                NextState = StateEnumeration.ShowGameTitle

                HideResults()
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PlayGameView)

            ' Clears both messages before StartGame runs, then waits for a key before moving to
            ' slide selection.
            Case StateEnumeration.StartGame

                CurrentStateDuration = 0
                NextState = StateEnumeration.ChooseNextSlide

                ShowAudienceMessage("")
                ShowPresenterMessage("")
                StartGame()

            ' While unpolled slides remain, the state keeps choosing slides and the duration stays
            ' whatever the previous state set. Once every slide is polled, it shows total scores
            ' as the leader board and waits for Space before moving to ShowWinners.
            Case StateEnumeration.ChooseNextSlide

                If MyGameAppViewModel.UnpolledSlidesCount > 0 Then

                    NextState = StateEnumeration.ChooseNextSlide
                    ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.QuestionListView)

                Else

                    CurrentStateDuration = 0

                    NextState = StateEnumeration.ShowWinners

                    ShowScores(TeamScoresViewModel.ScoreDislpayTypeEnumeration.TotalScore)
                    ShowAudienceMessage("Leader Board")
                    ShowPresenterMessage("Press space bar when done...")

                End If

            Case StateEnumeration.StartCountdown

                ' The countdown length comes from the countdown view model. Remaining is set from
                ' it after the Select, so that the tick counter and the view model's countdown
                ' start from the same number, and EndCountdown follows once it runs out.
                CurrentStateDuration = MyCountdownViewModel.DefaultCountdownValue
                NextState = StateEnumeration.EndCountdown

                ShowCountdown()
                ShowPresenterMessage("")

            ' Waits for the presenter to confirm before polling is closed.
            Case StateEnumeration.EndCountdown

                CurrentStateDuration = 0
                NextState = StateEnumeration.ClosePolling

                ShowPresenterMessage("Press space bar to close polling...")

            ' Shows "Polling closed." for 2 ticks. The poll itself is closed only later, by
            ' ClosePolling() in the ShowResults state, and the response count keeps refreshing
            ' until then.
            Case StateEnumeration.ClosePolling
                CurrentStateDuration = 2
                NextState = StateEnumeration.ShowResults

                HideCountDown()
                HideResponseCounter()
                ShowAudienceMessage("Polling closed.")

                ShowPresenterMessage("")

            Case StateEnumeration.ShowResults

                CurrentStateDuration = 0
                NextState = StateEnumeration.ShowScores

                ClosePolling()
                ' Results open with the first correct answer ordinal supplied by the polled
                ' question.
                ShowResults(MyPollingSlide.Question.FirstAnswerOrdinalWithCorrect)

                ShowAudienceMessage("")

                ' A session with exactly one poll advances on its own after 1 tick. Otherwise the
                ' state waits for Space before showing scores.
                If MyPollingSession.Polls.Count = 1 Then
                    CurrentStateDuration = 1
                    ShowPresenterMessage("")
                Else
                    CurrentStateDuration = 0
                    ShowPresenterMessage("Press space bar to show scores... ")
                End If

            ' Shows only the last round's scores. The one-poll rule is the same as in ShowResults:
            ' auto-advance after 1 tick, otherwise wait for Space and then return to the board.
            Case StateEnumeration.ShowScores
                CurrentStateDuration = 0
                NextState = StateEnumeration.ChooseNextSlide

                HideResults()
                ShowScores(TeamScoresViewModel.ScoreDislpayTypeEnumeration.LastScore)
                ShowAudienceMessage("")

                If MyPollingSession.Polls.Count = 1 Then
                    CurrentStateDuration = 1
                    ShowPresenterMessage("")
                Else
                    CurrentStateDuration = 0
                    ShowPresenterMessage("Press space bar to return to gameboard... ")
                End If

            ' Binds the winning teams, switches the background video to the active theme's winners
            ' video, activates the winners view, and then raises PollingSessionEnded. A key press
            ' returns to session choice.
            Case StateEnumeration.ShowWinners

                CurrentStateDuration = 0
                NextState = StateEnumeration.ChooseGameSession

                WinningTeamScoresListBox.ItemsSource = MyTeamScoresViewModel.WinningTeamScoreViewModels

                GameBackgroundMediaElement.Source = New Uri(MyGameAppViewModel.ActiveTheme.WinnersBackgroundVideoSource)
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.WinnersView)

                RaiseEvent PollingSessionEnded()

            ' Shows "Saving results..." for 3 ticks, then returns to session choice.
            Case StateEnumeration.ExportData

                CurrentStateDuration = 3
                NextState = StateEnumeration.ChooseGameSession

                ShowAudienceMessage("")
                ShowPresenterMessage("Saving results...")

            ' Re-enters itself every 2 ticks and marks the exit as confirmed.
            Case StateEnumeration.CloseApp

                CurrentStateDuration = 2
                NextState = StateEnumeration.CloseApp
                UserHasConfirmedExitApp = True

            Case Else

        End Select

        ' Runs for every state, including unlisted ones, which keep their previous duration. For
        ' StartCountdown it makes the tick counter start at the view model's default countdown
        ' value.
        CurrentStateSecondsRemaining = CurrentStateDuration

        ' Outside demo mode the indicator is hidden after every transition.
        If MyHardwarePollingManager.DemoMode = False Then
            DemoModeIndicatorElement.Visibility = Windows.Visibility.Collapsed
        End If


    End Sub


    ''' <summary>
    ''' ItemsSource is set to Nothing before the new list is assigned, so the ListBox rebinds to the
    ''' replacement collection. The first session is preselected only when the list is not empty.
    ''' </summary>
    Private Sub ReloadSessionHeaders()

        Try
            MyTemplateSessionHeaders = MyARServiceForFileSystem.GetTemplateSessionHeaders(ARServiceForFileSystem.ARServiceForFileSystem.DorravoGameType.Game)
            SessionsListBox.ItemsSource = Nothing
            SessionsListBox.ItemsSource = MyTemplateSessionHeaders
            If SessionsListBox.Items.Count > 0 Then
                SessionsListBox.SelectedIndex = 0
            End If

        Catch AppException As Exception

            HandleException(AppException, NameOf(ReloadSessionHeaders), False)

        End Try

    End Sub

    Private Sub ScholarGameAppUserControl_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        HandleKeyDownEvent(e)
    End Sub

    ''' <summary>
    ''' Key handling runs in three passes: navigation keys (currently no action), state-specific
    ''' keys, then global Shift combinations. Setting Remaining to -99 does not change state at
    ''' once; the change happens on the next timer tick.
    ''' </summary>
    Private Sub HandleKeyDownEvent(ByVal e As System.Windows.Input.KeyEventArgs)

        ' Application-specific handling of KeyDown event

        Select Case e.Key

            Case Key.Home


            Case Key.End


            Case Key.PageUp

            Case Key.PageDown


            Case Key.Right

            Case Key.Left


        End Select

        ' Most of the KeyDown events are state-specific

        Select Case CurrentState

            Case StateEnumeration.ShowGameTitle

                If IsShiftKeyPressed() = False Then
                    Select Case e.Key

                        Case Key.Enter, Key.Space, Key.Right
                            ' Holding Shift suppresses every state-specific key, including this
                            ' advance.
                            CurrentStateSecondsRemaining = -99

                    End Select
                End If

            Case StateEnumeration.OpenPolling

                If IsShiftKeyPressed() = False Then
                    Select Case e.Key

                        Case Key.Enter, Key.Space, Key.Right
                            CurrentStateSecondsRemaining = -99


                    End Select
                End If

            Case StateEnumeration.StartCountdown

                If IsShiftKeyPressed() = False Then
                    Select Case e.Key

                        Case Key.Enter, Key.Space, Key.Right
                            ' Enter, Space and Right set the countdown to 1 so that it ends almost
                            ' at once. Digits 3 to 9 set that many seconds, while 1 maps to 10 and
                            ' 2 maps to 20.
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
                End If

            Case StateEnumeration.EndCountdown

                If IsShiftKeyPressed() = False Then
                    Select Case e.Key
                        Case Key.Enter, Key.Space, Key.Right
                            CurrentStateSecondsRemaining = -99
                    End Select
                End If

            Case StateEnumeration.ShowResults

                If IsShiftKeyPressed() = False Then
                    Select Case e.Key

                        Case Key.Enter, Key.Space, Key.Right
                            CurrentStateSecondsRemaining = -99

                        Case Key.R

                            ' R toggles skip mode, and L and P toggle the label or results type.
                            ' Each of these redraws with answer 0. Digits, letters or keypad keys
                            ' pick answers 1 to 10; for example, 0 or J gives 10.
                            SkipResultsMode = Not SkipResultsMode
                            ShowResults(0)

                        Case Key.L

                            ToggleAnswerOrdinalLabelType()
                            UpdateResults(0)

                        Case Key.P

                            ToggleResultsType()
                            UpdateResults(0)

                        Case Key.D1, Key.A, Key.NumPad1
                            UpdateResults(1)
                        Case Key.D2, Key.B, Key.NumPad2
                            UpdateResults(2)
                        Case Key.D3, Key.C, Key.NumPad3
                            UpdateResults(3)
                        Case Key.D4, Key.D, Key.NumPad4
                            UpdateResults(4)
                        Case Key.D5, Key.E, Key.NumPad5
                            UpdateResults(5)
                        Case Key.D6, Key.F, Key.NumPad6
                            UpdateResults(6)
                        Case Key.D7, Key.G, Key.NumPad7
                            UpdateResults(7)
                        Case Key.D8, Key.H, Key.NumPad8
                            UpdateResults(8)
                        Case Key.D9, Key.I, Key.NumPad9
                            UpdateResults(9)
                        Case Key.D0, Key.J, Key.NumPad0
                            UpdateResults(10)

                    End Select
                End If

            Case StateEnumeration.ShowScores

                If IsShiftKeyPressed() = False Then
                    Select Case e.Key

                        Case Key.Enter, Key.Space, Key.Right
                            CurrentStateSecondsRemaining = -99

                        ' T shows the leader board without leaving the current state.
                        Case Key.T
                            ShowLeaderboard()

                    End Select
                End If

            Case StateEnumeration.ShowLeaderBoard

                If IsShiftKeyPressed() = False Then
                    Select Case e.Key

                        Case Key.Enter, Key.Space, Key.Right
                            CurrentStateSecondsRemaining = -99

                    End Select
                End If

            Case StateEnumeration.ChooseNextSlide

                If IsShiftKeyPressed() = False Then
                    Select Case e.Key

                        Case Key.Enter, Key.Space, Key.Right
                            CurrentStateSecondsRemaining = -99

                    End Select
                End If

            Case StateEnumeration.ShowWinners

                If IsShiftKeyPressed() = False Then
                    Select Case e.Key

                        Case Key.Enter, Key.Space, Key.Right
                            CurrentStateSecondsRemaining = -99

                        Case Key.T
                            ShowLeaderboard()

                    End Select
                End If

            Case StateEnumeration.CloseApp

                If IsShiftKeyPressed() = False Then
                    Select Case e.Key

                        ' In CloseApp these keys match a case but do nothing, so they never
                        ' advance the state.
                        Case Key.Enter, Key.Space, Key.Right
                        Case Key.T
                            ShowLeaderboard()

                    End Select
                End If

            Case Else

        End Select

        Select Case e.Key

            Case Key.D
                ' Shift+D toggles the demo indicator only in demo mode. Outside demo mode it just
                ' hides the indicator.
                If IsShiftKeyPressed() = True Then
                    If MyHardwarePollingManager.DemoMode = True Then
                        ' Toggle DemoMode Visibility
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

                If IsShiftKeyPressed() = True Then

                End If

            Case Else

        End Select

        ' Ensures that no key sequence leaves the demo indicator visible outside demo mode.
        If MyHardwarePollingManager.DemoMode = False Then
            DemoModeIndicatorElement.Visibility = Windows.Visibility.Collapsed
        End If

        Select Case CurrentState

            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' True when either Shift key is down at the moment of the call, using the current WPF keyboard
    ''' state.
    ''' </summary>
    Private Function IsShiftKeyPressed() As Boolean

        If Keyboard.IsKeyDown(Key.LeftShift) Or Keyboard.IsKeyDown(Key.RightShift) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Copies the bundled sample game only when no game templates exist, so existing templates are
    ''' left as they are. A failure is reported but does not stop startup.
    ''' </summary>
    Private Sub SetupSampleGame()

        Try
            Dim TemplateSessionFolderPath As String = System.AppDomain.CurrentDomain.BaseDirectory & "Resources\Sample Game"
            Dim SessionTemplates As BindingList(Of SessionHeader) = MyARServiceForFileSystem.GetTemplateSessionHeaders(ARServiceForFileSystem.ARServiceForFileSystem.DorravoGameType.Game)
            If SessionTemplates.Count = 0 Then
                MyARServiceForFileSystem.CopyTemplateSessionFromFolder(TemplateSessionFolderPath)
            End If

        Catch AppException As Exception
            HandleException(AppException, "Unable to setup sample game.", False)
        End Try

    End Sub

    ''' <summary>
    ''' Themes come first so that storyboards and data binding can use the active theme, and the
    ''' splash screen is shown last.
    ''' </summary>
    Private Sub InitializeAppSurface()

        InitializeThemes(AppDataRootPath)
        InitializeStoryboards()
        InitializeDataBinding()

        ShowSplashScreen()

    End Sub

    ''' <summary>
    ''' The sound setting is passed on before the themes load. The "Standard" theme becomes
    ''' ActiveTheme, which later supplies the winners background video.
    ''' </summary>
    Private Sub InitializeThemes(ByVal TargetAppDataRootPath As String)
        MyGameAppViewModel.SoundsEnabled = SoundsEnabled
        MyGameAppViewModel.LoadThemes(TargetAppDataRootPath)
        MyGameAppViewModel.ActivateTheme("Standard")
    End Sub

End Class
