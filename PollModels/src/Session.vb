Imports System.ComponentModel
Imports LiteDB

''' <summary>
''' A session: a template (slides and questions), a master or a polling session (the template's
''' slides with the polls taken and the live state of the slide show). LiteDBRepository keeps it
''' under SessionKey.
''' </summary>
<Serializable()>
Public Class Session

    ''' <summary>
    ''' The parts of the program name the kinds of session differently; names on one line stand
    ''' for the same kind.
    ''' </summary>
    Public Enum SessionTypeEnumeration
        Unknown = 0
        TemplateSession = 1
        PollingSession = 2
        MasterSession = 3
        Device = PollingSession
        Slide = 5
        Discussion = 6
        PendingUpload = 7
        Posts = 8
        Template = TemplateSession
        SessionTemplate = TemplateSession
        Polling = PollingSession
        PollSession = PollingSession
        Poll = PollingSession
        Polls = PollingSession
        PollingData = PollingSession
        Live = PollingSession
        CapturedResponses = PollingSession
        Instant = PollingSession
        Archive = PollingSession
        EzVote = PollingSession
        Master = MasterSession
        MasterTemplate = MasterSession
        MasterPollingSession = MasterSession
        Manual = MasterSession
    End Enum

    ''' <summary>
    ''' Where a stored session stands in its life: in use, archived, in the recycle bin or soft
    ''' deleted.
    ''' </summary>
    Public Enum SessionState
        NotSet = 0
        Active = 1
        Archived = 2
        SoftDeleted = 3
        Recycled = 4
        Missing = 5
        UnSynchronized = 6
        Initial = 7
        Dormant = 8
        Completed = 9
        Normal = Active
        Live = Active
        Opened = Active
        StartSession = Active
        Template = Active
        Closed = Archived
        ClosedArchived = Archived
        Deleted = SoftDeleted
        ClosedDeleted = SoftDeleted
        PendingDelete = Archived
    End Enum

    ''' <summary>
    ''' 0 = idle, 1 = open, 2 = closed: the numbers the audience view and the presenter read.
    ''' </summary>
    Public Enum PollingStateEnumeration
        Idle = 0
        Open = 1
        Closed = 2
        Polling_Is_Paused = 4
        Unknown = Idle
        NotPolling = Idle
        NotInitiated = Idle
        NotYetActive = Idle
        Ready = Idle
        OpenForPolling = Open
        PollingOpen = Open
        Polling = Open
        InProgress = Open
        ClosePolling = Closed
        PollingClosed = Closed
        Locked = Closed
    End Enum

    Public Enum SlideShowStateEnumeration
        Unknown = 0
        Idle = 1
        Hidden = 2
        Presenting = 3
        PollOpen = 4
        PollClosed = 5
        PollResultsDisplay = 6
        ResultsClosed = 7
        Closed = 8
        In_Slideshow_Paused = 9
        NotSet = Unknown
        NotStarted = Idle
        Stopped = Idle
        [Stop] = Idle
        Active = Presenting
        Started = Presenting
        SessionStarted = Presenting
        Play = Presenting
        Slideshow = Presenting
        SlideActive = Presenting
        Intro = Presenting
        Edit = Presenting
        OpenPolling = PollOpen
        OpenPollingView = PollOpen
        Polling = PollOpen
        PollingInitiatedAndInProgress = PollOpen
        ClosePolling = PollClosed
        PollingClosed = PollClosed
        Summary = PollResultsDisplay
        CloseResults = ResultsClosed
        Pause = In_Slideshow_Paused
    End Enum

    Public Enum ResponseInputTypeEnumeration
        Keypad = 0
        Web = 1
    End Enum

    ''' <summary>
    ''' Where a polling session stands with its copy in the cloud.
    ''' </summary>
    Public Enum SyncStatusEnumeration
        None = 0
        PreVote = 1
        PostVote = 2
        Synchronized = 3
    End Enum

    <BsonId()>
    Public Property SessionKey As String = String.Empty
    Public Property SessionName As String = String.Empty
    Public Property SessionType As SessionTypeEnumeration = SessionTypeEnumeration.Unknown
    Public Property State As SessionState = SessionState.Active
    Public Property IsTemplateSession As Boolean
    Public Property IsTemplateSyncRequired As Boolean
    Public Property LastModifiedDate As Date = Now
    Public Property CreatedDate As Date = Now
    Public Property DatePollStarted As Date
    Public Property TemplateSessionKey As String = String.Empty
    Public Property TemplateName As String = String.Empty
    Public Property OriginalSessionKey As String = String.Empty
    Public Property PostSyncSessionKey As String = String.Empty
    Public Property IsSynced As Boolean
    Public Property SyncStatus As SyncStatusEnumeration = SyncStatusEnumeration.None
    Public Property IsUsedAfterSync As Boolean
    Public Property IsProcessed As Boolean
    Public Property PollingDataId As String = "0"
    Public Property SiblingPollSessionIds As New List(Of String)
    Public Property Slides As New BindingList(Of Slide)
    Public Property Polls As New BindingList(Of Poll)
    Public Property SlideGroups As New BindingList(Of SlideGroup)
    Public Property Tags As New List(Of Tag)
    Public Property MetadataKeyValuePairs As New BindingList(Of MetadataKeyValuePair)
    Public Property SearchKeyValuePairs As New BindingList(Of SearchKeyValuePair)
    Public Property NonPolledTopics As New List(Of NonPolledQuestion)
    Public Property TemplateSettings As New TemplateSettings
    Public Property TimelineFilters As New List(Of TimelineFilter)
    Public Property AudienceView As New AudienceView
    Public Property PresenterView As New PresenterView
    Public Property ParticipantView As New ParticipantView
    Public Property IsRemoteControlEnabled As Boolean
    Public Property ResponseInputType As ResponseInputTypeEnumeration = ResponseInputTypeEnumeration.Keypad
    Public Property ActivePollSlideOrdinal As Integer
    Public Property ActivePollSlideMediaAssetLocator As String = String.Empty
    Public Property WebParticipantCount As Integer
    Public Property PollingState As PollingStateEnumeration = PollingStateEnumeration.Idle
    Public Property SlideShowState As SlideShowStateEnumeration = SlideShowStateEnumeration.Hidden

    ''' <summary>
    ''' A session is a timeline session when one of its slides is a timeline slide.
    ''' </summary>
    <BsonIgnore()>
    Public ReadOnly Property IsTimelineSession As Boolean
        Get
            Return Slides IsNot Nothing AndAlso Slides.Any(Function(s) s.IsTimeline OrElse s.SlideType = Slide.SlideTypeEnumeration.Timeline)
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal GenerateKey As Boolean)
        Try
            If GenerateKey Then Me.SessionKey = Common.GenerateNewKey()
            ' The key the session is stored under again when it stops being the active session "0".
            Me.OriginalSessionKey = Me.SessionKey
        Catch ex As Exception
            Common.HandleException("New(" & GenerateKey & ")", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Starts a polling session from a template: the template's slides, groups, metadata, views
    ''' and settings, under a key of its own, with no polls yet.
    ''' </summary>
    Public Sub New(ByVal GenerateKey As Boolean, ByVal TemplateSession As Session)
        Me.New(GenerateKey)
        Try
            If TemplateSession Is Nothing Then Exit Sub
            With TemplateSession
                Me.SessionName = .SessionName
                Me.SessionType = SessionTypeEnumeration.PollingSession
                Me.IsTemplateSession = False
                Me.TemplateSessionKey = .SessionKey
                Me.TemplateName = .SessionName
                Me.Slides = New BindingList(Of Slide)(.Slides.ToList())
                Me.SlideGroups = New BindingList(Of SlideGroup)(.SlideGroups.ToList())
                Me.MetadataKeyValuePairs = New BindingList(Of MetadataKeyValuePair)(.MetadataKeyValuePairs.ToList())
                Me.SearchKeyValuePairs = New BindingList(Of SearchKeyValuePair)(.SearchKeyValuePairs.ToList())
                Me.Tags = New List(Of Tag)(.Tags)
                Me.NonPolledTopics = New List(Of NonPolledQuestion)(.NonPolledTopics)
                Me.TemplateSettings = .TemplateSettings
                Me.TimelineFilters = New List(Of TimelineFilter)(.TimelineFilters)
                If .AudienceView IsNot Nothing Then Me.AudienceView = New AudienceView(.AudienceView.ToCSVString())
                If .PresenterView IsNot Nothing Then Me.PresenterView = New PresenterView(.PresenterView.ToCSVString())
                If .ParticipantView IsNot Nothing Then Me.ParticipantView = New ParticipantView(.ParticipantView.ToCSVString())
                Me.IsRemoteControlEnabled = .IsRemoteControlEnabled
                Me.ResponseInputType = .ResponseInputType
            End With
        Catch ex As Exception
            Common.HandleException("New(" & GenerateKey & ", TemplateSession)", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The header that lists the session without its slides and polls.
    ''' </summary>
    Public Function ToSessionHeader() As SessionHeader
        Dim Result As New SessionHeader
        Try
            With Result
                .SessionKey = Me.SessionKey
                .SessionType = Me.SessionType
                .SessionName = Me.SessionName
                .LastModifiedDate = Me.LastModifiedDate
                .DatePollStarted = Me.DatePollStarted
                .IsSynced = Me.IsSynced
                .IsProcessed = Me.IsProcessed
                .Tags = New List(Of Tag)(Me.Tags)
                .IsTemplateSession = Me.IsTemplateSession
                .IsRemoteControlEnabled = Me.IsRemoteControlEnabled
                .ResponseInputType = Me.ResponseInputType
                .MetadataKeyValuePairs = Me.MetaDataString()
                .SearchKeyValuePairs = String.Join(", ", Me.SearchKeyValuePairs.Select(Function(p) p.SearchKey & "=" & p.SearchValue))
                .PollingState = Me.PollingState
                .SlideShowState = Me.SlideShowState
                .WebParticipantCount = Me.WebParticipantCount
                .SlideCount = Me.Slides.Count
                .PollCount = Me.Polls.Count
                .ActivePollSlideOrdinal = Me.ActivePollSlideOrdinal
                .ActivePollSlideMediaAssetLocator = Me.ActivePollSlideMediaAssetLocator
                .PollingDataId = Me.PollingDataId
                If Me.ActivePollSlideOrdinal > 0 AndAlso Me.ActivePollSlideOrdinal <= Me.Slides.Count Then
                    Dim ActiveSlide As Slide = Me.Slides(Me.ActivePollSlideOrdinal - 1)
                    .ActivePollSlideType = ActiveSlide.SlideType
                    .ActivePollPollingDisposition = ActiveSlide.PollingDisposition
                    .ActivePollResponseCollectionType = ActiveSlide.ResponseCollectionType
                    .ActivePollSlideId = ActiveSlide.MasterSlideExternalID
                    If ActiveSlide.Question IsNot Nothing Then .ActivePollSlideAnswerCount = ActiveSlide.Question.Answers.Count
                End If
                If Me.Polls.Count > 0 Then
                    .MostRecentPollResponseCountPerAnswer = String.Join(",", Me.Polls(Me.Polls.Count - 1).ResponsesPerAnswer)
                End If
                .AudienceView = Me.AudienceView
                .PresenterView = Me.PresenterView
                .ParticipantView = Me.ParticipantView
            End With
        Catch ex As Exception
            Common.HandleException("ToSessionHeader()", ex)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Makes the audience view show the chart the template settings ask for: the chart type
    ''' ("bar", "column", "pie" or "none"), the background style and the answer labels.
    ''' </summary>
    Public Sub UpdateTemplateType()
        Try
            If Me.TemplateSettings Is Nothing OrElse Me.AudienceView Is Nothing Then Exit Sub
            Dim ChartType As AudienceView.GraphTypeEnumeration
            If [Enum].TryParse(Me.TemplateSettings.DefaultChartType, True, ChartType) Then Me.AudienceView.GraphType = ChartType
            Dim Style As AudienceView.BackgroundStyleEnumeration
            If [Enum].TryParse(Me.TemplateSettings.BackgroundStyle.ToString(), Style) Then Me.AudienceView.BackgroundStyle = Style
            Me.AudienceView.AnswerLabelType = If(Me.TemplateSettings.ChartLabelType = TemplateSettings.ChartLabelTypeEnum.Numeric,
                                                 AudienceView.AnswerLabelTypeEnumeration.Number,
                                                 AudienceView.AnswerLabelTypeEnumeration.Alphabetic)
        Catch ex As Exception
            Common.HandleException("UpdateTemplateType()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the value of the pair with the same key, or adds the pair when the key is new.
    ''' </summary>
    Public Sub UpdateOrInsertMetadataKeyValuePair(ByVal TargetMetadataKeyValuePair As MetadataKeyValuePair)
        Try
            Dim Existing As MetadataKeyValuePair = Me.MetadataKeyValuePairs.FirstOrDefault(Function(p) p.MetadataKey = TargetMetadataKeyValuePair.MetadataKey)
            If Existing Is Nothing Then
                Me.MetadataKeyValuePairs.Add(TargetMetadataKeyValuePair)
            Else
                Existing.MetadataValue = TargetMetadataKeyValuePair.MetadataValue
            End If
        Catch ex As Exception
            Common.HandleException("UpdateOrInsertMetadataKeyValuePair()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The metadata as one line, for example "Venue=Hall A, Date=May 5".
    ''' </summary>
    Public Function MetaDataString() As String
        Return String.Join(", ", Me.MetadataKeyValuePairs.Select(Function(p) p.MetadataKey & "=" & p.MetadataValue))
    End Function

    ''' <summary>
    ''' The polled slides in the order they were polled (by poll ordinal).
    ''' </summary>
    Public Function PolledSlidesInPollingOrder() As BindingList(Of Slide)
        Return New BindingList(Of Slide)(Me.Slides.Where(Function(s) s.PollOrdinal > 0).OrderBy(Function(s) s.PollOrdinal).ToList())
    End Function

    Public Function ReOrderSlidesBySlideOrdinal(ByVal TargetSlides As BindingList(Of Slide)) As BindingList(Of Slide)
        Return New BindingList(Of Slide)(TargetSlides.OrderBy(Function(s) s.SlideOrdinal).ToList())
    End Function

    ''' <summary>
    ''' Numbers the polls 1, 2, 3 in the order of the slides they were taken on, and gives each
    ''' polled slide the number of its poll.
    ''' </summary>
    Public Sub AssignPollOrdinal()
        Try
            Dim PollOrdinal As Integer = 0
            For Each TargetPoll As Poll In Me.Polls.OrderBy(Function(p) p.SlideOrdinal).ToList()
                PollOrdinal += 1
                TargetPoll.PollOrdinal = PollOrdinal
                For Each TargetSlide As Slide In Me.Slides.Where(Function(s) s.SlideOrdinal = TargetPoll.SlideOrdinal)
                    TargetSlide.PollOrdinal = PollOrdinal
                Next
            Next
        Catch ex As Exception
            Common.HandleException("AssignPollOrdinal()", ex)
        End Try
    End Sub

    Public Function GetSlideType(ByVal TargetSlideOrdinal As Integer) As Slide.SlideTypeEnumeration
        Dim TargetSlide As Slide = Me.Slides.FirstOrDefault(Function(s) s.SlideOrdinal = TargetSlideOrdinal)
        If TargetSlide Is Nothing Then Return Slide.SlideTypeEnumeration.SingleVote
        Return TargetSlide.SlideType
    End Function

    ''' <summary>
    ''' Takes over a game session (ARModels): its name, slides with their questions and answers,
    ''' and polls. The session keeps its own key.
    ''' </summary>
    Public Sub ConvertARModelSession(ByVal TargetARSession As ARModels.Session)
        Try
            Me.SessionName = TargetARSession.SessionName
            Me.IsTemplateSession = TargetARSession.IsTemplateSession
            Me.Slides = New BindingList(Of Slide)
            For Each ARSlide As ARModels.Slide In TargetARSession.Slides
                Me.Slides.Add(Slide.ConvertARSlide(ARSlide))
            Next
            Me.Polls = New BindingList(Of Poll)
            For Each ARPoll As ARModels.Poll In TargetARSession.Polls
                Me.Polls.Add(New Poll(ARPoll.PollOrdinal, False) With {.SlideOrdinal = ARPoll.SlideOrdinal, .PollDateTime = ARPoll.PollDateTime})
            Next
        Catch ex As Exception
            Common.HandleException("ConvertARModelSession()", ex)
        End Try
    End Sub
End Class
