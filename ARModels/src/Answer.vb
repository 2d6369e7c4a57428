Imports System.ComponentModel

''' <summary>
''' One answer of a game question. The response counts are worked out when the results are shown
''' and are not saved with the session.
''' </summary>
<Serializable()>
Public Class Answer
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' The event is left out of serialization, so views subscribed to an answer are not written
    ''' into the saved session with it.
    ''' </summary>
    <NonSerialized()>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Any caller can raise a change for any name. A raise with no subscribers does nothing, so
    ''' this is harmless before views bind.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Same members, in the same order, as PollModels.Answer.OrdinalLabelTypeEnumeration.
    ''' </summary>
    Public Enum OrdinalLabelTypeEnumeration
        ''' <summary>
        ''' Binary serialization stores these as numbers (Alpha 0, Numeric 1), so their order must
        ''' not change.
        ''' </summary>
        Alpha
        Numeric
    End Enum

    Private _AnswerOrdinal As Integer
    ''' <summary>
    ''' Every setter in this class raises PropertyChanged on each assignment, even when the new
    ''' value equals the old one.
    ''' </summary>
    Public Property AnswerOrdinal() As Integer
        Get
            Return _AnswerOrdinal
        End Get
        Set(ByVal value As Integer)
            _AnswerOrdinal = value
            OnPropertyChanged("AnswerOrdinal")
        End Set
    End Property
    Private _AnswerText As String = String.Empty
    Public Property AnswerText() As String
        Get
            Return _AnswerText
        End Get
        Set(ByVal value As String)
            _AnswerText = value
            OnPropertyChanged("AnswerText")
        End Set
    End Property
    Private _AnswerIsCorrect As Boolean
    Public Property AnswerIsCorrect() As Boolean
        Get
            Return _AnswerIsCorrect
        End Get
        Set(ByVal value As Boolean)
            _AnswerIsCorrect = value
            OnPropertyChanged("AnswerIsCorrect")
        End Set
    End Property
    Private _AnswerPoints As Integer
    ''' <summary>
    ''' ReCaclulateTeamScores and CalculateTeamSlideScore multiply this by the share of a team's
    ''' responses that chose this answer. For example, 10 points with 3 of 4 responses gives 7.5.
    ''' </summary>
    Public Property AnswerPoints() As Integer
        Get
            Return _AnswerPoints
        End Get
        Set(ByVal value As Integer)
            _AnswerPoints = value
            OnPropertyChanged("AnswerPoints")
        End Set
    End Property
    ''' <summary>
    ''' New answers are labelled alphabetically unless a caller sets Numeric.
    ''' </summary>
    Private _OrdinalLabelType As OrdinalLabelTypeEnumeration = OrdinalLabelTypeEnumeration.Alpha
    Public Property OrdinalLabelType() As OrdinalLabelTypeEnumeration
        Get
            Return _OrdinalLabelType
        End Get
        Set(ByVal value As OrdinalLabelTypeEnumeration)
            _OrdinalLabelType = value
            OnPropertyChanged("OrdinalLabelType")
        End Set
    End Property
    ''' <summary>
    ''' Excluded from serialization, so after a session is loaded this count reads 0 until results
    ''' are worked out again.
    ''' </summary>
    <NonSerialized()> Private _LastCalculatedResponseCount As Integer
    Public Property LastCalculatedResponseCount() As Integer
        Get
            Return _LastCalculatedResponseCount
        End Get
        Set(ByVal value As Integer)
            _LastCalculatedResponseCount = value
            OnPropertyChanged("LastCalculatedResponseCount")
        End Set
    End Property
    ''' <summary>
    ''' Also excluded from serialization, so it resets to 0.0 on load along with the count above.
    ''' </summary>
    <NonSerialized()> Private _LastCalculatedPercentResponseCount As Double
    Public Property LastCalculatedPercentResponseCount() As Double
        Get
            Return _LastCalculatedPercentResponseCount
        End Get
        Set(ByVal value As Double)
            _LastCalculatedPercentResponseCount = value
            OnPropertyChanged("LastCalculatedPercentResponseCount")
        End Set
    End Property
End Class
