' Locates PowerPoint, detects Excel and registers the EZ-VOTE PowerPoint add-in for the current
' user through the Windows registry. Enabling runs the private overload once per registry view; it
' opens or creates the add-in key and writes values through a helper that swallows write errors.
Imports Microsoft.Win32

Public Class RegistryHelper
    ''' <summary>
    ''' Returns Nothing if the PowerPoint App Paths key is absent; otherwise its Path value joined
    ''' with POWERPNT.exe.
    ''' </summary>
    Public Shared Function GetPowerPointExeCompletePath() As String
        Dim retVal As String = Nothing
        Dim regKey As RegistryKey
        regKey = My.Computer.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\App Paths\powerpnt.exe")
        If regKey IsNot Nothing Then
            retVal = IO.Path.Combine(regKey.GetValue("Path"), "POWERPNT.exe")
        End If
        Return retVal
    End Function

    Public Shared Function IsExcelInstalled() As Boolean


        Dim excelRegKey = My.Computer.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\App Paths\excel.exe")


        ' Only the key's presence is tested; no value under it is read.
        Return (excelRegKey IsNot Nothing)
    End Function

    Public Shared Sub EnableEZVOTEPlugin()

        ' The 32-bit view is always written, and the 64-bit view follows only on a 64-bit OS.
        Using regKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32)
            EnableEZVOTEPlugin(regKey)
        End Using

        'If the operating system is 64-bit, enable the EZ-VOTE add-in from 64-bit sub-key too
        If Environment.Is64BitOperatingSystem Then
            Using regKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry64)
                EnableEZVOTEPlugin(regKey)
            End Using
        End If
    End Sub

    Private Shared Sub EnableEZVOTEPlugin(baseKey As RegistryKey)
        Dim regKey As RegistryKey
        ' Opened writable (True) so LoadBehavior can be changed on an existing key.
        regKey = baseKey.OpenSubKey("Software\Microsoft\Office\PowerPoint\Addins\EZ-VOTE", True)
        If regKey Is Nothing Then
            'EZ-VOTE doesn't exist; let's create the sub-key and set all sub-key values
            regKey = baseKey.CreateSubKey("Software\Microsoft\Office\PowerPoint\Addins\EZ-VOTE")
            If regKey IsNot Nothing Then
                SetSubKeyValues(regKey, "Description", "EZ-VOTE", RegistryValueKind.String)
                SetSubKeyValues(regKey, "FriendlyName", "EZ-VOTE", RegistryValueKind.String)
                SetSubKeyValues(regKey, "Manifest", CloudVotePathsLocator.PathsLocator.GetFolderPath(CloudVotePathsLocator.PathsLocator.LocationNames.EZVoteDefaultInstallationPath) & "EZ-VOTE.vsto|vstolocal", RegistryValueKind.String)
                ' The Integer 3 reaches the String parameter as "3" and is stored with DWord kind.
                SetSubKeyValues(regKey, "LoadBehavior", 3, RegistryValueKind.DWord)
            End If
        Else
            'EZ-VOTE already exists; just enable it
            SetSubKeyValues(regKey, "LoadBehavior", 3, RegistryValueKind.DWord)
        End If
        ' Closes the opened or created key; each base key is disposed by the caller's Using block.
        If regKey IsNot Nothing Then regKey.Close()
    End Sub

    Private Shared Sub SetSubKeyValues(regKey As RegistryKey, name As String, value As String, kind As RegistryValueKind)
        Try
            ' Failures are swallowed, so a failed write is silent and the caller moves to the next
            ' value.
            regKey.SetValue(name, value, kind)
        Catch
        End Try
    End Sub

End Class
