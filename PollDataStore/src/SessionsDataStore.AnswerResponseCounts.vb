' Counts poll responses per answer and lists the participants who chose a given answer, reading
' serialized Response objects from a local folder tree or from blob storage. The public entry
' points load the active polling session, turn a 1-based slide ordinal into that slide's poll
' ordinal and collection type, and hand off to a local-folder worker. Each worker builds the
' poll's response path, sorts its file names in descending order, deserializes every file with
' DeserializeResponseFromFile, and filters on the first character of the participant key. The
' blob-based workers also list participant-key blobs and test membership against those names.
' Counts are kept in a ten-slot list where answer ordinal N lands at index N - 1.
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Newtonsoft.Json
Imports System.Linq
Imports OutcomesModels
Imports PollModels
Imports AzureBlobLibrary

Partial Public Class SessionsDataStore
    Inherits GenericDataStore

    ''' <summary>
    ''' Reads one response file, which FileSystemRepository writes with a BinaryFormatter.
    ''' </summary>
    Private Function DeserializeResponseFromFile(TargetFileName As String) As Response
        ' The Using block closes the stream whether deserialization succeeds or throws, so the
        ' response file is not held open while the caller goes on to the next file in its loop.
        Using ResponseStream As Stream = File.OpenRead(TargetFileName)
            ' CType throws InvalidCastException if the stored object graph is not a Response. The
            ' callers here do not catch that themselves; it reaches their own Try blocks and goes
            ' to HandleException, which ends that caller's file loop early.
            Return CType(New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter().Deserialize(ResponseStream), Response)
        End Using
    End Function


    ''' <summary>
    ''' Returns the participant keys whose responses chose TargetAnswerOrdinal on the slide at
    ''' TargetSlideOrdinal (1-based). Only the Local data store location is handled. Any other
    ''' location, or any failure along the way, sends control to HandleException.
    ''' </summary>
    Public Function GetAnswerResponseParticipantKeysFromDataStore(ByVal TargetSubscriptionKey As String,
                                                                  ByVal TargetAppID As String,
                                                                  ByVal TargetSessionKey As String,
                                                                  ByVal TargetSlideOrdinal As Integer,
                                                                  ByVal TargetAnswerOrdinal As Integer) As BindingList(Of String)

        ' Starts empty, so if the session lookup or the worker fails before assignment, the caller
        ' receives an empty list rather than Nothing, provided HandleException returns.
        Dim ParticipantKeys As New BindingList(Of String)


        Try

            ' DataStoreLocation is shared state on this data store instance. It selects the branch
            ' for every call, and only the Local value has an implementation here.
            Select Case DataStoreLocation

                Case DataStoreLocationEnumeration.Local
                    ' The session is always read as an active polling session. Responses stored
                    ' under any other session type or state are not found by this lookup.
                    Dim TempSession As Session = DeserializeSessionFromDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)
                    ' Slides are indexed from zero while the caller's ordinal starts at 1. Slide
                    ' ordinal 3 reads Slides(2). An ordinal of 0 or one past the slide count
                    ' throws, and the exception is handled below.
                    Dim PollOrdinal As Integer = TempSession.Slides(TargetSlideOrdinal - 1).PollOrdinal
                    Dim ResponseCollectionType As Slide.ResponseCollectionTypeEnumeration = TempSession.Slides(TargetSlideOrdinal - 1).ResponseCollectionType
                    ' The poll ordinal, not the slide ordinal, decides which response folder is
                    ' read. The collection type decides whether repeated keys are collapsed.
                    ParticipantKeys = GetAnswerResponseParticipantKeysFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, PollOrdinal, TargetAnswerOrdinal, ResponseCollectionType)

                Case Else
                    ' Raising here rather than returning early sends the unsupported-location case
                    ' through the same HandleException path as real failures.
                    Throw New Exception("Calculating answer response keypads from Cloud datastore is not supported.")

            End Select

        Catch ex As Exception
            ' The method name string identifies the failing entry point. Execution then falls
            ' through to return whatever ParticipantKeys held at that moment.
            HandleException("GetAnswerResponseParticipantKeysFromDataStore()", ex)
        End Try


        ' The list comes straight from the local worker, and repeated keys remain possible when
        ' the slide collects anonymously.
        Return ParticipantKeys

    End Function


    ''' <summary>
    ''' Returns ten answer counts for the slide at TargetSlideOrdinal, counting only responses whose
    ''' participant key appears in TargetParticipantKeys. Like the key lookup above, it resolves the
    ''' slide to its poll ordinal through the active polling session and handles only the Local
    ''' location.
    ''' </summary>
    Public Function CalculatePollResponsesPerAnswerFromDataStore(ByVal TargetSubscriptionKey As String,
                                                                 ByVal TargetAppID As String,
                                                                 ByVal TargetSessionKey As String,
                                                                 ByVal TargetSlideOrdinal As Integer,
                                                                 ByVal TargetParticipantKeys As BindingList(Of String)) As BindingList(Of Integer)

        ' Pre-filling ten zeros means a failure before the worker returns still gives the caller a
        ' list of the expected shape, with every answer count at zero.
        Dim x As Integer = 0
        Dim RCounts As New BindingList(Of Integer)
        For x = 1 To 10
            RCounts.Add(0)
        Next

        Try

            Select Case DataStoreLocation
                Case DataStoreLocationEnumeration.Local
                    ' This is the same session lookup as in
                    ' GetAnswerResponseParticipantKeysFromDataStore. Each call reloads the session
                    ' rather than reusing an earlier copy.
                    Dim TempSession As Session = DeserializeSessionFromDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)
                    Dim PollOrdinal As Integer = TempSession.Slides(TargetSlideOrdinal - 1).PollOrdinal
                    Dim ResponseCollectionType As Slide.ResponseCollectionTypeEnumeration = TempSession.Slides(TargetSlideOrdinal - 1).ResponseCollectionType
                    ' The worker builds its own ten-slot list, so this assignment replaces the
                    ' zero-filled placeholder instead of adding to it.
                    RCounts = CalculatePollResponsesPerAnswerFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, PollOrdinal, ResponseCollectionType, TargetParticipantKeys)

                Case Else
                    Throw New Exception("Calculating poll responses per answer from Cloud datastore is not supported.")

            End Select


        Catch ex As Exception
            HandleException("CalculatePollResponsesPerAnswerFromDataStore()", ex)
        End Try

        ' If the session lookup threw, this is still the ten zeros created above.
        Return RCounts

    End Function


    ''' <summary>
    ''' Walks the poll's local response folder and counts each response by its
    ''' SelectedAnswerOrdinal, counting only keys found in TargetParticipantKeys. Files are read
    ''' newest name first, and the first character of each key decides which membership rule
    ''' applies.
    ''' </summary>
    Private Function CalculatePollResponsesPerAnswerFromLocalDataStore(ByVal TargetSubscriptionKey As String,
                                                                       ByVal TargetAppID As String,
                                                                       ByVal TargetSessionKey As String,
                                                                       ByVal TargetPollID As Integer,
                                                                       ByVal TargetResponseCollectionType As Slide.ResponseCollectionTypeEnumeration,
                                                                       ByVal TargetParticipantKeys As BindingList(Of String)) As BindingList(Of Integer)

        ' Index i holds the count for answer ordinal i + 1, which caps the supported answers at
        ' ten.
        Dim RCounts As New BindingList(Of Integer)
        Dim x As Integer = 0
        For x = 1 To 10
            RCounts.Add(0)
        Next

        Try
            Dim CurrParticipant As String = String.Empty
            Dim ParticipantResponsePath As String = String.Empty
            Dim ParticipantFile As String = String.Empty

            ' The path is built root, session folder, responses folder, then poll folder, each
            ' joined with DataStorePathDelimiter. The file paths from GetFiles therefore all begin
            ' with this exact prefix.
            ParticipantResponsePath = SessionsDataStoreRootFolderName() & DataStorePathDelimiter
            ParticipantResponsePath &= DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active) & DataStorePathDelimiter
            ParticipantResponsePath &= DataStoreSessionResponsesFolderName & DataStorePathDelimiter
            ParticipantResponsePath &= DataStorePollFolderName(TargetPollID)

            'If the participant folder does not yet exist, create it.
            If Not My.Computer.FileSystem.DirectoryExists(ParticipantResponsePath) Then
                ' Creating a missing folder lets GetFiles return an empty collection instead of
                ' throwing. A poll with no responses yet then yields ten zero counts, not an
                ' error.
                My.Computer.FileSystem.CreateDirectory(ParticipantResponsePath)
            End If

            'This filelist SHOULD be in correct descending time order because the files have names based on reverse datetimes
            Dim ParticipantResponseFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(ParticipantResponsePath)
            ' Every entry shares the same folder prefix, so the descending order is set by the
            ' file names alone. The query runs lazily: it is sorted again each time it is
            ' enumerated, including each Contains call below.
            Dim SortedParticipantResponseFiles As IEnumerable(Of String) = From ParticipantResponseFile As String In ParticipantResponseFiles Order By ParticipantResponseFile Descending Select ParticipantResponseFile
            For Each ParticipantResponseFile As String In SortedParticipantResponseFiles

                ParticipantFile = ParticipantResponseFile.Substring(ParticipantResponsePath.Length + 1)

                ' The full path is passed because GetFiles returns paths that already include the
                ' folder.
                Dim ParticipantResponse As Response = DeserializeResponseFromFile(ParticipantResponseFile)

                ' This filter comes before any prefix handling, so a key missing from
                ' TargetParticipantKeys is never counted, whatever its first character. An empty
                ' TargetParticipantKeys gives ten zeros.
                If TargetParticipantKeys.Contains(ParticipantResponse.ParticipantKey) Then

                    Select Case TargetResponseCollectionType
                        Case Slide.ResponseCollectionTypeEnumeration.Anonymous
                            ' Only keys beginning with 0, 1 or 2 are counted, and keys with any
                            ' other first character are skipped. An empty ParticipantKey makes
                            ' Substring throw, which ends the loop through HandleException.
                            Select Case ParticipantResponse.ParticipantKey.Substring(0, 1)
                                Case "0"
                                    CurrParticipant = ParticipantResponse.ParticipantKey
                                    ' SelectedAnswerOrdinal 4 increments RCounts(3). An ordinal of
                                    ' 0 or above 10 throws ArgumentOutOfRangeException, so
                                    ' counting stops at that file with the earlier increments
                                    ' kept.
                                    RCounts(ParticipantResponse.SelectedAnswerOrdinal - 1) += 1
                                Case "1"
                                    ' Keys starting with 1 are counted only when
                                    ' ParticipantKeyToDataStoreFileName of the key equals one of
                                    ' the full paths in this poll's sorted response file list.
                                    If SortedParticipantResponseFiles.Contains(Me.ParticipantKeyToDataStoreFileName(ParticipantResponse.ParticipantKey)) Then
                                        CurrParticipant = ParticipantResponse.ParticipantKey
                                        RCounts(ParticipantResponse.SelectedAnswerOrdinal - 1) += 1
                                    End If
                                Case "2"
                                    CurrParticipant = ParticipantResponse.ParticipantKey
                                    RCounts(ParticipantResponse.SelectedAnswerOrdinal - 1) += 1
                            End Select

                        ' In the anonymous branch above, a key is counted once per file, so repeat
                        ' answers from one key all count. This branch compares each key only with
                        ' the last one it counted.
                        Case Else
                            'We multiresponse participant responses only once for a poll.
                            If ParticipantResponse.ParticipantKey <> CurrParticipant Then
                                ' Because only the immediately preceding counted key is
                                ' remembered, collapsing works only when a participant's files
                                ' sort next to each other. A key seen again after another
                                ' participant's file is counted again.
                                Select Case ParticipantResponse.ParticipantKey.Substring(0, 1)
                                    Case "0"
                                        CurrParticipant = ParticipantResponse.ParticipantKey
                                        RCounts(ParticipantResponse.SelectedAnswerOrdinal - 1) += 1
                                    Case "1"
                                        If SortedParticipantResponseFiles.Contains(Me.ParticipantKeyToDataStoreFileName(ParticipantResponse.ParticipantKey)) Then
                                            CurrParticipant = ParticipantResponse.ParticipantKey
                                            RCounts(ParticipantResponse.SelectedAnswerOrdinal - 1) += 1
                                        End If
                                    Case "2"
                                        CurrParticipant = ParticipantResponse.ParticipantKey
                                        RCounts(ParticipantResponse.SelectedAnswerOrdinal - 1) += 1
                                End Select
                            End If

                    End Select

                End If

            Next

        Catch ex As Exception
            HandleException("CalculatePollResponsesPerAnswerFromLocalDataStore()", ex)
        End Try

        Return RCounts

    End Function


    ''' <summary>
    ''' Produces the same ten-slot per-answer counts from blob storage, without a
    ''' TargetParticipantKeys filter. Keys starting with 1 must match a blob name in the session's
    ''' participant-key folder. Both folders are addressed under LocalPathRelativeToRoot with a
    ''' backslash separator.
    ''' </summary>
    Private Function CalculatePollResponsesPerAnswer(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetPollID As Integer, ByVal TargetResponseCollectionType As Slide.ResponseCollectionTypeEnumeration) As BindingList(Of Integer)

        ' Same layout as the local tally: answer ordinal N is stored at index N - 1, and all ten
        ' slots start at zero.
        Dim RCounts As New BindingList(Of Integer)
        Dim x As Integer = 0
        For x = 1 To 10
            RCounts.Add(0)
        Next


        Try

            Dim CurrParticipant As String = String.Empty
            Dim ParticipantResponsePollPath As String = String.Empty
            Dim ParticipantKeysPath As String = String.Empty

            ' The participant-key folder is taken from the active session state only, matching the
            ' state used for the response folder.
            ParticipantKeysPath = LocalPathRelativeToRoot & "\" & DataStoreParticipantFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, Session.SessionState.Active)
            ' GetBlobHeaders lists the blobs under the key path in the default root container.
            ' Only their BlobName values are used afterwards.
            Dim ParticipantKeyFiles As BindingList(Of AzureBlobLibrary.BlobHeader) = Me.MyBlobManager.GetBlobHeaders(Me.MyBlobManager.DefaultAzureRootContainer, ParticipantKeysPath)
            ' Membership for keys starting with 1 is checked against these blob names, so
            ' ParticipantKeyToDataStoreFileName must produce names in the same form GetBlobHeaders
            ' returns.
            Dim SortedParticipantKeyFiles As IEnumerable(Of String) = From ParticipantKeyFile As BlobHeader In ParticipantKeyFiles Order By ParticipantKeyFile.BlobName Descending Select ParticipantKeyFile.BlobName

            ' The response folder is chosen by TargetPollID through
            ' DataStoreResponsePollFolderName, so the slide-to-poll lookup done in the public
            ' methods must happen before this is called.
            ParticipantResponsePollPath = LocalPathRelativeToRoot & "\" & DataStoreResponsePollFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetPollID)

            'This filelist SHOULD be in correct descending time order because the files have names based on reverse datetimes
            Dim ParticipantResponseFiles As BindingList(Of AzureBlobLibrary.BlobHeader) = Me.MyBlobManager.GetBlobHeaders(Me.MyBlobManager.DefaultAzureRootContainer, ParticipantResponsePollPath)
            Dim SortedParticipantResponseFiles As IEnumerable(Of String) = From ParticipantResponseFile As BlobHeader In ParticipantResponseFiles Order By ParticipantResponseFile.BlobName Descending Select ParticipantResponseFile.BlobName
            For Each ParticipantResponseFile As String In SortedParticipantResponseFiles

                ' Each blob is downloaded first, and the returned value is opened as a local file
                ' path. That means one download per response on every call.
                Dim ParticipantResponse As Response = DeserializeResponseFromFile(DownloadFileFromCloudDataStore(ParticipantResponseFile, ParticipantResponsePollPath))

                ' From here the counting rules match
                ' CalculatePollResponsesPerAnswerFromLocalDataStore, except that the key check for
                ' prefix 1 uses participant-key blobs rather than response files.
                Select Case TargetResponseCollectionType
                    Case Slide.ResponseCollectionTypeEnumeration.Anonymous
                        Select Case ParticipantResponse.ParticipantKey.Substring(0, 1)
                            Case "0"
                                CurrParticipant = ParticipantResponse.ParticipantKey
                                RCounts(ParticipantResponse.SelectedAnswerOrdinal - 1) += 1
                            Case "1"
                                ' When no participant-key blobs exist, every response whose key
                                ' starts with 1 is skipped.
                                If SortedParticipantKeyFiles.Contains(Me.ParticipantKeyToDataStoreFileName(ParticipantResponse.ParticipantKey)) Then
                                    CurrParticipant = ParticipantResponse.ParticipantKey
                                    RCounts(ParticipantResponse.SelectedAnswerOrdinal - 1) += 1
                                End If
                            Case "2"
                                CurrParticipant = ParticipantResponse.ParticipantKey
                                RCounts(ParticipantResponse.SelectedAnswerOrdinal - 1) += 1
                        End Select

                    Case Else
                        'We multiresponse participant responses only once for a poll.
                        If ParticipantResponse.ParticipantKey <> CurrParticipant Then
                            ' The adjacent-duplicate rule applies here too: only a key equal to
                            ' the last counted one is skipped.
                            Select Case ParticipantResponse.ParticipantKey.Substring(0, 1)
                                Case "0"
                                    CurrParticipant = ParticipantResponse.ParticipantKey
                                    RCounts(ParticipantResponse.SelectedAnswerOrdinal - 1) += 1
                                Case "1"
                                    If SortedParticipantKeyFiles.Contains(Me.ParticipantKeyToDataStoreFileName(ParticipantResponse.ParticipantKey)) Then
                                        CurrParticipant = ParticipantResponse.ParticipantKey
                                        RCounts(ParticipantResponse.SelectedAnswerOrdinal - 1) += 1
                                    End If
                                Case "2"
                                    CurrParticipant = ParticipantResponse.ParticipantKey
                                    RCounts(ParticipantResponse.SelectedAnswerOrdinal - 1) += 1
                            End Select
                        End If

                End Select

            Next

        Catch ex As Exception
            HandleException("CalculatePollResponsesPerAnswer()", ex)
        End Try


        Return RCounts

    End Function


    ''' <summary>
    ''' Returns the Response objects themselves, not counts, from a poll's blob folder.
    ''' MustBeInParticipantList additionally requires a matching participant-key blob for keys
    ''' starting with 0 or 2. Keys starting with 1 always need that blob.
    ''' </summary>
    Private Function GetPollResponsesFromCloudDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetPollOrdinal As Integer, ByVal TargetResponseCollectionType As Slide.ResponseCollectionTypeEnumeration, ByVal MustBeInParticipantList As Boolean) As BindingList(Of Response)

        ' The order of responses in the returned list follows the descending blob-name order of
        ' the response folder.
        Dim NewBindingList As New BindingList(Of Response)

        Try

            Dim CurrParticipant As String = String.Empty
            Dim ParticipantKeysPath As String = String.Empty
            Dim ParticipantResponsePollPath As String = String.Empty

            ' These participant-key blob names are the only reference used by every membership
            ' check in this method.
            ParticipantKeysPath = LocalPathRelativeToRoot & "\" & DataStoreParticipantFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, Session.SessionState.Active)
            Dim ParticipantKeyFiles As BindingList(Of AzureBlobLibrary.BlobHeader) = Me.MyBlobManager.GetBlobHeaders(Me.MyBlobManager.DefaultAzureRootContainer, ParticipantKeysPath)
            Dim SortedParticipantKeyFiles As IEnumerable(Of String) = From ParticipantKeyFile As BlobHeader In ParticipantKeyFiles Order By ParticipantKeyFile.BlobName Descending Select ParticipantKeyFile.BlobName

            ' The poll folder is chosen by TargetPollOrdinal, so the same response blobs feed this
            ' list as feed CalculatePollResponsesPerAnswer for that poll.
            ParticipantResponsePollPath = LocalPathRelativeToRoot & "\" & DataStoreResponsePollFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetPollOrdinal)


            'This filelist SHOULD be in correct descending time order because the files have names based on reverse datetimes
            Dim ParticipantResponseFiles As BindingList(Of AzureBlobLibrary.BlobHeader) = Me.MyBlobManager.GetBlobHeaders(Me.MyBlobManager.DefaultAzureRootContainer, ParticipantResponsePollPath)
            Dim SortedParticipantResponseFiles As IEnumerable(Of String) = From ParticipantResponseFile As BlobHeader In ParticipantResponseFiles Order By ParticipantResponseFile.BlobName Descending Select ParticipantResponseFile.BlobName

            For Each ParticipantResponseFile As String In SortedParticipantResponseFiles

                ' If the download or deserialization fails for one blob, the loop stops there and
                ' the responses gathered so far are returned, provided HandleException returns.
                Dim ParticipantResponse As Response = DeserializeResponseFromFile(DownloadFileFromCloudDataStore(ParticipantResponseFile, ParticipantResponsePollPath))

                Select Case TargetResponseCollectionType
                    Case Slide.ResponseCollectionTypeEnumeration.Anonymous
                        Select Case ParticipantResponse.ParticipantKey.Substring(0, 1)
                            Case "0"
                                ' With the flag off, a key starting with 0 is accepted without any
                                ' lookup in the participant-key blobs.
                                If MustBeInParticipantList Then
                                    If SortedParticipantKeyFiles.Contains(Me.ParticipantKeyToDataStoreFileName(ParticipantResponse.ParticipantKey)) Then
                                        CurrParticipant = ParticipantResponse.ParticipantKey
                                        NewBindingList.Add(ParticipantResponse)
                                    End If
                                Else
                                    CurrParticipant = ParticipantResponse.ParticipantKey
                                    NewBindingList.Add(ParticipantResponse)
                                End If
                            Case "1"
                                ' This outer check makes a participant-key blob mandatory for keys
                                ' starting with 1. With MustBeInParticipantList set, the inner
                                ' check repeats the same test, so both paths add the response
                                ' under the same condition.
                                If SortedParticipantKeyFiles.Contains(Me.ParticipantKeyToDataStoreFileName(ParticipantResponse.ParticipantKey)) Then
                                    If MustBeInParticipantList Then
                                        If SortedParticipantKeyFiles.Contains(Me.ParticipantKeyToDataStoreFileName(ParticipantResponse.ParticipantKey)) Then
                                            CurrParticipant = ParticipantResponse.ParticipantKey
                                            NewBindingList.Add(ParticipantResponse)
                                        End If
                                    Else
                                        CurrParticipant = ParticipantResponse.ParticipantKey
                                        NewBindingList.Add(ParticipantResponse)
                                    End If
                                End If
                            Case "2"
                                If MustBeInParticipantList Then
                                    If SortedParticipantKeyFiles.Contains(Me.ParticipantKeyToDataStoreFileName(ParticipantResponse.ParticipantKey)) Then
                                        CurrParticipant = ParticipantResponse.ParticipantKey
                                        NewBindingList.Add(ParticipantResponse)
                                    End If
                                Else
                                    CurrParticipant = ParticipantResponse.ParticipantKey
                                    NewBindingList.Add(ParticipantResponse)
                                End If
                        End Select

                    ' For non-anonymous collection, a response is skipped when its key equals the
                    ' last key added, so each run of neighbouring same-key blobs contributes only
                    ' its first, newest-named response.
                    Case Else
                        'We multiresponse participant responses only once for a poll.
                        If ParticipantResponse.ParticipantKey <> CurrParticipant Then
                            ' The prefix rules match the anonymous branch. CurrParticipant changes
                            ' only when a response is actually added, so a rejected key does not
                            ' reset the comparison.
                            Select Case ParticipantResponse.ParticipantKey.Substring(0, 1)
                                Case "0"
                                    If MustBeInParticipantList Then
                                        If SortedParticipantKeyFiles.Contains(Me.ParticipantKeyToDataStoreFileName(ParticipantResponse.ParticipantKey)) Then
                                            CurrParticipant = ParticipantResponse.ParticipantKey
                                            NewBindingList.Add(ParticipantResponse)
                                        End If
                                    Else
                                        CurrParticipant = ParticipantResponse.ParticipantKey
                                        NewBindingList.Add(ParticipantResponse)
                                    End If
                                Case "1"
                                    ' As in the anonymous branch, a key starting with 1 without a
                                    ' matching participant-key blob is never added, whatever the
                                    ' flag says.
                                    If SortedParticipantKeyFiles.Contains(Me.ParticipantKeyToDataStoreFileName(ParticipantResponse.ParticipantKey)) Then
                                        If MustBeInParticipantList Then
                                            If SortedParticipantKeyFiles.Contains(Me.ParticipantKeyToDataStoreFileName(ParticipantResponse.ParticipantKey)) Then
                                                CurrParticipant = ParticipantResponse.ParticipantKey
                                                NewBindingList.Add(ParticipantResponse)
                                            End If
                                        Else
                                            CurrParticipant = ParticipantResponse.ParticipantKey
                                            NewBindingList.Add(ParticipantResponse)
                                        End If
                                    End If
                                Case "2"
                                    If MustBeInParticipantList Then
                                        If SortedParticipantKeyFiles.Contains(Me.ParticipantKeyToDataStoreFileName(ParticipantResponse.ParticipantKey)) Then
                                            CurrParticipant = ParticipantResponse.ParticipantKey
                                            NewBindingList.Add(ParticipantResponse)
                                        End If
                                    Else
                                        CurrParticipant = ParticipantResponse.ParticipantKey
                                        NewBindingList.Add(ParticipantResponse)
                                    End If
                            End Select
                        End If

                End Select

            Next

        Catch ex As Exception
            ' Errors from listing, downloading or deserializing all end up here, and no single
            ' blob is retried.
            HandleException("GetPollResponsesFromCloudDataStore()", ex)
        End Try

        ' This can be a partial list if an exception cut the loop short, and it is empty if
        ' listing failed.
        Return NewBindingList

    End Function


    ''' <summary>
    ''' Collects the keys whose local response files chose TargetAnswerOrdinal in the given poll
    ''' folder, using the same prefix and adjacency rules as the local count. Answer ordinals are
    ''' compared directly here, not used as indexes, so values above ten raise no error.
    ''' </summary>
    Private Function GetAnswerResponseParticipantKeysFromLocalDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetPollOrdinal As Integer, ByVal TargetAnswerOrdinal As Integer, ByVal TargetResponseCollectionType As Slide.ResponseCollectionTypeEnumeration) As BindingList(Of String)

        ' Starts empty. A missing folder, no matching answers, or an early failure all give an
        ' empty list.
        Dim NewBindingList As New BindingList(Of String)

        Try

            Dim CurrParticipant As String = String.Empty
            Dim ParticipantResponsePath As String = String.Empty
            Dim ParticipantFile As String = String.Empty

            ParticipantResponsePath = SessionsDataStoreRootFolderName() & DataStorePathDelimiter                                                            '<DataStoreRoot>
            ParticipantResponsePath &= DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active) & DataStorePathDelimiter   '<old\responset>data\presentations\<subkey>\<app guid>\sessions\<date>-<sessionkey>-live-active\
            ParticipantResponsePath &= DataStoreSessionResponsesFolderName & DataStorePathDelimiter                                                         '<old\responset>data\presentations\<subkey>\<app guid>\sessions\<date>-<sessionkey>-live-active\responses\
            ParticipantResponsePath &= DataStorePollFolderName(TargetPollOrdinal)                                                                           '<old\responset>data\presentations\<subkey>\<app guid>\sessions\<date>-<sessionkey>-live-active\responses\<target poll ordinal>\

            'If the participant folder does not yet exist, create it.
            If Not My.Computer.FileSystem.DirectoryExists(ParticipantResponsePath) Then
                ' Creating the folder lets a poll with no responses return an empty key list
                ' instead of throwing from GetFiles.
                My.Computer.FileSystem.CreateDirectory(ParticipantResponsePath)
            End If

            Dim ParticipantResponseFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(ParticipantResponsePath)
            ' The descending name sort is what gives the adjacency rule below its meaning.
            ' Contains on this query sorts it again on each call.
            Dim SortedParticipantResponseFiles As IEnumerable(Of String) = From ParticipantResponseFile As String In ParticipantResponseFiles Order By ParticipantResponseFile Descending Select ParticipantResponseFile
            For Each ParticipantResponseFile As String In SortedParticipantResponseFiles

                ParticipantFile = ParticipantResponseFile.Substring(ParticipantResponsePath.Length + 1)

                Dim ParticipantResponse As Response = DeserializeResponseFromFile(ParticipantResponseFile)

                ' The answer filter runs before the prefix rules, so CurrParticipant only ever
                ' holds keys that picked the target answer.
                If ParticipantResponse.SelectedAnswerOrdinal = TargetAnswerOrdinal Then

                    Select Case TargetResponseCollectionType
                        Case Slide.ResponseCollectionTypeEnumeration.Anonymous
                            ' Anonymous collection adds a key once per matching file, so the same
                            ' key can appear several times in the result. Keys not starting with
                            ' 0, 1 or 2 are left out.
                            Select Case ParticipantResponse.ParticipantKey.Substring(0, 1)
                                Case "0"
                                    CurrParticipant = ParticipantResponse.ParticipantKey
                                    NewBindingList.Add(ParticipantResponse.ParticipantKey)
                                Case "1"
                                    If SortedParticipantResponseFiles.Contains(Me.ParticipantKeyToDataStoreFileName(ParticipantResponse.ParticipantKey)) Then
                                        CurrParticipant = ParticipantResponse.ParticipantKey
                                        NewBindingList.Add(ParticipantResponse.ParticipantKey)
                                    End If
                                Case "2"
                                    CurrParticipant = ParticipantResponse.ParticipantKey
                                    NewBindingList.Add(ParticipantResponse.ParticipantKey)
                            End Select

                        Case Else
                            'We multiresponse participant responses only once for a poll.
                            If ParticipantResponse.ParticipantKey <> CurrParticipant Then
                                ' A key is added once per run of neighbouring matching files. The
                                ' same key can still appear again later if another participant's
                                ' matching file sorts between its runs.
                                Select Case ParticipantResponse.ParticipantKey.Substring(0, 1)
                                    Case "0"
                                        CurrParticipant = ParticipantResponse.ParticipantKey
                                        NewBindingList.Add(ParticipantResponse.ParticipantKey)
                                    Case "1"
                                        If SortedParticipantResponseFiles.Contains(Me.ParticipantKeyToDataStoreFileName(ParticipantResponse.ParticipantKey)) Then
                                            CurrParticipant = ParticipantResponse.ParticipantKey
                                            NewBindingList.Add(ParticipantResponse.ParticipantKey)
                                        End If
                                    Case "2"
                                        CurrParticipant = ParticipantResponse.ParticipantKey
                                        NewBindingList.Add(ParticipantResponse.ParticipantKey)
                                End Select
                            End If

                    End Select

                End If

            Next

        Catch ex As Exception
            HandleException("GetAnswerResponseParticipantKeysFromLocalDataStore_()", ex)
        End Try


        ' The keys come back in descending file-name order, which a caller using these keys as
        ' TargetParticipantKeys does not rely on, because Contains ignores order.
        Return NewBindingList

    End Function


End Class
