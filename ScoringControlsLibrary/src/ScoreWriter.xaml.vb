' A WPF user control that animates team scores being written or erased and highlights the
' top-scoring teams in gold. The constructor builds ten teams, loads five storyboards from the
' control's resources by key, and makes the object its own data context through the element
' MyScoreWriter, so XAML bindings read these properties. Several setters also derive other bound
' values: visibilities, a storyboard speed ratio and the visibility of each team. Start reads the
' scores as they stand when it is called, sets each team's highlight brush, and then begins the
' storyboard pair chosen by ScoreRevealType.
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Public Class ScoreWriter
    Implements INotifyPropertyChanged

#Region " Property Change Events, Enumerations "
    ' Create the handler for when a property changes value and Implement the INotifyPropertyChanged interface for the ScoreWriter object
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises PropertyChanged with the given name, so each setter must pass its property's exact
    ''' name or bindings to that property will not refresh.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Start treats WriteScores and RevealScoreSlowly the same way; only EraseScores takes the
    ''' erasing branch.
    ''' </summary>
    Enum ScoreRevealTypeEnumeration
        WriteScores
        EraseScores
        RevealScoreSlowly
    End Enum
#End Region

#Region " Public Properties "

    Private _ScoreRevealType As ScoreRevealTypeEnumeration = ScoreRevealTypeEnumeration.WriteScores
    Public Property ScoreRevealType As ScoreRevealTypeEnumeration
        Get
            Return _ScoreRevealType
        End Get
        Set(value As ScoreRevealTypeEnumeration)
            _ScoreRevealType = value
            OnPropertyChanged("ScoreRevealType")
        End Set
    End Property

    Private _ShowTeamList As Boolean = True
    Public Property ShowTeamList As Boolean
        Get
            Return _ShowTeamList
        End Get
        Set(value As Boolean)
            ' There is no equality check, so every assignment raises PropertyChanged for
            ' ShowTeamList and then for TeamListVisibility, even when the value is unchanged.
            _ShowTeamList = value
            OnPropertyChanged("ShowTeamList")
            If ShowTeamList = True Then
                TeamListVisibility = Windows.Visibility.Visible
            Else
                TeamListVisibility = Windows.Visibility.Collapsed
            End If
        End Set
    End Property

    Private _ShowBars As Boolean = True
    Public Property ShowBars As Boolean
        Get
            Return _ShowBars
        End Get
        Set(value As Boolean)
            ' Like ShowTeamList, this pushes the flag into a separate Visibility property so XAML
            ' can bind to it directly; false maps to Collapsed, not Hidden.
            _ShowBars = value
            OnPropertyChanged("ShowBars")
            If _ShowBars = True Then
                BarVisibility = Windows.Visibility.Visible
            Else
                BarVisibility = Windows.Visibility.Collapsed
            End If
        End Set
    End Property

    Private _MaxTeamOrdinalToDisplay As Integer = 10
    Public Property MaxTeamOrdinalToDisplay As Integer
        Get
            Return _MaxTeamOrdinalToDisplay
        End Get
        Set(value As Integer)
            ' The derived updates run only when the value actually changes, so assigning the
            ' current value does nothing.
            If _MaxTeamOrdinalToDisplay <> value Then
                _MaxTeamOrdinalToDisplay = value
                OnPropertyChanged("MaxTeamOrdinalToDisplay")
                ' Maps the team count to an animation speed: 7 gives 1.4, 10 gives 2. Values
                ' outside 2 to 10 match no case and leave StoryboardSpeedRatio as it was.
                Select Case MaxTeamOrdinalToDisplay
                    Case 2
                        StoryboardSpeedRatio = 0.5
                    Case 3
                        StoryboardSpeedRatio = 0.6
                    Case 4
                        StoryboardSpeedRatio = 0.8
                    Case 5
                        StoryboardSpeedRatio = 1
                    Case 6
                        StoryboardSpeedRatio = 1.2
                    Case 7
                        StoryboardSpeedRatio = 1.4
                    Case 8
                        StoryboardSpeedRatio = 1.6
                    Case 9
                        StoryboardSpeedRatio = 1.8
                    Case 10
                        StoryboardSpeedRatio = 2
                End Select
                ' Ordinals above the limit are collapsed and the rest are shown; with a limit of
                ' 6, Teams 7 to 10 collapse and Teams 1 to 6 become visible.
                For Each Team As Team In Teams
                    If Team.TeamOrdinal > _MaxTeamOrdinalToDisplay Then
                        Team.Visibility = Windows.Visibility.Collapsed
                    Else
                        Team.Visibility = Windows.Visibility.Visible
                    End If
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' The mapping above runs only in that setter, so this initial 1 stays until
    ''' MaxTeamOrdinalToDisplay is set to a value other than 10.
    ''' </summary>
    Private _StoryboardSpeedRatio As Double = 1
    Public Property StoryboardSpeedRatio As Double
        Get
            Return _StoryboardSpeedRatio
        End Get
        Set(value As Double)
            _StoryboardSpeedRatio = value
            OnPropertyChanged("StoryboardSpeedRatio")
        End Set
    End Property

    ''' <summary>
    ''' The setter swaps in a whole new list; InitializeTeams and the visibility loop both work on
    ''' whichever list is current.
    ''' </summary>
    Private _Teams As New BindingList(Of Team)
    Public Property Teams As BindingList(Of Team)
        Get
            Return _Teams
        End Get
        Set(value As BindingList(Of Team))
            _Teams = value
            OnPropertyChanged("Teams")
        End Set
    End Property

    Private _TeamsErasingParameters As New BindingList(Of TeamErasingParameters)
    Public Property TeamsErasingParameters As BindingList(Of TeamErasingParameters)
        Get
            Return _TeamsErasingParameters
        End Get
        Set(value As BindingList(Of TeamErasingParameters))
            _TeamsErasingParameters = value
            OnPropertyChanged("TeamsErasingParameters")
        End Set
    End Property

    Private _ScoreTextRevealIncrementalDuration As Duration = New Duration(TimeSpan.FromSeconds(0.1))
    Public Property ScoreTextRevealIncrementalDuration As Duration
        Get
            Return _ScoreTextRevealIncrementalDuration
        End Get
        Set(value As Duration)
            _ScoreTextRevealIncrementalDuration = value
            OnPropertyChanged("ScoreTextRevealIncrementalDuration")
        End Set
    End Property

    ''' <summary>
    ''' The TimeSpan is converted implicitly to a KeyTime at 5 seconds.
    ''' </summary>
    Private _HighlightLeadersKeyTime As KeyTime = TimeSpan.FromSeconds(5)
    Public Property HighlightLeadersKeyTime As KeyTime
        Get
            Return _HighlightLeadersKeyTime
        End Get
        Set(value As KeyTime)
            _HighlightLeadersKeyTime = value
            OnPropertyChanged("HighlightLeadersKeyTime")
        End Set
    End Property

    Private _TeamListVisibility As Visibility = Visibility.Visible
    Public Property TeamListVisibility As Visibility
        Get
            Return _TeamListVisibility
        End Get
        Set(value As Visibility)
            _TeamListVisibility = value
            OnPropertyChanged("TeamListVisibility")
        End Set
    End Property

    Private _BarVisibility As Visibility = Visibility.Visible
    Public Property BarVisibility As Visibility
        Get
            Return _BarVisibility
        End Get
        Set(value As Visibility)
            _BarVisibility = value
            OnPropertyChanged("BarVisibility")
        End Set
    End Property
