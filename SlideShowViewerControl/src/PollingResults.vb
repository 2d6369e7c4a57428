' Holds the display settings for a polling-results panel (PollingResultsView) hosted in
' SlideShowViewerControl. Setters mirror most values into the control's _slideShowViewerModel and
' raise change notifications through the control. Show sizes and aligns the panel, draws the
' chart, resets the panel's transform and then runs a fade and/or slide-in chosen by Transition.
' Hide runs the matching exit animation and hides the panel on completion only if no later Show
' has replaced its transform. Series forwards data points, colors and titles to the model, and
' most failures are routed to the control's HandleException instead of being thrown.
Imports System.Windows
Imports System.Windows.Media

Public Class PollingResults
	''' <summary>
	''' Owning control, assigned first in the constructor; nearly every setter and both Show and
	''' Hide dereference it, so the instance is only usable after construction with a real control.
	''' </summary>
	Private _slideShowViewerControl As SlideShowViewerControl = Nothing
	' The panel transform in place when the latest hide animation started.
	Private _hidingTransform As Transform = Nothing
	Dim _transition As Enums.ResultTransitionEnumeration = Enums.ResultTransitionEnumeration.FromRight
	''' <summary>
	''' Panel width as a fraction of the control's ActualWidth; Show multiplies the two, e.g. 0.35 ×
	''' 1200 px gives a 420 px panel.
	''' </summary>
	Dim _resultsWidth As Double = 0.35
	Dim _resultsLocation As Enums.ResultsLocationEnumeration = Enums.ResultsLocationEnumeration.Right
	Dim _backgroundOpacity As Double = 0.6
	Dim _resultsBackgroundColor As Color = Colors.Black
	Dim _resultsForegroundColor As Color = Colors.Gold
	Dim _resultsFontFamily As New FontFamily("Segoe UI Semilight")
	Dim _chartObj As Chart = Nothing
	Dim _seriesObj As Series = Nothing
	Dim _comparisonSeriesObj As Series = Nothing
	Dim _fontSize As Double = 24

	Public Property Transition As Enums.ResultTransitionEnumeration
		Get
			Return _transition
		End Get
		Set
			_transition = Value
			' Transition is not pushed to the model; it is only read at the next Show or Hide.
			_slideShowViewerControl.NotifyPropertyChanged("Transition")
		End Set
	End Property

	Public Property Width As Double
		Get
			Return _resultsWidth
		End Get
		Set
			Try
				' Inclusive 0..1 range; an out-of-range value throws into this setter's own Catch,
				' so the old width is kept and the error goes to HandleException instead of the
				' caller (e.g. 1.5 leaves 0.35 in place).
				If Value <= 1 AndAlso Value >= 0 Then
					_resultsWidth = Value
					_slideShowViewerControl.NotifyPropertyChanged("Width")
				Else
					Throw New Exception
				End If

			Catch ex As Exception
				_slideShowViewerControl.HandleException("SlideShowViewerControl.PollingResults.ResultsWidth()", ex)
			End Try
		End Set
	End Property

	Public Property Location As Enums.ResultsLocationEnumeration
		Get
			Return _resultsLocation
		End Get
		Set
			_resultsLocation = Value
			_slideShowViewerControl.NotifyPropertyChanged("Location")
		End Set
	End Property

	Public Property BackgroundOpacity As Double
		Get
			Return _backgroundOpacity
		End Get
		Set
			Try
				If Value <= 1 AndAlso Value >= 0 Then
					_backgroundOpacity = Value
					' Mirrored into the model before the notification, so listeners reacting to
					' "BackgroundOpacity" see the updated model value.
					_slideShowViewerControl._slideShowViewerModel.PollingResultsBGOpacity = _backgroundOpacity
					_slideShowViewerControl.NotifyPropertyChanged("BackgroundOpacity")
				Else
					Throw New Exception
				End If

			Catch ex As Exception
				_slideShowViewerControl.HandleException("SlideShowViewerControl.PollingResults.ResultsBackgroundOpacity()", ex)
			End Try
		End Set
	End Property

	Public Property BackgroundColor As Color
		Get
			Return _resultsBackgroundColor
		End Get
		Set
			_resultsBackgroundColor = Value
			_slideShowViewerControl._slideShowViewerModel.PollingResultsBGColor = _resultsBackgroundColor
			_slideShowViewerControl.NotifyPropertyChanged("BackgroundColor")
		End Set
	End Property

	Public Property ForegroundColor As Color
		Get
			Return _resultsForegroundColor
		End Get
		Set
			_resultsForegroundColor = Value
			' The model takes a brush, so each assignment wraps the color in a new
			' SolidColorBrush.
			_slideShowViewerControl._slideShowViewerModel.PollingResultsFGColor = New SolidColorBrush(_resultsForegroundColor)
			_slideShowViewerControl.NotifyPropertyChanged("ForegroundColor")
		End Set
	End Property

	Public Property FontFamily As FontFamily
		Get
			Return _resultsFontFamily
		End Get
		Set
			_resultsFontFamily = Value
			_slideShowViewerControl._slideShowViewerModel.PollingResultsFontFamily = _resultsFontFamily
			_slideShowViewerControl.NotifyPropertyChanged("FontFamily")
		End Set
	End Property

	Public Property Chart As Chart
		Get
			Return _chartObj
		End Get
		Set
			_chartObj = Value
			_slideShowViewerControl.NotifyPropertyChanged("Chart")
		End Set
	End Property

	Public Property Series As Series
		Get
			' The getter has a side effect: reading or assigning Series switches the model's
			' CurrentSerieType to the main series, and ComparisonSeries does the same for the
			' comparison type, so whichever was touched last decides the model's current type.
			_slideShowViewerControl._slideShowViewerModel.CurrentSerieType = Enums.ChartSerieTypeEnumeration.ChartSerieType
			Return _seriesObj
		End Get
		Set
			_seriesObj = Value
			_slideShowViewerControl._slideShowViewerModel.CurrentSerieType = Enums.ChartSerieTypeEnumeration.ChartSerieType
		End Set
	End Property

	Public Property ComparisonSeries As Series
		Get
			_slideShowViewerControl._slideShowViewerModel.CurrentSerieType = Enums.ChartSerieTypeEnumeration.ComparisonSerieType
			Return _comparisonSeriesObj
		End Get
		Set
			_comparisonSeriesObj = Value
			_slideShowViewerControl._slideShowViewerModel.CurrentSerieType = Enums.ChartSerieTypeEnumeration.ComparisonSerieType
		End Set
	End Property

	Public Property FontSize As Double
		Get
			Return _fontSize
		End Get
		Set
			_fontSize = Value
			' Pushed straight to the chart with no notification and no Try, so this needs Chart to
			' be non-Nothing and any exception reaches the caller.
			_chartObj.SelectedFontSize = _fontSize
		End Set
	End Property

	''' <summary>
	''' The control must be stored before the Chart is built, because Chart receives both Me and the
	''' control; the main and comparison series are separate instances.
	''' </summary>
	Public Sub New(ByRef viewerControl As SlideShowViewerControl)
		_slideShowViewerControl = viewerControl
		_chartObj = New Chart(Me, _slideShowViewerControl)
		_seriesObj = New Series(viewerControl)
		_comparisonSeriesObj = New Series(viewerControl)
	End Sub

	Public Sub Show()
		Try
			' A chart type of CTNone means there is nothing to show, so the panel is hidden with
			' the current Transition instead.
			If Chart.ChartType <> Enums.ChartTypeEnumeration.CTNone Then
				' The panel is made visible before drawing and animating, so a fade or slide
				' starts from a visible element.
				_slideShowViewerControl.PollingResultsView.Width = _slideShowViewerControl.MySlideShowViewerControl.ActualWidth * Width
				_slideShowViewerControl.PollingResultsView.Visibility = Visibility.Visible
				If Location = Enums.ResultsLocationEnumeration.Right Then
					_slideShowViewerControl.PollingResultsView.HorizontalAlignment = HorizontalAlignment.Right
				ElseIf Location = Enums.ResultsLocationEnumeration.Left Then
					_slideShowViewerControl.PollingResultsView.HorizontalAlignment = HorizontalAlignment.Left
				Else
					_slideShowViewerControl.PollingResultsView.HorizontalAlignment = HorizontalAlignment.Center
				End If


				' Drawing comes before SetResultsLocation, which replaces the panel's transform;
				' that replacement also makes any pending hide completion skip hiding this newly
				' shown panel.
				Chart.DrawChart(_slideShowViewerControl)
				SetResultsLocation()

				Select Case Transition
					Case Enums.ResultTransitionEnumeration.None
						If Not _slideShowViewerControl.PollingResultsView.Visibility = Visibility.Visible Then
							_slideShowViewerControl.PollingResultsView.Visibility = Visibility.Visible
						End If
						' A zero-length animation snaps opacity to 1 and replaces any opacity
						' animation still running from a previous Hide.
						Dim showResultsViewAnim As New Animation.DoubleAnimation
						showResultsViewAnim.From = 0
						showResultsViewAnim.To = 1
						showResultsViewAnim.Duration = New Duration(TimeSpan.FromSeconds(0))
						_slideShowViewerControl.PollingResultsView.BeginAnimation(UIElement.OpacityProperty, showResultsViewAnim)
					Case Enums.ResultTransitionEnumeration.Fade
						Dim showResultsViewAnim As New Animation.DoubleAnimation
						showResultsViewAnim.From = 0
						showResultsViewAnim.To = 1
						showResultsViewAnim.Duration = New Duration(TimeSpan.FromSeconds(1))
						showResultsViewAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction
						_slideShowViewerControl.PollingResultsView.BeginAnimation(UIElement.OpacityProperty, showResultsViewAnim)
					Case Enums.ResultTransitionEnumeration.FromLeft
						' Fade-in lasts 0.5 s while the slide lasts 1 s; the slide has no To, so
						' it ends at the new transform's base X of 0, the laid-out position.
						Dim showResultsViewAnim As New Animation.DoubleAnimation
						showResultsViewAnim.From = 0
						showResultsViewAnim.To = 1
						showResultsViewAnim.Duration = New Duration(TimeSpan.FromSeconds(0.5))
						_slideShowViewerControl.PollingResultsView.BeginAnimation(UIElement.OpacityProperty, showResultsViewAnim)

						Dim showResultsViewAnim2 As New Animation.DoubleAnimation
						' Each start offset places the panel just past the left edge. With control
						' 1200 and panel 420: Left gives -420; Right gives -1200, and the panel at
						' 780 lands at -420; Center gives -(1200+420)/2 = -810, and the panel at
						' 390 lands at -420.
						If Location = Enums.ResultsLocationEnumeration.Left Then
							showResultsViewAnim2.From = -1 * _slideShowViewerControl.PollingResultsView.Width
						ElseIf Location = Enums.ResultsLocationEnumeration.Right Then
							showResultsViewAnim2.From = -1 * _slideShowViewerControl.MySlideShowViewerControl.ActualWidth
						Else
							showResultsViewAnim2.From = -1 * (_slideShowViewerControl.MySlideShowViewerControl.ActualWidth + _slideShowViewerControl.PollingResultsView.Width) / 2
						End If
						showResultsViewAnim2.Duration = New Duration(TimeSpan.FromSeconds(1))
						showResultsViewAnim2.EasingFunction = _slideShowViewerControl.GetEasingFunction
						Dim showResultsViewTT As New TranslateTransform
						' A fresh transform is installed so the slide does not depend on an offset
						' left by an earlier animation.
						_slideShowViewerControl.PollingResultsView.RenderTransform = showResultsViewTT
						RemoveHandler showResultsViewAnim2.Completed, AddressOf ShowPollingResultsViewAnim_Completed
						' On completion the panel is set Visible again, which re-asserts
						' visibility if a hide changed it during the slide.
						AddHandler showResultsViewAnim2.Completed, AddressOf ShowPollingResultsViewAnim_Completed
						showResultsViewTT.BeginAnimation(TranslateTransform.XProperty, showResultsViewAnim2)
					Case Enums.ResultTransitionEnumeration.FromRight
						Dim showResultsViewAnim As New Animation.DoubleAnimation
						showResultsViewAnim.From = 0
						showResultsViewAnim.To = 1
						showResultsViewAnim.Duration = New Duration(TimeSpan.FromSeconds(0.5))
						_slideShowViewerControl.PollingResultsView.BeginAnimation(UIElement.OpacityProperty, showResultsViewAnim)

						Dim showResultsViewAnim2 As New Animation.DoubleAnimation
						' Mirror of FromLeft, starting just past the right edge. With 1200 and
						' 420: Right gives +420, so 780 → 1200; Left gives +1200, so 0 → 1200;
						' Center gives +810, so 390 → 1200.
						If Location = Enums.ResultsLocationEnumeration.Right Then
							showResultsViewAnim2.From = _slideShowViewerControl.PollingResultsView.Width
						ElseIf Location = Enums.ResultsLocationEnumeration.Left Then
							showResultsViewAnim2.From = 1 * _slideShowViewerControl.MySlideShowViewerControl.ActualWidth
						Else
							showResultsViewAnim2.From = 1 * (_slideShowViewerControl.MySlideShowViewerControl.ActualWidth + _slideShowViewerControl.PollingResultsView.Width) / 2
						End If
						showResultsViewAnim2.Duration = New Duration(TimeSpan.FromSeconds(1))
						RemoveHandler showResultsViewAnim2.Completed, AddressOf ShowPollingResultsViewAnim_Completed
						AddHandler showResultsViewAnim2.Completed, AddressOf ShowPollingResultsViewAnim_Completed
						showResultsViewAnim2.EasingFunction = _slideShowViewerControl.GetEasingFunction
						Dim showResultsViewTT As New TranslateTransform
						_slideShowViewerControl.PollingResultsView.RenderTransform = showResultsViewTT

						showResultsViewTT.BeginAnimation(TranslateTransform.XProperty, showResultsViewAnim2)

				End Select

			Else
				Me.Hide()
			End If
		Catch ex As Exception
			_slideShowViewerControl.HandleException("SlideShowViewerControl.PollingResults.Show()", ex)
		End Try
	End Sub

	Public Sub Hide()
		Try
			Select Case Transition
				' No animation and no completion handler; _hidingTransform is not updated in this
				' case.
				Case Enums.ResultTransitionEnumeration.None
					_slideShowViewerControl.PollingResultsView.Visibility = Visibility.Hidden
				Case Enums.ResultTransitionEnumeration.Fade
					Dim hideResultsViewAnim As New Animation.DoubleAnimation
					hideResultsViewAnim.From = 1
					hideResultsViewAnim.To = 0
					hideResultsViewAnim.Duration = New Duration(TimeSpan.FromSeconds(1))
					hideResultsViewAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction
					RemoveHandler hideResultsViewAnim.Completed, AddressOf HidePollingResultsViewAnim_Completed
					AddHandler hideResultsViewAnim.Completed, AddressOf HidePollingResultsViewAnim_Completed
					' Records the current transform so the completion handler can tell whether a
					' later Show replaced it before the fade finished.
					_hidingTransform = _slideShowViewerControl.PollingResultsView.RenderTransform
					_slideShowViewerControl.PollingResultsView.BeginAnimation(UIElement.OpacityProperty, hideResultsViewAnim)
				Case Enums.ResultTransitionEnumeration.FromLeft
					Dim hideResultsViewAnim2 As New Animation.DoubleAnimation
					' If the panel's Width is NaN (WPF's default before Show assigns it), every
					' comparison is false and To stays unset, so the slide ends at the transform's
					' base X of 0 and the panel does not move.
					If Location = Enums.ResultsLocationEnumeration.Left And _slideShowViewerControl.PollingResultsView.Width > -1 Then
						hideResultsViewAnim2.To = -1 * _slideShowViewerControl.PollingResultsView.Width
					ElseIf Location = Enums.ResultsLocationEnumeration.Right And _slideShowViewerControl.PollingResultsView.Width > -1 Then
						hideResultsViewAnim2.To = -1 * _slideShowViewerControl.MySlideShowViewerControl.ActualWidth
					ElseIf _slideShowViewerControl.PollingResultsView.Width > -1 Then
						hideResultsViewAnim2.To = -1 * (_slideShowViewerControl.MySlideShowViewerControl.ActualWidth + _slideShowViewerControl.PollingResultsView.Width) / 2
					End If

					hideResultsViewAnim2.Duration = New Duration(TimeSpan.FromSeconds(1))
					hideResultsViewAnim2.EasingFunction = _slideShowViewerControl.GetEasingFunction
					Dim hideResultsViewTT As New TranslateTransform
					' A new transform starting at X = 0 lets the slide begin from the panel's
					' resting position. Storing it as _hidingTransform ties the completion check
					' to this particular hide.
					_slideShowViewerControl.PollingResultsView.RenderTransform = hideResultsViewTT
					_hidingTransform = hideResultsViewTT
					RemoveHandler hideResultsViewAnim2.Completed, AddressOf HidePollingResultsViewAnim_Completed
					AddHandler hideResultsViewAnim2.Completed, AddressOf HidePollingResultsViewAnim_Completed
					hideResultsViewTT.BeginAnimation(TranslateTransform.XProperty, hideResultsViewAnim2)

					Dim hideResultsViewAnim As New Animation.DoubleAnimation
					' The fade is delayed 500 ms and lasts 0.5 s, so it ends at 1 s together with
					' the slide, whose Completed event hides the panel.
					hideResultsViewAnim.BeginTime = New TimeSpan(0, 0, 0, 0, 500)
					hideResultsViewAnim.From = 1
					hideResultsViewAnim.To = 0
					hideResultsViewAnim.Duration = New Duration(TimeSpan.FromSeconds(0.5))
					hideResultsViewAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction
					_slideShowViewerControl.PollingResultsView.BeginAnimation(UIElement.OpacityProperty, hideResultsViewAnim)
				Case Enums.ResultTransitionEnumeration.FromRight
					Dim hideResultsViewAnim2 As New Animation.DoubleAnimation
					If Location = Enums.ResultsLocationEnumeration.Right And _slideShowViewerControl.PollingResultsView.Width > -1 Then
						hideResultsViewAnim2.To = 1 * _slideShowViewerControl.PollingResultsView.Width
					ElseIf Location = Enums.ResultsLocationEnumeration.Left And _slideShowViewerControl.PollingResultsView.Width > -1 Then
						hideResultsViewAnim2.To = 1 * _slideShowViewerControl.MySlideShowViewerControl.ActualWidth
					ElseIf _slideShowViewerControl.PollingResultsView.Width > -1 Then
						hideResultsViewAnim2.To = 1 * (_slideShowViewerControl.MySlideShowViewerControl.ActualWidth + _slideShowViewerControl.PollingResultsView.Width) / 2
					End If

					' Here the slide lasts only 0.5 s, while the fade starts at 0.5 s and runs 1
					' s. Completion is attached to the slide, so visibility changes at 0.5 s.
					hideResultsViewAnim2.Duration = New Duration(TimeSpan.FromSeconds(0.5))
					hideResultsViewAnim2.EasingFunction = _slideShowViewerControl.GetEasingFunction
					Dim hideResultsViewTT As New TranslateTransform
					_slideShowViewerControl.PollingResultsView.RenderTransform = hideResultsViewTT
					_hidingTransform = hideResultsViewTT
					RemoveHandler hideResultsViewAnim2.Completed, AddressOf HidePollingResultsViewAnim_Completed
					AddHandler hideResultsViewAnim2.Completed, AddressOf HidePollingResultsViewAnim_Completed

					hideResultsViewTT.BeginAnimation(TranslateTransform.XProperty, hideResultsViewAnim2)

					Dim hideResultsViewAnim As New Animation.DoubleAnimation
					hideResultsViewAnim.BeginTime = New TimeSpan(0, 0, 0, 0, 500)
					hideResultsViewAnim.From = 1
					hideResultsViewAnim.To = 0
					hideResultsViewAnim.Duration = New Duration(TimeSpan.FromSeconds(1))
					hideResultsViewAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction
					_slideShowViewerControl.PollingResultsView.BeginAnimation(UIElement.OpacityProperty, hideResultsViewAnim)

			End Select

		Catch ex As Exception
			_slideShowViewerControl.HandleException("SlideShowViewerControl.PollingResults.Hide()", ex)
		End Try
	End Sub

	''' <summary>
	''' Gives the panel a new TranslateTransform at (0,0), discarding any offset left by a previous
	''' slide-out. The zero-duration animation has neither From nor To, so it holds X at its base
	''' value of 0.
	''' </summary>
	Private Sub SetResultsLocation()
		Try
			Dim resultsLeftAnim As New Animation.DoubleAnimation
			resultsLeftAnim.Duration = New Duration(TimeSpan.FromSeconds(0))
			Dim resultsLeftTT As New TranslateTransform
			resultsLeftTT.X = 0
			resultsLeftTT.Y = 0
			_slideShowViewerControl.PollingResultsView.RenderTransform = resultsLeftTT
			resultsLeftTT.BeginAnimation(TranslateTransform.XProperty, resultsLeftAnim)
		Catch ex As Exception
			_slideShowViewerControl.HandleException("SlideShowViewerControl.PollingResults.SetResultsLocation()", ex)
		End Try
	End Sub

	Private Sub HidePollingResultsViewAnim_Completed(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			' This reference check keeps a stale hide from hiding the panel. If Show, through
			' SetResultsLocation or a slide-in, installed another transform after Hide started,
			' the panel stays visible.
			If _slideShowViewerControl.PollingResultsView.RenderTransform Is _hidingTransform Then
				_slideShowViewerControl.PollingResultsView.Visibility = Visibility.Hidden
			End If
		Catch ex As Exception
			_slideShowViewerControl.HandleException("SlideShowViewerControl.PollingResults.HidePollingResultsViewAnim_Completed()", ex)
		End Try
	End Sub

	Private Sub ShowPollingResultsViewAnim_Completed(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			' Runs when a slide-in finishes and ensures the panel ends Visible.
			_slideShowViewerControl.PollingResultsView.Visibility = Visibility.Visible
		Catch ex As Exception
			_slideShowViewerControl.HandleException("SlideShowViewerControl.PollingResults.ShowPollingResultsViewAnim_Completed()", ex)
		End Try
	End Sub

End Class

''' <summary>
''' Thin wrapper that forwards series data, colors and titles to the owning control's model and
''' keeps only the title and title-visibility flag locally.
''' </summary>
Public Class Series
	Friend slideShowViewerControl As SlideShowViewerControl = Nothing
	Private _isSerieTitleShown As Boolean = False
	Private _SeriesTitle As String = String.Empty


	Public Sub New(ByRef viewerControl As SlideShowViewerControl)
		slideShowViewerControl = viewerControl
	End Sub

	Public Property IsSerieTitleShown As Boolean
		Get
			Return _isSerieTitleShown
		End Get
		Set(value As Boolean)
			_isSerieTitleShown = value
			' The model receives the flag directly, so the view depends on the model's copy rather
			' than this field.
			slideShowViewerControl._slideShowViewerModel.IsSerieTitleShown = _isSerieTitleShown
		End Set
	End Property

	Public Sub SetDataPointValues(ByRef targetValues As List(Of DataPoint))
		Try
			If targetValues IsNot Nothing Then
				' The display name is simply the current title, which is an empty string until a
				' title is set or returned by the model.
				Dim SerieNameShown = If(_SeriesTitle.Equals(String.Empty), "", _SeriesTitle)
				Dim serieData As New SeriesData
				serieData.SeriesDisplayName = SerieNameShown
				serieData.SeriesDescription = ""
				' The caller's list itself is not kept; its items are added to a new observable
				' collection handed to the model.
				Dim RangeCollectionDataPoints As New RangeObservableCollection(Of DataPoint)
				RangeCollectionDataPoints.AddRange(targetValues)
				serieData.Items = RangeCollectionDataPoints
				' The model returns the title it applied, which replaces the local title. Decimal
				' places and label type come from the control's PollingResult.Chart at the time of
				' the call; a Nothing list is silently ignored.
				_SeriesTitle = slideShowViewerControl._slideShowViewerModel.SetChartSeriesData(serieData, slideShowViewerControl.PollingResult.Chart.DecimalPlaces, slideShowViewerControl.PollingResult.Chart.LabelType)
			End If
		Catch ex As Exception
			slideShowViewerControl.HandleException("Series.SetDataPointsValues()", ex)
		End Try
	End Sub

	Public Sub SetDataPointColors(ByRef targetValues As List(Of System.Windows.Media.Color))
		Try
			If targetValues IsNot Nothing Then
				' Colors go straight to the model without checking them against the number of data
				' points, and a Nothing list does nothing.
				slideShowViewerControl._slideShowViewerModel.SetDataPointColors(targetValues)
			End If
		Catch ex As Exception
			slideShowViewerControl.HandleException("Series.SetDataPointsValues()", ex)
		End Try
	End Sub

	Public Sub SetTitle(ByVal Title As String)
		' The old title is passed before it is overwritten, so the model can find the entry to
		' rename; there is no Try here, so failures reach the caller.
		slideShowViewerControl._slideShowViewerModel.SetSeriesTitle(_SeriesTitle, Title)
		_SeriesTitle = Title
	End Sub


End Class
