' Builds every part of a Word report package and fills its body from the report's question
' summaries. CreateParts is the driver: it adds the extended-properties, settings, font, style and
' web-settings parts, then for each QuestionResponseSummary an image part, a pie chart part with
' its own embedded workbook, and the caption, question, image-and-chart and table content. After
' the loop it adds the text-message table, header, footer, section properties, footnotes,
' endnotes, theme and package properties. Each part's relationship ID is drawn from a
' NextAvailable helper just before the part is added. Body content goes to the shared
' MainDocumentPartBody field, and CreateMainDocument supplies the root element that holds it.
Imports A = DocumentFormat.OpenXml.Drawing
Imports C = DocumentFormat.OpenXml.Drawing.Charts
Imports W = DocumentFormat.OpenXml.Wordprocessing
Imports DW = DocumentFormat.OpenXml.Drawing.Wordprocessing

Imports System
Imports System.Drawing
Imports System.Linq
Imports System.ComponentModel

Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing

Imports OfficeAutomationLibrary.PowerPointObjectExtensions

Partial Public Class ResponseSummaryReportManager
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Content is appended to MainDocumentPartBody after that body is attached to the Document, so
    ''' the body stays reachable through the field while the loop fills it. The sequence of
    ''' relationship IDs follows the order of the AddNewPart calls, so reordering them renumbers the
    ''' parts.
    ''' </summary>
    Private Sub CreateParts(ByVal TargetWordprocessingDocument As WordprocessingDocument)

        Try

            ' The package-level part draws its ID from the WordprocessingDocument counter, while
            ' parts under the main document use the main-document counter, so the two ID sequences
            ' are independent.
            Dim extendedFilePropertiesRelationshipID As String = NextAvailableWordprocessingDocumentRelationshipID()
            Dim extendedFilePropertiesPart = TargetWordprocessingDocument.AddNewPart(Of ExtendedFilePropertiesPart)(extendedFilePropertiesRelationshipID)
            GenerateExtendedFilePropertiesPart1Content(extendedFilePropertiesPart)

#Region "Setup mainDocumentPart"
            ' The Document comes back without a body, and the shared MainDocumentPartBody is
            ' attached to it here before any question content is appended.
            Dim mainDocument As Document = CreateMainDocument()

            Dim mainDocumentPart As MainDocumentPart = TargetWordprocessingDocument.AddMainDocumentPart()
            mainDocument.Append(MainDocumentPartBody)
            mainDocumentPart.Document = mainDocument
