' Hosts a slide-show view whose parts (slide, polling info, polling results, message, response
' grid, media player and timeline overlay) are created as fields that hold a reference back to
' this control. Construction builds the XAML tree and then sets the DataContext to an internal
' view model. The drop-shadow setters copy each new value into that model so bindings see it, and
' they raise PropertyChanged on the control. Errors go through HandleException, which always
' rethrows them wrapped, so failures reach the caller. On resize the polling panels are scaled by
' factors held in their part objects.
Imports System.ComponentModel
Imports System.Timers
Imports System.Windows
Imports System.Windows.Media
Imports CloudVotePathsLocator
Imports De.TorstenMandelkow.MetroChart
Imports LoggingLibrary
Imports TimelineGraphicsOverlay
Imports System.Windows.Media.Animation

Public Class SlideShowViewerControl
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub NotifyPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Public ReadOnly Property MediaPlayer As MediaPlayer
        Get
            Return _MediaPlayer
        End Get
    End Property
    Public ReadOnly Property TimelineOverlay As TimelineOverlay
        Get
            Return _TimelineOverlay
        End Get
    End Property

    Public Property Slide As Slide
        Get
            Return _slideObj
        End Get
        Set(value As Slide)
            _slideObj = value
            NotifyPropertyChanged("Slide")
        End Set
    End Property
    ''' <summary>
    ''' Field initializers like this one run before the constructor body, so every part object
    ''' receives the control before InitializeComponent has built the named elements.
    ''' </summary>
    Private _slideObj As New Slide(Me)


    Public Property PollingInfo As PollingInfo
        Get
            Return _pollingInfoObj
        End Get
        Set(value As PollingInfo)
            _pollingInfoObj = value
            NotifyPropertyChanged("PollingInfo")
        End Set
    End Property
    Private _pollingInfoObj As New PollingInfo(Me)

    Public Property PollingResult As PollingResults
        Get
            Return _pollingResultsObj
        End Get
        Set(value As PollingResults)
            _pollingResultsObj = value
            NotifyPropertyChanged("PollingResult")
        End Set
    End Property
    Private _pollingResultsObj As New PollingResults(Me)

    Friend _slideShowViewerModel As New SlideShowViewerModel

    Public Property Message As Message
        Get
            Return _messageObj
        End Get
        Set(value As Message)
            _messageObj = value
            NotifyPropertyChanged("Message")
        End Set
    End Property
    Private _messageObj As New Message(Me)

    Private _responseGrid As New ResponseGrid(Me)
    ''' <summary>
    ''' Unlike the other part properties, replacing the grid raises no PropertyChanged.
    ''' </summary>
    Public Property ResponseGrid As ResponseGrid
        Get
            Return _responseGrid
        End Get
        Set(value As ResponseGrid)
            _responseGrid = value
        End Set
    End Property

    Private _MediaPlayer As New MediaPlayer(Me)
    Private _TimelineOverlay As New TimelineOverlay(Me)
    Private _dropShadowOpacity As Double = 0.8

    Property DropShadowOpacity As Double
        Get
            Return _dropShadowOpacity
        End Get
        Set(value As Double)
            ' An out-of-range value such as 1.5 throws inside the Try and is caught, and
            ' HandleException then rethrows it wrapped with this setter's name; the stored value
            ' and the model keep their old opacity.
            Try
                If value <= 1 AndAlso value >= 0 Then
                    _dropShadowOpacity = value
                    _slideShowViewerModel.DropShadowOpacity = _dropShadowOpacity
                    NotifyPropertyChanged("DropShadowOpacity")
                Else
                    Throw New System.Exception()
                End If
            Catch ex As Exception
                HandleException("SlideShowViewerControl.DropShadowOpacity()", ex)
            End Try
        End Set
    End Property

    Private _dropShadowBlurRadius As Double = 5
    Property DropShadowBlurRadius As Double
        Get
            Return _dropShadowBlurRadius
        End Get
        Set(value As Double)
            ' Any value is accepted here and mirrored into the model, which is the DataContext the
            ' view binds to.
            _dropShadowBlurRadius = value
            _slideShowViewerModel.DropShadowBlurRadius = _dropShadowBlurRadius
            NotifyPropertyChanged("DropShadowBlurRadius")
        End Set
    End Property

    Private _dropShadowColor As Color = Colors.Black
    Property DropShadowColor As Color
        Get
            Return _dropShadowColor
        End Get
        Set(value As Color)
            _dropShadowColor = value
            _slideShowViewerModel.DropShadowColor = _dropShadowColor
            NotifyPropertyChanged("DropShadowColor")
        End Set
    End Property

    Private _dropShadowDepth As Integer = 3
    Property DropShadowDepth As Integer
        Get
            Return _dropShadowDepth
        End Get
        Set(value As Integer)
            _dropShadowDepth = value
            _slideShowViewerModel.DropShadowDepth = _dropShadowDepth
            NotifyPropertyChanged("DropShadowDepth")
        End Set
    End Property

    Private _easingPower As Double = 2.5
    Property EasingPower As Double
        Get
            Return _easingPower
        End Get
        Set(value As Double)
            ' The value is only stored here; it takes effect the next time GetEasingFunction is
            ' called.
            _easingPower = value
            NotifyPropertyChanged("EasingPower")
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
        Try
            InitializeControl()
        Catch ex As Exception
            HandleException("SlideShowViewerControl.New()", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a new PowerEase on each call from the current EasingPower, which is 2.5 by default;
    ''' any failure returns Nothing instead of an exception.
    ''' </summary>
    Public Function GetEasingFunction() As PowerEase
        Try
            Dim pe As New PowerEase
            pe.Power = EasingPower
            Return pe
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Private Sub InitializeControl()
        Try
            InitializeDataBinding()
        Catch ex As Exception
            HandleException("InitializeControl()", ex)
        End Try
    End Sub
    Private Sub InitializeDataBinding()
        Try
            ' The view's bindings resolve against this model, which is why the drop-shadow setters
            ' copy their values into it.
            Me.DataContext = _slideShowViewerModel
        Catch ex As Exception
            HandleException("InitializeDataBinding()", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Always throws, so each catch that calls it ends by rethrowing. A failure in
    ''' InitializeDataBinding leaves New wrapped three times: first as InitializeDataBinding(), then
    ''' as InitializeControl(), then as SlideShowViewerControl.New().
    ''' </summary>
    Public Sub HandleException(ByVal TargetMessage As String, ByVal TargetException As Exception)
        Throw New System.Exception(TargetMessage, TargetException)
    End Sub

    Private Sub SlideShowViewerControl_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        ' Scales the panels by the factors in the part objects; with an ActualHeight of 600 and a
        ' Height of 0.25, the polling info panel becomes 150 high.
        PollingInfoView.Height = MySlideShowViewerControl.ActualHeight * _pollingInfoObj.Height
        PollingResultsView.Width = MySlideShowViewerControl.ActualWidth * _pollingResultsObj.Width
    End Sub
End Class
