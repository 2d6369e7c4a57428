''' <summary>
''' Turns an exception into a new plain Exception and throws it. The message starts with "Error: "
''' and the context text, followed by the messages of the exception and up to four nested inner
''' exceptions, one per line. HandleException never returns normally. The thrown exception carries
''' no InnerException and none of the original stack trace.
''' </summary>
Public Class Helper

    Public Sub HandleException(ByVal TargetException As Exception, ByVal ContextMessage As String)
        Dim ExceptionMessage As String = String.Empty

        ExceptionMessage = "Error: " & ContextMessage & ControlChars.NewLine & TargetException.Message
        If TargetException.InnerException IsNot Nothing Then
            ExceptionMessage = ExceptionMessage & ControlChars.NewLine & TargetException.InnerException.Message
            If TargetException.InnerException.InnerException IsNot Nothing Then
                ExceptionMessage = ExceptionMessage & ControlChars.NewLine & TargetException.InnerException.InnerException.Message
                If TargetException.InnerException.InnerException.InnerException IsNot Nothing Then
                    ExceptionMessage = ExceptionMessage & ControlChars.NewLine & TargetException.InnerException.InnerException.InnerException.Message
                    If TargetException.InnerException.InnerException.InnerException.InnerException IsNot Nothing Then
                        ExceptionMessage = ExceptionMessage & ControlChars.NewLine & TargetException.InnerException.InnerException.InnerException.InnerException.Message
                    End If
                End If
            End If
        End If

        Throw New System.Exception(ExceptionMessage)
    End Sub

End Class
