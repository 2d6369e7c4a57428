' Loads one slide image, either from a local file or by downloading an http/https path, and plays
' a transition between the control's ActiveSlideImage (the slide on screen) and TargetSlideImage
' (the incoming one). Show picks the route. Local files are decoded in SetBitMapImage. URLs are
' queued on the dispatcher into ProcessImageDownloadAsync, which downloads into a per-user temp
' folder; if the image is not ready, a background retry thread takes over and finally falls back
' to the default image. Each decoded bitmap reaches ShowSlide, whose Transition branch chains WPF
' animations; their Completed handlers copy the target's source into the active image.
' _isImageLoadedFlag is shared by the download-completed, download-failed and retry paths, so each
' of them skips displaying once another has already shown a result.
Imports System.Windows.Media.Animation
Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports System
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Threading
Imports System.Net
Imports CloudVotePathsLocator
Imports System.Windows.Threading
Public Class Slide
    ''' <summary>
    ''' Changes are reported through the owning control's NotifyPropertyChanged. The value is read
    ''' at the start of each ShowSlide and Hide, so a change affects the next transition and not one
    ''' already running.
    ''' </summary>
    Public Property Transition As Enums.SlideTransitionEnumeration
        Get
            Return _slideTransition
        End Get
        Set(ByVal value As Enums.SlideTransitionEnumeration)
            _slideTransition = value
            _slideShowViewerControl.NotifyPropertyChanged("Transition")
        End Set
    End Property
    ''' <summary>
    ''' Applied to both image elements at the start of every ShowSlide, so the outgoing and incoming
    ''' slides scale the same way during a transition.
    ''' </summary>
    Public Property ImageStretch As Stretch
        Get
            Return _imageStretch
        End Get
        Set(ByVal value As Stretch)
            _imageStretch = value
            _slideShowViewerControl.NotifyPropertyChanged("ImageStretch")
        End Set
    End Property
    ''' <summary>
    ''' Fallback shown when a URL download fails, times out or returns no Content-Length header. The
    ''' setter stores the value as given: it neither converts a URI to a local path nor creates the
    ''' file, unlike the constructor's handling of the built-in default.
    ''' </summary>
    Public Property DefaultSlideImagePath As String
        Get
            Return _defaultSlideImagePath
        End Get
        Set(ByVal value As String)
            _defaultSlideImagePath = value
        End Set
    End Property
    ''' <summary>
    ''' Number of seconds WaitNRetryImageDownload sleeps before each retry; it is multiplied by 1000
    ''' to get milliseconds, so 2 gives 2000 ms per wait.
    ''' </summary>
    Public Property SlideImageWebRequestTimeout As Integer
        Get
            Return _slideImageWebRequestTimeout
        End Get
        Set(ByVal value As Integer)
            _slideImageWebRequestTimeout = value
        End Set
    End Property
    ''' <summary>
    ''' Number of times WaitNRetryImageDownload re-runs the download before it shows
    ''' DefaultSlideImagePath. A value of 0 or less skips the loop and goes straight to the
    ''' fallback.
    ''' </summary>
    Public Property SlideImageWebRequestRetries As Integer
        Get
            Return _slideImageWebRequestRetries
        End Get
        Set(ByVal value As Integer)
            _slideImageWebRequestRetries = value
        End Set
    End Property
    ''' <summary>
    ''' ShowSlide sets this to False. Within this class it becomes True again only in the two
    ''' slide-in completion handlers, so after a None, Fade or CrossFade transition it stays False.
    ''' </summary>
    Public Property IsLoaded As Boolean
        Get
            Return _IsLoaded
        End Get
        Set(value As Boolean)
            _IsLoaded = value
        End Set
    End Property
    ''' <summary>
    ''' Owning control that holds both image elements, the easing function, the dispatcher and
    ''' HandleException. It is assigned last in the constructor, so nothing before that point may
    ''' use it.
    ''' </summary>
    Private _slideShowViewerControl As SlideShowViewerControl = Nothing
    Private _slideTransition As Enums.SlideTransitionEnumeration = Enums.SlideTransitionEnumeration.CrossFade
    Private _imageStretch As Stretch = Stretch.Uniform
    ''' <summary>
    ''' Built from the assembly's code base, which is a URI string. It is turned into a plain local
    ''' path in createDefaultSlideNotFoundImage before any file access.
    ''' </summary>
    Private _defaultSlideImagePath As String = IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().CodeBase) & "\SlideNotAvailable_dflt.jpg"
    ''' <summary>
    ''' Points to the same file as the default image. SetBitMapImage substitutes it for any local
    ''' path that does not exist, so it depends on the file that the constructor writes.
    ''' </summary>
    Private _inValidImagePath As String = IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().CodeBase) & "\SlideNotAvailable_dflt.jpg"
    Private _slideImageWebRequestTimeout As Integer = 1
    Private _slideImageWebRequestRetries As Integer = 1
    'this flag is used to un-wire event after bit map image is downloaded completely.
    Private _isImageLoadedFlag As Boolean = False
    'it is used when internet connection lost during download is in progress to cancel that particular image download.
    Private _tempMyBitMapImage As BitmapImage = Nothing
    ''' <summary>
    ''' URL of the most recent Show request. GeneratedDestinationImagePath and DownloadImageAsync
    ''' read it after SetBitMapImageInCaseOfURL stores it.
    ''' </summary>
    Private _targetSlideImagePath As String = String.Empty
    ''' <summary>
    ''' Byte count, taken either from the Content-Length header or from the size of a cached file. A
    ''' value of 0 means the size is unknown, and ProcessImageDownloadAsync then starts the retry
    ''' thread instead of showing the slide.
    ''' </summary>
    Private ContentLength As Long = 0
    ''' <summary>
    ''' Local file the bitmap is loaded from. DownloadImageAsync can redirect it to
    ''' DefaultSlideImagePath when the response has no length header.
    ''' </summary>
    Private FilePath As String
    ''' <summary>
    ''' File that WebClient writes the download into; it is recomputed from the URL on every call to
    ''' GeneratedDestinationImagePath.
    ''' </summary>
    Private DestinationImagePath As String
    ''' <summary>
    ''' Result of the latest download attempt, or True when a cached file already existed. Only when
    ''' it is True is the bitmap built.
    ''' </summary>
    Private IsDownloadingProcessed As Boolean
    Private GetImageDownloadStatusTask As Task(Of Boolean)
    ''' <summary>
    ''' Per-user folder that holds the downloaded slide images. It stays empty until the first URL
    ''' is shown.
    ''' </summary>
    Private ImageDirectoryPath As String = String.Empty
    ''' <summary>
    ''' To keep track of whether image has been loaded or not
    ''' </summary>
    ''' <remarks></remarks>
    Private _IsLoaded As Boolean = False
    ''' <summary>
    ''' constructor for slide object to setup path of default image
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(slideViewer As SlideShowViewerControl)
        ' The path conversion and the resource write happen before the control is assigned. An
        ' exception here (for example, a folder that cannot be written) therefore leaves New
        ' unhandled instead of going to HandleException.
        createDefaultSlideNotFoundImage()
        _inValidImagePath = New Uri(_inValidImagePath).LocalPath
        _slideShowViewerControl = slideViewer
    End Sub
    ''' <summary>
    ''' Show returns without waiting for the image in both routes. A local file is decoded and its
    ''' transition is started right away, while a URL is only queued on the dispatcher.
    ''' </summary>
    Public Sub Show(ByVal targetSlideImagePath As String)
        Try
            ' Any path starting with "http://" or "https://" takes the download route.
            ' Everything else is opened as a local file.
            If targetSlideImagePath.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse targetSlideImagePath.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then
                SetBitMapImageInCaseOfURL(targetSlideImagePath)
            Else
                SetBitMapImage(targetSlideImagePath)

            End If
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.Show()", ex)
        End Try
    End Sub

    Public Sub Hide()
        Try
            ' None hides both images and drops the active source at once. Fade and CrossFade snap
            ' the active image back to X = 0 and fade it out over 1 s. The slide cases first force
            ' its opacity to 1, then move it off by the control's width.
            Select Case Transition
                Case Enums.SlideTransitionEnumeration.None
                    _slideShowViewerControl.ActiveSlideImage.Visibility = Visibility.Hidden
                    _slideShowViewerControl.TargetSlideImage.Visibility = Visibility.Hidden
                    _slideShowViewerControl.ActiveSlideImage.Source = Nothing
                Case Enums.SlideTransitionEnumeration.Fade
                    _slideShowViewerControl.TargetSlideImage.Visibility = Visibility.Hidden
                    _slideShowViewerControl.ActiveSlideImage.Visibility = Visibility.Visible
                    SetActiveSlideImagePosition()
                    HideActiveSlideImage()
                Case Enums.SlideTransitionEnumeration.CrossFade
                    _slideShowViewerControl.TargetSlideImage.Visibility = Visibility.Hidden
                    _slideShowViewerControl.ActiveSlideImage.Visibility = Visibility.Visible
                    SetActiveSlideImagePosition()
                    HideActiveSlideImage()
                Case Enums.SlideTransitionEnumeration.FromLeft
                    _slideShowViewerControl.TargetSlideImage.Visibility = Visibility.Hidden
                    _slideShowViewerControl.ActiveSlideImage.Visibility = Visibility.Visible
                    FadeInActiveSlide(0)
                    HideActiveSlideImageFromLeft()
                Case Enums.SlideTransitionEnumeration.FromRight
                    _slideShowViewerControl.TargetSlideImage.Visibility = Visibility.Hidden
                    _slideShowViewerControl.ActiveSlideImage.Visibility = Visibility.Visible
                    FadeInActiveSlide(0)
                    HideActiveSlideImageFromRight()
            End Select
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.Hide()", ex)
        End Try

    End Sub
    ''' <summary>
    ''' creates default image not found image placeholder
    ''' 
    ''' </summary>
    ''' <remarks>priority is don't loose image, second is proper path initialization</remarks>
    Private Sub createDefaultSlideNotFoundImage()
        ' New Uri(...).LocalPath turns the code-base URI form into an ordinary file-system path,
        ' so that File.Exists and Save can use it.
        _defaultSlideImagePath = New Uri(_defaultSlideImagePath).LocalPath
        ' The built-in image is written only when the file is missing, so an existing file next to
        ' the assembly is kept as it is.
        If File.Exists(_defaultSlideImagePath) = False Then
            ' The Using block disposes the resource image once it has been saved to disk.
            Using img = My.Resources.SlideNotAvailable
                img.Save(_defaultSlideImagePath)
            End Using
        End If
    End Sub
    ''' <summary>
    ''' this procedure sets bitmap to image object so as to show that slide.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ShowSlide(ByRef myBitMapImage As BitmapImage)
        ' Every image ends up here. The new bitmap goes into TargetSlideImage, the previous slide
        ' is still in ActiveSlideImage, and each transition branch ends with the active image
        ' taking the target's source.
        Try
            Me.IsLoaded = False
            _slideShowViewerControl.ActiveSlideImage.Visibility = Visibility.Visible
            _slideShowViewerControl._slideShowViewerModel.ShowMediaPlayer = False
            _slideShowViewerControl.TargetSlideImage.Stretch = Me.ImageStretch
            _slideShowViewerControl.ActiveSlideImage.Stretch = Me.ImageStretch
            _slideShowViewerControl.TargetSlideImage.Source = myBitMapImage
            Select Case Transition
                Case Enums.SlideTransitionEnumeration.None
                    ' No animation: the active image takes the new source at once, is snapped to
                    ' opacity 1 and X = 0, and the target is hidden again.
                    _slideShowViewerControl.ActiveSlideImage.Source = _slideShowViewerControl.TargetSlideImage.Source
                    FadeInActiveSlide(0)
                    SetActiveSlideImagePosition()
                    _slideShowViewerControl.ActiveSlideImage.Visibility = Visibility.Visible
                    _slideShowViewerControl.TargetSlideImage.Visibility = Visibility.Hidden
                Case Enums.SlideTransitionEnumeration.Fade
                    ' The target is snapped to opacity 0 first so that its later fade-in starts
                    ' from transparent.
                    SetTargetSlideImageFading()
                    ' When a previous slide exists, the steps run in sequence: the active image
                    ' fades out for 0.5 s, then FadeOutAnimation_Completed fades the target in for
                    ' 0.5 s, so the whole change takes 1 s. On the first slide there is nothing to
                    ' fade out, so the target simply fades in.
                    If IsNothing(_slideShowViewerControl.ActiveSlideImage.Source) = False Then
                        SetActiveSlideImagePosition()
                        _slideShowViewerControl.ActiveSlideImage.Visibility = Visibility.Visible
                        FadeOutActiveSlideImageFadeInTargetImg(0.5)
                    Else
                        _slideShowViewerControl.TargetSlideImage.Visibility = Visibility.Visible
                        FadeInTargetSlideImage()
                    End If
                Case Enums.SlideTransitionEnumeration.CrossFade


                    ' The two 1 s fades overlap: the old slide goes from 1 to 0 while the new one
                    ' goes from 0 to 1. When the fade-in completes, FadeInAnimation_Completed puts
                    ' the new source under the active image.
                    If IsNothing(_slideShowViewerControl.ActiveSlideImage.Source) = False Then
                        SetActiveSlideImagePosition()
                        _slideShowViewerControl.ActiveSlideImage.Opacity = 1
                        Dim fadeOutActiveSlideImageAnim As New DoubleAnimation
                        fadeOutActiveSlideImageAnim.From = 1
                        fadeOutActiveSlideImageAnim.To = 0
                        fadeOutActiveSlideImageAnim.Duration = New Duration(TimeSpan.FromSeconds(1))
                        fadeOutActiveSlideImageAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction
                        _slideShowViewerControl.ActiveSlideImage.BeginAnimation(UIElement.OpacityProperty, fadeOutActiveSlideImageAnim)
                    End If
                    _slideShowViewerControl.TargetSlideImage.Visibility = Visibility.Visible
                    Dim fadeInTargetSlideImageAnim As New DoubleAnimation
                    fadeInTargetSlideImageAnim.From = 0
                    fadeInTargetSlideImageAnim.To = 1
                    fadeInTargetSlideImageAnim.Duration = New Duration(TimeSpan.FromSeconds(1))
                    fadeInTargetSlideImageAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction
                    'using -= to remove some event handler if exist any, this is becourse if two or more programs get registered to same event, the event is called for as many times as many handlers get registered.
                    RemoveHandler fadeInTargetSlideImageAnim.Completed, AddressOf FadeInAnimation_Completed
                    AddHandler fadeInTargetSlideImageAnim.Completed, AddressOf FadeInAnimation_Completed
                    _slideShowViewerControl.TargetSlideImage.BeginAnimation(UIElement.OpacityProperty, fadeInTargetSlideImageAnim)


                Case Enums.SlideTransitionEnumeration.FromLeft

                    ' The outgoing slide moves from X = 0 to X = +ActualWidth over 1 s. With a
                    ' width of 800 it ends at 800, fully outside the control.
                    If IsNothing(_slideShowViewerControl.ActiveSlideImage.Source) = False Then
                        _slideShowViewerControl.ActiveSlideImage.Visibility = Visibility.Visible
                        FadeInActiveSlide(0)
                        Dim slideActiveSlideImageFromLeftAnim As DoubleAnimation = New DoubleAnimation
                        slideActiveSlideImageFromLeftAnim.From = 0
                        slideActiveSlideImageFromLeftAnim.To = 0 + _slideShowViewerControl.MySlideShowViewerControl.ActualWidth
                        slideActiveSlideImageFromLeftAnim.Duration = New Duration(TimeSpan.FromSeconds(1))
                        slideActiveSlideImageFromLeftAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction
                        Dim activeSlideTransform As New TranslateTransform
                        activeSlideTransform.X = 0
                        activeSlideTransform.Y = 0
                        _slideShowViewerControl.ActiveSlideImage.RenderTransform = activeSlideTransform
                        activeSlideTransform.BeginAnimation(TranslateTransform.XProperty, slideActiveSlideImageFromLeftAnim)
                        ' The fade is delayed by 500 ms and lasts 0.5 s, so the outgoing image
                        ' becomes transparent just as its 1 s slide ends.
                        If _slideShowViewerControl.ActiveSlideImage.Opacity > 0 Then
                            FadeOutActiveSlideImage(0.5, 500)
                        End If
                    End If
                    SetTargetSlideImageFading()
                    _slideShowViewerControl.TargetSlideImage.Visibility = Visibility.Visible
                    Dim showTargetSlideImageFromLeftAnim As DoubleAnimation = New DoubleAnimation
                    showTargetSlideImageFromLeftAnim.From = 0
                    showTargetSlideImageFromLeftAnim.To = 1
                    ' Opacity of the incoming slide reaches 1 after 0.5 s, halfway through its 1 s
                    ' movement.
                    showTargetSlideImageFromLeftAnim.Duration = New Duration(TimeSpan.FromSeconds(0.5))
                    _slideShowViewerControl.TargetSlideImage.BeginAnimation(UIElement.OpacityProperty, showTargetSlideImageFromLeftAnim)

                    Dim targetSlideFromLeftAnim As DoubleAnimation = New DoubleAnimation
                    ' The incoming slide starts one control width to the left and ends at 0. With
                    ' a width of 800 it moves from -800 to 0, in step with the outgoing slide's 0
                    ' to 800.
                    targetSlideFromLeftAnim.From = -1 * _slideShowViewerControl.MySlideShowViewerControl.ActualWidth
                    targetSlideFromLeftAnim.To = 0
                    targetSlideFromLeftAnim.Duration = New Duration(TimeSpan.FromSeconds(1))
                    targetSlideFromLeftAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction
                    Dim TargetSlide_TranslateTransform As New TranslateTransform
                    TargetSlide_TranslateTransform.X = 0
                    TargetSlide_TranslateTransform.Y = 0
                    _slideShowViewerControl.TargetSlideImage.RenderTransform = TargetSlide_TranslateTransform
                    ' Removing event handler if it exists.
                    RemoveHandler targetSlideFromLeftAnim.Completed, AddressOf FromLeftAnimForTargetSlide_Completed
                    AddHandler targetSlideFromLeftAnim.Completed, AddressOf FromLeftAnimForTargetSlide_Completed
                    TargetSlide_TranslateTransform.BeginAnimation(TranslateTransform.XProperty, targetSlideFromLeftAnim)

                Case Enums.SlideTransitionEnumeration.FromRight

                    ' Mirror of the FromLeft branch: the outgoing slide moves from 0 to
                    ' -ActualWidth (0 to -800 for a width of 800), and the incoming one starts at
                    ' +ActualWidth.
                    If IsNothing(_slideShowViewerControl.ActiveSlideImage.Source) = False Then
                        _slideShowViewerControl.ActiveSlideImage.Visibility = Visibility.Visible
                        FadeInActiveSlide(0)
                        Dim slideActiveSlideImageFromRightAnim As DoubleAnimation = New DoubleAnimation
                        slideActiveSlideImageFromRightAnim.From = 0
                        slideActiveSlideImageFromRightAnim.To = 0 - _slideShowViewerControl.MySlideShowViewerControl.ActualWidth
                        slideActiveSlideImageFromRightAnim.Duration = New Duration(TimeSpan.FromSeconds(1))
                        slideActiveSlideImageFromRightAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction
                        Dim activeSlideTransform As New TranslateTransform
                        activeSlideTransform.X = 0
                        activeSlideTransform.Y = 0
                        _slideShowViewerControl.ActiveSlideImage.RenderTransform = activeSlideTransform
                        activeSlideTransform.BeginAnimation(TranslateTransform.XProperty, slideActiveSlideImageFromRightAnim)

                        '  _slideShowViewerControl.ActiveSlideImage.Opacity > 0 ensures that its called for only first time the slide image comes, else rest of the time 0 value does not generate flickring of image
                        If _slideShowViewerControl.ActiveSlideImage.Opacity > 0 Then
                            FadeOutActiveSlideImage(0.5, 500)
                        End If
                    End If
                    SetTargetSlideImageFading()
                    _slideShowViewerControl.TargetSlideImage.Visibility = Visibility.Visible
                    Dim showTargetSlideImageFromRightAnim As DoubleAnimation = New DoubleAnimation
                    showTargetSlideImageFromRightAnim.From = 0
                    showTargetSlideImageFromRightAnim.To = 1
                    showTargetSlideImageFromRightAnim.Duration = New Duration(TimeSpan.FromSeconds(0.5))
                    _slideShowViewerControl.TargetSlideImage.BeginAnimation(UIElement.OpacityProperty, showTargetSlideImageFromRightAnim)

                    Dim targetSlideFromRightAnim As DoubleAnimation = New DoubleAnimation
                    targetSlideFromRightAnim.From = 1 * _slideShowViewerControl.MySlideShowViewerControl.ActualWidth
                    targetSlideFromRightAnim.To = 0
                    targetSlideFromRightAnim.Duration = New Duration(TimeSpan.FromSeconds(1))
                    targetSlideFromRightAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction
                    Dim TargetSlide_TranslateTransform As New TranslateTransform
                    TargetSlide_TranslateTransform.X = 0
                    TargetSlide_TranslateTransform.Y = 0
                    _slideShowViewerControl.TargetSlideImage.RenderTransform = TargetSlide_TranslateTransform
                    ' Removing event handler if it exists.
                    RemoveHandler targetSlideFromRightAnim.Completed, AddressOf FromRightAnimForTargetSlide_Completed
                    AddHandler targetSlideFromRightAnim.Completed, AddressOf FromRightAnimForTargetSlide_Completed
                    TargetSlide_TranslateTransform.BeginAnimation(TranslateTransform.XProperty, targetSlideFromRightAnim)
            End Select

        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.Showslide()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the incoming slide has arrived. The active image takes over the new source but
    ''' stays hidden, and its opacity is reset to 1 so the next transition finds it fully opaque
    ''' once it is made visible.
    ''' </summary>
    Private Sub FromLeftAnimForTargetSlide_Completed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            _slideShowViewerControl.ActiveSlideImage.Source = _slideShowViewerControl.TargetSlideImage.Source
            _slideShowViewerControl.ActiveSlideImage.Visibility = Visibility.Hidden
            FadeInActiveSlide(0)
            Me.IsLoaded = True
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.fromLeftAnimForTargetSlide_Completed()", ex)
        End Try
    End Sub
    Private Sub FromRightAnimForTargetSlide_Completed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            _slideShowViewerControl.ActiveSlideImage.Source = _slideShowViewerControl.TargetSlideImage.Source
            _slideShowViewerControl.ActiveSlideImage.Visibility = Visibility.Hidden
            FadeInActiveSlide(0)
            Me.IsLoaded = True
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.fromRightAnimForTargetSlide_Completed()", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Second half of the Fade transition: it is reached only after the active image has faded out,
    ''' and it starts the target's fade-in.
    ''' </summary>
    Private Sub FadeOutAnimation_Completed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            FadeInTargetSlideImage()
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.fadeOutAnimation_Completed()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The active image is left visible with the same source as the target, so the next ShowSlide
    ''' can animate it out as the previous slide.
    ''' </summary>
    Private Sub FadeInAnimation_Completed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            _slideShowViewerControl.ActiveSlideImage.Visibility = Visibility.Visible
            _slideShowViewerControl.ActiveSlideImage.Source = _slideShowViewerControl.TargetSlideImage.Source
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.fadeInAnimation_Completed()", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Replaces whatever transform an earlier slide animation left behind, such as one held at X =
    ''' +width. The zero-length animation also pins X at 0, so the active image is back at its home
    ''' position.
    ''' </summary>
    Private Sub SetActiveSlideImagePosition()
        Try
            Dim moveActiveSlideImageToStartPointAnim As DoubleAnimation = New DoubleAnimation
            moveActiveSlideImageToStartPointAnim.To = 0
            moveActiveSlideImageToStartPointAnim.Duration = New Duration(TimeSpan.FromSeconds(0))
            Dim activeSlideTransform As New TranslateTransform
            activeSlideTransform.X = 0
            activeSlideTransform.Y = 0
            _slideShowViewerControl.ActiveSlideImage.RenderTransform = activeSlideTransform
            activeSlideTransform.BeginAnimation(TranslateTransform.XProperty, moveActiveSlideImageToStartPointAnim)
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.SetActiveSlideImagePosition()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' A zero-length animation from 1 to 0 holds the target's opacity at 0 until a later
    ''' BeginAnimation on the same property replaces it.
    ''' </summary>
    Private Sub SetTargetSlideImageFading()
        Try
            Dim fadeOutTargetSlideImageAnim As New DoubleAnimation
            fadeOutTargetSlideImageAnim.From = 1
            fadeOutTargetSlideImageAnim.To = 0
            fadeOutTargetSlideImageAnim.Duration = New Duration(TimeSpan.FromSeconds(0))
            _slideShowViewerControl.TargetSlideImage.BeginAnimation(UIElement.OpacityProperty, fadeOutTargetSlideImageAnim)
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.SetTargetSlideImageFading()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Used by the Fade transition. The Completed handler chains the fade-in of the target, so the
    ''' fade-in never starts before the fade-out has ended.
    ''' </summary>
    Private Sub FadeOutActiveSlideImageFadeInTargetImg(ByVal durationSec As Double)
        Try
            Dim fadeOutActiveSlideImageAnim As New DoubleAnimation
            fadeOutActiveSlideImageAnim.From = 1
            fadeOutActiveSlideImageAnim.To = 0
            fadeOutActiveSlideImageAnim.Duration = New Duration(TimeSpan.FromSeconds(durationSec))
            fadeOutActiveSlideImageAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction
            ' Removing event handler if it exists.
            ' :- basically do this job of removing and adding event handler if same event have same program execuite many time on that event if event is not un-wired from one object when associated event is not removed. This call back stack gets execuite many time if the same program is attached many time.
            RemoveHandler fadeOutActiveSlideImageAnim.Completed, AddressOf FadeOutAnimation_Completed
            AddHandler fadeOutActiveSlideImageAnim.Completed, AddressOf FadeOutAnimation_Completed
            _slideShowViewerControl.ActiveSlideImage.BeginAnimation(UIElement.OpacityProperty, fadeOutActiveSlideImageAnim)
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.FadeOutActiveSlideImageFadeInTargetImg()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' begTimeMilliSec delays the start. Called as (0.5, 500), the fade runs from 500 ms to 1000
    ''' ms, which lines it up with the end of a 1 s slide.
    ''' </summary>
    Private Sub FadeOutActiveSlideImage(ByVal durationSec As Double, Optional ByVal begTimeMilliSec As Double = 0)
        Try
            Dim fadeOutActiveSlideImageAnim As New DoubleAnimation
            ' TimeSpan(days, hours, minutes, seconds, milliseconds); CInt rounds a fractional
            ' millisecond value to the nearest whole number.
            fadeOutActiveSlideImageAnim.BeginTime = New TimeSpan(0, 0, 0, 0, CInt(begTimeMilliSec))
            fadeOutActiveSlideImageAnim.From = 1
            fadeOutActiveSlideImageAnim.To = 0
            fadeOutActiveSlideImageAnim.Duration = New Duration(TimeSpan.FromSeconds(durationSec))
            fadeOutActiveSlideImageAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction
            _slideShowViewerControl.ActiveSlideImage.BeginAnimation(UIElement.OpacityProperty, fadeOutActiveSlideImageAnim)
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.FadeOutActiveSlideImage()", ex)
        End Try
    End Sub

    Private Sub FadeOutTargetSlideImage(ByVal durationInSeconds As Double)
        Try
            Dim fadeOutAnim As New DoubleAnimation
            fadeOutAnim.From = 1
            fadeOutAnim.To = 0
            fadeOutAnim.Duration = New Duration(TimeSpan.FromSeconds(durationInSeconds))
            fadeOutAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction
            RemoveHandler fadeOutAnim.Completed, AddressOf FadeOutAnimation_Completed
            AddHandler fadeOutAnim.Completed, AddressOf FadeOutAnimation_Completed
            _slideShowViewerControl.ActiveSlideImage.BeginAnimation(UIElement.OpacityProperty, fadeOutAnim)
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.FadeOutTargetSlideImage()", ex)
        End Try
    End Sub

    Private Sub FadeInTargetSlideImage()
        Try
            _slideShowViewerControl.TargetSlideImage.Visibility = Visibility.Visible
            Dim fadeInTargetSlideImageAnim As New DoubleAnimation
            fadeInTargetSlideImageAnim.From = 0
            fadeInTargetSlideImageAnim.To = 1
            fadeInTargetSlideImageAnim.Duration = New Duration(TimeSpan.FromSeconds(0.5))
            fadeInTargetSlideImageAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction
            ' Removing event handler if it exists.
            RemoveHandler fadeInTargetSlideImageAnim.Completed, AddressOf FadeInAnimation_Completed
            AddHandler fadeInTargetSlideImageAnim.Completed, AddressOf FadeInAnimation_Completed
            _slideShowViewerControl.TargetSlideImage.BeginAnimation(UIElement.OpacityProperty, fadeInTargetSlideImageAnim)
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.FadeInTargetSlideImage()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fades the active image from 1 to 0 over 1 s. The completion handler then drops its source.
    ''' </summary>
    Private Sub HideActiveSlideImage()
        Try
            Dim FadeOutActiveSlideImageAnim As New DoubleAnimation
            FadeOutActiveSlideImageAnim.From = 1
            FadeOutActiveSlideImageAnim.To = 0
            FadeOutActiveSlideImageAnim.Duration = New Duration(TimeSpan.FromSeconds(1))
            FadeOutActiveSlideImageAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction
            'Removing event handler if it exists.
            RemoveHandler FadeOutActiveSlideImageAnim.Completed, AddressOf HideActiveSlideImage_Completed
            AddHandler FadeOutActiveSlideImageAnim.Completed, AddressOf HideActiveSlideImage_Completed
            _slideShowViewerControl.ActiveSlideImage.BeginAnimation(UIElement.OpacityProperty, FadeOutActiveSlideImageAnim)
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.HideActiveSlideImage()", ex)
        End Try
    End Sub

    Private Sub HideActiveSlideImage_Completed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            'to release memory occupied by picture
            _slideShowViewerControl.ActiveSlideImage.Source = Nothing
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.HideActiveSlideImage_Completed()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the active image from X = 0 to X = +ActualWidth over 1 s, with the delayed 0.5 s fade
    ''' running on top. When the movement ends, the source is cleared.
    ''' </summary>
    Private Sub HideActiveSlideImageFromLeft()
        Try
            SetActiveSlideImagePosition()
            Dim moveActiveSlideImageGoingToLeftAnim As DoubleAnimation = New DoubleAnimation
            moveActiveSlideImageGoingToLeftAnim.From = 0
            moveActiveSlideImageGoingToLeftAnim.To = 1 * _slideShowViewerControl.MySlideShowViewerControl.ActualWidth
            moveActiveSlideImageGoingToLeftAnim.Duration = New Duration(TimeSpan.FromSeconds(1))
            moveActiveSlideImageGoingToLeftAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction()
            Dim activeSlideTransform As New TranslateTransform
            activeSlideTransform.X = 0
            activeSlideTransform.Y = 0
            _slideShowViewerControl.ActiveSlideImage.RenderTransform = activeSlideTransform
            ' Removing event handler if it exists.
            RemoveHandler moveActiveSlideImageGoingToLeftAnim.Completed, AddressOf HideActiveSlideImageFromLeft_Completed
            AddHandler moveActiveSlideImageGoingToLeftAnim.Completed, AddressOf HideActiveSlideImageFromLeft_Completed
            activeSlideTransform.BeginAnimation(TranslateTransform.XProperty, moveActiveSlideImageGoingToLeftAnim)
            FadeOutActiveSlideImage(0.5, 500)
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.HideActiveSlideImageFromLeft()", ex)
        End Try
    End Sub

    Private Sub HideActiveSlideImageFromLeft_Completed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            'to release memory occupied by picture
            _slideShowViewerControl.ActiveSlideImage.Source = Nothing
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.HideActiveSlideImageFromLeft_Completed()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the active image from X = 0 to X = -ActualWidth over 1 s, with the same delayed fade.
    ''' For a width of 1024 it ends at -1024 before its source is cleared.
    ''' </summary>
    Private Sub HideActiveSlideImageFromRight()
        Try
            Dim moveActiveSlideImageGoingToRightAnim As DoubleAnimation = New DoubleAnimation
            moveActiveSlideImageGoingToRightAnim.From = 0
            moveActiveSlideImageGoingToRightAnim.To = -1 * _slideShowViewerControl.MySlideShowViewerControl.ActualWidth
            moveActiveSlideImageGoingToRightAnim.Duration = New Duration(TimeSpan.FromSeconds(1))
            moveActiveSlideImageGoingToRightAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction
            Dim activeSlideTransform As New TranslateTransform
            activeSlideTransform.X = 0
            activeSlideTransform.Y = 0
            _slideShowViewerControl.ActiveSlideImage.RenderTransform = activeSlideTransform
            'Removing event handler if it exists.
            RemoveHandler moveActiveSlideImageGoingToRightAnim.Completed, AddressOf HideActiveSlideImageFromRight_Completed
            AddHandler moveActiveSlideImageGoingToRightAnim.Completed, AddressOf HideActiveSlideImageFromRight_Completed
            activeSlideTransform.BeginAnimation(TranslateTransform.XProperty, moveActiveSlideImageGoingToRightAnim)
            FadeOutActiveSlideImage(0.5, 500)
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.HideActiveSlideImageFromRight()", ex)
        End Try
    End Sub

    Private Sub HideActiveSlideImageFromRight_Completed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            'to release memmory occuppied by this picture
            _slideShowViewerControl.ActiveSlideImage.Source = Nothing
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.HideActiveSlideImageFromRight_Completed()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Every call in this class passes 0, which snaps the active image's opacity to 1 and holds it
    ''' there. No easing is set.
    ''' </summary>
    Private Sub FadeInActiveSlide(ByVal durationSec As Double)
        Try
            Dim fadeInActiveSlideImageAnim As New DoubleAnimation
            fadeInActiveSlideImageAnim.From = 0
            fadeInActiveSlideImageAnim.To = 1
            fadeInActiveSlideImageAnim.Duration = New Duration(TimeSpan.FromSeconds(durationSec))
            _slideShowViewerControl.ActiveSlideImage.BeginAnimation(UIElement.OpacityProperty, fadeInActiveSlideImageAnim)
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.fadeInActiveSlide()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Decodes a local file into a frozen bitmap and hands it to ShowSlide. A path that does not
    ''' exist is replaced by the not-available image.
    ''' </summary>
    Private Sub SetBitMapImage(ByVal targetSlideImagePath As String)
        Try
            'use for caching so as to improve performance
            Dim myBitMapImage As New BitmapImage
            ' if file not exits set imagepath to invalid slide image , invalidimagepath must contain not found png image
            If File.Exists(targetSlideImagePath) = False Then
                targetSlideImagePath = _inValidImagePath
            End If
            ' FileMode.Open throws if even the substituted image file is missing; the exception
            ' goes to HandleException and no slide is shown.
            Using fileStream = New FileStream(targetSlideImagePath, FileMode.Open, FileAccess.Read)
                myBitMapImage.BeginInit()
                ' OnLoad decodes all pixels during EndInit, which is what lets the Using block
                ' close the stream straight afterwards.
                myBitMapImage.CacheOption = Imaging.BitmapCacheOption.OnLoad
                myBitMapImage.StreamSource = fileStream
                myBitMapImage.EndInit()
                ' Freezing makes the bitmap read-only, and it can then be used from threads other
                ' than the one that created it.
                myBitMapImage.Freeze()
            End Using
            ShowSlide(myBitMapImage)
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.SetBitMapImage()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the caller's thread. It records the URL, clears the loaded flag so the completion
    ''' handlers will act again, and defers the actual work to the dispatcher.
    ''' </summary>
    Private Sub SetBitMapImageInCaseOfURL(ByRef targetSlideImagePath As String)
        Try
            _targetSlideImagePath = targetSlideImagePath
            _isImageLoadedFlag = False
            ' Only on the first URL request of this instance: works out the temp folder and
            ' empties it. If a file there cannot be deleted, the exception skips the dispatch
            ' below and goes to HandleException.
            If isStart Then
                isStart = False
                GeneratedDestinationImagePath()
                DeleteAllImagesFromTempDir(ImageDirectoryPath)
            End If
            ' Background priority runs the download once pending higher-priority dispatcher work
            ' has been processed, on the dispatcher of the thread that called Show.
            Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, New Action(AddressOf ProcessImageDownloadAsync))
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.SetbitMapImageInCaseOfURL()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on its own background thread. Each attempt waits the timeout, stops if another path has
    ''' already shown an image, and otherwise re-runs the download on the control's UI dispatcher.
    ''' For example, with Retries = 2 and Timeout = 1 there are at most two one-second waits and two
    ''' re-runs.
    ''' </summary>
    Private Sub WaitNRetryImageDownload()
        Try
            For attempt As Integer = 1 To Me.SlideImageWebRequestRetries
                Threading.Thread.Sleep(_slideImageWebRequestTimeout * 1000)
                If _isImageLoadedFlag Then
                    Return
                End If
                ' Dispatcher.Invoke marshals the call onto the UI thread, where the bitmap and
                ' image elements live, and blocks this thread until it returns.
                Me._slideShowViewerControl.Dispatcher.Invoke(New DownloadImage(AddressOf ProcessImageDownloadAsync))
            Next
            If _isImageLoadedFlag = False Then
                ' The flag is set before the fallback so that a late DownloadCompleted or
                ' DownloadFailed event skips displaying.
                _isImageLoadedFlag = True
                ' Shows the fallback through the UpdateUI delegate, passing the path as the single
                ' argument to SetBitMapImage on the UI thread.
                Me._slideShowViewerControl.Dispatcher.Invoke(New UpdateUI(AddressOf SetBitMapImage), DefaultSlideImagePath)
            End If
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.WaitNRetryImageDownload()", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Resets the per-download state, ensures that the temp folder exists and returns the cache
    ''' file path for the current URL. On an exception it returns String.Empty.
    ''' </summary>
    Private Function GeneratedDestinationImagePath() As String
        Dim Path As String = String.Empty
        Try
            DestinationImagePath = String.Empty
            FilePath = String.Empty
            ContentLength = 0
            Dim FinalPath As String = CloudVotePathsLocator.PathsLocator.GetFolderPath(CloudVotePathsLocator.PathsLocator.LocationNames.UserProfile)
            Dim tempImageFolder As String = "Temp\tempImages"
            ImageDirectoryPath = System.IO.Path.Combine(FinalPath, tempImageFolder)
            Directory.CreateDirectory(ImageDirectoryPath)
            Dim imageName As String = _targetSlideImagePath.Substring(_targetSlideImagePath.LastIndexOf("/") + 1)
            Dim imageFormat As String = imageName.Substring(imageName.LastIndexOf(".") + 1)
            ' The cache file is named "<hash>.<extension>". String.GetHashCode is not guaranteed
            ' to be the same across processes, so together with the wipe on first use this cache
            ' serves repeat URLs within one run.
            Dim hashID As Int32 = _targetSlideImagePath.GetHashCode()
            DestinationImagePath = String.Format("{0}\{1}.{2}", ImageDirectoryPath, hashID, imageFormat)
            'We should store it in the temp folder.
            Path = System.IO.Path.Combine(FinalPath, DestinationImagePath)
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.DestinationImagePath()", ex)
        End Try
        Return Path
    End Function
    ''' <summary>
    ''' Returns quietly for an empty or missing folder. Only files at the top level are deleted;
    ''' subfolders are left in place.
    ''' </summary>
    Private Sub DeleteAllImagesFromTempDir(ByVal dirPath As String)
        If String.IsNullOrEmpty(dirPath) OrElse Not Directory.Exists(dirPath) Then
            Exit Sub
        End If
        For Each imgFile In IO.Directory.GetFiles(dirPath)
            File.Delete(imgFile)
        Next
    End Sub
    ''' <summary>
    ''' this is evnet handler to b called when controll finish bitMap image downld suceesfully
    ''' </summary>
    ''' <param name="sender">object on which event has been raised</param>
    ''' <param name="e">other parameters to send event information</param>
    ''' <remarks></remarks>
    Private Sub MyBitMapImage_DownloadCompleted(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If _isImageLoadedFlag = False Then
                'set it to true first and then call funtion, this is becourse call to showslid works in background thread so flag mey set to false after showslide call in this callback still showslide finction does nt have completed its job.(race condition)
                _isImageLoadedFlag = True
                ShowSlide(CType(sender, BitmapImage))
            End If
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.MyBitMapImage_DownloadCompleted()", ex)
        End Try

    End Sub
    ''' <summary>
    ''' this is evnet handler to b called when controll fail t finish bitMap image downloaded
    ''' </summary>
    ''' <param name="sender">object on which event has been raised</param>
    ''' <param name="e">other parameters to send event information</param>
    ''' <remarks></remarks>
    Private Sub MyBitMapImage_DownloadFailed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If _isImageLoadedFlag = False Then
                _isImageLoadedFlag = True
                SetBitMapImage(DefaultSlideImagePath)
            End If
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.MyBitMapImage_DownloadFailed()", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Runs on the UI dispatcher. It builds a fresh bitmap for the current URL, downloads the file
    ''' unless a cached copy exists, and then either shows the slide at once or hands over to the
    ''' retry thread.
    ''' </summary>
    Public Async Sub ProcessImageDownloadAsync()
        Try
            'To free image fom memory if it is the old one
            If _tempMyBitMapImage IsNot Nothing Then
                RemoveHandler _tempMyBitMapImage.DownloadCompleted, AddressOf MyBitMapImage_DownloadCompleted
                RemoveHandler _tempMyBitMapImage.DownloadFailed, AddressOf MyBitMapImage_DownloadFailed
            End If

            _tempMyBitMapImage = New BitmapImage()
            FilePath = GeneratedDestinationImagePath()
            IsDownloadingProcessed = False
            ' Checking If file already exists. 
            If Not File.Exists(FilePath) Then
                GetImageDownloadStatusTask = DownloadImageAsync()
                ' Control returns to the dispatcher here until the download finishes. When the
                ' task yields False (a web error or another exception), nothing further happens in
                ' this method.
                IsDownloadingProcessed = Await GetImageDownloadStatusTask
            Else
                IsDownloadingProcessed = True
                Dim fileInfo As New FileInfo(FilePath)
                ContentLength = fileInfo.Length
            End If


            'Removing  the Completed and Failed event to avoid multiple triggering.
            RemoveHandler _tempMyBitMapImage.DownloadCompleted, AddressOf MyBitMapImage_DownloadCompleted
            'Adding the Completed and Failed event to remove the temp image from memory after the image is actually downloaded and set.
            AddHandler _tempMyBitMapImage.DownloadCompleted, AddressOf MyBitMapImage_DownloadCompleted
            RemoveHandler _tempMyBitMapImage.DownloadFailed, AddressOf MyBitMapImage_DownloadFailed
            AddHandler _tempMyBitMapImage.DownloadFailed, AddressOf MyBitMapImage_DownloadFailed
            If IsDownloadingProcessed Then
                _tempMyBitMapImage.BeginInit()
                ' FilePath is a local file path at this point, either the download target or
                ' DefaultSlideImagePath, and OnLoad decodes it during EndInit.
                _tempMyBitMapImage.UriSource = New Uri(FilePath)
                _tempMyBitMapImage.CacheOption = BitmapCacheOption.OnLoad
                _tempMyBitMapImage.EndInit()

                'The intension of Checking IsDownloading is for debugging, as downloadImageAsynch used to throw exception cocurrency with
                'DownloadImageAsync throwing exceptions randomly in case of long videos of 30 seconds in older code.
                If ContentLength > 0 AndAlso Not _tempMyBitMapImage.IsDownloading Then
                    _isImageLoadedFlag = True
                    ShowSlide(_tempMyBitMapImage)
                Else
                    ' The retry loop sleeps, so it runs on a separate background thread to keep
                    ' the UI thread free. IsBackground lets the process exit without waiting for
                    ' it.
                    Dim newThread As New System.Threading.Thread(AddressOf WaitNRetryImageDownload)
                    newThread.IsBackground = True
                    newThread.Start()
                End If
            End If
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.ProcessImageDownloadAsync()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' True until the first URL is shown; it gates the one-time clearing of the temp image folder.
    ''' </summary>
    Private isStart As Boolean = True
    ''' <summary>
    ''' Delegate types used with Dispatcher.Invoke in WaitNRetryImageDownload to run the download
    ''' and the fallback image on the UI thread.
    ''' </summary>
    Public Delegate Sub DownloadImage()
    Public Delegate Sub UpdateUI(imagePath As String)
    ''' <summary>
    ''' Downloads _targetSlideImagePath into DestinationImagePath and returns True once the file was
    ''' written and the headers were checked. It returns False on any exception.
    ''' </summary>
    Public Async Function DownloadImageAsync() As Task(Of Boolean)
        Dim IsCompleted As Boolean = False
        Try
            Dim _client As New WebClient
            Await _client.DownloadFileTaskAsync(New Uri(_targetSlideImagePath), DestinationImagePath)

            ' With no Content-Length header, the downloaded file is deleted and FilePath is
            ' pointed at the default image. ContentLength keeps the 0 set by
            ' GeneratedDestinationImagePath.
            If Not IsNothing(_client.ResponseHeaders("Content-Length")) Then
                ' Long.Parse throws on a malformed header value; the general Catch then reports it
                ' and the method returns False.
                ContentLength = Long.Parse(_client.ResponseHeaders("Content-Length").ToString())
            Else
                System.IO.File.Delete(FilePath)
                FilePath = DefaultSlideImagePath
            End If
            IsCompleted = True
            _client.Dispose()
        Catch ex As WebException
            ' A web error (for example, an unreachable host or an error status) shows the default
            ' slide directly from here, and the method returns False, so the caller builds no
            ' bitmap.
            SetBitMapImage(DefaultSlideImagePath)
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Slide.DownloadImageAsync()", ex)
        End Try
        Return IsCompleted
    End Function

End Class
