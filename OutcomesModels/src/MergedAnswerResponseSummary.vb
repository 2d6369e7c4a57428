''' <summary>
''' Holds one answer option's tally within a merged question summary: ordinal, display letter, text,
''' response count, points, weight, correctness and group name. Each setter stores its value and
''' raises PropertyChanged with the property's name so bound views refresh. Setting AnswerOrdinal
''' also derives AnswerLabel, which fires a second notification. MergedResponseSummary keeps these
''' in a list and TotalResponseCount adds up their ResponseCount values.
''' </summary>
<Serializable()> _
Public Class MergedAnswerResponseSummary
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' The name passed must match the property's name exactly, or bindings listening for that
    ''' property will not refresh.
    ''' </summary>
    Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _AnswerOrdinal As Integer
    Property AnswerOrdinal() As Integer
        Get
            Return _AnswerOrdinal
        End Get
        Set(ByVal value As Integer)
            _AnswerOrdinal = value
            ' The ordinal notification fires before the label is updated, so a handler reading
            ' AnswerLabel at this point still sees the previous letter.
            OnPropertyChanged("AnswerOrdinal")

            ' Ordinals 1 to 10 map to letters A to J. For example, setting 3 stores "C" and raises
            ' AnswerLabel after AnswerOrdinal. Any other value, such as 0, a negative number or
            ' 11, leaves AnswerLabel as it was, so a stale letter can remain.
            Select Case _AnswerOrdinal
                Case 1
                    Me.AnswerLabel = "A"
                Case 2
                    Me.AnswerLabel = "B"
                Case 3
                    Me.AnswerLabel = "C"
                Case 4
                    Me.AnswerLabel = "D"
                Case 5
                    Me.AnswerLabel = "E"
                Case 6
                    Me.AnswerLabel = "F"
                Case 7
                    Me.AnswerLabel = "G"
                Case 8
                    Me.AnswerLabel = "H"
                Case 9
                    Me.AnswerLabel = "I"
                Case 10
                    Me.AnswerLabel = "J"
            End Select

        End Set
    End Property

    ''' <summary>
    ''' Can also be set directly, but a later AnswerOrdinal assignment in the range 1 to 10
    ''' overwrites it.
    ''' </summary>
    Private _AnswerLabel As String
    Property AnswerLabel() As String
        Get
            Return _AnswerLabel
        End Get
        Set(ByVal Value As String)
            _AnswerLabel = Value
            OnPropertyChanged("AnswerLabel")
        End Set
    End Property

    Private _AnswerText As String
    Property AnswerText() As String
        Get
            Return _AnswerText
        End Get
        Set(ByVal Value As String)
            _AnswerText = Value
            OnPropertyChanged("AnswerText")
        End Set
    End Property

    ''' <summary>
    ''' MergedResponseSummary.TotalResponseCount adds this value across all answers of a question.
    ''' </summary>
    Private _ResponseCount As Integer
    Property ResponseCount() As Integer
        Get
            Return _ResponseCount
        End Get
        Set(ByVal Value As Integer)
            _ResponseCount = Value
            OnPropertyChanged("ResponseCount")
        End Set
    End Property

    Private _AnswerPoints As Integer = 0
    Property AnswerPoints() As Integer
        Get
            Return _AnswerPoints
        End Get
        Set(ByVal Value As Integer)
            _AnswerPoints = Value
            OnPropertyChanged("AnswerPoints")
        End Set
    End Property

    ''' <summary>
    ''' Starts at 1, while AnswerPoints starts at 0, so a newly created item has a nonzero weight.
    ''' </summary>
    Private _AnswerWeight As Integer = 1
    Property AnswerWeight() As Integer
        Get
            Return _AnswerWeight
        End Get
        Set(ByVal Value As Integer)
            _AnswerWeight = Value
            OnPropertyChanged("AnswerWeight")
        End Set
    End Property

    ''' <summary>
    ''' Starts as False, so an answer counts as incorrect until this is set.
    ''' </summary>
    Private _AnswerIsCorrect As Boolean = False
    Property AnswerIsCorrect() As Boolean
        Get
            Return _AnswerIsCorrect
        End Get
        Set(ByVal Value As Boolean)
            _AnswerIsCorrect = Value
            OnPropertyChanged("AnswerIsCorrect")
        End Set
    End Property

    Private _AnswerGroupName As String
    Property AnswerGroupName() As String
        Get
            Return _AnswerGroupName
        End Get
        Set(ByVal Value As String)
            _AnswerGroupName = Value
            OnPropertyChanged("AnswerGroupName")
        End Set
    End Property


End Class