#End Region

#Region " Private Properties "
    ''' <summary>
    ''' These start as empty storyboards, and InitializeStoryboards replaces them with the resource
    ''' instances.
    ''' </summary>
    Private RevealingTextStoryboard As Storyboard = New Storyboard
    Private EraseScoreStoryboards As List(Of Storyboard) = New List(Of Storyboard)
    Private EraseTeam1ScoreStoryboard As Storyboard = New Storyboard
    Private EraseScoresStoryboard As Storyboard = New Storyboard
    Private HighlightHighScoresStoryboard As Storyboard = New Storyboard
    Private HighlightHighScoresEraseStoryboard As Storyboard = New Storyboard

    ' Variables to help with the random number generator
    Private RandomFactor As Integer = 0
#End Region

    ' Dynamic Score Creation Storyboard
    Private DynamicStoryboard As Storyboard

#Region " Private Subs "
    ''' <summary>
    ''' InitializeComponent must run first, because InitializeControl reads Me.Resources and
    ''' MyScoreWriter, which the XAML creates.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponents() call.
        InitializeControl()
    End Sub

    Public Sub Start()
        ' Determine which team has the highest score and highlight those teams' tiles with gold background
        ' Determined by iteratively calculating the HighestScore = Team.Score as we start with 0 and end with the highest score
        Try
            ' Clearing every brush first means only the teams reached in this pass are gold. For
            ' displayed scores 3, 5, 5, 2 in list order: 3 beats 0 and turns gold; 5 beats 3, so
            ' all brushes are reset and that team turns gold; the second 5 ties and turns gold; 2
            ' becomes transparent. The result is the two teams with 5. If every score is 0, each
            ' displayed team ties the initial 0 and turns gold.
            ResetTeamsHighlightSolidColorBrush()
            Dim HighestScore As Integer = 0
            For Each CurrentTeam As Team In Teams
                If CurrentTeam.TeamOrdinal <= MaxTeamOrdinalToDisplay Then
                    Select Case CurrentTeam.Score
                        Case Is < HighestScore
                            CurrentTeam.HighlightSolidColorBrush = New SolidColorBrush(Colors.Transparent)
                        Case Is = HighestScore
                            CurrentTeam.HighlightSolidColorBrush = New SolidColorBrush(Colors.Gold)
                            CurrentTeam.HighlightSolidColorBrush.Opacity = 1
                        Case Is > HighestScore
                            ResetTeamsHighlightSolidColorBrush()
                            CurrentTeam.HighlightSolidColorBrush = New SolidColorBrush(Colors.Gold)
                            CurrentTeam.HighlightSolidColorBrush.Opacity = 1
                    End Select
                    ' HighestScore is updated after the Select, so the next team is compared with
                    ' the best score seen so far.
                    If CurrentTeam.Score > HighestScore Then HighestScore = CurrentTeam.Score
                Else
                    CurrentTeam.HighlightSolidColorBrush = New SolidColorBrush(Colors.Transparent)
                    ' A team beyond the display limit gets a random score from 0 up to, but not
                    ' including, the highest score found so far. Int floors Rnd's value in [0,1);
                    ' for example, 40 × 0.73 gives 29. Teams are built in ordinal order, so by
                    ' this point the displayed teams have normally been counted.
                    CurrentTeam.Score = Int(HighestScore * Rnd())
                End If
            Next

            ' Play the selected storyboard
            Select Case ScoreRevealType
                Case ScoreWriter.ScoreRevealTypeEnumeration.WriteScores, ScoreWriter.ScoreRevealTypeEnumeration.RevealScoreSlowly
                    ' Stop the RevealingTextStoryboard to reset the timeline just in case it had already completed
                    RevealingTextStoryboard.Stop()
                    ' Only one sprite grid is visible at a time. Hidden keeps its layout space,
                    ' unlike Collapsed.
                    WritingSpriteGrid.Visibility = Windows.Visibility.Visible
                    ErasingSpriteGrid.Visibility = Windows.Visibility.Hidden
                    ' The reveal and highlight storyboards begin together, so their timings are
                    ' relative to the same moment.
                    RevealingTextStoryboard.Begin()
                    HighlightHighScoresStoryboard.Begin()
                Case ScoreWriter.ScoreRevealTypeEnumeration.EraseScores
                    ' Stop the EraseTeam1ScoreStoryboard to reset the timeline just in case it had already completed
                    EraseTeam1ScoreStoryboard.Stop()
                    ErasingSpriteGrid.Visibility = Windows.Visibility.Visible
                    WritingSpriteGrid.Visibility = Windows.Visibility.Hidden
                    ' This branch begins only the Team1 erase storyboard and the erase highlight
                    ' storyboard.
                    EraseTeam1ScoreStoryboard.Begin()
                    HighlightHighScoresEraseStoryboard.Begin()
            End Select
        Catch ex As Exception
            HandleException("Start()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' This always throws, so none of the Catch blocks swallow errors. Each layer wraps the inner
    ''' exception under its own label; a failure in InitializeTeams reaches the caller wrapped
    ''' twice, both times labelled "InitializeControl()".
    ''' </summary>
    Private Sub HandleException(ByVal TargetMessage As String, ByVal TargetException As Exception)
        Throw New Exception(TargetMessage, TargetException)
    End Sub

    Private Sub InitializeControl()
        ' This code will run when the control is initially launched and will contain functions to Initialize the control

        Try
            ' Initialize the Teams BindingList
            InitializeTeams()

            ' Initialize Storyboards for the Control
            InitializeStoryboards()

            ' Connect the Scorewriter object to the Resources subobject
            MyScoreWriter.DataContext = Me

        Catch ex As Exception
            HandleException("InitializeControl()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Ten teams are created whatever the display limit is; the limit only sets their visibility.
    ''' </summary>
    Private Sub InitializeTeams()
        ' This Sub initializes the Teams() BindingList data structure containing objects representing competing teams
        Try
            Teams.Clear()

            Dim TeamInList As Team
            For i = 0 To 9
                TeamInList = New Team
                ' The teams are spaced 360/10 = 36 degrees apart, starting at 144: Team 1 is at
                ' 144, Team 2 at 180 and Team 10 at 468. The 18-degree left edge is half of that
                ' spacing.
                TeamInList.CenterAngle = 144 + i * 36
                TeamInList.LeftEdgeAngle = 18
                TeamInList.TeamOrdinal = i + 1
                TeamInList.TeamName = "Team " & i + 1
                ' Teams beyond the limit start Hidden here, whereas the MaxTeamOrdinalToDisplay
                ' setter collapses them.
                TeamInList.Visibility = Windows.Visibility.Hidden
                If TeamInList.TeamOrdinal <= MaxTeamOrdinalToDisplay Then
                    TeamInList.Visibility = Windows.Visibility.Visible
                End If
                Teams.Add(TeamInList)
            Next
        Catch ex As Exception
            HandleException("InitializeControl()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each resource is looked up by key and assigned to a Storyboard field. A resource of another
    ''' type makes the conversion throw, and that error is rethrown wrapped by HandleException.
    ''' </summary>
    Private Sub InitializeStoryboards()
        ' This Sub initializes storyboards dealing with scores being written/erased from the display
        Try
            ' SCORE WRITING STORYBOARDS
            RevealingTextStoryboard = Me.Resources("RevealingTextStoryboard")
            ' SCORE ERASING STORYBOARD
            EraseScoresStoryboard = Me.Resources("EraseScoresStoryboard")
            EraseTeam1ScoreStoryboard = Me.Resources("EraseTeam1ScoreStoryboard")
            ' SCORE LEADER HIGHLIGHTING STORYBOARD
            HighlightHighScoresStoryboard = Me.Resources("HighlightHighScoresStoryboard")
            HighlightHighScoresEraseStoryboard = Me.Resources("HighlightHighScoresEraseStoryboard")
        Catch ex As Exception
            HandleException("InitializeStoryboards()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Start calls this before its scan and again each time a new highest score appears, which
    ''' drops earlier leaders' gold. Each call assigns a new brush object rather than changing the
    ''' existing one.
    ''' </summary>
    Private Sub ResetTeamsHighlightSolidColorBrush()
        ' This function resets all teams SolidColorBrush to transparent
        ' We do this before the Highlighting Storyboard should begin so that specific Teams can be 'highlighted' accordingly
        Try
            For Each SearchTeam As Team In Teams
                SearchTeam.HighlightSolidColorBrush = New SolidColorBrush(Colors.Transparent)
            Next
        Catch ex As Exception
            HandleException("ResetTeamsHighlightSolidColorBrush()", ex)
        End Try
    End Sub
#End Region

End Class
