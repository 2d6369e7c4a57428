' Shows ten teams placed around a circle and, on each Start, highlights the leading score or
' scores in goldenrod before playing a storyboard from the control's resources. The constructor
' builds the teams first, then loads the storyboard, then makes the control its own binding
' source, so the markup binds straight to these properties. Boolean switches such as ShowTeamList
' and ShowBars set matching Visibility properties. MaxTeamOrdinalToDisplay decides which teams are
' shown and which ones Start ranks. Each failure is rethrown, wrapped with the name of the step
' that failed.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation

''' <summary>
''' Interaction logic for ScoreShooter.xaml
''' </summary>
Public Class ScoreShooter
    Inherits UserControl
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Public so other code can raise notifications for names that are not set through the setters
    ''' below.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _ShowTeamList As Boolean = True
    Public Property ShowTeamList() As Boolean
        Get
            Return _ShowTeamList
        End Get
        Set(ByVal value As Boolean)
            _ShowTeamList = value
            OnPropertyChanged("ShowTeamList")
            ' The setter has already stored the new value, so this check reads it. Setting
            ' TeamListVisibility raises a second, separate notification.
            If ShowTeamList = True Then
                TeamListVisibility = Visibility.Visible
            Else
                TeamListVisibility = Visibility.Collapsed
            End If
        End Set
    End Property

    Private _ShowBars As Boolean = True
    Public Property ShowBars() As Boolean
        Get
            Return _ShowBars
        End Get
        Set(ByVal value As Boolean)
            _ShowBars = value
            OnPropertyChanged("ShowBars")

            If _ShowBars = True Then
                BarVisibility = Visibility.Visible
            Else
                BarVisibility = Visibility.Collapsed
            End If
        End Set
    End Property

    Private _MaxTeamOrdinalToDisplay As Integer = 10
    Public Property MaxTeamOrdinalToDisplay() As Integer
        Get
            Return _MaxTeamOrdinalToDisplay
        End Get
        Set(ByVal value As Integer)
            ' Teams are only walked when the value actually changes. A team whose ordinal is above
            ' the limit is collapsed, so it takes no layout space.
            If _MaxTeamOrdinalToDisplay <> value Then
                _MaxTeamOrdinalToDisplay = value
                OnPropertyChanged("MaxTeamOrdinalToDisplay")

                For Each CurrentTeam In Teams
                    If CurrentTeam.TeamOrdinal > _MaxTeamOrdinalToDisplay Then
                        CurrentTeam.Visibility = Visibility.Collapsed
                    Else
                        CurrentTeam.Visibility = Visibility.Visible
                    End If
                Next
            End If
        End Set
    End Property


    Private _Teams As New BindingList(Of Team)
    Public Property Teams() As BindingList(Of Team)
        Get
            Return _Teams
        End Get
        Set(ByVal value As BindingList(Of Team))
            ' Only the list reference changes here. Visibility for the new teams is not worked out
            ' again against MaxTeamOrdinalToDisplay.
            _Teams = value
            OnPropertyChanged("Teams")
        End Set
    End Property

    ''' <summary>
    ''' Defaults to one second. The setter only stores the value and raises a notification.
    ''' </summary>
    Private _ShooterIncementalDuration As Duration = New Duration(TimeSpan.FromSeconds(1))
    Public Property ShooterIncementalDuration() As Duration
        Get
            Return _ShooterIncementalDuration
        End Get
        Set(ByVal value As Duration)
            _ShooterIncementalDuration = value
            OnPropertyChanged("ShooterIncementalDuration")
        End Set
    End Property

    Private _TeamListVisibility As Visibility = Visibility.Visible
    Public Property TeamListVisibility() As Visibility
        Get
            Return _TeamListVisibility
        End Get
        Set(ByVal value As Visibility)
            _TeamListVisibility = value
            OnPropertyChanged("TeamListVisibility")
        End Set
    End Property

    Private _BarVisibility As Visibility = Visibility.Visible
    Public Property BarVisibility() As Visibility
        Get
            Return _BarVisibility
        End Get
        Set(ByVal value As Visibility)
            _BarVisibility = value
            OnPropertyChanged("BarVisibility")
        End Set
    End Property

    ''' <summary>
    ''' The host's countdown value, bound from its own view model.
    ''' </summary>
    Public Shared ReadOnly TimerValueProperty As DependencyProperty = DependencyProperty.Register("TimerValue", GetType(Integer), GetType(ScoreShooter), New PropertyMetadata(0))
    ''' <summary>
    ''' Plain wrapper around the registered dependency property, which defaults to 0.
    ''' </summary>
    Public Property TimerValue() As Integer
        Get
            Return CInt(GetValue(TimerValueProperty))
        End Get
        Set(ByVal value As Integer)
            SetValue(TimerValueProperty, value)
        End Set
    End Property

    Private ShootingTextStoryboard As Storyboard = New Storyboard
    Private RandomFactor As Integer = 0

    Public Sub New()
        InitializeComponent()
        InitializeControl()
    End Sub

    Public Sub Start()
        Try
            ' Stopping first lets a second call restart the animation after the highlights have
            ' been recomputed.
            ShootingTextStoryboard.Stop()
            ResetTeamsHighlightSolidColorBrush()
            Dim MaxOpponentScore As Integer = 0
            ' Goes through the teams in list order while tracking the highest score seen so far
            ' among displayed teams. For example, scores 3, 5, 5 give team 1 a highlight, then
            ' team 2 clears it and takes it, then team 3 ties and shares it, so teams 2 and 3 end
            ' up goldenrod.
            For Each CurrentTeam In Teams
                If CurrentTeam.TeamOrdinal <= MaxTeamOrdinalToDisplay Then
                    Select Case CurrentTeam.Score
                        Case Is < MaxOpponentScore
                            CurrentTeam.HighlightSolidColorBrush = New SolidColorBrush(Colors.Transparent)
                        Case Is = MaxOpponentScore
                            CurrentTeam.HighlightSolidColorBrush = New SolidColorBrush(Colors.Goldenrod)
                        Case Is > MaxOpponentScore
                            ' A new leader clears every earlier highlight, including any earlier
                            ' ties.
                            ResetTeamsHighlightSolidColorBrush()
                            CurrentTeam.HighlightSolidColorBrush = New SolidColorBrush(Colors.Goldenrod)
                    End Select

                    If CurrentTeam.Score > MaxOpponentScore Then
                        MaxOpponentScore = CInt(CurrentTeam.Score)
                    End If
                Else
                    CurrentTeam.HighlightSolidColorBrush = New SolidColorBrush(Colors.Transparent)
                    ' Teams past the display limit get a random score below the highest displayed
                    ' score seen so far. For example, with a best of 8 and Rnd giving 0.5, the
                    ' score is 4. If no displayed team has come earlier in the list, the score is
                    ' 0.
                    CurrentTeam.Score = Int(MaxOpponentScore * Rnd())
                End If
            Next
            ShootingTextStoryboard.Begin()
        Catch ex As Exception
            HandleException("Start()", ex)
        End Try
    End Sub

    Private Sub HandleException(ByVal TargetMessage As String, ByVal TargetException As Exception)
        ' Wraps the exception instead of swallowing it, so each Try block still lets the error
        ' reach the caller, with the label passed in as the message.
        Throw New Exception(TargetMessage, TargetException)
    End Sub
    Private Sub InitializeControl()
        Try
            ' Teams must exist before the storyboard and bindings are attached.
            InitializeTeams()
            InitializeStoryboards()

            MyScoreShooter.DataContext = Me
        Catch ex As Exception
            HandleException("InitializeControl()", ex)
        End Try
    End Sub

    Private Sub InitializeTeams()
        Try
            Teams.Clear()
            ' The ten teams are spaced 36 degrees apart, a tenth of a circle, starting at 144. For
            ' example, team 3 is centred at 144 + 72 = 216. The left-edge angle of 18 is half of
            ' one 36-degree slot.
            For TeamCounter As Integer = 0 To 9
                Dim NewTeam As New Team
                NewTeam.CenterAngle = 144 + (TeamCounter * 36)
                NewTeam.LeftEdgeAngle = 18
                NewTeam.TeamOrdinal = TeamCounter + 1
                NewTeam.TeamName = "Team " & CStr(TeamCounter + 1)
                ' Teams start hidden and are made visible only when they are within the display
                ' limit. With the default limit of 10, all ten are visible.
                NewTeam.Visibility = Visibility.Hidden
                If NewTeam.TeamOrdinal <= MaxTeamOrdinalToDisplay Then NewTeam.Visibility = Visibility.Visible
                Teams.Add(NewTeam)
            Next
        Catch ex As Exception
            HandleException("InitializeControl()", ex)
        End Try

    End Sub

    Private Sub InitializeStoryboards()
        Try
            ' Replaces the empty storyboard created with the field with the one defined in the
            ' control's resources.
            ShootingTextStoryboard = Me.Resources("ShootingTextStoryboard")
        Catch ex As Exception
            HandleException("InitializeStoryboards()", ex)
        End Try
    End Sub

    Private Sub ResetTeamsHighlightSolidColorBrush()
        Try
            For Each CurrentTeam In Teams
                ' Fresh transparent brushes remove every highlight, including teams past the
                ' display limit.
                CurrentTeam.HighlightSolidColorBrush = New SolidColorBrush(Colors.Transparent)
            Next
        Catch ex As Exception
            HandleException("ResetTeamsHighlightSolidColorBrush()", ex)
        End Try

    End Sub

End Class
