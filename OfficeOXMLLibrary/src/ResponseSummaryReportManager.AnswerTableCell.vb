' Builds one WordprocessingML table cell for a response summary table. The row type decides which
' single edge gets a light grey border and whether the text is bold. The field type decides the
' column width and the alignment. The optional shading is added to the cell properties, and then a
' one-run paragraph holds the grey field text. Any failure is rethrown wrapped, with the method
' name as its message.
Imports System.ComponentModel
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Wordprocessing

Partial Public Class ResponseSummaryReportManager
    Implements INotifyPropertyChanged


    ''' <summary>
    ''' Combines two independent choices into one cell. For example, Header with AnswerLabelField
    ''' gives a bottom border, bold text, a width of 800 dxa and centred text, while BodyNormal with
    ''' ResponseCountField gives no border, normal weight, 900 dxa and centred text.
    ''' </summary>
    Private Function CreateAnswerResponseSummaryTableCell(
            ByVal TargetAnswerResponseSummaryRowTypeEnumeration As AnswerResponseSummaryRowTypeEnumeration,
            ByVal TargetAnswerResponseSummaryFieldType As AnswerResponseSummaryFieldTypeEnumeration,
            ByVal FieldValue As String,
            ByVal IsShaded As Boolean
        ) As TableCell

        ' Declared outside the Try so it can be returned after it. On any exception the method
        ' throws instead, so a half-built cell is never returned.
        Dim AnswerResponseSummaryTableCell As New TableCell
        Try
            ' Width stays 0 if the field type matches none of the four cases handled below.
            Dim TableCellWidthSize As Integer
            Dim TableCellJustificationValue As JustificationValues
            Dim IsBold As Boolean = False

            ' Starts empty, and each path below appends at most one edge. The body count and
            ' percent cells therefore end up with an empty border set.
            Dim AnswerLabelCellBorders As New TableCellBorders
            ' All four edges are built identically on every call, even though at most one is used.
            ' Size 4 is in eighths of a point, giving a half-point line with no spacing.
            Dim AnswerLabelCellBordersTopBorder As New TopBorder With {
                .Val = BorderValues.Single,
                .Color = "D9D9D9",
                .ThemeColor = ThemeColorValues.Background1,
                .ThemeShade = "D9",
                .Size = CType(4, UInt32Value),
                .[Space] = CType(0, UInt32Value)
            }
            Dim AnswerLabelCellBordersBottomBorder As New BottomBorder With {
                .Val = BorderValues.Single,
                .Color = "D9D9D9",
                .ThemeColor = ThemeColorValues.Background1,
                .ThemeShade = "D9",
                .Size = CType(4, UInt32Value),
                .[Space] = CType(0, UInt32Value)
            }
            Dim AnswerLabelCellBordersLeftBorder As New LeftBorder With {
                .Val = BorderValues.Single,
                .Color = "D9D9D9",
                .ThemeColor = ThemeColorValues.Background1,
                .ThemeShade = "D9",
                .Size = CType(4, UInt32Value),
                .[Space] = CType(0, UInt32Value)
            }
            Dim AnswerLabelCellBordersRightBorder As New RightBorder With {
                .Val = BorderValues.Single,
                .Color = "D9D9D9",
                .ThemeColor = ThemeColorValues.Background1,
                .ThemeShade = "D9",
                .Size = CType(4, UInt32Value),
                .[Space] = CType(0, UInt32Value)
            }

            ' Children are appended in the order width, borders, shading, which is the order the
            ' tcPr schema sequence requires.
            Dim AnswerResponseSummaryTableCellProperties As New TableCellProperties
            Dim AnswerResponseSummaryTableCellWidth As TableCellWidth

            ' Header rows underline every column and footer rows overline every column. Body rows
            ' only frame the outer sides: the left edge on the label column and the right edge on
            ' the text column. Bold applies to every row type except BodyNormal.
            Select Case TargetAnswerResponseSummaryRowTypeEnumeration
                Case AnswerResponseSummaryRowTypeEnumeration.Header
                    IsBold = True
                    Select Case TargetAnswerResponseSummaryFieldType
                        Case AnswerResponseSummaryFieldTypeEnumeration.AnswerLabelField
                            AnswerLabelCellBorders.Append(AnswerLabelCellBordersBottomBorder)
                        Case AnswerResponseSummaryFieldTypeEnumeration.ResponseCountField
                            AnswerLabelCellBorders.Append(AnswerLabelCellBordersBottomBorder)
                        Case AnswerResponseSummaryFieldTypeEnumeration.ResponsePercentField
                            AnswerLabelCellBorders.Append(AnswerLabelCellBordersBottomBorder)
                        Case AnswerResponseSummaryFieldTypeEnumeration.AnswerTextField
                            AnswerLabelCellBorders.Append(AnswerLabelCellBordersBottomBorder)
                    End Select
                ' Count and percent fields fall through with no case here, so interior body cells
                ' carry no borders.
                Case AnswerResponseSummaryRowTypeEnumeration.BodyNormal
                    IsBold = False
                    Select Case TargetAnswerResponseSummaryFieldType
                        Case AnswerResponseSummaryFieldTypeEnumeration.AnswerLabelField
                            AnswerLabelCellBorders.Append(AnswerLabelCellBordersLeftBorder)

                        Case AnswerResponseSummaryFieldTypeEnumeration.AnswerTextField
                            AnswerLabelCellBorders.Append(AnswerLabelCellBordersRightBorder)
                    End Select
                Case AnswerResponseSummaryRowTypeEnumeration.BodyHighlighted
                    IsBold = True
                    Select Case TargetAnswerResponseSummaryFieldType
                        Case AnswerResponseSummaryFieldTypeEnumeration.AnswerLabelField
                            AnswerLabelCellBorders.Append(AnswerLabelCellBordersLeftBorder)
                        Case AnswerResponseSummaryFieldTypeEnumeration.AnswerTextField
                            AnswerLabelCellBorders.Append(AnswerLabelCellBordersRightBorder)
                    End Select
                Case AnswerResponseSummaryRowTypeEnumeration.Footer
                    IsBold = True
                    Select Case TargetAnswerResponseSummaryFieldType
                        Case AnswerResponseSummaryFieldTypeEnumeration.AnswerLabelField
                            AnswerLabelCellBorders.Append(AnswerLabelCellBordersTopBorder)
                        Case AnswerResponseSummaryFieldTypeEnumeration.ResponseCountField
                            AnswerLabelCellBorders.Append(AnswerLabelCellBordersTopBorder)
                        Case AnswerResponseSummaryFieldTypeEnumeration.ResponsePercentField
                            AnswerLabelCellBorders.Append(AnswerLabelCellBordersTopBorder)
                        Case AnswerResponseSummaryFieldTypeEnumeration.AnswerTextField
                            AnswerLabelCellBorders.Append(AnswerLabelCellBordersTopBorder)
                    End Select
            End Select


            ' The four widths sum to 8900 dxa, which is 8900 / 1440 ≈ 6.18 inches of table. The
            ' numeric and label columns are centred, and the free-text column is left-aligned.
            Select Case TargetAnswerResponseSummaryFieldType
                Case AnswerResponseSummaryFieldTypeEnumeration.AnswerLabelField
                    TableCellWidthSize = 800
                    TableCellJustificationValue = JustificationValues.Center

                Case AnswerResponseSummaryFieldTypeEnumeration.ResponseCountField
                    TableCellWidthSize = 900
                    TableCellJustificationValue = JustificationValues.Center

                Case AnswerResponseSummaryFieldTypeEnumeration.ResponsePercentField
                    TableCellWidthSize = 1000
                    TableCellJustificationValue = JustificationValues.Center

                Case AnswerResponseSummaryFieldTypeEnumeration.AnswerTextField
                    TableCellWidthSize = 6200
                    TableCellJustificationValue = JustificationValues.Left


            End Select

            ' Dxa units are twentieths of a point, so the 6200 text column is 310 points wide. The
            ' schema stores the width as a string, hence CStr.
            AnswerResponseSummaryTableCellWidth = New TableCellWidth With {
                .Width = CStr(TableCellWidthSize),
                .Type = TableWidthUnitValues.Dxa
            }

            AnswerResponseSummaryTableCellProperties.Append(AnswerResponseSummaryTableCellWidth)
            AnswerResponseSummaryTableCellProperties.Append(AnswerLabelCellBorders)

            ' A Clear pattern with an F2F2F2 fill paints a plain light background. It is created
            ' every time but only attached when IsShaded is true.
            Dim AnswerLabelCellShaded As New Shading With {
                .Val = ShadingPatternValues.Clear,
                .Color = "auto",
                .Fill = "F2F2F2",
                .ThemeFill = ThemeColorValues.Background1,
                .ThemeFillShade = "F2"
            }

            If IsShaded = True Then AnswerResponseSummaryTableCellProperties.Append(AnswerLabelCellShaded)
            ' Fixed revision-session identifiers are stamped on every generated paragraph. They
            ' mark edit sessions and do not change layout.
            Dim p As New Paragraph With {
                .RsidParagraphMarkRevision = "00A73063",
                .RsidParagraphAddition = "0005513C",
                .RsidParagraphProperties = "0005513C",
                .RsidRunAdditionDefault = "0005513C"
            }

            Dim ParagraphProperties1 As New ParagraphProperties
            Dim Justification1 As New Justification With {
                .Val = TableCellJustificationValue
            }

            ' These properties style only the paragraph mark itself. The visible text gets its own
            ' matching font theme and colour in the run properties below.
            Dim ParagraphMarkRunProperties1 As New ParagraphMarkRunProperties

            Dim RunFonts1 As New RunFonts With {
                .ComplexScriptTheme = ThemeFontValues.MinorHighAnsi
            }
            ParagraphMarkRunProperties1.Append(RunFonts1)

            ' The same grey value and theme tint are repeated in the run's Color2, so the mark and
            ' the text render alike.
            Dim Color1 As New Color With {
                .Val = "7F7F7F",
                .ThemeColor = ThemeColorValues.Text1,
                .ThemeTint = "80"
            }
            ParagraphMarkRunProperties1.Append(Color1)

            ParagraphProperties1.Append(Justification1)
            ParagraphProperties1.Append(ParagraphMarkRunProperties1)

            Dim r As New Run With {
                .RsidRunProperties = "00A73063"
            }

            Dim RunProperties1 As New RunProperties

            Dim RunFonts2 As New RunFonts With {
                .ComplexScriptTheme = ThemeFontValues.MinorHighAnsi
            }
            RunProperties1.Append(RunFonts2)

            ' Bold is appended after RunFonts and before Color, keeping the rPr schema order of
            ' rFonts, b, color.
            If IsBold Then
                Dim Bold1 As New Bold
                RunProperties1.Append(Bold1)
            End If

            Dim Color2 As New Color With {
                .Val = "7F7F7F",
                .ThemeColor = ThemeColorValues.Text1,
                .ThemeTint = "80"
            }
            RunProperties1.Append(Color2)

            Dim t As New Text With {
                .Text = FieldValue
            }



            ' Properties must come first in both the run and the paragraph, so this order cannot
            ' be swapped.
            r.Append(RunProperties1)
            r.Append(t)

            p.Append(ParagraphProperties1)
            p.Append(r)

            ' A cell must contain at least one paragraph, which this single paragraph satisfies.
            ' The cell properties go ahead of it.
            AnswerResponseSummaryTableCell.Append(AnswerResponseSummaryTableCellProperties)
            AnswerResponseSummaryTableCell.Append(p)
        Catch ex As Exception
            ' The original exception is kept as InnerException, and the message only names where
            ' it was caught.
            Throw New Exception("CreateAnswerResponseSummaryTableCell() ", ex)
        End Try

        Return AnswerResponseSummaryTableCell
    End Function

End Class
