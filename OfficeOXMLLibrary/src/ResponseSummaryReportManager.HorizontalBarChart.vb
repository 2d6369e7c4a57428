' Builds the DrawingML chart XML for a horizontal clustered bar chart that shows how many
' responses each answer to a question received, and installs it as the root of a given chart part.
' A single private method walks the QuestionResponseSummary twice, once for category labels and
' once for counts. It writes them into caches tied to fixed ranges of Sheet1 in the embedded
' workbook named by a relationship ID. When there are fewer than ten answers, the caches are
' padded to ten points with "X" labels and zero counts. Elements are appended in the order the
' chart schema requires, and any failure is rethrown wrapped with the method name; Option Strict
' Off allows implicit narrowing conversions and late binding throughout.
Option Strict Off

Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Office2010.Word
Imports DocumentFormat.OpenXml.Drawing
Imports DocumentFormat.OpenXml.Wordprocessing
Imports DocumentFormat.OpenXml.Presentation
Imports DocumentFormat.OpenXml.Office.CustomUI
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports DocumentFormat.OpenXml.Drawing.Diagrams
Imports System.Math
Imports OfficeAutomationLibrary
Imports EZVoteOATParseLib = EZVotePPTXParser

Partial Public Class ResponseSummaryReportManager
    Implements System.ComponentModel.INotifyPropertyChanged


