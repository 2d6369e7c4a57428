' Builds one pass/fail vote summary per participant group and exposes it to bindings. ShowSummary
' stores the status text, rebuilds GroupVoteSummaries from the given groups, then sets
' HasSummaryData and IsVisible; CloseSummary only hides the panel. The rebuild reads ResultType,
' CurrentTopicVotingRule, Enable3rdAnswerOption, Count3rdAnswerVote and the Yes/No texts at the
' moment it runs, so these must be set before ShowSummary, and changing them later does not
' recompute existing summaries. Each group's participants are tallied by response state, both as
' plain counts and as weighted counts, and the result type decides which figures go into the
' summary.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports PollModels
Imports ElectionAppControlLibrary.ElectionAppUserControl 'Do not remove required

Public Class GroupVoteSummaryViewModel : Implements INotifyPropertyChanged


#Region "Property"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private _IsVisible As Boolean = False
    Public Property IsVisible() As Boolean
        Get
            Return _IsVisible
        End Get
        Set(value As Boolean)
            _IsVisible = value
            NotifyPropertyChanged("IsVisible")
        End Set
    End Property

    ''' <summary>
    ''' True once ShowSummary has filled the summaries; cleared by the control when it hides them.
    ''' </summary>
    Public Property HasSummaryData As Boolean

    ''' <summary>
    ''' The same collection instance is reused: PopulateGroupVoteSummaries clears and refills it in
    ''' place, so bindings to it see item-level changes, while assigning a new collection through
    ''' the setter raises GroupVoteSummaries instead.
    ''' </summary>
    Private _GroupVoteSummaries As ObservableCollection(Of GroupVoteSummary) = New ObservableCollection(Of GroupVoteSummary)
    Public Property GroupVoteSummaries() As ObservableCollection(Of GroupVoteSummary)
        Get
            Return _GroupVoteSummaries
        End Get
        Set(value As ObservableCollection(Of GroupVoteSummary))
            _GroupVoteSummaries = value
            NotifyPropertyChanged("GroupVoteSummaries")
        End Set
    End Property

    'Default ResultsType 
    Private _ResultType As ResultsTypeEnumeration = ResultsTypeEnumeration.Numeric
    ''' <summary>
    ''' Chooses which of four figure sets the summaries show, and whether pass/fail is judged on
    ''' weighted or plain counts; Numeric is the default.
    ''' </summary>
    Public Property ResultType() As ResultsTypeEnumeration
        Get
            Return _ResultType
        End Get
        Set(value As ResultsTypeEnumeration)
            _ResultType = value
            NotifyPropertyChanged("ResultType")
        End Set
    End Property

    ''' <summary>
    ''' Represent VotingRule defined of current topic 
    ''' </summary>
    ''' <remarks></remarks>
    Private _CurrentTopicVotingRule As New VotingRule
    ''' <summary>
    ''' If this is set to Nothing, the rebuild counts non-voters in every total and assigns no
    ''' IsPassed value.
    ''' </summary>
    Public Property CurrentTopicVotingRule() As VotingRule
        Get
            Return _CurrentTopicVotingRule
        End Get
        Set(value As VotingRule)
            _CurrentTopicVotingRule = value
            NotifyPropertyChanged("CurrentTopicVotingRule")
        End Set
    End Property

    Private _YesResultsText As String = "Yes"
    Public Property YesResultsText() As String
        Get
            Return _YesResultsText
        End Get
        Set(value As String)
            _YesResultsText = value
            NotifyPropertyChanged("YesResultsText")
        End Set
    End Property

    Private _NoResultsText As String = "No"
    Public Property NoResultsText() As String
        Get
            Return _NoResultsText
        End Get
        Set(value As String)
            _NoResultsText = value
            NotifyPropertyChanged("NoResultsText")
        End Set
    End Property

    Private _StatusText As String
    Public Property StatusText() As String
        Get
            Return _StatusText
        End Get
        Set(value As String)
            _StatusText = value
            NotifyPropertyChanged("StatusText")
        End Set
    End Property

    Private _Enable3rdAnswerOption As Boolean = True
    ''' <summary>
    ''' When False, Present answers are still tallied but left out of the percent denominator and
    ''' shown as 0 in the two percent modes; the Numeric and WeightedAbsolute modes still show the
    ''' Present count.
    ''' </summary>
    Public Property Enable3rdAnswerOption() As Boolean
        Get
            Return _Enable3rdAnswerOption
        End Get
        Set(value As Boolean)
            _Enable3rdAnswerOption = value
            NotifyPropertyChanged("Enable3rdAnswerOption")
        End Set
    End Property

    ''' <summary>
    ''' Specifies whether or not 3rd answer option vote counts toward 
    ''' total vote counts
    ''' </summary>
    ''' <remarks></remarks>
    Private _Count3rdAnswerVote As Boolean = False
    ''' <summary>
    ''' Takes effect only together with Enable3rdAnswerOption. It adds Present answers to the total
    ''' that feeds TotalVoteCount in the absolute modes and the pass/fail percentage, but it does
    ''' not change the displayed percent denominator.
    ''' </summary>
    Public Property Count3rdAnswerVote() As Boolean
        Get
            Return _Count3rdAnswerVote
        End Get
        Set(value As Boolean)
            _Count3rdAnswerVote = value
            NotifyPropertyChanged("Count3rdAnswerVote")
        End Set
    End Property

#End Region

#Region "Method"
    ''' <summary>
    ''' Visibility is set last, so the panel appears only after the summaries are built; if building
    ''' throws, HasSummaryData and IsVisible keep their previous values.
    ''' </summary>
    Public Sub ShowSummary(ByVal participantGroups As ObservableCollection(Of ParticipantGroupModel),
                           ByVal overallStatusText As String)
        Try
            StatusText = overallStatusText
            PopulateGroupVoteSummaries(participantGroups)
            HasSummaryData = True
            IsVisible = True
        Catch ex As Exception
        End Try
    End Sub

    Public Sub CloseSummary()
        Try
            IsVisible = False
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clears the collection before the Nothing/empty check, so a call with no groups leaves an
    ''' empty list rather than stale summaries. One summary is added per group in input order, and a
    ''' group whose GroupItems is Nothing still gets a summary with all-zero counts.
    ''' </summary>
    Private Sub PopulateGroupVoteSummaries(ByVal participantGroups As ObservableCollection(Of ParticipantGroupModel))
        GroupVoteSummaries.Clear()
        If participantGroups Is Nothing OrElse participantGroups.Count = 0 Then
            Exit Sub
        End If

        For Each myGroup In participantGroups
            Dim yesGroupCount As Decimal = 0
            Dim noGroupCount As Decimal = 0
            Dim presentGroupCount As Decimal = 0
            Dim absentGroupCount As Decimal = 0


            Dim yesGroupWeightedCount As Decimal = 0
            Dim noGroupWeightedCount As Decimal = 0
            Dim presentGroupWeightedCount As Decimal = 0
            Dim absentGroupWeightedCount As Decimal = 0

            If myGroup.GroupItems IsNot Nothing Then
                ' Calculate Vote Count for a particular group
                For Each participant In myGroup.GroupItems
                    ' A weight of zero or below counts as 1, so a participant with weight 0 adds 1
                    ' to the weighted tally while one with weight 3 adds 3.
                    Dim weight = If(participant.Weight > 0, participant.Weight, 1)
                    ' A response state other than these four falls into no bucket and adds nothing
                    ' to any total.
                    Select Case participant.ResponseState
                        Case GridParticipant.ResponseStateEnumeration.Yes
                            yesGroupCount += 1
                            yesGroupWeightedCount += weight
                        Case GridParticipant.ResponseStateEnumeration.No
                            noGroupCount += 1
                            noGroupWeightedCount += weight
                        Case GridParticipant.ResponseStateEnumeration.Present
                            presentGroupCount += 1
                            presentGroupWeightedCount += weight
                        Case GridParticipant.ResponseStateEnumeration.Undefined
                            absentGroupCount += 1
                            absentGroupWeightedCount += weight

                    End Select
                Next
            End If

            Dim voteRuleIgnoreNonVoters As Boolean = (CurrentTopicVotingRule IsNot Nothing AndAlso CurrentTopicVotingRule.IgnoreNonVoters)
            Dim includePresentInTotal As Boolean = (Enable3rdAnswerOption AndAlso Count3rdAnswerVote)

            ' This total feeds TotalVoteCount in the absolute modes and serves as the pass/fail
            ' denominator. Absent participants are included unless the voting rule ignores
            ' non-voters, and Present answers are included only when both third-option flags are
            ' set.
            Dim totalGrpVoteCount As Decimal
            Dim totalGrpWeightedCount As Decimal
            If voteRuleIgnoreNonVoters Then
                totalGrpVoteCount = yesGroupCount + noGroupCount + If(includePresentInTotal, presentGroupCount, 0)
                totalGrpWeightedCount = yesGroupWeightedCount + noGroupWeightedCount + If(includePresentInTotal, presentGroupWeightedCount, 0)
            Else
                totalGrpVoteCount = yesGroupCount + noGroupCount + If(includePresentInTotal, presentGroupCount, 0) +
                                    absentGroupCount
                totalGrpWeightedCount = yesGroupWeightedCount + noGroupWeightedCount +
                                        If(includePresentInTotal, presentGroupWeightedCount, 0) +
                                        absentGroupWeightedCount
            End If

            ' For PERCENT calculations
            Dim totalGrpVoteCountPercent As Decimal = yesGroupCount + noGroupCount +
                                                      If(Enable3rdAnswerOption, presentGroupCount, 0) +
                                                      If(voteRuleIgnoreNonVoters, 0, absentGroupCount)
            ' The percent denominators include Present answers whenever the third option is
            ' enabled, whatever Count3rdAnswerVote says. Example: Yes 3, No 1, Present 2,
            ' Undefined 4, third option enabled but not counted, non-voters not ignored. The total
            ' is 8 and the percent denominator is 10, so Yes displays as 30 while the pass check
            ' below uses 37.5.
            Dim totalGrpWeightedCountPercent As Decimal = yesGroupWeightedCount + noGroupWeightedCount +
                                                          If(Enable3rdAnswerOption, presentGroupWeightedCount, 0) +
                                                          If(voteRuleIgnoreNonVoters, 0, absentGroupWeightedCount)

            ' ----------------
            ' 1) Initializing grp summary
            ' ----------------
            Dim myNewGroupVoteSummary = New GroupVoteSummary() With {
                    .GroupName = myGroup.HeaderText,
                    .GroupColor = myGroup.GroupColor
                    }

            ' Returns 0 for a zero or negative total, which covers an empty group without dividing
            ' by zero. Otherwise the result is rounded to two places with Decimal's default
            ' to-even midpoint rounding, e.g. 2 of 3 gives 66.67 and 1 of 8 gives 12.5.
            Dim percentCalculator = Function(value As Decimal, total As Decimal)
                                        Return If(total <= 0, 0, Math.Round(value / total * 100, 2))
                                    End Function

            ' ----------------
            ' 2) Setting results for each panel (numeric, weighted absolute, percent, weighted percent
            ' ----------------
            Select Case ResultType
                Case ResultsTypeEnumeration.Numeric
                    myNewGroupVoteSummary.YesVoteCount = yesGroupCount
                    myNewGroupVoteSummary.NoVoteCount = noGroupCount
                    myNewGroupVoteSummary.PresentCount = presentGroupCount
                    ' AbsentCount is forced to 0 under IgnoreNonVoters, while PresentCount is
                    ' shown even when it is not part of TotalVoteCount.
                    myNewGroupVoteSummary.AbsentCount = If(voteRuleIgnoreNonVoters, 0, absentGroupCount)
                    myNewGroupVoteSummary.TotalVoteCount = totalGrpVoteCount
                Case ResultsTypeEnumeration.WeightedAbsolute
                    myNewGroupVoteSummary.YesVoteCount = yesGroupWeightedCount
                    myNewGroupVoteSummary.NoVoteCount = noGroupWeightedCount
                    myNewGroupVoteSummary.PresentCount = presentGroupWeightedCount
                    myNewGroupVoteSummary.AbsentCount = If(voteRuleIgnoreNonVoters, 0, absentGroupWeightedCount)
                    myNewGroupVoteSummary.TotalVoteCount = totalGrpWeightedCount
                Case ResultsTypeEnumeration.Percent
                    myNewGroupVoteSummary.YesVoteCount = percentCalculator(yesGroupCount, totalGrpVoteCountPercent)
                    myNewGroupVoteSummary.NoVoteCount = percentCalculator(noGroupCount, totalGrpVoteCountPercent)
                    myNewGroupVoteSummary.PresentCount = If(Enable3rdAnswerOption,
                                                            percentCalculator(presentGroupCount, totalGrpVoteCountPercent),
                                                            0)
                    myNewGroupVoteSummary.AbsentCount = If(voteRuleIgnoreNonVoters,
                                                           0,
                                                           percentCalculator(absentGroupCount,
                                                                             totalGrpVoteCountPercent))

                    ' The total is fixed at 100 rather than summed from the rounded parts, so the
                    ' shown parts can differ slightly from 100; three equal parts of 33.33, for
                    ' example, add to 99.99.
                    myNewGroupVoteSummary.TotalVoteCount = 100
                Case ResultsTypeEnumeration.WeightedPercent
                    myNewGroupVoteSummary.YesVoteCount = percentCalculator(yesGroupWeightedCount,
                                                                           totalGrpWeightedCountPercent)
                    myNewGroupVoteSummary.NoVoteCount = percentCalculator(noGroupWeightedCount,
                                                                          totalGrpWeightedCountPercent)
                    myNewGroupVoteSummary.PresentCount = If(Enable3rdAnswerOption,
                                                            percentCalculator(presentGroupWeightedCount,
                                                                              totalGrpWeightedCountPercent), 0)
                    myNewGroupVoteSummary.AbsentCount = If(voteRuleIgnoreNonVoters,
                                                           0,
                                                           percentCalculator(absentGroupWeightedCount,
                                                                             totalGrpWeightedCountPercent))
                    myNewGroupVoteSummary.TotalVoteCount = 100
            End Select

            myNewGroupVoteSummary.IsPercent = (ResultType = ResultsTypeEnumeration.Percent OrElse
                                               ResultType = ResultsTypeEnumeration.WeightedPercent)

            ' ----------------
            ' 3) Determine Pass/Fail (and show and hide the summary if necessary)
            ' ----------------
            Dim isWeighted = (ResultType = ResultsTypeEnumeration.WeightedAbsolute OrElse
                              ResultType = ResultsTypeEnumeration.WeightedPercent)

            ' Pass/fail uses weighted figures in both weighted modes and plain counts otherwise.
            ' It is always measured against the absolute total, not the percent denominator,
            ' whatever ResultType displays.
            Dim curGrpAnswer As Decimal = If(isWeighted, yesGroupWeightedCount, yesGroupCount)
            Dim curGrpTotalCount As Decimal = If(isWeighted, totalGrpWeightedCount, totalGrpVoteCount)

            Dim yesResultPercent = percentCalculator(curGrpAnswer, curGrpTotalCount)

            If CurrentTopicVotingRule IsNot Nothing Then
                Select Case CurrentTopicVotingRule.Rule
                    Case VotingRuleEnum.SimpleMajority
                        ' Yes must be strictly above half: 2 of 4 gives 50 and fails, while 3 of 5
                        ' gives 60 and passes.
                        myNewGroupVoteSummary.IsPassed = yesResultPercent > 50
                    Case VotingRuleEnum.TwoByThreeMajority
                        ' The comparison runs on the rounded value, so 2 of 3 (66.67) passes and 3
                        ' of 5 (60) fails.
                        myNewGroupVoteSummary.IsPassed = yesResultPercent >= 66.67D

                    Case VotingRuleEnum.Custom
                        ' One defined value serves both branches. With IsCustomSubRulePercent set
                        ' it is read as a percentage; otherwise it is a minimum Yes count,
                        ' weighted or plain. A value of 5 then passes once 5 Yes votes or weight
                        ' units are cast, whatever the size of the group.
                        Dim myCustomPercent = CType(CurrentTopicVotingRule.DefinedPassPercentag, Decimal)

                        ' If custom percent type is total "present and eligible voter count", 
                        '   we do not care about weighted or not.  
                        ' No need to check result is percent/weighted type. 
                        ' If custom percent type is "present and eligible voter count", (PSC: 8655)
                        '   we care about weighted or not.
                        If CurrentTopicVotingRule.IsCustomSubRulePercent Then ' Best calculation for custom "present and eligible voter count"
                            myNewGroupVoteSummary.IsPassed = yesResultPercent >= myCustomPercent
                        Else
                            ' Regular calculations for custom that not talking "present and eligible voter count"
                            ' Will be also called for all multiple custom calculations that might not require to be weighted "present and eligible voter count" (PSC: 8655)
                            myNewGroupVoteSummary.IsPassed = curGrpAnswer >= myCustomPercent
                        End If
                End Select
            End If

            ' IsPassed is never assigned when CurrentTopicVotingRule is Nothing or its Rule
            ' matches none of the three cases, so the status then follows the summary's initial
            ' IsPassed value.
            myNewGroupVoteSummary.StatusText = If((myNewGroupVoteSummary.IsPassed), "Passed", "Failed")
            myNewGroupVoteSummary.YesResultsText = YesResultsText
            myNewGroupVoteSummary.NoResultsText = NoResultsText

            GroupVoteSummaries.Add(myNewGroupVoteSummary)
        Next
    End Sub

    ''' <summary>
    ''' Callers pass the property name explicitly; without an argument, CallerMemberName supplies
    ''' the name of the calling member.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional PropertyName As String = "")
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

#End Region

End Class
