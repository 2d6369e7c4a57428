Imports System.IO
Imports System.ComponentModel
Imports System.Collections.Specialized
Imports Microsoft.WindowsAzure
Imports Microsoft.WindowsAzure.StorageClient
Imports LoggingLibrary

''' <summary>
''' Wraps one Azure blob storage client and exposes file-style operations on blobs: upload,
''' download, delete, copy, move and listing. Blob names are treated as folder paths joined with
''' BlobFolderDelimiter. Shorter overloads fill their missing arguments from the Default* properties
''' and pass them on to one full overload. Most methods catch failures and rethrow a new Exception
''' whose message names the method, with the original kept as the inner exception.
''' </summary>
Public Class BlobManager
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Only GetBlobHeaders(container) uses this logger; it writes a timestamped entry at the start
    ''' and end of iterating the listing, and another when iteration fails.
    ''' </summary>
    Private _loger As New Logging("AzureBlobLibrary")

    ''' <summary>
    ''' Raised by OnPropertyChanged. Only the setters of DefaultAzureRootContainer,
    ''' DefaultLocalRootFolder, DefaultLocalPathRelativeToRoot and BlobFolderDelimiter call it. The
    ''' DefaultAzureRootContainerURI setter raises nothing.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' The name passed is a literal string in each setter, so renaming a property requires changing
    ''' its literal as well.
    ''' </summary>
    Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

#Region "Azure storage account credentials constants & variables -------------------------"

    ''' <summary>
    ''' Selects which built-in account name, key and default container the enum constructor uses.
    ''' The last three members share one account name, key and container name, so they differ only
    ''' in the value passed.
    ''' </summary>
    Public Enum StorageAccountIDEnumeration
        AppCenter = 0
        DorravoCloud = 1
        CloudVote = 2
        CloudVotePro = 3
        Synelix = 4
        Alrenor = 5
    End Enum

#End Region

#Region "Properties ----------------------------------------------------------------------"

    ''' <summary>
    ''' Backing field for the container that every short overload targets. It is empty until a
    ''' constructor or caller sets it, and the name/key constructor never sets it.
    ''' </summary>
    Private _DefaultAzureRootContainer As String = String.Empty
    Public Property DefaultAzureRootContainer As String
        Get
            Return _DefaultAzureRootContainer
        End Get
        Set(ByVal value As String)
            ' The value is converted to the current delimiter at assignment time. If
            ' BlobFolderDelimiter changes later, values already stored are not converted again.
            _DefaultAzureRootContainer = NormalizeToUseBlobFolderDelimiter(value)
            OnPropertyChanged("DefaultAzureRootContainer")
        End Set
    End Property

    ''' <summary>
    ''' Root folder on the local disk that short upload and download overloads build local paths
    ''' from.
    ''' </summary>
    Private _DefaultLocalRootFolder As String = String.Empty
    Public Property DefaultLocalRootFolder As String
        Get
            Return _DefaultLocalRootFolder
        End Get
        Set(ByVal value As String)
            ' Local paths are also converted to the blob delimiter. With the default "/", a value
            ' such as "C:\data" is stored as "C:/data", and file-system calls later receive
            ' forward-slash paths.
            _DefaultLocalRootFolder = NormalizeToUseBlobFolderDelimiter(value)
            OnPropertyChanged("DefaultLocalRootFolder")
        End Set
    End Property

    ''' <summary>
    ''' This one relative path serves both sides. Upload uses it below the local root and as the
    ''' blob folder. Download, delete, metadata, URI, copy and move short overloads use it as the
    ''' blob folder.
    ''' </summary>
    Private _DefaultLocalPathRelativeToRoot As String = String.Empty
    Public Property DefaultLocalPathRelativeToRoot As String
        Get
            Return _DefaultLocalPathRelativeToRoot
        End Get
        Set(ByVal value As String)
            _DefaultLocalPathRelativeToRoot = NormalizeToUseBlobFolderDelimiter(value)
            OnPropertyChanged("DefaultLocalPathRelativeToRoot")
        End Set
    End Property

    ''' <summary>
    ''' Separator used when joining path parts and when trimming. NormalizeToUseBlobFolderDelimiter
    ''' treats "/" specially: with "/" it replaces backslashes, and with any other value it replaces
    ''' forward slashes.
    ''' </summary>
    Private _BlobFolderDelimiter As String = "/"
    Public Property BlobFolderDelimiter As String
        Get
            Return _BlobFolderDelimiter
        End Get
        Set(ByVal value As String)
            ' Changing the delimiter affects only paths processed afterwards. The three Default
            ' path properties keep the separators they were stored with.
            _BlobFolderDelimiter = value
            OnPropertyChanged("BlobFolderDelimiter")
        End Set
    End Property

    ''' <summary>
    ''' Filled by InitializeCloudBlobClient with the blob client's base URI after the account is
    ''' parsed. It stays empty if that initialisation fails.
    ''' </summary>
    Private _DefaultAzureRootContainerURI As String = String.Empty
    Public Property DefaultAzureRootContainerURI As String
        Get
            Return _DefaultAzureRootContainerURI
        End Get
        Set(ByVal value As String)
            _DefaultAzureRootContainerURI = value
        End Set
    End Property

#End Region

