' Holds the display state for one side of a scoreboard as bindable properties. Every setter stores
' its value and then raises PropertyChanged with the property's name, so a bound view refreshes on
' each assignment, even when the value has not changed. Some setters cascade into others. Score
' formats itself into ScoreAsString, which pads itself to five characters and splits into five
' column properties with the leading zeros blanked. Visibility drives Foreground and Opacity.
' Because of these cascades, setting Score alone updates every score column. TeamErasingParameters
' is a separate holder of animation timing and translate values, and none of its setters change
' any other property.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media

''' <summary>
''' This Class models the information needed to display a team for each side of the match.
''' </summary>
Public Class Team : Implements INotifyPropertyChanged

#Region "--- INotifyPropertyChanged Members ---"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' This method is public, so callers can force a refresh of any property by name; the sender
    ''' passed with the event is this Team instance.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

#End Region

#Region "--- PROPERTY: TeamOrdinal ---"

    ' PROPERTY: TeamOrdinal
    Private _TeamOrdinal As Integer = 0
    Public Property TeamOrdinal() As Integer
        Get
            Return _TeamOrdinal
        End Get
        Set(ByVal Value As Integer)
            _TeamOrdinal = Value
            OnPropertyChanged("TeamOrdinal")
        End Set
    End Property

#End Region

#Region "--- PROPERTY: TeamName ---"

    ' PROPERTY: TeamName
    Private _TeamName As String = String.Empty
    Public Property TeamName() As String
        Get
            Return _TeamName
        End Get
        Set(ByVal Value As String)
            _TeamName = Value
            OnPropertyChanged("TeamName")
        End Set
    End Property

#End Region

#Region "--- PROPERTY: Score ---"

    ' PROPERTY: Score
    Private _Score As Double = 0
    Public Property Score() As Double
        Get
            Return _Score
        End Get
        Set(ByVal Value As Double)
            ' The "00000" format rounds to a whole number and pads to at least five digits, so
            ' 42.6 becomes "00043" before it is handed to ScoreAsString; values of 100000 or more
            ' produce longer strings.
            _Score = Value
            OnPropertyChanged("Score")
            ' Property ScoreAsString
            ScoreAsString = Score.ToString("00000")
        End Set
    End Property


#End Region

#Region "--- PROPERTY: Visibility ---"

    ' PROPERTY: Visibility
    Private _Visibility As Visibility = Windows.Visibility.Visible
    Public Property Visibility() As Visibility
        Get
            Return _Visibility
        End Get
        Set(ByVal Value As Visibility)
            _Visibility = Value
            OnPropertyChanged("Visibility")
            ' Any value other than Visible, whether Hidden or Collapsed, takes the else branch.
            ' Each call assigns a new brush and overwrites any Foreground or Opacity that was set
            ' directly, so those two must be set after Visibility when they need to differ from
            ' what it chooses.
            If (_Visibility = Windows.Visibility.Visible) Then
                ' Make the text of the object visible
                Foreground = New SolidColorBrush(Colors.WhiteSmoke)
                ' Make the object visible
                Opacity = 1
            Else
                ' Make the text of the object invisible
                Foreground = New SolidColorBrush(Colors.Transparent)
                ' Make the object invisible
                Opacity = 0
            End If
        End Set
    End Property

#End Region

#Region "--- PROPERTY: Opacity ---"

    ''' <summary>
    ''' This starts at 0 even though Visibility starts as Visible; it becomes 1 only once the
    ''' Visibility setter runs with Visible or Opacity is assigned directly.
    ''' </summary>
    Private _Opacity As Double = 0.0
    Public Property Opacity() As Double
        Get
            Return _Opacity
        End Get
        Set(ByVal Value As Double)
            _Opacity = Value
            OnPropertyChanged("Opacity")
        End Set
    End Property

#End Region

#Region "--- PROPERTY: Foreground ---"

    ' PROPERTY: Foreground
    Private _Foreground As New SolidColorBrush(Colors.WhiteSmoke)
    ''' <summary>
    ''' The Visibility setter replaces this brush on every assignment, so a brush set here survives
    ''' only until the next Visibility change.
    ''' </summary>
    Public Property Foreground() As SolidColorBrush
        Get
            Return _Foreground
        End Get
        Set(ByVal Value As SolidColorBrush)
            _Foreground = Value
            OnPropertyChanged("Foreground")
        End Set
    End Property
#End Region

#Region "--- PROPERTY: HighlightSolidColorBrush ---"

    ' PROPERTY: HighlightSolidColorBrush
    Private _HighlightSolidColorBrush As New SolidColorBrush(Colors.Transparent)
    Public Property HighlightSolidColorBrush() As SolidColorBrush
        Get
            Return _HighlightSolidColorBrush
        End Get
        Set(ByVal Value As SolidColorBrush)
            _HighlightSolidColorBrush = Value
            OnPropertyChanged("HighlightSolidColorBrush")
        End Set
    End Property
