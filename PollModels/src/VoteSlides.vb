''' <summary>
''' The responses held in memory for one slide that takes a single vote per participant, keyed
''' by participant.
''' </summary>
Public Class SingleVoteSlide
    Public Property SlideOrdinal As Integer
    ''' <summary>
    ''' True: a new press replaces the participant's earlier one.
    ''' </summary>
    Public Property UseMostRecentResponse As Boolean
    Public Property VoteOverwrite As Boolean
    Public Property ResponseCollection As New Dictionary(Of String, Response)

    Public Sub New(ByVal SlideOrdinal As Integer, ByVal UseMostRecentResponse As Boolean, ByVal VoteOverwrite As Boolean)
        Me.SlideOrdinal = SlideOrdinal
        Me.UseMostRecentResponse = UseMostRecentResponse
        Me.VoteOverwrite = VoteOverwrite
    End Sub
End Class

''' <summary>
''' The responses held in memory for one slide on which a keypad gives several answers, keyed by
''' keypad. NumberOfResponsesPerKeypad -1 means no limit.
''' </summary>
Public Class MultiVoteSlide
    Public Property NumberOfResponsesPerKeypad As Integer
    Public Property AllowRepeatSelection As Boolean
    Public Property MaxResponseType As Slide.MaxResponseTypeEnumeration
    Public Property VoteOverwrite As Boolean
    Public Property ResponseCollection As New Dictionary(Of String, List(Of Response))

    Public Sub New(ByVal NumberOfResponsesPerKeypad As Integer, ByVal AllowRepeatSelection As Boolean, ByVal MaxResponseType As Slide.MaxResponseTypeEnumeration, ByVal VoteOverwrite As Boolean)
        Me.NumberOfResponsesPerKeypad = NumberOfResponsesPerKeypad
        Me.AllowRepeatSelection = AllowRepeatSelection
        Me.MaxResponseType = MaxResponseType
        Me.VoteOverwrite = VoteOverwrite
    End Sub
End Class

''' <summary>
''' The multi-vote slides held in memory, keyed by slide ordinal.
''' </summary>
Public Class MultiVoteDataStore
    Public Property MultiVoteResponses As New Dictionary(Of String, MultiVoteSlide)
End Class
