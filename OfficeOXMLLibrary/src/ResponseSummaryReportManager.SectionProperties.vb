' Builds two Word-processing pieces: an otherwise empty paragraph whose single tab character jumps
' to a left tab stop, and section properties that point the body at header and footer parts by
' relationship ID and set page size, margins, columns and grid. Either builder rethrows failures
' wrapped with its method name.
Imports System.ComponentModel
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Wordprocessing

Partial Public Class ResponseSummaryReportManager
    Implements INotifyPropertyChanged


    Private Function HeaderFooterParagraph() As DocumentFormat.OpenXml.Wordprocessing.Paragraph
        Dim outputParagraph As New Paragraph

        Try
            Dim propertiesParagraph As New ParagraphProperties

            Dim propertiesParagraphTabs As New Tabs

            Dim propertiesParagraphTabsTabStop As New TabStop

            ' Positions are in twentieths of a point, so 3930 puts the stop about 2.73 inches in.
            propertiesParagraphTabsTabStop.Val = TabStopValues.Left
            propertiesParagraphTabsTabStop.Position = 3930

            propertiesParagraphTabs.Append(propertiesParagraphTabsTabStop)

            propertiesParagraph.Append(propertiesParagraphTabs)

            Dim paragraphRun1 As New Run

            Dim runTab1 As New TabChar


            paragraphRun1.Append(runTab1)

            ' Paragraph properties must precede runs, so they are appended first.
            outputParagraph.Append(propertiesParagraph, paragraphRun1)


        Catch ex As Exception
            Throw New Exception("HeaderFooterParagraph() ", ex)
        End Try


        Return outputParagraph

    End Function

    Private Function DocumentSectionProperties(ByVal HeaderPartRelationshipID As String,
                                       ByVal FooterPartRelationshipID As String) As SectionProperties


        Dim outputSectionProperties As New SectionProperties

        Try


            ' Both IDs must name header and footer parts already related to the document part.
            Dim referenceHeader As New HeaderReference With {.Type = HeaderFooterValues.Default, .Id = HeaderPartRelationshipID}

            Dim referenceFooter As New FooterReference With {.Type = HeaderFooterValues.Default, .Id = FooterPartRelationshipID}

            ' In twentieths of a point, 12240 by 15840 is 8.5 by 11 inches, 1440 is one inch and
            ' 720 half an inch.
            Dim widthPageSize As New PageSize With {.Width = 12240UI, .Height = 15840UI}
            Dim insertPageMargins As New PageMargin With {.Top = 1440, .Right = 1440UI, .Bottom = 1440, .Left = 1440UI, .Header = 720UI, .Footer = 720UI, .Gutter = 0UI}

            Dim columns As New Columns With {.Space = "720"}
            Dim insertDocumentGrid As New DocGrid With {.LinePitch = 360}

            ' This append order follows the child order the section-properties schema requires.
            outputSectionProperties.Append(referenceHeader, referenceFooter, widthPageSize, insertPageMargins, columns, insertDocumentGrid)

        Catch ex As Exception
            Throw New Exception("DocumentSectionProperties() ", ex)
        End Try

        Return outputSectionProperties

    End Function

End Class
