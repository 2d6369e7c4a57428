' Builds the list of per-team score rows from a collection of Filter objects and mirrors team
' names and rounded scores into a ScoreWriter and a ScoreEraser. LoadTeamScoreViewModels first
' sets ScoreDisplayType, which also picks ScoringTitle, then finds the highest score for that
' display type. It then creates one TeamScoreViewModel per filter with its score, layout, colour
' and three bar-width waypoints scaled against that highest score. ScoreWriter and ScoreEraser
' must be assigned before loading, because the loop writes into their Teams collections by
' position. WinningTeamScoreViewModels works on the loaded list and returns every row that shares
' the top score.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports ARModels
Imports ScoringControlsLibrary

Public Class TeamScoresViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Public Enum ScoreDislpayTypeEnumeration
        LastScore
        TotalScore
    End Enum

    ''' <summary>
    ''' Has no initializer, so it starts as LastScore, which agrees with the default ScoringTitle of
    ''' "Score Board".
    ''' </summary>
    Private _ScoreDisplayType As ScoreDislpayTypeEnumeration
    Public Property ScoreDisplayType As ScoreDislpayTypeEnumeration
        Get
            Return _ScoreDisplayType
        End Get
        Set(TargetScoreDisplayType As ScoreDislpayTypeEnumeration)
            _ScoreDisplayType = TargetScoreDisplayType
            OnPropertyChanged(NameOf(ScoreDisplayType))
            ' Case 0 matches LastScore, the first enum member, and gives "Score Board". TotalScore
            ' gives "Leader Board".
            Select Case _ScoreDisplayType
                Case 0
                    ScoringTitle = "Score Board"
                Case Else
                    ScoringTitle = "Leader Board"
            End Select
        End Set
    End Property

    Private _RenderAnimation As Boolean
    Public Property RenderAnimation As Boolean
        Get
            Return _RenderAnimation
        End Get
        Set(TargetAnimation As Boolean)
            _RenderAnimation = TargetAnimation
            OnPropertyChanged(NameOf(RenderAnimation))
        End Set
    End Property

    Private _ScoringTitle As String = "Score Board"
    Public Property ScoringTitle As String
        Get
            Return _ScoringTitle
        End Get
        Set(TargetScoringTitle As String)
            _ScoringTitle = TargetScoringTitle
            OnPropertyChanged(NameOf(ScoringTitle))
        End Set
    End Property

    Private _TeamScoreViewModels As New BindingList(Of TeamScoreViewModel)
    Public Property TeamScoreViewModels As BindingList(Of TeamScoreViewModel)
        Get
            Return _TeamScoreViewModels
        End Get
        Set(SourceTeamScoreViewModels As BindingList(Of TeamScoreViewModel))
            _TeamScoreViewModels = SourceTeamScoreViewModels
            OnPropertyChanged(NameOf(TeamScoreViewModels))
        End Set
    End Property

    ''' <summary>
    ''' A ListBox is created here by default, and LoadTeamScoreViewModels sets the ItemsSource of
    ''' whichever ListBox is assigned at the time it runs.
    ''' </summary>
    Private _TeamScoreListBox As New ListBox
    Public Property TeamScoreListBox As ListBox
        Get
            Return _TeamScoreListBox
        End Get
        Set(TargetValue As ListBox)
            _TeamScoreListBox = TargetValue
            OnPropertyChanged(NameOf(TeamScoreListBox))
        End Set
    End Property

    ''' <summary>
    ''' Replaces the current rows with new ones built from TargetTeamFilters in their given order.
    ''' Any exception is passed to the helper, so the rows may be left only partly rebuilt.
    ''' </summary>
    Public Sub LoadTeamScoreViewModels(TargetTeamFilters As BindingList(Of Filter), TargetScoreDisplayType As ScoreDislpayTypeEnumeration)
        Try
            Dim TotalPixelWidth As Double = 600
            Dim PercentOfTotalPixelWidth As Double = 0
            Dim TeamOrdinal As Integer = 0

            ScoreDisplayType = TargetScoreDisplayType

            'the largest score in the target collection of filters, based on the target ScoreDisplayType. Used to align bar widths with highest score
            Dim HighestScore As Double = 0
            ' HighestScore starts at 0. When every score is zero or negative it stays 0, and the
            ' bar widths are zeroed further down.
            For Each CurrentFilter In TargetTeamFilters
                Select Case Me.ScoreDisplayType
                    Case ScoreDislpayTypeEnumeration.LastScore
                        If CurrentFilter.TeamLastScore > HighestScore Then HighestScore = CurrentFilter.TeamLastScore
                    Case Else
                        If CurrentFilter.TeamTotalScore > HighestScore Then HighestScore = CurrentFilter.TeamTotalScore
                End Select
            Next
            TeamScoreViewModels.Clear()
            For Each CurrentTeamFilter In TargetTeamFilters
                Dim TeamScoreViewModel As New TeamScoreViewModel
                TeamScoreViewModel.TeamName = CurrentTeamFilter.TeamName
                ' Team slots are matched by position: the n-th filter writes to Teams(n) of both
                ' ScoreWriter and ScoreEraser, so both need at least as many entries as there are
                ' filters. Otherwise the indexing throws and the loop stops at that filter.
                ScoreWriter.Teams(TeamOrdinal).TeamName = CurrentTeamFilter.TeamName
                ScoreEraser.Teams(TeamOrdinal).TeamName = CurrentTeamFilter.TeamName

                Select Case Me.ScoreDisplayType
                    Case Is = ScoreDislpayTypeEnumeration.LastScore
                        ' Last-score mode sends the rounded score only to ScoreWriter, and total
                        ' mode sends it only to ScoreEraser. Both receive every name, and the row
                        ' itself keeps the unrounded score.
                        ScoreWriter.Teams(TeamOrdinal).Score = Math.Round(CurrentTeamFilter.TeamLastScore, 0)
                        TeamScoreViewModel.Score = CurrentTeamFilter.TeamLastScore
                        TeamScoreViewModel.ShowBar = False
                        ' Exact equality with the highest score highlights every leader in a tie.
                        ' When all scores are zero, every row is highlighted.
                        If CurrentTeamFilter.TeamLastScore = HighestScore Then
                            TeamScoreViewModel.TextForeground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.DarkGoldenrod)
                        Else
                            TeamScoreViewModel.TextForeground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Gray)
                        End If

                    Case Else
                        ScoreEraser.Teams(TeamOrdinal).Score = Math.Round(CurrentTeamFilter.TeamTotalScore, 0)
                        TeamScoreViewModel.Score = CurrentTeamFilter.TeamTotalScore
                        TeamScoreViewModel.ShowBar = True
                        If CurrentTeamFilter.TeamTotalScore = HighestScore Then
                            TeamScoreViewModel.TextForeground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.DarkGoldenrod)
                        Else
                            TeamScoreViewModel.TextForeground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Gray)
                        End If
                End Select

                'we'll calculate the width of the ScoreBar as it serves as a background for the ListBoxItem control
                PercentOfTotalPixelWidth = 0.33
                ' Each waypoint is the bar's proportional width, capped at 33%, 66% and 100% of
                ' 600 pixels. With HighestScore 100 and a score of 50, waypoint 1 caps at 198,
                ' waypoint 2 is 600 * 0.5 = 300 and waypoint 3 is 300. A score of 100 gives 198,
                ' 396 and 600.
                If TeamScoreViewModel.Score < (HighestScore * PercentOfTotalPixelWidth) Then
                    TeamScoreViewModel.ScoreBarWidthAnimationWayPoint1 = TotalPixelWidth * (TeamScoreViewModel.Score / HighestScore)
                Else
                    TeamScoreViewModel.ScoreBarWidthAnimationWayPoint1 = TotalPixelWidth * PercentOfTotalPixelWidth
                End If

                PercentOfTotalPixelWidth = 0.66
                If TeamScoreViewModel.Score < (HighestScore * PercentOfTotalPixelWidth) Then
                    TeamScoreViewModel.ScoreBarWidthAnimationWayPoint2 = TotalPixelWidth * (TeamScoreViewModel.Score / HighestScore)
                Else
                    TeamScoreViewModel.ScoreBarWidthAnimationWayPoint2 = TotalPixelWidth * PercentOfTotalPixelWidth
                End If

                PercentOfTotalPixelWidth = 1
                If TeamScoreViewModel.Score < (HighestScore * PercentOfTotalPixelWidth) Then
                    TeamScoreViewModel.ScoreBarWidthAnimationWayPoint3 = TotalPixelWidth * (TeamScoreViewModel.Score / HighestScore)
                Else
                    TeamScoreViewModel.ScoreBarWidthAnimationWayPoint3 = TotalPixelWidth * PercentOfTotalPixelWidth
                End If

                ' With no score above zero there is nothing to scale against, so the bar stays empty.
                If HighestScore = 0 Then
                    TeamScoreViewModel.ScoreBarWidthAnimationWayPoint1 = 0
                    TeamScoreViewModel.ScoreBarWidthAnimationWayPoint2 = 0
                    TeamScoreViewModel.ScoreBarWidthAnimationWayPoint3 = 0
                End If

                TeamScoreViewModels.Add(TeamScoreViewModel)
                ' TeamOrdinal counts the rows added so far, so after the loop both
                ' MaxTeamOrdinalToDisplay values equal the number of filters loaded.
                TeamOrdinal += 1
                ScoreWriter.MaxTeamOrdinalToDisplay = TeamOrdinal
                ScoreEraser.MaxTeamOrdinalToDisplay = TeamOrdinal
            Next
            ' The ListBox is given a projection over the rows rather than the BindingList itself.
            TeamScoreListBox.ItemsSource = TeamScoreViewModels.Select(Function(TargetTeamScoreViewModel) TargetTeamScoreViewModel)
        Catch ex As Exception
            MyHelper.HandleException(ex, "TeamScoreViewModel.LoadTeamScoreViewModels()", True)
        End Try
    End Sub

    Private _ScoreWriter As ScoreWriter
    Public Property ScoreWriter As ScoreWriter
        Get
            Return _ScoreWriter
        End Get
        Set(TargetValue As ScoreWriter)
            _ScoreWriter = TargetValue
            OnPropertyChanged(NameOf(ScoreWriter))
        End Set
    End Property

    Private _ScoreEraser As ScoreEraser
    Public Property ScoreEraser As ScoreEraser
        Get
            Return _ScoreEraser
        End Get
        Set(TargetValue As ScoreEraser)
            _ScoreEraser = TargetValue
            OnPropertyChanged(NameOf(ScoreEraser))
        End Set
    End Property

    ''' <summary>
    ''' Returns every row tied for the highest score, in list order. An empty list gives an empty
    ''' result.
    ''' </summary>
    Public Function WinningTeamScoreViewModels() As BindingList(Of TeamScoreViewModel)
        Dim ReturnValue As New BindingList(Of TeamScoreViewModel)
        Try
            ' Starting at 0 means rows with negative scores are never returned, and every row is
            ' returned when all scores are zero. For scores 5, 8, 8 and 3, the result takes the
            ' first row, is cleared for the first 8, gains the second 8 and ignores the 3.
            Dim WinningScore As Double = 0
            For Each CurrentTeamScoreViewModel In TeamScoreViewModels
                Select Case CurrentTeamScoreViewModel.Score
                    Case Is = WinningScore
                        ReturnValue.Add(CurrentTeamScoreViewModel)
                    Case Is > WinningScore
                        ReturnValue.Clear()
                        ReturnValue.Add(CurrentTeamScoreViewModel)
                        WinningScore = CurrentTeamScoreViewModel.Score
                End Select
            Next
        Catch ex As Exception
            MyHelper.HandleException(ex, "TeamScoreViewModel.WinningTeamScoreViewModels()", True)
        End Try
        ' If an exception is raised, the rows gathered up to that point are returned.
        Return ReturnValue
    End Function
    Private MyHelper As New Helper
End Class
