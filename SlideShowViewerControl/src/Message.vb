' Shows and hides a text banner laid over a slide show viewer control, and holds the banner's look
' and placement settings. Colour, opacity and font setters write through to the viewer's model.
' Show sets the text, height and alignment, resets the banner's transform through
' SetMessageLocation, then runs the entrance animation chosen by Transition. Hide runs the
' matching exit animation and attaches a Completed handler that collapses the banner.
' _hidingTransform links Hide to that handler, so a Show that replaces the transform before the
' exit ends keeps the banner visible. Failures are wrapped and passed to the viewer's
' HandleException, except in Height, which uses the local rethrowing one.
Option Strict On
Imports System.Windows
Imports System.Windows.Media.Animation, System.Windows.Media


Public Class Message

    Private _transition As Enums.MessageTransitionEnumeration = Enums.MessageTransitionEnumeration.FromTop
    Private _location As Enums.MessageLocationEnumeration = Enums.MessageLocationEnumeration.Top
    ''' <summary>
    ''' Fraction of the viewer's height the banner takes when shown, kept within 0 to 1; 0.15 gives
    ''' a 90 px banner on a 600 px viewer.
    ''' </summary>
    Private _height As Double = 0.15
    ''' <summary>
    ''' These defaults reach the viewer's model only when the matching setter runs; the constructor
    ''' does not push them.
    ''' </summary>
    Private _foregroundColor As Color = Colors.Gold
    Private _backgroundColor As Color = Colors.Black
    Private _backgroundOpacity As Double = 0.6
    Private _fontFamily As New FontFamily("Segoe UI Semilight")

#Region "IMPLEMENTATION"

    ''' <summary>
    ''' Every member except the Transition, Location and Height accessors dereferences the stored
    ''' viewer, so a Nothing argument makes them fail.
    ''' </summary>
    Sub New(ByRef targetSlideShowViewerObj As SlideShowViewerControl)
        _slideShowViewerControl = targetSlideShowViewerObj
    End Sub

    ''' <summary>
    ''' Field initialisers run before the constructor body, so this Nothing does not overwrite the
    ''' reference the constructor stores.
    ''' </summary>
    Private _slideShowViewerControl As SlideShowViewerControl = Nothing

    ''' <summary>
    ''' The banner transform in place when the latest hide animation started.
    ''' </summary>
    Private _hidingTransform As Transform = Nothing

    ''' <summary>
    ''' Wraps the exception and throws it to the caller. Only the Height setter uses it; the other
    ''' members go through the viewer's handler.
    ''' </summary>
    Private Sub HandleException(TargetMessage As String, TargetException As Exception)
        Throw New Exception(TargetMessage, TargetException)
    End Sub

    ''' <summary>
    ''' Installs a fresh TranslateTransform at 0,0 and pins its Y with a zero-length animation that
    ''' has no From or To, so Y stays at its base value 0. This discards any transform a running
    ''' Hide is still sliding, which also makes the hide Completed check fail.
    ''' </summary>
    Private Sub SetMessageLocation()
        Try
            Dim pollInfoSizeAnim As New DoubleAnimation()
            pollInfoSizeAnim.Duration = New Duration(TimeSpan.FromSeconds(0))

            Dim tt As New TranslateTransform
            tt.X = 0
            tt.Y = 0
            _slideShowViewerControl.NewMessageView.RenderTransform = tt

            tt.BeginAnimation(TranslateTransform.YProperty, pollInfoSizeAnim)

        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Message.SetMessageLocation()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Zero-length 0 to 1 opacity animation: it holds the banner fully opaque at once and replaces
    ''' any fade-out still running on Opacity.
    ''' </summary>
    Private Sub SetMessageFading()
        Try
            Dim pollInfoStackAnim As New DoubleAnimation()
            pollInfoStackAnim.From = 0
            pollInfoStackAnim.To = 1
            pollInfoStackAnim.Duration = New Duration(TimeSpan.FromSeconds(0))

            _slideShowViewerControl.NewMessageView.BeginAnimation(UIElement.OpacityProperty, pollInfoStackAnim)
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Message.SetMessageFading()", ex)
        End Try
    End Sub

