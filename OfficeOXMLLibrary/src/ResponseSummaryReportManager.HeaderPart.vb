' Builds the XML tree for a Word header and attaches it to the HeaderPart it is given. The header
' first holds a block content control bound to the package's core-properties title. Until a title
' is supplied, that control shows a centred "<SessionName>" placeholder in the IntenseQuote style.
' After it comes an empty paragraph in the Header style. Leaf elements are created first and
' appended to their parents in schema order, and the tree reaches the part only at the final
' assignment.
Imports System.ComponentModel
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing


Partial Public Class ResponseSummaryReportManager
    Implements INotifyPropertyChanged

#Region "Parts"
#Region "ReportPart"
    ''' <summary>
    ''' Fills the given part with a freshly built header; each call constructs every element anew
    ''' and shares no state with other members.
    ''' </summary>
    Private Sub GenerateHeaderPartContent(ByVal headerPart1 As HeaderPart)
        Dim header1 As New Header
        ' Marks the w14 and wp14 prefixes as ignorable so consumers that do not understand them
        ' can skip that markup; both prefixes must stay declared below or the ignorable list
        ' refers to undeclared namespaces.
        header1.MCAttributes = New MarkupCompatibilityAttributes() With {
          .Ignorable = "w14 wp14"}
        ' Declares every prefix on the root so the serialized header carries them once instead of
        ' repeating declarations on nested elements.
        header1.AddNamespaceDeclaration("wpc", "http://schemas.microsoft.com/office/word/2010/wordprocessingCanvas")
        header1.AddNamespaceDeclaration("mc", "http://schemas.openxmlformats.org/markup-compatibility/2006")
        header1.AddNamespaceDeclaration("o", "urn:schemas-microsoft-com:office:office")
        header1.AddNamespaceDeclaration("r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships")
        header1.AddNamespaceDeclaration("m", "http://schemas.openxmlformats.org/officeDocument/2006/math")
        header1.AddNamespaceDeclaration("v", "urn:schemas-microsoft-com:vml")
        header1.AddNamespaceDeclaration("wp14", "http://schemas.microsoft.com/office/word/2010/wordprocessingDrawing")
        header1.AddNamespaceDeclaration("wp", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing")
        header1.AddNamespaceDeclaration("w10", "urn:schemas-microsoft-com:office:word")
        header1.AddNamespaceDeclaration("w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main")
        header1.AddNamespaceDeclaration("w14", "http://schemas.microsoft.com/office/word/2010/wordml")
        header1.AddNamespaceDeclaration("wpg", "http://schemas.microsoft.com/office/word/2010/wordprocessingGroup")
        header1.AddNamespaceDeclaration("wpi", "http://schemas.microsoft.com/office/word/2010/wordprocessingInk")
        header1.AddNamespaceDeclaration("wne", "http://schemas.microsoft.com/office/word/2006/wordml")
        header1.AddNamespaceDeclaration("wps", "http://schemas.microsoft.com/office/word/2010/wordprocessingShape")

        ' A block-level content control; its properties must be appended before its content, as
        ' done near the end of the method.
        Dim sdtBlock1 As New SdtBlock()

        Dim sdtProperties1 As New SdtProperties()

        ' Formatting stored on the control itself: italic explicitly off and size 24 half-points,
        ' which is 12 pt; the runs below repeat the same values.
        Dim runProperties1 As New RunProperties()
        Dim italic1 As New Italic() With {
          .Val = False}
        Dim fontSize1 As New FontSize() With {
          .Val = "24"}
        Dim fontSizeComplexScript1 As New FontSizeComplexScript() With {
          .Val = "24"}

        runProperties1.Append(italic1)
        runProperties1.Append(fontSize1)
        runProperties1.Append(fontSizeComplexScript1)
        Dim sdtAlias1 As New SdtAlias() With {
          .Val = "Title"}
        ' Numeric identifier of the control; another content control added to the same document
        ' should use a different value.
        Dim sdtId1 As New SdtId() With {
          .Val = 77738743}
        Dim sdtPlaceholder1 As New SdtPlaceholder()
        ' Points the placeholder at a glossary entry by name; the value must match an existing
        ' entry for the placeholder text to resolve.
        Dim docPartReference1 As New DocPartReference() With {
          .Val = "F5B2418B204E4D3F8B25735D490E1F90"}

        sdtPlaceholder1.Append(docPartReference1)
        ' Binds the control to the first title element under coreProperties, using the ns0 and ns1
        ' prefixes defined in PrefixMappings, so the displayed text follows the document's title
        ' property in the store item named by StoreItemId.
        Dim dataBinding1 As New DataBinding() With {
          .PrefixMappings = "xmlns:ns0='http://schemas.openxmlformats.org/package/2006/metadata/core-properties' xmlns:ns1='http://purl.org/dc/elements/1.1/'",
          .XPath = "/ns0:coreProperties[1]/ns1:title[1]",
          .StoreItemId = "{6C3C8BC8-F283-45AE-878A-BAB7291924A1}"
        }
        ' Makes this a plain-text control, so bound or typed content is held as text runs rather
        ' than arbitrary block content.
        Dim sdtContentText1 As New SdtContentText()

        ' Child order follows the schema sequence for control properties; reordering these appends
        ' can produce a part that Word rejects.
        sdtProperties1.Append(runProperties1)
        sdtProperties1.Append(sdtAlias1)
        sdtProperties1.Append(sdtId1)
        sdtProperties1.Append(sdtPlaceholder1)
        sdtProperties1.Append(dataBinding1)
        sdtProperties1.Append(sdtContentText1)

        Dim sdtContentBlock1 As New SdtContentBlock()

        ' The rsid attributes only record editing-session identifiers and do not change layout.
        Dim paragraph1 As New Paragraph() With {.RsidParagraphMarkRevision = "00BB6686",
          .RsidParagraphAddition = "00BB6686",
          .RsidParagraphProperties = "00BB6686",
          .RsidRunAdditionDefault = "000B1CC2"}

        Dim paragraphProperties1 As New ParagraphProperties()
        Dim paragraphStyleId1 As New ParagraphStyleId() With {
          .Val = "IntenseQuote"}
        Dim justification1 As New Justification() With {
          .Val = JustificationValues.Center}

        ' Formatting for the paragraph mark itself, kept identical to the runs so the mark does
        ' not pick up different size or italic.
        Dim paragraphMarkRunProperties1 As New ParagraphMarkRunProperties()
        Dim italic2 As New Italic() With {
          .Val = False}
        Dim fontSize2 As New FontSize() With {
          .Val = "24"}
        Dim fontSizeComplexScript2 As New FontSizeComplexScript() With {
          .Val = "24"}

        paragraphMarkRunProperties1.Append(italic2)
        paragraphMarkRunProperties1.Append(fontSize2)
        paragraphMarkRunProperties1.Append(fontSizeComplexScript2)

        paragraphProperties1.Append(paragraphStyleId1)
        paragraphProperties1.Append(justification1)
        paragraphProperties1.Append(paragraphMarkRunProperties1)

        ' Each run gets its own new RunProperties and children because an OpenXml element can have
        ' only one parent; appending an element that already has a parent raises
        ' InvalidOperationException.
        Dim run1 As New Run()

        Dim runProperties2 As New RunProperties()
        Dim italic3 As New Italic() With {
          .Val = False}
        Dim fontSize3 As New FontSize() With {
          .Val = "24"}
        Dim fontSizeComplexScript3 As New FontSizeComplexScript() With {
          .Val = "24"}

        runProperties2.Append(italic3)
        runProperties2.Append(fontSize3)
        runProperties2.Append(fontSizeComplexScript3)
        Dim text1 As New Text()
        text1.Text = "<"

        run1.Append(runProperties2)
        run1.Append(text1)

        ' SpellStart and SpellEnd are siblings of the runs and bracket the range Word flags as
        ' misspelled, here the runs holding "S", "ession" and "Name".
        Dim proofError1 As New ProofError() With {
          .Type = ProofingErrorValues.SpellStart}

        Dim run2 As New Run()

        Dim runProperties3 As New RunProperties()
        Dim italic4 As New Italic() With {
          .Val = False}
        Dim fontSize4 As New FontSize() With {
          .Val = "24"}
        Dim fontSizeComplexScript4 As New FontSizeComplexScript() With {
          .Val = "24"}

        runProperties3.Append(italic4)
        runProperties3.Append(fontSize4)
        runProperties3.Append(fontSizeComplexScript4)
        Dim text2 As New Text()
        text2.Text = "S"

        run2.Append(runProperties3)
        run2.Append(text2)

        ' The placeholder text is split across runs: "<" + "S" + "ession" + "Name" + ">" reads as
        ' "<SessionName>"; the split is cosmetic, and merging the runs would not change what is
        ' shown.
        Dim run3 As New Run() With {.RsidRunAddition = "00367536"}

        Dim runProperties4 As New RunProperties()
        Dim italic5 As New Italic() With {
          .Val = False}
        Dim fontSize5 As New FontSize() With {
          .Val = "24"}
        Dim fontSizeComplexScript5 As New FontSizeComplexScript() With {
          .Val = "24"}

        runProperties4.Append(italic5)
        runProperties4.Append(fontSize5)
        runProperties4.Append(fontSizeComplexScript5)
        Dim text3 As New Text()
        text3.Text = "ession"

        run3.Append(runProperties4)
        run3.Append(text3)

        Dim run4 As New Run()

        Dim runProperties5 As New RunProperties()
        Dim italic6 As New Italic() With {
          .Val = False}
        Dim fontSize6 As New FontSize() With {
          .Val = "24"}
        Dim fontSizeComplexScript6 As New FontSizeComplexScript() With {
          .Val = "24"}

        runProperties5.Append(italic6)
        runProperties5.Append(fontSize6)
        runProperties5.Append(fontSizeComplexScript6)
        Dim text4 As New Text()
        text4.Text = "Name"

        run4.Append(runProperties5)
        run4.Append(text4)

        Dim proofError2 As New ProofError() With {
          .Type = ProofingErrorValues.SpellEnd}

        Dim run5 As New Run()

        Dim runProperties6 As New RunProperties()
        Dim italic7 As New Italic() With {
          .Val = False}
        Dim fontSize7 As New FontSize() With {
          .Val = "24"}
        Dim fontSizeComplexScript7 As New FontSizeComplexScript() With {
          .Val = "24"}

        runProperties6.Append(italic7)
        runProperties6.Append(fontSize7)
        runProperties6.Append(fontSizeComplexScript7)
        Dim text5 As New Text()
        text5.Text = ">"

        run5.Append(runProperties6)
        run5.Append(text5)

        ' Paragraph properties must come first; runs and proofing markers follow in reading order,
        ' so moving a marker changes which runs it brackets.
        paragraph1.Append(paragraphProperties1)
        paragraph1.Append(run1)
        paragraph1.Append(proofError1)
        paragraph1.Append(run2)
        paragraph1.Append(run3)
        paragraph1.Append(run4)
        paragraph1.Append(proofError2)
        paragraph1.Append(run5)

        sdtContentBlock1.Append(paragraph1)
        ' Properties before content, as the control's schema requires.
        sdtBlock1.Append(sdtProperties1)
        sdtBlock1.Append(sdtContentBlock1)

        ' A second, empty paragraph that gives the header ordinary content after the control,
        ' styled Header with 12 pt size on its mark.
        Dim paragraph2 As New Paragraph() With {.RsidParagraphMarkRevision = "00BB6686",
          .RsidParagraphAddition = "00BB6686",
          .RsidRunAdditionDefault = "00BB6686"}

        Dim paragraphProperties2 As New ParagraphProperties()
        Dim paragraphStyleId2 As New ParagraphStyleId() With {
          .Val = "Header"}

        Dim paragraphMarkRunProperties2 As New ParagraphMarkRunProperties()
        Dim fontSize8 As New FontSize() With {
          .Val = "24"}
        Dim fontSizeComplexScript8 As New FontSizeComplexScript() With {
          .Val = "24"}

        paragraphMarkRunProperties2.Append(fontSize8)
        paragraphMarkRunProperties2.Append(fontSizeComplexScript8)

        paragraphProperties2.Append(paragraphStyleId2)
        paragraphProperties2.Append(paragraphMarkRunProperties2)

        paragraph2.Append(paragraphProperties2)

        ' The control comes first and the empty paragraph second, so the title sits at the top of
        ' the header.
        header1.Append(sdtBlock1)
        header1.Append(paragraph2)

        ' The tree reaches the part only here; assigning Header sets the part's root element,
        ' replacing any header the part held before.
        headerPart1.Header = header1
    End Sub
#End Region
#End Region
End Class
