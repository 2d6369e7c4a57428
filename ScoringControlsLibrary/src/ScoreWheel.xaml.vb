' Drives a ten-segment score wheel control. The constructor builds ten Team entries placed around
' a circle, loads the SpinStoryboard resource and binds the XAML to this instance; after that,
' Start spins the wheel and highlights the leading teams. Each public property setter raises
' PropertyChanged so bindings refresh. Start depends on that initialisation having run, because it
' uses the loaded storyboard and the Teams list. Team layout offsets are computed from Radius only
' while the control is being constructed.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media.Animation

''' <summary>
''' Interaction logic for ScoreWheel.xaml
''' </summary>
Partial Public Class ScoreWheel
    Inherits System.Windows.Controls.UserControl
    Implements INotifyPropertyChanged

#Region "Properties"
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

#Region "Broadcast Property Changes"
    ''' <summary>
    ''' Public so outside code can force a binding refresh for any property name it passes.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
#End Region

#Region "Community Properties"
    Private _ShowTeamList As Boolean = True
    Public Property ShowTeamList() As Boolean
        Get
            Return _ShowTeamList
        End Get
        Set(NewValue As Boolean)
            _ShowTeamList = NewValue
            OnPropertyChanged(NameOf(ShowTeamList))
            ' Raises its own notification even when the value is unchanged, then derives
            ' TeamListVisibility, which raises a second notification.
            If (ShowTeamList) Then
                TeamListVisibility = Windows.Visibility.Visible
            Else
                TeamListVisibility = Windows.Visibility.Collapsed
            End If
        End Set
    End Property

    Private _MaxTeamOrdinalToDisplay As Integer = 10
    Public Property MaxTeamOrdinalToDisplay() As Integer
        Get
            Return _MaxTeamOrdinalToDisplay
        End Get
        Set(NewValue As Integer)
            ' Acts only on a real change, so assigning the same value leaves team visibility
            ' untouched. Teams above the limit become Collapsed here and take no layout space,
            ' whereas InitializeTeams hides them with Hidden.
            If (_MaxTeamOrdinalToDisplay <> NewValue) Then
                _MaxTeamOrdinalToDisplay = NewValue
                OnPropertyChanged(NameOf(MaxTeamOrdinalToDisplay))

                ' ... Hide the teams that we care not about
                For Each Team As Team In Teams
                    If (Team.TeamOrdinal > _MaxTeamOrdinalToDisplay) Then
                        Team.Visibility = Visibility.Collapsed
                    Else
                        Team.Visibility = Visibility.Visible
                    End If
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' A BindingList, so Add and Clear notify bound views. Replacing the whole list raises Teams,
    ''' but the new entries are not laid out by this class.
    ''' </summary>
    Private _Teams As New BindingList(Of Team)
    Public Property Teams() As BindingList(Of Team)
        Get
            Return _Teams
        End Get
        Set(NewValue As BindingList(Of Team))
            _Teams = NewValue
            OnPropertyChanged(NameOf(Teams))
        End Set
    End Property

    Private _Diameter As Double = 250
    Public Property Diameter() As Double
        Get
            Return _Diameter
        End Get
        Set(NewValue As Double)
            _Diameter = NewValue
            OnPropertyChanged(NameOf(Diameter))

            ' Radius is always derived from Diameter; for example, Diameter 300 gives Radius 150.
            ' Teams already created keep the offsets computed from the Radius at construction.
            Radius = Diameter / 2
        End Set
    End Property

    Private _Radius As Double = 125
    Public Property Radius() As Double
        Get
            Return _Radius
        End Get
        Set(NewValue As Double)
            _Radius = NewValue
            OnPropertyChanged(NameOf(Radius))
        End Set
    End Property

    ''' <summary>
    ''' The default of 18 is half of one 36-degree segment; Start overwrites it on every call.
    ''' </summary>
    Private _InitialAngle As Double = 18
    Public Property InitialAngle() As Double
        Get
            Return _InitialAngle
        End Get
        Set(NewValue As Double)
            _InitialAngle = NewValue
            OnPropertyChanged(NameOf(InitialAngle))
        End Set
    End Property

    Private _OuterWidth As Double = 300
    Public Property OuterWidth() As Double
        Get
            Return _OuterWidth
        End Get
        Set(value As Double)
            _OuterWidth = value
            OnPropertyChanged(NameOf(OuterWidth))
        End Set
    End Property

    Private _OuterHeight As Double = 300
    Public Property OuterHeight() As Double
        Get
            Return _OuterHeight
        End Get
        Set(value As Double)
            _OuterHeight = value
            OnPropertyChanged(NameOf(OuterHeight))
        End Set
    End Property

    Private _TeamListVisibility As Visibility = Windows.Visibility.Visible
    Public Property TeamListVisibility() As Visibility
        Get
            Return _TeamListVisibility
        End Get
        Set(NewValue As Visibility)
            _TeamListVisibility = NewValue
            OnPropertyChanged(NameOf(TeamListVisibility))
        End Set
    End Property
