' Builds a complete WordprocessingML styles tree in memory and attaches it as the root of the
' StylesWithEffectsPart it is given. The single method first fills document-wide run and paragraph
' defaults, then a latent-styles table of 137 exception entries, then fourteen concrete styles. It
' appends those three groups to the root in that order, which is the order the styles schema
' requires. The concrete styles refer to one another by style id through BasedOn, LinkedStyle and
' NextParagraphStyle, and every such reference names a style created in the same method, so the
' set is closed. The method reads and writes no field of the class, and its only outside effect is
' the final assignment to the part.
Imports OfficeAutomationLibrary
Imports CloudVotePathsLocator
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml
Imports C = DocumentFormat.OpenXml.Drawing.Charts
Imports A = DocumentFormat.OpenXml.Drawing
Imports DW = DocumentFormat.OpenXml.Drawing.Wordprocessing
Imports DocumentFormat.OpenXml.Wordprocessing
Imports OfficeOXMLLibrary.ChartManager
Imports PPTXConvertor
Partial Public Class ResponseSummaryReportManager
  Implements System.ComponentModel.INotifyPropertyChanged
#Region "Responses Chart Part"

  ''' <summary>
  ''' Every object below is built detached from the part, and the part is touched only in the last
  ''' statement. If the argument is Nothing, the whole tree is still built, and the method then
  ''' fails with a NullReferenceException on that final assignment. Each call builds a fresh tree
  ''' and assigns it again, so the part holds the tree from the most recent call. The parameter is
  ''' the only input; nothing depends on earlier calls or on class state.
  ''' </summary>
  Private Sub GenerateStylesWithEffectsPartContent(ByVal stylesWithEffectsPart2 As StylesWithEffectsPart)
    ' The root must receive its children in the schema sequence: docDefaults, then latentStyles,
    ' then the style elements. The Append calls near the end of the method follow that order.
    ' Append adds each child at the end, so reordering those calls reorders the output.
    Dim styles1 As New Styles
    ' The Ignorable value lists the w14 and wp14 prefixes. A consumer that does not understand
    ' those namespaces may then skip content in them rather than reject the part. Both prefixes
    ' must stay declared below (wp14 and w14), because Ignorable refers to prefixes, not URIs.
    ' Drop a declaration and the attribute names an undeclared prefix.
    styles1.MCAttributes = New MarkupCompatibilityAttributes() With {.Ignorable = "w14 wp14"}
    ' These declarations sit on the root so they are in scope for the whole part. Every element
    ' built in this method belongs to the w namespace declared further down. The mc prefix hosts
    ' the Ignorable attribute; the remaining prefixes only add xmlns attributes to the output.
    styles1.AddNamespaceDeclaration("wpc", "http://schemas.microsoft.com/office/word/2010/wordprocessingCanvas")
    styles1.AddNamespaceDeclaration("mc", "http://schemas.openxmlformats.org/markup-compatibility/2006")
    styles1.AddNamespaceDeclaration("o", "urn:schemas-microsoft-com:office:office")
    styles1.AddNamespaceDeclaration("r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships")
    styles1.AddNamespaceDeclaration("m", "http://schemas.openxmlformats.org/officeDocument/2006/math")
    styles1.AddNamespaceDeclaration("v", "urn:schemas-microsoft-com:vml")
    styles1.AddNamespaceDeclaration("wp14", "http://schemas.microsoft.com/office/word/2010/wordprocessingDrawing")
    styles1.AddNamespaceDeclaration("wp", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing")
    styles1.AddNamespaceDeclaration("w10", "urn:schemas-microsoft-com:office:word")
    styles1.AddNamespaceDeclaration("w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main")
    styles1.AddNamespaceDeclaration("w14", "http://schemas.microsoft.com/office/word/2010/wordml")
    styles1.AddNamespaceDeclaration("wpg", "http://schemas.microsoft.com/office/word/2010/wordprocessingGroup")
    styles1.AddNamespaceDeclaration("wpi", "http://schemas.microsoft.com/office/word/2010/wordprocessingInk")
    styles1.AddNamespaceDeclaration("wne", "http://schemas.microsoft.com/office/word/2006/wordml")
    styles1.AddNamespaceDeclaration("wps", "http://schemas.microsoft.com/office/word/2010/wordprocessingShape")

    ' The defaults are the bottom of every style lookup. A property that neither a style nor its
    ' BasedOn chain sets resolves to the value here. It holds run defaults first and paragraph
    ' defaults second, and they are appended in that order further down.
    Dim docDefaults1 As New DocDefaults

    Dim runPropertiesDefault1 As New RunPropertiesDefault

    Dim runPropertiesBaseStyle1 As New RunPropertiesBaseStyle

    ' Fonts are given as theme slots, not face names. ASCII, high-ANSI and East Asian text use the
    ' theme's minor high-ANSI font, and complex-script text uses the minor bidi font. The actual
    ' faces therefore come from the document theme, not from this part.
    Dim runFonts1 As New RunFonts() With {.AsciiTheme = ThemeFontValues.MinorHighAnsi, .HighAnsiTheme = ThemeFontValues.MinorHighAnsi, .EastAsiaTheme = ThemeFontValues.MinorHighAnsi, .ComplexScriptTheme = ThemeFontValues.MinorBidi}
    ' Font sizes are in half-points, so "22" means 11 pt. The complex-script size is set to the
    ' same value on the next line, so Latin and right-to-left runs in one paragraph render at the
    ' same size. Any size changed here should be changed in both elements.
    Dim fontSize1 As New FontSize() With {.Val = "22"}
    Dim fontSizeComplexScript1 As New FontSizeComplexScript() With {.Val = "22"}
    ' Three language tags are set: Val for ordinary Latin text, EastAsia for East Asian runs, and
    ' Bidi for right-to-left runs. They drive proofing and script-dependent behaviour; they do not
    ' change fonts or sizes.
    Dim languages1 As New Languages() With {.Val = "en-US", .EastAsia = "en-US", .Bidi = "ar-SA"}

    runPropertiesBaseStyle1.Append(runFonts1)
    runPropertiesBaseStyle1.Append(fontSize1)
    runPropertiesBaseStyle1.Append(fontSizeComplexScript1)
    runPropertiesBaseStyle1.Append(languages1)

    runPropertiesDefault1.Append(runPropertiesBaseStyle1)

    Dim paragraphPropertiesDefault1 As New ParagraphPropertiesDefault

    Dim paragraphPropertiesBaseStyle1 As New ParagraphPropertiesBaseStyle

    ' Spacing is measured in twentieths of a point, so After "200" is 10 pt after each paragraph.
    ' With the Auto rule, Line is in 240ths of a line, so 276/240 = 1.15 lines. Styles below that
    ' set Line "240" get exactly single spacing. Styles that omit Line or After inherit these
    ' values.
    Dim spacingBetweenLines1 As New SpacingBetweenLines() With {.After = "200", .Line = "276", .LineRule = LineSpacingRuleValues.Auto}

    paragraphPropertiesBaseStyle1.Append(spacingBetweenLines1)

    paragraphPropertiesDefault1.Append(paragraphPropertiesBaseStyle1)

    ' Run defaults must precede paragraph defaults inside docDefaults. That is why the paragraph
    ' part, built second, is also appended second.
    docDefaults1.Append(runPropertiesDefault1)
    docDefaults1.Append(paragraphPropertiesDefault1)

    ' These attributes describe every latent style that has no exception entry: UI priority 99,
    ' semi-hidden, unhidden once used, not a primary (quick) style, not locked. Count 267 is
    ' written exactly as given. It is independent of how many exception entries are appended below
    ' (137), so adding or removing entries does not update it.
    Dim latentStyles1 As New LatentStyles() With {.DefaultLockedState = False, .DefaultUiPriority = 99, .DefaultSemiHidden = True, .DefaultUnhideWhenUsed = True, .DefaultPrimaryStyle = False, .Count = 267}
    ' An exception entry overrides only the attributes it sets; anything it leaves unset falls
    ' back to the defaults on the line above. Normal and heading 1 explicitly set SemiHidden and
    ' UnhideWhenUsed to False, so both are visible from the start with priorities 0 and 9.
    Dim latentStyleExceptionInfo1 As New LatentStyleExceptionInfo() With {.Name = "Normal", .UiPriority = 0, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
    Dim latentStyleExceptionInfo2 As New LatentStyleExceptionInfo() With {.Name = "heading 1", .UiPriority = 9, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
    ' Heading 2 through heading 9 set only priority and PrimaryStyle. Trace for heading 2:
    ' UiPriority 9 and PrimaryStyle True come from the entry, while SemiHidden True and
    ' UnhideWhenUsed True come from the defaults. These headings therefore stay hidden until first
    ' used, unlike heading 1.
    Dim latentStyleExceptionInfo3 As New LatentStyleExceptionInfo() With {.Name = "heading 2", .UiPriority = 9, .PrimaryStyle = True}
    Dim latentStyleExceptionInfo4 As New LatentStyleExceptionInfo() With {.Name = "heading 3", .UiPriority = 9, .PrimaryStyle = True}
    Dim latentStyleExceptionInfo5 As New LatentStyleExceptionInfo() With {.Name = "heading 4", .UiPriority = 9, .PrimaryStyle = True}
    Dim latentStyleExceptionInfo6 As New LatentStyleExceptionInfo() With {.Name = "heading 5", .UiPriority = 9, .PrimaryStyle = True}
    Dim latentStyleExceptionInfo7 As New LatentStyleExceptionInfo() With {.Name = "heading 6", .UiPriority = 9, .PrimaryStyle = True}
    Dim latentStyleExceptionInfo8 As New LatentStyleExceptionInfo() With {.Name = "heading 7", .UiPriority = 9, .PrimaryStyle = True}
    Dim latentStyleExceptionInfo9 As New LatentStyleExceptionInfo() With {.Name = "heading 8", .UiPriority = 9, .PrimaryStyle = True}
    Dim latentStyleExceptionInfo10 As New LatentStyleExceptionInfo() With {.Name = "heading 9", .UiPriority = 9, .PrimaryStyle = True}
    ' The nine toc entries set only UiPriority 39. They inherit semi-hidden, unhide-when-used and
    ' non-primary from the defaults, so they appear only after the document uses them.
    Dim latentStyleExceptionInfo11 As New LatentStyleExceptionInfo() With {.Name = "toc 1", .UiPriority = 39}
    Dim latentStyleExceptionInfo12 As New LatentStyleExceptionInfo() With {.Name = "toc 2", .UiPriority = 39}
    Dim latentStyleExceptionInfo13 As New LatentStyleExceptionInfo() With {.Name = "toc 3", .UiPriority = 39}
    Dim latentStyleExceptionInfo14 As New LatentStyleExceptionInfo() With {.Name = "toc 4", .UiPriority = 39}
    Dim latentStyleExceptionInfo15 As New LatentStyleExceptionInfo() With {.Name = "toc 5", .UiPriority = 39}
    Dim latentStyleExceptionInfo16 As New LatentStyleExceptionInfo() With {.Name = "toc 6", .UiPriority = 39}
    Dim latentStyleExceptionInfo17 As New LatentStyleExceptionInfo() With {.Name = "toc 7", .UiPriority = 39}
    Dim latentStyleExceptionInfo18 As New LatentStyleExceptionInfo() With {.Name = "toc 8", .UiPriority = 39}
    Dim latentStyleExceptionInfo19 As New LatentStyleExceptionInfo() With {.Name = "toc 9", .UiPriority = 39}
    ' Caption is primary with priority 35 but keeps the hidden-until-used defaults. Its name
    ' "caption" matches the StyleName of the concrete Caption style built near the end of the
    ' method.
    Dim latentStyleExceptionInfo20 As New LatentStyleExceptionInfo() With {.Name = "caption", .UiPriority = 35, .PrimaryStyle = True}
    Dim latentStyleExceptionInfo21 As New LatentStyleExceptionInfo() With {.Name = "Title", .UiPriority = 10, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
    ' Priority 1 here matches the UIPriority 1 that the concrete DefaultParagraphFont style sets
    ' further down. If one changes, change the other so the two descriptions agree.
    Dim latentStyleExceptionInfo22 As New LatentStyleExceptionInfo() With {.Name = "Default Paragraph Font", .UiPriority = 1}
    Dim latentStyleExceptionInfo23 As New LatentStyleExceptionInfo() With {.Name = "Subtitle", .UiPriority = 11, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
    Dim latentStyleExceptionInfo24 As New LatentStyleExceptionInfo() With {.Name = "Strong", .UiPriority = 22, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
    Dim latentStyleExceptionInfo25 As New LatentStyleExceptionInfo() With {.Name = "Emphasis", .UiPriority = 20, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
    ' Table Grid is made visible with priority 59, the same value the concrete TableGrid style
    ' sets further down.
    Dim latentStyleExceptionInfo26 As New LatentStyleExceptionInfo() With {.Name = "Table Grid", .UiPriority = 59, .SemiHidden = False, .UnhideWhenUsed = False}
    ' Only UnhideWhenUsed is set to False. Placeholder Text therefore keeps priority 99 and stays
    ' semi-hidden, and using it does not unhide it. The Revision entry further down follows the
    ' same pattern.
    Dim latentStyleExceptionInfo27 As New LatentStyleExceptionInfo() With {.Name = "Placeholder Text", .UnhideWhenUsed = False}
    Dim latentStyleExceptionInfo28 As New LatentStyleExceptionInfo() With {.Name = "No Spacing", .UiPriority = 1, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
    ' The built-in table style families take a fixed priority ladder: Light Shading 60, Light List
    ' 61, Light Grid 62, Medium Shading 1–2 at 63–64, Medium List 1–2 at 65–66, Medium Grid 1–3 at
    ' 67–69, Dark List 70, Colorful Shading 71, Colorful List 72, Colorful Grid 73. Each accent
    ' variant reuses its base name's priority; for example, "Medium Grid 3 Accent 2" gets 69, like
    ' "Medium Grid 3".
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
    ' The Accent 1 variants begin here, but the block is interrupted after "Medium List 1 Accent
    ' 1". Revision, List Paragraph, Quote and Intense Quote are inserted there, and the sequence
    ' resumes with "Medium List 2 Accent 1". Entries are written in exactly the order they are
    ' appended.
    Dim latentStyleExceptionInfo43 As New LatentStyleExceptionInfo() With {.Name = "Light Shading Accent 1", .UiPriority = 60, .SemiHidden = False, .UnhideWhenUsed = False}
    Dim latentStyleExceptionInfo44 As New LatentStyleExceptionInfo() With {.Name = "Light List Accent 1", .UiPriority = 61, .SemiHidden = False, .UnhideWhenUsed = False}
    Dim latentStyleExceptionInfo45 As New LatentStyleExceptionInfo() With {.Name = "Light Grid Accent 1", .UiPriority = 62, .SemiHidden = False, .UnhideWhenUsed = False}
    Dim latentStyleExceptionInfo46 As New LatentStyleExceptionInfo() With {.Name = "Medium Shading 1 Accent 1", .UiPriority = 63, .SemiHidden = False, .UnhideWhenUsed = False}
    Dim latentStyleExceptionInfo47 As New LatentStyleExceptionInfo() With {.Name = "Medium Shading 2 Accent 1", .UiPriority = 64, .SemiHidden = False, .UnhideWhenUsed = False}
    Dim latentStyleExceptionInfo48 As New LatentStyleExceptionInfo() With {.Name = "Medium List 1 Accent 1", .UiPriority = 65, .SemiHidden = False, .UnhideWhenUsed = False}
    Dim latentStyleExceptionInfo49 As New LatentStyleExceptionInfo() With {.Name = "Revision", .UnhideWhenUsed = False}
    ' List Paragraph, Quote and Intense Quote are visible primary styles with priorities 34, 29
    ' and 30. Intense Quote's 30 matches the UIPriority of the concrete IntenseQuote style and its
    ' linked character style further down.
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
    ' Accent 2 through Accent 6 repeat the same fourteen-name ladder in the same order with the
    ' same priorities. Each block spans fourteen consecutive entries (61–74, 75–88, 89–102,
    ' 103–116, 117–130). A missing or duplicated line shifts nothing automatically, so compare
    ' block by block when editing.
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
    ' The emphasis and reference styles plus Book Title are visible primary styles, with
    ' priorities 19, 21, 31, 32 and 33 set entry by entry.
    Dim latentStyleExceptionInfo131 As New LatentStyleExceptionInfo() With {.Name = "Subtle Emphasis", .UiPriority = 19, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
    Dim latentStyleExceptionInfo132 As New LatentStyleExceptionInfo() With {.Name = "Intense Emphasis", .UiPriority = 21, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
    Dim latentStyleExceptionInfo133 As New LatentStyleExceptionInfo() With {.Name = "Subtle Reference", .UiPriority = 31, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
    Dim latentStyleExceptionInfo134 As New LatentStyleExceptionInfo() With {.Name = "Intense Reference", .UiPriority = 32, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
    Dim latentStyleExceptionInfo135 As New LatentStyleExceptionInfo() With {.Name = "Book Title", .UiPriority = 33, .SemiHidden = False, .UnhideWhenUsed = False, .PrimaryStyle = True}
    ' Bibliography sets only priority 37 and so stays hidden until used. TOC Heading is primary
    ' with priority 39 but keeps the same hidden-until-used defaults.
    Dim latentStyleExceptionInfo136 As New LatentStyleExceptionInfo() With {.Name = "Bibliography", .UiPriority = 37}
    Dim latentStyleExceptionInfo137 As New LatentStyleExceptionInfo() With {.Name = "TOC Heading", .UiPriority = 39, .PrimaryStyle = True}

    ' Exception entries are appended in declaration order, one call per variable, 137 in all. A
    ' new entry needs both a Dim and an Append. A declared but unappended entry is simply never
    ' written.
    latentStyles1.Append(latentStyleExceptionInfo1)
    latentStyles1.Append(latentStyleExceptionInfo2)
    latentStyles1.Append(latentStyleExceptionInfo3)
    latentStyles1.Append(latentStyleExceptionInfo4)
    latentStyles1.Append(latentStyleExceptionInfo5)
    latentStyles1.Append(latentStyleExceptionInfo6)
    latentStyles1.Append(latentStyleExceptionInfo7)
    latentStyles1.Append(latentStyleExceptionInfo8)
    latentStyles1.Append(latentStyleExceptionInfo9)
    latentStyles1.Append(latentStyleExceptionInfo10)
    latentStyles1.Append(latentStyleExceptionInfo11)
    latentStyles1.Append(latentStyleExceptionInfo12)
    latentStyles1.Append(latentStyleExceptionInfo13)
    latentStyles1.Append(latentStyleExceptionInfo14)
    latentStyles1.Append(latentStyleExceptionInfo15)
    latentStyles1.Append(latentStyleExceptionInfo16)
    latentStyles1.Append(latentStyleExceptionInfo17)
    latentStyles1.Append(latentStyleExceptionInfo18)
    latentStyles1.Append(latentStyleExceptionInfo19)
    latentStyles1.Append(latentStyleExceptionInfo20)
    latentStyles1.Append(latentStyleExceptionInfo21)
    latentStyles1.Append(latentStyleExceptionInfo22)
    latentStyles1.Append(latentStyleExceptionInfo23)
    latentStyles1.Append(latentStyleExceptionInfo24)
    latentStyles1.Append(latentStyleExceptionInfo25)
    latentStyles1.Append(latentStyleExceptionInfo26)
    latentStyles1.Append(latentStyleExceptionInfo27)
    latentStyles1.Append(latentStyleExceptionInfo28)
    latentStyles1.Append(latentStyleExceptionInfo29)
    latentStyles1.Append(latentStyleExceptionInfo30)
    latentStyles1.Append(latentStyleExceptionInfo31)
    latentStyles1.Append(latentStyleExceptionInfo32)
    latentStyles1.Append(latentStyleExceptionInfo33)
    latentStyles1.Append(latentStyleExceptionInfo34)
    latentStyles1.Append(latentStyleExceptionInfo35)
    latentStyles1.Append(latentStyleExceptionInfo36)
    latentStyles1.Append(latentStyleExceptionInfo37)
    latentStyles1.Append(latentStyleExceptionInfo38)
    latentStyles1.Append(latentStyleExceptionInfo39)
    latentStyles1.Append(latentStyleExceptionInfo40)
    latentStyles1.Append(latentStyleExceptionInfo41)
    latentStyles1.Append(latentStyleExceptionInfo42)
    latentStyles1.Append(latentStyleExceptionInfo43)
    latentStyles1.Append(latentStyleExceptionInfo44)
    latentStyles1.Append(latentStyleExceptionInfo45)
    latentStyles1.Append(latentStyleExceptionInfo46)
    latentStyles1.Append(latentStyleExceptionInfo47)
    latentStyles1.Append(latentStyleExceptionInfo48)
    latentStyles1.Append(latentStyleExceptionInfo49)
    latentStyles1.Append(latentStyleExceptionInfo50)
    latentStyles1.Append(latentStyleExceptionInfo51)
    latentStyles1.Append(latentStyleExceptionInfo52)
    latentStyles1.Append(latentStyleExceptionInfo53)
    latentStyles1.Append(latentStyleExceptionInfo54)
    latentStyles1.Append(latentStyleExceptionInfo55)
    latentStyles1.Append(latentStyleExceptionInfo56)
    latentStyles1.Append(latentStyleExceptionInfo57)
    latentStyles1.Append(latentStyleExceptionInfo58)
    latentStyles1.Append(latentStyleExceptionInfo59)
    latentStyles1.Append(latentStyleExceptionInfo60)
    latentStyles1.Append(latentStyleExceptionInfo61)
    latentStyles1.Append(latentStyleExceptionInfo62)
    latentStyles1.Append(latentStyleExceptionInfo63)
    latentStyles1.Append(latentStyleExceptionInfo64)
    latentStyles1.Append(latentStyleExceptionInfo65)
    latentStyles1.Append(latentStyleExceptionInfo66)
    latentStyles1.Append(latentStyleExceptionInfo67)
    latentStyles1.Append(latentStyleExceptionInfo68)
    latentStyles1.Append(latentStyleExceptionInfo69)
    latentStyles1.Append(latentStyleExceptionInfo70)
    latentStyles1.Append(latentStyleExceptionInfo71)
    latentStyles1.Append(latentStyleExceptionInfo72)
    latentStyles1.Append(latentStyleExceptionInfo73)
    latentStyles1.Append(latentStyleExceptionInfo74)
    latentStyles1.Append(latentStyleExceptionInfo75)
    latentStyles1.Append(latentStyleExceptionInfo76)
    latentStyles1.Append(latentStyleExceptionInfo77)
    latentStyles1.Append(latentStyleExceptionInfo78)
    latentStyles1.Append(latentStyleExceptionInfo79)
    latentStyles1.Append(latentStyleExceptionInfo80)
    latentStyles1.Append(latentStyleExceptionInfo81)
    latentStyles1.Append(latentStyleExceptionInfo82)
    latentStyles1.Append(latentStyleExceptionInfo83)
    latentStyles1.Append(latentStyleExceptionInfo84)
    latentStyles1.Append(latentStyleExceptionInfo85)
    latentStyles1.Append(latentStyleExceptionInfo86)
    latentStyles1.Append(latentStyleExceptionInfo87)
    latentStyles1.Append(latentStyleExceptionInfo88)
    latentStyles1.Append(latentStyleExceptionInfo89)
    latentStyles1.Append(latentStyleExceptionInfo90)
    latentStyles1.Append(latentStyleExceptionInfo91)
    latentStyles1.Append(latentStyleExceptionInfo92)
    latentStyles1.Append(latentStyleExceptionInfo93)
    latentStyles1.Append(latentStyleExceptionInfo94)
    latentStyles1.Append(latentStyleExceptionInfo95)
    latentStyles1.Append(latentStyleExceptionInfo96)
    latentStyles1.Append(latentStyleExceptionInfo97)
    latentStyles1.Append(latentStyleExceptionInfo98)
    latentStyles1.Append(latentStyleExceptionInfo99)
    latentStyles1.Append(latentStyleExceptionInfo100)
    latentStyles1.Append(latentStyleExceptionInfo101)
    latentStyles1.Append(latentStyleExceptionInfo102)
    latentStyles1.Append(latentStyleExceptionInfo103)
    latentStyles1.Append(latentStyleExceptionInfo104)
    latentStyles1.Append(latentStyleExceptionInfo105)
    latentStyles1.Append(latentStyleExceptionInfo106)
    latentStyles1.Append(latentStyleExceptionInfo107)
    latentStyles1.Append(latentStyleExceptionInfo108)
    latentStyles1.Append(latentStyleExceptionInfo109)
    latentStyles1.Append(latentStyleExceptionInfo110)
    latentStyles1.Append(latentStyleExceptionInfo111)
    latentStyles1.Append(latentStyleExceptionInfo112)
    latentStyles1.Append(latentStyleExceptionInfo113)
    latentStyles1.Append(latentStyleExceptionInfo114)
    latentStyles1.Append(latentStyleExceptionInfo115)
    latentStyles1.Append(latentStyleExceptionInfo116)
    latentStyles1.Append(latentStyleExceptionInfo117)
    latentStyles1.Append(latentStyleExceptionInfo118)
    latentStyles1.Append(latentStyleExceptionInfo119)
    latentStyles1.Append(latentStyleExceptionInfo120)
    latentStyles1.Append(latentStyleExceptionInfo121)
    latentStyles1.Append(latentStyleExceptionInfo122)
    latentStyles1.Append(latentStyleExceptionInfo123)
    latentStyles1.Append(latentStyleExceptionInfo124)
    latentStyles1.Append(latentStyleExceptionInfo125)
    latentStyles1.Append(latentStyleExceptionInfo126)
    latentStyles1.Append(latentStyleExceptionInfo127)
    latentStyles1.Append(latentStyleExceptionInfo128)
    latentStyles1.Append(latentStyleExceptionInfo129)
    latentStyles1.Append(latentStyleExceptionInfo130)
    latentStyles1.Append(latentStyleExceptionInfo131)
    latentStyles1.Append(latentStyleExceptionInfo132)
    latentStyles1.Append(latentStyleExceptionInfo133)
    latentStyles1.Append(latentStyleExceptionInfo134)
    latentStyles1.Append(latentStyleExceptionInfo135)
    latentStyles1.Append(latentStyleExceptionInfo136)
    latentStyles1.Append(latentStyleExceptionInfo137)

    ' Default is True, so any paragraph without a style reference uses Normal. It sets no
    ' properties of its own and takes everything from the document defaults: 11 pt minor theme
    ' font, 10 pt after, 1.15 line spacing. Several styles below name "Normal" in BasedOn or
    ' NextParagraphStyle, so the StyleId must not change without updating them.
    Dim style1 As New Style() With {.Type = StyleValues.Paragraph, .StyleId = "Normal", .[Default] = True}
    Dim styleName1 As New StyleName() With {.Val = "Normal"}
    ' PrimaryStyle, like SemiHidden and UnhideWhenUsed below, is an empty on/off element. Its
    ' presence alone means true, so no value is set.
    Dim primaryStyle1 As New PrimaryStyle

    style1.Append(styleName1)
    style1.Append(primaryStyle1)

    ' DefaultParagraphFont is the default character style and has no run properties. All four
    ' "...Char" styles below name it in BasedOn, so their formatting is purely what they set
    ' themselves.
    Dim style2 As New Style() With {.Type = StyleValues.Character, .StyleId = "DefaultParagraphFont", .[Default] = True}
    Dim styleName2 As New StyleName() With {.Val = "Default Paragraph Font"}
    Dim uIPriority1 As New UIPriority() With {.Val = 1}
    Dim semiHidden1 As New SemiHidden
    Dim unhideWhenUsed1 As New UnhideWhenUsed

    style2.Append(styleName2)
    style2.Append(uIPriority1)
    style2.Append(semiHidden1)
    style2.Append(unhideWhenUsed1)

    ' TableNormal is the default table style, and TableGrid below is based on it. Its properties
    ' apply to any table that names no style.
    Dim style3 As New Style() With {.Type = StyleValues.Table, .StyleId = "TableNormal", .[Default] = True}
    Dim styleName3 As New StyleName() With {.Val = "Normal Table"}
    Dim uIPriority2 As New UIPriority() With {.Val = 99}
    Dim semiHidden2 As New SemiHidden
    Dim unhideWhenUsed2 As New UnhideWhenUsed

    Dim styleTableProperties1 As New StyleTableProperties

    ' Table widths and indents in Dxa units are twentieths of a point, so 0 means the table starts
    ' flush with the text margin.
    Dim tableIndentation1 As New TableIndentation() With {.Width = 0, .Type = TableWidthUnitValues.Dxa}

    Dim tableCellMarginDefault1 As New TableCellMarginDefault

    ' Top and bottom cell margins are 0. Left and right are 108 Dxa, which is 5.4 pt (108 / 20).
    ' Left and right use the SDK's TableCellLeftMargin and TableCellRightMargin types, which take
    ' an Int16 width and TableWidthValues; hence the CType to Short. Top and bottom take a string
    ' width with TableWidthUnitValues.
    Dim topMargin1 As New TopMargin() With {.Width = "0", .Type = TableWidthUnitValues.Dxa}
    Dim tableCellLeftMargin1 As New TableCellLeftMargin() With {.Width = CType(108, Short), .Type = TableWidthValues.Dxa}
    Dim bottomMargin1 As New BottomMargin() With {.Width = "0", .Type = TableWidthUnitValues.Dxa}
    Dim tableCellRightMargin1 As New TableCellRightMargin() With {.Width = CType(108, Short), .Type = TableWidthValues.Dxa}

    ' The margins are appended top, left, bottom, right, which is the order the cell-margin
    ' element expects. StyleTableProperties then needs the indentation before the margins.
    tableCellMarginDefault1.Append(topMargin1)
    tableCellMarginDefault1.Append(tableCellLeftMargin1)
    tableCellMarginDefault1.Append(bottomMargin1)
    tableCellMarginDefault1.Append(tableCellRightMargin1)

    styleTableProperties1.Append(tableIndentation1)
    styleTableProperties1.Append(tableCellMarginDefault1)

    style3.Append(styleName3)
    style3.Append(uIPriority2)
    style3.Append(semiHidden2)
    style3.Append(unhideWhenUsed2)
    style3.Append(styleTableProperties1)

    ' NoList is the default numbering style; it carries only name and visibility flags and defines
    ' no numbering itself.
    Dim style4 As New Style() With {.Type = StyleValues.Numbering, .StyleId = "NoList", .[Default] = True}
    Dim styleName4 As New StyleName() With {.Val = "No List"}
    Dim uIPriority3 As New UIPriority() With {.Val = 99}
    Dim semiHidden3 As New SemiHidden
    Dim unhideWhenUsed3 As New UnhideWhenUsed

    style4.Append(styleName4)
    style4.Append(uIPriority3)
    style4.Append(semiHidden3)
    style4.Append(unhideWhenUsed3)

    ' BalloonText is a paragraph style with single spacing and 8 pt Tahoma. It is linked to
    ' BalloonTextChar further down: each LinkedStyle value must equal the partner's StyleId, and
    ' the two point at each other. Renaming either id requires updating both links.
    Dim style5 As New Style() With {.Type = StyleValues.Paragraph, .StyleId = "BalloonText"}
    Dim styleName5 As New StyleName() With {.Val = "Balloon Text"}
    Dim basedOn1 As New BasedOn() With {.Val = "Normal"}
    Dim linkedStyle1 As New LinkedStyle() With {.Val = "BalloonTextChar"}
    Dim uIPriority4 As New UIPriority() With {.Val = 99}
    Dim semiHidden4 As New SemiHidden
    Dim unhideWhenUsed4 As New UnhideWhenUsed
    ' Rsid values are written as fixed strings and carry no formatting; nothing in this method
    ' reads them.
    Dim rsid1 As New Rsid() With {.Val = "00A830FB"}

    Dim styleParagraphProperties1 As New StyleParagraphProperties

    ' After "0" and Line "240" with Auto override the defaults' 10 pt after and 1.15 lines. This
    ' gives exactly single-spaced paragraphs with no gap after.
    Dim spacingBetweenLines2 As New SpacingBetweenLines() With {.After = "0", .Line = "240", .LineRule = LineSpacingRuleValues.Auto}

    styleParagraphProperties1.Append(spacingBetweenLines2)

    Dim styleRunProperties1 As New StyleRunProperties

    Dim runFonts2 As New RunFonts() With {.Ascii = "Tahoma", .HighAnsi = "Tahoma", .ComplexScript = "Tahoma"}
    ' "16" half-points is 8 pt; the complex-script size on the next line keeps right-to-left text
    ' the same size.
    Dim fontSize2 As New FontSize() With {.Val = "16"}
    Dim fontSizeComplexScript2 As New FontSizeComplexScript() With {.Val = "16"}

    styleRunProperties1.Append(runFonts2)
    styleRunProperties1.Append(fontSize2)
    styleRunProperties1.Append(fontSizeComplexScript2)

    ' The children follow the schema sequence for a style: name, basedOn, link, uiPriority,
    ' semiHidden, unhideWhenUsed, rsid, then paragraph and run properties. Because Append adds at
    ' the end, the order of these lines is the order in the output.
    style5.Append(styleName5)
    style5.Append(basedOn1)
    style5.Append(linkedStyle1)
    style5.Append(uIPriority4)
    style5.Append(semiHidden4)
    style5.Append(unhideWhenUsed4)
    style5.Append(rsid1)
    style5.Append(styleParagraphProperties1)
    style5.Append(styleRunProperties1)

    ' This is the character half of the BalloonText pair. CustomStyle marks it as user-defined. It
    ' repeats the same Tahoma 8 pt run properties, so text formatted through either half looks the
    ' same. Unlike its paragraph partner it has no UnhideWhenUsed element, so it stays semi-hidden
    ' even after use.
    Dim style6 As New Style() With {.Type = StyleValues.Character, .StyleId = "BalloonTextChar", .CustomStyle = True}
    Dim styleName6 As New StyleName() With {.Val = "Balloon Text Char"}
    Dim basedOn2 As New BasedOn() With {.Val = "DefaultParagraphFont"}
    Dim linkedStyle2 As New LinkedStyle() With {.Val = "BalloonText"}
    Dim uIPriority5 As New UIPriority() With {.Val = 99}
    Dim semiHidden5 As New SemiHidden
    Dim rsid2 As New Rsid() With {.Val = "00A830FB"}

    Dim styleRunProperties2 As New StyleRunProperties

    Dim runFonts3 As New RunFonts() With {.Ascii = "Tahoma", .HighAnsi = "Tahoma", .ComplexScript = "Tahoma"}
    Dim fontSize3 As New FontSize() With {.Val = "16"}
    Dim fontSizeComplexScript3 As New FontSizeComplexScript() With {.Val = "16"}

    styleRunProperties2.Append(runFonts3)
    styleRunProperties2.Append(fontSize3)
    styleRunProperties2.Append(fontSizeComplexScript3)

    style6.Append(styleName6)
    style6.Append(basedOn2)
    style6.Append(linkedStyle2)
    style6.Append(uIPriority5)
    style6.Append(semiHidden5)
    style6.Append(rsid2)
    style6.Append(styleRunProperties2)

    ' TableGrid names TableNormal in BasedOn but restates the zero indent and the 108 Dxa side
    ' margins itself. It adds full borders and single-spaced, no-gap paragraph spacing for text
    ' inside cells.
    Dim style7 As New Style() With {.Type = StyleValues.Table, .StyleId = "TableGrid"}
    Dim styleName7 As New StyleName() With {.Val = "Table Grid"}
    Dim basedOn3 As New BasedOn() With {.Val = "TableNormal"}
    Dim uIPriority6 As New UIPriority() With {.Val = 59}
    Dim rsid3 As New Rsid() With {.Val = "00A830FB"}

    Dim styleParagraphProperties2 As New StyleParagraphProperties

    Dim spacingBetweenLines3 As New SpacingBetweenLines() With {.After = "0", .Line = "240", .LineRule = LineSpacingRuleValues.Auto}

    styleParagraphProperties2.Append(spacingBetweenLines3)

    Dim styleTableProperties2 As New StyleTableProperties

    Dim tableIndentation2 As New TableIndentation() With {.Width = 0, .Type = TableWidthUnitValues.Dxa}

    Dim tableBorders1 As New TableBorders

    ' Border sizes are in eighths of a point, so 4 is a 0.5 pt line. Space 0 leaves no gap, and
    ' color "auto" lets the consumer pick the contrasting default. All six borders are identical,
    ' so outer edges and inner grid lines look the same.
    Dim topBorder1 As New TopBorder() With {.Val = BorderValues.Single, .Color = "auto", .Size = CType(4, UInt32Value), .Space = CType(0, UInt32Value)}
    Dim leftBorder1 As New LeftBorder() With {.Val = BorderValues.Single, .Color = "auto", .Size = CType(4, UInt32Value), .Space = CType(0, UInt32Value)}
    Dim bottomBorder1 As New BottomBorder() With {.Val = BorderValues.Single, .Color = "auto", .Size = CType(4, UInt32Value), .Space = CType(0, UInt32Value)}
    Dim rightBorder1 As New RightBorder() With {.Val = BorderValues.Single, .Color = "auto", .Size = CType(4, UInt32Value), .Space = CType(0, UInt32Value)}
    Dim insideHorizontalBorder1 As New InsideHorizontalBorder() With {.Val = BorderValues.Single, .Color = "auto", .Size = CType(4, UInt32Value), .Space = CType(0, UInt32Value)}
    Dim insideVerticalBorder1 As New InsideVerticalBorder() With {.Val = BorderValues.Single, .Color = "auto", .Size = CType(4, UInt32Value), .Space = CType(0, UInt32Value)}

    ' Borders are appended top, left, bottom, right, inside-horizontal, inside-vertical, the
    ' sequence the table-borders element expects. Inside StyleTableProperties, the indentation,
    ' borders and cell margins follow the same ordering rule.
    tableBorders1.Append(topBorder1)
    tableBorders1.Append(leftBorder1)
    tableBorders1.Append(bottomBorder1)
    tableBorders1.Append(rightBorder1)
    tableBorders1.Append(insideHorizontalBorder1)
    tableBorders1.Append(insideVerticalBorder1)

    Dim tableCellMarginDefault2 As New TableCellMarginDefault

    Dim topMargin2 As New TopMargin() With {.Width = "0", .Type = TableWidthUnitValues.Dxa}
    Dim tableCellLeftMargin2 As New TableCellLeftMargin() With {.Width = CType(108, Short), .Type = TableWidthValues.Dxa}
    Dim bottomMargin2 As New BottomMargin() With {.Width = "0", .Type = TableWidthUnitValues.Dxa}
    Dim tableCellRightMargin2 As New TableCellRightMargin() With {.Width = CType(108, Short), .Type = TableWidthValues.Dxa}

    tableCellMarginDefault2.Append(topMargin2)
    tableCellMarginDefault2.Append(tableCellLeftMargin2)
    tableCellMarginDefault2.Append(bottomMargin2)
    tableCellMarginDefault2.Append(tableCellRightMargin2)

    styleTableProperties2.Append(tableIndentation2)
    styleTableProperties2.Append(tableBorders1)
    styleTableProperties2.Append(tableCellMarginDefault2)

    style7.Append(styleName7)
    style7.Append(basedOn3)
    style7.Append(uIPriority6)
    style7.Append(rsid3)
    style7.Append(styleParagraphProperties2)
    style7.Append(styleTableProperties2)

    ' The StyleId is "Header" but the display name is lower-case "header". References such as the
    ' HeaderChar link use the id, not the name.
    Dim style8 As New Style() With {.Type = StyleValues.Paragraph, .StyleId = "Header"}
    Dim styleName8 As New StyleName() With {.Val = "header"}
    Dim basedOn4 As New BasedOn() With {.Val = "Normal"}
    Dim linkedStyle3 As New LinkedStyle() With {.Val = "HeaderChar"}
    Dim uIPriority7 As New UIPriority() With {.Val = 99}
    Dim unhideWhenUsed5 As New UnhideWhenUsed
    Dim rsid4 As New Rsid() With {.Val = "00BB6686"}

    Dim styleParagraphProperties3 As New StyleParagraphProperties

    Dim tabs1 As New Tabs

    ' Tab positions are in twentieths of a point. 4680 is 3.25 inches for the centre tab, and 9360
    ' is 6.5 inches for the right tab. The centre stop is exactly half the right stop, so centred
    ' text sits midway between the left margin and the right-aligned stop.
    Dim tabStop1 As New TabStop() With {.Val = TabStopValues.Center, .Position = 4680}
    Dim tabStop2 As New TabStop() With {.Val = TabStopValues.Right, .Position = 9360}

    tabs1.Append(tabStop1)
    tabs1.Append(tabStop2)
    Dim spacingBetweenLines4 As New SpacingBetweenLines() With {.After = "0", .Line = "240", .LineRule = LineSpacingRuleValues.Auto}

    ' Tabs must precede spacing inside paragraph properties, so they are appended first. The
    ' Footer style further down uses the same order.
    styleParagraphProperties3.Append(tabs1)
    styleParagraphProperties3.Append(spacingBetweenLines4)

    style8.Append(styleName8)
    style8.Append(basedOn4)
    style8.Append(linkedStyle3)
    style8.Append(uIPriority7)
    style8.Append(unhideWhenUsed5)
    style8.Append(rsid4)
    style8.Append(styleParagraphProperties3)

    ' HeaderChar sets no run properties. Applying it as a character style adds nothing beyond
    ' DefaultParagraphFont; it exists to complete the link with Header.
    Dim style9 As New Style() With {.Type = StyleValues.Character, .StyleId = "HeaderChar", .CustomStyle = True}
    Dim styleName9 As New StyleName() With {.Val = "Header Char"}
    Dim basedOn5 As New BasedOn() With {.Val = "DefaultParagraphFont"}
    Dim linkedStyle4 As New LinkedStyle() With {.Val = "Header"}
    Dim uIPriority8 As New UIPriority() With {.Val = 99}
    Dim rsid5 As New Rsid() With {.Val = "00BB6686"}

    style9.Append(styleName9)
    style9.Append(basedOn5)
    style9.Append(linkedStyle4)
    style9.Append(uIPriority8)
    style9.Append(rsid5)

    ' Footer repeats the Header construction with its own ids and its own tab and spacing objects.
    ' Changing one style's layout does not change the other.
    Dim style10 As New Style() With {.Type = StyleValues.Paragraph, .StyleId = "Footer"}
    Dim styleName10 As New StyleName() With {.Val = "footer"}
    Dim basedOn6 As New BasedOn() With {.Val = "Normal"}
    Dim linkedStyle5 As New LinkedStyle() With {.Val = "FooterChar"}
    Dim uIPriority9 As New UIPriority() With {.Val = 99}
    Dim unhideWhenUsed6 As New UnhideWhenUsed
    Dim rsid6 As New Rsid() With {.Val = "00BB6686"}

    Dim styleParagraphProperties4 As New StyleParagraphProperties

    Dim tabs2 As New Tabs

    Dim tabStop3 As New TabStop() With {.Val = TabStopValues.Center, .Position = 4680}
    Dim tabStop4 As New TabStop() With {.Val = TabStopValues.Right, .Position = 9360}

    tabs2.Append(tabStop3)
    tabs2.Append(tabStop4)
    Dim spacingBetweenLines5 As New SpacingBetweenLines() With {.After = "0", .Line = "240", .LineRule = LineSpacingRuleValues.Auto}

    styleParagraphProperties4.Append(tabs2)
    styleParagraphProperties4.Append(spacingBetweenLines5)

    style10.Append(styleName10)
    style10.Append(basedOn6)
    style10.Append(linkedStyle5)
    style10.Append(uIPriority9)
    style10.Append(unhideWhenUsed6)
    style10.Append(rsid6)
    style10.Append(styleParagraphProperties4)

    ' FooterChar mirrors HeaderChar: linked back to Footer, based on DefaultParagraphFont, and
    ' with no run properties of its own.
    Dim style11 As New Style() With {.Type = StyleValues.Character, .StyleId = "FooterChar", .CustomStyle = True}
    Dim styleName11 As New StyleName() With {.Val = "Footer Char"}
    Dim basedOn7 As New BasedOn() With {.Val = "DefaultParagraphFont"}
    Dim linkedStyle6 As New LinkedStyle() With {.Val = "Footer"}
    Dim uIPriority10 As New UIPriority() With {.Val = 99}
    Dim rsid7 As New Rsid() With {.Val = "00BB6686"}

    style11.Append(styleName11)
    style11.Append(basedOn7)
    style11.Append(linkedStyle6)
    style11.Append(uIPriority10)
    style11.Append(rsid7)

    ' NextParagraphStyle "Normal" means a paragraph created after an Intense Quote paragraph
    ' returns to Normal instead of continuing the quote. PrimaryStyle and priority 30 match the
    ' latent entry for Intense Quote.
    Dim style12 As New Style() With {.Type = StyleValues.Paragraph, .StyleId = "IntenseQuote"}
    Dim styleName12 As New StyleName() With {.Val = "Intense Quote"}
    Dim basedOn8 As New BasedOn() With {.Val = "Normal"}
    Dim nextParagraphStyle1 As New NextParagraphStyle() With {.Val = "Normal"}
    Dim linkedStyle7 As New LinkedStyle() With {.Val = "IntenseQuoteChar"}
    Dim uIPriority11 As New UIPriority() With {.Val = 30}
    Dim primaryStyle2 As New PrimaryStyle
    Dim rsid8 As New Rsid() With {.Val = "00BB6686"}

    Dim styleParagraphProperties5 As New StyleParagraphProperties

    Dim paragraphBorders1 As New ParagraphBorders

    ' The bottom border is a single 0.5 pt line (size 4 in eighths) with a 4 pt gap (Space is in
    ' points) between text and line. ThemeColor Accent1 ties it to the theme, and the fixed hex in
    ' Color is the RGB written alongside it. The run color further down pairs the same two values.
    Dim bottomBorder2 As New BottomBorder() With {.Val = BorderValues.Single, .Color = "4F81BD", .ThemeColor = ThemeColorValues.Accent1, .Size = CType(4, UInt32Value), .Space = CType(4, UInt32Value)}

    paragraphBorders1.Append(bottomBorder2)
    ' Before "200" is 10 pt and After "280" is 14 pt. Line is not set, so the 1.15 spacing from
    ' the document defaults still applies.
    Dim spacingBetweenLines6 As New SpacingBetweenLines() With {.Before = "200", .After = "280"}
    ' Left and right indents of 936 twentieths of a point are 0.65 inch each, so the quote is
    ' narrowed equally from both sides.
    Dim indentation1 As New Indentation() With {.Left = "936", .Right = "936"}

    styleParagraphProperties5.Append(paragraphBorders1)
    styleParagraphProperties5.Append(spacingBetweenLines6)
    styleParagraphProperties5.Append(indentation1)

    Dim styleRunProperties3 As New StyleRunProperties

    ' Bold and Italic are empty on/off elements, so presence means on. The complex-script variants
    ' are added separately, because right-to-left runs read BoldComplexScript and
    ' ItalicComplexScript rather than Bold and Italic.
    Dim bold1 As New Bold
    Dim boldComplexScript1 As New BoldComplexScript
    Dim italic1 As New Italic
    Dim italicComplexScript1 As New ItalicComplexScript
    Dim color1 As New Color() With {.Val = "4F81BD", .ThemeColor = ThemeColorValues.Accent1}

    styleRunProperties3.Append(bold1)
    styleRunProperties3.Append(boldComplexScript1)
    styleRunProperties3.Append(italic1)
    styleRunProperties3.Append(italicComplexScript1)
    styleRunProperties3.Append(color1)

    style12.Append(styleName12)
    style12.Append(basedOn8)
    style12.Append(nextParagraphStyle1)
    style12.Append(linkedStyle7)
    style12.Append(uIPriority11)
    style12.Append(primaryStyle2)
    style12.Append(rsid8)
    style12.Append(styleParagraphProperties5)
    style12.Append(styleRunProperties3)

    ' The linked character style repeats only the run formatting (bold, italic, accent colour). A
    ' character style cannot carry the border, spacing or indentation of its paragraph partner, so
    ' those stay with IntenseQuote.
    Dim style13 As New Style() With {.Type = StyleValues.Character, .StyleId = "IntenseQuoteChar", .CustomStyle = True}
    Dim styleName13 As New StyleName() With {.Val = "Intense Quote Char"}
    Dim basedOn9 As New BasedOn() With {.Val = "DefaultParagraphFont"}
    Dim linkedStyle8 As New LinkedStyle() With {.Val = "IntenseQuote"}
    Dim uIPriority12 As New UIPriority() With {.Val = 30}
    Dim rsid9 As New Rsid() With {.Val = "00BB6686"}

    Dim styleRunProperties4 As New StyleRunProperties

    Dim bold2 As New Bold
    Dim boldComplexScript2 As New BoldComplexScript
    Dim italic2 As New Italic
    Dim italicComplexScript2 As New ItalicComplexScript
    Dim color2 As New Color() With {.Val = "4F81BD", .ThemeColor = ThemeColorValues.Accent1}

    styleRunProperties4.Append(bold2)
    styleRunProperties4.Append(boldComplexScript2)
    styleRunProperties4.Append(italic2)
    styleRunProperties4.Append(italicComplexScript2)
    styleRunProperties4.Append(color2)

    style13.Append(styleName13)
    style13.Append(basedOn9)
    style13.Append(linkedStyle8)
    style13.Append(uIPriority12)
    style13.Append(rsid9)
    style13.Append(styleRunProperties4)

    ' Caption is not linked to any character style. Its display name "caption" is the same name
    ' the latent exception uses, and NextParagraphStyle sends the following paragraph back to
    ' Normal.
    Dim style14 As New Style() With {.Type = StyleValues.Paragraph, .StyleId = "Caption"}
    Dim styleName14 As New StyleName() With {.Val = "caption"}
    Dim basedOn10 As New BasedOn() With {.Val = "Normal"}
    Dim nextParagraphStyle2 As New NextParagraphStyle() With {.Val = "Normal"}
    Dim uIPriority13 As New UIPriority() With {.Val = 35}
    Dim unhideWhenUsed7 As New UnhideWhenUsed
    Dim primaryStyle3 As New PrimaryStyle
    Dim rsid10 As New Rsid() With {.Val = "001F7BD3"}

    Dim styleParagraphProperties6 As New StyleParagraphProperties

    ' Only Line "240" with Auto is set, giving single spacing. After is omitted, so captions keep
    ' the 10 pt gap from the document defaults.
    Dim spacingBetweenLines7 As New SpacingBetweenLines() With {.Line = "240", .LineRule = LineSpacingRuleValues.Auto}

    styleParagraphProperties6.Append(spacingBetweenLines7)

    Dim styleRunProperties5 As New StyleRunProperties

    Dim bold3 As New Bold
    Dim boldComplexScript3 As New BoldComplexScript
    Dim color3 As New Color() With {.Val = "4F81BD", .ThemeColor = ThemeColorValues.Accent1}
    ' "18" half-points is 9 pt, set for both Latin and complex-script runs, together with bold and
    ' the Accent1 theme colour.
    Dim fontSize4 As New FontSize() With {.Val = "18"}
    Dim fontSizeComplexScript4 As New FontSizeComplexScript() With {.Val = "18"}

    styleRunProperties5.Append(bold3)
    styleRunProperties5.Append(boldComplexScript3)
    styleRunProperties5.Append(color3)
    styleRunProperties5.Append(fontSize4)
    styleRunProperties5.Append(fontSizeComplexScript4)

    style14.Append(styleName14)
    style14.Append(basedOn10)
    style14.Append(nextParagraphStyle2)
    style14.Append(uIPriority13)
    style14.Append(unhideWhenUsed7)
    style14.Append(primaryStyle3)
    style14.Append(rsid10)
    style14.Append(styleParagraphProperties6)
    style14.Append(styleRunProperties5)

    ' Defaults, latent styles and then styles 1 through 14 are appended in creation order. A new
    ' style object must be added here as well, or it is built and then dropped.
    styles1.Append(docDefaults1)
    styles1.Append(latentStyles1)
    styles1.Append(style1)
    styles1.Append(style2)
    styles1.Append(style3)
    styles1.Append(style4)
    styles1.Append(style5)
    styles1.Append(style6)
    styles1.Append(style7)
    styles1.Append(style8)
    styles1.Append(style9)
    styles1.Append(style10)
    styles1.Append(style11)
    styles1.Append(style12)
    styles1.Append(style13)
    styles1.Append(style14)

    ' Assigning the finished tree as the part's Styles root is the method's only effect on the
    ' part. Everything above runs first, so a failure anywhere above leaves the part untouched.
    stylesWithEffectsPart2.Styles = styles1

  End Sub


#End Region
End Class
