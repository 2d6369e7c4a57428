' Holds the display state for one team's score row and keeps a Ticker from ScoringControlsLibrary
' in step with it. Setting Score stores the value, hands it to the Ticker as its target and
' rebuilds the ScoreValueToDisplay text using the current decimal-place setting, so
' NumberOfDecimalPlacesToDisplay has to be set before Score for the text to match. Setting ShowBar
' switches between the bar-and-total layout and the last-score layout and restarts the Ticker.
' Every setter raises PropertyChanged with its own name, and the derived properties raise their
' own events when the setters assign them.
Imports System.ComponentModel
Imports System.Windows
Imports ScoringControlsLibrary

Public Class TeamScoreViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raises PropertyChanged without checking whether the value actually changed, so assigning an
    ''' unchanged value in any setter still notifies bindings.
    ''' </summary>
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _Score As Double
    Public Property Score As Double
        Get
            Return _Score
        End Get
        Set(ByVal TargetValue As Double)
            ' The Ticker target and the display text are refreshed on every assignment, even when
            ' the value is the same as before.
            _Score = TargetValue
            OnPropertyChanged(NameOf(Score))
            Ticker.ToValueAsDouble = _Score
            ' Reads the decimal-place setting at the moment Score is set, and changing
            ' NumberOfDecimalPlacesToDisplay afterwards updates only the Ticker format, not this
            ' text. For 12.46, a setting of 0 gives "12", 1 gives "12.5" and 2 gives "12.46". Any
            ' other count falls back to the whole-number format.
            Select Case Me.NumberOfDecimalPlacesToDisplay
                Case 0
                    Me.ScoreValueToDisplay = Score.ToString("0")
                Case 1
                    Me.ScoreValueToDisplay = Score.ToString("0.0")
                Case 2
                    Me.ScoreValueToDisplay = Score.ToString("0.00")
                Case Else
                    Me.ScoreValueToDisplay = Score.ToString("0")
            End Select
        End Set
    End Property

    Private _NumberOfDecimalPlacesToDisplay As Integer = 0
    Public Property NumberOfDecimalPlacesToDisplay As Integer
        Get
            Return _NumberOfDecimalPlacesToDisplay
        End Get
        Set(ByVal value As Integer)
            _NumberOfDecimalPlacesToDisplay = value
            OnPropertyChanged(NameOf(NumberOfDecimalPlacesToDisplay))
            ' Pads the Ticker format to at least four integer digits. With 0 places a value of 7
            ' shows as "0007", and with 2 places it shows as "0007.00". Settings other than 1 or 2
            ' use the whole-number format.
            Select Case _NumberOfDecimalPlacesToDisplay
                Case Is = 0
                    Ticker.DisplayFormat = "0000"
                Case Is = 1
                    Ticker.DisplayFormat = "0000.0"
                Case Is = 2
                    Ticker.DisplayFormat = "0000.00"
                Case Else
                    Ticker.DisplayFormat = "0000"
            End Select
        End Set
    End Property

    Private _ShowBar As Boolean = False
    Public Property ShowBar As Boolean
        Get
            Return _ShowBar
        End Get
        Set(ByVal TargetValue As Boolean)
            _ShowBar = TargetValue
            OnPropertyChanged(NameOf(ShowBar))
            ' The two layouts exclude each other: with the bar, the total-score text shows and the
            ' last-score text collapses, and without the bar it is the reverse.
            If _ShowBar = True Then
                BarVisibility = Visibility.Visible
                TotalScoreTextVisibility = Visibility.Visible
                LastScoreTextVisibility = Visibility.Collapsed
            Else
                BarVisibility = Visibility.Collapsed
                TotalScoreTextVisibility = Visibility.Collapsed
                LastScoreTextVisibility = Visibility.Visible
            End If
            ' Runs on both branches and on every assignment, so each set of ShowBar restarts the
            ' Ticker over four seconds toward whatever target Score last gave it.
            Ticker.DurationInSeconds = 4
            Ticker.BeginTicking()
        End Set
    End Property

    Private _TeamName As String = String.Empty
    Public Property TeamName As String
        Get
            Return _TeamName
        End Get
        Set(TargetValue As String)
            _TeamName = TargetValue
            OnPropertyChanged(NameOf(TeamName))
        End Set
    End Property

    ''' <summary>
    ''' Created along with the view model, so the Score, NumberOfDecimalPlacesToDisplay and ShowBar
    ''' setters have an instance to drive from the start. Replacing it through the Ticker property
    ''' makes later setters drive the new instance, while the old one keeps whatever state it had.
    ''' </summary>
    Private _Ticker As New Ticker
    Public Property Ticker As Ticker
        Get
            Return _Ticker
        End Get
        Set(ByVal TargetValue As Ticker)
            _Ticker = TargetValue
            OnPropertyChanged(NameOf(Ticker))
        End Set
    End Property

    ''' <summary>
    ''' Starts as "0" so the bound text has a value before Score is first set.
    ''' </summary>
    Private _ScoreValueToDisplay As String = "0"
    Public Property ScoreValueToDisplay As String
        Get
            Return _ScoreValueToDisplay
        End Get
        Set(ByVal TargetValue As String)
            _ScoreValueToDisplay = TargetValue
            OnPropertyChanged(NameOf(ScoreValueToDisplay))
        End Set
    End Property

    Private _LastScoreTextVisibility As Visibility = Visibility.Collapsed
    Public Property LastScoreTextVisibility As Visibility
        Get
            Return _LastScoreTextVisibility
        End Get
        Set(value As Visibility)
            _LastScoreTextVisibility = value
            OnPropertyChanged(NameOf(LastScoreTextVisibility))
        End Set
    End Property

    Private _TotalScoreTextVisibility As Visibility = Visibility.Collapsed
    Public Property TotalScoreTextVisibility As Visibility
        Get
            Return _TotalScoreTextVisibility
        End Get
        Set(value As Visibility)
            _TotalScoreTextVisibility = value
            OnPropertyChanged(NameOf(TotalScoreTextVisibility))
        End Set
    End Property

    ''' <summary>
    ''' Default colour until TeamScoresViewModel.LoadTeamScoreViewModels assigns DarkGoldenrod for
    ''' the top score or Gray for any other score.
    ''' </summary>
    Private _TextForeground As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Goldenrod)
    Public Property TextForeground As System.Windows.Media.SolidColorBrush
        Get
            Return _TextForeground
        End Get
        Set(TargetValue As System.Windows.Media.SolidColorBrush)
            _TextForeground = TargetValue
            OnPropertyChanged(NameOf(TextForeground))
        End Set
    End Property

    Private _BarVisibility As Visibility = Visibility.Collapsed
    Public Property BarVisibility As Visibility
        Get
            Return _BarVisibility
        End Get
        Set(TargetValue As Visibility)
            _BarVisibility = TargetValue
            OnPropertyChanged(NameOf(BarVisibility))
        End Set
    End Property

    ''' <summary>
    ''' The three waypoints are bar widths in pixels that LoadTeamScoreViewModels fills in as
    ''' successive stages of the row's width animation, each capped at a larger share of the full
    ''' width.
    ''' </summary>
    Private _ScoreBarWidthAnimationWayPoint1 As Double
    Public Property ScoreBarWidthAnimationWayPoint1 As Double
        Get
            Return _ScoreBarWidthAnimationWayPoint1
        End Get
        Set(TargetValue As Double)
            _ScoreBarWidthAnimationWayPoint1 = TargetValue
            OnPropertyChanged(NameOf(ScoreBarWidthAnimationWayPoint1))
        End Set
    End Property

    Private _ScoreBarWidthAnimationWayPoint2 As Double
    Public Property ScoreBarWidthAnimationWayPoint2 As Double
        Get
            Return _ScoreBarWidthAnimationWayPoint2
        End Get
        Set(TargetValue As Double)
            _ScoreBarWidthAnimationWayPoint2 = TargetValue
            OnPropertyChanged(NameOf(ScoreBarWidthAnimationWayPoint2))
        End Set
    End Property

    Private _ScoreBarWidthAnimationWayPoint3 As Double
    Public Property ScoreBarWidthAnimationWayPoint3 As Double
        Get
            Return _ScoreBarWidthAnimationWayPoint3
        End Get
        Set(TargetValue As Double)
            _ScoreBarWidthAnimationWayPoint3 = TargetValue
            OnPropertyChanged(NameOf(ScoreBarWidthAnimationWayPoint3))
        End Set
    End Property

    Private _ActiveScoresRevealingSoundSource As String = String.Empty
    Public Property ActiveScoresRevealingSoundSource As String
        Get
            Return _ActiveScoresRevealingSoundSource
        End Get
        Set(TargetValue As String)
            _ActiveScoresRevealingSoundSource = TargetValue
            OnPropertyChanged(NameOf(ActiveScoresRevealingSoundSource))
        End Set
    End Property

    Private _ScoresRevealingDuration As New TimeSpan(0, 0, 0)
    Public Property ScoresRevealingDuration As TimeSpan
        Get
            If _ScoresRevealingDuration = Nothing Then _ScoresRevealingDuration = New TimeSpan(0, 0, 0)
            Return _ScoresRevealingDuration
        End Get
        Set(TargetValue As TimeSpan)
            _ScoresRevealingDuration = TargetValue
            OnPropertyChanged(NameOf(ScoresRevealingDuration))
        End Set
    End Property

    Private MyHelper As New Helper

End Class
