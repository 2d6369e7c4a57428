' Reads and builds Excel workbooks through the Open XML SDK: it lists sheet names, reads a cell as
' shown text, and writes response-summary reports by copying a template and adding drawings to the
' copy. CreateResponseSummaryReport opens the copy and finds Sheet1. It makes sure the worksheet
' has a DrawingsPart linked by a Drawing element, then calls InsertImage once per question so the
' question images stack down the sheet. InsertChart is a separate entry point that writes a
' clustered column chart into a DrawingsPart the caller supplies. CreateResponseSummaryReportOXML
' also copies the template, but hands it to CreateParts, which replaces the workbook element with
' one built by GenerateWorkbookPart1Content; errors are rethrown wrapped in an Exception naming
' the method, with the original kept as InnerException.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Drawing
Imports DocumentFormat.OpenXml.Drawing.Spreadsheet
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports DocumentFormat.OpenXml.Spreadsheet
Imports System.IO
Imports EZVoteXMLAPI
Imports CloudVoteFullViewSettings
Imports System.Drawing
Imports DocumentFormat.OpenXml.Bibliography
Imports System.ComponentModel
Imports VotePointsVersionControlCode
Imports CloudVoteXMLMappings
Imports A = DocumentFormat.OpenXml.Drawing
Imports Xdr = DocumentFormat.OpenXml.Drawing.Spreadsheet