#End Region

#Region "--- PROPERTY: ScoreAsString ---"

    ' PROPERTY: ScoreAsString
    Private _ScoreAsString As String = "00000"
    Public Property ScoreAsString() As String
        Get
            Return _ScoreAsString
        End Get
        Set(ByVal Value As String)

            ' Values shorter than five characters are left-padded with zeros below, and longer
            ' ones are kept whole; an empty string becomes "00000" and "7" becomes "00007".
            _ScoreAsString = Value

            Select Case _ScoreAsString.Length
                Case 0
                    _ScoreAsString = "00000" & _ScoreAsString
                Case 1
                    _ScoreAsString = "0000" & _ScoreAsString
                Case 2
                    _ScoreAsString = "000" & _ScoreAsString
                Case 3
                    _ScoreAsString = "00" & _ScoreAsString
                Case 4
                    _ScoreAsString = "0" & _ScoreAsString
            End Select
            ' This notification carries the padded value and fires before the column properties
            ' change, so a listener reacting to it still sees the old columns.
            OnPropertyChanged("ScoreAsString")

            ' Each column takes one character counted from the right, so only the last five
            ' characters are used. "00427" gives 10000s "0", 1000s "0", 100s "4", 10s "2" and 1s
            ' "7", while "123456" shows 2, 3, 4, 5 and 6.
            Score1sColumn = _ScoreAsString.Substring(_ScoreAsString.Length - 1, 1)
            Score10sColumn = _ScoreAsString.Substring(_ScoreAsString.Length - 2, 1)
            Score100sColumn = _ScoreAsString.Substring(_ScoreAsString.Length - 3, 1)
            Score1000sColumn = _ScoreAsString.Substring(_ScoreAsString.Length - 4, 1)
            Score10000sColumn = _ScoreAsString.Substring(_ScoreAsString.Length - 5, 1)
            ' Leading zeros are blanked by four cumulative checks on the start of the
            ' five-character window, and the checks only ever write spaces, so their order does
            ' not change the result. The ones column is never blanked, so a score of zero still
            ' shows a single "0". Tracing "00427": the "0000" and "000" tests fail, "00" matches
            ' and blanks the 10000s and 1000s columns, and "0" blanks the 10000s column again,
            ' leaving "  427".
            If _ScoreAsString.Substring(_ScoreAsString.Length - 5, 4) = "0000" Then
                Score10000sColumn = " "
                Score1000sColumn = " "
                Score100sColumn = " "
                Score10sColumn = " "
            End If
            If _ScoreAsString.Substring(_ScoreAsString.Length - 5, 3) = "000" Then
                Score10000sColumn = " "
                Score1000sColumn = " "
                Score100sColumn = " "
            End If
            If _ScoreAsString.Substring(_ScoreAsString.Length - 5, 2) = "00" Then
                Score10000sColumn = " "
                Score1000sColumn = " "
            End If
            If _ScoreAsString.Substring(_ScoreAsString.Length - 5, 1) = "0" Then
                Score10000sColumn = " "
            End If
        End Set
    End Property

#End Region

