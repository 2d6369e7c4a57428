Class ReportFileSettings

    Private _FileExtension As String = String.Empty
    Public ReadOnly Property FileExtension As String
        Get
            Return _FileExtension
        End Get
    End Property

    Private _FileName As String = String.Empty
    ''' <summary>
    ''' The name assigned to the report file (excludes the filename extension). 
    ''' </summary>
    Public ReadOnly Property FileName As String
        Get
            Return _FileName
        End Get
    End Property

    Private _FileNameWithExtension As String = String.Empty
    ''' <summary>
    ''' The filename of the report file (includes filename extension).
    ''' </summary>
    Public ReadOnly Property FileNameWithExtension As String
        Get
            Return _FileNameWithExtension
        End Get
    End Property

    Private _FolderPath As String = String.Empty
    ''' <summary>
    ''' The path to the folder where the report file is saved.
    ''' </summary>
    Public ReadOnly Property FolderPath As String
        Get
            Return _FolderPath
        End Get
    End Property

    Private _FileFullPathName As String = String.Empty
    ''' <summary>
    ''' The path to the report file (includes filename).
    ''' </summary>
    Public ReadOnly Property FileFullPathName As String
        Get
            Return _FileFullPathName
        End Get
    End Property

    ''' <summary>
    ''' Prompts the user for the name and location to save/write/create the report file.
    ''' </summary>
    Public Sub PromptUserForOutputFileFullPathName(targetFileExtension As String)

        Dim newSaveFileDialog As Microsoft.Win32.SaveFileDialog = New Microsoft.Win32.SaveFileDialog()
        newSaveFileDialog.DefaultExt = ""

        ' Matching ignores case and accepts the extension with or without its leading dot. Any
        ' other value leaves DefaultExt empty, so no dialog is shown and every property keeps its
        ' previous value.
        Select Case targetFileExtension.ToUpper
            Case ".DOCX", "DOCX"
                newSaveFileDialog.DefaultExt = "docx"
                newSaveFileDialog.Filter = "Word Documents|*.docx"

            Case ".XLSX", "XLSX"
                newSaveFileDialog.DefaultExt = "xlsx"
                newSaveFileDialog.Filter = "Excel Worksheets|*.xlsx"

            Case ".PPTX", "PPTX"
                newSaveFileDialog.DefaultExt = "pptx"
                newSaveFileDialog.Filter = "PowerPoint Presentations|*.pptx"

            Case ".CSV", "CSV"
                newSaveFileDialog.DefaultExt = "csv"
                newSaveFileDialog.Filter = "Comma-separated Values (.csv) file|*.csv"

        End Select

        If newSaveFileDialog.DefaultExt <> "" Then
            ' Cancelling the dialog also leaves all properties unchanged.
            If (newSaveFileDialog.ShowDialog.Value) Then
                _FileFullPathName = newSaveFileDialog.FileName
                ' The extension is stored without the dot, for example "docx".
                _FileExtension = newSaveFileDialog.DefaultExt
                ' The following lines assume the chosen path ends in "." plus the extension. For
                ' "C:\Reports\q1.docx", FolderPath is "C:\Reports", and FileName starts after the
                ' backslash with length 18 - 10 - 1 - 1 - 4 = 2, giving "q1".
                _FolderPath = _FileFullPathName.Substring(0, _FileFullPathName.LastIndexOf("\"))
                _FileName = _FileFullPathName.Substring(_FolderPath.Length + "\".Length, _FileFullPathName.Length - _FolderPath.Length - "\".Length - ".".Length - _FileExtension.Length)
                _FileNameWithExtension = _FileName & "." & _FileExtension
            End If
        End If

    End Sub

End Class
