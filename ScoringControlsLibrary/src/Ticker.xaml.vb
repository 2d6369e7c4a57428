' Animates a numeric display towards a final value over a fixed duration. BeginTicking loads a
' millisecond countdown from DurationInSeconds and starts a dispatcher timer. On each 100 ms tick
' the countdown drops by one interval. The tick then either changes CurrentValueAsDouble, by a
' small step or to a random number depending on CounterType, or, once the countdown reaches zero,
' calls EndTicking to show ToValueAsDouble and stop. Each numeric value has a string twin
' formatted with DisplayFormat, refreshed by the numeric setter. Errors are rethrown wrapped with
' a text label.
Imports System.ComponentModel

Public Class Ticker : Implements INotifyPropertyChanged

#Region "--- INotifyPropertyChanged ---"

    Public Event PropertyChanged As PropertyChangedEventHandler _
      Implements INotifyPropertyChanged.PropertyChanged

    Public Overloads Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

#End Region

    Public Enum CounterTypeEnumeration
        Linear
        Random
    End Enum

#Region "--- PROPERTY: FromValueAsDouble ---"

    ' PROPERTY: FromValueAsDouble
    Private _FromValueAsDouble As Double = 0
    Public Property FromValueAsDouble() As Double
        Get
            Return _FromValueAsDouble
        End Get
        Set(ByVal Value As Double)
            _FromValueAsDouble = Value
            OnPropertyChanged("FromValueAsDouble")
            FromValueAsString = FromValueAsDouble.ToString(DisplayFormat)
        End Set
    End Property

#End Region

#Region "--- PROPERTY: ToValueAsDouble ---"

    ' PROPERTY: ToValueAsDouble
    Private _ToValueAsDouble As Double = 0
    Public Property ToValueAsDouble() As Double
        Get
            Return _ToValueAsDouble
        End Get
        Set(ByVal Value As Double)
            _ToValueAsDouble = Value
            OnPropertyChanged("ToValueAsDouble")
            ToValueAsString = ToValueAsDouble.ToString(DisplayFormat)
        End Set
    End Property

#End Region

#Region "--- PROPERTY: CurrentValueAsDouble ---"

    ' PROPERTY: CurrentValueAsDouble
    Private _CurrentValueAsDouble As Double = 0
    Public Property CurrentValueAsDouble() As Double
        Get
            Return _CurrentValueAsDouble
        End Get
        Set(ByVal Value As Double)
            _CurrentValueAsDouble = Value
            OnPropertyChanged("CurrentValueAsDouble")
            CurrentValueAsString = CurrentValueAsDouble.ToString(DisplayFormat)
        End Set
    End Property

#End Region

#Region "--- PROPERTY: CounterType ---"

    ' PROPERTY: CounterType
    Private _CounterType As CounterTypeEnumeration = CounterTypeEnumeration.Random
    Public Property CounterType() As CounterTypeEnumeration
        Get
            Return _CounterType
        End Get
        Set(ByVal Value As CounterTypeEnumeration)
            _CounterType = Value
            OnPropertyChanged("CounterType")
        End Set
    End Property

#End Region

#Region "--- PROPERTY: DisplayFormat ---"

    ' PROPERTY: DisplayFormat
    Private _DisplayFormat As String = "0000"
    Public Property DisplayFormat() As String
        Get
            Return _DisplayFormat
        End Get
        Set(ByVal Value As String)
            _DisplayFormat = Value
            OnPropertyChanged("DisplayFormat")
            ' Only the from and to strings are reformatted here; CurrentValueAsString keeps the
            ' old format until CurrentValueAsDouble is next assigned.
            FromValueAsString = FromValueAsDouble.ToString(DisplayFormat)
            ToValueAsString = ToValueAsDouble.ToString(DisplayFormat)
        End Set
    End Property

#End Region

#Region "--- PROPERTY: DurationInSeconds ---"

    ' PROPERTY: DurationInSeconds
    Private _DurationInSeconds As Integer = 5
    Public Property DurationInSeconds() As Integer
        Get
            Return _DurationInSeconds
        End Get
        Set(ByVal Value As Integer)
            _DurationInSeconds = Value
            OnPropertyChanged("DurationInSeconds")
        End Set
    End Property

#End Region

#Region "--- PROPERTY: FromValueAsString ---"

    ' PROPERTY: FromValueAsString
    Private _FromValueAsString As String = String.Empty
    Public Property FromValueAsString() As String
        Get
            Return _FromValueAsString
        End Get
        Set(ByVal Value As String)
            _FromValueAsString = Value
            OnPropertyChanged("FromValueAsString")
        End Set
    End Property

#End Region

#Region "--- PROPERTY: ToValueAsString ---"

    ' PROPERTY: ToValueAsString
    Private _ToValueAsString As String = String.Empty
    Public Property ToValueAsString() As String
        Get
            Return _ToValueAsString
        End Get
        Set(ByVal Value As String)
            _ToValueAsString = Value
            OnPropertyChanged("ToValueAsString")
        End Set
    End Property

#End Region

#Region "--- PROPERTY: CurrentValueAsString ---"

    ' PROPERTY: CurrentValueAsString
    Private _CurrentValueAsString As String = String.Empty
    Public Property CurrentValueAsString() As String
        Get
            Return _CurrentValueAsString
        End Get
        Set(ByVal Value As String)
            _CurrentValueAsString = Value
            OnPropertyChanged("CurrentValueAsString")
        End Set
    End Property

