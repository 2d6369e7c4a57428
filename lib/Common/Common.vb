''' <summary>
''' Helpers that the model libraries (ARModels, OutcomesModels, PollModels, SubscriptionModels)
''' share: error reporting, new keys and the metadata marker for values that are Nothing.
''' </summary>
Public Module Common

    ''' <summary>
    ''' Stored in a metadata collection in place of a value that is Nothing, since a
    ''' NameValueCollection written to blob metadata can't hold Nothing.
    ''' </summary>
    Public ReadOnly MetaDataWhenValueIsNothing As String = "#Nothing#"

    Private _Logger As LoggingLibrary.Logging

    ''' <summary>
    ''' Logs the exception under the caller's label and returns, so the model keeps what it had
    ''' reached before the error.
    ''' </summary>
    Public Sub HandleException(ByVal Message As String, ByVal TargetException As Exception)
        Try
            If _Logger Is Nothing Then _Logger = New LoggingLibrary.Logging("Models")
            _Logger.LogException(Message, TargetException)
        Catch
            ' No log folder: the error is only traced.
        End Try
        System.Diagnostics.Trace.WriteLine(Message & ": " & If(TargetException Is Nothing, String.Empty, TargetException.Message))
    End Sub

    ''' <summary>
    ''' A six-digit key: the zero-padded day of year followed by the zero-padded millisecond.
    ''' Day 45 at millisecond 7 gives "045007".
    ''' </summary>
    Public Function GenerateNewKey() As String
        Dim CurrentTime As Date = Now
        Return CurrentTime.DayOfYear.ToString("000") & CurrentTime.Millisecond.ToString("000")
    End Function

End Module
