' Data holders that summarise a quiz session by question. QuestionResponseSummary carries one
' question's text, tag and image path, together with two lists: one AnswerResponseSummary for each
' answer option and one TeamScoreSummary for each team. Its TotalResponseCount is not stored but
' is summed from the answer list each time it is read. AnswerResponseSummary turns its ordinal
' into a letter label, and TeamScoreSummary turns its numeric scores into display strings. For
' that formatting to apply, NumberOfDecimalPlacesToDisplay has to be set before the scores are.
Imports System.ComponentModel

''' <summary>
''' Contains values extracted from the database to provide a summary of the responses and scores for each question
''' in the quiz session.
''' </summary>
Public Class QuestionResponseSummary
    Implements INotifyPropertyChanged

#Region "Implement the Interface"
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Passes Me as the sender, so a handler can tell which summary changed.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

#Region "Properties"
    Private _QuestionOrdinal As Integer
    Public Property QuestionOrdinal() As Integer
        Get
            Return _QuestionOrdinal
        End Get
        Set(ByVal value As Integer)
            _QuestionOrdinal = value
            OnPropertyChanged("QuestionOrdinal")
        End Set
    End Property

    ''' <summary>
    ''' Starting at String.Empty rather than Nothing lets readers use the text without a null check;
    ''' the setter can still store Nothing.
    ''' </summary>
    Private _QuestionText As String = String.Empty
    Public Property QuestionText() As String
        Get
            Return _QuestionText
        End Get
        Set(ByVal value As String)
            _QuestionText = value
            OnPropertyChanged("QuestionText")
        End Set
    End Property

    Private _QuestionTag As String = String.Empty
    Public Property QuestionTag() As String
        Get
            Return _QuestionTag
        End Get
        Set(ByVal value As String)
            _QuestionTag = value
            OnPropertyChanged("QuestionTag")
        End Set
    End Property

    Private _QuestionImageFilePath As String = String.Empty
    Public Property QuestionImageFilePath() As String
        Get
            Return _QuestionImageFilePath
        End Get
        Set(ByVal value As String)
            _QuestionImageFilePath = value
            OnPropertyChanged("QuestionImageFilePath")
        End Set
    End Property

    ''' <summary>
    ''' This field only accumulates the running sum inside the getter, which resets it to zero first
    ''' so that repeated reads do not double count. Nothing in this class raises a change
    ''' notification for TotalResponseCount, so a change to a ResponseCount shows up only when the
    ''' property is read again. For example, counts of 3, 5 and 0 give 8, and an empty list gives 0.
    ''' </summary>
    Private _TotalResponseCount As Integer = 0
    Public ReadOnly Property TotalResponseCount() As Integer
        Get
            _TotalResponseCount = 0
            ' The loop walks whichever list instance is current, so if AnswerResponseSummaries has
            ' been set to Nothing, For Each throws a NullReferenceException.
            For Each AnswerResponseSummary As AnswerResponseSummary In _AnswerResponseSummaries
                _TotalResponseCount += AnswerResponseSummary.ResponseCount
            Next AnswerResponseSummary
            Return _TotalResponseCount
        End Get
    End Property

    Private _AnswerResponseSummaries As New BindingList(Of AnswerResponseSummary)
    Public Property AnswerResponseSummaries() As BindingList(Of AnswerResponseSummary)
        Get
            Return _AnswerResponseSummaries
        End Get
        Set(ByVal value As BindingList(Of AnswerResponseSummary))
            ' Replacing the list raises notification for AnswerResponseSummaries only, not for the
            ' total derived from it.
            _AnswerResponseSummaries = value
            OnPropertyChanged("AnswerResponseSummaries")
        End Set
    End Property

    Private _TeamScoreSummaries As New BindingList(Of TeamScoreSummary)
    Public Property TeamScoreSummaries() As BindingList(Of TeamScoreSummary)
        Get
            Return _TeamScoreSummaries
        End Get
        Set(ByVal value As BindingList(Of TeamScoreSummary))
            ' The setter raises notification for the list reference only; adding or removing teams
            ' is reported by the BindingList's own events.
            _TeamScoreSummaries = value
            OnPropertyChanged("TeamScoreSummaries")
        End Set
    End Property
#End Region

End Class

''' <summary>
''' Used to capture the response counts for each question response option in the QuestionResponseSummary file.
''' </summary>
Public Class AnswerResponseSummary
    Implements INotifyPropertyChanged

#Region "Implement the Interface"
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

#Region "Properties"
    Private _AnswerOrdinal As Integer
    Public Property AnswerOrdinal() As Integer
        Get
            Return _AnswerOrdinal
        End Get
        Set(ByVal value As Integer)
            _AnswerOrdinal = value
            OnPropertyChanged("AnswerOrdinal")
            ' Maps ordinals 1 through 10 to the letters A through J, so 3 gives "C". Any other
            ' value, such as 0, a negative number or 11, matches no case and leaves AnswerLabel as
            ' it was, which is Nothing if it was never set. A matched case goes through the
            ' AnswerLabel property, so one set can raise two notifications.
            Select Case _AnswerOrdinal
                Case 1
                    AnswerLabel = "A"
                Case 2
                    AnswerLabel = "B"
                Case 3
                    AnswerLabel = "C"
                Case 4
                    AnswerLabel = "D"
                Case 5
                    AnswerLabel = "E"
                Case 6
                    AnswerLabel = "F"
                Case 7
                    AnswerLabel = "G"
                Case 8
                    AnswerLabel = "H"
                Case 9
                    AnswerLabel = "I"
                Case 10
                    AnswerLabel = "J"
            End Select
        End Set
    End Property

    Private _AnswerLabel As String
    ''' <summary>
    ''' The label can also be assigned directly, but the next set of AnswerOrdinal within 1 to 10
    ''' overwrites it.
    ''' </summary>
    Public Property AnswerLabel() As String
        Get
            Return _AnswerLabel
        End Get
        Set(ByVal value As String)
            _AnswerLabel = value
            OnPropertyChanged("AnswerLabel")
        End Set

    End Property

    Private _AnswerText As String
    Public Property AnswerText() As String
        Get
            Return _AnswerText
        End Get
        Set(ByVal value As String)
            _AnswerText = value
            OnPropertyChanged("AnswerText")
        End Set
    End Property

    Private _ResponseCount As Integer
    ''' <summary>
    ''' Each answer's count is added into QuestionResponseSummary.TotalResponseCount whenever that
    ''' total is read.
    ''' </summary>
    Public Property ResponseCount() As Integer
        Get
            Return _ResponseCount
        End Get
        Set(ByVal value As Integer)
            _ResponseCount = value
            OnPropertyChanged("ResponseCount")
        End Set
    End Property

    Private _AnswerIsCorrect As Boolean = False
    Public Property AnswerIsCorrect() As Boolean
        Get
            Return _AnswerIsCorrect
        End Get
        Set(ByVal value As Boolean)
            _AnswerIsCorrect = value
            OnPropertyChanged("AnswerIsCorrect")
        End Set
    End Property
#End Region

End Class

''' <summary>
''' Used to capture the slide score and total score for each of the teams in the session for the question.
''' </summary>
Public Class TeamScoreSummary
    Implements INotifyPropertyChanged

