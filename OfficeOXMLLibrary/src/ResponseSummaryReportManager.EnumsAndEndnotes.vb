' Holds the report manager's enumerations and the fixed Open XML content written into a
' word-processing package: an endnotes part with only the two separator endnotes, a font table
' that declares four fonts, and the package's core properties. Each generator builds a complete
' element tree in memory and then assigns it as the root of the part it receives. The caller must
' therefore create that part and add it to the package first. The only state these methods read is
' ReportName, which supplies the title; everything else comes from their parameters or from Now.
Imports DocumentFormat.OpenXml.Wordprocessing
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml
Imports System.ComponentModel

Partial Public Class ResponseSummaryReportManager
    Implements INotifyPropertyChanged

#Region "Enumerations"

    Public Enum ThemeEnumeration
        Standard
    End Enum

    ''' <summary>
    ''' Values are numbered from zero in declaration order, so HorizontalBar is 0, VerticalBar is 1
    ''' and Pie is 2.
    ''' </summary>
    Public Enum ChartTypeEnumeration
        HorizontalBar
        VerticalBar
        Pie
    End Enum

    ''' <summary>
    ''' Names the columns of the answer response summary table; being private, only this class can
    ''' refer to them.
    ''' </summary>
    Private Enum AnswerResponseSummaryFieldTypeEnumeration
        AnswerLabelField
        ResponseCountField
        ResponsePercentField
        AnswerTextField
    End Enum

    ''' <summary>
    ''' The answer, text message and team score summaries each declare the same four row kinds in
    ''' their own enum, so a value from one cannot be passed where another is expected without a
    ''' cast.
    ''' </summary>
    Private Enum AnswerResponseSummaryRowTypeEnumeration
        Header
        BodyNormal
        BodyHighlighted
        Footer
    End Enum

    Private Enum TextMessageSummaryFieldTypeEnumeration
        TextMessageDateTimeField
        TextMessageField
    End Enum

    Private Enum TextMessageSummaryRowTypeEnumeration
        Header
        BodyNormal
        BodyHighlighted
        Footer
    End Enum

    ''' <summary>
    ''' Names the columns of the team score summary table, parallel to the answer and text message
    ''' field enums.
    ''' </summary>
    Private Enum TeamScoreSummaryFieldTypeEnumeration
        TeamOrdinalField
        TeamSlideScoreField
        TeamTotalScoreField
        TeamNameField
    End Enum

    Private Enum TeamScoreSummaryRowTypeEnumeration
        Header
        BodyNormal
        BodyHighlighted
        Footer
    End Enum

    ''' <summary>
    ''' Visual Basic identifiers cannot begin with a digit, hence the leading underscore; _4x3 is 0,
    ''' _16x10 is 1 and _16x9 is 2.
    ''' </summary>
    Public Enum AspectRatioEnumeration
        _4x3
        _16x10
        _16x9
    End Enum

#End Region

#Region "XMLAPIs"

#Region "GenerateEndnotesPartContent"

    Private Sub GenerateEndnotesPartContent(endnotesPart1 As EndnotesPart)
        Dim endnotes As Endnotes = New Endnotes()
        ' Marking w14 and wp14 ignorable lets a consumer that does not understand those extension
        ' namespaces skip their content instead of rejecting the part; both prefixes are declared
        ' below so the attribute resolves.
        endnotes.MCAttributes = New MarkupCompatibilityAttributes With {
        .Ignorable = "w14 wp14"}
        endnotes.AddNamespaceDeclaration("wpc", "http://schemas.microsoft.com/office/word/2010/wordprocessingCanvas")
        endnotes.AddNamespaceDeclaration("mc", "http://schemas.openxmlformats.org/markup-compatibility/2006")
        endnotes.AddNamespaceDeclaration("o", "urn:schemas-microsoft-com:office:office")
        endnotes.AddNamespaceDeclaration("r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships")
        endnotes.AddNamespaceDeclaration("m", "http://schemas.openxmlformats.org/officeDocument/2006/math")
        endnotes.AddNamespaceDeclaration("v", "urn:schemas-microsoft-com:vml")
        endnotes.AddNamespaceDeclaration("wp14", "http://schemas.microsoft.com/office/word/2010/wordprocessingDrawing")
        endnotes.AddNamespaceDeclaration("wp", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing")
        endnotes.AddNamespaceDeclaration("w10", "urn:schemas-microsoft-com:office:word")
        endnotes.AddNamespaceDeclaration("w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main")
        endnotes.AddNamespaceDeclaration("w14", "http://schemas.microsoft.com/office/word/2010/wordml")
        endnotes.AddNamespaceDeclaration("wpg", "http://schemas.microsoft.com/office/word/2010/wordprocessingGroup")
        endnotes.AddNamespaceDeclaration("wpi", "http://schemas.microsoft.com/office/word/2010/wordprocessingInk")
        endnotes.AddNamespaceDeclaration("wne", "http://schemas.microsoft.com/office/word/2006/wordml")
        endnotes.AddNamespaceDeclaration("wps", "http://schemas.microsoft.com/office/word/2010/wordprocessingShape")

        ' Id -1 keeps this separator distinct from the continuation separator (0) and from
        ' endnotes with positive ids, since ids must be unique within the part.
        Dim endnote1 As Endnote = New Endnote With {
        .Type = FootnoteEndnoteValues.Separator,
        .Id = -1}

        ' The rsid attributes are revision-tracking identifiers copied as literals; they do not
        ' affect layout.
        Dim paragraph1 As Paragraph = New Paragraph With {
            .RsidParagraphAddition = "004D6497",
            .RsidParagraphProperties = "00BB6686",
            .RsidRunAdditionDefault = "004D6497"}

        Dim paragraphProperties1 As ParagraphProperties = New ParagraphProperties()
        ' Under the Auto rule, Line is counted in 240ths of a line, so 240 gives single spacing,
        ' and After of 0 removes the gap below the separator.
        Dim spacingBetweenLines3 As SpacingBetweenLines = New SpacingBetweenLines With {
            .After = "0",
            .Line = "240",
            .LineRule = LineSpacingRuleValues.Auto}

        paragraphProperties1.Append(spacingBetweenLines3)

        Dim run1 As Run = New Run()
        Dim separatorMark1 As SeparatorMark = New SeparatorMark()

        run1.Append(separatorMark1)

        ' Paragraph properties must come before runs for the schema to validate, so this append
        ' order matters.
        paragraph1.Append(paragraphProperties1)
        paragraph1.Append(run1)

        endnote1.Append(paragraph1)

        ' The continuation separator is the line drawn when an endnote carries over onto a
        ' following page.
        Dim endnote2 As Endnote = New Endnote With {
        .Type = FootnoteEndnoteValues.ContinuationSeparator,
        .Id = 0}

        Dim paragraph2 As Paragraph = New Paragraph With {
            .RsidParagraphAddition = "004D6497",
            .RsidParagraphProperties = "00BB6686",
            .RsidRunAdditionDefault = "004D6497"}

        ' A fresh spacing element is built because an Open XML element can have only one parent;
        ' appending spacingBetweenLines3 a second time would throw.
        Dim paragraphProperties2 As ParagraphProperties = New ParagraphProperties()
        Dim spacingBetweenLines4 As SpacingBetweenLines = New SpacingBetweenLines With {
            .After = "0",
            .Line = "240",
            .LineRule = LineSpacingRuleValues.Auto}

        paragraphProperties2.Append(spacingBetweenLines4)

        Dim run2 As Run = New Run()
        Dim continuationSeparatorMark1 As ContinuationSeparatorMark = New ContinuationSeparatorMark()

        run2.Append(continuationSeparatorMark1)

        paragraph2.Append(paragraphProperties2)
        paragraph2.Append(run2)

        endnote2.Append(paragraph2)

        ' The separator is appended first and the continuation separator second, matching their
        ' ids -1 and 0.
        endnotes.Append(endnote1)
        endnotes.Append(endnote2)

        ' Assigning the root replaces any tree the part already held; the content is written out
        ' when the package is saved.
        endnotesPart1.Endnotes = endnotes

    End Sub

#End Region

#Region "GenerateFontTablePart2Content"

    ' Generates content of fontTablePart2.
    Private Sub GenerateFontTablePart2Content(fontTablePart2 As FontTablePart)
        ' The ignorable list names w14, and the mc prefix it depends on is declared just below.
        Dim fonts As Fonts = New Fonts With {
            .MCAttributes = New MarkupCompatibilityAttributes With {
                .Ignorable = "w14"}}
        fonts.AddNamespaceDeclaration("mc", "http://schemas.openxmlformats.org/markup-compatibility/2006")
        fonts.AddNamespaceDeclaration("r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships")
        fonts.AddNamespaceDeclaration("w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main")
        fonts.AddNamespaceDeclaration("w14", "http://schemas.microsoft.com/office/word/2010/wordml")

        ' Each font's children are appended in the schema's sequence order (panose, charset,
        ' family, pitch, signature); Append does not reorder them, so swapping these lines yields
        ' an invalid font entry.
        Dim font1 As Font = New Font With {
            .Name = "Calibri"}
        Dim panose1Number1 As Panose1Number = New Panose1Number With {
            .Val = "020F0502020204030204"}
        Dim fontCharSet1 As FontCharSet = New FontCharSet With {
            .Val = "00"}
        ' Swiss marks a sans-serif family and Roman a serif one, which a consumer can use to
        ' choose a substitute when the named font is not installed.
        Dim fontFamily1 As FontFamily = New FontFamily With {
            .Val = FontFamilyValues.Swiss}
        Dim pitch1 As Pitch = New Pitch With {
            .Val = FontPitchValues.Variable}
        ' These signature values are literals describing which character ranges and code pages the
        ' font covers; nothing here computes them.
        Dim fontSignature1 As FontSignature = New FontSignature With {
            .UnicodeSignature0 = "E10002FF",
            .UnicodeSignature1 = "4000ACFF",
            .UnicodeSignature2 = "00000009",
            .UnicodeSignature3 = "00000000",
            .CodePageSignature0 = "0000019F",
            .CodePageSignature1 = "00000000"}

        font1.Append(panose1Number1)
        font1.Append(fontCharSet1)
        font1.Append(fontFamily1)
        font1.Append(pitch1)
        font1.Append(fontSignature1)

        Dim font2 As Font = New Font With {
            .Name = "Times New Roman"}
        Dim panose1Number2 As Panose1Number = New Panose1Number With {
            .Val = "02020603050405020304"}
        Dim fontCharSet2 As FontCharSet = New FontCharSet With {
            .Val = "00"}
        Dim fontFamily2 As FontFamily = New FontFamily With {
            .Val = FontFamilyValues.Roman}
        Dim pitch2 As Pitch = New Pitch With {
            .Val = FontPitchValues.Variable}
        Dim fontSignature2 As FontSignature = New FontSignature With {
            .UnicodeSignature0 = "E0002AFF",
            .UnicodeSignature1 = "C0007841",
            .UnicodeSignature2 = "00000009",
            .UnicodeSignature3 = "00000000",
            .CodePageSignature0 = "000001FF",
            .CodePageSignature1 = "00000000"}

        font2.Append(panose1Number2)
        font2.Append(fontCharSet2)
        font2.Append(fontFamily2)
        font2.Append(pitch2)
        font2.Append(fontSignature2)

        Dim font3 As Font = New Font With {
            .Name = "Tahoma"}
        Dim panose1Number3 As Panose1Number = New Panose1Number With {
            .Val = "020B0604030504040204"}
        Dim fontCharSet3 As FontCharSet = New FontCharSet With {
            .Val = "00"}
        Dim fontFamily3 As FontFamily = New FontFamily With {
            .Val = FontFamilyValues.Swiss}
        Dim pitch3 As Pitch = New Pitch With {
            .Val = FontPitchValues.Variable}
        Dim fontSignature3 As FontSignature = New FontSignature With {
            .UnicodeSignature0 = "E1002EFF",
            .UnicodeSignature1 = "C000605B",
            .UnicodeSignature2 = "00000029",
            .UnicodeSignature3 = "00000000",
            .CodePageSignature0 = "000101FF",
            .CodePageSignature1 = "00000000"}

        font3.Append(panose1Number3)
        font3.Append(fontCharSet3)
        font3.Append(fontFamily3)
        font3.Append(pitch3)
        font3.Append(fontSignature3)

        Dim font4 As Font = New Font With {
            .Name = "Cambria"}
        Dim panose1Number4 As Panose1Number = New Panose1Number With {
            .Val = "02040503050406030204"}
        Dim fontCharSet4 As FontCharSet = New FontCharSet With {
            .Val = "00"}
        Dim fontFamily4 As FontFamily = New FontFamily With {
            .Val = FontFamilyValues.Roman}
        Dim pitch4 As Pitch = New Pitch With {
            .Val = FontPitchValues.Variable}
        Dim fontSignature4 As FontSignature = New FontSignature With {
            .UnicodeSignature0 = "E00002FF",
            .UnicodeSignature1 = "400004FF",
            .UnicodeSignature2 = "00000000",
            .UnicodeSignature3 = "00000000",
            .CodePageSignature0 = "0000019F",
            .CodePageSignature1 = "00000000"}

        font4.Append(panose1Number4)
        font4.Append(fontCharSet4)
        font4.Append(fontFamily4)
        font4.Append(pitch4)
        font4.Append(fontSignature4)

        fonts.Append(font1)
        fonts.Append(font2)
        fonts.Append(font3)
        fonts.Append(font4)

        ' This replaces the part's root, so the part passed in must already be attached to the
        ' package being built.
        fontTablePart2.Fonts = fonts

    End Sub

#End Region

#End Region

#Region "Helpers"

    ' Sets the OpenXmlPackage's File Properties
    Private Sub SetPackageProperties(ByVal document As OpenXmlPackage)
        ' Creator and LastModifiedBy are fixed literals and do not reflect the user running the
        ' program.
        document.PackageProperties.Creator = "Dorravo"
        ' The title is read from ReportName at call time, so ReportName has to be set before this
        ' helper runs or the package keeps whatever value it held.
        document.PackageProperties.Title = ReportName
        ' Revision is a string property, so the first revision is written as "1" rather than a
        ' number.
        document.PackageProperties.Revision = "1"
        ' Now is evaluated separately for Created, Modified and LastPrinted, so the three
        ' timestamps can differ by a few ticks, and all use local time.
        document.PackageProperties.Created = Now
        document.PackageProperties.Modified = Now
        document.PackageProperties.LastModifiedBy = "Dorravo"
        document.PackageProperties.LastPrinted = Now
    End Sub

#End Region

End Class
