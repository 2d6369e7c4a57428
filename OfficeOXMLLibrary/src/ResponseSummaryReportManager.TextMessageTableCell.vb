' Builds one Word table cell for a two-column text-message summary table with the Open XML SDK.
' The row type picks the bold setting and which single border edge the cell gets. The field type
' picks the column width and the text alignment. The pieces are then put together in the order the
' WordprocessingML schema expects: cell properties, then a paragraph holding a single run of text.
' Any failure is rethrown with the method name added.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Wordprocessing
Partial Public Class ResponseSummaryReportManager
    Implements System.ComponentModel.INotifyPropertyChanged
#Region "Methods"
#Region "Text Responses Summary Methods"
    ''' <summary>
    ''' Returns a new cell that is not yet attached to anything, so the caller can append it to a
    ''' row. A row type outside the three handled cases gets no border and plain text. A field type
    ''' outside the two handled cases leaves the width at 0 (written as "0") and the alignment at
    ''' its default value.
    ''' </summary>
    Private Function CreateTextMessageSummaryTableCell(ByVal TargetTextMessageSummaryRowTypeEnumeration As TextMessageSummaryRowTypeEnumeration,
                                                       ByVal TargetTextMessageSummaryFieldType As TextMessageSummaryFieldTypeEnumeration,
                                                       ByVal FieldValue As String,
                                                       ByVal IsShaded As Boolean) As TableCell
        ' Any exception thrown while building the cell is caught below and wrapped, with the
        ' original kept as the inner exception.
        Try
            Dim NewTableCell As New TableCell
            Dim TableCellProperties1 As TableCellProperties
            Dim TableCellWidth1 As TableCellWidth
            Dim Paragraph1 As Paragraph
            Dim ParagraphProperties1 As ParagraphProperties
            Dim Justification1 As Justification
            Dim ParagraphMarkRunProperties1 As ParagraphMarkRunProperties
            Dim RunFonts1 As RunFonts
            Dim Color1 As Color
            Dim Run1 As Run
            Dim RunFonts2 As RunFonts
            Dim Color2 As Color
            Dim RunProperties1 As RunProperties
            Dim IsBold As Boolean = False
            Dim Bold1 As Bold
            Dim Text1 As Text
            Dim TextMessageCellWidth As Integer
            Dim TextMessageJustification As JustificationValues
            ' Starts empty, and each row/field case appends at most one edge. Header cells get a
            ' rule below, footer cells a rule above, and body cells get only their outer side, so
            ' the two columns together are framed as a box.
            Dim TextMessageCellBorders As New TableCellBorders
            ' The four edges differ only in element type. Size 4 is in eighths of a point (half a
            ' point) in a light grey theme shade. Only the edge chosen below is used; the others
            ' are discarded.
            Dim TopBorder1 As TopBorder = New TopBorder() With {.Val = New EnumValue(Of BorderValues)((DocumentFormat.OpenXml.Wordprocessing.BorderValues.Single)), .Color = "D9D9D9", .ThemeColor = New EnumValue(Of ThemeColorValues)((DocumentFormat.OpenXml.Wordprocessing.ThemeColorValues.Background1)), .ThemeShade = "D9", .Size = New UInt32Value(4UI), .Space = New UInt32Value(0UI)}
            Dim BottomBorder1 As BottomBorder = New BottomBorder() With {.Val = New EnumValue(Of BorderValues)((DocumentFormat.OpenXml.Wordprocessing.BorderValues.Single)), .Color = "D9D9D9", .ThemeColor = New EnumValue(Of ThemeColorValues)((DocumentFormat.OpenXml.Wordprocessing.ThemeColorValues.Background1)), .ThemeShade = "D9", .Size = New UInt32Value(4UI), .Space = New UInt32Value(0UI)}
            Dim LeftBorder1 As LeftBorder = New LeftBorder() With {.Val = New EnumValue(Of BorderValues)((DocumentFormat.OpenXml.Wordprocessing.BorderValues.Single)), .Color = "D9D9D9", .ThemeColor = New EnumValue(Of ThemeColorValues)((DocumentFormat.OpenXml.Wordprocessing.ThemeColorValues.Background1)), .ThemeShade = "D9", .Size = New UInt32Value(4UI), .Space = New UInt32Value(0UI)}
            Dim RightBorder1 As RightBorder = New RightBorder() With {.Val = New EnumValue(Of BorderValues)((DocumentFormat.OpenXml.Wordprocessing.BorderValues.Single)), .Color = "D9D9D9", .ThemeColor = New EnumValue(Of ThemeColorValues)((DocumentFormat.OpenXml.Wordprocessing.ThemeColorValues.Background1)), .ThemeShade = "D9", .Size = New UInt32Value(4UI), .Space = New UInt32Value(0UI)}
            TableCellProperties1 = New TableCellProperties()

            'Set up the cell borders
            'Determine the cell style and borders based on the row style and table type
            Select Case TargetTextMessageSummaryRowTypeEnumeration
                ' The header row is bold and has a bottom rule under both columns.
                Case TextMessageSummaryRowTypeEnumeration.Header
                    IsBold = True
                    Select Case TargetTextMessageSummaryFieldType
                        Case TextMessageSummaryFieldTypeEnumeration.TextMessageDateTimeField
                            TextMessageCellBorders.Append(BottomBorder1)
                        Case TextMessageSummaryFieldTypeEnumeration.TextMessageField
                            TextMessageCellBorders.Append(BottomBorder1)
                    End Select
                ' In body rows the date/time column carries the left edge and the message column
                ' carries the right edge, so no line is drawn between the two columns.
                Case TextMessageSummaryRowTypeEnumeration.BodyNormal
                    IsBold = False
                    Select Case TargetTextMessageSummaryFieldType
                        Case TextMessageSummaryFieldTypeEnumeration.TextMessageDateTimeField
                            TextMessageCellBorders.Append(LeftBorder1)
                        Case TextMessageSummaryFieldTypeEnumeration.TextMessageField
                            TextMessageCellBorders.Append(RightBorder1)
                    End Select
                ' The footer row is bold, with a top rule that closes the box above it.
                Case TextMessageSummaryRowTypeEnumeration.Footer
                    IsBold = True
                    Select Case TargetTextMessageSummaryFieldType
                        Case TextMessageSummaryFieldTypeEnumeration.TextMessageDateTimeField
                            TextMessageCellBorders.Append(TopBorder1)
                        Case TextMessageSummaryFieldTypeEnumeration.TextMessageField
                            TextMessageCellBorders.Append(TopBorder1)
                    End Select
            End Select


            'Set the cell text alignment and cell width
            Select Case TargetTextMessageSummaryFieldType
                ' Widths are in dxa (twentieths of a point). 1000 is 50 pt and 6200 is 310 pt, so
                ' the two columns total 7200 dxa, which is 360 pt or 5 inches.
                Case TextMessageSummaryFieldTypeEnumeration.TextMessageDateTimeField
                    TextMessageCellWidth = 1000
                    TextMessageJustification = DocumentFormat.OpenXml.Wordprocessing.JustificationValues.Center
                Case TextMessageSummaryFieldTypeEnumeration.TextMessageField
                    TextMessageCellWidth = 6200
                    TextMessageJustification = DocumentFormat.OpenXml.Wordprocessing.JustificationValues.Left
            End Select

            ' CStr turns the integer into the string the Width attribute needs, for example 6200
            ' becomes "6200".
            TableCellWidth1 = New TableCellWidth() With {.Width = CStr(TextMessageCellWidth), .Type = New EnumValue(Of TableWidthUnitValues)((DocumentFormat.OpenXml.Wordprocessing.TableWidthUnitValues.Dxa))}

            ' Width is appended before borders, and shading after them, because the schema fixes
            ' the order of tcPr children (tcW, tcBorders, shd). An out-of-order sequence can make
            ' Word reject the document.
            TableCellProperties1.Append(TableCellWidth1)
            TableCellProperties1.Append(TextMessageCellBorders)

            ' This shading is always built but is added only when the caller asks for it. The
            ' Clear pattern with a light grey fill gives a flat background.
            Dim Shading1 As New Shading() With {.Val = New EnumValue(Of ShadingPatternValues)((DocumentFormat.OpenXml.Wordprocessing.ShadingPatternValues.Clear)),
                                            .Color = "auto",
                                            .Fill = "F2F2F2",
                                            .ThemeFill = New EnumValue(Of ThemeColorValues)((DocumentFormat.OpenXml.Wordprocessing.ThemeColorValues.Background1)),
                                            .ThemeFillShade = "F2"}
            If IsShaded = True Then
                TableCellProperties1.Append(Shading1)
            End If
            ' The rsid values are fixed revision-tracking identifiers. They do not affect layout.
            Paragraph1 = New Paragraph() With {.RsidParagraphMarkRevision = "00A73063", .RsidParagraphAddition = "0005513C", .RsidParagraphProperties = "0005513C", .RsidRunAdditionDefault = "0005513C"}

            ParagraphProperties1 = New ParagraphProperties()
            Justification1 = New Justification() With {.Val = New EnumValue(Of JustificationValues)(TextMessageJustification)}

            ' These run properties style only the paragraph mark. The visible text gets the same
            ' font and grey colour again through RunProperties below.
            ParagraphMarkRunProperties1 = New ParagraphMarkRunProperties()
            RunFonts1 = New RunFonts() With {.ComplexScriptTheme = New EnumValue(Of ThemeFontValues)((DocumentFormat.OpenXml.Wordprocessing.ThemeFontValues.MinorHighAnsi))}
            ParagraphMarkRunProperties1.Append(RunFonts1)

            Color1 = New Color() With {.Val = "7F7F7F", .ThemeColor = New EnumValue(Of ThemeColorValues)((DocumentFormat.OpenXml.Wordprocessing.ThemeColorValues.Text1)), .ThemeTint = "80"}
            ParagraphMarkRunProperties1.Append(Color1)

            ' Justification has to come before the paragraph-mark run properties inside pPr to
            ' follow the schema order.
            ParagraphProperties1.Append(Justification1)
            ParagraphProperties1.Append(ParagraphMarkRunProperties1)

            Run1 = New Run() With {.RsidRunProperties = "00A73063"}

            RunProperties1 = New RunProperties()
            RunFonts2 = New RunFonts() With {.ComplexScriptTheme = New EnumValue(Of ThemeFontValues)((DocumentFormat.OpenXml.Wordprocessing.ThemeFontValues.MinorHighAnsi))}
            RunProperties1.Append(RunFonts2)
            ' Bold is placed between RunFonts and Color so the rPr children stay in schema order
            ' (rFonts, b, color).
            If IsBold = True Then
                Bold1 = New Bold()
                RunProperties1.Append(Bold1)
            End If
            Color2 = New Color() With {.Val = "7F7F7F", .ThemeColor = New EnumValue(Of ThemeColorValues)((DocumentFormat.OpenXml.Wordprocessing.ThemeColorValues.Text1)), .ThemeTint = "80"}
            RunProperties1.Append(Color2)

            ' No xml:space attribute is set, so Word may drop leading or trailing spaces in
            ' FieldValue.
            Text1 = New Text()
            Text1.Text = FieldValue

            Run1.Append(RunProperties1)
            Run1.Append(Text1)

            Paragraph1.Append(ParagraphProperties1)
            Paragraph1.Append(Run1)

            ' Cell properties must be the cell's first child, and a cell needs at least one
            ' paragraph to be valid.
            NewTableCell.Append(TableCellProperties1)
            NewTableCell.Append(Paragraph1)

            Return NewTableCell
        Catch ex As Exception
            ' The method name is added to the message so the failing builder can be identified
            ' from the outer exception.
            Throw New Exception("CreateTextMessageSummaryTableCell() ", ex)
        End Try
    End Function
#End Region
#End Region

End Class
