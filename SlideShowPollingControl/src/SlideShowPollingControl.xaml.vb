' A WPF user control for running a slide show with polling. It switches between three panels: poll
' ready, poll open and poll closed. Each button press becomes an event with no arguments for a
' host to handle. The host picks the panel through one of the three SetSlideShowState methods,
' each of which first collapses all three panels through HideAllSlideShowStateViews and then shows
' its own and sets its buttons from the flags given. The Set...ButtonImage methods load button
' images from absolute URIs, and most methods pass any failure to HandleException, which rethrows
' it with the method's label attached.
Imports System.Windows.Controls

Partial Public Class SlideShowPollingControl
    Inherits System.Windows.Controls.UserControl

#Region "Public Method(s)"
    ''' <summary>
    ''' InitializeComponent runs first and outside the Try, so the named XAML elements exist before
    ''' InitializeControl and its own errors propagate unwrapped. An error from InitializeControl is
    ''' rethrown labelled "New()", so construction fails instead of returning a partly set up
    ''' control.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Try
            InitializeControl()
        Catch ex As Exception
            HandleException("New()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Never swallows an error: it always throws a new Exception whose Message is the caller's
    ''' label and whose InnerException is the original. Nested calls therefore build a chain; a
    ''' failure raised inside InitializeControl arrives at the caller as "New()" wrapping
    ''' "InitializeControl()" wrapping the original exception.
    ''' </summary>
    Private Sub HandleException(ByVal TargetMessage As String, ByVal TargetException As Exception)
        Throw New Exception(TargetMessage, TargetException)
    End Sub

    Private Sub InitializeControl()
        Try
            InitializeDataBinding()
        Catch ex As Exception
            HandleException("InitializeControl()", ex)
        End Try
    End Sub

    Private Sub InitializeDataBinding()
    End Sub

    ''' <summary>
    ''' Each button handler here raises only its matching event; what a slide change or poll action
    ''' means is decided by the host. An exception thrown by a host's event handler comes back
    ''' through RaiseEvent and is rethrown wrapped with this handler's label.
    ''' </summary>
    Private Sub PreviousSlideButton_Click()
        Try
            RaiseEvent OnPreviousSlide()
        Catch ex As Exception
            HandleException("SlideShowPollingControl.PreviousSlideButton_Click()", ex)
        End Try
    End Sub

    Private Sub NextSlideButton_Click()
        Try
            RaiseEvent OnNextSlide()
        Catch ex As Exception
            HandleException("SlideShowPollingControl.PreviousSlideButton_Click()", ex)
        End Try
    End Sub

    Private Sub OpenPollingButton_Click()
        Try
            RaiseEvent OnOpenPolling()
        Catch ex As Exception
            HandleException("SlideShowPollingControl.PreviousSlideButton_Click()", ex)
        End Try
    End Sub

    Private Sub ClosePollingButton_Click()
        Try
            RaiseEvent OnClosePolling()
        Catch ex As Exception
            HandleException("SlideShowPollingControl.ClosePollingButton_Click()", ex)
        End Try
    End Sub

    Private Sub ClosePreviousSlideButton_Click()
        Try
            RaiseEvent OnClosePreviousSlide()
        Catch ex As Exception
            HandleException("SlideShowPollingControl.ClosePreviousSlideButton_Click()", ex)
        End Try
    End Sub

    Private Sub CloseNextSlideButton_Click()
        Try
            RaiseEvent OnCloseNextSlide()
        Catch ex As Exception
            HandleException("SlideShowPollingControl.CloseNextSlideButton_Click()", ex)
        End Try
    End Sub

    Private Sub CloseResultsButton_Click()
        Try
            RaiseEvent OnCloseResults()
        Catch ex As Exception
            HandleException("SlideShowPollingControl.CloseResultsButton_Click()", ex)
        End Try
    End Sub

    Private Sub StartCountdownButton_Click()
        Try
            RaiseEvent OnStartCountdown()
        Catch ex As Exception
            HandleException("SlideShowPollingControl.StartCountdownButton_Click()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other handlers this raises no event and changes the view itself: the closed-poll
    ''' panel gives way to the chart type picker. The picker stays up until
    ''' SetSlideShowStateToPollOpen or SetSlideShowStateToPollClosed collapses it;
    ''' SetSlideShowStateToPollReady leaves it as it is.
    ''' </summary>
    Private Sub ChartTypeButton_Click()
        Try
            PollClosedView.Visibility = System.Windows.Visibility.Collapsed
            ChartTypeButtonsView.Visibility = System.Windows.Visibility.Visible
        Catch ex As Exception
            HandleException("SlideShowPollingControl.ChartTypeButton_Click()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The pie, bar, column and none handlers only raise their events and do not close the picker,
    ''' so the picker stays visible until the host calls a state method.
    ''' </summary>
    Private Sub ChartTypePieButton_Click()
        Try
            RaiseEvent OnChartTypePie()
        Catch ex As Exception
            HandleException("SlideShowPollingControl.ChartTypePieButton_Click()", ex)
        End Try
    End Sub

    Private Sub ChartTypeBarButton_Click()
        Try
            RaiseEvent OnChartTypeBar()
        Catch ex As Exception
            HandleException("SlideShowPollingControl.ChartTypeBarButton_Click()", ex)
        End Try
    End Sub

    Private Sub ChartTypeColumnButton_Click()
        Try
            RaiseEvent OnChartTypeColumn()
        Catch ex As Exception
            HandleException("SlideShowPollingControl.ChartTypeColumnButton_Click()", ex)
        End Try
    End Sub

    Private Sub ChartTypeNoneButton_Click()
        Try
            RaiseEvent OnChartTypeNone()
        Catch ex As Exception
            HandleException("SlideShowPollingControl.ChartTypeNoneButton_Click()", ex)
        End Try
    End Sub

    Private Sub CorrectAnswerButton_Click()
        Try
            RaiseEvent OnCorrectAnswer()
        Catch ex As Exception
            HandleException("SlideShowPollingControl.CorrectAnswerButton_Click()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' IsFirstSlide and IsLastSlide decide whether the arrow buttons can be clicked, while
    ''' IsPreviousSlideEnabled and IsNextSlideEnabled decide whether they are shown. Hidden rather
    ''' than Collapsed keeps their layout space. For example, on the first of several slides with
    ''' both arrows allowed, the previous button is visible but disabled and the next button is
    ''' visible and enabled.
    ''' </summary>
    Public Sub SetSlideShowStateToPollReady(ByVal IsFirstSlide As Boolean, ByVal IsLastSlide As Boolean, ByVal IsPollSlide As Boolean, ByVal IsNextSlideEnabled As Boolean, ByVal IsPreviousSlideEnabled As Boolean)
        Try
            HideAllSlideShowStateViews()
            PollReadyView.Visibility = System.Windows.Visibility.Visible
            'examine leftmost slide buttom
            If IsFirstSlide Then
                PreviousSlideButton.IsEnabled = False
            Else
                PreviousSlideButton.IsEnabled = True
            End If
            'examine rightmost slide button
            If IsLastSlide Then
                NextSlideButton.IsEnabled = False
            Else
                NextSlideButton.IsEnabled = True
            End If
            'examine visibility settings of the Previous Slide Button
            If IsPreviousSlideEnabled Then
                PreviousSlideButton.Visibility = System.Windows.Visibility.Visible
            Else
                PreviousSlideButton.Visibility = System.Windows.Visibility.Hidden
            End If
            'examine visibility settings of the Next Slide Button
            If IsNextSlideEnabled Then
                NextSlideButton.Visibility = System.Windows.Visibility.Visible
            Else
                NextSlideButton.Visibility = System.Windows.Visibility.Hidden
            End If
            'examine if slide is a poll and updae button
            OpenPollingButton.IsEnabled = IsPollSlide
        Catch ex As Exception
            HandleException("SlideShowPollingControl.SetSlideShowStateToPollReady()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the open poll panel. The countdown button is collapsed when countdown is off, and the
    ''' chart type picker is closed in case ChartTypeButton_Click left it open.
    ''' </summary>
    Public Sub SetSlideShowStateToPollOpen(ByVal isCountdownEnabled As Boolean)
        Try
            HideAllSlideShowStateViews()
            PollOpenView.Visibility = System.Windows.Visibility.Visible
            ' IIf returns Object, so the chosen value is converted to Byte, the underlying type of
            ' Visibility, before it is assigned. IIf evaluates both branches, which has no side
            ' effect here because both are constants.
            StartCountdownButton.Visibility = CByte(IIf(isCountdownEnabled, System.Windows.Visibility.Visible, System.Windows.Visibility.Collapsed))
            ChartTypeButtonsView.Visibility = System.Windows.Visibility.Collapsed
        Catch ex As Exception
            HandleException("SlideShowPollingControl.SetSlideShowStateToPollOpen()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Works like SetSlideShowStateToPollReady, but for the buttons that close the results and move
    ''' to the previous or next slide. The same split applies: the first and last flags set
    ''' IsEnabled, and the previous and next flags choose between Visible and Hidden.
    ''' </summary>
    Public Sub SetSlideShowStateToPollClosed(ByVal isChartTypeEnabled As Boolean, ByVal isCorrectAnswerEnabled As Boolean, ByVal IsFirstSlide As Boolean, ByVal IsLastSlide As Boolean, ByVal IsNextSlideEnabled As Boolean, ByVal IsPreviousSlideEnabled As Boolean)
        Try
            HideAllSlideShowStateViews()
            PollClosedView.Visibility = System.Windows.Visibility.Visible
            'examine leftmost slide button
            If IsFirstSlide Then
                CloseResultsAndPreviousSlideButton.IsEnabled = False
            Else
                CloseResultsAndPreviousSlideButton.IsEnabled = True
            End If
            'examine rightmost slide button
            If IsLastSlide Then
                CloseResultsAndNextSlideButton.IsEnabled = False
            Else
                CloseResultsAndNextSlideButton.IsEnabled = True
            End If
            'examine visibility settings of the Previous Slide Button
            If IsPreviousSlideEnabled Then
                CloseResultsAndPreviousSlideButton.Visibility = System.Windows.Visibility.Visible
            Else
                CloseResultsAndPreviousSlideButton.Visibility = System.Windows.Visibility.Hidden
            End If
            'examine visibility settings of the Next Slide Button
            If IsNextSlideEnabled Then
                CloseResultsAndNextSlideButton.Visibility = System.Windows.Visibility.Visible
            Else
                CloseResultsAndNextSlideButton.Visibility = System.Windows.Visibility.Hidden
            End If
            ' The chart type and correct answer buttons are Collapsed rather than Hidden when
            ' turned off, so the remaining buttons close up the gap, unlike the arrow buttons
            ' above.
            ChartTypeButton.Visibility = CType(IIf(isChartTypeEnabled, System.Windows.Visibility.Visible, System.Windows.Visibility.Collapsed), System.Byte)
            CorrectAnswerButton.Visibility = CType(IIf(isCorrectAnswerEnabled, System.Windows.Visibility.Visible, System.Windows.Visibility.Collapsed), System.Byte)
            ' Collapsing the picker here means a new closed state always starts from the panel's
            ' own buttons, even if the picker was left open earlier.
            ChartTypeButtonsView.Visibility = System.Windows.Visibility.Collapsed
        Catch ex As Exception
            HandleException("SlideShowPollingControl.SetSlideShowStateToPollClosed()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Collapses only the three state panels. The chart type picker is left alone, so callers that
    ''' need it hidden collapse it themselves.
    ''' </summary>
    Private Sub HideAllSlideShowStateViews()
        Try
            PollReadyView.Visibility = System.Windows.Visibility.Collapsed
            PollOpenView.Visibility = System.Windows.Visibility.Collapsed
            PollClosedView.Visibility = System.Windows.Visibility.Collapsed
        Catch ex As Exception
            HandleException("SlideShowPollingControl.HideAllSlideShowStateViews()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' One image goes to both previous-slide buttons, the one on the ready panel and the one on the
    ''' closed panel, so they look alike. Each gets its own BitmapImage. The path must be an
    ''' absolute URI; a relative path makes the Uri constructor throw UriFormatException, which is
    ''' rethrown wrapped with this method's label.
    ''' </summary>
    Public Sub SetPreviousSlideButtonImage(ByVal TargetImagePath As String)
        Try
            imgPreviousSlideButton.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(TargetImagePath, UriKind.Absolute))
            imgCloseResultsAndPreviousSlideButton.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(TargetImagePath, UriKind.Absolute))
        Catch ex As Exception
            HandleException("SlideShowPollingControl.SetPreviousSlideButtonImage()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the previous-slide setter, for the two next-slide buttons.
    ''' </summary>
    Public Sub SetNextSlideButtonImage(ByVal TargetImagePath As String)
        Try
            imgNextSlideButton.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(TargetImagePath, UriKind.Absolute))
            imgCloseResultsAndNextSlideButton.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(TargetImagePath, UriKind.Absolute))
        Catch ex As Exception
            HandleException("SlideShowPollingControl.SetNextSlideButtonImage()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' This and each of the setters below load one button's image under the same absolute-URI rule
    ''' and the same wrapping of errors.
    ''' </summary>
    Public Sub SetOpenPollingButtonImage(ByVal TargetImagePath As String)
        Try
            imgOpenPollingButton.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(TargetImagePath, UriKind.Absolute))
        Catch ex As Exception
            HandleException("SlideShowPollingControl.SetOpenPollingButtonImage()", ex)
        End Try
    End Sub

    Public Sub SetClosePollingButtonImage(ByVal TargetImagePath As String)
        Try
            imgClosePollingButton.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(TargetImagePath, UriKind.Absolute))
        Catch ex As Exception
            HandleException("SlideShowPollingControl.SetClosePollingButtonImage()", ex)
        End Try
    End Sub

    Public Sub SetCorrectAnswerButtonImage(ByVal TargetImagePath As String)
        Try
            imgCorrectAnswerButton.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(TargetImagePath, UriKind.Absolute))
        Catch ex As Exception
            HandleException("SlideShowPollingControl.SetCorrectAnswerButtonImage()", ex)
        End Try
    End Sub

    Public Sub SetStartCountdownButtonImage(ByVal TargetImagePath As String)
        Try
            imgStartCountdownButton.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(TargetImagePath, UriKind.Absolute))
        Catch ex As Exception
            HandleException("SlideShowPollingControl.SetStartCountdownButtonImage()", ex)
        End Try
    End Sub

    Public Sub SetChartTypeButtonImage(ByVal TargetImagePath As String)
        Try
            imgChartTypeButton.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(TargetImagePath, UriKind.Absolute))
        Catch ex As Exception
            HandleException("SlideShowPollingControl.SetChartTypeButtonImage()", ex)
        End Try
    End Sub

    Public Sub SetChartTypePieButtonImage(ByVal TargetImagePath As String)
        Try
            imgChartTypePieButton.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(TargetImagePath, UriKind.Absolute))
        Catch ex As Exception
            HandleException("SlideShowPollingControl.SetChartTypePieButtonImage()", ex)
        End Try
    End Sub

    Public Sub SetChartTypeBarButtonImage(ByVal TargetImagePath As String)
        Try
            imgChartTypeBarButton.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(TargetImagePath, UriKind.Absolute))
        Catch ex As Exception
            HandleException("SlideShowPollingControl.SetChartTypeBarButtonImage()", ex)
        End Try
    End Sub

    Public Sub SetChartTypeColumnButtonImage(ByVal TargetImagePath As String)
        Try
            imgChartTypeColumnButton.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(TargetImagePath, UriKind.Absolute))
        Catch ex As Exception
            HandleException("SlideShowPollingControl.SetChartTypeColumnButtonImage()", ex)
        End Try
    End Sub

    Public Sub SetChartTypeNoneButtonImage(ByVal TargetImagePath As String)
        Try
            imgChartTypeNoneButton.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(TargetImagePath, UriKind.Absolute))
        Catch ex As Exception
            HandleException("SlideShowPollingControl.SetChartTypeNoneButtonImage()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' These events carry no arguments, so a handler learns only which button was pressed. Apart
    ''' from the chart type picker, the control does not change panels on its own, so the host calls
    ''' the matching SetSlideShowState method after handling an event.
    ''' </summary>
    Event OnPreviousSlide()
    Event OnNextSlide()
    Event OnOpenPolling()
    Event OnClosePolling()
    Event OnCloseResults()
    Event OnClosePreviousSlide()
    Event OnCloseNextSlide()
    Event OnStartCountdown()
    Event OnChartTypePie()
    Event OnChartTypeBar()
    Event OnChartTypeColumn()
    Event OnChartTypeNone()
    Event OnCorrectAnswer()
#End Region
End Class
