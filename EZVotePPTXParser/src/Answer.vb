''' <summary>
''' Holds one answer option belonging to a slide, with every field kept as a string, including the
''' correctness flag and the point value.
''' </summary>
Public Class Answer
    Public Property slideID As String
    Public Property slideType As String
    Public Property answerID As String
    Public Property answerText As String
    Public Property isCorrect As String
    Public Property pointValue As String
End Class