#End Region

#Region "Insider Properties"
    ''' <summary>
    ''' The new Storyboard is only a placeholder until InitializeStoryboards replaces it with the
    ''' XAML resource. RandomFactor is a step counter from 0 to 4, advanced by Start.
    ''' </summary>
    Private SpinStoryboard As New Media.Animation.Storyboard
    Private RandomFactor As Integer = 0
#End Region

#End Region

#Region "Constructors/Destructors"
    Public Sub New()
        InitializeComponent()
        InitializeControl()
    End Sub
#End Region

#Region "Subs"
    Public Sub Start()
        Try
            Dim MaxScore As Integer

            ' Stopping first means the following Begin restarts the animation from its beginning,
            ' picking up the new InitialAngle.
            SpinStoryboard.Stop()

            ' ... Move to the next of the nub positions 
            RandomFactor += 1
            ' Successive calls give RandomFactor 1, 2, 3, 4, 0, so InitialAngle is 54, 90, 126,
            ' 162, then 18 on the fifth call.
            If (RandomFactor > 4) Then
                RandomFactor = 0
            End If
            InitialAngle = 18 + RandomFactor * 36

            ' ... Reset the highlights
            ResetTeamsHighlightSolidColorBrush()

            ' ... Calculate which Team is first
            MaxScore = 0
            ' A single pass in list order. With displayed scores 3, 5, 5: the first team (3 > 0)
            ' turns yellow; the second (5 > 3) resets every team and then turns yellow; the third
            ' (5 = 5) also turns yellow. A team scoring 0 while MaxScore is still 0 is yellow, and
            ' ties for the lead all stay yellow.
            For Each Team As Team In Teams
                If (Team.TeamOrdinal <= MaxTeamOrdinalToDisplay) Then
                    Select Case Team.Score
                        Case Is < MaxScore
                            Team.HighlightSolidColorBrush = New Windows.Media.SolidColorBrush(Windows.Media.Colors.WhiteSmoke)
                        Case Is = MaxScore
                            Team.HighlightSolidColorBrush = New Windows.Media.SolidColorBrush(Windows.Media.Colors.Yellow)
                        Case Is > MaxScore
                            ResetTeamsHighlightSolidColorBrush()
                            Team.HighlightSolidColorBrush = New Windows.Media.SolidColorBrush(Windows.Media.Colors.Yellow)
                    End Select

                    ' ... Set the max score
                    If (Team.Score > MaxScore) Then
                        MaxScore = CInt(Team.Score)
                    End If
                Else
                    ' ... Disable the teams that are not displayed
                    Team.HighlightSolidColorBrush = New Windows.Media.SolidColorBrush(Windows.Media.Colors.WhiteSmoke)
                    ' Gives non-displayed teams a random score from 0 to MaxScore − 1 (0 when
                    ' MaxScore is 0). In the order InitializeTeams builds, these teams come after
                    ' every displayed team, so MaxScore is by then the displayed maximum.
                    Team.Score = Int(MaxScore * Rnd())
                End If
            Next

            ' ... Do it
            SpinStoryboard.Begin()
        Catch ex As Exception
            HandleException("Start()", ex)
        End Try
    End Sub
#End Region

#Region "Shared Subs"
    Private Sub HandleException(ByVal TargetMessage As String, TargetException As Exception)
        ' Wraps the failure with the method name as the message and the original as
        ' InnerException. Every Try in this class routes here, so errors propagate with one
        ' wrapper per level they pass through.
        Throw New Exception(TargetMessage, TargetException)
    End Sub
#End Region

