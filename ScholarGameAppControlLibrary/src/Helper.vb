''' <summary>
''' Collects the message of an exception and of each inner exception under a context line, one per
''' line. When IsFatal is set it throws a new Exception carrying that text; otherwise it shows the
''' text in a message box.
''' </summary>
Public Class Helper
    Sub HandleException(ByVal TargetException As Exception,
                        ByVal ContextMessage As String,
                        ByVal IsFatal As Boolean)
        'assemble error message
        Dim InnerException As Exception = TargetException
        Dim ErrorMessage As String = ContextMessage & vbNewLine
        Do While (InnerException IsNot Nothing)
            ErrorMessage += InnerException.Message & vbNewLine
            InnerException = InnerException.InnerException
        Loop

        'throw exception
        If IsFatal Then
            Throw New Exception(ErrorMessage)
        Else
            MsgBox(ErrorMessage)
        End If
    End Sub
End Class
