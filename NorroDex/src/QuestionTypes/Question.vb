Namespace QuestionTypes
    ''' <summary>
    ''' Common base of the question types that a poll can be opened with.
    ''' </summary>
    Public MustInherit Class Question
    End Class
End Namespace