#End Region

#Region "--- PROPERTY: MasterTimer ---"

    Private WithEvents MasterTimer As Windows.Threading.DispatcherTimer

#End Region

#Region "--- Member Declarations ---"

    Private MyRandom As New Random
    ''' <summary>
    ''' This field is declared without a type, so it holds an Object. It must stay above
    ''' TimerIntervalInMilliseconds, because field initializers run in textual order and the
    ''' interval is computed from it: Int(1000 / 10) = 100 ms.
    ''' </summary>
    Private IntervalsPerSecond = 10
    Private TimerIntervalInMilliseconds As Integer = Int(1000 / IntervalsPerSecond)
    ''' <summary>
    ''' Counts down from DurationInSeconds * 1000 in steps of the timer interval; BeginTicking
    ''' reloads it, so calling BeginTicking again restarts the full duration.
    ''' </summary>
    Private MilliSecondsLeftToCompute As Integer = 0

#End Region

    ''' <summary>
    ''' InitializeComponent must run first, because it builds the XAML elements, including MyTicker,
    ''' that InitializeControl uses.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Insert code required on object creation below this point.
        Me.InitializeControl()

    End Sub

#Region "--- METHOD: BeginTicking ---"

    ''' <summary>
    ''' CurrentValueAsDouble is not reset to FromValueAsDouble here, so Linear mode counts up from
    ''' whatever value is current. A DurationInSeconds of 0 or less ends on the first tick.
    ''' </summary>
    Public Sub BeginTicking()
        Try
            Select Case CounterType
                Case CounterTypeEnumeration.Linear, CounterTypeEnumeration.Random
                    ' Both modes reload the countdown. With 5 seconds and 100 ms ticks,
                    ' ticks 1 to 49 show random values and tick 50 shows the final value.
                    MilliSecondsLeftToCompute = DurationInSeconds * 1000
            End Select
            Me.MasterTimer.Start()
        Catch ex As Exception
            HandleException("BeginTicking()", ex)
        End Try
    End Sub

#End Region

#Region "--- METHOD: EndTicking ---"

    ''' <summary>
    ''' This method is public, so a caller can stop the ticker early; it snaps the display to the
    ''' final value before stopping the timer.
    ''' </summary>
    Public Sub EndTicking()
        Try
            ' When counter runs to 0, this routine is called.
            ' Set the current value to the final value
            CurrentValueAsDouble = ToValueAsDouble
            ' Stop the counter
            Me.MasterTimer.Stop()
        Catch ex As Exception
            HandleException("EndTicking()", ex)
        End Try
    End Sub

#End Region

#Region "--- METHOD: HandleException ---"

    ''' <summary>
    ''' Always throws: the caught exception becomes the inner exception of a new one whose message
    ''' is the given label, so every Catch block here rethrows rather than recovering.
    ''' </summary>
    Private Sub HandleException(ByVal TargetMessage As String, ByVal TargetException As Exception)
        Throw New Exception(TargetMessage, TargetException)
    End Sub

#End Region

#Region "--- METHOD: InitializeControl ---"

    Private Sub InitializeControl()
        Try
            Me.MyTicker.DataContext = Me
            ' Assigning the WithEvents field attaches the Handles MasterTimer.Tick handler. The
            ' timer stays stopped until BeginTicking, and DispatcherTimer raises Tick on the
            ' dispatcher thread, so the handlers can set bound properties directly.
            Me.MasterTimer = New Windows.Threading.DispatcherTimer
            Me.MasterTimer.Interval = New TimeSpan(0, 0, 0, 0, TimerIntervalInMilliseconds)
        Catch ex As Exception
            HandleException("DisplayComputedNumber()", ex)
        End Try
    End Sub

#End Region

#Region "--- COMMAND: MasterTimer.Tick ---"

    Private Sub MasterTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles MasterTimer.Tick
        Try
            ' Because the countdown is reduced before the test, the last update happens with 100
            ' ms still left, and the tick that brings the count to zero or below shows only the
            ' final value.
            MilliSecondsLeftToCompute -= TimerIntervalInMilliseconds
            If MilliSecondsLeftToCompute <= 0 Then
                ' When timer runs out, we need to stop and reset the ticker's current value to the final value
                EndTicking()
            Else
                ' If we are not out of time, continue to update the current value
                UpdateCurrentValue()
            End If
        Catch ex As Exception
            HandleException("DisplayComputedNumber()", ex)
        End Try
    End Sub

#End Region

#Region "--- METHOD: UpdateCurrentValue ---"

    Private Sub UpdateCurrentValue()
        Try
            Select Case CounterType
                ' Adds 0.1 per tick, so over 5 seconds the 49 steps reach about 4.9, which the
                ' default "0000" format rounds to "0005" before EndTicking jumps to
                ' ToValueAsDouble.
                Case CounterTypeEnumeration.Linear
                    ' Simply add an incremental value to make the ticker count up
                    CurrentValueAsDouble += 1 / IntervalsPerSecond
                Case CounterTypeEnumeration.Random
                    ' Next(10000) returns 0 to 9999, which fits the four digits of the default
                    ' DisplayFormat; FromValueAsDouble and ToValueAsDouble play no part in these
                    ' values.
                    CurrentValueAsDouble = MyRandom.Next(10000)
            End Select
        Catch ex As Exception
            HandleException("UpdateCurrentValue()", ex)
        End Try
    End Sub

#End Region

End Class
