' Shows up to ten team rows, marks the displayed teams holding the top score in gold, and prepares
' per-team animation values for three storyboards taken from the control's resources. Settings and
' animation parameters are change-notifying properties, and the control becomes the DataContext of
' MyScoreEraser so those values reach whatever is bound beneath it. The constructor builds the ten
' teams and fetches the storyboards. Start then computes highlights, turns the unhighlighted
' ordinals into shuffled slot positions, offsets and blur start times, and only afterwards
' restarts the storyboards. Every failure is rethrown wrapped with the failing method's name.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media.Animation

Public Class ScoreEraser
Implements INotifyPropertyChanged

    ''' <summary>
    ''' Raises PropertyChanged for the given name; each property setter calls it,
    ''' MaxTeamOrdinalToDisplay only on an actual change. With no subscribers, VB's RaiseEvent does
    ''' nothing. The name passed must match the property name exactly or bound targets will not
    ''' refresh.
    ''' </summary>
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))

    End Sub
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "PROPERTIES"
    ''' <summary>
    ''' Highest team ordinal that counts as shown; it defaults to 10, the number of teams
    ''' InitializeTeams creates. It decides row heights, the speed ratio, which teams are ranked for
    ''' highlighting, and the overall time span computed in SetEraseTeamParameters.
    ''' </summary>
    Private _MaxTeamOrdinalToDisplay As Integer = 10
    Public Property MaxTeamOrdinalToDisplay As Integer
        Get
            Return _MaxTeamOrdinalToDisplay
        End Get
        Set(value As Integer)
            ' Only a real change notifies and rebuilds the rows, so assigning the same number
            ' again leaves row heights and StoryboardSpeedRatio untouched. The Team Visibility
            ' flags set in InitializeTeams are not revisited here; only the grid rows follow the
            ' new limit.
            If Not _MaxTeamOrdinalToDisplay = value Then
                _MaxTeamOrdinalToDisplay = value
                OnPropertyChanged("MaxTeamOrdinalToDisplay")
                SetViewForNumberOfTeamsToBeDisplayed()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Holds the Team objects in ordinal order, so Teams(i) has TeamOrdinal i + 1 after
    ''' InitializeTeams. Replacing the list through the setter notifies but does not rebuild or
    ''' renumber it, while the erase code works only with ordinals 1 to 10.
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

    ''' <summary>
    ''' Set by SetViewForNumberOfTeamsToBeDisplayed from the team count. It is 0.5 for one or two
    ''' teams, 0.6 for three, 0.8 for four and 1 for five, then rises 0.2 per extra team up to 2 for
    ''' ten.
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
    ''' Length of the whole sequence; Start sets it to one second per displayed team plus one. Its
    ''' initial 5 seconds also seeds HighlightLeadersKeyTime, but the neutral-return begin time
    ''' starts at its own 9 seconds, because field initializers do not go through this setter.
    ''' </summary>
    Private _OverAllTimeSpan As TimeSpan = New TimeSpan(0, 0, 5)
    Public Property OverAllTimeSpan As TimeSpan
        Get
            Return _OverAllTimeSpan
        End Get
        Set(value As TimeSpan)
            _OverAllTimeSpan = value
            OnPropertyChanged("OverAllTimeSpan")

            ' Setting the span derives two values, both two seconds before its end. For 11 seconds
            ' (ten teams) the highlight key time and the neutral-return begin time become 9
            ' seconds; for 3 seconds (two teams) they become 1 second. A span under two seconds
            ' gives a negative offset, which KeyTime.FromTimeSpan rejects with an exception.
            Dim OverallTimeSpanMilliseconds As New TimeSpan(value.Ticks)
            HighlightLeadersKeyTime = KeyTime.FromTimeSpan(OverallTimeSpanMilliseconds.Subtract(New TimeSpan(0, 0, 2)))
            BeginTimeForRestToNeutralPositionStoryboard = OverallTimeSpanMilliseconds.Subtract(New TimeSpan(0, 0, 2))

        End Set
    End Property

    ''' <summary>
    ''' Begin offset published for the storyboard that returns to the neutral position. The
    ''' OverAllTimeSpan setter keeps it in step, so a value set directly is replaced on the next
    ''' Start.
    ''' </summary>
    Private _BeginTimeForRestToNeutralPositionStoryboard As TimeSpan = New TimeSpan(0, 0, 9)
    Public Property BeginTimeForRestToNeutralPositionStoryboard As TimeSpan
        Get
            Return _BeginTimeForRestToNeutralPositionStoryboard
        End Get
        Set(value As TimeSpan)
            _BeginTimeForRestToNeutralPositionStoryboard = value
            OnPropertyChanged("BeginTimeForRestToNeutralPositionStoryboard")
        End Set
    End Property

    ''' <summary>
    ''' Field initializers run in declaration order, so OverAllTimeSpan already returns its 5-second
    ''' default here. The key time therefore starts at 5 seconds, not the 3 seconds the setter would
    ''' derive from that span.
    ''' </summary>
    Private _HighlightLeadersKeyTime As KeyTime = KeyTime.FromTimeSpan(OverAllTimeSpan)
    Public Property HighlightLeadersKeyTime As KeyTime
        Get
            Return _HighlightLeadersKeyTime
        End Get
        Set(value As KeyTime)
            _HighlightLeadersKeyTime = value
            OnPropertyChanged("HighlightLeadersKeyTime")
        End Set
    End Property

    ''' <summary>
    ''' Horizontal resting offset. The EraseTeam X fields below are initialized from it, which works
    ''' only because this field is declared, and so initialized, before them. SetEraseTeamParameters
    ''' also gives it to every slot that has no team to erase.
    ''' </summary>
    Private _NeutralPositionTranslateTransformX As Double = 48
    Public Property NeutralPositionTranslateTransformX As Double
        Get
            Return _NeutralPositionTranslateTransformX
        End Get
        Set(value As Double)
            _NeutralPositionTranslateTransformX = value
            OnPropertyChanged("NeutralPositionTranslateTransformX")
        End Set
    End Property
    ''' <summary>
    ''' Vertical resting offset, recomputed on each Start from the first row's ActualHeight and the
    ''' team count. It fills index 0 of the position table, so empty erase slots park there. For one
    ''' team, or counts outside 2 to 10, it keeps its previous value, initially 0.
    ''' </summary>
    Private _NeutralPositionTranslateTransformY As Double = 0
    Public Property NeutralPositionTranslateTransformY As Double
        Get
            Return _NeutralPositionTranslateTransformY
        End Get
        Set(value As Double)
            _NeutralPositionTranslateTransformY = value
            OnPropertyChanged("NeutralPositionTranslateTransformY")
        End Set
    End Property

    ''' <summary>
    ''' Horizontal offset given to each erase slot that carries a real team ordinal, in place of the
    ''' neutral 48.
    ''' </summary>
    Private _FarRightPositionTranslateTransformX As Double = 140
    Public Property FarRightPositionTranslateTransformX As Double
        Get
            Return _FarRightPositionTranslateTransformX
        End Get
        Set(value As Double)
            _FarRightPositionTranslateTransformX = value
            OnPropertyChanged("FarRightPositionTranslateTransformX")
        End Set
    End Property

    ''' <summary>
    ''' Vertical offsets of the ten erase slots A to J. The letters are positions in the shuffled
    ''' order, not team ordinals, so slot A lands on the row of whichever team was drawn first. Each
    ''' offset is the top of that team's row, or NeutralPositionTranslateTransformY for an empty
    ''' slot.
    ''' </summary>
    Private _EraseTeamATranslateTransformY As Double = 0
    Public Property EraseTeamATranslateTransformY As Double
        Get
            Return _EraseTeamATranslateTransformY
        End Get
        Set(value As Double)
            _EraseTeamATranslateTransformY = value
            OnPropertyChanged("EraseTeamATranslateTransformY")
        End Set
    End Property
    Private _EraseTeamBTranslateTransformY As Double = 0
    Public Property EraseTeamBTranslateTransformY As Double
        Get
            Return _EraseTeamBTranslateTransformY
        End Get
        Set(value As Double)
            _EraseTeamBTranslateTransformY = value
            OnPropertyChanged("EraseTeamBTranslateTransformY")
        End Set
    End Property
    Private _EraseTeamCTranslateTransformY As Double = 0
    Public Property EraseTeamCTranslateTransformY As Double
        Get
            Return _EraseTeamCTranslateTransformY
        End Get
        Set(value As Double)
            _EraseTeamCTranslateTransformY = value
            OnPropertyChanged("EraseTeamCTranslateTransformY")
        End Set
    End Property
    Private _EraseTeamDTranslateTransformY As Double = 0
    Public Property EraseTeamDTranslateTransformY As Double
        Get
            Return _EraseTeamDTranslateTransformY
        End Get
        Set(value As Double)
            _EraseTeamDTranslateTransformY = value
            OnPropertyChanged("EraseTeamDTranslateTransformY")
        End Set
    End Property
    Private _EraseTeamETranslateTransformY As Double = 0
    Public Property EraseTeamETranslateTransformY As Double
        Get
            Return _EraseTeamETranslateTransformY
        End Get
        Set(value As Double)
            _EraseTeamETranslateTransformY = value
            OnPropertyChanged("EraseTeamETranslateTransformY")
        End Set
    End Property
    Private _EraseTeamFTranslateTransformY As Double = 0
    Public Property EraseTeamFTranslateTransformY As Double
        Get
            Return _EraseTeamFTranslateTransformY
        End Get
        Set(value As Double)
            _EraseTeamFTranslateTransformY = value
            OnPropertyChanged("EraseTeamFTranslateTransformY")
        End Set
    End Property
    Private _EraseTeamGTranslateTransformY As Double = 0
    Public Property EraseTeamGTranslateTransformY As Double
        Get
            Return _EraseTeamGTranslateTransformY
        End Get
        Set(value As Double)
            _EraseTeamGTranslateTransformY = value
            OnPropertyChanged("EraseTeamGTranslateTransformY")
        End Set
    End Property
    Private _EraseTeamHTranslateTransformY As Double = 0
    Public Property EraseTeamHTranslateTransformY As Double
        Get
            Return _EraseTeamHTranslateTransformY
        End Get
        Set(value As Double)
            _EraseTeamHTranslateTransformY = value
            OnPropertyChanged("EraseTeamHTranslateTransformY")
        End Set
    End Property
    Private _EraseTeamITranslateTransformY As Double = 0
    Public Property EraseTeamITranslateTransformY As Double
        Get
            Return _EraseTeamITranslateTransformY
        End Get
        Set(value As Double)
            _EraseTeamITranslateTransformY = value
            OnPropertyChanged("EraseTeamITranslateTransformY")
        End Set
    End Property
    Private _EraseTeamJTranslateTransformY As Double = 0
    Public Property EraseTeamJTranslateTransformY As Double
        Get
            Return _EraseTeamJTranslateTransformY
        End Get
        Set(value As Double)
            _EraseTeamJTranslateTransformY = value
            OnPropertyChanged("EraseTeamJTranslateTransformY")
        End Set
    End Property

    ''' <summary>
    ''' Horizontal offsets of the same ten slots, starting at the neutral 48. SetEraseTeamParameters
    ''' moves a slot to FarRightPositionTranslateTransformX only when the slot holds a team ordinal.
    ''' </summary>
    Private _EraseTeamATranslateTransformX As Double = NeutralPositionTranslateTransformX
    Public Property EraseTeamATranslateTransformX As Double
        Get
            Return _EraseTeamATranslateTransformX
        End Get
        Set(value As Double)
            _EraseTeamATranslateTransformX = value
            OnPropertyChanged("EraseTeamATranslateTransformX")
        End Set
    End Property
    Private _EraseTeamBTranslateTransformX As Double = NeutralPositionTranslateTransformX
    Public Property EraseTeamBTranslateTransformX As Double
        Get
            Return _EraseTeamBTranslateTransformX
        End Get
        Set(value As Double)
            _EraseTeamBTranslateTransformX = value
            OnPropertyChanged("EraseTeamBTranslateTransformX")
        End Set
    End Property
    Private _EraseTeamCTranslateTransformX As Double = NeutralPositionTranslateTransformX
    Public Property EraseTeamCTranslateTransformX As Double
        Get
            Return _EraseTeamCTranslateTransformX
        End Get
        Set(value As Double)
            _EraseTeamCTranslateTransformX = value
            OnPropertyChanged("EraseTeamCTranslateTransformX")
        End Set
    End Property
    Private _EraseTeamDTranslateTransformX As Double = NeutralPositionTranslateTransformX
    Public Property EraseTeamDTranslateTransformX As Double
        Get
            Return _EraseTeamDTranslateTransformX
        End Get
        Set(value As Double)
            _EraseTeamDTranslateTransformX = value
            OnPropertyChanged("EraseTeamDTranslateTransformX")
        End Set
    End Property
    Private _EraseTeamETranslateTransformX As Double = NeutralPositionTranslateTransformX
    Public Property EraseTeamETranslateTransformX As Double
        Get
            Return _EraseTeamETranslateTransformX
        End Get
        Set(value As Double)
            _EraseTeamETranslateTransformX = value
            OnPropertyChanged("EraseTeamETranslateTransformX")
        End Set
    End Property
    Private _EraseTeamFTranslateTransformX As Double = NeutralPositionTranslateTransformX
    Public Property EraseTeamFTranslateTransformX As Double
        Get
            Return _EraseTeamFTranslateTransformX
        End Get
        Set(value As Double)
            _EraseTeamFTranslateTransformX = value
            OnPropertyChanged("EraseTeamFTranslateTransformX")
        End Set
    End Property
    Private _EraseTeamGTranslateTransformX As Double = NeutralPositionTranslateTransformX
    Public Property EraseTeamGTranslateTransformX As Double
        Get
            Return _EraseTeamGTranslateTransformX
        End Get
        Set(value As Double)
            _EraseTeamGTranslateTransformX = value
            OnPropertyChanged("EraseTeamGTranslateTransformX")
        End Set
    End Property
    Private _EraseTeamHTranslateTransformX As Double = NeutralPositionTranslateTransformX
    Public Property EraseTeamHTranslateTransformX As Double
        Get
            Return _EraseTeamHTranslateTransformX
        End Get
        Set(value As Double)
            _EraseTeamHTranslateTransformX = value
            OnPropertyChanged("EraseTeamHTranslateTransformX")
        End Set
    End Property
    Private _EraseTeamITranslateTransformX As Double = NeutralPositionTranslateTransformX
    Public Property EraseTeamITranslateTransformX As Double
        Get
            Return _EraseTeamITranslateTransformX
        End Get
        Set(value As Double)
            _EraseTeamITranslateTransformX = value
            OnPropertyChanged("EraseTeamITranslateTransformX")
        End Set
    End Property
    Private _EraseTeamJTranslateTransformX As Double = NeutralPositionTranslateTransformX
    Public Property EraseTeamJTranslateTransformX As Double
        Get
            Return _EraseTeamJTranslateTransformX
        End Get
        Set(value As Double)
            _EraseTeamJTranslateTransformX = value
            OnPropertyChanged("EraseTeamJTranslateTransformX")
        End Set
    End Property

    ''' <summary>
    ''' Blur start times indexed by team ordinal, unlike the lettered slots. A team drawn into slot
    ''' s starts blurring s - 1 seconds in, and a team not being erased gets 60 seconds. All start
    ''' at zero until the first Start.
    ''' </summary>
    Private _Team1BlurBeginTime As TimeSpan = New TimeSpan(0, 0, 0)
    Public Property Team1BlurBeginTime As TimeSpan
        Get

            Return _Team1BlurBeginTime
        End Get
        Set(value As TimeSpan)
            _Team1BlurBeginTime = value
            OnPropertyChanged("Team1BlurBeginTime")
        End Set
    End Property
    Private _Team2BlurBeginTime As TimeSpan = New TimeSpan(0, 0, 0)
    Public Property Team2BlurBeginTime As TimeSpan
        Get

            Return _Team2BlurBeginTime
        End Get
        Set(value As TimeSpan)
            _Team2BlurBeginTime = value
            OnPropertyChanged("Team2BlurBeginTime")
        End Set
    End Property
    Private _Team3BlurBeginTime As TimeSpan = New TimeSpan(0, 0, 0)
    Public Property Team3BlurBeginTime As TimeSpan
        Get

            Return _Team3BlurBeginTime
        End Get
        Set(value As TimeSpan)
            _Team3BlurBeginTime = value
            OnPropertyChanged("Team3BlurBeginTime")
        End Set
    End Property
    Private _Team4BlurBeginTime As TimeSpan = New TimeSpan(0, 0, 0)
    Public Property Team4BlurBeginTime As TimeSpan
        Get

            Return _Team4BlurBeginTime
        End Get
        Set(value As TimeSpan)
            _Team4BlurBeginTime = value
            OnPropertyChanged("Team4BlurBeginTime")
        End Set
    End Property

    Private _Team5BlurBeginTime As TimeSpan = New TimeSpan(0, 0, 0)
    Public Property Team5BlurBeginTime As TimeSpan
        Get

            Return _Team5BlurBeginTime
        End Get
        Set(value As TimeSpan)
            _Team5BlurBeginTime = value
            OnPropertyChanged("Team5BlurBeginTime")
        End Set
    End Property
    Private _Team6BlurBeginTime As TimeSpan = New TimeSpan(0, 0, 0)
    Public Property Team6BlurBeginTime As TimeSpan
        Get

            Return _Team6BlurBeginTime
        End Get
        Set(value As TimeSpan)
            _Team6BlurBeginTime = value
            OnPropertyChanged("Team6BlurBeginTime")
        End Set
    End Property
    Private _Team7BlurBeginTime As TimeSpan = New TimeSpan(0, 0, 0)
    Public Property Team7BlurBeginTime As TimeSpan
        Get

            Return _Team7BlurBeginTime
        End Get
        Set(value As TimeSpan)
            _Team7BlurBeginTime = value
            OnPropertyChanged("Team7BlurBeginTime")
        End Set
    End Property
    Private _Team8BlurBeginTime As TimeSpan = New TimeSpan(0, 0, 0)
    Public Property Team8BlurBeginTime As TimeSpan
        Get

            Return _Team8BlurBeginTime
        End Get
        Set(value As TimeSpan)
            _Team8BlurBeginTime = value
            OnPropertyChanged("Team8BlurBeginTime")
        End Set
    End Property

    Private _Team9BlurBeginTime As TimeSpan = New TimeSpan(0, 0, 0)
    Public Property Team9BlurBeginTime As TimeSpan
        Get

            Return _Team9BlurBeginTime
        End Get
        Set(value As TimeSpan)
            _Team9BlurBeginTime = value
            OnPropertyChanged("Team9BlurBeginTime")
        End Set
    End Property
    Private _Team10BlurBeginTime As TimeSpan = New TimeSpan(0, 0, 0)
    Public Property Team10BlurBeginTime As TimeSpan
        Get

            Return _Team10BlurBeginTime
        End Get
        Set(value As TimeSpan)
            _Team10BlurBeginTime = value
            OnPropertyChanged("Team10BlurBeginTime")
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Placeholders until InitializeStoryboards replaces them with the storyboards stored in
    ''' Resources under the same names.
    ''' </summary>
    Private HighlightWinnersStoryboard As Storyboard = New Storyboard
    Private EraseTeamsStoryboard As Storyboard = New Storyboard

    Private BlurTeamsStoryboard As Storyboard = New Storyboard


    ''' <summary>
    ''' The component must be initialized first, because InitializeControl reads Resources and named
    ''' row and element fields that InitializeComponent sets up.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitializeControl()
    End Sub

    ''' <summary>
    ''' Runs one pass. Highlights come first because their result, the ordinals of displayed teams
    ''' left unhighlighted, is what SetEraseTeamParameters lays out. The storyboards begin only
    ''' after every parameter is set, and calling Start again recomputes everything and restarts the
    ''' animations.
    ''' </summary>
    Public Sub Start()
        Try
            SetEraseTeamParameters(SetHighlightsOnTeamsWithHighestScores())

            'Start the storyboards.
            HighlightWinnersStoryboard.Stop()
            ' Stopping before Begin makes each storyboard restart from its beginning even if a
            ' previous pass is still running. The three are started back to back in this order.
            HighlightWinnersStoryboard.Begin()
            BlurTeamsStoryboard.Stop()
            BlurTeamsStoryboard.Begin()
            EraseTeamsStoryboard.Stop()
            EraseTeamsStoryboard.Begin()
        Catch ex As Exception
            HandleException("Start()", ex)
        End Try


    End Sub

    ''' <summary>
    ''' Overwrites the names and scores of the first three teams, giving team 2 the top score of
    ''' 500. It needs Teams to hold at least three entries.
    ''' </summary>
    Private Sub TEST_InjectTeamTestData()
        Teams(0).TeamName = "ABC"
        Teams(0).Score = 10
        Teams(1).TeamName = "We Are The Champions!"
        Teams(1).Score = 500
        Teams(2).TeamName = "Team Name 3"
        Teams(2).Score = 124

    End Sub


    ''' <summary>
    ''' Always throws, wrapping the caught exception as InnerException under a message naming the
    ''' failing method, so no Catch in this class swallows an error. Nested calls stack the
    ''' wrappers: a failure in SetEraseTeamParameters reaches the caller as "Start()" wrapping
    ''' "SetEraseTeamParameters()" wrapping the original.
    ''' </summary>
    Private Sub HandleException(ByVal TargetMessage As String, ByVal TargetException As Exception)
        Throw New Exception(TargetMessage, TargetException)
    End Sub
    ''' <summary>
    ''' Teams and storyboards are prepared before the DataContext is assigned, so bindings under
    ''' MyScoreEraser first resolve against a filled Teams list.
    ''' </summary>
    Private Sub InitializeControl()
        Try
            InitializeTeams()
            InitializeStoryboards()

            MyScoreEraser.DataContext = Me

        Catch ex As Exception
            HandleException("InitializeControl()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clearing first keeps repeated calls from adding a second set. Exactly ten teams are always
    ''' created, regardless of the display limit.
    ''' </summary>
    Private Sub InitializeTeams()
        Try
            Teams.Clear()
            Dim Teami As Team
            Dim TeamIndex As Integer
            For TeamIndex = 0 To 9
                Teami = New Team()
                ' Center angles step by 36 degrees from 144, giving 144, 180 and so on up to 468
                ' for team 10. Every team gets the same left edge value of 18.
                Teami.CenterAngle = 144 + (TeamIndex * 36)
                Teami.LeftEdgeAngle = 18
                Teami.TeamOrdinal = TeamIndex + 1
                Teami.TeamName = "Sample Team " & TeamIndex + 1
                ' Visibility is decided once, here, from the limit in force during construction.
                ' That limit is still its default of 10, so all ten teams start Visible, and later
                ' limit changes alter only row heights.
                Teami.Visibility = Visibility.Hidden
                If Teami.TeamOrdinal <= Me.MaxTeamOrdinalToDisplay Then
                    Teami.Visibility = Visibility.Visible
                End If
                Teams.Add(Teami)
            Next


        Catch ex As Exception
            HandleException("InitializeControl()", ex)
        End Try

    End Sub

    Private Sub InitializeStoryboards()
        Try
            ' A missing key makes the resource lookup return Nothing, which CType passes through
            ' without error. The failure would then surface as a null reference when Start calls
            ' Stop.
            HighlightWinnersStoryboard = CType(Me.Resources("HighlightWinnersStoryboard"), Storyboard)
            EraseTeamsStoryboard = CType(Me.Resources("EraseTeamsStoryboard"), Storyboard)

            BlurTeamsStoryboard = CType(Me.Resources("BlurTeamsStoryboard"), Storyboard)
        Catch ex As Exception
            HandleException("InitializeStoryboards()", ex)
        End Try


    End Sub

    ''' <summary>
    ''' Gives every team, displayed or not, a new transparent brush. The highlighting loop relies on
    ''' this to clear earlier gold when a higher score turns up.
    ''' </summary>
    Private Sub ResetTeamsHighlightSolidColorBrush()
        Try
            For Each Teami As Team In Teams
                Teami.HighlightSolidColorBrush = New Media.SolidColorBrush(Media.Colors.Transparent)
            Next

        Catch ex As Exception
            HandleException("ResetTeamsHighlightSolidColorBrush()", ex)
        End Try


    End Sub

    ''' <summary>
    ''' Returns the ordinals of displayed teams left without gold, in ordinal order. A running
    ''' maximum starts at 0 and teams are visited in list order: a lower score goes transparent, an
    ''' equal one goes gold, and a higher one clears all brushes and then goes gold. With scores 10,
    ''' 500, 124, 500, team 1 turns gold, team 2 clears it, team 3 stays transparent and team 4
    ''' ties. Teams 2 and 4 end highlighted, and 1 and 3 are returned.
    ''' </summary>
    Private Function SetHighlightsOnTeamsWithHighestScores() As List(Of Integer)
        Dim UnHighlightedTeamsOrdinals As New List(Of Integer)
        Try
            ResetTeamsHighlightSolidColorBrush()
            ' Starting at 0 means a first team with a negative score stays transparent. Displayed
            ' teams scoring exactly 0 before anything higher appears tie and turn gold, so if
            ' every displayed score is 0, all are gold and the returned list is empty.
            Dim TeamScoreMax As Integer = 0
            For Each Teami As Team In Teams
                If Teami.TeamOrdinal <= MaxTeamOrdinalToDisplay Then
                    Select Case Teami.Score
                        Case Is < TeamScoreMax
                            Teami.HighlightSolidColorBrush = New Media.SolidColorBrush(Media.Colors.Transparent)
                        Case Is = TeamScoreMax
                            Teami.HighlightSolidColorBrush = New Media.SolidColorBrush(Media.Colors.Gold)
                            'for lack of better opacity test to 2 to see if it opae color is readable on spotlight
                            Teami.HighlightSolidColorBrush.Opacity = 1
                        Case Is > TeamScoreMax
                            ' Clearing all brushes before marking this team drops every earlier
                            ' tie. As a result, only teams equal to the final maximum keep gold.
                            ResetTeamsHighlightSolidColorBrush()
                            Teami.HighlightSolidColorBrush = New Media.SolidColorBrush(Media.Colors.Gold)
                            'for lack of better opacity test to 2 to see if it opae color is readable on spotlight
                            Teami.HighlightSolidColorBrush.Opacity = 1
                    End Select
                    If Teami.Score > TeamScoreMax Then
                        TeamScoreMax = Teami.Score
                    End If
                    ' Debug.Print output appears only in builds where DEBUG is defined.
                    Debug.Print("Ordinal:" & Teami.TeamOrdinal & " Team Max: " & TeamScoreMax & " Team Score: " & Teami.Score)
                Else
                    'this Team is not decided and should not be considered yet as they will be revealed aon the scoregrid later
                    Teami.HighlightSolidColorBrush = New Media.SolidColorBrush(Media.Colors.Transparent)

                    'NOTE: the proper way would be to calculate the actual new height and gather the top 4
                    'then any with the max not the proper way that I am doing below

                    'AND SHOULD NOT CHANGE THE SCORES!!!!!!

                    Teami.Score = Int(TeamScoreMax * Rnd())
                End If

            Next
            'NOTE: Current I should have my highlights handled 
            'NOW get a list of teams whose color is Colors.Transparent to see which are not ment to be highlighted
            'Need to pass this list of indexes for teams who are not highlighted to those which will be erased
            'so that user do not accidentlly see yet for sure which teams were highlighted duringscoring.
            For Each Teami As Team In Teams
                ' Only displayed teams can be returned, and a team counts as unhighlighted purely
                ' because its brush color is Transparent.
                If Teami.TeamOrdinal <= MaxTeamOrdinalToDisplay Then
                    If Teami.HighlightSolidColorBrush.Color = Media.Colors.Transparent Then
                        UnHighlightedTeamsOrdinals.Add(Teami.TeamOrdinal)
                    End If
                End If
            Next
        Catch ex As Exception
            HandleException("SetHighlightsOnTeamsWithHighestScores()", ex)
        End Try

        ' HandleException throws on any failure, so this return is reached only after both loops
        ' complete.
        Return UnHighlightedTeamsOrdinals
    End Function
    ''' <summary>
    ''' Collapses all ten rows to zero height, then reopens rows 1 up to the limit. The checks are
    ''' cumulative, so the last one satisfied sets StoryboardSpeedRatio. For a limit of 7, rows 1 to
    ''' 7 open and the ratio ends at 1.4. A limit of 0 or less leaves every row collapsed and the
    ''' ratio unchanged, and anything above 10 behaves as 10.
    ''' </summary>
    Private Sub SetViewForNumberOfTeamsToBeDisplayed()
        Try
            'based on MaxTeamOrdinalToDisplay either show or hide the appropriate rows
            'Turn off ALL the rows
            Team1RowDefinition.Height = New GridLength(0)
            Team2RowDefinition.Height = New GridLength(0)
            Team3RowDefinition.Height = New GridLength(0)
            Team4RowDefinition.Height = New GridLength(0)
            Team5RowDefinition.Height = New GridLength(0)
            Team6RowDefinition.Height = New GridLength(0)
            Team7RowDefinition.Height = New GridLength(0)
            Team8RowDefinition.Height = New GridLength(0)
            Team9RowDefinition.Height = New GridLength(0)
            Team10RowDefinition.Height = New GridLength(0)

            'NOTE WHEN THE STATIC AS COMPARED to PARAMETER RULES EXCEPTIONS BELOW
            'EraseTeam_TranslateTransformY NEEDS TO BE SET SO CHECK THOSE VALUES
            'TOTHEpose assigning values to them

            'This code here only supports the display of a minimum of 5 teams.  I assume this should be handled elsewhere so the display of any teams lower than 5
            'should result in the display of 5 teams.  Of course the erase timespans should be adjusted as well.  Maybe 25% of the overall time is the new timespan
            'This should be handled in the root logic of the time needing for the score eraser to display
            'will be handlded in the permanent home of the scorer..

            'Start with the lowest number so the no more than needed values will be assigned
            'to the translate transformY parameters
            If MaxTeamOrdinalToDisplay >= 1 Then
                ' Each reopened row is one star unit, so the open rows share the available height
                ' equally.
                Team1RowDefinition.Height = New GridLength(1, GridUnitType.Star)
                StoryboardSpeedRatio = 0.5
            End If
            If MaxTeamOrdinalToDisplay >= 2 Then
                Team2RowDefinition.Height = New GridLength(1, GridUnitType.Star)
                StoryboardSpeedRatio = 0.5
            End If
            If MaxTeamOrdinalToDisplay >= 3 Then
                Team3RowDefinition.Height = New GridLength(1, GridUnitType.Star)
                StoryboardSpeedRatio = 0.6

            End If
            If MaxTeamOrdinalToDisplay >= 4 Then
                Team4RowDefinition.Height = New GridLength(1, GridUnitType.Star)
                StoryboardSpeedRatio = 0.8

            End If
            If MaxTeamOrdinalToDisplay >= 5 Then
                Team5RowDefinition.Height = New GridLength(1, GridUnitType.Star)
                StoryboardSpeedRatio = 1
            End If
            If MaxTeamOrdinalToDisplay >= 6 Then
                Team6RowDefinition.Height = New GridLength(1, GridUnitType.Star)
                StoryboardSpeedRatio = 1.2
            End If
            If MaxTeamOrdinalToDisplay >= 7 Then
                Team7RowDefinition.Height = New GridLength(1, GridUnitType.Star)
                StoryboardSpeedRatio = 1.4
            End If
            If MaxTeamOrdinalToDisplay >= 8 Then
                Team8RowDefinition.Height = New GridLength(1, GridUnitType.Star)
                StoryboardSpeedRatio = 1.6
            End If
            If MaxTeamOrdinalToDisplay >= 9 Then
                Team9RowDefinition.Height = New GridLength(1, GridUnitType.Star)
                StoryboardSpeedRatio = 1.8
            End If
            If MaxTeamOrdinalToDisplay >= 10 Then
                Team10RowDefinition.Height = New GridLength(1, GridUnitType.Star)
                StoryboardSpeedRatio = 2
            End If

        Catch ex As Exception
            HandleException("SetViewForNomberOfTeamsToBeDisplayed()", ex)
        End Try


    End Sub
    ''' <summary>
    ''' Turns the list of ordinals to erase into animation values. The shuffled list is copied into
    ''' slots 1 to 10, with 0 marking an empty slot. Each slot's Y becomes the top of that team's
    ''' row and its X the far-right offset. Each team's blur starts at its slot number minus one, in
    ''' seconds.
    ''' </summary>
    Private Sub SetEraseTeamParameters(ByVal OrdinalsForTeamsToBeErased As List(Of Integer))
        Try

            ' Both arrays hold twelve entries, indexes 0 to 11. VerticalPositiosn uses index 0 for
            ' the resting Y and 1 to 10 for rows. TeamOrdinalsToBeErased uses slots 1 to 10 and
            ' leaves index 0 at 0, so ordinal lookups never match it.
            Dim VerticalPositiosn(11) As Double
            Dim TeamOrdinalsToBeErased(11) As Integer

            ' One second per displayed team plus one: 11 seconds for ten teams, after which the
            ' OverAllTimeSpan setter moves the dependent times to 9 seconds.
            OverAllTimeSpan = TimeSpan.FromSeconds(MaxTeamOrdinalToDisplay + 1)
            ' RandomizedOrdinals always returns ten entries on success, which the copy loop below
            ' needs, since it reads positions 0 to 9.
            Dim NewTeamOrdinals As List(Of Integer) = RandomizedOrdinals(OrdinalsForTeamsToBeErased)

            For RandomSort = 1 To 10
                TeamOrdinalsToBeErased(RandomSort) = NewTeamOrdinals.Item(RandomSort - 1)
            Next

            'THIS IS WHERE THE EARAER FLASH NEEDS TO CHANGE TO COVER ANY VEDIO KEY-SEQUENCE FROM SEETING(BEY-ORDINAL)
            Select Case MaxTeamOrdinalToDisplay
                'AVOID 0
                Case 2
                    ' Resting Y is a multiple of the first row's height: 10 rows' worth for 2 to 8
                    ' teams, 10.5 for 9 and 11.8 for 10. With rows 40 units high, ten teams give
                    ' 472. A limit of 1, or one outside 2 to 10, matches no case and keeps the
                    ' previous value.
                    NeutralPositionTranslateTransformY = Team1RowDefinition.ActualHeight * 10

                Case 3
                    NeutralPositionTranslateTransformY = Team1RowDefinition.ActualHeight * 10
                Case 4
                    NeutralPositionTranslateTransformY = Team1RowDefinition.ActualHeight * 10
                Case 5
                    NeutralPositionTranslateTransformY = Team1RowDefinition.ActualHeight * 10
                Case 6
                    NeutralPositionTranslateTransformY = Team1RowDefinition.ActualHeight * 10
                Case 7
                    NeutralPositionTranslateTransformY = Team1RowDefinition.ActualHeight * 10
                Case 8
                    NeutralPositionTranslateTransformY = Team1RowDefinition.ActualHeight * 10
                Case 9
                    NeutralPositionTranslateTransformY = Team1RowDefinition.ActualHeight * 10.5
                Case 10
                    NeutralPositionTranslateTransformY = Team1RowDefinition.ActualHeight * 11.8

            End Select
            ' Index 0 takes the resting Y, so any slot whose ordinal is the 0 placeholder parks
            ' there.
            VerticalPositiosn(0) = NeutralPositionTranslateTransformY
            For RowIndex As Integer = 1 To 10
                ' Shown rows share the star height equally, so the first row's height stands for
                ' all of them, and row r starts r - 1 row heights down. With 40-unit rows, ordinal
                ' 1 maps to 0 and ordinal 3 to 80. ActualHeight stays 0 until layout has run, so a
                ' Start before the control is measured puts every slot, and the resting Y, at 0.
                VerticalPositiosn(RowIndex) = Team1RowDefinition.ActualHeight * (RowIndex - 1)
            Next

            ' Slot A takes the row of the first drawn ordinal, slot B the second, and so on. For
            ' drawn ordinals 7, 2, 0 and onward, slot A goes to row 7 (six row heights down), B to
            ' row 2, and C onward to the resting Y.
            EraseTeamATranslateTransformY = VerticalPositiosn(TeamOrdinalsToBeErased(1))
            EraseTeamBTranslateTransformY = VerticalPositiosn(TeamOrdinalsToBeErased(2))
            EraseTeamCTranslateTransformY = VerticalPositiosn(TeamOrdinalsToBeErased(3))
            EraseTeamDTranslateTransformY = VerticalPositiosn(TeamOrdinalsToBeErased(4))
            EraseTeamETranslateTransformY = VerticalPositiosn(TeamOrdinalsToBeErased(5))
            EraseTeamFTranslateTransformY = VerticalPositiosn(TeamOrdinalsToBeErased(6))
            EraseTeamGTranslateTransformY = VerticalPositiosn(TeamOrdinalsToBeErased(7))
            EraseTeamHTranslateTransformY = VerticalPositiosn(TeamOrdinalsToBeErased(8))
            EraseTeamITranslateTransformY = VerticalPositiosn(TeamOrdinalsToBeErased(9))
            EraseTeamJTranslateTransformY = VerticalPositiosn(TeamOrdinalsToBeErased(10))

            'place wherever but will only show up if meets erase blur criteria
            EraseTeamATranslateTransformX = NeutralPositionTranslateTransformX
            EraseTeamBTranslateTransformX = NeutralPositionTranslateTransformX
            EraseTeamCTranslateTransformX = NeutralPositionTranslateTransformX
            EraseTeamDTranslateTransformX = NeutralPositionTranslateTransformX
            EraseTeamETranslateTransformX = NeutralPositionTranslateTransformX
            EraseTeamFTranslateTransformX = NeutralPositionTranslateTransformX
            EraseTeamGTranslateTransformX = NeutralPositionTranslateTransformX
            EraseTeamHTranslateTransformX = NeutralPositionTranslateTransformX
            EraseTeamITranslateTransformX = NeutralPositionTranslateTransformX
            EraseTeamJTranslateTransformX = NeutralPositionTranslateTransformX


            ' Slots holding a real ordinal move to the far-right offset, 140 by default, while
            ' placeholder slots stay at the neutral 48.
            If TeamOrdinalsToBeErased(1) = 0 Then
                EraseTeamATranslateTransformX = NeutralPositionTranslateTransformX
            Else
                EraseTeamATranslateTransformX = FarRightPositionTranslateTransformX
            End If
            If TeamOrdinalsToBeErased(2) = 0 Then
                EraseTeamBTranslateTransformX = NeutralPositionTranslateTransformX
            Else
                EraseTeamBTranslateTransformX = FarRightPositionTranslateTransformX
            End If
            If TeamOrdinalsToBeErased(3) = 0 Then
                EraseTeamCTranslateTransformX = NeutralPositionTranslateTransformX
            Else
                EraseTeamCTranslateTransformX = FarRightPositionTranslateTransformX
            End If
            If TeamOrdinalsToBeErased(4) = 0 Then
                EraseTeamDTranslateTransformX = NeutralPositionTranslateTransformX
            Else
                EraseTeamDTranslateTransformX = FarRightPositionTranslateTransformX
            End If
            If TeamOrdinalsToBeErased(5) = 0 Then
                EraseTeamETranslateTransformX = NeutralPositionTranslateTransformX
            Else
                EraseTeamETranslateTransformX = FarRightPositionTranslateTransformX
            End If
            If TeamOrdinalsToBeErased(6) = 0 Then
                EraseTeamFTranslateTransformX = NeutralPositionTranslateTransformX
            Else
                EraseTeamFTranslateTransformX = FarRightPositionTranslateTransformX
            End If
            If TeamOrdinalsToBeErased(7) = 0 Then
                EraseTeamGTranslateTransformX = NeutralPositionTranslateTransformX
            Else
                EraseTeamGTranslateTransformX = FarRightPositionTranslateTransformX
            End If
            If TeamOrdinalsToBeErased(8) = 0 Then
                EraseTeamHTranslateTransformX = NeutralPositionTranslateTransformX
            Else
                EraseTeamHTranslateTransformX = FarRightPositionTranslateTransformX
            End If
            If TeamOrdinalsToBeErased(9) = 0 Then
                EraseTeamITranslateTransformX = NeutralPositionTranslateTransformX
            Else
                EraseTeamITranslateTransformX = FarRightPositionTranslateTransformX
            End If
            If TeamOrdinalsToBeErased(10) = 0 Then
                EraseTeamJTranslateTransformX = NeutralPositionTranslateTransformX
            Else
                EraseTeamJTranslateTransformX = FarRightPositionTranslateTransformX
            End If

            Dim TeamIndex As Integer = 1
            ' Array.IndexOf returns the team's slot number, or -1 if the team is absent. Index 0
            ' always holds 0 and never matches an ordinal, so a result above 0 means the team is
            ' being erased. Team 1 in slot 1 blurs at 0 seconds and in slot 4 at 3 seconds; a team
            ' in no slot gets 60 seconds.
            If Array.IndexOf(TeamOrdinalsToBeErased, TeamIndex) > 0 Then
                Team1BlurBeginTime = TimeSpan.FromSeconds(Array.IndexOf(TeamOrdinalsToBeErased, TeamIndex) - 1)
            Else
                Team1BlurBeginTime = TimeSpan.FromSeconds(60)
            End If

            TeamIndex = 2
            If Array.IndexOf(TeamOrdinalsToBeErased, TeamIndex) > 0 Then
                Team2BlurBeginTime = TimeSpan.FromSeconds(Array.IndexOf(TeamOrdinalsToBeErased, TeamIndex) - 1)
            Else
                Team2BlurBeginTime = TimeSpan.FromSeconds(60)
            End If
            TeamIndex = 3
            If Array.IndexOf(TeamOrdinalsToBeErased, TeamIndex) > 0 Then
                Team3BlurBeginTime = TimeSpan.FromSeconds(Array.IndexOf(TeamOrdinalsToBeErased, TeamIndex) - 1)
            Else
                Team3BlurBeginTime = TimeSpan.FromSeconds(60)
            End If
            TeamIndex = 4
            If Array.IndexOf(TeamOrdinalsToBeErased, TeamIndex) > 0 Then
                Team4BlurBeginTime = TimeSpan.FromSeconds(Array.IndexOf(TeamOrdinalsToBeErased, TeamIndex) - 1)
            Else
                Team4BlurBeginTime = TimeSpan.FromSeconds(60)
            End If
            TeamIndex = 5
            If Array.IndexOf(TeamOrdinalsToBeErased, TeamIndex) > 0 Then
                Team5BlurBeginTime = TimeSpan.FromSeconds(Array.IndexOf(TeamOrdinalsToBeErased, TeamIndex) - 1)
            Else
                Team5BlurBeginTime = TimeSpan.FromSeconds(60)
            End If
            TeamIndex = 6
            If Array.IndexOf(TeamOrdinalsToBeErased, TeamIndex) > 0 Then
                Team6BlurBeginTime = TimeSpan.FromSeconds(Array.IndexOf(TeamOrdinalsToBeErased, TeamIndex) - 1)
            Else
                Team6BlurBeginTime = TimeSpan.FromSeconds(60)
            End If
            TeamIndex = 7
            If Array.IndexOf(TeamOrdinalsToBeErased, TeamIndex) > 0 Then
                Team7BlurBeginTime = TimeSpan.FromSeconds(Array.IndexOf(TeamOrdinalsToBeErased, TeamIndex) - 1)
            Else
                Team7BlurBeginTime = TimeSpan.FromSeconds(60)
            End If
            TeamIndex = 8
            If Array.IndexOf(TeamOrdinalsToBeErased, TeamIndex) > 0 Then
                Team8BlurBeginTime = TimeSpan.FromSeconds(Array.IndexOf(TeamOrdinalsToBeErased, TeamIndex) - 1)
            Else
                Team8BlurBeginTime = TimeSpan.FromSeconds(60)
            End If
            TeamIndex = 9
            If Array.IndexOf(TeamOrdinalsToBeErased, TeamIndex) > 0 Then
                Team9BlurBeginTime = TimeSpan.FromSeconds(Array.IndexOf(TeamOrdinalsToBeErased, TeamIndex) - 1)
            Else
                Team9BlurBeginTime = TimeSpan.FromSeconds(60)
            End If
            TeamIndex = 10
            If Array.IndexOf(TeamOrdinalsToBeErased, TeamIndex) > 0 Then
                Team10BlurBeginTime = TimeSpan.FromSeconds(Array.IndexOf(TeamOrdinalsToBeErased, TeamIndex) - 1)
            Else
                Team10BlurBeginTime = TimeSpan.FromSeconds(60)
            End If
        Catch ex As Exception
            HandleException("SetEraseTeamParameters()", ex)
        End Try

    End Sub


    ''' <summary>
    ''' Shuffles 1 to 10 with twenty random swaps, keeps only the ordinals present in the argument
    ''' in that shuffled order, and pads with 0 to exactly ten entries. Ordinals outside 1 to 10 and
    ''' duplicates in the argument have no effect, because the result is built by walking the ten
    ''' shuffled values. An empty argument yields ten zeros.
    ''' </summary>
    Private Function RandomizedOrdinals(ByVal OrdinalsForTeamsToBeErased As List(Of Integer)) As List(Of Integer)
        Dim TeamOrdinalList As New List(Of Integer)
        Try

            'randomized ordinals
            Dim OrdinalArray As New List(Of Integer)
            Dim RandomPosition1 As Integer = 0
            Dim RandomPosition2 As Integer = 0
            Dim RandomSwapTemp As Integer = 0
            For NumbersTeam = 1 To 10
                OrdinalArray.Add(NumbersTeam)
            Next

            For RandomTimes = 1 To 20
                ' Rnd returns a value from 0 up to but not including 1, and assigning the product
                ' to an Integer rounds it, so positions fall in 0 to 9. When Now.Millisecond is 0,
                ' Rnd(0) repeats the last number, so both positions match and that swap changes
                ' nothing, just like any swap of a position with itself.
                RandomPosition1 = Rnd(Now.Millisecond) * 9
                RandomPosition2 = Rnd(Now.Millisecond) * 9
                RandomSwapTemp = OrdinalArray.Item(RandomPosition1)
                OrdinalArray.Item(RandomPosition1) = OrdinalArray.Item(RandomPosition2)
                OrdinalArray.Item(RandomPosition2) = RandomSwapTemp

            Next

            For RandomIndex As Integer = 0 To 9
                ' Walking the shuffled list rather than the argument is what gives the kept
                ' ordinals a random order.
                If OrdinalsForTeamsToBeErased.Contains(OrdinalArray.Item(RandomIndex)) Then
                    TeamOrdinalList.Add(OrdinalArray.Item(RandomIndex))
                End If

            Next
            'just add a bunch of 0s placeholders so as to not to fall off the list of possible array index
            If TeamOrdinalList.Count < 10 Then
                ' The zeros always follow the real ordinals, so the leading slots hold the teams
                ' to erase and the remaining slots read as empty in SetEraseTeamParameters.
                For NewTeamsIndex As Integer = TeamOrdinalList.Count + 1 To 10
                    TeamOrdinalList.Add(0)
                Next
            End If

        Catch ex As Exception
            HandleException("RandomizedOrdinals()", ex)
        End Try
        Return (TeamOrdinalList)
    End Function


End Class
