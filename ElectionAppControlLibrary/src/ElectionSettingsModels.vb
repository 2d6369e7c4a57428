' Plain settings and state containers for a voting question. The multi-vote limits and the grid
' dimensions each offer a Clone that copies every property into a new instance, so a caller can
' edit the copy without changing the stored settings. QuestionState gathers the counts, rules,
' participants, answers and groups for one question as public fields. Its collections are created
' empty on construction, so they are not Nothing until something reassigns them.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel

Public Class MultiVoteSettings
    Public Property IsEnabled As Boolean = False
    ''' <summary>
    ''' Defaults to one vote, and IsEnabled starts False, so a new instance describes single-vote
    ''' polling until it is changed.
    ''' </summary>
    Public Property MaxVotes As Integer = 1
    Public Property IsFixedVotesRequired As Boolean = False
    Public Property AllowRepeatSelection As Boolean = False

    Public Function Clone() As MultiVoteSettings
        Return New MultiVoteSettings() With {
            .AllowRepeatSelection = Me.AllowRepeatSelection,
            .IsEnabled = Me.IsEnabled,
            .IsFixedVotesRequired = Me.IsFixedVotesRequired,
            .MaxVotes = Me.MaxVotes
        }
    End Function
End Class


Public Class QuestionGridSettings
    ''' <summary>
    ''' The default grid is 9 rows by 4 columns, which is 36 cells.
    ''' </summary>
    Public Property Rows As Integer = 9
    Public Property Cols As Integer = 4

    Public Function Clone() As QuestionGridSettings
        Return New QuestionGridSettings() With {
            .Rows = Me.Rows,
            .Cols = Me.Cols
        }
    End Function
End Class

Public Class QuestionState
    ''' <summary>
    ''' The yes, no and abstain counts are kept as strings, while the total below is a Decimal.
    ''' </summary>
    Public YesResultsCount As String
    Public NoResultsCount As String
    Public AbstainResultsCount As String
    Public TotalVoteCount As Decimal
    Public StatusText As String
    Public VotingRule As String
    Public DisplayParticipants As New List(Of PollModels.GridParticipantSnapshot)
    Public Answers As New ObservableCollection(Of ElectionAnswer)
    Public ResultsDisplayIndex As Integer
    Public PollSlideOrdinal As Integer
    Public isScreenShotSaved As Boolean = False
    Public SessionVotingRule As VotingRule
    Public TopicVotingRule As VotingRule
    Public Force100Percent As Boolean
    Public ParticipantGroups As New ObservableCollection(Of PollModels.ParticipantGroupSnapshot)
    Public BlockingEnabled As Boolean
    Public IsOnline As Boolean = False
    Public Count3rdAnswerVote As Boolean = False
    Public AllowedGroups As New List(Of String)
End Class
