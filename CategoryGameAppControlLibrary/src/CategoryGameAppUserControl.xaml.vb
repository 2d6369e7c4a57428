' Runs a team category quiz game inside a WPF user control. It builds game templates from
' PowerPoint files, lets the presenter set the answers for each slide, and plays polls through a
' hardware polling manager. A one-second DispatcherTimer calls UpdateCurrentState. That method
' counts down timed states and calls InvokeNextState; untimed states wait until a key press sets
' CurrentStateSecondsRemaining to -99. StartGame copies the chosen template into MyPollingSession,
' and OpenPolling and ClosePolling then update it for each polled slide, with teams taken from a
' team slide appended last. The host calls Initialize_app or Initialize, then
' ConfirmBaseHasBeenDetected, which starts the timer; before that no state advances on its own.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.ComponentModel
Imports ARModels
Imports OfficeOXMLLibrary
Imports PowerPointAutomation

Partial Public Class CategoryGameAppUserControl
    ''' <summary>
    ''' Raised by OpenPolling right after the hardware poll opens, passing the header that
    ''' HardwarePollingManager.OpenPolling returned; the handler receives it ByRef.
    ''' </summary>
    Public Event PollingSessionStarted(ByRef pollHeaderObj As HardwarePollingManager.PollHeader)
    ''' <summary>
    ''' Raised by ClosePolling as soon as the hardware poll closes, before that poll's responses are
    ''' read and stored, carrying the closed poll's header.
    ''' </summary>
    Public Event PollingClosed(ByRef pollHeaderObj As HardwarePollingManager.PollHeader)
    ''' <summary>
    ''' Raised when InvokeNextState enters ShowWinners, which happens after the last board slide has
    ''' been polled and the presenter has passed the final leader board.
    ''' </summary>
    Public Event PollingSessionEnded()
    ''' <summary>
    ''' Raised only by StartGameButton_Click; the control does nothing else on that click, so
    ''' whatever follows is up to the handler.
    ''' </summary>
    Public Event GameStart()

    ''' <summary>
    ''' InvokeNextState sets up a state when it becomes current through NextState. ShowGameTitle,
    ''' PollTeamQuestion and OpenPolling have no case there: PlayGameButton_Click, PollTeamSlide and
    ''' OpenPolling assign them directly.
    ''' </summary>
    Public Enum StateEnumeration
        StartApp
        AutoDetectingBases
        ChooseGameSession
        ShowGameTitle
        StartGame
        ''' <summary>
        ''' Held only for a moment: PollTeamSlide sets it so that OpenPolling picks the team-slide
        ''' view, and OpenPolling then replaces it with OpenPolling.
        ''' </summary>
        PollTeamQuestion
        ChooseNextSlide
        ''' <summary>
        ''' Waiting state after a poll opens; Enter, Space or Right set the -99 sentinel, which
        ''' leads on to StartCountdown at the next tick.
        ''' </summary>
        OpenPolling
        StartCountdown
        EndCountdown
        ClosePolling
        ShowResults
        ShowScores
        ShowLeaderBoard
        ShowWinners
        EndSession
        ExportData
        CloseApp
    End Enum

    'Refactored vars
    Private MyApplicationInfo As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
    Private MyComputer As Microsoft.VisualBasic.Devices.Computer
    Private MyHardwarePollingManager As HardwarePollingManager.HardwarePollingManager
    ''' <summary>
    ''' Storage service for template sessions, polling sessions, responses and team scores;
    ''' InitializeApp authenticates it before the view model, themes or session list use it.
    ''' </summary>
    Private MyARServiceForFileSystem As New ARServiceForFileSystem.ARServiceForFileSystem
    ''' <summary>
    ''' Headers of the stored category templates, shown in SessionsListBox; ReloadSessionHeaders
    ''' swaps in a new list rather than editing this one, so the list box source is reassigned after
    ''' each reload.
    ''' </summary>
    Private MyTemplateSessionHeaders As New BindingList(Of SessionHeader) 'All of the sessions
    ''' <summary>
    ''' Full template being created, configured or chosen for play. RecreateTeams reads its key for
    ''' the team slide's background path even when it builds the polling session's teams, so this
    ''' must be set before any team slide is built.
    ''' </summary>
    Private MyTemplateSessionForEditing As Session 'One of the sessions
    ''' <summary>
    ''' Slide shown on the per-slide settings screen; ApplySettingsToCurrentSlide changes its
    ''' answers in place before the template is saved.
    ''' </summary>
    Private MyTemplateSessionSlideForEditing As Slide
    ''' <summary>
    ''' Replaced by the copy the service returns after every OpenPolling, ClosePolling and score
    ''' recalculation, so code should read this field again rather than keep an older reference.
    ''' </summary>
    Private MyPollingSession As Session 'A copy of MySession while in polling state
    ''' <summary>
    ''' Slide of the most recent poll; ShowResults, ShowScores and CalculateResponseSummary all read
    ''' it, and it stays on that slide until the next poll opens.
    ''' </summary>
    Private MyPollingSlide As Slide
    Private SuiteDataRootPath As String
    Private AppDataRootPath As String
    Private SampleGameSessionName As String = "Mock-up Questions"
    ''' <summary>
    ''' Holds the board style, themes, slide tiles and the current view; InitializeDataBinding makes
    ''' it the DataContext of the whole control.
    ''' </summary>
    Private MyGameAppViewModel As New GameAppViewModel

    'Master timer vars
    Private WithEvents MasterTimer As System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' InitializeTimer passes this to the TimeSpan (hours, minutes, seconds) overload, which takes
    ''' whole seconds. Each decrement in UpdateCurrentState stands for one tick, so the state
    ''' durations below are in seconds only while this stays 1.
    ''' </summary>
    Private MasterTimerIntervalInSeconds As Double = 1
    ''' <summary>
    ''' The first ActivateAppViewByType(PlayGameView) call only flips this to True without selecting
    ''' the Play Game tab; every later call selects it.
    ''' </summary>
    Private AutoDisplayPlayGameTab As Boolean = False


    'Keeps track of the amount of time that we have been in the current state.
    ' always in seconds.
    Private CurrentState As StateEnumeration = StateEnumeration.StartApp
    ''' <summary>
    ''' Seconds the current state lasts before UpdateCurrentState moves on by itself; 0 means the
    ''' state waits for CurrentStateSecondsRemaining to become -99 through a key press,
    ''' GoToHomeScreen or similar.
    ''' </summary>
    Private CurrentStateDuration As Integer = 2 'handles time allowed for beginning the app
    ''' <summary>
    ''' Decremented once per tick while CurrentStateDuration is above 0. The value -99 is the
    ''' sentinel that asks for a move to NextState at the next tick.
    ''' </summary>
    Private CurrentStateSecondsRemaining As Integer = 2 'handles time allowed for beginning the app
    ''' <summary>
    ''' State that InvokeNextState switches to; each case there then sets the one after it. With
    ''' StartApp lasting 2 seconds, the second tick after the timer starts enters
    ''' AutoDetectingBases.
    ''' </summary>
    Private NextState As StateEnumeration = StateEnumeration.AutoDetectingBases

    'For the configuration of one single session:
    Private OutcomesFolderName As String = "Dorravo Audience Response"
    ''' <summary>
    ''' Set to True when InvokeNextState enters CloseApp.
    ''' </summary>
    Private UserHasConfirmedExitApp As Boolean = False
    ''' <summary>
    ''' 0-based index into MyTemplateSessionForEditing.Slides of the slide being configured;
    ''' ConfigureActiveSession_Next advances it and steps over category slides.
    ''' </summary>
    Private ConfigureActiveSession_SlideIndex As Integer = 0
    ''' <summary>
    ''' Answer count picked for the current slide, 1 to 10; ConfigureActiveSession_Next resets it to
    ''' 10 for each new slide.
    ''' </summary>
    Private ConfigureActiveSession_NumberOfAnswers As Integer = 10
    ''' <summary>
    ''' 0-based index of the picked correct answer; the button CorrectAnswer1Button maps to 0 and
    ''' CorrectAnswer10Button to 9.
    ''' </summary>
    Private ConfigureActiveSession_CorrectAnswerIndex As Integer = 0

    'auto base detect timer vars:
    Private AutoDetectPeriod As Double = 2 'seconds
    ''' <summary>
    ''' Used to open the copied board template in PowerPoint so the user can type questions into it.
    ''' </summary>
    Private MyPowerPointApplication As New PowerPointAutomation.PowerPointAutomation
    Private MyPresenterMessageViewModel As New PresenterMessageViewModel
    Private MyAudienceMessageViewModel As New AudienceMessageViewModel
    ''' <summary>
    ''' Refreshed on every tick from the responses the hardware reports for the open poll.
    ''' </summary>
    Private MyResponseCountViewModel As New ResponseCountViewModel
    ''' <summary>
    ''' Keeps its own on-screen countdown value; SetCountdownValue sets that value and the state
    ''' timer together so both end on the same tick.
    ''' </summary>
    Private MyCountdownViewModel As New CountdownViewModel
    Private MySlideResponseSummaryViewModel As New SlideResponseSummaryViewModel
    ''' <summary>
    ''' The same BindingList instance is handed to MySlideResponseSummaryViewModel, so clearing and
    ''' refilling it in CalculateResponseSummary changes what the results panel holds.
    ''' </summary>
    Private ActiveAnswerResponseSummaryViewModels As New BindingList(Of AnswerResponseSummaryViewModel)
    Private MyTeamScoresViewModel As New TeamScoresViewModel
    ''' <summary>
    ''' Toggled by R on the results screen; while True, ShowResults flies the results panel out
    ''' instead of in.
    ''' </summary>
    Private SkipResultsMode As Boolean = False
    ''' <summary>
    ''' Makes the next ShowResults fly the panel in whatever its opacity; cleared once used.
    ''' </summary>
    Private ForceFlyIn As Boolean = False
    ''' <summary>
    ''' Makes the next ShowResults or HideResults fly the panel out whatever its opacity; cleared
    ''' once used.
    ''' </summary>
    Private ForceFlyOut As Boolean = False
    Private SoundsEnabled As Boolean = True
    ''' <summary>
    ''' Placeholder storyboards; InitializeStoryboards replaces each one with the XAML resource of
    ''' the same name.
    ''' </summary>
    Private FlyInFromLeftStoryboard As New Storyboard
    Private FlyOutToLeftStoryboard As New Storyboard
    Private SlideEntranceStoryboard As New Storyboard
    Private CountdownStoryboard As New Storyboard
    Private SlideScoreSoundEffectsStoryboard As New Storyboard
    Private LeaderboardSoundEffectsStoryboard As New Storyboard
    Private InstructionalSlidesStoryboard As New Storyboard

    ''' <summary>
    ''' Session name, board style and team rows for the setup and title screens. Code indexes
    ''' TeamConfigurationViewModels from 0 to 9, so it must hold at least ten rows.
    ''' </summary>
    Public MySessionSettingsViewModel As New SessionSettingsViewModel

