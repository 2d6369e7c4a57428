Imports ARModels
''' <summary>
''' Builds one TeamScoreViewModel per team from the filter list, sizes each score bar against the
''' top score and binds the rows to TeamScoreListBox.
''' </summary>
Public Class TeamScoresViewModel
    Implements System.ComponentModel.INotifyPropertyChanged
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

#Region "  Properties "
    Private _ScoreDisplayType As ScoreDislpayTypeEnumeration
    Public Property ScoreDisplayType As ScoreDislpayTypeEnumeration
        Get
            Return _ScoreDisplayType
        End Get
        Set(value As ScoreDislpayTypeEnumeration)
            _ScoreDisplayType = value

            Me.OnPropertyChanged(NameOf(ScoreDisplayType))

            ' The title follows the display type, so callers never set ScoringTitle for a mode
            ' change. Any value other than LastScore counts as total-score mode.
            Select Case _ScoreDisplayType
                Case ScoreDislpayTypeEnumeration.LastScore
                    Me.ScoringTitle = "Score Board"
                Case Else
                    Me.ScoringTitle = "Leader Board"
            End Select
        End Set
    End Property
    Private _RenderAnimation As Boolean
    Public Property RenderAnimation As Boolean
        Get
            Return _RenderAnimation
        End Get
        Set(value As Boolean)
            _RenderAnimation = value
            Me.OnPropertyChanged("RenderAnimation")
        End Set
    End Property
    Private _ScoringTitle As String = "Score Board"
    Public Property ScoringTitle As String
        Get
            Return _ScoringTitle
        End Get
        Set(value As String)
            _ScoringTitle = value
            Me.OnPropertyChanged("ScoringTitle")
        End Set
    End Property
    Private _TeamScoreViewModels As New System.ComponentModel.BindingList(Of TeamScoreViewModel)
    Public Property TeamScoreViewModels As System.ComponentModel.BindingList(Of TeamScoreViewModel)
        Get
            Return _TeamScoreViewModels
        End Get
        Set(value As System.ComponentModel.BindingList(Of TeamScoreViewModel))
            _TeamScoreViewModels = value

            Me.OnPropertyChanged("TeamScoreViewModels")
        End Set
    End Property
    Private _TeamScoreListBox As New System.Windows.Controls.ListBox
    Public Property TeamScoreListBox As System.Windows.Controls.ListBox
        Get
            Return _TeamScoreListBox
        End Get
        Set(value As System.Windows.Controls.ListBox)
            _TeamScoreListBox = value
            Me.OnPropertyChanged(NameOf(Me.TeamScoreListBox))
        End Set
    End Property
#End Region

#Region "  Constructors & Destructors "
    Private MyHelper As New Helper
#End Region

