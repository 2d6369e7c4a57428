Option Explicit On
Option Compare Binary

Imports ProxyAwareComponents

Imports AzureBlobLibrary
Imports AzureMediaServicesLibrary
Imports LoggingLibrary

Imports PollModels
Imports OutcomesModels

Imports System.IO
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

Public Class ReportsDataStore
    Inherits GenericDataStore

    ''' <summary>
    ''' Name pieces for cache paths and blob names. All five report kinds in this class go under the
    ''' Rpt folder. The Dsh folder is reached only through the dashboards folder helper.
    ''' </summary>
    Private DataStoreSubscriptionFileNamePrefix As String = "Subscription"
    Private DataStoreReportSubFolderName As String = "Rpt"
    Private DataStoreDashboardSubFolderName As String = "Dsh"
    Private DataStoreReportFileNamePrefix As String = "Report"
    Private DataStoreDashboradFileNamePrefix As String = "Report"
    ''' <summary>
    ''' Sentinel written in place of a missing or empty metadata value. ReportHeaderFromMetaData
    ''' turns it back into an empty string, so a genuine value spelled #Nothing# also comes back
    ''' empty.
    ''' </summary>
    Private MetaDataWhenValueIsNothing As String = "#Nothing#"

    ''' <summary>
    ''' Simple Constructur that uses the same path account for dataStore Location and Cache Root Location
    ''' </summary>
    ''' <remarks>
    ''' All abstractions should use this constructer.
    ''' You should only used it along through AbstracatDataStoreFactor.
    ''' </remarks>

    Public Sub New()
        ' Constructors pass their arguments straight to GenericDataStore and do no setup of their
        ' own here.
        MyBase.New()
    End Sub


    ''' <summary>
    ''' Simple Constructur that uses the same path account for dataStore Location and Cache Root Location
    ''' </summary>
    ''' <remarks>
    ''' All abstractions should use this constructer.
    ''' You should only used it along through AbstracatDataStoreFactor.
    ''' </remarks>
    Public Sub New(ByVal TargetStorageAccountName As String, ByVal TargetStorageAccountKey As String)
        MyBase.New(TargetStorageAccountName, TargetStorageAccountKey)
    End Sub


    ''' <summary>
    ''' Full args Constructur
    ''' </summary>
    ''' <remarks>
    ''' All abstractions should use this constructer.
    ''' You should only used it along through AbstracatDataStoreFactor.
    ''' </remarks>
    Public Sub New(ByVal TargetStorageAccountName As String, ByVal TargetStorageAccountKey As String, ByVal TargetDataStoreLocation As GenericDataStore.DataStoreLocationEnumeration,
                   ByVal TargetDataStoreVersion As String)
        MyBase.New(TargetStorageAccountName, TargetStorageAccountKey, TargetDataStoreLocation, TargetDataStoreVersion)
    End Sub

    ''' <summary>
    ''' Full args Constructur
    ''' </summary>
    ''' <remarks>
    ''' All abstractions should use this constructer.
    ''' You should only used it along through AbstracatDataStoreFactor.
    ''' </remarks>
    Public Sub New(ByVal TargetStorageAccountName As String, ByVal TargetStorageAccountKey As String, ByVal TargetDataStoreLocation As GenericDataStore.DataStoreLocationEnumeration,
                   ByVal TargetDataStoreVersion As String, ByVal TargetLocalCacheRootPath As String)
        MyBase.New(TargetStorageAccountName, TargetStorageAccountKey, TargetDataStoreLocation, TargetDataStoreVersion, TargetLocalCacheRootPath)
    End Sub


    ''' <summary>
    ''' Specific constructor version tasks
    ''' </summary>
    Friend Overrides Sub SpecificConstructor()
        ' For version v1, both the blob container and the local cache subfolder are named reports.
        ' Any other version string keeps the values GenericDataStore set. With Option Compare
        ' Binary the match is case-sensitive, so V1 falls into Case Else.
        Try
            Select Case DataStoreVersion
                Case "v1"
                    AzureRootContainer = "reports"
                    LocalCacheRootPathCallerSpecificSubFolder = "reports"

                Case Else
                    ' Nothing is needed here...  Already set in base class
            End Select
        Catch ex As Exception
            ' Failures go to the inherited HandleException, with the method name as context.
            HandleException("ReportsDataStore.SpecificConstructor()", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Return a String safe for use as a MetaDataValue
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <returns></returns>
    ''' <remarks>The value cannot be a null string</remarks>
    Private Function ToMetaDataValue(ByVal Value As Object) As String
        ' Starts at the sentinel, so both Nothing and a value whose text is empty become
        ' #Nothing#. For example, Nothing gives #Nothing#, an empty string gives #Nothing#, the
        ' integer 5 gives 5, and an enum value gives its member name, such as PDF.
        Dim Results = MetaDataWhenValueIsNothing

        Try
            ' AndAlso short-circuits, so ToString is never called on Nothing.
            If Not (Value Is Nothing) AndAlso Value.ToString <> "" Then Results = Value.ToString
        Catch ex As Exception
            ' Any ToString failure is rethrown with the original kept as InnerException.
            Throw New System.Exception("Problem meta data value from [" & Value & "]. [ToMetaDataValue()] ", ex)
        End Try

        Return Results
    End Function

#Region "DataStore Path construction"

    Private Function ReportsDataStore_RootFolderName() As String

        Dim Results As String = ""

        Try

            ' Full local folder: cache root, delimiter, then the path relative to root. For
            ' example, C:\Cache with a backslash delimiter and reports gives C:\Cache\reports.
            ' Every local read and write in this class puts its report subfolder after this value.
            Results = LocalCacheRootPath & DataStorePathDelimiter & LocalPathRelativeToRoot

        Catch ex As Exception
            HandleException("ReportsDataStore_RootFolderName()", ex)
        End Try

        ' If HandleException returns after a failure, callers receive an empty string and build
        ' their paths from it.
        Return Results

    End Function

    ''' <summary>
    ''' Return the file path to the folder that holds the test runs for a specified
    ''' Subscription + App combination - relative to root
    ''' </summary>
    ''' <param name="TargetSubscriptionKey"></param>
    ''' <param name="TargetAppID"></param>
    ''' <returns></returns>
    Private Function ReportsDataStore_SubscriptionAppFolderNameRelativeToRoot(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String) As String

        Dim Results As String = ""

        Try

           ' Relative only; callers add the root. For example, subscription key S1 and app A7 give
           ' the subscription folder prefix followed by S1, the delimiter, then the app folder
           ' prefix followed by A7.
           Results = DataStoreSubscriptionFolderNamePrefix & TargetSubscriptionKey & DataStorePathDelimiter &
                     DataStoreAppFolderNamePrefix & TargetAppID


        Catch ex As Exception
            HandleException("ReportsDataStore_SubscriptionAppFolderNameRelativeToRoot()", ex)
        End Try

        Return Results

    End Function

    Private Function ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String) As String

        Dim Results As String = ""

        Try

            ' Appends Rpt, so every report kind for one subscription and app shares a single
            ' folder. The kinds are told apart only by file name.
            Results = ReportsDataStore_SubscriptionAppFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID) & DataStorePathDelimiter & DataStoreReportSubFolderName


        Catch ex As Exception
            HandleException("ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot()", ex)
        End Try

        Return Results

    End Function

    Private Function ReportsDataStore_SubscriptionAppDashboardsFolderNameRelativeToRoot(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String) As String

        Dim Results As String = ""

        Try

            ' Same layout as the reports folder, but ending in Dsh.
            Results = ReportsDataStore_SubscriptionAppFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID) & DataStorePathDelimiter & DataStoreDashboardSubFolderName


        Catch ex As Exception
            HandleException("ReportsDataStore_SubscriptionAppDashboardsFolderNameRelativeToRoot()", ex)
        End Try

        Return Results

    End Function

    ''' <summary>
    ''' Return a File Name for the target report
    ''' </summary>
    ''' <param name="TargetReport">The target Report</param>
    ''' <returns></returns>
    Private Function ReportToDataStoreFileName(ByVal TargetReport As Object) As String
        Dim Results As String = ""

        Try
            ' TargetReport is typed Object, so ReportKey is looked up at run time. Any report type
            ' with a ReportKey member works; one without it raises an error that reaches
            ' HandleException. For example, key K42 gives ReportK42, a dot, then
            ' DataStoreFileExtension.
            Results = DataStoreReportFileNamePrefix & TargetReport.ReportKey & "." & DataStoreFileExtension
        Catch ex As Exception
            HandleException("ReportToDataStoreFileName()", ex)
        End Try

        Return Results
    End Function

    ''' <summary>
    ''' Return a File Name for the target Report Key
    ''' </summary>
    ''' <param name="TargetReportKey">The target Report Key</param>
    ''' <returns></returns>
    Private Function ReportKeyToDataStoreFileName(ByVal TargetReportKey As String) As String
        Dim Results As String = ""

        Try
            ' Must produce the same name as ReportToDataStoreFileName: writes name the file from
            ' the report object, while reads look it up by this key string.
            Results = DataStoreReportFileNamePrefix & TargetReportKey & "." & DataStoreFileExtension
        Catch ex As Exception
            HandleException("ReportKeyToDataStoreFileName()", ex)
        End Try

        Return Results
    End Function

