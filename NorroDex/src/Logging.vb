' Routes log entries to either the Windows event log or a log4net text file, depending on
' Config.LogTarget. The public Log overloads join their arguments into one line and pass it to
' WriteLog, which picks the sink. The text path configures log4net once from an embedded resource.
' After that, it points the appender named "APIAppender" at a per-day file under
' Config.LogDirectoryPath. Shared flags and SyncLock blocks keep that setup consistent across
' callers.
Imports log4net
Imports log4net.Appender
Imports log4net.Config
Imports System.IO

Friend NotInheritable Class Logging

    Private Shared EventLog = New System.Diagnostics.EventLog()
    Private Shared eventSource As String = "MelreTor"
    Private Shared TextLog As ILog = LogManager.GetLogger(eventSource)
    Private Shared IsConfigLoaded As Boolean = False
    Private Shared logDirPath As String = String.Empty
    Private Shared isFileNameChanged As Boolean = False

    ''' <summary>
    ''' Joins source, message and detail with single spaces, so ("A", "B", "C") becomes "A B C";
    ''' when LogTarget is None, nothing is formatted or written.
    ''' </summary>
    Public Shared Sub Log(ByVal source As String, ByVal message As String, ByVal detail As String, ByVal logType As Enums.LogType)
        If Config.LogTarget <> Enums.Target.None Then
            WriteLog(String.Format("{0} {1} {2}", source, message, detail), logType)
        End If
    End Sub

    ''' <summary>
    ''' The short forms that BaseController uses: an information entry with or without a detail.
    ''' </summary>
    Public Shared Sub Log(ByVal source As String, ByVal message As String)
        ' The empty detail leaves a trailing space, so ("A", "B") is written as "A B ".
        Log(source, message, String.Empty, Enums.LogType.Information)
    End Sub

    Public Shared Sub Log(ByVal source As String, ByVal message As String, ByVal detail As String)
        Log(source, message, detail, Enums.LogType.Information)
    End Sub

    Private Shared Sub WriteLog(ByVal message As String, ByVal logType As Enums.LogType)
        ' Only the Logging and Text targets reach a writer; XML, Database and any other value fall
        ' through without output.
        Select Case Config.LogTarget
            Case Enums.Target.Logging
                WriteEventLog(message, logType)
                Exit Select
            Case Enums.Target.Text
                WriteTextLog(message, logType)
                Exit Select
            Case Enums.Target.XML
                Exit Select
            Case Enums.Target.Database
                Exit Select
            Case Else

                Exit Select
        End Select
    End Sub

    Private Shared Sub WriteEventLog(ByVal message As String, ByVal LogType As Enums.LogType)
        Try
            SyncLock (EventLog)
                EventLog.Source = eventSource
                ' The cast relies on Enums.LogType values matching EventLogEntryType numerically,
                ' since the value is converted directly rather than mapped.
                EventLog.WriteEntry(message, CType(LogType, EventLogEntryType))
            End SyncLock
        Catch ex As Exception
            ' A failure while writing is reported as an Error entry holding the exception message
            ' and stack trace.
            EventLog.WriteEntry(ex.Message + ex.StackTrace.ToString(), EventLogEntryType.Error)
        End Try
    End Sub

    Private Shared Sub WriteTextLog(ByVal message As String, ByVal LogType As Enums.LogType)
        SyncLock (TextLog)
            ' Setup runs under the lock because it changes shared flags, logDirPath and
            ' Config.LogDirectoryPath.
            LoadConfigurator()
        End SyncLock
        If Not Config.LogDirectoryPath.Equals(String.Empty) Then
            SyncLock (TextLog)
                Select Case LogType
                    Case Enums.LogType.Errors
                        TextLog.Error(message)
                        Exit Select
                    Case Enums.LogType.Information
                        TextLog.Info(message)
                        Exit Select
                    Case Enums.LogType.Warning
                        TextLog.Warn(message)
                        Exit Select
                End Select
            End SyncLock
        End If
    End Sub

    Private Shared Sub LoadConfigurator()
        If (Not IsConfigLoaded) Then
            Dim log4Net As Byte() = My.Resources.MelreTorLog4Net
            ' The IsConfigLoaded flag limits this to one call, so later calls reuse the
            ' configuration already loaded from the embedded bytes.
            XmlConfigurator.Configure(New MemoryStream(log4Net))
            IsConfigLoaded = True
        End If
        If Config.LogDirectoryPath.ToLower().StartsWith("file:\") Then
            ' Strips a "file:\" prefix, so "file:\C:\Logs" becomes "C:\Logs".
            Config.LogDirectoryPath = Config.LogDirectoryPath.Replace("file:\", "")
        End If
        logDirPath = Config.LogDirectoryPath + "\MelreTorLog"
        ' Month and day are not zero-padded, so month 3, day 7 yields a name ending "-3-7.txt".
        Dim txtFileName As String = logDirPath + "\MelreTorLog_" + DateTime.Now.Year.ToString() + "-" + DateTime.Now.Month.ToString() + "-" + DateTime.Now.Day.ToString() + ".txt"
        ' The first call always sets the file; after that, the appender is repointed only when
        ' today's file does not exist yet, such as when the day changes.
        If (Not My.Computer.FileSystem.FileExists(txtFileName)) Or Not isFileNameChanged Then
            ChangeLogFileName("APIAppender", txtFileName)
            isFileNameChanged = True
        End If

    End Sub

    Private Shared Sub ChangeLogFileName(appenderName As String, newFileName As String)
        ' Get the FileAppender
        ' make sure the loop is based on name and type
        ' type is FileAppender in the namespace log4net.Appender;
        Dim appList() = LogManager.GetRepository().GetAppenders()
        Dim app As IAppender

        For Each app In appList
            ' Only the first appender matching both the name and the FileAppender type is changed;
            ' if none matches, nothing happens.
            If app.Name.CompareTo(appenderName) = 0 AndAlso TypeOf app Is FileAppender Then
                Dim fApp As FileAppender = DirectCast(app, FileAppender)

                ' You need to call ActivateOptions to have the Appender accept changes
                fApp.File = newFileName
                fApp.ActivateOptions()

                Exit For
            End If
        Next app

        Return
    End Sub
End Class
