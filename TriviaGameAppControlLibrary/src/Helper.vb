''' <summary>
''' Joins a context label and the messages of an exception and each of its inner exceptions, one per
''' line, then either throws them as a new exception or shows them in a message box.
''' </summary>
Public Class Helper
    Public Sub HandleException(ByVal TargetException As System.Exception, ByVal ContextMessage As String, ByVal IsFatal As Boolean)
        Dim ExceptionMessage As String = ContextMessage & vbCrLf
        Dim CurrentException As Exception = TargetException
        While CurrentException IsNot Nothing
            ExceptionMessage &= CurrentException.Message & vbCrLf

            ' Step up to the inner exception.
            CurrentException = CurrentException.InnerException
        End While

        If IsFatal Then
            Throw New Exception(ExceptionMessage)
        Else
            MsgBox(ExceptionMessage)
        End If
    End Sub
End Class