#End Region

#Region "Report Headers"

    ''' <summary>
    ''' Builds one ReportHeader per blob in the subscription and app report folder, using each
    ''' blob's stored metadata. It queries MyBlobManager whatever DataStoreLocation is set to.
    ''' </summary>
    Public Function GetReportHeadersFromDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String) As BindingList(Of OutcomesModels.ReportHeader)

        Dim Results As New BindingList(Of OutcomesModels.ReportHeader)
        Dim Headers As BindingList(Of BlobHeader)
        Dim ReportHeaders As BindingList(Of OutcomesModels.ReportHeader)

        Dim FolderName As String
        Dim NameValueColl As System.Collections.Specialized.NameValueCollection
        Dim Report As OutcomesModels.ReportHeader

        Try

            ' Initialize...
            ReportHeaders = New BindingList(Of OutcomesModels.ReportHeader)
            FolderName = String.Empty

            ' Get the path to the Reports folder (relative to the root)
            FolderName = LocalPathRelativeToRoot & "\" &
                ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID)

            ' Get the blobs from the cloud data store...
            Headers = MyBlobManager.GetBlobHeaders(MyBlobManager.DefaultAzureRootContainer, FolderName)

            For Each Header As BlobHeader In Headers

                ' One metadata request per blob, so the number of calls grows with the number of
                ' stored reports.
                NameValueColl = GetMetaDataFromCloudDataStore(Header.BlobFileName, Header.BlobPathRelativeToRoot)

                ' Header fields come only from metadata written at upload time by
                ' ReportHeaderToMetaData. The report files themselves are never opened here.
                Report = ReportHeaderFromMetaData(NameValueColl)
                ' Overwrites any ReportURL held in metadata with the blob's absolute URI, so the
                ' returned URL always points at the blob that was listed.
                Report.ReportURL = MyBlobManager.GetBlobUri(Header.BlobFileName, Header.BlobPathRelativeToRoot).AbsoluteUri

                ReportHeaders.Add(Report)

            Next


            ' The list is handed over only after the loop completes. If any blob fails and
            ' HandleException returns, the caller gets the initial empty list, not a partial one.
            Results = ReportHeaders

        Catch ex As Exception
            HandleException("GetReportHeadersFromDataStore()", ex)
        End Try

        Return Results

    End Function

#End Region

