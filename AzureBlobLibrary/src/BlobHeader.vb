' Keeps a blob's full name, container name, folder path and file name as properties that raise
' PropertyChanged on each set. Assigning BlobName is the entry point. It derives the folder path
' and file name from the last delimiter, and the path setter then rewrites the delimiters to the
' blob folder delimiter. The stored path is in blob form whichever separator the name used.
Imports System.ComponentModel

Public Class BlobHeader
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _BlobName As String = String.Empty
    Public Property BlobName() As String
        Get
            Return _BlobName
        End Get
        Set(ByVal value As String)
            _BlobName = value
            ' The event for BlobName fires before the derived properties are updated, so a
            ' listener reading BlobPathRelativeToRoot at that moment still sees the previous
            ' value.
            OnPropertyChanged("BlobName")

            Dim BlobNameWithBackSlashes As String = String.Empty
            BlobNameWithBackSlashes = BlobName.Replace("/", "\")        'substituting / directory delimiters for \ so that we can use regular file system objects for better performance when sending/receiving

            'set the BlobPathRelativeToRoot and BlobFileName properties when the BlobName is set
            If BlobNameWithBackSlashes.Contains("\") Then
                ' Splits at the last delimiter: "docs/reports/a.txt" gives path "docs\reports",
                ' stored as "docs/reports" after normalizing, and file "a.txt"; a name like
                ' "/a.txt" gives an empty path.
                BlobPathRelativeToRoot = BlobNameWithBackSlashes.Substring(0, BlobNameWithBackSlashes.LastIndexOf("\"))                     'use \ so we can use local OS folder management methods
                BlobFileName = BlobNameWithBackSlashes.Substring(BlobNameWithBackSlashes.LastIndexOf("\") + 1)
            Else
                ' With no delimiter the whole name is the file name and the path is an empty
                ' string, not Nothing.
                BlobPathRelativeToRoot = ""
                BlobFileName = BlobNameWithBackSlashes
            End If

        End Set
    End Property

    Private _CloudBlobContainerName As String = String.Empty
    Public Property CloudBlobContainerName() As String
        Get
            Return _CloudBlobContainerName
        End Get
        Set(ByVal value As String)
            _CloudBlobContainerName = value
            OnPropertyChanged("CloudBlobContainerName")
        End Set
    End Property

    Private _BlobPathRelativeToRoot As String
    Public Property BlobPathRelativeToRoot() As String
        Get
            Return _BlobPathRelativeToRoot
        End Get
        Set(ByVal value As String)
            _BlobPathRelativeToRoot = NormalizeToUseBlobFolderDelimiter(value)
            OnPropertyChanged("BlobPathRelativeToRoot")
        End Set
    End Property

    Private _BlobFileName As String
    Public Property BlobFileName() As String
        Get
            Return _BlobFileName
        End Get
        Set(ByVal value As String)
            _BlobFileName = value
            OnPropertyChanged("BlobFileName")
        End Set
    End Property

    ''' <summary>
    ''' Drives NormalizeToUseBlobFolderDelimiter: with "/" every "\" is replaced, and with any other
    ''' value every "/" is replaced by that value.
    ''' </summary>
    Private BlobFolderDelimiter As String = "/"

    Private Function NormalizeToUseBlobFolderDelimiter(ByVal SourcePath As String) As String
        Dim ReturnedPath As String

        Try
            Dim NonSelectedFolderDelimiter As String
            If BlobFolderDelimiter = "/" Then
                NonSelectedFolderDelimiter = "\"
            Else
                NonSelectedFolderDelimiter = "/"
            End If
            ReturnedPath = SourcePath.Replace(NonSelectedFolderDelimiter, BlobFolderDelimiter)      'substituting for OS folder delimiter normalize to /
        Catch ex As Exception
            ' A Nothing SourcePath fails at Replace and surfaces here wrapped, with the original
            ' exception kept as InnerException.
            Throw New Exception("BlobHeader.NormalizeToUseBlobFolderDelimiter() ", ex)
        End Try

        Return ReturnedPath
    End Function


End Class