''' <summary>
''' Holds no state of its own besides the PropertyChanged event; every method works only on the
''' path, document or part passed to it.
''' </summary>
Public Class ExcelHelper
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises PropertyChanged with this helper as sender and the given name passed on unchanged.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Returns one WorkSheetInfo per worksheet part, each carrying only the name of the Sheet entry
    ''' at the same position in the workbook's sheet list. The document is opened read-only and
    ''' closed before returning, so the list holds plain names and no live SDK objects.
    ''' </summary>
    Public Function GetWorkSheetsInfoFromExcelFile(ExcelFileFullPathName As String) As BindingList(Of WorkSheetInfo)
        Dim workSheetsInfo As New BindingList(Of WorkSheetInfo)

        Using spreadsheetDoc = SpreadsheetDocument.Open(ExcelFileFullPathName, False)

            Dim wbPart As WorkbookPart = spreadsheetDoc.WorkbookPart
            Dim currentSheet As New Sheet
            Dim sheetInfo As WorkSheetInfo

            ' Upper loop bound: with three worksheet parts this is 2, so positions 0, 1 and 2 are
            ' read; with none it is -1 and the loop body never runs.
            Dim worksheetPartsCount As Integer = wbPart.WorksheetParts.Count - 1

            For i As Integer = 0 To worksheetPartsCount

                ' Takes the i-th Sheet element in document order; ElementAt walks the descendants
                ' again on each pass and throws ArgumentOutOfRangeException if there are fewer
                ' Sheet elements than worksheet parts.
                currentSheet = wbPart.Workbook.Descendants(Of Sheet)().ElementAt(i)
                sheetInfo = New WorkSheetInfo

                sheetInfo.Name = currentSheet.Name

                workSheetsInfo.Add(sheetInfo)

            Next
        End Using

        Return workSheetsInfo

    End Function

    ''' <summary>
    ''' Returns the text of the cell at a reference such as "B7", or an empty string when the part
    ''' holds no cell with that reference. The workbook part is needed only to look up shared-string
    ''' indexes.
    ''' </summary>
    Public Function GetCellValueAsText(TargetWorkbookPart As WorkbookPart _
                                      , TargetWorksheetPart As WorksheetPart _
                                      , TargetCellReference As String) As String
        '   Gets the string value from a spreadsheet cell.

        Dim cellValueAsText As String = String.Empty

        ' Scans every cell of the worksheet and keeps the first whose CellReference matches; each
        ' call starts the scan over, so the cost grows with the size of the sheet.
        Dim targetCell As Cell = TargetWorksheetPart.Worksheet.Descendants(Of Cell).Where(Function(c) c.CellReference = TargetCellReference).FirstOrDefault

        If targetCell IsNot Nothing Then

            ' Starts from the raw stored text; for a cell with no DataType, such as a plain
            ' number, this raw text is the result.
            cellValueAsText = targetCell.InnerText
            '   If the contents of the cell is a shared string or a boolean value, get the actual value rather than the
            '   index or 0 or 1.

            If targetCell.DataType IsNot Nothing Then

                Select Case targetCell.DataType.Value

                    Case CellValues.SharedString

                        Dim targetSSPart = TargetWorkbookPart.GetPartsOfType(Of SharedStringTablePart).FirstOrDefault

                        If targetSSPart IsNot Nothing Then

                            ' The stored text is the zero-based position of the string in the
                            ' shared string table, so a cell holding "3" returns the text of the
                            ' fourth item. Integer.Parse throws on non-numeric text and ElementAt
                            ' throws past the end of the table; with no shared string part, the
                            ' raw index text is returned.
                            cellValueAsText = targetSSPart.SharedStringTable.ElementAt(Integer.Parse(cellValueAsText)).InnerText

                        End If

                        Exit Select
                    Case CellValues.Boolean

                        ' Booleans are stored as "0" or "1"; only "0" maps to FALSE, and any other
                        ' text, an empty value included, becomes TRUE.
                        If cellValueAsText = "0" Then

                            cellValueAsText = "FALSE"

                        Else

                            cellValueAsText = "TRUE"

                        End If

                        Exit Select
                    ' Any other data type keeps the raw text read above.
                    Case Else
                        Exit Select
                End Select

            End If

        End If

        Return cellValueAsText

    End Function

    ''' <summary>
    ''' Builds a new chart part under the given drawings part and anchors it on the sheet between
    ''' the cells given by the chart settings. The drawings part must already be linked to its
    ''' worksheet by a Drawing element, which this method does not add.
    ''' </summary>
    Public Sub InsertChart(TargetChartSettings As ChartSettings _
                          , TargetDataDictionary As Dictionary(Of String, Integer) _
                          , TargetDrawingsPart As DocumentFormat.OpenXml.Packaging.DrawingsPart)
        '
        '   Inserts a graphic chart onto a worksheet's drawingpart.
        '
        '   The code was drawn from following Microsoft article:
        '
        '   How to Add A Chart To A SpreadsheetDocument
        '       http://msdn.microsoft.com/en-us/library/hh298534.aspx
        '       This code (possibly) was generated by the OpenXMLSDK productivity tool.
        '
        Try
            '
            '   Insert a basic chart into the ChartPart.
            '
            '   A ChartPart contains the chart data as well as its appearance settings.
            '
            '   Add new ChartPart to TargetDrawingsPart (a WorksheetPart member)
            '
            Dim newChartPart As ChartPart = TargetDrawingsPart.AddNewPart(Of ChartPart)()
            '
            '   Generate the content for ChartPart.
            '   $[15.01.2025]:  Several changes need to be made, if MSO12 e.g. v2007.
            '
            newChartPart.ChartSpace = New ChartSpace(New EditingLanguage With {.Val = "en-US"})

            ' The chart is appended first and the plot area then goes inside it, so every later
            ' Append lands in this same element tree of the chart space.
            Dim newChart As Charts.Chart = newChartPart.ChartSpace.AppendChild(Of Charts.Chart)(New Charts.Chart)
            Dim newPlotArea As PlotArea = newChart.AppendChild(Of PlotArea)(New PlotArea)
            ' An empty Layout leaves the placing of the plot area to the application that opens
            ' the file.
            newPlotArea.AppendChild(Of Layout)(New Layout())
            '
            '   Add bar series.
            '
            Select Case TargetChartSettings.ChartType

                ' Only VBar adds a chart group; for any other type the plot area still gets both
                ' axes below, but no series.
                Case ChartSettings.ChartTypeEnumeration.VBar

                    ' BarDirection Column draws the bars upright, and Clustered places the series
                    ' side by side within each category.
                    Dim generatedBarChart = newPlotArea.AppendChild(Of BarChart)(New BarChart(New BarDirection() With {.Val = New EnumValue(Of BarDirectionValues)(BarDirectionValues.Column)}, New BarGrouping() With {.Val = New EnumValue(Of BarGroupingValues)(BarGroupingValues.Clustered)}))

                    Dim generatedSeries As BarChartSeries
                    ' Series index and order both count from 0 in the dictionary's enumeration
                    ' order.
                    Dim i As UInteger = 0
                    For Each key As String In TargetDataDictionary.Keys

                        ' Each dictionary entry becomes its own series named by its key, with one
                        ' category point and one value point. For {"Yes":5,"No":3} and title "Q1",
                        ' the chart gets series 0 "Yes" = 5 and series 1 "No" = 3, both drawn
                        ' under the single category "Q1".
                        generatedSeries = generatedBarChart.AppendChild(Of BarChartSeries)(New BarChartSeries(New Index() With {.Val = i}, New Order() With {.Val = i}, New SeriesText(New NumericValue(key))))

                        Dim categoryLiteral As StringLiteral = generatedSeries.AppendChild(Of CategoryAxisData)(New CategoryAxisData()).AppendChild(Of StringLiteral)(New StringLiteral())
                        ' PointCount is 1 because each series carries exactly one point; the count
                        ' and the single StringPoint at index 0 must agree.
                        categoryLiteral.Append(New OpenXmlElement() {New PointCount() With {.Val = 1UI}})
                        categoryLiteral.AppendChild(Of StringPoint)(New StringPoint() With {.Index = 0UI}).Append(New OpenXmlElement() {New NumericValue(TargetChartSettings.Title)})

                        Dim valuesLiteral As NumberLiteral = generatedSeries.AppendChild(Of Charts.Values)(New Charts.Values()).AppendChild(Of NumberLiteral)(New NumberLiteral())
                        valuesLiteral.Append(New OpenXmlElement() {New FormatCode("General")})
                        valuesLiteral.Append(New OpenXmlElement() {New PointCount() With {.Val = 1UI}})
                        ' The value is written as the integer's text, shown with the General
                        ' format code set just above.
                        valuesLiteral.AppendChild(Of NumericPoint)(New NumericPoint() With {.Index = 0UI}).Append(New OpenXmlElement() {New NumericValue(TargetDataDictionary(key).ToString)})

                        i = i + 1

                    Next
                    '
                    '   After the bar series has been added, the AxisId's (in the Bar and Line chart groups) must be added.
                    '
                    '   This will produce the following Error:   
                    '   Missing child element(s). 
                    '       Expected child element is: AxId.
                    '
                    generatedBarChart.Append(New OpenXmlElement() {New AxisId() With {.Val = 48650112UI}})
                    ' These two ids pair the bar chart with the axes built below: the category
                    ' axis takes the first id and crosses the second, and the value axis does the
                    ' reverse. Changing either number means changing it in every place it appears.
                    generatedBarChart.Append(New OpenXmlElement() {New AxisId() With {.Val = 48672768UI}})

            End Select
            '
            '   Add Axis for BarChart.
            '
            newPlotArea.Append(New OpenXmlElement() {New CategoryAxis(New OpenXmlElement() {New AxisId() With {.Val = 48650112UI}, New Scaling(New OpenXmlElement() {New Charts.Orientation() With {.Val = New EnumValue(Of Charts.OrientationValues)(Charts.OrientationValues.MinMax)}}), New AxisPosition() With {.Val = New EnumValue(Of AxisPositionValues)(AxisPositionValues.Bottom)}, New TickLabelPosition() With {.Val = New EnumValue(Of TickLabelPositionValues)(TickLabelPositionValues.NextTo)}, New CrossingAxis() With {.Val = 48672768UI}, New Crosses() With {.Val = New EnumValue(Of CrossesValues)(CrossesValues.AutoZero)}, New AutoLabeled() With {.Val = True}, New LabelAlignment() With {.Val = New EnumValue(Of LabelAlignmentValues)(LabelAlignmentValues.Center)}, New LabelOffset() With {.Val = New UInt16Value(CUShort(100))}})})
            ' Left value axis with major gridlines and source-linked General number format;
            ' CrossBetween Between puts the category axis crossing between tick marks rather than
            ' on them.
            newPlotArea.Append(New OpenXmlElement() {New ValueAxis(New OpenXmlElement() {New AxisId() With {.Val = 48672768UI}, New Scaling(New OpenXmlElement() {New Charts.Orientation() With {.Val = New EnumValue(Of Charts.OrientationValues)(Charts.OrientationValues.MinMax)}}), New AxisPosition() With {.Val = New EnumValue(Of AxisPositionValues)(AxisPositionValues.Left)}, New MajorGridlines(), New Charts.NumberingFormat() With {.FormatCode = "General", .SourceLinked = True}, New TickLabelPosition() With {.Val = New EnumValue(Of TickLabelPositionValues)(TickLabelPositionValues.NextTo)}, New CrossingAxis() With {.Val = 48650112UI}, New Crosses() With {.Val = New EnumValue(Of CrossesValues)(CrossesValues.AutoZero)}, New CrossBetween() With {.Val = New EnumValue(Of CrossBetweenValues)(CrossBetweenValues.Between)}})})
            ' The legend on the right lists one entry per series, that is, per dictionary key;
            ' legend and PlotVisibleOnly follow the plot area because the chart's children must
            ' appear in schema order.
            newChart.Append(New OpenXmlElement() {New Legend(New OpenXmlElement() {New LegendPosition() With {.Val = New EnumValue(Of LegendPositionValues)(LegendPositionValues.Right)}, New Layout()})})

            newChart.Append(New OpenXmlElement() {New PlotVisibleOnly() With {.Val = True}})
            '
            '   Save the chart to ChartPart.
            '
            newChartPart.ChartSpace.Save()
            '
            '   Append Chart to DrawingsPart (TargetDrawingsPart)
            '
            If IsNothing(TargetDrawingsPart.WorksheetDrawing) Then TargetDrawingsPart.WorksheetDrawing = New Xdr.WorksheetDrawing

            ' A two-cell anchor ties the chart's corners to cell markers, so the chart stretches
            ' with the cells it covers.
            Dim chartAnchor As Xdr.TwoCellAnchor = TargetDrawingsPart.WorksheetDrawing.AppendChild(Of Xdr.TwoCellAnchor)(New Xdr.TwoCellAnchor())
            ' The From marker sits at (Column, Row) and the To marker at (Column + ColumnSpan, Row
            ' + RowSpan), both with zero offsets; Column 1, Row 3, ColumnSpan 8 and RowSpan 12
            ' give a span from column 1, row 3 to column 9, row 15.
            chartAnchor.Append(New OpenXmlElement() {New Xdr.FromMarker(New OpenXmlElement() {New Xdr.ColumnId(CStr(TargetChartSettings.Column)), New Xdr.ColumnOffset("0"), New Xdr.RowId(CStr(TargetChartSettings.Row)), New Xdr.RowOffset("0")})})
            chartAnchor.Append(New OpenXmlElement() {New Xdr.ToMarker(New OpenXmlElement() {New Xdr.ColumnId(CStr(TargetChartSettings.Column + TargetChartSettings.ColumnSpan)), New Xdr.ColumnOffset("0"), New Xdr.RowId(CStr(TargetChartSettings.Row + TargetChartSettings.RowSpan)), New Xdr.RowOffset("0")})})

            Dim graphicFrame1 As Xdr.GraphicFrame = chartAnchor.AppendChild(Of Xdr.GraphicFrame)(New Xdr.GraphicFrame())
            graphicFrame1.Macro = ""
            ' The frame's drawing id and name are fixed values, the same on every call.
            graphicFrame1.Append(New OpenXmlElement() {New Xdr.NonVisualGraphicFrameProperties(New OpenXmlElement() {New Xdr.NonVisualDrawingProperties() With {.Id = 2UI, .Name = "Chart 1"}, New Xdr.NonVisualGraphicFrameDrawingProperties()})})
            ' Offset and extents are zero because the two-cell anchor, not this transform, sets
            ' the chart's size and place.
            graphicFrame1.Append(New OpenXmlElement() {New Xdr.Transform(New OpenXmlElement() {New A.Offset() With {.X = 0L, .Y = 0L}, New A.Extents() With {.Cx = 0L, .Cy = 0L}})})
            ' The chart reference finds the new chart part through its relationship id in the
            ' drawings part; the Uri marks the graphic data as holding a chart.
            graphicFrame1.Append(New OpenXmlElement() {New A.Graphic(New OpenXmlElement() {New A.GraphicData(New OpenXmlElement() {New ChartReference() With {.Id = TargetDrawingsPart.GetIdOfPart(newChartPart)}}) With {.Uri = "http://schemas.openxmlformats.org/drawingml/2006/chart"}})})

            ' ClientData closes the anchor, whose children go in From, To, frame, ClientData
            ' order.
            chartAnchor.Append(New OpenXmlElement() {New Xdr.ClientData()})

            ' Writes the drawing XML into the drawings part; the chart part was saved separately
            ' above.
            TargetDrawingsPart.WorksheetDrawing.Save()

        Catch ex As Exception
            ' Wraps any failure with the method name, keeping the original as InnerException.
            Throw New Exception("InsertChart() ", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the image file as a new image part of the drawings part and places it on the drawing at
    ''' an absolute position in EMUs worked out from the settings' row and column. The caller's
    ''' WorksheetDrawing is appended to and then saved into the drawings part, so passing the same
    ''' root element on each call keeps every earlier picture in the saved drawing.
    ''' </summary>
    Private Sub InsertImage(TargetImageSettings As ImageSettings _
                            , TargetImageFilePath As String _
                            , TargetDrawingsPart As DocumentFormat.OpenXml.Packaging.DrawingsPart _
                            , TargetWorksheetDrawing As Xdr.WorksheetDrawing)
        '
        '   Inserts a graphic image to a worksheet's WorksheetDrawing.  
        '
        '   Images are inserted as AbsoluteAnchors.
        '
        Try

            ' The part is registered with the JPEG type whatever the file actually holds.
            Dim imagePart1 As ImagePart = TargetDrawingsPart.AddImagePart(ImagePartType.Jpeg)

            ' FileMode.Open throws if the file is missing; the stream is closed once its bytes are
            ' copied into the part.
            Using filedStream As New FileStream(TargetImageFilePath, FileMode.Open)

                imagePart1.FeedData(filedStream)

            End Using
            '
            ' Count the number of drawingParts. 
            '   If there are 1, then this is the first drawing part created.
            '
            Dim imagePartCount As Integer = TargetDrawingsPart.ImageParts.Count

            ' Only the first image of a drawings part can link it to the worksheet, and only when
            ' the sheet has no Drawing element yet; later images, or a part already linked by
            ' CreateResponseSummaryReport, leave the worksheet unchanged.
            If imagePartCount = 1 Then
                ' This is the first imagePart.
                Dim parentWorksheetPart As WorksheetPart = TargetDrawingsPart.GetParentParts().OfType(Of WorksheetPart)().FirstOrDefault()
                ' GetParentParts finds the worksheet part that owns this drawings part; without
                ' one, no link is added.
                If parentWorksheetPart IsNot Nothing AndAlso parentWorksheetPart.Worksheet.GetFirstChild(Of DocumentFormat.OpenXml.Spreadsheet.Drawing)() Is Nothing Then
                    Dim generatedDrawing1 As New DocumentFormat.OpenXml.Spreadsheet.Drawing()
                    ' The Drawing element carries the relationship id from the worksheet part to
                    ' the drawings part, and the worksheet is saved at once.
                    generatedDrawing1.Id = parentWorksheetPart.GetIdOfPart(TargetDrawingsPart)
                    parentWorksheetPart.Worksheet.Append(New OpenXmlElement() {generatedDrawing1})
                    parentWorksheetPart.Worksheet.Save()
                End If
            End If

            ' The picture gets drawing id 1024 plus the image count and the name "Picture n": the
            ' third image of a part becomes id 1027, "Picture 3".
            Dim nonVisualDrawingProperties4 As New Xdr.NonVisualDrawingProperties() With {.Id = CType(1024UI + CType(imagePartCount, UInt32), UInt32Value), .Name = "Picture " & imagePartCount.ToString, .Description = ""}

            Dim nonVisualFrameDrawingProperties4 As New Xdr.NonVisualPictureDrawingProperties()
            ' The locks keep the aspect ratio fixed when the picture is resized.
            nonVisualFrameDrawingProperties4.PictureLocks = New A.PictureLocks() With {.NoChangeAspect = True, .NoChangeArrowheads = True}

            Dim nonVisualPictureProperties4 As New Xdr.NonVisualPictureProperties()
            nonVisualPictureProperties4.NonVisualDrawingProperties = nonVisualDrawingProperties4
            nonVisualPictureProperties4.NonVisualPictureDrawingProperties = nonVisualFrameDrawingProperties4

            Dim blipFill4 As Xdr.BlipFill = New Xdr.BlipFill()
            ' Embed points at the new image part by its relationship id.
            Dim blip4 As A.Blip = New A.Blip() With {.Embed = TargetDrawingsPart.GetIdOfPart(imagePart1), .CompressionState = BlipCompressionValues.Print}
            Dim sourceRectangle4 As A.SourceRectangle = New A.SourceRectangle()
            ' A Stretch with an empty fill rectangle makes the picture fill its whole frame.
            Dim stretch4 As A.Stretch = New A.Stretch()
            Dim fillRectangle4 As A.FillRectangle = New A.FillRectangle()
            stretch4.FillRectangle = fillRectangle4
            blipFill4.Blip = blip4
            blipFill4.SourceRectangle = sourceRectangle4
            blipFill4.Append(New OpenXmlElement() {stretch4})

            Dim shapeProperties4 As Xdr.ShapeProperties = New Xdr.ShapeProperties()
            Dim transform2D4 As A.Transform2D = New A.Transform2D()
            Dim offset4 As New A.Offset() With {.X = 0L, .Y = 0L}

            transform2D4.Offset = offset4
            '
            '   Resize the image.
            '
            Dim imageExtents As New A.Extents()

            ' The file is opened a second time only to read its pixel size and resolution; the
            ' bitmap is disposed once the extents are set.
            Dim bmp As New Bitmap(TargetImageFilePath)
            ' Both overrides stay 0, so the size always comes from the bitmap.
            Dim extentWidth As Long = 0
            ' Worked example: an 800 by 600 pixel image at 96 DPI gives Round(914400 / 96) = 9525
            ' EMUs per pixel, so Cx = 7,620,000 and Cy = 5,715,000. The per-pixel factor is
            ' rounded before multiplying.
            Dim extentHeight As Long = 0

            ' Width
            If (extentWidth = 0) Then
                '
                ' The size of the image is
                ' Image Width * 914400 / horizontal resolution
                ' where 914400 is the number of EMUs per inch.
                imageExtents.Cx = bmp.Width * CType(System.Math.Round(914400 / bmp.HorizontalResolution), Long)

            Else
                ' Cx is user specified
                imageExtents.Cx = extentWidth
            End If

            ' Height
            If (extentHeight = 0) Then
                '
                ' Image Height * 914400 / vertical resolution
                ' where 914400 is the number of EMUs per inch.
                imageExtents.Cy = bmp.Height * CType(System.Math.Round(914400 / bmp.VerticalResolution), Long)

            Else
                ' Cy is user specified
                imageExtents.Cy = extentHeight
            End If
            ' Releases the file handle held by the Bitmap.
            bmp.Dispose()
            transform2D4.Extents = imageExtents

            shapeProperties4.BlackWhiteMode = BlackWhiteModeValues.Auto
            shapeProperties4.Transform2D = transform2D4

            ' A plain rectangle with no fill frames the picture; the geometry is appended before
            ' NoFill, since shape properties follow schema order after the transform.
            Dim presetGeometry4 As A.PresetGeometry = New A.PresetGeometry() With {.Preset = ShapeTypeValues.Rectangle}
            presetGeometry4.AdjustValueList = New A.AdjustValueList()

            shapeProperties4.Append(New OpenXmlElement() {presetGeometry4})
            shapeProperties4.Append(New OpenXmlElement() {New A.NoFill()})

            Dim picture3 As Xdr.Picture = New Xdr.Picture()
            picture3.NonVisualPictureProperties = nonVisualPictureProperties4
            picture3.BlipFill = blipFill4
            picture3.ShapeProperties = shapeProperties4

            Dim absoluteAnchor1 As Xdr.AbsoluteAnchor

            ' Position is in EMUs, 2000 per column and 185000 per row: Row 3, Column 1 gives X =
            ' 2000 and Y = 555000. RowSpan and ColumnSpan are not read here.
            Dim position1 As New Xdr.Position With {.X = TargetImageSettings.Column * 2000, .Y = TargetImageSettings.Row * 185000}
            ' The anchor extent repeats the image extents, so the picture is drawn at its natural
            ' size.
            Dim anchorExtent As Xdr.Extent = New Xdr.Extent() With {.Cx = imageExtents.Cx, .Cy = imageExtents.Cy}
            absoluteAnchor1 = New Xdr.AbsoluteAnchor()

            absoluteAnchor1.Position = position1
            absoluteAnchor1.Extent = anchorExtent

            absoluteAnchor1.Append(New OpenXmlElement() {picture3})
            ' ClientData must follow the picture inside the anchor.
            absoluteAnchor1.Append(New OpenXmlElement() {New Xdr.ClientData()})
            '
            ' Append the AbsoluteAnchor to the TargetWorksheetDrawing (an OpenXmlPartRootElement member) (as an OpenXmlElement)
            TargetWorksheetDrawing.Append(New OpenXmlElement() {absoluteAnchor1})
            '
            '   The TargetWorksheetDrawing is an OpenXmlPartRootElement.
            '   Save the WorksheetDrawing TargetWorksheetDrawing.
            '   (TargetWorksheetPart.Save() will not save changes made to the child part.)
            '   The OpenXmlPartRootElement cannot be saved directly because it is a child object of DrawingsPart.
            '
            TargetWorksheetDrawing.Save(TargetDrawingsPart)

        Catch ex As Exception
            ' Wraps any failure with the method name, keeping the original as InnerException.
            Throw New Exception("InsertImage() ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the template to the report path, overwriting any file of that name, then adds one
    ''' picture per question summary to Sheet1. If the copy has no sheet named Sheet1, the method
    ''' returns and leaves the untouched copy on disk.
    ''' </summary>
    Public Sub CreateResponseSummaryReport(ReportName As String _
                                           , ReportFolderPath As String _
                                           , TemplateSpreadsheetFilePath As String _
                                           , QuestionResponseSummaries As BindingList(Of QuestionResponseSummary))
        '
        '   This method created a SpreadsheetDocument for a QuestionResponseSummary or an AgendaResponseSummary.
        '   The first example  was created from the full-view .pptx.
        '   The second example is native mode.
        '
        Try
            ' Layout values, set once the document is open: each question takes a fixed block of
            ' rows, and its image starts a few rows into that block.
            Dim rowIndex As Integer = 0
            Dim RowBuffer As Integer = 0
            Dim QuestionInfoRowsOccupied As Integer = 0
            Dim InfoImageBufferSpanV As Integer = 0

            Dim newChartSettings As New ChartSettings
            Dim newImageSettings As New ImageSettings

            Dim newDataDictionary As New Dictionary(Of String, Integer)
            '
            '   Make sure the template file exists.
            '
            If My.Computer.FileSystem.FileExists(TemplateSpreadsheetFilePath) = False Then
                ' Both checks run before anything is written, so a missing template or folder
                ' leaves the file system unchanged.
                Throw New Exception("CreateResponseSummaryReport(): Template file (" & TemplateSpreadsheetFilePath & ") does not exist.")
            End If
            '
            '   Make sure report folder exists.
            '
            If My.Computer.FileSystem.DirectoryExists(ReportFolderPath) = False Then
                Throw New Exception("CreateResponseSummaryReport(): Report folder (" & ReportFolderPath & ") does not exist.")
            End If

            ' Example: folder C:\Reports and name Poll give C:\Reports\Poll.xlsx.
            Dim newReportDocPath As String = ReportFolderPath & "\" & ReportName & ".xlsx"
            '
            '   Make a copy of the template
            '
            My.Computer.FileSystem.CopyFile(TemplateSpreadsheetFilePath, newReportDocPath, True)

            ' Opened for editing; the changes are written when the Using block disposes the
            ' document, including on the early exit below.
            Using newExcelReport = SpreadsheetDocument.Open(newReportDocPath, True)

                Dim wbPart As WorkbookPart = newExcelReport.WorkbookPart

                ' This LINQ query finds the Sheet with the given name.
                Dim targetSheets = From s In wbPart.Workbook.Descendants(Of Sheet)()
                                   Where s.Name = "Sheet1"
                                   Select s

                '   Make sure Sheet1 exists.
                '
                If targetSheets.Count = 0 Then

                    ' Leaving here still disposes the document through the Using block.
                    Exit Sub

                End If

                ' The sheet's Id attribute is a relationship id of the workbook part; the cast
                ' throws if it names anything other than a worksheet part.
                Dim targetWorksheetPart As WorksheetPart = CType( _
                  wbPart.GetPartById(targetSheets.First.Id), _
                  WorksheetPart)
                '
                ' Create a DrawingsPart to the worksheet part for the chart.

                Dim targetDrawingsPart As DocumentFormat.OpenXml.Packaging.DrawingsPart
                ' A new drawings part must be referenced from the worksheet by a Drawing element
                ' holding its relationship id, or the images added later are stored but not placed
                ' on the sheet.
                If IsNothing(targetWorksheetPart.DrawingsPart) Then

                    targetDrawingsPart = targetWorksheetPart.AddNewPart(Of DrawingsPart)()

                    targetWorksheetPart.Worksheet.Append(New OpenXmlElement() {New DocumentFormat.OpenXml.Spreadsheet.Drawing() With {.Id = targetWorksheetPart.GetIdOfPart(targetDrawingsPart)}})

                Else

                    targetDrawingsPart = targetWorksheetPart.DrawingsPart

                End If
                '
                ' The WorksheetDrawingRootElement (OpenXmlPartRootElement) is created and insert Charts into it.
                '
                Dim worksheetDrawingRootElement As Xdr.WorksheetDrawing = If(targetDrawingsPart.WorksheetDrawing, New Xdr.WorksheetDrawing)
                '
                ' Save the worksheet.
                ' SpreadhseetDocument.WorkbookPart.WorksheetParts.First.Save() does not save changes made to the DrawingsPart.
                '
                targetWorksheetPart.Worksheet.Save()

                ' Worked layout: the first image row is 1 + 2 = 3, and each question then moves
                ' rowIndex by 16 + 1 = 17, so the second image starts at row 20 and the third at
                ' row 37. RowSpan works out to 16 - 2 - 2 = 12.
                rowIndex = 1
                RowBuffer = 2
                QuestionInfoRowsOccupied = 16
                InfoImageBufferSpanV = 2
                '
                '   For each question response summaries...
                '
                For Each responseSummary In QuestionResponseSummaries

                    ' The one dictionary is reused across questions, so it is emptied each time.
                    newDataDictionary.Clear()

                    For Each answerSummary In responseSummary.AnswerResponseSummaries
                        ' Keyed by answer ordinal; a repeated ordinal within one question throws,
                        ' and the wrapping Catch then ends the whole report.
                        newDataDictionary.Add(answerSummary.AnswerOrdinal, answerSummary.ResponseCount)

                    Next

                    newImageSettings.Row = rowIndex + RowBuffer
                    newImageSettings.RowSpan = QuestionInfoRowsOccupied - RowBuffer - InfoImageBufferSpanV
                    ' Column 1 puts every image 2000 EMUs from the left edge.
                    newImageSettings.Column = 1

                    ' Each call appends to the same root element and saves it into the drawings
                    ' part, so every earlier picture stays in the saved drawing.
                    InsertImage(newImageSettings, responseSummary.QuestionImageFilePath, targetDrawingsPart, worksheetDrawingRootElement)

                    rowIndex = rowIndex + QuestionInfoRowsOccupied + 1

                Next

            End Using

        Catch ex As Exception
            ' Wraps any failure with the method name, keeping the original as InnerException.
            Throw New Exception("CreateResponseSummaryReport() ", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the template the same way as CreateResponseSummaryReport, then has CreateParts
    ''' rebuild the workbook element of the copy.
    ''' </summary>
    Public Sub CreateResponseSummaryReportOXML(ReportName As String _
                                               , ReportFolderPath As String _
                                               , TemplateSpreadsheetFilePath As String _
                                               , QuestionResponseSummaries As BindingList(Of QuestionResponseSummary))
        '
        ' This method created a SpreadsheetDocument for a QuestionResponseSummary or an AgendaResponseSummary.
        '
        Try
            '
            '   Make sure the template file exists.
            '
            If My.Computer.FileSystem.FileExists(TemplateSpreadsheetFilePath) = False Then
                ' The message names CreateResponseSummaryReport; the outer Catch adds this
                ' method's own name when it wraps it.
                Throw New Exception("CreateResponseSummaryReport(): Template file (" & TemplateSpreadsheetFilePath & ") does not exist.")
            End If
            '
            '   Make sure report folder exists.
            '
            If My.Computer.FileSystem.DirectoryExists(ReportFolderPath) = False Then
                Throw New Exception("CreateResponseSummaryReport(): Report folder (" & ReportFolderPath & ") does not exist.")
            End If

            Dim newReportDocPath As String = ReportFolderPath & "\" & ReportName & ".xlsx"
            '
            '   Make a copy of the template
            '
            My.Computer.FileSystem.CopyFile(TemplateSpreadsheetFilePath, newReportDocPath, True)

            Using newSpreadsheetReportOXML = SpreadsheetDocument.Open(newReportDocPath, True)

                ' The rebuilt workbook element is written when the Using block disposes the
                ' document.
                CreateParts(newSpreadsheetReportOXML)

            End Using

        Catch ex As Exception
            Throw New Exception("CreateResponseSummaryReportOXML() ", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Uses the document's existing workbook part, or adds one if there is none, then replaces its
    ''' Workbook element.
    ''' </summary>
    Private Sub CreateParts(ByVal TargetSpreadsheetDocument As SpreadsheetDocument)
        '   This method creates the WorkbookPart the WorksheetParts.

        Try

            Dim targetWorkbookPart As WorkbookPart
            If IsNothing(TargetSpreadsheetDocument.WorkbookPart) Then

                ' Only a document with no workbook part gets a new one; a copied template keeps
                ' its parts, worksheets included.
                targetWorkbookPart = TargetSpreadsheetDocument.AddWorkbookPart
            Else
                targetWorkbookPart = TargetSpreadsheetDocument.WorkbookPart()

            End If

            GenerateWorkbookPart1Content(targetWorkbookPart)

        Catch ex As Exception
            Throw New Exception("CreateParts() ", ex)
        End Try
    End Sub
    Private Sub GenerateWorkbookPart1Content(ByVal TargetWorkbookPart As DocumentFormat.OpenXml.Packaging.WorkbookPart)
        '   This private method adds missing elements to the WorkbookPart.Workbook element.
        '   It is applied to the target SpreadsheetDocument (newSpreadSheet)) in the CreateParts() method.

        Try

            ' A fresh Workbook element built from scratch; assigning it at the end discards the
            ' template's previous workbook XML, including its sheet list and defined names.
            Dim workbook1 As New Workbook

            ' The r prefix declares the relationships namespace that the Sheet Id attribute uses.
            workbook1.AddNamespaceDeclaration("r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships")

            Dim fileVersion1 As New FileVersion() With {.ApplicationName = "xl", .LastEdited = "5", .LowestEdited = "5", .BuildVersion = "9302"}
            Dim workbookProperties1 As New WorkbookProperties() With {.DefaultThemeVersion = CType(124226UI, UInt32Value)}

            Dim bookViews1 As New BookViews()
            Dim workbookView1 As New WorkbookView() With {.XWindow = 480, .YWindow = 60, .WindowWidth = CType(18195UI, UInt32Value), .WindowHeight = CType(8505UI, UInt32Value)}

            bookViews1.Append(New OpenXmlElement() {workbookView1})
            '
            '   The Sheets class is created and added to the workbook element.
            '
            Dim sheets1 As New Sheets()
            ' The single sheet entry is named Summary, with sheet id 1, and points at relationship
            ' rId1; that id must already name a worksheet part related to the workbook part, and
            ' nothing here checks it.
            Dim sheet1 As New Sheet() With {.Name = "Summary", .SheetId = CType(1UI, UInt32Value), .Id = "rId1"}
            sheets1.Append(New OpenXmlElement() {sheet1})

            Dim definedNames1 As New DefinedNames()
            ' This DefinedName sets up reporting for Question 1 (Q1), Answer 1 (A1), Answer Count. 
            Dim definedName1 As New DefinedName() With {.Name = "Q1A1ResponseCount", .LocalSheetId = CType(0UI, UInt32Value)}
            ' Q1A1ResponseCount refers to cell C6 of Summary with absolute row and column;
            ' LocalSheetId 0 scopes the name to the first sheet, which is Summary.
            definedName1.Text = "Summary!$C$6"

            definedNames1.Append(New OpenXmlElement() {definedName1})
            Dim calculationProperties1 As New CalculationProperties() With {.CalculationId = CType(145621UI, UInt32Value)}
            '
            '   The schema for SpreadsheetDocument (and all DocumentFormat.Open children classes is:
            '   <Workbook> <FileVersion>  <WorkbookProperties> <BookViews>  <Sheets> <DefinedNames>   <CalculationProperites>
            '   When adding OpenXMLElements such as FileVersion, Spreadsheet.Version, and 
            '   WorkbookProperties, to Workbook, they must be added in this order.
            '   (When an attribute is added to an element, i.e. Name in a Sheet, then you do not have to follow the schema.)

            workbook1.Append(New OpenXmlElement() {fileVersion1})
            workbook1.Append(New OpenXmlElement() {workbookProperties1})
            workbook1.Append(New OpenXmlElement() {bookViews1})
            workbook1.Append(New OpenXmlElement() {sheets1})
            workbook1.Append(New OpenXmlElement() {definedNames1})
            workbook1.Append(New OpenXmlElement() {calculationProperties1})

            ' Replaces the part's root element; the caller's disposal of the document writes it
            ' out.
            TargetWorkbookPart.Workbook = workbook1

        Catch ex As Exception
            ' Wraps any failure with the method name, keeping the original as InnerException.
            Throw New Exception("GenerateWorkbookPart1Content() ", ex)
        End Try

    End Sub
    Public Sub CreatePollComparisonReport(ReportName As String _
                                           , ReportFolderPath As String _
                                           , TemplateSpreadsheetFilePath As String _
                                           , QuestionResponseSummaries As BindingList(Of QuestionResponseSummary))

    End Sub


End Class
