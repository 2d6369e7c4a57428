Option Explicit On
Option Infer Off
Option Strict On

Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Markup.XamlReader
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports System.Windows
Imports System.Windows.Threading
Imports System.Windows.Controls
Imports System.Windows.Media
Imports ScoringControlsLibrary
Imports System.Windows.Media.Effects
Imports HardwarePollingManager


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class ScholarGameAppUserControl
    Inherits UserControl
    Implements IComponentConnector, IStyleConnector

    ''' <summary>
    ''' Fields of reference type stay Nothing until they are assigned.
    ''' </summary>
    Private MyApplicationInfo As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
    Private MyComputer As Microsoft.VisualBasic.Devices.Computer

    Private MyHardwarePollingManager As HardwarePollingManager.HardwarePollingManager

    'Observable collections of templates

    'Editing objects for the template view
    Dim MyTemplateSessionForEditing As Global.ARModels.Session 'Used to edit new templates or changed templates
    Dim MyTemplateSessionSlideForEditing As Global.ARModels.Slide

    'Most recent ACTIVE polling session
    Dim MyPollingSession As Global.ARModels.Session
    ''' <summary>
    ''' This is the slide within MyPollingSession that is currently being polled.
    ''' </summary>
    Dim MyPollingSlide As Global.ARModels.Slide

    Dim SuiteDataRootPath As String
    Dim AppDataRootPath As String


    ''' <summary>
    ''' WithEvents lets Handles clauses attach to this timer, and assigning a new timer to the field
    ''' moves those handlers to it. A DispatcherTimer raises Tick on the UI thread, so tick handlers
    ''' can touch the controls directly.
    ''' </summary>
    Private WithEvents MasterTimer As DispatcherTimer


    'State machine variables

    'Winner file

    'ScholarGameApp ConfigureActiveSession teltale


    Dim MyPowerPointApplication As PowerPointAutomation.PowerPointAutomation 'Instance of  the PowerPoint Automation Service

    Private MyPresenterMessageViewModel As PresenterMessageViewModel
    Private MyAudienceMessageViewModel As AudienceMessageViewModel
    Private MyResponseCountViewModel As ResponseCountViewModel
    Private MyCountdownViewModel As CountdownViewModel
    Private MySlideResponseSummaryViewModel As SlideResponseSummaryViewModel 'For polling  results
    ''' <summary>
    ''' A BindingList raises ListChanged on adds and removals, so bound views follow changes to the
    ''' list.
    ''' </summary>
    Private ActiveAnswerResponseSummaryViewModels As BindingList(Of AnswerResponseSummaryViewModel)
    Private MyTeamScoresViewModel As TeamScoresViewModel

    ''' <summary>
    ''' A Boolean field starts as False, so results are shown unless this flag is set.
    ''' </summary>
    Dim SkipResultsMode As Boolean 'Option to skip the display of polling results

    ''' <summary>
    ''' Both force flags start as False.
    ''' </summary>
    Private ForceFlyIn As Boolean
    Private ForceFlyOut As Boolean
    Private SoundsEnabled As Boolean
    Private FlyInFromLeftStoryboard As Storyboard
    Private FlyOutToLeftStoryboard As Storyboard
    Private MapDownStoryboard As Storyboard 'Translate itself AND the board below it up (effectively RESETTING its up position)
    Private MapUpStoryboard As Storyboard 'Translate ITSELF down (effectively pulling the board out)
    'These next two translate the TILES (gameboard grid actual) They don't move the ENTIRE GAMEBOARD
    Private GameboardDownStoryboard As Storyboard
    Private GameboardUpStoryboard As Storyboard
    Private PollingSlideDownStoryboard As Storyboard
    Private PollingSlideUpStoryboard As Storyboard
    Private CountdownStoryboard As Storyboard
    Private SlideScoreSoundEffectsStoryboard As Storyboard
    Private LeaderboardSoundEffectsStoryboard As Storyboard
    Private InstructionalSlidesStoryboard As Storyboard

    Public MySessionSettingsViewModel As SessionSettingsViewModel

    ''' <summary>
    ''' RaiseEvent with no subscribers does nothing, so this control can raise the event before
    ''' anyone has attached a handler.
    ''' </summary>
    Public Event PollingSessionStarted As PollingSessionStartedEventHandler

    Public Event PollingClosed As PollingClosedEventHandler

    ''' <summary>
    ''' The Friend WithEvents fields from here down are filled in from the named XAML elements when
    ''' the component is connected, so they stay Nothing until the component has been initialized.
    ''' </summary>
    Friend WithEvents ThisScholarGameAppUserControl As ScholarGameAppUserControl
    Friend WithEvents CountdownMediaElement As MediaElement
    Friend WithEvents PrimaryMediaElement As MediaElement
    Friend WithEvents SecondaryMediaElement As MediaElement
    Friend WithEvents GameBackgroundMediaElement As MediaElement
    Friend WithEvents AnimatedBackgroundElement As Border
    Friend WithEvents FrameResponseCountContentControl As Border
    Friend WithEvents FrameAudienceMessageContentControl As TextBlock
    Friend WithEvents FramePresenterMessageContentControl As TextBlock
    Friend WithEvents FrameCountdownContentControl As Border
    Friend WithEvents ScoresMsgViewMainElement As Border
    Friend WithEvents WinnersViewMainElement As Grid
    Friend WithEvents WinnerContentControl As TextBlock
    Friend WithEvents ScoresViewMainElement As Grid
    Friend WithEvents ScoreWriterControl As ScoreWriter
    Friend WithEvents ScoreEraserControl As ScoreEraser
    Friend WithEvents TeamScoresListBox As ListBox
    Friend WithEvents WinningTeamScoresListBox As ListBox
    Friend WithEvents MapGrid As Grid
    Friend WithEvents MapGridTranslateTransform2 As Global.System.Windows.Media.TranslateTransform
    Friend WithEvents GameboardGrid As Grid
    Friend WithEvents GameboardGridTranslateTransform As Global.System.Windows.Media.TranslateTransform
    Friend WithEvents GameboardATilesItemsControl As ListBox
    Friend WithEvents GameboardLevelIndicatorListBox As ListBox
    Friend WithEvents GameboardBTilesItemsControl As ListBox
    Friend WithEvents PollingSlideGrid As Grid
    Friend WithEvents PollingSlideGridTranslateTransform As Global.System.Windows.Media.TranslateTransform
    Friend WithEvents SlideViewGrid As Grid
    Friend WithEvents PollingResultsContentControl As ContentControl
    Friend WithEvents CreateQuestionsTabItem As TabItem
    Friend WithEvents CreateQuestionsTabText As TextBlock
    Friend WithEvents LoadQuestionsTabItem As TabItem
    Friend WithEvents LoadQuestionsTabText As TextBlock
    Friend WithEvents SessionSetupView As Grid
    Friend WithEvents SessionSettingsView As StackPanel
    Friend WithEvents LoadQuestionsTipTextBlock As TextBlock
    Friend WithEvents NewSessionNameTextBox As TextBox
    Friend WithEvents PlayGameTabItem As TabItem
    Friend WithEvents PlayGameTabText As TextBlock
    Friend WithEvents SessionsListBox As ListBox
    Friend WithEvents SlideSettingsView As Border
    Friend WithEvents CreateGameStatusMessage As TextBlock
    Friend WithEvents SlideSettingsPanel As Grid
    ''' <summary>
    ''' Ten answer-count buttons, each paired with a Selected counterpart, so a slide offers from
    ''' one to ten answers.
    ''' </summary>
    Friend WithEvents NumberOfAnswers1Button As Button
    Friend WithEvents NumberOfAnswers2Button As Button
    Friend WithEvents NumberOfAnswers3Button As Button
    Friend WithEvents NumberOfAnswers4Button As Button
    Friend WithEvents NumberOfAnswers5Button As Button
    Friend WithEvents NumberOfAnswers6Button As Button
    Friend WithEvents NumberOfAnswers7Button As Button
    Friend WithEvents NumberOfAnswers8Button As Button
    Friend WithEvents NumberOfAnswers9Button As Button
    Friend WithEvents NumberOfAnswers10Button As Button
    Friend WithEvents SelectedNumberOfAnswers1Button As Button
    Friend WithEvents SelectedNumberOfAnswers2Button As Button
    Friend WithEvents SelectedNumberOfAnswers3Button As Button
    Friend WithEvents SelectedNumberOfAnswers4Button As Button
    Friend WithEvents SelectedNumberOfAnswers5Button As Button
    Friend WithEvents SelectedNumberOfAnswers6Button As Button
    Friend WithEvents SelectedNumberOfAnswers7Button As Button
    Friend WithEvents SelectedNumberOfAnswers8Button As Button
    Friend WithEvents SelectedNumberOfAnswers9Button As Button
    Friend WithEvents SelectedNumberOfAnswers10Button As Button
    Friend WithEvents CorrectAnswerTextBlock As TextBlock
    Friend WithEvents CorrectAnswerGrid As Grid
    ''' <summary>
    ''' Correct-answer buttons follow the same one to ten pairing as the answer-count buttons.
    ''' </summary>
    Friend WithEvents CorrectAnswer1Button As Button
    Friend WithEvents CorrectAnswer2Button As Button
    Friend WithEvents CorrectAnswer3Button As Button
    Friend WithEvents CorrectAnswer4Button As Button
    Friend WithEvents CorrectAnswer5Button As Button
    Friend WithEvents CorrectAnswer6Button As Button
    Friend WithEvents CorrectAnswer7Button As Button
    Friend WithEvents CorrectAnswer8Button As Button
    Friend WithEvents CorrectAnswer9Button As Button
    Friend WithEvents CorrectAnswer10Button As Button
    Friend WithEvents SelectedCorrectAnswer1Button As Button
    Friend WithEvents SelectedCorrectAnswer2Button As Button
    Friend WithEvents SelectedCorrectAnswer3Button As Button
    Friend WithEvents SelectedCorrectAnswer4Button As Button
    Friend WithEvents SelectedCorrectAnswer5Button As Button
    Friend WithEvents SelectedCorrectAnswer6Button As Button
    Friend WithEvents SelectedCorrectAnswer7Button As Button
    Friend WithEvents SelectedCorrectAnswer8Button As Button
    Friend WithEvents SelectedCorrectAnswer9Button As Button
    Friend WithEvents SelectedCorrectAnswer10Button As Button
    Friend WithEvents NextSlideSettingsButton As Button
    Friend WithEvents SessionSettingsConfirmationView As Grid
    Friend WithEvents TeamEditArea As GroupBox
    Friend WithEvents SessionSettingsConfirmationTeamsListBox As ListBox
    Friend WithEvents TitleScreenView As Grid
    Friend WithEvents TitleScreenViewContent As Grid
    Friend WithEvents InstructionalSlide1 As Image
    Friend WithEvents InstructionalSlide2 As Image
    Friend WithEvents InstructionalSlide3 As Image
    Friend WithEvents InstructionalSlide4 As Image
    Friend WithEvents SplashScreenGrid As Grid
    Friend WithEvents AppVersionTextBlock As TextBlock
    Friend WithEvents StartupStatusTextBlock As TextBlock

    Friend WithEvents DemoModeIndicatorElement As Global.System.Windows.Controls.Grid

    ''' <summary>
    ''' Generated loading code checks this flag so the XAML is loaded only once, even if the
    ''' component is initialized again.
    ''' </summary>
    Private _contentLoaded As Boolean
End Class