#Region "Initializer Subs"
    Private Sub InitializeControl()
        Try
            ' The teams are built first and DataContext is set last, so bindings first resolve
            ' against a populated list and the loaded storyboard.
            InitializeTeams()
            InitializeStoryboards()
            MyScoreWheel.DataContext = Me
        Catch ex As Exception
            HandleException("InitializeControl()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clearing first means the list holds exactly ten teams after this runs, even if it already
    ''' had entries.
    ''' </summary>
    Private Sub InitializeTeams()
        Try
            Dim T As Team

            ' ... Clear out the list
            Teams.Clear()

            ' ... Create the Teams
            For NCtr As Integer = 0 To 9
                T = New Team
                ' Ten segments of 36 degrees cover 360 degrees; CenterAngle runs from 144 to 468.
                ' LeftEdgeAngle 18 is half a segment.
                T.CenterAngle = 144 + (NCtr * 36)
                T.LeftEdgeAngle = 18
                T.TeamOrdinal = NCtr + 1
                T.TeamName = "Team " & CStr(NCtr + 1)

                ' ... Set it.
                Select Case NCtr
                    Case 0 ' 12:00 O'Clock
                        ' Offsets are multiples of Radius; with the default 125, the first team
                        ' sits at (50, -137.5). Negative Y moves upward in WPF. Cases 5 to 9
                        ' mirror cases 4 to 0 by negating X.
                        T.TranslateX = 0.4 * Radius
                        T.TranslateY = -(1.1 * Radius)
                    Case 1 ' 1:00 O'Clock
                        T.TranslateX = 1.0 * Radius
                        T.TranslateY = -(0.7 * Radius)
                    Case 2 ' 2-3:00 O'Clock
                        T.TranslateX = 1.15 * Radius
                        T.TranslateY = 0.0 * Radius
                    Case 3 ' 4-5:00 O'Clock
                        T.TranslateX = 1.0 * Radius
                        T.TranslateY = 0.7 * Radius
                    Case 4 ' 6:00 O'Clock
                        T.TranslateX = 0.4 * Radius
                        T.TranslateY = 1.1 * Radius
                    Case 5 ' 6:00 O'Clock
                        T.TranslateX = -(0.4 * Radius)
                        T.TranslateY = 1.1 * Radius
                    Case 6 ' 7-8:00 O'Clock
                        T.TranslateX = -(1.0 * Radius)
                        T.TranslateY = 0.7 * Radius
                    Case 7 ' 9-10:00 O'Clock
                        T.TranslateX = -(1.15 * Radius)
                        T.TranslateY = 0.0 * Radius
                    Case 8 ' 11:00 O'Clock
                        T.TranslateX = -(1.0 * Radius)
                        T.TranslateY = -(0.7 * Radius)
                    Case 9 ' 12:00 O'Clock
                        T.TranslateX = -(0.4 * Radius)
                        T.TranslateY = -(1.1 * Radius)
                End Select

                ' ... Hide the teams that we care not about
                T.Visibility = Visibility.Hidden
                ' Teams are hidden by default and shown only when their ordinal falls within
                ' MaxTeamOrdinalToDisplay; Hidden still reserves their layout space.
                If (T.TeamOrdinal <= MaxTeamOrdinalToDisplay) Then
                    T.Visibility = Visibility.Visible
                End If

                ' ... Add to the teams list.
                Teams.Add(T)
            Next
        Catch ex As Exception
            HandleException("InitializeControl()", ex)
        End Try
    End Sub

    Private Sub InitializeStoryboards()
        Try
            ' Looks up the storyboard by key in this control's own Resources and casts it,
            ' replacing the placeholder field.
            SpinStoryboard = CType(Resources("SpinStoryboard"), Media.Animation.Storyboard)
        Catch ex As Exception
            HandleException("InitializeStoryboards()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Start calls this once at the beginning and again each time a new leader appears, clearing
    ''' earlier yellow highlights.
    ''' </summary>
    Private Sub ResetTeamsHighlightSolidColorBrush()
        Try
            For Each Team As Team In Teams
                Team.HighlightSolidColorBrush = New Windows.Media.SolidColorBrush(Windows.Media.Colors.WhiteSmoke)
            Next
        Catch ex As Exception
            HandleException("ResetTeamsHighlightSolidColorBrush()", ex)
        End Try
    End Sub
#End Region

End Class
