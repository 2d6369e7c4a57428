' Builds the complete styles part for a Word document as an in-memory Open XML tree and attaches
' it to the StyleDefinitionsPart the caller passes in. The single method sets up document-wide
' defaults first, then the latent-style table, then fourteen concrete style definitions, and
' appends these to the Styles root in the order the WordprocessingML schema expects. Several
' styles point at each other by style ID through BasedOn and LinkedStyle, so the IDs are a shared
' contract inside the method. The part has no content until the final assignment, which replaces
' any Styles root the part already held.
#Region "Imports"
Imports System.Text
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Office2010.ExcelAc
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Validation
Imports DocumentFormat.OpenXml.VariantTypes
Imports DocumentFormat.OpenXml.Wordprocessing
Imports DocumentFormat.OpenXml.Drawing.Wordprocessing
Imports DW = DocumentFormat.OpenXml.Drawing.Wordprocessing
Imports System.Xml
Imports System.Linq
Imports System.Collections.Generic
Imports D = DocumentFormat.OpenXml.Drawing
Imports DVML = DocumentFormat.OpenXml.Vml

Imports System.Drawing.Drawing2D


Imports DSO = DocumentFormat.OpenXml
Imports System.ComponentModel
Imports DPO = DocumentFormat.OpenXml.Presentation
Imports OfficeAutomationLibrary
Imports OfficeOLEnativeLibrary

#End Region

Partial Public Class ResponseSummaryReportManager
    Implements INotifyPropertyChanged

