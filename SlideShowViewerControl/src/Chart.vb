' Holds the display settings of one polling-results chart and writes each change straight into the
' viewer control's model, so the control passed to the constructor must be set before any setter
' runs. Setters that change values or layout also call the model's RefreshChartData. Setters that
' change which number is shown go through UpdateChartOnShowDataChanged. That method points the
' active chart series at the "Percentage" or "Number" member, or resizes the results grid when no
' chart type is chosen. DrawChart then makes one of the pie, column or bar charts or the results
' list visible, according to ChartType.
Imports LoggingLibrary
Imports SlideShowViewerControl.Enums

Public Class Chart
    Private _seriesList As New List(Of Series)
    Private _pollingResultsObj As PollingResults = Nothing
    ''' <summary>
    ''' Kept within 0 to 2 by the DecimalPlaces setter and mirrored into the model's _decimalPlaces.
    ''' </summary>
    Private _decimalPlaces As Integer = 0
    Private _isDataShownAsPercent As Boolean = True
    ''' <summary>
    ''' With the default NoChart, DrawChart falls into its last branch and shows only the results
    ''' list.
    ''' </summary>
    Private _chartType As ChartTypeEnumeration = ChartTypeEnumeration.NoChart
    Private _labelType As LabelTypeEnumeration = LabelTypeEnumeration.Alpha
    Private _slideShowViewerControl As SlideShowViewerControl = Nothing
    Private _fontSize As Double = 24
    Private _isTitleShown As Boolean = False
    Private _isLegendShown As Boolean = False
    Private _cornerRadius As Double = 0
    Private _barsInnerSpace As Integer = 0
    Private _title As String = String.Empty

    Private _isComparisonSeriesShown As Boolean = False
    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(value As String)
            _title = value
            ' Dereferences the stored control, so setting a title on a Chart built with a Nothing
            ' control throws here.
            _slideShowViewerControl._slideShowViewerModel.ChartTitle = _title
        End Set
    End Property

    Public Property SeriesList() As List(Of Series)
        Get
            Return _seriesList
        End Get
        Set(ByVal value As List(Of Series))
            _seriesList = value
        End Set
    End Property

    Public Property ChartType() As ChartTypeEnumeration
        Get
            Return _chartType
        End Get

        Set(ByVal value As ChartTypeEnumeration)
            _chartType = value
        End Set
    End Property
    Public Property LabelType() As LabelTypeEnumeration
        Get
            Return _labelType
        End Get
        Set(ByVal value As LabelTypeEnumeration)
            _labelType = value
            ' The model field is written directly and then RefreshChartData is called, so the new
            ' label type takes effect at once.
            _slideShowViewerControl._slideShowViewerModel._labelType = value
            _slideShowViewerControl._slideShowViewerModel.RefreshChartData()
        End Set
    End Property

    Public Property DecimalPlaces() As Integer
        Get
            Return _decimalPlaces
        End Get
        Set(ByVal value As Integer)
            Try
                ' Accepts only 0, 1 or 2 decimal places.
                If value >= 0 AndAlso value <= 2 Then
                    _decimalPlaces = value
                    _slideShowViewerControl._slideShowViewerModel._decimalPlaces = value
                    _slideShowViewerControl._slideShowViewerModel.RefreshChartData()
                Else
                    ' An out-of-range value such as 3 jumps to the Catch below, which shows the
                    ' exception's message in a message box. The field and the model keep their
                    ' previous value, and nothing reaches the caller.
                    Throw New Exception()
                End If
            Catch ex As Exception
                MsgBox(ex.Message)

            End Try
        End Set
    End Property

    Public Property IsDataShownAsPercent() As Boolean
        Get
            Return _isDataShownAsPercent
        End Get
        Set(ByVal value As Boolean)
            ' The field is assigned before UpdateChartOnShowDataChanged because that method reads
            ' IsDataShownAsPercent to choose the series value member.
            _isDataShownAsPercent = value
            If value Then
                _slideShowViewerControl._slideShowViewerModel.SerieValueMember = "Percentage"
            Else
                _slideShowViewerControl._slideShowViewerModel.SerieValueMember = "Number"
            End If
            UpdateChartOnShowDataChanged()
        End Set
    End Property
    Public Property SelectedFontSize() As Double
        Get
            Return _fontSize
        End Get
        Set(ByVal value As Double)
            _fontSize = value
            _slideShowViewerControl._slideShowViewerModel.SelectedFontSize = _fontSize
            _slideShowViewerControl._slideShowViewerModel.RefreshChartData()
            ' Grid column widths are recomputed on every font change, whatever the chart type.
            UpdateResultsGidColumnWidth(_slideShowViewerControl)
        End Set
    End Property
    Public Property CornerRadius() As Double
        Get
            Return _cornerRadius
        End Get
        Set(ByVal value As Double)
            _cornerRadius = value
            _slideShowViewerControl._slideShowViewerModel.CornerRadius = _cornerRadius
        End Set
    End Property
    Public Property BarsInnerSpace() As Integer
        Get
            Return _barsInnerSpace
        End Get
        Set(ByVal value As Integer)
            _barsInnerSpace = value
            _slideShowViewerControl._slideShowViewerModel.ChartBarsInnerSpace = _barsInnerSpace
        End Set
    End Property
    Public Property IsTitleShown() As Boolean
        Get
            Return _isTitleShown
        End Get
        Set(ByVal value As Boolean)
            _isTitleShown = value
            _slideShowViewerControl._slideShowViewerModel.IsTitleShown = _isTitleShown
        End Set
    End Property

    Public Property IsLegendShown() As Boolean
        Get
            Return _isLegendShown
        End Get
        Set(ByVal value As Boolean)
            _isLegendShown = value
            _slideShowViewerControl._slideShowViewerModel.IsLegendShown = _isLegendShown
        End Set
    End Property
    Public Property IsComparisonSeriesShown() As Boolean
        Get
            Return _isComparisonSeriesShown
        End Get
        Set(ByVal value As Boolean)
            _isComparisonSeriesShown = value
            _slideShowViewerControl._slideShowViewerModel.IsComparisonSeriesShown = value
            ' One flag drives both the comparison series and the series titles, so they are always
            ' shown or hidden together.
            _slideShowViewerControl._slideShowViewerModel.IsSerieTitleShown = value
            UpdateChartOnShowDataChanged()
        End Set
    End Property
    Public Sub New(ByRef pollingResultsObj As PollingResults, ByRef slideViewer As SlideShowViewerControl)
        _pollingResultsObj = pollingResultsObj
        _slideShowViewerControl = slideViewer
    End Sub

    ''' <summary>
    ''' Each branch first points the series at the right data, then collapses the other three views
    ''' so only one is visible; any exception is passed to the control's HandleException.
    ''' </summary>
    Friend Sub DrawChart(ByRef slideShowViewerControlObj As SlideShowViewerControl)
        Try
            If ChartType = ChartTypeEnumeration.PieChart Then
                UpdateChartOnShowDataChanged()
                slideShowViewerControlObj.BarChart.Visibility = Windows.Visibility.Collapsed
                slideShowViewerControlObj.ColumnChart.Visibility = Windows.Visibility.Collapsed
                slideShowViewerControlObj.lstViewResult.Visibility = Windows.Visibility.Collapsed
                slideShowViewerControlObj.PieChart.Visibility = Windows.Visibility.Visible

            ElseIf ChartType = ChartTypeEnumeration.ColumnChart Then

                ' The column series takes its category labels from "Category" before its value
                ' member is set below.
                slideShowViewerControlObj.ColumnChartSeries.DisplayMember = "Category"
                UpdateChartOnShowDataChanged()
                slideShowViewerControlObj.PieChart.Visibility = Windows.Visibility.Collapsed
                slideShowViewerControlObj.BarChart.Visibility = Windows.Visibility.Collapsed
                slideShowViewerControlObj.lstViewResult.Visibility = Windows.Visibility.Collapsed
                slideShowViewerControlObj.ColumnChart.Visibility = Windows.Visibility.Visible
            ElseIf ChartType = ChartTypeEnumeration.BarChart Then
                slideShowViewerControlObj.BarChartSeries.DisplayMember = "Category"
                UpdateChartOnShowDataChanged()
                slideShowViewerControlObj.PieChart.Visibility = Windows.Visibility.Collapsed
                slideShowViewerControlObj.lstViewResult.Visibility = Windows.Visibility.Collapsed
                slideShowViewerControlObj.ColumnChart.Visibility = Windows.Visibility.Collapsed
                slideShowViewerControlObj.BarChart.Visibility = Windows.Visibility.Visible
            Else ' Show only results
                slideShowViewerControlObj.PieChart.Visibility = Windows.Visibility.Collapsed
                slideShowViewerControlObj.ColumnChart.Visibility = Windows.Visibility.Collapsed
                slideShowViewerControlObj.BarChart.Visibility = Windows.Visibility.Collapsed
                slideShowViewerControlObj.lstViewResult.Visibility = Windows.Visibility.Visible
                ' The list width is copied from PollingResultsView before
                ' UpdateChartOnShowDataChanged runs, because the grid column widths are derived
                ' from lstViewResult.Width.
                slideShowViewerControlObj.lstViewResult.Width = slideShowViewerControlObj.PollingResultsView.Width

                UpdateChartOnShowDataChanged()

            End If
        Catch ex As Exception
            slideShowViewerControlObj.HandleException("Chart.Drawchart()", ex)
        End Try
    End Sub
    Public Sub UpdateDataPoint(DataPointIndex As Integer, SerieName As String, dataPointNumber As Integer)
        Try

        Catch ex As Exception
            _slideShowViewerControl.HandleException("Chart.UpdateDataPoint()", ex)
        End Try
    End Sub

    Private Sub UpdateResultsGidColumnWidth(ByRef slideShowViewerControlObj As SlideShowViewerControl)
        ' Column 0 gets 30% of the list width and the value column gets 70% less 7. For example, a
        ' width of 500 gives 150 and 343. A width that is not positive leaves that column's width
        ' unchanged.
        Dim percentColumnWidth As Double = slideShowViewerControlObj.lstViewResult.Width * 0.3
        Dim percentAndNumberColumnWidth As Double = slideShowViewerControlObj.lstViewResult.Width * 0.7 - 7
        ' Column 1 holds the percentage and column 2 the number; the one not in use is given width
        ' 0 so it is hidden.
        If IsDataShownAsPercent Then

            If percentColumnWidth > 0 Then
                slideShowViewerControlObj.grdResult.Columns(0).Width = percentColumnWidth
            End If
            If percentAndNumberColumnWidth > 0 Then
                slideShowViewerControlObj.grdResult.Columns(1).Width = percentAndNumberColumnWidth
            End If
            _slideShowViewerControl.grdResult.Columns(2).Width = 0

        Else
            _slideShowViewerControl.grdResult.Columns(1).Width = 0
            If percentColumnWidth > 0 Then
                slideShowViewerControlObj.grdResult.Columns(0).Width = percentColumnWidth
            End If
            If percentAndNumberColumnWidth > 0 Then
                slideShowViewerControlObj.grdResult.Columns(2).Width = percentAndNumberColumnWidth
            End If
        End If
    End Sub

    Private Sub UpdateChartOnShowDataChanged()
        Try
            Select Case ChartType
                Case ChartTypeEnumeration.PieChart

                    ' IIf picks the data member matching IsDataShownAsPercent; the same choice is
                    ' made for the column and bar series below.
                    _slideShowViewerControl.PieChartSeries.ValueMember = IIf(IsDataShownAsPercent, "Percentage", "Number")

                Case ChartTypeEnumeration.ColumnChart
                    _slideShowViewerControl.ColumnChartSeries.ValueMember = IIf(IsDataShownAsPercent, "Percentage", "Number")

                Case ChartTypeEnumeration.BarChart
                    _slideShowViewerControl.BarChartSeries.ValueMember = IIf(IsDataShownAsPercent, "Percentage", "Number")
                Case Else
                    ' With no chart type, the results grid is shown, so its column widths are
                    ' updated instead of a series.
                    UpdateResultsGidColumnWidth(_slideShowViewerControl)
            End Select
            ' Runs for every chart type, after the value member or grid widths are set, so the
            ' refreshed data uses them.
            _slideShowViewerControl._slideShowViewerModel.RefreshChartData()
        Catch ex As Exception
            _slideShowViewerControl.HandleException("Chart.UpdateChartOnShowDataChanged()", ex)
        End Try
    End Sub
End Class
