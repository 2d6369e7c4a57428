''' <summary>
''' Holds one question's slide link, text, team-scoring flag, and correct and incorrect values, all
''' as strings.
''' </summary>
Public Class Question
    Public Property slideID As String
    Public Property slideType As String
    Public Property questionText As String
    Public Property teamScoringFlag As String
    Public Property correctValue As String
    Public Property incorrectValue As String

End Class
