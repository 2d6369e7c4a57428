Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Timers
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels
Imports ElectionAppControlLibrary.ElectionSearchBox
Imports HardwarePolling
Imports LoggingLibrary
Imports LoggingLibrary.Log
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports PollDataStore
Imports PollHubProxy
Imports PollModels
Imports PollServiceLibrary

Partial Public Class MainLayout
    Inherits UserControl
    Implements INotifyPropertyChanged


    'participantlist

    'VoteControls.xaml.vb

    'Manual Mode add connection ip
    
    Public ExportType As String = "Json"
    Public OrientationType As String = "portrait"
    Dim selectedColor As New SolidColorBrush(ColorConverter.ConvertFromString("#FF2BBC9C"))
    Dim notSelectedColor As New SolidColorBrush(ColorConverter.ConvertFromString("#FFC0C0C0"))

    'CSV Upload
    Private _continueWithPollingMode As PollingType = PollingType.None
    ''' <summary>
    ''' These parameters are held together with _continueWithPollingMode so a polling mode can resume
    ''' after the CSV step.
    ''' </summary>
    Private _continueWithMethodParams As New List(Of Object)
    Public Property SaveSessionReason As SaveSessionReasonEnum


    'Locks Parent Context Switching

    'Main Layout ViewModel
    Private _MainLayoutViewModel As New MainLayoutViewModel

    'Console Boolean - used to hide and show the console.
    Private _ShowOperatorPanelOnPoll As Boolean = True

    'A unique string to identify this instance of the hybrid session
    'It's NOT going to change, it started as they day/month then changed to msec, but keep the same word for backward compatibility
    'It's DateTime string Recently changed to miliseconds. 
    'We need this as we can not use the SessionID as ID is not yet created when user exiting before creating the session.
    'We doc export's by this string. When ever a new session is created we create & set it.
    'Applicaiton level unique even though says it's Session. For upload Session only. 
    Public HybridSessionDateStr As String
    'set when we start an online session
    Public OperatorName As String
    Private _IsHybridSessionInProgress As Boolean = False

    ''' <summary>
    ''' Shared means one flag for every MainLayout instance, not one per control.
    ''' </summary>
    Public Shared SkipMainListRefresh As Boolean = False
    Private _Refreshing As Boolean = False

    'No Voting for Mock
    'This is a part of saving Session. As we saved for the VoteType of other than Anonymouse type as null. Also the ViewModel has a proprety for this.
    Private _IsAnonymousVoting As Boolean = False

    'Just Forcing to use Offline Data unless user comes online, WAN Polling Algo uses this
    'To Disallow to start SecondGen ID side voting(Secondgen Data for ILtem/ QuestionModel Polling Algo), we are checking for the property :)
    Public _ForceUseOffline As Boolean = False

    Private _IsCountdownTimer As Boolean = False
    Dim WithEvents _CountdownTimerModel As New CountdownModel
    Public Shadows WithEvents _CountdownViewModel As CountdownViewModel

    'Fix for Base not detected
    Public Property BaseDetected As Boolean = True
    Private SelectedBaseId As Byte

    '<-- MainLayout Control Constructor -->
    'This module contains constructors, event handlers, sort-filter methods, subroutine, and functions

    Private _IsPolling As Boolean = False


    Private _IsExitViewOpen As Boolean = True

    'Check if Tablets are Voting
    Private _QueueVotingGridLayoutVirtualizationPanel As ItemsControl
    Public IsSpeakerqueueVotingGridInProgress As Boolean = False
    Public Sub New()
        InitializeComponent()
        ' WPF can raise Loaded more than once, so the handler is removed before it is added to
        ' keep a single subscription.
        RemoveHandler Loaded, AddressOf UserControl_Loaded
        AddHandler Loaded, AddressOf UserControl_Loaded

        'make sure we have a reference to our DataContext (MainLayoutViewModel)
        DataContext = Me.DataContext

        'Setup settings sidebar
        SetupSettingsSidebar()

        ' Field initializers run before this body, so _CountdownTimerModel already exists and both
        ' WithEvents fields share the same model instance.
        _CountdownViewModel = New CountdownViewModel(_CountdownTimerModel)

        ' The removal comes first so that repeated setup never leaves two copies of this handler
        ' on the countdown event.
        RemoveHandler CountdownViewModel.CountdownTimeSetEvent, AddressOf CountdownTimeSetEvent_Handler
        AddHandler CountdownViewModel.CountdownTimeSetEvent, AddressOf CountdownTimeSetEvent_Handler

    End Sub

    ''' <summary>
    ''' The expander groups get their view model before the defaults are applied. The voting rule
    ''' control is then bound to the same SessionVotingRule object that UpdatePolledTopics reads.
    ''' </summary>
    Private Sub SetupSettingsSidebar()

        'setup list of expander list items
        SettingsExpanderGroups.DataContext = New ExpanderListViewModel
        'setup defaults
        Dim defaultSettings = GetMainSidebarSettings()
        ApplyMainSidebarSettings(defaultSettings)
        MyVotingRuleControl.DataContext = SessionVotingRule
    End Sub
    Private Sub SetEtherNetBases_Click(sender As Object, e As RoutedEventArgs)
        ' Nothing is raised unless both the ID box and the address box hold text.
        If BaseId.Text <> String.Empty And BaseIp.Text <> String.Empty Then
            RaiseEvent SetEthernetbaseEvent(BaseId.Text, BaseIp.Text)
            ' VB raises events one after another on this thread, so SetEthernetbaseEvent handlers
            ' finish before the reconnect request goes out.
            RaiseEvent ReConnnectBases()

        End If


    End Sub

    ''' <summary>
    ''' The text boxes change only when both values are non-empty, so a partial pair keeps the
    ''' previous ID and address.
    ''' </summary>
    Public Sub SetEthernetbase(_BaseIds, _BaseIps)
        If _BaseIds <> String.Empty And _BaseIps <> String.Empty Then
            BaseId.Text = _BaseIds
            BaseIp.Text = _BaseIps
        End If

        ' The popups close whether or not the values were applied.
        HidePopups()
    End Sub

    ''' <summary>
    ''' This runs on every Loaded. The control must sit inside a Window by then, because
    ''' parentWindow is used without a check.
    ''' </summary>
    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        Dim parentWindow = Window.GetWindow(Me)
        ' Each Remove/Add pair below keeps exactly one subscription across repeated loads. Several
        ' pairs connect the participant list view model directly to the category and participant
        ' popups in both directions.
        RemoveHandler parentWindow.Closing, AddressOf controlClosing
        AddHandler parentWindow.Closing, AddressOf controlClosing

        RemoveHandler ElectionParticipantListViewModel.ShowToastMessage, AddressOf ShowErrorMessage
        AddHandler ElectionParticipantListViewModel.ShowToastMessage, AddressOf ShowErrorMessage
        RemoveHandler ElectionParticipantListViewModel.ClearParticipantsConfirmationEvent, AddressOf ClearParticipantsConfirmationEvent_Hanlder
        AddHandler ElectionParticipantListViewModel.ClearParticipantsConfirmationEvent, AddressOf ClearParticipantsConfirmationEvent_Hanlder
        RemoveHandler ElectionParticipantListViewModel.DeleteParticipantConfirmationEvent, AddressOf DeleteParticipantConfirmationEvent_Handler
        AddHandler ElectionParticipantListViewModel.DeleteParticipantConfirmationEvent, AddressOf DeleteParticipantConfirmationEvent_Handler
        RemoveHandler ElectionParticipantListViewModel.CreateParticipantGroupEvent, AddressOf CreateParticipantGroupEvent_Hanlder
        AddHandler ElectionParticipantListViewModel.CreateParticipantGroupEvent, AddressOf CreateParticipantGroupEvent_Hanlder
        RemoveHandler ElectionParticipantListViewModel.AddOnlineParticipantEvent, AddressOf AddOnlineParticipantEvent_Hanlder
        AddHandler ElectionParticipantListViewModel.AddOnlineParticipantEvent, AddressOf AddOnlineParticipantEvent_Hanlder
        RemoveHandler ElectionParticipantListViewModel.InitializeAddEditCategoryEvent, AddressOf AddEditCategoryPopup.InitializeControl
        AddHandler ElectionParticipantListViewModel.InitializeAddEditCategoryEvent, AddressOf AddEditCategoryPopup.InitializeControl
        RemoveHandler ElectionParticipantListViewModel.PopulateCategoryDropdown, AddressOf AddEditCategoryPopup.UpdateCategoryList
        AddHandler ElectionParticipantListViewModel.PopulateCategoryDropdown, AddressOf AddEditCategoryPopup.UpdateCategoryList
        RemoveHandler AddEditCategoryPopup.PostAddEditCategoryWork, AddressOf ElectionParticipantListViewModel.PostAddEditCategoryWork
        AddHandler AddEditCategoryPopup.PostAddEditCategoryWork, AddressOf ElectionParticipantListViewModel.PostAddEditCategoryWork
        RemoveHandler ElectionParticipantListViewModel.InitializeAddParticipantEvent, AddressOf AddOnlineParticipantPopup.InitializeControl
        AddHandler ElectionParticipantListViewModel.InitializeAddParticipantEvent, AddressOf AddOnlineParticipantPopup.InitializeControl
        RemoveHandler ElectionParticipantListViewModel.UpdateAddEditCategoryUserControl, AddressOf AddEditCategoryPopup.UpdateParticipantData
        AddHandler ElectionParticipantListViewModel.UpdateAddEditCategoryUserControl, AddressOf AddEditCategoryPopup.UpdateParticipantData
        RemoveHandler ElectionParticipantListViewModel.ParticipantsListUpdated, AddressOf ParticipantsListUpdatedHandler
        AddHandler ElectionParticipantListViewModel.ParticipantsListUpdated, AddressOf ParticipantsListUpdatedHandler
        RemoveHandler ElectionParticipantListViewModel.OfflineColor, AddressOf handleColorPopUp
        AddHandler ElectionParticipantListViewModel.OfflineColor, AddressOf handleColorPopUp
        RemoveHandler AddEditCategoryPopup.SaveCategory, AddressOf ElectionParticipantListViewModel.SaveCategory
        AddHandler AddEditCategoryPopup.SaveCategory, AddressOf ElectionParticipantListViewModel.SaveCategory
        RemoveHandler MyVotingRuleControl.VotingRuleChanged, AddressOf UpdatePolledTopics
        AddHandler MyVotingRuleControl.VotingRuleChanged, AddressOf UpdatePolledTopics
        ' Before any view model event reaches the add-participant popup, it starts with empty
        ' category lists and the current online category colours.
        AddOnlineParticipantPopup.InitializeControl(New List(Of String), New Dictionary(Of String, IEnumerable(Of String)), ElectionParticipantListViewModel.OnlineCategoryColors)
        OpenQuestionList()

        ' This is raised last, so listeners see the handlers wired and the question list open.
        RaiseEvent SetSessionStateEvent()
    End Sub

    ''' <summary>
    ''' The add-topic popup's IgnoreNonVoters is kept equal to the session rule, so topics added
    ''' later start with the current setting.
    ''' </summary>
    Private Sub UpdatePolledTopics()
        QuestionViewModel.UpdateTopicsSessionRule(SessionVotingRule)
        AddTopicPopup.QuestionsViewModel.IgnoreNonVoters = SessionVotingRule.IgnoreNonVoters
    End Sub

    ''' <summary>
    ''' This passes view model toasts on through this control's own ShowToastMessage event.
    ''' </summary>
    Private Sub ShowErrorMessage(message As String, header As String, toastVisibilityTime As Double)
        RaiseEvent ShowToastMessage(message, header, toastVisibilityTime)
    End Sub

End Class