#Region "Private Methods"

    ''' <summary>
    ''' Fills TargetChartPart with a complete chart tree for one question.
    ''' TargetEmbeddedPackagePartRelationshipID is written unchanged into the externalData element,
    ''' so it must be the ID of a relationship from this chart part to the embedded workbook; the
    ''' Sheet1 formulas below only make sense against that workbook. Category labels come from each
    ''' summary's AnswerLabel and bar lengths from its ResponseCount.
    ''' </summary>
    Private Sub GenerateHBarChartPartContent(ByVal TargetEmbeddedPackagePartRelationshipID As String,
                                             ByVal TargetChartPart As ChartPart,
                                             ByVal TargetQuestionResponseSummary As QuestionResponseSummary)
        ' Every step before the final assignment only builds detached elements, so a failure
        ' part-way through leaves TargetChartPart's existing content untouched.
        Try

            ' All element variables are declared up front. Several, such as stringPoint2,
            ' numericValue2 and numericPoint4, get a new instance on each loop pass, and each
            ' instance is appended before the variable is reused.
            Dim chartSpace As DocumentFormat.OpenXml.Drawing.Charts.ChartSpace
            Dim date1904 As DocumentFormat.OpenXml.Drawing.Charts.Date1904
            Dim editingLanguage As DocumentFormat.OpenXml.Drawing.Charts.EditingLanguage
            Dim roundedCorners As DocumentFormat.OpenXml.Drawing.Charts.RoundedCorners
            Dim alternateContent1 As DocumentFormat.OpenXml.AlternateContent
            Dim alternateContentChoice1 As DocumentFormat.OpenXml.AlternateContentChoice
            Dim style5 As DocumentFormat.OpenXml.Office2010.Drawing.Charts.Style
            Dim alternateContentFallback1 As DocumentFormat.OpenXml.AlternateContentFallback
            Dim style6 As DocumentFormat.OpenXml.Drawing.Charts.Style
            Dim barChartSeries1 As DocumentFormat.OpenXml.Drawing.Charts.BarChartSeries
            Dim seriesText2 As DocumentFormat.OpenXml.Drawing.Charts.SeriesText
            Dim stringReference1 As DocumentFormat.OpenXml.Drawing.Charts.StringReference
            Dim formula1 As DocumentFormat.OpenXml.Drawing.Charts.Formula
            Dim stringCache1 As DocumentFormat.OpenXml.Drawing.Charts.StringCache
            Dim pointCount1 As DocumentFormat.OpenXml.Drawing.Charts.PointCount
            Dim stringPoint1 As DocumentFormat.OpenXml.Drawing.Charts.StringPoint
            Dim numericValue1 As DocumentFormat.OpenXml.Drawing.Charts.NumericValue
            Dim chartShapeProperties1 As DocumentFormat.OpenXml.Drawing.Charts.ChartShapeProperties
            Dim effectList1 As DocumentFormat.OpenXml.Drawing.EffectList
            Dim outerShadow1 As DocumentFormat.OpenXml.Drawing.OuterShadow
            Dim presetColor3 As DocumentFormat.OpenXml.Drawing.PresetColor
            Dim alpha3 As DocumentFormat.OpenXml.Drawing.Alpha
            Dim dataLabels2 As DocumentFormat.OpenXml.Drawing.Charts.DataLabels
            Dim categoryAxisData1 As DocumentFormat.OpenXml.Drawing.Charts.CategoryAxisData
            Dim stringReference2 As DocumentFormat.OpenXml.Drawing.Charts.StringReference
            Dim formula2 As DocumentFormat.OpenXml.Drawing.Charts.Formula
            Dim stringCache2 As DocumentFormat.OpenXml.Drawing.Charts.StringCache
            Dim pointCount2 As DocumentFormat.OpenXml.Drawing.Charts.PointCount
            Dim stringPoint2 As DocumentFormat.OpenXml.Drawing.Charts.StringPoint
            Dim numericValue2 As DocumentFormat.OpenXml.Drawing.Charts.NumericValue
            Dim index3 As Integer
            Dim values1 As DocumentFormat.OpenXml.Drawing.Charts.Values
            Dim numberReference1 As DocumentFormat.OpenXml.Drawing.Charts.NumberReference
            Dim formula3 As DocumentFormat.OpenXml.Drawing.Charts.Formula
            Dim numberingCache1 As DocumentFormat.OpenXml.Drawing.Charts.NumberingCache
            Dim formatCode1 As DocumentFormat.OpenXml.Drawing.Charts.FormatCode
            Dim pointCount3 As DocumentFormat.OpenXml.Drawing.Charts.PointCount
            Dim numericPoint4 As DocumentFormat.OpenXml.Drawing.Charts.NumericPoint
            Dim numericValue3 As DocumentFormat.OpenXml.Drawing.Charts.NumericValue
            Dim dataLabels3 As DocumentFormat.OpenXml.Drawing.Charts.DataLabels
            Dim showLegendKey6 As DocumentFormat.OpenXml.Drawing.Charts.ShowLegendKey
            Dim showValue6 As DocumentFormat.OpenXml.Drawing.Charts.ShowValue
            Dim showCategoryName6 As DocumentFormat.OpenXml.Drawing.Charts.ShowCategoryName
            Dim showSeriesName6 As DocumentFormat.OpenXml.Drawing.Charts.ShowSeriesName
            Dim showPercent6 As DocumentFormat.OpenXml.Drawing.Charts.ShowPercent
            Dim barChart1 As DocumentFormat.OpenXml.Drawing.Charts.BarChart
            Dim layout2 As DocumentFormat.OpenXml.Drawing.Charts.Layout
            Dim manualLayout2 As DocumentFormat.OpenXml.Drawing.Charts.ManualLayout
            Dim layoutTarget1 As DocumentFormat.OpenXml.Drawing.Charts.LayoutTarget
            Dim leftMode1 As DocumentFormat.OpenXml.Drawing.Charts.LeftMode
            Dim topMode1 As DocumentFormat.OpenXml.Drawing.Charts.TopMode
            Dim left1 As DocumentFormat.OpenXml.Drawing.Charts.Left
            Dim top1 As DocumentFormat.OpenXml.Drawing.Charts.Top
            Dim width1 As DocumentFormat.OpenXml.Drawing.Charts.Width
            Dim height1 As DocumentFormat.OpenXml.Drawing.Charts.Height
            Dim plotArea1 As DocumentFormat.OpenXml.Drawing.Charts.PlotArea
            Dim chart1 As DocumentFormat.OpenXml.Drawing.Charts.Chart
            Dim chartShapeProperties2 As DocumentFormat.OpenXml.Drawing.Charts.ChartShapeProperties
            Dim noFill1 As DocumentFormat.OpenXml.Drawing.NoFill
            Dim outline1 As DocumentFormat.OpenXml.Drawing.Outline
            Dim externalData4 As DocumentFormat.OpenXml.Drawing.Charts.ExternalData
            Dim autoUpdate3 As DocumentFormat.OpenXml.Drawing.Charts.AutoUpdate


            ' Declaring the c, a and r prefixes on the root lets every descendant serialize with
            ' these short prefixes; the externalData relationship attribute is written under r.
            chartSpace = New DocumentFormat.OpenXml.Drawing.Charts.ChartSpace()
            chartSpace.AddNamespaceDeclaration("c", "http://schemas.openxmlformats.org/drawingml/2006/chart")
            chartSpace.AddNamespaceDeclaration("a", "http://schemas.openxmlformats.org/drawingml/2006/main")
            chartSpace.AddNamespaceDeclaration("r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships")

            ' Children of chartSpace must appear in schema order: date1904, lang, roundedCorners,
            ' the style choice, chart, spPr, then externalData. Appending them out of that order
            ' gives XML that does not conform to the chart schema, so any new element has to go at
            ' its matching position. Val False means serial dates use the 1900 date system.
            date1904 = New DocumentFormat.OpenXml.Drawing.Charts.Date1904() With {.Val = False}

            chartSpace.Append(New DocumentFormat.OpenXml.OpenXmlElement() {date1904})

            editingLanguage = New DocumentFormat.OpenXml.Drawing.Charts.EditingLanguage() With {.Val = "en-US"}

            chartSpace.Append(New DocumentFormat.OpenXml.OpenXmlElement() {editingLanguage})

            roundedCorners = New DocumentFormat.OpenXml.Drawing.Charts.RoundedCorners() With {.Val = False}

            chartSpace.Append(New DocumentFormat.OpenXml.OpenXmlElement() {roundedCorners})

            ' The style is written twice through markup compatibility. Consumers that understand
            ' the c14 namespace take the Choice with style 102, and all others use the Fallback
            ' with chart style 2. The mc prefix has to be declared so the AlternateContent wrapper
            ' is recognized.
            alternateContent1 = New DocumentFormat.OpenXml.AlternateContent()
            alternateContent1.AddNamespaceDeclaration("mc", "http://schemas.openxmlformats.org/markup-compatibility/2006")

            alternateContentChoice1 = New DocumentFormat.OpenXml.AlternateContentChoice() With {.Requires = "c14"}
            alternateContentChoice1.AddNamespaceDeclaration("c14", "http://schemas.microsoft.com/office/drawing/2007/8/2/chart")

            style5 = New DocumentFormat.OpenXml.Office2010.Drawing.Charts.Style() With {.Val = CType(102, Byte)}

            alternateContentChoice1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {style5})

            alternateContentFallback1 = New DocumentFormat.OpenXml.AlternateContentFallback()

            style6 = New DocumentFormat.OpenXml.Drawing.Charts.Style() With {.Val = CType(2, Byte)}

            alternateContentFallback1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {style6})

            alternateContent1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {alternateContentChoice1})
            alternateContent1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {alternateContentFallback1})

            chartSpace.Append(New DocumentFormat.OpenXml.OpenXmlElement() {alternateContent1})

            ' The chart holds a single series, with Index and Order 0. Its children (idx, order,
            ' tx, spPr, dLbls, cat, val) are appended in the order the schema lists them for a bar
            ' series.
            barChartSeries1 = New DocumentFormat.OpenXml.Drawing.Charts.BarChartSeries()

            barChartSeries1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.Index() With {.Val = CType(0, UInt32Value)}})

            barChartSeries1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.Order() With {.Val = CType(0, UInt32Value)}})

            seriesText2 = New DocumentFormat.OpenXml.Drawing.Charts.SeriesText()

            stringReference1 = New DocumentFormat.OpenXml.Drawing.Charts.StringReference()

            ' The series name references cell B1 of the embedded sheet. The one-point string cache
            ' holds the text that is displayed without reading the workbook.
            formula1 = New DocumentFormat.OpenXml.Drawing.Charts.Formula()
            formula1.Text = "Sheet1!$B$1"

            stringReference1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {formula1})

            stringCache1 = New DocumentFormat.OpenXml.Drawing.Charts.StringCache()
            pointCount1 = New DocumentFormat.OpenXml.Drawing.Charts.PointCount() With {.Val = CType(1, UInt32Value)}

            stringCache1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {pointCount1})

            stringPoint1 = New DocumentFormat.OpenXml.Drawing.Charts.StringPoint() With {.Index = CType(0, UInt32Value)}

            numericValue1 = New DocumentFormat.OpenXml.Drawing.Charts.NumericValue()
            ' A StringPoint's text still goes in a c:v element, which the SDK models as
            ' NumericValue, so this class is correct here even though the content is text.
            numericValue1.Text = "Responses by Answer"

            stringPoint1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {numericValue1})

            stringCache1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {stringPoint1})

            stringReference1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {stringCache1})

            seriesText2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {stringReference1})

            barChartSeries1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {seriesText2})

            ' The only series shape property is an effect: an outer shadow with a 200000 EMU blur
            ' and a 60000 EMU offset. Direction is in 60000ths of a degree, so 5400000 is 90
            ' degrees and casts the shadow straight down. Alignment Top anchors the shadow to the
            ' top edge, and RotateWithShape False keeps it fixed when the shape turns.
            chartShapeProperties1 = New DocumentFormat.OpenXml.Drawing.Charts.ChartShapeProperties()

            effectList1 = New DocumentFormat.OpenXml.Drawing.EffectList()
            outerShadow1 = New DocumentFormat.OpenXml.Drawing.OuterShadow() With {.BlurRadius = 200000, .Distance = 60000, .Direction = 5400000, .Alignment = DocumentFormat.OpenXml.Drawing.RectangleAlignmentValues.Top, .RotateWithShape = False}

            presetColor3 = New DocumentFormat.OpenXml.Drawing.PresetColor() With {.Val = DocumentFormat.OpenXml.Drawing.PresetColorValues.Black}

            ' Alpha is measured in thousandths of a percent, so 40000 makes the black shadow 40%
            ' opaque.
            alpha3 = New DocumentFormat.OpenXml.Drawing.Alpha() With {.Val = 40000}

            presetColor3.Append(New DocumentFormat.OpenXml.OpenXmlElement() {alpha3})

            outerShadow1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {presetColor3})

            effectList1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {outerShadow1})

            chartShapeProperties1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {effectList1})

            barChartSeries1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {chartShapeProperties1})

            ' Series-level labels sit just inside the end of each bar. The flags turn on the
            ' category name and the percent, joined by the ". " separator, while the raw value,
            ' legend key and series name stay off. Numbers use a whole-percent format, so 0.25
            ' shows as 25%, and SourceLinked False keeps this format instead of the worksheet's.
            dataLabels2 = New DocumentFormat.OpenXml.Drawing.Charts.DataLabels()

            dataLabels2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.NumberingFormat() With {.FormatCode = "0%", .SourceLinked = False}})

            dataLabels2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.DataLabelPosition() With {.Val = DocumentFormat.OpenXml.Drawing.Charts.DataLabelPositionValues.InsideEnd}})

            showLegendKey6 = New DocumentFormat.OpenXml.Drawing.Charts.ShowLegendKey() With {.Val = False}

            dataLabels2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {showLegendKey6})

            showValue6 = New DocumentFormat.OpenXml.Drawing.Charts.ShowValue() With {.Val = False}

            dataLabels2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {showValue6})

            showCategoryName6 = New DocumentFormat.OpenXml.Drawing.Charts.ShowCategoryName() With {.Val = True}

            dataLabels2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {showCategoryName6})

            showSeriesName6 = New DocumentFormat.OpenXml.Drawing.Charts.ShowSeriesName() With {.Val = False}

            dataLabels2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {showSeriesName6})

            showPercent6 = New DocumentFormat.OpenXml.Drawing.Charts.ShowPercent() With {.Val = True}

            dataLabels2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {showPercent6})

            dataLabels2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.ShowBubbleSize() With {.Val = False}})

            dataLabels2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.Separator(". ")})

            dataLabels2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.ShowLeaderLines() With {.Val = True}})

            barChartSeries1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {dataLabels2})

            ' Categories reference A2:A11, exactly ten rows, which matches the PointCount of 10 on
            ' the cache. Labels are written in the order the summaries are enumerated, with index3
            ' giving them indexes 0, 1, 2 and so on.
            categoryAxisData1 = New DocumentFormat.OpenXml.Drawing.Charts.CategoryAxisData()

            stringReference2 = New DocumentFormat.OpenXml.Drawing.Charts.StringReference()

            formula2 = New DocumentFormat.OpenXml.Drawing.Charts.Formula()
            formula2.Text = "Sheet1!$A$2:$A$11"

            stringReference2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {formula2})

            stringCache2 = New DocumentFormat.OpenXml.Drawing.Charts.StringCache()
            pointCount2 = New DocumentFormat.OpenXml.Drawing.Charts.PointCount() With {.Val = CType(10, UInt32Value)}

            stringCache2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {pointCount2})

            index3 = 0

            For Each answerResponseSummary In TargetQuestionResponseSummary.AnswerResponseSummaries
                numericValue2 = New DocumentFormat.OpenXml.Drawing.Charts.NumericValue(answerResponseSummary.AnswerLabel)
                stringPoint2 = New DocumentFormat.OpenXml.Drawing.Charts.StringPoint() With {.Index = CType(index3, UInt32Value)}
                stringPoint2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {numericValue2})
                stringCache2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {stringPoint2})
                index3 += 1
            Next

            ' Pads the label cache to ten points. Indexes continue from Count, so with 4 answers
            ' the loop runs a = 5 to 10 and writes "X" at indexes 4 through 9. With ten or more
            ' answers nothing is added.
            If TargetQuestionResponseSummary.AnswerResponseSummaries.Count < 10 Then
                For a = TargetQuestionResponseSummary.AnswerResponseSummaries.Count + 1 To 10
                    numericValue2 = New DocumentFormat.OpenXml.Drawing.Charts.NumericValue("X")
                    stringPoint2 = New DocumentFormat.OpenXml.Drawing.Charts.StringPoint() With {.Index = CType(a - 1, UInt32Value)}
                    stringPoint2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {numericValue2})
                    stringCache2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {stringPoint2})
                Next
            End If

            stringReference2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {stringCache2})

            categoryAxisData1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {stringReference2})

            barChartSeries1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {categoryAxisData1})

            ' Bar lengths reference B2:B11, again ten rows with a matching PointCount of 10,
            ' cached in the General number format.
            values1 = New DocumentFormat.OpenXml.Drawing.Charts.Values()

            numberReference1 = New DocumentFormat.OpenXml.Drawing.Charts.NumberReference()

            formula3 = New DocumentFormat.OpenXml.Drawing.Charts.Formula()
            formula3.Text = "Sheet1!$B$2:$B$11"

            numberReference1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {formula3})

            numberingCache1 = New DocumentFormat.OpenXml.Drawing.Charts.NumberingCache()
            formatCode1 = New DocumentFormat.OpenXml.Drawing.Charts.FormatCode()
            formatCode1.Text = "General"

            numberingCache1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {formatCode1})
            pointCount3 = New DocumentFormat.OpenXml.Drawing.Charts.PointCount() With {.Val = CType(10, UInt32Value)}

            numberingCache1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {pointCount3})

            ' Unlike the labels, each count is placed at index AnswerOrdinal - 1, so an answer
            ' with ordinal 3 becomes point 2 wherever it sits in the collection. Labels and counts
            ' therefore line up only when ordinals run 1, 2, 3 in enumeration order. Ordinals are
            ' expected to start at 1, because the index is converted to an unsigned value.
            For Each answerResponseSummary In TargetQuestionResponseSummary.AnswerResponseSummaries
                numericPoint4 = New DocumentFormat.OpenXml.Drawing.Charts.NumericPoint() With {.Index = CType(answerResponseSummary.AnswerOrdinal - 1, UInt32Value)}
                numericValue3 = New DocumentFormat.OpenXml.Drawing.Charts.NumericValue()
                ' Text is a String. Option Strict Off lets ResponseCount be converted to it
                ' implicitly when it is not already a string.
                numericValue3.Text = answerResponseSummary.ResponseCount

                numericPoint4.Append(New DocumentFormat.OpenXml.OpenXmlElement() {numericValue3})

                numberingCache1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {numericPoint4})
            Next

            ' Pads the values in the same way as the labels: indexes Count through 9 get "0". With
            ' 4 answers, points 4 to 9 draw as zero-length bars beside their "X" labels. The
            ' padding assumes that the ordinals fill indexes 0 to Count - 1.
            If TargetQuestionResponseSummary.AnswerResponseSummaries.Count < 10 Then
                For a = TargetQuestionResponseSummary.AnswerResponseSummaries.Count + 1 To 10
                    numericPoint4 = New DocumentFormat.OpenXml.Drawing.Charts.NumericPoint() With {.Index = CType(a - 1, UInt32Value)}
                    numericValue3 = New DocumentFormat.OpenXml.Drawing.Charts.NumericValue()
                    numericValue3.Text = "0"

                    numericPoint4.Append(New DocumentFormat.OpenXml.OpenXmlElement() {numericValue3})

                    numberingCache1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {numericPoint4})
                Next
            End If

            numberReference1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {numberingCache1})

            values1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {numberReference1})

            barChartSeries1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {values1})

            ' Chart-group labels switch every part off except leader lines. The single series
            ' carries its own dLbls above, and those supply the visible label text.
            dataLabels3 = New DocumentFormat.OpenXml.Drawing.Charts.DataLabels()

            dataLabels3.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.ShowLegendKey() With {.Val = False}})

            dataLabels3.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.ShowValue() With {.Val = False}})

            dataLabels3.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.ShowCategoryName() With {.Val = False}})

            dataLabels3.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.ShowSeriesName() With {.Val = False}})

            dataLabels3.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.ShowPercent() With {.Val = False}})

            dataLabels3.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.ShowBubbleSize() With {.Val = False}})

            dataLabels3.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.ShowLeaderLines() With {.Val = True}})


            ' BarDirection Bar draws the bars horizontally. With one clustered series, VaryColors
            ' True gives each bar its own color instead of one series color. GapWidth 35 leaves a
            ' gap of 35% of a bar's width between categories.
            barChart1 = New DocumentFormat.OpenXml.Drawing.Charts.BarChart()

            barChart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.BarDirection() With {.Val = DocumentFormat.OpenXml.Drawing.Charts.BarDirectionValues.Bar}})

            barChart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.BarGrouping() With {.Val = DocumentFormat.OpenXml.Drawing.Charts.BarGroupingValues.Clustered}})

            barChart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.VaryColors() With {.Val = True}})

            barChart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {barChartSeries1})
            barChart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {dataLabels3})
            barChart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.GapWidth() With {.Val = CType(35, UInt16Value)}})
            ' These two AxisId values identify the category and value axes this bar group plots
            ' against. An axis element is paired with the group by carrying the same ID.
            barChart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.AxisId() With {.Val = CType(201497600, UInt32Value)}})
            barChart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.AxisId() With {.Val = CType(74374464, UInt32Value)}})

            ' Fixes the plot area instead of letting the renderer place it. Inner targets the
            ' rectangle of the bars themselves, excluding tick labels. Edge mode makes Left and
            ' Top fractions of the chart's width and height, measured from its top-left corner.
            ' For example, left 0.104 plus width 0.868 puts the right edge at about 0.972 of the
            ' chart width, and top 0.062 plus height 0.876 puts the bottom at about 0.938.
            layout2 = New DocumentFormat.OpenXml.Drawing.Charts.Layout()

            manualLayout2 = New DocumentFormat.OpenXml.Drawing.Charts.ManualLayout()

            layoutTarget1 = New DocumentFormat.OpenXml.Drawing.Charts.LayoutTarget() With {.Val = DocumentFormat.OpenXml.Drawing.Charts.LayoutTargetValues.Inner}
            leftMode1 = New DocumentFormat.OpenXml.Drawing.Charts.LeftMode() With {.Val = DocumentFormat.OpenXml.Drawing.Charts.LayoutModeValues.Edge}
            topMode1 = New DocumentFormat.OpenXml.Drawing.Charts.TopMode() With {.Val = DocumentFormat.OpenXml.Drawing.Charts.LayoutModeValues.Edge}
            left1 = New DocumentFormat.OpenXml.Drawing.Charts.Left() With {.Val = 0.10375288104835204}
            top1 = New DocumentFormat.OpenXml.Drawing.Charts.Top() With {.Val = 0.06164716639263023}
            width1 = New DocumentFormat.OpenXml.Drawing.Charts.Width() With {.Val = 0.868060839455465}
            height1 = New DocumentFormat.OpenXml.Drawing.Charts.Height() With {.Val = 0.876377353028654}

            manualLayout2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {layoutTarget1})
            manualLayout2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {leftMode1})
            manualLayout2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {topMode1})
            manualLayout2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {left1})
            manualLayout2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {top1})
            manualLayout2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {width1})
            manualLayout2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {height1})

            layout2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {manualLayout2})

            ' The plot area takes the layout first and then the bar chart group, as the schema
            ' orders them.
            plotArea1 = New DocumentFormat.OpenXml.Drawing.Charts.PlotArea()

            plotArea1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {layout2})

            plotArea1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {barChart1})

            ' AutoTitleDeleted True suppresses the title a renderer would otherwise generate from
            ' the single series name. The flags that follow plot only visible cells, show blank
            ' cells as gaps, and skip labels for values beyond the axis maximum.
            chart1 = New DocumentFormat.OpenXml.Drawing.Charts.Chart()

            chart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.AutoTitleDeleted() With {.Val = True}})

            chart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {plotArea1})

            chart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.PlotVisibleOnly() With {.Val = True}})

            chart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.DisplayBlanksAs() With {.Val = DocumentFormat.OpenXml.Drawing.Charts.DisplayBlanksAsValues.Gap}})

            chart1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {New DocumentFormat.OpenXml.Drawing.Charts.ShowDataLabelsOverMaximum() With {.Val = False}})

            chartSpace.Append(New DocumentFormat.OpenXml.OpenXmlElement() {chart1})

            ' Chart-area shape properties hold only an outline with NoFill, which removes the
            ' border around the whole chart area.
            chartShapeProperties2 = New DocumentFormat.OpenXml.Drawing.Charts.ChartShapeProperties()

            noFill1 = New DocumentFormat.OpenXml.Drawing.NoFill()
            outline1 = New DocumentFormat.OpenXml.Drawing.Outline()

            outline1.Append(New DocumentFormat.OpenXml.OpenXmlElement() {noFill1})

            chartShapeProperties2.Append(New DocumentFormat.OpenXml.OpenXmlElement() {outline1})

            chartSpace.Append(New DocumentFormat.OpenXml.OpenXmlElement() {chartShapeProperties2})

            ' Links the chart to the embedded workbook through the caller's relationship ID, which
            ' must resolve from this chart part. AutoUpdate False means the linked data is not
            ' refreshed automatically.
            externalData4 = New DocumentFormat.OpenXml.Drawing.Charts.ExternalData() With {.Id = TargetEmbeddedPackagePartRelationshipID}
            autoUpdate3 = New DocumentFormat.OpenXml.Drawing.Charts.AutoUpdate() With {.Val = False}

            externalData4.Append(New DocumentFormat.OpenXml.OpenXmlElement() {autoUpdate3})

            chartSpace.Append(New DocumentFormat.OpenXml.OpenXmlElement() {externalData4})

            ' The built tree is attached only at this point. It becomes the chart part's root
            ' element and replaces any previous content, and it is written out when the package is
            ' saved.
            TargetChartPart.ChartSpace = chartSpace

        Catch ex As Exception
            ' Any exception raised while building or attaching the tree is rethrown with the
            ' method name as its message and the original exception as InnerException, so callers
            ' can see that chart generation failed.
            Throw New Exception("GenerateHBarChartPartContent() ", ex)
        End Try
    End Sub

#End Region


End Class