#Region "Create word document using Open XML SDK 2.0 -API "


    'Generates StyleDefinitionsPart2 content.
    Private Sub GenerateStyleDefinitionsPartContent(ByVal styleDefinitionsPart2 As StyleDefinitionsPart)
        ' The Styles element is the root of the styles part. Its mc:Ignorable attribute lists the
        ' w14 prefix, which tells a consumer that does not understand the 2010 Word extensions to
        ' skip them instead of rejecting the file. The attribute only names a prefix, so it is
        ' valid only while that prefix is also declared on the same element.
        Dim styles1 As New Styles() With {.MCAttributes = New DSO.MarkupCompatibilityAttributes() With {.Ignorable = "w14"}}
        ' Namespace declarations are added to the root so that any descendant using these prefixes
        ' serialises without repeating the declaration. The mc prefix is needed because the
        ' Ignorable attribute on this element lives in the markup-compatibility namespace.
        styles1.AddNamespaceDeclaration("mc", "http://schemas.openxmlformats.org/markup-compatibility/2006")
        styles1.AddNamespaceDeclaration("r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships")
        styles1.AddNamespaceDeclaration("w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main")
        ' This declaration must stay as long as Ignorable names "w14"; a consumer resolving the
        ' ignorable list against undeclared prefixes treats the document as malformed.
        styles1.AddNamespaceDeclaration("w14", "http://schemas.microsoft.com/office/word/2010/wordml")
        ' Document defaults are the bottom layer of the style hierarchy. Any run or paragraph
        ' property that no style or direct formatting sets falls back to the values built here, so
        ' changing them shifts the look of every style below that does not override them,
        ' including Normal, which sets nothing itself.
        Dim docDefaults1 As New DocDefaults()
        Dim runPropertiesDefault1 As New RunPropertiesDefault()
        Dim runPropertiesBaseStyle1 As New RunPropertiesBaseStyle()
        ' Fonts are given as theme references rather than font names. Latin, high-ANSI and East
        ' Asian text resolve to the theme's minor font and complex-script text to the theme's
        ' minor bidirectional font, so the actual face comes from the package's theme font scheme,
        ' not from this part.
        Dim runFonts1 As New RunFonts() With {.AsciiTheme = New DSO.EnumValue(Of ThemeFontValues)(ThemeFontValues.MinorHighAnsi), .HighAnsiTheme = New DSO.EnumValue(Of ThemeFontValues)(ThemeFontValues.MinorHighAnsi), .EastAsiaTheme = New DSO.EnumValue(Of ThemeFontValues)(ThemeFontValues.MinorHighAnsi), .ComplexScriptTheme = New DSO.EnumValue(Of ThemeFontValues)(ThemeFontValues.MinorBidi)}
        ' Font sizes in WordprocessingML are half-points, so "22" means 11 pt. The complex-script
        ' size on the next line is kept equal so right-to-left and complex-script text render at
        ' the same size as Latin text.
        Dim fontSize1 As New FontSize() With {.Val = "22"}
        Dim fontSizeComplexScript1 As New FontSizeComplexScript() With {.Val = "22"}
        ' Sets the proofing languages for the three script classes: en-US for Latin and East Asian
        ' text, ar-SA for bidirectional text. These affect spelling, hyphenation and similar
        ' language-dependent behaviour, not the font size or face.
        Dim languages1 As New Languages() With {.Val = "en-US", .EastAsia = "en-US", .Bidi = "ar-SA"}
        ' Children of a run-properties element have a fixed schema order (fonts, then size, then
        ' complex-script size, then language), so the appends here follow that sequence;
        ' reordering them yields a document the SDK validator reports as invalid.
        runPropertiesBaseStyle1.Append(New OpenXmlElement() {runFonts1})
        runPropertiesBaseStyle1.Append(New OpenXmlElement() {fontSize1})
        runPropertiesBaseStyle1.Append(New OpenXmlElement() {fontSizeComplexScript1})
        runPropertiesBaseStyle1.Append(New OpenXmlElement() {languages1})
        ' The base run properties are wrapped in a RunPropertiesDefault container; the docDefaults
        ' element accepts run properties only through this wrapper, not directly.
        runPropertiesDefault1.Append(New OpenXmlElement() {runPropertiesBaseStyle1})
        Dim paragraphPropertiesDefault1 As New ParagraphPropertiesDefault()
        Dim paragraphPropertiesBaseStyle1 As New ParagraphPropertiesBaseStyle()
        ' Spacing values are in twentieths of a point. After = "200" adds 10 pt below each
        ' paragraph. With LineRule Auto the Line value is measured in 240ths of a line, so "276"
        ' gives 276 / 240 = 1.15 line spacing. Several styles below override this with After "0"
        ' and Line "240" (single spacing).
        Dim spacingBetweenLines2 As New SpacingBetweenLines() With {.After = "200", .Line = "276", .LineRule = LineSpacingRuleValues.Auto}
        paragraphPropertiesBaseStyle1.Append(New OpenXmlElement() {spacingBetweenLines2})
        paragraphPropertiesDefault1.Append(New OpenXmlElement() {paragraphPropertiesBaseStyle1})
        ' Inside docDefaults the run-property default must precede the paragraph-property default,
        ' so these two appends must stay in this order.
        docDefaults1.Append(New OpenXmlElement() {runPropertiesDefault1})
        docDefaults1.Append(New OpenXmlElement() {paragraphPropertiesDefault1})
        ' Latent styles describe built-in styles the consuming application knows but that are not
        ' defined in this part. The Default attributes apply to every built-in style without an
        ' exception entry: unlocked, UI priority 99, hidden from the gallery until first used, and
        ' not a quick style. Count is a plain attribute value; it is not derived from the 137
        ' exception entries appended below, and editing that list does not change it.
        Dim latentStyles1 As New LatentStyles() With {.DefaultLockedState = False, .DefaultUiPriority = 99, .DefaultSemiHidden = True, .DefaultUnhideWhenUsed = True, .DefaultPrimaryStyle = False, .Count = 267}
        ' Each exception overrides the latent defaults for one built-in style, matched by its
        ' display name. Normal gets priority 0 and is shown immediately and in the quick-style
        ' gallery because SemiHidden and UnhideWhenUsed are set to False and PrimaryStyle to True.
        Dim latentStyleExceptionInfo1 As New LatentStyleExceptionInfo() With {.Name = "Normal", .UiPriority = 0, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
        ' Heading 1 overrides both visibility flags, while headings 2 through 9 on the following
        ' lines set only priority and PrimaryStyle, so they keep the latent defaults of
        ' semi-hidden and unhide-when-used; they appear in the gallery only after first use.
        Dim latentStyleExceptionInfo2 As New LatentStyleExceptionInfo() With {.Name = "heading 1", .UiPriority = 9, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
        Dim latentStyleExceptionInfo3 As New LatentStyleExceptionInfo() With {.Name = "heading 2", .UiPriority = 9, .PrimaryStyle = True}
        Dim latentStyleExceptionInfo4 As New LatentStyleExceptionInfo() With {.Name = "heading 3", .UiPriority = 9, .PrimaryStyle = True}
        Dim latentStyleExceptionInfo5 As New LatentStyleExceptionInfo() With {.Name = "heading 4", .UiPriority = 9, .PrimaryStyle = True}
        Dim latentStyleExceptionInfo6 As New LatentStyleExceptionInfo() With {.Name = "heading 5", .UiPriority = 9, .PrimaryStyle = True}
        Dim latentStyleExceptionInfo7 As New LatentStyleExceptionInfo() With {.Name = "heading 6", .UiPriority = 9, .PrimaryStyle = True}
        Dim latentStyleExceptionInfo8 As New LatentStyleExceptionInfo() With {.Name = "heading 7", .UiPriority = 9, .PrimaryStyle = True}
        Dim latentStyleExceptionInfo9 As New LatentStyleExceptionInfo() With {.Name = "heading 8", .UiPriority = 9, .PrimaryStyle = True}
        Dim latentStyleExceptionInfo10 As New LatentStyleExceptionInfo() With {.Name = "heading 9", .UiPriority = 9, .PrimaryStyle = True}
        ' The nine table-of-contents entry styles set only UiPriority 39, so they inherit hidden,
        ' unhide-when-used and non-primary from the latent defaults.
        Dim latentStyleExceptionInfo11 As New LatentStyleExceptionInfo() With {.Name = "toc 1", .UiPriority = 39}
        Dim latentStyleExceptionInfo12 As New LatentStyleExceptionInfo() With {.Name = "toc 2", .UiPriority = 39}
        Dim latentStyleExceptionInfo13 As New LatentStyleExceptionInfo() With {.Name = "toc 3", .UiPriority = 39}
        Dim latentStyleExceptionInfo14 As New LatentStyleExceptionInfo() With {.Name = "toc 4", .UiPriority = 39}
        Dim latentStyleExceptionInfo15 As New LatentStyleExceptionInfo() With {.Name = "toc 5", .UiPriority = 39}
        Dim latentStyleExceptionInfo16 As New LatentStyleExceptionInfo() With {.Name = "toc 6", .UiPriority = 39}
        Dim latentStyleExceptionInfo17 As New LatentStyleExceptionInfo() With {.Name = "toc 7", .UiPriority = 39}
        Dim latentStyleExceptionInfo18 As New LatentStyleExceptionInfo() With {.Name = "toc 8", .UiPriority = 39}
        Dim latentStyleExceptionInfo19 As New LatentStyleExceptionInfo() With {.Name = "toc 9", .UiPriority = 39}
        ' Caption keeps the default hidden flags but is marked primary. Its priority of 35 matches
        ' the UIPriority given to the concrete Caption style defined later, so both descriptions
        ' agree on where it sorts.
        Dim latentStyleExceptionInfo20 As New LatentStyleExceptionInfo() With {.Name = "caption", .UiPriority = 35, .PrimaryStyle = True}
        Dim latentStyleExceptionInfo21 As New LatentStyleExceptionInfo() With {.Name = "Title", .UiPriority = 10, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
        ' Default Paragraph Font gets priority 1 here, matching the UIPriority of the concrete
        ' DefaultParagraphFont character style built further down.
        Dim latentStyleExceptionInfo22 As New LatentStyleExceptionInfo() With {.Name = "Default Paragraph Font", .UiPriority = 1}
        Dim latentStyleExceptionInfo23 As New LatentStyleExceptionInfo() With {.Name = "Subtitle", .UiPriority = 11, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
        Dim latentStyleExceptionInfo24 As New LatentStyleExceptionInfo() With {.Name = "Strong", .UiPriority = 22, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
        Dim latentStyleExceptionInfo25 As New LatentStyleExceptionInfo() With {.Name = "Emphasis", .UiPriority = 20, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
        ' Table Grid is made visible with priority 59; the concrete TableGrid style defined later
        ' uses the same priority value, so the two entries stay consistent.
        Dim latentStyleExceptionInfo26 As New LatentStyleExceptionInfo() With {.Name = "Table Grid", .UiPriority = 59, .SemiHidden = False, .UnhideWhenUsed = False}
        ' Placeholder Text and, further down, Revision set no UiPriority, so they take the default
        ' 99. They override only UnhideWhenUsed to False while SemiHidden stays at its default
        ' True, which keeps them hidden even after use.
        Dim latentStyleExceptionInfo27 As New LatentStyleExceptionInfo() With {.Name = "Placeholder Text", .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo28 As New LatentStyleExceptionInfo() With {.Name = "No Spacing", .UiPriority = 1, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
        ' The table-look styles from here on follow a fixed pattern: each family (Light Shading,
        ' Light List, Light Grid, the Medium variants, Dark List, and the Colorful variants) gets
        ' a priority from 60 to 73 in sequence, and each is made visible by clearing both hidden
        ' flags.
        Dim latentStyleExceptionInfo29 As New LatentStyleExceptionInfo() With {.Name = "Light Shading", .UiPriority = 60, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo30 As New LatentStyleExceptionInfo() With {.Name = "Light List", .UiPriority = 61, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo31 As New LatentStyleExceptionInfo() With {.Name = "Light Grid", .UiPriority = 62, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo32 As New LatentStyleExceptionInfo() With {.Name = "Medium Shading 1", .UiPriority = 63, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo33 As New LatentStyleExceptionInfo() With {.Name = "Medium Shading 2", .UiPriority = 64, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo34 As New LatentStyleExceptionInfo() With {.Name = "Medium List 1", .UiPriority = 65, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo35 As New LatentStyleExceptionInfo() With {.Name = "Medium List 2", .UiPriority = 66, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo36 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 1", .UiPriority = 67, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo37 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 2", .UiPriority = 68, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo38 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 3", .UiPriority = 69, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo39 As New LatentStyleExceptionInfo() With {.Name = "Dark List", .UiPriority = 70, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo40 As New LatentStyleExceptionInfo() With {.Name = "Colorful Shading", .UiPriority = 71, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo41 As New LatentStyleExceptionInfo() With {.Name = "Colorful List", .UiPriority = 72, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo42 As New LatentStyleExceptionInfo() With {.Name = "Colorful Grid", .UiPriority = 73, .SemiHidden = False, .UnhideWhenUsed = False}
        ' The same fourteen families repeat for Accent 1 through Accent 6 with the same priorities
        ' 60 to 73, so a style's priority depends only on its family, not on its accent number.
        ' For example, "Light Grid Accent 3" and "Light Grid" both carry 62.
        Dim latentStyleExceptionInfo43 As New LatentStyleExceptionInfo() With {.Name = "Light Shading Accent 1", .UiPriority = 60, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo44 As New LatentStyleExceptionInfo() With {.Name = "Light List Accent 1", .UiPriority = 61, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo45 As New LatentStyleExceptionInfo() With {.Name = "Light Grid Accent 1", .UiPriority = 62, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo46 As New LatentStyleExceptionInfo() With {.Name = "Medium Shading 1 Accent 1", .UiPriority = 63, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo47 As New LatentStyleExceptionInfo() With {.Name = "Medium Shading 2 Accent 1", .UiPriority = 64, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo48 As New LatentStyleExceptionInfo() With {.Name = "Medium List 1 Accent 1", .UiPriority = 65, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo49 As New LatentStyleExceptionInfo() With {.Name = "Revision", .UnhideWhenUsed = False}
        ' List Paragraph, Quote and Intense Quote are inserted between the Accent 1 table looks.
        ' Order of exception entries does not change their meaning, since each is matched by name;
        ' Intense Quote's priority 30 matches the concrete IntenseQuote style defined later.
        Dim latentStyleExceptionInfo50 As New LatentStyleExceptionInfo() With {.Name = "List Paragraph", .UiPriority = 34, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
        Dim latentStyleExceptionInfo51 As New LatentStyleExceptionInfo() With {.Name = "Quote", .UiPriority = 29, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
        Dim latentStyleExceptionInfo52 As New LatentStyleExceptionInfo() With {.Name = "Intense Quote", .UiPriority = 30, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
        Dim latentStyleExceptionInfo53 As New LatentStyleExceptionInfo() With {.Name = "Medium List 2 Accent 1", .UiPriority = 66, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo54 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 1 Accent 1", .UiPriority = 67, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo55 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 2 Accent 1", .UiPriority = 68, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo56 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 3 Accent 1", .UiPriority = 69, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo57 As New LatentStyleExceptionInfo() With {.Name = "Dark List Accent 1", .UiPriority = 70, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo58 As New LatentStyleExceptionInfo() With {.Name = "Colorful Shading Accent 1", .UiPriority = 71, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo59 As New LatentStyleExceptionInfo() With {.Name = "Colorful List Accent 1", .UiPriority = 72, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo60 As New LatentStyleExceptionInfo() With {.Name = "Colorful Grid Accent 1", .UiPriority = 73, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo61 As New LatentStyleExceptionInfo() With {.Name = "Light Shading Accent 2", .UiPriority = 60, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo62 As New LatentStyleExceptionInfo() With {.Name = "Light List Accent 2", .UiPriority = 61, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo63 As New LatentStyleExceptionInfo() With {.Name = "Light Grid Accent 2", .UiPriority = 62, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo64 As New LatentStyleExceptionInfo() With {.Name = "Medium Shading 1 Accent 2", .UiPriority = 63, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo65 As New LatentStyleExceptionInfo() With {.Name = "Medium Shading 2 Accent 2", .UiPriority = 64, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo66 As New LatentStyleExceptionInfo() With {.Name = "Medium List 1 Accent 2", .UiPriority = 65, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo67 As New LatentStyleExceptionInfo() With {.Name = "Medium List 2 Accent 2", .UiPriority = 66, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo68 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 1 Accent 2", .UiPriority = 67, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo69 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 2 Accent 2", .UiPriority = 68, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo70 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 3 Accent 2", .UiPriority = 69, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo71 As New LatentStyleExceptionInfo() With {.Name = "Dark List Accent 2", .UiPriority = 70, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo72 As New LatentStyleExceptionInfo() With {.Name = "Colorful Shading Accent 2", .UiPriority = 71, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo73 As New LatentStyleExceptionInfo() With {.Name = "Colorful List Accent 2", .UiPriority = 72, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo74 As New LatentStyleExceptionInfo() With {.Name = "Colorful Grid Accent 2", .UiPriority = 73, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo75 As New LatentStyleExceptionInfo() With {.Name = "Light Shading Accent 3", .UiPriority = 60, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo76 As New LatentStyleExceptionInfo() With {.Name = "Light List Accent 3", .UiPriority = 61, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo77 As New LatentStyleExceptionInfo() With {.Name = "Light Grid Accent 3", .UiPriority = 62, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo78 As New LatentStyleExceptionInfo() With {.Name = "Medium Shading 1 Accent 3", .UiPriority = 63, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo79 As New LatentStyleExceptionInfo() With {.Name = "Medium Shading 2 Accent 3", .UiPriority = 64, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo80 As New LatentStyleExceptionInfo() With {.Name = "Medium List 1 Accent 3", .UiPriority = 65, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo81 As New LatentStyleExceptionInfo() With {.Name = "Medium List 2 Accent 3", .UiPriority = 66, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo82 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 1 Accent 3", .UiPriority = 67, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo83 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 2 Accent 3", .UiPriority = 68, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo84 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 3 Accent 3", .UiPriority = 69, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo85 As New LatentStyleExceptionInfo() With {.Name = "Dark List Accent 3", .UiPriority = 70, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo86 As New LatentStyleExceptionInfo() With {.Name = "Colorful Shading Accent 3", .UiPriority = 71, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo87 As New LatentStyleExceptionInfo() With {.Name = "Colorful List Accent 3", .UiPriority = 72, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo88 As New LatentStyleExceptionInfo() With {.Name = "Colorful Grid Accent 3", .UiPriority = 73, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo89 As New LatentStyleExceptionInfo() With {.Name = "Light Shading Accent 4", .UiPriority = 60, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo90 As New LatentStyleExceptionInfo() With {.Name = "Light List Accent 4", .UiPriority = 61, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo91 As New LatentStyleExceptionInfo() With {.Name = "Light Grid Accent 4", .UiPriority = 62, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo92 As New LatentStyleExceptionInfo() With {.Name = "Medium Shading 1 Accent 4", .UiPriority = 63, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo93 As New LatentStyleExceptionInfo() With {.Name = "Medium Shading 2 Accent 4", .UiPriority = 64, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo94 As New LatentStyleExceptionInfo() With {.Name = "Medium List 1 Accent 4", .UiPriority = 65, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo95 As New LatentStyleExceptionInfo() With {.Name = "Medium List 2 Accent 4", .UiPriority = 66, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo96 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 1 Accent 4", .UiPriority = 67, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo97 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 2 Accent 4", .UiPriority = 68, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo98 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 3 Accent 4", .UiPriority = 69, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo99 As New LatentStyleExceptionInfo() With {.Name = "Dark List Accent 4", .UiPriority = 70, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo100 As New LatentStyleExceptionInfo() With {.Name = "Colorful Shading Accent 4", .UiPriority = 71, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo101 As New LatentStyleExceptionInfo() With {.Name = "Colorful List Accent 4", .UiPriority = 72, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo102 As New LatentStyleExceptionInfo() With {.Name = "Colorful Grid Accent 4", .UiPriority = 73, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo103 As New LatentStyleExceptionInfo() With {.Name = "Light Shading Accent 5", .UiPriority = 60, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo104 As New LatentStyleExceptionInfo() With {.Name = "Light List Accent 5", .UiPriority = 61, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo105 As New LatentStyleExceptionInfo() With {.Name = "Light Grid Accent 5", .UiPriority = 62, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo106 As New LatentStyleExceptionInfo() With {.Name = "Medium Shading 1 Accent 5", .UiPriority = 63, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo107 As New LatentStyleExceptionInfo() With {.Name = "Medium Shading 2 Accent 5", .UiPriority = 64, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo108 As New LatentStyleExceptionInfo() With {.Name = "Medium List 1 Accent 5", .UiPriority = 65, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo109 As New LatentStyleExceptionInfo() With {.Name = "Medium List 2 Accent 5", .UiPriority = 66, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo110 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 1 Accent 5", .UiPriority = 67, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo111 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 2 Accent 5", .UiPriority = 68, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo112 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 3 Accent 5", .UiPriority = 69, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo113 As New LatentStyleExceptionInfo() With {.Name = "Dark List Accent 5", .UiPriority = 70, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo114 As New LatentStyleExceptionInfo() With {.Name = "Colorful Shading Accent 5", .UiPriority = 71, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo115 As New LatentStyleExceptionInfo() With {.Name = "Colorful List Accent 5", .UiPriority = 72, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo116 As New LatentStyleExceptionInfo() With {.Name = "Colorful Grid Accent 5", .UiPriority = 73, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo117 As New LatentStyleExceptionInfo() With {.Name = "Light Shading Accent 6", .UiPriority = 60, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo118 As New LatentStyleExceptionInfo() With {.Name = "Light List Accent 6", .UiPriority = 61, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo119 As New LatentStyleExceptionInfo() With {.Name = "Light Grid Accent 6", .UiPriority = 62, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo120 As New LatentStyleExceptionInfo() With {.Name = "Medium Shading 1 Accent 6", .UiPriority = 63, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo121 As New LatentStyleExceptionInfo() With {.Name = "Medium Shading 2 Accent 6", .UiPriority = 64, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo122 As New LatentStyleExceptionInfo() With {.Name = "Medium List 1 Accent 6", .UiPriority = 65, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo123 As New LatentStyleExceptionInfo() With {.Name = "Medium List 2 Accent 6", .UiPriority = 66, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo124 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 1 Accent 6", .UiPriority = 67, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo125 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 2 Accent 6", .UiPriority = 68, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo126 As New LatentStyleExceptionInfo() With {.Name = "Medium Grid 3 Accent 6", .UiPriority = 69, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo127 As New LatentStyleExceptionInfo() With {.Name = "Dark List Accent 6", .UiPriority = 70, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo128 As New LatentStyleExceptionInfo() With {.Name = "Colorful Shading Accent 6", .UiPriority = 71, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo129 As New LatentStyleExceptionInfo() With {.Name = "Colorful List Accent 6", .UiPriority = 72, .SemiHidden = False, .UnhideWhenUsed = False}
        Dim latentStyleExceptionInfo130 As New LatentStyleExceptionInfo() With {.Name = "Colorful Grid Accent 6", .UiPriority = 73, .SemiHidden = False, .UnhideWhenUsed = False}
        ' The emphasis and reference character styles and Book Title are visible primary styles
        ' with priorities 19 through 33; unlike the table looks, their priorities do not form a
        ' single run.
        Dim latentStyleExceptionInfo131 As New LatentStyleExceptionInfo() With {.Name = "Subtle Emphasis", .UiPriority = 19, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
        Dim latentStyleExceptionInfo132 As New LatentStyleExceptionInfo() With {.Name = "Intense Emphasis", .UiPriority = 21, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
        Dim latentStyleExceptionInfo133 As New LatentStyleExceptionInfo() With {.Name = "Subtle Reference", .UiPriority = 31, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
        Dim latentStyleExceptionInfo134 As New LatentStyleExceptionInfo() With {.Name = "Intense Reference", .UiPriority = 32, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
        Dim latentStyleExceptionInfo135 As New LatentStyleExceptionInfo() With {.Name = "Book Title", .UiPriority = 33, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
        ' Bibliography keeps every default except priority. TOC Heading keeps the hidden flags but
        ' is marked primary with the same priority 39 as the toc entry styles.
        Dim latentStyleExceptionInfo136 As New LatentStyleExceptionInfo() With {.Name = "Bibliography", .UiPriority = 37}
        Dim latentStyleExceptionInfo137 As New LatentStyleExceptionInfo() With {.Name = "TOC Heading", .UiPriority = 39, .PrimaryStyle = True}
        ' Each exception is appended exactly once. An Open XML element that already has a parent
        ' cannot be appended a second time, so reusing one of these variables in two places throws
        ' rather than duplicating it. Append order determines serialized order, which is why the
        ' XML lists entries in the numeric order of the variables.
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo1})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo2})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo3})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo4})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo5})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo6})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo7})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo8})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo9})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo10})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo11})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo12})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo13})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo14})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo15})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo16})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo17})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo18})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo19})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo20})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo21})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo22})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo23})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo24})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo25})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo26})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo27})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo28})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo29})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo30})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo31})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo32})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo33})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo34})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo35})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo36})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo37})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo38})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo39})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo40})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo41})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo42})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo43})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo44})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo45})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo46})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo47})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo48})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo49})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo50})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo51})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo52})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo53})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo54})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo55})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo56})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo57})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo58})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo59})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo60})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo61})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo62})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo63})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo64})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo65})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo66})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo67})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo68})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo69})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo70})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo71})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo72})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo73})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo74})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo75})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo76})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo77})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo78})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo79})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo80})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo81})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo82})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo83})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo84})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo85})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo86})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo87})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo88})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo89})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo90})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo91})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo92})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo93})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo94})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo95})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo96})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo97})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo98})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo99})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo100})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo101})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo102})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo103})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo104})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo105})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo106})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo107})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo108})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo109})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo110})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo111})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo112})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo113})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo114})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo115})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo116})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo117})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo118})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo119})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo120})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo121})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo122})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo123})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo124})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo125})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo126})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo127})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo128})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo129})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo130})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo131})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo132})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo133})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo134})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo135})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo136})
        latentStyles1.Append(New OpenXmlElement() {latentStyleExceptionInfo137})
        ' Normal is the default paragraph style; only one style per type may carry Default = True.
        ' It has no paragraph or run properties of its own, so every Normal paragraph takes its
        ' font, size, language and spacing straight from the document defaults built above.
        Dim style1 As New Style() With {.Type = StyleValues.Paragraph, .StyleId = "Normal", .[Default] = True}
        Dim styleName1 As New StyleName() With {.Val = "Normal"}
        ' PrimaryStyle serialises as the qFormat marker, which places the style in the quick-style
        ' gallery; it has no value and its presence alone sets the flag.
        Dim primaryStyle1 As New PrimaryStyle()
        style1.Append(New OpenXmlElement() {styleName1})
        style1.Append(New OpenXmlElement() {primaryStyle1})
        ' The default character style is the base that every character style here inherits from
        ' through BasedOn. Its StyleId "DefaultParagraphFont" is the value those BasedOn elements
        ' reference, not its display name, so renaming the ID breaks each linked character style
        ' below.
        Dim style2 As New Style() With {.Type = StyleValues.Character, .StyleId = "DefaultParagraphFont", .[Default] = True}
        Dim styleName2 As New StyleName() With {.Val = "Default Paragraph Font"}
        ' UIPriority 1 matches the latent exception for this style. SemiHidden plus UnhideWhenUsed
        ' hide it until a run uses it.
        Dim uIPriority1 As New UIPriority() With {.Val = 1}
        Dim semiHidden1 As New SemiHidden()
        Dim unhideWhenUsed1 As New UnhideWhenUsed()
        style2.Append(New OpenXmlElement() {styleName2})
        style2.Append(New OpenXmlElement() {uIPriority1})
        style2.Append(New OpenXmlElement() {semiHidden1})
        style2.Append(New OpenXmlElement() {unhideWhenUsed1})
        ' The default table style is the base that TableGrid derives from. Its StyleId
        ' "TableNormal" is what BasedOn references; the display name "Normal Table" plays no part
        ' in lookups.
        Dim style3 As New Style() With {.Type = StyleValues.Table, .StyleId = "TableNormal", .[Default] = True}
        Dim styleName3 As New StyleName() With {.Val = "Normal Table"}
        Dim uIPriority2 As New UIPriority() With {.Val = 99}
        Dim semiHidden2 As New SemiHidden()
        Dim unhideWhenUsed2 As New UnhideWhenUsed()
        Dim styleTableProperties1 As New StyleTableProperties()
        ' Table widths of type Dxa are in twentieths of a point. A left indent of 0 keeps the
        ' table edge flush with the text margin.
        Dim tableIndentation1 As New TableIndentation() With {.Width = 0, .Type = TableWidthUnitValues.Dxa}
        Dim tableCellMarginDefault1 As New TableCellMarginDefault()
        ' Default cell margins: top and bottom 0, left and right 108 dxa, i.e. 108 / 20 = 5.4 pt
        ' of padding each side. Top and bottom use the TopMargin/BottomMargin classes with a
        ' string width, while left and right use TableCellLeftMargin/TableCellRightMargin with a
        ' Short width and a different unit enum; these are distinct SDK element types, so the
        ' differing Width types are required by the classes.
        Dim topMargin1 As New TopMargin() With {.Width = "0", .Type = TableWidthUnitValues.Dxa}
        Dim tableCellLeftMargin1 As New TableCellLeftMargin() With {.Width = CType(108, Short), .Type = TableWidthValues.Dxa}
        Dim bottomMargin1 As New BottomMargin() With {.Width = "0", .Type = TableWidthUnitValues.Dxa}
        Dim tableCellRightMargin1 As New TableCellRightMargin() With {.Width = CType(108, Short), .Type = TableWidthValues.Dxa}
        ' Margins are appended in schema order top, left, bottom, right; the validator rejects
        ' other orders.
        tableCellMarginDefault1.Append(New OpenXmlElement() {topMargin1})
        tableCellMarginDefault1.Append(New OpenXmlElement() {tableCellLeftMargin1})
        tableCellMarginDefault1.Append(New OpenXmlElement() {bottomMargin1})
        tableCellMarginDefault1.Append(New OpenXmlElement() {tableCellRightMargin1})
        styleTableProperties1.Append(New OpenXmlElement() {tableIndentation1})
        styleTableProperties1.Append(New OpenXmlElement() {tableCellMarginDefault1})
        style3.Append(New OpenXmlElement() {styleName3})
        style3.Append(New OpenXmlElement() {uIPriority2})
        style3.Append(New OpenXmlElement() {semiHidden2})
        style3.Append(New OpenXmlElement() {unhideWhenUsed2})
        style3.Append(New OpenXmlElement() {styleTableProperties1})
        ' The default numbering style "NoList" carries only a name and visibility flags; it
        ' defines no numbering of its own.
        Dim style4 As New Style() With {.Type = StyleValues.Numbering, .StyleId = "NoList", .[Default] = True}
        Dim styleName4 As New StyleName() With {.Val = "No List"}
        Dim uIPriority3 As New UIPriority() With {.Val = 99}
        Dim semiHidden3 As New SemiHidden()
        Dim unhideWhenUsed3 As New UnhideWhenUsed()
        style4.Append(New OpenXmlElement() {styleName4})
        style4.Append(New OpenXmlElement() {uIPriority3})
        style4.Append(New OpenXmlElement() {semiHidden3})
        style4.Append(New OpenXmlElement() {unhideWhenUsed3})
        ' BalloonText is a paragraph style derived from Normal and linked to the character style
        ' BalloonTextChar. The link is by StyleId and is declared on both sides: this style names
        ' "BalloonTextChar" and that style names "BalloonText". Changing one ID without the other
        ' leaves a link that points nowhere.
        Dim style5 As New Style() With {.Type = StyleValues.Paragraph, .StyleId = "BalloonText"}
        Dim styleName5 As New StyleName() With {.Val = "Balloon Text"}
        Dim basedOn1 As New BasedOn() With {.Val = "Normal"}
        Dim linkedStyle1 As New LinkedStyle() With {.Val = "BalloonTextChar"}
        Dim uIPriority4 As New UIPriority() With {.Val = 99}
        Dim semiHidden4 As New SemiHidden()
        Dim unhideWhenUsed4 As New UnhideWhenUsed()
        ' Rsid is a revision-save identifier, a hex value consumers use to group edits by editing
        ' session; it does not influence formatting and can be changed without visual effect.
        Dim rsid1 As New Rsid() With {.Val = "00A830FB"}
        Dim styleParagraphProperties1 As New StyleParagraphProperties()
        ' After "0" and Line "240" with Auto replace the document default of 10 pt after and 1.15
        ' spacing with no space after and exactly single spacing (240 / 240 = 1.0).
        Dim spacingBetweenLines3 As New SpacingBetweenLines() With {.After = "0", .Line = "240", .LineRule = LineSpacingRuleValues.Auto}
        styleParagraphProperties1.Append(New OpenXmlElement() {spacingBetweenLines3})
        Dim styleRunProperties1 As New StyleRunProperties()
        ' Naming the font explicitly for the Latin, high-ANSI and complex-script slots overrides
        ' the theme font references from the document defaults. The East Asian slot is not set
        ' here, so East Asian text keeps the theme font. Size 16 half-points is 8 pt.
        Dim runFonts2 As New RunFonts() With {.Ascii = "Tahoma", .HighAnsi = "Tahoma", .ComplexScript = "Tahoma"}
        Dim fontSize2 As New FontSize() With {.Val = "16"}
        Dim fontSizeComplexScript2 As New FontSizeComplexScript() With {.Val = "16"}
        styleRunProperties1.Append(New OpenXmlElement() {runFonts2})
        styleRunProperties1.Append(New OpenXmlElement() {fontSize2})
        styleRunProperties1.Append(New OpenXmlElement() {fontSizeComplexScript2})
        ' Child order inside a style is fixed by the schema: name, basedOn, next, link,
        ' uiPriority, semiHidden, unhideWhenUsed, qFormat, rsid, then pPr, rPr and tblPr. Each
        ' style in this method appends its children in that order.
        style5.Append(New OpenXmlElement() {styleName5})
        style5.Append(New OpenXmlElement() {basedOn1})
        style5.Append(New OpenXmlElement() {linkedStyle1})
        style5.Append(New OpenXmlElement() {uIPriority4})
        style5.Append(New OpenXmlElement() {semiHidden4})
        style5.Append(New OpenXmlElement() {unhideWhenUsed4})
        style5.Append(New OpenXmlElement() {rsid1})
        style5.Append(New OpenXmlElement() {styleParagraphProperties1})
        style5.Append(New OpenXmlElement() {styleRunProperties1})
        ' BalloonTextChar is the character-style half of the linked pair. CustomStyle marks it as
        ' user-defined rather than built-in. Its run properties duplicate those of BalloonText so
        ' that text formatted with either half of the pair looks the same. It sets SemiHidden
        ' without UnhideWhenUsed, so it stays hidden even after use.
        Dim style6 As New Style() With {.Type = StyleValues.Character, .StyleId = "BalloonTextChar", .CustomStyle = True}
        Dim styleName6 As New StyleName() With {.Val = "Balloon Text Char"}
        Dim basedOn2 As New BasedOn() With {.Val = "DefaultParagraphFont"}
        Dim linkedStyle2 As New LinkedStyle() With {.Val = "BalloonText"}
        Dim uIPriority5 As New UIPriority() With {.Val = 99}
        Dim semiHidden5 As New SemiHidden()
        Dim rsid2 As New Rsid() With {.Val = "00A830FB"}
        Dim styleRunProperties2 As New StyleRunProperties()
        Dim runFonts3 As New RunFonts() With {.Ascii = "Tahoma", .HighAnsi = "Tahoma", .ComplexScript = "Tahoma"}
        Dim fontSize3 As New FontSize() With {.Val = "16"}
        Dim fontSizeComplexScript3 As New FontSizeComplexScript() With {.Val = "16"}
        styleRunProperties2.Append(New OpenXmlElement() {runFonts3})
        styleRunProperties2.Append(New OpenXmlElement() {fontSize3})
        styleRunProperties2.Append(New OpenXmlElement() {fontSizeComplexScript3})
        style6.Append(New OpenXmlElement() {styleName6})
        style6.Append(New OpenXmlElement() {basedOn2})
        style6.Append(New OpenXmlElement() {linkedStyle2})
        style6.Append(New OpenXmlElement() {uIPriority5})
        style6.Append(New OpenXmlElement() {semiHidden5})
        style6.Append(New OpenXmlElement() {rsid2})
        style6.Append(New OpenXmlElement() {styleRunProperties2})
        ' TableGrid derives from TableNormal, inheriting its indent and cell margins, and adds
        ' borders. It also carries paragraph properties, which apply to paragraphs inside tables
        ' that use this style: no space after and single line spacing, replacing the 10 pt after
        ' and 1.15 spacing from the defaults.
        Dim style7 As New Style() With {.Type = StyleValues.Table, .StyleId = "TableGrid"}
        Dim styleName7 As New StyleName() With {.Val = "Table Grid"}
        Dim basedOn3 As New BasedOn() With {.Val = "TableNormal"}
        Dim uIPriority6 As New UIPriority() With {.Val = 59}
        Dim rsid3 As New Rsid() With {.Val = "00A830FB"}
        Dim styleParagraphProperties2 As New StyleParagraphProperties()
        Dim spacingBetweenLines4 As New SpacingBetweenLines() With {.After = "0", .Line = "240", .LineRule = LineSpacingRuleValues.Auto}
        styleParagraphProperties2.Append(New OpenXmlElement() {spacingBetweenLines4})
        Dim styleTableProperties2 As New StyleTableProperties()
        Dim tableIndentation2 As New TableIndentation() With {.Width = 0, .Type = TableWidthUnitValues.Dxa}
        Dim tableBorders1 As New TableBorders()
        ' Border Size is measured in eighths of a point, so 4 gives a 0.5 pt line; Space is in
        ' points, so 0 puts the border directly against the cell content. Color "auto" lets the
        ' consumer pick a contrasting color. All six edges, including the inside horizontal and
        ' vertical lines, use identical settings, which draws a full grid.
        Dim topBorder1 As New TopBorder() With {.Val = New EnumValue(Of BorderValues)(BorderValues.[Single]), .Color = "auto", .Size = CType(4, UInteger), .Space = CType(0, UInteger)}
        Dim leftBorder1 As New LeftBorder() With {.Val = New EnumValue(Of BorderValues)(BorderValues.[Single]), .Color = "auto", .Size = CType(4, UInteger), .Space = CType(0, UInteger)}
        Dim bottomBorder1 As New BottomBorder() With {.Val = New EnumValue(Of BorderValues)(BorderValues.[Single]), .Color = "auto", .Size = CType(4, UInteger), .Space = CType(0, UInteger)}
        Dim rightBorder1 As New RightBorder() With {.Val = New EnumValue(Of BorderValues)(BorderValues.[Single]), .Color = "auto", .Size = CType(4, UInteger), .Space = CType(0, UInteger)}
        Dim insideHorizontalBorder1 As New InsideHorizontalBorder() With {.Val = New EnumValue(Of BorderValues)(BorderValues.[Single]), .Color = "auto", .Size = CType(4, UInteger), .Space = CType(0, UInteger)}
        Dim insideVerticalBorder1 As New InsideVerticalBorder() With {.Val = New EnumValue(Of BorderValues)(BorderValues.[Single]), .Color = "auto", .Size = CType(4, UInteger), .Space = CType(0, UInteger)}
        ' Borders must be appended in schema order top, left, bottom, right, insideH, insideV.
        tableBorders1.Append(New OpenXmlElement() {topBorder1})
        tableBorders1.Append(New OpenXmlElement() {leftBorder1})
        tableBorders1.Append(New OpenXmlElement() {bottomBorder1})
        tableBorders1.Append(New OpenXmlElement() {rightBorder1})
        tableBorders1.Append(New OpenXmlElement() {insideHorizontalBorder1})
        tableBorders1.Append(New OpenXmlElement() {insideVerticalBorder1})
        ' The cell margins repeat TableNormal's values (0 top and bottom, 108 dxa left and right).
        ' Because TableGrid is based on TableNormal it would inherit them anyway, so these
        ' elements restate the values rather than change them. They need fresh element instances
        ' because the earlier ones are already parented under TableNormal.
        Dim tableCellMarginDefault2 As New TableCellMarginDefault()
        Dim topMargin2 As New TopMargin() With {.Width = "0", .Type = TableWidthUnitValues.Dxa}
        Dim tableCellLeftMargin2 As New TableCellLeftMargin() With {.Width = CType(108, Short), .Type = TableWidthValues.Dxa}
        Dim bottomMargin2 As New BottomMargin() With {.Width = "0", .Type = TableWidthUnitValues.Dxa}
        Dim tableCellRightMargin2 As New TableCellRightMargin() With {.Width = CType(108, Short), .Type = TableWidthValues.Dxa}
        tableCellMarginDefault2.Append(New OpenXmlElement() {topMargin2})
        tableCellMarginDefault2.Append(New OpenXmlElement() {tableCellLeftMargin2})
        tableCellMarginDefault2.Append(New OpenXmlElement() {bottomMargin2})
        tableCellMarginDefault2.Append(New OpenXmlElement() {tableCellRightMargin2})
        ' The table-property children go in schema order: indentation, borders, then cell margins.
        styleTableProperties2.Append(New OpenXmlElement() {tableIndentation2})
        styleTableProperties2.Append(New OpenXmlElement() {tableBorders1})
        styleTableProperties2.Append(New OpenXmlElement() {tableCellMarginDefault2})
        style7.Append(New OpenXmlElement() {styleName7})
        style7.Append(New OpenXmlElement() {basedOn3})
        style7.Append(New OpenXmlElement() {uIPriority6})
        style7.Append(New OpenXmlElement() {rsid3})
        style7.Append(New OpenXmlElement() {styleParagraphProperties2})
        style7.Append(New OpenXmlElement() {styleTableProperties2})
        ' The Header paragraph style has StyleId "Header" but display name "header"; references
        ' elsewhere, such as the LinkedStyle in HeaderChar, use the ID. It sets UnhideWhenUsed
        ' without SemiHidden, so it is not hidden to begin with.
        Dim style8 As New Style() With {.Type = StyleValues.Paragraph, .StyleId = "Header"}
        Dim styleName8 As New StyleName() With {.Val = "header"}
        Dim basedOn4 As New BasedOn() With {.Val = "Normal"}
        Dim linkedStyle3 As New LinkedStyle() With {.Val = "HeaderChar"}
        Dim uIPriority7 As New UIPriority() With {.Val = 99}
        Dim unhideWhenUsed5 As New UnhideWhenUsed()
        Dim rsid4 As New Rsid() With {.Val = "00BB6686"}
        Dim styleParagraphProperties3 As New StyleParagraphProperties()
        Dim tabs1 As New Tabs()
        ' Tab positions are in twentieths of a point. 4680 is a centered stop at 3.25 in, and 9360
        ' is a right-aligned stop at 6.5 in; the center stop sits at exactly half of the right
        ' stop, so text tabbed to it centers between the margin and the right tab.
        Dim tabStop1 As New TabStop() With {.Val = New EnumValue(Of TabStopValues)(TabStopValues.Center), .Position = 4680}
        Dim tabStop2 As New TabStop() With {.Val = New EnumValue(Of TabStopValues)(TabStopValues.Right), .Position = 9360}
        tabs1.Append(New OpenXmlElement() {tabStop1})
        tabs1.Append(New OpenXmlElement() {tabStop2})
        Dim spacingBetweenLines5 As New SpacingBetweenLines() With {.After = "0", .Line = "240", .LineRule = LineSpacingRuleValues.Auto}
        ' Within paragraph properties, tabs must precede spacing in schema order, so these two
        ' appends cannot be swapped.
        styleParagraphProperties3.Append(New OpenXmlElement() {tabs1})
        styleParagraphProperties3.Append(New OpenXmlElement() {spacingBetweenLines5})
        style8.Append(New OpenXmlElement() {styleName8})
        style8.Append(New OpenXmlElement() {basedOn4})
        style8.Append(New OpenXmlElement() {linkedStyle3})
        style8.Append(New OpenXmlElement() {uIPriority7})
        style8.Append(New OpenXmlElement() {unhideWhenUsed5})
        style8.Append(New OpenXmlElement() {rsid4})
        style8.Append(New OpenXmlElement() {styleParagraphProperties3})
        ' HeaderChar completes the Header link pair. It has no run properties, so text using it
        ' looks exactly like Default Paragraph Font. Unlike BalloonTextChar it carries no
        ' SemiHidden element and is visible.
        Dim style9 As New Style() With {.Type = StyleValues.Character, .StyleId = "HeaderChar", .CustomStyle = True}
        Dim styleName9 As New StyleName() With {.Val = "Header Char"}
        Dim basedOn5 As New BasedOn() With {.Val = "DefaultParagraphFont"}
        Dim linkedStyle4 As New LinkedStyle() With {.Val = "Header"}
        Dim uIPriority8 As New UIPriority() With {.Val = 99}
        Dim rsid5 As New Rsid() With {.Val = "00BB6686"}
        style9.Append(New OpenXmlElement() {styleName9})
        style9.Append(New OpenXmlElement() {basedOn5})
        style9.Append(New OpenXmlElement() {linkedStyle4})
        style9.Append(New OpenXmlElement() {uIPriority8})
        style9.Append(New OpenXmlElement() {rsid5})
        ' Footer mirrors Header in every property: the same base, the same center and right tab
        ' stops at 4680 and 9360, and the same single spacing with no space after. Only the IDs
        ' and names differ, and it links to FooterChar.
        Dim style10 As New Style() With {.Type = StyleValues.Paragraph, .StyleId = "Footer"}
        Dim styleName10 As New StyleName() With {.Val = "footer"}
        Dim basedOn6 As New BasedOn() With {.Val = "Normal"}
        Dim linkedStyle5 As New LinkedStyle() With {.Val = "FooterChar"}
        Dim uIPriority9 As New UIPriority() With {.Val = 99}
        Dim unhideWhenUsed6 As New UnhideWhenUsed()
        Dim rsid6 As New Rsid() With {.Val = "00BB6686"}
        Dim styleParagraphProperties4 As New StyleParagraphProperties()
        Dim tabs2 As New Tabs()
        ' These tab stops are new element instances equal to the Header ones; the Header instances
        ' already belong to another tree and cannot be appended here.
        Dim tabStop3 As New TabStop() With {.Val = New EnumValue(Of TabStopValues)(TabStopValues.Center), .Position = 4680}
        Dim tabStop4 As New TabStop() With {.Val = New EnumValue(Of TabStopValues)(TabStopValues.Right), .Position = 9360}
        tabs2.Append(New OpenXmlElement() {tabStop3})
        tabs2.Append(New OpenXmlElement() {tabStop4})
        Dim spacingBetweenLines6 As New SpacingBetweenLines() With {.After = "0", .Line = "240", .LineRule = LineSpacingRuleValues.Auto}
        styleParagraphProperties4.Append(New OpenXmlElement() {tabs2})
        styleParagraphProperties4.Append(New OpenXmlElement() {spacingBetweenLines6})
        style10.Append(New OpenXmlElement() {styleName10})
        style10.Append(New OpenXmlElement() {basedOn6})
        style10.Append(New OpenXmlElement() {linkedStyle5})
        style10.Append(New OpenXmlElement() {uIPriority9})
        style10.Append(New OpenXmlElement() {unhideWhenUsed6})
        style10.Append(New OpenXmlElement() {rsid6})
        style10.Append(New OpenXmlElement() {styleParagraphProperties4})
        ' FooterChar is the character half of the Footer pair and, like HeaderChar, adds no run
        ' formatting of its own.
        Dim style11 As New Style() With {.Type = StyleValues.Character, .StyleId = "FooterChar", .CustomStyle = True}
        Dim styleName11 As New StyleName() With {.Val = "Footer Char"}
        Dim basedOn7 As New BasedOn() With {.Val = "DefaultParagraphFont"}
        Dim linkedStyle6 As New LinkedStyle() With {.Val = "Footer"}
        Dim uIPriority10 As New UIPriority() With {.Val = 99}
        Dim rsid7 As New Rsid() With {.Val = "00BB6686"}
        style11.Append(New OpenXmlElement() {styleName11})
        style11.Append(New OpenXmlElement() {basedOn7})
        style11.Append(New OpenXmlElement() {linkedStyle6})
        style11.Append(New OpenXmlElement() {uIPriority10})
        style11.Append(New OpenXmlElement() {rsid7})
        ' IntenseQuote is a paragraph style derived from Normal. NextParagraphStyle "Normal" makes
        ' a consumer switch back to Normal for the paragraph typed after one in this style. Its
        ' priority 30 and primary flag match the Intense Quote latent exception.
        Dim style12 As New Style() With {.Type = StyleValues.Paragraph, .StyleId = "IntenseQuote"}
        Dim styleName12 As New StyleName() With {.Val = "Intense Quote"}
        Dim basedOn8 As New BasedOn() With {.Val = "Normal"}
        Dim nextParagraphStyle1 As New NextParagraphStyle() With {.Val = "Normal"}
        Dim linkedStyle7 As New LinkedStyle() With {.Val = "IntenseQuoteChar"}
        Dim uIPriority11 As New UIPriority() With {.Val = 30}
        Dim primaryStyle2 As New PrimaryStyle()
        Dim rsid8 As New Rsid() With {.Val = "00BB6686"}
        Dim styleParagraphProperties5 As New StyleParagraphProperties()
        Dim paragraphBorders1 As New ParagraphBorders()
        ' A single bottom border 0.5 pt wide (Size 4 in eighths of a point) sits 4 pt below the
        ' text (Space in points). The ThemeColor Accent1 reference takes precedence when the theme
        ' supplies that color; the hex Color value is the fallback used otherwise.
        Dim bottomBorder2 As New BottomBorder() With {.Val = New EnumValue(Of BorderValues)(BorderValues.[Single]), .Color = "4F81BD", .ThemeColor = ThemeColorValues.Accent1, .Size = CType(4, UInteger), .Space = CType(4, UInteger)}
        paragraphBorders1.Append(New OpenXmlElement() {bottomBorder2})
        ' Before "200" and After "280" give 10 pt above and 14 pt below. No Line value is set
        ' here, so line spacing still comes from the document defaults (1.15).
        Dim spacingBetweenLines7 As New SpacingBetweenLines() With {.Before = "200", .After = "280"}
        ' Left and right indents of 936 twentieths of a point are 46.8 pt (0.65 in) each side,
        ' narrowing the quote block symmetrically.
        Dim indentation3 As New Indentation() With {.Left = "936", .Right = "936"}
        ' Paragraph-property children follow schema order: borders, then spacing, then
        ' indentation.
        styleParagraphProperties5.Append(New OpenXmlElement() {paragraphBorders1})
        styleParagraphProperties5.Append(New OpenXmlElement() {spacingBetweenLines7})
        styleParagraphProperties5.Append(New OpenXmlElement() {indentation3})
        Dim styleRunProperties3 As New StyleRunProperties()
        ' Run formatting sets bold and italic for both ordinary and complex-script text, plus the
        ' Accent1 theme color with its hex fallback. The run-property schema order is bold,
        ' complex bold, italic, complex italic, color.
        Dim bold1 As New Bold()
        Dim boldComplexScript1 As New BoldComplexScript()
        Dim italic1 As New Italic()
        Dim italicComplexScript1 As New ItalicComplexScript()
        Dim color2 As New Color() With {.Val = "4F81BD", .ThemeColor = ThemeColorValues.Accent1}
        styleRunProperties3.Append(New OpenXmlElement() {bold1})
        styleRunProperties3.Append(New OpenXmlElement() {boldComplexScript1})
        styleRunProperties3.Append(New OpenXmlElement() {italic1})
        styleRunProperties3.Append(New OpenXmlElement() {italicComplexScript1})
        styleRunProperties3.Append(New OpenXmlElement() {color2})
        style12.Append(New OpenXmlElement() {styleName12})
        style12.Append(New OpenXmlElement() {basedOn8})
        style12.Append(New OpenXmlElement() {nextParagraphStyle1})
        style12.Append(New OpenXmlElement() {linkedStyle7})
        style12.Append(New OpenXmlElement() {uIPriority11})
        style12.Append(New OpenXmlElement() {primaryStyle2})
        style12.Append(New OpenXmlElement() {rsid8})
        style12.Append(New OpenXmlElement() {styleParagraphProperties5})
        style12.Append(New OpenXmlElement() {styleRunProperties3})
        ' IntenseQuoteChar is the character half of the IntenseQuote link pair. It repeats the
        ' bold, italic and color run properties with new element instances, so text formatted with
        ' either style of the pair looks the same.
        Dim style13 As New Style() With {.Type = StyleValues.Character, .StyleId = "IntenseQuoteChar", .CustomStyle = True}
        Dim styleName13 As New StyleName() With {.Val = "Intense Quote Char"}
        Dim basedOn9 As New BasedOn() With {.Val = "DefaultParagraphFont"}
        Dim linkedStyle8 As New LinkedStyle() With {.Val = "IntenseQuote"}
        Dim uIPriority12 As New UIPriority() With {.Val = 30}
        Dim rsid9 As New Rsid() With {.Val = "00BB6686"}
        Dim styleRunProperties4 As New StyleRunProperties()
        Dim bold2 As New Bold()
        Dim boldComplexScript2 As New BoldComplexScript()
        Dim italic2 As New Italic()
        Dim italicComplexScript2 As New ItalicComplexScript()
        Dim color3 As New Color() With {.Val = "4F81BD", .ThemeColor = ThemeColorValues.Accent1}
        styleRunProperties4.Append(New OpenXmlElement() {bold2})
        styleRunProperties4.Append(New OpenXmlElement() {boldComplexScript2})
        styleRunProperties4.Append(New OpenXmlElement() {italic2})
        styleRunProperties4.Append(New OpenXmlElement() {italicComplexScript2})
        styleRunProperties4.Append(New OpenXmlElement() {color3})
        style13.Append(New OpenXmlElement() {styleName13})
        style13.Append(New OpenXmlElement() {basedOn9})
        style13.Append(New OpenXmlElement() {linkedStyle8})
        style13.Append(New OpenXmlElement() {uIPriority12})
        style13.Append(New OpenXmlElement() {rsid9})
        style13.Append(New OpenXmlElement() {styleRunProperties4})
        ' Caption has StyleId "Caption" and display name "caption". Like IntenseQuote it returns
        ' to Normal for the next paragraph, and it is primary with priority 35, matching its
        ' latent exception.
        Dim style14 As New Style() With {.Type = StyleValues.Paragraph, .StyleId = "Caption"}
        Dim styleName14 As New StyleName() With {.Val = "caption"}
        Dim basedOn10 As New BasedOn() With {.Val = "Normal"}
        Dim nextParagraphStyle2 As New NextParagraphStyle() With {.Val = "Normal"}
        Dim uIPriority13 As New UIPriority() With {.Val = 35}
        Dim unhideWhenUsed7 As New UnhideWhenUsed()
        Dim primaryStyle3 As New PrimaryStyle()
        Dim rsid10 As New Rsid() With {.Val = "001F7BD3"}
        Dim styleParagraphProperties6 As New StyleParagraphProperties()
        ' Only the line spacing is overridden (single, 240 / 240). After is not set, so a caption
        ' keeps the 10 pt space after from the document defaults, unlike the other styles here
        ' that set After to 0.
        Dim spacingBetweenLines8 As New SpacingBetweenLines() With {.Line = "240", .LineRule = LineSpacingRuleValues.Auto}
        styleParagraphProperties6.Append(New OpenXmlElement() {spacingBetweenLines8})
        Dim styleRunProperties5 As New StyleRunProperties()
        Dim bold3 As New Bold()
        Dim boldComplexScript3 As New BoldComplexScript()
        Dim color4 As New Color() With {.Val = "4F81BD", .ThemeColor = ThemeColorValues.Accent1}
        ' Size 18 half-points is 9 pt, smaller than the 11 pt default. In the run-property schema,
        ' color precedes size, which is why color4 is appended before the font sizes.
        Dim fontSize4 As New FontSize() With {.Val = "18"}
        Dim fontSizeComplexScript4 As New FontSizeComplexScript() With {.Val = "18"}
        styleRunProperties5.Append(New OpenXmlElement() {bold3})
        styleRunProperties5.Append(New OpenXmlElement() {boldComplexScript3})
        styleRunProperties5.Append(New OpenXmlElement() {color4})
        styleRunProperties5.Append(New OpenXmlElement() {fontSize4})
        styleRunProperties5.Append(New OpenXmlElement() {fontSizeComplexScript4})
        style14.Append(New OpenXmlElement() {styleName14})
        style14.Append(New OpenXmlElement() {basedOn10})
        style14.Append(New OpenXmlElement() {nextParagraphStyle2})
        style14.Append(New OpenXmlElement() {uIPriority13})
        style14.Append(New OpenXmlElement() {unhideWhenUsed7})
        style14.Append(New OpenXmlElement() {primaryStyle3})
        style14.Append(New OpenXmlElement() {rsid10})
        style14.Append(New OpenXmlElement() {styleParagraphProperties6})
        style14.Append(New OpenXmlElement() {styleRunProperties5})
        ' The root's children go in schema order: docDefaults, then latentStyles, then the style
        ' definitions. Styles are appended in ascending variable order, which keeps each base
        ' style (Normal, DefaultParagraphFont, TableNormal) ahead of the styles that derive from
        ' it. BasedOn and LinkedStyle resolve by ID wherever the target appears, so this order is
        ' for readability, not correctness.
        styles1.Append(New OpenXmlElement() {docDefaults1})
        styles1.Append(New OpenXmlElement() {latentStyles1})
        styles1.Append(New OpenXmlElement() {style1})
        styles1.Append(New OpenXmlElement() {style2})
        styles1.Append(New OpenXmlElement() {style3})
        styles1.Append(New OpenXmlElement() {style4})
        styles1.Append(New OpenXmlElement() {style5})
        styles1.Append(New OpenXmlElement() {style6})
        styles1.Append(New OpenXmlElement() {style7})
        styles1.Append(New OpenXmlElement() {style8})
        styles1.Append(New OpenXmlElement() {style9})
        styles1.Append(New OpenXmlElement() {style10})
        styles1.Append(New OpenXmlElement() {style11})
        styles1.Append(New OpenXmlElement() {style12})
        styles1.Append(New OpenXmlElement() {style13})
        styles1.Append(New OpenXmlElement() {style14})
        ' Assigning the root element attaches the whole tree to the part and replaces any Styles
        ' content the part already held. The part's XML reflects this tree once the package is
        ' saved, so the method must run before the document is saved for these styles to reach the
        ' file.
        styleDefinitionsPart2.Styles = styles1
    End Sub

#End Region

End Class
