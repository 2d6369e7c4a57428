' Mutable record for one question, pairing its ordinal and text with a video duration, several
' behavior flags and free-text meeting fields. Each property reads and writes its own backing
' field directly, with no validation and no checks between related flags, so callers must keep
' them consistent.
Imports System.Resources

Public Class Question
    Private _questionOrdinal As Integer
    Public Property QuestionOrdinal() As Integer
        Get
            Return _questionOrdinal
        End Get
        Set(value As Integer)
            _questionOrdinal = value
        End Set
    End Property
    Private _questionText As String
    Public Property QuestionText() As String
        Get
            Return _questionText
        End Get
        Set(value As String)
            _questionText = value
        End Set
    End Property
    ''' <summary>
    ''' Unsigned, so a negative duration cannot be stored; values run from 0 up to UInteger.MaxValue
    ''' seconds, and 0 is the value when unset.
    ''' </summary>
    Private _VideoLengthInSeconds As UInteger

    Public Property VideoLengthInSeconds() As UInteger
        Get
            Return _VideoLengthInSeconds
        End Get
        Set(value As UInteger)
            _VideoLengthInSeconds = value
        End Set
    End Property


    ''' <summary>
    ''' Starts False, so the opt-in described below is off for every new question.
    ''' </summary>
    Private _Count3rdAnswerVote As Boolean = False
    ''' <summary>
    ''' If a third answer holds a custom threshold percent this field must be set to true in order to count third answer as thersholds' corresponding votes.
    ''' </summary>
    Public Property Count3rdAnswerVote() As Boolean
        Get
            Return _Count3rdAnswerVote
        End Get
        Set(value As Boolean)
            _Count3rdAnswerVote = value
        End Set
    End Property

    ''' <summary>
    ''' Starts False, so a question is not anonymous unless set.
    ''' </summary>
    Private _IsAnonymous As Boolean = False
    Public Property IsAnonymous() As Boolean
        Get
            Return _IsAnonymous
        End Get
        Set(value As Boolean)
            _IsAnonymous = value
        End Set
    End Property

    ''' <summary>
    ''' The lower-case text fields from here to notes start as Nothing rather than an empty string,
    ''' so readers should check for Nothing before using them.
    ''' </summary>
    Private _motion As String
    Public Property motion() As String
        Get
            Return _motion
        End Get
        Set(value As String)
            _motion = value
        End Set
    End Property

    Private _second As String
    Public Property second() As String
        Get
            Return _second
        End Get
        Set(value As String)
            _second = value
        End Set
    End Property

    Private _resultStatus As String
    Public Property resultStatus() As String
        Get
            Return _resultStatus
        End Get
        Set(value As String)
            _resultStatus = value
        End Set
    End Property
    Private _notes As String
    Public Property notes() As String
        Get
            Return _notes
        End Get
        Set(value As String)
            _notes = value
        End Set
    End Property

    ''' <summary>
    ''' Has no initializer, so this and IsVotingTopic start False by Boolean default.
    ''' </summary>
    Private _IsAnswerGrid As Boolean
    Public Property IsAnswerGrid As Boolean
        Get
            Return _IsAnswerGrid
        End Get
        Set(value As Boolean)
            _IsAnswerGrid = value
        End Set
    End Property

    Private _IsVotingTopic As Boolean
    Public Property IsVotingTopic As Boolean
        Get
            Return _IsVotingTopic
        End Get
        Set(value As Boolean)
            _IsVotingTopic = value
        End Set
    End Property

    
End Class
