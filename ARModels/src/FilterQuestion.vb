Imports System.ComponentModel

''' <summary>
''' One condition of a filter: the participants that chose any of AnswerOrdinals on the slide
''' whose ordinal is QuestionID.
''' </summary>
<Serializable()>
Public Class FilterQuestion
    Public Property QuestionID As Integer
    Public Property AnswerOrdinals As New BindingList(Of Integer)
End Class
