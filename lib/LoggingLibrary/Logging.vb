Imports CloudVotePathsLocator

''' <summary>
''' Writes dated lines to a log file named after the logger, in the logs folder of PathsLocator
''' or in a folder that the caller gives.
''' </summary>
Public Class Logging
    Private Shared ReadOnly _WriteLock As New Object
    Private ReadOnly _LogFilePath As String

    Public Sub New(loggerName As String)
        Me.New(loggerName, PathsLocator.GetFolderPath(PathsLocator.LocationNames.Logs))
    End Sub

    Public Sub New(loggerName As String, logFolderPath As String)
        Directory.CreateDirectory(logFolderPath)
        _LogFilePath = Path.Combine(logFolderPath, loggerName & ".log")
    End Sub

    Public ReadOnly Property LogFilePath As String
        Get
            Return _LogFilePath
        End Get
    End Property

    Public Sub LogInformation(source As String, message As String)
        WriteLine("INFO", source, message)
    End Sub

    Public Sub LogException(source As String, ex As Exception)
        WriteLine("ERROR", source, If(ex Is Nothing, String.Empty, ex.ToString()))
    End Sub

    Private Sub WriteLine(level As String, source As String, message As String)
        Try
            SyncLock _WriteLock
                File.AppendAllText(_LogFilePath, $"{DateTime.Now:yyyy-MM-dd HH:mm:ss.fff} {level} [{source}] {message}{Environment.NewLine}")
            End SyncLock
        Catch
            ' A log line that can't be written must not stop the caller.
        End Try
    End Sub
End Class
