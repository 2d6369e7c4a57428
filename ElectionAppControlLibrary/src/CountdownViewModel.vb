Imports System.Windows.Input
Imports System.Windows.Threading

''' <summary>
''' The voting countdown: the time set in a CountdownModel counts down once a poll opens
''' (StartCommand), stops when it closes (StopCommand) and goes back to the set time (ResetCommand).
''' Saving a new time (SetTimeCommand) writes it into the model and raises CountdownTimeSetEvent.
''' </summary>
Public Class CountdownViewModel
    Inherits BaseViewModel

    ''' <summary>
    ''' The model is passed ByRef, but SetTime hands over a local copy of the reference, so a
    ''' handler that assigns a new model to the parameter does not replace _Model.
    ''' </summary>
    Public Delegate Sub CountdownTimeSetEventEventHandler(ByRef model As CountdownModel)
    Public Event CountdownTimeSetEvent As CountdownTimeSetEventEventHandler

    Private ReadOnly _Model As CountdownModel
    Private WithEvents _Timer As DispatcherTimer
    ''' <summary>
    ''' These edit values are bound to the time inputs. They reach the model and the countdown only
    ''' through SetTime.
    ''' </summary>
    Private _Hours As Integer
    Private _Minutes As Integer
    Private _Seconds As Integer
    ''' <summary>
    ''' Seconds left in the current run, shown by RemainingTimeText. It counts down from
    ''' TotalSeconds.
    ''' </summary>
    Private _RemainingSeconds As Integer
    Private _IsRunning As Boolean

    Public Sub New(model As CountdownModel)
        ' A null model is replaced by a new CountdownModel, so _Model is never Nothing after
        ' construction.
        _Model = If(model, New CountdownModel)
        _Hours = _Model.Hours
        _Minutes = _Model.Minutes
        _Seconds = _Model.Seconds
        _RemainingSeconds = TotalSeconds
        _Timer = New DispatcherTimer With {.Interval = TimeSpan.FromSeconds(1)}
        StartCommand = New RelayCommand(Sub() Start())
        StopCommand = New RelayCommand(Sub() [Stop]())
        ResetCommand = New RelayCommand(Sub() Reset())
        SetTimeCommand = New RelayCommand(Sub() SetTime())
    End Sub

    Public ReadOnly Property StartCommand As ICommand
    Public ReadOnly Property StopCommand As ICommand
    Public ReadOnly Property ResetCommand As ICommand
    Public ReadOnly Property SetTimeCommand As ICommand

    Public Property IsEnabled As Boolean
        Get
            ' The model stores the flag as an integer, and any nonzero value reads as enabled.
            Return _Model.IsEnabled <> 0
        End Get
        Set(value As Boolean)
            _Model.IsEnabled = If(value, 1, 0)
            ' Disabling stops a running countdown, but enabling does not restart it.
            If Not value Then [Stop]()
            NotifyPropertyChanged("IsEnabled")
        End Set
    End Property

    Public Property Hours As Integer
        Get
            Return _Hours
        End Get
        Set(value As Integer)
            _Hours = value
            NotifyPropertyChanged("Hours")
        End Set
    End Property

    Public Property Minutes As Integer
        Get
            Return _Minutes
        End Get
        Set(value As Integer)
            _Minutes = value
            NotifyPropertyChanged("Minutes")
        End Set
    End Property

    Public Property Seconds As Integer
        Get
            Return _Seconds
        End Get
        Set(value As Integer)
            _Seconds = value
            NotifyPropertyChanged("Seconds")
        End Set
    End Property

    Public ReadOnly Property IsRunning As Boolean
        Get
            Return _IsRunning
        End Get
    End Property

    ''' <summary>
    ''' The time left, as h:mm:ss.
    ''' </summary>
    Public ReadOnly Property RemainingTimeText As String
        Get
            ' With 3723 seconds left this gives "1:02:03". The h specifier shows only the hours
            ' within a day, so 25 hours shows as "1:00:00".
            Return TimeSpan.FromSeconds(_RemainingSeconds).ToString("h\:mm\:ss")
        End Get
    End Property

    Private ReadOnly Property TotalSeconds As Integer
        Get
            ' Uses the saved model values, not the edit fields, so 1 h 2 min 3 s gives 3723.
            Return _Model.Hours * 3600 + _Model.Minutes * 60 + _Model.Seconds
        End Get
    End Property

    Private Sub Start()
        ' Once the countdown reaches zero, Start does nothing until Reset or SetTime reloads the
        ' total.
        If Not IsEnabled OrElse _RemainingSeconds <= 0 Then Return
        _IsRunning = True
        _Timer.Start()
        NotifyPropertyChanged("IsRunning")
    End Sub

    Private Sub [Stop]()
        _Timer.Stop()
        _IsRunning = False
        NotifyPropertyChanged("IsRunning")
    End Sub

    Private Sub Reset()
        [Stop]()
        _RemainingSeconds = TotalSeconds
        NotifyPropertyChanged("RemainingTimeText")
    End Sub

    Private Sub SetTime()
        _Model.Hours = _Hours
        _Model.Minutes = _Minutes
        _Model.Seconds = _Seconds
        ' Reset stops any running countdown and reloads the remaining time from the values just
        ' saved, before listeners are told.
        Reset()
        Dim model = _Model
        RaiseEvent CountdownTimeSetEvent(model)
    End Sub

    Private Sub Timer_Tick(sender As Object, e As EventArgs) Handles _Timer.Tick
        ' The timer calls this once per second on the dispatcher thread. The run stops when the
        ' count reaches zero, leaving 0:00:00 shown.
        _RemainingSeconds -= 1
        NotifyPropertyChanged("RemainingTimeText")
        If _RemainingSeconds <= 0 Then [Stop]()
    End Sub
End Class
