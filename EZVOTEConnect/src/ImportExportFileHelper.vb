' Wraps the WPF open and save file dialogs so callers get a chosen path as a plain string. It also
' ensures the folder for a file path exists before that path is written. Each prompt blocks until
' the user closes the dialog, and a cancelled dialog returns an empty string instead of Nothing,
' so callers should test with String.IsNullOrEmpty.
Imports Microsoft.Win32
Imports System.IO

Public Class ImportExportFileHelper

    ''' <summary>
    ''' Show Open File Dialog
    ''' </summary>
    ''' <returns>
    ''' Returns the selected file name
    ''' </returns>
    Public Shared Function PromptUserToImportFile(ByVal defaultFileExt As String, ByVal filter As String) As String
        ' Stays empty unless the user confirms a file, which is how callers detect a cancel.
        Dim result = String.Empty

        Dim openFileDlg As New OpenFileDialog With {
            .DefaultExt = defaultFileExt,
            .Filter = filter
        }

        'Display Dialog
        Dim enteredValue = openFileDlg.ShowDialog()

        ' ShowDialog returns a nullable Boolean. Its Value is True only when the user pressed
        ' Open.
        If enteredValue.Value Then
            result = openFileDlg.FileName
        End If

        Return result
    End Function

    ''' <summary>
    ''' Show save Export File Dialog
    ''' </summary>
    ''' <returns>
    ''' Returns Selected file path
    ''' </returns>
    Public Shared Function PromptUserToExportFile(ByVal fileName As String, ByVal defaultFileExt As String, ByVal filter As String) As String
        ' Keeps the empty-string result on cancel, matching the import prompt.
        Dim selectedFile = ""

        Dim saveFileDialog As New SaveFileDialog With {
            .FileName = fileName,
            .DefaultExt = defaultFileExt,
            .Filter = filter
        }

        Dim enteredValue = saveFileDialog.ShowDialog()
        ' False on Cancel or close, so selectedFile stays empty. The file name passed in only
        ' pre-fills the dialog.
        If enteredValue.Value Then
            selectedFile = saveFileDialog.FileName
        End If

        Return selectedFile
    End Function

    Public Shared Sub CreateDirectoryPath(ByVal path As String)
        ' The path is read as a file path, so Directory is its parent folder. For "C:\a\b\c.txt",
        ' the folders C:\a\b are created, and nothing changes if they already exist.
        Dim directoryInfo As New FileInfo(path)
        If directoryInfo.Directory IsNot Nothing Then
            directoryInfo.Directory.Create()
        End If
    End Sub

End Class
