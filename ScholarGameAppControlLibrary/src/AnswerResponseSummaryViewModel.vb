' Holds the display state for one answer row in a slide's response summary: its ordinal, its
' correctness, its share and count of responses, and a bar width. From these it derives the
' display strings OrdinalLabel and PercentLabel, a Foreground brush and BarWidth, and raises
' PropertyChanged for each property so bound views refresh. A source setter writes a derived
' property through that property's own setter, so listeners get both notifications. IsCorrect and
' IsHighlighted both write Foreground, so whichever is set last decides the colour. BarWidth uses
' Width as it stands when PercentResponses is set, so Width should be set first.
Imports System.ComponentModel
Imports System.Windows.Media
Public Class AnswerResponseSummaryViewModel
    Implements INotifyPropertyChanged
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Alpha labels rows A. to J. and Numeric labels them 1., 2., and so on. The setters of both
    ''' OrdinalLabelType and Ordinal recompute the label, so the two can be set in either order.
    ''' </summary>
    Public Enum OrdinalLabelTypeEnumeration
        Alpha
        Numeric
    End Enum


    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises PropertyChanged with the name as given and does not check it against a real property,
    ''' so a misspelt name silently fails to refresh the view.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub


    Private _OrdinalLabelType As OrdinalLabelTypeEnumeration = OrdinalLabelTypeEnumeration.Alpha
    Public Property OrdinalLabelType As OrdinalLabelTypeEnumeration
        Get
            Return _OrdinalLabelType
        End Get
        Set(value As OrdinalLabelTypeEnumeration)
            _OrdinalLabelType = value
            OnPropertyChanged("OrdinalLabelType")
            ' Numeric gives, for Ordinal 3, the label "3.". Alpha offsets from the character code
            ' of A, so 3 gives "C.". Ordinals outside 1 to 10, including the default 0, give an
            ' empty label.
            If _OrdinalLabelType = OrdinalLabelTypeEnumeration.Numeric Then
                OrdinalLabel = _Ordinal & "."
            Else
                Select Case _Ordinal
                    Case 1 To 10
                        OrdinalLabel = ChrW(AscW("A"c) + _Ordinal - 1) & "."
                    Case Else
                        OrdinalLabel = ""
                End Select
            End If
        End Set
    End Property
    Private _Ordinal As Integer = 0
    Public Property Ordinal As Integer
        Get
            Return _Ordinal
        End Get
        Set(value As Integer)
            _Ordinal = value
            ' Gives the same Alpha mapping as the OrdinalLabelType setter, written out case by
            ' case; the two must be kept in step when either changes. OrdinalLabel is notified
            ' before Ordinal.
            If OrdinalLabelType = OrdinalLabelTypeEnumeration.Alpha Then
                Select Case _Ordinal
                    Case 1
                        OrdinalLabel = "A."
                    Case 2
                        OrdinalLabel = "B."
                    Case 3
                        OrdinalLabel = "C."
                    Case 4
                        OrdinalLabel = "D."
                    Case 5
                        OrdinalLabel = "E."
                    Case 6
                        OrdinalLabel = "F."
                    Case 7
                        OrdinalLabel = "G."
                    Case 8
                        OrdinalLabel = "H."
                    Case 9
                        OrdinalLabel = "I."
                    Case 10
                        OrdinalLabel = "J."
                    Case Else
                        OrdinalLabel = ""
                End Select
            Else
                OrdinalLabel = _Ordinal & "."
            End If
            OnPropertyChanged("Ordinal")
        End Set
    End Property

    Private _IsCorrect As Boolean = False
    Public Property IsCorrect As Boolean
        Get
            Return _IsCorrect
        End Get
        Set(value As Boolean)
            _IsCorrect = value
            ' Yellow marks a correct answer and white marks any other. A later IsHighlighted
            ' change replaces this brush.
            If _IsCorrect Then
                Foreground = Brushes.Yellow
            Else
                Foreground = Brushes.White
            End If
            OnPropertyChanged("IsCorrect")
        End Set
    End Property

    Private _ResultsType As SlideResponseSummaryViewModel.ResultsTypeEnum = SlideResponseSummaryViewModel.ResultsTypeEnum.Percent
    Public Property ResultsType As SlideResponseSummaryViewModel.ResultsTypeEnum
        Get
            Return _ResultsType
        End Get
        Set(value As SlideResponseSummaryViewModel.ResultsTypeEnum)
            _ResultsType = value
            OnPropertyChanged("ResultsType")
            ' Percent truncates rather than rounds, so 0.456 becomes 45.6 and then "45%". Numeric
            ' converts the count implicitly to text, so 7 gives "7".
            Select Case _ResultsType
                Case SlideResponseSummaryViewModel.ResultsTypeEnum.Percent
                    PercentLabel = Int(_PercentResponses * 100) & "%"
                Case SlideResponseSummaryViewModel.ResultsTypeEnum.Numeric
                    PercentLabel = _AbsoluteResponses
            End Select

        End Set
    End Property
    Private _PercentResponses As Single = 0
    Public Property PercentResponses As Single
        Get
            Return _PercentResponses
        End Get
        Set(value As Single)
            _PercentResponses = value 'Between 0.0 and 1.0
            OnPropertyChanged("PercentResponses")
            ' With the default Width of 300 and a fraction of 0.25, the bar is 75 wide. A later
            ' change to Width does not update BarWidth.
            BarWidth = Width * _PercentResponses
            ' In Numeric mode the fraction is still stored, and the ResultsType setter turns it
            ' into a label if the mode later switches to Percent.
            If ResultsType = SlideResponseSummaryViewModel.ResultsTypeEnum.Percent Then
                PercentLabel = Int(_PercentResponses * 100) & "%"
            End If
        End Set
    End Property

    Private _AbsoluteResponses As Integer
    Public Property AbsoluteResponses As Integer
        Get
            Return _AbsoluteResponses
        End Get
        Set(value As Integer)
            _AbsoluteResponses = value
            OnPropertyChanged("AbsoluteResponses")
            ' In Percent mode the count is stored without touching the label, so it appears only
            ' once ResultsType becomes Numeric.
            If ResultsType = SlideResponseSummaryViewModel.ResultsTypeEnum.Numeric Then
                PercentLabel = _AbsoluteResponses
            End If
        End Set
    End Property
    Private _Width As Double = 300
    Public Property Width As Double
        Get
            Return _Width
        End Get
        Set(value As Double)
            ' Only stores the width; BarWidth is recomputed on the next PercentResponses set.
            _Width = value
            OnPropertyChanged("Width")
        End Set
    End Property

    Private _IsHighlighted As Boolean
    Public Property IsHighlighted As Boolean
        Get
            Return _IsHighlighted
        End Get
        Set(value As Boolean)
            _IsHighlighted = value
            OnPropertyChanged("IsHighlighted")
            ' Gold marks the highlighted row and gray marks the others. Each call creates a new
            ' brush rather than reusing one.
            If _IsHighlighted Then
                Foreground = New SolidColorBrush(Colors.Gold)
            Else
                Foreground = New SolidColorBrush(Colors.Gray)
            End If
        End Set
    End Property
    ''' <summary>
    ''' OrdinalLabel and PercentLabel are derived values. Setting them directly holds only until the
    ''' next change to the properties they come from.
    ''' </summary>
    Private _OrdinalLabel As String = String.Empty
    Public Property OrdinalLabel As String
        Get
            Return _OrdinalLabel
        End Get
        Set(value As String)
            _OrdinalLabel = value
            OnPropertyChanged("OrdinalLabel")
        End Set
    End Property

    Private _PercentLabel As String = String.Empty
    Public Property PercentLabel As String
        Get
            Return _PercentLabel
        End Get
        Set(value As String)
            _PercentLabel = value
            OnPropertyChanged("PercentLabel")
        End Set
    End Property

    Private _Foreground As SolidColorBrush = New SolidColorBrush(Colors.Gold)
    Public Property Foreground As SolidColorBrush
        Get
            Return _Foreground
        End Get
        Set(value As SolidColorBrush)
            _Foreground = value
            OnPropertyChanged("Foreground")
        End Set
    End Property

    ''' <summary>
    ''' Written only by the PercentResponses setter, and stays 0 until that is first set.
    ''' </summary>
    Private _BarWidth As Double = 0
    Public Property BarWidth As Double
        Get
            Return _BarWidth
        End Get
        Set(value As Double)
            _BarWidth = value
            OnPropertyChanged("BarWidth")
        End Set
    End Property

End Class