#Region "Participant Response Summary Report"

    ''' <summary>
    ''' Saves the report to the local cache and, in Cloud mode, also uploads it with header
    ''' metadata. The file name comes from TargetReport.ReportKey, while
    ''' DeserializeParticipantResponseSummaryReportFromDataStore looks files up by TargetReportKey,
    ''' so the two must match for a round trip.
    ''' </summary>
    Public Sub SerializeParticipantResponseSummaryReportToDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String,
                                        ByVal TargetReportKey As String, ByVal TargetReport As OutcomesModels.ParticipantResponseSummaryReport)

        Try

            ' The local write runs first, so the file is on disk before the upload step below.
            SerializeParticipantResponseSummaryReportToLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetReportKey, TargetReport)

            ' In local mode, the cache file is the only stored copy.
            If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
                ' The metadata sent here is what GetReportHeadersFromDataStore later reads back
                ' into ReportHeader objects.
                UploadFileToCloudDataStore(ReportToDataStoreFileName(TargetReport),
                                                       ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID),
                                           ReportHeaderToMetaData(TargetReport.ToReportHeader()))
            End If


        Catch ex As Exception
            ' Catches failures from either step, including the wrapped exception thrown by the
            ' file writer.
            HandleException("SerializeParticipantResponseSummaryReportToDataStore()", ex)
        End Try

    End Sub

    ''' <summary>
    ''' In Cloud mode, refreshes the local cache from the blob first. In every mode, the report is
    ''' then read from the local cache file.
    ''' </summary>
    Public Function DeserializeParticipantResponseSummaryReportFromDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                                                   ByVal TargetReportKey As String) As OutcomesModels.ParticipantResponseSummaryReport
        Dim Results As OutcomesModels.ParticipantResponseSummaryReport = Nothing
        Dim AzureCacheFolderName As String

        ' Outside Cloud mode no download happens, so the cache file must already exist from an
        ' earlier save.
        If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then

            Try
                ' A relative folder: LocalPathRelativeToRoot plus the Rpt subfolder. This is the
                ' same tail the local read appends after the cache root.
                AzureCacheFolderName = LocalPathRelativeToRoot & "\" &
                        ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID)

                DownloadFileFromCloudDataStore(ReportKeyToDataStoreFileName(TargetReportKey), AzureCacheFolderName)

            Catch ex As Exception
                ' The download has its own handler, so the local read below is still attempted
                ' after a failed download. If HandleException returns, an older cached copy can
                ' still be returned.
                HandleException("DeserializeParticipantResponseSummaryReportFromDataStore()-->DownloadFileFromCloudDataStore(" & ReportKeyToDataStoreFileName(TargetReportKey) & ")", ex)
            End Try

        End If

        Try
            ' Receives Nothing when no cache file exists for the key.
            Results = DeserializeParticipantResponseSummaryReportFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetReportKey)
        Catch ex As Exception
            HandleException("DeserializeParticipantResponseSummaryReportFromDataStore()-->DeserializeParticipantResponseSummaryReportFromLocalDataStore()", ex)
        End Try

        Return Results

    End Function


    ''' <summary>
    ''' Builds the full folder path, creates the folder on first use, then writes the report file
    ''' into it.
    ''' </summary>
    Private Sub SerializeParticipantResponseSummaryReportToLocalDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String,
                                          ByVal TargetReportKey As String, ByVal TargetReport As OutcomesModels.ParticipantResponseSummaryReport)
        ' This local variable shadows the inherited DataStoreLocation member inside this method,
        ' so here the name holds a path string, not the storage mode.
        Dim DataStoreLocation As String
        Dim DataStoreFile As String

        Try

            DataStoreLocation = ReportsDataStore_RootFolderName() & DataStorePathDelimiter
            DataStoreLocation = DataStoreLocation &
                ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID)

            ' CreateDirectory also creates any missing parent folders. Without this step,
            ' File.Create would fail with DirectoryNotFoundException for the first report of a new
            ' subscription and app.
            If Not My.Computer.FileSystem.DirectoryExists(DataStoreLocation) Then My.Computer.FileSystem.CreateDirectory(DataStoreLocation)
            ' The file name is taken from the report's own key.
            DataStoreFile = DataStoreLocation & DataStorePathDelimiter & ReportKeyToDataStoreFileName(TargetReport.ReportKey)

            SerializeParticipantResponseSummaryReportToFile(TargetReport, DataStoreFile)

        Catch ex As Exception
            HandleException("SerializeParticipantResponseSummaryReportToLocalDataStore()", ex)
        End Try

    End Sub
    ''' <summary>
    ''' Results starts as an empty report, but the file reader returns Nothing for a missing file,
    ''' so callers then see Nothing. The empty instance survives only when an exception reaches
    ''' HandleException and it returns.
    ''' </summary>
    Private Function DeserializeParticipantResponseSummaryReportFromLocalDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                                                        ByVal TargetReportKey As String) As OutcomesModels.ParticipantResponseSummaryReport
        Dim Results As New OutcomesModels.ParticipantResponseSummaryReport
        Dim DataStoreFile As String


        Try

            ' Same path as the write: cache root, delimiter, Rpt folder path, delimiter, file
            ' name.
            DataStoreFile = ReportsDataStore_RootFolderName() & DataStorePathDelimiter &
                ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID) & DataStorePathDelimiter &
                ReportKeyToDataStoreFileName(TargetReportKey)

            Results = DeserializeParticipantResponseSummaryReportFromFile(DataStoreFile)

        Catch ex As Exception
            HandleException("DeserializeParticipantResponseSummaryReportFromLocalDataStore()", ex)
        End Try

        Return Results

    End Function

    ''' <summary>
    ''' Writes the whole object graph with BinaryFormatter. File.Create truncates an existing file,
    ''' so saving the same key again replaces the earlier report.
    ''' </summary>
    Private Sub SerializeParticipantResponseSummaryReportToFile(ByVal TargetReport As OutcomesModels.ParticipantResponseSummaryReport, ByVal TargetFilePath As String)

        Dim ReportStream As Stream
        Dim BinaryFormatter As BinaryFormatter


        Try

            ReportStream = IO.File.Create(ScrubbedForUseAsPathValue(TargetFilePath))
            Using ReportStream
                BinaryFormatter = New BinaryFormatter
                ' Every object reachable from the report must be serializable, or Serialize throws
                ' and the handler below wraps the error.
                BinaryFormatter.Serialize(ReportStream, TargetReport)
                ReportStream.Close()
            End Using

        Catch ex As Exception
            ' The original error is kept as InnerException. The calling method passes this to
            ' HandleException.
            Throw New Exception("Unable to store Report. [SerializeParticipantResponseSummaryReportToFile()] ", ex)
        End Try

    End Sub
    ''' <summary>
    ''' A missing file yields Nothing instead of an exception.
    ''' </summary>
    Private Function DeserializeParticipantResponseSummaryReportFromFile(ByVal TargetFileName As String) As OutcomesModels.ParticipantResponseSummaryReport

        Dim Results As OutcomesModels.ParticipantResponseSummaryReport = Nothing
        Dim ReportStream As Stream
        Dim BinaryFormatter As BinaryFormatter


        Try
            If IO.File.Exists(TargetFileName) Then

                ReportStream = IO.File.OpenRead(TargetFileName)
                Using ReportStream
                    BinaryFormatter = New BinaryFormatter
                    ' The binder is set before Deserialize, so every type named in the stream goes
                    ' through ReportSerializationBinder. A type outside its allowed set stops the
                    ' read with a SerializationException, which is wrapped below.
                    BinaryFormatter.Binder = New ReportSerializationBinder
                    ' All report kinds share one folder and one naming rule. Reading another
                    ' kind's file under this key therefore makes CType throw InvalidCastException.
                    Results = CType(BinaryFormatter.Deserialize(ReportStream), OutcomesModels.ParticipantResponseSummaryReport)
                    ReportStream.Close()
                End Using

            End If

        Catch ex As Exception
            Throw New Exception("Unable to retrieve Report. [DeserializeParticipantResponseSummaryReportFromFile()] ", ex)
        End Try

        Return Results

    End Function

#End Region

