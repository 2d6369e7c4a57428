' Holds the main layout control's bindable state: screen, mode and session flags, plus the view
' models it displays. Some setters raise PropertyChanged through NotifyPropertyChanged so bindings
' refresh; the rest only store the field, so bindings never see their later changes. Several
' setters also push the value into other objects: IsPreviewingTopic into the participant list view
' model, IsAnonymousVoting into the question view model, and the countdown properties into the
' countdown view model and SetCountdownSettingsEvent. IsCountdownTimer reaches the countdown
' objects only once CountdownViewModel is set, which assigning CountdownTimerModel does.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Ink
Imports System.Windows.Threading
Imports CloudControls.Controllers
Imports CloudControls.ViewModels
Imports CloudVoteAPIClientLibrary.EventHubClient
Imports CloudVoteAPIViewModels
Imports CloudVoteAPIViewModels.Enums
Imports ElectionAppControlLibrary.Enums

Partial Public Class MainLayout
    Inherits System.Windows.Controls.UserControl
    Implements INotifyPropertyChanged
#Region "Events"


    ''' <summary>
    ''' CallerMemberName supplies the calling property's name when no argument is given, but every
    ''' setter here passes the name as a string, so renaming a property means updating that string
    ''' too.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional ByVal PropertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
#Region "Events"