#End Region

            ' Each AddNewPart below receives a freshly reserved ID, which keeps relationship IDs
            ' unique within the main document part.
            Dim documentSettingsPartRelationshipID As String = NextAvailableMainDocumentPartRelationshipID()
            Dim documentSettingsPart1 = mainDocumentPart.AddNewPart(Of DocumentSettingsPart)(documentSettingsPartRelationshipID)
            GenerateDocumentSettingsPartContent(documentSettingsPart1)

            Dim fontTablePartRelationshipID As String = NextAvailableMainDocumentPartRelationshipID()
            Dim fontTablePart1 = mainDocumentPart.AddNewPart(Of FontTablePart)(fontTablePartRelationshipID)
            GenerateFontTablePartContent(fontTablePart1)

            Dim styleDefinitionsPartRelationshipID As String = NextAvailableMainDocumentPartRelationshipID()
            Dim styleDefinitionsPart = mainDocumentPart.AddNewPart(Of StyleDefinitionsPart)(styleDefinitionsPartRelationshipID)
            GenerateStyleDefinitionsPartContent(styleDefinitionsPart)

            Dim stylesWithEffectsPartRelationshipID As String = NextAvailableMainDocumentPartRelationshipID()
            Dim styleWithEffectsPart = mainDocumentPart.AddNewPart(Of StylesWithEffectsPart)(stylesWithEffectsPartRelationshipID)
            GenerateStylesWithEffectsPartContent(styleWithEffectsPart)

            Dim webSettingsPartRelationshipID As String = NextAvailableMainDocumentPartRelationshipID()
            Dim webSettingsPart = mainDocumentPart.AddNewPart(Of WebSettingsPart)(webSettingsPartRelationshipID)
            GenerateWebSettingsPartContent(webSettingsPart)


            ' Add slide images and charts to the MainDocument
            For Each ResponseSummary As QuestionResponseSummary In ReportQuestionResponseSummaries
                'Add imagePart for Question
                Dim imagePartRelationShipID As String = NextAvailableMainDocumentPartRelationshipID()
                ' The content type is fixed as JPEG whatever file QuestionImageFilePath names, and
                ' the part is filled from that path.
                Dim imagepart = mainDocumentPart.AddNewPart(Of ImagePart)("image/jpeg", imagePartRelationShipID)
                GenerateSlideImagePartContent(imagepart, ResponseSummary.QuestionImageFilePath)

                ' The workbook's ID is reserved before the chart exists because
                ' GenerateChartPartContent writes it into the chart XML, and the embedded part is
                ' created later under the same ID so that the reference resolves. The ID comes
                ' from a separate counter because the workbook relationship belongs to the chart
                ' part, not the main document.
                Dim embeddedSpreadsheetRelationshipID As String = NextAvailableEmbeddedPackagePartRelationshipID()
                Dim charRelationshipID As String = NextAvailableMainDocumentPartRelationshipID()
                Dim chartpart = mainDocumentPart.AddNewPart(Of ChartPart)(charRelationshipID)
                ' Every question is charted as a pie, whatever its data.
                GenerateChartPartContent(ChartTypeEnumeration.Pie,
                                         embeddedSpreadsheetRelationshipID,
                                         chartpart,
                                         ResponseSummary)

                ' The workbook is added as a child of the chart part, not of the main document, so
                ' its relationship ID only has to be unique among the chart's relationships.
                Dim embeddedSpreadsheetPart = chartpart.AddNewPart(Of EmbeddedPackagePart)("application/vnd.openxmlformats-officedocument.spreadsheetml.sheet",
                                                                                           embeddedSpreadsheetRelationshipID)
                ' The workbook is created here with generic content. The question's own figures
                ' are written into it later by UpdateChartWorkbookData, which therefore needs this
                ' part to exist first.
                GenerateEmbeddedPackagePartContent(embeddedSpreadsheetPart)

                ' Add caption paragraph
                Dim sCaptionText As String = String.Empty
                ' Trim(Chr(32)) strips only space characters. A tag of "   " becomes "" and falls
                ' back to the generic caption, so question ordinal 3 gets "Polling Slide 3: ". A
                ' tag made of tabs counts as non-empty.
                If ResponseSummary.QuestionTag.Trim(Chr(32)) <> "" Then
                    ' The caption uses the tag as stored, with any surrounding spaces kept.
                    sCaptionText = ResponseSummary.QuestionTag
                Else
                    sCaptionText = "Polling Slide " & ResponseSummary.QuestionOrdinal & ": "
                End If

                MainDocumentPartBody.Append(ResponseSummaryTitleParagraph(sCaptionText))

                ' Add question Text paragraph
                Dim questionTextPara As Paragraph
                Dim sQuestionText As String = String.Empty
                ' With ShowText off, the question paragraph is still appended with empty text, so
                ' every question has the same sequence of body elements.
                If ShowText Then
                    sQuestionText = ResponseSummary.QuestionText
                End If

                questionTextPara = ResponseSummaryQuestionParagraph(sQuestionText)
                MainDocumentPartBody.Append(questionTextPara)

                ' Add image and chart paragraph for question
                MainDocumentPartBody.Append(ResponseSummaryImageAndChartParagraph(imagePartRelationShipID, charRelationshipID, ResponseSummary))

                ' This runs after the image-and-chart paragraph that refers to charRelationshipID
                ' has been appended. It writes this summary's data into the chart's workbook.
                UpdateChartWorkbookData(chartpart, ResponseSummary)

                ' Add paragraph spacing before next table
                MainDocumentPartBody.Append(New Paragraph())

                ' Add second paragraph spacing before next table
                MainDocumentPartBody.Append(New Paragraph())

                ' Add RSBA table
                MainDocumentPartBody.Append(CreateResponseSummaryByAnswerTable(ResponseSummary, ShowRating))

                ' Add paragraph spacing before SSBT table
                MainDocumentPartBody.Append(New Paragraph())

                ' Add second paragraph spacing before SSBT table
                MainDocumentPartBody.Append(New Paragraph())

                ' The team score table appears only when the question has team summaries. The two
                ' spacing paragraphs before it are appended either way.
                If ResponseSummary.TeamScoreSummaries.Count > 0 Then
                    ' Add SSBT table
                    MainDocumentPartBody.Append(CreateScoreSummaryByTeamTable(ResponseSummary))
                End If

                ' Add a pagebreak if not last question
                If ResponseSummary.QuestionOrdinal <> ReportQuestionResponseSummaries.Last().QuestionOrdinal Then
                    ' A question gets a page break unless its ordinal equals that of the last
                    ' summary. With ordinals 1, 2 and 3, breaks follow 1 and 2 only. Last() is
                    ' evaluated only inside the loop, so an empty collection never reaches it.
                    MainDocumentPartBody.Append(New Paragraph(New Run(New Break With {.Type = BreakValues.Page})))
                End If
            Next

            'Add Text Messages
            If ReportTextMessageSummary.TextMessages.Count > 0 Then
                ' The message table is built only when there are messages. Because the last
                ' question ends without a page break, the break added next puts the table on a
                ' page of its own.
                Dim TextMessageSummaryTable As Table = CreateTextMessageSummaryTable(ReportTextMessageSummary)

                MainDocumentPartBody.Append(New Paragraph(New Run(New Break With {.Type = BreakValues.Page})))

                MainDocumentPartBody.Append(TextMessageSummaryTable)
            End If

            ' Add WordProcessingDocument header footer pairs
            Dim mainDocumentPartHeaderRelationshipID As String = NextAvailableMainDocumentPartRelationshipID()
            ' The header and footer IDs are kept so that DocumentSectionProperties can reference
            ' these two parts from the section properties appended below.
            Dim mainDocumentPartHeader As HeaderPart = mainDocumentPart.AddNewPart(Of HeaderPart)(mainDocumentPartHeaderRelationshipID)
            GenerateHeaderPartContent(mainDocumentPartHeader)

            Dim mainDocumentPartFooterRelationshipID As String = NextAvailableMainDocumentPartRelationshipID()
            Dim mainDocumentPartFooter As FooterPart = mainDocumentPart.AddNewPart(Of FooterPart)(mainDocumentPartFooterRelationshipID)
            GenerateFooterPartContent(mainDocumentPartFooter)

            ' The section properties are appended after all other body content, since
            ' WordprocessingML expects the body-level sectPr as the body's last child.
            MainDocumentPartBody.Append(HeaderFooterParagraph())
            MainDocumentPartBody.Append(DocumentSectionProperties(mainDocumentPartHeaderRelationshipID, mainDocumentPartFooterRelationshipID))

            ' Add miscellaneous parts to mainDocumentPart
            Dim footnotesPartRelationshipID As String = NextAvailableMainDocumentPartRelationshipID()
            ' Footnotes, endnotes and the theme draw IDs from the same main-document counter as
            ' the earlier parts, so none of the IDs collide.
            Dim footnotesPart1 = mainDocumentPart.AddNewPart(Of FootnotesPart)(footnotesPartRelationshipID)
            GenerateFootnotesPartContent(footnotesPart1)

            Dim endnotesPartRelationshipID As String = NextAvailableMainDocumentPartRelationshipID()
            Dim endnotesPart1 = mainDocumentPart.AddNewPart(Of EndnotesPart)(endnotesPartRelationshipID)
            GenerateEndnotesPartContent(endnotesPart1)

            ' Add Theme content to MainDocumentPart
            Dim themePartRelationshipID As String = NextAvailableMainDocumentPartRelationshipID()
            Dim themePart1 = mainDocumentPart.AddNewPart(Of ThemePart)(themePartRelationshipID)
            GenerateThemePart1Content(themePart1)


            ' Core package properties are set last, once every part is in place.
            SetPackageProperties(TargetWordprocessingDocument)

        Catch ex As Exception

            ' Any failure is rethrown with the method name as the message and the original
            ' exception as InnerException. Parts added before the failure stay in
            ' TargetWordprocessingDocument.
            Throw New Exception("CreateParts() ", ex)

        End Try

    End Sub


    ' Generates content of extendedFilePropertiesPart1.
    Private Sub GenerateExtendedFilePropertiesPart1Content(
          ByVal extendedFilePropertiesPart1 As ExtendedFilePropertiesPart)

        ' Every value in this part is a constant literal, including the page, word, line and
        ' character counts. None of them is computed from the report actually being generated.
        Dim properties1 As DocumentFormat.OpenXml.ExtendedProperties.Properties = New DocumentFormat.OpenXml.ExtendedProperties.Properties()
        properties1.AddNamespaceDeclaration("vt", "http://schemas.openxmlformats.org/officeDocument/2006/docPropsVTypes")
        Dim template1 As DocumentFormat.OpenXml.ExtendedProperties.Template = New DocumentFormat.OpenXml.ExtendedProperties.Template()
        template1.Text = "Normal.dotm"
        Dim totalTime1 As DocumentFormat.OpenXml.ExtendedProperties.TotalTime = New DocumentFormat.OpenXml.ExtendedProperties.TotalTime()
        totalTime1.Text = "83"
        Dim pages1 As DocumentFormat.OpenXml.ExtendedProperties.Pages = New DocumentFormat.OpenXml.ExtendedProperties.Pages()
        pages1.Text = "1"
        Dim words1 As DocumentFormat.OpenXml.ExtendedProperties.Words = New DocumentFormat.OpenXml.ExtendedProperties.Words()
        words1.Text = "55"
        Dim characters1 As DocumentFormat.OpenXml.ExtendedProperties.Characters = New DocumentFormat.OpenXml.ExtendedProperties.Characters()
        characters1.Text = "317"
        Dim application1 As DocumentFormat.OpenXml.ExtendedProperties.Application = New DocumentFormat.OpenXml.ExtendedProperties.Application()
        application1.Text = "Microsoft Office Word"
        Dim documentSecurity1 As DocumentFormat.OpenXml.ExtendedProperties.DocumentSecurity = New DocumentFormat.OpenXml.ExtendedProperties.DocumentSecurity()
        documentSecurity1.Text = "0"
        Dim lines1 As DocumentFormat.OpenXml.ExtendedProperties.Lines = New DocumentFormat.OpenXml.ExtendedProperties.Lines()
        lines1.Text = "2"
        Dim paragraphs1 As DocumentFormat.OpenXml.ExtendedProperties.Paragraphs = New DocumentFormat.OpenXml.ExtendedProperties.Paragraphs()
        paragraphs1.Text = "1"
        Dim scaleCrop1 As DocumentFormat.OpenXml.ExtendedProperties.ScaleCrop = New DocumentFormat.OpenXml.ExtendedProperties.ScaleCrop()
        scaleCrop1.Text = "false"

        Dim headingPairs1 As DocumentFormat.OpenXml.ExtendedProperties.HeadingPairs = New DocumentFormat.OpenXml.ExtendedProperties.HeadingPairs()

        ' The vector holds one heading pair: a name, "Title", and a count, 1. Size 2 matches the
        ' two variants appended below, and the count of 1 matches the single entry in
        ' TitlesOfParts.
        Dim vTVector1 As DocumentFormat.OpenXml.VariantTypes.VTVector = New DocumentFormat.OpenXml.VariantTypes.VTVector() With {.BaseType = DocumentFormat.OpenXml.VariantTypes.VectorBaseValues.Variant, .Size = CType(2UI, UInt32Value)}

        Dim variant1 As DocumentFormat.OpenXml.VariantTypes.Variant = New DocumentFormat.OpenXml.VariantTypes.Variant()
        Dim vTLPSTR1 As DocumentFormat.OpenXml.VariantTypes.VTLPSTR = New DocumentFormat.OpenXml.VariantTypes.VTLPSTR()
        vTLPSTR1.Text = "Title"

        variant1.Append(vTLPSTR1)

        Dim variant2 As DocumentFormat.OpenXml.VariantTypes.Variant = New DocumentFormat.OpenXml.VariantTypes.Variant()

        Dim vTInt321 As DocumentFormat.OpenXml.VariantTypes.VTInt32 = New DocumentFormat.OpenXml.VariantTypes.VTInt32()
        vTInt321.Text = "1"

        variant2.Append(vTInt321)

        vTVector1.Append(variant1)
        vTVector1.Append(variant2)

        headingPairs1.Append(vTVector1)

        Dim titlesOfParts1 As DocumentFormat.OpenXml.ExtendedProperties.TitlesOfParts = New DocumentFormat.OpenXml.ExtendedProperties.TitlesOfParts()

        ' Size 1 matches the single title string appended to this vector.
        Dim vTVector2 As DocumentFormat.OpenXml.VariantTypes.VTVector = New DocumentFormat.OpenXml.VariantTypes.VTVector() With {.BaseType = DocumentFormat.OpenXml.VariantTypes.VectorBaseValues.Lpstr, .Size = CType(1UI, UInt32Value)}
        Dim vTLPSTR2 As DocumentFormat.OpenXml.VariantTypes.VTLPSTR = New DocumentFormat.OpenXml.VariantTypes.VTLPSTR()
        ' The one title entry is empty, which makes it the counterpart of the "Title" heading
        ' pair's count of 1.
        vTLPSTR2.Text = ""

        vTVector2.Append(vTLPSTR2)

        titlesOfParts1.Append(vTVector2)
        Dim company1 As DocumentFormat.OpenXml.ExtendedProperties.Company = New DocumentFormat.OpenXml.ExtendedProperties.Company()
        company1.Text = "Microsoft"
        Dim linksUpToDate1 As DocumentFormat.OpenXml.ExtendedProperties.LinksUpToDate = New DocumentFormat.OpenXml.ExtendedProperties.LinksUpToDate()
        linksUpToDate1.Text = "false"
        Dim charactersWithSpaces1 As DocumentFormat.OpenXml.ExtendedProperties.CharactersWithSpaces = New DocumentFormat.OpenXml.ExtendedProperties.CharactersWithSpaces()
        charactersWithSpaces1.Text = "371"
        Dim sharedDocument1 As DocumentFormat.OpenXml.ExtendedProperties.SharedDocument = New DocumentFormat.OpenXml.ExtendedProperties.SharedDocument()
        sharedDocument1.Text = "false"
        Dim hyperlinksChanged1 As DocumentFormat.OpenXml.ExtendedProperties.HyperlinksChanged = New DocumentFormat.OpenXml.ExtendedProperties.HyperlinksChanged()
        hyperlinksChanged1.Text = "false"
        Dim applicationVersion1 As DocumentFormat.OpenXml.ExtendedProperties.ApplicationVersion = New DocumentFormat.OpenXml.ExtendedProperties.ApplicationVersion()
        applicationVersion1.Text = "14.0000"

        ' The elements are appended in this order, so the part's XML lists them in the same
        ' sequence.
        properties1.Append(template1)
        properties1.Append(totalTime1)
        properties1.Append(pages1)
        properties1.Append(words1)
        properties1.Append(characters1)
        properties1.Append(application1)
        properties1.Append(documentSecurity1)
        properties1.Append(lines1)
        properties1.Append(paragraphs1)
        properties1.Append(scaleCrop1)
        properties1.Append(headingPairs1)
        properties1.Append(titlesOfParts1)
        properties1.Append(company1)
        properties1.Append(linksUpToDate1)
        properties1.Append(charactersWithSpaces1)
        properties1.Append(sharedDocument1)
        properties1.Append(hyperlinksChanged1)
        properties1.Append(applicationVersion1)

        ' Assigning Properties to the part makes this element tree the part's root content.
        extendedFilePropertiesPart1.Properties = properties1

    End Sub

    ''' <summary>
    ''' Only the root Document element and its namespace setup are created here. CreateParts
    ''' attaches the body and assigns the result to the main document part.
    ''' </summary>
    Private Function CreateMainDocument() As Document

        Dim mainDocument As Document = New Document()

        ' Ignorable lets a reader that does not understand the w14 and wp14 prefixes skip that
        ' markup. Markup compatibility requires ignorable prefixes to be declared, which the w14
        ' and wp14 declarations below provide.
        mainDocument.MCAttributes = New DocumentFormat.OpenXml.MarkupCompatibilityAttributes With {.Ignorable = "w14 wp14"}
        mainDocument.AddNamespaceDeclaration("wpc", "http://schemas.microsoft.com/office/word/2010/wordprocessingCanvas")
        mainDocument.AddNamespaceDeclaration("mc", "http://schemas.openxmlformats.org/markup-compatibility/2006")
        mainDocument.AddNamespaceDeclaration("o", "urn:schemas-microsoft-com:office:office")
        ' The "r" prefix is the relationships namespace that body elements use when they point to
        ' related parts by ID, such as the image and chart IDs created in CreateParts.
        mainDocument.AddNamespaceDeclaration("r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships")
        mainDocument.AddNamespaceDeclaration("m", "http://schemas.openxmlformats.org/officeDocument/2006/math")
        mainDocument.AddNamespaceDeclaration("v", "urn:schemas-microsoft-com:vml")
        mainDocument.AddNamespaceDeclaration("wp14", "http://schemas.microsoft.com/office/word/2010/wordprocessingDrawing")
        mainDocument.AddNamespaceDeclaration("wp", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing")
        mainDocument.AddNamespaceDeclaration("w10", "urn:schemas-microsoft-com:office:word")
        ' The "w" namespace is the core WordprocessingML namespace for the body's paragraphs,
        ' runs, tables and section properties.
        mainDocument.AddNamespaceDeclaration("w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main")
        mainDocument.AddNamespaceDeclaration("w14", "http://schemas.microsoft.com/office/word/2010/wordml")
        mainDocument.AddNamespaceDeclaration("wpg", "http://schemas.microsoft.com/office/word/2010/wordprocessingGroup")
        mainDocument.AddNamespaceDeclaration("wpi", "http://schemas.microsoft.com/office/word/2010/wordprocessingInk")
        mainDocument.AddNamespaceDeclaration("wne", "http://schemas.microsoft.com/office/word/2006/wordml")
        mainDocument.AddNamespaceDeclaration("wps", "http://schemas.microsoft.com/office/word/2010/wordprocessingShape")

        Return mainDocument
    End Function

End Class