#Region "Initialization"

    ''' <summary>
    ''' Only builds the XAML; paths, themes, bindings and the polling manager are set up later by
    ''' Initialize_app or Initialize.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Entry point when the control owns its polling manager. It stores the host's application info
    ''' and computer objects, creates a new HardwarePollingManager and runs the full InitializeApp
    ''' setup. Exceptions are reported through HandleException instead of reaching the host.
    ''' </summary>
    Public Sub Initialize_app(ByRef TargetMyApplicationInfo As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo, ByRef TargetMyComputer As Microsoft.VisualBasic.Devices.Computer)
        Try
            MyApplicationInfo = TargetMyApplicationInfo
            MyComputer = TargetMyComputer
            'Instantiate the HardwarePollingManager:
            MyHardwarePollingManager = New HardwarePollingManager.HardwarePollingManager
            ' Must come after MyComputer is stored, since GameAppViewModel.Initialize receives it.
            InitializeApp()
        Catch ex As Exception
            HandleException(ex, "Initialize", True)
        End Try
    End Sub

    ''' <summary>
    ''' Entry point when the host shares its polling manager. It stores the objects and the manager
    ''' but does not run InitializeApp, so paths, themes, storyboards and bindings are only set up
    ''' through Initialize_app.
    ''' </summary>
    Public Sub Initialize(ByRef TargetHardwarePollingManager As HardwarePollingManager.HardwarePollingManager, ByRef TargetMyApplicationInfo As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo, ByRef TargetMyComputer As Microsoft.VisualBasic.Devices.Computer)
        Try
            MyApplicationInfo = TargetMyApplicationInfo
            MyComputer = TargetMyComputer
            InitializeHardware(TargetHardwarePollingManager)
        Catch ex As Exception
            HandleException(ex, "Initialize", True)
        End Try
    End Sub

    ''' <summary>
    ''' Route for key presses the host captures itself; they take the same path as presses that
    ''' reach the control directly.
    ''' </summary>
    Public Sub HandleKeyDown(ByVal TargetKeyEventArgs As KeyEventArgs)
        Try
            HandleKeyDownEvent(TargetKeyEventArgs)
        Catch ex As Exception
            HandleException(ex, "HandleKeyDown()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Requests ChooseGameSession through the -99 sentinel; the move happens at the next timer
    ''' tick, so nothing changes while the timer is stopped.
    ''' </summary>
    Public Sub GoToHomeScreen()
        Try
            NextState = StateEnumeration.ChooseGameSession
            CurrentStateSecondsRemaining = -99
        Catch ex As Exception
            HandleException(ex, "GoToHomeScreen()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Discards the current polling session by its key. If no game has started, MyPollingSession is
    ''' Nothing, and the resulting error is shown by HandleException.
    ''' </summary>
    Public Sub DiscardPollingSession()
        Try
            MyARServiceForFileSystem.DiscardPollingSession(MyPollingSession.SessionKey)
        Catch ex As Exception
            HandleException(ex, "DiscardPollingSession", False)
        End Try
    End Sub

#Region "Error handling"

    ''' <summary>
    ''' Builds one message from the context text followed by each exception's message down the
    ''' InnerException chain, one per line. For a failed import it shows "CreateSession", then "Game
    ''' session not created.", then the cause. It clears any wait cursor and shows a message box, so
    ''' callers continue after the user closes it.
    ''' </summary>
    Private Sub HandleException(ByVal TargetException As Exception, ByVal ContextMessage As String, ByVal IsFatal As Boolean)
        Dim CurrentException As Exception
        Dim ExceptionMessage As String

        CurrentException = TargetException
        ExceptionMessage = ContextMessage + vbNewLine
        Do While CurrentException IsNot Nothing
            ExceptionMessage = ExceptionMessage + CurrentException.Message + vbNewLine
            CurrentException = CurrentException.InnerException
        Loop

        ' Clears a wait cursor that an interrupted import may have left, so the pointer does not
        ' stay busy behind the message box.
        Mouse.OverrideCursor = Nothing
        If IsFatal = True Then
            MsgBox(ExceptionMessage)
        Else
            MsgBox(ExceptionMessage)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Sets up in a fixed order: content path, default board style, service login, view model,
    ''' themes and bindings, sample game, then the session list. Each step relies on the ones before
    ''' it.
    ''' </summary>
    Private Sub InitializeApp()
        Try
            ' Game content such as themes is read from the Resources folder below the directory
            ' the app runs from.
            AppDataRootPath = System.AppDomain.CurrentDomain.BaseDirectory + "Resources\EZVOTETeamGames\EZCategories"
            InitializeThemes()
            InitializeAppState()
            'must happen before InitializeAppSurface()
            MyARServiceForFileSystem.Authenticate("", "EZCategories")
            ' Gives the view model the content root before InitializeAppSurface loads themes from
            ' the same path.
            MyGameAppViewModel.Initialize(AppDataRootPath, MyComputer)
            InitializeAppSurface()
            ' Runs before ReloadSessionHeaders so that a freshly copied sample game already
            ' appears in the list on first start.
            SetupSampleGame()
            ReloadSessionHeaders()
        Catch ex As Exception
            HandleException(ex, "InitializeApp", False)
        End Try
    End Sub

    Private Sub InitializeThemes()
    End Sub

    ''' <summary>
    ''' 5x5 stays the board style until the combo box, an import or StartGame changes it.
    ''' </summary>
    Private Sub InitializeAppState()
        MyGameAppViewModel.GameBoardStyle = GameBoardStyle.GameBoardStyleEnumeration._5x5
    End Sub

    ''' <summary>
    ''' Creates and starts the master timer; until it runs, no state advances on its own. Because
    ''' MasterTimer is declared WithEvents, assigning the new timer attaches MasterTimer_Tick to it.
    ''' ConfirmBaseHasBeenDetected reaches this through AutoDetectBase_Completed.
    ''' </summary>
    Public Sub InitializeTimer()
        MasterTimer = New System.Windows.Threading.DispatcherTimer
        MasterTimer.Interval = New TimeSpan(0, 0, MasterTimerIntervalInSeconds)
        MasterTimer.Start()
    End Sub

    ''' <summary>
    ''' Stops the ticks and freezes the state machine in its current state; does nothing when no
    ''' timer exists yet or it is already stopped.
    ''' </summary>
    Public Sub StopMasterTimer()
        If MasterTimer IsNot Nothing AndAlso MasterTimer.IsEnabled Then
            MasterTimer.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Each tick drives one step of the state machine.
    ''' </summary>
    Private Sub MasterTimer_Tick(sender As Object, e As EventArgs) Handles MasterTimer.Tick
        UpdateCurrentState()
    End Sub

    ''' <summary>
    ''' Per-tick heartbeat: it steps the visible countdown, refreshes the response counter, then
    ''' decides whether to leave the state. Example: ClosePolling lasts 2 seconds, so remaining time
    ''' goes from 2 to 1 on the first tick and to 0 on the second, which calls InvokeNextState. With
    ''' a duration of 0, only the -99 sentinel triggers the move.
    ''' </summary>
    Private Sub UpdateCurrentState()
        'See if we need to do anything for the current state:
        ' typically, this only happens when we've been in a state for a while
        ' and it is time to do something based on the duration or elapsed time
        ' of that state.
        Select Case CurrentState
            Case StateEnumeration.StartCountdown
                ' The on-screen countdown keeps its own value; once it stops counting, only the
                ' countdown animation is stopped here, and leaving the state still depends on
                ' CurrentStateSecondsRemaining below.
                MyCountdownViewModel.DecrementCountdown()
                If MyCountdownViewModel.IsCountingDown = False Then
                    StopCountDown()
                End If
        End Select

        'Update the items on the page (as appropriate)
        Dim ResponsesForOpenPoll = MyHardwarePollingManager.GetAllResponsesForOpenPoll(50)
        ' Runs on every tick, whatever the state, so the counter follows incoming votes while a
        ' poll is open; the participant and overall counts get the same number.
        MyResponseCountViewModel.ParticipantResponseCountValue = ResponsesForOpenPoll.Count
        MyResponseCountViewModel.ResponseCountValue = MyResponseCountViewModel.ParticipantResponseCountValue
        If CurrentStateDuration > 0 Then
            'This is a state for which we need to decide when we will leave that state.
            ' So, now decrement the remaining time until exiting the state
            ' and, if there is no remaining time left, move to the next state by calling InvokeNextState
            CurrentStateSecondsRemaining -= 1
            ' At 0 or below the state expires; a duration of 3 gives InvokeNextState on the third
            ' tick.
            If CurrentStateSecondsRemaining <= 0 Then
                InvokeNextState()
            End If
        ElseIf CurrentStateSecondsRemaining = -99 Then
            InvokeNextState()
        End If
    End Sub

    ''' <summary>
    ''' Enters NextState and prepares it: each case sets the new state's duration and the state to
    ''' follow, and shows its views and messages. Remaining time is reset from CurrentStateDuration
    ''' after the Select, so a case whose calls change the duration, as StartGame does through
    ''' OpenPolling, has that final value applied.
    ''' </summary>
    Private Sub InvokeNextState()
        'Leave no state undecided
        CurrentState = NextState
        ' Clears the presenter message first, so only the message set by the entered state is
        ' shown.
        HideMessage()
        Select Case CurrentState
            ' Both branches go on to ChooseGameSession after 2 seconds and hide the splash grid;
            ' only demo mode also shows the demo indicator.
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

                ShowAudienceMessage("") 'sets to default

            ' Untimed, and HandleKeyDownEvent has no mapping for it, so this state is left through
            ' buttons such as PlayGameButton_Click, which assign the state directly.
            Case StateEnumeration.ChooseGameSession
                CurrentStateDuration = 0
                NextState = StateEnumeration.ShowGameTitle
                HideResults()
                ' The active theme's background video is reloaded each time the game list returns,
                ' replacing the winners video after ShowWinners.
                GameBackgroundMediaElement.Source = New Uri(MyGameAppViewModel.ActiveTheme.GameBackgroundVideoSource)
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PlayGameView)

            ' Reached from ShowGameTitle by the space bar. StartGame builds the polling session
            ' and opens the team poll; OpenPolling then sets CurrentState to OpenPolling and
            ' NextState to StartCountdown, overriding the ChooseNextSlide set here.
            Case StateEnumeration.StartGame
                CurrentStateDuration = 0
                NextState = StateEnumeration.ChooseNextSlide
                ShowAudienceMessage("")
                ShowPresenterMessage("")
                StartGame()

            ' While board slides remain unpolled, the question list is shown and NextState points
            ' back here; a question button calls OpenPolling, which takes over the state. When
            ' none remain, the total-score leader board is shown and the space bar leads to
            ' ShowWinners.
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

            ' Lasts DefaultCountdownValue seconds. Number keys during this state change the shown
            ' value and the remaining time together through SetCountdownValue.
            Case StateEnumeration.StartCountdown
                CurrentStateDuration = MyCountdownViewModel.DefaultCountdownValue
                NextState = StateEnumeration.EndCountdown
                ShowCountdown()
                ShowPresenterMessage("")

            ' Untimed: polling stays open after the countdown until the presenter presses the
            ' space bar.
            Case StateEnumeration.EndCountdown
                CurrentStateDuration = 0
                NextState = StateEnumeration.ClosePolling
                ShowPresenterMessage("Press space bar to close polling...")

            ' Shows "Polling closed." for 2 seconds with the countdown and counter hidden; the
            ' poll itself is closed only on entering ShowResults.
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
                ' Must run before ShowResults, because ClosePolling replaces MyPollingSession with
                ' the closed and re-scored copy that CalculateResponseSummary reads.
                ClosePolling()
                ' shows results graph:
                ShowResults(MyPollingSlide.Question.FirstAnswerOrdinalWithCorrect)
                ShowAudienceMessage("")
                ' The first poll of a game is the team slide, opened by StartGame before any board
                ' slide, so that poll moves on after 1 second with no key press; later polls wait
                ' for the space bar.
                If MyPollingSession.Polls.Count = 1 Then
                    CurrentStateDuration = 1
                    ShowPresenterMessage("")
                Else
                    CurrentStateDuration = 0
                    ShowPresenterMessage("Press space bar to show scores... ")
                End If

            Case StateEnumeration.ShowScores
                ' hides results graph:
                CurrentStateDuration = 0
                NextState = StateEnumeration.ChooseNextSlide
                HideResults()
                ' LastScore shows the points from the slide just polled. ShowScores skips slides
                ' without a correct answer, so after the team poll nothing is shown and the state
                ' simply times out after 1 second.
                ShowScores(TeamScoresViewModel.ScoreDislpayTypeEnumeration.LastScore)
                ShowAudienceMessage("")
                If MyPollingSession.Polls.Count = 1 Then
                    CurrentStateDuration = 1
                    ShowPresenterMessage("")
                Else
                    CurrentStateDuration = 0
                    ShowPresenterMessage("Press space bar to return to gameboard... ")
                End If

            ' Binds the winning teams, switches to the winners video and view, then raises
            ' PollingSessionEnded; the space bar returns to ChooseGameSession.
            Case StateEnumeration.ShowWinners
                CurrentStateDuration = 0
                NextState = StateEnumeration.ChooseGameSession
                WinningTeamScoresListBox.ItemsSource = MyTeamScoresViewModel.WinningTeamScoreViewModels
                GameBackgroundMediaElement.Source = New Uri(MyGameAppViewModel.ActiveTheme.WinnersBackgroundVideoSource)
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.WinnersView)
                RaiseEvent PollingSessionEnded()

            ' Shows a saving message for 3 seconds and then returns to ChooseGameSession; the case
            ' itself stores nothing.
            Case StateEnumeration.ExportData
                CurrentStateDuration = 3
                NextState = StateEnumeration.ChooseGameSession
                ShowAudienceMessage("")
                ShowPresenterMessage("Saving results...")

            ' NextState is CloseApp again, so once reached the machine re-enters this state every
            ' 2 seconds.
            Case StateEnumeration.CloseApp
                CurrentStateDuration = 2
                NextState = StateEnumeration.CloseApp
                UserHasConfirmedExitApp = True
        End Select
        ' The remaining time starts from the duration of the state just entered.
        CurrentStateSecondsRemaining = CurrentStateDuration
        'Make demo mode indicator disappear outside demo mode
        If MyHardwarePollingManager.DemoMode = False Then DemoModeIndicatorElement.Visibility = Windows.Visibility.Collapsed
    End Sub

#Region "Setup Session"

    ''' <summary>
    ''' Replaces the header list with a fresh one from storage, rebinds SessionsListBox and selects
    ''' the first entry, so a game is preselected whenever any exists.
    ''' </summary>
    Private Sub ReloadSessionHeaders()
        Try
            MyTemplateSessionHeaders = MyARServiceForFileSystem.GetTemplateSessionHeaders(ARServiceForFileSystem.ARServiceForFileSystem.DorravoGameType.Category)
            SessionsListBox.ItemsSource = Nothing
            SessionsListBox.ItemsSource = MyTemplateSessionHeaders
            If SessionsListBox.Items.Count > 0 Then SessionsListBox.SelectedIndex = 0
        Catch ex As Exception
            HandleException(ex, "ReloadSessionHeaders", False)
        End Try
    End Sub

#End Region

#Region "PlayGame"

    ''' <summary>
    ''' Key presses that reach the control itself take the same path as those the host forwards
    ''' through HandleKeyDown.
    ''' </summary>
    Private Sub CategoryGameAppUserControl_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        HandleKeyDownEvent(e)
    End Sub

    ''' <summary>
    ''' Maps keys per state, then keys shared by all states. Enter, Space and Right usually advance
    ''' by setting the -99 sentinel, which UpdateCurrentState acts on at the next tick, so a press
    ''' takes effect up to one second later. All state mappings are ignored while Shift is held,
    ''' leaving Shift combinations to the shared part below.
    ''' </summary>
    Private Sub HandleKeyDownEvent(ByVal e As KeyEventArgs)
        'Handle state-specific key mappings
        Select Case CurrentState
            Case StateEnumeration.ShowGameTitle
                If IsShiftKeyPressed() = False Then
                    Select Case e.Key
                        Case Key.Enter, Key.Space, Key.Right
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
            ' Keys 3 to 9 set that many seconds, 1 sets 10 and 2 sets 20, and each also becomes
            ' the default for later countdowns. Enter, Space or Right cut the running countdown to
            ' 1 second without touching the default.
            Case StateEnumeration.StartCountdown
                If IsShiftKeyPressed() = False Then
                    Select Case e.Key
                        'Pressing Enter, Space, or Right arrow sets the countdown to 1
                        Case Key.Enter, Key.Space, Key.Right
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

            ' Results-screen keys: the listed navigation, letter and system keys do nothing.
            ' Enter, Space or Right advance to ShowScores; R toggles skip-results mode, L switches
            ' answer labels between alpha and numeric, and P switches results between percent and
            ' counts. Digits and letters A to J pick an answer from 1 to 10.
            Case StateEnumeration.ShowResults
                If IsShiftKeyPressed() = False Then
                    Select Case e.Key
                        Case Key.PageUp, Key.PageDown, Key.End, Key.Home, Key.Left, Key.Up, Key.Down, Key.Select, Key.Print, Key.Execute, Key.Snapshot, Key.Insert, Key.Delete, Key.Help
                            'do nothing
                        Case Key.K, Key.M, Key.N, Key.O, Key.Q, Key.S, Key.T, Key.U, Key.V, Key.W, Key.X, Key.Y, Key.Z
                            'do nothing
                        Case Key.LWin, Key.RWin, Key.Apps, Key.Sleep
                            'do nothing

                        Case Key.Return, Key.Space, Key.Right
                            CurrentStateSecondsRemaining = -99

                        Case Key.R
                            SkipResultsMode = Not SkipResultsMode
                            ' Nothing converts to 0 for the Integer parameter.
                            ShowResults(Nothing)

                        Case Key.L
                            ' The toggle only changes the summary view model's setting;
                            ' UpdateResults is needed to rebuild the rows with it.
                            ToggleAnswerOrdinalLabelType()
                            UpdateResults(Nothing)

                        Case Key.P
                            ToggleResultsType()
                            UpdateResults(Nothing)

                        ' Pairs follow answer order: 1 or A stands for answer 1, and 0 or J for
                        ' answer 10.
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
                        Case Key.Left, Key.Up, Key.Down, Key.Select, Key.Print, Key.Execute, Key.Snapshot, Key.Insert, Key.Delete, Key.Help
                            'do nothing

                        Case Key.Enter, Key.Space, Key.Right
                            CurrentStateSecondsRemaining = -99
                        Case Key.T
                            ' ShowLeaderboard points NextState at ChooseNextSlide, so the next
                            ' space bar after T leads to the question list.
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
                        Case Key.T
                            ShowLeaderboard()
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

            ' In CloseApp the advance keys are caught but do nothing; only T reacts.
            Case StateEnumeration.CloseApp
                If IsShiftKeyPressed() = False Then
                    Select Case e.Key
                        Case Key.Enter, Key.Space, Key.Right
                        Case Key.T
                            ShowLeaderboard()
                    End Select
                End If
        End Select

        'handles keys for all states:
        Select Case e.Key
            ' Shift+D toggles the demo indicator, but only in demo mode; otherwise it is kept
            ' hidden.
            Case Key.D
                If IsShiftKeyPressed() = True Then
                    If MyHardwarePollingManager.DemoMode = True Then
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
        End Select

        'Make demo mode indicator disappear outside demo mode
        If MyHardwarePollingManager.DemoMode = False Then DemoModeIndicatorElement.Visibility = Windows.Visibility.Collapsed

        'handle key designation to be sure it doesn't go through to controls
        'for now, just go ahead and set handled true...
        Dim KeyHandled = True
        Select Case CurrentState
            Case StateEnumeration.ShowResults
            Case StateEnumeration.OpenPolling
        End Select

    End Sub

    ''' <summary>
    ''' True when either Shift key is down at the moment of the call; the state is read from the
    ''' keyboard rather than from the key event.
    ''' </summary>
    Private Function IsShiftKeyPressed() As Boolean
        If Keyboard.IsKeyDown(Key.LeftShift) Or Keyboard.IsKeyDown(Key.RightShift) Then
            IsShiftKeyPressed = True
        Else
            IsShiftKeyPressed = False
        End If
    End Function

#End Region

#Region "Setup Sample Game"

    ''' <summary>
    ''' Copies the bundled sample game into storage only when no category template exists yet, so a
    ''' first run has a game to play and later runs leave the user's games untouched.
    ''' </summary>
    Private Sub SetupSampleGame()
        Try
            If MyARServiceForFileSystem.GetTemplateSessionHeaders(ARServiceForFileSystem.ARServiceForFileSystem.DorravoGameType.Category).Count = 0 Then
                MyARServiceForFileSystem.CopyTemplateSessionFromFolder(System.AppDomain.CurrentDomain.BaseDirectory + "Resources\Sample Game")
            End If
        Catch ex As Exception
            HandleException(ex, "Unable to setup sample game.", False)
        End Try
    End Sub

#End Region

#Region "Initialize UI and DataContexts"

    ''' <summary>
    ''' Order matters: themes load before bindings because InitializeDataBinding reads ActiveTheme
    ''' for the background video, and storyboards are fetched before any view change tries to stop
    ''' them.
    ''' </summary>
    Private Sub InitializeAppSurface()
        InitializeThemes(AppDataRootPath)
        InitializeStoryboards()
        InitializeDataBinding()
        ShowSplashScreen()
    End Sub

    ''' <summary>
    ''' Passes the sound setting to the view model, loads the themes under the content root, and
    ''' activates the one named Standard, whose video sources later views read through ActiveTheme.
    ''' </summary>
    Private Sub InitializeThemes(ByVal TargetAppDataRootPath As String)
        MyGameAppViewModel.SoundsEnabled = SoundsEnabled
        MyGameAppViewModel.LoadThemes(TargetAppDataRootPath)
        MyGameAppViewModel.ActivateTheme("Standard")
    End Sub

    ''' <summary>
    ''' Wires each view model to its named element. Presenter, countdown, counter and scores get
    ''' their own view models, while the control itself and most lists share MyGameAppViewModel.
    ''' Countdown and counter start collapsed until a poll needs them.
    ''' </summary>
    Private Sub InitializeDataBinding()
        Try
            'Bind view models to user controls
            FramePresenterMessageContentControl.DataContext = MyPresenterMessageViewModel
            MyPresenterMessageViewModel.MessageTextForeground = New SolidColorBrush(Colors.WhiteSmoke)

            MyCountdownViewModel.Visibility = Windows.Visibility.Collapsed
            FrameCountdownContentControl.DataContext = MyCountdownViewModel

            MyResponseCountViewModel.Visibility = Windows.Visibility.Collapsed
            FrameResponseCountContentControl.DataContext = MyResponseCountViewModel

            ScoresViewMainElement.DataContext = MyTeamScoresViewModel
            TeamScoresListBox.DataContext = MyGameAppViewModel
            WinningTeamScoresListBox.DataContext = MyGameAppViewModel
            ThisCategoryGameAppUserControl.DataContext = MyGameAppViewModel

            SessionsListBox.ItemsSource = MyTemplateSessionHeaders
            GameBackgroundMediaElement.Source = New Uri(MyGameAppViewModel.ActiveTheme.GameBackgroundVideoSource)

            SessionSettingsView.DataContext = MySessionSettingsViewModel
            SessionSettingsConfirmationView.DataContext = MySessionSettingsViewModel

            LoadQuestionsTipTextBlock.DataContext = MyGameAppViewModel

            PlayGameTabItem.IsSelected = True

            NumberOfGameboardQuestionsComboBox.ItemsSource = MyGameAppViewModel.GameBoardStyleList

            'Bind all the parts to the central view model:
            DataContext = MyGameAppViewModel
        Catch ex As Exception
            HandleException(ex, "InitializeDataBinding", False)
        End Try
    End Sub

    Private Sub ShowSplashScreen()
    End Sub

    Private Sub HideSplashScreen()
    End Sub

#End Region

#Region "User Interface Updates"

    ''' <summary>
    ''' Restarts the background video from the start when it loads; the calls are late-bound on
    ''' sender, which must be a media element with Position and Play.
    ''' </summary>
    Private Sub BackgroundMediaElement_Loaded(sender As Object, e As RoutedEventArgs)
        sender.position = New TimeSpan(0)
        sender.play()
    End Sub

    ''' <summary>
    ''' Same restart when the video ends, so the background loops without a gap in the code.
    ''' </summary>
    Private Sub BackgroundMediaElement_MediaEnded(sender As Object, e As RoutedEventArgs)
        sender.position = New TimeSpan(0)
        sender.play()
    End Sub

    ''' <summary>
    ''' Sets the current view on the view model and, for the create, load and play views, selects
    ''' the matching tab. The sound and instruction storyboards are stopped first so they do not
    ''' carry over into the new view.
    ''' </summary>
    Private Sub ActivateAppViewByType(ByVal TargetAppViewType As GameAppViewModel.AppViewTypeEnumeration)
        Try
            StopAllStoryboards()
            MyGameAppViewModel.CurrentView = TargetAppViewType
            Select Case TargetAppViewType
                Case GameAppViewModel.AppViewTypeEnumeration.CreateQuestionsView
                    CreateQuestionsTabItem.IsSelected = True
                Case GameAppViewModel.AppViewTypeEnumeration.LoadQuestionsView
                    LoadQuestionsTabItem.IsSelected = True
                Case GameAppViewModel.AppViewTypeEnumeration.PlayGameView
                    If AutoDisplayPlayGameTab = True Then
                        PlayGameTabItem.IsSelected = True
                    Else
                        AutoDisplayPlayGameTab = True
                    End If
            End Select
        Catch ex As Exception
            HandleException(ex, "ActivateAppViewByType", False)
        End Try
    End Sub

    ''' <summary>
    ''' Fetches each storyboard from the control's resources by key; each key must exist in the
    ''' XAML.
    ''' </summary>
    Private Sub InitializeStoryboards()
        Try
            FlyInFromLeftStoryboard = Resources("FlyInFromLeftStoryboard")
            FlyOutToLeftStoryboard = Resources("FlyOutToLeftStoryboard")
            SlideEntranceStoryboard = Resources("SlideEntranceStoryboard")
            CountdownStoryboard = Resources("CountdownStoryboard")
            SlideScoreSoundEffectsStoryboard = Resources("SlideScoreSoundEffectsStoryboard")
            LeaderboardSoundEffectsStoryboard = Resources("LeaderboardSoundEffectsStoryboard")
            InstructionalSlidesStoryboard = Resources("InstructionalSlidesStoryboard")
        Catch ex As Exception
            HandleException(ex, "InitializeStoryboards", False)
        End Try
    End Sub

    ''' <summary>
    ''' Stops only the slide-score sound, leader-board sound and instructional storyboards; fly,
    ''' entrance and countdown storyboards keep running.
    ''' </summary>
    Private Sub StopAllStoryboards()
        Try
            SlideScoreSoundEffectsStoryboard.Stop()
            LeaderboardSoundEffectsStoryboard.Stop()
            InstructionalSlidesStoryboard.Stop()
        Catch ex As Exception
            HandleException(ex, "StopAllStoryboards", False)
        End Try
    End Sub

    ''' <summary>
    ''' Retargets the shared fly-in storyboard to the given control by its Name and restarts it;
    ''' stopping first makes a repeated call start over rather than overlap. FlyOutContentControl
    ''' works the same way.
    ''' </summary>
    Private Sub FlyInContentControl(ByVal TargetContentControl As ContentControl)
        Try
            FlyInFromLeftStoryboard.Stop()
            Storyboard.SetTargetName(FlyInFromLeftStoryboard, TargetContentControl.Name)
            FlyInFromLeftStoryboard.Begin()
        Catch ex As Exception
            HandleException(ex, "FlyInContentControl", False)
        End Try
    End Sub

    Private Sub FlyOutContentControl(ByVal TargetContentControl As ContentControl)
        Try
            FlyOutToLeftStoryboard.Stop()
            Storyboard.SetTargetName(FlyOutToLeftStoryboard, TargetContentControl.Name)
            FlyOutToLeftStoryboard.Begin()
        Catch ex As Exception
            HandleException(ex, "FlyOutContentControl", False)
        End Try
    End Sub

    ''' <summary>
    ''' The entrance and countdown storyboards both target the element named SlideViewGrid; they are
    ''' stopped before each start so the animation always plays from the beginning.
    ''' </summary>
    Private Sub StartSlideEntranceStoryboard()
        Try
            SlideEntranceStoryboard.Stop()
            Storyboard.SetTargetName(SlideEntranceStoryboard, "SlideViewGrid")
            SlideEntranceStoryboard.Begin()
        Catch ex As Exception
            HandleException(ex, "StartSlideEntranceStoryboard", False)
        End Try
    End Sub

    Private Sub StartCountdownStoryboard()
        Try
            CountdownStoryboard.Stop()
            Storyboard.SetTargetName(CountdownStoryboard, "SlideViewGrid")
            CountdownStoryboard.Begin()
        Catch ex As Exception
            HandleException(ex, "StartCountdownStoryboard", False)
        End Try
    End Sub

    Private Sub StopCountdownStoryboard()
        Try
            CountdownStoryboard.Stop()
        Catch ex As Exception
            HandleException(ex, "StopCountdownStoryboard", False)
        End Try
    End Sub

    ''' <summary>
    ''' The sound storyboards restart from the beginning on each call, and StopAllStoryboards stops
    ''' them at the next view change.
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

#Region "PollingStation"

    ''' <summary>
    ''' Stores the manager supplied through Initialize; a failure here is reported as fatal.
    ''' </summary>
    Private Sub InitializeHardware(ByRef TargetHardwarePollingManager As HardwarePollingManager.HardwarePollingManager)
        Try
            MyHardwarePollingManager = TargetHardwarePollingManager
        Catch ex As Exception
            HandleException(ex, "InitializeHardware()", True)
        End Try
    End Sub

    ''' <summary>
    ''' Called by the host once a base is found. It starts the master timer and then opens the setup
    ''' confirmation for the selected game. Starting the timer lets the StartApp and
    ''' AutoDetectingBases steps run toward ChooseGameSession.
    ''' </summary>
    Public Sub ConfirmBaseHasBeenDetected()
        Try
            Dim DemoMode = MyHardwarePollingManager.DemoMode
            AutoDetectBase_Completed()
            StartCategoryGame()
        Catch ex As Exception
            HandleException(ex, "Unable to initialize.", True)
        End Try
    End Sub

    Private Sub AutoDetectBase_Completed()
        InitializeTimer()
    End Sub

#End Region

#Region "Create Game Questions"

    ''' <summary>
    ''' After the user confirms, copies the template for the current board style to a new
    ''' timestamped file in a fixed folder on the desktop. It opens that copy in PowerPoint and
    ''' switches to the load-questions view, so the user edits a copy and the bundled template stays
    ''' unchanged.
    ''' </summary>
    Private Sub LaunchTemplateInPowerPointButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            'Find out how many slides there are, so we know which template to use:
            Dim ClickResult As MsgBoxResult
            ClickResult = MsgBox("When you click OK, PowerPoint will open a presentation (as reflected in the Windows taskbar)." _
                                 + vbCrLf + vbCrLf + "1. Edit the slides to reflect your questions, answers, and categories.  Do not insert/delete/move slides." _
                                 + vbCrLf + vbCrLf + "2. When your slides are just as you want them, save the presentation (remember the name/location), and close PowerPoint." _
                                 + vbCrLf + vbCrLf + "You will then return here to import that presentation (Load Questions step).", MsgBoxStyle.OkCancel)
            If ClickResult = MsgBoxResult.Ok Then
                Dim TemplateFileName As String = String.Empty
                Dim OutputFileName As String = String.Empty
                ' HH is the 24-hour clock and the stamp runs to seconds, so each launch gets its
                ' own file name.
                Dim RightNow As String = Now.ToString("yyyy_MMM_dd@HH_mm_ss")
                Select Case MyGameAppViewModel.GameBoardStyle
                    Case GameBoardStyle.GameBoardStyleEnumeration._3x3
                        ' The template paths are relative, so they resolve against the process's
                        ' current directory.
                        TemplateFileName = "Resources\3x3EZCategoryTemplate.pptx"
                        OutputFileName = MyComputer.FileSystem.SpecialDirectories.Desktop + "\Dorravo Audience Response\3x3GameCreated" + RightNow + ".pptx"
                    Case GameBoardStyle.GameBoardStyleEnumeration._4x4
                        TemplateFileName = "Resources\4x4EZCategoryTemplate.pptx"
                        OutputFileName = MyComputer.FileSystem.SpecialDirectories.Desktop + "\Dorravo Audience Response\4x4GameCreated" + RightNow + ".pptx"
                    Case GameBoardStyle.GameBoardStyleEnumeration._5x5
                        TemplateFileName = "Resources\5x5EZCategoryTemplate.pptx"
                        OutputFileName = MyComputer.FileSystem.SpecialDirectories.Desktop + "\Dorravo Audience Response\5x5GameCreated" + RightNow + ".pptx"
                End Select

                ' The copy must exist before PowerPoint is asked to open it.
                MyComputer.FileSystem.CopyFile(TemplateFileName, OutputFileName)
                MyPowerPointApplication.OpenPresentation(OutputFileName)
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.LoadQuestionsView)

            End If
        Catch ex As Exception
            HandleException(ex, "LaunchTemplateInPowerPointButton_Click", False)
        End Try
    End Sub

    Private Sub NumberOfGameboardQuestionsComboBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            ' The selected position is converted to the board-style enum, so GameBoardStyleList
            ' must list its entries in the enum's declared order.
            MyGameAppViewModel.GameBoardStyle = NumberOfGameboardQuestionsComboBox.SelectedIndex
        Catch ex As Exception
            HandleException(ex, "NumberOfGameboardQuestionsComboBox_SelectionChanged", False)
        End Try
    End Sub

    Private Sub CreateSessionButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Starts the Async Sub and returns right away; errors inside it are handled there,
            ' because an Async Sub gives the caller no task to observe.
            OnCreateSession()
        Catch ex As Exception
            HandleException(ex, "CreateSessionButton_Click", False)
        End Try
    End Sub

    Private Async Sub OnCreateSession()
        Try
            ' Stops before any view changes when the name is empty; CreateSession repeats the
            ' check for its own callers.
            If NewSessionNameTextBox.Text = "" Then
                MsgBox("Please enter a name for the new session.")
                Exit Sub
            End If
            CreateGameStatusMessage.Text = "Please wait.  Importing slides..."
            SlideSettingsPanel.Visibility = Windows.Visibility.Hidden
            ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.LoadQuestionsSlideSettingsView)
            ' Nothing means the dialog was cancelled or the import failed, and the user goes back
            ' to the play view; otherwise per-slide configuration starts at the first question
            ' slide.
            Dim NewSession As Session = Await CreateSession(NewSessionNameTextBox.Text)
            If NewSession IsNot Nothing Then
                NewSessionNameTextBox.Text = ""
                ConfigureActiveSession_Begin()
            Else
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PlayGameView)
            End If
        Catch ex As Exception
            HandleException(ex, "CreateSession", False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a template session from a PowerPoint file. It asks for the file and saves an empty
    ''' named session, which provides a key and resources folder. It then imports the slides into
    ''' that folder, converts them to slides and answers, checks the slide count, appends the team
    ''' slide and saves again. Returns Nothing if the dialog is cancelled or any step fails, and a
    ''' failed import deletes the half-built session.
    ''' </summary>
    Private Async Function CreateSession(ByVal TargetSessionName As String) As Task(Of Session)
        Dim ImportFileName As String = String.Empty
        Try
            If TargetSessionName = "" Then
                Throw New Exception("Please enter a name for the new session.")
            End If
            ImportFileName = String.Empty
            Try
                Dim ImportFileDialog As New Microsoft.Win32.OpenFileDialog
                ImportFileDialog.DefaultExt = ".pptx"
                ImportFileDialog.Filter = "Session Import file (.pptx)|*.pptx"
                ' ShowDialog returns a nullable Boolean whose Value is True only when the user
                ' confirmed a file.
                If ImportFileDialog.ShowDialog().Value Then
                    Mouse.OverrideCursor = Cursors.Wait
                    ImportFileName = ImportFileDialog.FileName
                    Mouse.OverrideCursor = Nothing
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

            ' Saved before the import because the import folder and the resources path are both
            ' derived from the new session's key.
            MyTemplateSessionForEditing = New Session(True)
            MyTemplateSessionForEditing.SessionName = TargetSessionName
            MyARServiceForFileSystem.PutTemplateSession(MyTemplateSessionForEditing)

            Try
                Try
                    Mouse.OverrideCursor = Cursors.Wait
                    Dim NewImportedSession As New ImportedSession
                    NewImportedSession.ImportedSessionType = OfficeOXMLLibrary.ImportedSession.ImportedSessionTypeEnumeration.Category
                    NewImportedSession.ImportFolderName = MyARServiceForFileSystem.TemplateSessionResourcesPathAbsolute(MyTemplateSessionForEditing.SessionKey)
                    Dim DefaultBackgroundSourcePath As String
                    Dim ResourcesFolderPath As String
                    Dim DefaultBackgroundTargetPath As String
                    Dim NewSlide As Slide
                    Dim NewAnswer As Answer
                    ' The importer writes each slide's background image into ImportFolderName,
                    ' which is this session's resources folder.
                    Await NewImportedSession.ImportSessionFromPowerPoint2013(ImportFileName)

                    'copy the default slide background into the session's resources:
                    DefaultBackgroundSourcePath = MyApplicationInfo.DirectoryPath + "\Resources\DefaultSlideBackground.jpg"
                    ResourcesFolderPath = MyARServiceForFileSystem.TemplateSessionResourcesPathAbsolute(MyTemplateSessionForEditing.SessionKey)
                    DefaultBackgroundTargetPath = ResourcesFolderPath + "\DefaultSlideBackground.jpg"
                    ' Creates the resources folder if it does not exist yet, so the background
                    ' copy below has a target.
                    If Not MyComputer.FileSystem.DirectoryExists(ResourcesFolderPath) Then
                        MyComputer.FileSystem.CreateDirectory(ResourcesFolderPath)
                    End If
                    If MyComputer.FileSystem.FileExists(DefaultBackgroundSourcePath) Then
                        MyComputer.FileSystem.CopyFile(DefaultBackgroundSourcePath, DefaultBackgroundTargetPath)
                    End If

                    'convert the imported questions to slides:
                    For Each ImportedGroup As ImportedQuestionGroup In NewImportedSession.ImportedQuestionGroups
                        ' Each imported question becomes one slide in import order and keeps its
                        ' imported ID as the slide ordinal. Answers are renumbered 1, 2, 3 and so
                        ' on in their imported order.
                        For Each ImportedQuestionItem As ImportedQuestion In ImportedGroup.ImportedQuestions
                            NewSlide = New Slide
                            NewSlide.SlideOrdinal = ImportedQuestionItem.ID
                            NewSlide.Question.QuestionText = ImportedQuestionItem.QuestionText
                            For Each ImportedAnswerItem As ImportedAnswer In ImportedQuestionItem.ImportedAnswers
                                NewAnswer = New Answer
                                NewAnswer.AnswerOrdinal = NewSlide.Question.Answers.Count + 1
                                NewAnswer.AnswerText = ImportedAnswerItem.AnswerText
                                NewAnswer.AnswerIsCorrect = ImportedAnswerItem.IsCorrect
                                NewAnswer.AnswerPoints = ImportedAnswerItem.AnswerPoints
                                NewSlide.Question.Answers.Add(NewAnswer)
                            Next
                            ' Background images are renamed to Slide plus the ordinal in the
                            ' resources folder; for example, ordinal 7 gives Slide7.jpg. The move
                            ' is skipped when the importer already used that path.
                            NewSlide.BackgroundImageFileName = "Slide" & NewSlide.SlideOrdinal & ".jpg"
                            NewSlide.BackgroundImageFileFullPath = MyARServiceForFileSystem.TemplateSessionResourcesPathAbsolute(MyTemplateSessionForEditing.SessionKey) + "\" + NewSlide.BackgroundImageFileName
                            If NewSlide.BackgroundImageFileFullPath <> ImportedQuestionItem.BackgroundImageFileFullPathName Then
                                MyComputer.FileSystem.MoveFile(ImportedQuestionItem.BackgroundImageFileFullPathName, NewSlide.BackgroundImageFileFullPath)
                            End If
                            MyTemplateSessionForEditing.Slides.Add(NewSlide)
                        Next
                    Next

                    ' Each board column is one category slide followed by one slide per row. A 3x3
                    ' board therefore needs 3 × 4 = 12 slides, 4x4 needs 4 × 5 = 20 and 5x5 needs
                    ' 5 × 6 = 30; any other count is refused.
                    Select Case MyTemplateSessionForEditing.Slides.Count
                        Case 12
                            MyGameAppViewModel.GameBoardStyle = GameBoardStyle.GameBoardStyleEnumeration._3x3
                        Case 20
                            MyGameAppViewModel.GameBoardStyle = GameBoardStyle.GameBoardStyleEnumeration._4x4
                        Case 30
                            MyGameAppViewModel.GameBoardStyle = GameBoardStyle.GameBoardStyleEnumeration._5x5
                        Case Else
                            Throw New Exception("This presentation cannot be used to Load Questions.  The proper number of slides does not exist to create a (3x3,4x4, or 5x5) gameboard.")
                    End Select
                Catch ex As Exception
                    ' Removes the template saved before the import so a failed import leaves
                    ' nothing in the list. Wrapping keeps the cause as InnerException, which
                    ' HandleException prints under "Game session not created."
                    MyARServiceForFileSystem.DeleteTemplateSession(MyTemplateSessionForEditing)
                    Throw New Exception("Game session not created.", ex)
                End Try
            Finally
                ' Runs on success and on failure, so the wait cursor set for the import is cleared
                ' in both cases.
                Mouse.OverrideCursor = Nothing
            End Try

            'Recreate Teams filters:
            Dim TeamNames As New List(Of String)
            ' Only enabled team rows become teams, and a blank name becomes "Team" plus the row's
            ' ordinal; row 3 gives "Team 3". The team slide is built after the question slides are
            ' in place, since its ordinal is Slides.Count + 1.
            For Each TeamRow As TeamConfigurationViewModel In MySessionSettingsViewModel.TeamConfigurationViewModels
                If TeamRow.IsEnabled = True Then
                    If TeamRow.TeamName.Trim = "" Then
                        TeamNames.Add("Team " & TeamRow.Ordinal)
                    Else
                        TeamNames.Add(TeamRow.TeamName)
                    End If
                End If
            Next
            RecreateTeams(MyTemplateSessionForEditing, TeamNames)
            ' Saved again so the stored template includes the team slide and its team filters.
            MyARServiceForFileSystem.PutTemplateSession(MyTemplateSessionForEditing)
        Catch ex As Exception
            HandleException(ex, "CreateSession", False)
            Return Nothing
        End Try
        Return MyTemplateSessionForEditing
    End Function

    ''' <summary>
    ''' Starts per-slide configuration at index 0; ConfigureActiveSession_Next immediately
    ''' increments it to 1, the first question slide.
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
    ''' Resets the picks to 10 answers with answer 1 correct, hides the correct-answer controls and
    ''' the Next button until the user chooses, then moves to the next question slide or finishes.
    ''' </summary>
    Private Sub ConfigureActiveSession_Next()
        Try
            'Set to defaults at the beginning of each slide:
            CorrectAnswerTextBlock.Visibility = Windows.Visibility.Hidden
            CorrectAnswerGrid.Visibility = Windows.Visibility.Hidden
            NextSlideSettingsButton.Visibility = Windows.Visibility.Hidden
            ConfigureActiveSession_NumberOfAnswers = 10
            ConfigureActiveSession_CorrectAnswerIndex = 0

            ' Example for 3x3 with 13 slides including the team slide: after slide 3 the index
            ' becomes 4, a category slide, and is bumped to 5. After slide 11 it becomes 12, is
            ' bumped to 13, and the check below ends configuration.
            ConfigureActiveSession_SlideIndex += 1

            'Skip instructional slides:
            ' These are the category slides for each board style
            ' that don't need to be configured because they are instructional (not containing questions)
            Select Case MyGameAppViewModel.GameBoardStyle
                Case GameBoardStyle.GameBoardStyleEnumeration._3x3
                    Select Case ConfigureActiveSession_SlideIndex
                        Case 0, 4, 8, Is >= 12
                            ConfigureActiveSession_SlideIndex += 1
                    End Select
                Case GameBoardStyle.GameBoardStyleEnumeration._4x4
                    Select Case ConfigureActiveSession_SlideIndex
                        Case 0, 5, 10, 15, Is >= 20
                            ConfigureActiveSession_SlideIndex += 1
                    End Select
                Case GameBoardStyle.GameBoardStyleEnumeration._5x5
                    Select Case ConfigureActiveSession_SlideIndex
                        Case 0, 6, 12, 18, 24, Is >= 30
                            ConfigureActiveSession_SlideIndex += 1
                    End Select
            End Select

            'See if we are done:
            If ConfigureActiveSession_SlideIndex >= MyTemplateSessionForEditing.Slides.Count - 1 Then
                ConfigureActiveSession_Completed()
            Else
                MyTemplateSessionSlideForEditing = MyTemplateSessionForEditing.Slides(ConfigureActiveSession_SlideIndex)
                ' Binding the settings view to this slide shows its question and background while
                ' the picks are made.
                SlideSettingsView.DataContext = MyTemplateSessionSlideForEditing
                ResetNumberOfAnswersViewModel()
                ResetCorrectAnswersViewModel()
            End If

        Catch ex As Exception
            HandleException(ex, "ConfigureActiveSession", False)
        End Try
    End Sub

    ''' <summary>
    ''' Ends configuration and returns the state machine to an idle ChooseGameSession directly,
    ''' without InvokeNextState. It then saves the configured template and refreshes the list.
    ''' </summary>
    Private Sub ConfigureActiveSession_Completed()
        Try
            CurrentStateDuration = 0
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

    Private Sub GoBackToLoadQuestionsViewButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim MyMsgBoxResult As MsgBoxResult
            MyMsgBoxResult = MsgBox("Are you sure you want to cancel the creation of this game?", MsgBoxStyle.YesNo)
            If MyMsgBoxResult = MsgBoxResult.Yes Then
                ' Deletes the template being built, after the user confirms; its header is fetched
                ' by key because DeleteTemplateSession takes a header.
                DeleteTemplateSession(MyARServiceForFileSystem.GetTemplateSessionHeader(MyTemplateSessionForEditing.SessionKey))
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PlayGameView)
            End If
        Catch ex As Exception
            HandleException(ex, "GoBackToLoadQuestionsViewButton_Click", False)
        End Try
    End Sub


