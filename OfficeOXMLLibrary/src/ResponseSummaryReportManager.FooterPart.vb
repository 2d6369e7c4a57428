' Builds two fixed Open XML parts for a Word document: a footer and a web-settings part.
' GenerateFooterPartContent assembles one right-justified footer paragraph that holds a leading
' tab, a tinted attribution text, another tab, a content control wrapping a PAGE field, and a
' trailing tab. It then assigns that tree to the footer part it is given.
' GenerateWebSettingsPart2Content does the same for web settings with two flag elements. The two
' methods share no state, and each needs a part that the caller has already created.
Option Strict On

Imports System.ComponentModel
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing
Imports A = DocumentFormat.OpenXml.Drawing
Imports DW = DocumentFormat.OpenXml.Drawing.Wordprocessing
Imports CloudVotePathsLocator.CloudVotePathLocator
Partial Public Class ResponseSummaryReportManager
    Implements INotifyPropertyChanged

#Region "old OpenXML Code can be comment later if not being used"
    ''' <summary>
    ''' Every element is appended in schema order, because Append adds children exactly as given and
    ''' never reorders them; Word may reject a part whose children are out of sequence.
    ''' </summary>
    Private Sub GenerateFooterPartContent(footerPart1 As FooterPart)
        ' Marking the w14 and wp14 prefixes as ignorable lets older consumers skip 2010
        ' extensions. Each prefix named here must also be declared below, or the Ignorable value
        ' points at an undeclared prefix.
        Dim footer1 As New Footer() With {.MCAttributes = New MarkupCompatibilityAttributes() With {
            .Ignorable = "w14 wp14"
        }}
        ' These declarations only put the prefixes on the footer root. Most of them are not used
        ' by the elements built below.
        footer1.AddNamespaceDeclaration("wpc", "http://schemas.microsoft.com/office/word/2010/wordprocessingCanvas")
        footer1.AddNamespaceDeclaration("mc", "http://schemas.openxmlformats.org/markup-compatibility/2006")
        footer1.AddNamespaceDeclaration("o", "urn:schemas-microsoft-com:office:office")
        footer1.AddNamespaceDeclaration("r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships")
        footer1.AddNamespaceDeclaration("m", "http://schemas.openxmlformats.org/officeDocument/2006/math")
        footer1.AddNamespaceDeclaration("v", "urn:schemas-microsoft-com:vml")
        footer1.AddNamespaceDeclaration("wp14", "http://schemas.microsoft.com/office/word/2010/wordprocessingDrawing")
        footer1.AddNamespaceDeclaration("wp", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing")
        footer1.AddNamespaceDeclaration("w10", "urn:schemas-microsoft-com:office:word")
        footer1.AddNamespaceDeclaration("w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main")
        footer1.AddNamespaceDeclaration("w14", "http://schemas.microsoft.com/office/word/2010/wordml")
        footer1.AddNamespaceDeclaration("wpg", "http://schemas.microsoft.com/office/word/2010/wordprocessingGroup")
        footer1.AddNamespaceDeclaration("wpi", "http://schemas.microsoft.com/office/word/2010/wordprocessingInk")
        footer1.AddNamespaceDeclaration("wne", "http://schemas.microsoft.com/office/word/2006/wordml")
        footer1.AddNamespaceDeclaration("wps", "http://schemas.microsoft.com/office/word/2010/wordprocessingShape")

        ' The Rsid values are revision-session identifiers, which Word uses to track edits. They
        ' do not change how the footer renders.
        Dim paragraph1 As New Paragraph() With {
            .RsidParagraphAddition = "00BB6686",
            .RsidParagraphProperties = "00BB6686",
            .RsidRunAdditionDefault = "00BB6686"
        }

        ' The style reference has to come before the justification inside paragraph properties.
        ' Right justification pushes the whole line toward the right margin.
        Dim paragraphProperties1 As New ParagraphProperties()
        Dim paragraphStyleId1 As New ParagraphStyleId() With {
            .Val = "Footer"
        }
        Dim justification1 As New Justification() With {
            .Val = JustificationValues.Right
        }

        paragraphProperties1.Append(New OpenXmlElement() {paragraphStyleId1})
        paragraphProperties1.Append(New OpenXmlElement() {justification1})

        ' This bare tab run has no colour, so it only moves the insertion point to the next tab
        ' stop before the attribution text.
        Dim run1 As New Run()
        Dim tabChar1 As New TabChar()

        run1.Append(New OpenXmlElement() {tabChar1})

        ' The attribution run uses the Text2 theme colour with tint 66. The RGB value in Val is
        ' the stored fallback, used when the theme colour is not applied.
        Dim run2 As New Run() With {
            .RsidRunProperties = "00BB6686"
        }

        Dim runProperties1 As New RunProperties()
        Dim color1 As New Color() With {
            .Val = "8DB3E2",
            .ThemeColor = ThemeColorValues.Text2,
            .ThemeTint = "66"
        }

        runProperties1.Append(New OpenXmlElement() {color1})
        Dim text1 As New Text()
        text1.Text = "Powered by ResponsePro.example"

        run2.Append(New OpenXmlElement() {runProperties1})
        run2.Append(New OpenXmlElement() {text1})

        ' The tab after the attribution separates it from the page number. It repeats the same
        ' tinted colour, so the tab's formatting matches the text before it.
        Dim run3 As New Run()

        Dim runProperties2 As New RunProperties()
        Dim color2 As New Color() With {
            .Val = "8DB3E2",
            .ThemeColor = ThemeColorValues.Text2,
            .ThemeTint = "66"
        }

        runProperties2.Append(New OpenXmlElement() {color2})
        Dim tabChar2 As New TabChar()

        run3.Append(New OpenXmlElement() {runProperties2})
        run3.Append(New OpenXmlElement() {tabChar2})

        ' The page number sits inside an inline content control tied to the "Page Numbers (Bottom
        ' of Page)" gallery. Word can then treat the number as one building-block unit.
        Dim sdtRun1 As New SdtRun()

        Dim sdtProperties1 As New SdtProperties()
        ' This is a fixed identifier for the content control. If several footers were generated in
        ' one document, they would all reuse the same id.
        Dim sdtId1 As New SdtId() With {
            .Val = 1498532881
        }

        Dim sdtContentDocPartObject1 As New SdtContentDocPartObject()
        Dim docPartGallery1 As New DocPartGallery() With {
            .Val = "Page Numbers (Bottom of Page)"
        }
        Dim docPartUnique1 As New DocPartUnique()

        sdtContentDocPartObject1.Append(New OpenXmlElement() {docPartGallery1})
        sdtContentDocPartObject1.Append(New OpenXmlElement() {docPartUnique1})

        sdtProperties1.Append(New OpenXmlElement() {sdtId1})
        sdtProperties1.Append(New OpenXmlElement() {sdtContentDocPartObject1})

        ' The end-character properties give the control's closing mark NoProof, so it is skipped
        ' by spelling and grammar checks.
        Dim sdtEndCharProperties1 As New SdtEndCharProperties()
        Dim runProperties3 As New RunProperties()
        Dim noProof1 As New NoProof()

        runProperties3.Append(New OpenXmlElement() {noProof1})

        sdtEndCharProperties1.Append(New OpenXmlElement() {runProperties3})

        ' The five runs below form one complex field: Begin, instruction, Separate, cached result,
        ' End. Removing or reordering any of them leaves an unterminated or malformed field.
        Dim sdtContentRun1 As New SdtContentRun()

        Dim run4 As New Run() With {
            .RsidRunProperties = "00BB6686"
        }

        Dim runProperties4 As New RunProperties()
        Dim color3 As New Color() With {
            .Val = "4F81BD",
            .ThemeColor = ThemeColorValues.Accent1
        }

        runProperties4.Append(New OpenXmlElement() {color3})
        Dim fieldChar1 As New FieldChar() With {
            .FieldCharType = FieldCharValues.Begin
        }

        run4.Append(New OpenXmlElement() {runProperties4})
        run4.Append(New OpenXmlElement() {fieldChar1})

        Dim run5 As New Run() With {
            .RsidRunProperties = "00BB6686"
        }

        Dim runProperties5 As New RunProperties()
        Dim color4 As New Color() With {
            .Val = "4F81BD",
            .ThemeColor = ThemeColorValues.Accent1
        }

        runProperties5.Append(New OpenXmlElement() {color4})
        Dim fieldCode1 As New FieldCode() With {
            .Space = SpaceProcessingModeValues.Preserve
        }
        ' The PAGE instruction makes Word compute the current page number. The MERGEFORMAT switch
        ' keeps the result's formatting when the field updates. Preserving spaces keeps the
        ' padding around the instruction.
        fieldCode1.Text = " PAGE   \* MERGEFORMAT "

        run5.Append(New OpenXmlElement() {runProperties5})
        run5.Append(New OpenXmlElement() {fieldCode1})

        Dim run6 As New Run() With {
            .RsidRunProperties = "00BB6686"
        }

        Dim runProperties6 As New RunProperties()
        Dim color5 As New Color() With {
            .Val = "4F81BD",
            .ThemeColor = ThemeColorValues.Accent1
        }

        runProperties6.Append(New OpenXmlElement() {color5})
        ' The Separate mark splits the instruction from the displayed result. Without it, Word has
        ' no cached value to show before recalculating.
        Dim fieldChar2 As New FieldChar() With {
            .FieldCharType = FieldCharValues.Separate
        }

        run6.Append(New OpenXmlElement() {runProperties6})
        run6.Append(New OpenXmlElement() {fieldChar2})

        ' The cached result "1" is what appears until Word updates the field. Word then replaces
        ' it with each page's actual number.
        Dim run7 As New Run() With {
            .RsidRunAddition = "00415326"
        }

        Dim runProperties7 As New RunProperties()
        Dim noProof2 As New NoProof()
        Dim color6 As New Color() With {
            .Val = "4F81BD",
            .ThemeColor = ThemeColorValues.Accent1
        }

        runProperties7.Append(New OpenXmlElement() {noProof2})
        runProperties7.Append(New OpenXmlElement() {color6})
        Dim text2 As New Text()
        text2.Text = "1"

        run7.Append(New OpenXmlElement() {runProperties7})
        run7.Append(New OpenXmlElement() {text2})

        ' The End mark closes the field opened in run4. Begin and End must pair up within the same
        ' paragraph.
        Dim run8 As New Run() With {
            .RsidRunProperties = "00BB6686"
        }

        Dim runProperties8 As New RunProperties()
        Dim noProof3 As New NoProof()
        Dim color7 As New Color() With {
            .Val = "4F81BD",
            .ThemeColor = ThemeColorValues.Accent1
        }

        runProperties8.Append(New OpenXmlElement() {noProof3})
        runProperties8.Append(New OpenXmlElement() {color7})
        Dim fieldChar3 As New FieldChar() With {
            .FieldCharType = FieldCharValues.[End]
        }

        run8.Append(New OpenXmlElement() {runProperties8})
        run8.Append(New OpenXmlElement() {fieldChar3})

        sdtContentRun1.Append(New OpenXmlElement() {run4})
        sdtContentRun1.Append(New OpenXmlElement() {run5})
        sdtContentRun1.Append(New OpenXmlElement() {run6})
        sdtContentRun1.Append(New OpenXmlElement() {run7})
        sdtContentRun1.Append(New OpenXmlElement() {run8})

        ' The content control's children must be in this order: properties, end-character
        ' properties, then content.
        sdtRun1.Append(New OpenXmlElement() {sdtProperties1})
        sdtRun1.Append(New OpenXmlElement() {sdtEndCharProperties1})
        sdtRun1.Append(New OpenXmlElement() {sdtContentRun1})

        ' The trailing tab carries the same tinted colour as the attribution runs, so the line
        ' ends in that formatting.
        Dim run9 As New Run()

        Dim runProperties9 As New RunProperties()
        Dim color8 As New Color() With {
            .Val = "8DB3E2",
            .ThemeColor = ThemeColorValues.Text2,
            .ThemeTint = "66"
        }

        runProperties9.Append(New OpenXmlElement() {color8})
        Dim tabChar3 As New TabChar()

        run9.Append(New OpenXmlElement() {runProperties9})
        run9.Append(New OpenXmlElement() {tabChar3})

        ' The order of these appends sets the left-to-right order on the footer line. Paragraph
        ' properties must stay first.
        paragraph1.Append(New OpenXmlElement() {paragraphProperties1})
        paragraph1.Append(New OpenXmlElement() {run1})
        paragraph1.Append(New OpenXmlElement() {run2})
        paragraph1.Append(New OpenXmlElement() {run3})
        paragraph1.Append(New OpenXmlElement() {sdtRun1})
        paragraph1.Append(New OpenXmlElement() {run9})

        footer1.Append(New OpenXmlElement() {paragraph1})

        ' Assigning Footer sets this element tree as the footer part's root content.
        footerPart1.Footer = footer1
    End Sub

    ''' <summary>
    ''' This builds a web-settings part that turns on OptimizeForBrowser and AllowPNG. It keeps only
    ''' the w14 ignorable prefix, which is declared below.
    ''' </summary>
    Private Sub GenerateWebSettingsPart2Content(webSettingsPart2 As WebSettingsPart)
        Dim webSettings1 As New WebSettings() With {.MCAttributes = New MarkupCompatibilityAttributes() With {
            .Ignorable = "w14"
        }}
        webSettings1.AddNamespaceDeclaration("mc", "http://schemas.openxmlformats.org/markup-compatibility/2006")
        webSettings1.AddNamespaceDeclaration("r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships")
        webSettings1.AddNamespaceDeclaration("w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main")
        webSettings1.AddNamespaceDeclaration("w14", "http://schemas.microsoft.com/office/word/2010/wordml")
        ' Both elements are empty flags. Their presence alone turns the setting on.
        Dim optimizeForBrowser1 As New OptimizeForBrowser()
        Dim allowPNG1 As New AllowPNG()

        webSettings1.Append(New OpenXmlElement() {optimizeForBrowser1})
        webSettings1.Append(New OpenXmlElement() {allowPNG1})

        ' Assigning WebSettings sets this element tree as the web-settings part's root content.
        webSettingsPart2.WebSettings = webSettings1
    End Sub

#End Region

End Class
