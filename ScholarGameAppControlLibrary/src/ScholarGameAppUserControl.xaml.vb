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


Partial Public Class ScholarGameAppUserControl
    Inherits UserControl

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
End Class
