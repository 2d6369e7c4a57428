' Two helper classes let callers drive the media element and the response grid of a
' SlideShowViewerControl without reaching into its parts directly. MediaPlayer forwards playback
' calls to the control's Media element and re-raises its MediaEnded as EndOfMedia. It also flips
' the model's ShowMediaPlayer flag and the slide image's visibility, so the player and the slide
' image take turns on screen. ResponseGrid holds appearance settings, copies several of them into
' the shared view model and raises change notifications through the control, and its Show and Hide
' methods size, align and animate ResponseGridView. ResponseGrid sends every caught failure to the
' control's HandleException instead of letting it propagate.
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports WelneVex
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.ComponentModel
Imports System.Windows.Controls

''' <summary>
''' Thin wrapper over the control's Media element. Its methods work on that element, the
''' ActiveSlideImage and the view model's ShowMediaPlayer flag, all of which belong to the control
''' passed to the constructor.
''' </summary>
Public Class MediaPlayer
    ''' <summary>
    ''' The control whose Media, Slide, ActiveSlideImage and view model every member of this class
    ''' reads or changes; it is set once in the constructor.
    ''' </summary>
    Private _slideShowViewerControl As SlideShowViewerControl = Nothing

    Public Sub New(ByRef slideViewer As SlideShowViewerControl)
        _slideShowViewerControl = slideViewer
    End Sub

    ''' <summary>
    ''' Attached to Media.MediaEnded by PlayMedia, so subscribers of EndOfMedia hear about the end
    ''' of playback without needing access to the control.
    ''' </summary>
    Private Sub RaiseEndOfMedia()
        RaiseEvent EndOfMedia()
    End Sub

    ''' <summary>
    ''' Raised only after PlayMedia has run at least once, because that is where the forwarding
    ''' handler is attached.
    ''' </summary>
    Event EndOfMedia()

    Sub HideControls()
        _slideShowViewerControl.Media.HideControls()
    End Sub

    Sub SelectMediaPlayer(UseWindowsMediaPlayer As Boolean)
        _slideShowViewerControl.Media.SelectMediaPlayer(UseWindowsMediaPlayer)
    End Sub

    ''' <summary>
    ''' Video output is switched on before the shared PlayMedia path runs, so the choice is already
    ''' in place when playback starts.
    ''' </summary>
    Sub PlayVideo(ByVal sourcePath As String)
        _slideShowViewerControl.Media.EnableVideo(True)
        PlayMedia(sourcePath)
    End Sub

    ''' <summary>
    ''' Same path as PlayVideo, but with video output switched off first so only audio is played.
    ''' </summary>
    Sub PlayAudio(ByVal sourcePath As String)
        _slideShowViewerControl.Media.EnableVideo(False)
        PlayMedia(sourcePath)
    End Sub

    Sub [Resume]()
        _slideShowViewerControl.Media.Play()
    End Sub

    Sub Pause()
        _slideShowViewerControl.Media.Pause()
    End Sub

    ''' <summary>
    ''' Besides stopping playback, this shows the slide image again and clears ShowMediaPlayer,
    ''' which puts the slide back in place of the player.
    ''' </summary>
    Sub [Stop]()
        _slideShowViewerControl.Media.Stop()
        _slideShowViewerControl.ActiveSlideImage.Visibility = Visibility.Visible
        _slideShowViewerControl._slideShowViewerModel.ShowMediaPlayer = False
    End Sub

    ''' <summary>
    ''' Unlike Stop, this clears ShowMediaPlayer but leaves the ActiveSlideImage visibility as it
    ''' is.
    ''' </summary>
    Sub ResetMediaState()
        _slideShowViewerControl.Media.ResetMediaState()
        _slideShowViewerControl._slideShowViewerModel.ShowMediaPlayer = False
    End Sub

    ''' <summary>
    ''' Does the same view switch as the last two steps of Stop, but leaves playback running.
    ''' </summary>
    Sub ShowSlideImage()
        _slideShowViewerControl.ActiveSlideImage.Visibility = Visibility.Visible
        _slideShowViewerControl._slideShowViewerModel.ShowMediaPlayer = False
    End Sub

    ''' <summary>
    ''' Read live from the Media element on every access; nothing is cached here.
    ''' </summary>
    ReadOnly Property MediaState As Enums.MediaStateEnum
        Get
            MediaState = _slideShowViewerControl.Media.MediaState
        End Get
    End Property

    Function GetCurrentTime() As Long
        GetCurrentTime = _slideShowViewerControl.Media.GetCurrentTime()
    End Function

    ''' <summary>
    ''' Because this is Async Sub, PlayVideo and PlayAudio return at the first Await, and callers
    ''' cannot await it. Playback may therefore begin up to two seconds after they return.
    ''' </summary>
    Private Async Sub PlayMedia(ByVal sourcePath As String)
        ' Removing the handler before adding it keeps exactly one subscription, however many times
        ' PlayMedia runs, so EndOfMedia is raised once per end of media rather than once per
        ' earlier call.
        RemoveHandler _slideShowViewerControl.Media.MediaEnded, AddressOf RaiseEndOfMedia
        AddHandler _slideShowViewerControl.Media.MediaEnded, AddressOf RaiseEndOfMedia

        ' The source is assigned only when it is empty or differs from the requested path, so
        ' replaying the same file leaves the current source untouched.
        If String.IsNullOrWhiteSpace(_slideShowViewerControl.Media.MediaSource) OrElse _slideShowViewerControl.Media.MediaSource.Equals(sourcePath) = False Then
            _slideShowViewerControl.Media.MediaSource = sourcePath
        End If

        ' The loop checks up to four times and waits 500 ms after each failed check. If Slide
        ' never reports loaded, the method waits 4 × 500 = 2000 ms and then plays anyway. If Slide
        ' is already loaded, there is no delay at all.
        For i As Integer = 0 To 3
            'Need to wait until MediaSource is set
            If _slideShowViewerControl.Slide.IsLoaded = False Then
                ' The wait yields instead of blocking, so the UI thread stays free to finish
                ' loading during the pause.
                Await PerformAsyncWait(500)
            Else
                Exit For
            End If
        Next

        ' This is the counterpart of Stop, ResetMediaState and ShowSlideImage, which clear the
        ' same flag. It is set before Play, so the player is flagged for display when playback
        ' begins.
        _slideShowViewerControl._slideShowViewerModel.ShowMediaPlayer = True

        _slideShowViewerControl.Media.Play()
    End Sub

    ''' <summary>
    ''' Wraps Task.Delay so the loop in PlayMedia can pause without blocking the thread.
    ''' </summary>
    Private Async Function PerformAsyncWait(ByVal timeInMilliseconds As Integer) As Task
        Await Task.Delay(timeInMilliseconds)
    End Function

End Class

''' <summary>
''' Settings and show/hide animations for the control's ResponseGridView. Show and Hide read
''' Transition, Location and Height when they are called, so changes to those settings take effect
''' on the next Show or Hide.
''' </summary>
Public Class ResponseGrid
    Private _slideShowViewerControl As SlideShowViewerControl = Nothing
    ' The grid transform in place when the latest hide animation started.
    Private _hidingTransform As Transform = Nothing

    Public Sub New(ByRef slideShowViewerObj As SlideShowViewerControl)
        _slideShowViewerControl = slideShowViewerObj
    End Sub

    ''' <summary>
    ''' Defaults to FromTop. The setter only raises a notification and does not write to the view
    ''' model; Show and Hide read this value directly.
    ''' </summary>
    Private _responseGridTransition As Enums.ResponseGridTransitionEnumeration = Enums.ResponseGridTransitionEnumeration.FromTop
    Public Property Transition() As Enums.ResponseGridTransitionEnumeration
        Get
            Return Me._responseGridTransition
        End Get
        Set(value As Enums.ResponseGridTransitionEnumeration)
            _responseGridTransition = value
            Me._slideShowViewerControl.NotifyPropertyChanged("Transition")
        End Set
    End Property

    ''' <summary>
    ''' A fraction of the control's height, kept between 0 and 1; the default 0.4 means 40 percent.
    ''' Show turns it into pixels.
    ''' </summary>
    Private _responseGridHeight As Double = 0.4R
    Public Property Height() As Double
        Get
            Return Me._responseGridHeight
        End Get
        Set(value As Double)
            Try
                ' Both bounds are inclusive. An out-of-range value is thrown into this method's
                ' own Catch, so it reaches HandleException and the stored height stays as it was.
                If value <= 1R AndAlso value >= 0R Then
                    Me._responseGridHeight = value
                    Me._slideShowViewerControl.NotifyPropertyChanged("Height")
                Else
                    Throw New Exception
                End If
            Catch ex As Exception
                _slideShowViewerControl.HandleException("SlideShowViewerControl.ResponseGrid.Height()", ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Defaults to Bottom. In Show and Hide, any value other than Top or Bottom takes the centered
    ''' branch.
    ''' </summary>
    Private _responseGridLocation As Enums.ResponseGridLocationEnumeration = Enums.ResponseGridLocationEnumeration.Bottom
    Public Property Location() As Enums.ResponseGridLocationEnumeration
        Get
            Return _responseGridLocation
        End Get
        Set(value As Enums.ResponseGridLocationEnumeration)
            _responseGridLocation = value
            Me._slideShowViewerControl.NotifyPropertyChanged("Location")
        End Set
    End Property

    ''' <summary>
    ''' Valid range is 0 to 1 inclusive. An out-of-range value goes to HandleException the same way
    ''' as in Height, and the field and the model keep their old value.
    ''' </summary>
    Private _responseGridBackgroundOpacity As Double = 0.6R
    Public Property BackgroundOpacity() As Double
        Get
            Return Me._responseGridBackgroundOpacity
        End Get
        Set(value As Double)
            Try
                If value <= 1R AndAlso value >= 0R Then
                    _responseGridBackgroundOpacity = value
                    ' The model is updated before the notification is raised, so listeners that
                    ' read the model already see the new value.
                    Me._slideShowViewerControl._slideShowViewerModel.ResponseGridBackgroundOpacity = _responseGridBackgroundOpacity
                    Me._slideShowViewerControl.NotifyPropertyChanged("BackgroundOpacity")
                Else
                    Throw New Exception
                End If
            Catch ex As Exception
                _slideShowViewerControl.HandleException("SlideShowViewerControl.ResponseGrid.BackgroundOpacity()", ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Defaults to black; each change is copied into the view model before the notification is
    ''' raised.
    ''' </summary>
    Private _responseGridBackgroundColor As Color = Colors.Black
    Public Property BackgroundColor() As Color
        Get
            Return _responseGridBackgroundColor
        End Get
        Set(value As Color)
            _responseGridBackgroundColor = value
            _slideShowViewerControl._slideShowViewerModel.ResponseGridBackgroundColor = _responseGridBackgroundColor
            Me._slideShowViewerControl.NotifyPropertyChanged("BackgroundColor")
        End Set
    End Property

    ''' <summary>
    ''' Defaults to gold; each change is copied into the view model before the notification is
    ''' raised.
    ''' </summary>
    Private _responseGridForegroundColor As Color = Colors.Gold
    Public Property ForegroundColor() As Color
        Get
            Return _responseGridForegroundColor
        End Get
        Set(value As Color)
            _responseGridForegroundColor = value
            _slideShowViewerControl._slideShowViewerModel.ResponseGridForegroundColor = _responseGridForegroundColor
            Me._slideShowViewerControl.NotifyPropertyChanged("ForegroundColor")
        End Set
    End Property

    ''' <summary>
    ''' Defaults to Segoe UI Semilight; each change is copied into the view model before the
    ''' notification is raised.
    ''' </summary>
    Private _responseGridFontFamily As New Media.FontFamily("Segoe UI Semilight")
    Public Property FontFamily() As System.Windows.Media.FontFamily
        Get
            Return _responseGridFontFamily
        End Get
        Set(value As System.Windows.Media.FontFamily)
            _responseGridFontFamily = value
            _slideShowViewerControl._slideShowViewerModel.ResponseGridFontFamily = _responseGridFontFamily
            Me._slideShowViewerControl.NotifyPropertyChanged("FontFamily")
        End Set
    End Property

    Private _gridDataPoints As ObservableCollection(Of GridDataPoint)
    ''' <summary>
    ''' Reads and writes the view model's collection directly, so the setter replaces the model's
    ''' collection rather than copying its items.
    ''' </summary>
    Public Property GridDataPoints() As ObservableCollection(Of GridDataPoint)
        Get
            Return Me._slideShowViewerControl._slideShowViewerModel.GridDataPoints
        End Get
        Set(value As ObservableCollection(Of GridDataPoint))
            Me._slideShowViewerControl._slideShowViewerModel.GridDataPoints = value
        End Set
    End Property

    ''' <summary>
    ''' Sizes, aligns and reveals the grid, then runs the entry animation chosen by Transition. All
    ''' steps run synchronously, and the animations continue after the method returns.
    ''' </summary>
    Sub Show()
        Try

            ' The result equals ActualHeight times Height. For example, with ActualHeight 600 and
            ' Height 0.4, this gives 600 × 40 / 100 = 240 pixels.
            Me._slideShowViewerControl.ResponseGridView.Height = Me._slideShowViewerControl.MySlideShowViewerControl.ActualHeight * (Me.Height * 100) / 100

            Me._slideShowViewerControl.ResponseGridView.Visibility = Visibility.Visible
            ' A fresh transform drops any offset that an earlier slide-out left in place.
            Me._slideShowViewerControl.ResponseGridView.RenderTransform = New TranslateTransform

            ' Location picks the grid's vertical slot. The From offsets below are measured from
            ' this slot.
            If Location = Enums.ResponseGridLocationEnumeration.Top Then
                Me._slideShowViewerControl.ResponseGridView.VerticalAlignment = VerticalAlignment.Top
            ElseIf Location = Enums.ResponseGridLocationEnumeration.Bottom Then
                Me._slideShowViewerControl.ResponseGridView.VerticalAlignment = VerticalAlignment.Bottom
            Else
                Me._slideShowViewerControl.ResponseGridView.VerticalAlignment = VerticalAlignment.Center
            End If

            Select Case Me.Transition
                ' No animation runs. The grid appears immediately, with whatever opacity it
                ' already has.
                Case Enums.ResponseGridTransitionEnumeration.None
                    Me._slideShowViewerControl.ResponseGridView.Visibility = Visibility.Visible

                ' The grid fades in from 0 to 1 over one second, using the control's easing, and
                ' does not move.
                Case Enums.ResponseGridTransitionEnumeration.Fade
                    Dim fadeAnimation As New DoubleAnimation          'Fade Transition Deceleration

                    fadeAnimation.From = 0.0
                    fadeAnimation.[To] = 1.0
                    fadeAnimation.Duration = New Duration(TimeSpan.FromSeconds(1))

                    fadeAnimation.EasingFunction = _slideShowViewerControl.GetEasingFunction()

                    Me._slideShowViewerControl.ResponseGridView.BeginAnimation(UIElement.OpacityProperty, fadeAnimation)


                ' The grid fades in over half a second while it slides down from above. The slide
                ' animation has no To, so Y animates from the offset back to 0, the aligned
                ' position.
                Case Enums.ResponseGridTransitionEnumeration.FromTop    'Easing from top upon showing animation 
                    Dim fadeAnimation As New DoubleAnimation
                    fadeAnimation.From = 0.0
                    fadeAnimation.[To] = 1.0
                    fadeAnimation.Duration = New Duration(TimeSpan.FromSeconds(0.5))

                    Me._slideShowViewerControl.ResponseGridView.BeginAnimation(UIElement.OpacityProperty, fadeAnimation)

                    Dim slideInfo = New DoubleAnimation

                    ' The offsets place the grid just above the visible area. With a 600-pixel
                    ' control and a 240-pixel grid: Top starts at -240, Bottom at -600, and Center
                    ' at -(600 + 240) / 2 = -420.
                    If Me.Location = Enums.ResponseGridLocationEnumeration.Top Then
                        slideInfo.From = -1 * Me._slideShowViewerControl.ResponseGridView.Height
                    ElseIf Me.Location = Enums.ResponseGridLocationEnumeration.Bottom Then
                        slideInfo.From = -1 * Me._slideShowViewerControl.ActualHeight
                    Else
                        slideInfo.From = -1 * (Me._slideShowViewerControl.ActualHeight + Me._slideShowViewerControl.ResponseGridView.Height) / 2
                    End If

                    slideInfo.Duration = New Duration(TimeSpan.FromSeconds(1))
                    slideInfo.EasingFunction = _slideShowViewerControl.GetEasingFunction()
                    Dim translateTrans As New TranslateTransform
                    ' Putting in a new transform also means a pending hide completion will no
                    ' longer match _hidingTransform, so an earlier Hide cannot collapse the grid
                    ' that is now being shown.
                    Me._slideShowViewerControl.ResponseGridView.RenderTransform = translateTrans
                    translateTrans.BeginAnimation(TranslateTransform.YProperty, slideInfo)

                ' This mirrors FromTop, but the offsets are positive, so the grid rises from
                ' below. With a 600-pixel control and a 240-pixel grid: Top starts at 600, Bottom
                ' at 240, and Center at 420.
                Case Enums.ResponseGridTransitionEnumeration.FromBottom
                    Dim fadeAnimation As New DoubleAnimation
                    fadeAnimation.From = 0.0
                    fadeAnimation.[To] = 1.0
                    fadeAnimation.Duration = New Duration(TimeSpan.FromSeconds(0.5))

                    Me._slideShowViewerControl.ResponseGridView.BeginAnimation(UIElement.OpacityProperty, fadeAnimation)

                    Dim slideInfo = New DoubleAnimation

                    If Me.Location = Enums.ResponseGridLocationEnumeration.Top Then
                        slideInfo.From = Me._slideShowViewerControl.MySlideShowViewerControl.ActualHeight
                    ElseIf Me.Location = Enums.ResponseGridLocationEnumeration.Bottom Then
                        slideInfo.From = Me._slideShowViewerControl.ResponseGridView.Height
                    Else
                        slideInfo.From = (Me._slideShowViewerControl.MySlideShowViewerControl.ActualHeight + Me._slideShowViewerControl.ResponseGridView.Height) / 2
                    End If

                    slideInfo.Duration = New Duration(TimeSpan.FromSeconds(1))
                    slideInfo.EasingFunction = _slideShowViewerControl.GetEasingFunction()
                    Dim translateTrans As New TranslateTransform
                    Me._slideShowViewerControl.ResponseGridView.RenderTransform = translateTrans
                    translateTrans.BeginAnimation(TranslateTransform.YProperty, slideInfo)
            End Select
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.ResponseGrid.Show()", ex)

        End Try
    End Sub

    ''' <summary>
    ''' Runs the exit matching Transition. Every transition except None runs only when the grid is
    ''' Visible, and collapsing waits for HideResponseGridViewAnim_Completed.
    ''' </summary>
    Sub Hide()
        Try
            Select Case Me.Transition
                ' Collapses the grid immediately, with no visibility check and no animation.
                Case Enums.ResponseGridTransitionEnumeration.None
                    Me._slideShowViewerControl.ResponseGridView.Visibility = Visibility.Collapsed

                Case Enums.ResponseGridTransitionEnumeration.Fade
                    ' When the grid is not Visible, this branch does nothing, so repeating Hide
                    ' does not restart the fade.
                    If (Me._slideShowViewerControl.ResponseGridView.Visibility = Visibility.Visible) Then    'Fade Decelaration  
                        Dim fadeAnimation As New DoubleAnimation

                        fadeAnimation.From = 1.0
                        fadeAnimation.[To] = 0.0
                        fadeAnimation.Duration = New Duration(TimeSpan.FromSeconds(1))

                        fadeAnimation.EasingFunction = _slideShowViewerControl.GetEasingFunction()

                        RemoveHandler fadeAnimation.Completed, AddressOf HideResponseGridViewAnim_Completed
                        AddHandler fadeAnimation.Completed, AddressOf HideResponseGridViewAnim_Completed
                        ' The Fade exit keeps the current transform and records it. The completion
                        ' handler then collapses the grid only if Show has not replaced that
                        ' transform in the meantime.
                        _hidingTransform = Me._slideShowViewerControl.ResponseGridView.RenderTransform

                        Me._slideShowViewerControl.ResponseGridView.BeginAnimation(UIElement.OpacityProperty, fadeAnimation)
                    End If
                Case Enums.ResponseGridTransitionEnumeration.FromTop
                    If (Me._slideShowViewerControl.ResponseGridView.Visibility = Visibility.Visible) Then    'Easing fade upon hiding animation 
                        Dim slideOutInfo = New DoubleAnimation
                        ' The To values repeat Show's FromTop offsets, so the grid leaves the way
                        ' it came. There is no From, and the new transform starts at Y = 0.
                        If Me.Location = Enums.ResponseGridLocationEnumeration.Top Then
                            slideOutInfo.To = -1 * Me._slideShowViewerControl.ResponseGridView.Height
                        ElseIf Me.Location = Enums.ResponseGridLocationEnumeration.Bottom Then
                            slideOutInfo.To = -1 * Me._slideShowViewerControl.MySlideShowViewerControl.ActualHeight
                        Else
                            slideOutInfo.To = -1 * (Me._slideShowViewerControl.MySlideShowViewerControl.ActualHeight + Me._slideShowViewerControl.ResponseGridView.Height) / 2
                        End If
                        slideOutInfo.Duration = New Duration(TimeSpan.FromSeconds(1))
                        slideOutInfo.EasingFunction = _slideShowViewerControl.GetEasingFunction()
                        Dim translateTrans As New TranslateTransform
                        Me._slideShowViewerControl.ResponseGridView.RenderTransform = translateTrans
                        ' This transform is recorded so the completion handler can tell whether
                        ' this exit is still the latest one.
                        _hidingTransform = translateTrans
                        ' Only the one-second slide carries the completion handler. Collapsing
                        ' therefore happens when the slide finishes, which is also when the fade
                        ' ends.
                        RemoveHandler slideOutInfo.Completed, AddressOf HideResponseGridViewAnim_Completed
                        AddHandler slideOutInfo.Completed, AddressOf HideResponseGridViewAnim_Completed
                        translateTrans.BeginAnimation(TranslateTransform.YProperty, slideOutInfo)

                        ' The fade starts after 500 ms and lasts 0.5 s, so the grid stays opaque
                        ' for the first half of the slide and becomes fully transparent just as
                        ' the slide ends at one second.
                        Dim fadeAnimation As New DoubleAnimation
                        fadeAnimation.BeginTime = New TimeSpan(0, 0, 0, 0, 500)
                        fadeAnimation.From = 1.0
                        fadeAnimation.[To] = 0.0
                        fadeAnimation.Duration = New Duration(TimeSpan.FromSeconds(0.5))
                        fadeAnimation.EasingFunction = _slideShowViewerControl.GetEasingFunction()
                        Me._slideShowViewerControl.ResponseGridView.BeginAnimation(UIElement.OpacityProperty, fadeAnimation)
                    End If
                ' This mirrors the FromTop exit with positive offsets, so the grid leaves
                ' downward; the completion and fade timing are the same.
                Case Enums.ResponseGridTransitionEnumeration.FromBottom
                    If (Me._slideShowViewerControl.ResponseGridView.Visibility = Visibility.Visible) Then    'Easing fade upon hiding animation 
                        Dim slideOutInfo = New DoubleAnimation
                        If Me.Location = Enums.ResponseGridLocationEnumeration.Top Then
                            slideOutInfo.To = Me._slideShowViewerControl.MySlideShowViewerControl.ActualHeight
                        ElseIf Me.Location = Enums.ResponseGridLocationEnumeration.Bottom Then
                            slideOutInfo.To = Me._slideShowViewerControl.ResponseGridView.Height
                        Else
                            slideOutInfo.To = 1 * (Me._slideShowViewerControl.MySlideShowViewerControl.ActualHeight + Me._slideShowViewerControl.ResponseGridView.Height) / 2
                        End If
                        slideOutInfo.Duration = New Duration(TimeSpan.FromSeconds(1))
                        slideOutInfo.EasingFunction = _slideShowViewerControl.GetEasingFunction()
                        Dim translateTrans As New TranslateTransform
                        Me._slideShowViewerControl.ResponseGridView.RenderTransform = translateTrans
                        _hidingTransform = translateTrans
                        RemoveHandler slideOutInfo.Completed, AddressOf HideResponseGridViewAnim_Completed
                        AddHandler slideOutInfo.Completed, AddressOf HideResponseGridViewAnim_Completed
                        translateTrans.BeginAnimation(TranslateTransform.YProperty, slideOutInfo)

                        Dim fadeAnimation As New DoubleAnimation
                        fadeAnimation.BeginTime = New TimeSpan(0, 0, 0, 0, 500)
                        fadeAnimation.From = 1.0
                        fadeAnimation.[To] = 0.0
                        fadeAnimation.Duration = New Duration(TimeSpan.FromSeconds(0.5))
                        fadeAnimation.EasingFunction = _slideShowViewerControl.GetEasingFunction()
                        Me._slideShowViewerControl.ResponseGridView.BeginAnimation(UIElement.OpacityProperty, fadeAnimation)
                    End If
            End Select
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.ResponseGrid.Hide()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The count goes to the view model without any range check here; any exception is routed to
    ''' HandleException.
    ''' </summary>
    Sub SetRows(rowsCount As Integer)
        Try
            Me._slideShowViewerControl._slideShowViewerModel.ResponseGridRows = rowsCount
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.ResponseGrid.SetRows()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes 0 to the model's row count. SetRows is the only other writer in this class.
    ''' </summary>
    Sub ResetRows()
        Try
            Me._slideShowViewerControl._slideShowViewerModel.ResponseGridRows = 0
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.ResponseGrid.ResetRows()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The count goes to the view model without any range check here; any exception is routed to
    ''' HandleException.
    ''' </summary>
    Sub SetColumns(columnsCount As Integer)
        Try
            Me._slideShowViewerControl._slideShowViewerModel.ResponseGridCols = columnsCount
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.ResponseGrid.SetColumns()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes 0 to the model's column count. SetColumns is the only other writer in this class.
    ''' </summary>
    Sub ResetColumns()
        Try
            Me._slideShowViewerControl._slideShowViewerModel.ResponseGridCols = 0
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.ResponseGrid.ResetColumns()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Completion handler shared by all the animated exits.
    ''' </summary>
    Private Sub HideResponseGridViewAnim_Completed(sender As Object, e As EventArgs)
        Try
            ' The grid collapses only if its transform is still the one Hide recorded. For
            ' example, if Show runs half a second into a hide, it installs a new
            ' TranslateTransform, so when the old animation completes the references differ and
            ' the newly shown grid stays visible.
            If Me._slideShowViewerControl.ResponseGridView.RenderTransform Is _hidingTransform Then
                Me._slideShowViewerControl.ResponseGridView.Visibility = Visibility.Collapsed
            End If
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.ResponseGrid.HideResponseGridViewAnim_Completed()", ex)
        End Try
    End Sub

End Class
