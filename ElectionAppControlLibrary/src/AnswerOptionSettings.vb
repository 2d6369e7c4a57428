' Holds a string-to-string map of answer options plus two third-answer flags.
Imports System.Collections.Generic

Public Class AnswerOptionSettings
    Public AnswerOptions As New Dictionary(Of String, String)
    Public Enable3rdAnswer As Boolean = True
    Public Count3rdAnswerVote As Boolean = False
End Class
