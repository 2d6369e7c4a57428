' Wraps a caught exception with context text in a new exception that is always thrown.
Imports System.Reflection
Imports System.Windows
Friend Class ExceptionHandler

    Friend Shared Sub HandleException(ByVal TargetMessage As String, ByVal TargetException As Exception)
        Throw New Exception(TargetMessage, TargetException)
    End Sub
End Class
