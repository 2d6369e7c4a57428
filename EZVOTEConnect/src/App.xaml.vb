Imports ElectionAppControlLibrary

Class Application
    ' Application-level events, such as Startup, Exit, and DispatcherUnhandledException
    ' can be handled in this file.

    Private Sub Application_DispatcherUnhandledException(sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        Dim ex As Exception = e.Exception
        Dim fullError As String = String.Empty
        ' Collects every message down the inner-exception chain, one per line.
        While ex IsNot Nothing
            fullError = fullError + ex.Message + vbCrLf
            ex = ex.InnerException
        End While
        MsgBox(fullError)
        ' Marking it handled keeps the application running after the message box.
        e.Handled = True
    End Sub

End Class