#End Region

    Public Property Transition() As Enums.MessageTransitionEnumeration
        Get
            Return _transition
        End Get
        Set(ByVal value As Enums.MessageTransitionEnumeration)
            _transition = value
        End Set
    End Property

    Public Property Location() As Enums.MessageLocationEnumeration
        Get
            Return _location
        End Get
        Set(ByVal value As Enums.MessageLocationEnumeration)
            _location = value
        End Set
    End Property

    Public Property Height() As Double
        Get
            Return _height
        End Get
        Set(ByVal value As Double)
            Try
                ' The range is inclusive: 0 and 1 are accepted, 1.2 or a negative value throws.
                ' NaN fails both comparisons and throws as well. The empty exception reaches the
                ' caller wrapped by the local HandleException.
                If value <= 1 And value >= 0 Then _height = value Else Throw New Exception()
            Catch ex As Exception
                HandleException("SlideShowViewerControl.Message.Height()", ex)
            End Try
        End Set
    End Property

    Public Property ForegroundColor() As Color
        Get
            Return _foregroundColor
        End Get
        Set(ByVal value As Color)
            _foregroundColor = value
            ' The foreground goes to the model as a new SolidColorBrush, while the background
            ' below is passed as a plain Color.
            _slideShowViewerControl._slideShowViewerModel.PollingInfoNewMessageFGColor = New SolidColorBrush(_foregroundColor)
        End Set
    End Property

    Public Property BackgroundColor() As Color
        Get
            Return _backgroundColor
        End Get
        Set(ByVal value As Color)
            _backgroundColor = value
            _slideShowViewerControl._slideShowViewerModel.PollingInfoNewMessageBGColor = _backgroundColor
        End Set
    End Property

    Public Property BackgroundOpacity() As Double
        Get
            Return _backgroundOpacity
        End Get
        Set(ByVal value As Double)
            ' Out-of-range values leave the old opacity and the model unchanged, and are reported
            ' through the viewer's handler instead of being thrown to the caller.
            Try
                If value <= 1 And value >= 0 Then
                    _backgroundOpacity = value
                    _slideShowViewerControl._slideShowViewerModel.PollingInfoNewMessageBGOpacity = _backgroundOpacity
                Else
                    Throw New Exception()
                End If
            Catch ex As Exception
                _slideShowViewerControl.HandleException("SlideShowViewerControl.Message.BackgroundOpacity()", ex)
            End Try
        End Set
    End Property

    Public Property FontFamily() As FontFamily
        Get
            Return _fontFamily
        End Get
        Set(ByVal value As FontFamily)
            _fontFamily = value
            _slideShowViewerControl._slideShowViewerModel.PollingInfoNewMessageFontFamily = _fontFamily
        End Set
    End Property

    Public Sub Show(targetMessage As String)
        Try
            _slideShowViewerControl.tbNewMessage.Text = targetMessage

            ' Height * 100 / 100 is simply Height times the viewer's current ActualHeight, for
            ' example 600 * 0.15 = 90. It is computed once per Show, so a later resize does not
            ' change it.
            _slideShowViewerControl.NewMessageView.Height = _slideShowViewerControl.MySlideShowViewerControl.ActualHeight * (Height * 100) / 100
            _slideShowViewerControl.NewMessageView.Visibility = Visibility.Visible

            ' Any Location other than Top or Bottom centres the banner.
            If Location = Enums.MessageLocationEnumeration.Top Then
                _slideShowViewerControl.NewMessageView.VerticalAlignment = VerticalAlignment.Top
            ElseIf Location = Enums.MessageLocationEnumeration.Bottom Then
                _slideShowViewerControl.NewMessageView.VerticalAlignment = VerticalAlignment.Bottom
            Else
                _slideShowViewerControl.NewMessageView.VerticalAlignment = VerticalAlignment.Center
            End If


            ' Resetting first gives every transition a transform at offset 0. Fade and None keep
            ' it; FromTop and FromBottom replace it again below.
            SetMessageLocation()

            Select Case Transition
                ' No animation: SetMessageFading snaps the opacity to 1.
                Case Enums.MessageTransitionEnumeration.None
                    _slideShowViewerControl.NewMessageView.Visibility = Visibility.Visible
                    SetMessageFading()
                ' The banner stays in place and fades in over one second with the viewer's easing.
                Case Enums.MessageTransitionEnumeration.Fade
                    Dim pollInfoFadeAnim As New DoubleAnimation()
                    pollInfoFadeAnim.From = 0
                    pollInfoFadeAnim.To = 1
                    pollInfoFadeAnim.Duration = New Duration(TimeSpan.FromSeconds(1))
                    pollInfoFadeAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction()
                    _slideShowViewerControl.NewMessageView.BeginAnimation(UIElement.OpacityProperty, pollInfoFadeAnim)
                ' Opacity rises over 0.5 s while Y slides for 1 s from a negative offset to the
                ' base value 0, because no To is set. With a 600 px viewer and a 90 px banner: Top
                ' starts at -90, just above its slot. Centre starts at -(600 + 90) / 2 = -345,
                ' which moves the slot's top from 255 to -90, just above the viewer.
                Case Enums.MessageTransitionEnumeration.FromTop
                    Dim pollInfoStackAnim As New DoubleAnimation()
                    pollInfoStackAnim.From = 0
                    pollInfoStackAnim.To = 1
                    pollInfoStackAnim.Duration = New Duration(TimeSpan.FromSeconds(0.5))

                    _slideShowViewerControl.NewMessageView.BeginAnimation(UIElement.OpacityProperty, pollInfoStackAnim)

                    Dim PollInfoSizeAnim As New DoubleAnimation()

                    If Location = Enums.MessageLocationEnumeration.Top Then
                        PollInfoSizeAnim.From = -_slideShowViewerControl.NewMessageView.Height
                    ElseIf Location = Enums.MessageLocationEnumeration.Bottom Then
                        ' For Bottom the start is minus the viewer's own ActualHeight, so the
                        ' banner begins one full viewer height above its bottom-aligned slot.
                        PollInfoSizeAnim.From = -_slideShowViewerControl.ActualHeight
                    Else
                        PollInfoSizeAnim.From = -(_slideShowViewerControl.ActualHeight + _slideShowViewerControl.NewMessageView.Height) / 2
                    End If
                    PollInfoSizeAnim.Duration = New Duration(TimeSpan.FromSeconds(1))
                    PollInfoSizeAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction()

                    Dim tt As New TranslateTransform
                    _slideShowViewerControl.NewMessageView.RenderTransform = tt

                    tt.BeginAnimation(TranslateTransform.YProperty, PollInfoSizeAnim)

                ' Mirror of FromTop with positive offsets, so the banner rises into place. With
                ' 600 and 90: Top starts at +600, with its top at the viewer's bottom edge. Bottom
                ' starts at +90, just below the viewer. Centre starts at +345, putting its top at
                ' 255 + 345 = 600.
                Case Enums.MessageTransitionEnumeration.FromBottom
                    Dim pollInfoStackAnim As New DoubleAnimation()
                    pollInfoStackAnim.From = 0
                    pollInfoStackAnim.To = 1
                    pollInfoStackAnim.Duration = New Duration(TimeSpan.FromSeconds(0.5))

                    _slideShowViewerControl.NewMessageView.BeginAnimation(UIElement.OpacityProperty, pollInfoStackAnim)

                    Dim PollInfoSizeAnim As New DoubleAnimation()

                    If Location = Enums.MessageLocationEnumeration.Top Then
                        PollInfoSizeAnim.From = _slideShowViewerControl.MySlideShowViewerControl.ActualHeight
                    ElseIf Location = Enums.MessageLocationEnumeration.Bottom Then
                        PollInfoSizeAnim.From = _slideShowViewerControl.NewMessageView.Height
                    Else
                        PollInfoSizeAnim.From = (_slideShowViewerControl.MySlideShowViewerControl.ActualHeight + _slideShowViewerControl.NewMessageView.Height) / 2
                    End If
                    PollInfoSizeAnim.Duration = New Duration(TimeSpan.FromSeconds(1))
                    PollInfoSizeAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction()

                    Dim tt As New TranslateTransform
                    _slideShowViewerControl.NewMessageView.RenderTransform = tt

                    tt.BeginAnimation(TranslateTransform.YProperty, PollInfoSizeAnim)
            End Select
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Message.Show()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Collapses the banner only if its RenderTransform is still the one recorded when the hide
    ''' began. A Show in between installs a new transform through SetMessageLocation, so the check
    ''' fails and the newly shown banner stays visible.
    ''' </summary>
    Private Sub HideNewMessageViewAnim_Completed(sender As Object, e As EventArgs)
        Try
            If _slideShowViewerControl.NewMessageView.RenderTransform Is _hidingTransform Then
                _slideShowViewerControl.NewMessageView.Visibility = Visibility.Collapsed
            End If
        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.Message.HideNewMessageViewAnim_Completed()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the current Transition, not the one used for Show. The animated cases do nothing unless
    ''' the banner is Visible.
    ''' </summary>
    Public Sub Hide()
        Try
            Select Case Transition
                Case Enums.MessageTransitionEnumeration.None
                    ' No animation: the banner disappears at once and no Completed handler is
                    ' involved.
                    _slideShowViewerControl.NewMessageView.Visibility = Visibility.Collapsed
                Case Enums.MessageTransitionEnumeration.Fade
                    If _slideShowViewerControl.NewMessageView.Visibility = Visibility.Visible Then
                        Dim pollInfoFadeAnim As New DoubleAnimation()
                        pollInfoFadeAnim.From = 1
                        pollInfoFadeAnim.To = 0
                        pollInfoFadeAnim.Duration = New Duration(TimeSpan.FromSeconds(1))
                        pollInfoFadeAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction()
                        ' The handler collapses the banner once the one-second fade ends.
                        RemoveHandler pollInfoFadeAnim.Completed, New EventHandler(AddressOf HideNewMessageViewAnim_Completed)
                        AddHandler pollInfoFadeAnim.Completed, New EventHandler(AddressOf HideNewMessageViewAnim_Completed)
                        ' Fade leaves the transform in place, so the current one is recorded for
                        ' the Completed comparison.
                        _hidingTransform = _slideShowViewerControl.NewMessageView.RenderTransform

                        _slideShowViewerControl.NewMessageView.BeginAnimation(UIElement.OpacityProperty, pollInfoFadeAnim)
                    End If
                ' Reverse of the FromTop entrance: Y runs from its base 0 to the offset the
                ' entrance started from, over 1 s. With 600 and 90, Top ends at -90 and Centre at
                ' -345.
                Case Enums.MessageTransitionEnumeration.FromTop
                    If _slideShowViewerControl.NewMessageView.Visibility = Visibility.Visible Then
                        Dim PollInfoSizeAnim As New DoubleAnimation()

                        If Location = Enums.MessageLocationEnumeration.Top Then
                            PollInfoSizeAnim.To = -_slideShowViewerControl.NewMessageView.Height
                        ElseIf Location = Enums.MessageLocationEnumeration.Bottom Then
                            PollInfoSizeAnim.To = -_slideShowViewerControl.MySlideShowViewerControl.ActualHeight
                        Else
                            PollInfoSizeAnim.To = -(_slideShowViewerControl.MySlideShowViewerControl.ActualHeight + _slideShowViewerControl.NewMessageView.Height) / 2
                        End If
                        PollInfoSizeAnim.Duration = New Duration(TimeSpan.FromSeconds(1))
                        PollInfoSizeAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction()

                        Dim tt As New TranslateTransform
                        _slideShowViewerControl.NewMessageView.RenderTransform = tt
                        ' Recorded before the animation starts, so the Completed handler can tell
                        ' whether a later Show has replaced the transform.
                        _hidingTransform = tt

                        RemoveHandler PollInfoSizeAnim.Completed, New EventHandler(AddressOf HideNewMessageViewAnim_Completed)
                        AddHandler PollInfoSizeAnim.Completed, New EventHandler(AddressOf HideNewMessageViewAnim_Completed)

                        tt.BeginAnimation(TranslateTransform.YProperty, PollInfoSizeAnim)


                        Dim pollInfoStackAnim As New DoubleAnimation()
                        ' The fade-out waits 500 ms and lasts 0.5 s, so opacity reaches 0 when the
                        ' 1 s slide ends.
                        pollInfoStackAnim.BeginTime = New TimeSpan(0, 0, 0, 0, 500)
                        pollInfoStackAnim.From = 1
                        pollInfoStackAnim.To = 0
                        pollInfoStackAnim.Duration = New Duration(TimeSpan.FromSeconds(0.5))
                        pollInfoStackAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction()

                        _slideShowViewerControl.NewMessageView.BeginAnimation(UIElement.OpacityProperty, pollInfoStackAnim)
                    End If
                ' Reverse of the FromBottom entrance: the banner slides downward to the positive
                ' offset it entered from, for example +600 for Top with a 600 px viewer. Opacity
                ' fades over the last half second.
                Case Enums.MessageTransitionEnumeration.FromBottom
                    If _slideShowViewerControl.NewMessageView.Visibility = Visibility.Visible Then
                        Dim PollInfoSizeAnim As New DoubleAnimation()

                        If Location = Enums.MessageLocationEnumeration.Top Then
                            PollInfoSizeAnim.To = _slideShowViewerControl.MySlideShowViewerControl.ActualHeight
                        ElseIf Location = Enums.MessageLocationEnumeration.Bottom Then
                            PollInfoSizeAnim.To = _slideShowViewerControl.NewMessageView.Height
                        Else
                            PollInfoSizeAnim.To = 1 * (_slideShowViewerControl.MySlideShowViewerControl.ActualHeight + _slideShowViewerControl.NewMessageView.Height) / 2
                        End If
                        PollInfoSizeAnim.Duration = New Duration(TimeSpan.FromSeconds(1))
                        PollInfoSizeAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction()

                        Dim tt As New TranslateTransform
                        _slideShowViewerControl.NewMessageView.RenderTransform = tt
                        _hidingTransform = tt

                        RemoveHandler PollInfoSizeAnim.Completed, New EventHandler(AddressOf HideNewMessageViewAnim_Completed)
                        AddHandler PollInfoSizeAnim.Completed, New EventHandler(AddressOf HideNewMessageViewAnim_Completed)

                        tt.BeginAnimation(TranslateTransform.YProperty, PollInfoSizeAnim)

                        Dim pollInfoStackAnim As New DoubleAnimation()
                        pollInfoStackAnim.BeginTime = New TimeSpan(0, 0, 0, 0, 500)
                        pollInfoStackAnim.From = 1
                        pollInfoStackAnim.To = 0
                        pollInfoStackAnim.Duration = New Duration(TimeSpan.FromSeconds(0.5))
                        pollInfoStackAnim.EasingFunction = _slideShowViewerControl.GetEasingFunction()

                        _slideShowViewerControl.NewMessageView.BeginAnimation(UIElement.OpacityProperty, pollInfoStackAnim)
                    End If
            End Select

        Catch ex As Exception
            _slideShowViewerControl.HandleException("SlideShowViewerControl.PollingInfo.Hide()", ex)
        End Try
    End Sub

End Class
