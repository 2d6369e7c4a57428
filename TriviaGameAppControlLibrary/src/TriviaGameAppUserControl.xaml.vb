Imports System.ComponentModel
Imports System.IO
Imports System.Timers
Imports System.Windows.Threading
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Media
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Media.Media3D
Imports System.Media

Imports ARModels
Imports ARServiceForFileSystem
Imports HardwarePollingManager
Imports ScoringControlsLibrary
Imports System.Net.Configuration
Imports System.Windows.Interop
Imports PowerPointAutomation


Partial Public Class TriviaGameAppUserControl
    Inherits UserControl

    'Master timer control property. ******************************************
    Private WithEvents MasterTimer As DispatcherTimer

    ' MyApplicationInfo is used to read info about this version of the application. It will have been set the first time the application was initialized.
    Private MyApplicationInfo As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo

    ' Define the computer being used. It probably has been initialized already by the outer layer of code.
    Private MyComputer As Microsoft.VisualBasic.Devices.Computer

    'Define the hardware polling manager
    Private MyHardwarePollingManager As HardwarePollingManager.HardwarePollingManager

    'Declare a reference to the ARServiceForFileSystem ********************************
    Private MyARServiceForFileSystem As New ARServiceForFileSystem.ARServiceForFileSystem

    'Declare app file system related global variables. **************************************
    Private MyTemplateSessionHeaders As New BindingList(Of SessionHeader)    'This is the list of session headers
    Private MyTemplateSessionForEditing As Session      'When a template (library) session header is selected on the left it isn't immediately loaded. 
    Private MyTemplateSessionSlideForEditing As Slide   'That's done when the user clicks the Play Game button. When that happens, the selected session is loaded into the clipboard variable MyTemplateSessionForEditing. 
    Private MyPollingSession As Session                 'These entities are not stored in the library until the user presses the Save button in playermode. 
    Private MyPollingSlide As Slide                     'These work data windows were added to support the move of game editing and results data capture to player mode. January 2023.

    Private SuiteDataRootPath As String
    Private AppDataRootPath As String
    Private SampleGameSessionName As String = "Mock-up Questions"

    'Declare an instance of the global view model class to store all the team info, the responses, the scores, etc, etc.
    Private MyGameAppViewModel As New GameAppViewModel

    ' These variables control the master timer. ******************************************
    Private MasterTimerIntervalInSeconds As Double = 1
    ''' <summary>
    ''' Off by default, so the Play Game tab is not brought forward automatically.
    ''' </summary>
    Private AutoDisplayPlayGameTab As Boolean = False

    ' These variables are used to support the questions loop ***************************
    Private CurrentState As StateEnumeration = StateEnumeration.StartApp
    ''' <summary>
    ''' Both counters start at 2 so the StartApp state opens with its full duration still to run. If
    ''' the start-up delay changes, change both together.
    ''' </summary>
    Private CurrentStateDuration As Integer = 2
    Private CurrentStateSecondsRemaining As Integer = 2
    ''' <summary>
    ''' This is the state that follows StartApp. Auto-detection comes first unless the outer layer
    ''' bypasses or pauses it, as described in Initialize_app.
    ''' </summary>
    Private NextState As StateEnumeration = StateEnumeration.AutoDetectingBases

    'Support variables used to name folders and files
    Private OutcomesFolderName As String = "Dorravo Audience Response"
    ''' <summary>
    ''' Starts False, so exiting has not been confirmed until the user does so.
    ''' </summary>
    Private UserHasConfirmedExitApp As Boolean = False

    'Session attribute and configuration variables ****************************************
    Private ConfigureActiveSession_SlideIndex As Integer = 0
    ''' <summary>
    ''' The default of 10 is the largest choice the ten answer-count buttons below offer.
    ''' </summary>
    Private ConfigureActiveSession_NumberOfAnswers As Integer = 10     'This variable holds the value from the GUI of the number of answers the GM selected ' New value to hold the number of answers the GM selected  
    ''' <summary>
    ''' A single Integer index, so one slide can mark only one correct answer through this setting.
    ''' </summary>
    Private ConfigureActiveSession_CorrectAnswerIndex As Integer = 0 'This variable holds the value from the GUI of the correct answer the GM selected  can there be more than one correct answer??

    'Presentation and demonstration related variables
    Dim MyPowerPointApplication As PowerPointAutomation.PowerPointAutomation = New PowerPointAutomation.PowerPointAutomation

    Private MyPresenterMessageViewModel As New PresenterMessageViewModel
    Private MyAudienceMessageViewModel As New AudienceMessageViewModel
    Private MyResponseCountViewModel As New ResponseCountViewModel
    Private MyCountdownViewModel As New CountdownViewModel
    Private MySlideResponseSummaryViewModel As New SlideResponseSummaryViewModel
    ''' <summary>
    ''' Created empty rather than left as Nothing, so it can be bound and filled without a null
    ''' check.
    ''' </summary>
    Private ActiveAnswerResponseSummaryViewModels As BindingList(Of AnswerResponseSummaryViewModel) = New BindingList(Of AnswerResponseSummaryViewModel)

    Private MyTeamScoresViewModel As New TeamScoresViewModel

    ''' <summary>
    ''' Off by default, so results are shown unless this is set.
    ''' </summary>
    Private SkipResultsMode As Boolean = False

    ''' <summary>
    ''' Both start off, so fly-in and fly-out run only when something sets them.
    ''' </summary>
    Private ForceFlyIn As Boolean = False
    Private ForceFlyOut As Boolean = False
    ''' <summary>
    ''' Sounds start enabled.
    ''' </summary>
    Private SoundsEnabled As Boolean = True

    'Declare objects to store the storyboards
    Dim FlyInFromLeftStoryboard As Storyboard = New Storyboard
    ''' <summary>
    ''' Each storyboard is created with the field, so it is never Nothing even before its animations
    ''' are added.
    ''' </summary>
    Dim FlyOutToLeftStoryboard As Storyboard = New Storyboard
    Dim SlideEntranceStoryboard As Storyboard = New Storyboard
    Dim CountdownStoryboard As Storyboard = New Storyboard
    Dim SlideScoreSoundEffectsStoryboard As Storyboard = New Storyboard
    Dim LeaderboardSoundEffectsStoryboard As Storyboard = New Storyboard
    Dim InstructionalSlidesStoryboard As Storyboard = New Storyboard

    ' This variable controls read and write access to trivia game settings **********************
    Public MySessionSettingsViewModel As New SessionSettingsViewModel

    'Declare events to manage the polling hardware connection.******************************    
    Public Event PollingSessionStarted As PollingSessionStartedEventHandler
    ''' <summary>
    ''' Raised to the host so it can follow the polling hardware connection, separately from the
    ''' session start.
    ''' </summary>
    Public Event PollingClosed As PollingClosedEventHandler
    Public Event PollingSessionEnded As PollingSessionEndedEventHandler

    ' Declare events to notify player mode when the game starts and ends. **************************
    Public Event GameStart As GameStartEventHandler

#Region "Initialization events"
    ''' <summary>
    ''' InitializeComponent must run before any named element below is touched. Until then those
    ''' fields are Nothing.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Start-up entry point for use before any hardware is touched. It builds its own polling
    ''' manager and runs InitializeApp. Hardware is attached later by the outer layer, in the order
    ''' given below.
    ''' </summary>
    Sub Initialize_app(ByRef TargetMyApplicationInfo As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo, ByRef TargetMyComputer As Microsoft.VisualBasic.Devices.Computer)
        Try
            ' Define the hardware polling manager
            MyHardwarePollingManager = New HardwarePollingManager.HardwarePollingManager

            'The main app UI can call this sub to do basic initialization before the hardware is initialized.
            MyApplicationInfo = TargetMyApplicationInfo    'This is the app-level value for my outer task application.
            MyComputer = TargetMyComputer      'This is the app-level reference back to the computer hardware object.

            'Defer hardware access and complete startup initialization at the next level up using the code sequence below:
            '    HardwarePollingManager.InitializeHardware()                                          AFTER initializing the Hardware Manager,
            '    DirectCast(TriviaGameAppsControl.Content, TriviaGameAppUserControl).InitializeHardware(HardwarePollingManager) 
            'then finally bypass auto-detect (menus enabled) or pause auto-detect (menus disabled) as suits the mode and set the starting state to AtTitleScreen.

            InitializeApp()

        Catch ex As Exception
            HandleException(ex, "Initialize", True)
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for when the caller already owns an initialized polling manager. The application
    ''' info and computer are stored before InitializeHardware runs, so they stay set even if
    ''' hardware setup throws.
    ''' </summary>
    Sub Initialize(ByRef TargetHardwarePollingManager As HardwarePollingManager.HardwarePollingManager, ByRef TargetMyApplicationInfo As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo, ByRef TargetMyComputer As Microsoft.VisualBasic.Devices.Computer)

        ' Any failure here goes to HandleException under the same "Initialize" label that
        ' Initialize_app uses.
        Try
            MyApplicationInfo = TargetMyApplicationInfo
            MyComputer = TargetMyComputer

            ' Call this Sub after initializing the Hardware Manager.
            ' Like this: DirectCast(TriviaGameAppsControl.Content, TriviaGameAppUserControl).InitializeHardware(HardwarePollingManager)
            InitializeHardware(TargetHardwarePollingManager)
        Catch ex As Exception
            HandleException(ex, "Initialize", True)
        End Try
    End Sub

#End Region
End Class
