Imports System.IO.Compression
Imports System.Net
Imports System.Text

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Temp folders, with the program's local-app-data folder moved under the temp folder before
''' anything reads it, and small .pptx decks written part by part.
''' </summary>
Public NotInheritable Class TestFiles
    ''' <summary>
    ''' This is one root per test run, made unique by a GUID, and every NewTempFolder result lives
    ''' under it.
    ''' </summary>
    Public Shared ReadOnly AppDataFolder As String

    ''' <summary>
    ''' A shared constructor runs before any shared member is first used, so the variable is set
    ''' before anything in the program can read it.
    ''' </summary>
    Shared Sub New()
        AppDataFolder = Path.Combine(Path.GetTempPath(), "office-tests-" & Guid.NewGuid().ToString("N"))
        ' On Unix, .NET resolves the local application data folder from XDG_DATA_HOME, so the
        ' program's app data lands under AppDataFolder.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", AppDataFolder)
    End Sub

    Public Shared Function NewTempFolder() As String
        ' The "N" format gives 32 hex digits without hyphens. CreateDirectory also makes
        ' AppDataFolder itself on first use.
        Dim folder = Path.Combine(AppDataFolder, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' Title fills the title placeholder, and each Items entry becomes one numbered paragraph.
    ''' ExtraShapes is raw shape XML appended to the shape tree and defaults to no extra shapes.
    ''' </summary>
    Public Class DeckSlide
        Public Title As String
        Public Items As String()
        Public ExtraShapes As String = ""
    End Class

    Private Const PresentationMl As String = "http://schemas.openxmlformats.org/presentationml/2006/main"
    Private Const DrawingMl As String = "http://schemas.openxmlformats.org/drawingml/2006/main"
    Private Const RelationshipsNs As String = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
    ''' <summary>
    ''' The trailing slash lets a relationship kind such as "slide" be appended directly.
    ''' </summary>
    Private Const RelTypes As String = "http://schemas.openxmlformats.org/officeDocument/2006/relationships/"

    ''' <summary>
    ''' Slides get ids 256, 257, ... on a title-and-content layout. With a section name, all slides
    ''' sit in that one PowerPoint section.
    ''' </summary>
    Public Shared Function WriteDeck(ByVal deckPath As String, ByVal slides As DeckSlide(), Optional ByVal sectionName As String = Nothing) As String
        ' Each key is a zip entry path and each value is its XML body. The XML declaration is
        ' added when the entry is written.
        Dim parts As New Dictionary(Of String, String)
        Dim slideOverrides As New StringBuilder
        Dim slideIds As New StringBuilder
        Dim slideRels As New StringBuilder
        ' Slide N becomes slideN.xml with relationship rId(N+1) and slide id 255+N. For example,
        ' slide 1 gets rId2 and id 256.
        For index As Integer = 1 To slides.Length
            slideOverrides.Append($"<Override PartName=""/ppt/slides/slide{index}.xml"" ContentType=""application/vnd.openxmlformats-officedocument.presentationml.slide+xml""/>")
            ' These ids must equal the section list's 256+i for i from 0, so each section entry
            ' points at a real slide.
            slideIds.Append($"<p:sldId id=""{255 + index}"" r:id=""rId{index + 1}""/>")
            slideRels.Append($"<Relationship Id=""rId{index + 1}"" Type=""{RelTypes}slide"" Target=""slides/slide{index}.xml""/>")
            parts($"ppt/slides/slide{index}.xml") = SlideXml(slides(index - 1))
            ' Every slide relates through its own rId1 to the one shared layout.
            parts($"ppt/slides/_rels/slide{index}.xml.rels") = $"<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""{RelTypes}slideLayout"" Target=""../slideLayouts/slideLayout2.xml""/></Relationships>"
        Next
        Dim sections As String = ""
        ' With no section name the presentation gets no extLst at all, so the deck has no
        ' sections.
        If sectionName IsNot Nothing Then
            sections = "<p:extLst><p:ext uri=""{521415D9-36F7-43E2-AB2F-B90AF26B5E84}""><p14:sectionLst xmlns:p14=""http://schemas.microsoft.com/office/powerpoint/2010/main"">" &
                       $"<p14:section name=""{WebUtility.HtmlEncode(sectionName)}"" id=""{{6F8B2B0A-3C9B-4E5A-9A42-6E3F0C1D2B11}}""><p14:sldIdLst>" &
                       String.Concat(Enumerable.Range(0, slides.Length).Select(Function(i) $"<p14:sldId id=""{256 + i}""/>")) &
                       "</p14:sldIdLst></p14:section></p14:sectionLst></p:ext></p:extLst>"
        End If
        ' The defaults cover every .rels and .xml part, and the overrides give the main parts
        ' their specific content types, including one per slide.
        parts("[Content_Types].xml") = "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/>" &
            "<Override PartName=""/ppt/presentation.xml"" ContentType=""application/vnd.openxmlformats-officedocument.presentationml.presentation.main+xml""/>" &
            "<Override PartName=""/ppt/slideLayouts/slideLayout2.xml"" ContentType=""application/vnd.openxmlformats-officedocument.presentationml.slideLayout+xml""/>" &
            "<Override PartName=""/docProps/app.xml"" ContentType=""application/vnd.openxmlformats-officedocument.extended-properties+xml""/>" & slideOverrides.ToString() & "</Types>"
        parts("_rels/.rels") = $"<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""{RelTypes}officeDocument"" Target=""ppt/presentation.xml""/><Relationship Id=""rId2"" Type=""{RelTypes}extended-properties"" Target=""docProps/app.xml""/></Relationships>"
        parts("docProps/app.xml") = "<Properties xmlns=""http://schemas.openxmlformats.org/officeDocument/2006/extended-properties""><PresentationFormat>On-screen Show (4:3)</PresentationFormat></Properties>"
        ' 9144000 × 6858000 EMU is 10 × 7.5 inches at 914400 EMU per inch, a 4:3 slide. The
        ' section extLst is placed last, after notesSz.
        parts("ppt/presentation.xml") = $"<p:presentation xmlns:a=""{DrawingMl}"" xmlns:r=""{RelationshipsNs}"" xmlns:p=""{PresentationMl}""><p:sldIdLst>{slideIds}</p:sldIdLst><p:sldSz cx=""9144000"" cy=""6858000"" type=""screen4x3""/><p:notesSz cx=""6858000"" cy=""9144000""/>{sections}</p:presentation>"
        parts("ppt/_rels/presentation.xml.rels") = $"<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships"">{slideRels}</Relationships>"
        ' A minimal layout with an empty shape tree is enough for slides to reference it.
        parts("ppt/slideLayouts/slideLayout2.xml") = $"<p:sldLayout xmlns:a=""{DrawingMl}"" xmlns:r=""{RelationshipsNs}"" xmlns:p=""{PresentationMl}"" type=""obj""><p:cSld name=""Title and Content""><p:spTree><p:nvGrpSpPr><p:cNvPr id=""1"" name=""""/><p:cNvGrpSpPr/><p:nvPr/></p:nvGrpSpPr><p:grpSpPr/></p:spTree></p:cSld></p:sldLayout>"

        ' ZipArchiveMode.Create creates a new file and fails if deckPath already exists.
        Using deck As ZipArchive = ZipFile.Open(deckPath, ZipArchiveMode.Create)
            For Each part In parts
                ' UTF8Encoding(False) writes no byte-order mark, so the XML declaration is the
                ' first thing in each entry.
                Using writer As New StreamWriter(deck.CreateEntry(part.Key).Open(), New UTF8Encoding(False))
                    writer.Write("<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>" & part.Value)
                End Using
            Next
        End Using
        ' The given path is returned so callers can pass the call straight on.
        Return deckPath
    End Function

    Private Shared Function SlideXml(ByVal slide As DeckSlide) As String
        ' Item text is HTML-encoded, so markers like "[CORRECT]" pass through unchanged while &, <
        ' and > are escaped.
        Dim items As String = String.Concat(slide.Items.Select(Function(item) $"<a:p><a:pPr><a:buAutoNum type=""alphaLcPeriod""/></a:pPr><a:r><a:t>{WebUtility.HtmlEncode(item)}</a:t></a:r></a:p>"))
        ' Shape ids 1 to 3 are taken here, so ExtraShapes must use other ids. WritePolledDeck uses
        ' 10 to 13. ExtraShapes is inserted as-is, not encoded.
        Return $"<p:sld xmlns:a=""{DrawingMl}"" xmlns:r=""{RelationshipsNs}"" xmlns:p=""{PresentationMl}""><p:cSld><p:spTree><p:nvGrpSpPr><p:cNvPr id=""1"" name=""""/><p:cNvGrpSpPr/><p:nvPr/></p:nvGrpSpPr><p:grpSpPr/>" &
               $"<p:sp><p:nvSpPr><p:cNvPr id=""2"" name=""Title 1""/><p:cNvSpPr/><p:nvPr><p:ph type=""title""/></p:nvPr></p:nvSpPr><p:spPr/><p:txBody><a:bodyPr/><a:p><a:r><a:t>{WebUtility.HtmlEncode(slide.Title)}</a:t></a:r></a:p></p:txBody></p:sp>" &
               $"<p:sp><p:nvSpPr><p:cNvPr id=""3"" name=""Content Placeholder 2""/><p:cNvSpPr/><p:nvPr><p:ph idx=""1""/></p:nvPr></p:nvSpPr><p:spPr/><p:txBody><a:bodyPr/>{items}</p:txBody></p:sp>" &
               slide.ExtraShapes & "</p:spTree></p:cSld></p:sld>"
    End Function

    ''' <summary>
    ''' A shape that carries add-in data in its descr attribute, as the session data is stored.
    ''' </summary>
    Public Shared Function DataShape(ByVal id As Integer, ByVal name As String, ByVal xml As String) As String
        ' The payload XML is encoded into the descr attribute, and an XML reader hands it back
        ' decoded. The name tells which kind of data the shape holds.
        Return $"<p:sp><p:nvSpPr><p:cNvPr id=""{id}"" name=""{name}"" descr=""{WebUtility.HtmlEncode(xml)}""/><p:cNvSpPr/><p:nvPr/></p:nvSpPr><p:spPr/></p:sp>"
    End Function

    ''' <summary>
    ''' A two-slide deck: slide 1 is a polled question with the session's answers, responses and
    ''' chart setting; slide 2 is a plain title-and-content slide.
    ''' </summary>
    Public Shared Function WritePolledDeck(ByVal folder As String) As String
        ' All four shapes sit on slide 1 and refer to slide id 256, the id WriteDeck gives the
        ' first slide. The responses pick answers 1, 1 and 2.
        Dim sessionData As String =
            DataShape(10, "SessionQuestionData", "<AllQuestions><Question><id>256</id><type>EZVoteBasicPolling</type><text>Capital of France?</text><team>0</team><correct>10</correct><incorrect>0</incorrect></Question></AllQuestions>") &
            DataShape(11, "SessionAnswerData", "<AllAnswers>" &
                      "<Answers><s>256</s><a>1</a><t>Paris</t><c>True</c><p>10</p></Answers>" &
                      "<Answers><s>256</s><a>2</a><t>Rome</t><c>False</c><p>0</p></Answers>" &
                      "<Answers><s>256</s><a>3</a><t>Oslo</t><c>False</c><p>0</p></Answers></AllAnswers>") &
            DataShape(12, "SessionResponseData", "<?xml version=""1.0""?><AllResponses>" &
                      "<Response><k>1</k><sn>A1</sn><s>256</s><sc>10</sc><tm>Red</tm><rt>2026-01-01T10:00:00</rt><ans>1</ans></Response>" &
                      "<Response><k>2</k><sn>B2</sn><s>256</s><sc>10</sc><tm>Blue</tm><rt>2026-01-01T10:00:01</rt><ans>1</ans></Response>" &
                      "<Response><k>3</k><sn>C3</sn><s>256</s><sc>0</sc><tm>Red</tm><rt>2026-01-01T10:00:02</rt><ans>2</ans></Response></AllResponses>") &
            DataShape(13, "SessionPresentationSettingsData", "<?xml version=""1.0""?><Settings><chartType>Hbars</chartType></Settings>")
        ' The file name Quiz.pptx matches the presentation name the parser test expects.
        Return WriteDeck(Path.Combine(folder, "Quiz.pptx"), {
            New DeckSlide With {.Title = "Capital of France?", .Items = {"Paris", "Rome", "Oslo"}, .ExtraShapes = sessionData},
            New DeckSlide With {.Title = "Best season?", .Items = {"Summer", "Winter"}}})
    End Function
End Class