#Region "  Methods "
    ''' <summary>
    ''' Rebuilds TeamScoreViewModels from scratch on every call, in the order of TargetTeamFilters.
    ''' A Nothing list throws inside the Try and leaves through HandleException as a fatal
    ''' exception. An empty list clears the board.
    ''' </summary>
    Public Sub LoadTeamScoreViewModels(ByVal TargetTeamFilters As System.ComponentModel.BindingList(Of Filter), TargetScoreDisplayType As ScoreDislpayTypeEnumeration)
        Try
            ' OverallBarContainerWidth is the total width of the Container, where the OverallBar will live.
            Dim OverallBarContainerWidth As Double = 600.0#
            Dim MinOverallBarWidth As Double = 0.0

            Dim PercentIncrement As Double

            ' ****************************************************************************************
            ' *** First, Set the ScoreDisplayType, which will tell us what type of score to use when 
            ' ***  calculating the overall bar width.
            Me.ScoreDisplayType = TargetScoreDisplayType

            ' Top score of the chosen kind across all teams. It must be known before any bar is
            ' sized, hence this separate first pass. It starts at 0, so it never drops below 0.
            Dim OverallBarValue As Double = 0.0#
            For Each TargetTeamFilter In TargetTeamFilters
                Select Case Me.ScoreDisplayType
                    Case ScoreDislpayTypeEnumeration.LastScore
                        If TargetTeamFilter.TeamLastScore > OverallBarValue Then
                            OverallBarValue = TargetTeamFilter.TeamLastScore
                        End If
                    Case Else
                        If TargetTeamFilter.TeamTotalScore > OverallBarValue Then
                            OverallBarValue = TargetTeamFilter.TeamTotalScore
                        End If
                End Select
            Next

            ' Cleared only after the top score is found, so a throw in the first pass leaves the
            ' previous rows in place.
            Me.TeamScoreViewModels.Clear()
            For Each TargetTeamFilter In TargetTeamFilters
                Dim NewTeamScoreViewModel As New TeamScoreViewModel
                NewTeamScoreViewModel.TeamName = TargetTeamFilter.TeamName

                Select Case Me.ScoreDisplayType
                    Case ScoreDislpayTypeEnumeration.LastScore
                        NewTeamScoreViewModel.Score = TargetTeamFilter.TeamLastScore
                        NewTeamScoreViewModel.ShowBar = False
                        ' Equality with the top score, so every tied team is highlighted.
                        If TargetTeamFilter.TeamLastScore = OverallBarValue Then
                            NewTeamScoreViewModel.TextForeground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.DarkGoldenrod)
                        Else
                            NewTeamScoreViewModel.TextForeground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Gray)
                        End If
                    Case Else
                        NewTeamScoreViewModel.Score = TargetTeamFilter.TeamTotalScore
                        NewTeamScoreViewModel.ShowBar = True
                        If TargetTeamFilter.TeamTotalScore = OverallBarValue Then
                            NewTeamScoreViewModel.TextForeground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.DarkGoldenrod)
                        Else
                            NewTeamScoreViewModel.TextForeground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Gray)
                        End If
                End Select

                ' First provide the Width values for the 1st segment, which will be 0-33% of the OveralBar.
                PercentIncrement = 0.33
                ' Worked numbers with the 600 container and a top score of 100: a score of 50
                ' gives waypoints 198, 300 and 300. A score of 100 gives 198, 396 and 600. A score
                ' of 20 gives 120 at all three. Each waypoint is the smaller of the team's full
                ' width and that step's cap, so the three never decrease.
                If NewTeamScoreViewModel.Score < (OverallBarValue * PercentIncrement) Then
                    ' Me.Score is less than the 33% of the OverallBarValue, so scale that difference according to where we are at.
                    NewTeamScoreViewModel.ScoreBarWidthAnimationWayPoint1 = OverallBarContainerWidth * (NewTeamScoreViewModel.Score / OverallBarValue)
                Else
                    ' Me.Score is greater than 33% of the OverallBarValue, so show the full leading-bar length of the 33% of the OverallBar, in the 1st segment.
                    NewTeamScoreViewModel.ScoreBarWidthAnimationWayPoint1 = OverallBarContainerWidth * PercentIncrement
                End If

                PercentIncrement = 0.66
                If NewTeamScoreViewModel.Score < (OverallBarValue * PercentIncrement) Then
                    ' Me.Score is less than the 66% of the OverallBarValue, so scale that difference according to where we are at.
                    NewTeamScoreViewModel.ScoreBarWidthAnimationWayPoint2 = OverallBarContainerWidth * (NewTeamScoreViewModel.Score / OverallBarValue)
                Else
                    ' Me.Score is greater than 66% of the OverallBarValue, so show the full leading-bar length of the 66% of the OverallBar, in the 2nd segment.
                    NewTeamScoreViewModel.ScoreBarWidthAnimationWayPoint2 = OverallBarContainerWidth * PercentIncrement
                End If

                PercentIncrement = 1.0
                If NewTeamScoreViewModel.Score < (OverallBarValue * PercentIncrement) Then
                    ' Me.Score is less than the 100% of the OverallBarValue, so scale that difference according to where we are at.
                    NewTeamScoreViewModel.ScoreBarWidthAnimationWayPoint3 = OverallBarContainerWidth * (NewTeamScoreViewModel.Score / OverallBarValue)
                Else
                    ' This TeamScoreViewModel.Score is equal to OverallBarValue, so show the full 100% of the OverallBar in the 3rd segment.
                    NewTeamScoreViewModel.ScoreBarWidthAnimationWayPoint3 = OverallBarContainerWidth * PercentIncrement
                End If

                ' With no score above zero there is nothing to scale against, so the bar stays empty.
                If OverallBarValue = 0.0# Then
                    NewTeamScoreViewModel.ScoreBarWidthAnimationWayPoint1 = MinOverallBarWidth
                    NewTeamScoreViewModel.ScoreBarWidthAnimationWayPoint2 = MinOverallBarWidth
                    NewTeamScoreViewModel.ScoreBarWidthAnimationWayPoint3 = MinOverallBarWidth
                End If

                Me.TeamScoreViewModels.Add(NewTeamScoreViewModel)
            Next

            ' ItemsSource gets a LINQ projection rather than the BindingList itself, and the
            ' projection raises no collection-change notifications. Reassigning it on each call is
            ' what refreshes the list box.
            Me.TeamScoreListBox.ItemsSource = Me.TeamScoreViewModels.Select(Function(TargetTeamScoreViewModel) TargetTeamScoreViewModel)
        Catch ex As Exception
            ' IsFatal is True, so HandleException throws and the caller receives a new exception
            ' carrying the joined messages.
            MyHelper.HandleException(ex, "TeamScoreViewModel.LoadTeamScoreViewModels()", True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns every team whose score equals the highest one, in list order, so ties yield several
    ''' winners. The best score starts at 0, so a team with 0 is returned while no higher score
    ''' exists, and a score below 0 is never returned. An empty list gives an empty result.
    ''' </summary>
    Public Function WinningTeamScoreViewModels() As System.ComponentModel.BindingList(Of TeamScoreViewModel)
        Dim ReturnBindingList As New System.ComponentModel.BindingList(Of TeamScoreViewModel)
        Try
            Dim HighestScoreSoFar As Double = 0.0
            For Each TargetTeamScoreViewModel In Me.TeamScoreViewModels
                Select Case TargetTeamScoreViewModel.Score
                    ' A tie with the current best joins the list without resetting it.
                    Case Is = HighestScoreSoFar
                        ' Add the member to the return-BindingList
                        ReturnBindingList.Add(TargetTeamScoreViewModel)

                    Case Is > HighestScoreSoFar
                        ' As these are the highest scores so far, reset the ReturnBindingList.
                        ReturnBindingList.Clear()

                        ' Add the member to the return-BindingList
                        ReturnBindingList.Add(TargetTeamScoreViewModel)

                        ' Reset the HighestScore
                        HighestScoreSoFar = TargetTeamScoreViewModel.Score
                End Select
            Next
        Catch ex As Exception
            MyHelper.HandleException(ex, "TeamScoreViewModel.WinningTeamScoreViewModels()", True)
        End Try
        Return ReturnBindingList
    End Function
#End Region

#Region "  Custom Enumeartor "
    ''' <summary>
    ''' Only LastScore is tested by name. Every other value takes the total-score path throughout
    ''' this class.
    ''' </summary>
    Public Enum ScoreDislpayTypeEnumeration
        LastScore
        TotalScore
    End Enum
#End Region
End Class
