' Builds one cell of a team score summary table in a Word document through the Open XML SDK. The
' row type (header, body or footer) decides the cell's borders and whether the text is bold. The
' field type decides the cell's width and text alignment. A flag adds a light grey fill. The cell
' is then put together as cell properties followed by one paragraph holding a single run of grey
' text, and any failure is rethrown wrapped with the method name.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Wordprocessing
Imports System.ComponentModel
Imports System.IO.Packaging
Imports OfficeAutomationLibrary.Constants
Imports A = DocumentFormat.OpenXml.Drawing
Imports PIC = DocumentFormat.OpenXml.Drawing.Pictures
Imports System.Drawing.Imaging
Imports System.Linq

Partial Public Class ResponseSummaryReportManager
    Implements INotifyPropertyChanged


#Region "document generation. Word document."

#Region "method: CreateTeamScoreSummaryTableCell"

    ''' <summary>
    ''' Returns a new cell whose XML is assembled in schema order: tcPr (width, borders, optional
    ''' shading), then a paragraph made of pPr (alignment, paragraph-mark formatting) and one run
    ''' (fonts, optional bold, colour, text).
    ''' </summary>
    Private Function CreateTeamScoreSummaryTableCell(ByVal TargetTeamScoreSummaryRowTypeEnumeration As TeamScoreSummaryRowTypeEnumeration,
                                                     ByVal TargetTeamScoreSummaryFieldType As TeamScoreSummaryFieldTypeEnumeration,
                                                     ByVal FieldValue As String,
                                                     ByVal IsShaded As Boolean) As TableCell

        ' If the field type matches none of the four cases below, these keep their default values,
        ' so the width is written as 0.
        Dim CellWidth As Integer
        Dim Justification As JustificationValues

        ' Declared outside the Try so the Return at the end can reach it.
        Dim TargetTableCell As TableCell = New TableCell


        Try

            Dim TableCellProperties As TableCellProperties
            Dim TableCellWidth As TableCellWidth

            Dim Paragraph As Paragraph
            Dim ParagraphProperties As ParagraphProperties
            Dim Justification_2 As Justification
            Dim ParagraphMarkRunProperties As ParagraphMarkRunProperties
            Dim RunFonts As RunFonts
            Dim Color As Color

            Dim Run As Run
            Dim RunFonts_2 As RunFonts
            Dim Color_2 As Color
            Dim RunProperties As RunProperties
            Dim Bold As Bold

            Dim Text As Text

            ' first row gets a bold font
            Dim BoldFont As Boolean = False

            Dim TableCellBorders As TableCellBorders
            Dim TopBorder As TopBorder
            Dim BottomBorder As BottomBorder
            Dim LeftBorder As LeftBorder
            Dim RightBorder As RightBorder

            ' All four borders share the same style: a single light grey line of size 4, in
            ' eighths of a point, which is half a point. Only the borders appended below are used;
            ' the rest are discarded.
            TableCellBorders = New TableCellBorders
            TopBorder = New TopBorder With {
                .Val = BorderValues.[Single],
                .Color = "D9D9D9",
                .ThemeColor = ThemeColorValues.Background1,
                .ThemeShade = "D9",
                .Size = 4UI,
                .Space = 0UI
            }
            BottomBorder = New BottomBorder With {
                .Val = BorderValues.[Single],
                .Color = "D9D9D9",
                .ThemeColor = ThemeColorValues.Background1,
                .ThemeShade = "D9",
                .Size = 4UI,
                .Space = 0UI
            }
            LeftBorder = New LeftBorder With {
                .Val = BorderValues.[Single],
                .Color = "D9D9D9",
                .ThemeColor = ThemeColorValues.Background1,
                .ThemeShade = "D9",
                .Size = 4UI,
                .Space = 0UI
            }
            RightBorder = New RightBorder With {
                .Val = BorderValues.[Single],
                .Color = "D9D9D9",
                .ThemeColor = ThemeColorValues.Background1,
                .ThemeShade = "D9",
                .Size = 4UI,
                .Space = 0UI
            }


            TableCellProperties = New TableCellProperties

            ' Header cells get a bottom rule and footer cells a top rule in all four columns. Body
            ' cells get a left border only on the ordinal field and a right border only on the
            ' name field, and the slide and total score fields get none. An unmatched row type
            ' leaves the borders empty and the text not bold.
            Select Case TargetTeamScoreSummaryRowTypeEnumeration

                Case TeamScoreSummaryRowTypeEnumeration.Header

                    ' first row gets a bold font
                    BoldFont = True

                    Select Case TargetTeamScoreSummaryFieldType

                        Case TeamScoreSummaryFieldTypeEnumeration.TeamOrdinalField
                            TableCellBorders.Append(BottomBorder)
                        Case TeamScoreSummaryFieldTypeEnumeration.TeamSlideScoreField
                            TableCellBorders.Append(BottomBorder)
                        Case TeamScoreSummaryFieldTypeEnumeration.TeamTotalScoreField
                            TableCellBorders.Append(BottomBorder)
                        Case TeamScoreSummaryFieldTypeEnumeration.TeamNameField
                            TableCellBorders.Append(BottomBorder)
                    End Select

                Case TeamScoreSummaryRowTypeEnumeration.BodyNormal

                    BoldFont = False

                    Select Case TargetTeamScoreSummaryFieldType

                        Case TeamScoreSummaryFieldTypeEnumeration.TeamOrdinalField
                            TableCellBorders.Append(LeftBorder)
                        Case TeamScoreSummaryFieldTypeEnumeration.TeamNameField
                            TableCellBorders.Append(RightBorder)
                    End Select

                Case TeamScoreSummaryRowTypeEnumeration.Footer

                    BoldFont = True

                    Select Case TargetTeamScoreSummaryFieldType

                        Case TeamScoreSummaryFieldTypeEnumeration.TeamOrdinalField
                            TableCellBorders.Append(TopBorder)
                        Case TeamScoreSummaryFieldTypeEnumeration.TeamSlideScoreField
                            TableCellBorders.Append(TopBorder)
                        Case TeamScoreSummaryFieldTypeEnumeration.TeamTotalScoreField
                            TableCellBorders.Append(TopBorder)
                        Case TeamScoreSummaryFieldTypeEnumeration.TeamNameField
                            TableCellBorders.Append(TopBorder)
                    End Select

            End Select

            ' table cell width

            Select Case TargetTeamScoreSummaryFieldType

                ' Widths are in twentieths of a point. For example, one slide score column gives
                ' 800 + 900 + 1000 + 6200 = 8900, about 6.2 inches, and each extra slide column
                ' adds 900. Only the name field is left aligned; the number fields are centred.
                Case TeamScoreSummaryFieldTypeEnumeration.TeamOrdinalField

                    CellWidth = 800
                    Justification = JustificationValues.Center

                Case TeamScoreSummaryFieldTypeEnumeration.TeamSlideScoreField

                    CellWidth = 900
                    Justification = JustificationValues.Center

                Case TeamScoreSummaryFieldTypeEnumeration.TeamTotalScoreField

                    CellWidth = 1000
                    Justification = JustificationValues.Center

                Case TeamScoreSummaryFieldTypeEnumeration.TeamNameField

                    CellWidth = 6200
                    Justification = JustificationValues.Left

            End Select

            ' width
            TableCellWidth = New TableCellWidth With {
                .Width = CellWidth,
                .Type = TableWidthUnitValues.Dxa
            }

            ' The schema expects tcW before tcBorders before shd inside tcPr, so this order of
            ' appends must be kept.
            TableCellProperties.Append(TableCellWidth)

            ' Appended even when no border was chosen, which gives an empty tcBorders element for
            ' body slide and total score cells.
            TableCellProperties.Append(TableCellBorders)

            ' shading 
            ' <w:shd w:val="clear" w:color="auto" w:fill="F2F2F2" w:themeFill="background1" w:themeFillShade="F2" />
            Dim TableCellShading As Shading = New Shading With {
                .Val = ShadingPatternValues.Clear,
                .Color = "auto",
                .Fill = "F2F2F2",
                .ThemeFill = ThemeColorValues.Background1,
                .ThemeFillShade = "F2"
            }

            ' A Clear pattern with fill F2F2F2 produces a solid light grey background; without the
            ' flag the cell has no shd element.
            If True = IsShaded Then
                TableCellProperties.Append(TableCellShading)
            End If


            ' These revision IDs are fixed values, so every cell carries the same ones.
            Paragraph = New Paragraph With {
                .RsidParagraphMarkRevision = "00A73063",
                .RsidParagraphAddition = "0005513C",
                .RsidParagraphProperties = "0005513C",
                .RsidRunAdditionDefault = "0005513C"
            }

            ParagraphProperties = New ParagraphProperties

            Justification_2 = New Justification With {
                .Val = Justification
            }

            ' paragraph mark properties
            ParagraphMarkRunProperties = New ParagraphMarkRunProperties

            ' fonts
            RunFonts = New RunFonts With {
                .ComplexScriptTheme = ThemeFontValues.MinorHighAnsi
            }

            ' This colour formats only the paragraph mark; the same grey is set again on the run
            ' below so the visible text is grey too.
            Color = New Color With {
                .Val = "7F7F7F",
                .ThemeColor = ThemeColorValues.Text1,
                .ThemeTint = "80"
            }

            ParagraphMarkRunProperties.Append(RunFonts)
            ParagraphMarkRunProperties.Append(Color)

            ParagraphProperties.Append(Justification_2)
            ParagraphProperties.Append(ParagraphMarkRunProperties)

            ' The run carries both the formatting and the text, so the whole field value appears
            ' as one uniformly formatted piece.
            Run = New Run With {
                .RsidRunProperties = "00A73063"
            }

            ' first row in each column gets a bold font
            RunProperties = New RunProperties

            RunFonts_2 = New RunFonts With {
                .ComplexScriptTheme = ThemeFontValues.MinorHighAnsi
            }

            RunProperties.Append(RunFonts_2)

            ' Bold is on only for header and footer rows. It is appended after rFonts and before
            ' color because rPr children must follow schema order.
            If True = BoldFont Then
                Bold = New Bold
                RunProperties.Append(Bold)
            End If

            Color_2 = New Color With {
                .Val = "7F7F7F",
                .ThemeColor = ThemeColorValues.Text1,
                .ThemeTint = "80"
            }

            RunProperties.Append(Color_2)


            ' The field value is written verbatim as the cell's only text; number formatting is
            ' done by the caller.
            Text = New Text With {
                .Text = FieldValue
            }

            ' Run properties must precede the text inside the run.
            Run.Append(RunProperties)
            Run.Append(Text)

            ' pPr must be the first child of the paragraph, just as tcPr must be the first child
            ' of the cell below.
            Paragraph.Append(ParagraphProperties)
            Paragraph.Append(Run)

            TargetTableCell.Append(TableCellProperties)
            TargetTableCell.Append(Paragraph)

        Catch ex As Exception
            ' The original exception is kept as the inner exception; since this throws, a partly
            ' built cell is never returned.
            Throw New Exception("CreateTeamScoreSummaryTableCell() ", ex)
        End Try


        Return TargetTableCell
    End Function
#End Region

#End Region

End Class