#Region "Responses Per Answer Report"

    ''' <summary>
    ''' Same save flow as the participant summary region: local file first, then an upload with
    ''' header metadata in Cloud mode. The file name again comes from TargetReport.ReportKey.
    ''' </summary>
    Public Sub SerializeResponsesPerAnswerReportToDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                        ByVal TargetReportKey As String, ByVal TargetReport As OutcomesModels.ResponsesPerAnswerReport)

        Try

            SerializeResponsesPerAnswerReportToLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetReportKey, TargetReport)

            ' Upload only in Cloud mode; in other modes the local file written above is the only
            ' copy.
            If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
                UploadFileToCloudDataStore(ReportToDataStoreFileName(TargetReport),
                                                       ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID),
                                           ReportHeaderToMetaData(TargetReport.ToReportHeader()))
            End If


        Catch ex As Exception
            HandleException("SerializeResponsesPerAnswerReportToDataStore()", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Same read flow as the participant summary region: download into the cache in Cloud mode,
    ''' then always read the local cache file.
    ''' </summary>
    Public Function DeserializeResponsesPerAnswerReportFromDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                                                   ByVal TargetReportKey As String) As OutcomesModels.ResponsesPerAnswerReport
        Dim Results As OutcomesModels.ResponsesPerAnswerReport = Nothing
        Dim AzureCacheFolderName As String

        If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then

            Try
                AzureCacheFolderName = LocalPathRelativeToRoot & "\" &
                        ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID)

                ' A download failure goes to its own handler, so the local read below still runs.
                DownloadFileFromCloudDataStore(ReportKeyToDataStoreFileName(TargetReportKey), AzureCacheFolderName)

            Catch ex As Exception
                HandleException("DeserializeResponsesPerAnswerReportFromDataStore()-->DownloadFileFromCloudDataStore(" & ReportKeyToDataStoreFileName(TargetReportKey) & ")", ex)
            End Try

        End If

        Try
            ' Nothing here means no cache file existed for TargetReportKey.
            Results = DeserializeResponsesPerAnswerReportFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetReportKey)
        Catch ex As Exception
            HandleException("DeserializeResponsesPerAnswerReportFromDataStore()-->DeserializeResponsesPerAnswerReportFromLocalDataStore()", ex)
        End Try

        Return Results

    End Function

    ''' <summary>
    ''' Writes a ResponsesPerAnswerReport under the shared Rpt folder, using the same file naming as
    ''' every other report kind.
    ''' </summary>
    Private Sub SerializeResponsesPerAnswerReportToLocalDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                          ByVal TargetReportKey As String, ByVal TargetReport As OutcomesModels.ResponsesPerAnswerReport)
        ' Shadows the inherited DataStoreLocation member with a path string inside this method.
        Dim DataStoreLocation As String
        Dim DataStoreFile As String

        Try

            DataStoreLocation = ReportsDataStore_RootFolderName() & DataStorePathDelimiter
            DataStoreLocation = DataStoreLocation &
                ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID)

            ' Creates the folder, including any missing parents, before the file is created.
            If Not My.Computer.FileSystem.DirectoryExists(DataStoreLocation) Then My.Computer.FileSystem.CreateDirectory(DataStoreLocation)
            DataStoreFile = DataStoreLocation & DataStorePathDelimiter & ReportKeyToDataStoreFileName(TargetReport.ReportKey)

            SerializeResponsesPerAnswerReportToFile(TargetReport, DataStoreFile)

        Catch ex As Exception
            HandleException("SerializeSessionComparisonReportToLocalDataStore()", ex)
        End Try

    End Sub
    ''' <summary>
    ''' Returns Nothing for a missing file. The empty report created at the start remains only if
    ''' HandleException returns after an exception.
    ''' </summary>
    Private Function DeserializeResponsesPerAnswerReportFromLocalDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                                                        ByVal TargetReportKey As String) As OutcomesModels.ResponsesPerAnswerReport
        Dim Results As New OutcomesModels.ResponsesPerAnswerReport
        Dim DataStoreFile As String


        Try

            DataStoreFile = ReportsDataStore_RootFolderName() & DataStorePathDelimiter &
                ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID) & DataStorePathDelimiter &
                ReportKeyToDataStoreFileName(TargetReportKey)

            Results = DeserializeResponsesPerAnswerReportFromFile(DataStoreFile)

        Catch ex As Exception
            HandleException("DeserializeSessionComparisonReportFromLocalDataStore()", ex)
        End Try

        Return Results

    End Function

    ''' <summary>
    ''' BinaryFormatter writer; an existing file with the same name is truncated and replaced.
    ''' </summary>
    Private Sub SerializeResponsesPerAnswerReportToFile(ByVal TargetReport As OutcomesModels.ResponsesPerAnswerReport, ByVal TargetFilePath As String)

        Dim ReportStream As Stream
        Dim BinaryFormatter As BinaryFormatter


        Try

            ReportStream = IO.File.Create(ScrubbedForUseAsPathValue(TargetFilePath))
            Using ReportStream
                BinaryFormatter = New BinaryFormatter
                BinaryFormatter.Serialize(ReportStream, TargetReport)
                ReportStream.Close()
            End Using

        Catch ex As Exception
            Throw New Exception("Unable to store Report. [SerializeResponsesPerAnswerReportToFile()] ", ex)
        End Try

    End Sub
    ''' <summary>
    ''' Returns Nothing when the file is absent.
    ''' </summary>
    Private Function DeserializeResponsesPerAnswerReportFromFile(ByVal TargetFileName As String) As OutcomesModels.ResponsesPerAnswerReport

        Dim Results As OutcomesModels.ResponsesPerAnswerReport = Nothing
        Dim ReportStream As Stream
        Dim BinaryFormatter As BinaryFormatter


        Try
            If IO.File.Exists(TargetFileName) Then

                ReportStream = IO.File.OpenRead(TargetFileName)
                Using ReportStream
                    BinaryFormatter = New BinaryFormatter
                    ' The binder limits which types the stream may name, as in the other report
                    ' readers.
                    BinaryFormatter.Binder = New ReportSerializationBinder
                    ' Fails with InvalidCastException if the key's file holds a different report
                    ' kind.
                    Results = CType(BinaryFormatter.Deserialize(ReportStream), OutcomesModels.ResponsesPerAnswerReport)
                    ReportStream.Close()
                End Using

            End If

        Catch ex As Exception
            Throw New Exception("Unable to retrieve Report. [DeserializeResponsesPerAnswerReportFromFile()] ", ex)
        End Try

        Return Results

    End Function


#End Region

