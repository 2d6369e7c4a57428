' Builds the footnotes part of a Word package with only the two special footnotes Word uses for
' the line that separates footnotes from body text: a separator and a continuation separator. Each
' gets one paragraph with tight spacing and one run holding the matching mark. The tree is built
' from the inside out and assigned to the part only at the end, so the part's root is replaced in
' a single step.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Validation
Imports System.Drawing

Imports DFOVML = DocumentFormat.OpenXml.Vml
Imports DO14WP14 = DocumentFormat.OpenXml.Office2010.Drawing
Imports DO15WP16 = DocumentFormat.OpenXml.Office2013.Drawing
Imports DO16WP16DG = DocumentFormat.OpenXml.Office2016.Drawing
Imports DO16WP16CID = DocumentFormat.OpenXml.Office2016.Drawing.ChartDrawing
Imports DVML = DocumentFormat.OpenXml.Vml
Imports DW = DocumentFormat.OpenXml.Drawing.Wordprocessing
Imports DWP = DocumentFormat.OpenXml.Drawing.Wordprocessing
Imports DDATM = DocumentFormat.OpenXml.Drawing.Charts
Imports DC = DocumentFormat.OpenXml.Drawing
Imports M = DocumentFormat.OpenXml.Math
Imports OXML = DocumentFormat.OpenXml.Wordprocessing
Imports PIC = DocumentFormat.OpenXml.Drawing.Pictures

Partial Public Class ResponseSummaryReportManager
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "GenerateFootnotesPartContent"

    ' Generates content of footnotesPart1.
    Private Sub GenerateFootnotesPartContent(ByVal footnotesPart1 As FootnotesPart)
        Dim footnotes1 As Wordprocessing.Footnotes = New Wordprocessing.Footnotes()
        ' The prefixes listed in Ignorable must also be declared on this element, which is why w14
        ' and wp14 appear among the declarations below.
        footnotes1.MCAttributes = New MarkupCompatibilityAttributes() With {
        .Ignorable = "w14 wp14"
    }
        footnotes1.AddNamespaceDeclaration("wpc", "http://schemas.microsoft.com/office/word/2010/wordprocessingCanvas")
        footnotes1.AddNamespaceDeclaration("mc", "http://schemas.openxmlformats.org/markup-compatibility/2006")
        footnotes1.AddNamespaceDeclaration("o", "urn:schemas-microsoft-com:office:office")
        footnotes1.AddNamespaceDeclaration("r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships")
        footnotes1.AddNamespaceDeclaration("m", "http://schemas.openxmlformats.org/officeDocument/2006/math")
        footnotes1.AddNamespaceDeclaration("v", "urn:schemas-microsoft-com:vml")
        footnotes1.AddNamespaceDeclaration("wp14", "http://schemas.microsoft.com/office/word/2010/wordprocessingDrawing")
        footnotes1.AddNamespaceDeclaration("wp", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing")
        footnotes1.AddNamespaceDeclaration("w10", "urn:schemas-microsoft-com:office:word")
        footnotes1.AddNamespaceDeclaration("w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main")
        footnotes1.AddNamespaceDeclaration("w14", "http://schemas.microsoft.com/office/word/2010/wordml")
        footnotes1.AddNamespaceDeclaration("wpg", "http://schemas.microsoft.com/office/word/2010/wordprocessingGroup")
        footnotes1.AddNamespaceDeclaration("wpi", "http://schemas.microsoft.com/office/word/2010/wordprocessingInk")
        footnotes1.AddNamespaceDeclaration("wne", "http://schemas.microsoft.com/office/word/2006/wordml")
        footnotes1.AddNamespaceDeclaration("wps", "http://schemas.microsoft.com/office/word/2010/wordprocessingShape")

        ' Id -1 and Id 0 are reserved here for the separator footnotes, so any ordinary footnote
        ' added to this part needs a different id to keep ids unique.
        Dim footnote1 As Wordprocessing.Footnote = New Wordprocessing.Footnote() With {
        .Type = Wordprocessing.FootnoteEndnoteValues.Separator,
        .Id = -1
    }

        ' The Rsid values are revision-save identifiers written as eight hex digits, and they
        ' carry no layout meaning.
        Dim paragraph700 As Wordprocessing.Paragraph = New Wordprocessing.Paragraph() With {
        .RsidParagraphAddition = "004D6497",
        .RsidParagraphProperties = "00BB6686",
        .RsidRunAdditionDefault = "004D6497"
    }

        Dim paragraphProperties700 As Wordprocessing.ParagraphProperties = New Wordprocessing.ParagraphProperties()

        ' After is in twentieths of a point, so "0" means no space after the paragraph. With the
        ' Auto rule, Line is in 240ths of a line, so 240/240 gives single spacing. This keeps the
        ' separator line from adding extra height above the footnotes.
        Dim spacingBetweenLines500 As Wordprocessing.SpacingBetweenLines = New Wordprocessing.SpacingBetweenLines() With {
        .After = "0",
        .Line = "240",
        .LineRule = Wordprocessing.LineSpacingRuleValues.Auto
    }

        paragraphProperties700.Append(spacingBetweenLines500)

        Dim run400 As Wordprocessing.Run = New Wordprocessing.Run()
        Dim separatorMark1 As Wordprocessing.SeparatorMark = New Wordprocessing.SeparatorMark()

        run400.Append(separatorMark1)

        ' Paragraph properties must come before the run in WordprocessingML, so this append order
        ' matters.
        paragraph700.Append(paragraphProperties700)
        paragraph700.Append(run400)

        footnote1.Append(paragraph700)

        ' The continuation separator is used when a footnote runs onto the next page. It mirrors
        ' the separator footnote except for its type, id and mark.
        Dim footnote2 As Wordprocessing.Footnote = New Wordprocessing.Footnote() With {
        .Type = Wordprocessing.FootnoteEndnoteValues.ContinuationSeparator,
        .Id = 0
    }

        Dim paragraph701 As Wordprocessing.Paragraph = New Wordprocessing.Paragraph() With {
        .RsidParagraphAddition = "004D6497",
        .RsidParagraphProperties = "00BB6686",
        .RsidRunAdditionDefault = "004D6497"
    }

        Dim paragraphProperties701 As Wordprocessing.ParagraphProperties = New Wordprocessing.ParagraphProperties()

        Dim spacingBetweenLines501 As Wordprocessing.SpacingBetweenLines = New Wordprocessing.SpacingBetweenLines() With {
        .After = "0",
        .Line = "240",
        .LineRule = Wordprocessing.LineSpacingRuleValues.Auto
    }

        paragraphProperties701.Append(spacingBetweenLines501)

        Dim run401 As Wordprocessing.Run = New Wordprocessing.Run()
        Dim continuationSeparatorMark1 As Wordprocessing.ContinuationSeparatorMark = New Wordprocessing.ContinuationSeparatorMark()

        run401.Append(continuationSeparatorMark1)

        paragraph701.Append(paragraphProperties701)
        paragraph701.Append(run401)

        footnote2.Append(paragraph701)

        ' Append order sets the XML order, so the separator comes first and the continuation
        ' separator second.
        footnotes1.Append(footnote1)
        footnotes1.Append(footnote2)

        ' Assigning the root here ties the built tree to the part, replacing any Footnotes root
        ' the part already had.
        footnotesPart1.Footnotes = footnotes1
    End Sub

#End Region

End Class
