' Fills three parts of a WordprocessingML package with fixed content, built element by element
' with the Open XML SDK: a glossary with one placeholder building block, a font table of four
' fonts, and the web settings. Each method builds its tree from the bottom up. It creates the leaf
' elements, appends them to their parents in the order the schema expects, and then assigns the
' finished root to the part it was given. The methods share no state, so they can be called in any
' order. Each needs only a part that the caller has already created in the package. Every value is
' a literal, so each call produces the same markup.
Imports System.ComponentModel
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing

Imports Drawing = DocumentFormat.OpenXml.Drawing
Imports A = DocumentFormat.OpenXml.Drawing
Imports DW = DocumentFormat.OpenXml.Drawing.Wordprocessing
Imports PIC = DocumentFormat.OpenXml.Drawing.Pictures

Partial Public Class ResponseSummaryReportManager

    ' Creates an GlossaryDocument instance and adds its children.
    Private Sub GenerateGlossaryDocumentPartContent(ByVal glossaryDocumentPart1 As GlossaryDocumentPart)
        Dim glossaryDocument1 As New GlossaryDocument()
        ' The Ignorable list names prefixes that older consumers may skip. Each prefix listed
        ' here, w14 and wp14, must also be declared on this element, which the declarations below
        ' do, or the compatibility attribute cannot resolve them.
        glossaryDocument1.MCAttributes = New MarkupCompatibilityAttributes() With {
            .Ignorable = "w14 wp14"
        }
        ' Declaring every prefix once on the root lets child elements from these namespaces use
        ' short prefixes instead of redeclaring their namespaces.
        glossaryDocument1.AddNamespaceDeclaration("wpc", "http://schemas.microsoft.com/office/word/2010/wordprocessingCanvas")
        glossaryDocument1.AddNamespaceDeclaration("mc", "http://schemas.openxmlformats.org/markup-compatibility/2006")
        glossaryDocument1.AddNamespaceDeclaration("o", "urn:schemas-microsoft-com:office:office")
        glossaryDocument1.AddNamespaceDeclaration("r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships")
        glossaryDocument1.AddNamespaceDeclaration("m", "http://schemas.openxmlformats.org/officeDocument/2006/math")
        glossaryDocument1.AddNamespaceDeclaration("v", "urn:schemas-microsoft-com:vml")
        glossaryDocument1.AddNamespaceDeclaration("wp14", "http://schemas.microsoft.com/office/word/2010/wordprocessingDrawing")
        glossaryDocument1.AddNamespaceDeclaration("wp", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing")
        glossaryDocument1.AddNamespaceDeclaration("w10", "urn:schemas-microsoft-com:office:word")
        glossaryDocument1.AddNamespaceDeclaration("w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main")
        glossaryDocument1.AddNamespaceDeclaration("w14", "http://schemas.microsoft.com/office/word/2010/wordml")
        glossaryDocument1.AddNamespaceDeclaration("wpg", "http://schemas.microsoft.com/office/word/2010/wordprocessingGroup")
        glossaryDocument1.AddNamespaceDeclaration("wpi", "http://schemas.microsoft.com/office/word/2010/wordprocessingInk")
        glossaryDocument1.AddNamespaceDeclaration("wne", "http://schemas.microsoft.com/office/word/2006/wordml")
        glossaryDocument1.AddNamespaceDeclaration("wps", "http://schemas.microsoft.com/office/word/2010/wordprocessingShape")

        Dim docParts1 As New DocParts()

        Dim docPart1 As New DocPart()

        Dim docPartProperties1 As New DocPartProperties()
        ' The entry's name is the same identifier string that the body paragraph below gives as
        ' its style ID.
        Dim docPartName1 As New DocPartName() With {.Val = "F5B2418B204E4D3F8B25735D490E1F90"}

        Dim category1 As New Category()
        Dim name1 As New Name() With {.Val = "General"}
        ' The Placeholder gallery, together with the SdtPlaceholder type below, marks this entry
        ' as placeholder text for a content control rather than a general building block.
        Dim gallery1 As New Gallery() With {.Val = DocPartGalleryValues.Placeholder}

        category1.Append(name1)
        category1.Append(gallery1)

        Dim docPartTypes1 As New DocPartTypes()
        Dim docPartType2 As New DocPartType() With {.Val = DocPartValues.SdtPlaceholder}

        docPartTypes1.Append(docPartType2)

        Dim behaviors1 As New Behaviors()
        ' The Content behavior inserts only the entry's content, without adding a surrounding
        ' paragraph or page.
        Dim behavior1 As New Behavior() With {.Val = DocPartBehaviorValues.Content}

        behaviors1.Append(behavior1)
        Dim docPartId1 As New DocPartId() With {.Val = "{37C8E461-E52B-4175-B893-D75EAF9F8906}"}

        ' The five properties are appended in the sequence the schema requires for docPartPr.
        ' Reordering them gives markup that fails schema validation.
        docPartProperties1.Append(docPartName1)
        docPartProperties1.Append(category1)
        docPartProperties1.Append(docPartTypes1)
        docPartProperties1.Append(behaviors1)
        docPartProperties1.Append(docPartId1)
        Dim docPartBody1 As New DocPartBody()

        ' The rsid attributes only tag editing sessions and do not change how the paragraph
        ' renders.
        Dim paragraph1 As New Paragraph() With {.RsidParagraphAddition = "00000000", .RsidParagraphProperties = "0043093B", .RsidRunAdditionDefault = "0043093B"}

        Dim paragraphProperties1 As New ParagraphProperties()
        Dim paragraphStyleId1 As New ParagraphStyleId() With {.Val = "F5B2418B204E4D3F8B25735D490E1F90"}

        paragraphProperties1.Append(paragraphStyleId1)

        Dim run1 As New Run()

        Dim runProperties1 As New RunProperties()
        ' Each script slot points at a major, or heading, font of the document theme instead of
        ' naming a font, so the face follows whatever theme the package carries.
        Dim runFonts1 As New RunFonts() With {.AsciiTheme = ThemeFontValues.MajorHighAnsi, .HighAnsiTheme = ThemeFontValues.MajorHighAnsi, .EastAsiaTheme = ThemeFontValues.MajorEastAsia, .ComplexScriptTheme = ThemeFontValues.MajorBidi}
        ' Sizes are in half-points, so 32 gives 16-point text. The complex-script size is set
        ' separately and kept equal, so complex-script text renders at the same size.
        Dim fontSize1 As New FontSize() With {.Val = "32"}
        Dim fontSizeComplexScript1 As New FontSizeComplexScript() With {.Val = "32"}

        runProperties1.Append(runFonts1)
        runProperties1.Append(fontSize1)
        runProperties1.Append(fontSizeComplexScript1)
        Dim text1 As New Text()
        ' This bracketed prompt is the text shown in an empty content control that uses this
        ' placeholder.
        text1.Text = "[Type the document title]"

        ' The schema requires run properties before the text and paragraph properties first in the
        ' paragraph, which is why these appends run in this order.
        run1.Append(runProperties1)
        run1.Append(text1)

        paragraph1.Append(paragraphProperties1)
        paragraph1.Append(run1)

        docPartBody1.Append(paragraph1)

        docPart1.Append(docPartProperties1)
        docPart1.Append(docPartBody1)

        docParts1.Append(docPart1)

        glossaryDocument1.Append(docParts1)

        ' Assigning the root makes this tree the part's content. Until this assignment, the
        ' elements above belong to no part.
        glossaryDocumentPart1.GlossaryDocument = glossaryDocument1
    End Sub


    ' Creates an FontTablePart instance and adds its children.
    Private Sub GenerateFontTablePartContent(ByVal fontTablePart1 As FontTablePart)
        Dim fonts1 As New Fonts()
        ' Only w14 is marked ignorable here, and its prefix is declared among the namespaces
        ' below.
        fonts1.MCAttributes = New MarkupCompatibilityAttributes() With {
            .Ignorable = "w14"
        }
        fonts1.AddNamespaceDeclaration("mc", "http://schemas.openxmlformats.org/markup-compatibility/2006")
        fonts1.AddNamespaceDeclaration("r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships")
        fonts1.AddNamespaceDeclaration("w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main")
        fonts1.AddNamespaceDeclaration("w14", "http://schemas.microsoft.com/office/word/2010/wordml")

        ' Each font entry records its PANOSE classification, character set, family, pitch and
        ' signature, in schema order, so a consumer that lacks the font can pick a close
        ' substitute. The hex strings are copied as given; the PANOSE value must stay twenty hex
        ' digits and each signature field eight.
        Dim font1 As New Font() With {.Name = "Calibri"}
        Dim panose1Number1 As New Panose1Number() With {.Val = "020F0502020204030204"}
        Dim fontCharSet1 As New FontCharSet() With {.Val = "00"}
        ' Swiss marks a sans-serif family and Variable pitch a proportional font. The Times New
        ' Roman and Cambria entries below use Roman, the serif family, instead.
        Dim fontFamily1 As New FontFamily() With {.Val = FontFamilyValues.Swiss}
        Dim pitch1 As New Pitch() With {.Val = FontPitchValues.Variable}
        Dim fontSignature1 As New FontSignature() With {.UnicodeSignature0 = "E10002FF", .UnicodeSignature1 = "4000ACFF", .UnicodeSignature2 = "00000009", .UnicodeSignature3 = "00000000", .CodePageSignature0 = "0000019F", .CodePageSignature1 = "00000000"}

        font1.Append(panose1Number1)
        font1.Append(fontCharSet1)
        font1.Append(fontFamily1)
        font1.Append(pitch1)
        font1.Append(fontSignature1)

        Dim font2 As New Font() With {.Name = "Times New Roman"}
        Dim panose1Number2 As New Panose1Number() With {.Val = "02020603050405020304"}
        Dim fontCharSet2 As New FontCharSet() With {.Val = "00"}
        Dim fontFamily2 As New FontFamily() With {.Val = FontFamilyValues.Roman}
        Dim pitch2 As New Pitch() With {.Val = FontPitchValues.Variable}
        Dim fontSignature2 As New FontSignature() With {.UnicodeSignature0 = "E0002AFF", .UnicodeSignature1 = "C0007841", .UnicodeSignature2 = "00000009", .UnicodeSignature3 = "00000000", .CodePageSignature0 = "000001FF", .CodePageSignature1 = "00000000"}

        font2.Append(panose1Number2)
        font2.Append(fontCharSet2)
        font2.Append(fontFamily2)
        font2.Append(pitch2)
        font2.Append(fontSignature2)

        ' Same structure as the entries above: only the name, classification, family and signature
        ' values differ.
        Dim font3 As New Font() With {.Name = "Tahoma"}
        Dim panose1Number3 As New Panose1Number() With {.Val = "020B0604030504040204"}
        Dim fontCharSet3 As New FontCharSet() With {.Val = "00"}
        Dim fontFamily3 As New FontFamily() With {.Val = FontFamilyValues.Swiss}
        Dim pitch3 As New Pitch() With {.Val = FontPitchValues.Variable}
        Dim fontSignature3 As New FontSignature() With {.UnicodeSignature0 = "E1002EFF", .UnicodeSignature1 = "C000605B", .UnicodeSignature2 = "00000029", .UnicodeSignature3 = "00000000", .CodePageSignature0 = "000101FF", .CodePageSignature1 = "00000000"}

        font3.Append(panose1Number3)
        font3.Append(fontCharSet3)
        font3.Append(fontFamily3)
        font3.Append(pitch3)
        font3.Append(fontSignature3)

        Dim font4 As New Font() With {.Name = "Cambria"}
        Dim panose1Number4 As New Panose1Number() With {.Val = "02040503050406030204"}
        Dim fontCharSet4 As New FontCharSet() With {.Val = "00"}
        Dim fontFamily4 As New FontFamily() With {.Val = FontFamilyValues.Roman}
        Dim pitch4 As New Pitch() With {.Val = FontPitchValues.Variable}
        Dim fontSignature4 As New FontSignature() With {.UnicodeSignature0 = "E00002FF", .UnicodeSignature1 = "400004FF", .UnicodeSignature2 = "00000000", .UnicodeSignature3 = "00000000", .CodePageSignature0 = "0000019F", .CodePageSignature1 = "00000000"}

        font4.Append(panose1Number4)
        font4.Append(fontCharSet4)
        font4.Append(fontFamily4)
        font4.Append(pitch4)
        font4.Append(fontSignature4)

        ' Text refers to fonts by name, so each Name set above must match the name used where the
        ' font is applied.
        fonts1.Append(font1)
        fonts1.Append(font2)
        fonts1.Append(font3)
        fonts1.Append(font4)

        ' Assigning the Fonts root makes this tree the part's content.
        fontTablePart1.Fonts = fonts1
    End Sub


    ' Creates an WebSettingsPart instance and adds its children.
    Private Sub GenerateWebSettingsPartContent(ByVal webSettingsPart1 As WebSettingsPart)
        Dim webSettings1 As New WebSettings()
        ' As in the font table, the only ignorable prefix is w14, and it is declared just below.
        webSettings1.MCAttributes = New MarkupCompatibilityAttributes() With {
            .Ignorable = "w14"
        }
        webSettings1.AddNamespaceDeclaration("mc", "http://schemas.openxmlformats.org/markup-compatibility/2006")
        webSettings1.AddNamespaceDeclaration("r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships")
        webSettings1.AddNamespaceDeclaration("w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main")
        webSettings1.AddNamespaceDeclaration("w14", "http://schemas.microsoft.com/office/word/2010/wordml")
        ' Both are on/off elements with no value, so their presence alone turns the setting on.
        ' Here that means optimizing output for browsers and allowing PNG images when the document
        ' is saved as a web page.
        Dim optimizeForBrowser1 As New OptimizeForBrowser()
        Dim allowPNG1 As New AllowPNG()

        webSettings1.Append(optimizeForBrowser1)
        webSettings1.Append(allowPNG1)

        ' Assigning the WebSettings root makes this tree the part's content.
        webSettingsPart1.WebSettings = webSettings1
    End Sub


End Class