#Region "Implement the Interface"
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

#Region "Properties"
    Private _TeamOrdinal As Integer
    Public Property TeamOrdinal() As Integer
        Get
            Return _TeamOrdinal
        End Get
        Set(ByVal value As Integer)
            _TeamOrdinal = value
            OnPropertyChanged("TeamOrdinal")
        End Set
    End Property

    Private _TeamName As String
    Public Property TeamName() As String
        Get
            Return _TeamName
        End Get
        Set(ByVal value As String)
            _TeamName = value
            OnPropertyChanged("TeamName")
        End Set
    End Property

    Private _TeamSlideScore As Double
    Public Property TeamSlideScore() As Double
        Get
            Return _TeamSlideScore
        End Get
        Set(ByVal value As Double)
            _TeamSlideScore = value
            OnPropertyChanged("TeamSlideScore")
            ' The format is picked from NumberOfDecimalPlacesToDisplay as it stands at the moment
            ' of this set. For example, 7.256 becomes "7" with 0 places and "7.26" with 2.
            ' ToString uses the current culture, so the decimal separator can be a comma.
            Select Case NumberOfDecimalPlacesToDisplay
                Case 0
                    TeamSlideScoreToDisplay = TeamSlideScore.ToString("0")
                Case 1
                    TeamSlideScoreToDisplay = TeamSlideScore.ToString("0.0")
                Case 2
                    TeamSlideScoreToDisplay = TeamSlideScore.ToString("0.00")
                ' Any unsupported place count, such as 3 or -1, falls back to whole numbers.
                Case Else
                    TeamSlideScoreToDisplay = TeamSlideScore.ToString("0")
            End Select
        End Set
    End Property

    Private _TeamTotalScore As Double
    Public Property TeamTotalScore() As Double
        Get
            Return _TeamTotalScore
        End Get
        Set(ByVal value As Double)
            _TeamTotalScore = value
            OnPropertyChanged("TeamTotalScore")
            ' The total score follows the same place-count rules as the slide score, so 12.5 with
            ' 1 place gives "12.5" and with 0 places gives a whole number.
            Select Case NumberOfDecimalPlacesToDisplay
                Case 0
                    TeamTotalScoreToDisplay = TeamTotalScore.ToString("0")
                Case 1
                    TeamTotalScoreToDisplay = TeamTotalScore.ToString("0.0")
                Case 2
                    TeamTotalScoreToDisplay = TeamTotalScore.ToString("0.00")
                Case Else
                    TeamTotalScoreToDisplay = TeamTotalScore.ToString("0")
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Changing this value does not rebuild the existing display strings. It only affects scores
    ''' set afterwards, so it has to be assigned before TeamSlideScore and TeamTotalScore.
    ''' </summary>
    Private _NumberOfDecimalPlacesToDisplay As Integer = 0
    Public Property NumberOfDecimalPlacesToDisplay() As Integer
        Get
            Return _NumberOfDecimalPlacesToDisplay
        End Get
        Set(ByVal value As Integer)
            _NumberOfDecimalPlacesToDisplay = value
            OnPropertyChanged("NumberOfDecimalPlacesToDisplay")
        End Set
    End Property

    ''' <summary>
    ''' Starts at "0" to match the default score of zero under the default of no decimal places, so
    ''' the display has text before any score is set.
    ''' </summary>
    Private _TeamSlideScoreToDisplay As String = "0"
    Public Property TeamSlideScoreToDisplay() As String
        Get
            Return _TeamSlideScoreToDisplay
        End Get
        Set(ByVal value As String)
            _TeamSlideScoreToDisplay = value
            OnPropertyChanged("TeamSlideScoreToDisplay")
        End Set
    End Property

    Private _TeamTotalScoreToDisplay As String = "0"
    ''' <summary>
    ''' This string is written by the TeamTotalScore setter, but it can also be assigned directly
    ''' and will then differ from the numeric total until the score is set again.
    ''' </summary>
    Public Property TeamTotalScoreToDisplay() As String
        Get
            Return _TeamTotalScoreToDisplay
        End Get
        Set(ByVal value As String)
            _TeamTotalScoreToDisplay = value
            OnPropertyChanged("TeamTotalScoreToDisplay")
        End Set
    End Property
#End Region

End Class
