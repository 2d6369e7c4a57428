Imports System.ComponentModel
Imports PollModels

Public Class ModelsTests

    <Fact>
    Public Sub GenerateNewKeyIsDayOfYearThenMillisecond()
        ' Six digits whose first three are the day of year zero-padded, so day 45 gives "045";
        ' only that prefix is compared, since the rest changes with time.
        Dim key = Common.GenerateNewKey()
        Assert.Matches("^\d{6}$", key)
        Assert.Equal(Now.DayOfYear.ToString("000"), key.Substring(0, 3))
    End Sub

    <Fact>
    Public Sub GameSessionConvertsWithItsAnswerLabelsAndPolls()
        ' The import of a game session (MainWindow.PollSessionConversion): ConvertARModelSession, then AssignPollOrdinal.
        Dim arSession As New ARModels.Session With {.SessionName = "Quiz"}
        ' The slide keeps ordinal 2, and the poll points to it by that same ordinal.
        Dim arSlide As New ARModels.Slide With {.SlideOrdinal = 2}
        arSlide.Question.QuestionText = "Capital?"
        For i = 1 To 3
            arSlide.Question.Answers.Add(New ARModels.Answer With {.OrdinalLabelType = ARModels.Answer.OrdinalLabelTypeEnumeration.Numeric,
                                                                   .AnswerOrdinal = i, .AnswerText = "A" & i, .AnswerIsCorrect = (i = 3)})
        Next
        arSession.Slides.Add(arSlide)
        arSession.Polls.Add(New ARModels.Poll(7) With {.SlideOrdinal = 2})

        Dim session As New Session(True)
        session.ConvertARModelSession(arSession)
        ' AssignPollOrdinal runs after conversion and numbers the polls from 1, so the one poll
        ' gets ordinal 1 and its slide, with ordinal 2, takes PollOrdinal 1.
        session.AssignPollOrdinal()

        Dim answers = session.Slides(0).Question.Answers
        Assert.Equal("Quiz", session.SessionName)
        ' Numeric labels become the ordinal followed by a dot.
        Assert.Equal({"1.", "2.", "3."}, answers.Select(Function(a) a.AnswerLabel))
        ' Only the third answer was marked correct.
        Assert.Equal({3}, session.Slides(0).Question.CorrectAnswerOrdinals())
        Assert.Equal(1, session.Polls(0).PollOrdinal)
        Assert.Equal(1, session.Slides(0).PollOrdinal)
    End Sub

    <Fact>
    Public Sub SessionHeaderDescribesTheActiveSlideAndLastPoll()
        ' The padded name is trimmed by GetTrimmedSessionName below; ActivePollSlideOrdinal 2
        ' picks the slide whose SlideOrdinal is 2, the second one added.
        Dim session As New Session(True) With {.SessionName = " Board ", .ActivePollSlideOrdinal = 2}
        session.Slides.Add(New Slide With {.SlideOrdinal = 1})
        Dim active As New Slide With {.SlideOrdinal = 2, .SlideType = Slide.SlideTypeEnumeration.MultiVote, .MasterSlideExternalID = "ext-2"}
        active.Question.Answers.Add(New Answer With {.AnswerOrdinal = 1})
        active.Question.Answers.Add(New Answer With {.AnswerOrdinal = 2})
        session.Slides.Add(active)
        ' Counts 4 and 6 are written as "4,6" and total 10, and answer 3, which has no entry,
        ' counts 0.
        session.Polls.Add(New Poll(1) With {.SlideOrdinal = 2, .ResponsesPerAnswer = New BindingList(Of Integer)({4, 6})})
        session.UpdateOrInsertMetadataKeyValuePair(New MetadataKeyValuePair With {.MetadataKey = "Venue", .MetadataValue = "Hall"})
        ' The same key again replaces the value instead of adding a pair, so only Venue=Annex
        ' remains.
        session.UpdateOrInsertMetadataKeyValuePair(New MetadataKeyValuePair With {.MetadataKey = "Venue", .MetadataValue = "Annex"})

        Dim header = session.ToSessionHeader()

        Assert.Equal(session.SessionKey, header.SessionKey)
        Assert.Equal(Slide.SlideTypeEnumeration.MultiVote, header.ActivePollSlideType)
        Assert.Equal("ext-2", header.ActivePollSlideId)
        Assert.Equal(2, header.ActivePollSlideAnswerCount)
        Assert.Equal("4,6", header.MostRecentPollResponseCountPerAnswer)
        Assert.Equal("Venue=Annex", header.MetadataKeyValuePairs)
        Assert.Equal("Board", header.GetTrimmedSessionName())
        Assert.Equal(10, session.Polls(0).TotalResponseCount())
        Assert.Equal(0, session.Polls(0).ResponseCountForAnswer(3))
    End Sub

    <Fact>
    Public Sub AudienceViewCopiedThroughItsCsvStringKeepsEverySetting()
        ' PollService.SetAudienceView stores New AudienceView(view.ToCSVString).
        Dim view As New AudienceView With {.OpenStateMessage = "Vote now, please = fast 100%",
                                           .GraphType = AudienceView.GraphTypeEnumeration.Pie,
                                           .IsResponseCounterVisible = True, .DropShadowOpacity = 0.5,
                                           .DataPoint10ForegroundBlue = 200, .HighlightAnswerOrdinals = "2,4"}
        ' The copy is built only from the string, so every field compared must have been written
        ' into it.
        Dim copy As New AudienceView(view.ToCSVString())
        Assert.Equal(view.OpenStateMessage, copy.OpenStateMessage)
        Assert.Equal(AudienceView.GraphTypeEnumeration.Pie, copy.GraphType)
        Assert.True(copy.IsResponseCounterVisible)
        Assert.Equal(0.5, copy.DropShadowOpacity)
        Assert.Equal(200, copy.DataPoint10ForegroundBlue)
        Assert.Equal("2,4", copy.HighlightAnswerOrdinals)
    End Sub

    <Fact>
    Public Sub MergeReportGetsAKeyAndItsViewModelInTheHeader()
        Dim report As New OutcomesModels.MasterQuestionMergeReport(True) With {.ReportTitle = "Merged"}
        Dim header = report.ToReportHeader()
        ' The report key has the same six-digit form as GenerateNewKey.
        Assert.Matches("^\d{6}$", header.ReportKey)
        Assert.Equal(OutcomesModels.ReportHeader.ReportViewModelIDEnumeration.MasterQuestionMerge, header.ReportViewModelID)
        Assert.Equal("Merged", header.ReportTitle)
    End Sub
End Class
