' Builds the Word table that lists each team's score for one question in the response summary
' report. CreateScoreSummaryByTeamTable sets the table properties and a four-column grid. It then
' appends a header row, one body row per entry in the summary's TeamScoreSummaries with
' alternating shading, and an empty footer row. CreateTeamScoreSummaryRow builds the body and
' footer rows by reusing the answer-response cell builder, mapping each team column onto an answer
' field type. Both methods wrap any failure in an exception that carries the method's name.
Option Explicit On
Imports System.ComponentModel
Imports OOXMLLib
Imports DocumentFormat.OpenXml.Packaging
Imports OOXMLGrlLib
Imports OOXMLTextLib
Imports OOXMLDocumentLib
Imports OOXMLTableTextLib
Imports EZVoteDataLib
Imports OOXMLTableLib

Partial Public Class ResponseSummaryReportManager : Implements INotifyPropertyChanged


#Region "Document Table Grid"

    ''' <summary>
    ''' Returns a finished table built in this order: properties, grid, a header row from
    ''' CreateAnswerResponseSummaryRow, one row per team, then a footer with four empty cells. The
    ''' header is labelled Team, Points, Total, Name and is bold and unshaded. Children are appended
    ''' in the order the Wordprocessing schema requires (properties, grid, rows), and reordering
    ''' them gives a table Word may reject. With no team summaries the table holds only the header
    ''' and footer.
    ''' </summary>
    Private Function CreateScoreSummaryByTeamTable(ByVal TargetQuestionResposneSummary As QuestionResponseSummary) As DocumentFormat.OpenXml.Wordprocessing.Table
        Dim TargetScoreSummaryByTeamTable As DocumentFormat.OpenXml.Wordprocessing.Table = New DocumentFormat.OpenXml.Wordprocessing.Table
        Try


            'Create Table properties
            Dim TargetTableProperities As DocumentFormat.OpenXml.Wordprocessing.TableProperties = New DocumentFormat.OpenXml.Wordprocessing.TableProperties
            Dim TargetTableStyle As DocumentFormat.OpenXml.Wordprocessing.TableStyle = New DocumentFormat.OpenXml.Wordprocessing.TableStyle()
            TargetTableStyle.Val = "TableGrid"

            Dim TargetTableWidth As DocumentFormat.OpenXml.Wordprocessing.TableWidth = New DocumentFormat.OpenXml.Wordprocessing.TableWidth()
            ' Width is in twentieths of a point (Dxa). 9087 equals the sum of the four grid
            ' columns below (810 + 1005 + 1048 + 6224), so the grid fills the declared width
            ' exactly.
            TargetTableWidth.Width = "9087"
            TargetTableWidth.Type = DocumentFormat.OpenXml.Wordprocessing.TableWidthUnitValues.Dxa

            Dim TargetTableJustification As DocumentFormat.OpenXml.Wordprocessing.TableJustification = New DocumentFormat.OpenXml.Wordprocessing.TableJustification() With {.Val = DocumentFormat.OpenXml.Wordprocessing.TableRowAlignmentValues.Center}


            'Create table borders
            Dim RowIsShaded As Boolean = False
            ' All six table-level borders are set to None with zero size, replacing the outer and
            ' inside lines that the TableGrid style would otherwise draw.
            Dim TargetTableBorders As DocumentFormat.OpenXml.Wordprocessing.TableBorders = New DocumentFormat.OpenXml.Wordprocessing.TableBorders
            Dim TargetTableBordersTop As DocumentFormat.OpenXml.Wordprocessing.TopBorder = New DocumentFormat.OpenXml.Wordprocessing.TopBorder()
            TargetTableBordersTop.Val = DocumentFormat.OpenXml.Wordprocessing.BorderValues.None
            TargetTableBordersTop.Color = "auto"
            TargetTableBordersTop.Size = 0
            TargetTableBordersTop.Space = 0

            Dim TargetTableBordersLeft As DocumentFormat.OpenXml.Wordprocessing.LeftBorder = New DocumentFormat.OpenXml.Wordprocessing.LeftBorder()
            TargetTableBordersLeft.Val = DocumentFormat.OpenXml.Wordprocessing.BorderValues.None
            TargetTableBordersLeft.Color = "auto"
            TargetTableBordersLeft.Size = 0
            TargetTableBordersLeft.Space = 0

            Dim TargetTableBordersBottom As DocumentFormat.OpenXml.Wordprocessing.BottomBorder = New DocumentFormat.OpenXml.Wordprocessing.BottomBorder()
            TargetTableBordersBottom.Val = DocumentFormat.OpenXml.Wordprocessing.BorderValues.None
            TargetTableBordersBottom.Color = "auto"
            TargetTableBordersBottom.Size = 0
            TargetTableBordersBottom.Space = 0

            Dim TargetTableBordersRight As DocumentFormat.OpenXml.Wordprocessing.RightBorder = New DocumentFormat.OpenXml.Wordprocessing.RightBorder()
            TargetTableBordersRight.Val = DocumentFormat.OpenXml.Wordprocessing.BorderValues.None
            TargetTableBordersRight.Color = "auto"
            TargetTableBordersRight.Size = 0
            TargetTableBordersRight.Space = 0

            Dim TargetTableBordersInsideH As DocumentFormat.OpenXml.Wordprocessing.InsideHorizontalBorder = New DocumentFormat.OpenXml.Wordprocessing.InsideHorizontalBorder()
            TargetTableBordersInsideH.Val = DocumentFormat.OpenXml.Wordprocessing.BorderValues.None
            TargetTableBordersInsideH.Color = "auto"
            TargetTableBordersInsideH.Size = 0
            TargetTableBordersInsideH.Space = 0

            Dim TargetTableBordersInsideV As DocumentFormat.OpenXml.Wordprocessing.InsideVerticalBorder = New DocumentFormat.OpenXml.Wordprocessing.InsideVerticalBorder()
            TargetTableBordersInsideV.Val = DocumentFormat.OpenXml.Wordprocessing.BorderValues.None
            TargetTableBordersInsideV.Color = "auto"
            TargetTableBordersInsideV.Size = 0
            TargetTableBordersInsideV.Space = 0

            'Add border to border
            TargetTableBorders.Append(TargetTableBordersTop)
            TargetTableBorders.Append(TargetTableBordersLeft)
            TargetTableBorders.Append(TargetTableBordersBottom)
            TargetTableBorders.Append(TargetTableBordersRight)
            TargetTableBorders.Append(TargetTableBordersInsideH)
            TargetTableBorders.Append(TargetTableBordersInsideV)

            'Create table look
            Dim TargetTableLook As DocumentFormat.OpenXml.Wordprocessing.TableLook = New DocumentFormat.OpenXml.Wordprocessing.TableLook() With {.Val = "04A0", .FirstRow = True, .LastRow = False, .FirstColumn = True, .LastColumn = False, .NoHorizontalBand = False, .NoVerticalBand = True}

            'Add properties to properties
            TargetTableProperities.Append(TargetTableStyle)
            ' Appended in schema order (style, width, justification, borders, look), which the
            ' table properties element expects.
            TargetTableProperities.Append(TargetTableWidth)
            TargetTableProperities.Append(TargetTableJustification)
            TargetTableProperities.Append(TargetTableBorders)
            ' The explicit flags turn on first-row and first-column conditional formatting from
            ' the style and turn off vertical banding, while horizontal banding stays allowed.
            TargetTableProperities.Append(TargetTableLook)

            'Add properites to table
            TargetScoreSummaryByTeamTable.Append(TargetTableProperities)

            'Create grid
            Dim TargetGrid As DocumentFormat.OpenXml.Wordprocessing.TableGrid = New DocumentFormat.OpenXml.Wordprocessing.TableGrid()
            ' The widths line up with the header labels Team, Points, Total and Name, and the wide
            ' last column holds team names. Any width change should keep the total equal to the
            ' table width set above.
            Dim TargetGridCol1 As DocumentFormat.OpenXml.Wordprocessing.GridColumn = New DocumentFormat.OpenXml.Wordprocessing.GridColumn() With {.Width = "810"}
            Dim TargetGridCol2 As DocumentFormat.OpenXml.Wordprocessing.GridColumn = New DocumentFormat.OpenXml.Wordprocessing.GridColumn() With {.Width = "1005"}
            Dim TargetGridCol3 As DocumentFormat.OpenXml.Wordprocessing.GridColumn = New DocumentFormat.OpenXml.Wordprocessing.GridColumn() With {.Width = "1048"}
            Dim TargetGridCol4 As DocumentFormat.OpenXml.Wordprocessing.GridColumn = New DocumentFormat.OpenXml.Wordprocessing.GridColumn() With {.Width = "6224"}

            'Add columns to grid
            TargetGrid.Append(TargetGridCol1)
            TargetGrid.Append(TargetGridCol2)
            TargetGrid.Append(TargetGridCol3)
            TargetGrid.Append(TargetGridCol4)

            'Add grid to table
            TargetScoreSummaryByTeamTable.Append(TargetGrid)

            'Add headder row to table
            TargetScoreSummaryByTeamTable.Append(CreateAnswerResponseSummaryRow(AnswerResponseSummaryRowTypeEnumeration.Header, "Team", "Points", "Total", "Name", True, False))

            'Add team score summary rows
            For Each TargetTeamScoreSummary As TeamScoreSummary In TargetQuestionResposneSummary.TeamScoreSummaries
                ' Shading flips before each row is appended, so the first team row is shaded and
                ' the next is not. With three teams the pattern is shaded, plain, shaded. The
                ' header and footer are always unshaded.
                If RowIsShaded = True Then
                    RowIsShaded = False
                Else
                    RowIsShaded = True
                End If
                ' TeamOrdinal is turned into text with CStr, while the points and total columns
                ' take the summary's display strings as given. Body rows are passed as not bold.
                TargetScoreSummaryByTeamTable.Append(CreateTeamScoreSummaryRow(TeamScoreSummaryRowTypeEnumeration.BodyNormal, CStr(TargetTeamScoreSummary.TeamOrdinal), TargetTeamScoreSummary.TeamSlideScoreToDisplay, TargetTeamScoreSummary.TeamTotalScoreToDisplay, TargetTeamScoreSummary.TeamName, False, RowIsShaded))
            Next

            'Add footer row to table
            TargetScoreSummaryByTeamTable.Append(CreateTeamScoreSummaryRow(TeamScoreSummaryRowTypeEnumeration.Footer, "", "", "", "", True, False))

        Catch ex As Exception
            ' Wraps any failure with the method name and keeps the original as the inner
            ' exception, so no partly built table is returned.
            Throw New Exception("CreateScoreSummaryByTeamTable() ", ex)
        End Try

        Return TargetScoreSummaryByTeamTable
    End Function

    ''' <summary>
    ''' Builds one four-cell row in which every cell gets the same IsShaded value. The row type is
    ''' converted with CType to AnswerResponseSummaryRowTypeEnumeration, and a conversion between
    ''' enumerations goes by underlying value. BodyNormal and Footer must therefore keep the same
    ''' numeric values as the matching answer-response row types, or the cells get the wrong
    ''' styling.
    ''' </summary>
    Private Function CreateTeamScoreSummaryRow(ByVal TargetTeamScoreSummaryRowType As TeamScoreSummaryRowTypeEnumeration, ByVal TeamOrdinalValue As String, ByVal TeamSlideScoreValue As String, ByVal TeamTotalScoreValue As String, ByVal TeamNameValue As String, ByVal IsBold As Boolean, ByVal IsShaded As Boolean) As DocumentFormat.OpenXml.Wordprocessing.TableRow
        Dim TargetTeamScoreSummaryRow As DocumentFormat.OpenXml.Wordprocessing.TableRow = New DocumentFormat.OpenXml.Wordprocessing.TableRow()

        Try

            'Add table row
            TargetTeamScoreSummaryRow = New DocumentFormat.OpenXml.Wordprocessing.TableRow() With {.RsidTableRowMarkRevision = "00A73063", .RsidTableRowAddition = "0005513C", .RsidTableRowProperties = "006E3C02"}

            'Add table row properties
            Dim TargetRowProperties As DocumentFormat.OpenXml.Wordprocessing.TableRowProperties = New DocumentFormat.OpenXml.Wordprocessing.TableRowProperties()
            ' The height is in twentieths of a point, so 295 is about 14.75 pt. No height rule is
            ' set on the row.
            Dim TargetTableRowHeaderHeight As DocumentFormat.OpenXml.Wordprocessing.TableRowHeight = New DocumentFormat.OpenXml.Wordprocessing.TableRowHeight() With {.Val = CType(295UI, DocumentFormat.OpenXml.UInt32Value)}
            ' Each row is centered the same way as the table itself.
            Dim TargetRowJustification As DocumentFormat.OpenXml.Wordprocessing.TableJustification = New DocumentFormat.OpenXml.Wordprocessing.TableJustification() With {.Val = DocumentFormat.OpenXml.Wordprocessing.TableRowAlignmentValues.Center}

            'Add column headder height to table row properties
            TargetRowProperties.Append(TargetTableRowHeaderHeight)
            ' Row properties must come before the cells. The four cells then reuse answer-response
            ' field types: ordinal as answer label, slide points as response count, total score as
            ' response percent, and team name as answer text.
            TargetRowProperties.Append(TargetRowJustification)

            'Add row properites to headder row
            TargetTeamScoreSummaryRow.Append(TargetRowProperties)

            'Add table cells

            'Add team ord field to row
            TargetTeamScoreSummaryRow.Append(CreateAnswerResponseSummaryTableCell(CType(TargetTeamScoreSummaryRowType, AnswerResponseSummaryRowTypeEnumeration), AnswerResponseSummaryFieldTypeEnumeration.AnswerLabelField, TeamOrdinalValue, IsShaded))

            'Add team slide points to row
            TargetTeamScoreSummaryRow.Append(CreateAnswerResponseSummaryTableCell(CType(TargetTeamScoreSummaryRowType, AnswerResponseSummaryRowTypeEnumeration), AnswerResponseSummaryFieldTypeEnumeration.ResponseCountField, TeamSlideScoreValue, IsShaded))

            'Add team total score to row
            TargetTeamScoreSummaryRow.Append(CreateAnswerResponseSummaryTableCell(CType(TargetTeamScoreSummaryRowType, AnswerResponseSummaryRowTypeEnumeration), AnswerResponseSummaryFieldTypeEnumeration.ResponsePercentField, TeamTotalScoreValue, IsShaded))

            'Add team name to row
            TargetTeamScoreSummaryRow.Append(CreateAnswerResponseSummaryTableCell(CType(TargetTeamScoreSummaryRowType, AnswerResponseSummaryRowTypeEnumeration), AnswerResponseSummaryFieldTypeEnumeration.AnswerTextField, TeamNameValue, IsShaded))

        Catch ex As Exception
            ' Uses the same wrapping as the table method, so a failed row appears as a nested
            ' exception under CreateScoreSummaryByTeamTable().
            Throw New Exception("CreateTeamScoreSummaryRow() ", ex)
        End Try

        Return TargetTeamScoreSummaryRow
    End Function


#End Region

End Class
