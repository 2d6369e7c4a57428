''' <summary>
''' Plain mutable record of one answer entry: two integer ordinals, its text, a correctness flag and
''' a point value. Each property reads and writes its own backing field with no checks, so callers
''' must validate the values and keep the flag and the points consistent.
''' </summary>
Public Class Answer
    Private _questionOrdinal As Integer
    Public Property QuestionOrdinal() As Integer
        Get
            Return _questionOrdinal
        End Get
        Set(value As Integer)
            _questionOrdinal = value
        End Set
    End Property
    Private _answerOrdinal As Integer
    Public Property AnswerOrdinal() As Integer
        Get
            Return _answerOrdinal
        End Get
        Set(value As Integer)
            _answerOrdinal = value
        End Set
    End Property
    Private _answerText As String
    Public Property AnswerText() As String
        Get
            Return _answerText
        End Get
        Set(value As String)
            _answerText = value
        End Set
    End Property

    ''' <summary>
    ''' Starts False, so an answer counts as not correct until a caller sets it.
    ''' </summary>
    Private _isCorrectAnswer As Boolean = False
    Public Property IsCorrectAnswer() As Boolean
        Get
            Return _isCorrectAnswer
        End Get
        Set(value As Boolean)
            _isCorrectAnswer = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at zero, and negative values are stored as given.
    ''' </summary>
    Private _answerPoints As Integer = 0
    Public Property AnswerPoints() As Integer
        Get
            Return _answerPoints
        End Get
        Set(value As Integer)
            _answerPoints = value
        End Set
    End Property

End Class
