Imports EZVotePPTXParser

Public Class PptxParserTests
    <Fact>
    Public Async Function ParsesPolledAndPlainSlidesOfADeck() As Task
        Dim parser As New EZVoteParser(TestFiles.WritePolledDeck(TestFiles.NewTempFolder()), "Aspose License\\Aspose.Slides.lic")
        ' Every getter below reads what InitializeData loaded, so it is awaited first.
        Await parser.InitializeData()

        Assert.Equal("Quiz", parser.Presentation_GetPresentationName())
        Assert.Equal(2, parser.Presentation_GetSlideCount())
        Assert.Equal("4x3", parser.Slide_GetSlideSize())
        ' Slide 1 takes its type from the session question data, while slide 2 has none and reads
        ' as a plain layout.
        Assert.Equal("EZVoteBasicPolling", parser.Slide_GetSlideType(1))
        Assert.Equal("PowerPointTitleAndContent", parser.Slide_GetSlideType(2))
        Assert.Equal("Best season?", parser.Slide_GetTitleText(2))
        Assert.Equal(2, parser.Slide_GetItemsCount(2, 0))
        ' Item indexes start at 1, so item 2 of slide 2 is Winter.
        Assert.Equal("Winter", parser.Slide_GetItemText(2, 2, 0))
        Assert.True(parser.Slide_IsAlphaBullets(1))
        ' Items are written with alphaLcPeriod numbering, which is why the alpha-bullets check
        ' holds.
        Assert.Equal({True, False, False}, {1, 2, 3}.Select(Function(a) parser.Slide_GetAnswerIsCorrect(1, a)))
        Assert.Equal(10, parser.Slide_GetAnswerPoints(1, 1))
        ' Three responses are stored for slide id 256, and answer 1 got them from A1 and B2.
        Assert.Equal(3, parser.Response_GetResponseCount(1))
        Assert.Equal({"A1", "B2"}, parser.Response_GetKeypadSerialNumbers(1, 1))
        Assert.Equal(0, parser.Response_GetResponseCount(2))
        ' The settings value Hbars maps to HorizontalBar.
        Assert.Equal("HorizontalBar", parser.Response_GetGraphType(-1))
    End Function
End Class
