Imports System.ComponentModel
Imports System.IO
Imports AzureBlobLibrary
Imports MelreTor.ViewModels.Polling
Imports MelreTor.ViewModels.Tag
Imports MelreTor.ViewModels.Template
Imports OutcomesModels
Imports PollModels

Partial Public Class SessionsDataStore
    Inherits GenericDataStore


#Region "Deserialize SerializeResponsesPerAnswerReports"

    ''' <summary>
    ''' Reads a ResponsesPerAnswerReport back from a binary file. A missing file is not an error:
    ''' the method returns Nothing. Any failure while opening, deserializing or casting comes back
    ''' as one new exception that names this method and keeps the original as its InnerException.
    ''' </summary>
    Private Function DeserializeResponsesPerAnswerReportFromFile(TargetFileName As String) As Outcomesmodels.ResponsesPerAnswerReport

        Dim ReportObject As Outcomesmodels.ResponsesPerAnswerReport = Nothing

        Try
            ' When the file is absent the Try body is skipped, so ReportObject keeps its Nothing
            ' value and callers must check for it.
            If File.Exists(TargetFileName) = True Then

                Using sr As Stream = File.OpenRead(TargetFileName)

                    Dim bf As Runtime.Serialization.Formatters.Binary.BinaryFormatter = New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    ' The binder must be set before Deserialize runs, because the formatter asks
                    ' its Binder to map each type name stored in the stream to a type while it
                    ' reads.
                    bf.Binder = New ReportSerializationBinder

                    ' If the stream holds some other root type, CType throws InvalidCastException,
                    ' which the Catch below wraps like any other read failure.
                    ReportObject =
                        CType(bf.Deserialize(sr), Outcomesmodels.ResponsesPerAnswerReport)

                End Using

            End If
        Catch ex As Exception

            Throw New Exception("Unable to retrieve Report. [DeserializeResponsesPerAnswerReportFromFile()] ", ex)

        End Try

        Return ReportObject

    End Function

#End Region

#Region "Deserialize SerializeWeightedCorrectPerSlideBySlideGroupReport"

    ''' <summary>
    ''' Serializes a WeightedCorrectPerSlideBySlideGroupReport publishing to the datastore
    ''' </summary>
    Public Sub SerializeWeightedCorrectPerSlideBySlideGroupReportToDataStore(TargetSubscriptionKey As String,
                                                                             TargetAppID As String,
                                                                             TargetSessionKey As String,
                                                                             TargetReportKey As String,
                                                                             TargetReport As OutcomesModels.WeightedCorrectPerSlideBySlideGroupReport)
        ' The local write always comes first. The cloud upload follows only when the store runs in
        ' Cloud mode, so a local copy of each report is written in both modes.
        Try
            ' TargetReportKey is passed on, but the local writer builds the file name from
            ' TargetReport.ReportKey, so the report object's own key decides where the file lands.
            SerializeWeightedCorrectPerSlideBySlideGroupReportToLocalDataStore(TargetSubscriptionKey,
                                                                               TargetAppID,
                                                                               TargetSessionKey,
                                                                               TargetReportKey,
                                                                               TargetReport)


            ' The report header is uploaded as blob metadata through ReportHeaderToMetaData.
            ' GetReportHeadersFromDataStore later rebuilds headers from that metadata with
            ' ReportHeaderFromMetaData, so both conversions must stay in step.
            If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then

                UploadFileToCloudDataStore(ReportToDataStoreFileName(TargetReport),
                                           DataStoreReportFolderName(TargetSubscriptionKey,
                                                                     TargetAppID,
                                                                     TargetSessionKey),
                                           ReportHeaderToMetaData(TargetReport.ToReportHeader))

            End If


        Catch ex As Exception

            ' Errors from both the local write and the upload end up here, labelled with this
            ' method's name.
            HandleException("SerializeWeightedCorrectPerSlideBySlideGroupReportToDataStore()", ex)

        End Try


    End Sub

    ''' <summary>
    ''' Reads always go through the local store. In Cloud mode the report file is first downloaded
    ''' into the local report folder and then read from disk like a local-only report.
    ''' </summary>
    Public Function DeserializeWeightedCorrectPerSlideBySlideGroupReportFromDataStore(TargetSubscriptionKey As String,
                                                                                      TargetAppID As String,
                                                                                      TargetSessionKey As String,
                                                                                      TargetReportKey As String) As OutcomesModels.WeightedCorrectPerSlideBySlideGroupReport

        Dim RetVal As OutcomesModels.WeightedCorrectPerSlideBySlideGroupReport

        ' The local read below sits outside this Try, so it still runs after a download failure
        ' whenever HandleException returns.
        If DataStoreLocation = DataStoreLocationEnumeration.Cloud Then

            Try

                DownloadFileFromCloudDataStore(ReportKeyToDataStoreFileName(TargetReportKey),
                                               Me.LocalPathRelativeToRoot & "\" & DataStoreReportFolderName(TargetSubscriptionKey,
                                                                                                            TargetAppID,
                                                                                                            TargetSessionKey))

            Catch ex As Exception

                ' The label carries the derived file name, so a log entry shows which report file
                ' failed to download.
                HandleException("DeserializeWeightedCorrectPerSlideBySlideGroupReportFromDataStore()-->DownloadFileFromCloudDataStore(" & ReportKeyToDataStoreFileName(TargetReportKey) & ")",
                                ex)

            End Try

        End If

        Try
            ' A missing local file gives Nothing here, not an empty report, because the file
            ' reader returns Nothing when the file does not exist.
            RetVal = DeserializeWeightedCorrectPerSlideBySlideGroupReportFromLocalDataStore(TargetSubscriptionKey,
                                                                                            TargetAppID,
                                                                                            TargetSessionKey,
                                                                                            TargetReportKey)
        Catch ex As Exception

            HandleException("DeserializeWeightedCorrectPerSlideBySlideGroupReportFromDataStore()-->DeserializeWeightedCorrectPerSlideBySlideGroupReportFromLocalDataStore()",
                            ex)
        End Try


        Return RetVal


    End Function

    ''' <summary>
    ''' Builds the path root, delimiter, session folder, delimiter, reports folder, then the file
    ''' name, creates any missing folders and writes the report. The session folder is always
    ''' computed as an Active PollingSession, whatever session the key belongs to.
    ''' </summary>
    Private Sub SerializeWeightedCorrectPerSlideBySlideGroupReportToLocalDataStore(TargetSubscriptionKey As String,
                                                                                   TargetAppID As String,
                                                                                   TargetSessionKey As String,
                                                                                   TargetReportKey As String,
                                                                                   TargetReport As OutcomesModels.WeightedCorrectPerSlideBySlideGroupReport)

        Try

            Dim DataStorePath As String

            'Build out local filesystem path to target report location

            'Start at base of local file store
            DataStorePath = Me.SessionsDataStoreRootFolderName & DataStorePathDelimiter

            'Append the containing session for the report file
            DataStorePath = DataStorePath & DataStoreSessionFolderName(TargetSubscriptionKey,
                                                                       TargetAppID,
                                                                       TargetSessionKey,
                                                                       Session.SessionTypeEnumeration.PollingSession,
                                                                       Session.SessionState.Active)

            'Append the containing reports folder for the report file
            DataStorePath = DataStorePath & DataStorePathDelimiter & Me.DataStoreSessionReportsFolderName

            'Ensure that a location exists to store report
            If My.Computer.FileSystem.DirectoryExists(DataStorePath) = False Then

                ' CreateDirectory also creates any missing parent folders. Without this step,
                ' File.Create in the file writer would fail on a new session.
                My.Computer.FileSystem.CreateDirectory(DataStorePath)

            End If

            'Store report
            Dim FileName As String = DataStorePath & DataStorePathDelimiter & ReportKeyToDataStoreFileName(TargetReport.ReportKey)
            ' The named arguments make the parameter order of the writer, report first and path
            ' second, irrelevant here.
            SerializeWeightedCorrectPerSlideBySlideGroupReportToFile(TargetFilePath:=FileName,
                                                                     TargetReport:=TargetReport)

        Catch ex As Exception
            HandleException("SerializeWeightedCorrectPerSlideBySlideGroupReportToLocalDataStore()", ex)
        End Try


    End Sub

    ''' <summary>
    ''' Builds the read path from DataStoreReportFolderName rather than the session-folder and
    ''' reports-folder pieces the writer uses. Both must lead to the same folder for a report
    ''' written here to be found.
    ''' </summary>
    Private Function DeserializeWeightedCorrectPerSlideBySlideGroupReportFromLocalDataStore(TargetSubscriptionKey As String,
                                                                                            TargetAppID As String,
                                                                                            TargetSessionKey As String,
                                                                                            TargetReportKey As String) As OutcomesModels.WeightedCorrectPerSlideBySlideGroupReport

        ' This new instance is replaced by whatever the file reader returns, Nothing included. It
        ' is only returned when building the path or reading throws and HandleException returns.
        Dim ReportObject As New OutcomesModels.WeightedCorrectPerSlideBySlideGroupReport

        Try
            'Build out local filesystem path to target report location


            Dim FilePath As String

            'Start at base of local file store
            Dim DataStorePath As String = Me.SessionsDataStoreRootFolderName & DataStorePathDelimiter


            'Append the containing reports folder for the report file
            DataStorePath = DataStorePath & DataStoreReportFolderName(TargetSubscriptionKey,
                                                                      TargetAppID,
                                                                      TargetSessionKey)

            FilePath = DataStorePath & DataStorePathDelimiter & ReportKeyToDataStoreFileName(TargetReportKey)

            ' The full path is passed unscrubbed. The writer runs its path through
            ' ScrubbedForUseAsPathValue, so a round trip needs both paths to come out as the same
            ' string.
            ReportObject = DeserializeWeightedCorrectPerSlideBySlideGroupReportFromFile(FilePath)

        Catch ex As Exception
            HandleException("DeserializeWeightedCorrectPerSlideBySlideGroupReportFromLocalDataStore()", ex)
        End Try

        Return ReportObject

    End Function

    ''' <summary>
    ''' File.Create overwrites an existing file of the same name, so saving a report again with the
    ''' same key replaces the earlier copy.
    ''' </summary>
    Private Sub SerializeWeightedCorrectPerSlideBySlideGroupReportToFile(TargetReport As OutcomesModels.WeightedCorrectPerSlideBySlideGroupReport,
                                                                         TargetFilePath As String)

        Try

            'Store report
            Using sw As Stream = File.Create(ScrubbedForUseAsPathValue(TargetFilePath))

                ' Serialization sets no binder. Only reading needs one, to resolve the stored type
                ' names.
                Dim bf As Runtime.Serialization.Formatters.Binary.BinaryFormatter = New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bf.Serialize(sw,
                             TargetReport)

            End Using


        Catch ex As Exception
            ' Wraps the cause as InnerException, so callers see a single exception type labelled
            ' with this method.
            Throw New Exception("Unable to store Report. [SerializeWeightedCorrectPerSlideBySlideGroupReportToFile()] ", ex)
        End Try


    End Sub

    ''' <summary>
    ''' Follows the same pattern as the ResponsesPerAnswerReport reader: Nothing for a missing file,
    ''' and the binder set before Deserialize.
    ''' </summary>
    Private Function DeserializeWeightedCorrectPerSlideBySlideGroupReportFromFile(TargetFileName As String) As OutcomesModels.WeightedCorrectPerSlideBySlideGroupReport

        Dim ReportObject As OutcomesModels.WeightedCorrectPerSlideBySlideGroupReport = Nothing

        Try

            If File.Exists(TargetFileName) = True Then

                Using sr As Stream = File.OpenRead(TargetFileName)

                    Dim bf As Runtime.Serialization.Formatters.Binary.BinaryFormatter = New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    bf.Binder = New ReportSerializationBinder

                    ' A file holding any other report type fails the cast and is reported as
                    ' "Unable to retrieve Report".
                    ReportObject = CType(bf.Deserialize(sr), OutcomesModels.WeightedCorrectPerSlideBySlideGroupReport)

                End Using

            End If
        Catch ex As Exception

            Throw New Exception("Unable to retrieve Report. [DeserializeWeightedCorrectPerSlideBySlideGroupReportFromFile()] ", ex)

        End Try

        Return ReportObject

    End Function

    ''' <summary>
    ''' Lists the blobs under a session's report folder in the default container and rebuilds each
    ''' ReportHeader from that blob's metadata, with its full URL added. It does not check
    ''' DataStoreLocation, so it always queries blob storage.
    ''' </summary>
    Public Function GetReportHeadersFromDataStore(TargetSubscriptionKey As String,
                                                  TargetAppID As String,
                                                  TargetSessionKey As String) As BindingList(Of ReportHeader)

        ' Stays an empty list when anything in the Try fails and HandleException returns.
        Dim RetVal As New BindingList(Of ReportHeader)

        Try

            ' Headers are collected in a separate list and handed over only after the loop ends,
            ' so callers get either every header or none.
            Dim RetList As New BindingList(Of ReportHeader)
            Dim reportHeaders As BindingList(Of BlobHeader)


            Dim ReportFolder As String = String.Empty


            ' This is the same folder string the cloud download uses, local relative root,
            ' backslash, report folder, so listing and downloading address the same blobs.
            ReportFolder = Me.LocalPathRelativeToRoot & "\" & Me.DataStoreReportFolderName(TargetSubscriptionKey,
                                                                                            TargetAppID,
                                                                                            TargetSessionKey)


            ' Only headers are listed here; the report bodies themselves are not downloaded.
            reportHeaders = Me.MyBlobManager.GetBlobHeaders(Me.MyBlobManager.DefaultAzureRootContainer,
                                                            ReportFolder)


            Dim md As Collections.Specialized.NameValueCollection


            For Each rptBlobHead In reportHeaders


                ' This costs one metadata request per blob, so the number of requests grows with
                ' the number of reports in the session.
                md = GetMetaDataFromCloudDataStore(rptBlobHead.BlobFileName,
                                                   rptBlobHead.BlobPathRelativeToRoot)


                ' The metadata read here is what ReportHeaderToMetaData wrote during the upload.
                Dim rh As ReportHeader = ReportHeaderFromMetaData(md)

                ' AbsoluteUri gives the full, escaped URL string of the blob.
                rh.ReportURL = Me.MyBlobManager.GetBlobUri(rptBlobHead.BlobFileName,
                                                           rptBlobHead.BlobPathRelativeToRoot).AbsoluteUri


                RetList.Add(rh)


            Next


            RetVal = RetList


        Catch ex As Exception

            HandleException("GetReportHeadersFromDataStore()", ex)

        End Try

        Return RetVal

    End Function

#End Region

#Region "File Mover"

    ''' <summary>
    ''' Moves a folder tree, overwriting files that already exist at the destination. When
    ''' MoveDirectory raises an IOException whose message contains the given phrase, the method
    ''' falls back to copying and then deleting. Any other IOException goes to the caller, and so
    ''' does every other exception type, since only IOException is caught.
    ''' </summary>
    Private Sub TryMoveDirectory(SourceFolder As String, DestinationFolder As String)

        Try
            My.Computer.FileSystem.MoveDirectory(SourceFolder,
                                                 DestinationFolder,
                                                 True)
        Catch ex As IO.IOException

            ' The match is on message text, ignoring case, so only that one wording triggers the
            ' fallback.
            If ex.Message.IndexOf("Could not complete operation on some files and directories", StringComparison.OrdinalIgnoreCase) >= 0 Then

                CopyAndDeleteDirectory(SourceFolder,
                                       DestinationFolder)

            Else

                ' Any IOException with different wording is passed on to the caller unchanged.
                Throw ex

            End If

        End Try


    End Sub

    ''' <summary>
    ''' Copies with overwrite first and deletes the source only afterwards, so a failed copy leaves
    ''' the source in place. If the recursive delete raises an IOException, each subfolder is
    ''' deleted on its own and then the root is deleted again. An error on that second pass goes to
    ''' the caller.
    ''' </summary>
    Private Sub CopyAndDeleteDirectory(SourceFolder As String, DestinationFolder As String)

        My.Computer.FileSystem.CopyDirectory(SourceFolder, DestinationFolder, True)

        Try

            System.IO.Directory.Delete(SourceFolder, True)

        Catch ex As IO.IOException

            Dim SubFolders() As String


            ' Only the immediate subfolders are listed; each one is deleted recursively.
            SubFolders = System.IO.Directory.GetDirectories(SourceFolder)

            For Each SourceSubFolder In SubFolders

                System.IO.Directory.Delete(SourceSubFolder, True)

            Next

            ' Retries the root last, once its subfolders are gone.
            System.IO.Directory.Delete(SourceFolder, True)

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Copies the response fields one to one. SelectedAnswerOrdinal becomes AnswerOrdinal and
    ''' RecordedDateTime becomes Date.
    ''' </summary>
    Private Function ToParticipantResponseViewModel(responseObj As Response) As ParticipantResponseViewModel

        Return New ParticipantResponseViewModel With
            {
            .AnswerOrdinal = responseObj.SelectedAnswerOrdinal,
            .Date = responseObj.RecordedDateTime,
            .KeypadId = responseObj.KeypadID,
            .ParticipantKey = responseObj.ParticipantKey,
            .VideoTime = responseObj.VideoTime
            }
    End Function

    ''' <summary>
    ''' Keeps the input order, one view model per response.
    ''' </summary>
    Private Function ToParticipantResponsesViewModel(responses As BindingList(Of Response)) As List(Of ParticipantResponseViewModel)

        Dim RetVal As List(Of ParticipantResponseViewModel) = New List(Of ParticipantResponseViewModel)()

        For Each currentResponse In responses

            RetVal.Add(ToParticipantResponseViewModel(currentResponse))

        Next

        Return RetVal

    End Function

    ''' <summary>
    ''' Maps a slide to a SlideViewModel for consumption by APIs
    ''' </summary>
    Private Function ToPolledSlideViewModel(polledSlide As Poll, TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String,
                           TargetSessionType As Session.SessionTypeEnumeration, State As Session.SessionState,
                           Optional ByVal slideType As Slide.SlideTypeEnumeration = Slide.SlideTypeEnumeration.Slide, Optional ByRef sessionData As Session = Nothing) As PolledSlideViewModel

        ' Poll timing and counts come from the Poll, the voting rules from the slide's Question,
        ' the responses from the local store, and the images from the resources folder.
        Dim RetVal = New PolledSlideViewModel()

        ' Responses are read from the Results collection unless the slide is a MultiVoteSlide,
        ' which reads from Selections.
        Dim responseCollection = Slide.ResponseCollectionTypeEnumeration.Results

        If slideType.Equals(Slide.SlideTypeEnumeration.MultiVoteSlide) Then
            responseCollection = Slide.ResponseCollectionTypeEnumeration.Selections
        End If

        ' The slide is found by matching SlideOrdinal. sessionData must be passed and hold a slide
        ' with this ordinal, or reading .Question fails on Nothing.
        Dim pollQuestion = sessionData.Slides.
            Where(Function(x) x.SlideOrdinal.Equals(polledSlide.SlideOrdinal)).FirstOrDefault.Question
        ' Responses are looked up by PollOrdinal in the local store, whatever the store location.
        ' They are wrapped in a BindingList to suit the mapping helper.
        Dim responses = New BindingList(Of Response)(GetPollResponsesFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, polledSlide.PollOrdinal,
                                                                                        responseCollection, False, State))

        With RetVal
            .EndDate = polledSlide.PollDateTime
            .ParticipantsResponse = ToParticipantResponsesViewModel(responses)
            .PollAnswerCount = polledSlide.PollAnswerCount
            .PollOrdinal = polledSlide.PollOrdinal
            .SlideOrdinal = polledSlide.SlideOrdinal
            .StartDate = polledSlide.StartPollDateTime
            .DefinedPassPercentage = pollQuestion.PassingThreshold
            .IsCustomSubRulePercent = pollQuestion.IsCustomSubRulePercent
            .Rule = pollQuestion.VotingRule
            .ResultStatus = pollQuestion.ResultStatus
            .Notes = pollQuestion.Notes
            .IgnoreNonVoters = pollQuestion.IgnoreNonVoters
            .GridType = pollQuestion.GridType
            ' Images are looked up by slide ordinal, not poll ordinal, so every poll of the same
            ' slide gets the same images.
            .PolledSlideImages = GetPolledSlideImages(.SlideOrdinal, TargetSubscriptionKey, TargetAppID, TargetSessionKey, State)
            ' Video filters are never filled here, so every view model gets an empty list.
            .VideoFilters = New List(Of VideoFilterViewModel)()
        End With
        Return RetVal

    End Function

    ''' <summary>
    ''' Reads each file in the "Poll" plus slide ordinal folder under the session resources, for
    ''' example "...\Poll3" for slide 3, as a Base64 image entry. A missing folder gives an empty
    ''' list. The resources path is always resolved as a PollingSession.
    ''' </summary>
    Private Function GetPolledSlideImages(slideOrdinal As Integer, targetSubscriptionKey As String, targetAppId As String, targetSessionKey As String, State As Session.SessionState) As List(Of PolledSlideImageViewModel)
        Dim RetVal As List(Of PolledSlideImageViewModel) = New List(Of PolledSlideImageViewModel)
        Dim slideImages As PolledSlideImageViewModel = Nothing
        Dim filePath As String = String.Empty
        Dim filePathDir As String = GetSessionResourcesFolderAbsolutePath(targetSubscriptionKey, targetAppId, targetSessionKey, Session.SessionTypeEnumeration.PollingSession, State) & "\Poll" & slideOrdinal
        If Directory.Exists(filePathDir) Then
            For Each fileName As String In Directory.GetFiles(filePathDir)
                slideImages = New PolledSlideImageViewModel()
                ' Takes the text after the last backslash. For "...\Poll3\Image2.jpg" that is
                ' "Image2.jpg", which the next line turns into the ordinal "2".
                Dim imagePath As String() = fileName.Split("\"c)
                filePath = imagePath(imagePath.Length - 1)
                ' Both Replace calls are case-sensitive. A name like "Photo.PNG" is kept whole as
                ' the ordinal, and ImageType is still set to "jpg".
                slideImages.ImageOrdinal = filePath.Replace("Image", "").Replace(".jpg", "")
                slideImages.ImageType = "jpg"
                ' Directory.GetFiles guarantees no order, so entries can arrive in any order;
                ' callers should use ImageOrdinal, not list position.
                slideImages.ImageBase64 = GetImageBase64String(fileName)
                RetVal.Add(slideImages)
            Next
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Returns the Base64 form of the whole file. A missing file gives an empty string, and so does
    ''' an empty file.
    ''' </summary>
    Private Function GetImageBase64String(imagePath As String) As String
        Dim RetVal As String = String.Empty
        If (File.Exists(imagePath)) Then
            Dim byteArray() As Byte = File.ReadAllBytes(imagePath)
            If byteArray IsNot Nothing Then
                RetVal = Convert.ToBase64String(byteArray)
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Maps a slide to its view model and attaches the slide image from "Slide" plus ordinal plus
    ''' ".jpg" in the session resources folder. For example, slide 4 reads "...\Slide4.jpg".
    ''' </summary>
    Private Function ToSlideViewModel(ByRef _Slide As Slide, subKey As String, webAppId As String, sessionKey As String, sessionType As Session.SessionTypeEnumeration, state As Session.SessionState) As SlideViewModel
        Dim RetVal As SlideViewModel = New SlideViewModel()

        With RetVal

            .SlideOrdinal = _Slide.SlideOrdinal
            ' CStr on an enum value gives its underlying number as text, not the member name.
            .SlideType = CStr(_Slide.SlideType)
            .MasterSlideKey = _Slide.MasterSlideKey
            .ImageType = "JPG"
            .Questions = ToQuestionViewModel(_Slide.Question)
            ' True only for MustVote; any other disposition maps to False.
            .IsMustVote = (_Slide.PollingDisposition = Slide.PollingDispositionEnumeration.MustVote)

            ' The multi-vote fields are set only for MultiVoteSlide; on other slide types they
            ' keep their defaults.
            If _Slide.SlideType = Slide.SlideTypeEnumeration.MultiVoteSlide Then
                .IsMultiVote = True
                .AllowRepeatSelection = _Slide.AllowRepeatSelection
                .MaxParticipantResponse = _Slide.MaxParticipantResponse
                ' Only Variable maps to "Variable"; every other value maps to "Fixed".
                .MaxParticipantResponseType = If(_Slide.MaxResponseType = Slide.MaxResponseTypeEnumeration.Variable, "Variable", "Fixed")
            End If

            ' Any exception while resolving or reading the image is swallowed, so ImageBase64
            ' keeps its default value. A missing file gives an empty string.
            Try
                .ImageBase64 = GetImageBase64String(GetSessionResourcesFolderAbsolutePath(subKey, webAppId, sessionKey, sessionType, state) & "\Slide" & _Slide.SlideOrdinal & ".jpg")
            Catch ex As Exception
            End Try

        End With


        Return RetVal

    End Function

    ''' <summary>
    ''' Each slide holds one Question, so the list always has exactly one entry.
    ''' </summary>
    Private Function ToQuestionViewModel(targetQuestion As Question) As List(Of QuestionViewModel)

        Dim RetVal As List(Of QuestionViewModel) = New List(Of QuestionViewModel)

        RetVal.Add(New QuestionViewModel With
            {
            .Answers = ToAnswerViewModel(targetQuestion.Answers),
            .DefinedPassPercentage = targetQuestion.PassingThreshold,
            .IsCustomSubRulePercent = targetQuestion.IsCustomSubRulePercent,
            .Rule = targetQuestion.VotingRule,
            .Text = targetQuestion.QuestionText,
            .ResultStatus = targetQuestion.ResultStatus,
            .Notes = targetQuestion.Notes,
            .IgnoreNonVoters = targetQuestion.IgnoreNonVoters,
            .GridType = targetQuestion.GridType
            })
        Return RetVal
    End Function

    ''' <summary>
    ''' Single-answer overload, used by the list overload below.
    ''' </summary>
    Private Function ToAnswerViewModel(ByRef targetAnswer As Answer) As AnswerViewModel

        Return New AnswerViewModel With
            {
              .AnswerGroupId = targetAnswer.AnswerGroupID,
              .AnswerIsCorrect = targetAnswer.AnswerIsCorrect,
              .AnswerOrdinal = targetAnswer.AnswerOrdinal,
              .AnswerPoints = targetAnswer.AnswerPoints,
              .AnswerText = targetAnswer.AnswerText,
              .AnswerWeight = targetAnswer.AnswerWeight,
              .OrdinalLabelType = targetAnswer.OrdinalLabelType
            }

    End Function


    ''' <summary>
    ''' Maps answers one by one and keeps their order.
    ''' </summary>
    Private Function ToAnswerViewModel(ByRef targetAnswers As BindingList(Of Answer)) As List(Of AnswerViewModel)

        Dim RetVal As List(Of AnswerViewModel) = New List(Of AnswerViewModel)()

        For Each currentAnswer In targetAnswers

            RetVal.Add(ToAnswerViewModel(currentAnswer))

        Next

        Return RetVal

    End Function

    ''' <summary>
    ''' Keeps the slide order and passes the same session context to every slide.
    ''' </summary>
    Private Function ToSlidesViewModel(ByRef slides As BindingList(Of Slide), subKey As String, webAppId As String, sessionKey As String, sessionType As Session.SessionTypeEnumeration, state As Session.SessionState) As List(Of SlideViewModel)

        Dim RetVal As List(Of SlideViewModel) = New List(Of SlideViewModel)

        For Each currentSlide In slides

            RetVal.Add(ToSlideViewModel(currentSlide, subKey, webAppId, sessionKey, sessionType, state))

        Next

        Return RetVal

    End Function

    ''' <summary>
    ''' Slide type is read by position, SlideOrdinal minus 1, so ordinal 1 maps to index 0. This
    ''' assumes Slides is ordered by ordinal starting at 1. The per-poll mapper instead looks the
    ''' slide up by matching ordinal. The session type passed on is always PollingSession;
    ''' TargetSessionType is not forwarded.
    ''' </summary>
    Private Function ToPolledSlidesViewModel(ByRef sessionData As Session, TargetSubscriptionKey As String, TargetAppID As String, TargetSessionKey As String,
                           TargetSessionType As Session.SessionTypeEnumeration, State As Session.SessionState) As List(Of PolledSlideViewModel)

        Dim RetVal As List(Of PolledSlideViewModel) = New List(Of PolledSlideViewModel)()

        For Each polledSlide In sessionData.Polls
            Dim slideType As Slide.SlideTypeEnumeration = sessionData.Slides(polledSlide.SlideOrdinal - 1).SlideType
            ' sessionData is passed so the mapper can find the slide's Question.
            RetVal.Add(ToPolledSlideViewModel(polledSlide, TargetSubscriptionKey,
                                         TargetAppID, TargetSessionKey,
                                         Session.SessionTypeEnumeration.PollingSession,
                                         State, slideType, sessionData))

        Next

        Return RetVal

    End Function

    ''' <summary>
    ''' When ParticipantKey is longer than Txt_LengthOfParticipantKey, FN and LN replace FirstName
    ''' and LastName. ParticipantKey must not be Nothing, since its Length is read.
    ''' </summary>
    Private Function ToPollingParticipant(ByRef participantObj As Participant) As PollingParticipantViewModel

        Dim RetVal As PollingParticipantViewModel = New PollingParticipantViewModel()

        Dim firstName As String = participantObj.FirstName
        Dim lastName As String = participantObj.LastName

        If participantObj.ParticipantKey.Length > Txt_LengthOfParticipantKey Then
            firstName = participantObj.FN
            lastName = participantObj.LN
        End If

        RetVal.ParticipantKey = participantObj.ParticipantKey
        RetVal.FirstName = firstName
        RetVal.LastName = lastName
        ' The unique id is the participant key itself.
        RetVal.ParticipantUniqueId = participantObj.ParticipantKey

        Return RetVal

    End Function

    Private Function ToPollingParticipants(ByRef participants As BindingList(Of Participant)) As List(Of PollingParticipantViewModel)

        Dim RetVal As List(Of PollingParticipantViewModel) = New List(Of PollingParticipantViewModel)

        For Each currentParticipant In participants

            RetVal.Add(ToPollingParticipant(currentParticipant))

        Next

        Return RetVal

    End Function

    ''' <summary>
    ''' Returns the polling session's metadata pairs that are new or changed compared with the
    ''' template session. With no template, every pair is returned. A key missing from the template
    ''' is returned, and so is a key whose value differs. For example, template {A=1, B=2} against
    ''' polling {A=1, B=3, C=4} gives B=3 and C=4. Pairs found only in the template are not
    ''' reported.
    ''' </summary>
    Public Function GetUpatedMetaDataViewModels(sessionKey As Integer, pollingSession As Session, templateSession As Session) As List(Of AddPolledTemplateMetaDataViewModel)

        Dim RetVal As List(Of AddPolledTemplateMetaDataViewModel) = New List(Of AddPolledTemplateMetaDataViewModel)()

        For Each item In pollingSession.MetadataKeyValuePairs

            Dim isUpdated As Boolean = templateSession Is Nothing

            If Not isUpdated Then
                ' Keys are compared with Equals, which is case-sensitive, so "Dept" and "dept"
                ' count as different keys.
                Dim templatePair As MetadataKeyValuePair = templateSession.MetadataKeyValuePairs.FirstOrDefault(Function(x) x.MetadataKey.Equals(item.MetadataKey))
                If templatePair IsNot Nothing Then
                    isUpdated = templatePair.MetadataValue <> item.MetadataValue
                Else
                    isUpdated = True
                End If
            End If

            If isUpdated Then
                ' Every returned entry is marked not required, with ValueType 0.
                RetVal.Add(New AddPolledTemplateMetaDataViewModel() With {.PollingDataId = sessionKey, .MetaDataKey = item.MetadataKey, .MetaDataValue = item.MetadataValue, .IsRequired = False, .ValueType = 0})
            End If
        Next

        Return RetVal

    End Function

#Region "Work with System-Generated Tags"
    ''' <summary>
    ''' Keeps only tags whose Name matches a SystemGeneratedTags entry, using the first match's
    ''' TagId. Unmatched tags are dropped, and a repeated input tag yields a repeated entry.
    ''' CreatedById is set to the subscription id.
    ''' </summary>
    Private Function ToPollingDataTag(tags As List(Of PollModels.Tag), targetSubscriptionId As Integer) As List(Of AddPollingDataTagViewModel)

        Dim RetVal As List(Of AddPollingDataTagViewModel) = New List(Of AddPollingDataTagViewModel)()
        Dim matchedTag As TagGetViewModel

        For Each currentTag As PollModels.Tag In tags
            matchedTag = SystemGeneratedTags.FirstOrDefault(Function(x) x.Name.Equals(currentTag.Name))
            If matchedTag IsNot Nothing Then
                RetVal.Add(New AddPollingDataTagViewModel With {.TagId = matchedTag.TagId, .CreatedById = targetSubscriptionId})
            End If
        Next

        Return RetVal
    End Function
#End Region

End Class
