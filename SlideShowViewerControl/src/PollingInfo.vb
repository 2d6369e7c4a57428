' Manages a message banner (the owner's PollingInfoView) on a SlideShowViewerControl: it keeps the
' banner's look and placement settings, slides or fades it in and out, and also sets a countdown
' text and a colour-flash response indicator on the same control. Setters check their ranges, copy
' style values into the owner's model and raise change notifications. Show sizes the banner from
' Height, aligns it by Location, installs a zero-offset transform and then runs the entry
' animation for Transition. Hide runs the matching exit animation and records the transform it
' used, so the completion handler collapses the banner only if no later Show has replaced that
' transform. The display methods and the range-checked setters pass exceptions to the owner's
' HandleException instead of throwing.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Controls

''' <summary>
''' Holds banner settings for one owning control and performs its animations by reaching directly
''' into that control's named elements and model.
''' </summary>
Public Class PollingInfo
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Owning control, set once in the constructor; every setter and display method reads it, so it
    ''' must be assigned before any of them runs.
    ''' </summary>
    Private _slideShowViewerControl As SlideShowViewerControl = Nothing
    ' The banner transform in place when the latest hide animation started.
    Private _hidingTransform As Transform = Nothing

    ''' <summary>
    ''' Only reads the argument and stores the reference; the constructor never assigns to the ByRef
    ''' parameter.
    ''' </summary>
    Public Sub New(ByRef slideViewer As SlideShowViewerControl)
        _slideShowViewerControl = slideViewer
    End Sub

    ''' <summary>
    ''' Raised by this object for BackgroundOpacity, BackgroundColor, ForegroundColor and
    ''' FontFamily; Transition, Height and Location notify only the owning control.
    ''' </summary>
    Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Sub NotifyPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Chooses the entry and exit animation in Show and Hide; it defaults to a slide from above.
    ''' </summary>
    Private _messageTransition As Enums.MessageTransitionEnumeration = Enums.MessageTransitionEnumeration.FromTop

    Public Property Transition As Enums.MessageTransitionEnumeration
        Get
            Return _messageTransition
        End Get
        Set(ByVal value As Enums.MessageTransitionEnumeration)
            _messageTransition = value
            _slideShowViewerControl.NotifyPropertyChanged("Transition")
        End Set
    End Property

    ''' <summary>
    ''' Fraction of the owner's ActualHeight used as the banner height, kept within 0 to 1; the
    ''' default 0.15 on an 800-pixel control gives a 120-pixel banner.
    ''' </summary>
    Private _messageHeight As Double = 0.15

    Public Property Height As Double
        Get
            Return _messageHeight
        End Get
        Set(ByVal value As Double)
            ' An out-of-range value is thrown and caught right away, so, for example, 1.5 reaches
            ' HandleException while the old height stays and no notification is sent.
            Try
                If value <= 1.0 AndAlso value >= 0.0 Then
                    _messageHeight = value
                    _slideShowViewerControl.NotifyPropertyChanged("Height")
                Else
                    Throw New Exception()
                End If
            Catch ex As Exception
                _slideShowViewerControl.HandleException("SlideShowViewerControl.PollingInfo.Height()", ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Picks vertical alignment in Show and the start or end offsets of the slide animations; Top
    ''' is the default.
    ''' </summary>
    Private _messageLocation As Enums.MessageLocationEnumeration = Enums.MessageLocationEnumeration.Top

    Public Property Location As Enums.MessageLocationEnumeration
        Get
            Return _messageLocation
        End Get
        Set(ByVal value As Enums.MessageLocationEnumeration)
            _messageLocation = value
            _slideShowViewerControl.NotifyPropertyChanged("Location")
        End Set
    End Property

    ''' <summary>
    ''' Banner background opacity, kept within 0 to 1 and mirrored into the owner's model.
    ''' </summary>
    Private _messageBackgroundOpacity As Double = 0.6

    Public Property BackgroundOpacity As Double
        Get
            Return _messageBackgroundOpacity
        End Get
        Set(ByVal value As Double)
            ' Same range check as Height: a value such as -0.2 leaves the stored opacity and the
            ' model unchanged and reaches HandleException.
            Try
                If value <= 1.0 AndAlso value >= 0.0 Then
                    _messageBackgroundOpacity = value
                    ' The model gets the value before either notification fires, so listeners that
                    ' react by reading the model see the new opacity.
                    _slideShowViewerControl._slideShowViewerModel.PollingInfoBackgroundOpacity = _messageBackgroundOpacity
                    NotifyPropertyChanged("BackgroundOpacity")
                    _slideShowViewerControl.NotifyPropertyChanged("BackgroundOpacity")
                Else
                    Throw New Exception()
                End If
            Catch ex As Exception
                _slideShowViewerControl.HandleException("SlideShowViewerControl.PollingInfo.BackgroundOpacity()", ex)
            End Try
        End Set
    End Property

    Private _messageBackgroundColor As Color = Colors.Black

    Public Property BackgroundColor As Color
        Get
            Return _messageBackgroundColor
        End Get
        Set(ByVal value As Color)
            ' Any Color is accepted; no check is made.
            _messageBackgroundColor = value
            _slideShowViewerControl._slideShowViewerModel.PollingInfoBackgroundColor = _messageBackgroundColor
            NotifyPropertyChanged("BackgroundColor")
            _slideShowViewerControl.NotifyPropertyChanged("BackgroundColor")
        End Set
    End Property

    Private _messageForegroundColor As Color = Colors.Gold

    Public Property ForegroundColor As Color
        Get
            Return _messageForegroundColor
        End Get
        Set(ByVal value As Color)
            _messageForegroundColor = value
            ' The model stores a brush rather than the Color, so each set creates a new
            ' SolidColorBrush from the stored colour.
            _slideShowViewerControl._slideShowViewerModel.PollingInfoForegroundColor = New System.Windows.Media.SolidColorBrush(_messageForegroundColor)
            NotifyPropertyChanged("ForegroundColor")
            _slideShowViewerControl.NotifyPropertyChanged("ForegroundColor")
        End Set
    End Property

    ''' <summary>
    ''' Default banner font, passed to the model only when the property is set.
    ''' </summary>
    Private _messageFontFamily As FontFamily = New FontFamily("Segoe UI Semilight")

    Public Property FontFamily As FontFamily
        Get
            Return _messageFontFamily
        End Get
        Set(ByVal value As FontFamily)
            _messageFontFamily = value
            _slideShowViewerControl._slideShowViewerModel.PollingInfoFontFamily = _messageFontFamily
            NotifyPropertyChanged("FontFamily")
            _slideShowViewerControl.NotifyPropertyChanged("FontFamily")
        End Set
    End Property


    ''' <summary>
    ''' Flashes the response indicator: it sets its text, paints it with FromColor, makes it visible
    ''' and animates the brush colour to ToColor over half a second. Nothing in this method hides
    ''' the indicator again.
    ''' </summary>
    Public Sub ShowResponseIndicator(FromColor As Color, ToColor As Color, TextValue As String)
        Try
            _slideShowViewerControl.tbResponseIndicatorText.Text = TextValue
            ' A new brush is made on every call so the animation starts from FromColor; a brush
            ' created in code is not frozen, so BeginAnimation can run on its ColorProperty.
            _slideShowViewerControl.ResponsiveIndicator.Background = New SolidColorBrush(FromColor)
            _slideShowViewerControl.ResponsiveIndicator.Visibility = Visibility.Visible
            Dim OpacityTransition As ColorAnimation = New ColorAnimation()
            OpacityTransition.From = FromColor
            OpacityTransition.To = ToColor
            OpacityTransition.Duration = New Duration(TimeSpan.FromSeconds(0.5))
            OpacityTransition.EasingFunction = _slideShowViewerControl.GetEasingFunction()
            _slideShowViewerControl.ResponsiveIndicator.Background.BeginAnimation(SolidColorBrush.ColorProperty, OpacityTransition)
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.PollingInfo.ShowResponseIndicator()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the integer as plain text and shows the countdown element; it does no timing, so
    ''' callers must call it for every tick.
    ''' </summary>
    Public Sub ShowCountdown(CountdownValue As Integer)
        Try
            _slideShowViewerControl.tbCountDown.Text = CountdownValue.ToString()
            _slideShowViewerControl.tbCountDown.Visibility = Visibility.Visible
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.PollingInfo.ShowCountdown()", ex)
        End Try
    End Sub

    Public Sub HideCountdown()
        Try
            ' Hidden rather than Collapsed, so the countdown keeps its layout space while
            ' invisible.
            _slideShowViewerControl.tbCountDown.Visibility = Visibility.Hidden
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.PollingInfo.HideCountdown()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the text, sizes and aligns the banner, resets its offset and opacity state, then runs
    ''' the entry animation for the current Transition. Calling it during a running Hide cancels
    ''' that hide's collapse, because the transform is replaced.
    ''' </summary>
    Public Sub Show(targetMessage As String)
        Try
            _slideShowViewerControl.tbMessage.Text = targetMessage
            ' Multiplying by 100 and then dividing by 100 leaves Height unchanged, so a 600-pixel
            ' control with Height 0.15 gives a 90-pixel banner.
            _slideShowViewerControl.PollingInfoView.Height = _slideShowViewerControl.MySlideShowViewerControl.ActualHeight * (Height * 100) / 100
            _slideShowViewerControl.PollingInfoView.Visibility = Visibility.Visible
            ' Any Location other than Top or Bottom centres the banner vertically.
            If Location = Enums.MessageLocationEnumeration.Top Then
                _slideShowViewerControl.PollingInfoView.VerticalAlignment = VerticalAlignment.Top
            ElseIf Location = Enums.MessageLocationEnumeration.Bottom Then
                _slideShowViewerControl.PollingInfoView.VerticalAlignment = VerticalAlignment.Bottom
            Else
                _slideShowViewerControl.PollingInfoView.VerticalAlignment = VerticalAlignment.Center
            End If
            ' Installs a fresh zero-offset transform; this clears any offset left by an earlier
            ' slide and makes a pending hide completion find a different transform and skip the
            ' collapse.
            SetMessageLocation()
            Select Case Transition
                Case Enums.MessageTransitionEnumeration.None
                    _slideShowViewerControl.PollingInfoView.Visibility = Visibility.Visible
                    ' Without this, an opacity held at 0 by an earlier fade-out would keep the
                    ' banner invisible even though it is Visible.
                    SetMessageFading()
                Case Enums.MessageTransitionEnumeration.Fade
                    ' Only opacity is animated here, over one second; the zero-offset transform
                    ' set just above stays in place.
                    Dim OpacityTransition As DoubleAnimation = New DoubleAnimation()
                    OpacityTransition.From = 0
                    OpacityTransition.To = 1
                    OpacityTransition.Duration = New Duration(TimeSpan.FromSeconds(1))
                    OpacityTransition.EasingFunction = _slideShowViewerControl.GetEasingFunction()
                    _slideShowViewerControl.PollingInfoView.BeginAnimation(UIElement.OpacityProperty, OpacityTransition)
                Case Enums.MessageTransitionEnumeration.FromTop
                    ' Opacity fades in over 0.5 s while the slide takes 1 s, so the banner is
                    ' fully opaque halfway through its travel.
                    Dim OpacityTransition As DoubleAnimation = New DoubleAnimation()
                    OpacityTransition.From = 0
                    OpacityTransition.To = 1
                    OpacityTransition.Duration = New Duration(TimeSpan.FromSeconds(0.5))
                    _slideShowViewerControl.PollingInfoView.BeginAnimation(UIElement.OpacityProperty, OpacityTransition)

                    ' No To value is set, so the slide ends at the base value of the new
                    ' transform's Y, which is 0, the aligned position.
                    Dim YTransition As DoubleAnimation = New DoubleAnimation()
                    If Location = Enums.MessageLocationEnumeration.Top Then
                        ' For a top banner 90 pixels high the slide starts at -90, just above its
                        ' place.
                        YTransition.From = -1 * _slideShowViewerControl.PollingInfoView.Height
                    ElseIf Location = Enums.MessageLocationEnumeration.Bottom Then
                        ' This branch reads the owner's own ActualHeight, while the other size
                        ' reads in Show use MySlideShowViewerControl.ActualHeight.
                        YTransition.From = -1 * _slideShowViewerControl.ActualHeight
                    Else
                        ' For a centred banner on a 600-pixel control with a 90-pixel banner the
                        ' slide starts at -(600 + 90) / 2 = -345.
                        YTransition.From = -1 * (_slideShowViewerControl.ActualHeight + _slideShowViewerControl.PollingInfoView.Height) / 2
                    End If
                    YTransition.Duration = New Duration(TimeSpan.FromSeconds(1))
                    YTransition.EasingFunction = _slideShowViewerControl.GetEasingFunction()
                    ' A new transform replaces the one from SetMessageLocation, so the slide is
                    ' the only animation on the current RenderTransform.
                    Dim Transform As TranslateTransform = New TranslateTransform()
                    _slideShowViewerControl.PollingInfoView.RenderTransform = Transform
                    RemoveHandler YTransition.Completed, AddressOf ShowPollingInfoViewAnim_Completed
                    ' When the slide ends the banner is set Visible, which it already is after the
                    ' earlier step in this method.
                    AddHandler YTransition.Completed, AddressOf ShowPollingInfoViewAnim_Completed
                    Transform.BeginAnimation(TranslateTransform.YProperty, YTransition)
                Case Enums.MessageTransitionEnumeration.FromBottom
                    Dim OpacityTransition As DoubleAnimation = New DoubleAnimation()
                    OpacityTransition.From = 0
                    OpacityTransition.To = 1
                    OpacityTransition.Duration = New Duration(TimeSpan.FromSeconds(0.5))
                    _slideShowViewerControl.PollingInfoView.BeginAnimation(UIElement.OpacityProperty, OpacityTransition)

                    ' The mirror of the FromTop case: positive offsets start the banner below its
                    ' place and slide it up to 0.
                    Dim YTransition As DoubleAnimation = New DoubleAnimation()
                    If Location = Enums.MessageLocationEnumeration.Top Then
                        YTransition.From = _slideShowViewerControl.MySlideShowViewerControl.ActualHeight
                    ElseIf Location = Enums.MessageLocationEnumeration.Bottom Then
                        YTransition.From = _slideShowViewerControl.PollingInfoView.Height
                    Else
                        ' Centred case with a 600-pixel control and 90-pixel banner: the slide
                        ' starts at +345.
                        YTransition.From = (_slideShowViewerControl.MySlideShowViewerControl.ActualHeight + _slideShowViewerControl.PollingInfoView.Height) / 2
                    End If
                    YTransition.Duration = New Duration(TimeSpan.FromSeconds(1))
                    YTransition.EasingFunction = _slideShowViewerControl.GetEasingFunction()
                    Dim Transform As TranslateTransform = New TranslateTransform()
                    _slideShowViewerControl.PollingInfoView.RenderTransform = Transform
                    RemoveHandler YTransition.Completed, AddressOf ShowPollingInfoViewAnim_Completed
                    AddHandler YTransition.Completed, AddressOf ShowPollingInfoViewAnim_Completed
                    Transform.BeginAnimation(TranslateTransform.YProperty, YTransition)
            End Select
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.PollingInfo.Show()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Plays the exit animation for the current Transition; the animated cases run only while the
    ''' banner is Visible, so a second Hide on a hidden banner does nothing.
    ''' </summary>
    Public Sub Hide()
        Try
            Select Case Transition
                Case Enums.MessageTransitionEnumeration.None
                    ' With no transition the banner is collapsed at once, and no transform is
                    ' recorded.
                    _slideShowViewerControl.PollingInfoView.Visibility = Visibility.Collapsed
                Case Enums.MessageTransitionEnumeration.Fade
                    If _slideShowViewerControl.PollingInfoView.Visibility = Visibility.Visible Then
                        Dim OpacityTransition As DoubleAnimation = New DoubleAnimation()
                        OpacityTransition.From = 1
                        OpacityTransition.To = 0
                        OpacityTransition.Duration = New Duration(TimeSpan.FromSeconds(1))
                        OpacityTransition.EasingFunction = _slideShowViewerControl.GetEasingFunction()
                        RemoveHandler OpacityTransition.Completed, AddressOf HidePollingInfoViewAnim_Completed
                        AddHandler OpacityTransition.Completed, AddressOf HidePollingInfoViewAnim_Completed
                        ' Fade makes no new transform and records the one the last Show installed;
                        ' a Show before the fade ends installs another, so the completion handler
                        ' then leaves the banner visible.
                        _hidingTransform = _slideShowViewerControl.PollingInfoView.RenderTransform
                        _slideShowViewerControl.PollingInfoView.BeginAnimation(UIElement.OpacityProperty, OpacityTransition)
                    End If
                Case Enums.MessageTransitionEnumeration.FromTop
                    If _slideShowViewerControl.PollingInfoView.Visibility = Visibility.Visible Then
                        ' From is not set, so the slide starts at the current Y of the new
                        ' transform, which is 0.
                        Dim YTransition As DoubleAnimation = New DoubleAnimation()
                        If Location = Enums.MessageLocationEnumeration.Top Then
                            YTransition.To = -1 * _slideShowViewerControl.PollingInfoView.Height
                        ElseIf Location = Enums.MessageLocationEnumeration.Bottom Then
                            ' A bottom banner moves up by the full control height so it leaves
                            ' past the top edge.
                            YTransition.To = -1 * _slideShowViewerControl.MySlideShowViewerControl.ActualHeight
                        Else
                            YTransition.To = -1 * (_slideShowViewerControl.MySlideShowViewerControl.ActualHeight + _slideShowViewerControl.PollingInfoView.Height) / 2
                        End If
                        YTransition.Duration = New Duration(TimeSpan.FromSeconds(1))
                        YTransition.EasingFunction = _slideShowViewerControl.GetEasingFunction()
                        Dim Transform As TranslateTransform = New TranslateTransform()
                        _slideShowViewerControl.PollingInfoView.RenderTransform = Transform
                        ' Recorded before the animation starts so the completion handler can tell
                        ' whether this hide is still the latest state.
                        _hidingTransform = Transform
                        RemoveHandler YTransition.Completed, AddressOf HidePollingInfoViewAnim_Completed
                        AddHandler YTransition.Completed, AddressOf HidePollingInfoViewAnim_Completed
                        Transform.BeginAnimation(TranslateTransform.YProperty, YTransition)

                        Dim OpacityTransition As DoubleAnimation = New DoubleAnimation()
                        ' The fade waits 500 ms and then runs 0.5 s, so it finishes with the
                        ' one-second slide and the banner stays opaque during the first half of
                        ' the move.
                        OpacityTransition.BeginTime = New TimeSpan(0, 0, 0, 0, 500)
                        OpacityTransition.From = 1
                        OpacityTransition.To = 0
                        OpacityTransition.Duration = New Duration(TimeSpan.FromSeconds(0.5))
                        OpacityTransition.EasingFunction = _slideShowViewerControl.GetEasingFunction()
                        _slideShowViewerControl.PollingInfoView.BeginAnimation(UIElement.OpacityProperty, OpacityTransition)
                    End If
                Case Enums.MessageTransitionEnumeration.FromBottom
                    If _slideShowViewerControl.PollingInfoView.Visibility = Visibility.Visible Then
                        ' The mirror of the FromTop exit: positive offsets move the banner down
                        ' and out while it fades.
                        Dim YTransition As DoubleAnimation = New DoubleAnimation()
                        If Location = Enums.MessageLocationEnumeration.Top Then
                            YTransition.To = _slideShowViewerControl.MySlideShowViewerControl.ActualHeight
                        ElseIf Location = Enums.MessageLocationEnumeration.Bottom Then
                            YTransition.To = _slideShowViewerControl.ActualHeight
                        Else
                            ' Centred case with a 600-pixel control and 90-pixel banner: the
                            ' banner ends 345 pixels below its place.
                            YTransition.To = 1 * (_slideShowViewerControl.MySlideShowViewerControl.ActualHeight + _slideShowViewerControl.PollingInfoView.Height) / 2
                        End If
                        YTransition.Duration = New Duration(TimeSpan.FromSeconds(1))
                        YTransition.EasingFunction = _slideShowViewerControl.GetEasingFunction()
                        Dim Transform As TranslateTransform = New TranslateTransform()
                        _slideShowViewerControl.PollingInfoView.RenderTransform = Transform
                        _hidingTransform = Transform
                        RemoveHandler YTransition.Completed, AddressOf HidePollingInfoViewAnim_Completed
                        AddHandler YTransition.Completed, AddressOf HidePollingInfoViewAnim_Completed
                        Transform.BeginAnimation(TranslateTransform.YProperty, YTransition)

                        Dim OpacityTransition As DoubleAnimation = New DoubleAnimation()
                        OpacityTransition.BeginTime = New TimeSpan(0, 0, 0, 0, 500)
                        OpacityTransition.From = 1
                        OpacityTransition.To = 0
                        OpacityTransition.Duration = New Duration(TimeSpan.FromSeconds(0.5))
                        OpacityTransition.EasingFunction = _slideShowViewerControl.GetEasingFunction()
                        _slideShowViewerControl.PollingInfoView.BeginAnimation(UIElement.OpacityProperty, OpacityTransition)
                    End If
            End Select
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.PollingInfo.Hide()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the banner to its aligned position by giving it a new TranslateTransform at X = 0 and
    ''' Y = 0.
    ''' </summary>
    Private Sub SetMessageLocation()
        Try
            Dim YTransition As DoubleAnimation = New DoubleAnimation()
            YTransition.Duration = New Duration(TimeSpan.FromSeconds(0))
            Dim Transform As TranslateTransform = New TranslateTransform()
            Transform.X = 0
            Transform.Y = 0
            _slideShowViewerControl.PollingInfoView.RenderTransform = Transform
            ' The zero-length animation has no From or To, so Y resolves to its base value 0 at
            ' once.
            Transform.BeginAnimation(TranslateTransform.YProperty, YTransition)
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.PollingInfo.SetMessageLocation()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces any opacity animation on the banner with one that jumps straight to 1, overriding
    ''' an opacity held at 0 by an earlier fade-out.
    ''' </summary>
    Private Sub SetMessageFading()
        Try
            Dim OpacityTransition As DoubleAnimation = New DoubleAnimation()
            OpacityTransition.From = 0
            OpacityTransition.To = 1
            OpacityTransition.Duration = New Duration(TimeSpan.FromSeconds(0))
            _slideShowViewerControl.PollingInfoView.BeginAnimation(UIElement.OpacityProperty, OpacityTransition)
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.PollingInfo.SetMessageFading()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Collapses the banner only if its RenderTransform is still the one recorded by Hide. Example:
    ''' Hide records T1, Show installs T2 0.3 s later, and when T1's animation ends the check fails,
    ''' so the newly shown banner stays.
    ''' </summary>
    Private Sub HidePollingInfoViewAnim_Completed(sender As Object, e As EventArgs)
        Try
            If _slideShowViewerControl.PollingInfoView.RenderTransform Is _hidingTransform Then
                _slideShowViewerControl.PollingInfoView.Visibility = Visibility.Collapsed
            End If
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.PollingInfo.HidePollingInfoViewAnim_Completed()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handler for the end of the slide-in; it only ensures the banner is Visible.
    ''' </summary>
    Private Sub ShowPollingInfoViewAnim_Completed(sender As Object, e As EventArgs)
        Try
            _slideShowViewerControl.PollingInfoView.Visibility = Visibility.Visible
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.PollingInfo.ShowPollingInfoViewAnim_Completed()", ex)
        End Try
    End Sub

End Class
