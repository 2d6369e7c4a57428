' Provides the shared base for data stores that keep poll data either only in a local cache folder
' or also in Azure blob storage. Each constructor fixes the cache root and then funnels into
' CommonConstructor. CommonConstructor records location and version, lets the derived class
' configure itself through SpecificConstructor, and for a Cloud store builds the BlobManager and
' MediaManager that the cloud file and folder helpers go through. The cloud helpers wrap failures
' with HandleException and rethrow them, while the JSON file helpers work directly on local paths
' scrubbed of wildcard and quote characters. IRepository lists the session, participant and
' response operations that concrete repositories expose, keyed by subscription and app.
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Serialization
Imports PollModels.Participant
Imports PollModels.Response
Imports PollModels
Imports PollModels.Pin
Imports LoggingLibrary
Imports PollModels.Session
Imports AzureBlobLibrary
Imports AzureMediaServicesLibrary
Imports CloudVotePathsLocator
Imports LiteDB

''' <summary>
''' Derived classes supply SpecificConstructor, which runs inside the base constructor; under VB
''' rules that is before the derived class's own field initializers and constructor body, so it can
''' rely only on base fields and on what it sets itself.
''' </summary>
Public MustInherit Class GenericDataStore

    Public Enum DataStoreLocationEnumeration
        Local
        Cloud
    End Enum

    ''' <summary>
    ''' Assigned only in CommonConstructor; the first two constructors pass its default value,
    ''' Local, so they never create the cloud managers.
    ''' </summary>
    Private _DataStoreLocation As DataStoreLocationEnumeration
    Public ReadOnly Property DataStoreLocation As DataStoreLocationEnumeration
        Get
            Return _DataStoreLocation
        End Get
    End Property

    ''' <summary>
    ''' Separator for blob folder names and also for the local folder path built in
    ''' UploadFolderToCloudDataStore.
    ''' </summary>
    Private _DataStorePathDelimiter As String = "/" '  used for the cloud
    Friend ReadOnly Property DataStorePathDelimiter As String
        Get
            Return _DataStorePathDelimiter
        End Get
    End Property

    ''' <summary>
    ''' Only ever empty in this class, so the relative path equals the version, e.g. "v1".
    ''' </summary>
    Private _LocalPathRelativeToRootSuffix As String = String.Empty
    Private _LocalCacheRootPathDefault As String = String.Empty

    ''' <summary>
    ''' Private setter used by CommonConstructor; setting the version also rebuilds
    ''' _LocalPathRelativeToRoot, so version "v2" gives a relative path of "v2".
    ''' </summary>
    Private Property DataStoreVersionProperty As String
        Get
            Return _DataStoreVersion
        End Get
        Set(value As String)
            _DataStoreVersion = value
            _LocalPathRelativeToRoot = _DataStoreVersion & _LocalPathRelativeToRootSuffix
        End Set
    End Property

    Private _DataStoreSubscriptionFolderNamePrefix As String = "Sub"
    Friend ReadOnly Property DataStoreSubscriptionFolderNamePrefix As String
        Get
            Return _DataStoreSubscriptionFolderNamePrefix
        End Get
    End Property

    Private _DataStoreAppFolderNamePrefix As String = "App"
    Friend ReadOnly Property DataStoreAppFolderNamePrefix As String
        Get
            Return _DataStoreAppFolderNamePrefix
        End Get
    End Property

    Private _DataStoreFileExtension As String = "xml"
    Friend ReadOnly Property DataStoreFileExtension As String
        Get
            Return _DataStoreFileExtension
        End Get
    End Property

    Private _DataStoreVersion As String = "v1"
    Friend ReadOnly Property DataStoreVersion As String
        Get
            Return _DataStoreVersion
        End Get
    End Property


    ''' <summary>
    ''' Field initializers run in declaration order, so this starts as String.Empty; every
    ''' constructor overwrites it before CommonConstructor runs.
    ''' </summary>
    Private _LocalCacheRootPath As String = _LocalCacheRootPathDefault ' this is the root path for the locally cached data store(s) that are accessed by any of the client componenets - there is a root folder for the data store for each data store type supported (Sessions, Admins)
    Friend ReadOnly Property LocalCacheRootPath As String
        Get
            Return _LocalCacheRootPath
        End Get
    End Property

    ''' <summary>
    ''' Initialized from the already-set "v1" version, then rebuilt whenever
    ''' DataStoreVersionProperty is set; it reaches the BlobManager only when CommonConstructor
    ''' creates that manager.
    ''' </summary>
    Private _LocalPathRelativeToRoot As String = DataStoreVersion & _LocalPathRelativeToRootSuffix  ' used for the cloud - includes _DataStoreVersion at the root
    Friend ReadOnly Property LocalPathRelativeToRoot As String
        Get
            Return _LocalPathRelativeToRoot
        End Get
    End Property

    Private _LocalCacheRootPathCallerSpecificSubFolder As String = String.Empty ' will point to the appropriate root folder name for the local cache based on the caller's preference
    ''' <summary>
    ''' Setting "sessions" or "reports" in any letter case repoints LocalCacheRootPath at that
    ''' PathsLocator folder; any other value is stored without changing the root. A BlobManager that
    ''' already exists keeps the root string it was given at construction.
    ''' </summary>
    Public Property LocalCacheRootPathCallerSpecificSubFolder As String
        Get
            Return _LocalCacheRootPathCallerSpecificSubFolder
        End Get
        Set(value As String)
            _LocalCacheRootPathCallerSpecificSubFolder = value
            If value.Equals("sessions", StringComparison.InvariantCultureIgnoreCase) = True Then
                _LocalCacheRootPath = PathsLocator.GetFolderPath(PathsLocator.LocationNames.Sessions)
            ElseIf value.Equals("reports", StringComparison.InvariantCultureIgnoreCase) = True Then
                _LocalCacheRootPath = PathsLocator.GetFolderPath(PathsLocator.LocationNames.Reports)
            End If
        End Set
    End Property

    '  -----------
    Private _MyBlobManager As BlobManager
    ''' <summary>
    ''' Nothing unless the store was built with location Cloud, so every cloud helper below needs a
    ''' Cloud store.
    ''' </summary>
    Friend ReadOnly Property MyBlobManager As BlobManager
        Get
            Return _MyBlobManager
        End Get
    End Property

    ''' <summary>
    ''' Read by CommonConstructor when it builds the BlobManager, so assigning it afterwards does
    ''' not reach an existing manager.
    ''' </summary>
    Private _StorageAccountName As String = String.Empty ' == TargetRecord.SubscriptionStorageAccountName
    Friend Property StorageAccountName As String
        Get
            Return _StorageAccountName
        End Get
        Set(value As String)
            _StorageAccountName = value
        End Set
    End Property

    Private _StorageAccountKey As String = String.Empty '== TargetRecord.SubscriptionStorageAccountKey
    Friend Property StorageAccountKey As String
        Get
            Return _StorageAccountKey
        End Get
        Set(value As String)
            _StorageAccountKey = value
        End Set
    End Property
    ''' <summary>
    ''' No constructor here sets it, so for a Cloud store its value is whatever SpecificConstructor
    ''' leaves before CommonConstructor hands it to the BlobManager.
    ''' </summary>
    Private _AzureRootContainer As String = String.Empty
    Friend Property AzureRootContainer As String
        Get
            Return _AzureRootContainer
        End Get
        Set(value As String)
            _AzureRootContainer = value
        End Set
    End Property

    Private _MyMediaManager As MediaManager
    Public ReadOnly Property MyMediaManager As MediaManager
        Get
            Return _MyMediaManager
        End Get
    End Property

    ''' <summary>
    ''' As with AzureRootContainer, only SpecificConstructor can set the media account name and key
    ''' in time for the MediaManager created in CommonConstructor.
    ''' </summary>
    Private _MediaServicesAccountName As String = String.Empty
    Friend Property MediaServicesAccountName As String
        Get
            Return _MediaServicesAccountName
        End Get
        Set(value As String)
            _MediaServicesAccountName = value
        End Set
    End Property

    Private _MediaServicesAccountKey As String = String.Empty
    Friend Property MediaServicesAccountKey As String
        Get
            Return _MediaServicesAccountKey
        End Get
        Set(value As String)
            _MediaServicesAccountKey = value
        End Set
    End Property
    '---------

    '--
    Public Sub New()
        ' Location stays at its default Local and the version at "v1", so this store uses only the
        ' DataCache folder and creates no cloud managers; a failure inside CommonConstructor
        ' reaches the caller wrapped twice.
        Try
            _LocalCacheRootPathDefault = PathsLocator.GetFolderPath(PathsLocator.LocationNames.DataCache)
            _LocalCacheRootPath = _LocalCacheRootPathDefault

            CommonConstructor(DataStoreLocation, DataStoreVersion, LocalCacheRootPath)

        Catch ex As Exception
            HandleException("GenericDataStore.New()", ex)
        End Try
    End Sub

    '--
    Public Sub New(TargetStorageAccountName As String, TargetStorageAccountKey As String)
        ' The credentials are stored, but location is still Local, so CommonConstructor creates no
        ' BlobManager from them.
        Try
            StorageAccountName = TargetStorageAccountName
            StorageAccountKey = TargetStorageAccountKey
            _LocalCacheRootPathDefault = PathsLocator.GetFolderPath(PathsLocator.LocationNames.DataCache)
            _LocalCacheRootPath = _LocalCacheRootPathDefault

            CommonConstructor(DataStoreLocation, DataStoreVersion, LocalCacheRootPath)

        Catch ex As Exception
            HandleException("GenericDataStore.New()", ex)
        End Try
    End Sub

    '--
    Public Sub New(TargetStorageAccountName As String, TargetStorageAccountKey As String, TargetDataStoreLocation As DataStoreLocationEnumeration, TargetDataStoreVersion As String)
        ' Only this overload and the next can choose Cloud; here the cache root comes from the
        ' DataCache folder.
        Try
            StorageAccountName = TargetStorageAccountName
            StorageAccountKey = TargetStorageAccountKey
            _LocalCacheRootPathDefault = PathsLocator.GetFolderPath(PathsLocator.LocationNames.DataCache)
            _LocalCacheRootPath = _LocalCacheRootPathDefault

            CommonConstructor(TargetDataStoreLocation, TargetDataStoreVersion, LocalCacheRootPath)

        Catch ex As Exception
            HandleException("GenericDataStore.New(" & CInt(TargetDataStoreLocation) & ", " & DataStoreVersion & ")", ex)
        End Try
    End Sub

    '--
    Public Sub New(TargetStorageAccountName As String, TargetStorageAccountKey As String, TargetDataStoreLocation As DataStoreLocationEnumeration, TargetDataStoreVersion As String, TargetLocalCacheRootPath As String)
        ' The caller's cache root replaces the DataCache folder as both the default and the
        ' current root.
        MyBase.New()

        Try
            StorageAccountName = TargetStorageAccountName
            StorageAccountKey = TargetStorageAccountKey
            _LocalCacheRootPathDefault = TargetLocalCacheRootPath
            _LocalCacheRootPath = _LocalCacheRootPathDefault

            CommonConstructor(TargetDataStoreLocation, TargetDataStoreVersion, TargetLocalCacheRootPath)

        Catch ex As Exception
            HandleException("GenericDataStore.New(" & CInt(TargetDataStoreLocation) & ", " & DataStoreVersion & ", " & TargetLocalCacheRootPath & ")", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Never returns normally: it always throws a new Exception carrying Message with the original
    ''' as InnerException, so code after a Catch that calls it runs only when the Try succeeded.
    ''' </summary>
    Friend Sub HandleException(ByVal Message As String, ByVal TargetException As Exception)
        Throw New Exception(Message, TargetException)
    End Sub
    '------

    '--
    Public Sub SetEmptyPropertiesToDefaultValues(ByRef TargetObject As Object, TargetNewObject As Object)
        ' Lists the public instance properties of TargetObject's runtime type and reads the same
        ' PropertyInfo from TargetNewObject, so both should be of that type. Only properties
        ' reading as Nothing are filled, meaning reference types and empty Nullable values, never
        ' plain value types such as Integer. The first failure, such as an indexed or read-only
        ' property, ends the loop with earlier properties already copied and shows a message box
        ' instead of throwing.
        Try
            For Each pi As PropertyInfo In TargetObject.GetType().GetProperties(BindingFlags.Instance Or BindingFlags.Public)
                If pi.GetValue(TargetObject, Nothing) Is Nothing Then
                    Dim ObjectDefaultValue As Object = pi.GetValue(TargetNewObject, Nothing)
                    pi.SetValue(TargetObject, ObjectDefaultValue, Nothing)
                End If
            Next
        Catch ex As Exception
            MsgBox("SetEmptyPropertiesToDefulatValues() " & ex.Message)
        End Try
    End Sub

    '--
    ' used to avoid loosing data (participant names or session names) that contain invalid path characters 
    Friend Function ScrubbedForUseAsPathValue(ByVal TargetValue As String) As String
        ' Drops *, ?, <, >, | and double quotes one character at a time but keeps \, / and :, so
        ' full paths survive: "C:\Data\Q?A.json" becomes "C:\Data\QA.json". An empty string
        ' returns empty, and names differing only in dropped characters, such as "A<1" and "A1",
        ' map to the same path.
        Dim ScreenCharacter As String = String.Empty
        Dim ScreenCharacterIndex As Integer = 0

        Dim ValidatedName As String = ""

        For ScreenCharacterIndex = 1 To TargetValue.Length
            ScreenCharacter = Mid(TargetValue, ScreenCharacterIndex, 1)
            If ScreenCharacter <> "*" AndAlso
                ScreenCharacter <> "?" AndAlso
                ScreenCharacter <> "<" AndAlso
                ScreenCharacter <> ">" AndAlso
                ScreenCharacter <> "|" AndAlso
                ScreenCharacter <> Chr(34) Then  ' Chr(34) = "
                ValidatedName &= ScreenCharacter
            End If

        Next ScreenCharacterIndex
        Return ValidatedName
    End Function

    '--
    Friend Sub UploadFileToCloudDataStore(FileName As String, DataStoreFolderNameRelativeToRoot As String)
        Try
            ' Same upload with an empty metadata collection; a failure comes back wrapped by both
            ' overloads.
            UploadFileToCloudDataStore(FileName, DataStoreFolderNameRelativeToRoot, New Specialized.NameValueCollection)
        Catch ex As Exception
            HandleException("UploadFileToCloudDataStore()", ex)
        End Try
    End Sub

    '--
    Friend Sub UploadFileToCloudDataStore(FileName As String, DataStoreFolderNameRelativeToRoot As String, MetaDataNameValueCollection As Specialized.NameValueCollection)
        Try
            ' The blob folder is relative path, delimiter, folder and a trailing delimiter: with
            ' relative path "v1" and folder "F" it is "v1/F/".
            Dim CloudFolderName As String = MyBlobManager.DefaultLocalPathRelativeToRoot & DataStorePathDelimiter & DataStoreFolderNameRelativeToRoot & DataStorePathDelimiter

            MyBlobManager.UploadFileToBlob(FileName, MetaDataNameValueCollection, CloudFolderName)
        Catch ex As Exception
            HandleException("UploadFileToCloudDataStore()", ex)
        End Try
    End Sub

    '--
    Friend Function DownloadFileFromCloudDataStore(FileName As String) As String
        ' The local file location comes back only through the LocalFileFullPathName metadata
        ' entry; a Nothing collection or a missing entry throws, so on success the result is that
        ' entry's value.
        Dim TargetLocalFileFullPathName As String = String.Empty
        Try

            Dim MyMetaDataNameValueCollection As New Specialized.NameValueCollection

            MyMetaDataNameValueCollection = MyBlobManager.DownloadFileFromBlob(FileName)
            If MyMetaDataNameValueCollection Is Nothing Then
                Throw New Exception("MyMetaDataNameValueCollection is Nothing!")
            End If

            If MyMetaDataNameValueCollection("LocalFileFullPathName") IsNot Nothing Then
                TargetLocalFileFullPathName = MyMetaDataNameValueCollection("LocalFileFullPathName")
            Else
                Throw New Exception("MyMetaDataNameValueCollection(LocalFileFullPathName) does not exist!")
            End If

        Catch ex As Exception
            HandleException("DownloadFileFromCloudDataStore(FileName)", ex)
        End Try

        Return TargetLocalFileFullPathName
    End Function

    Friend Function DownloadFileFromCloudDataStore(FileName As String, PathRelativeToRoot As String) As String
        Dim TargetLocalFileFullPathName As String = String.Empty
        Dim TraceText As String = String.Empty
        Try
            Dim MyMetaDataNameValueCollection As New Specialized.NameValueCollection
            Dim MethodName As String = MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name

            ' Same as the single-argument overload but with the blob looked up under
            ' PathRelativeToRoot; the wrapped error names both arguments.
            MyMetaDataNameValueCollection = MyBlobManager.DownloadFileFromBlob(FileName, PathRelativeToRoot)
            If MyMetaDataNameValueCollection Is Nothing Then
                Throw New Exception("MyMetaDataNameValueCollection is Nothing!")
            End If

            If MyMetaDataNameValueCollection("LocalFileFullPathName") IsNot Nothing Then
                TargetLocalFileFullPathName = MyMetaDataNameValueCollection("LocalFileFullPathName")
            Else
                TargetLocalFileFullPathName = MyMetaDataNameValueCollection("MyMetaDataNameValueCollection(LocalFileFullPathName) does not exist!")
                Throw New Exception("MyMetaDataNameValueCollection(LocalFileFullPathName) does not exist!")
            End If


        Catch ex As Exception
            HandleException("DownloadFileFromCloudDataStore(" & FileName & ", " & PathRelativeToRoot & ")", ex)
        End Try

        Return TargetLocalFileFullPathName
    End Function

    '--
    Friend Function GetMetaDataFromCloudDataStore(BlobFileName As String) As Specialized.NameValueCollection
        ' The fresh collection is replaced by whatever GetBlobMetadata returns; on failure
        ' HandleException throws, so it is never returned as a fallback.
        GetMetaDataFromCloudDataStore = New Specialized.NameValueCollection
        Try
            GetMetaDataFromCloudDataStore = MyBlobManager.GetBlobMetadata(BlobFileName)
        Catch ex As Exception
            HandleException("GetMetaDataFromCloudDataStore()", ex)
        End Try
    End Function

    '--
    Friend Function GetMetaDataFromCloudDataStore(BlobFileName As String, BlobPathRelativeToRoot As String) As Specialized.NameValueCollection
        GetMetaDataFromCloudDataStore = New Specialized.NameValueCollection
        Try
            GetMetaDataFromCloudDataStore = MyBlobManager.GetBlobMetadata(BlobFileName, BlobPathRelativeToRoot)
        Catch ex As Exception
            HandleException("GetMetaDataFromCloudDataStore()", ex)
        End Try
    End Function

    '--
    Friend Sub UploadFolderToCloudDataStore(DataStoreFolderNameRelativeToRoot As String)
        Try

            ' One empty metadata collection is shared by every upload in this folder walk.
            Dim MyMetaDataNameValueCollection As New Specialized.NameValueCollection
            Dim TargetFolderPath As String = String.Empty
            Dim TargetSubFolderPath As String = String.Empty
            ' The local source folder is cache root, relative path and folder joined with "/",
            ' e.g. "C:\Cache", "v1" and "F" give "C:\Cache/v1/F".
            TargetFolderPath = Me.MyBlobManager.DefaultLocalRootFolder & Me.DataStorePathDelimiter & Me.MyBlobManager.DefaultLocalPathRelativeToRoot & DataStorePathDelimiter & DataStoreFolderNameRelativeToRoot

            ' The first pass uploads only the files directly in the folder, passing each file's
            ' bare name together with the cloud folder it belongs under.
            For Each SessionFile As System.IO.FileInfo In My.Computer.FileSystem.GetDirectoryInfo(My.Computer.FileSystem.GetDirectoryInfo(TargetFolderPath).FullName).EnumerateFiles
                Dim CloudFolderName As String = MyBlobManager.DefaultLocalPathRelativeToRoot & Me.DataStorePathDelimiter & DataStoreFolderNameRelativeToRoot & Me.DataStorePathDelimiter
                MyBlobManager.UploadFileToBlob(SessionFile.Name, MyMetaDataNameValueCollection, CloudFolderName)
            Next

            ' The second pass visits every subfolder at any depth and uploads the files directly
            ' inside it, so each file is uploaded once and empty folders produce no blobs.
            For Each SessionSubFolder As System.IO.DirectoryInfo In My.Computer.FileSystem.GetDirectoryInfo(TargetFolderPath).EnumerateDirectories("*", IO.SearchOption.AllDirectories)
                For Each SessionSubFolderFile As System.IO.FileInfo In My.Computer.FileSystem.GetDirectoryInfo(SessionSubFolder.FullName).EnumerateFiles
                    ' The subfolder part is what follows the local folder path's length in
                    ' FullName, with backslashes trimmed: FullName "C:\Cache\v1\F\A" minus the 13
                    ' characters of "C:\Cache/v1/F" gives "\A", trimmed to "A", so its files go to
                    ' "v1/F/A/".
                    TargetSubFolderPath = SessionSubFolder.FullName.Substring(TargetFolderPath.Length)
                    TargetSubFolderPath = TargetSubFolderPath.Trim("\".ToCharArray)
                    Dim CloudSubFolderName As String = MyBlobManager.DefaultLocalPathRelativeToRoot & Me.DataStorePathDelimiter & DataStoreFolderNameRelativeToRoot & Me.DataStorePathDelimiter & TargetSubFolderPath & Me.DataStorePathDelimiter
                    MyBlobManager.UploadFileToBlob(SessionSubFolderFile.Name, MyMetaDataNameValueCollection, CloudSubFolderName)
                Next
            Next

        Catch ex As Exception
            HandleException("UploadFolderToCloudDataStore()", ex)
        End Try
    End Sub

    '--
    ' Returns the location of the downloaded folder in the local cloud data cache
    Friend Function DownloadFolderFromCloudDataStore(DataStoreSessionFolderName As String, LocalDestinationFolder As String) As String

        Dim ReturnText As String = ""

        Try

            ' Returns the path string that DownloadFolderFromBlob reports; both catch branches
            ' wrap and rethrow the same way.
            ReturnText = MyBlobManager.DownloadFolderFromBlob(DataStoreSessionFolderName, LocalDestinationFolder)
        Catch ex As Threading.ThreadAbortException
            HandleException("DownloadFolderFromCloudDataStore()", ex)
        Catch ex As Exception
            HandleException("DownloadFolderFromCloudDataStore()", ex)
        End Try

        Return ReturnText
    End Function

    '--
    Friend Sub DeleteFolderInCloudDataStore(DataStoreFolderNameRelativeToRoot As String)
        Try
            ' The folder name is passed as given, without the relative-path prefix that the upload
            ' helpers add.
            MyBlobManager.DeleteFolderFromBlob(DataStoreFolderNameRelativeToRoot)
        Catch ex As Exception
            HandleException("DeleteFolderInCloudDataStore()", ex)
        End Try
    End Sub

    '--
    Friend Sub RenameFolderInCloudDataStore(DataStoreFolderSourceNameRelativeToRoot As String, DataStoreFolderDestinationNameRelativeToRoot As String)
    End Sub

    Public Sub SerializeDataToLocation(Of T)(data As T, location As String, fileName As String)
        ' location and fileName are joined with no separator, so location must end in one; the
        ' JSON text overwrites any existing file, and errors propagate without HandleException
        ' wrapping.
        Using sw = New StreamWriter(ScrubbedForUseAsPathValue(location & fileName), False)
            sw.Write(Newtonsoft.Json.JsonConvert.SerializeObject(data))
        End Using
    End Sub

    Public Function DeSerializeDataFromLocation(Of T)(location As String, fileName As String) As T
        ' Reads the whole file and deserializes it as T; a missing file throws from the
        ' StreamReader, which IsDataAvailable can check for first.
        Using sr = New StreamReader(ScrubbedForUseAsPathValue(location & fileName))
            Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of T)(sr.ReadToEnd)
        End Using
    End Function

    Public Function IsDataAvailable(location As String, fileName As String) As Boolean
        ' Like the serialize methods, the path is passed through
        ' ScrubbedForUseAsPathValue. File.Exists returns False rather than throwing on an
        ' invalid or missing path.
        Return File.Exists(ScrubbedForUseAsPathValue(location & fileName))
    End Function

    Public Sub RemoveData(location As String, fileName As String)
        ' Path scrubbed as in the serialize methods. File.Delete does nothing if the file is absent,
        ' but throws if the folder does not exist.
        File.Delete(ScrubbedForUseAsPathValue(location & fileName))
    End Sub

    Private Sub CommonConstructor(TargetDataStoreLocation As DataStoreLocationEnumeration, TargetDataStoreVersion As String, TargetLocalCacheRootPath As String)
        ' Location and version are set before SpecificConstructor runs, and the cloud managers are
        ' built only after it returns, so the derived class sees the final version and can still
        ' supply the values the managers need.
        Try
            _DataStoreLocation = TargetDataStoreLocation

            ' Goes through the property so _LocalPathRelativeToRoot follows the new version before
            ' the BlobManager receives it.
            DataStoreVersionProperty = TargetDataStoreVersion
            _LocalCacheRootPath = TargetLocalCacheRootPath 'Basic for a win forms app

            ' Virtual call into the derived class, made while the derived object's own fields are
            ' still uninitialized.
            SpecificConstructor()

            ' A cloud store reaches its blobs and media through these managers, set up with the
            ' container, cache root and media account that SpecificConstructor has just chosen.
            If _DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
                _MyBlobManager = New BlobManager(StorageAccountName, StorageAccountKey) With {
                    .DefaultAzureRootContainer = AzureRootContainer,
                    .DefaultLocalRootFolder = _LocalCacheRootPath,
                    .DefaultLocalPathRelativeToRoot = _LocalPathRelativeToRoot}
                _MyMediaManager = New MediaManager(MediaServicesAccountName, MediaServicesAccountKey)
            End If
        Catch ex As Exception
            HandleException("Unable to create new data store: location=" & CInt(TargetDataStoreLocation) & ", version=" & TargetDataStoreVersion & ", cache=" & TargetLocalCacheRootPath & ".", ex)
        End Try
    End Sub

    Friend MustOverride Sub SpecificConstructor()

End Class

''' <summary>
''' Implementations read and write sessions, their participants and poll responses, each addressed
''' by subscription key and app ID and, below the session list, by session key; most members also
''' take a session state.
''' </summary>
Public Interface IRepository

    Function GetSession(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetSessionType As Session.SessionTypeEnumeration, ByVal State As Session.SessionState) As Session
    Function GetParticipant(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetParticipantKey As String, ByVal State As Session.SessionState) As Participant
    ''' <summary>
    ''' IsSessionAvailable, GetSessions and GetParticipants default State to Active; the other
    ''' members that take a state require it.
    ''' </summary>
    Function IsSessionAvailable(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetSessionType As Session.SessionTypeEnumeration, Optional ByVal State As Session.SessionState = Session.SessionState.Active) As Boolean
    Function GetSessions(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionType As Session.SessionTypeEnumeration, Optional ByVal State As Session.SessionState = Session.SessionState.Active) As List(Of Session)
    Function GetSessionList(TargetSubscriptionKey As String, TargetAppID As String, TargetSessionType As Session.SessionTypeEnumeration, State As Session.SessionState) As List(Of String)
    Function GetParticipants(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, Optional ByVal State As Session.SessionState = Session.SessionState.Active) As List(Of Participant)
    Function GetPollResponses(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetPollOrdinal As Integer, ByVal State As Session.SessionState) As List(Of Response)
    Sub SaveSession(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetSession As Session, ByVal TargetLastModifiedDate As Date, ByVal State As Session.SessionState)
    ''' <summary>
    ''' App ID is an Integer in the participant and response saves and deletes and in the rename,
    ''' name change, result update and move members, but a String in the getters, SaveSession and
    ''' UpdateSessionState.
    ''' </summary>
    Sub SaveParticipant(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As Integer, ByVal TargetSessionKey As String, ByVal TargetParticipant As Participant)
    Sub SaveParticipants(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As Integer, ByVal TargetSessionKey As String, ByVal CurrentParticipants As IEnumerable(Of Participant), ByVal TargetParticipants As IEnumerable(Of Participant))
    Sub SaveResponse(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As Integer, ByVal TargetSessionKey As String, ByVal TargetPollID As Integer, ByVal TargetResponse As Response, ByVal State As Session.SessionState)
    Sub SaveResponses(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As Integer, ByVal TargetSessionKey As String, ByVal TargetPollID As Integer, ByVal TargetResponses As IEnumerable(Of Response), ByVal State As Session.SessionState)
    Sub DeleteParticipant(ByVal targetSubscriptionKey As String, ByVal targetAppID As Integer, ByVal targetSessionKey As String, ByVal participantKey As String, ByVal state As Session.SessionState)
    Sub DeleteAllParticipants(ByVal targetSubscriptionKey As String, ByVal targetAppID As Integer, ByVal targetSessionKey As String, ByVal state As Session.SessionState)
    Sub DeleteResponse(ByVal targetSubscriptionKey As String, ByVal targetAppID As Integer, ByVal targetSessionKey As String, ByVal targetResponse As Response, ByVal state As Session.SessionState)
    Sub DeleteResponses(ByVal targetSubscriptionKey As String, ByVal targetAppID As Integer, ByVal targetSessionKey As String, participantKey As String, ByVal state As Session.SessionState)
    Sub UpdateSessionState(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetSessionType As Session.SessionTypeEnumeration, ByVal CurrentState As Session.SessionState, ByVal TargetState As Session.SessionState)
    Sub RenameSession(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As Integer, ByVal TargetSessionType As Session.SessionTypeEnumeration, ByVal SourceSessionKey As String, ByVal DestinationSessionKey As String, ByVal State As Session.SessionState)
    Sub ChangeSessionName(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As Integer, ByVal TargetSessionType As Session.SessionTypeEnumeration, ByVal SourceSessionKey As String, ByVal SessionName As String)
    Sub UpdatePolledQuestionResult(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As Integer, ByVal TargetSessionType As Session.SessionTypeEnumeration, ByVal SourceSessionKey As String, ByVal TargetSlideOrdinal As Integer, ByVal ResultText As String)
    ''' <summary>
    ''' The one write member that returns a Boolean outcome; the other write members are Subs.
    ''' </summary>
    Function MoveCapturedResponsesToSpecificPoll(TargetSubscriptionKey As String, TargetAppID As Integer, TargetSessionKey As String, TargetPollID As Integer) As Boolean
End Interface
