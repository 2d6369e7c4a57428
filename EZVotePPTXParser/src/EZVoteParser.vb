Imports System.IO
Imports System.Windows.Media
Imports System.Xml
Imports Ionic.Zip

''' <summary>
''' The public parser: reads a .pptx once in InitializeData into its InMemoryData (through
''' EZVoteTextParser) and answers the IEZVoteParser queries from it. Slide ordinals are 1-based.
''' The licence path is kept as given; the parser reads only the zip and its XML.
''' </summary>
Public Class EZVoteParser
    Implements IEZVoteParser

    Private _pptxPath As String
    Private _licencePath As String
    ''' <summary>
    ''' Shared with _TextParser through its constructor, so everything the text parser extracts
    ''' lands in the same lists that the query methods below read after InitializeData has finished.
    ''' </summary>
    Private _InMemoryData As New InMemoryData
    Private _TextParser As EZVoteTextParser
    ''' <summary>
    ''' Raw XML of each slide, keyed by 1-based ordinal and kept after the zip is closed, so that
    ''' bullet, title and alpha-bullet queries can reparse slide text without reopening the file.
    ''' </summary>
    Private _SlideXml As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Keys are compared case-insensitively. When two of the three property parts hold the same
    ''' key, the part read later overwrites the earlier value.
    ''' </summary>
    Private _DocumentProperties As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)

    ''' <summary>
    ''' Only stores the arguments and builds the parser. No file is opened until InitializeData
    ''' runs.
    ''' </summary>
    Public Sub New(ByVal pptxPath As String, ByVal licencePath As String)
        _pptxPath = pptxPath
        _licencePath = licencePath
        ' The text parser gets this instance's InMemoryData rather than its own, which is how the
        ' parse results become visible to the Slide_, Score_ and Response_ queries.
        _TextParser = New EZVoteTextParser(_InMemoryData)
    End Sub

    ''' <summary>
    ''' Reads the file; every query needs this to have run.
    ''' </summary>
    Public Async Function InitializeData() As Task
        ' LoadData runs on a thread-pool thread. A wrong extension, a zip error or malformed XML
        ' is thrown there and surfaces when this task is awaited.
        Await Task.Run(Sub() LoadData())
    End Function

#Region "Loading"
    ''' <summary>
    ''' The order matters. The presentation part is parsed before the slide loop, which is bounded
    ''' by lstSlides.Count. The session data on the first slide is parsed before the loop too,
    ''' because LoadSlide falls back to reading questions from slide XML only where no session
    ''' question exists.
    ''' </summary>
    Private Sub LoadData()
        ' The comparison ignores case, so "Deck.PPTX" passes. Any other extension throws before
        ' the zip is touched.
        If Not Path.GetExtension(_pptxPath).Equals(supportedExtension, StringComparison.InvariantCultureIgnoreCase) Then
            Throw New ArgumentException("Not a " & supportedExtension & " file: " & _pptxPath)
        End If

        ' The zip stays open only for this block. Everything later needed per slide is copied into
        ' _SlideXml or InMemoryData before it is disposed.
        Using zip As ZipFile = ZipFile.Read(_pptxPath)
            ' A missing part reads as an empty string, so these parse calls get empty input
            ' instead of an exception.
            _TextParser.GetSlidesData(ReadEntry(zip, presentationMetaDataFile))
            _TextParser.GetAppData(ReadEntry(zip, appMetaDataFile))
            ReadDocumentProperties(zip)

            ' The session data sits in the descr attributes of shapes on the first slide.
            Dim metaData As String = ReadEntry(zip, metaDataSlidePath)
            ' Each fragment is looked up in the first slide's XML. A fragment that is absent gives
            ' an empty string, which is still passed on to the matching parse method.
            _TextParser.GetQuestionDataFromEzVotePresentation(GetFragmentValue(metaData, sessionQuestionData))
            _TextParser.GetAnswerDataFromEzVotePresentation(GetFragmentValue(metaData, sessionAnswerData))
            _TextParser.GetResponseData(GetFragmentValue(metaData, sessionResponseData))
            ' Kept in a local because the same settings text is reused below as the fallback
            ' source of team names.
            Dim settingsData As String = GetFragmentValue(metaData, sessionPresentationSettingsData)
            _TextParser.GetPresentationSettingsData(settingsData)
            _TextParser.GetSlideSettingsData(GetFragmentValue(metaData, sessionSlideSettingsData))
            _TextParser.GetParticipantListData(GetFragmentValue(metaData, sessionParticipantListData))
            ' The type is set only when the first slide part exists and has content. Otherwise
            ' presentationType is left as it was.
            If Not String.IsNullOrEmpty(metaData) Then _InMemoryData.presentationType = "EZVote"

            ' Team names come from a custom XML part when there is one, else from the settings.
            Dim teamsData As String = (From entry In zip.Entries
                                       Where entry.FileName.StartsWith("customXml/item") AndAlso Not entry.FileName.Contains("Props")
                                       Select content = UtilityFunctions.GetContentString(entry)
                                       Where content.Contains("<TeamNames")).FirstOrDefault()
            ' The query above yields Nothing when no customXml item, other than the Props parts,
            ' contains "<TeamNames". The Boolean then tells the parser which of the two formats it
            ' was given.
            If teamsData IsNot Nothing Then
                _TextParser.GetTeamNameOrdinal(teamsData, True)
            Else
                _TextParser.GetTeamNameOrdinal(settingsData, False)
            End If

            ' Ordinals run from 1 to the slide count, matching the 1-based ordinals the queries
            ' take. A count of zero loads no slides.
            For slideOrdinal As Integer = 1 To _InMemoryData.lstSlides.Count
                LoadSlide(zip, slideOrdinal)
            Next
        End Using
    End Sub

    Private Sub LoadSlide(ByVal zip As ZipFile, ByVal slideOrdinal As Integer)
        ' The part name is built from the ordinal, so ordinal 3 reads slidePath & "3.xml". A
        ' missing part is stored as an empty string.
        Dim slideContent As String = ReadEntry(zip, slidePath & slideOrdinal & ".xml")
        _SlideXml(slideOrdinal) = slideContent
        ' The slide's relationships part supplies its tag, media and layout targets.
        Dim relContent As String = ReadEntry(zip, slideRelFilePath & slideOrdinal & ".xml.rels")

        ' Tags first: they give the slide its Slide object and tag dictionary.
        For Each tagTarget As String In GetRelationshipTargets(relContent, "/tags/")
            ' Only the text after the last "/tag" is kept. For "../tags/tag5.xml" that is "5.xml",
            ' which is appended to slideTagFilePath.
            _TextParser.GetSlideTagsData(ReadEntry(zip, slideTagFilePath & tagTarget.Substring(tagTarget.LastIndexOf("/tag") + 4)))
        Next
        ' When no tag part created a Slide for this ordinal, a bare one is added, so the media
        ' flags and later GetSlide lookups still find it.
        Dim oSlide As Slide = GetSlide(slideOrdinal)
        If oSlide Is Nothing Then
            oSlide = New Slide With {.SlideOrdinal = slideOrdinal}
            _InMemoryData.lstSlidesObj.Add(oSlide)
        End If
        ' The closing quote is part of the match, so only a relationship type that ends exactly in
        ' /video or /audio sets the flag.
        oSlide.IsVideoSlide = relContent.Contains("/relationships/video""")
        oSlide.IsAudioSlide = relContent.Contains("/relationships/audio""")

        ' One entry per slide, so lstGeneratorsSlide(ordinal - 1) is the slide's identifier.
        _TextParser.GetMSIData(GetFragmentValue(slideContent, msiDataString))

        ' Takes the last path segment of the first layout target;
        ' "../slideLayouts/slideLayout2.xml" gives "slideLayout2.xml". It is Nothing when the
        ' slide has no layout relationship.
        Dim layoutFileName As String = GetRelationshipTargets(relContent, slideRelLayoutTargetTag).Select(Function(t) t.Substring(t.LastIndexOf("/") + 1)).FirstOrDefault()
        Dim slideType As String = GetSlideTypeFromData(slideOrdinal, oSlide, zip, layoutFileName)
        ' Stored per ordinal for Slide_GetSlideType, so the type is worked out once during loading
        ' and not on each query.
        _InMemoryData.slideTypes(slideOrdinal) = slideType

        ' A slide with no question in the session data is read as a plain PowerPoint slide.
        If GetQuestion(slideOrdinal) Is Nothing Then
            ' The text parser keeps the current slide type as state, so it is set before the
            ' question and answer text is pulled from this slide's XML.
            _TextParser.SetSlideType(slideType)
            _TextParser.GetQuestionData(slideContent, slideOrdinal)
            ' Answers are parsed from the slide only when none were already recorded under this
            ' slide's ID.
            If GetAnswers(slideOrdinal).Count = 0 Then _TextParser.GetAnswerData(slideContent, slideOrdinal)
        End If
    End Sub

    ''' <summary>
    ''' The slide type recorded with the slide's question comes first, then the add-in's slide name
    ''' tag, then the PowerPoint layout.
    ''' </summary>
    Private Function GetSlideTypeFromData(ByVal slideOrdinal As Integer, ByVal oSlide As Slide, ByVal zip As ZipFile, ByVal layoutFileName As String) As String
        Dim oQuestion As Question = GetQuestion(slideOrdinal)
        ' A slide type stored with the session question wins even when tags or layout would
        ' suggest another.
        If oQuestion IsNot Nothing AndAlso Not String.IsNullOrEmpty(oQuestion.slideType) Then Return oQuestion.slideType

        Dim slideName As String = Nothing
        If oSlide.SlideTags.TryGetValue(TagName(slideTagFileSlideNameTag), slideName) Then
            ' Pairs are tried in order and the first case-insensitive prefix match decides. A
            ' tagged slide whose name matches none of them gets EZVoteUnknown, and the layout is
            ' never consulted.
            For Each pair As String() In New String()() {New String() {strQAQSlide, EZVoteSingleResponse}, New String() {strMultiVoteSlide, EZVoteMultiResponse},
                    New String() {strFocusSlide, EZVoteFocusSelection}, New String() {strRankingSlide, EZVoteRanking}, New String() {strRatingSlide, EZVoteRating},
                    New String() {strDataFilterSlide, EZVoteFilteredByQuestion}, New String() {strLeadingParticipantsSlide, EZVoteIndividualScores},
                    New String() {strFastestResponder_Slide, EZVoteFastestResponder}, New String() {strTeamScoringSlide, EZVoteTeamScores},
                    New String() {strTextingSlide, EZVoteTexting}, New String() {strComparingResponsesSlide, EZVoteCompareResponses}, New String() {strSignInSlide, EZVoteSignIn}}
                If slideName.StartsWith(pair(0), StringComparison.InvariantCultureIgnoreCase) Then Return pair(1)
            Next
            Return EZVoteUnknown
        End If

        ' A slide with neither a question, a slide name tag nor a layout relationship ends here.
        If String.IsNullOrEmpty(layoutFileName) Then Return powerPointUnknown
        ' The layout's own type names it; the usual layout file names are the fallback.
        Dim layoutContent As String = ReadEntry(zip, slideLayoutFilesPath & layoutFileName)
        ' The first quoted value after " type=" in the layout XML decides; type="twoObj" gives
        ' powerPointTwoContent. Any unlisted value falls through to the file-name check.
        Select Case GetFragmentValue(layoutContent, " type=")
            Case "obj"
                Return powerPointTitleAndContent
            Case "tx"
                Return powerPointTitleAndText
            Case "twoObj"
                Return powerPointTwoContent
            Case "twoTxTwoObj"
                Return powerPointComparison
            Case "objTx"
                Return powerPointContentWithCaption
        End Select
        Select Case layoutFileName
            Case powerPointTitleAndContentSlideLayoutFileName
                Return powerPointTitleAndContent
            Case powerPointTwoContentSlideLayoutFileName
                Return powerPointTwoContent
            Case powerPointComparisonSlideLayoutFileName
                Return powerPointComparison
            Case powerPointContentWithCaptionSlideLayoutFileName
                Return powerPointContentWithCaption
        End Select
        Return powerPointUnknown
    End Function

    ''' <summary>
    ''' The three parts are read in this order, so a custom property can overwrite a core or app
    ''' property with the same key.
    ''' </summary>
    Private Sub ReadDocumentProperties(ByVal zip As ZipFile)
        For Each partName As String In {"docProps/core.xml", appMetaDataFile, "docProps/custom.xml"}
            Dim content As String = ReadEntry(zip, partName)
            ' A part that is absent is skipped. Malformed XML makes LoadXml throw, which aborts
            ' the whole load.
            If String.IsNullOrEmpty(content) Then Continue For
            Dim oXMLDoc As New XmlDocument
            oXMLDoc.LoadXml(content)
            For Each node As XmlNode In oXMLDoc.DocumentElement.ChildNodes
                ' Only direct children of the root element are read, and whitespace or text nodes
                ' between them are skipped.
                If node.NodeType <> XmlNodeType.Element Then Continue For
                ' Custom properties are <property name="..."><vt:lpwstr>value</vt:lpwstr></property>.
                Dim key As String = If(node.Attributes("name") IsNot Nothing, node.Attributes("name").Value, node.LocalName)
                ' For core and app parts the key is the element's local name, so dc:title becomes
                ' "title". InnerText flattens any nested value elements into one string.
                _DocumentProperties(key) = node.InnerText
            Next
        Next
    End Sub

    ''' <summary>
    ''' Every part read in this class goes through here, and an empty string is the common signal
    ''' that a part is absent.
    ''' </summary>
    Private Shared Function ReadEntry(ByVal zip As ZipFile, ByVal entryName As String) As String
        Dim entry As ZipEntry = zip(entryName)
        If entry Is Nothing Then Return String.Empty
        Return UtilityFunctions.GetContentString(entry)
    End Function

    ''' <summary>
    ''' Reads the quoted value that follows a raw text fragment such as name="X" descr=, and
    ''' decodes the XML escapes of an attribute value.
    ''' </summary>
    Private Function GetFragmentValue(ByVal content As String, ByVal fragment As String) As String
        If String.IsNullOrEmpty(content) Then Return String.Empty
        ' Only the first occurrence counts. For fragment `name="A" descr=` in `name="A"
        ' descr="hi"` the match starts at the fragment; adding its length plus one skips the
        ' opening quote, and the value runs to the next quote, giving "hi".
        Dim start As Integer = content.IndexOf(fragment & """")
        If start < 0 Then Return String.Empty
        start += fragment.Length + 1
        Dim finish As Integer = content.IndexOf(""""c, start)
        ' A value with no closing quote is treated as absent.
        If finish < 0 Then Return String.Empty
        Return _TextParser.FormatTextToXML(content.Substring(start, finish - start))
    End Function

    ''' <summary>
    ''' Each target is the text between Target=" and the next quote. It is kept when it contains
    ''' targetPart anywhere, for example "/tags/".
    ''' </summary>
    Private Shared Function GetRelationshipTargets(ByVal relContent As String, ByVal targetPart As String) As List(Of String)
        Dim targets As New List(Of String)
        ' Skip(1) drops the text before the first Target attribute, which belongs to no
        ' relationship.
        For Each piece As String In relContent.Split({"Target="""}, StringSplitOptions.None).Skip(1)
            Dim target As String = piece.Substring(0, piece.IndexOf(""""c))
            If target.Contains(targetPart) Then targets.Add(target)
        Next
        Return targets
    End Function

    ''' <summary>
    ''' The tag name inside a fragment such as name="SLIDEID" val=.
    ''' </summary>
    Private Shared Function TagName(ByVal fragment As String) As String
        ' Returns the second piece of a split on quotes, so `name="SLIDEID" val=` gives "SLIDEID".
        ' A fragment without a quote throws.
        Return fragment.Split(""""c)(1)
    End Function
#End Region

#Region "Lookups"
    Private Function GetSlideID(ByVal slideOrdinal As Integer) As String
        ' Ordinal 0 or one past the count gives an empty ID. Lookups then match only items whose
        ' slide ID is empty, which is how GetSetting with no ordinal ends up at the presentation
        ' settings.
        If slideOrdinal < 1 OrElse slideOrdinal > _InMemoryData.lstSlides.Count Then Return String.Empty
        Return _InMemoryData.lstSlides(slideOrdinal - 1).ToString()
    End Function

    Private Function GetSlideOrdinal(ByVal slideID As String) As Integer
        Dim id As Integer
        If Not Integer.TryParse(slideID, id) Then Return 0
        ' IndexOf returns -1 for an unknown ID, so both unknown and non-numeric IDs give 0. An ID
        ' at list index 4 gives ordinal 5.
        Return _InMemoryData.lstSlides.IndexOf(id) + 1
    End Function

    Private Function GetSlide(ByVal slideOrdinal As Integer) As Slide
        ' Returns Nothing when no Slide object was created for that ordinal.
        Return _InMemoryData.lstSlidesObj.FirstOrDefault(Function(s) s.SlideOrdinal = slideOrdinal)
    End Function

    Private Function GetSlideTag(ByVal slideOrdinal As Integer, ByVal fragment As String) As String
        Dim value As String = String.Empty
        Dim oSlide As Slide = GetSlide(slideOrdinal)
        If oSlide IsNot Nothing Then oSlide.SlideTags.TryGetValue(TagName(fragment), value)
        ' TryGetValue sets value to Nothing when the tag is missing, so the If returns the empty
        ' string in that case.
        Return If(value, String.Empty)
    End Function

    Private Function GetSlideContent(ByVal slideOrdinal As Integer) As String
        Dim content As String = String.Empty
        _SlideXml.TryGetValue(slideOrdinal, content)
        Return content
    End Function

    Private Function GetQuestion(ByVal slideOrdinal As Integer) As Question
        Dim slideID As String = GetSlideID(slideOrdinal)
        Return _InMemoryData.lstQuestions.FirstOrDefault(Function(q) q.slideID = slideID)
    End Function

    Private Function GetAnswers(ByVal slideOrdinal As Integer) As List(Of Answer)
        Dim slideID As String = GetSlideID(slideOrdinal)
        ' Answers keep their list order, and GetAnswer and the filter methods treat that order as
        ' the 1-based answer ordinal.
        Return _InMemoryData.lstAnswers.Where(Function(a) a.slideID = slideID).ToList()
    End Function

    Private Function GetAnswer(ByVal slideOrdinal As Integer, ByVal answerOrdinal As Integer) As Answer
        Dim answers As List(Of Answer) = GetAnswers(slideOrdinal)
        ' With three answers, ordinal 4 or 0 returns Nothing. Callers then give an empty text,
        ' zero points or False.
        If answerOrdinal < 1 OrElse answerOrdinal > answers.Count Then Return Nothing
        Return answers(answerOrdinal - 1)
    End Function

    Private Function GetResponses(ByVal slideOrdinal As Integer) As List(Of ResponceSlide)
        Dim slideID As String = GetSlideID(slideOrdinal)
        Return _InMemoryData.lstReponceSlide.Where(Function(r) r.slideID = slideID).ToList()
    End Function

    ''' <summary>
    ''' A slide's own setting wins over the presentation's setting of the same name.
    ''' </summary>
    Private Function GetSetting(ByVal settingName As String, Optional ByVal slideOrdinal As Integer = 0) As String
        Dim slideID As String = GetSlideID(slideOrdinal)
        ' Slide-level settings must match both the slide ID and the name, ignoring case. When none
        ' exist the presentation-level setting is used; when that is missing too, the result is
        ' the empty string.
        Dim setting As PresentationSetting = _InMemoryData.lstSlideSetting.FirstOrDefault(Function(s) s.SlideID = slideID AndAlso s.SettingName.Equals(settingName, StringComparison.InvariantCultureIgnoreCase))
        If setting Is Nothing Then setting = _InMemoryData.lstPresentationSetting.FirstOrDefault(Function(s) s.SettingName.Equals(settingName, StringComparison.InvariantCultureIgnoreCase))
        Return If(setting Is Nothing, String.Empty, setting.SettingValue)
    End Function

    Private Shared Function IsTrueText(ByVal value As String) As Boolean
        If String.IsNullOrEmpty(value) Then Return False
        ' After trimming, "true", "1" and "YES" count as true; any other text, including "0" and
        ' "no", is false.
        Return value.Trim().Equals("True", StringComparison.InvariantCultureIgnoreCase) OrElse value.Trim() = "1" OrElse value.Trim().Equals("Yes", StringComparison.InvariantCultureIgnoreCase)
    End Function

    Private Shared Function ToInteger(ByVal value As String) As Integer
        Dim result As Double
        ' Parsed as a Double with the invariant culture, then rounded by CInt to the nearest even
        ' integer, so "2.5" gives 2 and "3.5" gives 4. Text that is not a number gives 0, and a
        ' number outside the Integer range throws.
        If Double.TryParse(value, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, result) Then Return CInt(result)
        Return 0
    End Function
#End Region

#Region "Presentation"
    Public Function Presentation_GetPresentationName() As String Implements IEZVoteParser.Presentation_GetPresentationName
        ' Only the file name is kept, so "Quiz.pptx" gives "Quiz".
        Return Path.GetFileNameWithoutExtension(_pptxPath)
    End Function

    Public Function Presentation_GetSlideCount() As Integer Implements IEZVoteParser.Presentation_GetSlideCount
        ' The same count that bounded the slide loop in LoadData.
        Return _InMemoryData.lstSlides.Count
    End Function

    Public Function Slide_GetSlideSize() As String Implements IEZVoteParser.Slide_GetSlideSize
        Return _InMemoryData.slideSize
    End Function

    Public Function GetDocumentProperty(ByVal PropertyName As String) As String Implements IEZVoteParser.GetDocumentProperty
        Dim value As String = String.Empty
        ' The lookup ignores case because of the comparer given to the dictionary.
        _DocumentProperties.TryGetValue(PropertyName, value)
        Return value
    End Function
#End Region

#Region "Slide"
    Public Function Slide_GetQuestionText(ByVal slideOrdinal As Integer) As String Implements IEZVoteParser.Slide_GetQuestionText
        Dim oQuestion As Question = GetQuestion(slideOrdinal)
        Return If(oQuestion Is Nothing, String.Empty, oQuestion.questionText)
    End Function

    Public Function Slide_GetAnswerCount(ByVal slideOrdinal As Integer) As Integer Implements IEZVoteParser.Slide_GetAnswerCount
        Return GetAnswers(slideOrdinal).Count
    End Function

    Public Function Slide_GetAnswerText(ByVal slideOrdinal As Integer, ByVal answerOrdinal As Integer) As String Implements IEZVoteParser.Slide_GetAnswerText
        Dim oAnswer As Answer = GetAnswer(slideOrdinal, answerOrdinal)
        Return If(oAnswer Is Nothing, String.Empty, oAnswer.answerText)
    End Function

    Public Function Slide_GetAnswerPoints(ByVal slideOrdinal As Integer, ByVal answerOrdinal As Integer) As Integer Implements IEZVoteParser.Slide_GetAnswerPoints
        Dim oAnswer As Answer = GetAnswer(slideOrdinal, answerOrdinal)
        ' A point value that is not numeric scores 0.
        Return If(oAnswer Is Nothing, 0, ToInteger(oAnswer.pointValue))
    End Function

    Public Function Slide_GetAnswerIsCorrect(ByVal slideOrdinal As Integer, ByVal answerOrdinal As Integer) As Boolean Implements IEZVoteParser.Slide_GetAnswerIsCorrect
        Dim oAnswer As Answer = GetAnswer(slideOrdinal, answerOrdinal)
        Return oAnswer IsNot Nothing AndAlso IsTrueText(oAnswer.isCorrect)
    End Function

    Public Function Slide_IsVideoSlide(ByVal slideOrdinal As Integer) As Boolean Implements IEZVoteParser.Slide_IsVideoSlide
        Dim oSlide As Slide = GetSlide(slideOrdinal)
        Return oSlide IsNot Nothing AndAlso oSlide.IsVideoSlide
    End Function

    Public Function Slide_IsAudioSlide(ByVal slideOrdinal As Integer) As Boolean Implements IEZVoteParser.Slide_IsAudioSlide
        Dim oSlide As Slide = GetSlide(slideOrdinal)
        Return oSlide IsNot Nothing AndAlso oSlide.IsAudioSlide
    End Function

    Public Function Slide_GetSlideType(ByVal slideOrdinal As Integer) As String Implements IEZVoteParser.Slide_GetSlideType
        Dim slideType As String = powerPointUnknown
        _InMemoryData.slideTypes.TryGetValue(slideOrdinal, slideType)
        Return slideType
    End Function

    Public Function Slide_IsAlphaBullets(ByVal slideOrdinal As Integer) As Boolean Implements IEZVoteParser.Slide_IsAlphaBullets
        Dim content As String = GetSlideContent(slideOrdinal)
        ' Looks anywhere in the slide XML for any of the three bullet-scheme values in quotes. Any
        ' one of them makes the slide count as alpha-bulleted.
        Return content.Contains("""" & alphaUcPeriod & """") OrElse content.Contains("""" & alphaLcPeriod & """") OrElse content.Contains("""" & alphaLcParenR & """")
    End Function

    Public Function Slide_GetSlideBulletCount(ByVal slideOrdinal As Integer, ByVal bulletLevel As Integer) As Integer Implements IEZVoteParser.Slide_GetSlideBulletCount
        ' The level is converted with CUInt, so a negative level throws before the parser is
        ' called.
        Return _TextParser.GetSlideBulletCount(GetSlideContent(slideOrdinal), CUInt(bulletLevel))
    End Function

    Public Function Slide_GetSlideBulletText(ByVal slideOrdinal As Integer, ByVal bulletLevel As Integer, ByVal bulletOrdinal As Integer) As String Implements IEZVoteParser.Slide_GetSlideBulletText
        Return _TextParser.GetSlideBulletText(GetSlideContent(slideOrdinal), bulletLevel, bulletOrdinal)
    End Function

    Public Function Slide_GetSlideTitleText(ByVal slideOrdinal As Integer) As String Implements IEZVoteParser.Slide_GetSlideTitleText
        Return _TextParser.GetTitleText(GetSlideContent(slideOrdinal))
    End Function

    Public Function Slide_GetTitleText(ByVal slideOrdinal As Integer) As String Implements IEZVoteParser.Slide_GetTitleText
        ' Gives the same result as Slide_GetSlideTitleText; both read the title from the stored
        ' slide XML.
        Return _TextParser.GetTitleText(GetSlideContent(slideOrdinal))
    End Function

    Public Function Slide_GetDorravoSlideID(ByVal slideOrdinal As Integer) As String Implements IEZVoteParser.Slide_GetDorravoSlideID
        ' lstGeneratorsSlide is indexed by ordinal minus one, on the basis of one GetMSIData call
        ' per loaded slide.
        If slideOrdinal < 1 OrElse slideOrdinal > _InMemoryData.lstGeneratorsSlide.Count Then Return String.Empty
        Return _InMemoryData.lstGeneratorsSlide(slideOrdinal - 1).DorravoSlideIdentifier
    End Function

    ''' <summary>
    ''' Every caller passes the item ordinal second and the level third, as the text parser's
    ''' GetBulletTextForNonEzVoteSlides takes them; the ordinal is 1-based.
    ''' </summary>
    Public Function Slide_GetItemText(ByVal slideOrdinal As Integer, ByVal itemOrdinal As Integer, ByVal itemLevel As Integer) As String Implements IEZVoteParser.Slide_GetItemText
        ' The parser's slide type is shared state left over from the last call, so it is reset
        ' from the stored type before each item query.
        _TextParser.SetSlideType(Slide_GetSlideType(slideOrdinal))
        Return _TextParser.GetBulletTextForNonEzVoteSlides(GetSlideContent(slideOrdinal), itemOrdinal, itemLevel)
    End Function

    Public Function Slide_GetItemsCount(ByVal slideOrdinal As Integer, ByVal bulletLevel As Integer) As Integer Implements IEZVoteParser.Slide_GetItemsCount
        _TextParser.SetSlideType(Slide_GetSlideType(slideOrdinal))
        Return _TextParser.GetBulletCountForNonEzVoteSlide(GetSlideContent(slideOrdinal), slideOrdinal, bulletLevel)
    End Function
#End Region

#Region "Filter and compare"
    Public Function Filter_GetFilterBySlideOrdinal(ByVal TargetSlideOrdinal As Integer, ByVal FilterOrdinal As Integer) As Integer Implements IEZVoteParser.Filter_GetFilterBySlideOrdinal
        ' FilterOrdinal 2 selects the second filter's tag, and any other value selects the first.
        ' The tag holds a slide ID, which becomes 0 when absent or unknown.
        Return GetSlideOrdinal(GetSlideTag(TargetSlideOrdinal, If(FilterOrdinal = 2, filterTwoSlideByTag, filterOneSlideByTag)))
    End Function

    Public Function Filter_GetFilterByAnswerOrdinal(ByVal TargetSlideOrdinal As Integer, ByVal FilterOrdinal As Integer) As Integer Implements IEZVoteParser.Filter_GetFilterByAnswerOrdinal
        Dim answerID As String = GetSlideTag(TargetSlideOrdinal, If(FilterOrdinal = 2, filterTwoAnswer, filterOneAnswer))
        Dim answers As List(Of Answer) = GetAnswers(Filter_GetFilterBySlideOrdinal(TargetSlideOrdinal, FilterOrdinal))
        ' The answer ID tag is matched against the filter slide's answers in list order. The
        ' position plus one is the ordinal, and FindIndex's -1 makes it 0 when no answer matches.
        Return answers.FindIndex(Function(a) a.answerID = answerID) + 1
    End Function

    Public Function Filter_GetFilteredSlideOrdinal(ByVal FilterSlideOrdinal As Integer) As Integer Implements IEZVoteParser.Filter_GetFilteredSlideOrdinal
        Return GetSlideOrdinal(GetSlideTag(FilterSlideOrdinal, filterSlideTagSourceID))
    End Function

    Public Function Compare_GetCompareResponsesSlideOrdinal(ByVal ComparisonSlideOrdinal As Integer, ByVal CompareItemOrdinal As Integer) As Integer Implements IEZVoteParser.Compare_GetCompareResponsesSlideOrdinal
        ' CompareItemOrdinal 2 reads the compared-by slide's tag, and any other value reads the
        ' comparing slide's tag.
        Return GetSlideOrdinal(GetSlideTag(ComparisonSlideOrdinal, If(CompareItemOrdinal = 2, ComparedByQuestionSlideIdTag, ComparingQuestionSlideIdTag)))
    End Function
#End Region

#Region "Responses"
    Public Function Response_GetResponseCount(ByVal slideOrdinal As Integer) As Integer Implements IEZVoteParser.Response_GetResponseCount
        Return GetResponses(slideOrdinal).Count
    End Function

    ''' <summary>
    ''' A response holds the chosen answer ordinal; a multi-response one holds several, comma separated.
    ''' </summary>
    Public Function Response_GetKeypadSerialNumbers(ByVal slideOrdinal As Integer, ByVal answerOrdinal As Integer) As List(Of String) Implements IEZVoteParser.Response_GetKeypadSerialNumbers
        ' A responseAnswer of "1, 3" splits and trims to "1" and "3", so answerOrdinal 3 matches
        ' and 2 does not. Responses with no answer are skipped.
        Return GetResponses(slideOrdinal).Where(Function(r) r.responseAnswer IsNot Nothing AndAlso r.responseAnswer.Split(","c).Select(Function(a) a.Trim()).Contains(answerOrdinal.ToString())) _
                                         .Select(Function(r) r.keyPadSerialNumber).ToList()
    End Function

    ''' <summary>
    ''' A filtered or comparison slide shows the responses of the slide it points at.
    ''' </summary>
    Public Function Response_GetResponseSourceSlideOrdinal(ByVal TargetSlideOrdinal As Integer) As Integer Implements IEZVoteParser.Response_GetResponseSourceSlideOrdinal
        Dim sourceOrdinal As Integer = Filter_GetFilteredSlideOrdinal(TargetSlideOrdinal)
        If sourceOrdinal = 0 Then sourceOrdinal = Compare_GetCompareResponsesSlideOrdinal(TargetSlideOrdinal, 1)
        ' The filter source is tried first, then comparison item 1. When neither tag resolves, the
        ' slide is its own source.
        Return If(sourceOrdinal = 0, TargetSlideOrdinal, sourceOrdinal)
    End Function

    ''' <summary>
    ''' The chart type of a slide, or of the presentation for an ordinal below 1. "None" when unset;
    ''' the stored "VerticalBars"/"HorizontalBars" are given as "VerticalBar"/"HorizontalBar".
    ''' </summary>
    Public Function Response_GetGraphType(ByVal slideOrdinal As Integer) As String
        Dim graphType As String = GetSetting("chartType", slideOrdinal)
        ' Replace changes every "Bars", so "VerticalBars" becomes "VerticalBar". An empty or
        ' missing setting gives "None".
        Return If(String.IsNullOrEmpty(graphType), "None", graphType.Trim().Replace("Bars", "Bar"))
    End Function
#End Region

#Region "Scoring and teams"
    Public Function Score_GetScoringType() As String Implements IEZVoteParser.Score_GetScoringType
        Return ToStoredValue(GetSetting("scoringType"), {strVotingPads_tmStng, VotingPadsOnly_tmStng, strAllPadsInParticipantList_tmStng, AllAllPadsInParticipantList_tmStng})
    End Function

    Public Function Score_GetTeamAssignmentType() As String Implements IEZVoteParser.Score_GetTeamAssignmentType
        Return ToStoredValue(GetSetting("teamAssignmentType"), {strQuestionSlide_tmStng, Question_tmStng, strParticipantList_tmStng, ParticipantList_tmStng})
    End Function

    ''' <summary>
    ''' Settings come as display text; each pair in the list is display text, then stored value.
    ''' </summary>
    Private Shared Function ToStoredValue(ByVal value As String, ByVal pairs As String()) As String
        ' The array is read two items at a time. A value that matches no display text is returned
        ' unchanged.
        For index As Integer = 0 To pairs.Length - 1 Step 2
            If value.Equals(pairs(index), StringComparison.InvariantCultureIgnoreCase) Then Return pairs(index + 1)
        Next
        Return value
    End Function

    Public Function Score_GetTeamNames() As List(Of String) Implements IEZVoteParser.Score_GetTeamNames
        ' A new list is returned, so callers cannot change the stored team names through it.
        Return New List(Of String)(_InMemoryData.lstTeams)
    End Function

    ''' <summary>
    ''' Colours come from teamColor1, teamColor2, ... as colour names or #RRGGBB; teams without one
    ''' are left out.
    ''' </summary>
    Public Function Score_GetTeamColors() As List(Of Color) Implements IEZVoteParser.Score_GetTeamColors
        Dim colors As New List(Of Color)
        For teamOrdinal As Integer = 1 To _InMemoryData.lstTeams.Count
            Dim colorText As String = GetSetting("teamColor" & teamOrdinal)
            ' ConvertFromString takes colour names or hex, and unparseable text throws. Teams
            ' without a colour are skipped, which shifts the positions after them: with three
            ' teams where only 1 and 3 have colours, index 1 of the result holds team 3's colour.
            If Not String.IsNullOrEmpty(colorText) Then colors.Add(CType(ColorConverter.ConvertFromString(colorText), Color))
        Next
        Return colors
    End Function

    Public Function Score_GetScoringDecimalPlaces() As Integer Implements IEZVoteParser.Score_GetScoringDecimalPlaces
        Return ToInteger(GetSetting("decimalPlaces"))
    End Function

    Public Function Score_GetTeamQuestionOrdinal() As Integer Implements IEZVoteParser.Score_GetTeamQuestionOrdinal
        ' The setting holds a slide ID, so an unset or unknown ID gives ordinal 0.
        Return GetSlideOrdinal(GetSetting("teamQuestionSlideID"))
    End Function

    ''' <summary>
    ''' A response's team is held by name or by 1-based team ordinal.
    ''' </summary>
    Public Function Score_GetTeamKeypadSerialNumbers(ByVal TeamOrdinal As Integer) As List(Of String) Implements IEZVoteParser.Score_GetTeamKeypadSerialNumbers
        ' An ordinal outside 1 to the team count gives an empty list.
        If TeamOrdinal < 1 OrElse TeamOrdinal > _InMemoryData.lstTeams.Count Then Return New List(Of String)
        Dim teamName As String = _InMemoryData.lstTeams(TeamOrdinal - 1)
        ' Looks at responses on every slide. For team 2 named "Blue", a response whose Team is
        ' "Blue" or "2" matches, and Distinct lists each keypad once.
        Return _InMemoryData.lstReponceSlide.Where(Function(r) r.Team = teamName OrElse r.Team = TeamOrdinal.ToString()) _
                                           .Select(Function(r) r.keyPadSerialNumber).Distinct().ToList()
    End Function
#End Region

#Region "Texts"
    Public Function Texts_GetTexts(ByVal SlideOrdinal As Integer) As List(Of String) Implements IEZVoteParser.Texts_GetTexts
        ' The raw answers are in response order, so index n lines up with the same index in
        ' Texts_GetKeypadSerialNumbers and Texts_GetDateTimes.
        Return GetResponses(SlideOrdinal).Select(Function(r) r.responseAnswer).ToList()
    End Function

    Public Function Texts_GetKeypadSerialNumbers(ByVal SlideOrdinal As Integer) As List(Of String) Implements IEZVoteParser.Texts_GetKeypadSerialNumbers
        Return GetResponses(SlideOrdinal).Select(Function(r) r.keyPadSerialNumber).ToList()
    End Function

    Public Function Texts_GetDateTimes(ByVal SlideOrdinal As Integer) As List(Of Date) Implements IEZVoteParser.Texts_GetDateTimes
        Return GetResponses(SlideOrdinal).Select(Function(r)
                                                     Dim responseTime As Date
                                                     ' When the text cannot be parsed, TryParse leaves
                                                     ' Date.MinValue, so the list keeps one entry per
                                                     ' response and stays aligned with the other two
                                                     ' lists.
                                                     Date.TryParse(r.responseTime, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, responseTime)
                                                     Return responseTime
                                                 End Function).ToList()
    End Function
#End Region

#Region "Participants"
    Public Function ParticipantList_GetSerialNumbers() As List(Of String) Implements IEZVoteParser.ParticipantList_GetSerialNumbers
        ' One serial per participant, in list order, with duplicates kept.
        Return _InMemoryData.lstParticipentListData.Select(Function(p) p.keypadSerialNumber).ToList()
    End Function

    Public Function ParticipantList_GetDescriptorNames() As List(Of String) Implements IEZVoteParser.ParticipantList_GetDescriptorNames
        ' Descriptor names from all participants are merged. Distinct keeps first-seen order and
        ' compares with case.
        Return _InMemoryData.lstParticipentListData.SelectMany(Function(p) p.Descriptors).Select(Function(d) d.DescriptorName).Distinct().ToList()
    End Function

    Public Function ParticipantList_GetDescriptorValue(ByVal KeypadSerialNumber As String, ByVal DescriptorName As String) As String Implements IEZVoteParser.ParticipantList_GetDescriptorValue
        ' Only the first participant with exactly this serial is used. An unknown serial or
        ' descriptor name gives an empty string.
        Dim participant As ParticipantData = _InMemoryData.lstParticipentListData.FirstOrDefault(Function(p) p.keypadSerialNumber = KeypadSerialNumber)
        If participant Is Nothing Then Return String.Empty
        Dim oDescriptor As Descriptor = participant.Descriptors.FirstOrDefault(Function(d) d.DescriptorName = DescriptorName)
        Return If(oDescriptor Is Nothing, String.Empty, oDescriptor.DescriptorValue)
    End Function
#End Region

End Class
