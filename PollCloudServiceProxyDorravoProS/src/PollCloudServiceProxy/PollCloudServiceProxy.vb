Imports PollCloudServiceProxy.DorravoProServiceReference
Imports PollModels
Imports OutcomesModels
Namespace Global.PollCloudServiceProxy
''' <summary>
''' Wraps the generated service client. Each public method converts its PollModels or OutcomesModels
''' arguments to DorravoProServiceReference contracts, makes one service call on a new client,
''' converts any result back and closes that client. The class holds no fields, so nothing is shared
''' between calls.
''' </summary>
Public Class PollCloudServiceProxy


#Region " Private Helper Methods "

    ''' <summary>
    ''' Always throws, so callers never continue past their HandleException call. It walks the
    ''' InnerException chain from the outermost exception inward and joins every Message, each
    ''' followed by vbCrLf, into one new System.Exception. For an outer "Save failed" wrapping an
    ''' inner "Timeout", the new message is "Save failed" &amp; vbCrLf &amp; "Timeout" &amp; vbCrLf.
    ''' Only the text is passed on. The new exception carries neither the original exception types
    ''' nor their stack traces, so failures inside the Try blocks of this class reach callers only
    ''' as plain System.Exception.
    ''' </summary>
    Private Sub HandleException(ByVal TargetException As System.Exception, ByVal ContextMessage As String)
        ' Starting from an empty string means nothing comes before the first exception's text, and
        ' every line, the last one included, ends with its own vbCrLf. A chain of three exceptions
        ' therefore gives three lines and three line breaks, with no line break left out at the
        ' end.
        Dim ResultMessage As String = ""
        ' The walk uses its own variable, so TargetException itself is left as it was passed in.
        ' Each pass follows exactly one InnerException link, from the outermost exception inward.
        Dim CurrentException As System.Exception = TargetException

        ' The loop ends once the innermost exception, whose InnerException is Nothing, has been
        ' added. An exception with no inner exception gives a single line.
        Do Until CurrentException Is Nothing
            ' Messages pile up across nested converters. Say ToWCFAnswer fails with a message M
            ' that has no inner exception. It throws M & vbCrLf. ToWCFQuestion catches that plain
            ' exception and throws M & vbCrLf & vbCrLf. Once ToWCFSlide, ToWCFSession and
            ' PutMasterSession have each done the same, the caller sees M followed by five line
            ' breaks.
            ResultMessage = ResultMessage & CurrentException.Message & vbCrLf
            ' The step inward happens after the append, so messages keep outermost-first order.
            ' The loop stops right after the exception whose InnerException is Nothing.
            CurrentException = CurrentException.InnerException
        Loop

        ' Because this line always runs, the Return statements that follow each Catch in this
        ' class are only reached when the Try block finished without error. A converter therefore
        ' never hands back a half-filled object.
        Throw New Exception(ResultMessage)
    End Sub

    ''' <summary>
    ''' Converting a header is a flat field copy plus three nested view conversions. Unlike
    ''' ToWCFSession, it builds no new pair lists and converts no slides, polls or slide groups. The
    ''' header carries SlideCount and PollCount instead of those collections.
    ''' </summary>
    Private Function ToWCFSessionHeader(ByVal ClientSessionHeader As PollModels.SessionHeader) As DorravoProServiceReference.SessionHeader

        ' Created outside the Try so it is still in scope for the Return after End Try. It starts
        ' as a new contract header, and the assignments below fill it in one field at a time.
        Dim ResultWCFSessionHeader As New DorravoProServiceReference.SessionHeader
        Try
            ' A Nothing ClientSessionHeader does not fail on the With line itself. The first
            ' member read, .SessionKey, raises the error, so no field of the result is set before
            ' control reaches the Catch.
            With ClientSessionHeader
                ResultWCFSessionHeader.SessionKey = .SessionKey
                ResultWCFSessionHeader.SessionType = .SessionType
                ResultWCFSessionHeader.SessionName = .SessionName
                ' Search and metadata pairs are assigned here as whole values. ToWCFSession
                ' instead converts them element by element.
                ResultWCFSessionHeader.SearchKeyValuePairs = .SearchKeyValuePairs
                ResultWCFSessionHeader.MetadataKeyValuePairs = .MetadataKeyValuePairs
                ResultWCFSessionHeader.LastModifiedDate = .LastModifiedDate
                ResultWCFSessionHeader.IsTemplateSession = .IsTemplateSession
                ResultWCFSessionHeader.IsRemoteControlEnabled = .IsRemoteControlEnabled
                ResultWCFSessionHeader.ResponseInputType = .ResponseInputType
                ResultWCFSessionHeader.SlideCount = .SlideCount
                ResultWCFSessionHeader.PollingState = .PollingState
                ResultWCFSessionHeader.SlideShowState = .SlideShowState
                ' ActivePollSlideAnswerCount and the per-answer response counts are copied as
                ' values. Nothing here recomputes them from polls or responses, so they arrive
                ' exactly as the model header holds them.
                ResultWCFSessionHeader.ActivePollSlideAnswerCount = .ActivePollSlideAnswerCount
                ResultWCFSessionHeader.MostRecentPollResponseCountPerAnswer = .MostRecentPollResponseCountPerAnswer
                ' PollCount, ActivePollSlideOrdinal and the other active-poll fields are copied
                ' without any check against SlideCount or against each other. Any consistency
                ' between them is whatever the source header already had.
                ResultWCFSessionHeader.PollCount = .PollCount
                ResultWCFSessionHeader.ActivePollSlideOrdinal = .ActivePollSlideOrdinal
                ResultWCFSessionHeader.ActivePollSlideType = .ActivePollSlideType
                ResultWCFSessionHeader.ActivePollSlideMediaAssetLocator = .ActivePollSlideMediaAssetLocator
                ResultWCFSessionHeader.ActivePollPollingDisposition = .ActivePollPollingDisposition
                ResultWCFSessionHeader.ActivePollResponseCollectionType = .ActivePollResponseCollectionType
                ResultWCFSessionHeader.WebParticipantCount = .WebParticipantCount
                ' The three views are converted without a Nothing check. A Nothing view fails
                ' inside its converter's With block, and the whole header conversion then throws.
                ResultWCFSessionHeader.AudienceView = Me.ToWCFAudienceView(.AudienceView)
                ResultWCFSessionHeader.PresenterView = Me.ToWCFPresenterView(.PresenterView)
                ResultWCFSessionHeader.ParticipantView = Me.ToWCFParticipantView(.ParticipantView)

            End With
        Catch ex As Exception
            ' The caught exception and a label go to HandleException, and the call never returns.
            ' Control therefore leaves this method here for any failure in the block above,
            ' including one raised inside a nested view converter.
            HandleException(ex, "ToWCFSessionHeader()")
        End Try
        Return ResultWCFSessionHeader

    End Function

    ''' <summary>
    ''' Session conversion goes deeper than the header. Each collection is rebuilt element by
    ''' element through its own converter: ToWCFSearchKeyValuePair, ToWCFMetadataKeyValuePair,
    ''' ToWCFSlide, ToWCFPoll and ToWCFSlideGroup. The contract session therefore shares none of
    ''' these five lists with the model session. The three views are converted the same way as for a
    ''' header.
    ''' </summary>
    Private Function ToWCFSession(ByVal ClientSession As PollModels.Session) As DorravoProServiceReference.Session


        ' The contract lists are created before the Try because the loops below fill them with
        ' Add. An empty source collection therefore gives an empty list, never Nothing.
        Dim ResultWCFSession As New DorravoProServiceReference.Session
        ' Slides, polls and slide groups are the three lists that ToModelSession fills in the
        ' other direction without creating them first. Here each gets a fresh contract list before
        ' anything is added.
        ResultWCFSession.Slides = New System.ComponentModel.BindingList(Of DorravoProServiceReference.Slide)
        ResultWCFSession.Polls = New System.ComponentModel.BindingList(Of DorravoProServiceReference.Poll)
        ResultWCFSession.SlideGroups = New System.ComponentModel.BindingList(Of DorravoProServiceReference.SlideGroup)
        ' The two pair lists replace whatever a new contract session starts with. The number of
        ' pairs sent therefore equals the number in the model: two search pairs in, two contract
        ' pairs out.
        ResultWCFSession.SearchKeyValuePairs = New System.ComponentModel.BindingList(Of DorravoProServiceReference.SearchKeyValuePair)
        ResultWCFSession.MetadataKeyValuePairs = New System.ComponentModel.BindingList(Of DorravoProServiceReference.MetadataKeyValuePair)

        Try
            With ClientSession
                ' A Nothing ClientSession fails at this first member read. The lists created above
                ' are then dropped along with the rest of the result when HandleException throws.
                ResultWCFSession.SessionKey = .SessionKey
                ResultWCFSession.SessionType = .SessionType
                ResultWCFSession.LastModifiedDate = .LastModifiedDate
                ResultWCFSession.IsTemplateSession = .IsTemplateSession
                ResultWCFSession.SessionName = .SessionName
                ' OriginalSessionKey is copied next to SessionKey, and nothing here compares the
                ' two. A copied session keeps both values exactly as the model holds them.
                ResultWCFSession.OriginalSessionKey = .OriginalSessionKey

                ' The loops run in a fixed order: search pairs, metadata pairs, slides, polls,
                ' slide groups. Say the third slide fails. The pairs and the first two slides have
                ' already been added, but the partly filled session goes no further, because
                ' HandleException throws.
                For Each TargetClientSearchKeyValuePair As PollModels.SearchKeyValuePair In .SearchKeyValuePairs
                    ResultWCFSession.SearchKeyValuePairs.Add(ToWCFSearchKeyValuePair(TargetClientSearchKeyValuePair))
                Next

                For Each TargetClientMetadataKeyValuePair As PollModels.MetadataKeyValuePair In .MetadataKeyValuePairs
                    ResultWCFSession.MetadataKeyValuePairs.Add(ToWCFMetadataKeyValuePair(TargetClientMetadataKeyValuePair))
                Next

                ' Slides are appended in the model's order, and list position and SlideOrdinal
                ' travel separately. A model list holding ordinals 3, 1, 2 reaches the service in
                ' that same order with those same values. Nothing here sorts or renumbers.
                For Each TargetSlide As PollModels.Slide In .Slides
                    ResultWCFSession.Slides.Add(Me.ToWCFSlide(TargetSlide))
                Next

                ' Polls are rebuilt the same way through ToWCFPoll. Their link to slides exists
                ' only in the copied ordinal values, not in object references, so it survives
                ' conversion unchanged.
                For Each TargetPoll As PollModels.Poll In .Polls
                    ResultWCFSession.Polls.Add(Me.ToWCFPoll(TargetPoll))
                Next

                ' Slide groups come after slides and polls. Each slide's SlideGroupID is copied as
                ' a plain value in ToWCFSlide, and nothing here checks that a group with that ID
                ' is in this list.
                For Each TargetSlideGroup As PollModels.SlideGroup In .SlideGroups
                    ResultWCFSession.SlideGroups.Add(Me.ToWCFSlideGroup(TargetSlideGroup))
                Next

                ' These state fields are set only after every element conversion above has
                ' succeeded. They are copied as the model holds them and not derived from the
                ' collections just converted.
                ResultWCFSession.WebParticipantCount = .WebParticipantCount
                ResultWCFSession.SlideShowState = .SlideShowState
                ResultWCFSession.PollingState = .PollingState
                ResultWCFSession.ActivePollSlideOrdinal = .ActivePollSlideOrdinal
                ResultWCFSession.ActivePollSlideMediaAssetLocator = .ActivePollSlideMediaAssetLocator
                ResultWCFSession.IsRemoteControlEnabled = .IsRemoteControlEnabled
                ResultWCFSession.ResponseInputType = .ResponseInputType

                ' As in ToWCFSessionHeader, a Nothing view makes the whole session conversion
                ' throw.
                ResultWCFSession.AudienceView = Me.ToWCFAudienceView(.AudienceView)
                ResultWCFSession.PresenterView = Me.ToWCFPresenterView(.PresenterView)
                ResultWCFSession.ParticipantView = Me.ToWCFParticipantView(.ParticipantView)

            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFSession()")
        End Try
        Return ResultWCFSession

    End Function

    ''' <summary>
    ''' Slide conversion is mostly a flat copy. The only nested object is the question, which goes
    ''' through ToWCFQuestion and, through it, each answer via ToWCFAnswer.
    ''' </summary>
    Private Function ToWCFSlide(ByVal ClientSlide As PollModels.Slide) As DorravoProServiceReference.Slide
        Dim ResultWCFSlide As New DorravoProServiceReference.Slide

        Try
            With ClientSlide
                ' SlideOrdinal and the other ordinals below are copied as plain numbers. The
                ' converter never resolves them to other slides, so a renumbering in the model
                ' must already be reflected in these fields before conversion.
                ResultWCFSlide.SlideOrdinal = .SlideOrdinal
                ResultWCFSlide.MasterSlideKey = .MasterSlideKey
                ResultWCFSlide.MasterSlideExternalID = .MasterSlideExternalID
                ResultWCFSlide.MediaAssetKey = .MediaAssetKey
                ResultWCFSlide.ResponseCollectionType = .ResponseCollectionType
                ResultWCFSlide.PollingDisposition = .PollingDisposition
                ' SlideGroupID ties the slide to an entry in the session's SlideGroups by value
                ' only. It is copied unchanged even when no group with that ID exists.
                ResultWCFSlide.SlideGroupID = .SlideGroupID
                ' The question is converted only when present. A slide without one leaves the
                ' contract's Question at the value a new Slide starts with.
                If Not .Question Is Nothing Then
                    ' This is the only place where a contract Question is created for a slide. A
                    ' question that is present but has no answers still produces a contract
                    ' Question, with an empty Answers list.
                    ResultWCFSlide.Question = Me.ToWCFQuestion(.Question)
                End If
                ResultWCFSlide.PollOrdinal = .PollOrdinal
                ' The filter and compare ordinals that follow are copied for every slide whatever
                ' its SlideType. Each one travels with the value the model holds.
                ResultWCFSlide.SlideType = .SlideType
                ResultWCFSlide.FilteredSlideOrdinal = .FilteredSlideOrdinal
                ResultWCFSlide.FilterSlideOrdinal = .FilterSlideOrdinal
                ResultWCFSlide.FilterAnswerOrdinal = .FilterAnswerOrdinal
                ResultWCFSlide.CompareSlide1Ordinal = .CompareSlide1Ordinal
                ResultWCFSlide.CompareSlide2Ordinal = .CompareSlide2Ordinal
            End With

        Catch ex As Exception
            HandleException(ex, "ToWCFSlide()")
        End Try
        Return ResultWCFSlide

    End Function

    ''' <summary>
    ''' Converts one slide group and each of its answer groups. Each answer group is a new contract
    ''' object made by ToWCFAnswerGroup, added in source order.
    ''' </summary>
    Private Function ToWCFSlideGroup(ByVal ClientSlideGroup As PollModels.SlideGroup) As DorravoProServiceReference.SlideGroup

        Dim ResultWCFSlideGroup As New DorravoProServiceReference.SlideGroup
        ' AnswerGroups is created before the loop so Add has a target. An empty source gives an
        ' empty list.
        ResultWCFSlideGroup.AnswerGroups = New System.ComponentModel.BindingList(Of DorravoProServiceReference.AnswerGroup)

        Try

            With ClientSlideGroup
                ' SlideGroupID is the value that slides refer to through their own SlideGroupID.
                ' It is copied unchanged, so those links still match after conversion.
                ResultWCFSlideGroup.SlideGroupID = .SlideGroupID
                ResultWCFSlideGroup.SlideGroupName = .SlideGroupName
                ResultWCFSlideGroup.SlideGroupType = .SlideGroupType

                ' Each answer group becomes a new contract AnswerGroup. With three source groups,
                ' the contract list ends with three entries in the same order.
                For Each TargetClientAnswerGroup As PollModels.AnswerGroup In .AnswerGroups
                    ResultWCFSlideGroup.AnswerGroups.Add(Me.ToWCFAnswerGroup(TargetClientAnswerGroup))
                Next TargetClientAnswerGroup

            End With

        Catch ex As Exception
            HandleException(ex, "ToWCFSlideGroup()")
        End Try
        Return ResultWCFSlideGroup

    End Function

    ''' <summary>
    ''' Answer groups carry only an ID and a name. Answers refer to them through their own
    ''' AnswerGroupID, which ToWCFAnswer copies.
    ''' </summary>
    Private Function ToWCFAnswerGroup(ByVal ClientAnswerGroup As PollModels.AnswerGroup) As DorravoProServiceReference.AnswerGroup

        Dim ResultWCFAnswerGroup As New DorravoProServiceReference.AnswerGroup

        Try

            With ClientAnswerGroup
                ' The ID is copied unchanged, so an answer's AnswerGroupID still equals this value
                ' after conversion.
                ResultWCFAnswerGroup.AnswerGroupID = .AnswerGroupID
                ResultWCFAnswerGroup.AnswerGroupName = .AnswerGroupName
            End With

        Catch ex As Exception
            HandleException(ex, "ToWCFAnswerGroup()")
        End Try
        Return ResultWCFAnswerGroup

    End Function

    ''' <summary>
    ''' Search pairs are rebuilt in depth. The key, the value and the flags are copied, and each
    ''' possible value becomes a new contract object through ToWCFSearchKeyPossibleValue.
    ''' </summary>
    Private Function ToWCFSearchKeyValuePair(ByVal ClientSearchKeyValuePair As PollModels.SearchKeyValuePair) As DorravoProServiceReference.SearchKeyValuePair


        Dim ResultWCFSearchKeyValuePair As New DorravoProServiceReference.SearchKeyValuePair
        ' The possible-values list is created first so the loop can Add to it. Source order is
        ' kept.
        ResultWCFSearchKeyValuePair.SearchKeyPossibleValues = New System.ComponentModel.BindingList(Of DorravoProServiceReference.SearchKeyPossibleValue)

        Try
            With ClientSearchKeyValuePair
                ResultWCFSearchKeyValuePair.SearchKey = .SearchKey
                ResultWCFSearchKeyValuePair.SearchValue = .SearchValue
                ' MustUseSearchKeyPossibleValues is copied as a flag only. This converter does not
                ' check SearchValue against the possible values, so a value outside that list is
                ' passed on unchanged.
                ResultWCFSearchKeyValuePair.MustUseSearchKeyPossibleValues = .MustUseSearchKeyPossibleValues
                ' A Nothing SearchKeyPossibleValues in the source fails here, at the start of the
                ' loop. The pair conversion then throws, and so does any session conversion that
                ' called it.
                For Each TargetClientSearchKeyPossibleValue As PollModels.SearchKeyPossibleValue In .SearchKeyPossibleValues
                    ResultWCFSearchKeyValuePair.SearchKeyPossibleValues.Add(Me.ToWCFSearchKeyPossibleValue(TargetClientSearchKeyPossibleValue))
                Next
                ' IsRequired and SearchValueDataType are copied after the list. No check is made
                ' here that a required pair has a value, or that the value fits the data type.
                ResultWCFSearchKeyValuePair.IsRequired = .IsRequired
                ResultWCFSearchKeyValuePair.SearchValueDataType = .SearchValueDataType
            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFSearchKeyValuePair()")
        End Try
        Return ResultWCFSearchKeyValuePair

    End Function

    ''' <summary>
    ''' Mirrors ToWCFSearchKeyValuePair for metadata. Possible values are rebuilt one by one through
    ''' ToWCFMetadataKeyPossibleValue, and the other fields are copied as they stand. It serves both
    ''' ToWCFSession and SaveMetadataToPollingSession.
    ''' </summary>
    Private Function ToWCFMetadataKeyValuePair(ByVal ClientMetadataKeyValuePair As PollModels.MetadataKeyValuePair) As DorravoProServiceReference.MetadataKeyValuePair

        Dim ResultWCFMetadataKeyValuePair As New DorravoProServiceReference.MetadataKeyValuePair
        ' Same pattern as the search pair: the list exists before the loop, and an empty source
        ' gives an empty list.
        ResultWCFMetadataKeyValuePair.MetadataKeyPossibleValues = New System.ComponentModel.BindingList(Of DorravoProServiceReference.MetadataKeyPossibleValue)

        Try
            With ClientMetadataKeyValuePair
                ResultWCFMetadataKeyValuePair.MetadataKey = .MetadataKey
                ResultWCFMetadataKeyValuePair.MetadataValue = .MetadataValue
                ' As with search pairs, the MustUse flag is only copied. MetadataValue is not
                ' checked here against MetadataKeyPossibleValues.
                ResultWCFMetadataKeyValuePair.MustUseMetadataKeyPossibleValues = .MustUseMetadataKeyPossibleValues
                ' A Nothing possible-values list in the source fails at this loop, and the whole
                ' pair conversion throws.
                For Each TargetClientMetadataKeyPossibleValue As PollModels.MetadataKeyPossibleValue In .MetadataKeyPossibleValues
                    ResultWCFMetadataKeyValuePair.MetadataKeyPossibleValues.Add(Me.ToWCFMetadataKeyPossibleValue(TargetClientMetadataKeyPossibleValue))
                Next
                ' IsRequired and MetadataValueDataType are copied last and validated nowhere in
                ' this converter.
                ResultWCFMetadataKeyValuePair.IsRequired = .IsRequired
                ResultWCFMetadataKeyValuePair.MetadataValueDataType = .MetadataValueDataType
            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFMetadataKeyValuePair()")
        End Try
        Return ResultWCFMetadataKeyValuePair

    End Function

    ''' <summary>
    ''' Each possible value is wrapped in a new contract object that holds only PossibleValue,
    ''' copied without any change.
    ''' </summary>
    Private Function ToWCFSearchKeyPossibleValue(ByVal ClientSearchKeyPossibleValue As PollModels.SearchKeyPossibleValue) As DorravoProServiceReference.SearchKeyPossibleValue

        Dim ResultWCFSearchKeyPossibleValue As New DorravoProServiceReference.SearchKeyPossibleValue

        Try
            With ClientSearchKeyPossibleValue
                ResultWCFSearchKeyPossibleValue.PossibleValue = .PossibleValue
            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFSearchKeyPossibleValue()")
        End Try
        Return ResultWCFSearchKeyPossibleValue

    End Function

    ''' <summary>
    ''' The same one-field copy as for search possible values, into the metadata contract type.
    ''' </summary>
    Private Function ToWCFMetadataKeyPossibleValue(ByVal ClientMetadataKeyPossibleValue As PollModels.MetadataKeyPossibleValue) As DorravoProServiceReference.MetadataKeyPossibleValue

        Dim ResultWCFMetadataKeyPossibleValue As New DorravoProServiceReference.MetadataKeyPossibleValue

        Try
            With ClientMetadataKeyPossibleValue
                ResultWCFMetadataKeyPossibleValue.PossibleValue = .PossibleValue
            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFMetadataKeyPossibleValue()")
        End Try
        Return ResultWCFMetadataKeyPossibleValue

    End Function

    ''' <summary>
    ''' Question conversion copies the text and rebuilds the answer list through ToWCFAnswer. It is
    ''' reached only from ToWCFSlide, and only when the slide has a question.
    ''' </summary>
    Private Function ToWCFQuestion(ByVal ClientQuestion As PollModels.Question) As DorravoProServiceReference.Question

        Dim ResultWCFQuestion As New DorravoProServiceReference.Question
        ' Answers is created before the loop, and answers keep their source order. A question with
        ' no answers gives an empty list.
        ResultWCFQuestion.Answers = New System.ComponentModel.BindingList(Of DorravoProServiceReference.Answer)

        Try

            With ClientQuestion
                ResultWCFQuestion.QuestionText = .QuestionText

                ' Answers are appended in source order. An answer list with ordinals 1, 2, 3, 4
                ' arrives as four entries in that order, and AnswerOrdinal is copied per answer
                ' rather than computed from position.
                For Each ClientAnswer As PollModels.Answer In .Answers
                    ResultWCFQuestion.Answers.Add(Me.ToWCFAnswer(ClientAnswer))
                Next

            End With

        Catch ex As Exception
            HandleException(ex, "ToWCFQuestion()")
        End Try
        Return ResultWCFQuestion

    End Function

    ''' <summary>
    ''' Answers are a flat copy. Correctness, points, weight and group link are all taken from the
    ''' model answer without change, and no totals are worked out here.
    ''' </summary>
    Private Function ToWCFAnswer(ByVal ClientAnswer As PollModels.Answer) As DorravoProServiceReference.Answer

        Dim ResultWCFAnswer As New DorravoProServiceReference.Answer

        Try

            With ClientAnswer
                ResultWCFAnswer.OrdinalLabelType = .OrdinalLabelType
                ResultWCFAnswer.AnswerOrdinal = .AnswerOrdinal
                ResultWCFAnswer.AnswerText = .AnswerText
                ResultWCFAnswer.AnswerIsCorrect = .AnswerIsCorrect
                ResultWCFAnswer.AnswerPoints = .AnswerPoints
                ResultWCFAnswer.AnswerWeight = .AnswerWeight
                ' AnswerGroupID links this answer to an AnswerGroup inside a slide group. Only the
                ' ID value is copied, and nothing checks that such a group exists.
                ResultWCFAnswer.AnswerGroupID = .AnswerGroupID
            End With

        Catch ex As Exception
            HandleException(ex, "ToWCFAnswer()")
        End Try
        Return ResultWCFAnswer

    End Function

    ''' <summary>
    ''' A poll is copied as five values. ResponsesPerAnswer is assigned directly rather than rebuilt
    ''' in a loop, unlike the collections that ToWCFSession converts element by element.
    ''' </summary>
    Private Function ToWCFPoll(ByVal ClientPoll As PollModels.Poll) As DorravoProServiceReference.Poll

        Dim ResultWCFPoll As New DorravoProServiceReference.Poll

        Try

            With ClientPoll
                ResultWCFPoll.PollOrdinal = .PollOrdinal
                ' SlideOrdinal links the poll to a slide by number only. Nothing here checks that
                ' a slide with that ordinal exists in the session.
                ResultWCFPoll.SlideOrdinal = .SlideOrdinal
                ResultWCFPoll.PollDateTime = .PollDateTime
                ResultWCFPoll.PollAnswerCount = .PollAnswerCount
                ResultWCFPoll.ResponsesPerAnswer = .ResponsesPerAnswer
            End With

        Catch ex As Exception
            HandleException(ex, "ToWCFPoll()")
        End Try
        Return ResultWCFPoll

    End Function

    ''' <summary>
    ''' Copies the participant key, keypad ID, selected answer ordinal and recorded time unchanged.
    ''' Both identifiers are sent as they are, whether one or both are set.
    ''' </summary>
    Private Function ToWCFResponse(ByVal ClientResponse As PollModels.Response) As DorravoProServiceReference.Response

        Dim ResultWCFResponse As New DorravoProServiceReference.Response

        Try

            With ClientResponse
                ResultWCFResponse.ParticipantKey = .ParticipantKey
                ResultWCFResponse.KeypadID = .KeypadID
                ResultWCFResponse.SelectedAnswerOrdinal = .SelectedAnswerOrdinal
                ResultWCFResponse.RecordedDateTime = .RecordedDateTime
            End With

        Catch ex As Exception
            HandleException(ex, "ToWCFResponse()")
        End Try
        Return ResultWCFResponse

    End Function

    ''' <summary>
    ''' Builds a new contract list in source order. An empty input gives an empty list, and a
    ''' Nothing input fails in the loop and is rethrown.
    ''' </summary>
    Private Function ToWCFResponses(ByVal ClientResponses As System.ComponentModel.BindingList(Of PollModels.Response)) As System.ComponentModel.BindingList(Of DorravoProServiceReference.Response)

        Dim ResultWCFResponses As New System.ComponentModel.BindingList(Of DorravoProServiceReference.Response)

        Try

            ' Each element goes through ToWCFResponse. If the element at index 2 fails, the two
            ' already added are dropped with the list, because HandleException throws.
            For Each TargetClientResponse As PollModels.Response In ClientResponses
                ResultWCFResponses.Add(Me.ToWCFResponse(TargetClientResponse))
            Next


        Catch ex As Exception
            HandleException(ex, "ToWCFResponses()")
        End Try
        Return ResultWCFResponses

    End Function

    ''' <summary>
    ''' Converting the audience view is a field-for-field copy of messages, display options and
    ''' colour channels, with no nested objects. A Nothing view fails at the first member read,
    ''' AudienceMessage.
    ''' </summary>
    Private Function ToWCFAudienceView(ByVal ClientAudienceView As PollModels.AudienceView) As DorravoProServiceReference.AudienceView

        Dim ResultWCFAudienceView As New DorravoProServiceReference.AudienceView

        Try
            With ClientAudienceView
                ' All four messages are copied whatever the polling state. The converter does not
                ' pick one of them based on PollingState or anything else.
                ResultWCFAudienceView.AudienceMessage = .AudienceMessage
                ResultWCFAudienceView.IdleStateMessage = .IdleStateMessage
                ResultWCFAudienceView.OpenStateMessage = .OpenStateMessage
                ResultWCFAudienceView.ClosedStateMessage = .ClosedStateMessage
                ResultWCFAudienceView.IsResponseCounterVisible = .IsResponseCounterVisible
                ResultWCFAudienceView.ResponseSummaryViewType = .ResponseSummaryViewType
                ResultWCFAudienceView.AnswerLabelType = .AnswerLabelType
                ResultWCFAudienceView.GraphType = .GraphType
                ' HighlightAnswerOrdinals is assigned directly, not rebuilt element by element.
                ResultWCFAudienceView.HighlightAnswerOrdinals = .HighlightAnswerOrdinals
                ResultWCFAudienceView.BackgroundStyle = .BackgroundStyle

                ' The foreground colour travels as three separate channel values, not as one
                ' colour object. Each is copied without range checks, so whatever number the model
                ' holds is passed on.
                ResultWCFAudienceView.ForegroundRed = .ForegroundRed
                ResultWCFAudienceView.ForegroundGreen = .ForegroundGreen
                ResultWCFAudienceView.ForegroundBlue = .ForegroundBlue
                ' DropShadowOpacity is copied next to the shadow's three channels. No scaling or
                ' clamping happens here.
                ResultWCFAudienceView.DropShadowOpacity = .DropShadowOpacity
                ResultWCFAudienceView.DropShadowRed = .DropShadowRed
                ResultWCFAudienceView.DropShadowGreen = .DropShadowGreen
                ResultWCFAudienceView.DropShadowBlue = .DropShadowBlue

                ' The ten data-point colours are copied channel by channel. ToModelAudienceView
                ' mirrors this list, so a field added on one side must be added on the other to
                ' survive a round trip.
                ResultWCFAudienceView.DataPoint1ForegroundRed = .DataPoint1ForegroundRed
                ResultWCFAudienceView.DataPoint1ForegroundGreen = .DataPoint1ForegroundGreen
                ResultWCFAudienceView.DataPoint1ForegroundBlue = .DataPoint1ForegroundBlue
                ResultWCFAudienceView.DataPoint2ForegroundRed = .DataPoint2ForegroundRed
                ResultWCFAudienceView.DataPoint2ForegroundGreen = .DataPoint2ForegroundGreen
                ResultWCFAudienceView.DataPoint2ForegroundBlue = .DataPoint2ForegroundBlue
                ResultWCFAudienceView.DataPoint3ForegroundRed = .DataPoint3ForegroundRed
                ResultWCFAudienceView.DataPoint3ForegroundGreen = .DataPoint3ForegroundGreen
                ResultWCFAudienceView.DataPoint3ForegroundBlue = .DataPoint3ForegroundBlue
                ResultWCFAudienceView.DataPoint4ForegroundRed = .DataPoint4ForegroundRed
                ResultWCFAudienceView.DataPoint4ForegroundGreen = .DataPoint4ForegroundGreen
                ResultWCFAudienceView.DataPoint4ForegroundBlue = .DataPoint4ForegroundBlue
                ResultWCFAudienceView.DataPoint5ForegroundRed = .DataPoint5ForegroundRed
                ResultWCFAudienceView.DataPoint5ForegroundGreen = .DataPoint5ForegroundGreen
                ResultWCFAudienceView.DataPoint5ForegroundBlue = .DataPoint5ForegroundBlue
                ResultWCFAudienceView.DataPoint6ForegroundRed = .DataPoint6ForegroundRed
                ResultWCFAudienceView.DataPoint6ForegroundGreen = .DataPoint6ForegroundGreen
                ResultWCFAudienceView.DataPoint6ForegroundBlue = .DataPoint6ForegroundBlue
                ResultWCFAudienceView.DataPoint7ForegroundRed = .DataPoint7ForegroundRed
                ResultWCFAudienceView.DataPoint7ForegroundGreen = .DataPoint7ForegroundGreen
                ResultWCFAudienceView.DataPoint7ForegroundBlue = .DataPoint7ForegroundBlue
                ResultWCFAudienceView.DataPoint8ForegroundRed = .DataPoint8ForegroundRed
                ResultWCFAudienceView.DataPoint8ForegroundGreen = .DataPoint8ForegroundGreen
                ResultWCFAudienceView.DataPoint8ForegroundBlue = .DataPoint8ForegroundBlue
                ResultWCFAudienceView.DataPoint9ForegroundRed = .DataPoint9ForegroundRed
                ResultWCFAudienceView.DataPoint9ForegroundGreen = .DataPoint9ForegroundGreen
                ResultWCFAudienceView.DataPoint9ForegroundBlue = .DataPoint9ForegroundBlue
                ResultWCFAudienceView.DataPoint10ForegroundRed = .DataPoint10ForegroundRed
                ResultWCFAudienceView.DataPoint10ForegroundGreen = .DataPoint10ForegroundGreen
                ResultWCFAudienceView.DataPoint10ForegroundBlue = .DataPoint10ForegroundBlue

                ' The last two fields follow the data-point block. Both are copied as plain values
                ' with no dependence on the colours above.
                ResultWCFAudienceView.DisplayOnSecondaryScreen = .DisplayOnSecondaryScreen
                ResultWCFAudienceView.NonPollingMessageText = .NonPollingMessageText
            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFAudienceView()")
        End Try
        Return ResultWCFAudienceView

    End Function

    ''' <summary>
    ''' The presenter view is four messages plus an answer-count type and a default answer count,
    ''' all copied as they stand. A Nothing view fails at the first member read.
    ''' </summary>
    Private Function ToWCFPresenterView(ByVal PresenterView As PollModels.PresenterView) As DorravoProServiceReference.PresenterView

        Dim ResultWCFPresenterView As New DorravoProServiceReference.PresenterView

        Try
            With PresenterView
                ResultWCFPresenterView.PresenterMessage = .PresenterMessage
                ResultWCFPresenterView.IdleStateMessage = .IdleStateMessage
                ResultWCFPresenterView.OpenStateMessage = .OpenStateMessage
                ResultWCFPresenterView.ClosedStateMessage = .ClosedStateMessage
                ResultWCFPresenterView.AnswerCountType = .AnswerCountType
                ' DefaultAnswerCount is copied without a range check, so zero or a negative value
                ' would be passed on unchanged.
                ResultWCFPresenterView.DefaultAnswerCount = .DefaultAnswerCount
            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFPresenterView()")
        End Try
        Return ResultWCFPresenterView

    End Function

    ''' <summary>
    ''' The participant view is four messages and a background image URL, copied as strings. No URL
    ''' check is made here.
    ''' </summary>
    Private Function ToWCFParticipantView(ByVal ParticipantView As PollModels.ParticipantView) As DorravoProServiceReference.ParticipantView

        Dim ResultWCFParticipantView As New DorravoProServiceReference.ParticipantView

        Try
            With ParticipantView
                ResultWCFParticipantView.ParticipantMessage = .ParticipantMessage
                ResultWCFParticipantView.IdleStateMessage = .IdleStateMessage
                ResultWCFParticipantView.OpenStateMessage = .OpenStateMessage
                ResultWCFParticipantView.ClosedStateMessage = .ClosedStateMessage
                ResultWCFParticipantView.BackgroundImageURL = .BackgroundImageURL
            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFParticipantView()")
        End Try
        Return ResultWCFParticipantView

    End Function

    ''' <summary>
    ''' A participant carries an invitation email, a key and a tag. In this class it is converted
    ''' only for RegisterParticipantToActivePollingSession.
    ''' </summary>
    Private Function ToWCFParticipant(ByVal ClientParticipant As PollModels.Participant) As DorravoProServiceReference.Participant

        Dim ResultWCFParticipant As New DorravoProServiceReference.Participant

        Try
            With ClientParticipant
                ResultWCFParticipant.InvitationEmail = .InvitationEmail
                ResultWCFParticipant.ParticipantKey = .ParticipantKey
                ResultWCFParticipant.Tag = .Tag
            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFParticipant()")
        End Try
        Return ResultWCFParticipant

    End Function

    ''' <summary>
    ''' Each public method that calls the service converts its credential here, once per call. A
    ''' Nothing credential fails at the first member read, and the public method passes that failure
    ''' on through its own handler.
    ''' </summary>
    Private Function ToWCFCredential(ByVal ClientCredential As PollModels.Credential) As DorravoProServiceReference.Credential

        Dim ResultWCFCredential As New DorravoProServiceReference.Credential

        Try
            With ClientCredential
                ResultWCFCredential.AssemblyName = .AssemblyName
                ResultWCFCredential.AuthenticationDateTime = .AuthenticationDateTime
                ResultWCFCredential.CredentialType = .CredentialType
                ' IsAuthenticated and AuthenticationDateTime are copied exactly as the caller
                ' holds them. This converter sets neither from any check of its own.
                ResultWCFCredential.IsAuthenticated = .IsAuthenticated
                ResultWCFCredential.SubscriptionKey = .SubscriptionKey
                ResultWCFCredential.WebAppID = .WebAppID
                ResultWCFCredential.SessionKey = .SessionKey
                ResultWCFCredential.ParticipantKey = .ParticipantKey
                ' AdHocOptions is assigned directly as the last field.
                ResultWCFCredential.AdHocOptions = .AdHocOptions
            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFCredential()")
        End Try
        Return ResultWCFCredential

    End Function

    ''' <summary>
    ''' A text message's key, participant key, keypad ID, time, text and display flag are copied
    ''' unchanged. RecordTextMessages uses this for each message in its batch, and PutTextMessage
    ''' for its single message.
    ''' </summary>
    Private Function ToWCFTextMessage(ByVal ClientTextMessage As PollModels.TextMessage) As DorravoProServiceReference.TextMessage

        Dim ResultWCFTextMessage As New DorravoProServiceReference.TextMessage

        Try
            With ClientTextMessage
                ResultWCFTextMessage.TextMessageKey = .TextMessageKey
                ResultWCFTextMessage.ParticipantKey = .ParticipantKey
                ResultWCFTextMessage.KeypadID = .KeypadID
                ResultWCFTextMessage.RecordedDateTime = .RecordedDateTime
                ResultWCFTextMessage.Text = .Text
                ' IsAvailableForDisplay is copied as it stands. GetTextMessages can later ask the
                ' service for only those messages, but this converter does not change the flag.
                ResultWCFTextMessage.IsAvailableForDisplay = .IsAvailableForDisplay
            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFTextMessage()")
        End Try
        Return ResultWCFTextMessage

    End Function

    ''' <summary>
    ''' Converts a whole responses-per-answer report, three levels deep: report fields, then each
    ''' poll summary, and under each poll summary its answer summaries and team summaries.
    ''' Everything is built inline, in source order.
    ''' </summary>
    Private Function ToWCFResponsesPerAnswerReport(ByVal ClientResponsesPerAnswerReport As OutcomesModels.ResponsesPerAnswerReport) As DorravoProServiceReference.ResponsesPerAnswerReport

        Dim ResultWCFResponsesPerAnswerReport As New DorravoProServiceReference.ResponsesPerAnswerReport

        Try
            With ClientResponsesPerAnswerReport
                ResultWCFResponsesPerAnswerReport.ReportKey = .ReportKey
                ResultWCFResponsesPerAnswerReport.ReportViewModelID = .ReportViewModelID
                ResultWCFResponsesPerAnswerReport.ReportTitle = .ReportTitle
                ResultWCFResponsesPerAnswerReport.ReportSubtitle = .ReportSubtitle

                ' Nested summaries are copied inline rather than through helpers. The same answer
                ' and team blocks appear in ToWCFWeightedCorrectPerSlideBySlideGroupReport, so a
                ' field change must be made in both places.
                For Each TargetClientPollResponseSummary As OutcomesModels.PollResponseSummary In .PollResponseSummaries
                    ' A new contract poll summary is built for each source summary. Its answer and
                    ' team lists are filled with Add below and are not created in this method, so
                    ' they must already exist on a newly constructed contract summary.
                    Dim TargetWCFPollResponseSummary As New DorravoProServiceReference.PollResponseSummary
                    TargetWCFPollResponseSummary.PollOrdinal = TargetClientPollResponseSummary.PollOrdinal
                    TargetWCFPollResponseSummary.SlideImageURL = TargetClientPollResponseSummary.SlideImageURL
                    TargetWCFPollResponseSummary.QuestionOrdinal = TargetClientPollResponseSummary.QuestionOrdinal
                    TargetWCFPollResponseSummary.QuestionText = TargetClientPollResponseSummary.QuestionText
                    TargetWCFPollResponseSummary.QuestionImageFilePath = TargetClientPollResponseSummary.QuestionImageFilePath

                    ' The answer summaries and then the team summaries are added in source order
                    ' under each poll summary.
                    For Each TargetClientAnswerResponseSummary As OutcomesModels.AnswerResponseSummary In TargetClientPollResponseSummary.AnswerResponseSummaries
                        Dim TargetWCFAnswerResponseSummary As New DorravoProServiceReference.AnswerResponseSummary
                        TargetWCFAnswerResponseSummary.AnswerOrdinal = TargetClientAnswerResponseSummary.AnswerOrdinal
                        TargetWCFAnswerResponseSummary.AnswerLabel = TargetClientAnswerResponseSummary.AnswerLabel
                        TargetWCFAnswerResponseSummary.AnswerText = TargetClientAnswerResponseSummary.AnswerText
                        TargetWCFAnswerResponseSummary.AnswerIsCorrect = TargetClientAnswerResponseSummary.AnswerIsCorrect
                        TargetWCFAnswerResponseSummary.AnswerPoints = TargetClientAnswerResponseSummary.AnswerPoints
                        TargetWCFAnswerResponseSummary.AnswerWeight = TargetClientAnswerResponseSummary.AnswerWeight
                        TargetWCFAnswerResponseSummary.ResponseCount = TargetClientAnswerResponseSummary.ResponseCount
                        ' Each answer summary goes onto the contract poll summary just built. A
                        ' poll summary with four answers ends with four answer entries in the same
                        ' order.
                        TargetWCFPollResponseSummary.AnswerResponseSummaries.Add(TargetWCFAnswerResponseSummary)
                    Next
                    ' Team summaries follow the answer summaries. Both the raw scores and the
                    ' ToDisplay values are copied, along with NumberOfDecimalPlacesToDisplay, and
                    ' no display value is computed from a raw score here.
                    For Each TargetClientTeamScoreSummary As OutcomesModels.TeamScoreSummary In TargetClientPollResponseSummary.TeamScoreSummaries
                        Dim TargetWCFTeamScoreSummary As New DorravoProServiceReference.TeamScoreSummary
                        TargetWCFTeamScoreSummary.TeamOrdinal = TargetClientTeamScoreSummary.TeamOrdinal
                        TargetWCFTeamScoreSummary.TeamName = TargetClientTeamScoreSummary.TeamName
                        TargetWCFTeamScoreSummary.NumberOfDecimalPlacesToDisplay = TargetClientTeamScoreSummary.NumberOfDecimalPlacesToDisplay
                        TargetWCFTeamScoreSummary.TeamSlideScore = TargetClientTeamScoreSummary.TeamSlideScore
                        TargetWCFTeamScoreSummary.TeamTotalScoreToDisplay = TargetClientTeamScoreSummary.TeamTotalScoreToDisplay
                        TargetWCFTeamScoreSummary.TeamTotalScore = TargetClientTeamScoreSummary.TeamTotalScore
                        TargetWCFTeamScoreSummary.TeamSlideScoreToDisplay = TargetClientTeamScoreSummary.TeamSlideScoreToDisplay
                        TargetWCFPollResponseSummary.TeamScoreSummaries.Add(TargetWCFTeamScoreSummary)
                    Next
                    ' The poll summary is added to the report only after its answer and team
                    ' summaries are complete. The report's own list is not created here either.
                    ResultWCFResponsesPerAnswerReport.PollResponseSummaries.Add(TargetWCFPollResponseSummary)
                Next

            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFResponsesPerAnswerReport()")
        End Try
        Return ResultWCFResponsesPerAnswerReport

    End Function

    ''' <summary>
    ''' The same poll-summary copy as ToWCFResponsesPerAnswerReport, with one more level: poll
    ''' summaries sit inside labelled groups, and each summary is added only to its own group.
    ''' </summary>
    Private Function ToWCFWeightedCorrectPerSlideBySlideGroupReport(ByVal ClientWeightedCorrectPerSlideBySlideGroupReport As OutcomesModels.WeightedCorrectPerSlideBySlideGroupReport) As DorravoProServiceReference.WeightedCorrectPerSlideBySlideGroupReport

        Dim ResultWCFWeightedCorrectPerSlideBySlideGroupReport As New DorravoProServiceReference.WeightedCorrectPerSlideBySlideGroupReport

        Try
            With ClientWeightedCorrectPerSlideBySlideGroupReport
                ResultWCFWeightedCorrectPerSlideBySlideGroupReport.ReportKey = .ReportKey
                ResultWCFWeightedCorrectPerSlideBySlideGroupReport.ReportViewModelID = .ReportViewModelID
                ResultWCFWeightedCorrectPerSlideBySlideGroupReport.ReportTitle = .ReportTitle
                ResultWCFWeightedCorrectPerSlideBySlideGroupReport.ReportSubtitle = .ReportSubtitle

                ' Each group keeps its label and its own list of poll summaries. The per-summary
                ' copying below matches ToWCFResponsesPerAnswerReport.
                For Each TargetClientPollResponseSummaryGroup As OutcomesModels.PollResponseSummaryGroup In .PollResponseSummaryGroups
                    ' A new contract group is made for each source group. With two groups of three
                    ' summaries each, the report ends with two groups holding three summaries
                    ' each, not a flat list of six.
                    Dim TargetWCFPollResponseSummaryGroup As New DorravoProServiceReference.PollResponseSummaryGroup
                    TargetWCFPollResponseSummaryGroup.Label = TargetClientPollResponseSummaryGroup.Label

                    ' Within a group, poll summaries keep source order. Each is filled with its
                    ' answer and team summaries before it joins the group.
                    For Each TargetClientPollResponseSummary As OutcomesModels.PollResponseSummary In TargetClientPollResponseSummaryGroup.PollResponseSummaries
                        Dim TargetWCFPollResponseSummary As New DorravoProServiceReference.PollResponseSummary
                        TargetWCFPollResponseSummary.PollOrdinal = TargetClientPollResponseSummary.PollOrdinal
                        TargetWCFPollResponseSummary.SlideImageURL = TargetClientPollResponseSummary.SlideImageURL
                        TargetWCFPollResponseSummary.QuestionOrdinal = TargetClientPollResponseSummary.QuestionOrdinal
                        TargetWCFPollResponseSummary.QuestionText = TargetClientPollResponseSummary.QuestionText
                        TargetWCFPollResponseSummary.QuestionImageFilePath = TargetClientPollResponseSummary.QuestionImageFilePath

                        For Each TargetClientAnswerResponseSummary As OutcomesModels.AnswerResponseSummary In TargetClientPollResponseSummary.AnswerResponseSummaries
                            Dim TargetWCFAnswerResponseSummary As New DorravoProServiceReference.AnswerResponseSummary
                            TargetWCFAnswerResponseSummary.AnswerOrdinal = TargetClientAnswerResponseSummary.AnswerOrdinal
                            TargetWCFAnswerResponseSummary.AnswerLabel = TargetClientAnswerResponseSummary.AnswerLabel
                            TargetWCFAnswerResponseSummary.AnswerText = TargetClientAnswerResponseSummary.AnswerText
                            TargetWCFAnswerResponseSummary.AnswerIsCorrect = TargetClientAnswerResponseSummary.AnswerIsCorrect
                            TargetWCFAnswerResponseSummary.AnswerPoints = TargetClientAnswerResponseSummary.AnswerPoints
                            TargetWCFAnswerResponseSummary.AnswerWeight = TargetClientAnswerResponseSummary.AnswerWeight
                            TargetWCFAnswerResponseSummary.ResponseCount = TargetClientAnswerResponseSummary.ResponseCount
                            TargetWCFPollResponseSummary.AnswerResponseSummaries.Add(TargetWCFAnswerResponseSummary)
                        Next
                        For Each TargetClientTeamScoreSummary As OutcomesModels.TeamScoreSummary In TargetClientPollResponseSummary.TeamScoreSummaries
                            Dim TargetWCFTeamScoreSummary As New DorravoProServiceReference.TeamScoreSummary
                            TargetWCFTeamScoreSummary.TeamOrdinal = TargetClientTeamScoreSummary.TeamOrdinal
                            TargetWCFTeamScoreSummary.TeamName = TargetClientTeamScoreSummary.TeamName
                            TargetWCFTeamScoreSummary.NumberOfDecimalPlacesToDisplay = TargetClientTeamScoreSummary.NumberOfDecimalPlacesToDisplay
                            TargetWCFTeamScoreSummary.TeamSlideScore = TargetClientTeamScoreSummary.TeamSlideScore
                            TargetWCFTeamScoreSummary.TeamTotalScoreToDisplay = TargetClientTeamScoreSummary.TeamTotalScoreToDisplay
                            TargetWCFTeamScoreSummary.TeamTotalScore = TargetClientTeamScoreSummary.TeamTotalScore
                            TargetWCFTeamScoreSummary.TeamSlideScoreToDisplay = TargetClientTeamScoreSummary.TeamSlideScoreToDisplay
                            TargetWCFPollResponseSummary.TeamScoreSummaries.Add(TargetWCFTeamScoreSummary)
                        Next
                        ' The finished poll summary goes to the current group, not to the report.
                        TargetWCFPollResponseSummaryGroup.PollResponseSummaries.Add(TargetWCFPollResponseSummary)
                    Next
                    ' The group joins the report only after all its poll summaries have been
                    ' added.
                    ResultWCFWeightedCorrectPerSlideBySlideGroupReport.PollResponseSummaryGroups.Add(TargetWCFPollResponseSummaryGroup)
                Next

            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFWeightedCorrectPerSlideBySlideGroupReport()")
        End Try
        Return ResultWCFWeightedCorrectPerSlideBySlideGroupReport

    End Function

    ''' <summary>
    ''' The session comparison report is built from header fields, then comparisons. Each comparison
    ''' has series definitions and comparison points, and each point holds its series points.
    ''' Everything is built inline and appended in source order.
    ''' </summary>
    Private Function ToWCFSessionComparisonReport(ByVal ClientSessionComparisonReport As OutcomesModels.SessionComparisonReport) As DorravoProServiceReference.SessionComparisonReport

        Dim ResultWCFSessionComparisonReport As New DorravoProServiceReference.SessionComparisonReport

        Try
            With ClientSessionComparisonReport
                ResultWCFSessionComparisonReport.ReportKey = .ReportKey
                ResultWCFSessionComparisonReport.ReportViewModelID = .ReportViewModelID
                ResultWCFSessionComparisonReport.ReportTitle = .ReportTitle
                ResultWCFSessionComparisonReport.ReportSubtitle = .ReportSubtitle
                ResultWCFSessionComparisonReport.ReportDescriptor = .ReportDescriptor
                ResultWCFSessionComparisonReport.ReportNote = .ReportNote
                ' This comparison copy, including series definitions and points, is repeated in
                ' ToWCFQuestionComparisonReport. Both reports use the same contract Comparison
                ' type.
                For Each TargetClientComparison As OutcomesModels.Comparison In .Comparisons
                    ' One contract Comparison is made per source comparison, and its Label and Tag
                    ' are copied before its nested lists are filled.
                    Dim TargetWCFComparison As New DorravoProServiceReference.Comparison
                    TargetWCFComparison.Label = TargetClientComparison.Label
                    TargetWCFComparison.Tag = TargetClientComparison.Tag

                    ' Series definitions give each series an ordinal, a label and an RGB colour
                    ' held as three channel values. All five are copied unchanged.
                    For Each TargetClientSeriesDefinition As OutcomesModels.SeriesDefinition In TargetClientComparison.SeriesDefinitions
                        Dim TargetWCFSeriesDefinition As New DorravoProServiceReference.SeriesDefinition
                        TargetWCFSeriesDefinition.SeriesOrdinal = TargetClientSeriesDefinition.SeriesOrdinal
                        TargetWCFSeriesDefinition.SeriesLabel = TargetClientSeriesDefinition.SeriesLabel
                        TargetWCFSeriesDefinition.SeriesColorRed = TargetClientSeriesDefinition.SeriesColorRed
                        TargetWCFSeriesDefinition.SeriesColorGreen = TargetClientSeriesDefinition.SeriesColorGreen
                        TargetWCFSeriesDefinition.SeriesColorBlue = TargetClientSeriesDefinition.SeriesColorBlue
                        TargetWCFComparison.SeriesDefinitions.Add(TargetWCFSeriesDefinition)
                    Next

                    ' Each comparison point carries its own series points, copied in source order.
                    For Each TargetClientComparisonPoint As OutcomesModels.ComparisonPoint In TargetClientComparison.ComparisonPoints
                        ' Comparison points are copied after all the series definitions of that
                        ' comparison, each with its own label.
                        Dim TargetWCFComparisonPoint As New DorravoProServiceReference.ComparisonPoint
                        TargetWCFComparisonPoint.ComparisonPointLabel = TargetClientComparisonPoint.ComparisonPointLabel
                        ' Series points inside a comparison point keep source order. Nothing here
                        ' matches them to SeriesDefinitions by ordinal or count, so two
                        ' definitions alongside three points per comparison point are passed on as
                        ' they are.
                        For Each TargetClientSeriesPoint As OutcomesModels.SeriesPoint In TargetClientComparisonPoint.SeriesPoints
                            Dim TargetWCFSeriesPoint As New DorravoProServiceReference.SeriesPoint
                            TargetWCFSeriesPoint.SeriesPointValueAbsolute = TargetClientSeriesPoint.SeriesPointValueAbsolute
                            TargetWCFSeriesPoint.SeriesPointValuePercent = TargetClientSeriesPoint.SeriesPointValuePercent
                            TargetWCFSeriesPoint.Tag = TargetClientSeriesPoint.Tag
                            TargetWCFComparisonPoint.SeriesPoints.Add(TargetWCFSeriesPoint)
                        Next
                        TargetWCFComparison.ComparisonPoints.Add(TargetWCFComparisonPoint)
                    Next
                    ' A comparison joins the report only once all its definitions and points are
                    ' copied.
                    ResultWCFSessionComparisonReport.Comparisons.Add(TargetWCFComparison)
                Next

            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFSessionComparisonReport()")
        End Try
        Return ResultWCFSessionComparisonReport

    End Function

    ''' <summary>
    ''' Converts the definition used to request a session comparison report: header text fields, the
    ''' template session key, the total-point flag and the list of comparison point labels.
    ''' </summary>
    Private Function ToWCFSessionComparisonReportDefinition(ByVal ClientSessionComparisonReportDefinition As OutcomesModels.SessionComparisonReportDefinition) As DorravoProServiceReference.SessionComparisonReportDefinition

        Dim ResultWCFSessionComparisonReportDefinition As New DorravoProServiceReference.SessionComparisonReportDefinition

        Try
            ' The list is created before the loop adds to it. Only the label is carried for each
            ' comparison point definition.
            ResultWCFSessionComparisonReportDefinition.ComparisonPointDefinitions = New System.ComponentModel.BindingList(Of DorravoProServiceReference.ComparisonPointDefinition)
            With ClientSessionComparisonReportDefinition
                ResultWCFSessionComparisonReportDefinition.ReportTitle = .ReportTitle
                ResultWCFSessionComparisonReportDefinition.ReportSubtitle = .ReportSubtitle
                ResultWCFSessionComparisonReportDefinition.ReportDescriptor = .ReportDescriptor
                ResultWCFSessionComparisonReportDefinition.ReportNote = .ReportNote

                ' TemplateSessionKey is copied as a plain string and is not checked here.
                ResultWCFSessionComparisonReportDefinition.TemplateSessionKey = .TemplateSessionKey
                ' IncludeTotalComparisonPoint is copied as a flag only. This converter adds no
                ' total point to ComparisonPointDefinitions.
                ResultWCFSessionComparisonReportDefinition.IncludeTotalComparisonPoint = .IncludeTotalComparisonPoint

                For Each ClientComparisonPointDefinition As OutcomesModels.ComparisonPointDefinition In .ComparisonPointDefinitions
                    Dim TargetWCFComparisonPointDefinition As New DorravoProServiceReference.ComparisonPointDefinition
                    ' Only the label is carried over. Two labels in give a contract list of two
                    ' definitions with those labels, in that order.
                    TargetWCFComparisonPointDefinition.ComparisonPointLabel = ClientComparisonPointDefinition.ComparisonPointLabel
                    ResultWCFSessionComparisonReportDefinition.ComparisonPointDefinitions.Add(TargetWCFComparisonPointDefinition)
                Next

            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFSessionComparisonReport()")
        End Try

        Return ResultWCFSessionComparisonReportDefinition

    End Function

    ''' <summary>
    ''' The question comparison report has the same shape as the session comparison report. Its
    ''' comparisons are copied with the same nested loops into contract Comparison objects.
    ''' </summary>
    Private Function ToWCFQuestionComparisonReport(ByVal ClientSessionComparisonReport As OutcomesModels.QuestionComparisonReport) As DorravoProServiceReference.QuestionComparisonReport

        Dim ResultWCFSessionComparisonReport As New DorravoProServiceReference.QuestionComparisonReport

        Try
            With ClientSessionComparisonReport
                ResultWCFSessionComparisonReport.ReportKey = .ReportKey
                ResultWCFSessionComparisonReport.ReportViewModelID = .ReportViewModelID
                ResultWCFSessionComparisonReport.ReportTitle = .ReportTitle
                ResultWCFSessionComparisonReport.ReportSubtitle = .ReportSubtitle
                ResultWCFSessionComparisonReport.ReportDescriptor = .ReportDescriptor
                ResultWCFSessionComparisonReport.ReportNote = .ReportNote
                ' As in ToWCFSessionComparisonReport, comparisons, definitions, points and series
                ' points all keep their source order.
                For Each TargetClientComparison As OutcomesModels.Comparison In .Comparisons
                    Dim TargetWCFComparison As New DorravoProServiceReference.Comparison
                    TargetWCFComparison.Label = TargetClientComparison.Label
                    TargetWCFComparison.Tag = TargetClientComparison.Tag

                    For Each TargetClientSeriesDefinition As OutcomesModels.SeriesDefinition In TargetClientComparison.SeriesDefinitions
                        Dim TargetWCFSeriesDefinition As New DorravoProServiceReference.SeriesDefinition
                        TargetWCFSeriesDefinition.SeriesOrdinal = TargetClientSeriesDefinition.SeriesOrdinal
                        TargetWCFSeriesDefinition.SeriesLabel = TargetClientSeriesDefinition.SeriesLabel
                        TargetWCFSeriesDefinition.SeriesColorRed = TargetClientSeriesDefinition.SeriesColorRed
                        TargetWCFSeriesDefinition.SeriesColorGreen = TargetClientSeriesDefinition.SeriesColorGreen
                        TargetWCFSeriesDefinition.SeriesColorBlue = TargetClientSeriesDefinition.SeriesColorBlue
                        TargetWCFComparison.SeriesDefinitions.Add(TargetWCFSeriesDefinition)
                    Next

                    For Each TargetClientComparisonPoint As OutcomesModels.ComparisonPoint In TargetClientComparison.ComparisonPoints
                        Dim TargetWCFComparisonPoint As New DorravoProServiceReference.ComparisonPoint
                        TargetWCFComparisonPoint.ComparisonPointLabel = TargetClientComparisonPoint.ComparisonPointLabel
                        For Each TargetClientSeriesPoint As OutcomesModels.SeriesPoint In TargetClientComparisonPoint.SeriesPoints
                            Dim TargetWCFSeriesPoint As New DorravoProServiceReference.SeriesPoint
                            TargetWCFSeriesPoint.SeriesPointValueAbsolute = TargetClientSeriesPoint.SeriesPointValueAbsolute
                            TargetWCFSeriesPoint.SeriesPointValuePercent = TargetClientSeriesPoint.SeriesPointValuePercent
                            TargetWCFSeriesPoint.Tag = TargetClientSeriesPoint.Tag
                            TargetWCFComparisonPoint.SeriesPoints.Add(TargetWCFSeriesPoint)
                        Next
                        TargetWCFComparison.ComparisonPoints.Add(TargetWCFComparisonPoint)
                    Next
                    ResultWCFSessionComparisonReport.Comparisons.Add(TargetWCFComparison)
                Next

            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFQuestionComparisonReport()")
        End Try
        Return ResultWCFSessionComparisonReport

    End Function

    ''' <summary>
    ''' Field for field the same as ToWCFSessionComparisonReportDefinition, but into the question
    ''' comparison definition type.
    ''' </summary>
    Private Function ToWCFQuestionComparisonReportDefinition(ByVal ClientSessionComparisonReportDefinition As OutcomesModels.QuestionComparisonReportDefinition) As DorravoProServiceReference.QuestionComparisonReportDefinition

        Dim ResultWCFSessionComparisonReportDefinition As New DorravoProServiceReference.QuestionComparisonReportDefinition

        Try
            ResultWCFSessionComparisonReportDefinition.ComparisonPointDefinitions = New System.ComponentModel.BindingList(Of DorravoProServiceReference.ComparisonPointDefinition)
            With ClientSessionComparisonReportDefinition
                ResultWCFSessionComparisonReportDefinition.ReportTitle = .ReportTitle
                ResultWCFSessionComparisonReportDefinition.ReportSubtitle = .ReportSubtitle
                ResultWCFSessionComparisonReportDefinition.ReportDescriptor = .ReportDescriptor
                ResultWCFSessionComparisonReportDefinition.ReportNote = .ReportNote

                ' The template key and total-point flag are copied as they are. As in the session
                ' variant, no total point definition is added to the list.
                ResultWCFSessionComparisonReportDefinition.TemplateSessionKey = .TemplateSessionKey
                ResultWCFSessionComparisonReportDefinition.IncludeTotalComparisonPoint = .IncludeTotalComparisonPoint

                For Each ClientComparisonPointDefinition As OutcomesModels.ComparisonPointDefinition In .ComparisonPointDefinitions
                    Dim TargetWCFComparisonPointDefinition As New DorravoProServiceReference.ComparisonPointDefinition
                    TargetWCFComparisonPointDefinition.ComparisonPointLabel = ClientComparisonPointDefinition.ComparisonPointLabel
                    ResultWCFSessionComparisonReportDefinition.ComparisonPointDefinitions.Add(TargetWCFComparisonPointDefinition)
                Next

            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFQuestionComparisonReportDefinition()")
        End Try

        Return ResultWCFSessionComparisonReportDefinition

    End Function

    ''' <summary>
    ''' For the master question comparison definition, the subscriptions are copied first, each with
    ''' its own list of polling session keys. Then come the header fields, the master session key
    ''' and the total-point flag.
    ''' </summary>
    Private Function ToWCFMasterQuestionComparisonReportDefinition(ByVal ClientMasterQuestionComparisonReportDefinition As OutcomesModels.MasterQuestionComparisonReportDefinition) As DorravoProServiceReference.MasterQuestionComparisonReportDefinition

        Dim ResultWCFMasterQuestionComparisonReportDefinition As New DorravoProServiceReference.MasterQuestionComparisonReportDefinition

        Try
            ' Subscriptions are copied one by one into a new contract list.
            ResultWCFMasterQuestionComparisonReportDefinition.PollingSessionsBySubscriptions = New System.ComponentModel.BindingList(Of DorravoProServiceReference.PollingSessionsBySubscription)
            ' Each subscription becomes a new contract PollingSessionsBySubscription. With two
            ' subscriptions holding three keys and one key, the contract holds two entries with
            ' three keys and one key.
            For Each TargetClientPollingSessionsBySubscription As OutcomesModels.PollingSessionsBySubscription In ClientMasterQuestionComparisonReportDefinition.PollingSessionsBySubscriptions
                Dim TargetWCFPollingSessionsBySubscription As New DorravoProServiceReference.PollingSessionsBySubscription
                TargetWCFPollingSessionsBySubscription.PollingSubscriptionKey = TargetClientPollingSessionsBySubscription.PollingSubscriptionKey
                ' A new list of session keys is built for each subscription, so adding or removing
                ' keys in one list does not change the other.
                TargetWCFPollingSessionsBySubscription.PollingSessionKeys = New System.ComponentModel.BindingList(Of String)
                For Each TargetPollingSessionKey As String In TargetClientPollingSessionsBySubscription.PollingSessionKeys
                    TargetWCFPollingSessionsBySubscription.PollingSessionKeys.Add(TargetPollingSessionKey)
                Next TargetPollingSessionKey
                ResultWCFMasterQuestionComparisonReportDefinition.PollingSessionsBySubscriptions.Add(TargetWCFPollingSessionsBySubscription)
            Next

            ' The header fields are set after the subscription lists. If the list copy fails they
            ' are never reached, and the method throws.
            With ClientMasterQuestionComparisonReportDefinition
                ResultWCFMasterQuestionComparisonReportDefinition.ReportTitle = .ReportTitle
                ResultWCFMasterQuestionComparisonReportDefinition.ReportSubtitle = .ReportSubtitle
                ResultWCFMasterQuestionComparisonReportDefinition.ReportDescriptor = .ReportDescriptor
                ResultWCFMasterQuestionComparisonReportDefinition.ReportNote = .ReportNote
                ' MasterSessionKey is copied as a string and is not compared with the keys in the
                ' subscription lists.
                ResultWCFMasterQuestionComparisonReportDefinition.MasterSessionKey = .MasterSessionKey
                ResultWCFMasterQuestionComparisonReportDefinition.IncludeTotalComparisonPoint = .IncludeTotalComparisonPoint
            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFMasterQuestionComparisonReportDefinition()")
        End Try

        Return ResultWCFMasterQuestionComparisonReportDefinition

    End Function

    ''' <summary>
    ''' The merge definition uses the same subscription copy as the comparison definition, then the
    ''' header fields and the master session key. It has no total-point flag.
    ''' </summary>
    Private Function ToWCFMasterQuestionMergeReportDefinition(ByVal ClientMasterQuestionMergeReportDefinition As OutcomesModels.MasterQuestionMergeReportDefinition) As DorravoProServiceReference.MasterQuestionMergeReportDefinition

        Dim ResultWCFMasterQuestionMergeReportDefinition As New DorravoProServiceReference.MasterQuestionMergeReportDefinition

        Try
            ' Same per-subscription copy as the comparison report definition, with a new key list
            ' for each subscription.
            ResultWCFMasterQuestionMergeReportDefinition.PollingSessionsBySubscriptions = New System.ComponentModel.BindingList(Of DorravoProServiceReference.PollingSessionsBySubscription)
            ' Each subscription again gets its own new key list. Keys are copied one at a time in
            ' source order, duplicates included.
            For Each TargetClientPollingSessionsBySubscription As OutcomesModels.PollingSessionsBySubscription In ClientMasterQuestionMergeReportDefinition.PollingSessionsBySubscriptions
                Dim TargetWCFPollingSessionsBySubscription As New DorravoProServiceReference.PollingSessionsBySubscription
                TargetWCFPollingSessionsBySubscription.PollingSubscriptionKey = TargetClientPollingSessionsBySubscription.PollingSubscriptionKey
                TargetWCFPollingSessionsBySubscription.PollingSessionKeys = New System.ComponentModel.BindingList(Of String)
                For Each TargetPollingSessionKey As String In TargetClientPollingSessionsBySubscription.PollingSessionKeys
                    TargetWCFPollingSessionsBySubscription.PollingSessionKeys.Add(TargetPollingSessionKey)
                Next TargetPollingSessionKey
                ResultWCFMasterQuestionMergeReportDefinition.PollingSessionsBySubscriptions.Add(TargetWCFPollingSessionsBySubscription)
            Next

            ' The header fields and master key are set only after every subscription has been
            ' copied.
            With ClientMasterQuestionMergeReportDefinition
                ResultWCFMasterQuestionMergeReportDefinition.ReportTitle = .ReportTitle
                ResultWCFMasterQuestionMergeReportDefinition.ReportSubtitle = .ReportSubtitle
                ResultWCFMasterQuestionMergeReportDefinition.ReportDescriptor = .ReportDescriptor
                ResultWCFMasterQuestionMergeReportDefinition.ReportNote = .ReportNote
                ResultWCFMasterQuestionMergeReportDefinition.MasterSessionKey = .MasterSessionKey
            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFMasterQuestionMergeReportDefinition()")
        End Try

        Return ResultWCFMasterQuestionMergeReportDefinition

    End Function

    ''' <summary>
    ''' For the merge report, the header fields are copied, then each merged response summary goes
    ''' through ToWCFMergedResponseSummary. That converter in turn builds the answer summaries
    ''' through ToWCFMergedAnswerResponseSummary.
    ''' </summary>
    Private Function ToWCFMasterQuestionMergeReport(ByVal ClientMasterQuestionMergeReport As OutcomesModels.MasterQuestionMergeReport) As DorravoProServiceReference.MasterQuestionMergeReport

        Dim ResultWCFMasterQuestionMergeReport As New DorravoProServiceReference.MasterQuestionMergeReport

        Try
            ' The merged-summary list is made before the With block, so each converted summary has
            ' a list to go into.
            ResultWCFMasterQuestionMergeReport.MergedResponseSummaries = New System.ComponentModel.BindingList(Of DorravoProServiceReference.MergedResponseSummary)

            With ClientMasterQuestionMergeReport
                ResultWCFMasterQuestionMergeReport.ReportTitle = .ReportTitle
                ResultWCFMasterQuestionMergeReport.ReportSubtitle = .ReportSubtitle
                ResultWCFMasterQuestionMergeReport.ReportDescriptor = .ReportDescriptor
                ResultWCFMasterQuestionMergeReport.ReportNote = .ReportNote
                ResultWCFMasterQuestionMergeReport.ReportDescriptor = .ReportDescriptor
                ResultWCFMasterQuestionMergeReport.ReportKey = .ReportKey
                ResultWCFMasterQuestionMergeReport.ReportNote = .ReportNote
                ResultWCFMasterQuestionMergeReport.ReportViewModelID = .ReportViewModelID
                ' Each merged summary goes through ToWCFMergedResponseSummary, which in turn
                ' converts its answer summaries.
                For Each ClientMergedResponseSummary As OutcomesModels.MergedResponseSummary In ClientMasterQuestionMergeReport.MergedResponseSummaries
                    ResultWCFMasterQuestionMergeReport.MergedResponseSummaries.Add(Me.ToWCFMergedResponseSummary(ClientMergedResponseSummary))
                Next
            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFMasterQuestionMergeReport()")
        End Try

        Return ResultWCFMasterQuestionMergeReport

    End Function

    ''' <summary>
    ''' A merged response summary carries the master slide key and external ID, the question text
    ''' and image paths. Its answer summaries are converted one by one into a list that this method
    ''' does not create.
    ''' </summary>
    Private Function ToWCFMergedResponseSummary(ByVal ClientMergedResponseSummary As OutcomesModels.MergedResponseSummary) As DorravoProServiceReference.MergedResponseSummary

        Dim ResultWCFMergedResponseSummary As New DorravoProServiceReference.MergedResponseSummary

        Try

            With ClientMergedResponseSummary
                ResultWCFMergedResponseSummary.MasterSlideExternalID = .MasterSlideExternalID
                ResultWCFMergedResponseSummary.MasterSlideKey = .MasterSlideKey
                ResultWCFMergedResponseSummary.QuestionImageFilePath = .QuestionImageFilePath
                ResultWCFMergedResponseSummary.QuestionText = .QuestionText
                ResultWCFMergedResponseSummary.SlideImageURL = .SlideImageURL

                ' Answer summaries keep source order. A failure on any one of them makes this
                ' summary's conversion throw, and with it the whole report's.
                For Each ClientMergedAnswerResponseSummary As OutcomesModels.MergedAnswerResponseSummary In .MergedAnswerResponseSummaries
                    ResultWCFMergedResponseSummary.MergedAnswerResponseSummaries.Add(Me.ToWCFMergedAnswerResponseSummary(ClientMergedAnswerResponseSummary))
                Next

            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFMergedResponseSummary()")
        End Try

        Return ResultWCFMergedResponseSummary

    End Function

    ''' <summary>
    ''' A flat copy of a merged answer summary: group name, correctness, label, ordinal, points,
    ''' text, weight and response count.
    ''' </summary>
    Private Function ToWCFMergedAnswerResponseSummary(ByVal ClientMergedAnswerResponseSummary As OutcomesModels.MergedAnswerResponseSummary) As DorravoProServiceReference.MergedAnswerResponseSummary

        Dim ResultWCFMergedAnswerResponseSummary As New DorravoProServiceReference.MergedAnswerResponseSummary

        Try

            With ClientMergedAnswerResponseSummary
                ResultWCFMergedAnswerResponseSummary.AnswerGroupName = .AnswerGroupName
                ResultWCFMergedAnswerResponseSummary.AnswerIsCorrect = .AnswerIsCorrect
                ResultWCFMergedAnswerResponseSummary.AnswerLabel = .AnswerLabel
                ResultWCFMergedAnswerResponseSummary.AnswerOrdinal = .AnswerOrdinal
                ResultWCFMergedAnswerResponseSummary.AnswerPoints = .AnswerPoints
                ResultWCFMergedAnswerResponseSummary.AnswerText = .AnswerText
                ResultWCFMergedAnswerResponseSummary.AnswerWeight = .AnswerWeight
                ' ResponseCount is copied as it stands, and no totals are computed from it here.
                ResultWCFMergedAnswerResponseSummary.ResponseCount = .ResponseCount
            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFWCFMergedAnswerResponseSummary()")
        End Try

        Return ResultWCFMergedAnswerResponseSummary

    End Function

#End Region

#Region " ToModel Methods "

    ''' <summary>
    ''' The reverse of ToWCFSessionHeader: the service header's fields are copied onto a new model
    ''' header, and the three views go through the ToModel view converters.
    ''' </summary>
    Private Function ToModelSessionHeader(ByVal WCFSessionHeader As DorravoProServiceReference.SessionHeader) As PollModels.SessionHeader

        Dim ResultSessionHeader As New PollModels.SessionHeader
        Try
            With WCFSessionHeader
                ResultSessionHeader.SessionKey = .SessionKey
                ResultSessionHeader.SessionType = .SessionType
                ResultSessionHeader.LastModifiedDate = .LastModifiedDate
                ResultSessionHeader.SessionName = .SessionName
                ' As in the other direction, the search and metadata pairs are assigned as whole
                ' values rather than rebuilt.
                ResultSessionHeader.SearchKeyValuePairs = .SearchKeyValuePairs
                ResultSessionHeader.MetadataKeyValuePairs = .MetadataKeyValuePairs
                ResultSessionHeader.IsTemplateSession = .IsTemplateSession
                ResultSessionHeader.IsRemoteControlEnabled = .IsRemoteControlEnabled
                ResultSessionHeader.ResponseInputType = .ResponseInputType
                ResultSessionHeader.PollingState = .PollingState
                ResultSessionHeader.SlideShowState = .SlideShowState
                ResultSessionHeader.ActivePollSlideAnswerCount = .ActivePollSlideAnswerCount
                ResultSessionHeader.MostRecentPollResponseCountPerAnswer = .MostRecentPollResponseCountPerAnswer
                ResultSessionHeader.SlideCount = .SlideCount
                ResultSessionHeader.PollCount = .PollCount
                ResultSessionHeader.ActivePollSlideOrdinal = .ActivePollSlideOrdinal
                ResultSessionHeader.ActivePollSlideType = .ActivePollSlideType
                ResultSessionHeader.ActivePollSlideMediaAssetLocator = .ActivePollSlideMediaAssetLocator
                ResultSessionHeader.ActivePollPollingDisposition = .ActivePollPollingDisposition
                ResultSessionHeader.ActivePollResponseCollectionType = .ActivePollResponseCollectionType

                ' There is no Nothing check. A header from the service without an audience view
                ' fails in ToModelAudienceView and the whole header conversion throws. In
                ' GetSessionHeaders that ends the entire list, not just this header.
                ResultSessionHeader.AudienceView = Me.ToModelAudienceView(.AudienceView)
                ResultSessionHeader.PresenterView = Me.ToModelPresenterView(.PresenterView)
                ResultSessionHeader.ParticipantView = Me.ToModelParticipantView(.ParticipantView)
            End With

        Catch ex As Exception
            HandleException(ex, "ToModelSessionHeader()")
        End Try

        Return ResultSessionHeader

    End Function

    ''' <summary>
    ''' The reverse of ToWCFSession. Each public method here that returns a PollModels.Session
    ''' relies on it: Get and Put for master, template and polling sessions, and both Create calls.
    ''' </summary>
    Private Function ToModelSession(ByVal WCFSession As DorravoProServiceReference.Session) As PollModels.Session


        Dim ResultSession As New PollModels.Session


        Try
            With WCFSession
                ' A Nothing reply from the service fails at this first member read. The public
                ' method that called the service then passes the failure on.
                ResultSession.SessionKey = .SessionKey
                ResultSession.SessionType = .SessionType
                ResultSession.LastModifiedDate = .LastModifiedDate
                ResultSession.SessionName = .SessionName
                ResultSession.OriginalSessionKey = .OriginalSessionKey
                ResultSession.WebParticipantCount = .WebParticipantCount

                ' Unlike ToWCFSession, the result's lists are not created here. These loops add to
                ' whatever lists the new PollModels.Session already holds.
                For Each TargetWCFSearchKeyValuePair As DorravoProServiceReference.SearchKeyValuePair In .SearchKeyValuePairs
                    ResultSession.SearchKeyValuePairs.Add(Me.ToModelSearchKeyValuePair(TargetWCFSearchKeyValuePair))
                Next

                For Each TargetWCFMetadataKeyValuePair As DorravoProServiceReference.MetadataKeyValuePair In .MetadataKeyValuePairs
                    ResultSession.MetadataKeyValuePairs.Add(Me.ToModelMetadataKeyValuePair(TargetWCFMetadataKeyValuePair))
                Next

                ResultSession.IsTemplateSession = .IsTemplateSession
                ResultSession.ResponseInputType = .ResponseInputType
                ResultSession.IsRemoteControlEnabled = .IsRemoteControlEnabled

                ' Slides go through ToModelSlide in the service's order. Position and SlideOrdinal
                ' are kept separately, as in ToWCFSession.
                For Each WCFSlide As DorravoProServiceReference.Slide In .Slides
                    ResultSession.Slides.Add(Me.ToModelSlide(WCFSlide))
                Next

                ' Polls go through ToModelPoll, which builds each model poll with its ordinal
                ' passed to the constructor.
                For Each WCFPoll As DorravoProServiceReference.Poll In .Polls
                    ResultSession.Polls.Add(Me.ToModelPoll(WCFPoll))
                Next

                ' Slide groups are added after slides and polls. Links from slides to groups stay
                ' as plain ID values.
                For Each WCFSlideGroup As DorravoProServiceReference.SlideGroup In .SlideGroups
                    ResultSession.SlideGroups.Add(Me.ToModelSlideGroup(WCFSlideGroup))
                Next

                ' The state and active-poll fields are set after all collections. They take the
                ' service's values directly and are not derived from the slides or polls just
                ' converted.
                ResultSession.PollingState = .PollingState
                ResultSession.SlideShowState = .SlideShowState
                ResultSession.ActivePollSlideOrdinal = .ActivePollSlideOrdinal
                ResultSession.ActivePollSlideMediaAssetLocator = .ActivePollSlideMediaAssetLocator

                ' As in the other direction, a Nothing view from the service makes the whole
                ' session conversion throw.
                ResultSession.AudienceView = Me.ToModelAudienceView(.AudienceView)
                ResultSession.PresenterView = Me.ToModelPresenterView(.PresenterView)
                ResultSession.ParticipantView = Me.ToModelParticipantView(.ParticipantView)
            End With
        Catch ex As Exception
            HandleException(ex, "ToModelSession()")
        End Try
        Return ResultSession

    End Function

    ''' <summary>
    ''' The reverse of ToWCFSlide. The question is converted only when the contract slide has one,
    ''' and every ordinal is copied as a plain number.
    ''' </summary>
    Private Function ToModelSlide(ByVal WCFSlide As DorravoProServiceReference.Slide) As PollModels.Slide

        Dim ResultSlide As New PollModels.Slide

        Try
            With WCFSlide
                ' SlideOrdinal and the other ordinals below keep the service's values exactly, and
                ' nothing checks them against the session's other slides.
                ResultSlide.SlideOrdinal = .SlideOrdinal
                ResultSlide.MasterSlideKey = .MasterSlideKey
                ResultSlide.MasterSlideExternalID = .MasterSlideExternalID
                ResultSlide.MediaAssetKey = .MediaAssetKey
                ResultSlide.ResponseCollectionType = .ResponseCollectionType
                ResultSlide.PollingDisposition = .PollingDisposition
                ResultSlide.SlideGroupID = .SlideGroupID
                ' Same rule in the other direction: a contract slide with no question leaves the
                ' model's Question at the value a new Slide starts with.
                If Not .Question Is Nothing Then
                    ResultSlide.Question = Me.ToModelQuestion(.Question)
                End If
                ResultSlide.PollOrdinal = .PollOrdinal
                ResultSlide.SlideType = .SlideType
                ResultSlide.FilteredSlideOrdinal = .FilteredSlideOrdinal
                ResultSlide.FilterSlideOrdinal = .FilterSlideOrdinal
                ResultSlide.FilterAnswerOrdinal = .FilterAnswerOrdinal
                ResultSlide.CompareSlide1Ordinal = .CompareSlide1Ordinal
                ResultSlide.CompareSlide2Ordinal = .CompareSlide2Ordinal

            End With
        Catch ex As Exception
            HandleException(ex, "ToModelSlide()")
        End Try
        Return ResultSlide

    End Function

    ''' <summary>
    ''' The reverse of ToWCFSlideGroup. The answer groups are rebuilt through ToModelAnswerGroup.
    ''' </summary>
    Private Function ToModelSlideGroup(ByVal WCFSlideGroup As DorravoProServiceReference.SlideGroup) As PollModels.SlideGroup

        Dim ResultSlideGroup As New PollModels.SlideGroup
        ' The model's AnswerGroups is replaced by a new list before the loop, so only groups from
        ' the contract end up in it.
        ResultSlideGroup.AnswerGroups = New System.ComponentModel.BindingList(Of PollModels.AnswerGroup)

        Try
            With WCFSlideGroup
                ResultSlideGroup.SlideGroupID = .SlideGroupID
                ResultSlideGroup.SlideGroupType = .SlideGroupType
                ResultSlideGroup.SlideGroupName = .SlideGroupName

                ' Answer groups are added in the service's order. Three contract groups give three
                ' model groups.
                For Each WCFAnswerGroup As DorravoProServiceReference.AnswerGroup In .AnswerGroups
                    ResultSlideGroup.AnswerGroups.Add(Me.ToModelAnswerGroup(WCFAnswerGroup))
                Next
            End With
        Catch ex As Exception
            HandleException(ex, "ToModelSlideGroup()")
        End Try
        Return ResultSlideGroup

    End Function

    ''' <summary>
    ''' Copies only an ID and a name. Answers point at this group through their own AnswerGroupID.
    ''' </summary>
    Private Function ToModelAnswerGroup(ByVal WCFAnswerGroup As DorravoProServiceReference.AnswerGroup) As PollModels.AnswerGroup

        Dim ResultAnswerGroup As New PollModels.AnswerGroup

        Try

            With WCFAnswerGroup
                ResultAnswerGroup.AnswerGroupID = .AnswerGroupID
                ResultAnswerGroup.AnswerGroupName = .AnswerGroupName

            End With
        Catch ex As Exception
            HandleException(ex, "ToModelAnswerGroup()")
        End Try
        Return ResultAnswerGroup

    End Function

    ''' <summary>
    ''' The reverse of ToWCFSearchKeyValuePair. ToModelSession reaches it for each pair, while
    ''' ToModelSessionHeader assigns the pair list as a whole instead.
    ''' </summary>
    Private Function ToModelSearchKeyValuePair(ByVal WCFSearchKeyValuePair As DorravoProServiceReference.SearchKeyValuePair) As PollModels.SearchKeyValuePair

        Dim ResultSearchKeyValuePair As New PollModels.SearchKeyValuePair
        ' A new list replaces any default, so the result holds exactly the contract's possible
        ' values in order.
        ResultSearchKeyValuePair.SearchKeyPossibleValues = New System.ComponentModel.BindingList(Of PollModels.SearchKeyPossibleValue)

        Try
            With WCFSearchKeyValuePair
                ResultSearchKeyValuePair.SearchKey = .SearchKey
                ResultSearchKeyValuePair.SearchValue = .SearchValue
                ResultSearchKeyValuePair.MustUseSearchKeyPossibleValues = .MustUseSearchKeyPossibleValues
                ' A Nothing possible-values list from the service fails here, and the pair
                ' conversion throws.
                For Each TargetWCFSearchKeyPossibleValue As DorravoProServiceReference.SearchKeyPossibleValue In .SearchKeyPossibleValues
                    ResultSearchKeyValuePair.SearchKeyPossibleValues.Add(Me.ToModelSearchKeyPossibleValue(TargetWCFSearchKeyPossibleValue))
                Next

                ResultSearchKeyValuePair.IsRequired = .IsRequired
                ResultSearchKeyValuePair.SearchValueDataType = .SearchValueDataType
            End With
        Catch ex As Exception
            HandleException(ex, "ToModelSearchKeyValuePair()")
        End Try
        Return ResultSearchKeyValuePair

    End Function

    ''' <summary>
    ''' The reverse of ToWCFMetadataKeyValuePair. It copies the key, value and flags and rebuilds
    ''' the possible values.
    ''' </summary>
    Private Function ToModelMetadataKeyValuePair(ByVal WCFMetadataKeyValuePair As DorravoProServiceReference.MetadataKeyValuePair) As PollModels.MetadataKeyValuePair

        Dim ResultMetadataKeyValuePair As New PollModels.MetadataKeyValuePair
        ' A new list replaces any default, so the result holds exactly the contract's possible
        ' values in order.
        ResultMetadataKeyValuePair.MetadataKeyPossibleValues = New System.ComponentModel.BindingList(Of PollModels.MetadataKeyPossibleValue)

        Try
            With WCFMetadataKeyValuePair
                ResultMetadataKeyValuePair.MetadataKey = .MetadataKey
                ResultMetadataKeyValuePair.MetadataValue = .MetadataValue
                ResultMetadataKeyValuePair.MustUseMetadataKeyPossibleValues = .MustUseMetadataKeyPossibleValues
                ' Metadata possible values are added in the service's order, each through
                ' ToModelMetadataKeyPossibleValue.
                For Each TargetWCFMetadataKeyPossibleValue As DorravoProServiceReference.MetadataKeyPossibleValue In .MetadataKeyPossibleValues
                    ResultMetadataKeyValuePair.MetadataKeyPossibleValues.Add(Me.ToModelMetadataKeyPossibleValue(TargetWCFMetadataKeyPossibleValue))
                Next

                ResultMetadataKeyValuePair.IsRequired = .IsRequired
                ResultMetadataKeyValuePair.MetadataValueDataType = .MetadataValueDataType
            End With
        Catch ex As Exception
            HandleException(ex, "ToModelMetadataKeyValuePair()")
        End Try
        Return ResultMetadataKeyValuePair

    End Function

    ''' <summary>
    ''' A one-field copy of PossibleValue into a new model object.
    ''' </summary>
    Private Function ToModelSearchKeyPossibleValue(ByVal WCFSearchKeyPossibleValue As DorravoProServiceReference.SearchKeyPossibleValue) As PollModels.SearchKeyPossibleValue

        Dim ResultSearchKeyPossibleValue As New PollModels.SearchKeyPossibleValue

        Try
            With WCFSearchKeyPossibleValue
                ResultSearchKeyPossibleValue.PossibleValue = .PossibleValue
            End With
        Catch ex As Exception
            HandleException(ex, "ToModelSearchKeyPossibleValue()")
        End Try
        Return ResultSearchKeyPossibleValue

    End Function

    ''' <summary>
    ''' The same one-field copy, for metadata possible values.
    ''' </summary>
    Private Function ToModelMetadataKeyPossibleValue(ByVal WCFMetadataKeyPossibleValue As DorravoProServiceReference.MetadataKeyPossibleValue) As PollModels.MetadataKeyPossibleValue

        Dim ResultMetadataKeyPossibleValue As New PollModels.MetadataKeyPossibleValue

        Try
            With WCFMetadataKeyPossibleValue
                ResultMetadataKeyPossibleValue.PossibleValue = .PossibleValue
            End With
        Catch ex As Exception
            HandleException(ex, "ToModelMetadataKeyPossibleValue()")
        End Try
        Return ResultMetadataKeyPossibleValue

    End Function

    ''' <summary>
    ''' The reverse of ToWCFPoll, except that the model Poll is created through a constructor that
    ''' takes the ordinal.
    ''' </summary>
    Private Function ToModelPoll(ByVal WCFPoll As DorravoProServiceReference.Poll) As PollModels.Poll

        ' The constructor takes the ordinal, and the With block below sets the same value again.
        Dim ResultPoll As New PollModels.Poll(WCFPoll.PollOrdinal)

        ' A Nothing WCFPoll has already failed on the constructor argument above, before this Try.
        ' That failure bypasses this Catch and is passed on by ToModelSession's handler instead.
        Try
            With WCFPoll
                ResultPoll.PollOrdinal = .PollOrdinal
                ResultPoll.PollDateTime = .PollDateTime
                ResultPoll.SlideOrdinal = .SlideOrdinal
                ResultPoll.PollAnswerCount = .PollAnswerCount
                ' ResponsesPerAnswer is assigned as a whole, as in the other direction.
                ResultPoll.ResponsesPerAnswer = .ResponsesPerAnswer
            End With

        Catch ex As Exception
            HandleException(ex, "ToModelPoll()")
        End Try

        Return ResultPoll

    End Function

    ''' <summary>
    ''' The reverse of ToWCFQuestion. It is reached from ToModelSlide only when the contract slide
    ''' has a question.
    ''' </summary>
    Private Function ToModelQuestion(ByVal WCFQuestion As DorravoProServiceReference.Question) As PollModels.Question

        Dim ResultQuestion As New PollModels.Question
        ' A new Answers list replaces any default, so the result holds exactly the contract's
        ' answers in order.
        ResultQuestion.Answers = New System.ComponentModel.BindingList(Of PollModels.Answer)

        Try

            With WCFQuestion
                ResultQuestion.QuestionText = .QuestionText

                ' Answers go through ToModelAnswer in the service's order. A question with no
                ' answers ends with an empty model list.
                For Each ClientAnswer As DorravoProServiceReference.Answer In .Answers
                    ResultQuestion.Answers.Add(Me.ToModelAnswer(ClientAnswer))
                Next

            End With

        Catch ex As Exception
            HandleException(ex, "ToWCFQuestion()")
        End Try
        Return ResultQuestion

    End Function

    ''' <summary>
    ''' The reverse of ToWCFAnswer, with the same seven fields copied unchanged.
    ''' </summary>
    Private Function ToModelAnswer(ByVal WCFAnswer As DorravoProServiceReference.Answer) As PollModels.Answer

        Dim ResultAnswer As New PollModels.Answer

        Try

            With WCFAnswer
                ResultAnswer.OrdinalLabelType = .OrdinalLabelType
                ResultAnswer.AnswerOrdinal = .AnswerOrdinal
                ResultAnswer.AnswerText = .AnswerText
                ResultAnswer.AnswerIsCorrect = .AnswerIsCorrect
                ResultAnswer.AnswerPoints = .AnswerPoints
                ResultAnswer.AnswerWeight = .AnswerWeight
                ResultAnswer.AnswerGroupID = .AnswerGroupID
            End With

        Catch ex As Exception
            HandleException(ex, "ToWCFAnswer()")
        End Try
        Return ResultAnswer

    End Function

    ''' <summary>
    ''' The reverse of ToWCFResponse, with the same four fields. They are assigned in a different
    ''' order, which has no effect on the result.
    ''' </summary>
    Private Function ToModelResponse(ByVal WCFResponse As DorravoProServiceReference.Response) As PollModels.Response

        Dim ResultResponse As New PollModels.Response

        Try

            With WCFResponse
                ResultResponse.ParticipantKey = .ParticipantKey
                ResultResponse.SelectedAnswerOrdinal = .SelectedAnswerOrdinal
                ResultResponse.RecordedDateTime = .RecordedDateTime
                ResultResponse.KeypadID = .KeypadID
            End With

        Catch ex As Exception
            HandleException(ex, "ToWCFResponse()")
        End Try
        Return ResultResponse

    End Function

    ''' <summary>
    ''' The reverse of ToWCFAudienceView, field for field. A Nothing view from the service fails at
    ''' the first member read.
    ''' </summary>
    Private Function ToModelAudienceView(ByVal WCFAudienceView As DorravoProServiceReference.AudienceView) As PollModels.AudienceView

        Dim ResultAudienceView As New PollModels.AudienceView

        Try
            With WCFAudienceView
                ResultAudienceView.AudienceMessage = .AudienceMessage
                ResultAudienceView.IdleStateMessage = .IdleStateMessage
                ResultAudienceView.OpenStateMessage = .OpenStateMessage
                ResultAudienceView.ClosedStateMessage = .ClosedStateMessage
                ResultAudienceView.IsResponseCounterVisible = .IsResponseCounterVisible
                ResultAudienceView.ResponseSummaryViewType = .ResponseSummaryViewType
                ResultAudienceView.AnswerLabelType = .AnswerLabelType
                ResultAudienceView.GraphType = .GraphType
                ' HighlightAnswerOrdinals is assigned directly, as in the other direction.
                ResultAudienceView.HighlightAnswerOrdinals = .HighlightAnswerOrdinals
                ResultAudienceView.BackgroundStyle = .BackgroundStyle


                ' Colour channels are copied without range checks, so any value the service sends
                ' is kept.
                ResultAudienceView.ForegroundRed = .ForegroundRed
                ResultAudienceView.ForegroundGreen = .ForegroundGreen
                ResultAudienceView.ForegroundBlue = .ForegroundBlue
                ResultAudienceView.DropShadowOpacity = .DropShadowOpacity
                ResultAudienceView.DropShadowRed = .DropShadowRed
                ResultAudienceView.DropShadowGreen = .DropShadowGreen
                ResultAudienceView.DropShadowBlue = .DropShadowBlue

                ' Mirrors the data-point block in ToWCFAudienceView, so both lists must change
                ' together.
                ResultAudienceView.DataPoint1ForegroundRed = .DataPoint1ForegroundRed
                ResultAudienceView.DataPoint1ForegroundGreen = .DataPoint1ForegroundGreen
                ResultAudienceView.DataPoint1ForegroundBlue = .DataPoint1ForegroundBlue
                ResultAudienceView.DataPoint2ForegroundRed = .DataPoint2ForegroundRed
                ResultAudienceView.DataPoint2ForegroundGreen = .DataPoint2ForegroundGreen
                ResultAudienceView.DataPoint2ForegroundBlue = .DataPoint2ForegroundBlue
                ResultAudienceView.DataPoint3ForegroundRed = .DataPoint3ForegroundRed
                ResultAudienceView.DataPoint3ForegroundGreen = .DataPoint3ForegroundGreen
                ResultAudienceView.DataPoint3ForegroundBlue = .DataPoint3ForegroundBlue
                ResultAudienceView.DataPoint4ForegroundRed = .DataPoint4ForegroundRed
                ResultAudienceView.DataPoint4ForegroundGreen = .DataPoint4ForegroundGreen
                ResultAudienceView.DataPoint4ForegroundBlue = .DataPoint4ForegroundBlue
                ResultAudienceView.DataPoint5ForegroundRed = .DataPoint5ForegroundRed
                ResultAudienceView.DataPoint5ForegroundGreen = .DataPoint5ForegroundGreen
                ResultAudienceView.DataPoint5ForegroundBlue = .DataPoint5ForegroundBlue
                ResultAudienceView.DataPoint6ForegroundRed = .DataPoint6ForegroundRed
                ResultAudienceView.DataPoint6ForegroundGreen = .DataPoint6ForegroundGreen
                ResultAudienceView.DataPoint6ForegroundBlue = .DataPoint6ForegroundBlue
                ResultAudienceView.DataPoint7ForegroundRed = .DataPoint7ForegroundRed
                ResultAudienceView.DataPoint7ForegroundGreen = .DataPoint7ForegroundGreen
                ResultAudienceView.DataPoint7ForegroundBlue = .DataPoint7ForegroundBlue
                ResultAudienceView.DataPoint8ForegroundRed = .DataPoint8ForegroundRed
                ResultAudienceView.DataPoint8ForegroundGreen = .DataPoint8ForegroundGreen
                ResultAudienceView.DataPoint8ForegroundBlue = .DataPoint8ForegroundBlue
                ResultAudienceView.DataPoint9ForegroundRed = .DataPoint9ForegroundRed
                ResultAudienceView.DataPoint9ForegroundGreen = .DataPoint9ForegroundGreen
                ResultAudienceView.DataPoint9ForegroundBlue = .DataPoint9ForegroundBlue
                ResultAudienceView.DataPoint10ForegroundRed = .DataPoint10ForegroundRed
                ResultAudienceView.DataPoint10ForegroundGreen = .DataPoint10ForegroundGreen
                ResultAudienceView.DataPoint10ForegroundBlue = .DataPoint10ForegroundBlue

                ' The last two fields are copied after the data-point colours, as plain values.
                ResultAudienceView.DisplayOnSecondaryScreen = .DisplayOnSecondaryScreen
                ResultAudienceView.NonPollingMessageText = .NonPollingMessageText
            End With
        Catch ex As Exception
            HandleException(ex, "ToModelAudienceView()")
        End Try
        Return ResultAudienceView

    End Function

    ''' <summary>
    ''' The reverse of ToWCFPresenterView: four messages, the answer-count type and the default
    ''' count.
    ''' </summary>
    Private Function ToModelPresenterView(ByVal WCFPresenterView As DorravoProServiceReference.PresenterView) As PollModels.PresenterView

        Dim ResultPresenterView As New PollModels.PresenterView

        Try
            With WCFPresenterView
                ResultPresenterView.PresenterMessage = .PresenterMessage
                ResultPresenterView.IdleStateMessage = .IdleStateMessage
                ResultPresenterView.OpenStateMessage = .OpenStateMessage
                ResultPresenterView.ClosedStateMessage = .ClosedStateMessage
                ResultPresenterView.AnswerCountType = .AnswerCountType
                ResultPresenterView.DefaultAnswerCount = .DefaultAnswerCount
            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFModelPresenterView()")
        End Try
        Return ResultPresenterView

    End Function

    ''' <summary>
    ''' The reverse of ToWCFParticipantView: four messages and the background image URL, copied as
    ''' strings.
    ''' </summary>
    Private Function ToModelParticipantView(ByVal WCFParticipantView As DorravoProServiceReference.ParticipantView) As PollModels.ParticipantView

        Dim ResultParticipantView As New PollModels.ParticipantView

        Try
            With WCFParticipantView
                ResultParticipantView.ParticipantMessage = .ParticipantMessage
                ResultParticipantView.IdleStateMessage = .IdleStateMessage
                ResultParticipantView.OpenStateMessage = .OpenStateMessage
                ResultParticipantView.ClosedStateMessage = .ClosedStateMessage
                ResultParticipantView.BackgroundImageURL = .BackgroundImageURL
            End With
        Catch ex As Exception
            HandleException(ex, "ToWCFModelParticipantView()")
        End Try
        Return ResultParticipantView

    End Function

    ''' <summary>
    ''' The reverse of ToWCFParticipant: email, key and tag copied unchanged.
    ''' </summary>
    Private Function ToModelParticipant(ByVal WCFParticipant As DorravoProServiceReference.Participant) As PollModels.Participant

        Dim ResultParticipant As New PollModels.Participant

        Try
            With WCFParticipant
                ResultParticipant.InvitationEmail = .InvitationEmail
                ResultParticipant.ParticipantKey = .ParticipantKey
                ResultParticipant.Tag = .Tag
            End With
        Catch ex As Exception
            HandleException(ex, "ToModelParticipant()")
        End Try
        Return ResultParticipant

    End Function

    Private Function ToModelCredential(ByVal WCFCredential As DorravoProServiceReference.Credential)

        ' The reverse of ToWCFCredential. The same nine fields are copied onto a new model
        ' credential.
        Dim ResultCredential As New PollModels.Credential

        Try
            With WCFCredential
                ResultCredential.AssemblyName = .AssemblyName
                ResultCredential.AuthenticationDateTime = .AuthenticationDateTime
                ResultCredential.CredentialType = .CredentialType
                ResultCredential.IsAuthenticated = .IsAuthenticated
                ResultCredential.SubscriptionKey = .SubscriptionKey
                ResultCredential.WebAppID = .WebAppID
                ResultCredential.SessionKey = .SessionKey
                ResultCredential.ParticipantKey = .ParticipantKey
                ResultCredential.AdHocOptions = .AdHocOptions
            End With
        Catch ex As Exception
            HandleException(ex, "ToCredential()")
        End Try
        Return ResultCredential

    End Function

    ''' <summary>
    ''' The reverse of ToWCFTextMessage. GetTextMessages uses it for each message, and
    ''' GetTextMessage and PutTextMessage use it for their single reply.
    ''' </summary>
    Private Function ToModelTextMessage(ByVal WCFTextMessage As DorravoProServiceReference.TextMessage) As PollModels.TextMessage

        Dim ResultTextMessage As New PollModels.TextMessage

        Try
            With WCFTextMessage
                ResultTextMessage.TextMessageKey = .TextMessageKey
                ResultTextMessage.ParticipantKey = .ParticipantKey
                ResultTextMessage.KeypadID = .KeypadID
                ResultTextMessage.RecordedDateTime = .RecordedDateTime
                ResultTextMessage.Text = .Text
                ResultTextMessage.IsAvailableForDisplay = .IsAvailableForDisplay
            End With
        Catch ex As Exception
            HandleException(ex, "ToModelTextMessage()")
        End Try
        Return ResultTextMessage

    End Function


    ''' <summary>
    ''' Unlike the full report converters, the header also carries ReportFileType and ReportURL.
    ''' </summary>
    Private Function ToModelReportHeader(ByVal WCFReportHeader As DorravoProServiceReference.ReportHeader) As OutcomesModels.ReportHeader

        ' Created before the Try and filled field by field. All eight fields are copied as they
        ' stand.
        Dim ResultReportHeader As New OutcomesModels.ReportHeader
        Try
            With WCFReportHeader
                ResultReportHeader.ReportKey = .ReportKey
                ResultReportHeader.ReportViewModelID = .ReportViewModelID
                ResultReportHeader.ReportTitle = .ReportTitle
                ResultReportHeader.ReportSubtitle = .ReportSubtitle
                ResultReportHeader.ReportDescriptor = .ReportDescriptor
                ResultReportHeader.ReportNote = .ReportNote
                ResultReportHeader.ReportFileType = .ReportFileType
                ' ReportURL is copied as a string and is not checked here.
                ResultReportHeader.ReportURL = .ReportURL
            End With
        Catch ex As Exception
            HandleException(ex, "ToModelReportHeader()")
        End Try
        Return ResultReportHeader

    End Function

    ''' <summary>
    ''' The reverse of ToWCFResponsesPerAnswerReport. The same three levels are built inline: poll
    ''' summaries, then their answer and team summaries.
    ''' </summary>
    Private Function ToModelResponsesPerAnswerReport(ByVal WCFResponsesPerAnswerReport As DorravoProServiceReference.ResponsesPerAnswerReport) As OutcomesModels.ResponsesPerAnswerReport

        Dim ResultResponsesPerAnswerReport As New OutcomesModels.ResponsesPerAnswerReport

        Try
            With WCFResponsesPerAnswerReport
                ResultResponsesPerAnswerReport.ReportKey = .ReportKey
                ResultResponsesPerAnswerReport.ReportViewModelID = .ReportViewModelID
                ResultResponsesPerAnswerReport.ReportTitle = .ReportTitle
                ResultResponsesPerAnswerReport.ReportSubtitle = .ReportSubtitle
                ResultResponsesPerAnswerReport.ReportDescriptor = ResultResponsesPerAnswerReport.ReportDescriptor
                ResultResponsesPerAnswerReport.ReportNote = ResultResponsesPerAnswerReport.ReportNote


                ' Nested summaries are copied inline. The same blocks appear in
                ' ToModelWeightedCorrectPerSlideBySlideGroupReport, so field changes must be made
                ' in both.
                For Each TargetWCFPollResponseSummary As DorravoProServiceReference.PollResponseSummary In .PollResponseSummaries
                    ' A new model poll summary is made for each contract summary. Its nested lists
                    ' are filled with Add, so they must already exist on a newly constructed model
                    ' summary.
                    Dim TargetPollResponseSummary As New OutcomesModels.PollResponseSummary
                    TargetPollResponseSummary.PollOrdinal = TargetWCFPollResponseSummary.PollOrdinal
                    TargetPollResponseSummary.SlideImageURL = TargetWCFPollResponseSummary.SlideImageURL
                    TargetPollResponseSummary.QuestionOrdinal = TargetWCFPollResponseSummary.QuestionOrdinal
                    TargetPollResponseSummary.QuestionText = TargetWCFPollResponseSummary.QuestionText
                    TargetPollResponseSummary.QuestionImageFilePath = TargetWCFPollResponseSummary.QuestionImageFilePath

                    ' Answer summaries are added in the service's order under their poll summary.
                    For Each TargetWCFAnswerReportSummary As DorravoProServiceReference.AnswerResponseSummary In TargetWCFPollResponseSummary.AnswerResponseSummaries
                        Dim TargetAnswerResponseSummary As New OutcomesModels.AnswerResponseSummary
                        TargetAnswerResponseSummary.AnswerOrdinal = TargetWCFAnswerReportSummary.AnswerOrdinal
                        TargetAnswerResponseSummary.AnswerLabel = TargetWCFAnswerReportSummary.AnswerLabel
                        TargetAnswerResponseSummary.AnswerText = TargetWCFAnswerReportSummary.AnswerText
                        TargetAnswerResponseSummary.AnswerIsCorrect = TargetWCFAnswerReportSummary.AnswerIsCorrect
                        TargetAnswerResponseSummary.AnswerPoints = TargetWCFAnswerReportSummary.AnswerPoints
                        TargetAnswerResponseSummary.AnswerWeight = TargetWCFAnswerReportSummary.AnswerWeight
                        TargetAnswerResponseSummary.ResponseCount = TargetWCFAnswerReportSummary.ResponseCount
                        TargetPollResponseSummary.AnswerResponseSummaries.Add(TargetAnswerResponseSummary)
                    Next TargetWCFAnswerReportSummary

                    ' Team summaries follow. Raw scores and display values are both copied, and
                    ' neither is derived from the other here.
                    For Each TargetWCFTeamScoreSummary As DorravoProServiceReference.TeamScoreSummary In TargetWCFPollResponseSummary.TeamScoreSummaries
                        Dim TargetTeamScoreSummary As New OutcomesModels.TeamScoreSummary
                        TargetTeamScoreSummary.TeamOrdinal = TargetWCFTeamScoreSummary.TeamOrdinal
                        TargetTeamScoreSummary.TeamName = TargetWCFTeamScoreSummary.TeamName
                        TargetTeamScoreSummary.NumberOfDecimalPlacesToDisplay = TargetWCFTeamScoreSummary.NumberOfDecimalPlacesToDisplay
                        TargetTeamScoreSummary.TeamSlideScore = TargetWCFTeamScoreSummary.TeamSlideScore
                        TargetTeamScoreSummary.TeamTotalScoreToDisplay = TargetWCFTeamScoreSummary.TeamTotalScoreToDisplay
                        TargetTeamScoreSummary.TeamTotalScore = TargetWCFTeamScoreSummary.TeamTotalScore
                        TargetTeamScoreSummary.TeamSlideScoreToDisplay = TargetWCFTeamScoreSummary.TeamSlideScoreToDisplay
                        TargetPollResponseSummary.TeamScoreSummaries.Add(TargetTeamScoreSummary)
                    Next TargetWCFTeamScoreSummary
                    ' A poll summary joins the report only once its nested lists are complete.
                    ResultResponsesPerAnswerReport.PollResponseSummaries.Add(TargetPollResponseSummary)
                Next TargetWCFPollResponseSummary

            End With
        Catch ex As Exception
            HandleException(ex, "ToModelResponsesPerAnswerReport()")
        End Try
        Return ResultResponsesPerAnswerReport

    End Function

    ''' <summary>
    ''' The participant response summary report has one summary per participant, each holding
    ''' per-poll question summaries. Everything is built inline, in the service's order.
    ''' </summary>
    Private Function ToModelParticipantResponseSummaryReport(ByVal WCFParticipantResponseSummaryReport As DorravoProServiceReference.ParticipantResponseSummaryReport) As OutcomesModels.ParticipantResponseSummaryReport

        Dim ResultParticipantResponseSummaryReport As New OutcomesModels.ParticipantResponseSummaryReport

        Try
            With WCFParticipantResponseSummaryReport
                ResultParticipantResponseSummaryReport.ReportKey = .ReportKey
                ResultParticipantResponseSummaryReport.ReportViewModelID = .ReportViewModelID
                ResultParticipantResponseSummaryReport.ReportTitle = .ReportTitle
                ResultParticipantResponseSummaryReport.ReportSubtitle = .ReportSubtitle


                ' Each participant summary is built with its per-question summaries in the order
                ' the service returned them.
                For Each TargetWCFParticipantResponseSummary As DorravoProServiceReference.ParticipantResponseSummary In .ParticipantResponseSummaries
                    Dim TargetParticipantResponseSummary As New OutcomesModels.ParticipantResponseSummary
                    TargetParticipantResponseSummary.ParticipantKey = TargetWCFParticipantResponseSummary.ParticipantKey
                    ' The participant key and descriptor are copied as they stand.
                    TargetParticipantResponseSummary.ParticipantDescriptor = TargetWCFParticipantResponseSummary.ParticipantDescriptor

                    ' Question summaries are added under their participant in the service's order.
                    ' Nothing here sorts them by PollOrdinal.
                    For Each TargetWCFParticipantQuestionResponseSummary As DorravoProServiceReference.ParticipantQuestionResponseSummary In TargetWCFParticipantResponseSummary.ParticipantQuestionResponseSummaries
                        Dim TargetParticipantQuestionResponseSummary As New OutcomesModels.ParticipantQuestionResponseSummary
                        TargetParticipantQuestionResponseSummary.PollOrdinal = TargetWCFParticipantQuestionResponseSummary.PollOrdinal
                        TargetParticipantQuestionResponseSummary.PollDescriptor = TargetWCFParticipantQuestionResponseSummary.PollDescriptor
                        ' IsResponseRecorded and IsResponseCorrect are copied as separate flags,
                        ' and this converter does not derive one from the other.
                        TargetParticipantQuestionResponseSummary.IsResponseRecorded = TargetWCFParticipantQuestionResponseSummary.IsResponseRecorded
                        TargetParticipantQuestionResponseSummary.IsResponseCorrect = TargetWCFParticipantQuestionResponseSummary.IsResponseCorrect
                        TargetParticipantQuestionResponseSummary.ParticipantResponseOrdinal = TargetWCFParticipantQuestionResponseSummary.ParticipantResponseOrdinal
                        TargetParticipantQuestionResponseSummary.ParticipantResponseLabel = TargetWCFParticipantQuestionResponseSummary.ParticipantResponseLabel
                        TargetParticipantQuestionResponseSummary.ParticipantResponseDescriptor = TargetWCFParticipantQuestionResponseSummary.ParticipantResponseDescriptor
                        ' PointsForResponse is copied per question, and no per-participant total
                        ' is computed here.
                        TargetParticipantQuestionResponseSummary.PointsForResponse = TargetWCFParticipantQuestionResponseSummary.PointsForResponse

                        TargetParticipantResponseSummary.ParticipantQuestionResponseSummaries.Add(TargetParticipantQuestionResponseSummary)
                    Next TargetWCFParticipantQuestionResponseSummary

                    ' A participant summary joins the report only after all its question
                    ' summaries.
                    ResultParticipantResponseSummaryReport.ParticipantResponseSummaries.Add(TargetParticipantResponseSummary)
                Next TargetWCFParticipantResponseSummary

            End With
        Catch ex As Exception
            HandleException(ex, "ToModelParticipantResponseSummaryReport()")
        End Try
        Return ResultParticipantResponseSummaryReport

    End Function

    ''' <summary>
    ''' The reverse of ToWCFWeightedCorrectPerSlideBySlideGroupReport. Groups hold poll summaries,
    ''' which hold answer and team summaries.
    ''' </summary>
    Private Function ToModelWeightedCorrectPerSlideBySlideGroupReport(ByVal WCFWeightedCorrectPerSlideBySlideGroupReport As DorravoProServiceReference.WeightedCorrectPerSlideBySlideGroupReport) As OutcomesModels.WeightedCorrectPerSlideBySlideGroupReport

        Dim ResultWeightedCorrectPerSlideBySlideGroupReport As New OutcomesModels.WeightedCorrectPerSlideBySlideGroupReport

        Try
            With WCFWeightedCorrectPerSlideBySlideGroupReport
                ResultWeightedCorrectPerSlideBySlideGroupReport.ReportKey = .ReportKey
                ResultWeightedCorrectPerSlideBySlideGroupReport.ReportViewModelID = .ReportViewModelID
                ResultWeightedCorrectPerSlideBySlideGroupReport.ReportTitle = .ReportTitle
                ResultWeightedCorrectPerSlideBySlideGroupReport.ReportSubtitle = .ReportSubtitle

                For Each TargetWCFPollResponseSummaryGroup As DorravoProServiceReference.PollResponseSummaryGroup In .PollResponseSummaryGroups
                    Dim TargetPollResponseSummaryGroup As New OutcomesModels.PollResponseSummaryGroup
                    ' Each group keeps its label and collects only its own poll summaries.
                    TargetPollResponseSummaryGroup.Label = TargetWCFPollResponseSummaryGroup.Label

                    For Each TargetWCFPollResponseSummary As DorravoProServiceReference.PollResponseSummary In TargetWCFPollResponseSummaryGroup.PollResponseSummaries
                        Dim TargetPollResponseSummary As New OutcomesModels.PollResponseSummary
                        TargetPollResponseSummary.PollOrdinal = TargetWCFPollResponseSummary.PollOrdinal
                        TargetPollResponseSummary.SlideImageURL = TargetWCFPollResponseSummary.SlideImageURL
                        TargetPollResponseSummary.QuestionOrdinal = TargetWCFPollResponseSummary.QuestionOrdinal
                        TargetPollResponseSummary.QuestionText = TargetWCFPollResponseSummary.QuestionText
                        TargetPollResponseSummary.QuestionImageFilePath = TargetWCFPollResponseSummary.QuestionImageFilePath

                        For Each TargetWCFAnswerReportSummary As DorravoProServiceReference.AnswerResponseSummary In TargetWCFPollResponseSummary.AnswerResponseSummaries
                            Dim TargetAnswerResponseSummary As New OutcomesModels.AnswerResponseSummary
                            TargetAnswerResponseSummary.AnswerOrdinal = TargetWCFAnswerReportSummary.AnswerOrdinal
                            TargetAnswerResponseSummary.AnswerLabel = TargetWCFAnswerReportSummary.AnswerLabel
                            TargetAnswerResponseSummary.AnswerText = TargetWCFAnswerReportSummary.AnswerText
                            TargetAnswerResponseSummary.AnswerIsCorrect = TargetWCFAnswerReportSummary.AnswerIsCorrect
                            TargetAnswerResponseSummary.AnswerPoints = TargetWCFAnswerReportSummary.AnswerPoints
                            TargetAnswerResponseSummary.AnswerWeight = TargetWCFAnswerReportSummary.AnswerWeight
                            TargetAnswerResponseSummary.ResponseCount = TargetWCFAnswerReportSummary.ResponseCount
                            TargetPollResponseSummary.AnswerResponseSummaries.Add(TargetAnswerResponseSummary)
                        Next TargetWCFAnswerReportSummary

                        For Each TargetWCFTeamScoreSummary As DorravoProServiceReference.TeamScoreSummary In TargetWCFPollResponseSummary.TeamScoreSummaries
                            Dim TargetTeamScoreSummary As New OutcomesModels.TeamScoreSummary
                            TargetTeamScoreSummary.TeamOrdinal = TargetWCFTeamScoreSummary.TeamOrdinal
                            TargetTeamScoreSummary.TeamName = TargetWCFTeamScoreSummary.TeamName
                            TargetTeamScoreSummary.NumberOfDecimalPlacesToDisplay = TargetWCFTeamScoreSummary.NumberOfDecimalPlacesToDisplay
                            TargetTeamScoreSummary.TeamSlideScore = TargetWCFTeamScoreSummary.TeamSlideScore
                            TargetTeamScoreSummary.TeamTotalScoreToDisplay = TargetWCFTeamScoreSummary.TeamTotalScoreToDisplay
                            TargetTeamScoreSummary.TeamTotalScore = TargetWCFTeamScoreSummary.TeamTotalScore
                            TargetTeamScoreSummary.TeamSlideScoreToDisplay = TargetWCFTeamScoreSummary.TeamSlideScoreToDisplay
                            TargetPollResponseSummary.TeamScoreSummaries.Add(TargetTeamScoreSummary)
                        Next TargetWCFTeamScoreSummary
                        ' The poll summary goes to the current group, not to the report.
                        TargetPollResponseSummaryGroup.PollResponseSummaries.Add(TargetPollResponseSummary)
                    Next TargetWCFPollResponseSummary
                    ' The group joins the report after all its summaries.
                    ResultWeightedCorrectPerSlideBySlideGroupReport.PollResponseSummaryGroups.Add(TargetPollResponseSummaryGroup)
                Next TargetWCFPollResponseSummaryGroup

            End With
        Catch ex As Exception
            HandleException(ex, "ToModelWeightedCorrectPerSlideBySlideGroupReport()")
        End Try
        Return ResultWeightedCorrectPerSlideBySlideGroupReport

    End Function

    ''' <summary>
    ''' The reverse of ToWCFSessionComparisonReport. Comparisons, series definitions, comparison
    ''' points and series points are all rebuilt inline in the service's order.
    ''' </summary>
    Private Function ToModelSessionComparisonReport(ByVal WCFSessionComparisonReport As DorravoProServiceReference.SessionComparisonReport) As OutcomesModels.SessionComparisonReport

        Dim ResultSessionComparisonReport As New OutcomesModels.SessionComparisonReport

        Try
            With WCFSessionComparisonReport
                ResultSessionComparisonReport.ReportKey = .ReportKey
                ResultSessionComparisonReport.ReportViewModelID = .ReportViewModelID
                ResultSessionComparisonReport.ReportTitle = .ReportTitle
                ResultSessionComparisonReport.ReportSubtitle = .ReportSubtitle
                ResultSessionComparisonReport.ReportDescriptor = .ReportDescriptor
                ResultSessionComparisonReport.ReportNote = .ReportNote
                ' This comparison copy is repeated in ToModelQuestionComparisonReport, and the two
                ' must stay in step.
                For Each TargetWCFComparison As DorravoProServiceReference.Comparison In .Comparisons
                    Dim TargetComparison As New OutcomesModels.Comparison
                    TargetComparison.Tag = TargetWCFComparison.Tag
                    TargetComparison.Label = TargetWCFComparison.Label

                    ' Series definitions are copied with their ordinal, label and three colour
                    ' channels.
                    For Each TargetWCFSeriesDefinition As DorravoProServiceReference.SeriesDefinition In TargetWCFComparison.SeriesDefinitions
                        Dim TargetSeriesDefinition As New OutcomesModels.SeriesDefinition
                        TargetSeriesDefinition.SeriesOrdinal = TargetWCFSeriesDefinition.SeriesOrdinal
                        TargetSeriesDefinition.SeriesLabel = TargetWCFSeriesDefinition.SeriesLabel
                        TargetSeriesDefinition.SeriesColorRed = TargetWCFSeriesDefinition.SeriesColorRed
                        TargetSeriesDefinition.SeriesColorGreen = TargetWCFSeriesDefinition.SeriesColorGreen
                        TargetSeriesDefinition.SeriesColorBlue = TargetWCFSeriesDefinition.SeriesColorBlue
                        TargetComparison.SeriesDefinitions.Add(TargetSeriesDefinition)
                    Next

                    For Each TargetWCFComparisonPoint As DorravoProServiceReference.ComparisonPoint In TargetWCFComparison.ComparisonPoints
                        Dim TargetComparisonPoint As New OutcomesModels.ComparisonPoint
                        TargetComparisonPoint.ComparisonPointLabel = TargetWCFComparisonPoint.ComparisonPointLabel
                        ' Series points keep the service's order. Nothing here matches them to the
                        ' series definitions.
                        For Each TargetWCFSeriesPoint As DorravoProServiceReference.SeriesPoint In TargetWCFComparisonPoint.SeriesPoints
                            Dim TargetSeriesPoint As New OutcomesModels.SeriesPoint
                            TargetSeriesPoint.SeriesPointValueAbsolute = TargetWCFSeriesPoint.SeriesPointValueAbsolute
                            TargetSeriesPoint.SeriesPointValuePercent = TargetWCFSeriesPoint.SeriesPointValuePercent
                            TargetSeriesPoint.Tag = TargetWCFSeriesPoint.Tag
                            TargetComparisonPoint.SeriesPoints.Add(TargetSeriesPoint)
                        Next
                        TargetComparison.ComparisonPoints.Add(TargetComparisonPoint)
                    Next
                    ResultSessionComparisonReport.Comparisons.Add(TargetComparison)
                Next

            End With
        Catch ex As Exception
            HandleException(ex, "ToModelSessionComparisonReport()")
        End Try
        Return ResultSessionComparisonReport

    End Function

    ''' <summary>
    ''' The reverse of ToWCFSessionComparisonReportDefinition: header texts, template key,
    ''' total-point flag and point labels.
    ''' </summary>
    Private Function ToModelSessionComparisonReportDefinition(ByVal WCFSessionComparisonReportDefinition As DorravoProServiceReference.SessionComparisonReportDefinition) As OutcomesModels.SessionComparisonReportDefinition

        Dim ResultSessionComparisonReportDefinition As New OutcomesModels.SessionComparisonReportDefinition

        Try
            ' The list is created first so the loop can Add to it. An empty contract list gives an
            ' empty model list.
            ResultSessionComparisonReportDefinition.ComparisonPointDefinitions = New System.ComponentModel.BindingList(Of OutcomesModels.ComparisonPointDefinition)
            With WCFSessionComparisonReportDefinition
                ResultSessionComparisonReportDefinition.ReportTitle = .ReportTitle
                ResultSessionComparisonReportDefinition.ReportSubtitle = .ReportSubtitle
                ResultSessionComparisonReportDefinition.ReportDescriptor = .ReportDescriptor
                ResultSessionComparisonReportDefinition.ReportNote = .ReportNote

                ' The template key and total-point flag are copied as they stand.
                ResultSessionComparisonReportDefinition.TemplateSessionKey = .TemplateSessionKey
                ResultSessionComparisonReportDefinition.IncludeTotalComparisonPoint = .IncludeTotalComparisonPoint

                For Each WCFComparisonPointDefinition As DorravoProServiceReference.ComparisonPointDefinition In .ComparisonPointDefinitions
                    Dim TargetComparisonPointDefinition As New OutcomesModels.ComparisonPointDefinition
                    TargetComparisonPointDefinition.ComparisonPointLabel = WCFComparisonPointDefinition.ComparisonPointLabel
                    ResultSessionComparisonReportDefinition.ComparisonPointDefinitions.Add(TargetComparisonPointDefinition)
                Next

            End With
        Catch ex As Exception
            HandleException(ex, "ToModelSessionComparisonReportDefinition()")
        End Try

        Return ResultSessionComparisonReportDefinition

    End Function

    ''' <summary>
    ''' The reverse of ToWCFQuestionComparisonReport, built with the same nested loops.
    ''' </summary>
    Private Function ToModelQuestionComparisonReport(ByVal WCFQuestionComparisonReport As DorravoProServiceReference.QuestionComparisonReport) As OutcomesModels.QuestionComparisonReport

        Dim ResultQuestionComparisonReport As New OutcomesModels.QuestionComparisonReport

        Try
            With WCFQuestionComparisonReport
                ResultQuestionComparisonReport.ReportKey = .ReportKey
                ResultQuestionComparisonReport.ReportViewModelID = .ReportViewModelID
                ResultQuestionComparisonReport.ReportTitle = .ReportTitle
                ResultQuestionComparisonReport.ReportSubtitle = .ReportSubtitle
                ResultQuestionComparisonReport.ReportDescriptor = .ReportDescriptor
                ResultQuestionComparisonReport.ReportNote = .ReportNote
                ' Comparisons keep the service's order, each with its definitions and points.
                For Each TargetWCFComparison As DorravoProServiceReference.Comparison In .Comparisons
                    Dim TargetComparison As New OutcomesModels.Comparison
                    TargetComparison.Tag = TargetWCFComparison.Tag
                    TargetComparison.Label = TargetWCFComparison.Label

                    For Each TargetWCFSeriesDefinition As DorravoProServiceReference.SeriesDefinition In TargetWCFComparison.SeriesDefinitions
                        Dim TargetSeriesDefinition As New OutcomesModels.SeriesDefinition
                        TargetSeriesDefinition.SeriesOrdinal = TargetWCFSeriesDefinition.SeriesOrdinal
                        TargetSeriesDefinition.SeriesLabel = TargetWCFSeriesDefinition.SeriesLabel
                        TargetSeriesDefinition.SeriesColorRed = TargetWCFSeriesDefinition.SeriesColorRed
                        TargetSeriesDefinition.SeriesColorGreen = TargetWCFSeriesDefinition.SeriesColorGreen
                        TargetSeriesDefinition.SeriesColorBlue = TargetWCFSeriesDefinition.SeriesColorBlue
                        TargetComparison.SeriesDefinitions.Add(TargetSeriesDefinition)
                    Next

                    For Each TargetWCFComparisonPoint As DorravoProServiceReference.ComparisonPoint In TargetWCFComparison.ComparisonPoints
                        Dim TargetComparisonPoint As New OutcomesModels.ComparisonPoint
                        TargetComparisonPoint.ComparisonPointLabel = TargetWCFComparisonPoint.ComparisonPointLabel
                        For Each TargetWCFSeriesPoint As DorravoProServiceReference.SeriesPoint In TargetWCFComparisonPoint.SeriesPoints
                            Dim TargetSeriesPoint As New OutcomesModels.SeriesPoint
                            TargetSeriesPoint.SeriesPointValueAbsolute = TargetWCFSeriesPoint.SeriesPointValueAbsolute
                            TargetSeriesPoint.SeriesPointValuePercent = TargetWCFSeriesPoint.SeriesPointValuePercent
                            TargetSeriesPoint.Tag = TargetWCFSeriesPoint.Tag
                            TargetComparisonPoint.SeriesPoints.Add(TargetSeriesPoint)
                        Next
                        TargetComparison.ComparisonPoints.Add(TargetComparisonPoint)
                    Next
                    ResultQuestionComparisonReport.Comparisons.Add(TargetComparison)
                Next

            End With
        Catch ex As Exception
            HandleException(ex, "ToModelQuestionComparisonReport()")
        End Try
        Return ResultQuestionComparisonReport

    End Function

    ''' <summary>
    ''' The reverse of ToWCFQuestionComparisonReportDefinition, field for field.
    ''' </summary>
    Private Function ToModelQuestionComparisonReportDefinition(ByVal WCFQuestionComparisonReportDefinition As DorravoProServiceReference.QuestionComparisonReportDefinition) As OutcomesModels.QuestionComparisonReportDefinition

        Dim ResultQuestionComparisonReportDefinition As New OutcomesModels.QuestionComparisonReportDefinition

        Try
            ResultQuestionComparisonReportDefinition.ComparisonPointDefinitions = New System.ComponentModel.BindingList(Of OutcomesModels.ComparisonPointDefinition)
            With WCFQuestionComparisonReportDefinition
                ResultQuestionComparisonReportDefinition.ReportTitle = .ReportTitle
                ResultQuestionComparisonReportDefinition.ReportSubtitle = .ReportSubtitle
                ResultQuestionComparisonReportDefinition.ReportDescriptor = .ReportDescriptor
                ResultQuestionComparisonReportDefinition.ReportNote = .ReportNote

                ResultQuestionComparisonReportDefinition.TemplateSessionKey = .TemplateSessionKey
                ResultQuestionComparisonReportDefinition.IncludeTotalComparisonPoint = .IncludeTotalComparisonPoint

                For Each WCFComparisonPointDefinition As DorravoProServiceReference.ComparisonPointDefinition In .ComparisonPointDefinitions
                    Dim TargetComparisonPointDefinition As New OutcomesModels.ComparisonPointDefinition
                    TargetComparisonPointDefinition.ComparisonPointLabel = WCFComparisonPointDefinition.ComparisonPointLabel
                    ResultQuestionComparisonReportDefinition.ComparisonPointDefinitions.Add(TargetComparisonPointDefinition)
                Next

            End With
        Catch ex As Exception
            HandleException(ex, "ToModelQuestionComparisonReportDefinition()")
        End Try

        Return ResultQuestionComparisonReportDefinition

    End Function

    ''' <summary>
    ''' The reverse of the master comparison definition converter. The subscription lists are copied
    ''' first, then the header fields and master key.
    ''' </summary>
    Private Function ToModelMasterQuestionComparisonReportDefinition(ByVal WCFMasterQuestionComparisonReportDefinition As DorravoProServiceReference.MasterQuestionComparisonReportDefinition) As OutcomesModels.MasterQuestionComparisonReportDefinition

        Dim ResultMasterQuestionComparisonReportDefinition As New OutcomesModels.MasterQuestionComparisonReportDefinition

        Try
            ' Subscriptions and their session keys are copied into new model lists, one key at a
            ' time.
            ResultMasterQuestionComparisonReportDefinition.PollingSessionsBySubscriptions = New System.ComponentModel.BindingList(Of OutcomesModels.PollingSessionsBySubscription)
            ' Each subscription gets a new model entry with its own key list.
            For Each WCFPollingSessionsBySubscription As DorravoProServiceReference.PollingSessionsBySubscription In WCFMasterQuestionComparisonReportDefinition.PollingSessionsBySubscriptions
                Dim TargetPollingSessionsBySubscription As New OutcomesModels.PollingSessionsBySubscription
                TargetPollingSessionsBySubscription.PollingSubscriptionKey = WCFPollingSessionsBySubscription.PollingSubscriptionKey
                ' A new key list for each subscription keeps the model from sharing the contract's
                ' list.
                TargetPollingSessionsBySubscription.PollingSessionKeys = New System.ComponentModel.BindingList(Of String)
                For Each TargetSessionKey As String In WCFPollingSessionsBySubscription.PollingSessionKeys
                    TargetPollingSessionsBySubscription.PollingSessionKeys.Add(TargetSessionKey)
                Next TargetSessionKey
                ResultMasterQuestionComparisonReportDefinition.PollingSessionsBySubscriptions.Add(TargetPollingSessionsBySubscription)
            Next

            ' The header fields are set only after all subscriptions have been copied.
            With WCFMasterQuestionComparisonReportDefinition
                ResultMasterQuestionComparisonReportDefinition.ReportTitle = .ReportTitle
                ResultMasterQuestionComparisonReportDefinition.ReportSubtitle = .ReportSubtitle
                ResultMasterQuestionComparisonReportDefinition.ReportDescriptor = .ReportDescriptor
                ResultMasterQuestionComparisonReportDefinition.ReportNote = .ReportNote

                ResultMasterQuestionComparisonReportDefinition.MasterSessionKey = .MasterSessionKey

            End With
        Catch ex As Exception
            HandleException(ex, "ToModelMasterQuestionComparisonReportDefinition()")
        End Try

        Return ResultMasterQuestionComparisonReportDefinition

    End Function

    ''' <summary>
    ''' The reverse of ToWCFMasterQuestionMergeReportDefinition: subscriptions first, then the
    ''' header fields and master key.
    ''' </summary>
    Private Function ToModelMasterQuestionMergeReportDefinition(ByVal WCFMasterQuestionMergeReportDefinition As DorravoProServiceReference.MasterQuestionMergeReportDefinition) As OutcomesModels.MasterQuestionMergeReportDefinition

        Dim ResultMasterQuestionMergeReportDefinition As New OutcomesModels.MasterQuestionMergeReportDefinition

        Try
            ' Same per-subscription copy as the comparison report definition.
            ResultMasterQuestionMergeReportDefinition.PollingSessionsBySubscriptions = New System.ComponentModel.BindingList(Of OutcomesModels.PollingSessionsBySubscription)
            ' Each subscription gets its own new key list, filled in the service's order.
            For Each WCFPollingSessionsBySubscription As DorravoProServiceReference.PollingSessionsBySubscription In WCFMasterQuestionMergeReportDefinition.PollingSessionsBySubscriptions
                Dim TargetPollingSessionsBySubscription As New OutcomesModels.PollingSessionsBySubscription
                TargetPollingSessionsBySubscription.PollingSubscriptionKey = WCFPollingSessionsBySubscription.PollingSubscriptionKey
                TargetPollingSessionsBySubscription.PollingSessionKeys = New System.ComponentModel.BindingList(Of String)
                For Each TargetSessionKey As String In WCFPollingSessionsBySubscription.PollingSessionKeys
                    TargetPollingSessionsBySubscription.PollingSessionKeys.Add(TargetSessionKey)
                Next TargetSessionKey
                ResultMasterQuestionMergeReportDefinition.PollingSessionsBySubscriptions.Add(TargetPollingSessionsBySubscription)
            Next

            With WCFMasterQuestionMergeReportDefinition
                ResultMasterQuestionMergeReportDefinition.ReportTitle = .ReportTitle
                ResultMasterQuestionMergeReportDefinition.ReportSubtitle = .ReportSubtitle
                ResultMasterQuestionMergeReportDefinition.ReportDescriptor = .ReportDescriptor
                ResultMasterQuestionMergeReportDefinition.ReportNote = .ReportNote

                ResultMasterQuestionMergeReportDefinition.MasterSessionKey = .MasterSessionKey

            End With
        Catch ex As Exception
            HandleException(ex, "ToModelMasterQuestionMergeReportDefinition()")
        End Try

        Return ResultMasterQuestionMergeReportDefinition

    End Function

    ''' <summary>
    ''' The reverse of ToWCFMasterQuestionMergeReport. The merged summaries go through
    ''' ToModelMergedResponseSummary.
    ''' </summary>
    Private Function ToModelMasterQuestionMergeReport(ByVal WCFMasterQuestionMergeReport As DorravoProServiceReference.MasterQuestionMergeReport) As OutcomesModels.MasterQuestionMergeReport

        Dim ResultMasterQuestionMergeReport As New OutcomesModels.MasterQuestionMergeReport

        Try
            With WCFMasterQuestionMergeReport
                ' The header fields are copied before the merged summaries.
                ResultMasterQuestionMergeReport.ReportKey = .ReportKey
                ResultMasterQuestionMergeReport.ReportDescriptor = .ReportDescriptor
                ResultMasterQuestionMergeReport.ReportNote = .ReportNote
                ResultMasterQuestionMergeReport.ReportSubtitle = .ReportSubtitle
                ResultMasterQuestionMergeReport.ReportTitle = .ReportTitle
                ResultMasterQuestionMergeReport.ReportViewModelID = .ReportViewModelID
                ' Each merged summary is converted through ToModelMergedResponseSummary, which
                ' converts its answer summaries in turn.
                For Each WCFMergedResponseSummary As DorravoProServiceReference.MergedResponseSummary In WCFMasterQuestionMergeReport.MergedResponseSummaries
                    ResultMasterQuestionMergeReport.MergedResponseSummaries.Add(Me.ToModelMergedResponseSummary(WCFMergedResponseSummary))
                Next WCFMergedResponseSummary
            End With
        Catch ex As Exception
            HandleException(ex, "ToModelMasterQuestionMergeReport()")
        End Try

        Return ResultMasterQuestionMergeReport

    End Function

    ''' <summary>
    ''' The reverse of ToWCFMergedResponseSummary. Its answer summaries go into a list that this
    ''' method does not create.
    ''' </summary>
    Private Function ToModelMergedResponseSummary(ByVal WCFMergedResponseSummary As DorravoProServiceReference.MergedResponseSummary) As OutcomesModels.MergedResponseSummary

        Dim ResultMergedResponseSummary As New OutcomesModels.MergedResponseSummary

        Try

            With WCFMergedResponseSummary
                ResultMergedResponseSummary.MasterSlideExternalID = .MasterSlideExternalID
                ResultMergedResponseSummary.MasterSlideKey = .MasterSlideKey
                ResultMergedResponseSummary.QuestionImageFilePath = .QuestionImageFilePath
                ResultMergedResponseSummary.QuestionText = .QuestionText
                ResultMergedResponseSummary.SlideImageURL = .SlideImageURL

                ' Answer summaries keep the service's order.
                For Each WCFMergedAnswerResponseSummary As DorravoProServiceReference.MergedAnswerResponseSummary In .MergedAnswerResponseSummaries
                    ResultMergedResponseSummary.MergedAnswerResponseSummaries.Add(Me.ToModelMergedAnswerResponseSummary(WCFMergedAnswerResponseSummary))
                Next

            End With
        Catch ex As Exception
            HandleException(ex, "ToModelMergedResponseSummary()")
        End Try

        Return ResultMergedResponseSummary

    End Function

    ''' <summary>
    ''' The reverse of ToWCFMergedAnswerResponseSummary, with the same eight fields.
    ''' </summary>
    Private Function ToModelMergedAnswerResponseSummary(ByVal WCFMergedAnswerResponseSummary As DorravoProServiceReference.MergedAnswerResponseSummary) As OutcomesModels.MergedAnswerResponseSummary

        Dim ResultMergedAnswerResponseSummary As New OutcomesModels.MergedAnswerResponseSummary

        Try

            With WCFMergedAnswerResponseSummary
                ResultMergedAnswerResponseSummary.AnswerGroupName = .AnswerGroupName
                ResultMergedAnswerResponseSummary.AnswerIsCorrect = .AnswerIsCorrect
                ResultMergedAnswerResponseSummary.AnswerLabel = .AnswerLabel
                ResultMergedAnswerResponseSummary.AnswerOrdinal = .AnswerOrdinal
                ResultMergedAnswerResponseSummary.AnswerPoints = .AnswerPoints
                ResultMergedAnswerResponseSummary.AnswerText = .AnswerText
                ResultMergedAnswerResponseSummary.AnswerWeight = .AnswerWeight
                ResultMergedAnswerResponseSummary.ResponseCount = .ResponseCount
            End With
        Catch ex As Exception
            HandleException(ex, "ToModelMergedAnswerResponseSummary()")
        End Try

        Return ResultMergedAnswerResponseSummary

    End Function


#End Region

#Region " Session "

    ''' <summary>
    ''' Lists the session headers of one session type for the credential. The result is built here
    ''' from the service's list, with one ToModelSessionHeader call per header.
    ''' </summary>
    Public Function GetSessionHeaders(ByVal TargetCredential As PollModels.Credential, ByVal TargetSessionType As PollModels.Session.SessionTypeEnumeration) As System.ComponentModel.BindingList(Of PollModels.SessionHeader)

        ' Created before the Try, so an empty or Nothing reply still returns a list. Three headers
        ' from the service give three model headers, in the same order.
        Dim ResultSessionHeaders As New System.ComponentModel.BindingList(Of PollModels.SessionHeader)
        ' TargetClient is Nothing until the constructor succeeds. The Finally guard therefore
        ' skips Close when creating the client throws, and otherwise closes it after a success or
        ' while HandleException is rethrowing.
        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            ' Constructing the client is inside the Try, so a failure while creating it is passed
            ' on through HandleException like any other.
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The credential is converted again on every call, because no contract credential is
            ' kept between calls.
            Dim WCFSessionHeaders As System.ComponentModel.BindingList(Of DorravoProServiceReference.SessionHeader) = TargetClient.GetSessionHeaders(Me.ToWCFCredential(TargetCredential), TargetSessionType)
            ' A Nothing list from the service yields an empty list rather than an error.
            If Not WCFSessionHeaders Is Nothing Then
                ' Each header conversion can throw. A failure on any one header ends the whole
                ' call rather than skipping that header.
                For Each WCFSeessionHeader As DorravoProServiceReference.SessionHeader In WCFSessionHeaders
                    ResultSessionHeaders.Add(ToModelSessionHeader(WCFSeessionHeader))
                Next
            End If
        Catch ex As Exception
            ' The exception from HandleException passes through the Finally block below, which
            ' closes the client first.
            HandleException(ex, "Problem encountered retrieving session headers. [GetSessionHeaders()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

        Return ResultSessionHeaders

    End Function

#End Region

#Region " Master Session "

    ''' <summary>
    ''' The new session only gives the variable a starting value. On success it is replaced by the
    ''' converted reply, and on failure HandleException throws, so the empty session is never
    ''' returned.
    ''' </summary>
    Public Function GetMasterSession(ByVal TargetCredential As PollModels.Credential, ByVal TargetSessionKey As String) As PollModels.Session

        ' Declared without a value, so it is Nothing until the constructor in the Try succeeds.
        ' The Finally guard depends on that.
        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Dim ResultSession As New PollModels.Session

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' Three steps in order: the credential is converted, the service is called, then
            ' ToModelSession converts the reply. A failure at any step goes to the Catch, and if
            ' the credential conversion fails the service is never called.
            ResultSession = ToModelSession(TargetClient.GetMasterSession(ToWCFCredential(TargetCredential), TargetSessionKey))
        Catch ex As Exception
            HandleException(ex, "Problem encountered retrieving session. [GetMasterSession()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        ' Reached only once the reply has been fully converted. The starting session is always
        ' replaced by then.
        Return ResultSession

    End Function

    ''' <summary>
    ''' Returns the session converted from the service's reply, not TargetSession itself.
    ''' TargetSessionKey and the session's own SessionKey are passed separately, and nothing here
    ''' checks that they match.
    ''' </summary>
    Public Function PutMasterSession(ByVal TargetCredential As PollModels.Credential, ByVal TargetSessionKey As String, ByVal TargetSession As PollModels.Session) As PollModels.Session

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        ' Unlike GetMasterSession, there is no starting value. It is read only after the
        ' assignment in the Try has succeeded, because any failure throws from HandleException.
        Dim ResultSession As PollModels.Session

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' Arguments are evaluated left to right, so the credential and then the whole session
            ' are converted before PutMasterSession is sent. If, say, the fourth slide's question
            ' fails, no request goes out, yet the client already created is still closed in the
            ' Finally block.
            ResultSession = ToModelSession(TargetClient.PutMasterSession(ToWCFCredential(TargetCredential), TargetSessionKey, Me.ToWCFSession(TargetSession)))
        Catch ex As Exception
            HandleException(ex, "Problem encountered saving session. [PutMasterSession()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        Return ResultSession

    End Function

#End Region

#Region " Template Session Service "

    ''' <summary>
    ''' The same steps as GetMasterSession, but against the template-session call.
    ''' </summary>
    Public Function GetTemplateSession(ByVal TargetCredential As PollModels.Credential, ByVal TargetSessionKey As String) As PollModels.Session

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Dim ResultSession As New PollModels.Session

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' A Nothing reply fails inside ToModelSession at its first member read and is passed
            ' on by the Catch below.
            ResultSession = ToModelSession(TargetClient.GetTemplateSession(ToWCFCredential(TargetCredential), TargetSessionKey))
        Catch ex As Exception
            HandleException(ex, "Problem encountered retrieving session. [GetTemplateSession()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        Return ResultSession

    End Function

    ''' <summary>
    ''' Returns the converted reply from the service. The key argument and the session's SessionKey
    ''' are sent independently.
    ''' </summary>
    Public Function PutTemplateSession(ByVal TargetCredential As PollModels.Credential, ByVal TargetSessionKey As String, ByVal TargetSession As PollModels.Session) As PollModels.Session

        ' Has no starting value, as in PutMasterSession. It is assigned only on success.
        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Dim ResultSession As PollModels.Session

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The same conversion order as PutMasterSession: credential, then key, then the whole
            ' converted session, and only then the call.
            ResultSession = ToModelSession(TargetClient.PutTemplateSession(ToWCFCredential(TargetCredential), TargetSessionKey, Me.ToWCFSession(TargetSession)))
        Catch ex As Exception
            HandleException(ex, "Problem encountered saving session. [PutTemplateSession()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        Return ResultSession

    End Function

    ''' <summary>
    ''' The source and destination subscription keys and the session key all go to the service
    ''' unchanged. No local object is changed.
    ''' </summary>
    Public Sub MoveTemplateSession(ByVal TargetCredential As PollModels.Credential, ByVal SourceSubscriptionKey As String, ByVal DestinationSubscriptionKey As String, ByVal TargetSessionKey As String)

        ' Nothing until the constructor succeeds, so the Finally guard skips Close if construction
        ' fails.
        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The three strings are passed by position in this order. Swapping two of them at a
            ' call site still compiles and is sent unchanged.
            TargetClient.MoveTemplateSession(ToWCFCredential(TargetCredential), SourceSubscriptionKey, DestinationSubscriptionKey, TargetSessionKey)
        Catch ex As Exception
            HandleException(ex, "Problem encountered moving session. [MoveTemplateSession()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The caller chooses the destination session key. This method passes it through without
    ''' checks.
    ''' </summary>
    Public Sub CopyTemplateSession(ByVal TargetCredential As PollModels.Credential, ByVal SourceSubscriptionKey As String, ByVal DestinationSubscriptionKey As String, ByVal SourceSessionKey As String, ByVal DestinationSessionKey As String)

        ' The same client guard as the other calls. The client is closed in the Finally block
        ' whether the copy succeeds or throws.
        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' Five arguments go by position: credential, two subscription keys, then two session
            ' keys. No key is checked here.
            TargetClient.CopyTemplateSession(ToWCFCredential(TargetCredential), SourceSubscriptionKey, DestinationSubscriptionKey, SourceSessionKey, DestinationSessionKey)
        Catch ex As Exception
            HandleException(ex, "Problem encountered moving session. [CopyTemplateSession()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Sub

#End Region

#Region " Polling Session "

    ''' <summary>
    ''' The same pattern as GetMasterSession, against the polling-session call.
    ''' </summary>
    Public Function GetPollingSession(ByVal TargetCredential As PollModels.Credential, ByVal TargetSessionKey As String) As PollModels.Session

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Dim ResultSession As New PollModels.Session

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' A Nothing reply fails in ToModelSession and is passed on by the Catch below.
            ResultSession = ToModelSession(TargetClient.GetPollingSession(ToWCFCredential(TargetCredential), TargetSessionKey))
        Catch ex As Exception
            HandleException(ex, "Problem encountered retrieving session. [GetPollingSession()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        Return ResultSession

    End Function

    ''' <summary>
    ''' Returns the converted reply. The key argument and the session's SessionKey are sent
    ''' independently.
    ''' </summary>
    Public Function PutPollingSession(ByVal TargetCredential As PollModels.Credential, ByVal TargetSessionKey As String, ByVal TargetSession As PollModels.Session) As PollModels.Session

        ' No starting value. It is assigned only when the call and conversion both succeed.
        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Dim ResultSession As PollModels.Session

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The same order as the other Put calls: the session is fully converted before any
            ' request is sent.
            ResultSession = ToModelSession(TargetClient.PutPollingSession(ToWCFCredential(TargetCredential), TargetSessionKey, Me.ToWCFSession(TargetSession)))
        Catch ex As Exception
            HandleException(ex, "Problem encountered saving session. [PutPollingSession()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        Return ResultSession

    End Function

    ''' <summary>
    ''' Builds a polling session from the given template key and returns the session the service
    ''' sends back.
    ''' </summary>
    Public Function CreatePollingSession(ByVal TargetCredential As PollModels.Credential, ByVal TargetTemplateSessionKey As String) As PollModels.Session

        ' A new session is the starting value, and it is replaced on success.
        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Dim ResultSession As New PollModels.Session

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' TargetTemplateSessionKey is the only key sent. Any key the new session has is read
            ' from the reply through ToModelSession.
            ResultSession = ToModelSession(TargetClient.CreatePollingSession(ToWCFCredential(TargetCredential), TargetTemplateSessionKey))
        Catch ex As Exception
            HandleException(ex, "Problem encountered creating polling session. [CreatePollingSession()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        Return ResultSession

    End Function

    Public Function CreateAdHocPollingSession(ByVal TargetCredential As PollModels.Credential) As PollModels.Session

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Dim ResultSession As New PollModels.Session

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' Only the converted credential is sent. Every field of the returned session comes
            ' from the service's reply.
            ResultSession = ToModelSession(TargetClient.CreateAdHocPollingSession(ToWCFCredential(TargetCredential)))
        Catch ex As Exception
            HandleException(ex, "Problem encountered creating ad hoc polling session. [CreateAdHocPollingSession()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        Return ResultSession

    End Function

    ''' <summary>
    ''' No result is returned. Success shows only as the absence of an exception.
    ''' </summary>
    Public Sub ActivatePollingSession(ByVal TargetCredential As PollModels.Credential, ByVal TargetPollingSessionKey As String)

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The key goes to the service unchanged. No local session object is touched.
            TargetClient.ActivatePollingSession(ToWCFCredential(TargetCredential), TargetPollingSessionKey)
        Catch ex As Exception
            HandleException(ex, "Problem encountered while tying to activate polling session. [ActivatePollingSession()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Unlike ActivatePollingSession, no session key is passed, so only the credential goes to the
    ''' service.
    ''' </summary>
    Public Sub DeactivatePollingSession(ByVal TargetCredential As PollModels.Credential)

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The credential is the only argument, as the summary says. Nothing else is converted.
            TargetClient.DeactivatePollingSession(ToWCFCredential(TargetCredential))
        Catch ex As Exception
            HandleException(ex, "Problem encountered while tying to deactivate polling session. [DeactivatePollingSession()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The pairs are converted into a new contract list before the service call. A failure while
    ''' converting means no call is made, and a Nothing list fails in the loop.
    ''' </summary>
    Public Sub SaveMetadataToPollingSession(ByVal TargetCredential As PollModels.Credential, ByVal TargetPollingSessionKey As String, ByVal TargetMetadataKeyValuePairs As System.ComponentModel.BindingList(Of PollModels.MetadataKeyValuePair))

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            ' The client is created before the pairs are converted. A conversion failure therefore
            ' leaves a client for the Finally block to close, and no save request is sent.
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The contract list is separate from the caller's, so later changes to
            ' TargetMetadataKeyValuePairs do not alter what was sent.
            Dim WCFMKVPs As New System.ComponentModel.BindingList(Of DorravoProServiceReference.MetadataKeyValuePair)
            For Each ModelMetadataKeyValuePair As PollModels.MetadataKeyValuePair In TargetMetadataKeyValuePairs
                WCFMKVPs.Add(ToWCFMetadataKeyValuePair(ModelMetadataKeyValuePair))
            Next
            ' The credential is converted only now, after all the pairs, as the call's first
            ' argument.
            TargetClient.SaveMetadataToPollingSession(ToWCFCredential(TargetCredential), TargetPollingSessionKey, WCFMKVPs)
        Catch ex As Exception
            HandleException(ex, "Problem encountered while tying to save metadata. [SaveMetadataToPollingSession()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' No session key is passed. The participant and credential are the only arguments sent.
    ''' </summary>
    Public Sub RegisterParticipantToActivePollingSession(ByVal TargetCredential As PollModels.Credential, ByVal TargetParticipant As PollModels.Participant)

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The credential is converted first, then the participant. Both conversions finish
            ' before the call is made.
            TargetClient.RegisterParticipantToActivePollingSession(ToWCFCredential(TargetCredential), ToWCFParticipant(TargetParticipant))
        Catch ex As Exception
            HandleException(ex, "Problem encountered while tying to register participant. [RegisterParticipantToActivePollingSession()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Sub

    Public Sub ShowSlide(ByVal TargetCredential As PollModels.Credential, ByVal TargetPollingSessionKey As String, ByVal TargetPollingSlideOrdinal As Integer, ByVal TargetSlideShowState As PollModels.Session.SlideShowStateEnumeration)

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The slide ordinal and the slide-show state go to the service as they are. No check
            ' is made against the session's slides.
            TargetClient.ShowSlide(ToWCFCredential(TargetCredential), TargetPollingSessionKey, TargetPollingSlideOrdinal, TargetSlideShowState)
        Catch ex As Exception
            HandleException(ex, "Problem encountered showing slide. [ShowSlide()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Sub

    Public Sub OpenPolling(ByVal TargetCredential As PollModels.Credential, ByVal TargetPollingSessionKey As String, ByVal TargetPollingSlideOrdinal As Integer)

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The ordinal is passed unchanged. No local state records that polling was opened.
            TargetClient.OpenPolling(ToWCFCredential(TargetCredential), TargetPollingSessionKey, TargetPollingSlideOrdinal)
        Catch ex As Exception
            HandleException(ex, "Problem encountered opening polling. [OpenPolling()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' ResultInteger is overwritten by the service's value. On failure HandleException throws, so
    ''' the initial 0 is never returned.
    ''' </summary>
    Public Function OpenAdHocPollingWithDefaultAnswerCount(ByVal TargetCredential As PollModels.Credential, ByVal TargetPollingSessionKey As String) As Integer

        ' Nothing until construction, so the Finally guard skips Close if the constructor fails.
        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Dim ResultInteger As Integer = 0

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The integer the service returns is passed back unchanged.
            ResultInteger = TargetClient.OpenAdHocPollingWithDefaultAnswerCount(ToWCFCredential(TargetCredential), TargetPollingSessionKey)
        Catch ex As Exception
            HandleException(ex, "Problem encountered opening polling. [OpenAdHocPollingWithDefaultAnswerCount()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        Return ResultInteger

    End Function

    ''' <summary>
    ''' AnswerCount goes to the service unchanged, and the service's integer is returned. The
    ''' initial 0 is never returned on failure.
    ''' </summary>
    Public Function OpenAdHocPolling(ByVal TargetCredential As PollModels.Credential, ByVal TargetPollingSessionKey As String, ByVal AnswerCount As Integer) As Integer

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Dim ResultInteger As Integer = 0

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' AnswerCount is not checked, so zero or a negative count reaches the service as it
            ' is.
            ResultInteger = TargetClient.OpenAdHocPolling(ToWCFCredential(TargetCredential), TargetPollingSessionKey, AnswerCount)
        Catch ex As Exception
            HandleException(ex, "Problem encountered opening polling. [OpenAdHocPolling()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        Return ResultInteger

    End Function

    Public Sub ClosePolling(ByVal TargetCredential As PollModels.Credential, ByVal TargetPollingSessionKey As String)

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The state change happens on the service only. This method keeps nothing and returns
            ' nothing.
            TargetClient.ClosePolling(ToWCFCredential(TargetCredential), TargetPollingSessionKey)
        Catch ex As Exception
            HandleException(ex, "Problem encountered closing polling. [ClosePolling()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Sub

    Public Sub ResetPollingToIdle(ByVal TargetCredential As PollModels.Credential, ByVal TargetPollingSessionKey As String)

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The same shape as ClosePolling. Only the key and the credential are sent.
            TargetClient.ResetPollingToIdle(ToWCFCredential(TargetCredential), TargetPollingSessionKey)
        Catch ex As Exception
            HandleException(ex, "Problem encountered setting polling state. [ResetPollingToIdle()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Sub

    Public Sub SetAudienceView(ByVal TargetCredential As PollModels.Credential, ByVal TargetSessionKey As String, ByVal TargetAudienceView As PollModels.AudienceView)

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The view is converted as an argument. A Nothing view fails in ToWCFAudienceView
            ' before any request is sent.
            TargetClient.SetAudienceView(ToWCFCredential(TargetCredential), TargetSessionKey, Me.ToWCFAudienceView(TargetAudienceView))
        Catch ex As Exception
            HandleException(ex, "Problem encountered setting audience view. [SetAudienceView()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Sub

    Public Sub SetPresenterView(ByVal TargetCredential As PollModels.Credential, ByVal TargetSessionKey As String, ByVal TargetPresenterView As PollModels.PresenterView)

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The same as SetAudienceView for the presenter view. A conversion failure means no
            ' request is sent.
            TargetClient.SetPresenterView(ToWCFCredential(TargetCredential), TargetSessionKey, Me.ToWCFPresenterView(TargetPresenterView))
        Catch ex As Exception
            HandleException(ex, "Problem encountered setting presenter view. [SetPresenterView()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Sub


    ''' <summary>
    ''' The new header is replaced by the converted reply. On failure the method throws rather than
    ''' returning an empty header.
    ''' </summary>
    Public Function GetPollingSessionHeader(ByVal TargetCredential As PollModels.Credential, ByVal TargetPollingSessionKey As String) As PollModels.SessionHeader

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Dim ResultSessionHeader As New PollModels.SessionHeader

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The starting header is replaced by the converted reply. A Nothing reply fails inside
            ' ToModelSessionHeader.
            ResultSessionHeader = ToModelSessionHeader(TargetClient.GetPollingSessionHeader(ToWCFCredential(TargetCredential), TargetPollingSessionKey))
        Catch ex As Exception
            HandleException(ex, "Problem encountered getting polling session header. [GetPollingSessionHeader()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        Return ResultSessionHeader

    End Function


    Public Function SetIsRemoteControlEnabled(ByVal TargetCredential As PollModels.Credential, ByVal TargetSessionKey As String, ByVal TargetIsRemoteControlEnabled As Boolean)

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The Boolean is sent as it is. True and false go through the same call.
            TargetClient.SetIsRemoteControlEnabled(ToWCFCredential(TargetCredential), TargetSessionKey, TargetIsRemoteControlEnabled)
        Catch ex As Exception
            HandleException(ex, "Problem encountered en/dis-abling Remote Control. [SetIsRemoteControlEnabled()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Function


#Region " Response "

    Public Sub RecordResponses(ByVal TargetCredential As PollModels.Credential, ByVal TargetPollingSessionKey As String, ByVal TargetResponses As System.ComponentModel.BindingList(Of PollModels.Response))

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            ' With an empty list, no client is created and no service call is made. TargetClient
            ' then stays Nothing, so the Finally block skips Close. A Nothing list fails on Count,
            ' and that failure reaches the caller through HandleException.
            If TargetResponses.Count > 0 Then
                ' The client is created only inside this branch, after the Count check has passed.
                TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
                ' Responses are converted one by one into a new contract list. If the second of
                ' three fails, nothing is sent.
                Dim WCFResponses As New System.ComponentModel.BindingList(Of DorravoProServiceReference.Response)
                For Each TargetClientResponse As PollModels.Response In TargetResponses
                    WCFResponses.Add(ToWCFResponse(TargetClientResponse))
                Next
                ' All responses go in a single service call. Fifty responses make one request, not
                ' fifty.
                TargetClient.RecordResponses(ToWCFCredential(TargetCredential), TargetPollingSessionKey, WCFResponses)
            End If
        Catch ex As Exception
            HandleException(ex, "RecordResponses()")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Sub

    Public Sub RecordResponsesForPollOrdinal(ByVal TargetCredential As PollModels.Credential, ByVal TargetPollingSessionKey As String, ByVal TargetPollOrdinal As Integer, ByVal TargetResponses As System.ComponentModel.BindingList(Of PollModels.Response))

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            ' As in RecordResponses, an empty list sends nothing and opens no client, and a
            ' Nothing list fails on Count.
            If TargetResponses.Count > 0 Then
                ' The same guard as RecordResponses: no client unless there is at least one
                ' response.
                TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
                Dim WCFResponses As New System.ComponentModel.BindingList(Of DorravoProServiceReference.Response)
                For Each TargetClientResponse As PollModels.Response In TargetResponses
                    WCFResponses.Add(ToWCFResponse(TargetClientResponse))
                Next
                ' TargetPollOrdinal is sent alongside the batch unchanged. It is not compared with
                ' the responses' own fields.
                TargetClient.RecordResponsesForPollOrdinal(ToWCFCredential(TargetCredential), TargetPollingSessionKey, TargetPollOrdinal, WCFResponses)
            End If
        Catch ex As Exception
            HandleException(ex, "RecordResponses()")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Sub

    Public Sub RecordTextMessages(ByVal TargetCredential As PollModels.Credential, ByVal TargetPollingSessionKey As String, ByVal TargetTextMessages As System.ComponentModel.BindingList(Of PollModels.TextMessage))
        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Try
            ' An empty list sends nothing and opens no client, and a Nothing list fails on Count.
            If TargetTextMessages.Count > 0 Then
                ' Created only when there is at least one message to send.
                TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
                Dim WCFTextMessages As New System.ComponentModel.BindingList(Of DorravoProServiceReference.TextMessage)
                For Each TargetClientTextMessage As PollModels.TextMessage In TargetTextMessages
                    WCFTextMessages.Add(ToWCFTextMessage(TargetClientTextMessage))
                Next
                ' All the converted messages go in one call, in the caller's order.
                TargetClient.RecordTextMessages(ToWCFCredential(TargetCredential), TargetPollingSessionKey, WCFTextMessages)
            End If
        Catch ex As Exception
            HandleException(ex, "RecordTextMessages()")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' No filtering is done here. The date, count and display flag go to the service unchanged, and
    ''' every message it returns is converted in the order received.
    ''' </summary>
    Public Function GetTextMessages(ByVal TargetCredential As PollModels.Credential, ByVal TargetSessionKey As String, ByVal RecordedSinceDateTime As DateTime, ByVal MaxCount As Integer, ByVal GetOnlyThoseAvailableForDisplay As Boolean) As System.ComponentModel.BindingList(Of PollModels.TextMessage)
        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        ' Created before the Try, so a Nothing reply still returns an empty list.
        Dim ResultTextMessages As New System.ComponentModel.BindingList(Of PollModels.TextMessage)

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The filter arguments go straight to the service. A MaxCount of zero or a future
            ' RecordedSinceDateTime is passed on as it is.
            Dim WCFTextMessages As System.ComponentModel.BindingList(Of DorravoProServiceReference.TextMessage) = TargetClient.GetTextMessages(ToWCFCredential(TargetCredential), TargetSessionKey, RecordedSinceDateTime, MaxCount, GetOnlyThoseAvailableForDisplay)
            ' A Nothing reply gives an empty list, not an error.
            If Not WCFTextMessages Is Nothing Then
                For Each WCFTextMessage As DorravoProServiceReference.TextMessage In WCFTextMessages
                    ResultTextMessages.Add(ToModelTextMessage(WCFTextMessage))
                Next
            End If
        Catch ex As Exception
            ' A failure while converting any single message ends the whole call rather than
            ' skipping that message.
            HandleException(ex, "Problem encountered retrieving Text Messages. [TextMessages()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

        Return ResultTextMessages

    End Function

#End Region

#End Region

#Region " TextMessage "

    ''' <summary>
    ''' The new message is replaced by the converted reply. On failure the method throws.
    ''' </summary>
    Public Function GetTextMessage(ByVal TargetCredential As PollModels.Credential, ByVal TargetTextMessageKey As String) As PollModels.TextMessage

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Dim ResultTextMessage As New PollModels.TextMessage

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' A Nothing reply fails in ToModelTextMessage at its first member read.
            ResultTextMessage = ToModelTextMessage(TargetClient.GetTextMessage(ToWCFCredential(TargetCredential), TargetTextMessageKey))
        Catch ex As Exception
            HandleException(ex, "Problem encountered retrieving session. [GetTextMessage()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        Return ResultTextMessage

    End Function

    ''' <summary>
    ''' Returns the converted reply, not TargetTextMessage. The key argument and the message's own
    ''' TextMessageKey are sent separately.
    ''' </summary>
    Public Function PutTextMessage(ByVal TargetCredential As PollModels.Credential, ByVal TargetTextMessageKey As String, ByVal TargetTextMessage As PollModels.TextMessage) As PollModels.TextMessage

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Dim ResultTextMessage As PollModels.TextMessage

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The message goes out through ToWCFTextMessage and the reply comes back through
            ' ToModelTextMessage, all inside one Try.
            ResultTextMessage = ToModelTextMessage(TargetClient.PutTextMessage(ToWCFCredential(TargetCredential), TargetTextMessageKey, ToWCFTextMessage(TargetTextMessage)))
        Catch ex As Exception
            HandleException(ex, "Problem encountered saving session. [PutTextMessage()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        Return ResultTextMessage

    End Function

#End Region

#Region " Reports "

#Region " Create "

    ''' <summary>
    ''' Returns the report key from the service. On failure HandleException throws, so the empty
    ''' default is never returned.
    ''' </summary>
    Public Function CreateResponsesPerAnswerReport(ByVal TargetCredential As PollModels.Credential, ByVal TargetSessionKey As String) As String

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Dim ResultReportKey As String = ""

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The string the service returns is passed back unchanged, with no check.
            ResultReportKey = TargetClient.CreateResponsesPerAnswerReport(ToWCFCredential(TargetCredential), TargetSessionKey)
        Catch ex As Exception
            HandleException(ex, "Problem encountered creating (ResponsesPerAnswer) report.")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        Return ResultReportKey

    End Function

    ''' <summary>
    ''' Returns the report key from the service. The empty default is never returned on failure.
    ''' </summary>
    Public Function CreateParticipantResponseSummaryReport(ByVal TargetCredential As PollModels.Credential, ByVal TargetSessionKey As String) As String

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Dim ResultReportKey As String = ""

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The same as CreateResponsesPerAnswerReport, for the participant summary report.
            ResultReportKey = TargetClient.CreateParticipantResponseSummaryReport(ToWCFCredential(TargetCredential), TargetSessionKey)
        Catch ex As Exception
            HandleException(ex, "Problem encountered creating (ParticipantResponseSummary) report.")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        Return ResultReportKey

    End Function

    ''' <summary>
    ''' Unlike the two creators above, no report key is returned to the caller.
    ''' </summary>
    Public Sub CreateWeightedCorrectPerSlideBySlideGroupReport(ByVal TargetCredential As PollModels.Credential, ByVal TargetSessionKey As String)

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The service call's outcome shows only as the absence of an exception.
            TargetClient.CreateWeightedCorrectPerSlideBySlideGroupReport(ToWCFCredential(TargetCredential), TargetSessionKey)
        Catch ex As Exception
            HandleException(ex, "Problem encountered creating (WeightedCorrectPerSlideBySlideGroup) report.")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The definition is converted before the call, so a conversion failure means no report request
    ''' is sent.
    ''' </summary>
    Public Sub CreateSessionComparisonReport(ByVal TargetCredential As PollModels.Credential, ByVal TargetSessionComparisonReportDefinition As OutcomesModels.SessionComparisonReportDefinition)

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The credential is converted first, then the definition, and the request follows only
            ' after both succeed.
            TargetClient.CreateSessionComparisonReport(ToWCFCredential(TargetCredential), ToWCFSessionComparisonReportDefinition(TargetSessionComparisonReportDefinition))
        Catch ex As Exception
            HandleException(ex, "Problem encountered creating (SessionComparison) report.")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The definition is converted before the call, so a conversion failure means no report request
    ''' is sent.
    ''' </summary>
    Public Sub CreateQuestionComparisonReport(ByVal TargetCredential As PollModels.Credential, ByVal TargetQuestionComparisonReportDefinition As OutcomesModels.QuestionComparisonReportDefinition)

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The same order as CreateSessionComparisonReport, using the question definition
            ' converter.
            TargetClient.CreateQuestionComparisonReport(ToWCFCredential(TargetCredential), ToWCFQuestionComparisonReportDefinition(TargetQuestionComparisonReportDefinition))
        Catch ex As Exception
            HandleException(ex, "Problem encountered creating (QuestionComparison) report.")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The definition, including its per-subscription session keys, is converted before the call.
    ''' </summary>
    Public Sub CreateMasterQuestionComparisonReport(ByVal TargetCredential As PollModels.Credential, ByVal TargetMasterQuestionComparisonReportDefinition As OutcomesModels.MasterQuestionComparisonReportDefinition)

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' Every subscription's key list is copied before the request is sent.
            TargetClient.CreateMasterQuestionComparisonReport(ToWCFCredential(TargetCredential), ToWCFMasterQuestionComparisonReportDefinition(TargetMasterQuestionComparisonReportDefinition))
        Catch ex As Exception
            HandleException(ex, "Problem encountered creating (MasterQuestionComparison) report.")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Sub


    ''' <summary>
    ''' The definition, including its per-subscription session keys, is converted before the call.
    ''' </summary>
    Public Sub CreateMasterQuestionMergeReport(ByVal TargetCredential As PollModels.Credential, ByVal TargetMasterQuestionMergeReportDefinition As OutcomesModels.MasterQuestionMergeReportDefinition)

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The same as CreateMasterQuestionComparisonReport, using the merge definition
            ' converter.
            TargetClient.CreateMasterQuestionMergeReport(ToWCFCredential(TargetCredential), ToWCFMasterQuestionMergeReportDefinition(TargetMasterQuestionMergeReportDefinition))
        Catch ex As Exception
            HandleException(ex, "Problem encountered creating (MasterQuestionMerge) report.")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

    End Sub


#End Region

#Region " Read "

    Public Function GetReportHeaders(ByVal TargetCredential As PollModels.Credential, ByVal TargetSessionKey As String) As System.ComponentModel.BindingList(Of OutcomesModels.ReportHeader)

        ' Created before the Try, so a Nothing reply returns an empty list.
        Dim ResultReportHeaders As New System.ComponentModel.BindingList(Of OutcomesModels.ReportHeader)
        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' Each header goes through ToModelReportHeader. A failure on any one header ends the
            ' whole list.
            Dim WCFReportHeaders As System.ComponentModel.BindingList(Of DorravoProServiceReference.ReportHeader) = TargetClient.GetReportHeaders(Me.ToWCFCredential(TargetCredential), TargetSessionKey)
            ' A Nothing reply gives an empty list, not an error.
            If Not WCFReportHeaders Is Nothing Then
                For Each WCFReportHeader As DorravoProServiceReference.ReportHeader In WCFReportHeaders
                    ResultReportHeaders.Add(Me.ToModelReportHeader(WCFReportHeader))
                Next
            End If
        Catch ex As Exception
            HandleException(ex, "Problem encountered retrieving report headers. [GetReportHeaders()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try

        Return ResultReportHeaders

    End Function

    ''' <summary>
    ''' The new report only gives the variable a starting value. On failure the method throws
    ''' instead of returning it.
    ''' </summary>
    Public Function GetResponsesPerAnswerReport(ByVal TargetCredential As PollModels.Credential, ByVal TargetReportKey As String) As OutcomesModels.ResponsesPerAnswerReport

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Dim ResultReport As New OutcomesModels.ResponsesPerAnswerReport

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' A Nothing report from the service fails in ToModelResponsesPerAnswerReport at its
            ' first member read.
            ResultReport = Me.ToModelResponsesPerAnswerReport(TargetClient.GetResponsesPerAnswerReport(ToWCFCredential(TargetCredential), TargetReportKey))
        Catch ex As Exception
            HandleException(ex, "Problem encountered retrieving report. [GetResponsesPerAnswerReport()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        Return ResultReport


    End Function

    Public Function GetParticipantResponseSummaryReport(ByVal TargetCredential As PollModels.Credential, ByVal TargetReportKey As String) As OutcomesModels.ParticipantResponseSummaryReport

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Dim ResultReport As New OutcomesModels.ParticipantResponseSummaryReport

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The reply is converted through ToModelParticipantResponseSummaryReport, with
            ' participants and their question summaries in the service's order.
            ResultReport = Me.ToModelParticipantResponseSummaryReport(TargetClient.GetParticipantResponseSummaryReport(ToWCFCredential(TargetCredential), TargetReportKey))
        Catch ex As Exception
            HandleException(ex, "Problem encountered retrieving report. [GetParticipantResponseSummaryReport()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        Return ResultReport


    End Function

    Public Function GetWeightedCorrectPerSlideBySlideGroupReport(ByVal TargetCredential As PollModels.Credential, ByVal TargetReportKey As String) As OutcomesModels.WeightedCorrectPerSlideBySlideGroupReport

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Dim ResultReport As New OutcomesModels.WeightedCorrectPerSlideBySlideGroupReport

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The reply's groups and poll summaries are rebuilt inline by
            ' ToModelWeightedCorrectPerSlideBySlideGroupReport.
            ResultReport = Me.ToModelWeightedCorrectPerSlideBySlideGroupReport(TargetClient.GetWeightedCorrectPerSlideBySlideGroupReport(ToWCFCredential(TargetCredential), TargetReportKey))
        Catch ex As Exception
            HandleException(ex, "Problem encountered retrieving report. [GetWeightedCorrectPerSlideBySlideGroupReport()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        Return ResultReport


    End Function

    Public Function GetSessionComparisonReport(ByVal TargetCredential As PollModels.Credential, ByVal TargetReportKey As String) As OutcomesModels.SessionComparisonReport

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Dim ResultReport As New OutcomesModels.SessionComparisonReport

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The reply is converted through ToModelSessionComparisonReport, with comparisons and
            ' points in the service's order.
            ResultReport = Me.ToModelSessionComparisonReport(TargetClient.GetSessionComparisonReport(ToWCFCredential(TargetCredential), TargetReportKey))
        Catch ex As Exception
            HandleException(ex, "Problem encountered retrieving report. [GetSessionComparisonReport()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        Return ResultReport


    End Function

    Public Function GetQuestionComparisonReport(ByVal TargetCredential As PollModels.Credential, ByVal TargetReportKey As String) As OutcomesModels.QuestionComparisonReport

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Dim ResultReport As New OutcomesModels.QuestionComparisonReport

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The reply is converted through ToModelQuestionComparisonReport, which rebuilds it
            ' with the same nested loops as the session variant.
            ResultReport = Me.ToModelQuestionComparisonReport(TargetClient.GetQuestionComparisonReport(ToWCFCredential(TargetCredential), TargetReportKey))
        Catch ex As Exception
            HandleException(ex, "Problem encountered retrieving report. [GetQuestionComparisonReport()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        Return ResultReport


    End Function

    Public Function GetMasterQuestionMergeReport(ByVal TargetCredential As PollModels.Credential, ByVal TargetReportKey As String) As OutcomesModels.MasterQuestionMergeReport

        Dim TargetClient As DorravoProServiceReference.DorravoCloudServiceClient
        Dim ResultReport As New OutcomesModels.MasterQuestionMergeReport

        Try
            TargetClient = New DorravoProServiceReference.DorravoCloudServiceClient
            ' The reply is converted through ToModelMasterQuestionMergeReport, which rebuilds each
            ' merged summary and its answer summaries.
            ResultReport = Me.ToModelMasterQuestionMergeReport(TargetClient.GetMasterQuestionMergeReport(ToWCFCredential(TargetCredential), TargetReportKey))
        Catch ex As Exception
            HandleException(ex, "Problem encountered retrieving report. [GetMasterQuestionMergeReport()]")
        Finally
            If Not TargetClient Is Nothing Then
                TargetClient.Close()
            End If
        End Try
        ' Reached only after a full conversion. The starting report is always replaced by then.
        Return ResultReport


    End Function


#End Region

#End Region

End Class
End Namespace
