''' <summary>
''' Record tying a team's score to a presentation and a slide through string IDs. Score is kept as a
''' string, so comparing or summing scores needs the caller to parse it first, and all four fields
''' start as Nothing.
''' </summary>
Public Class TeamScores
    Private _presentationID As String
    Public Property PresentationID() As String
        Get
            Return _presentationID
        End Get
        Set(value As String)
            _presentationID = value
        End Set
    End Property
    Private _slideID As String
    Public Property SlideID() As String
        Get
            Return _slideID
        End Get
        Set(value As String)
            _slideID = value
        End Set
    End Property
    Private _teamName As String
    Public Property TeamName() As String
        Get
            Return _teamName
        End Get
        Set(value As String)
            _teamName = value
        End Set
    End Property
    Private _score As String
    Public Property Score() As String
        Get
            Return _score
        End Get
        Set(value As String)
            _score = value
        End Set
    End Property

End Class