#End Region
#Region "Local Variables"


    ''' <summary>
    ''' Shared, so all MainLayout instances read and write one value; the setter raises no change
    ''' notification.
    ''' </summary>
    Public Shared Property SideBarSettings() As MainSidebarSettings
        Get
            Return _SideBarSettings
        End Get
        Set(ByVal value As MainSidebarSettings)
            _SideBarSettings = value
        End Set
    End Property

    ''' <summary>
    ''' This and the following plain flags store their value without notifying, so a binding reads
    ''' them only when it first evaluates or is refreshed some other way.
    ''' </summary>
    Public Property IsDemoMode() As Boolean
        Get
            Return _IsDemoMode
        End Get
        Set(ByVal value As Boolean)
            _IsDemoMode = value
        End Set
    End Property

    Public Property IsPopupShown() As Boolean
        Get
            Return _IsPopupShown
        End Get
        Set(ByVal value As Boolean)
            _IsPopupShown = value
        End Set
    End Property


    Public Property IsAgendaScreen() As Boolean
        Get
            Return _IsAgendaScreen
        End Get
        Set(ByVal value As Boolean)
            _IsAgendaScreen = value
        End Set
    End Property



    Public Property IsParticipantsScreen() As Boolean
        Get
            Return _IsParticipantsScreen
        End Get
        Set(ByVal value As Boolean)
            _IsParticipantsScreen = value
        End Set
    End Property

    Public Property MainLayoutViewModel() As MainLayoutViewModel
        Get
            Return _MainLayoutViewModel
        End Get
        Set(ByVal value As MainLayoutViewModel)
            _MainLayoutViewModel = value
        End Set
    End Property

    Public Property ShowOperatorPanelOnPoll() As Boolean
        Get
            Return _ShowOperatorPanelOnPoll
        End Get
        Set(ByVal value As Boolean)
            _ShowOperatorPanelOnPoll = value
        End Set
    End Property


    Public Property QuestionViewModel As QuestionViewModel
        Get
            Return _QuestionViewModel
        End Get
        Set(value As QuestionViewModel)
            _QuestionViewModel = value
        End Set
    End Property


    Public Property IsHybridSessionInProgress As Boolean
        Get
            Return _IsHybridSessionInProgress
        End Get
        Set(value As Boolean)
            _IsHybridSessionInProgress = value
            ' The string must match the property name exactly or bound controls won't update.
            NotifyPropertyChanged("IsHybridSessionInProgress")
        End Set
    End Property

    Public Property Refreshing() As Boolean
        Get
            Return _Refreshing
        End Get
        Set(ByVal value As Boolean)
            _Refreshing = value
            NotifyPropertyChanged("Refreshing")
        End Set
    End Property


    Public Property IsPreviewingTopic As Boolean
        Get
            Return _IsPreviewingTopic
        End Get
        Set(value As Boolean)
            ' The participant list view model is used without a null check, so
            ' ElectionParticipantListViewModel must be assigned before this property is set; it
            ' gets the value before the field is stored.
            ElectionParticipantListViewModel.IsPreviewOn = value
            _IsPreviewingTopic = value
            NotifyPropertyChanged("IsPreviewingTopic")
        End Set
    End Property


    Public Property IsAnonymousVoting As Boolean
        Get
            Return _IsAnonymousVoting
        End Get
        Set(value As Boolean)
            _IsAnonymousVoting = value
            ' With no question view model the value is only stored; a QuestionViewModel assigned
            ' later is not updated by this setter.
            If QuestionViewModel IsNot Nothing Then
                QuestionViewModel.IsAnonymousSession = value
            End If
            NotifyPropertyChanged("IsAnonymousVoting")
        End Set
    End Property

    Public Property ForceUseOffline As Boolean
        Get
            Return _ForceUseOffline
        End Get
        Set(value As Boolean)
            _ForceUseOffline = value
            NotifyPropertyChanged("ForceUseOffline")
        End Set
    End Property

    Public Property IsCountdownTimer() As Boolean
        Get
            Return _IsCountdownTimer
        End Get
        Set(ByVal value As Boolean)
            _IsCountdownTimer = value
            NotifyPropertyChanged("IsCountdownTimer")
            ' While IsPolling is True the new value is stored and notified but not copied to the
            ' countdown objects, and no settings event is raised.
            If Not IsPolling Then
                If CountdownViewModel IsNot Nothing Then
                    CountdownViewModel.IsEnabled = value
                    CountdownTimerModel.IsEnabled = value
                    RaiseEvent SetCountdownSettingsEvent(CountdownViewModel)
                End If
            End If
        End Set
    End Property


    Public Property CountdownTimerModel As CountdownModel
        Get
            Return _CountdownTimerModel
        End Get
        Set(value As CountdownModel)
            ' Reference comparison: assigning the same instance again does nothing, so no new view
            ' model is built and no extra event fires.
            If _CountdownTimerModel IsNot value Then
                _CountdownTimerModel = value
                NotifyPropertyChanged("CountdownTimerModel")
                ' A fresh view model wraps the new model, replacing the previous one through the
                ' CountdownViewModel setter, which notifies bindings.
                CountdownViewModel = New CountdownViewModel(_CountdownTimerModel)
                ' Listeners receive the settings before the time-set handler is attached to the
                ' new view model.
                RaiseEvent SetCountdownSettingsEvent(CountdownViewModel)
                ' Removing first keeps the handler attached at most once to this view model.
                RemoveHandler CountdownViewModel.CountdownTimeSetEvent, AddressOf CountdownTimeSetEvent_Handler
                AddHandler CountdownViewModel.CountdownTimeSetEvent, AddressOf CountdownTimeSetEvent_Handler
            End If
        End Set
    End Property

    Public Property CountdownViewModel() As CountdownViewModel
        Get
            Return _CountdownViewModel
        End Get
        Set(ByVal value As CountdownViewModel)
            ' Skips notification when the same instance is assigned again.
            If _CountdownViewModel IsNot value Then
                _CountdownViewModel = value
                NotifyPropertyChanged("CountdownViewModel")
            End If
        End Set
    End Property


    Public Property SpeakerQueueViewModel() As SpeakerQueueViewModel
        Get
            Return _SpeakerQueueViewModel
        End Get
        Set(ByVal value As SpeakerQueueViewModel)
            _SpeakerQueueViewModel = value
        End Set
    End Property
#End Region

    Public Property ElectionParticipantListViewModel() As ElectionParticipantListViewModel
        Get
            Return _ElectionParticipantListViewModel
        End Get
        Set(ByVal value As ElectionParticipantListViewModel)
            _ElectionParticipantListViewModel = value
        End Set
    End Property


    ''' <summary>
    ''' IsPolling gates IsCountdownTimer; changing IsPolling does not itself re-sync the countdown
    ''' objects.
    ''' </summary>
    Public Property IsPolling() As Boolean
        Get
            Return _IsPolling
        End Get
        Set(ByVal value As Boolean)
            _IsPolling = value
            NotifyPropertyChanged("IsPolling")

        End Set
    End Property




    ''' <summary>
    ''' Stored without notification; bindings to this rule won't refresh on change.
    ''' </summary>
    Public Property SessionVotingRule() As VotingRule
        Get
            Return _SessionVotingRule
        End Get
        Set(ByVal Value As VotingRule)
            _SessionVotingRule = Value
        End Set
    End Property

    Public Property TopicActions() As TopicActionsViewModel
        Get
            Return _TopicActions
        End Get
        Set(ByVal value As TopicActionsViewModel)
            _TopicActions = value
        End Set
    End Property


#End Region

End Class
