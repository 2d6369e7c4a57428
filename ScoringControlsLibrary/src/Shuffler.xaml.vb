' Shows a five-character value as five separate digit positions and animates them with storyboards
' loaded from the control's XAML resources. Setting Value pads it with zeros on the left to five
' characters and splits its last five characters into one property per position. Each of those
' properties raises PropertyChanged so bindings refresh. Construction loads the XAML, builds five
' ShuffleItem entries, fetches the eleven storyboards by key and then binds the control to itself.
' Start restarts the animation run, WayPointMax is passed on to every ShuffleItem, and failures in
' these steps are rethrown wrapped with a label message.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Public Class Shuffler
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raises PropertyChanged synchronously with the given name. Every setter below passes its own
    ''' property name as a literal string, so renaming a property means updating that string too.
    ''' </summary>
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
    ''' <summary>
    ''' Backing text for Value. It starts as five zeros, matching the initial "0" of each of the
    ''' five position properties.
    ''' </summary>
    Private _Value As String = "00000"
    Public Property Value As String
        Get
            Return _Value
        End Get
        Set(NewValue As String)
            _Value = NewValue
            OnPropertyChanged("Value")
            ' Pads with zeros on the left to five characters, so "42" (length 2) becomes "00042".
            ' Strings of five or more characters fall through unchanged, and a Nothing value
            ' throws here because .Length is read on it.
            Select Case NewValue.Length
                Case 0
                    _Value = "00000" + _Value
                Case 1
                    _Value = "0000" + _Value
                Case 2
                    _Value = "000" + _Value
                Case 3
                    _Value = "00" + _Value
                Case 4
                    _Value = "0" + _Value
            End Select
            ' Each position is counted from the right end, so only the last five characters are
            ' used. "00042" gives 1s "2", 10s "4" and "0" for the rest. "123456" gives 10000s "2"
            ' and drops the leading "1".
            ShuffleCharacterIn1sPosition = _Value.Substring(_Value.Length - 1, 1)
            ShuffleCharacterIn10sPosition = _Value.Substring(_Value.Length - 2, 1)
            ShuffleCharacterIn100sPosition = _Value.Substring(_Value.Length - 3, 1)
            ShuffleCharacterIn1000sPosition = _Value.Substring(_Value.Length - 4, 1)
            ShuffleCharacterIn10000sPosition = _Value.Substring(_Value.Length - 5, 1)
        End Set
    End Property
    ''' <summary>
    ''' Each of the five position properties holds one character and starts at "0". The Value setter
    ''' normally writes them; setting one directly does not change Value.
    ''' </summary>
    Private _ShuffleCharacterIn1sPosition As String = "0"
    Public Property ShuffleCharacterIn1sPosition As String
        Get
            Return _ShuffleCharacterIn1sPosition
        End Get
        Set(value As String)
            _ShuffleCharacterIn1sPosition = value
            OnPropertyChanged("ShuffleCharacterIn1sPosition")
        End Set
    End Property
    Private _ShuffleCharacterIn10sPosition As String = "0"
    Public Property ShuffleCharacterIn10sPosition As String
        Get
            Return _ShuffleCharacterIn10sPosition
        End Get
        Set(value As String)
            _ShuffleCharacterIn10sPosition = value
            OnPropertyChanged("ShuffleCharacterIn10sPosition")
        End Set
    End Property
    Private _ShuffleCharacterIn100sPosition As String = "0"
    Public Property ShuffleCharacterIn100sPosition As String
        Get
            Return _ShuffleCharacterIn100sPosition
        End Get
        Set(value As String)
            _ShuffleCharacterIn100sPosition = value
            OnPropertyChanged("ShuffleCharacterIn100sPosition")
        End Set
    End Property
    Private _ShuffleCharacterIn1000sPosition As String = "0"
    Public Property ShuffleCharacterIn1000sPosition As String
        Get
            Return _ShuffleCharacterIn1000sPosition
        End Get
        Set(value As String)
            _ShuffleCharacterIn1000sPosition = value
            OnPropertyChanged("ShuffleCharacterIn1000sPosition")
        End Set
    End Property
    Private _ShuffleCharacterIn10000sPosition As String = "0"
    Public Property ShuffleCharacterIn10000sPosition As String
        Get
            Return _ShuffleCharacterIn10000sPosition
        End Get
        Set(value As String)
            _ShuffleCharacterIn10000sPosition = value
            OnPropertyChanged("ShuffleCharacterIn10000sPosition")
        End Set
    End Property
    ''' <summary>
    ''' The setter copies the new value to each ShuffleItem in the list at that moment. Items added
    ''' later, or a list assigned afterwards, keep their own value until WayPointMax is set again.
    ''' </summary>
    Private _WayPointMax As Double = 0.0
    Public Property WayPointMax As Double
        Get
            Return _WayPointMax
        End Get
        Set(value As Double)
            _WayPointMax = value
            OnPropertyChanged("WayPointMax")
            For Each MyShuffleItem In ShuffleItems
                MyShuffleItem.WayPointMax = _WayPointMax
            Next
        End Set
    End Property
    ''' <summary>
    ''' InitializeShuffleItems fills this list with five items during construction. Replacing the
    ''' list raises PropertyChanged but adds no items to it.
    ''' </summary>
    Private _ShuffleItems As New BindingList(Of ShuffleItem)
    Public Property ShuffleItems As BindingList(Of ShuffleItem)
        Get
            Return _ShuffleItems
        End Get
        Set(value As BindingList(Of ShuffleItem))
            _ShuffleItems = value
            OnPropertyChanged("ShuffleItems")
        End Set
    End Property
    ''' <summary>
    ''' The waddle range defaults to -10 to 10. The setters only store and notify, with no check
    ''' that From is below To.
    ''' </summary>
    Private _WaddleAngleFrom As Double = -10.0
    Public Property WaddleAngleFrom As Double
        Get
            Return _WaddleAngleFrom
        End Get
        Set(value As Double)
            _WaddleAngleFrom = value
            OnPropertyChanged("WaddleAngleFrom")
        End Set
    End Property
    Private _WaddleAngleTo As Double = 10.0
    Public Property WaddleAngleTo As Double
        Get
            Return _WaddleAngleTo
        End Get
        Set(value As Double)
            _WaddleAngleTo = value
            OnPropertyChanged("WaddleAngleTo")
        End Set
    End Property
    ''' <summary>
    ''' Both sound sources default to empty and are only stored and announced here.
    ''' </summary>
    Private _SlideScoresRevealingSoundSource As String = String.Empty
    Public Property SlideScoresRevealingSoundSource As String
        Get
            Return _SlideScoresRevealingSoundSource
        End Get
        Set(value As String)
            _SlideScoresRevealingSoundSource = value
            OnPropertyChanged("SlideScoresRevealingSoundSource")
        End Set
    End Property
    Private _SlideScoresRevealedSoundSource As String = String.Empty
    Public Property SlideScoresRevealedSoundSource As String
        Get
            Return _SlideScoresRevealedSoundSource
        End Get
        Set(value As String)
            _SlideScoresRevealedSoundSource = value
            OnPropertyChanged("SlideScoresRevealedSoundSource")
        End Set
    End Property
    ''' <summary>
    ''' InitializeStoryboards replaces each field with the XAML resource whose key equals the field
    ''' name. The initial New instance serves only until then.
    ''' </summary>
    Private ShuffleSoundsStoryboard As New Storyboard
    Private ShuffleCharacterIn1sPositionTranslateStoryboard As New Storyboard
    Private ShuffleCharacterIn10sPositionTranslateStoryboard As New Storyboard
    Private ShuffleCharacterIn100sPositionTranslateStoryboard As New Storyboard
    Private ShuffleCharacterIn1000sPositionTranslateStoryboard As New Storyboard
    Private ShuffleCharacterIn10000sPositionTranslateStoryboard As New Storyboard
    Private ShuffleCharacterIn1sPositionRotateStoryboard As New Storyboard
    Private ShuffleCharacterIn10sPositionRotateStoryboard As New Storyboard
    Private ShuffleCharacterIn100sPositionRotateStoryboard As New Storyboard
    Private ShuffleCharacterIn1000sPositionRotateStoryboard As New Storyboard
    Private ShuffleCharacterIn10000sPositionRotateStoryboard As New Storyboard
    ''' <summary>
    ''' InitializeComponent must run first because it loads the resources and named elements that
    ''' InitializeControl reads.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        InitializeControl()
    End Sub
    ''' <summary>
    ''' Stops all eleven storyboards first, so a repeated call restarts from the beginning instead
    ''' of layering over a run in progress.
    ''' </summary>
    Public Sub Start()
        Try
            ShuffleSoundsStoryboard.Stop()
            ShuffleCharacterIn1sPositionTranslateStoryboard.Stop()
            ShuffleCharacterIn10sPositionTranslateStoryboard.Stop()
            ShuffleCharacterIn100sPositionTranslateStoryboard.Stop()
            ShuffleCharacterIn1000sPositionTranslateStoryboard.Stop()
            ShuffleCharacterIn10000sPositionTranslateStoryboard.Stop()
            ShuffleCharacterIn1sPositionRotateStoryboard.Stop()
            ShuffleCharacterIn10sPositionRotateStoryboard.Stop()
            ShuffleCharacterIn100sPositionRotateStoryboard.Stop()
            ShuffleCharacterIn1000sPositionRotateStoryboard.Stop()
            ShuffleCharacterIn10000sPositionRotateStoryboard.Stop()
            ' Sets the attached TargetName on each storyboard, and its child animations use it
            ' unless they name their own target. Translate storyboards act on the position grids
            ' and rotate storyboards act on the text blocks.
            ShuffleCharacterIn1sPositionTranslateStoryboard.SetValue(Storyboard.TargetNameProperty, ShuffleCharacterIn1sPositionGrid.Name)
            ShuffleCharacterIn10sPositionTranslateStoryboard.SetValue(Storyboard.TargetNameProperty, ShuffleCharacterIn10sPositionGrid.Name)
            ShuffleCharacterIn100sPositionTranslateStoryboard.SetValue(Storyboard.TargetNameProperty, ShuffleCharacterIn100sPositionGrid.Name)
            ShuffleCharacterIn1000sPositionTranslateStoryboard.SetValue(Storyboard.TargetNameProperty, ShuffleCharacterIn1000sPositionGrid.Name)
            ShuffleCharacterIn10000sPositionTranslateStoryboard.SetValue(Storyboard.TargetNameProperty, ShuffleCharacterIn10000sPositionGrid.Name)
            ShuffleCharacterIn1sPositionRotateStoryboard.SetValue(Storyboard.TargetNameProperty, ShuffleCharacterIn1sPositionTextBlock.Name)
            ShuffleCharacterIn10sPositionRotateStoryboard.SetValue(Storyboard.TargetNameProperty, ShuffleCharacterIn10sPositionTextBlock.Name)
            ShuffleCharacterIn100sPositionRotateStoryboard.SetValue(Storyboard.TargetNameProperty, ShuffleCharacterIn100sPositionTextBlock.Name)
            ShuffleCharacterIn1000sPositionRotateStoryboard.SetValue(Storyboard.TargetNameProperty, ShuffleCharacterIn1000sPositionTextBlock.Name)
            ShuffleCharacterIn10000sPositionRotateStoryboard.SetValue(Storyboard.TargetNameProperty, ShuffleCharacterIn10000sPositionTextBlock.Name)
            ' Rebinds the control to this instance before the animations begin, repeating the
            ' assignment made at construction.
            MyShuffler.DataContext = Me
            ' Only the five translate storyboards begin here. The sound and rotate storyboards are
            ' stopped above but not begun by this method.
            ShuffleCharacterIn1sPositionTranslateStoryboard.Begin()
            ShuffleCharacterIn10sPositionTranslateStoryboard.Begin()
            ShuffleCharacterIn100sPositionTranslateStoryboard.Begin()
            ShuffleCharacterIn1000sPositionTranslateStoryboard.Begin()
            ShuffleCharacterIn10000sPositionTranslateStoryboard.Begin()
        Catch ex As Exception
            HandleException("Start()", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Never returns normally. It always throws a new Exception whose message is the caller's label
    ''' and whose InnerException is the original error, so each caller's Catch block ends in a
    ''' rethrow.
    ''' </summary>
    Private Sub HandleException(TargetMessage As String, TargetException As Exception)
        Throw New Exception(TargetMessage, TargetException)
    End Sub
    ''' <summary>
    ''' The order matters: items exist and storyboards are loaded before DataContext is set, so
    ''' bindings first evaluate against a complete object.
    ''' </summary>
    Private Sub InitializeControl()
        Try
            InitializeShuffleItems()
            InitializeStoryboards()
            MyShuffler.DataContext = Me
        Catch ex As Exception
            HandleException("DisplayComputedNumber()", ex)
        End Try
    End Sub
    Private Sub InitializeShuffleItems()
        Try
            Dim CurrentShuffleItem As ShuffleItem
            ' 0 To 4 is inclusive, which gives five items. They are appended to the existing list,
            ' so a second call would leave ten.
            For index As Integer = 0 To 4
                CurrentShuffleItem = New ShuffleItem
                ShuffleItems.Add(CurrentShuffleItem)
            Next
        Catch ex As Exception
            HandleException("InitializeShuffleItems()", ex)
        End Try
    End Sub
    Private Sub InitializeStoryboards()
        Try
            ' Each lookup returns an Object that is converted implicitly to Storyboard. A resource
            ' of another type fails that conversion, and the error is rethrown through
            ' HandleException.
            ShuffleSoundsStoryboard = Me.Resources.Item("ShuffleSoundsStoryboard")
            ShuffleCharacterIn1sPositionTranslateStoryboard = Me.Resources.Item("ShuffleCharacterIn1sPositionTranslateStoryboard")
            ShuffleCharacterIn10sPositionTranslateStoryboard = Me.Resources.Item("ShuffleCharacterIn10sPositionTranslateStoryboard")
            ShuffleCharacterIn100sPositionTranslateStoryboard = Me.Resources.Item("ShuffleCharacterIn100sPositionTranslateStoryboard")
            ShuffleCharacterIn1000sPositionTranslateStoryboard = Me.Resources.Item("ShuffleCharacterIn1000sPositionTranslateStoryboard")
            ShuffleCharacterIn10000sPositionTranslateStoryboard = Me.Resources.Item("ShuffleCharacterIn10000sPositionTranslateStoryboard")
            ShuffleCharacterIn1sPositionRotateStoryboard = Me.Resources.Item("ShuffleCharacterIn1sPositionRotateStoryboard")
            ShuffleCharacterIn10sPositionRotateStoryboard = Me.Resources.Item("ShuffleCharacterIn10sPositionRotateStoryboard")
            ShuffleCharacterIn100sPositionRotateStoryboard = Me.Resources.Item("ShuffleCharacterIn100sPositionRotateStoryboard")
            ShuffleCharacterIn1000sPositionRotateStoryboard = Me.Resources.Item("ShuffleCharacterIn1000sPositionRotateStoryboard")
            ShuffleCharacterIn10000sPositionRotateStoryboard = Me.Resources.Item("ShuffleCharacterIn10000sPositionRotateStoryboard")
        Catch ex As Exception
            HandleException("InitializeStoryboards()", ex)
        End Try
    End Sub
End Class