#Region "Game Management Tabs"

    Private Sub TabControl_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' Colours the selected tab's title white and the others gray; positions 0, 1 and 2 are the
        ' create, load and play tabs.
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

#Region "Configure Active Session (slides, # of answers, correct answer)"

    ''' <summary>
    ''' Applies the current picks to the slide, then moves on; the button only becomes visible after
    ''' a correct answer has been picked.
    ''' </summary>
    Private Sub NextSlideSettingsButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            'apply settings to current slide:
            ApplySettingsToCurrentSlide()

            'Prepare to configure the next slide:
            ConfigureActiveSession_Next()
        Catch ex As Exception
            HandleException(ex, "ConfigureActiveSession", False)
        End Try
    End Sub

    ''' <summary>
    ''' Trims answers from the end, or pads with placeholder answers, until the slide has the chosen
    ''' count. It then marks only the chosen answer correct and gives it points from SlidePoints.
    ''' Example: with 4 imported answers, choosing 2 removes indices 3 and 2, while choosing 6 adds
    ''' "Answer 5" and "Answer 6" worth 0 points.
    ''' </summary>
    Private Sub ApplySettingsToCurrentSlide()
        Try

            'change # of answers if needed:
            Dim Answer As Answer
            If ConfigureActiveSession_NumberOfAnswers < MyTemplateSessionSlideForEditing.Question.Answers.Count Then
                For I = MyTemplateSessionSlideForEditing.Question.Answers.Count - 1 To ConfigureActiveSession_NumberOfAnswers Step -1
                    MyTemplateSessionSlideForEditing.Question.Answers.RemoveAt(I)
                Next
            End If

            If ConfigureActiveSession_NumberOfAnswers > MyTemplateSessionSlideForEditing.Question.Answers.Count Then
                For I = MyTemplateSessionSlideForEditing.Question.Answers.Count + 1 To ConfigureActiveSession_NumberOfAnswers
                    Answer = New Answer
                    Answer.AnswerOrdinal = I
                    Answer.AnswerPoints = 0
                    Answer.AnswerText = "Answer " & I
                    MyTemplateSessionSlideForEditing.Question.Answers.Add(Answer)
                Next
            End If

            'mark the correct answer:
            For Each AnswerTime In MyTemplateSessionSlideForEditing.Question.Answers
                ' Every answer is cleared first so exactly one stays correct; the other answers
                ' keep the points they already had.
                AnswerTime.AnswerIsCorrect = False
            Next
            MyTemplateSessionSlideForEditing.Question.Answers(ConfigureActiveSession_CorrectAnswerIndex).AnswerIsCorrect = True
            MyTemplateSessionSlideForEditing.Question.Answers(ConfigureActiveSession_CorrectAnswerIndex).AnswerPoints = SlidePoints(ConfigureActiveSession_SlideIndex)
        Catch ex As Exception
            HandleException(ex, "ApplySettingsToCurrentSlide", False)
        End Try
    End Sub

    ''' <summary>
    ''' Points for a question slide from its position in its column: 100 times the number of slides
    ''' after that column's category slide. Example for 5x5: index 14 falls in the column starting
    ''' at 12, so (14 - 12) × 100 = 200. Category indices give 0, as does any index past the board,
    ''' and errors are swallowed so the Integer default 0 is returned.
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
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Hides every answer-count marker before SetNumberOfAnswers shows the chosen one.
    ''' </summary>
    Private Sub ResetNumberOfAnswersViewModel()
        SelectedNumberOfAnswers1Button.Visibility = Windows.Visibility.Hidden
        SelectedNumberOfAnswers2Button.Visibility = Windows.Visibility.Hidden
        SelectedNumberOfAnswers3Button.Visibility = Windows.Visibility.Hidden
        SelectedNumberOfAnswers4Button.Visibility = Windows.Visibility.Hidden
        SelectedNumberOfAnswers5Button.Visibility = Windows.Visibility.Hidden
        SelectedNumberOfAnswers6Button.Visibility = Windows.Visibility.Hidden
        SelectedNumberOfAnswers7Button.Visibility = Windows.Visibility.Hidden
        SelectedNumberOfAnswers8Button.Visibility = Windows.Visibility.Hidden
        SelectedNumberOfAnswers9Button.Visibility = Windows.Visibility.Hidden
        SelectedNumberOfAnswers10Button.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Hides every correct-answer marker before a new one is shown.
    ''' </summary>
    Private Sub ResetCorrectAnswersViewModel()
        SelectedCorrectAnswer1Button.Visibility = Windows.Visibility.Hidden
        SelectedCorrectAnswer2Button.Visibility = Windows.Visibility.Hidden
        SelectedCorrectAnswer3Button.Visibility = Windows.Visibility.Hidden
        SelectedCorrectAnswer4Button.Visibility = Windows.Visibility.Hidden
        SelectedCorrectAnswer5Button.Visibility = Windows.Visibility.Hidden
        SelectedCorrectAnswer6Button.Visibility = Windows.Visibility.Hidden
        SelectedCorrectAnswer7Button.Visibility = Windows.Visibility.Hidden
        SelectedCorrectAnswer8Button.Visibility = Windows.Visibility.Hidden
        SelectedCorrectAnswer9Button.Visibility = Windows.Visibility.Hidden
        SelectedCorrectAnswer10Button.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub NumberOfAnswersButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim ClickedButton As Button = sender
            SetNumberOfAnswers(ClickedButton.Name)
        Catch ex As Exception
            HandleException(ex, "NumberOfAnswersButton_Click", False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the answer count from the clicked button's name, NumberOfAnswers1Button to
    ''' NumberOfAnswers10Button, and reveals the correct-answer picker. An unknown name leaves the
    ''' count unchanged but still clears the markers.
    ''' </summary>
    Private Sub SetNumberOfAnswers(ByVal ClickedButtonName As String)
        Try
            ResetNumberOfAnswersViewModel()
            Select Case ClickedButtonName
                Case "NumberOfAnswers1Button"
                    ConfigureActiveSession_NumberOfAnswers = 1
                    SelectedNumberOfAnswers1Button.Visibility = Windows.Visibility.Visible
                Case "NumberOfAnswers2Button"
                    ConfigureActiveSession_NumberOfAnswers = 2
                    SelectedNumberOfAnswers2Button.Visibility = Windows.Visibility.Visible
                Case "NumberOfAnswers3Button"
                    ConfigureActiveSession_NumberOfAnswers = 3
                    SelectedNumberOfAnswers3Button.Visibility = Windows.Visibility.Visible
                Case "NumberOfAnswers4Button"
                    ConfigureActiveSession_NumberOfAnswers = 4
                    SelectedNumberOfAnswers4Button.Visibility = Windows.Visibility.Visible
                Case "NumberOfAnswers5Button"
                    ConfigureActiveSession_NumberOfAnswers = 5
                    SelectedNumberOfAnswers5Button.Visibility = Windows.Visibility.Visible
                Case "NumberOfAnswers6Button"
                    ConfigureActiveSession_NumberOfAnswers = 6
                    SelectedNumberOfAnswers6Button.Visibility = Windows.Visibility.Visible
                Case "NumberOfAnswers7Button"
                    ConfigureActiveSession_NumberOfAnswers = 7
                    SelectedNumberOfAnswers7Button.Visibility = Windows.Visibility.Visible
                Case "NumberOfAnswers8Button"
                    ConfigureActiveSession_NumberOfAnswers = 8
                    SelectedNumberOfAnswers8Button.Visibility = Windows.Visibility.Visible
                Case "NumberOfAnswers9Button"
                    ConfigureActiveSession_NumberOfAnswers = 9
                    SelectedNumberOfAnswers9Button.Visibility = Windows.Visibility.Visible
                Case "NumberOfAnswers10Button"
                    ConfigureActiveSession_NumberOfAnswers = 10
                    SelectedNumberOfAnswers10Button.Visibility = Windows.Visibility.Visible
            End Select
            CorrectAnswerTextBlock.Visibility = Windows.Visibility.Visible
            CorrectAnswerGrid.Visibility = Windows.Visibility.Visible

            'reset the correct answer if it is no longer among the answers:
            If ConfigureActiveSession_CorrectAnswerIndex + 1 > ConfigureActiveSession_NumberOfAnswers Then
                ResetCorrectAnswersViewModel()
                NextSlideSettingsButton.Visibility = Windows.Visibility.Hidden
            End If
        Catch ex As Exception
            HandleException(ex, "SetNumberOfAnswers", False)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the correct answer by button name; CorrectAnswer1Button is index 0.
    ''' </summary>
    Private Sub CorrectAnswerButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim ClickedButton As Button = sender
            ResetCorrectAnswersViewModel()
            Select Case ClickedButton.Name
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

            'Widen answer choices as needed:
            If ConfigureActiveSession_CorrectAnswerIndex + 1 > ConfigureActiveSession_NumberOfAnswers Then
                SetNumberOfAnswers("NumberOfAnswers" & ConfigureActiveSession_CorrectAnswerIndex + 1 & "Button")
            End If
            NextSlideSettingsButton.Visibility = Windows.Visibility.Visible
        Catch ex As Exception
            HandleException(ex, "CorrectAnswerButton_Click", False)
        End Try
    End Sub
#End Region

#End Region

#End Region

#End Region

#Region "Play Game (run game)"

    Private Sub ShowQuestionsButton_Click(sender As Object, e As RoutedEventArgs)
        ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.QuestionListView)
    End Sub

    ''' <summary>
    ''' Loads the selected template, choosing the first if none is selected, and copies its name and
    ''' the current board style to the setup view model. It then rebuilds the ten team rows from the
    ''' template's last slide, the team slide: answer ordinal n enables row n - 1 under the answer's
    ''' text, so three team answers enable rows 0 to 2. Does nothing when the list is empty.
    ''' </summary>
    Private Sub StartCategoryGame()
        Try
            If SessionsListBox.Items.Count > 0 Then
                If SessionsListBox.SelectedItems.Count = 0 Then SessionsListBox.SelectedIndex = 0
                Dim SelectedSession As SessionHeader = SessionsListBox.SelectedItem
                MyTemplateSessionForEditing = MyARServiceForFileSystem.GetTemplateSession(SelectedSession.SessionKey)
                MySessionSettingsViewModel.SessionName = MyTemplateSessionForEditing.SessionName
                MySessionSettingsViewModel.GameBoardStyle = MyGameAppViewModel.GameBoardStyle
                ' All ten rows are reset first so teams from a previously chosen game do not
                ' remain.
                For I = 0 To 9
                    MySessionSettingsViewModel.TeamConfigurationViewModels(I).IsEnabled = False
                    MySessionSettingsViewModel.TeamConfigurationViewModels(I).IsChecked = False
                    MySessionSettingsViewModel.TeamConfigurationViewModels(I).Ordinal = I + 1
                    MySessionSettingsViewModel.TeamConfigurationViewModels(I).TeamName = "Team " & I + 1
                Next
                For Each TeamAnswer As Answer In MyTemplateSessionForEditing.Slides.Last.Question.Answers
                    MySessionSettingsViewModel.TeamConfigurationViewModels(TeamAnswer.AnswerOrdinal - 1).IsEnabled = True
                    MySessionSettingsViewModel.TeamConfigurationViewModels(TeamAnswer.AnswerOrdinal - 1).TeamName = TeamAnswer.AnswerText
                Next
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PlayGameSetupConfirmationView)
                TriviaGridItemsControl.ItemsSource = MyGameAppViewModel.SlideTiles
            End If
        Catch ex As Exception
            HandleException(ex, "StartGameButton_Click", False)
        End Try
    End Sub

    Private Sub StartGameButton_Click(sender As Object, e As RoutedEventArgs)
        RaiseEvent GameStart()
    End Sub

    ''' <summary>
    ''' Starts play from the setup screen. It sets ShowGameTitle with StartGame next and no time
    ''' limit, then shows the title view with its instructional animation; the space bar advances.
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
            HandleException(ex, "PlayGameButton_Click", False)
        End Try
    End Sub


    ''' <summary>
    ''' Creates the polling session from the chosen template and picks the board style from its
    ''' slide count. It orders the board tiles, rebuilds the team slide from the setup choices,
    ''' saves the session and opens the team poll.
    ''' </summary>
    Private Sub StartGame()
        Try
            MyPollingSession = MyARServiceForFileSystem.CreatePollingSession(MyTemplateSessionForEditing.SessionKey)
            Dim SlideCount = MyPollingSession.Slides.Count
            ' The ranges leave room for slides beyond the board itself: 13 slides still give 3x3,
            ' 21 give 4x4 and 31 give 5x5.
            Select Case SlideCount
                Case Is < 20
                    MyGameAppViewModel.GameBoardStyle = GameBoardStyle.GameBoardStyleEnumeration._3x3
                Case Is < 30
                    MyGameAppViewModel.GameBoardStyle = GameBoardStyle.GameBoardStyleEnumeration._4x4
                Case Is >= 30
                    MyGameAppViewModel.GameBoardStyle = GameBoardStyle.GameBoardStyleEnumeration._5x5
            End Select
            TriviaGridItemsControl.DataContext = MyGameAppViewModel
            MyGameAppViewModel.OrderSlidesToGameView(MyPollingSession.Slides)

            'Recreate Teams filters:
            Dim TeamNames As New List(Of String)
            For Each TeamRow As TeamConfigurationViewModel In MySessionSettingsViewModel.TeamConfigurationViewModels
                If TeamRow.IsEnabled = True Then
                    If TeamRow.TeamName.Trim = "" Then
                        TeamNames.Add("Team " & TeamRow.Ordinal)
                    Else
                        TeamNames.Add(TeamRow.TeamName)
                    End If
                End If
            Next
            ' The team slide is rebuilt on the polling session from the rows enabled on the setup
            ' screen, and the session is saved before the team poll opens.
            RecreateTeams(MyPollingSession, TeamNames)

            MyARServiceForFileSystem.PutPollingSession(MyPollingSession)

            'Poll the team slide at the end of the session:
            PollTeamSlide()
            TriviaGridItemsControl.ItemsSource = MyGameAppViewModel.SlideTiles

        Catch ex As Exception
            HandleException(ex, "StartGame", False)
        End Try
    End Sub

    Private Sub GoBackToMainSessionListViewButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PlayGameView)
        Catch ex As Exception
            HandleException(ex, "CancelStartGameButton_Click", False)
        End Try
    End Sub

    Private Sub DeleteGameButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Acts only when a game is selected, and deletes only after the user confirms.
            If SessionsListBox.SelectedItems.Count > 0 Then
                Dim TargetSessionHeader = SessionsListBox.SelectedItem
                If MsgBox("Permanently delete selected template session?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                    DeleteTemplateSession(TargetSessionHeader)
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "DeleteGameButton_Click", False)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the state machine to an idle ChooseGameSession, then deletes the template by loading
    ''' the full session for the header's key, and refreshes the list.
    ''' </summary>
    Private Sub DeleteTemplateSession(ByVal TargetSessionHeader As SessionHeader)
        Try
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
            Dim ClickedButton As Button
            Dim SlideIndex As Integer

            ClickedButton = sender
            ' Tag is bound to the SlideOrdinal of the tile's slide, which is 1-based. Subtracting 1 gives the
            ' Slides index that OpenPolling expects.
            SlideIndex = ClickedButton.Tag - 1

            OpenPolling(SlideIndex)
        Catch ex As Exception
            HandleException(ex, "InvokePollingQuestionButton_Click", False)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a poll on the slide at the given 0-based index. It marks the tile as polled, opens the
    ''' poll in storage, and takes the polled slide from the returned session. It then opens the
    ''' hardware poll with that slide's answer count, raises PollingSessionStarted, and shows the
    ''' polling or team-polling view. Returns True once the poll is open, False if an error came
    ''' before that point.
    ''' </summary>
    Private Function OpenPolling(TargetSlideIndex As Integer) As Boolean
        'Precondition: False unless broadcast started
        'Calculate:
        '  PollHeaderID
        ' Get bases from the hardware and prepare for base to broadcast data the GameStation
        Try
            MyGameAppViewModel.ActiveSlideTile.Slide = MyPollingSession.Slides(TargetSlideIndex)
            ' The team slide comes after the board's slides and has no tile.
            If TargetSlideIndex < MyGameAppViewModel.SlideTiles.Count Then MyGameAppViewModel.SlideTiles(MyGameAppViewModel.ConvertSlideIDToItemsListIndex(TargetSlideIndex)).IsPolled = True
            MyPollingSession = MyARServiceForFileSystem.OpenPolling(MyPollingSession.SessionKey, MyGameAppViewModel.ActiveSlideTile.Slide.SlideOrdinal)
            ' Polls and Slides are 0-based lists keyed by 1-based ordinals, hence both - 1: a
            ' third poll on slide ordinal 7 reads Polls(2) and then Slides(6).
            MyPollingSlide = MyPollingSession.Slides(MyPollingSession.Polls(MyPollingSession.MostRecentPollOrdinal - 1).SlideOrdinal - 1)
            Dim OpenedPollHeader As HardwarePollingManager.PollHeader = MyHardwarePollingManager.OpenPolling(MyPollingSlide.Question.Answers.Count)
            RaiseEvent PollingSessionStarted(OpenedPollHeader)
            OpenPolling = True
            ' CurrentState still holds what the caller set; PollTeamSlide sets PollTeamQuestion
            ' beforehand so the team slide gets its own view.
            If CurrentState = StateEnumeration.PollTeamQuestion Then
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.TeamSlidePollingView)
            Else
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.PollingView)
            End If
            StartSlideEntranceStoryboard()
            CurrentStateDuration = 0
            CurrentStateSecondsRemaining = CurrentStateDuration
            ' From here the state machine waits in OpenPolling, with no time limit, for the space
            ' bar to start the countdown.
            CurrentState = StateEnumeration.OpenPolling
            NextState = StateEnumeration.StartCountdown
            ShowResponseCounter()
            ShowAudienceMessage("Please Vote Now")
            ShowPresenterMessage("Polling open.  Press space bar to start countdown...")
        Catch ex As Exception
            HandleException(ex, "OpenPolling()", False)
        End Try
        Return OpenPolling
    End Function

    ''' <summary>
    ''' Closes the hardware poll, raises PollingClosed, stores the poll's responses under the
    ''' polling session, then closes the poll in storage and recalculates team scores.
    ''' MyPollingSession ends up as the recalculated copy.
    ''' </summary>
    Private Sub ClosePolling()
        Try
            Dim ClosedPollHeader As HardwarePollingManager.PollHeader = MyHardwarePollingManager.ClosePolling()
            RaiseEvent PollingClosed(ClosedPollHeader)

            'Persist Player Responses:
            Dim NewResponses As New BindingList(Of Response)
            Dim NewResponse As Response
            Dim AllResponsesForOpenPoll = MyHardwarePollingManager.GetAllResponsesForPollID(ClosedPollHeader.PollID, True)
            For Each KeypadResponse In AllResponsesForOpenPoll
                NewResponse = New Response
                NewResponse.ParticipantKey = KeypadResponse.KeypadSerialNumber
                NewResponse.SelectedAnswerOrdinal = KeypadResponse.SelectedAnswerOrdinal
                ' Every response gets the moment of closing as its recorded time, not the moment
                ' it was cast.
                NewResponse.RecordedDateTime = Now
                NewResponse.KeypadID = KeypadResponse.KeypadID
                NewResponses.Add(NewResponse)
            Next
            ' A poll with no responses stores nothing but is still closed and scored below.
            If NewResponses.Count > 0 Then MyARServiceForFileSystem.PutResponses(MyPollingSession.SessionKey, NewResponses)
            MyPollingSession = MyARServiceForFileSystem.ClosePolling(MyPollingSession.SessionKey)

            MyPollingSession = MyARServiceForFileSystem.ReCaclulateTeamScores(MyPollingSession.SessionKey)
        Catch ex As Exception
            HandleException(ex, "CloseTriviaPolling()", False)
        End Try
    End Sub

    ''' <summary>
    ''' For a radio button tagged n, enables the first n team rows and disables the rest; a
    ''' non-numeric tag means all ten. Example: tag 4 enables rows 0 to 3 and disables rows 4 to 9.
    ''' </summary>
    Private Sub TeamSettingsRadioButton_Checked(sender As Object, e As RoutedEventArgs)
        Try
            Dim ClickedRadioButton As RadioButton = sender
            Dim MyChoice As Integer
            If Not IsNumeric(ClickedRadioButton.Tag) Then
                MyChoice = 10
            Else
                MyChoice = ClickedRadioButton.Tag
            End If
            For I = 0 To MyChoice - 1
                MySessionSettingsViewModel.TeamConfigurationViewModels(I).IsEnabled = True
            Next
            If MyChoice < 10 Then
                For I = MyChoice To 9
                    MySessionSettingsViewModel.TeamConfigurationViewModels(I).IsEnabled = False
                Next
            End If
        Catch ex As Exception
            HandleException(ex, "TeamSettingsRadioButton_Checked()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces a session's teams: it clears them, appends a team slide whose answers are the team
    ''' names, then adds one team filter per answer that selects that answer on that slide. Example:
    ''' names A and B give answers 1 and 2 and filters "A" for answer 1 and "B" for answer 2.
    ''' </summary>
    Private Sub RecreateTeams(ByRef TargetSession As Session, TeamNames As List(Of String))
        Try
            TargetSession.DeleteTeams()
            If TeamNames Is Nothing Then TeamNames = New List(Of String)
            Dim TeamSlide As Slide
            Dim NewFilter As Filter
            Dim NewFilterQuestion As FilterQuestion
            Dim NewSlide As Slide = New Slide
            ' Appended after every existing slide, so its ordinal is Count + 1 and it becomes
            ' Slides.Last, where StartCategoryGame and PollTeamSlide look for it.
            NewSlide.SlideOrdinal = TargetSession.Slides.Count + 1
            NewSlide.Question.QuestionText = "Please choose your team..."
            For I = 1 To TeamNames.Count
                Dim TeamAnswer As Answer = New Answer
                TeamAnswer.AnswerOrdinal = I
                TeamAnswer.AnswerText = TeamNames(I - 1)
                TeamAnswer.AnswerPoints = 0
                TeamAnswer.AnswerIsCorrect = False
                NewSlide.Question.Answers.Add(TeamAnswer)
            Next
            NewSlide.BackgroundImageFileName = "DefaultSlideBackground.jpg"
            ' The background path uses MyTemplateSessionForEditing's resources folder even when
            ' the target is the polling session.
            NewSlide.BackgroundImageFileFullPath = MyARServiceForFileSystem.TemplateSessionResourcesPathAbsolute(MyTemplateSessionForEditing.SessionKey) + "\" + NewSlide.BackgroundImageFileName

            TargetSession.Slides.Add(NewSlide)
            TeamSlide = TargetSession.Slides.Last

            For I = 0 To TeamSlide.Question.Answers.Count - 1
                NewFilter = New Filter
                NewFilter.FilterName = TeamSlide.Question.Answers(I).AnswerText
                NewFilter.IsTeam = True
                NewFilter.TeamName = NewFilter.FilterName
                NewFilterQuestion = New FilterQuestion
                NewFilterQuestion.QuestionID = TeamSlide.SlideOrdinal
                NewFilterQuestion.AnswerOrdinals.Add(I + 1)
                NewFilter.FilterQuestions.Add(NewFilterQuestion)
                TargetSession.Filters.Add(NewFilter)
            Next
        Catch ex As Exception
            HandleException(ex, "RecreateTeams()", False)
        End Try
    End Sub

    Private Sub PollTeamSlide()
        Try
            ' Set before OpenPolling so it selects the team-slide view; OpenPolling then
            ' overwrites both state fields.
            CurrentState = StateEnumeration.PollTeamQuestion
            NextState = StateEnumeration.ChooseNextSlide
            OpenPolling(MyPollingSession.Slides.Count - 1)
        Catch ex As Exception
            HandleException(ex, "PollTeamSlide()", False)
        End Try
    End Sub

    Private Sub RecalculateScores()
        Try
            MyPollingSession = MyARServiceForFileSystem.ReCaclulateTeamScores(MyPollingSession.SessionKey)
        Catch ex As Exception
            HandleException(ex, "RecalculateScores()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Shows team scores only for a slide with at least one correct answer. LastScore plays the
    ''' slide-score sounds and TotalScore the leader-board sounds. For an ungradable slide, such as
    ''' the team slide, the screen stays as it was.
    ''' </summary>
    Private Sub ShowScores(ByVal TargetScoreDislpayType As TeamScoresViewModel.ScoreDislpayTypeEnumeration)
        Try
            Dim SlideIsGradable As Boolean = False
            For Each SlideAnswer In MyPollingSlide.Question.Answers
                If SlideAnswer.AnswerIsCorrect Then SlideIsGradable = True
            Next
            If SlideIsGradable Then

                MyTeamScoresViewModel.LoadTeamScoreViewModels(MyPollingSession.TeamFilters, TargetScoreDislpayType)
                ActivateAppViewByType(GameAppViewModel.AppViewTypeEnumeration.ScoresView)
                TeamScoresListBox.ItemsSource = MyTeamScoresViewModel.TeamScoreListBox.ItemsSource
                Select Case TargetScoreDislpayType
                    Case TeamScoresViewModel.ScoreDislpayTypeEnumeration.LastScore
                        StartSlideScoreSoundEffectsStoryboard()
                    Case TeamScoresViewModel.ScoreDislpayTypeEnumeration.TotalScore
                        StartLeaderboardSoundEffectsStoryboard()
                End Select
            End If
        Catch ex As Exception
            HandleException(ex, "ShowScores()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Shows total scores without changing CurrentState. A duration of 0 stops any timed advance,
    ''' and NextState becomes ChooseNextSlide, so the next space bar leads to the question list from
    ''' whichever state T was pressed in.
    ''' </summary>
    Private Sub ShowLeaderboard()
        Try
            CurrentStateDuration = 0
            NextState = StateEnumeration.ChooseNextSlide
            ShowScores(TeamScoresViewModel.ScoreDislpayTypeEnumeration.TotalScore)
            ShowAudienceMessage("Leader Board")
            ShowPresenterMessage("Press space bar when done...")
        Catch ex As Exception
            HandleException(ex, "ShowLeaderboard()", False)
        End Try
    End Sub

    Private Sub ShowPresenterMessage(ByVal TargetMessage As String)
        MyPresenterMessageViewModel.ShowMessage(TargetMessage)
    End Sub

    Private Sub HideMessage()
        MyPresenterMessageViewModel.HideMessage()
    End Sub

    Private Sub ShowAudienceMessage(ByVal TargetMessage As String)
        MyAudienceMessageViewModel.MessageText = TargetMessage
        FrameAudienceMessageContentControl.DataContext = MyAudienceMessageViewModel
    End Sub

#Region "Countdown and Response Rate"

    ''' <summary>
    ''' Sets the on-screen countdown and the state timer to the same value so both end together;
    ''' values outside 1 to 98 are ignored. With SetAsDefault, the value also becomes the length of
    ''' later countdowns.
    ''' </summary>
    Private Sub SetCountdownValue(ByVal TargetCountdownValue As Integer, ByVal SetAsDefault As Boolean)
        If TargetCountdownValue > 0 And TargetCountdownValue < 99 Then
            If SetAsDefault = True Then MyCountdownViewModel.DefaultCountdownValue = TargetCountdownValue
            MyCountdownViewModel.CountdownValue = TargetCountdownValue
            CurrentStateDuration = TargetCountdownValue
            CurrentStateSecondsRemaining = TargetCountdownValue
        End If
    End Sub

    Private Sub ShowCountdown()
        Try
            MyCountdownViewModel.Visibility = Visibility.Visible
            ' The view model restarts its own countdown here, while InvokeNextState has already
            ' set the state timer to DefaultCountdownValue.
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
    ''' Stops the countdown animation and collapses the countdown when polling closes.
    ''' </summary>
    Private Sub HideCountDown()
        Try
            StopCountDown()
            MyCountdownViewModel.Visibility = Visibility.Collapsed
        Catch ex As Exception
            HandleException(ex, "ShowCountdown()", False)
        End Try
    End Sub

    Private Sub ShowResponseCounter()
        Try
            ' Zeroes the counter as a poll opens; UpdateCurrentState refills it on each tick.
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

#Region "Show/Hide Results"

    ''' <summary>
    ''' Flies the results panel in, or out in skip-results mode, then recalculates the figures. The
    ''' checks against opacity 0 and 1 mean the animation runs only from a fully hidden or fully
    ''' shown panel unless a Force flag is set. Slides without a correct answer are not flown in.
    ''' </summary>
    Public Sub ShowResults(ByVal AnswerOrdinalToHighlight As Integer)
        'If we are not in do not show results mode:
        If SkipResultsMode = False Then
            Dim IsGradable As Boolean = False
            For Each SlideAnswer In MyPollingSlide.Question.Answers
                If SlideAnswer.AnswerIsCorrect Then IsGradable = True
            Next
            If IsGradable Then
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
        ' The figures are recalculated even while the panel stays hidden, so switching
        ' skip-results mode off shows current numbers.
        UpdateResults(AnswerOrdinalToHighlight)
    End Sub

    Public Sub HideResults()
        ' Flies out only a fully shown panel, or any panel when ForceFlyOut is set.
        If PollingResultsContentControl.Opacity = 1 Or ForceFlyOut Then
            FlyOutContentControl(PollingResultsContentControl)
            ForceFlyOut = False
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the answer rows and puts the summary view model into the results panel. L and P
    ''' toggles take effect only through this call, because each row copies the label and result
    ''' types when it is built.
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

    'calculates the % of responses for each possible response to the currently polled slide:
    Private Sub CalculateResponseSummary()
        Try
            Dim IgnoredReason As New BindingList(Of String)
            Dim ARC As New AnswerResponseSummaryViewModel
            Dim QARC As ARServiceForFileSystem.QuestionAnswerResponseCounts
            ActiveAnswerResponseSummaryViewModels.Clear()

            ' While a poll is still open the service is asked with poll ordinal 0; once closed,
            ' with the most recent poll's ordinal.
            If MyPollingSession.IsPolling Then
                QARC = MyARServiceForFileSystem.GetQuestionAnswerResponseCounts(MyPollingSession.SessionKey, 0, False, IgnoredReason)
            Else
                QARC = MyARServiceForFileSystem.GetQuestionAnswerResponseCounts(MyPollingSession.SessionKey, MyPollingSession.MostRecentPollOrdinal, False, IgnoredReason)
            End If


            ' One row per answer of the polled slide, in answer order, so answers without votes
            ' still appear with 0. Percent is a fraction of all responses: 3 of 12 gives 0.25.
            For Each Answer As Answer In MyPollingSlide.Question.Answers
                ARC = New AnswerResponseSummaryViewModel
                ARC.OrdinalLabelType = MySlideResponseSummaryViewModel.OrdinalLabelType
                ARC.ResultsType = MySlideResponseSummaryViewModel.ResultsType
                ARC.Ordinal = Answer.AnswerOrdinal
                ARC.IsCorrect = Answer.AnswerIsCorrect
                ARC.PercentResponses = 0
                ARC.AbsoluteResponses = 0
                For Each ResponseGroup In QARC.AnswerResponseCounts
                    If ResponseGroup.AnswerOrdinal = Answer.AnswerOrdinal Then
                        ARC.PercentResponses = ResponseGroup.ResponseCount / QARC.TotalResponseCount
                        ARC.AbsoluteResponses = ResponseGroup.ResponseCount
                    End If
                Next
                ActiveAnswerResponseSummaryViewModels.Add(ARC)
            Next
        Catch ex As Exception
            HandleException(ex, "CalculatePollingResults()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Only the view model's setting flips; existing rows keep the old label type until
    ''' UpdateResults rebuilds them, which is why the L key calls it next.
    ''' </summary>
    Private Sub ToggleAnswerOrdinalLabelType()
        If MySlideResponseSummaryViewModel.OrdinalLabelType = SlideResponseSummaryViewModel.OrdinalLabelTypeEnumeration.Alpha Then
            MySlideResponseSummaryViewModel.OrdinalLabelType = SlideResponseSummaryViewModel.OrdinalLabelTypeEnumeration.Numeric
        Else
            MySlideResponseSummaryViewModel.OrdinalLabelType = SlideResponseSummaryViewModel.OrdinalLabelTypeEnumeration.Alpha
        End If
    End Sub

    ''' <summary>
    ''' Flips between percent and numeric results; as with labels, the rows show the change only
    ''' after UpdateResults rebuilds them.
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

End Class