#Region "--- PROPERTY: Score1sColumn ---"

    ' PROPERTY: Score1sColumn
    Private _Score1sColumn As String = String.Empty
    ''' <summary>
    ''' The five column properties start empty rather than matching the "00000" default of
    ''' ScoreAsString; they are filled only when ScoreAsString is assigned, either directly or
    ''' through Score.
    ''' </summary>
    Public Property Score1sColumn() As String
        Get
            Return _Score1sColumn
        End Get
        Set(ByVal Value As String)
            _Score1sColumn = Value
            OnPropertyChanged("Score1sColumn")
        End Set
    End Property

#End Region

#Region "--- PROPERTY: Score10sColumn ---"

    ' PROPERTY: Score10sColumn
    Private _Score10sColumn As String = String.Empty
    Public Property Score10sColumn() As String
        Get
            Return _Score10sColumn
        End Get
        Set(ByVal Value As String)
            _Score10sColumn = Value
            OnPropertyChanged("Score10sColumn")
        End Set
    End Property

#End Region

#Region "--- PROPERTY: Score100sColumn ---"

    ' PROPERTY: Score100sColumn
    Private _Score100sColumn As String = String.Empty
    Public Property Score100sColumn() As String
        Get
            Return _Score100sColumn
        End Get
        Set(ByVal Value As String)
            _Score100sColumn = Value
            OnPropertyChanged("Score100sColumn")
        End Set
    End Property

#End Region

#Region "--- PROPERTY: Score1000sColumn ---"

    ' PROPERTY: Score1000sColumn
    Private _Score1000sColumn As String = String.Empty
    Public Property Score1000sColumn() As String
        Get
            Return _Score1000sColumn
        End Get
        Set(ByVal Value As String)
            _Score1000sColumn = Value
            OnPropertyChanged("Score1000sColumn")
        End Set
    End Property

#End Region

#Region "--- PROPERTY: Score10000sColumn ---"

    ' PROPERTY: Score10000sColumn
    Private _Score10000sColumn As String = String.Empty
    Public Property Score10000sColumn() As String
        Get
            Return _Score10000sColumn
        End Get
        Set(ByVal Value As String)
            _Score10000sColumn = Value
            OnPropertyChanged("Score10000sColumn")
        End Set
    End Property

#End Region

#Region "--- PROPERTY: CenterAngle ---"

    ' PROPERTY: CenterAngle
    Private _CenterAngle As Double = 0
    ''' <summary>
    ''' CenterAngle, LeftEdgeAngle, TranslateX and TranslateY only store and notify; nothing in this
    ''' class computes them, so callers must assign them.
    ''' </summary>
    Public Property CenterAngle() As Double
        Get
            Return _CenterAngle
        End Get
        Set(ByVal Value As Double)
            _CenterAngle = Value
            OnPropertyChanged("CenterAngle")
        End Set
    End Property

#End Region

#Region "--- PROPERTY: LeftEdgeAngle ---"

    ' PROPERTY: LeftEdgeAngle
    Private _LeftEdgeAngle As Double = 0
    Public Property LeftEdgeAngle() As Double
        Get
            Return _LeftEdgeAngle
        End Get
        Set(ByVal Value As Double)
            _LeftEdgeAngle = Value
            OnPropertyChanged("LeftEdgeAngle")
        End Set
    End Property

#End Region

#Region "--- PROPERTY: TranslateX ---"

    ' PROPERTY: TranslateX
    Private _TranslateX As Double = 0
    Public Property TranslateX() As Double
        Get
            Return _TranslateX
        End Get
        Set(ByVal Value As Double)
            _TranslateX = Value
            OnPropertyChanged("TranslateX")
        End Set
    End Property

#End Region

#Region "--- PROPERTY: TranslateY ---"

    ' PROPERTY: TranslateY
    Private _TranslateY As Double = 0
    Public Property TranslateY() As Double
        Get
            Return _TranslateY
        End Get
        Set(ByVal Value As Double)
            _TranslateY = Value
            OnPropertyChanged("TranslateY")
        End Set
    End Property

#End Region

End Class
''' <summary>
''' This class models the team score values used in erasing tiles that no longer match the display size.
''' </summary>
Public Class TeamErasingParameters : Implements INotifyPropertyChanged

#Region "--- INotifyPropertyChanged Members ---"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

#End Region

#Region "--- PROPERTY: TranslateTransformXBeginTime ---"

    ' PROPERTY: TranslateTransformXBeginTime
    Private _TranslateTransformXBeginTime As TimeSpan = New TimeSpan(0, 0, 0)
    ''' <summary>
    ''' Every value here defaults to zero, and no setter derives another property, so each one must
    ''' be assigned by the caller.
    ''' </summary>
    Public Property TranslateTransformXBeginTime() As TimeSpan
        Get
            Return _TranslateTransformXBeginTime
        End Get
        Set(ByVal Value As TimeSpan)
            _TranslateTransformXBeginTime = Value
            OnPropertyChanged("TranslateTransformXBeginTime")
        End Set
    End Property

#End Region

#Region "--- PROPERTY: TranslateTransformYFrom ---"

    ' PROPERTY: TranslateTransformYFrom
    Private _TranslateTransformYFrom As Double = 0
    Public Property TranslateTransformYFrom() As Double
        Get
            Return _TranslateTransformYFrom
        End Get
        Set(ByVal Value As Double)
            _TranslateTransformYFrom = Value
            OnPropertyChanged("TranslateTransformYFrom")
        End Set
    End Property

#End Region

#Region "--- PROPERTY: TranslateTransformYTo ---"

    ' PROPERTY: TranslateTransformYTo
    Private _TranslateTransformYTo As Double = 0
    Public Property TranslateTransformYTo() As Double
        Get
            Return _TranslateTransformYTo
        End Get
        Set(ByVal Value As Double)
            _TranslateTransformYTo = Value
            OnPropertyChanged("TranslateTransformYTo")
        End Set
    End Property

#End Region

#Region "--- PROPERTY: TranslateTransformYBeginTime ---"

    ' PROPERTY: TranslateTransformYBeginTime
    Private _TranslateTransformYBeginTime As TimeSpan = New TimeSpan(0, 0, 0)
    Public Property TranslateTransformYBeginTime() As TimeSpan
        Get
            Return _TranslateTransformYBeginTime
        End Get
        Set(ByVal Value As TimeSpan)
            _TranslateTransformYBeginTime = Value
            OnPropertyChanged("TranslateTransformYBeginTime")
        End Set
    End Property

#End Region

    ''' <summary>
    ''' The constructor is empty; the field initializers alone set the zero defaults.
    ''' </summary>
    Public Sub New()

    End Sub

End Class
