''' <summary>
''' A comma separated file as an optional header line and a list of record lines.
''' </summary>
Public Class CSVFile
    Public Property Path As String = String.Empty
    Public Property FileName As String = String.Empty
    Public Property Header As String = String.Empty
    Public Property Records As New List(Of String)

    Private ReadOnly Property FullPathName As String
        Get
            Return IO.Path.Combine(Path, FileName)
        End Get
    End Property

    ''' <summary>
    ''' Reads the file's lines into Records and returns them. With firstLineIsHeader the first
    ''' line goes to Header instead.
    ''' </summary>
    Public Function LoadRecordsFromFile(firstLineIsHeader As Boolean) As List(Of String)
        Dim lines = File.ReadAllLines(FullPathName).Where(Function(line) line.Trim() <> String.Empty).ToList()
        If firstLineIsHeader AndAlso lines.Count > 0 Then
            Header = lines(0)
            lines.RemoveAt(0)
        End If
        Records = lines
        Return Records
    End Function

    ''' <summary>
    ''' Writes the records in place of any earlier file; with firstLineIsHeader the header goes
    ''' first, as LoadRecordsFromFile(True) reads it back.
    ''' </summary>
    Public Sub SaveRecordsAsFile(firstLineIsHeader As Boolean)
        Directory.CreateDirectory(Path)
        Dim writeHeader = firstLineIsHeader AndAlso Header <> String.Empty
        Using writer As New StreamWriter(FullPathName, False)
            If writeHeader Then writer.WriteLine(Header)
            For Each record In Records
                writer.WriteLine(record)
            Next
        End Using
    End Sub
End Class
