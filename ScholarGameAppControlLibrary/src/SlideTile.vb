' Models one tile of a game board for data binding. It holds the slides tied to the tile and
' derives its text, enabled flag and image visibilities from IsPollable, IsPolled and MaxPoints.
' Those three setters write the display properties through their own setters, so each derived
' change raises its own PropertyChanged. Order matters: setting IsPollable to True shows the
' points again even on a polled tile, so IsPolled should be applied after it.
Imports System.ComponentModel
Imports System.Windows
Imports ARModels

Public Class SlideTile
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub


    ''' <summary>
    ''' Each setter here and below raises PropertyChanged even when the new value equals the old
    ''' one.
    ''' </summary>
    Public Property GameboardSlide() As Slide
        Get
            Return _GameboardSlide
        End Get
        Set(value As Slide)
            _GameboardSlide = value
            OnPropertyChanged("GameboardSlide")
        End Set
    End Property
    Private _GameboardSlide As Slide

    Public Property PollingSlide() As Slide
        Get
            Return _PollingSlide
        End Get
        Set(value As Slide)
            _PollingSlide = value
            OnPropertyChanged("PollingSlide")
        End Set
    End Property
    Private _PollingSlide As Slide

    ''' <summary>
    ''' The one slide of a tile on a board whose tiles each poll a single slide (Category, Trivia).
    ''' </summary>
    Public Property Slide() As Slide
        Get
            Return _Slide
        End Get
        Set(value As Slide)
            _Slide = value
            OnPropertyChanged("Slide")
        End Set
    End Property
    Private _Slide As Slide


    Public Property IsPollable() As Boolean
        Get
            Return _IsPollable
        End Get
        Set(ByVal value As Boolean)
            _IsPollable = value
            OnPropertyChanged("IsPollable")
            ' A tile that cannot be polled gets blank text, both images Collapsed and is disabled.
            ' This differs from a fresh tile, whose background image starts Visible.
            If _IsPollable = False Then
                TileText = ""
                BackgroundImageVisibility = Visibility.Collapsed
                TileBackgroundImageVisibility = Visibility.Collapsed
                IsEnabled = False
            Else
                ' With MaxPoints at 300 the tile reads "300". The plain background shows while the
                ' tile background image stays Collapsed.
                TileText = CStr(MaxPoints)
                IsEnabled = True
                BackgroundImageVisibility = Visibility.Visible
                TileBackgroundImageVisibility = Visibility.Collapsed
            End If
        End Set
    End Property
    Private _IsPollable As Boolean = False


    Public Property IsPolled() As Boolean
        Get
            Return _IsPolled
        End Get
        Set(ByVal value As Boolean)
            _IsPolled = value
            OnPropertyChanged("IsPolled")
            ' Only True changes the display, and Hidden keeps the image's layout space, unlike
            ' Collapsed. Setting False leaves the text, enabled state and images as they were.
            If IsPolled = True Then
                TileText = ""
                IsEnabled = False
                BackgroundImageVisibility = Visibility.Hidden
            End If
        End Set
    End Property
    Private _IsPolled As Boolean


    Public Property MaxPoints() As Integer
        Get
            Return _MaxPoints
        End Get
        Set(ByVal value As Integer)
            _MaxPoints = value
            OnPropertyChanged("MaxPoints")
            ' The text follows MaxPoints only on a pollable tile that has not been polled. On a
            ' tile that is not pollable, the text is left unchanged.
            If IsPollable = True Then
                If IsPolled = False Then
                    TileText = CStr(MaxPoints)
                Else
                    TileText = ""
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Zero by default, so a tile made pollable before MaxPoints is set shows "0".
    ''' </summary>
    Private _MaxPoints As Integer = 0


    Public Property BackgroundImageVisibility() As Visibility
        Get
            Return _BackgroundImageVisibility
        End Get
        Set(ByVal value As Visibility)
            _BackgroundImageVisibility = value
            OnPropertyChanged("BackgroundImageVisibility")
        End Set
    End Property
    Private _BackgroundImageVisibility As Visibility = Visibility.Visible

    Public Property TileBackgroundImageVisibility() As Visibility
        Get
            Return _TileBackgroundImageVisibility
        End Get
        Set(ByVal value As Visibility)
            _TileBackgroundImageVisibility = value
            OnPropertyChanged("TileBackgroundImageVisibility")
        End Set
    End Property
    Private _TileBackgroundImageVisibility As Visibility = Visibility.Hidden


    Public Property IsEnabled() As Boolean
        Get
            Return _IsEnabled
        End Get
        Set(ByVal value As Boolean)
            _IsEnabled = value
            OnPropertyChanged("IsEnabled")
        End Set
    End Property
    Private _IsEnabled As Boolean = False


    Public Property TileText() As String
        Get
            Return _TileText
        End Get
        Set(ByVal value As String)
            _TileText = value
            OnPropertyChanged("TileText")
        End Set
    End Property
    Private _TileText As String = String.Empty
End Class
