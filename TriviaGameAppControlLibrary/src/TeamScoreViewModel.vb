' Holds one team's score state for data binding in a WPF view, and each setter stores its value
' and raises PropertyChanged. Setting Score fans out: it formats the value into the Shuffler,
' passes it unrounded to the Ticker, and rebuilds ScoreValueToDisplay using
' NumberOfDecimalPlacesToDisplay. Setting that decimal count in turn picks the Ticker's
' DisplayFormat. ShowBar switches the bar and the two score-text visibilities as a set. Set the
' decimal count before Score, because the display text is only rebuilt when Score changes.
Imports ScoringControlsLibrary
''' <summary>
''' Every setter follows the same pattern, storing the field first and then raising PropertyChanged,
''' so a handler that reads the property sees the new value.
''' </summary>
Public Class TeamScoreViewModel
    Implements System.ComponentModel.INotifyPropertyChanged
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Public so outside code can raise a notification too; the string is used as given, and the
    ''' setters pass NameOf so the names stay in step with renames.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

#Region "  Properties "
    Private _Score As Double
    Public Property Score As Double
        Get
            Return _Score
        End Get
        Set(value As Double)
            _Score = value
            ' The notification goes out before Shuffler, Ticker and ScoreValueToDisplay are
            ' updated, so a handler for Score still sees the previous display text.
            Me.OnPropertyChanged(NameOf(Score))

            ' The format pads to five digits and rounds off any fraction: 42.6 becomes "00043",
            ' and 123456 keeps all six digits.
            Me.Shuffler.Value = _Score.ToString("00000")

            ' The Ticker gets the unrounded value; how many decimals it shows comes from its
            ' DisplayFormat, which NumberOfDecimalPlacesToDisplay sets.
            Me.Ticker.ToValueAsDouble = _Score

            ' With 2 decimals a score of 7.456 shows "7.46"; any count other than 1 or 2,
            ' negatives included, falls back to whole numbers, so 7.6 shows "8".
            Select Case Me.NumberOfDecimalPlacesToDisplay
                Case Is = 0
                    Me.ScoreValueToDisplay = Me.Score.ToString("0")
                Case Is = 1
                    Me.ScoreValueToDisplay = Me.Score.ToString("0.0")
                Case Is = 2
                    Me.ScoreValueToDisplay = Me.Score.ToString("0.00")
                Case Else
                    Me.ScoreValueToDisplay = Me.Score.ToString("0")
            End Select
        End Set
    End Property
    Private _NumberOfDecimalPlacesToDisplay As Integer = 0
    Public Property NumberOfDecimalPlacesToDisplay As Integer
        Get
            Return _NumberOfDecimalPlacesToDisplay
        End Get
        Set(value As Integer)
            _NumberOfDecimalPlacesToDisplay = value
            Me.OnPropertyChanged(NameOf(NumberOfDecimalPlacesToDisplay))

            ' Only the Ticker format changes here; ScoreValueToDisplay keeps its old text until
            ' Score is next set. With 1, a value of 12.34 renders as "0012.3".
            Select Case _NumberOfDecimalPlacesToDisplay
                Case Is = 1
                    Me.Ticker.DisplayFormat = "0000.0"
                Case Is = 2
                    Me.Ticker.DisplayFormat = "0000.00"
                Case Else
                    Me.Ticker.DisplayFormat = "0000"
            End Select
        End Set
    End Property
    ''' <summary>
    ''' The fields start as False and Collapsed without running this setter, so all three
    ''' visibilities stay Collapsed until ShowBar is first assigned.
    ''' </summary>
    Private _ShowBar As Boolean = False
    Public Property ShowBar As Boolean
        Get
            Return _ShowBar
        End Get
        Set(value As Boolean)
            _ShowBar = value
            Me.OnPropertyChanged(NameOf(ShowBar))
            ' After any assignment the total-score and last-score texts are always in opposite
            ' states, and the bar follows the total-score text.
            If _ShowBar Then
                Me.BarVisibility = System.Windows.Visibility.Visible
                Me.TotalScoreTextVisibility = System.Windows.Visibility.Visible
                Me.LastScoreTextVisibility = System.Windows.Visibility.Collapsed
            Else
                Me.BarVisibility = System.Windows.Visibility.Collapsed
                Me.TotalScoreTextVisibility = System.Windows.Visibility.Collapsed
                Me.LastScoreTextVisibility = System.Windows.Visibility.Visible
            End If
        End Set
    End Property
    Private _TeamName As String = String.Empty
    Public Property TeamName As String
        Get
            Return _TeamName
        End Get
        Set(value As String)
            _TeamName = value
            Me.OnPropertyChanged(NameOf(TeamName))
        End Set
    End Property
    Private _Ticker As New Ticker
    Public Property Ticker As Ticker
        Get
            Return _Ticker
        End Get
        Set(value As Ticker)
            ' A replacement Ticker does not get the current DisplayFormat or score; those reach it
            ' only when NumberOfDecimalPlacesToDisplay or Score is next set.
            _Ticker = value
            Me.OnPropertyChanged(NameOf(Ticker))
        End Set
    End Property
    Private _Shuffler As New Shuffler
    Public Property Shuffler As Shuffler
        Get
            Return _Shuffler
        End Get
        Set(value As Shuffler)
            ' Likewise, a replacement Shuffler keeps its own Value until Score is next set.
            _Shuffler = value
            Me.OnPropertyChanged(NameOf(Shuffler))
        End Set
    End Property
    ''' <summary>
    ''' Starts as "0" and is only recomputed by the Score setter.
    ''' </summary>
    Private _ScoreValueToDisplay As String = "0"
    Public Property ScoreValueToDisplay As String
        Get
            Return _ScoreValueToDisplay
        End Get
        Set(value As String)
            _ScoreValueToDisplay = value
            Me.OnPropertyChanged(NameOf(ScoreValueToDisplay))
        End Set
    End Property
    Private _LastScoreTextVisibility As System.Windows.Visibility = System.Windows.Visibility.Collapsed
    Public Property LastScoreTextVisibility As System.Windows.Visibility
        Get
            Return _LastScoreTextVisibility
        End Get
        Set(value As System.Windows.Visibility)
            _LastScoreTextVisibility = value
            Me.OnPropertyChanged(NameOf(LastScoreTextVisibility))
        End Set
    End Property
    Private _TotalScoreTextVisibility As System.Windows.Visibility = System.Windows.Visibility.Collapsed
    Public Property TotalScoreTextVisibility As System.Windows.Visibility
        Get
            Return _TotalScoreTextVisibility
        End Get
        Set(value As System.Windows.Visibility)
            _TotalScoreTextVisibility = value
            Me.OnPropertyChanged(NameOf(TotalScoreTextVisibility))
        End Set
    End Property
    Private _TextForeground As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Goldenrod)
    Public Property TextForeground As System.Windows.Media.SolidColorBrush
        Get
            Return _TextForeground
        End Get
        Set(value As System.Windows.Media.SolidColorBrush)
            _TextForeground = value
            Me.OnPropertyChanged(NameOf(TextForeground))
        End Set
    End Property
    Private _BarVisibility As System.Windows.Visibility = System.Windows.Visibility.Collapsed
    Public Property BarVisibility As System.Windows.Visibility
        Get
            Return _BarVisibility
        End Get
        Set(value As System.Windows.Visibility)
            _BarVisibility = value
            Me.OnPropertyChanged(NameOf(BarVisibility))
        End Set
    End Property
    ''' <summary>
    ''' The three waypoint widths are stored as given; nothing in this class computes, clamps or
    ''' orders them.
    ''' </summary>
    Private _ScoreBarWidthAnimationWayPoint1 As Double
    Public Property ScoreBarWidthAnimationWayPoint1 As Double
        Get
            Return _ScoreBarWidthAnimationWayPoint1
        End Get
        Set(value As Double)
            _ScoreBarWidthAnimationWayPoint1 = value
            Me.OnPropertyChanged(NameOf(ScoreBarWidthAnimationWayPoint1))
        End Set
    End Property
    Private _ScoreBarWidthAnimationWayPoint2 As Double
    Public Property ScoreBarWidthAnimationWayPoint2 As Double
        Get
            Return _ScoreBarWidthAnimationWayPoint2
        End Get
        Set(value As Double)
            _ScoreBarWidthAnimationWayPoint2 = value
            Me.OnPropertyChanged(NameOf(ScoreBarWidthAnimationWayPoint2))
        End Set
    End Property
    Private _ScoreBarWidthAnimationWayPoint3 As Double
    Public Property ScoreBarWidthAnimationWayPoint3 As Double
        Get
            Return _ScoreBarWidthAnimationWayPoint3
        End Get
        Set(value As Double)
            _ScoreBarWidthAnimationWayPoint3 = value
            Me.OnPropertyChanged(NameOf(ScoreBarWidthAnimationWayPoint3))
        End Set
    End Property
    Private _ActiveScoresRevealingSoundSource As String = String.Empty
    Public Property ActiveScoresRevealingSoundSource As String
        Get
            Return _ActiveScoresRevealingSoundSource
        End Get
        Set(value As String)
            _ActiveScoresRevealingSoundSource = value
            Me.OnPropertyChanged(NameOf(ActiveScoresRevealingSoundSource))
        End Set
    End Property
    Private _ScoresRevealingDuration As New System.TimeSpan(0, 0, 0)
    Public Property ScoresRevealingDuration As System.TimeSpan
        Get
            If _ScoresRevealingDuration = Nothing Then
                _ScoresRevealingDuration = New System.TimeSpan(0, 0, 0)
            End If
            Return _ScoresRevealingDuration
        End Get
        Set(value As System.TimeSpan)
            _ScoresRevealingDuration = value
            Me.OnPropertyChanged(NameOf(ScoresRevealingDuration))
        End Set
    End Property
#End Region

#Region "  Constructors & Destructors "
    Private MyHelper As New Helper
#End Region

End Class
