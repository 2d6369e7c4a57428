' Holds the state a chart view binds to: the series and points to plot, the colour palettes, and
' the styling values for the overlay panels and response grid, most of which raise PropertyChanged
' when set. Incoming series pass through SetChartSeriesData or AddChartSeriesData, which use
' GetChartDataPoints to relabel each point and compute its share of the series total.
' RefreshChartData rebuilds every series the same way after titles, points or settings change. A
' main series and an optional comparison series share one category list, which must be filled from
' the main series before the comparison is laid out against it. Each rebuild sets Series and
' Points to Nothing and then assigns them again, so bindings are notified once with Nothing and
' once with the rebuilt collection.
Imports System.Collections.ObjectModel
Imports System.Xml.Serialization
Imports System.Runtime.CompilerServices
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports De.TorstenMandelkow.MetroChart

''' <summary>
''' Most setters below call NotifyPropertyChanged with their own name; SerieValueMember,
''' IsComparisonSeriesShown, Palettes, AddSeriesCommand and CurrentSerieType change without
''' notifying.
''' </summary>
Class SlideShowViewerModel
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' The palettes are built at construction, so Palettes and SelectedPalette are set before any
    ''' view binds to them.
    ''' </summary>
    Public Sub New()
        LoadPalettes()
    End Sub

    ''' <summary>
    ''' Thirteen fixed colours, in the order they become palette brushes. LoadPalettes reads this
    ''' list once, so any change to it must happen before that call.
    ''' </summary>
    Private Sub PopulateDefaultColorsList()
        _lstDefaultColors.Add(DirectCast(ColorConverter.ConvertFromString("#5B9BD5"), Color))
        _lstDefaultColors.Add(DirectCast(ColorConverter.ConvertFromString("#ED7D31"), Color))
        _lstDefaultColors.Add(DirectCast(ColorConverter.ConvertFromString("#A5A5A5"), Color))
        _lstDefaultColors.Add(DirectCast(ColorConverter.ConvertFromString("#FFC000"), Color))
        _lstDefaultColors.Add(DirectCast(ColorConverter.ConvertFromString("#4472C4"), Color))
        _lstDefaultColors.Add(DirectCast(ColorConverter.ConvertFromString("#70AD47"), Color))
        _lstDefaultColors.Add(DirectCast(ColorConverter.ConvertFromString("#255E91"), Color))
        _lstDefaultColors.Add(DirectCast(ColorConverter.ConvertFromString("#9E480E"), Color))
        _lstDefaultColors.Add(DirectCast(ColorConverter.ConvertFromString("#636363"), Color))
        _lstDefaultColors.Add(DirectCast(ColorConverter.ConvertFromString("#997300"), Color))
        _lstDefaultColors.Add(DirectCast(ColorConverter.ConvertFromString("#264478"), Color))
        _lstDefaultColors.Add(DirectCast(ColorConverter.ConvertFromString("#43682B"), Color))
        _lstDefaultColors.Add(DirectCast(ColorConverter.ConvertFromString("#7CAFDD"), Color))
    End Sub
    ''' <summary>
    ''' Turns each default colour into its own one-brush ResourceDictionary and gathers these, in
    ''' colour order, into the collection stored under the "Default" key.
    ''' </summary>
    Private Sub LoadPalettes()
        PopulateDefaultColorsList()
        Palettes = New Dictionary(Of String, ResourceDictionaryCollection)()
        Dim dictionary As ResourceDictionary = Nothing
        Dim solidColorBrush As SolidColorBrush = Nothing
        Dim cnt As Integer = 0
        For Each col As Color In _lstDefaultColors
            dictionary = New ResourceDictionary()
            solidColorBrush = New SolidColorBrush(col)
            dictionary.Add("Brush" & cnt, solidColorBrush)
            _resourceDictionaryCollection.Add(dictionary)
        Next col
        Palettes.Add("Default", _resourceDictionaryCollection)
        ' FirstOrDefault yields a KeyValuePair rather than the collection, so SelectedPalette
        ' holds the whole "Default" entry, key included.
        SelectedPalette = Palettes.FirstOrDefault
    End Sub
    ''' <summary>
    ''' Builds a palette named "New" from the given colours, one brush per colour in list order, and
    ''' selects it. The list is only read, so the caller's list stays as passed.
    ''' </summary>
    Friend Sub SetDataPointColors(ByRef lstDataPointColors As List(Of Color))
        ' The "Default" palette keeps its own collection instance, so the field is given a new
        ' empty one here and the "Default" entry stays intact.
        _resourceDictionaryCollection = New ResourceDictionaryCollection()
        Dim _resourceDictionaryCollection_New As New ResourceDictionaryCollection()
        ' Removing first lets the method run repeatedly: Dictionary.Add throws on a duplicate key,
        ' while Remove of a missing key just returns False.
        Palettes.Remove("New")
        Palettes.Add("New", _resourceDictionaryCollection_New)

        Dim cnt As Integer = 0
        For Each col As Color In lstDataPointColors
            Dim dictionary As New ResourceDictionary()
            dictionary.Add("Brush" & cnt, New SolidColorBrush(col))
            _resourceDictionaryCollection_New.Add(dictionary)
        Next col

        ' Picks the last pair that Palettes enumerates; with only "Default" and "New" present,
        ' that is the palette just built. After two calls, "Default" is kept and the second call's
        ' colours replace the first's.
        SelectedPalette = Palettes.LastOrDefault
    End Sub
    ''' <summary>
    ''' Copies the points with categories taken by position from the shared category list and
    ''' percentages recomputed against the sum of all given numbers, rounded to _decimalPlaces by
    ''' FormatNumber. Example: numbers 1 and 3 with categories X and Y and zero decimals give X at
    ''' 25 and Y at 75.
    ''' </summary>
    Private Function _ReplaceDataPointCategory(ByVal lstOfDataPoints As List(Of DataPoint)) As RangeObservableCollection(Of DataPoint)
        Dim lstOfDataPoints_Percentage As New List(Of DataPoint)
        Dim RObCoDataPoint As New RangeObservableCollection(Of DataPoint)
        Dim TotalSum As Single = 0
        TotalSum = lstOfDataPoints.Sum(Function(dp As DataPoint) dp.Number)
        For ctr As Integer = 0 To lstOfDataPoints.Count - 1
            Dim DataPointItem As New DataPoint
            ' Points past the end of the category list keep their own category.
            DataPointItem.Category = If(ctr < _lstOfDataPointCategories.Count, _lstOfDataPointCategories.Item(ctr), lstOfDataPoints.Item(ctr).Category)
            DataPointItem.Number = lstOfDataPoints.Item(ctr).Number
            ' When every number is zero the total is zero and the division would give NaN, so the
            ' percentage is set to 0 instead.
            DataPointItem.Percentage = If(TotalSum = 0, 0, FormatNumber((lstOfDataPoints.Item(ctr).Number / (TotalSum)) * 100, _decimalPlaces))
            lstOfDataPoints_Percentage.Add(DataPointItem)
        Next ctr
        RObCoDataPoint.AddRange(lstOfDataPoints_Percentage)
        Return RObCoDataPoint
    End Function
    ''' <summary>
    ''' Rebuilds every series from its own current items with the model's _decimalPlaces and
    ''' _labelType, then adds or removes the comparison series to match IsComparisonSeriesShown.
    ''' Series must hold a collection when this runs, because its items are listed before it is
    ''' cleared.
    ''' </summary>
    Friend Sub RefreshChartData()
        Dim lst As New List(Of SeriesData)
        lst = Series.ToList
        Dim obsCollSerie As New ObservableCollection(Of SeriesData)
        ' Clearing Series raises PropertyChanged with Nothing before the rebuilt collection is
        ' assigned below.
        Series = Nothing
        For Each Ser In lst
            Ser.ValueType = SerieValueMember
            ' Each series is changed in place, so the rebuilt collection holds the same SeriesData
            ' instances as before.
            Ser.Items = GetChartDataPoints(Ser, _decimalPlaces, _labelType)
            obsCollSerie.Add(Ser)
        Next
        ' A stored comparison series is appended only when it has a display name and the main
        ' series stands alone. Its categories are realigned to the shared category list.
        If _isComparisonSeriesShown = True And
           (_ComparisonSeries IsNot Nothing And
           Not String.IsNullOrEmpty(_ComparisonSeries.SeriesDisplayName)) And
           obsCollSerie.Count = 1 Then '--add comparison series
            _ComparisonSeries.Items = _ReplaceDataPointCategory(_ComparisonSeries.Items.ToList)
            obsCollSerie.Add(_ComparisonSeries)
        ElseIf obsCollSerie.Count > 1 And _isComparisonSeriesShown = False Then '--remove comparison series
            _ComparisonSeries = obsCollSerie.Item(1)
            obsCollSerie.RemoveAt(1)
        End If
        Series = obsCollSerie
        ' Points follows the first series, or is Nothing when there is none.
        Points = If(Series.Count > 0, Series.FirstOrDefault.Items, Nothing)


    End Sub
    ''' <summary>
    ''' Produces a new collection of relabelled points for one series and leaves the series itself
    ''' untouched; an empty Items list yields an empty collection. Percentages are each point's
    ''' share of the sum of all the series' numbers, rounded to decimalPlaces.
    ''' </summary>
    Friend Function GetChartDataPoints(ByRef SeriesData As SeriesData, decimalPlaces As Integer, labelType As Enums.LabelTypeEnumeration) As RangeObservableCollection(Of DataPoint)
        Dim RObCoDataPoint As New RangeObservableCollection(Of DataPoint)
        Dim lstOfDataPoints As New List(Of DataPoint)
        Dim lstOfDataPoints_Percentage As New List(Of DataPoint)
        lstOfDataPoints_Percentage = SeriesData.Items.ToList
        Dim ResponseLabel As Char = "A"
        Dim TempCtr As Integer = 1
        If lstOfDataPoints_Percentage.Count > 0 Then

            Dim NumOfCategories_DataModel As Integer = SeriesData.Items.Count
            Dim TotalSum As Single = 0
            TotalSum = SeriesData.Items.Sum(Function(dp As DataPoint) dp.Number)

            ' In comparison mode the output has one point per shared category, whatever the input
            ' count. Points past the last category are dropped but still count in the total, and
            ' missing points become 0. Example: categories A, B, C with numbers 2 and 6 give A 2
            ' (25), B 6 (75), C 0 (0).
            If _isComparisonSeriesShown Then

                For ctr As Integer = 0 To _lstOfDataPointCategories.Count - 1
                    Dim DataPointItem As New DataPoint
                    ' tmpNumber is an Integer, so a fractional Number is rounded here before it is
                    ' stored and used for the percentage.
                    Dim tmpNumber As Integer = 0
                    If lstOfDataPoints_Percentage.Count > ctr Then
                        tmpNumber = lstOfDataPoints_Percentage.Item(ctr).Number
                    End If
                    DataPointItem.Category = _lstOfDataPointCategories.Item(ctr)
                    DataPointItem.Number = tmpNumber
                    DataPointItem.Percentage = If(TotalSum = 0, 0, FormatNumber((tmpNumber / (TotalSum)) * 100, decimalPlaces))
                    lstOfDataPoints.Add(DataPointItem)
                Next ctr


            Else

                Select Case labelType

                    ' Alpha labels run A, B, C by character code and discard the input categories.
                    ' Past Z they continue with the next characters rather than with double
                    ' letters.
                    Case Enums.LabelTypeEnumeration.Alpha

                        For ctr As Integer = 0 To lstOfDataPoints_Percentage.Count - 1
                            Dim DataPointItem As New DataPoint
                            DataPointItem.Category = CStr(ResponseLabel)
                            DataPointItem.Number = lstOfDataPoints_Percentage.Item(ctr).Number
                            DataPointItem.Percentage = If(TotalSum = 0, 0, FormatNumber((lstOfDataPoints_Percentage.Item(ctr).Number / (TotalSum)) * 100, decimalPlaces))
                            ResponseLabel = Chr(Asc(ResponseLabel) + 1)
                            lstOfDataPoints.Add(DataPointItem)
                        Next ctr

                    ' Every other label type numbers the points from 1 as text, again discarding
                    ' the input categories.
                    Case Else

                        For ctr As Integer = 0 To lstOfDataPoints_Percentage.Count - 1
                            Dim DataPointItem As New DataPoint
                            DataPointItem.Category = CStr(TempCtr)
                            DataPointItem.Number = lstOfDataPoints_Percentage.Item(ctr).Number
                            DataPointItem.Percentage = If(TotalSum = 0, 0, FormatNumber((lstOfDataPoints_Percentage.Item(ctr).Number / (TotalSum)) * 100, decimalPlaces))
                            TempCtr = TempCtr + 1
                            lstOfDataPoints.Add(DataPointItem)
                        Next ctr

                End Select

            End If
            RObCoDataPoint.AddRange(lstOfDataPoints)
        End If

        Return RObCoDataPoint
    End Function
    ''' <summary>
    ''' Places a series as the main or comparison series according to CurrentSerieType, rebuilds the
    ''' series already shown, and returns the display name used, or an empty string when SerieData
    ''' is Nothing. The decimalPlaces and labelType arguments apply only to the incoming series;
    ''' existing series use _decimalPlaces and _labelType.
    ''' </summary>
    Friend Function SetChartSeriesData(SerieData As SeriesData, decimalPlaces As Integer, labelType As Enums.LabelTypeEnumeration) As String
        ' These locals keep the current collection while the properties are cleared; the same
        ' instance is filled and assigned back at the end.
        Dim _obsCollSeries As ObservableCollection(Of SeriesData) = _series
        Dim _obsCollPoints As ObservableCollection(Of DataPoint) = _points

        Series = Nothing
        Points = Nothing
        Dim tempSeries As String = String.Empty

        If SerieData IsNot Nothing Then
            Dim TempSerieData As New SeriesData
            ' An empty display name falls back to the stored default title for the series type,
            ' which SetSeriesTitle can change.
            Dim SerieNewTitle As String = If(_currentSerieType.Equals(Enums.SeriesType.SimpleSeries), _Series1, _Series2)
            TempSerieData.SeriesDisplayName = If(SerieData.SeriesDisplayName.Equals(""), SerieNewTitle, SerieData.SeriesDisplayName)
            TempSerieData.SeriesDescription = SerieData.SeriesDescription

            '--build list of categories based on the first serie data
            ' Categories are rebuilt from the main series, or from the comparison series while none
            ' exist yet. They must be in place before GetChartDataPoints, which reads them in
            ' comparison mode.
            If _currentSerieType.Equals(Enums.SeriesType.SimpleSeries) OrElse _lstOfDataPointCategories.Count = 0 Then
                _lstOfDataPointCategories.Clear()
                _lstOfDataPointCategories.AddRange(SerieData.Items.Select(Function(item As DataPoint) item.Category).ToList)
            End If
            TempSerieData.Items = GetChartDataPoints(SerieData, decimalPlaces, labelType)

            '--recalculate percentages for the series that are already added
            If _obsCollSeries.Count > 0 Then
                ' Iterating a snapshot lets items be replaced in the ObservableCollection, which
                ' would otherwise invalidate the running enumerator.
                For Each ser As SeriesData In _obsCollSeries.ToList
                    Dim _indexOf As Integer = _obsCollSeries.IndexOf(ser)
                    ser.ValueType = SerieValueMember
                    ser.Items = GetChartDataPoints(ser, _decimalPlaces, _labelType)
                    _obsCollSeries.Item(_indexOf) = ser
                Next
            End If

            If _currentSerieType.Equals(Enums.SeriesType.SimpleSeries) Then
                _lstDataPointsSeries = SerieData.Items.ToList
                ' The first main series is added as a copy carrying the current SerieValueMember.
                ' A later main series replaces index 0 with TempSerieData itself, which gets no
                ' ValueType here.
                If _obsCollSeries.Count < 1 Then
                    _obsCollSeries.Add(New SeriesData With {.SeriesDisplayName = TempSerieData.SeriesDisplayName,
                                                                           .SeriesDescription = TempSerieData.SeriesDescription,
                                                                           .Items = TempSerieData.Items,
                                                                           .ValueType = _serieValueMember})
                Else
                    Dim resSeriesData As New SeriesData
                    resSeriesData = _obsCollSeries.Item(0)
                    Dim _indexOf As Integer = _obsCollSeries.IndexOf(resSeriesData)
                    _obsCollSeries.Item(_indexOf) = TempSerieData
                End If
            Else
                _lstDataPointsComparisonSeries = SerieData.Items.ToList
                ' The comparison series enters the collection only while IsComparisonSeriesShown
                ' is set: it is appended after a lone main series or replaces index 1. With no
                ' main series it is not added at all.
                If _obsCollSeries.Count = 1 And _isComparisonSeriesShown = True Then
                    _obsCollSeries.Add(New SeriesData With {.SeriesDisplayName = TempSerieData.SeriesDisplayName,
                                                                           .SeriesDescription = TempSerieData.SeriesDescription,
                                                                           .Items = TempSerieData.Items,
                                                                           .ValueType = _serieValueMember})
                ElseIf _obsCollSeries.Count = 2 And _isComparisonSeriesShown = True Then
                    Dim resSeriesData As New SeriesData
                    resSeriesData = _obsCollSeries.Item(1)
                    Dim _indexOf As Integer = _obsCollSeries.IndexOf(resSeriesData)
                    _obsCollSeries.Item(_indexOf) = TempSerieData
                End If
                ' It is kept in _ComparisonSeries in every case, so RefreshChartData can add it
                ' once the flag is turned on.
                _ComparisonSeries = TempSerieData
            End If

            tempSeries = TempSerieData.SeriesDisplayName
        End If

        Series = _obsCollSeries
        ' Points again follows the first series, which is the main one.
        Points = If(Series.Count > 0, Series.FirstOrDefault.Items, Nothing)

        Return tempSeries


    End Function
    ''' <summary>
    ''' Adds a series by display name, or rebuilds the points of an existing series with that name,
    ''' using the given decimalPlaces and labelType; other series are not recalculated. Unlike
    ''' SetChartSeriesData, it ignores CurrentSerieType and the default titles.
    ''' </summary>
    Friend Sub AddChartSeriesData(SerieData As SeriesData, decimalPlaces As Integer, labelType As Enums.LabelTypeEnumeration)
        Dim _obsCollSeries As ObservableCollection(Of SeriesData) = _series
        Dim _obsCollPoints As ObservableCollection(Of DataPoint) = _points
        Series = Nothing
        Points = Nothing
        If SerieData IsNot Nothing Then
            Dim TempSerieData As New SeriesData
            TempSerieData.SeriesDisplayName = SerieData.SeriesDisplayName
            TempSerieData.SeriesDescription = SerieData.SeriesDescription
            TempSerieData.Items = GetChartDataPoints(SerieData, decimalPlaces, labelType)

            ' Names are compared exactly. On a match, only the first series with that name is
            ' updated, and its title, description and ValueType stay as they were.
            If _obsCollSeries Is Nothing Or (_obsCollSeries IsNot Nothing And Not _obsCollSeries.Any(Function(ser) ser.SeriesDisplayName = SerieData.SeriesDisplayName)) Then
                _obsCollSeries.Add(New SeriesData With {.SeriesDisplayName = TempSerieData.SeriesDisplayName,
                                                                       .SeriesDescription = TempSerieData.SeriesDescription,
                                                                       .Items = TempSerieData.Items,
                                                                       .ValueType = _serieValueMember})
            Else
                Dim resSeriesData As New SeriesData
                resSeriesData = _obsCollSeries.FirstOrDefault(Function(ser) ser.SeriesDisplayName = SerieData.SeriesDisplayName)
                Dim _indexOf As Integer = _obsCollSeries.IndexOf(resSeriesData)

                resSeriesData.Items = GetChartDataPoints(SerieData, decimalPlaces, labelType)
                _obsCollSeries.Item(_indexOf) = resSeriesData
            End If

        End If

        Series = _obsCollSeries
        ' Points follows the last series here, which is the one just added when the name was new.
        Points = If(Series.Count > 0, Series.LastOrDefault.Items, Nothing)

    End Sub
    ''' <summary>
    ''' Records NewTitle as the default title for the current series type, then renames any shown
    ''' series titled OldTitle and rebuilds the chart.
    ''' </summary>
    Friend Sub SetSeriesTitle(OldTitle As String, NewTitle As String)
        If _currentSerieType.Equals(Enums.SeriesType.SimpleSeries) Then
            _Series1 = NewTitle
        Else
            _Series2 = NewTitle
            ' Renaming the stored comparison series triggers a refresh even while that series is
            ' hidden, so the new title is used when it is shown again.
            If _ComparisonSeries IsNot Nothing Then
                _ComparisonSeries.SeriesDisplayName = NewTitle
                RefreshChartData()
            End If
        End If
        If Series.Count > 0 Then
            Dim resSeriesData As New SeriesData
            ' When the comparison series is the same instance shown in Series, it already carries
            ' NewTitle. This search then matches only another series still titled OldTitle, in
            ' which case RefreshChartData runs a second time.
            resSeriesData = Series.FirstOrDefault(Function(ser) ser.SeriesDisplayName = OldTitle)
            If resSeriesData IsNot Nothing Then
                resSeriesData.SeriesDisplayName = NewTitle
                RefreshChartData()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Overwrites one point of the named series in place and rebuilds every series. TotalSum is
    ''' taken before the change, but RefreshChartData then recomputes all percentages from the new
    ''' totals and reassigns categories through GetChartDataPoints, so only the new Number carries
    ''' through.
    ''' </summary>
    Friend Sub UpdateDataPoint(DataPointIndex As Integer, SerieName As String, NewDataPoint As DataPoint)
        Dim resSeriesData As New SeriesData
        resSeriesData = Series.FirstOrDefault(Function(ser) ser.SeriesDisplayName = SerieName)
        If resSeriesData IsNot Nothing Then
            Dim Count_DataPoints As Integer = 0
            Count_DataPoints = resSeriesData.Items.Count
            Dim TotalSum As Single = 0
            TotalSum = resSeriesData.Items.Sum(Function(f As DataPoint) f.Number)
            ' An index at or past the item count leaves everything unchanged, and no refresh runs.
            If DataPointIndex < Count_DataPoints Then
                Dim OldDataPoint As New DataPoint
                OldDataPoint = resSeriesData.Items(DataPointIndex)
                OldDataPoint.Number = NewDataPoint.Number
                OldDataPoint.Category = NewDataPoint.Category
                OldDataPoint.Percentage = If(TotalSum = 0, 0, FormatNumber((OldDataPoint.Number / (TotalSum)) * 100, _decimalPlaces, TriState.UseDefault))
                RefreshChartData()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Names the DataPoint member copied into each series' ValueType when series are built; the
    ''' default is "Percentage". Changing it notifies nothing and takes effect at the next rebuild.
    ''' </summary>
    Dim _serieValueMember As String = "Percentage"
    Public Property SerieValueMember As String
        Get
            Return _serieValueMember
        End Get
        Set(ByVal value As String)
            _serieValueMember = value
        End Set
    End Property
    ''' <summary>
    ''' Read by GetChartDataPoints and RefreshChartData. Setting it raises no notification, so call
    ''' RefreshChartData to add or remove the comparison series.
    ''' </summary>
    Dim _isComparisonSeriesShown As Boolean = False
    Public Property IsComparisonSeriesShown As Boolean
        Get
            Return _isComparisonSeriesShown
        End Get
        Set(ByVal value As Boolean)
            _isComparisonSeriesShown = value
        End Set
    End Property
    Public Property Palettes As Dictionary(Of String, ResourceDictionaryCollection)
        Get
            Return _palettes
        End Get
        Set(ByVal value As Dictionary(Of String, ResourceDictionaryCollection))
            _palettes = value
        End Set
    End Property
    Public Property AddSeriesCommand As DelegateCommand
        Get
            Return m_AddSeriesCommand
        End Get
        Set(value As DelegateCommand)
            m_AddSeriesCommand = value
        End Set
    End Property

    ''' <summary>
    ''' When no argument is given, the compiler supplies the caller's member name; the setters here
    ''' pass their names explicitly.
    ''' </summary>
    Public Sub NotifyPropertyChanged(<CallerMemberName> Optional PropertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property Series As IList(Of SeriesData)
        Get
            Return _series
        End Get
        Set(ByVal value As IList(Of SeriesData))
            ' Any IList that is not an ObservableCollection(Of SeriesData) fails this cast with
            ' InvalidCastException. Nothing passes, and rebuilds use it to clear the property.
            _series = DirectCast(value, ObservableCollection(Of SeriesData))
            Me.NotifyPropertyChanged("Series")
        End Set
    End Property
    Public Property Points As ObservableCollection(Of DataPoint)
        Get
            Return _points
        End Get
        Set(ByVal value As ObservableCollection(Of DataPoint))
            _points = value
            Me.NotifyPropertyChanged("Points")
        End Set
    End Property
    Public Property GridDataPoints As ObservableCollection(Of GridDataPoint)
        Get
            Return _gridDataPoints
        End Get
        Set(ByVal value As ObservableCollection(Of GridDataPoint))
            _gridDataPoints = value
            Me.NotifyPropertyChanged("GridDataPoints")
        End Set
    End Property
    Dim _responseGridRows As Integer = 0
    Public Property ResponseGridRows As Integer
        Get
            Return _responseGridRows
        End Get
        Set(ByVal value As Integer)
            _responseGridRows = value
            Me.NotifyPropertyChanged("ResponseGridRows")
        End Set
    End Property
    Dim _responseGridCols As Integer = 0
    Public Property ResponseGridCols As Integer
        Get
            Return _responseGridCols
        End Get
        Set(ByVal value As Integer)
            _responseGridCols = value
            Me.NotifyPropertyChanged("ResponseGridCols")
        End Set
    End Property
    ''' <summary>
    ''' Typed as Object because it holds a KeyValuePair of palette name and brush collection taken
    ''' from Palettes.
    ''' </summary>
    Public Property SelectedPalette As Object
        Get
            Return _selectedPalette
        End Get
        Set(ByVal value As Object)
            _selectedPalette = value
            Me.NotifyPropertyChanged("SelectedPalette")
        End Set
    End Property
    Public Property SelectedItem As Object
        Get
            Return _selectedItem
        End Get
        Set(ByVal value As Object)
            _selectedItem = value
            Me.NotifyPropertyChanged("SelectedItem")
        End Set
    End Property
    Public Property SelectedFontSize As Double
        Get
            Return _fontSize
        End Get
        Set(ByVal value As Double)
            _fontSize = value
            Me.NotifyPropertyChanged("SelectedFontSize")
        End Set
    End Property
    Public Property CornerRadius As Double
        Get
            Return _cornerRadius
        End Get
        Set(ByVal value As Double)
            _cornerRadius = value
            Me.NotifyPropertyChanged("CornerRadius")
        End Set
    End Property

    Public Property ChartBarsInnerSpace As Integer
        Get
            Return _chartBarsInnerSpace
        End Get
        Set(ByVal value As Integer)
            _chartBarsInnerSpace = value
            Me.NotifyPropertyChanged("ChartBarsInnerSpace")
        End Set
    End Property
    Public Property ChartTitle As String
        Get
            Return _chartTitle
        End Get
        Set(ByVal value As String)
            _chartTitle = value
            Me.NotifyPropertyChanged("ChartTitle")
        End Set
    End Property
    Public Property IsTitleShown As Boolean
        Get
            Return _isTitleShown
        End Get
        Set(value As Boolean)
            _isTitleShown = value
            Me.NotifyPropertyChanged("IsTitleShown")
        End Set
    End Property
    Public Property IsSerieTitleShown As Boolean
        Get
            Return _isSerieTitleShown
        End Get
        Set(value As Boolean)
            _isSerieTitleShown = value
            Me.NotifyPropertyChanged("IsSerieTitleShown")
        End Set
    End Property
    Public Property IsLegendShown As Boolean
        Get
            Return _isLegendShown
        End Get
        Set(value As Boolean)
            _isLegendShown = value
            Me.NotifyPropertyChanged("IsLegendShown")
        End Set
    End Property
    Public Property PollingInfoBackgroundColor As Color
        Get
            Return _pollingInfoBackgroundColor
        End Get
        Set(ByVal value As Color)
            _pollingInfoBackgroundColor = value
            Me.NotifyPropertyChanged("PollingInfoBackgroundColor")
        End Set
    End Property

    Public Property ResponseGridBackgroundColor As Color
        Get
            Return _responseGridBackgroundColor
        End Get
        Set(ByVal value As Color)
            _responseGridBackgroundColor = value
            Me.NotifyPropertyChanged("ResponseGridBackgroundColor")
        End Set
    End Property
    Public Property PollingInfoBackgroundOpacity As Double
        Get
            Return _pollingInfoBackgroundOpacity
        End Get
        Set(ByVal value As Double)
            _pollingInfoBackgroundOpacity = value
            Me.NotifyPropertyChanged("PollingInfoBackgroundOpacity")
        End Set
    End Property

    Public Property ResponseGridBackgroundOpacity As Double
        Get
            Return _responseGridBackgroundOpacity
        End Get
        Set(ByVal value As Double)
            _responseGridBackgroundOpacity = value
            Me.NotifyPropertyChanged("ResponseGridBackgroundOpacity")
        End Set
    End Property
    Public Property PollingInfoForegroundColor As SolidColorBrush
        Get
            Return _pollingInfoForegroundColor
        End Get
        Set(ByVal value As SolidColorBrush)
            _pollingInfoForegroundColor = value
            Me.NotifyPropertyChanged("PollingInfoForegroundColor")
        End Set
    End Property

    Public Property ResponseGridForegroundColor As Color
        Get
            Return _responseGridForegroundColor
        End Get
        Set(ByVal value As Color)
            _responseGridForegroundColor = value
            Me.NotifyPropertyChanged("ResponseGridForegroundColor")
        End Set
    End Property
    Public Property PollingInfoFontFamily As FontFamily
        Get
            Return _pollingInfoFontFamily
        End Get
        Set(ByVal value As FontFamily)
            _pollingInfoFontFamily = value
            Me.NotifyPropertyChanged("PollingInfoFontFamily")
        End Set
    End Property

    Public Property ResponseGridFontFamily As FontFamily
        Get
            Return _responseGridFontFamily
        End Get
        Set(ByVal value As FontFamily)
            _responseGridFontFamily = value
            Me.NotifyPropertyChanged("ResponseGridFontFamily")
        End Set
    End Property
    Public Property PollingInfoNewMessageBGColor As Color
        Get
            Return _pollingInfoNewMessageBGColor
        End Get
        Set(ByVal value As Color)
            _pollingInfoNewMessageBGColor = value
            Me.NotifyPropertyChanged("PollingInfoNewMessageBGColor")
        End Set
    End Property

    Public Property PollingInfoNewMessageBGOpacity As Double
        Get
            Return _pollingInfoNewMessageBGOpacity
        End Get
        Set(ByVal value As Double)
            _pollingInfoNewMessageBGOpacity = value
            Me.NotifyPropertyChanged("PollingInfoNewMessageBGOpacity")
        End Set
    End Property
    Public Property PollingInfoNewMessageFGColor As SolidColorBrush
        Get
            Return _pollingInfoNewMessageFGColor
        End Get
        Set(ByVal value As SolidColorBrush)
            _pollingInfoNewMessageFGColor = value
            Me.NotifyPropertyChanged("PollingInfoNewMessageFGColor")
        End Set
    End Property

    Public Property PollingInfoNewMessageFontFamily As FontFamily
        Get
            Return _pollingInfoNewMessageFontFamily
        End Get
        Set(ByVal value As FontFamily)
            _pollingInfoNewMessageFontFamily = value
            Me.NotifyPropertyChanged("PollingInfoNewMessageFontFamily")
        End Set
    End Property

    Public Property PollingResultsBGColor As Color
        Get
            Return _pollingResultsBGColor
        End Get
        Set(ByVal value As Color)
            _pollingResultsBGColor = value
            Me.NotifyPropertyChanged("PollingResultsBGColor")
        End Set
    End Property

    Public Property PollingResultsBGOpacity As Double
        Get
            Return _pollingResultsBGOpacity
        End Get
        Set(ByVal value As Double)
            _pollingResultsBGOpacity = value
            Me.NotifyPropertyChanged("PollingResultsBGOpacity")
        End Set
    End Property
    Public Property PollingResultsFGColor As SolidColorBrush
        Get
            Return _pollingResultsFGColor
        End Get
        Set(ByVal value As SolidColorBrush)
            _pollingResultsFGColor = value
            Me.NotifyPropertyChanged("PollingResultsFGColor")
        End Set
    End Property

    Public Property PollingResultsFontFamily As FontFamily
        Get
            Return _pollingResultsFontFamily
        End Get
        Set(ByVal value As FontFamily)
            _pollingResultsFontFamily = value
            Me.NotifyPropertyChanged("PollingResultsFontFamily")
        End Set
    End Property
    Public Property DropShadowOpacity As Double
        Get
            Return _dropShadowOpacity
        End Get
        Set(ByVal value As Double)
            _dropShadowOpacity = value
            Me.NotifyPropertyChanged("DropShadowOpacity")
        End Set
    End Property
    Public Property DropShadowDepth As Integer
        Get
            Return _dropShadowDepth
        End Get
        Set(ByVal value As Integer)
            _dropShadowDepth = value
            Me.NotifyPropertyChanged("DropShadowDepth")
        End Set
    End Property
    Public Property DropShadowColor As Color
        Get
            Return _dropShadowColor
        End Get
        Set(ByVal value As Color)
            _dropShadowColor = value
            Me.NotifyPropertyChanged("DropShadowColor")
        End Set
    End Property
    Public Property DropShadowBlurRadius As Double
        Get
            Return _dropShadowBlurRadius
        End Get
        Set(value As Double)
            _dropShadowBlurRadius = value
            Me.NotifyPropertyChanged("DropShadowBlurRadius")
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Double but stored as Enums.SeriesType, so the value converts on each get and set.
    ''' It chooses main or comparison handling in SetChartSeriesData and SetSeriesTitle and raises
    ''' no notification.
    ''' </summary>
    Public Property CurrentSerieType As Double
        Get
            Return _currentSerieType
        End Get
        Set(value As Double)
            _currentSerieType = value
        End Set
    End Property


    Dim _selectedItem As Object = Nothing
    ''' <summary>
    ''' _decimalPlaces and _labelType are Friend so callers can set them directly. They drive every
    ''' rebuild of existing series, while the arguments of SetChartSeriesData and AddChartSeriesData
    ''' affect only the incoming series.
    ''' </summary>
    Friend _decimalPlaces As Integer = 0
    Friend _labelType As Enums.LabelTypeEnumeration = Enums.LabelTypeEnumeration.Alpha
    Dim _fontSize As Double = 24.0
    Dim _isTitleShown As Boolean = False
    Dim _chartTitle As String = String.Empty
    Dim _isLegendShown As Boolean = False
    Dim _cornerRadius As Double = 0.0
    Dim _chartBarsInnerSpace As Integer = 0
    Dim _palettes As Dictionary(Of String, ResourceDictionaryCollection)
    Dim m_AddSeriesCommand As DelegateCommand
    ''' <summary>
    ''' Both start as empty collections, so the first SetChartSeriesData call can read the series
    ''' count before anything has been assigned.
    ''' </summary>
    Dim _series As New ObservableCollection(Of SeriesData)
    Dim _points As New ObservableCollection(Of DataPoint)
    ''' <summary>
    ''' The info panel, new-message panel, results panel and response grid all start with a black
    ''' background, 0.6 opacity, a gold foreground and the same font; each property can be changed
    ''' on its own.
    ''' </summary>
    Dim _pollingInfoBackgroundColor As Color = Colors.Black
    Dim _pollingInfoBackgroundOpacity As Double = 0.6
    Dim _pollingInfoForegroundColor As SolidColorBrush = Brushes.Gold
    Dim _pollingInfoFontFamily As New FontFamily("Segoe UI Semilight")
    Dim _dropShadowOpacity As Double = 0.8
    Dim _dropShadowDepth As Integer = 3
    Dim _dropShadowColor As Color = Colors.Black
    Dim _dropShadowBlurRadius As Double = 5.0
    Dim _pollingInfoNewMessageBGColor As Color = Colors.Black
    Dim _pollingInfoNewMessageBGOpacity As Double = 0.6
    Dim _pollingInfoNewMessageFGColor As SolidColorBrush = Brushes.Gold
    Dim _pollingInfoNewMessageFontFamily As New FontFamily("Segoe UI Semilight")
    Dim _pollingResultsBGColor As Color = Colors.Black
    Dim _pollingResultsBGOpacity As Double = 0.6
    Dim _pollingResultsFGColor As SolidColorBrush = Brushes.Gold
    Dim _pollingResultsFontFamily As New FontFamily("Segoe UI Semilight")

    Dim _gridDataPoints As New ObservableCollection(Of GridDataPoint)
    Dim _responseGridBackgroundOpacity As Double = 0.6
    Dim _responseGridBackgroundColor As Color = Colors.Black
    Dim _responseGridForegroundColor As Color = Colors.Gold
    Dim _responseGridFontFamily As New FontFamily("Segoe UI Semilight")
    ''' <summary>
    ''' Filled by LoadPalettes and stored under the "Default" palette key.
    ''' </summary>
    Dim _resourceDictionaryCollection As New ResourceDictionaryCollection()
    Dim _selectedPalette As Object = Nothing
    Dim _lstDefaultColors As New List(Of Color)
    Dim _lstDataPoint As New List(Of Single)
    Dim _isSerieTitleShown As Boolean = False
    Dim _currentSerieType As Enums.SeriesType = Enums.SeriesType.SimpleSeries
    ''' <summary>
    ''' Default titles used when an incoming series has an empty display name; SetSeriesTitle
    ''' replaces them.
    ''' </summary>
    Dim _Series1 As String = "Series1"
    Dim _Series2 As String = "Series2"

    ''' <summary>
    ''' Starts as an empty SeriesData; RefreshChartData appends it only once it carries a display
    ''' name.
    ''' </summary>
    Dim _ComparisonSeries As New SeriesData
    Dim _lstDataPointsSeries As List(Of DataPoint)
    Dim _lstDataPointsComparisonSeries As List(Of DataPoint)

    ''' <summary>
    ''' Categories shared by the main and comparison series, in order. They are rebuilt from each
    ''' main series, or from the first comparison series when the list is still empty.
    ''' </summary>
    Dim _lstOfDataPointCategories As New List(Of String)

    ''' <summary>
    ''' Display switches for the slide view, each notifying bindings when set.
    ''' </summary>
    Dim _ShowMediaPlayer As Boolean = False
    Public Property ShowMediaPlayer As Boolean
        Get
            Return _ShowMediaPlayer
        End Get
        Set(value As Boolean)
            _ShowMediaPlayer = value
            Me.NotifyPropertyChanged("ShowMediaPlayer")
        End Set
    End Property
    Dim _ShowTimelineGraphicsOverlay As Boolean = False
    Public Property ShowTimelineGraphicsOverlay As Boolean
        Get
            Return _ShowTimelineGraphicsOverlay
        End Get
        Set(value As Boolean)
            _ShowTimelineGraphicsOverlay = value
            Me.NotifyPropertyChanged("ShowTimelineGraphicsOverlay")
        End Set
    End Property
    Dim _ShowSlideImage As Boolean = True

End Class
