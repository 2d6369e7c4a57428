' Builds the DrawingML XML for a pie chart that shows how many responses each answer choice of one
' survey question received, and stores it as the root of a chart part. The single method creates
' every element first, nests them bottom-up, and attaches the finished tree to the chart part as
' its last step. The slice values come from the question's answer summaries. The series name,
' category letters and cell formulas are fixed text pointing into the first sheet of an embedded
' workbook. That workbook is linked through a relationship id that the caller must already have
' created on the chart part.
Imports System.ComponentModel
Imports DocumentFormat.OpenXml

Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports A = DocumentFormat.OpenXml.Drawing


Partial Public Class ResponseSummaryReportManager : Implements INotifyPropertyChanged


#Region "Charts XML parts "


    ''' <summary>
    ''' Fills TargetChartPart with a one-series pie chart for TargetQuestionResponseSummary.
    ''' TargetEmbeddedPackagePartRelationshipID must be the id of a relationship from this chart
    ''' part to the embedded workbook, because the externalData element refers to it and the cell
    ''' formulas resolve against that workbook.
    ''' </summary>
    Private Sub GeneratePieChartPartContent(ByVal TargetEmbeddedPackagePartRelationshipID As String, _
                                            ByVal TargetChartPart As ChartPart, _
                                            ByVal TargetQuestionResponseSummary As QuestionResponseSummary)
        Try

            ' ChartSpace is the root element of the chart part; everything built below ends up
            ' nested inside it.
            Dim Chartspace1 As New ChartSpace()

            ' Declaring the c, a and r prefixes once on the root lets every descendant serialize
            ' with these short prefixes instead of repeating namespace declarations.
            Chartspace1.AddNamespaceDeclaration("c", "http://schemas.openxmlformats.org/drawingml/2006/chart")
            Chartspace1.AddNamespaceDeclaration("a", "http://schemas.openxmlformats.org/drawingml/2006/main")
            Chartspace1.AddNamespaceDeclaration("r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships")

            ' False selects the 1900 date system for any dates in the linked sheet, and rounded
            ' corners are turned off for the chart frame.
            Dim Date19041 As New Date1904() With {.Val = False}

            Dim EditingLanguage1 As New EditingLanguage() With {.Val = "en-US"}

            Dim RoundedCorners1 As New RoundedCorners() With {.Val = False}

            ' Markup-compatibility wrapper: a consumer that understands the c14 namespace reads
            ' the Choice style, and any other consumer reads the Fallback style. The Choice has to
            ' be appended before the Fallback, as done further down.
            Dim MC_AlternateContent0 As New DocumentFormat.OpenXml.AlternateContent()
            MC_AlternateContent0.AddNamespaceDeclaration("mc", "http://schemas.openxmlformats.org/markup-compatibility/2006")

            Dim MC_AlternateContentChoice1 As New DocumentFormat.OpenXml.AlternateContentChoice() With {.Requires = "c14"}

            MC_AlternateContentChoice1.AddNamespaceDeclaration("c14", "http://schemas.microsoft.com/office/drawing/2007/8/2/chart")

            Dim Style8 As New DocumentFormat.OpenXml.Office2010.Drawing.Charts.Style() With {.Val = CType(102, Byte)}


            MC_AlternateContentChoice1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {Style8})

            Dim MC_AlternateContentFallback1 As New DocumentFormat.OpenXml.AlternateContentFallback()

            Dim Style9 As New Style() With {.Val = CType(2, Byte)}

            MC_AlternateContentFallback1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {Style9})
            MC_AlternateContent0.Append(New DocumentFormat.OpenXml.OpenXmlElement() {MC_AlternateContentChoice1})
            MC_AlternateContent0.Append(New DocumentFormat.OpenXml.OpenXmlElement() {MC_AlternateContentFallback1})

            Dim Chart1 As New Chart()


            ' True suppresses the title a consumer would otherwise generate automatically from the
            ' series name.
            Dim AutoTitleDeleted1 As New AutoTitleDeleted() With {.Val = True}

            Dim PlotArea1 As New PlotArea()
            Dim Layout1 As New Layout()

            Dim PieChart1 As New PieChart()
            ' With VaryColors true, each slice of the single series gets its own color instead of
            ' one shared series color.
            Dim VaryColors1 As New VaryColors() With {.Val = True}

            Dim PieChartSeries1 As New PieChartSeries()
            ' Only one series exists, so both its index and its plotting order are 0.
            Dim Index1 As New Index() With {.Val = CType(0, UInt32)}


            Dim Order1 As New Order() With {.Val = CType(0, UInt32)}

            Dim SeriesText1 As New SeriesText()

            ' The series name points at cell B1 and also carries a cached copy of the text, so the
            ' name shows without opening the embedded workbook.
            Dim StringReference1 As New StringReference()
            Dim Formula1 As New Formula()
            Formula1.Text = "Sheet1!$B$1"

            Dim StringCache1 As New StringCache()
            Dim PointCount1 As New PointCount() With {.Val = CType(1, UInt32)}

            Dim StringPoint1 As New StringPoint() With {.Index = CType(0, UInt32)}
            Dim NumericValue1 As New NumericValue()
            NumericValue1.Text = "Responses by Answer"

            StringPoint1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {NumericValue1})

            StringCache1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {PointCount1})
            StringCache1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {StringPoint1})

            StringReference1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {Formula1})
            StringReference1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {StringCache1})

            SeriesText1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {StringReference1})

            Dim ChartShapeProperties1 As New ChartShapeProperties()
            Dim EffectList1 As New A.EffectList()

            ' Values are in DrawingML units: blur 200000 and distance 60000 EMU, and a direction
            ' of 5400000 sixtieths of a thousandth of a degree, which is 90 degrees and casts the
            ' shadow straight down.
            Dim OuterShadow1 As New A.OuterShadow() With {.BlurRadius = CType(200000, Int64), .Distance = CType(60000, Int64), .Direction = 5400000, .Alignment = A.RectangleAlignmentValues.Top, .RotateWithShape = False}

            Dim PresetColor1 As New A.PresetColor() With {.Val = A.PresetColorValues.Black}

            ' 40000 is in thousandths of a percent, so the black shadow color is drawn at 40%
            ' opacity.
            Dim Alpha2 As New A.Alpha() With {.Val = 40000}

            PresetColor1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {Alpha2})

            OuterShadow1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {PresetColor1})

            EffectList1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {OuterShadow1})

            ChartShapeProperties1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {EffectList1})

            ' Series-level labels show the category name and the percentage, formatted as "0%".
            ' For example, counts 1 and 3 for answers A and B give the labels "A. 25%" and "B.
            ' 75%", placed just inside each slice's outer edge.
            Dim DataLabels1 As New DataLabels()
            Dim NumberingFormat1 As New NumberingFormat() With {.FormatCode = "0%", .SourceLinked = False}
            Dim DataLabelPosition1 As New DataLabelPosition() With {.Val = DataLabelPositionValues.InsideEnd}

            Dim ShowLegendKey1 As New ShowLegendKey() With {.Val = False}
            Dim ShowValue1 As New ShowValue() With {.Val = False}
            Dim ShowCategoryName1 As New ShowCategoryName() With {.Val = True}
            Dim ShowSeriesName1 As New ShowSeriesName() With {.Val = False}
            Dim ShowPercent1 As New ShowPercent() With {.Val = True}
            Dim ShowBubbleSize1 As New ShowBubbleSize() With {.Val = False}
            ' The separator is placed between the category name and the percentage in each label.
            Dim Separator1 As New Separator()
            Separator1.Text = ". "
            Dim ShowLeaderLines1 As New ShowLeaderLines() With {.Val = True}

            ' The data label children are appended in the order the chart schema requires; a
            ' different order can make the part invalid.
            DataLabels1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {NumberingFormat1})
            DataLabels1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {DataLabelPosition1})
            DataLabels1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {ShowLegendKey1})
            DataLabels1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {ShowValue1})
            DataLabels1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {ShowCategoryName1})
            DataLabels1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {ShowSeriesName1})
            DataLabels1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {ShowPercent1})
            DataLabels1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {ShowBubbleSize1})
            DataLabels1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {Separator1})
            DataLabels1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {ShowLeaderLines1})

            ' Categories reference A2:A11, which is ten cells. The cache always lists exactly ten
            ' letters, A through J, whatever the number of answer choices.
            Dim CategoryAxisData1 As New CategoryAxisData()

            Dim StringReference2 As New StringReference()
            Dim Formula2 As New Formula()
            Formula2.Text = "Sheet1!$A$2:$A$11"

            Dim StringCache2 As New StringCache()
            Dim PointCount2 As New PointCount() With {.Val = CType(10, UInt32)}

            Dim StringPoint2 As New StringPoint() With {.Index = CType(0, UInt32)}
            Dim NumericValue2 As New NumericValue()
            NumericValue2.Text = "A"

            StringPoint2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {NumericValue2})

            Dim StringPoint3 As New StringPoint() With {.Index = CType(1, UInt32)}
            Dim NumericValue3 As New NumericValue()
            NumericValue3.Text = "B"

            StringPoint3.Append(New DocumentFormat.OpenXml.OpenXmlElement() {NumericValue3})

            Dim StringPoint4 As New StringPoint() With {.Index = CType(2, UInt32)}
            Dim NumericValue4 As New NumericValue()
            NumericValue4.Text = "C"

            StringPoint4.Append(New DocumentFormat.OpenXml.OpenXmlElement() {NumericValue4})

            Dim StringPoint5 As New StringPoint() With {.Index = CType(3, UInt32)}
            Dim NumericValue5 As New NumericValue()
            NumericValue5.Text = "D"

            StringPoint5.Append(New DocumentFormat.OpenXml.OpenXmlElement() {NumericValue5})

            Dim StringPoint6 As New StringPoint() With {.Index = CType(4, UInt32)}
            Dim NumericValue6 As New NumericValue()
            NumericValue6.Text = "E"

            StringPoint6.Append(New DocumentFormat.OpenXml.OpenXmlElement() {NumericValue6})

            Dim StringPoint7 As New StringPoint() With {.Index = CType(5, UInt32)}
            Dim NumericValue7 As New NumericValue()
            NumericValue7.Text = "F"

            StringPoint7.Append(New DocumentFormat.OpenXml.OpenXmlElement() {NumericValue7})

            Dim StringPoint8 As New StringPoint() With {.Index = CType(6, UInt32)}
            Dim NumericValue8 As New NumericValue()
            NumericValue8.Text = "G"

            StringPoint8.Append(New DocumentFormat.OpenXml.OpenXmlElement() {NumericValue8})

            Dim StringPoint9 As New StringPoint() With {.Index = CType(7, UInt32)}
            Dim NumericValue9 As New NumericValue()
            NumericValue9.Text = "H"

            StringPoint9.Append(New DocumentFormat.OpenXml.OpenXmlElement() {NumericValue9})

            Dim StringPoint10 As New StringPoint() With {.Index = CType(8, UInt32)}
            Dim NumericValue10 As New NumericValue()
            NumericValue10.Text = "I"

            StringPoint10.Append(New DocumentFormat.OpenXml.OpenXmlElement() {NumericValue10})

            Dim StringPoint11 As New StringPoint() With {.Index = CType(9, UInt32)}
            Dim NumericValue11 As New NumericValue()
            NumericValue11.Text = "J"

            StringPoint11.Append(New DocumentFormat.OpenXml.OpenXmlElement() {NumericValue11})

            ' PointCount must come before the cached points inside a cache element.
            StringCache2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {PointCount2})
            StringCache2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {StringPoint2})
            StringCache2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {StringPoint3})
            StringCache2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {StringPoint4})
            StringCache2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {StringPoint5})
            StringCache2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {StringPoint6})
            StringCache2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {StringPoint7})
            StringCache2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {StringPoint8})
            StringCache2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {StringPoint9})
            StringCache2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {StringPoint10})
            StringCache2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {StringPoint11})

            StringReference2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {Formula2})
            StringReference2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {StringCache2})

            CategoryAxisData1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {StringReference2})

            Dim Values1 As New Values()

            Dim NumberReference1 As New NumberReference()
            Dim Formula3 As New Formula()
            ' Slice values reference B2:B11, the same ten rows as the categories, so row n pairs
            ' letter n with count n.
            Formula3.Text = "Sheet1!$B$2:$B$11"

            Dim NumberingCache1 As New NumberingCache()
            Dim FormatCode1 As New FormatCode()
            ' "General" is the number format reported for the cached values.
            FormatCode1.Text = "General"


            NumberingCache1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {FormatCode1})


            'create as many points in the pie chart as the number of answer choices.
            Dim PointCountValue As UInt32

            ' For 0 through 10 answer summaries, the cached point count equals the number of
            ' summaries.
            Select Case TargetQuestionResponseSummary.AnswerResponseSummaries.Count

                Case 0
                    PointCountValue = 0

                Case 1
                    PointCountValue = 1

                Case 2
                    PointCountValue = 2

                Case 3
                    PointCountValue = 3

                Case 4
                    PointCountValue = 4

                Case 5
                    PointCountValue = 5


                Case 6
                    PointCountValue = 6


                Case 7
                    PointCountValue = 7

                Case 8
                    PointCountValue = 8

                Case 9
                    PointCountValue = 9

                Case 10
                    PointCountValue = 10


            End Select


            Dim PointCount3 As New PointCount() With {.Val = CType(PointCountValue, UInt32)}

            ' The point count is appended ahead of the loop's points, keeping the order the cache
            ' element expects.
            NumberingCache1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {PointCount3})

            ' Each answer summary becomes one cached numeric point, so only answers present in the
            ' collection get a value.
            For Each TargetAnswerResponseSummary As AnswerResponseSummary In TargetQuestionResponseSummary.AnswerResponseSummaries

                ' Points are placed by AnswerOrdinal, not by loop position. An ordinal of 3 with a
                ' ResponseCount of 12 gives index 2 and value "12", which lines up with category
                ' letter C. An ordinal of 0 or less makes the UInt32 conversion throw an
                ' OverflowException, which the Catch below wraps.
                Dim NumericPoint1 As New NumericPoint() With {.Index = CType(TargetAnswerResponseSummary.AnswerOrdinal - 1, UInt32)}
                Dim NumericValue12 As New NumericValue()
                ' The count is written as text because cached values are stored as element text.
                NumericValue12.Text = CStr(TargetAnswerResponseSummary.ResponseCount)

                NumericPoint1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {NumericValue12})

                NumberingCache1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {NumericPoint1})

            Next

            NumberReference1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {Formula3})
            NumberReference1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {NumberingCache1})

            Values1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {NumberReference1})

            ' The series children must keep this sequence: index, order, name, shape properties,
            ' labels, categories, values.
            PieChartSeries1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {Index1})
            PieChartSeries1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {Order1})
            PieChartSeries1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {SeriesText1})
            PieChartSeries1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {ChartShapeProperties1})
            PieChartSeries1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {DataLabels1})
            PieChartSeries1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {CategoryAxisData1})
            PieChartSeries1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {Values1})

            ' Chart-group labels have every display flag off. The visible labels come from the
            ' series-level block built earlier.
            Dim DataLabels2 As New DataLabels()
            Dim ShowLegendKey2 As New ShowLegendKey() With {.Val = False}
            Dim ShowValue2 As New ShowValue() With {.Val = False}
            Dim ShowCategoryName2 As New ShowCategoryName() With {.Val = False}
            Dim ShowSeriesName2 As New ShowSeriesName() With {.Val = False}
            Dim ShowPercent2 As New ShowPercent() With {.Val = False}
            Dim ShowBubbleSize2 As New ShowBubbleSize() With {.Val = False}
            Dim ShowLeaderLines2 As New ShowLeaderLines() With {.Val = True}

            DataLabels2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {ShowLegendKey2})
            DataLabels2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {ShowValue2})
            DataLabels2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {ShowCategoryName2})
            DataLabels2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {ShowSeriesName2})
            DataLabels2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {ShowPercent2})
            DataLabels2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {ShowBubbleSize2})
            DataLabels2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {ShowLeaderLines2})
            ' An angle of 0 starts the first slice at the top of the pie.
            Dim FirstSliceAngle1 As New FirstSliceAngle() With {.Val = CType(0, UInt16)}

            PieChart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {VaryColors1})
            PieChart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {PieChartSeries1})
            PieChart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {DataLabels2})
            ' VaryColors, series, labels and first-slice angle are appended in the order the pie
            ' chart element requires.
            PieChart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {FirstSliceAngle1})

            PlotArea1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {Layout1})
            PlotArea1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {PieChart1})

            ' Only visible cells are plotted, and blank cells leave a gap instead of being drawn
            ' as zero.
            Dim PlotVisibleOnly1 As New PlotVisibleOnly() With {.Val = True}
            Dim DisplayBlanksAs1 As New DisplayBlanksAs() With {.Val = DisplayBlanksAsValues.Gap}
            Dim ShowDataLabelsOverMaximum1 As New ShowDataLabelsOverMaximum() With {.Val = False}

            ' Title flag, plot area and display options are appended in their required order
            ' inside the chart element.
            Chart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {AutoTitleDeleted1})
            Chart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {PlotArea1})
            Chart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {PlotVisibleOnly1})
            Chart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {DisplayBlanksAs1})
            Chart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {ShowDataLabelsOverMaximum1})

            ' An outline with no fill means no border line is drawn around the chart area.
            Dim ChartShapeProperties2 As New ChartShapeProperties()

            Dim Outline1 As New A.Outline()
            Dim NoFill1 As New A.NoFill()

            Outline1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {NoFill1})

            ChartShapeProperties2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {Outline1})

            ' ExternalData ties the chart to the embedded workbook through the supplied
            ' relationship id. AutoUpdate false means the chart is not refreshed from the linked
            ' data automatically.
            Dim ExternalData1 As New ExternalData() With {.Id = TargetEmbeddedPackagePartRelationshipID}
            Dim AutoUpdate1 As New AutoUpdate() With {.Val = False}

            ExternalData1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {AutoUpdate1})

            ' The root's children are appended in their required order; the chart-compatibility
            ' block has to precede the chart element.
            Chartspace1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {Date19041})
            Chartspace1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {EditingLanguage1})
            Chartspace1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {RoundedCorners1})
            Chartspace1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {MC_AlternateContent0})
            Chartspace1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {Chart1})
            Chartspace1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {ChartShapeProperties2})
            Chartspace1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {ExternalData1})


            ' The part receives the tree only after it is fully built, so an exception anywhere
            ' above leaves the chart part's existing root unchanged.
            TargetChartPart.ChartSpace = Chartspace1

        Catch ex As Exception
            ' Any failure is rethrown with the method name as the message, and the original
            ' exception is kept as InnerException.
            Throw New Exception("GeneratePieChartPartContent() ", ex)
        End Try

    End Sub

#End Region


End Class