#Region "Constructors--------------------------------------------------------------------"

    ''' <summary>
    ''' Picks credentials and a default container from the enum value, then builds the blob client.
    ''' Setting DefaultAzureRootContainer through the property normalizes it and raises
    ''' PropertyChanged before any caller could have attached a handler. Unlike the name/key
    ''' constructor, this one leaves _StorageAccountName and _StorageAccountKey empty.
    ''' </summary>
    Public Sub New(ByVal StorageAccountID As StorageAccountIDEnumeration)
        Try
            Dim StorageAccountName As String = String.Empty
            Dim StorageAccountKey As String = "'"
            ' Each listed case sets a non-empty account name. An empty name can therefore remain
            ' only for an integer outside 0 to 5 that was cast to the enum.
            Select Case StorageAccountID
                Case StorageAccountIDEnumeration.AppCenter
                    StorageAccountName = "<storage-account-name-1>"
                    StorageAccountKey = "<storage-account-key-1>"
                    DefaultAzureRootContainer = "appcenter"
                Case StorageAccountIDEnumeration.DorravoCloud
                    StorageAccountName = "<storage-account-name-2>"
                    StorageAccountKey = "<storage-account-key-2>"
                    DefaultAzureRootContainer = "sessions"
                Case StorageAccountIDEnumeration.CloudVote
                    StorageAccountName = "xxx"
                    StorageAccountKey = "xxx"
                    DefaultAzureRootContainer = "xxx"
                Case StorageAccountIDEnumeration.CloudVotePro
                    StorageAccountName = "<storage-account-name-3>"
                    StorageAccountKey = "<storage-account-key-3>"
                    DefaultAzureRootContainer = "sessions"
                Case StorageAccountIDEnumeration.Synelix
                    StorageAccountName = "<storage-account-name-3>"
                    StorageAccountKey = "<storage-account-key-3>"
                    DefaultAzureRootContainer = "sessions"
                Case StorageAccountIDEnumeration.Alrenor
                    StorageAccountName = "<storage-account-name-3>"
                    StorageAccountKey = "<storage-account-key-3>"
                    DefaultAzureRootContainer = "sessions"
            End Select
            ' The exception thrown here is caught a few lines below, so it reaches
            ' MyHelper.HandleException instead of the caller.
            If StorageAccountName <> "" Then
                Call InitializeCloudBlobClient(StorageAccountName, StorageAccountKey)
            Else
                Throw New Exception("No Azure storage account specified.")
            End If
        Catch ex As Exception
            ' Both constructors hand failures to MyHelper.HandleException with a context label
            ' instead of wrapping and rethrowing. MyHelper is a field initializer, so it already
            ' exists here even though it is declared near the end of the class.
            MyHelper.HandleException(ex, "BlobManager.New()")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the client from an explicit name and key and keeps both in private fields.
    ''' DefaultAzureRootContainer stays empty, so callers must set it before using any overload that
    ''' relies on the default container. For example, the short UploadFileToBlob overloads otherwise
    ''' fail with "No Azure container specified."
    ''' </summary>
    Public Sub New(ByVal StorageAccountName As String, ByVal StorageAccountKey As String)
        Try
            _StorageAccountName = StorageAccountName
            _StorageAccountKey = StorageAccountKey
            Call InitializeCloudBlobClient(StorageAccountName, StorageAccountKey)
        Catch ex As Exception
            MyHelper.HandleException(ex, "BlobManager.New()")
        End Try
    End Sub

    ''' <summary>
    ''' Must run before any storage operation, because every method reaches the service through
    ''' MyCloudBlobClient. If parsing fails, the client stays Nothing, and later calls fail when
    ''' they dereference it.
    ''' </summary>
    Private Sub InitializeCloudBlobClient(ByVal StorageAccountName As String, ByVal StorageAccountKey As String)
        Try
            ' Builds an HTTPS connection string from the name and key. CloudStorageAccount.Parse
            ' rejects a malformed key, which then takes the handler path below.
            MyCloudStorageAccount = CloudStorageAccount.Parse("DefaultEndpointsProtocol=https;AccountName=" & StorageAccountName & ";AccountKey=" & StorageAccountKey)
            MyCloudBlobClient = MyCloudStorageAccount.CreateCloudBlobClient
            DefaultAzureRootContainerURI = MyCloudBlobClient.BaseUri.AbsoluteUri
        Catch ex As Exception
            MyHelper.HandleException(ex, "InitializeCloudBlobClient()")
        End Try
    End Sub

    ''' <summary>
    ''' Returns a reference to the named container and makes sure it exists. When the container is
    ''' missing, CreateContainerAsPublic decides what happens: False throws "does not exist", and
    ''' True creates it with blob-level public access. Download, delete, copy and the flat listing
    ''' all pass True, so on those paths a missing container is created and made public instead of
    ''' reported. Other storage error codes are wrapped and rethrown.
    ''' </summary>
    Private Function GetCloudBlobContainerReference(ByVal TargetContainerName As String, ByVal CreateContainerAsPublic As Boolean) As CloudBlobContainer
        Dim TargetContainer As CloudBlobContainer = Nothing
        Dim LogMessage As String = String.Empty
        Dim FunctionName As String
        Try
            FunctionName = System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name
            TargetContainer = MyCloudBlobClient.GetContainerReference(TargetContainerName)
            ' FetchAttributes is the call that contacts the service. It acts as the existence
            ' probe, and its not-found StorageClientException drives the creation branch.
            TargetContainer.FetchAttributes()
        Catch scex As Microsoft.WindowsAzure.StorageClient.StorageClientException
            Select Case scex.ErrorCode
                Case StorageErrorCode.ResourceNotFound, StorageErrorCode.ContainerNotFound
                    Try
                        ' An exception thrown inside this Catch block is not seen by the sibling
                        ' Catch below. It goes straight to the caller wrapped as
                        ' CreateContainerException.
                        If CreateContainerAsPublic = False Then
                            Throw New Exception("Azure container does not exist.")
                        Else
                            If Not TargetContainer Is Nothing Then
                                TargetContainer.CreateIfNotExist()
                                Dim containerPermissions As New BlobContainerPermissions
                                ' Blob-level public access lets individual blobs be read
                                ' anonymously through their URI, but does not allow anonymous
                                ' listing of the container.
                                containerPermissions.PublicAccess = BlobContainerPublicAccessType.Blob
                                TargetContainer.SetPermissions(containerPermissions)
                            End If
                        End If
                    Catch ex As Exception
                        Throw New Exception("GetCloudBlobContainerReference() [CreateContainerException] ", ex)
                    End Try
                Case Else
                    Throw New Exception("GetCloudBlobContainerReference() [StorageClientException] ", scex)
            End Select
        Catch ex As Exception
            ' Only non-storage exceptions from the reference or probe reach this wrapper; storage
            ' errors are handled by the Catch above.
            Throw New Exception("GetCloudBlobContainerReference() ", ex)
        End Try
        ' On the creation path, this is the same reference, now backed by the container that was
        ' just created.
        Return TargetContainer
    End Function

    ''' <summary>
    ''' This overload and the four below fill missing arguments from the Default properties and pass
    ''' CreateContainerAsPublic = False. A missing container therefore makes them fail instead of
    ''' creating one. An empty NameValueCollection means no metadata call is made.
    ''' </summary>
    Public Sub UploadFileToBlob(ByVal LocalFile As String)
        Try
            Call UploadFileToBlob(LocalFile, New NameValueCollection, DefaultLocalPathRelativeToRoot, DefaultLocalRootFolder, DefaultAzureRootContainer, False)
        Catch ex As Exception
            Throw New Exception("UploadFileToBlob() ", ex)
        End Try
    End Sub

    Public Sub UploadFileToBlob(ByVal LocalFile As String, ByVal MetaDataNameValueCollection As NameValueCollection)
        Try
            Call UploadFileToBlob(LocalFile, MetaDataNameValueCollection, DefaultLocalPathRelativeToRoot, DefaultLocalRootFolder, DefaultAzureRootContainer, False)
        Catch ex As Exception
            Throw New Exception("UploadFileToBlob() ", ex)
        End Try
    End Sub

    Public Sub UploadFileToBlob(ByVal LocalFile As String, ByVal MetaDataNameValueCollection As NameValueCollection, ByVal LocalPathRelativeToRoot As String)
        Try
            Call UploadFileToBlob(LocalFile, MetaDataNameValueCollection, LocalPathRelativeToRoot, DefaultLocalRootFolder, DefaultAzureRootContainer, False)
        Catch ex As Exception
            Throw New Exception("UploadFileToBlob() ", ex)
        End Try
    End Sub

    Public Sub UploadFileToBlob(ByVal LocalFile As String, ByVal MetaDataNameValueCollection As NameValueCollection, ByVal LocalPathRelativeToRoot As String, ByVal LocalRootFolder As String)
        Try
            Call UploadFileToBlob(LocalFile, MetaDataNameValueCollection, LocalPathRelativeToRoot, LocalRootFolder, DefaultAzureRootContainer, False)
        Catch ex As Exception
            Throw New Exception("UploadFileToBlob() ", ex)
        End Try
    End Sub

    Public Sub UploadFileToBlob(ByVal LocalFile As String, ByVal MetaDataNameValueCollection As NameValueCollection, ByVal LocalPathRelativeToRoot As String, ByVal LocalRootFolder As String, ByVal AzureRootContainer As String)
        Try
            Call UploadFileToBlob(LocalFile, MetaDataNameValueCollection, LocalPathRelativeToRoot, LocalRootFolder, AzureRootContainer, False)
        Catch ex As Exception
            Throw New Exception("UploadFileToBlob() ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Full upload. It builds a local path and a blob name from the same relative path, checks that
    ''' the local file exists, resolves the container without creating it unless asked, uploads, and
    ''' then writes metadata. Example with delimiter "/": LocalRootFolder "C:\data\",
    ''' LocalPathRelativeToRoot "\in\a\", LocalFile "x.txt". The local path becomes
    ''' "C:/data/in/a/x.txt" and the blob name becomes "in/a/x.txt". LocalFile itself is not
    ''' normalized.
    ''' </summary>
    Public Sub UploadFileToBlob(ByVal LocalFile As String, ByVal MetaDataNameValueCollection As NameValueCollection, ByVal LocalPathRelativeToRoot As String, ByVal LocalRootFolder As String, ByVal AzureRootContainer As String, ByVal CreateContainerAsPublic As Boolean)
        Dim LogMessage As String = String.Empty
        Dim FunctionName As String
        Dim LocalPath As String
        Dim TargetContainer As CloudBlobContainer
        Dim TargetBlob As CloudBlob
        Try
            FunctionName = System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name
            ' Nothing is turned into "" before normalizing, because
            ' NormalizeToUseBlobFolderDelimiter returns Nothing for Nothing, and the Substring
            ' checks below need a real string.
            If LocalPathRelativeToRoot Is Nothing Then LocalPathRelativeToRoot = ""
            LocalPathRelativeToRoot = NormalizeToUseBlobFolderDelimiter(LocalPathRelativeToRoot)
            If LocalRootFolder Is Nothing Then LocalRootFolder = ""
            LocalRootFolder = NormalizeToUseBlobFolderDelimiter(LocalRootFolder)
            ' Only one trailing delimiter is removed. With an empty root, the local path starts
            ' with the delimiter, for example "/x.txt".
            If LocalRootFolder <> "" Then
                If LocalRootFolder.Substring(LocalRootFolder.Length - 1, 1) = BlobFolderDelimiter Then
                    LocalRootFolder = LocalRootFolder.Substring(0, LocalRootFolder.Length - 1)
                End If
            End If
            If LocalPathRelativeToRoot = "" Then
                LocalPath = LocalRootFolder & BlobFolderDelimiter & LocalFile
            Else
                ' One leading and one trailing delimiter are stripped from the relative path, so
                ' "/in/a/" and "in/a" produce the same blob name. Doubled delimiters are left
                ' alone.
                If LocalPathRelativeToRoot.Substring(0, 1) = BlobFolderDelimiter Then
                    LocalPathRelativeToRoot = LocalPathRelativeToRoot.Substring(1)
                End If
                If LocalPathRelativeToRoot.Substring(LocalPathRelativeToRoot.Length - 1, 1) = BlobFolderDelimiter Then
                    LocalPathRelativeToRoot = LocalPathRelativeToRoot.Substring(0, LocalPathRelativeToRoot.Length - 1)
                End If
                LocalPath = LocalRootFolder & BlobFolderDelimiter & LocalPathRelativeToRoot & BlobFolderDelimiter & LocalFile
            End If
            ' The local file is checked before any storage call, so a bad path never reaches the
            ' container lookup.
            If My.Computer.FileSystem.FileExists(LocalPath) Then
                ' Ok, proceed
            Else
                Throw New Exception("Specified file does not exist: " & LocalPath)
            End If
            ' In Visual Basic string comparison Nothing equals "", so a Nothing container name is
            ' also rejected here.
            If AzureRootContainer = "" Then
                Throw New Exception("No Azure container specified.")
            End If
            TargetContainer = GetCloudBlobContainerReference(AzureRootContainer, CreateContainerAsPublic)
            ' The blob name reuses the trimmed relative path but not the local root. Only the part
            ' under the root is mirrored into the container.
            If LocalPathRelativeToRoot = "" Then
                TargetBlob = TargetContainer.GetBlobReference(LocalFile)
            Else
                TargetBlob = TargetContainer.GetBlobReference(LocalPathRelativeToRoot & BlobFolderDelimiter & LocalFile)
            End If
            TargetBlob.UploadFile(LocalPath)
            ' Metadata is written in a second call after the upload. If SetMetadata fails, the
            ' uploaded content stays in place without the metadata. A Nothing collection fails
            ' here with a NullReferenceException, which is wrapped below.
            If MetaDataNameValueCollection.Count > 0 Then
                For Each key As String In MetaDataNameValueCollection.AllKeys
                    ' When a key was added more than once, the NameValueCollection indexer returns
                    ' all of its values joined with commas, and that joined string becomes the
                    ' metadata value.
                    TargetBlob.Metadata(key) = MetaDataNameValueCollection(key)
                Next
                TargetBlob.SetMetadata()
            End If
        Catch ex As Exception
            ' The message shows the path arguments after normalization and trimming; the metadata
            ' and flag positions are left blank.
            Throw New Exception("UploadFileToBlob(" & LocalFile & ",," & LocalPathRelativeToRoot & "," & LocalRootFolder & "," & AzureRootContainer & ",,) ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Uploads a file from any full local path to an explicit blob name. Nothing is normalized or
    ''' trimmed, so backslashes in the blob name stay part of the name and the local path goes to
    ''' the file system exactly as given. The existence checks and metadata handling match the full
    ''' UploadFileToBlob, and MetaDataNameValueCollection must not be Nothing.
    ''' </summary>
    Public Sub UploadAnyFileToAnyBlob(ByVal SourceFileFullPathAndName As String, ByVal DestinationRootContainer As String, ByVal DestinationBlobFullPathAndNameRelativeToRootContainer As String, ByVal MetaDataNameValueCollection As NameValueCollection, ByVal CreateContainerAsPublic As Boolean)
        Dim TargetContainer As CloudBlobContainer
        Dim TargetBlob As CloudBlob
        Try
            If My.Computer.FileSystem.FileExists(SourceFileFullPathAndName) Then
                ' Ok, proceed
            Else
                Throw New Exception("Specified file does not exist: " & SourceFileFullPathAndName)
            End If
            If DestinationRootContainer = "" Then
                Throw New Exception("No Azure container specified.")
            End If
            TargetContainer = GetCloudBlobContainerReference(DestinationRootContainer, CreateContainerAsPublic)
            TargetBlob = TargetContainer.GetBlobReference(DestinationBlobFullPathAndNameRelativeToRootContainer)
            TargetBlob.UploadFile(SourceFileFullPathAndName)
            If MetaDataNameValueCollection.Count > 0 Then
                For Each key As String In MetaDataNameValueCollection.AllKeys
                    TargetBlob.Metadata(key) = MetaDataNameValueCollection(key)
                Next
                TargetBlob.SetMetadata()
            End If
        Catch ex As Exception
            Throw New Exception("UploadAnyFileToAnyBlob(" & SourceFileFullPathAndName & "," & DestinationRootContainer & "," & DestinationBlobFullPathAndNameRelativeToRootContainer & ",,) ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The download overloads pass CreateFolders = True and fall back to the Default properties.
    ''' This first one uses DefaultLocalPathRelativeToRoot as the blob folder, which is then reused
    ''' as the local subfolder.
    ''' </summary>
    Public Function DownloadFileFromBlob(ByVal AzureFile As String) As NameValueCollection
        Try
            Return DownloadFileFromBlob(AzureFile, DefaultLocalPathRelativeToRoot, DefaultLocalRootFolder, DefaultAzureRootContainer, True)
        Catch ex As Exception
            Throw New Exception("DownloadFileFromBlob() ", ex)
        End Try
    End Function

    Public Function DownloadFileFromBlob(ByVal AzureFile As String, ByVal AzurePathRelativeToRoot As String) As NameValueCollection
        Try
            Return DownloadFileFromBlob(AzureFile, AzurePathRelativeToRoot, DefaultLocalRootFolder, DefaultAzureRootContainer, True)
        Catch ex As Exception
            Throw New Exception("DownloadFileFromBlob() ", ex)
        End Try
    End Function

    Public Function DownloadFileFromBlob(ByVal AzureFile As String, ByVal AzurePathRelativeToRoot As String, ByVal LocalRootFolder As String) As NameValueCollection
        Try
            Return DownloadFileFromBlob(AzureFile, AzurePathRelativeToRoot, LocalRootFolder, DefaultAzureRootContainer, True)
        Catch ex As Exception
            Throw New Exception("DownloadFileFromBlob() ", ex)
        End Try
    End Function

    Public Function DownloadFileFromBlob(ByVal AzureFile As String, ByVal AzurePathRelativeToRoot As String, ByVal LocalRootFolder As String, ByVal AzureRootContainer As String) As NameValueCollection
        Try
            Return DownloadFileFromBlob(AzureFile, AzurePathRelativeToRoot, LocalRootFolder, AzureRootContainer, True)
        Catch ex As Exception
            Throw New Exception("DownloadFileFromBlob() ", ex)
        End Try
    End Function

    ''' <summary>
    ''' Full download. It mirrors the blob folder under the local root, creates the local folder if
    ''' allowed, downloads, and returns the blob's metadata plus the local path under the key
    ''' "LocalFileFullPathName". Example: LocalRootFolder "D:\dl\", AzurePathRelativeToRoot "in\a",
    ''' AzureFile "x.txt". This gives FilePath "D:/dl/in/a/x.txt" and BlobPath "in/a/x.txt". Unlike
    ''' upload, the relative path's own leading and trailing delimiters are not trimmed, so it
    ''' should be passed without them.
    ''' </summary>
    Public Function DownloadFileFromBlob(ByVal AzureFile As String, ByVal AzurePathRelativeToRoot As String, ByVal LocalRootFolder As String, ByVal AzureRootContainer As String, ByVal CreateFolders As Boolean) As NameValueCollection
        Dim LogMessage As String = String.Empty
        Dim FunctionName As String
        Dim FilePath As String
        Dim BlobPath As String = String.Empty
        Dim BlobFile As CloudBlob
        Dim BlobMetadata As New NameValueCollection
        Try
            FunctionName = System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name
            LocalRootFolder = NormalizeToUseBlobFolderDelimiter(LocalRootFolder)
            ' A Nothing root stays Nothing after normalizing. The AndAlso test then is false, and
            ' concatenation treats Nothing as "", so FilePath begins with the delimiter.
            If LocalRootFolder <> "" AndAlso LocalRootFolder.Substring(LocalRootFolder.Length - 1, 1) = BlobFolderDelimiter Then
                LocalRootFolder = LocalRootFolder.Substring(0, LocalRootFolder.Length - 1)
            End If
            AzurePathRelativeToRoot = NormalizeToUseBlobFolderDelimiter(AzurePathRelativeToRoot)
            If AzurePathRelativeToRoot = "" Then
                FilePath = LocalRootFolder & BlobFolderDelimiter & AzureFile
            Else
                FilePath = LocalRootFolder & BlobFolderDelimiter & AzurePathRelativeToRoot & BlobFolderDelimiter & AzureFile
            End If
            ' The path always contains at least the delimiter inserted above, so LastIndexOf finds
            ' it. The folder is everything before the last delimiter, including any folders
            ' carried inside AzureFile itself.
            If My.Computer.FileSystem.DirectoryExists(FilePath.Substring(0, FilePath.LastIndexOf(BlobFolderDelimiter))) Then
                ' Ok, proceed
            Else
                If CreateFolders = False Then
                    Throw New Exception("Specified download folder does not exist: " & FilePath.Substring(0, FilePath.LastIndexOf(BlobFolderDelimiter)))
                Else
                    My.Computer.FileSystem.CreateDirectory(FilePath.Substring(0, FilePath.LastIndexOf(BlobFolderDelimiter)))
                End If
            End If
            ' True means a missing container is created as public here. The download then fails on
            ' the blob that does not exist.
            Dim TargetContainer As CloudBlobContainer = GetCloudBlobContainerReference(AzureRootContainer, True)
            If AzurePathRelativeToRoot = "" Then
                BlobPath = AzureFile
            Else
                BlobPath = AzurePathRelativeToRoot & BlobFolderDelimiter & AzureFile
            End If
            BlobFile = TargetContainer.GetBlobReference(BlobPath)
            Try
                ' This inner wrapper adds the local path and blob name to the message. Because it
                ' throws a plain Exception, the outer StorageClientException handler does not
                ' catch it, and the general handler wraps it once more.
                BlobFile.DownloadToFile(FilePath)
            Catch ex As Exception
                Throw New Exception("DownloadToFile(" & FilePath & ") BlobName=" & BlobPath, ex)
            End Try
            ' Metadata is loaded in a separate call after the download, so it reflects the blob as
            ' it is at that moment.
            BlobFile.FetchAttributes()
            BlobMetadata = BlobFile.Metadata
            If BlobMetadata Is Nothing Then
                BlobMetadata = New NameValueCollection
            End If
            ' NameValueCollection.Add appends. If the blob already carries a metadata key with
            ' this name, the returned value for it becomes a comma-joined pair.
            BlobMetadata.Add("LocalFileFullPathName", FilePath)
            Return BlobMetadata
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch scex As Microsoft.WindowsAzure.StorageClient.StorageClientException
            Throw New Exception("DownloadFileFromBlob() [Storage Client error] ", scex)
        Catch ex As Exception
            Throw New Exception("DownloadFileFromBlob() ", ex)
        End Try
    End Function

    ''' <summary>
    ''' Downloads every blob in the default container whose BlobPathRelativeToRoot contains the
    ''' fragment; the test is a substring match, not a prefix match. Each blob goes first into a
    ''' TEMP staging folder and is then moved under LocalRootDestinationFolder, starting at the
    ''' fragment's last segment. The staging folder is deleted at the end. The return value is the
    ''' destination path of the last moved file, cut just after the fragment, or "" when nothing
    ''' matched.
    ''' </summary>
    Public Function DownloadFolderFromBlob(ByVal PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt As String, ByVal LocalRootDestinationFolder As String) As String
        Dim LogMessage As String = String.Empty
        Dim FunctionName As String
        Dim AllBlobHeaders As BindingList(Of BlobHeader)
        Dim BlobHeaders As New BindingList(Of BlobHeader)
        Dim SourceFilePath As String
        Dim DestinationFilePath As String
        Dim DestinationFileFolder As String = String.Empty
        Dim FolderName As String
        Dim FirstDownloadedFileFullFolderPath As String = String.Empty
        Try
            FunctionName = System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name
            PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt = NormalizeToUseBlobFolderDelimiter(PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt)
            LocalRootDestinationFolder = NormalizeToUseBlobFolderDelimiter(LocalRootDestinationFolder)
            ' One trailing delimiter is removed. An empty fragment makes Substring(-1) throw,
            ' which surfaces wrapped as a DownloadFolderFromBlob error.
            If PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt.Substring(PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt.Length - 1, 1) = BlobFolderDelimiter Then
                PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt = PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt.Substring(0, PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt.Length - 1)
            End If
            ' The last path segment of the fragment. For example, "proj/run7/" becomes
            ' "proj/run7", and FolderName is "run7".
            FolderName = PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt.Substring(PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt.LastIndexOf(BlobFolderDelimiter) + 1)
            AllBlobHeaders = GetBlobHeaders()
            For Each BlobHead In AllBlobHeaders
                If BlobHead.BlobPathRelativeToRoot.Contains(PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt) Then
                    BlobHeaders.Add(BlobHead)
                End If
            Next
            For Each MatchingBlobHead In BlobHeaders
                Dim DestinationPath As String
                Dim SubFolderPathToMatchedBlobPathPlus1 As String
                ' Takes the blob path from the last occurrence of FolderName onward. For example,
                ' "x/proj/run7/sub" gives "run7/sub", so the destination becomes
                ' LocalRootDestinationFolder + "/run7/sub".
                SubFolderPathToMatchedBlobPathPlus1 = MatchingBlobHead.BlobPathRelativeToRoot.Substring(MatchingBlobHead.BlobPathRelativeToRoot.LastIndexOf(FolderName))
                DestinationPath = LocalRootDestinationFolder & BlobFolderDelimiter & SubFolderPathToMatchedBlobPathPlus1
                ' Staging location. It is either
                ' DefaultLocalRootFolder/DefaultLocalPathRelativeToRoot/TEMP, or a TEMP sibling of
                ' the destination: destination "D:/out/site" gives "D:/out/TEMP". It is recomputed
                ' on every iteration but comes out the same each time.
                If DefaultLocalRootFolder <> "" Then
                    FirstDownloadedFileFullFolderPath = DefaultLocalRootFolder & BlobFolderDelimiter & DefaultLocalPathRelativeToRoot & BlobFolderDelimiter & "TEMP"
                Else
                    FirstDownloadedFileFullFolderPath = LocalRootDestinationFolder.Substring(0, LocalRootDestinationFolder.LastIndexOf(BlobFolderDelimiter) + 1) & "TEMP"
                End If
                ' DownloadFileFromBlob places the file at staging + relative path + file name and
                ' creates folders as needed. The next line rebuilds that same path, so the two
                ' joins must stay in step. The returned metadata is not used.
                DownloadFileFromBlob(MatchingBlobHead.BlobFileName, MatchingBlobHead.BlobPathRelativeToRoot, FirstDownloadedFileFullFolderPath, DefaultAzureRootContainer, True)
                SourceFilePath = FirstDownloadedFileFullFolderPath & BlobFolderDelimiter & MatchingBlobHead.BlobPathRelativeToRoot & BlobFolderDelimiter & MatchingBlobHead.BlobFileName
                DestinationFilePath = DestinationPath & BlobFolderDelimiter & MatchingBlobHead.BlobFileName
                ' The third argument allows an existing destination file to be overwritten.
                My.Computer.FileSystem.MoveFile(SourceFilePath, DestinationFilePath, True)
                ' Keeps the destination file path up to the end of the last occurrence of the
                ' fragment. For example, "D:/out/run7/sub/x.txt" with fragment "run7" gives
                ' "D:/out/run7". Only the value from the final iteration is returned.
                DestinationFileFolder = DestinationFilePath.Substring(0, DestinationFilePath.LastIndexOf(PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt) + PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt.Length)
            Next
            ' The staging folder stays "" when no blob matched, so nothing is deleted in that
            ' case. If any download or move throws, execution skips this line and the staging
            ' folder is left on disk.
            If FirstDownloadedFileFullFolderPath <> "" Then
                My.Computer.FileSystem.DeleteDirectory(FirstDownloadedFileFullFolderPath, FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            Throw New Exception("DownloadFolderFromBlob() ", ex)
        End Try
        Return DestinationFileFolder
    End Function

    ''' <summary>
    ''' The delete overloads fall back to DefaultLocalPathRelativeToRoot as the blob folder and to
    ''' the default container.
    ''' </summary>
    Public Sub DeleteFileFromBlob(ByVal AzureFile As String)
        Try
            Call DeleteFileFromBlob(AzureFile, DefaultLocalPathRelativeToRoot, DefaultAzureRootContainer)
        Catch ex As Exception
            Throw New Exception("DeleteFileFromBlob() ", ex)
        End Try
    End Sub

    Public Sub DeleteFileFromBlob(ByVal AzureFile As String, ByVal AzurePathRelativeToRoot As String)
        Try
            Call DeleteFileFromBlob(AzureFile, AzurePathRelativeToRoot, DefaultAzureRootContainer)
        Catch ex As Exception
            Throw New Exception("DeleteFileFromBlob() ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one blob named folder + delimiter + file. The file name loses one trailing
    ''' delimiter, and an empty file name makes Substring throw. The container name is normalized
    ''' too, and it is created as public if missing. Storage errors from the delete are wrapped with
    ''' "[Storage Client error]".
    ''' </summary>
    Public Sub DeleteFileFromBlob(ByVal AzureFile As String, ByVal AzurePathRelativeToRoot As String, ByVal AzureRootContainer As String)
        Dim BlobPath As String = String.Empty
        Dim BlobFile As CloudBlob
        Try
            AzureFile = NormalizeToUseBlobFolderDelimiter(AzureFile)
            AzurePathRelativeToRoot = NormalizeToUseBlobFolderDelimiter(AzurePathRelativeToRoot)
            AzureRootContainer = NormalizeToUseBlobFolderDelimiter(AzureRootContainer)
            If AzureFile.Substring(AzureFile.Length - 1, 1) = BlobFolderDelimiter Then
                AzureFile = AzureFile.Substring(0, AzureFile.Length - 1)
            End If
            Dim TargetContainer As CloudBlobContainer = GetCloudBlobContainerReference(AzureRootContainer, True)
            If AzurePathRelativeToRoot = "" Then
                BlobPath = AzureFile
            Else
                BlobPath = AzurePathRelativeToRoot & BlobFolderDelimiter & AzureFile
            End If
            BlobFile = TargetContainer.GetBlobReference(BlobPath)
            BlobFile.Delete()
        Catch scex As Microsoft.WindowsAzure.StorageClient.StorageClientException
            Throw New Exception("DeleteFileFromBlob() [Storage Client error] ", scex)
        Catch ex As Exception
            Throw New Exception("DeleteFileFromBlob() ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes, one at a time, every blob in the default container whose BlobPathRelativeToRoot
    ''' contains the fragment. Nothing is rolled back: the first failing delete stops the loop, and
    ''' earlier deletions remain.
    ''' </summary>
    Public Sub DeleteFolderFromBlob(ByVal PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt As String)
        Dim AllBlobHeaders As BindingList(Of BlobHeader)
        Dim BlobHeaders As New BindingList(Of BlobHeader)
        Dim TargetPath As String = String.Empty
        Try
            PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt = NormalizeToUseBlobFolderDelimiter(PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt)
            If PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt.Substring(PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt.Length - 1, 1) = BlobFolderDelimiter Then
                PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt = PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt.Substring(0, PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt.Length - 1)
            End If
            TargetPath = PortionOfTargetBlobFolderNameThatUniquelyIdentifiesIt
            AllBlobHeaders = GetBlobHeaders()
            For Each BlobHead In AllBlobHeaders
                ' A substring test. A short fragment such as "a" would match every path that
                ' contains that letter anywhere.
                If BlobHead.BlobPathRelativeToRoot.Contains(TargetPath) Then
                    BlobHeaders.Add(BlobHead)
                End If
            Next
            For Each MatchingBlobHead In BlobHeaders
                DeleteFileFromBlob(MatchingBlobHead.BlobFileName, MatchingBlobHead.BlobPathRelativeToRoot, DefaultAzureRootContainer)
            Next
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            Throw New Exception("DeleteFolderFromBlob() ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' A move is a copy followed by deleting the source. This overload uses
    ''' DefaultLocalPathRelativeToRoot as both source and destination folder, so only the file name
    ''' changes.
    ''' </summary>
    Public Sub MoveBlobFile(ByVal SourceAzureFile As String, ByVal DestinationAzureFile As String)
        Try
            Call MoveBlobFile(SourceAzureFile, DestinationAzureFile, DefaultLocalPathRelativeToRoot, DefaultLocalPathRelativeToRoot, DefaultAzureRootContainer)
        Catch ex As Exception
            Throw New Exception("MoveBlobFile() ", ex)
        End Try
    End Sub

    Public Sub MoveBlobFile(ByVal SourceAzureFile As String, ByVal DestinationAzureFile As String, ByVal SourceAzurePathRelativeToRoot As String, ByVal DestinationAzurePathRelativeToRoot As String)
        Try
            Call MoveBlobFile(SourceAzureFile, DestinationAzureFile, SourceAzurePathRelativeToRoot, DestinationAzurePathRelativeToRoot, DefaultAzureRootContainer)
        Catch ex As Exception
            Throw New Exception("MoveBlobFile() ", ex)
        End Try
    End Sub

    Public Sub MoveBlobFile(ByVal SourceAzureFile As String, ByVal DestinationAzureFile As String, ByVal SourceAzurePathRelativeToRoot As String, ByVal DestinationAzurePathRelativeToRoot As String, ByVal AzureRootContainer As String)
        Try
            Call CopyAndOptionallyDeleteBlobFile(SourceAzureFile, DestinationAzureFile, SourceAzurePathRelativeToRoot, DestinationAzurePathRelativeToRoot, AzureRootContainer, True)
        Catch ex As Exception
            Throw New Exception("MoveBlobFile() ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same argument defaults as MoveBlobFile. The source is kept.
    ''' </summary>
    Public Sub CopyBlobFile(ByVal SourceAzureFile As String, ByVal DestinationAzureFile As String)
        Try
            Call CopyBlobFile(SourceAzureFile, DestinationAzureFile, DefaultLocalPathRelativeToRoot, DefaultLocalPathRelativeToRoot, DefaultAzureRootContainer)
        Catch ex As Exception
            Throw New Exception("CopyBlobFile() ", ex)
        End Try
    End Sub

    Public Sub CopyBlobFile(ByVal SourceAzureFile As String, ByVal DestinationAzureFile As String, ByVal SourceAzurePathRelativeToRoot As String, ByVal DestinationAzurePathRelativeToRoot As String)
        Try
            Call CopyBlobFile(SourceAzureFile, DestinationAzureFile, SourceAzurePathRelativeToRoot, DestinationAzurePathRelativeToRoot, DefaultAzureRootContainer)
        Catch ex As Exception
            Throw New Exception("CopyBlobFile() ", ex)
        End Try
    End Sub

    Public Sub CopyBlobFile(ByVal SourceAzureFile As String, ByVal DestinationAzureFile As String, ByVal SourceAzurePathRelativeToRoot As String, ByVal DestinationAzurePathRelativeToRoot As String, ByVal AzureRootContainer As String)
        Try
            Call CopyAndOptionallyDeleteBlobFile(SourceAzureFile, DestinationAzureFile, SourceAzurePathRelativeToRoot, DestinationAzurePathRelativeToRoot, AzureRootContainer, False)
        Catch ex As Exception
            Throw New Exception("CopyBlobFile() ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies a blob within one container and, if asked, deletes the source. The source folder
    ''' loses trailing delimiters only, while the destination folder loses them at both ends; file
    ''' names are not trimmed. Example: source folder "in/a/", destination folder "/out/", file
    ''' "x.txt" for both, copies "in/a/x.txt" to "out/x.txt". The source is deleted only after
    ''' CopyFromBlob returns without throwing, so a failed copy leaves the source in place.
    ''' </summary>
    Public Sub CopyAndOptionallyDeleteBlobFile(ByVal SourceAzureFile As String, ByVal DestinationAzureFile As String, ByVal SourceAzurePathRelativeToRoot As String, ByVal DestinationAzurePathRelativeToRoot As String, ByVal AzureRootContainer As String, ByVal DeleteSourceAzureFile As Boolean)
        Dim SourceBlobPath As String = String.Empty
        Dim DestinationBlobPath As String = String.Empty
        Dim SourceBlobFile As CloudBlob
        Dim DestinationBlobFile As CloudBlob
        Try
            SourceAzureFile = NormalizeToUseBlobFolderDelimiter(SourceAzureFile)
            DestinationAzureFile = NormalizeToUseBlobFolderDelimiter(DestinationAzureFile)
            SourceAzurePathRelativeToRoot = NormalizeToUseBlobFolderDelimiter(SourceAzurePathRelativeToRoot)
            DestinationAzurePathRelativeToRoot = NormalizeToUseBlobFolderDelimiter(DestinationAzurePathRelativeToRoot)
            AzureRootContainer = NormalizeToUseBlobFolderDelimiter(AzureRootContainer)
            ' TrimEnd receives the String delimiter where a Char is expected, so Visual Basic
            ' converts it and only its first character is trimmed.
            SourceAzurePathRelativeToRoot = SourceAzurePathRelativeToRoot.TrimEnd(BlobFolderDelimiter)
            DestinationAzurePathRelativeToRoot = DestinationAzurePathRelativeToRoot.Trim(BlobFolderDelimiter)
            Dim TargetContainer As CloudBlobContainer = GetCloudBlobContainerReference(AzureRootContainer, True)
            If SourceAzurePathRelativeToRoot = "" Then
                SourceBlobPath = SourceAzureFile
            Else
                SourceBlobPath = SourceAzurePathRelativeToRoot & BlobFolderDelimiter & SourceAzureFile
            End If
            SourceBlobFile = TargetContainer.GetBlobReference(SourceBlobPath)
            If DestinationAzurePathRelativeToRoot = "" Then
                DestinationBlobPath = DestinationAzureFile
            Else
                DestinationBlobPath = DestinationAzurePathRelativeToRoot & BlobFolderDelimiter & DestinationAzureFile
            End If
            DestinationBlobFile = TargetContainer.GetBlobReference(DestinationBlobPath)
            DestinationBlobFile.CopyFromBlob(SourceBlobFile)
            If DeleteSourceAzureFile = True Then
                SourceBlobFile.Delete()
            End If
        Catch scex As Microsoft.WindowsAzure.StorageClient.StorageClientException
            Throw New Exception("CopyAndOptionallyDeleteBlobFile() [Storage Client error] ", scex)
        Catch ex As Exception
            Throw New Exception("CopyAndOptionallyDeleteBlobFile() ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves every entry listed directly under the source folder. An entry with a blank
    ''' BlobFileName is treated as a subfolder and handled by a recursive call. Any other entry is
    ''' moved with its name unchanged into the destination folder. Example: moving "in" to "out"
    ''' with an entry "sub/" recurses on "in/sub/" and "out/sub/", which the trims at the top of the
    ''' call reduce to "in/sub" and "out/sub".
    ''' </summary>
    Public Sub MoveBlobFiles(ByVal SourceAzurePathRelativeToRoot As String, ByVal DestinationAzurePathRelativeToRoot As String)
        Try
            Call MoveBlobFiles(SourceAzurePathRelativeToRoot, DestinationAzurePathRelativeToRoot, DefaultAzureRootContainer)
        Catch ex As Exception
            Throw New Exception("MoveBlobFiles() ", ex)
        End Try
    End Sub

    Public Sub MoveBlobFiles(ByVal SourceAzurePathRelativeToRoot As String, ByVal DestinationAzurePathRelativeToRoot As String, ByVal AzureRootContainer As String)
        Dim SourceBlobHeaders As New BindingList(Of BlobHeader)
        Try
            SourceAzurePathRelativeToRoot = NormalizeToUseBlobFolderDelimiter(SourceAzurePathRelativeToRoot)
            DestinationAzurePathRelativeToRoot = NormalizeToUseBlobFolderDelimiter(DestinationAzurePathRelativeToRoot)
            AzureRootContainer = NormalizeToUseBlobFolderDelimiter(AzureRootContainer)
            SourceAzurePathRelativeToRoot = SourceAzurePathRelativeToRoot.TrimEnd(BlobFolderDelimiter)
            DestinationAzurePathRelativeToRoot = DestinationAzurePathRelativeToRoot.Trim(BlobFolderDelimiter)
            ' The listing is copied into a BindingList before the loop. Recursive calls can
            ' therefore overwrite LastFetchedCloudBlobs without disturbing this iteration.
            SourceBlobHeaders = GetBlobHeaders(AzureRootContainer, SourceAzurePathRelativeToRoot.TrimEnd(BlobFolderDelimiter))
            For Each BlobHead In SourceBlobHeaders
                If BlobHead.BlobFileName.Trim = "" Then
                    MoveBlobFiles(SourceAzurePathRelativeToRoot.TrimEnd(BlobFolderDelimiter) & BlobFolderDelimiter & BlobHead.BlobName, DestinationAzurePathRelativeToRoot.TrimEnd(BlobFolderDelimiter) & BlobFolderDelimiter & BlobHead.BlobName, AzureRootContainer)
                Else
                    ' The three-argument GetBlobHeaders sets BlobPathRelativeToRoot to the folder
                    ' that was listed, so this is the entry's source folder.
                    MoveBlobFile(BlobHead.BlobFileName, BlobHead.BlobFileName, BlobHead.BlobPathRelativeToRoot, DestinationAzurePathRelativeToRoot, AzureRootContainer)
                End If
            Next
        Catch scex As Microsoft.WindowsAzure.StorageClient.StorageClientException
            Throw New Exception("MoveBlobFiles() [Storage Client error] ", scex)
        Catch ex As Exception
            Throw New Exception("MoveBlobFiles() ", ex)
        End Try
    End Sub

    Public Sub CopyBlobFiles(ByVal SourceAzurePathRelativeToRoot As String, ByVal DestinationAzurePathRelativeToRoot As String)
        Try
            Call CopyBlobFiles(SourceAzurePathRelativeToRoot, DestinationAzurePathRelativeToRoot, DefaultAzureRootContainer)
        Catch ex As Exception
            Throw New Exception("CopyBlobFiles() ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same walk as MoveBlobFiles, but each file is copied and the source is kept.
    ''' </summary>
    Public Sub CopyBlobFiles(ByVal SourceAzurePathRelativeToRoot As String, ByVal DestinationAzurePathRelativeToRoot As String, ByVal AzureRootContainer As String)
        Dim SourceBlobHeaders As New BindingList(Of BlobHeader)
        Try
            SourceAzurePathRelativeToRoot = NormalizeToUseBlobFolderDelimiter(SourceAzurePathRelativeToRoot)
            DestinationAzurePathRelativeToRoot = NormalizeToUseBlobFolderDelimiter(DestinationAzurePathRelativeToRoot)
            AzureRootContainer = NormalizeToUseBlobFolderDelimiter(AzureRootContainer)
            SourceAzurePathRelativeToRoot = SourceAzurePathRelativeToRoot.TrimEnd(BlobFolderDelimiter)
            DestinationAzurePathRelativeToRoot = DestinationAzurePathRelativeToRoot.Trim(BlobFolderDelimiter)
            SourceBlobHeaders = GetBlobHeaders(AzureRootContainer, SourceAzurePathRelativeToRoot.TrimEnd(BlobFolderDelimiter))
            For Each BlobHead In SourceBlobHeaders
                If BlobHead.BlobFileName.Trim = "" Then
                    CopyBlobFiles(SourceAzurePathRelativeToRoot.TrimEnd(BlobFolderDelimiter) & BlobFolderDelimiter & BlobHead.BlobName, DestinationAzurePathRelativeToRoot.TrimEnd(BlobFolderDelimiter) & BlobFolderDelimiter & BlobHead.BlobName, AzureRootContainer)
                Else
                    CopyBlobFile(BlobHead.BlobFileName, BlobHead.BlobFileName, BlobHead.BlobPathRelativeToRoot, DestinationAzurePathRelativeToRoot, AzureRootContainer)
                End If
            Next
        Catch scex As Microsoft.WindowsAzure.StorageClient.StorageClientException
            Throw New Exception("CopyBlobFiles() [Storage Client error] ", scex)
        Catch ex As Exception
            Throw New Exception("CopyBlobFiles() ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The metadata overloads use DefaultLocalPathRelativeToRoot and the default container when
    ''' arguments are omitted.
    ''' </summary>
    Public Function GetBlobMetadata(ByVal AzureFile As String) As NameValueCollection
        Try
            Return GetBlobMetadata(AzureFile, DefaultLocalPathRelativeToRoot, DefaultAzureRootContainer)
        Catch ex As Exception
            Throw New Exception("GetBlobMetadata(1) ", ex)
        End Try
    End Function

    Public Function GetBlobMetadata(ByVal AzureFile As String, ByVal AzurePathRelativeToRoot As String) As NameValueCollection
        Try
            Return GetBlobMetadata(AzureFile, AzurePathRelativeToRoot, DefaultAzureRootContainer)
        Catch ex As Exception
            Throw New Exception("GetBlobMetadata(2) ", ex)
        End Try
    End Function

    ''' <summary>
    ''' Loads and returns the metadata of one blob. The container reference comes straight from the
    ''' client, not from GetCloudBlobContainerReference, so a missing container is neither created
    ''' nor made public. Its absence surfaces from FetchAttributes as a wrapped storage error.
    ''' </summary>
    Public Function GetBlobMetadata(ByVal AzureFile As String, ByVal AzurePathRelativeToRoot As String, ByVal AzureRootContainer As String) As NameValueCollection
        Dim BlobPath As String = String.Empty
        Dim BlobFile As CloudBlob
        Try
            AzureFile = NormalizeToUseBlobFolderDelimiter(AzureFile)
            AzurePathRelativeToRoot = NormalizeToUseBlobFolderDelimiter(AzurePathRelativeToRoot)
            AzureRootContainer = NormalizeToUseBlobFolderDelimiter(AzureRootContainer)
            AzureFile = AzureFile.TrimEnd(BlobFolderDelimiter)
            Dim RootContainer = MyCloudBlobClient.GetContainerReference(AzureRootContainer)
            If AzurePathRelativeToRoot = "" Then
                BlobPath = AzureFile
            Else
                BlobPath = AzurePathRelativeToRoot & BlobFolderDelimiter & AzureFile
            End If
            BlobFile = RootContainer.GetBlobReference(BlobPath)
            BlobFile.FetchAttributes()
            Return BlobFile.Metadata
        Catch scex As Microsoft.WindowsAzure.StorageClient.StorageClientException
            Throw New Exception("GetBlobMetadata(3) [Storage Client error] ", scex)
        Catch ex As Exception
            Throw New Exception("GetBlobMetadata(3) ", ex)
        End Try
    End Function

    ''' <summary>
    ''' Each GetBlobUri overload keeps the exact message "BlobNotFound" when it rewraps. Callers can
    ''' therefore test the outermost exception's Message against "BlobNotFound" whichever overload
    ''' they called. Other failures get the overload's own label.
    ''' </summary>
    Public Function GetBlobUri(ByVal AzureFile As String) As System.Uri
        Try
            Return GetBlobUri(AzureFile, DefaultLocalPathRelativeToRoot, DefaultAzureRootContainer)
        Catch ex As Exception
            If ex.Message = "BlobNotFound" Then
                Throw New Exception("BlobNotFound", ex)
            Else
                Throw New Exception("GetBlobUri(1) ", ex)
            End If
        End Try
    End Function

    Public Function GetBlobUri(ByVal AzureFile As String, ByVal AzurePathRelativeToRoot As String) As System.Uri
        Try
            Return GetBlobUri(AzureFile, AzurePathRelativeToRoot, DefaultAzureRootContainer)
        Catch ex As Exception
            If ex.Message = "BlobNotFound" Then
                Throw New Exception("BlobNotFound", ex)
            Else
                Throw New Exception("GetBlobUri(2) ", ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the blob's URI after FetchAttributes confirms that the blob exists. Like
    ''' GetBlobMetadata, it never creates the container. Both a missing blob and a missing resource
    ''' become the "BlobNotFound" message.
    ''' </summary>
    Public Function GetBlobUri(ByVal AzureFile As String, ByVal AzurePathRelativeToRoot As String, ByVal AzureRootContainer As String) As System.Uri
        Dim BlobPath As String = String.Empty
        Dim BlobFile As CloudBlob
        Try
            AzureFile = NormalizeToUseBlobFolderDelimiter(AzureFile)
            AzurePathRelativeToRoot = NormalizeToUseBlobFolderDelimiter(AzurePathRelativeToRoot)
            AzureRootContainer = NormalizeToUseBlobFolderDelimiter(AzureRootContainer)
            AzureFile = AzureFile.TrimEnd(BlobFolderDelimiter)
            Dim RootContainer = MyCloudBlobClient.GetContainerReference(AzureRootContainer)
            If AzurePathRelativeToRoot = "" Then
                BlobPath = AzureFile
            Else
                BlobPath = AzurePathRelativeToRoot & BlobFolderDelimiter & AzureFile
            End If
            BlobFile = RootContainer.GetBlobReference(BlobPath)
            BlobFile.FetchAttributes()
            Return BlobFile.Uri
        Catch scex As Microsoft.WindowsAzure.StorageClient.StorageClientException
            ' The non-short-circuit Or evaluates both comparisons; either error code produces the
            ' same result.
            If scex.ErrorCode = StorageErrorCode.BlobNotFound Or scex.ErrorCode = StorageErrorCode.ResourceNotFound Then
                Throw New Exception("BlobNotFound", scex)
            Else
                Throw New Exception("GetBlobUri(3) [Storage Client error] ", scex)
            End If
        Catch ex As Exception
            Throw New Exception("GetBlobUri(3) ", ex)
        End Try
    End Function

    ''' <summary>
    ''' Lists the default container.
    ''' </summary>
    Public Function GetBlobHeaders() As BindingList(Of BlobHeader)
        Dim LogMessage As String = String.Empty
        Dim FunctionName As String
        Try
            FunctionName = System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name
            Return GetBlobHeaders(DefaultAzureRootContainer)
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            Throw New Exception("GetBlobHeaders(1) ", ex)
        End Try
    End Function

    ''' <summary>
    ''' Lists every blob in the container through a flat listing and returns one header per blob.
    ''' Each header carries the full blob name, including its virtual folders, and the container
    ''' name; no other header field is set here. Errors during iteration are logged with a
    ''' timestamp, then wrapped.
    ''' </summary>
    Public Function GetBlobHeaders(ByVal TargetContainerName As String) As BindingList(Of BlobHeader)
        Dim BlobHeaders As New BindingList(Of BlobHeader)
        Dim FunctionName As String = String.Empty
        Dim FirstLevelBlobHeader As BlobHeader
        Try
            FunctionName = System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name
            EnumerateCloudBlobs(TargetContainerName)
            _loger.LogInformation(FunctionName, "start Iterate over last fetched cloud blobs at time: " & DateTime.Now.ToString)
            ' The flat listing requested in EnumerateCloudBlobs returns only blob items, and the
            ' CloudBlob loop variable relies on that.
            For Each blobItem As CloudBlob In LastFetchedCloudBlobs
                FirstLevelBlobHeader = New BlobHeader
                FirstLevelBlobHeader.BlobName = blobItem.Name
                FirstLevelBlobHeader.CloudBlobContainerName = TargetContainerName
                BlobHeaders.Add(FirstLevelBlobHeader)
            Next
            _loger.LogInformation(FunctionName, "end Iterate over last fetched cloud blobs at time: " & DateTime.Now.ToString)
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            _loger.LogInformation(FunctionName, "exception while iterating over last fetched cloud blobs at time: " & DateTime.Now.ToString)
            Throw New Exception("GetBlobHeaders(2) ", ex)
        End Try
        Return BlobHeaders
    End Function

    ''' <summary>
    ''' Lists the entries directly under one folder. BlobName is the last URI segment and
    ''' BlobPathRelativeToRoot is the folder exactly as passed. Example: the blob "in/a/x.txt"
    ''' listed under "in/a" gives BlobName "x.txt" and path "in/a". The move and copy walks depend
    ''' on this path being set.
    ''' </summary>
    Public Function GetBlobHeaders(ByVal TargetContainerName As String, ByVal TargetSubFolderRelativeToContainer As String) As BindingList(Of BlobHeader)
        Dim BlobHeaders As New BindingList(Of BlobHeader)
        Dim FirstLevelBlobHeader As BlobHeader
        Try
            EnumerateCloudBlobs(TargetContainerName, TargetSubFolderRelativeToContainer)
            For Each listBlobItem In LastFetchedCloudBlobs
                FirstLevelBlobHeader = New BlobHeader
                FirstLevelBlobHeader.BlobName = listBlobItem.Uri.Segments.Last
                FirstLevelBlobHeader.CloudBlobContainerName = listBlobItem.Container.Name
                FirstLevelBlobHeader.BlobPathRelativeToRoot = TargetSubFolderRelativeToContainer
                BlobHeaders.Add(FirstLevelBlobHeader)
            Next
        Catch ex As Exception
            Throw New Exception("GetBlobHeaders(3) ", ex)
        End Try
        Return BlobHeaders
    End Function

#End Region

#Region "Properties ----------------------------------------------------------------------"

    ''' <summary>
    ''' Set once by InitializeCloudBlobClient. Every storage call in the class goes through
    ''' MyCloudBlobClient.
    ''' </summary>
    Private MyCloudStorageAccount As CloudStorageAccount
    Private MyCloudBlobClient As CloudBlobClient
#End Region

#Region "Methods -------------------------------------------------------------------------"

    ''' <summary>
    ''' Scratch result shared by the listing methods. EnumerateCloudBlobs writes it and
    ''' GetBlobHeaders reads it immediately afterwards, so no other listing call on the same
    ''' instance may run between the two.
    ''' </summary>
    Private LastFetchedCloudBlobs As IEnumerable(Of IListBlobItem)
    Private MyHelper As New Helper

    ''' <summary>
    ''' Set only by the constructor that takes a name and key.
    ''' </summary>
    Private _StorageAccountName As String = String.Empty
    Private _StorageAccountKey As String = String.Empty

#Region "Private Methods -----------------------------------------------------------------"

    ''' <summary>
    ''' Replaces the "wrong" separator with BlobFolderDelimiter. With "/", "a\b\c" becomes "a/b/c";
    ''' with any other delimiter, forward slashes are replaced. Nothing returns Nothing, and ""
    ''' returns "". Nearly every path argument in the class passes through here before it is joined.
    ''' </summary>
    Private Function NormalizeToUseBlobFolderDelimiter(ByVal SourcePath As String) As String
        Dim WrongBlobFolderDelimiter As String
        Try
            If Me.BlobFolderDelimiter = "/" Then
                WrongBlobFolderDelimiter = "\"
            Else
                WrongBlobFolderDelimiter = "/"
            End If
            If SourcePath Is Nothing Then
                'skip
            Else
                Return SourcePath.Replace(WrongBlobFolderDelimiter, Me.BlobFolderDelimiter)
            End If
        Catch ex As Exception
            Throw New Exception("BlobManager.NormalizeToUseBlobFolderDelimiter() ", ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Flat listing of a whole container. GetCloudBlobContainerReference is called with True, so a
    ''' missing container is created as public before it is listed. No listing details are
    ''' requested, so no metadata or snapshots are fetched.
    ''' </summary>
    Private Sub EnumerateCloudBlobs(ByVal TargetContainerName As String)
        Try
            Dim TargetContainer As CloudBlobContainer = GetCloudBlobContainerReference(TargetContainerName, True)
            ' Clearing the field first means a failed listing leaves Nothing behind instead of a
            ' previous result.
            LastFetchedCloudBlobs = Nothing
            Dim blobRequestOptions = New BlobRequestOptions()
            blobRequestOptions.BlobListingDetails = BlobListingDetails.None
            blobRequestOptions.UseFlatBlobListing = True
            LastFetchedCloudBlobs = TargetContainer.ListBlobs(blobRequestOptions)
        Catch scex As Microsoft.WindowsAzure.StorageClient.StorageClientException
            Throw New Exception("EnumerateCloudBlobs() [Storage Client error] ", scex)
        Catch ex As Exception
            Throw New Exception("EnumerateCloudBlobs() ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lists through the client with a prefix that begins with the container name, so this path
    ''' performs no existence check and no container creation. No BlobRequestOptions are passed,
    ''' unlike the one-argument overload, which asks for a flat listing.
    ''' </summary>
    Private Sub EnumerateCloudBlobs(ByVal TargetContainerName As String, ByVal TargetFolderPathRelativeToContainer As String)
        Try
            TargetContainerName = NormalizeToUseBlobFolderDelimiter(TargetContainerName)
            TargetFolderPathRelativeToContainer = NormalizeToUseBlobFolderDelimiter(TargetFolderPathRelativeToContainer)
            LastFetchedCloudBlobs = Nothing
            ' Prefix example: container "sessions" and folder "in/a" give "sessions/in/a/". An
            ' empty folder gives "sessions//".
            LastFetchedCloudBlobs = MyCloudBlobClient.ListBlobsWithPrefix(TargetContainerName & BlobFolderDelimiter & TargetFolderPathRelativeToContainer & BlobFolderDelimiter)
        Catch scex As Microsoft.WindowsAzure.StorageClient.StorageClientException
            Throw New Exception("EnumerateCloudBlobs() [Storage Client error] ", scex)
        Catch ex As Exception
            Throw New Exception("EnumerateCloudBlobs() ", ex)
        End Try
    End Sub

#End Region

#End Region

End Class