#Region "Question Comparison Report"

    ''' <summary>
    ''' Save flow for QuestionComparisonReport: local write first, then an upload with header
    ''' metadata in Cloud mode.
    ''' </summary>
    Public Sub SerializeQuestionComparisonReportToDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                        ByVal TargetReportKey As String, ByVal TargetReport As OutcomesModels.QuestionComparisonReport)

        Try

            SerializeQuestionComparisonReportToLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetReportKey, TargetReport)

            If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
                UploadFileToCloudDataStore(ReportToDataStoreFileName(TargetReport),
                                                       ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID),
                                           ReportHeaderToMetaData(TargetReport.ToReportHeader()))
            End If


        Catch ex As Exception
            HandleException("SerializeQuestionComparisonReportToDataStore()", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Read flow for QuestionComparisonReport: cache refresh in Cloud mode, then a read from the
    ''' local file.
    ''' </summary>
    Public Function DeserializeQuestionComparisonReportFromDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                                                   ByVal TargetReportKey As String) As OutcomesModels.QuestionComparisonReport
        Dim Results As OutcomesModels.QuestionComparisonReport = Nothing
        Dim AzureCacheFolderName As String

        If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then

            Try
                AzureCacheFolderName = LocalPathRelativeToRoot & "\" &
                        ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID)

                ' Download errors are handled apart from the local read, so a cached copy can
                ' still be read.
                DownloadFileFromCloudDataStore(ReportKeyToDataStoreFileName(TargetReportKey), AzureCacheFolderName)

            Catch ex As Exception
                HandleException("DeserializeQuestionComparisonReportFromDataStore()-->DownloadFileFromCloudDataStore(" & ReportKeyToDataStoreFileName(TargetReportKey) & ")", ex)
            End Try

        End If

        Try
            Results = DeserializeQuestionComparisonReportFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetReportKey)
        Catch ex As Exception
            HandleException("DeserializeQuestionComparisonReportFromDataStore()-->DeserializeQuestionComparisonReportFromLocalDataStore()", ex)
        End Try

        Return Results

    End Function

    ''' <summary>
    ''' Local write for QuestionComparisonReport, into the shared Rpt folder.
    ''' </summary>
    Private Sub SerializeQuestionComparisonReportToLocalDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                          ByVal TargetReportKey As String, ByVal TargetReport As OutcomesModels.QuestionComparisonReport)
        ' A local path string that shadows the inherited DataStoreLocation member.
        Dim DataStoreLocation As String
        Dim DataStoreFile As String

        Try

            DataStoreLocation = ReportsDataStore_RootFolderName() & DataStorePathDelimiter
            DataStoreLocation = DataStoreLocation &
                ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID)

            If Not My.Computer.FileSystem.DirectoryExists(DataStoreLocation) Then My.Computer.FileSystem.CreateDirectory(DataStoreLocation)
            DataStoreFile = DataStoreLocation & DataStorePathDelimiter & ReportKeyToDataStoreFileName(TargetReport.ReportKey)

            SerializeQuestionComparisonReportToFile(TargetReport, DataStoreFile)

        Catch ex As Exception
            HandleException("SerializeQuestionComparisonReportToLocalDataStore()", ex)
        End Try

    End Sub
    ''' <summary>
    ''' Nothing is returned when the file is missing. The empty instance remains only after an
    ''' exception that HandleException lets pass.
    ''' </summary>
    Private Function DeserializeQuestionComparisonReportFromLocalDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                                                        ByVal TargetReportKey As String) As OutcomesModels.QuestionComparisonReport
        Dim Results As New OutcomesModels.QuestionComparisonReport
        Dim DataStoreFile As String


        Try

            DataStoreFile = ReportsDataStore_RootFolderName() & DataStorePathDelimiter &
                ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID) & DataStorePathDelimiter &
                ReportKeyToDataStoreFileName(TargetReportKey)

            Results = DeserializeQuestionComparisonReportFromFile(DataStoreFile)

        Catch ex As Exception
            HandleException("DeserializeQuestionComparisonReportFromLocalDataStore()", ex)
        End Try

        Return Results

    End Function

    ''' <summary>
    ''' Replaces any existing file of the same name, since File.Create truncates.
    ''' </summary>
    Private Sub SerializeQuestionComparisonReportToFile(ByVal TargetReport As OutcomesModels.QuestionComparisonReport, ByVal TargetFilePath As String)

        Dim ReportStream As Stream
        Dim BinaryFormatter As BinaryFormatter


        Try

            ReportStream = IO.File.Create(ScrubbedForUseAsPathValue(TargetFilePath))
            Using ReportStream
                BinaryFormatter = New BinaryFormatter
                BinaryFormatter.Serialize(ReportStream, TargetReport)
                ReportStream.Close()
            End Using

        Catch ex As Exception
            Throw New Exception("Unable to store Report. [SerializeQuestionComparisonReportToFile()] ", ex)
        End Try

    End Sub
    ''' <summary>
    ''' No file means a Nothing result, not an error.
    ''' </summary>
    Private Function DeserializeQuestionComparisonReportFromFile(ByVal TargetFileName As String) As OutcomesModels.QuestionComparisonReport

        Dim Results As OutcomesModels.QuestionComparisonReport = Nothing
        Dim ReportStream As Stream
        Dim BinaryFormatter As BinaryFormatter


        Try
            If IO.File.Exists(TargetFileName) Then

                ReportStream = IO.File.OpenRead(TargetFileName)
                Using ReportStream
                    BinaryFormatter = New BinaryFormatter
                    BinaryFormatter.Binder = New ReportSerializationBinder
                    ' The cast fails if the file holds another report kind stored under the same
                    ' key.
                    Results = CType(BinaryFormatter.Deserialize(ReportStream), OutcomesModels.QuestionComparisonReport)
                    ReportStream.Close()
                End Using

            End If

        Catch ex As Exception
            Throw New Exception("Unable to retrieve Report. [DeserializeQuestionComparisonReportFromFile()] ", ex)
        End Try

        Return Results

    End Function
#End Region

#Region "Session Comparison Report"

    ''' <summary>
    ''' Save flow for SessionComparisonReport. The report object supplies both the file name and the
    ''' header metadata that is uploaded in Cloud mode.
    ''' </summary>
    Public Sub SerializeSessionComparisonReportToDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                        ByVal TargetReportKey As String, ByVal TargetReport As OutcomesModels.SessionComparisonReport)

        Try

            SerializeSessionComparisonReportToLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetReportKey, TargetReport)

            If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
                UploadFileToCloudDataStore(ReportToDataStoreFileName(TargetReport),
                                                       ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID),
                                           ReportHeaderToMetaData(TargetReport.ToReportHeader()))
            End If


        Catch ex As Exception
            HandleException("SerializeSessionComparisonReportToDataStore()", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Read flow for SessionComparisonReport: download into the cache in Cloud mode, then read the
    ''' local file in all modes.
    ''' </summary>
    Public Function DeserializeSessionComparisonReportFromDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                                                   ByVal TargetReportKey As String) As OutcomesModels.SessionComparisonReport
        Dim Results As OutcomesModels.SessionComparisonReport = Nothing
        Dim AzureCacheFolderName As String

        If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then

            Try
                AzureCacheFolderName = LocalPathRelativeToRoot & "\" &
                        ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID)

                ' A download failure is handled here, and the local read below is still attempted.
                DownloadFileFromCloudDataStore(ReportKeyToDataStoreFileName(TargetReportKey), AzureCacheFolderName)

            Catch ex As Exception
                HandleException("DeserializeSessionComparisonReportFromDataStore()-->DownloadFileFromCloudDataStore(" & ReportKeyToDataStoreFileName(TargetReportKey) & ")", ex)
            End Try

        End If

        Try
            Results = DeserializeSessionComparisonReportFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetReportKey)
        Catch ex As Exception
            HandleException("DeserializeSessionComparisonReportFromDataStore()-->DeserializeSessionComparisonReportFromLocalDataStore()", ex)
        End Try

        Return Results

    End Function

    ''' <summary>
    ''' Local write for SessionComparisonReport, into the same Rpt folder the other report kinds
    ''' use.
    ''' </summary>
    Private Sub SerializeSessionComparisonReportToLocalDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                          ByVal TargetReportKey As String, ByVal TargetReport As OutcomesModels.SessionComparisonReport)
        ' Shadows the inherited DataStoreLocation member with a path string inside this method.
        Dim DataStoreLocation As String
        Dim DataStoreFile As String

        Try

            DataStoreLocation = ReportsDataStore_RootFolderName() & DataStorePathDelimiter
            DataStoreLocation = DataStoreLocation &
                ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID)

            If Not My.Computer.FileSystem.DirectoryExists(DataStoreLocation) Then My.Computer.FileSystem.CreateDirectory(DataStoreLocation)
            DataStoreFile = DataStoreLocation & DataStorePathDelimiter & ReportKeyToDataStoreFileName(TargetReport.ReportKey)

            SerializeSessionComparisonReportToFile(TargetReport, DataStoreFile)

        Catch ex As Exception
            HandleException("SerializeSessionComparisonReportToLocalDataStore()", ex)
        End Try

    End Sub
    ''' <summary>
    ''' Yields Nothing for a missing file, or the empty instance if an exception reaches
    ''' HandleException and it returns.
    ''' </summary>
    Private Function DeserializeSessionComparisonReportFromLocalDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                                                        ByVal TargetReportKey As String) As OutcomesModels.SessionComparisonReport
        Dim Results As New OutcomesModels.SessionComparisonReport
        Dim DataStoreFile As String


        Try

            DataStoreFile = ReportsDataStore_RootFolderName() & DataStorePathDelimiter &
                ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID) & DataStorePathDelimiter &
                ReportKeyToDataStoreFileName(TargetReportKey)

            Results = DeserializeSessionComparisonReportFromFile(DataStoreFile)

        Catch ex As Exception
            HandleException("DeserializeSessionComparisonReportFromLocalDataStore()", ex)
        End Try

        Return Results

    End Function

    ''' <summary>
    ''' BinaryFormatter writer; everything reachable from the report must be serializable.
    ''' </summary>
    Private Sub SerializeSessionComparisonReportToFile(ByVal TargetReport As OutcomesModels.SessionComparisonReport, ByVal TargetFilePath As String)

        Dim ReportStream As Stream
        Dim BinaryFormatter As BinaryFormatter


        Try

            ReportStream = IO.File.Create(ScrubbedForUseAsPathValue(TargetFilePath))
            Using ReportStream
                BinaryFormatter = New BinaryFormatter
                BinaryFormatter.Serialize(ReportStream, TargetReport)
                ReportStream.Close()
            End Using

        Catch ex As Exception
            Throw New Exception("Unable to store Report. [SerializeSessionComparisonReportToFile()] ", ex)
        End Try

    End Sub
    ''' <summary>
    ''' Returns Nothing when the file does not exist.
    ''' </summary>
    Private Function DeserializeSessionComparisonReportFromFile(ByVal TargetFileName As String) As OutcomesModels.SessionComparisonReport

        Dim Results As OutcomesModels.SessionComparisonReport = Nothing
        Dim ReportStream As Stream
        Dim BinaryFormatter As BinaryFormatter


        Try
            If IO.File.Exists(TargetFileName) Then

                ReportStream = IO.File.OpenRead(TargetFileName)
                Using ReportStream
                    BinaryFormatter = New BinaryFormatter
                    BinaryFormatter.Binder = New ReportSerializationBinder
                    ' The binder restricts the allowed types, and CType rejects a file that holds
                    ' a different report kind.
                    Results = CType(BinaryFormatter.Deserialize(ReportStream), OutcomesModels.SessionComparisonReport)
                    ReportStream.Close()
                End Using

            End If

        Catch ex As Exception
            Throw New Exception("Unable to retrieve Report. [DeserializeSessionComparisonReportFromFile()] ", ex)
        End Try

        Return Results

    End Function
#End Region

#Region "Master Question Merge Report"

    ''' <summary>
    ''' Save flow for MasterQuestionMergeReport: local file first, then an upload with header
    ''' metadata in Cloud mode.
    ''' </summary>
    Public Sub SerializeMasterQuestionMergeReportToDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                        ByVal TargetReportKey As String, ByVal TargetReport As OutcomesModels.MasterQuestionMergeReport)

        Try

            SerializeMasterQuestionMergeReportToLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetReportKey, TargetReport)

            If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
                UploadFileToCloudDataStore(ReportToDataStoreFileName(TargetReport),
                                                       ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID),
                                           ReportHeaderToMetaData(TargetReport.ToReportHeader()))
            End If


        Catch ex As Exception
            HandleException("SerializeMasterQuestionMergeReportToDataStore()", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Read flow for MasterQuestionMergeReport: cache refresh in Cloud mode, then a read from the
    ''' local file.
    ''' </summary>
    Public Function DeserializeMasterQuestionMergeReportFromDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                                                   ByVal TargetReportKey As String) As OutcomesModels.MasterQuestionMergeReport
        Dim Results As OutcomesModels.MasterQuestionMergeReport = Nothing
        Dim AzureCacheFolderName As String

        If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then

            Try
                AzureCacheFolderName = LocalPathRelativeToRoot & "\" &
                        ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID)

                ' Download errors are reported on their own, so the local read still runs
                ' afterwards.
                DownloadFileFromCloudDataStore(ReportKeyToDataStoreFileName(TargetReportKey), AzureCacheFolderName)

            Catch ex As Exception
                HandleException("DeserializeMasterQuestionMergeReportFromDataStore()-->DownloadFileFromCloudDataStore(" & ReportKeyToDataStoreFileName(TargetReportKey) & ")", ex)
            End Try

        End If

        Try
            Results = DeserializeMasterQuestionMergeReportFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetReportKey)
        Catch ex As Exception
            HandleException("DeserializeMasterQuestionMergeReportFromDataStore()-->DeserializeMasterQuestionMergeReportFromLocalDataStore()", ex)
        End Try

        Return Results

    End Function

    ''' <summary>
    ''' Local write for MasterQuestionMergeReport into the shared Rpt folder, named from the
    ''' report's key.
    ''' </summary>
    Private Sub SerializeMasterQuestionMergeReportToLocalDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                          ByVal TargetReportKey As String, ByVal TargetReport As OutcomesModels.MasterQuestionMergeReport)
        ' A local path string that shadows the inherited DataStoreLocation member.
        Dim DataStoreLocation As String
        Dim DataStoreFile As String

        Try

            DataStoreLocation = ReportsDataStore_RootFolderName() & DataStorePathDelimiter
            DataStoreLocation = DataStoreLocation &
                ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID)

            If Not My.Computer.FileSystem.DirectoryExists(DataStoreLocation) Then My.Computer.FileSystem.CreateDirectory(DataStoreLocation)
            DataStoreFile = DataStoreLocation & DataStorePathDelimiter & ReportKeyToDataStoreFileName(TargetReport.ReportKey)

            SerializeMasterQuestionMergeReportToFile(TargetReport, DataStoreFile)

        Catch ex As Exception
            HandleException("SerializeMasterQuestionMergeReportToLocalDataStore()", ex)
        End Try

    End Sub
    ''' <summary>
    ''' Nothing is returned for a missing file. The empty report remains only if an exception
    ''' reaches HandleException and it returns.
    ''' </summary>
    Private Function DeserializeMasterQuestionMergeReportFromLocalDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                                                        ByVal TargetReportKey As String) As OutcomesModels.MasterQuestionMergeReport
        Dim Results As New OutcomesModels.MasterQuestionMergeReport
        Dim DataStoreFile As String


        Try

            DataStoreFile = ReportsDataStore_RootFolderName() & DataStorePathDelimiter &
                ReportsDataStore_SubscriptionAppReportsFolderNameRelativeToRoot(TargetSubscriptionKey, TargetAppID) & DataStorePathDelimiter &
                ReportKeyToDataStoreFileName(TargetReportKey)

            Results = DeserializeMasterQuestionMergeReportFromFile(DataStoreFile)

        Catch ex As Exception
            HandleException("DeserializeMasterQuestionMergeReportFromLocalDataStore()", ex)
        End Try

        Return Results

    End Function

    ''' <summary>
    ''' File.Create truncates any existing file, so each save fully replaces the earlier one.
    ''' </summary>
    Private Sub SerializeMasterQuestionMergeReportToFile(ByVal TargetReport As OutcomesModels.MasterQuestionMergeReport, ByVal TargetFilePath As String)

        Dim ReportStream As Stream
        Dim BinaryFormatter As BinaryFormatter


        Try

            ReportStream = IO.File.Create(ScrubbedForUseAsPathValue(TargetFilePath))
            Using ReportStream
                BinaryFormatter = New BinaryFormatter
                BinaryFormatter.Serialize(ReportStream, TargetReport)
                ReportStream.Close()
            End Using

        Catch ex As Exception
            Throw New Exception("Unable to store Report. [SerializeMasterQuestionMergeReportToFile()] ", ex)
        End Try

    End Sub
    ''' <summary>
    ''' An absent file gives Nothing, not an exception.
    ''' </summary>
    Private Function DeserializeMasterQuestionMergeReportFromFile(ByVal TargetFileName As String) As OutcomesModels.MasterQuestionMergeReport

        Dim Results As OutcomesModels.MasterQuestionMergeReport = Nothing
        Dim ReportStream As Stream
        Dim BinaryFormatter As BinaryFormatter


        Try
            If IO.File.Exists(TargetFileName) Then

                ReportStream = IO.File.OpenRead(TargetFileName)
                Using ReportStream
                    BinaryFormatter = New BinaryFormatter
                    BinaryFormatter.Binder = New ReportSerializationBinder
                    ' Type checks come from ReportSerializationBinder; the cast then checks that
                    ' the report kind is the one expected.
                    Results = CType(BinaryFormatter.Deserialize(ReportStream), OutcomesModels.MasterQuestionMergeReport)
                    ReportStream.Close()
                End Using

            End If

        Catch ex As Exception
            Throw New Exception("Unable to retrieve Report. [DeserializeMasterQuestionMergeReportFromFile()] ", ex)
        End Try

        Return Results

    End Function

#End Region

#Region "Meta Data Helper functions"

    ''' <summary>
    ''' Turns a header into eight metadata pairs, one per field, each passed through ToMetaDataValue
    ''' so no value is empty. ReportHeaderFromMetaData reads the same key names back.
    ''' </summary>
    Private Function ReportHeaderToMetaData(ByVal TargetReportHeader As OutcomesModels.ReportHeader) As System.Collections.Specialized.NameValueCollection

        Dim Results As New System.Collections.Specialized.NameValueCollection

        Try

            ' The key names must match the Case labels in ReportHeaderFromMetaData exactly; a
            ' renamed key is silently ignored when headers are read.
            Results.Add("ReportKey", ToMetaDataValue(TargetReportHeader.ReportKey))
            Results.Add("ReportViewModelID", ToMetaDataValue(TargetReportHeader.ReportViewModelID))
            Results.Add("ReportTitle", ToMetaDataValue(TargetReportHeader.ReportTitle))
            Results.Add("ReportSubtitle", ToMetaDataValue(TargetReportHeader.ReportSubtitle))
            Results.Add("ReportDescriptor", ToMetaDataValue(TargetReportHeader.ReportDescriptor))
            Results.Add("ReportNote", ToMetaDataValue(TargetReportHeader.ReportNote))
            ' Enum fields are stored by member name through ToString. For example, PDF is written
            ' as PDF and matched by name on the way back.
            Results.Add("ReportFileType", ToMetaDataValue(TargetReportHeader.ReportFileType))
            Results.Add("ReportURL", ToMetaDataValue(TargetReportHeader.ReportURL))

        Catch ex As Exception
            ' Any failure, including one from ToMetaDataValue, is wrapped with this method's name.
            Throw New Exception("Problem creating meta data. [ReportHeaderToMetaData()] ", ex)
        End Try

        Return Results

    End Function


    ''' <summary>
    ''' Rebuilds a ReportHeader from metadata pairs. Keys that are missing leave the header's
    ''' defaults in place, and unknown keys are skipped.
    ''' </summary>
    Private Function ReportHeaderFromMetaData(ByVal TargetNameValueCollection As System.Collections.Specialized.NameValueCollection) As OutcomesModels.ReportHeader

        Dim Results As New OutcomesModels.ReportHeader
        Dim TempValue As String

        Try

            ' Walks the keys actually present, so the order in which metadata was stored does not
            ' matter.
            For Each sKey As String In TargetNameValueCollection.AllKeys

                ' The sentinel maps back to an empty string. For example, a ReportNote saved as
                ' Nothing or as an empty string returns as an empty string.
                If TargetNameValueCollection(sKey) = MetaDataWhenValueIsNothing Then
                    TempValue = ""
                Else
                    TempValue = TargetNameValueCollection(sKey)
                End If

                Select Case sKey
                    Case "ReportKey" : Results.ReportKey = TempValue
                    Case "ReportViewModelID"
                        ' Compared as exact, case-sensitive strings under Option Compare Binary. A
                        ' name not listed here, including the sentinel's empty result, leaves
                        ' ReportViewModelID at its default.
                        Select Case TempValue
                            Case "ResponsesPerAnswer" : Results.ReportViewModelID = ReportHeader.ReportViewModelIDEnumeration.ResponsesPerAnswer
                            Case "WeightedCorrectPerSlideBySlideGroup" : Results.ReportViewModelID = ReportHeader.ReportViewModelIDEnumeration.WeightedCorrectPerSlideBySlideGroup
                            Case "SessionComparison" : Results.ReportViewModelID = ReportHeader.ReportViewModelIDEnumeration.SessionComparison
                            Case "QuestionComparison" : Results.ReportViewModelID = ReportHeader.ReportViewModelIDEnumeration.QuestionComparison
                            Case "MasterQuestionComparison" : Results.ReportViewModelID = ReportHeader.ReportViewModelIDEnumeration.MasterQuestionComparison
                            Case "MasterQuestionMerge" : Results.ReportViewModelID = ReportHeader.ReportViewModelIDEnumeration.MasterQuestionMerge
                        End Select
                    Case "ReportTitle" : Results.ReportTitle = TempValue
                    Case "ReportSubtitle" : Results.ReportSubtitle = TempValue
                    Case "ReportDescriptor" : Results.ReportDescriptor = TempValue
                    Case "ReportNote" : Results.ReportNote = TempValue
                    Case "ReportFileType"
                        ' Accepted file types are BinaryXML, DOCX, PDF, CSV and XLSX. Any other
                        ' text leaves ReportFileType at its default.
                        Select Case TempValue
                            Case "BinaryXML" : Results.ReportFileType = ReportHeader.ReportFileTypeEnumeration.BinaryXML
                            Case "DOCX" : Results.ReportFileType = ReportHeader.ReportFileTypeEnumeration.DOCX
                            Case "PDF" : Results.ReportFileType = ReportHeader.ReportFileTypeEnumeration.PDF
                            Case "CSV" : Results.ReportFileType = ReportHeader.ReportFileTypeEnumeration.CSV
                            Case "XLSX" : Results.ReportFileType = ReportHeader.ReportFileTypeEnumeration.XLSX
                        End Select
                    Case "ReportURL" : Results.ReportURL = TempValue
                End Select

            Next

        Catch ex As Exception
            ' Any failure while reading values is wrapped with this method's name.
            Throw New Exception("Problem creating Report header. [ReportHeaderFromMetaData()] ", ex)
        End Try

        Return Results

    End Function

#End Region

End Class

''' <summary>
''' Reads the report files that ReportsDataStore and SessionsDataStore write with a BinaryFormatter (they may come
''' down from the cloud store). Only the report model types and the framework types they hold are allowed. The
''' PropertyChanged handler that a report item's BindingList hooked to it is saved along with the item; it is read
''' back as a handler that does nothing, so no method that a file names is ever bound.
''' </summary>
Friend Class ReportSerializationBinder
    Inherits SerializationBinder

    ''' <summary>
    ''' Called by BinaryFormatter once for each type name in the stream. Whatever it returns is the
    ''' type that gets instantiated, and throwing here stops the read.
    ''' </summary>
    Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
        ' StartsWith also covers nested holder types whose names begin with
        ' System.DelegateSerializationHolder. Both delegate and member holders are redirected to
        ' SavedPropertyChangedHandler, so no real method is looked up.
        If typeName.StartsWith("System.DelegateSerializationHolder") OrElse typeName = "System.Reflection.MemberInfoSerializationHolder" Then Return GetType(SavedPropertyChangedHandler)
        ' Passing False makes GetType return Nothing for an unresolvable name instead of throwing,
        ' so both unresolvable and disallowed names reach the same SerializationException below.
        Dim ResolvedType As Type = Type.GetType(typeName & ", " & assemblyName, False)
        If ResolvedType Is Nothing OrElse Not IsPermittedType(ResolvedType) Then
            Throw New SerializationException("Type not permitted in Report file: " & typeName)
        End If
        Return ResolvedType
    End Function

    ''' <summary>
    ''' Recursive check. For example, BindingList(Of List(Of String)) passes: BindingList is
    ''' allowed, List is allowed, and String is allowed. Dictionary(Of String, Integer) fails at the
    ''' generic definition check.
    ''' </summary>
    Private Shared Function IsPermittedType(ByVal TargetType As Type) As Boolean
        ' Arrays, including arrays of arrays, are judged by their element type.
        If TargetType.IsArray Then Return IsPermittedType(TargetType.GetElementType())
        If TargetType.IsGenericType Then
            Dim Definition As Type = TargetType.GetGenericTypeDefinition()
            ' List and BindingList are the only generic definitions allowed.
            If Definition IsNot GetType(List(Of )) AndAlso Definition IsNot GetType(BindingList(Of )) Then Return False
            For Each Argument As Type In TargetType.GetGenericArguments()
                If Not IsPermittedType(Argument) Then Return False
            Next
            Return True
        End If
        ' Non-generic types pass only if they live in the assembly that defines ReportBase, are
        ' primitives or enums, or are String. Framework types such as DateTime or Decimal are not
        ' primitives and are therefore rejected.
        Return TargetType.Assembly Is GetType(ReportBase).Assembly OrElse TargetType.IsPrimitive OrElse TargetType.IsEnum OrElse
            TargetType Is GetType(String)
    End Function

    <Serializable()>
    Private Class SavedPropertyChangedHandler
        Implements ISerializable, IObjectReference

        ''' <summary>
        ''' Deserialization constructor required by ISerializable. It reads nothing, so whatever
        ''' delegate data the stream holds is discarded.
        ''' </summary>
        Private Sub New(ByVal Info As SerializationInfo, ByVal Context As StreamingContext)
        End Sub

        ''' <summary>
        ''' Meant only for reading; any attempt to serialize this type fails.
        ''' </summary>
        Public Sub GetObjectData(ByVal Info As SerializationInfo, ByVal Context As StreamingContext) Implements ISerializable.GetObjectData
            Throw New NotSupportedException()
        End Sub

        ''' <summary>
        ''' IObjectReference makes the formatter replace this object with the returned handler. Each
        ''' saved PropertyChanged handler is therefore restored as one that calls
        ''' IgnorePropertyChanged.
        ''' </summary>
        Public Function GetRealObject(ByVal Context As StreamingContext) As Object Implements IObjectReference.GetRealObject
            Return New PropertyChangedEventHandler(AddressOf IgnorePropertyChanged)
        End Function

        ''' <summary>
        ''' Empty body: raised PropertyChanged events reach this handler and have no effect.
        ''' </summary>
        Private Shared Sub IgnorePropertyChanged(ByVal Sender As Object, ByVal e As PropertyChangedEventArgs)
        End Sub
    End Class
End Class
