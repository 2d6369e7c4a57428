''' <summary>
''' Records the responses given to one answer of one question. The question and answer ordinals
''' identify the pair, FilterKeypadSerialNumber lists the keypads, and ResponseSpecificDetails
''' carries per-keypad extra data. Both lists stay Nothing until they are assigned. The
''' Common_Functions queries read FilterKeypadSerialNumber directly, so it must be set before they
''' run.
''' </summary>
Public Class ResponseSlide

    Private _questionOrdinal As Integer
    Public Property QuestionOrdinal() As Integer
        Get
            Return _questionOrdinal
        End Get

        Set(ByVal value As Integer)
            _questionOrdinal = value
        End Set
    End Property

    Private _answerOrdinal As Integer
    Public Property AnswerOrdinal() As Integer
        Get
            Return _answerOrdinal
        End Get

        Set(ByVal value As Integer)
            _answerOrdinal = value
        End Set
    End Property

    Private _FilterKeypadSerialNumber As List(Of String)
    Public Property FilterKeypadSerialNumber As List(Of String)

        Get
            Return _FilterKeypadSerialNumber
        End Get

        Set(ByVal value As List(Of String))
            _FilterKeypadSerialNumber = value
        End Set

    End Property

    Private _ResponseSpecificDetails As List(Of ResponseSpecificDetail)
    Public Property ResponseSpecificDetails As List(Of ResponseSpecificDetail)

        Get
            Return _ResponseSpecificDetails
        End Get

        Set(ByVal value As List(Of ResponseSpecificDetail))
            _ResponseSpecificDetails = value
        End Set

    End Property

End Class
