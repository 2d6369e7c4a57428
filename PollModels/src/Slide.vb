Imports System.ComponentModel

''' <summary>
''' One slide of a session: its picture or media, its question and how votes on it are taken.
''' SlideOrdinal counts the slides from 1; PollOrdinal is the number of the poll taken on it
''' (0 while it has not been polled).
''' </summary>
<Serializable()>
Public Class Slide

    Public Enum SlideTypeEnumeration
        SingleVote = 0
        MultiVote = 1
        Timeline = 2
        Demographic = 3
        Feedback = 4
        Comparison = 5
        Report = 6
        Media = 7
        Video = 8
        Audio = 9
        AudioOnDorravo = 10
        AV = 11
        PollMedia = 12
        TimelineMedia = 13
        ImageWithChart = 14
        Slide = 15
        PollName = 16
        LongAnswers = 17
        AutoLongAnswers = 18
        AutoMultipleChoice = 19
        TrueFalse = 20
        FourChoice = 21
        NineChoice = 22
        Keypad = 23
        LiveMobileVote = 25
        LiveSurvey = 26
        MOTION_SLIDE = 27
        FilteredByQuestion = 28
        ComparedResponses = 29
        IndividualScores = 30
        TeamScores = 31
        FastestResponder = 32
        ' A timeline slide is a video that keypads click along with.
        Clickers = Timeline
        QuestionAnswer = SingleVote
        QUESTION_SLIDE = SingleVote
        VotingSlide = SingleVote
        MultiVoteSlide = MultiVote
        SlideTypeMultiVote = MultiVote
    End Enum

    Public Enum PollingDispositionEnumeration
        Undefined = 0
        Active = 1
        MustVote = 2
        PollingWithResponseCollected = 3
        Always = Active
    End Enum

    ''' <summary>
    ''' The local store reads two collections: AllResponses (each keypad's latest response) and
    ''' LastOnly (every response). The other names are the ones callers read them under.
    ''' </summary>
    Public Enum ResponseCollectionTypeEnumeration
        AllResponses = 0
        Anonymous = 1
        MostRecentPressOnly = 3
        Standard = AllResponses
        TRIVIA_COLLECTION = AllResponses
        LiveSurveyQuestionResponses = AllResponses
        Committed = AllResponses
        Uncommitted = AllResponses
        GENERAL_POLL_COLLECTION = AllResponses
        PollingQuestionResponses = AllResponses
        Official = AllResponses
        Reponse = AllResponses
        Results = AllResponses
        RawResponses = AllResponses
        Selections = MostRecentPressOnly
        Timeline = MostRecentPressOnly
        LastOnly = MostRecentPressOnly
        Current = MostRecentPressOnly
    End Enum

    ''' <summary>
    ''' How many answers a keypad gives on a multi-vote slide: up to the number, or exactly it.
    ''' </summary>
    Public Enum MaxResponseTypeEnumeration
        [Default] = 0
        EqualOrLessThanMaxNumberOfResponses = 1
        FixNumberSelected = 2
        Variable = EqualOrLessThanMaxNumberOfResponses
        Fixed = FixNumberSelected
        FixedResponses = FixNumberSelected
    End Enum

    Public Property SlideOrdinal As Integer
    Public Property PollOrdinal As Integer
    Public Property TimelineFilterID As Integer
    Public Property SlideTypeID As Integer
    Public Property SlideType As SlideTypeEnumeration = SlideTypeEnumeration.SingleVote
    Public Property MasterSlideKey As String = String.Empty
    Public Property MasterSlideExternalID As String = String.Empty
    Public Property MediaAssetKey As String = String.Empty
    Public Property SlideGroupID As Integer
    Public Property Question As New Question
    Public Property VotingRule As New VotingRule
    Public Property PollingDisposition As PollingDispositionEnumeration = PollingDispositionEnumeration.Active
    Public Property ResponseCollectionType As ResponseCollectionTypeEnumeration = ResponseCollectionTypeEnumeration.Standard
    Public Property AllowRepeatSelection As Boolean
    Public Property MaxParticipantResponse As Integer
    Public Property NumberOfResponsesPerKeypad As Integer
    Public Property MaxResponseType As MaxResponseTypeEnumeration = MaxResponseTypeEnumeration.Default
    Public Property FilteredSlideOrdinal As Integer
    Public Property FilterSlideOrdinal As Integer
    Public Property FilterAnswerOrdinal As Integer
    Public Property CompareSlide1Ordinal As Integer
    Public Property CompareSlide2Ordinal As Integer
    Public Property SlideImageURL As String = String.Empty
    Public Property SlideVideoUrl As String = String.Empty
    Public Property SlideAudioUrl As String = String.Empty
    Public Property IsVideoSlide As Boolean
    Public Property IsAudioSlide As Boolean
    Public Property IsTimeline As Boolean
    Public Property VideoLengthInSeconds As Integer
    Public Property IsAnonymous As Boolean
    Public Property IsVisible As Boolean = True
    Public Property EditorName As String = String.Empty
    Public Property Notes As String = String.Empty
    Public Property MotionPersonName As String = String.Empty
    Public Property SecondPersonName As String = String.Empty
    ''' <summary>
    ''' A slide whose result was decided before the session (not voted on here), and that result.
    ''' </summary>
    Public Property PreVotedSlide As Boolean
    Public Property PreVotedResult As String = String.Empty
    Public Property Initials As String = String.Empty
    ''' <summary>
    ''' Set when the topic's text was changed and saved again after its poll.
    ''' </summary>
    Public Property IsTopicResaved As Boolean

    ''' <summary>
    ''' The slide's poll ordinal.
    ''' </summary>
    <LiteDB.BsonIgnore()>
    Public ReadOnly Property Ordinal As Integer
        Get
            Return PollOrdinal
        End Get
    End Property

    ''' <summary>
    ''' A slide of a game session (ARModels) with its question and answers.
    ''' </summary>
    Public Shared Function ConvertARSlide(ByVal TargetARSlide As ARModels.Slide) As Slide
        Dim Result As New Slide
        Try
            Result.SlideOrdinal = TargetARSlide.SlideOrdinal
            Result.PollOrdinal = TargetARSlide.PollOrdinal
            If TargetARSlide.Question IsNot Nothing Then
                Result.Question.QuestionText = TargetARSlide.Question.QuestionText
                Result.Question.Answers = Answer.ConvertARAnswers(TargetARSlide.Question.Answers)
            End If
        Catch ex As Exception
            Common.HandleException("ConvertARSlide()", ex)
        End Try
        Return Result
    End Function
End Class
