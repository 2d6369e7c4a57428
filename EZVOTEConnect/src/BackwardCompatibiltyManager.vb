' Tracks which per-subscription data migrations have been applied and runs any that are missing;
' it also moves data folders from roaming to local locations. IsSubscriptionCompatible is the only
' place _LockboxManager is created, so it must run before MakeSubscriptionDataCompatible or
' MarkSubscriptionCompatibilityDone, which use that field directly. MakeSubscriptionDataCompatible
' first recurses into earlier builds, then runs its own step and records the build, which raises
' DoPostCompatibilityTask. Folder relocation is a separate path: IsDataFileRelocationRequired
' checks for the roaming folders, and PerformDataFilesRelocation copies each one and renames the
' old folder aside.
Imports LockboxManager
Imports LoggingLibrary
Imports System.IO
Imports PollServiceLibrary
Imports PollModels
Imports PollModels.Session
Imports CloudVotePathsLocator

Public Class BackwardCompatibiltyManager

    Private _Logger As New Logging("BackwardCompatibiltyManager")
    ''' <summary>
    ''' Created lazily, with an empty argument, only inside IsSubscriptionCompatible, and stays
    ''' Nothing until that method has run once.
    ''' </summary>
    Private _LockboxManager As LockboxManager.LockboxManager = Nothing

    ''' <summary>
    ''' Appended to "subkey" plus the subscription key to form one lockbox entry shared by builds
    ''' from V3_0_128 on; it holds the enum name of the build marked last, for example "V3_0_174".
    ''' V3_0_59 uses its own "_B3059" entry instead.
    ''' </summary>
    Public Const COMPATIBILITY_KEY As String = "_CompatibiliteBuild"


    Public Sub New()

    End Sub

#Region "Events"

    ''' <summary>
    ''' Raised after every successful marking, so marking V3_0_128 raises it twice: once for
    ''' V3_0_59, then once for V3_0_128.
    ''' </summary>
    Public Event DoPostCompatibilityTask(buildVersion As BuildVersion)


#End Region

    ''' <summary>
    ''' Any exception is logged and gives False, as does a build value not listed in the Select. One
    ''' such exception is CInt failing on a marker whose parts are not numbers.
    ''' </summary>
    Public Function IsSubscriptionCompatible(ByVal subscriptionKey As String, ByVal buildVersion As BuildVersion) As Boolean

        Try
            If _LockboxManager Is Nothing Then
                _LockboxManager = New LockboxManager.LockboxManager("")
            End If
            Select Case buildVersion
                Case BuildVersion.V3_0_59
                    ' For V3_0_59, only a non-blank marker is required; its content is not read.
                    Dim GotKey As String = _LockboxManager.GetString("subkey" & subscriptionKey & "_B3059")
                    If String.IsNullOrWhiteSpace(GotKey) Then
                        Return False
                    Else
                        Return True
                    End If
                ' From V3_0_128 on, a check compares the one stored build name with the requested
                ' version.
                Case BuildVersion.V3_0_128
                    Dim GotKey As String = _LockboxManager.GetString("subkey" & subscriptionKey & COMPATIBILITY_KEY)
                    Return ValidateCompatibilityString(GotKey, 3, 0, 128)
                Case BuildVersion.V3_0_134
                    Dim GotKey As String = _LockboxManager.GetString("subkey" & subscriptionKey & COMPATIBILITY_KEY)
                    Return ValidateCompatibilityString(GotKey, 3, 0, 134)
                Case BuildVersion.V3_0_174
                    Dim GotKey As String = _LockboxManager.GetString("subkey" & subscriptionKey & COMPATIBILITY_KEY)
                    Return ValidateCompatibilityString(GotKey, 3, 0, 174)
                Case BuildVersion.V3_0_205
                    Dim GotKey As String = _LockboxManager.GetString("subkey" & subscriptionKey & COMPATIBILITY_KEY)
                    Return ValidateCompatibilityString(GotKey, 3, 0, 205)
            End Select
        Catch ex As Exception
            _Logger.LogException("IsSubscriptionCompatible", ex)
        End Try
        Return False

    End Function

    ''' <summary>
    ''' Parses a marker such as "V3_0_174" into 3, 0 and 174, then requires each part to be at least
    ''' the matching requested part. For example, "V3_0_174" gives True against 3, 0, 134 and False
    ''' against 3, 0, 205. A blank marker, or one with fewer than three parts, gives False.
    ''' </summary>
    Private Function ValidateCompatibilityString(ByVal compatibilityString As String, ByVal major As Integer, ByVal minor As Integer,
                                                 ByVal buildNumber As Integer) As Boolean

        If String.IsNullOrWhiteSpace(compatibilityString) Then
            Return False
        End If

        Dim Components As List(Of String) = compatibilityString.Split("_").ToList
        If Components.Count >= 3 Then
            ' Only the last three parts are used. Substring(1) drops the leading letter, so "V3"
            ' becomes 3.
            Dim savedSubMajor As Integer = CInt(Components(Components.Count - 3).Substring(1))
            Dim savedSubMinor As Integer = CInt(Components(Components.Count - 2))
            Dim savedBuildNumber As Integer = CInt(Components(Components.Count - 1))
            If savedSubMajor >= major AndAlso savedSubMinor >= minor AndAlso savedBuildNumber >= buildNumber Then
                Return True
            End If
        End If

        Return False

    End Function


    ''' <summary>
    ''' Asking for V3_0_205 can run V3_0_134, then V3_0_174, then V3_0_205. Each step is marked done
    ''' as its own call finishes, so the outermost build is written to the shared key last. V3_0_59
    ''' and V3_0_128 have no work here and are only marked.
    ''' </summary>
    Public Sub MakeSubscriptionDataCompatible(ByVal buildVersion As BuildVersion, ByVal localPollServiceObj As PollService,
                                              ByVal myCredentials As Credential)

        Try
            Select Case buildVersion
                Case BuildVersion.V3_0_134
                    Dim StateManager As New ElectionAppStateManager(localPollServiceObj, _LockboxManager, _Logger, CommonComponents.MyCloudCredential.SubscriptionKey)
                    StateManager.ExportOldSettingsToNewDataStore()
                Case BuildVersion.V3_0_174
                    If Not IsSubscriptionCompatible(myCredentials.SubscriptionKey, BuildVersion.V3_0_134) Then
                        MakeSubscriptionDataCompatible(BuildVersion.V3_0_134, localPollServiceObj, myCredentials)
                    End If
                    ' An import failure is only logged here, so V3_0_174 is still marked done.
                    Try
                        localPollServiceObj.ImportExisitngDataToLiteDB(myCredentials)
                    Catch ex As Exception
                        _Logger.LogException("MakeSubscriptionCompatible1", ex)
                    End Try
                Case BuildVersion.V3_0_205
                    If Not IsSubscriptionCompatible(myCredentials.SubscriptionKey, BuildVersion.V3_0_174) Then
                        MakeSubscriptionDataCompatible(BuildVersion.V3_0_174, localPollServiceObj, myCredentials)
                    End If

                    DeleteTemplatesSessions(myCredentials, localPollServiceObj)

            End Select

            MarkSubscriptionCompatibilityDone(buildVersion, myCredentials)
        Catch ex As Exception
            ' The build is marked done even when its migration threw, so it is not retried on the
            ' next compatibility check.
            MarkSubscriptionCompatibilityDone(buildVersion, myCredentials)
            _Logger.LogException("MakeSubscriptionCompatible", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes local template sessions in the Dormant and Completed states; sessions in other
    ''' states are kept.
    ''' </summary>
    Private Sub DeleteTemplatesSessions(ByVal myCredentials As Credential, ByVal localPollServiceObj As PollService)
        ' Get all dormant sessions of type Templates
        Dim DormantSessions As List(Of String) = localPollServiceObj.GetSessionList(myCredentials, SessionTypeEnumeration.TemplateSession, SessionState.Dormant)
        For Each sessionName As String In DormantSessions
            localPollServiceObj.DeleteLocalSession(myCredentials, sessionName, SessionTypeEnumeration.TemplateSession, SessionState.Dormant)
        Next

        Dim CompletedSessions As List(Of String) = localPollServiceObj.GetSessionList(myCredentials, SessionTypeEnumeration.TemplateSession, SessionState.Completed)
        For Each sessionName As String In CompletedSessions
            localPollServiceObj.DeleteLocalSession(myCredentials, sessionName, SessionTypeEnumeration.TemplateSession, SessionState.Completed)
        Next
    End Sub

    ''' <summary>
    ''' For builds from V3_0_128 on, this overwrites the shared value, so calling it with a lower
    ''' build afterward lowers what later checks see. If _LockboxManager is still Nothing, the error
    ''' is logged and the event is not raised.
    ''' </summary>
    Public Sub MarkSubscriptionCompatibilityDone(ByVal buildVersion As BuildVersion, ByVal myCredentials As Credential)
        Try
            Select Case buildVersion
                Case BuildVersion.V3_0_59
                    _LockboxManager.PutString("subkey" & myCredentials.SubscriptionKey & "_B3059", "Done")
                Case BuildVersion.V3_0_128
                    _LockboxManager.PutString("subkey" & myCredentials.SubscriptionKey & COMPATIBILITY_KEY, BuildVersion.V3_0_128.ToString())
                    MarkSubscriptionCompatibilityDone(BuildVersion.V3_0_59, myCredentials)
                Case BuildVersion.V3_0_134
                    _LockboxManager.PutString("subkey" & myCredentials.SubscriptionKey & COMPATIBILITY_KEY, BuildVersion.V3_0_134.ToString())
                Case BuildVersion.V3_0_174
                    _LockboxManager.PutString("subkey" & myCredentials.SubscriptionKey & COMPATIBILITY_KEY, BuildVersion.V3_0_174.ToString())
                Case BuildVersion.V3_0_205
                    _LockboxManager.PutString("subkey" & myCredentials.SubscriptionKey & COMPATIBILITY_KEY, BuildVersion.V3_0_205.ToString())
            End Select

            RaiseEvent DoPostCompatibilityTask(buildVersion)

        Catch ex As Exception
            _Logger.LogException("MarkSubscriptionCompatibilityDone", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each Move method catches and logs its own errors, so one failing folder does not stop the
    ''' others.
    ''' </summary>
    Public Sub PerformDataFilesRelocation()
        Try
            MoveLockboxFolder()
            MoveSessionsDataFolder()
            MoveCachedLogoFolder()
        Catch ex As Exception
            _Logger.LogException("PerformDataFilesRelocation", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only the lockbox and sessions folders are checked, not the cached logo folder. Each
    ''' successful move renames the roaming folder away, so this then returns False.
    ''' </summary>
    Public Function IsDataFileRelocationRequired() As Boolean
        Dim relocationRequired As Boolean = False
        Try
            If Directory.Exists(PathsLocator.GetFolderPath(PathsLocator.LocationNames.RoamingLockBoxFolder)) OrElse
            Directory.Exists(PathsLocator.GetFolderPath(PathsLocator.LocationNames.RoamingSessionsFolder)) Then
                relocationRequired = True
            End If
        Catch ex As Exception
            _Logger.LogException("IsDataFileRelocationRequired", ex)
        End Try
        Return relocationRequired
    End Function


    ''' <summary>
    ''' Copies first, overwriting same-named files, and renames the roaming folder only afterward.
    ''' If the rename fails, the data remains in both places.
    ''' </summary>
    Private Sub MoveLockboxFolder()
        Try
            Dim newFoldername As String = "0"
            Dim lockBoxFolderPath As String = PathsLocator.GetFolderPath(PathsLocator.LocationNames.RoamingLockBoxFolder)
            If Directory.Exists(lockBoxFolderPath) Then
                ' first copy the content over
                My.Computer.FileSystem.CopyDirectory(lockBoxFolderPath, PathsLocator.GetFolderPath(PathsLocator.LocationNames.LocalLockBoxFolder), True)
                ' then try renaming the folder
                While True
                    Try
                        My.Computer.FileSystem.RenameDirectory(lockBoxFolderPath, "_Lockbox" & newFoldername)
                        Exit While
                    Catch
                        ' A failure not caused by an existing target is rethrown to the outer
                        ' catch, which ends the loop.
                        If Not RenameTargetExists(lockBoxFolderPath, "_Lockbox" & newFoldername) Then Throw
                        ' Retries as "_Lockbox0", "_Lockbox1", and so on while the name is already taken.
                        newFoldername = CStr(Integer.Parse(newFoldername) + 1)
                    End Try
                End While
            End If
        Catch ex As Exception
            _Logger.LogException("MoveLockboxFile", ex)
        End Try

    End Sub

    Private Sub MoveSessionsDataFolder()
        Try
            Dim newFoldername As String = "0"
            Dim sessionsDataFolderPath As String = PathsLocator.GetFolderPath(PathsLocator.LocationNames.RoamingSessionsFolder)
            If Directory.Exists(sessionsDataFolderPath) Then
                ' first copy the content over
                My.Computer.FileSystem.CopyDirectory(sessionsDataFolderPath, PathsLocator.GetFolderPath(PathsLocator.LocationNames.LocalSessionsFolder), True)
                ' then try renaming the folder
                While True
                    Try
                        My.Computer.FileSystem.RenameDirectory(sessionsDataFolderPath, "_Sessions" & newFoldername)
                        Exit While
                    Catch
                        If Not RenameTargetExists(sessionsDataFolderPath, "_Sessions" & newFoldername) Then Throw
                        newFoldername = CStr(Integer.Parse(newFoldername) + 1)
                    End Try
                End While
            End If
        Catch ex As Exception
            _Logger.LogException("MoveSessionsDataFolder", ex)
        End Try

    End Sub

    Private Sub MoveCachedLogoFolder()
        Try
            Dim newFoldername As String = String.Empty
            Dim cachedLogoFolderPath As String = PathsLocator.GetFolderPath(PathsLocator.LocationNames.CloudVoteCachedLogo)
            If Directory.Exists(cachedLogoFolderPath) Then
                ' first copy the content over
                My.Computer.FileSystem.CopyDirectory(cachedLogoFolderPath, PathsLocator.GetFolderPath(PathsLocator.LocationNames.CloudLocalCachedLogoFolder), True)
                ' then try renaming the folder
                While True
                    Try
                        My.Computer.FileSystem.RenameDirectory(cachedLogoFolderPath, "_Cache" & newFoldername)
                        Exit While
                    Catch
                        If Not RenameTargetExists(cachedLogoFolderPath, "_Cache" & newFoldername) Then Throw
                        ' An empty suffix counts as 0, so the name after "_Cache" is "_Cache1".
                        newFoldername = CStr(If(String.IsNullOrEmpty(newFoldername), 0, Integer.Parse(newFoldername)) + 1)
                    End Try
                End While
            End If
        Catch ex As Exception
            _Logger.LogException("MoveCachedLogoFolder", ex)
        End Try

    End Sub

    ''' <summary>
    ''' RenameDirectory takes only a new name, so the target is looked up beside the source, in its
    ''' parent folder, as either a folder or a file.
    ''' </summary>
    Private Function RenameTargetExists(ByVal folderPath As String, ByVal newName As String) As Boolean
        ' Trailing separators are trimmed first; otherwise GetDirectoryName of "C:\Data\Lockbox\"
        ' returns "C:\Data\Lockbox" rather than "C:\Data".
        Dim parentPath As String = Path.GetDirectoryName(folderPath.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar))
        Dim targetPath As String = Path.Combine(parentPath, newName)
        Return Directory.Exists(targetPath) OrElse File.Exists(targetPath)
    End Function


End Class
