Imports DocumentFormat.OpenXml

Partial Public Class ResponseSummaryReportManager
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "Methods"
#Region "Summary Table Methods"
#Region "TextMessageSummaryTable Methods"
    ''' <summary>
    ''' Builds the text message table in this order: properties, a four-column grid, a header row,
    ''' one row per message, and a footer row. If TargetTextMessageSummary or its TextMessages is
    ''' Nothing, the error is raised inside the Try and rethrown wrapped.
    ''' </summary>
    Private Function CreateTextMessageSummaryTable(ByVal TargetTextMessageSummary As TextMessageSummary) As Wordprocessing.Table

        Dim TargetTextMessageSummaryTable As New Wordprocessing.Table
        Dim RowIsShaded As Boolean
        Try
            'Table Properties  ...  
            ' TableProperties Class ... to define stylistic properties associated with the structure of a table in a WordprocessingML document
            ' https://docs.microsoft.com/en-us/dotnet/api/documentformat.openxml.wordprocessing.tableproperties?view=openxml-2.8.1
            Dim TextMessageSummaryTablePropertiesElement As New Wordprocessing.TableProperties
            'TableStyle Class ... to define stylistic related references to a table-style definition
            ' https://docs.microsoft.com/en-us/dotnet/api/documentformat.openxml.wordprocessing.tablestyle?view=openxml-2.8.1
            Dim TextMessageSummaryTableStyleElement As New Wordprocessing.TableStyle With {.Val = "TableGrid"}
            ' using "String253Type" from https://docs.microsoft.com/en-us/dotnet/api/documentformat.openxml.wordprocessing.string253type?view=openxml-2.8.1
            ' TableWidth defines the preferred table width by the generating application. The graphical user interface in 
            ' Microsoft Word is often based on this option, for example. The table option of "Autofit to Contents" is set when the
            ' width is set to 0.
            ' https://docs.microsoft.com/en-us/dotnet/api/documentformat.openxml.wordprocessing.tablewidthtype.tablewidth?view=openxml-2.8.1
            Dim TextMessageSummaryTableWidthElement As New Wordprocessing.TableWidth With {.Width = "9087", _
                                                                                           .Type = _
                                                                                            Wordprocessing.TableWidthUnitValues.Dxa}

            ' Centers the table between the page margins.
            Dim TextMessageSummaryTableJustificationElement As New Wordprocessing.TableJustification With {.Val = _
                Wordprocessing.TableRowAlignmentValues.Center}

            ' The flag starts at False so that the first flip in the loop makes the first message
            ' row shaded.
            RowIsShaded = False
            'TableBorders Class ... to define the complete set of table borders for an entire table
            ' https://docs.microsoft.com/en-us/dotnet/api/documentformat.openxml.wordprocessing.tableborders?view=openxml-2.8.1
            Dim TextMessageSummaryTableBordersElement As New Wordprocessing.TableBorders
            ' TopBorder inherits from BorderType to specify a single border along the top edge of a table.
            ' This border deviates from normal borders by not being located inside of the table and instead 
            ' being associated with the literal top page margin. As such, depending on the grid style chosen,
            ' there may be a disconnect (visually) between the top table border and the table itself.
            ' https://docs.microsoft.com/en-us/dotnet/api/documentformat.openxml.wordprocessing.topborder?view=openxml-2.8.1
            Dim TextMessageSummaryTableTopBorderElement As New Wordprocessing.TopBorder With {.Val = Wordprocessing.BorderValues.None, _
                                                                                        .Color = "auto", _
                                                                                        .Size = 0, _
                                                                                        .Space = 0}
            ' LeftBorder inherits from BorderType  ... 
            ' 8.3.13 left (Left Border)
            ' This element specifies a single border along the left edge of a table. This border deviates from normal borders by not
            ' being located inside of the table and instead being associated with the literal left page margin. As such, depending 
            ' on the grid style chosen, there may be a disconnect (visually) between the left table border and the table itself.
            ' https://docs.microsoft.com/en-us/dotnet/api/documentformat.openxml.wordprocessing.leftborder?view=openxml-2.8.1
            Dim TextMessageSummaryTableLeftBorderElement As New Wordprocessing.LeftBorder With {.Val = Wordprocessing.BorderValues.None, _
                                                                                             .Color = "auto", _
                                                                                             .Size = 0, _
                                                                                             .Space = 0}
            ' BottomBorder inherits from BorderType  ... 
            ' This element specifies a single border along the bottom edge of a table. This border deviates from normal borders by not being located 
            ' inside of the table and instead being associated with the literal bottom page margin. As such, depending on the grid style chosen, 
            ' there may be a disconnect (visually) between the bottom table border and the table itself.
            ' https://docs.microsoft.com/en-us/dotnet/api/documentformat.openxml.wordprocessing.bottomborder?view=openxml-2.8.1
            Dim TextMessageSummaryTableBottomBorderElement As New Wordprocessing.BottomBorder With {.Val = Wordprocessing.BorderValues.None, _
                                                                                                 .Color = "auto", _
                                                                                                 .Size = 0, _
                                                                                                 .Space = 0}
            ' RightBorder inherits from BorderType  ... 
            ' This element specifies a single border along the right edge of a table. This border deviates from normal borders by not being 
            ' located inside of the table and instead being associated with the literal right page margin. As such, depending on the grid 
            ' style chosen, there may be a disconnect (visually) between the right table border and the table itself.
            ' https://docs.microsoft.com/en-us/dotnet/api/documentformat.openxml.wordprocessing.rightborder?view=openxml-2.8.1
            Dim TextMessageSummaryTableRightBorderElement As New Wordprocessing.RightBorder With {.Val = Wordprocessing.BorderValues.None, _
                                                                                                .Color = "auto", _
                                                                                                .Size = 0, _
                                                                                                .Space = 0}
            ' InsideHorizontalBorder
            ' This element specifies the set of borders that shall be used for all interior horizontal gridlines which delineate rows of the 
            ' table. This border deviates from normal borders by having an impact on the borders of the table cells contained within its 
            ' bounds as well as its direct parent (the table itself). If the TableLook attribute is set, then this border is ignored and the 
            ' border defined by the setting is displayed instead when these two values conflict.
            Dim TextMessageSummaryTableInsideHorizontalBorderElement As New Wordprocessing.InsideHorizontalBorder With _
                {.Val = Wordprocessing.BorderValues.None, _
                 .Color = "auto", _
                 .Size = 0, _
                 .Space = 0}
            ' InsideVerticalBorder
            ' This element specifies the set of borders that shall be used for all interior verticalal gridlines which delineate columns of the 
            ' table. This border deviates from normal borders by having an impact on the borders of the table cells contained within its bounds 
            ' as well as its direct parent (the table itself). If the TableLook attribute is set, then this border is ignored and the border 
            'defined by the setting is displayed instead when these two values conflict.
            Dim TextMessageSummaryTableInsideVerticalBorderElement As New Wordprocessing.InsideVerticalBorder With _
                {.Val = Wordprocessing.BorderValues.None, _
                 .Color = "auto", _
                 .Size = 0, _
                 .Space = 0}

            ' The TableLook element defines a set of special formatting and style exceptions for this table. These
            ' exceptions define the certain portions of the table where these options shall be applied to. The four elements of each
            ' type are to be viewed and analyzed as pairs and not individually: First Row Formatting and Last Row Formatting are 
            ' foundationally the same type of formatting and would not logically be per-applied to the same table at the same time.
            ' The same exists for First Column Formatting and Last Column Formatting. When deciding on formatting, elements declared 
            ' explicitly at the table level or the cell level take precedence over this style formatting defined here at the table level.
            ' https://docs.microsoft.com/en-us/dotnet/api/documentformat.openxml.wordprocessing.tablelook?view=openxml-2.8.1
            Dim TextMessageSummaryTableLookElement As New Wordprocessing.TableLook With {.Val = "04A0", _
                                                                                         .FirstRow = True, _
                                                                                         .LastRow = False, _
                                                                                         .FirstColumn = True, _
                                                                                         .LastColumn = False, _
                                                                                         .NoHorizontalBand = False, _
                                                                                         .NoVerticalBand = True}
            ' TableProperties Class ...
            ' TableProperties Class ... to define stylistic properties associated with the structure of a table in a WordprocessingML document
            ' https://docs.microsoft.com/en-us/dotnet/api/documentformat.openxml.wordprocessing.tableproperties?view=openxml-2.8.1
            TextMessageSummaryTablePropertiesElement.Append(TextMessageSummaryTableStyleElement)
            ' 9087 dxa is 9087 / 20 = 454.35 points, about 6.31 inches. These appends follow the
            ' schema order for table properties: style, width, justification, then borders and
            ' look further down. Keep that order, because Word expects these children in sequence.
            TextMessageSummaryTablePropertiesElement.Append(TextMessageSummaryTableWidthElement)
            TextMessageSummaryTablePropertiesElement.Append(TextMessageSummaryTableJustificationElement)
            ' TableBorders Class ...
            ' This element specifies the complete set of borders for a table. These borders deviate from traditional paragraph borders in 
            ' nearly all significant ways and should only be read after reading the description contained in each of the following 
            ' subsections. both behaviors and properties. In most cases even borders intended to reflect no change in the document
            ' (nil or none) may impact how the table cells which overlap it are displayed.
            ' https://docs.microsoft.com/en-us/dotnet/api/documentformat.openxml.wordprocessing.tableborders?view=openxml-2.8.1
            TextMessageSummaryTableBordersElement.Append(TextMessageSummaryTableTopBorderElement)
            ' The borders are appended in schema order: top, left, bottom, right, inside
            ' horizontal, inside vertical. All six are None with size 0. As explicit table borders
            ' they take precedence over the lines the "TableGrid" style would draw, so any visible
            ' lines have to come from cell-level borders.
            TextMessageSummaryTableBordersElement.Append(TextMessageSummaryTableLeftBorderElement)
            TextMessageSummaryTableBordersElement.Append(TextMessageSummaryTableBottomBorderElement)
            TextMessageSummaryTableBordersElement.Append(TextMessageSummaryTableRightBorderElement)
            TextMessageSummaryTableBordersElement.Append(TextMessageSummaryTableInsideHorizontalBorderElement)
            TextMessageSummaryTableBordersElement.Append(TextMessageSummaryTableInsideVerticalBorderElement)

            TextMessageSummaryTablePropertiesElement.Append(TextMessageSummaryTableBordersElement)
            TextMessageSummaryTablePropertiesElement.Append(TextMessageSummaryTableLookElement)

            ' CTTbl "Contains a complete table"
            ' https://docs.microsoft.com/en-us/dotnet/api/documentformat.openxml.wordprocessing.table?view=openxml-2.8.1
            ' Table defines a table in its entirety and can be considered an anchor element beneath which may reside any number 
            ' of rows (which likewise contain cells which then contain paragraphs, images, and so forth).
            TargetTextMessageSummaryTable.Append(TextMessageSummaryTablePropertiesElement)
            ' TableGrid (Table Grid) "Table Grid"
            ' This element specifies the grid structure of a set of columns for this table. Logically, the table grid
            ' defines the number and relative size of columns in a table and shall be defined before any rows of content
            ' is specified. Each column is defined via an element contained such as this within the parent element.
            ' https://docs.microsoft.com/en-us/dotnet/api/documentformat.openxml.wordprocessing.tablegrid?view=openxml-2.8.1
            Dim TextMessageSummaryTableGridElement As New Wordprocessing.TableGrid
            'GridColumn represents and defines a column which exists within this table. The complete collection of these 
            'elements defines the set of columns within this table.
            ' https://docs.microsoft.com/en-us/dotnet/api/documentformat.openxml.wordprocessing.gridcolumn?view=openxml-2.8.1
            Dim TextMessageSummaryTableGridColumn1 As New Wordprocessing.GridColumn() With {.Width = "810"}
            Dim TextMessageSummaryTableGridColumn2 As New Wordprocessing.GridColumn() With {.Width = "1005"}
            Dim TextMessageSummaryTableGridColumn3 As New Wordprocessing.GridColumn() With {.Width = "1048"}
            Dim TextMessageSummaryTableGridColumn4 As New Wordprocessing.GridColumn() With {.Width = "6224"}
            ' The four grid widths add up to the table width set above: 810 + 1005 + 1048 + 6224 =
            ' 9087 twentieths of a point. If one column width changes, the table width must change
            ' by the same amount, or the grid and the preferred width will disagree.
            TextMessageSummaryTableGridElement.Append(TextMessageSummaryTableGridColumn1)
            TextMessageSummaryTableGridElement.Append(TextMessageSummaryTableGridColumn2)
            TextMessageSummaryTableGridElement.Append(TextMessageSummaryTableGridColumn3)
            TextMessageSummaryTableGridElement.Append(TextMessageSummaryTableGridColumn4)
            ' The grid goes after the table properties and before any row, because a table holds
            ' its properties, then its grid, then its rows. Rows appended ahead of the grid would
            ' break that order.
            TargetTextMessageSummaryTable.Append(TextMessageSummaryTableGridElement)
            ' The header row is built with the column titles as its values, flagged bold and never
            ' shaded.
            TargetTextMessageSummaryTable.Append(CreateTextMessageSummaryRow(TextMessageSummaryRowTypeEnumeration.Header, "Date/Time", "Message", True, False))
            ' Rows follow the order in which TextMessages yields them. With no messages, the table
            ' holds only the header and footer rows.
            For Each CurrentTextMessage As ImportedTextMessage In TargetTextMessageSummary.TextMessages
                ' Shading flips before each message row is built, so the first message row is
                ' shaded, the second is not, and so on. The header and footer are always passed
                ' unshaded and sit outside the loop, so they never shift the alternation.
                If RowIsShaded = True Then
                    RowIsShaded = False
                Else
                    RowIsShaded = True
                End If
                TargetTextMessageSummaryTable.Append(CreateTextMessageSummaryRow(TextMessageSummaryRowTypeEnumeration.BodyNormal, CurrentTextMessage.RecordedDateTime, _
                                                                                 CurrentTextMessage.Text, False, RowIsShaded))
            Next
            ' The footer passes empty strings for both cells and is never shaded, so it closes the
            ' table with a blank row.
            TargetTextMessageSummaryTable.Append(CreateTextMessageSummaryRow(TextMessageSummaryRowTypeEnumeration.Footer, "", "", True, False))

        Catch ex As Exception
            ' Any failure is wrapped in a new Exception with the original kept as InnerException,
            ' so callers must look there for the real cause and type.
            Throw New Exception("CreateScoreSummaryByTeamTable() ", ex)
        End Try

        ' This is reached only when no exception was raised, so a partly built table is never
        ' returned.
        Return TargetTextMessageSummaryTable

    End Function

    ''' <summary>
    ''' Builds one row: row properties first, then the date/time cell, then the message cell. The
    ''' row type and shading flag are passed unchanged to both cells.
    ''' </summary>
    Private Function CreateTextMessageSummaryRow(ByVal TargetTextMessageSummaryRowType As TextMessageSummaryRowTypeEnumeration, _
                                                ByVal TextMessageDateTimeValue As String, ByVal TextMessageValue As String, _
                                                ByVal IsBold As Boolean, ByVal IsShaded As Boolean) As Wordprocessing.TableRow
        ' created to specify types of rows that go into the TextMessageSummary Table
        Dim TextMessageSummaryRow As New Wordprocessing.TableRow
        Try

            ' TableRow Class "Table Row"
            ' This element defines a set of table cells within a given table. These cells reside within a table row. There may be
            ' zero or more table cells contained within this table row. Each individual row within the table is defined via an
            ' element residing at the table level. A table row also contains a set of properties which may define required 
            ' behavior and formatting for this entire row.
            ' https://docs.microsoft.com/en-us/dotnet/api/documentformat.openxml.wordprocessing.tablerow?view=openxml-2.8.1
            ' the row "RsidTableRowMarkRevision", "RsidTableRowAddition" and "RsidTableRowProperties" values were taken from
            ' a sample Word Document and do not appear to garner this row any special directives
            ' other row level properties such as "RsidTableRowDeletion" are not set here
            ' additional info for this "TableRowPropertiesType" can be found here ...
            ' https://docs.microsoft.com/en-us/dotnet/api/documentformat.openxml.wordprocessing.tablerowproperties?view=openxml-2.8.1
            TextMessageSummaryRow = New Wordprocessing.TableRow() With {.RsidTableRowMarkRevision = "00A73063", _
                                                                        .RsidTableRowAddition = "0005513C", _
                                                                        .RsidTableRowProperties = "006E3C02"}

            'TableRowPropertiesType (Table Row Properties) "Table Row Properties"
            'This element specifies a set of table-level row properties which pertain to this given row in isolation to the table
            ' in which it is contained. These settings range from the height (a perfect value by required) to the 
            ' justification of this content (left, right or center).
            'https://docs.microsoft.com/en-us/dotnet/api/documentformat.openxml.wordprocessing.tablerowpropertiestype?view=openxml-2.8.1
            Dim TextMessageSummaryRowProperties As New Wordprocessing.TableRowProperties
            ' 295 twentieths of a point is 14.75 points.
            Dim TextMessageSummaryRowHeight As New Wordprocessing.TableRowHeight With {.Val = 295}
            ' Horizontal TableJustification impacts the table "Body Row" as a whole
            ' https://docs.microsoft.com/en-us/dotnet/api/documentformat.openxml.wordprocessing.tablejustification?view=openxml-2.8.1
            Dim TextMessageSummaryRowJustification As New Wordprocessing.TableJustification With {.Val = _
                Wordprocessing.TableRowAlignmentValues.Center}
            TextMessageSummaryRowProperties.Append(TextMessageSummaryRowHeight)
            ' Each row is centered on its own as well as through the table's justification.
            TextMessageSummaryRowProperties.Append(TextMessageSummaryRowJustification)
            ' Row properties are appended before any cell, because a row's properties must come
            ' ahead of its cells.
            TextMessageSummaryRow.Append(TextMessageSummaryRowProperties)

            ' The date/time cell comes first and the message cell second, matching the "Date/Time"
            ' and "Message" values the header row is given.
            TextMessageSummaryRow.Append(CreateTextMessageSummaryTableCell(TargetTextMessageSummaryRowType, TextMessageSummaryFieldTypeEnumeration.TextMessageDateTimeField, _
                                                            TextMessageDateTimeValue, IsShaded))
            TextMessageSummaryRow.Append(CreateTextMessageSummaryTableCell(TargetTextMessageSummaryRowType, TextMessageSummaryFieldTypeEnumeration.TextMessageField, _
                                                            TextMessageValue, IsShaded))

        Catch ex As Exception
            ' As in the table builder, the original exception is kept as InnerException.
            Throw New Exception("CreateTextMessageSummaryRow() ", ex)
        End Try

        Return TextMessageSummaryRow

    End Function

#End Region

#End Region

#End Region

End Class
