' Moves sessions between the local data store and the cloud voting API, and changes their
' lifecycle state. Upload runs as a resumable state machine on the session's SyncStatus: each
' advance is persisted to the local store, so a later call resumes where the last one stopped, and
' a synced session is then renamed to its cloud key. Downloads stage the session and its media
' under a TEMP subfolder of the destination, move that tree into place with TryMoveDirectory, and
' delete TEMP in a Finally. Archive, restore and delete all go through UpdateSessionState, which
' changes the state in _Repo and then moves the session folder to the new state's folder.
Imports System.IO
Imports System.Threading
Imports CloudVoteAPIClientLibrary
Imports MelreTor.ViewModels.Polling
Imports LoggingLibrary
Imports CloudVoteAPIViewModels
Imports CloudVotePathsLocator
Imports MelreTor.ViewModels.Template
Imports PollModels

Partial Public Class SessionsDataStore
    Inherits GenericDataStore

    ''' <summary>
    ''' Uploads one local PollingSession session in resumable steps driven by SyncStatus: None uploads the
    ''' data, PreVote uploads metadata, and PostVote marks it synced. Returns the new cloud key only
    ''' when step 1 succeeds in this call; otherwise it returns 0, including after an exception.
    ''' TemplateSession and MasterSession sessions fall through with no action.
    ''' </summary>
    Public Function MoveSessionToCloudDataStore(ByVal TargetSubscriptionId As Integer, ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetSessionType As Session.SessionTypeEnumeration, state As Session.SessionState, keepLocalReports As Boolean, Optional DoNotKeepLocalReportsData As Boolean = False) As Integer
        ' Declared outside the Try so the Catch can persist a half-finished upload.
        Dim pollSession As Session = Nothing
        Dim intNewSessionKey As Integer = 0
        ' Defaults to False and becomes True only when a metadata upload is attempted and
        ' rejected, so sessions that send no metadata pass step 2.
        Dim bMetadataUploadFailed As Boolean
        Try
            _Loger.LogInformation("MoveSessionToCloudDataStore", "started")
            Dim polledDataViewModel As PolledDataViewModel = Nothing
            Dim bSessionUploadSuccess As Boolean = True

            If Me.DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
                Select Case TargetSessionType
                    Case Session.SessionTypeEnumeration.TemplateSession

                    Case Session.SessionTypeEnumeration.PollingSession

                        '-- If the local session key is 0 then this is a brand new session not online yet and uploading it will return a new cloud key and rename the local session key.
                        If Not TargetSessionKey.Equals("0") Then
                            ' Keys are zero-padded to six digits, e.g. "42" becomes "000042"; the
                            ' "0" key is left unpadded.
                            TargetSessionKey = TargetSessionKey.PadLeft(6, "0")
                        End If
                        ' If this throws, pollSession stays Nothing and the Catch persists
                        ' nothing.
                        pollSession = DeserializeSessionFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, state)

                        '-- ignore if the session is allready synced
                        If Not pollSession.IsSynced Then
                            '-- Step 1 : upload the session
                            If pollSession.SyncStatus = Session.SyncStatusEnumeration.None Then

                                '-- The local session should behave like a polledDataVM for backward compatibility
                                polledDataViewModel = GetPolledDataViewModelFromLocalStore(TargetSubscriptionId, TargetSubscriptionKey, TargetAppID, TargetSessionKey, pollSession, state)
                                ' The name and PollingDataId are taken from the deserialized
                                ' session, overriding whatever the view model held.
                                polledDataViewModel.SessionName = pollSession.SessionName
                                ' Integer.Parse throws on non-numeric text, which ends this call
                                ' before anything is uploaded.
                                polledDataViewModel.PollingDataId = Integer.Parse(pollSession.PollingDataId)

                                Dim templateId As Integer = polledDataViewModel.TemplateId
                                _Loger.LogInformation("MoveSessionToCloudDataStore", "Template Id: " & templateId)

                                ' With no template id, the template is uploaded first and the id
                                ' the API returns is stored on the view model before the polling
                                ' data goes up.
                                If templateId = Nothing Or templateId = 0 Then
                                    polledDataViewModel.TemplateId = _CloudVoteAPIClientObj.UploadTemplate(GetTemplateViewModelFromLocalStoreUsingPollSession(TargetSubscriptionKey, TargetAppID, TargetSessionKey, pollSession, state))
                                End If

                                ' If the template upload returned 0 or less, the polling data is
                                ' not sent, intNewSessionKey stays 0 and SyncStatus stays None, so
                                ' the call ends at the failure log and a later call starts again
                                ' at step 1.
                                If polledDataViewModel.TemplateId > 0 Then

                                    ' Each local non-polled question is copied with its notes,
                                    ' text and answers (ordinal and text only); a null or empty
                                    ' list leaves the view model's NonPolledTopics as built.
                                    If Not pollSession.NonPolledTopics Is Nothing AndAlso pollSession.NonPolledTopics.Count > 0 Then
                                        Dim nonPolledVms As New List(Of NonPolledQuestionViewModel)
                                        For Each nonPolled As PollModels.NonPolledQuestion In pollSession.NonPolledTopics
                                            Dim nonPolledVm As New NonPolledQuestionViewModel With {
                                                    .Notes = nonPolled.Notes,
                                                    .QuestionText = nonPolled.QuestionText,
                                                    .Answers = (From ans In nonPolled.Answers Select New MelreTor.ViewModels.Template.AnswerViewModel() With {.AnswerOrdinal = ans.AnswerOrdinal, .AnswerText = ans.AnswerText}).ToList
                                                }
                                            nonPolledVms.Add(nonPolledVm)
                                        Next
                                        polledDataViewModel.NonPolledTopics = nonPolledVms
                                    End If

                                    ' The result is the new cloud session key; 0 or less is
                                    ' treated below as a failed upload.
                                    intNewSessionKey = _CloudVoteAPIClientObj.UploadPollingData(polledDataViewModel)

                                End If
                                If intNewSessionKey > 0 Then
                                    ' The cloud key is stored on the session so step 2, the rename
                                    ' in step 4 and any resumed call can read it from the saved
                                    ' file.
                                    pollSession.PostSyncSessionKey = intNewSessionKey
                                    ' Advancing to PreVote lets step 2 run in this same call; if a
                                    ' later step throws, the Catch saves this state so the next
                                    ' call skips step 1.
                                    pollSession.SyncStatus = Session.SyncStatusEnumeration.PreVote

                                    _Loger.LogInformation("MoveSessionToCloudDataStore", "Sessionkey to upload: " & intNewSessionKey)
                                End If
                            End If

                            '-- Step 2 : Upload metadata
                            If pollSession.SyncStatus = Session.SyncStatusEnumeration.PreVote Then
                                ' Read from the session, not from intNewSessionKey, because a
                                ' session resumed at PreVote skips step 1 and intNewSessionKey is
                                ' then 0.
                                Dim sessionkey As String = pollSession.PostSyncSessionKey
                                Dim templateSession As Session
                                ' Metadata is sent only when the session has key/value pairs and
                                ' names a template session; otherwise nothing is sent and the
                                ' session still counts as synced.
                                If pollSession.MetadataKeyValuePairs.Count > 0 AndAlso Not String.IsNullOrEmpty(pollSession.TemplateSessionKey) Then
                                    ' The local template session supplies the template side of the
                                    ' metadata mapping built by GetUpatedMetaDataViewModels.
                                    templateSession = FindSessionFromLocalDataStore(TargetSubscriptionKey, TargetAppID, pollSession.TemplateSessionKey, Session.SessionTypeEnumeration.TemplateSession)

                                    Dim templateMetadataViewModel As List(Of AddPolledTemplateMetaDataViewModel) = GetUpatedMetaDataViewModels(sessionkey, pollSession, templateSession)
                                    ' An empty list skips the API call and leaves the failure flag
                                    ' False.
                                    If templateMetadataViewModel.Count > 0 Then
                                        bMetadataUploadFailed = Not _CloudVoteAPIClientObj.AddPolledTemplateMetaData(templateMetadataViewModel)
                                    End If
                                End If

                                ' When the metadata upload fails the status stays PreVote, is
                                ' saved in step 3, and the next call retries only step 2.
                                If Not bMetadataUploadFailed Then
                                    pollSession.SyncStatus = Session.SyncStatusEnumeration.PostVote
                                    pollSession.IsSynced = True
                                End If
                            End If
                            ' Anything past None is persisted; at None nothing was uploaded, so
                            ' nothing is saved.
                            If pollSession.SyncStatus <> Session.SyncStatusEnumeration.None Then
                                '-- Step 3 : commit changes
                                SerializeSessionToLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, pollSession, state)
                                '-- Step 4 : rename local session
                                If pollSession.IsSynced Then
                                    ' Renames the local session from its local key (e.g. "000042"
                                    ' or "0") to the cloud key, after serializing so the renamed
                                    ' copy already holds PostVote and IsSynced.
                                    RenameSessionInDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionType, TargetSessionKey, pollSession.PostSyncSessionKey, state)
                                End If
                            Else
                                _Loger.LogInformation("MoveSessionToCloudDataStore", "failed to upload session")
                            End If

                        End If

                        ' A synced session lives under its cloud key, whether it was renamed in
                        ' this call or in an earlier one.
                        If pollSession.IsSynced AndAlso Not keepLocalReports Then
                            ' Runs even when the session was synced before this call, so a call
                            ' with keepLocalReports False can retire an old synced session without
                            ' uploading anything.
                            UpdateSessionState(TargetSubscriptionKey, TargetAppID, pollSession.PostSyncSessionKey, TargetSessionType, state, Session.SessionState.SoftDeleted)
                        End If

                    Case Session.SessionTypeEnumeration.MasterSession

                End Select
            Else
                ' Reaches the Catch with pollSession still Nothing, so no progress is saved.
                Throw New Exception("Can only move session to cloud from a LOCAL data store.")
            End If
            _Loger.LogInformation("MoveSessionToCloudDataStore", "end")
        Catch ex As Exception
            'try to serialize progress made in case of an exception
            If pollSession IsNot Nothing Then
                ' Only a PreVote session is saved here, so the cloud key from step 1 is kept and
                ' the next call resumes at step 2 instead of uploading the polling data again.
                If pollSession.SyncStatus = Session.SyncStatusEnumeration.PreVote Then
                    SerializeSessionToLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, pollSession, state)
                End If
            End If
            HandleException("PublishSessionToCloudDataStore()", ex)
        End Try
    End Function

    'download my polls session from cloud  and save locally
    Public Sub MoveSessionFromCloudDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetSessionType As Session.SessionTypeEnumeration, State As Session.SessionState)
        Dim tempfolder As String = String.Empty
        Try

            If Me.DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
                'local session folder
                tempfolder = _LocalRootFolder & DataStorePathDelimiter & _LocalPathRelativeToRoot & DataStorePathDelimiter & DataStoreSessionsRootFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionType, State)


                ' tempfolder is the local sessions root for this subscription, app, type and
                ' state; each download stages into a TEMP subfolder there and moves the result in.
                ' MasterSession does nothing.
                Select Case TargetSessionType
                    Case Session.SessionTypeEnumeration.TemplateSession
                        DownloadTemplateSession(TargetSessionKey, tempfolder, TargetSubscriptionKey, TargetAppID, State)
                    Case Session.SessionTypeEnumeration.PollingSession
                        DownloadPollsSession(TargetSessionKey, tempfolder, TargetSubscriptionKey, TargetAppID, State)
                    Case Session.SessionTypeEnumeration.MasterSession

                End Select
            Else
                Throw New Exception("Can only move session from  cloud from a LOCAL data store.")
            End If
        Catch ex As ThreadAbortException
            ' A thread abort goes to HandleException; any other failure is only logged in the
            ' branch below.
            HandleException("MoveSessionFromCloudDataStore()", ex)
        Catch ex As System.Exception
            _Loger.LogException("SessionDataStore.MoveSessionFromCloudDataStore", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Downloads a polling session and its responses into the local store. GetPollSession returns a
    ''' dictionary with "session" and "polledSlidesDetail" entries; the slides come from the
    ''' template session, looked up locally as Active, then as Archived, then from the cloud.
    ''' </summary>
    Private Sub DownloadPollsSession(targetSessionKey As String, destinationLocalFolder As String, ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, State As Session.SessionState)

        Dim tempfolder As String = String.Empty
        Dim sessionFilePath As String = String.Empty
        Dim pollSession As Session = Nothing
        Dim dicsession As Dictionary(Of String, Object) = Nothing
        Dim pollSlidesDetailViewModel As List(Of PolledSlideDetailViewModel) = Nothing
        Dim responseObj As Response = Nothing
        Dim templateSession As Session = Nothing
        ' Fallback keypad numbers for responses with no keypad id; declared outside the loops, so
        ' numbering starts at 0 and runs across all slides of this download.
        Dim responseKey As Integer = 0
        ' Fallback participant numbers, counted separately from the keypad fallback.
        Dim participantKey As Integer = 0

        Try
            '-- Get poll session from cloud
            '-- GetPollSession do return a dictionary of two objects : session  and pollSlidesDetail
            dicsession = _CloudVoteAPIClientObj.GetPollSession(targetSessionKey)


            ' A missing dictionary or "session" entry ends the download with nothing saved; the
            ' Finally still clears TEMP.
            If dicsession IsNot Nothing AndAlso dicsession.ContainsKey("session") Then

                '-- get session
                If dicsession("session") IsNot Nothing Then
                    pollSession = dicsession("session")
                End If

                If pollSession IsNot Nothing Then
                    '-- set file path
                    Dim tempShortPath As String = destinationLocalFolder.Split(New String() {"/v1/"}, StringSplitOptions.None)(1)
                    ' destinationLocalFolder must contain "/v1/", otherwise the Split gives one
                    ' element and index 1 throws. For a folder ending in "/v1/mydata/sessions" and
                    ' key 42, baseFolder is "\TEMP\mydata/sessions", the session folder "\Ses42\",
                    ' the file "Session42.xml" and the response folder "\Ses42\Res\".
                    Dim baseFolder As String = "\TEMP\" & tempShortPath
                    Dim sessionFolder As String = "\Ses" & targetSessionKey & "\"
                    Dim sessionFileName As String = "Session" & targetSessionKey & ".xml"
                    Dim responseFolder As String = sessionFolder & "Res\"

                    sessionFilePath = destinationLocalFolder & baseFolder & sessionFolder & sessionFileName
                    Dim destinationSessionFilePath As String = destinationLocalFolder & sessionFolder & sessionFileName

                    ' Slide assets go into the Res folder of the TEMP copy so they move together
                    ' with the session.
                    Dim responseFolderTEMP As String = destinationLocalFolder & baseFolder & responseFolder
                    Dim responseFolderNonTEMP As String = destinationLocalFolder & responseFolder

                    Try
                        ' Lookup failures are swallowed so a missing local template falls through
                        ' to the next source.
                        templateSession = DeserializeSessionFromLocalDataStore(TargetSubscriptionKey, TargetAppID, pollSession.TemplateSessionKey, Session.SessionTypeEnumeration.TemplateSession, Session.SessionState.Active)
                    Catch
                    End Try

                    ' Order of sources: local Active, then local Archived, then the cloud API.
                    If templateSession Is Nothing Then
                        Try
                            templateSession = DeserializeSessionFromLocalDataStore(TargetSubscriptionKey, TargetAppID, pollSession.TemplateSessionKey, Session.SessionTypeEnumeration.TemplateSession, Session.SessionState.Archived)
                        Catch
                        End Try

                        If templateSession Is Nothing Then
                            templateSession = _CloudVoteAPIClientObj.GetTemplateSession(pollSession.TemplateSessionKey)
                        End If
                    End If

                    If templateSession IsNot Nothing Then
                        ' When no template is found, the session keeps whatever slides the cloud
                        ' sent.
                        pollSession.Slides = templateSession.Slides
                    End If

                    '-- save template session and all assets in temp folder
                    _Repo.SaveSession(TargetSubscriptionKey, TargetAppID, targetSessionKey, pollSession, DateTime.Now, State)

                    '-- download remaining assets
                    DownloadSlideImages(pollSession, responseFolderTEMP)

                    '-- get polled slides detail
                    '-- polledSlidesDetail contains all responses for all slides
                    If dicsession("polledSlidesDetail") IsNot Nothing Then
                        ' Each entry holds every participant response for one slide; each response
                        ' becomes a Response saved under that slide's PollOrdinal.
                        pollSlidesDetailViewModel = dicsession("polledSlidesDetail")

                        If pollSlidesDetailViewModel IsNot Nothing Then
                            For Each slide In pollSlidesDetailViewModel
                                For Each participant As ParticipantResponseViewModel In slide.ParticipantsResponse
                                    responseObj = New Response()

                                    With responseObj
                                        ' Two keypad-less responses on slide 1 and one on slide 2
                                        ' receive keypad numbers 0, 1 and 2.
                                        If participant.KeypadId Is Nothing Then
                                            .KeypadID = responseKey
                                            responseKey += 1
                                        Else
                                            .KeypadID = participant.KeypadId
                                        End If

                                        ' Participant keys fall back the same way using their own
                                        ' counter.
                                        If participant.ParticipantKey Is Nothing Then
                                            .ParticipantKey = participantKey
                                            participantKey += 1
                                        Else
                                            .ParticipantKey = participant.ParticipantKey
                                        End If


                                        .RecordedDateTime = participant.Date
                                        .SelectedAnswerOrdinal = participant.AnswerOrdinal

                                    End With
                                    '-- save to session
                                    _Repo.SaveResponse(TargetSubscriptionKey, TargetAppID, targetSessionKey, slide.PollOrdinal, responseObj, State)
                                Next
                            Next
                        End If

                    End If

                    '-- all good so we can move to the right folder
                    TryMoveDirectory(destinationLocalFolder & baseFolder, destinationLocalFolder)


                End If

            End If

        Catch ex As Exception
            ' On failure the staged files are not moved, and the Finally deletes them.
            HandleException("DownloadTemplateSession()", ex)
        Finally
            'clear temp folder
            tempfolder = destinationLocalFolder & "\TEMP\"
            ' TEMP is removed after success too, once its contents have moved; a failure to delete
            ' it is not caught here, unlike in DownloadTemplateSession.
            If Not String.IsNullOrEmpty(tempfolder) AndAlso My.Computer.FileSystem.DirectoryExists(tempfolder) Then
                My.Computer.FileSystem.DeleteDirectory(tempfolder, FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the local template settings when the cloud copy has none or when the local ones are
    ''' strictly newer; on equal LastModifiedDateTime the cloud settings stay. An exception, e.g.
    ''' from a null session, leaves cloudSession unchanged.
    ''' </summary>
    Private Sub RetainTemplateSettingsFromLocalSession(ByRef localSession As Session, ByRef cloudSession As Session)
        Try
            If localSession.TemplateSettings IsNot Nothing Then
                If cloudSession.TemplateSettings Is Nothing Then
                    cloudSession.TemplateSettings = localSession.TemplateSettings
                Else
                    If localSession.TemplateSettings.LastModifiedDateTime > cloudSession.TemplateSettings.LastModifiedDateTime Then
                        cloudSession.TemplateSettings = localSession.TemplateSettings
                    End If
                End If
            End If
        Catch
        End Try

    End Sub


    ''' <summary>
    ''' Downloads a template session, keeps newer local template settings, saves it with its image,
    ''' video and audio assets in the TEMP staging folder, then moves the staged tree into
    ''' destinationLocalFolder.
    ''' </summary>
    Private Sub DownloadTemplateSession(targetSessionKey As String, destinationLocalFolder As String, ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, State As Session.SessionState)
        Dim tempfolder As String = String.Empty
        Dim templateSession As Session = Nothing
        Try
            templateSession = _CloudVoteAPIClientObj.GetTemplateSession(targetSessionKey)
            If templateSession IsNot Nothing Then

                '-- set folders
                'v1/mydata/sessions/1820/template/ses-3850-887799/template.xml

                Dim tempShortPath As String = destinationLocalFolder.Split(New String() {"/v1/"}, StringSplitOptions.None)(1)

                ' Same layout as DownloadPollsSession: destinationLocalFolder must contain "/v1/",
                ' and the text after it names the staging subfolder under TEMP.
                Dim baseFolder As String = "\TEMP\" & tempShortPath
                Dim sessionFolder As String = "\Ses" & targetSessionKey & "\"
                Dim sessionFileName As String = "Session" & targetSessionKey & ".xml"
                Dim responseFolder As String = sessionFolder & "Res\"


                Dim destinationSessionFilePath As String = destinationLocalFolder & baseFolder & sessionFolder & sessionFileName
                Dim templateSessionFilePath As String = destinationLocalFolder & sessionFolder & sessionFileName

                Dim responseFolderTEMP As String = destinationLocalFolder & baseFolder & responseFolder
                Dim responseFolderNonTEMP As String = destinationLocalFolder & responseFolder

                '-- retain template localfileSettings
                Dim localTemplateSession As Session = Nothing
                ' A local copy under the same key and state may not exist; a failed read skips the
                ' settings merge.
                Try
                    localTemplateSession = _Repo.GetSession(TargetSubscriptionKey, TargetAppID, targetSessionKey, Session.SessionTypeEnumeration.TemplateSession, State)
                Catch
                End Try


                If localTemplateSession IsNot Nothing Then
                    ' Runs before SaveSession so the saved file carries the merged settings.
                    RetainTemplateSettingsFromLocalSession(localTemplateSession, templateSession)
                End If

                '-- save template session and all assets in temp folder
                _Repo.SaveSession(TargetSubscriptionKey, TargetAppID, targetSessionKey, templateSession, DateTime.Now, State)

                '-- download remaining assets
                DownloadSlideImages(templateSession, responseFolderTEMP)
                ' Templates also get video and audio assets; polling downloads fetch images only.
                DownloadSlideVideos(templateSession, responseFolderTEMP)
                DownloadSlideAudios(templateSession, responseFolderTEMP)

                '-- all good so we can move to the right folder
                TryMoveDirectory(destinationLocalFolder & baseFolder, destinationLocalFolder)


            End If

        Catch ex As Exception
            HandleException("DownloadTemplateSession()", ex)
        Finally
            'clear temp folder
            tempfolder = destinationLocalFolder & "\TEMP\"
            ' Deletion errors are swallowed so a locked TEMP folder does not raise from the
            ' Finally.
            If Not String.IsNullOrEmpty(tempfolder) AndAlso Directory.Exists(tempfolder) Then
                Try
                    My.Computer.FileSystem.DeleteDirectory(tempfolder, FileIO.DeleteDirectoryOption.DeleteAllContents)
                Catch
                End Try
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The session is moved to the SoftDeleted state through UpdateSessionState. This happens only when
    ''' the store location is Local.
    ''' </summary>
    Public Sub DeleteSession(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetSessionType As Session.SessionTypeEnumeration, State As Session.SessionState)
        Try
            If Me.DataStoreLocation = DataStoreLocationEnumeration.Local Then
                UpdateSessionState(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, State, Session.SessionState.SoftDeleted)
            Else
                ' On a cloud store the exception goes to HandleException below and no state
                ' changes.
                Throw New Exception("Can only delete session from a LOCAL data store.")
            End If
        Catch ex As Exception
            HandleException("DeleteSession()", ex)
        End Try


    End Sub

    ''' <summary>
    ''' Changes the session's state in _Repo, then moves its folder from the current state's folder
    ''' to the target state's. The repository update is skipped when the session is not available in
    ''' CurrentState, but the folder still moves if the old folder exists.
    ''' </summary>
    Private Sub UpdateSessionState(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetSessionType As Session.SessionTypeEnumeration, CurrentState As Session.SessionState, TargetState As Session.SessionState)
        Try

            If _Repo.IsSessionAvailable(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, CurrentState) Then
                _Repo.UpdateSessionState(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, CurrentState, TargetState)
            End If

            'update local folder
            Dim fromPath As String = SessionFolderAbsolutePath(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, CurrentState)

            ' With no folder under CurrentState there is nothing to move.
            If Directory.Exists(fromPath) Then
                Dim toPath As String = SessionFolderAbsolutePath(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, TargetState)
                ' A state with no folder of its own (Missing, UnSynchronized) leaves the folder where it is.
                If toPath <> fromPath Then TryMoveDirectory(fromPath, toPath)
            End If
        Catch ex As Exception
            HandleException("UpdateSessionState()", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Only TemplateSession and PollingSession sessions are archived. Other types do nothing.
    ''' </summary>
    Private Sub ArchiveSessionOnCloud(TargetSessionKey As String, ByVal TargetSessionType As Session.SessionTypeEnumeration)
        Try

            Select Case TargetSessionType
                Case Session.SessionTypeEnumeration.TemplateSession
                    _CloudVoteAPIClientObj.ArchiveTemplateSession(TargetSessionKey)
                Case Session.SessionTypeEnumeration.PollingSession
                    _CloudVoteAPIClientObj.ArchivePollingSession(TargetSessionKey)
            End Select

        Catch ex As Exception
            HandleException("ArchiveSessionOnCloud()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only TemplateSession and PollingSession sessions are restored. Other types do nothing.
    ''' </summary>
    Private Sub RestoreSessionOnCloud(TargetSessionKey As String, ByVal TargetSessionType As Session.SessionTypeEnumeration)
        Try

            Select Case TargetSessionType
                Case Session.SessionTypeEnumeration.TemplateSession
                    _CloudVoteAPIClientObj.RestoreTemplateSession(TargetSessionKey)
                Case Session.SessionTypeEnumeration.PollingSession
                    _CloudVoteAPIClientObj.RestorePollingSession(TargetSessionKey)
            End Select

        Catch ex As Exception
            HandleException("RestoreSessionOnCloud()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' On a local store the session is re-saved as Active with a fresh LastModifiedDate, then moved
    ''' to Archived. On a cloud store the cloud copy is archived first, then the local copy is read
    ''' and re-saved under the Archived state with no folder move.
    ''' </summary>
    Public Sub ArchiveSession(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetSessionType As Session.SessionTypeEnumeration)
        Try
            Dim targetSession As Session = Nothing

            If Me.DataStoreLocation = DataStoreLocationEnumeration.Local Then
                'i don't think archiving should happen on the local store since the session is not physically deletable and also must be accessible
                targetSession = DeserializeSessionFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Active)
                targetSession.LastModifiedDate = Now
                ' Saving before the state change puts the new modification date into the file that
                ' UpdateSessionState then moves.
                SerializeSessionToLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, targetSession, Session.SessionState.Active)
                UpdateSessionState(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Active, Session.SessionState.Archived)
            Else
                ' The cloud archive comes first; the local read below then uses the Archived
                ' state.
                ArchiveSessionOnCloud(TargetSessionKey, TargetSessionType)
                targetSession = DeserializeSessionFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Archived)
                targetSession.LastModifiedDate = Now
                SerializeSessionToLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, targetSession, Session.SessionState.Archived)
            End If

        Catch ex As Exception
            HandleException("ArchiveSession()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of ArchiveSession: on a local store the session is re-saved as Archived with a new
    ''' LastModifiedDate and moved to Active; on a cloud store the cloud copy is restored and the
    ''' local copy under Active is re-stamped.
    ''' </summary>
    Public Sub RestoreSession(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetSessionType As Session.SessionTypeEnumeration)
        Try
            Dim targetSession As Session = Nothing

            If Me.DataStoreLocation = DataStoreLocationEnumeration.Local Then
                'i don't think archiving should happen on the local store since the session is not physically deletable and also must be accessible
                targetSession = DeserializeSessionFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Archived)
                targetSession.LastModifiedDate = Now
                SerializeSessionToLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, targetSession, Session.SessionState.Archived)
                UpdateSessionState(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Archived, Session.SessionState.Active)
            Else
                RestoreSessionOnCloud(TargetSessionKey, TargetSessionType)
                targetSession = DeserializeSessionFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Active)
                targetSession.LastModifiedDate = Now
                SerializeSessionToLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, targetSession, Session.SessionState.Active)
            End If


        Catch ex As Exception
            HandleException("RestoreSession()", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Removes the polling data on the cloud by its PollingDataId; local files are not touched.
    ''' </summary>
    Public Sub DeletePollingSessionFromCloud(pollingDataId As Integer)
        Try
            _CloudVoteAPIClientObj.DeletePollingData(pollingDataId)
        Catch ex As Exception
            HandleException("DeletePollingSessionFromCloud()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty SessionHeader when the store is not Cloud or the read fails. Metadata is
    ''' read for the file named from the session key inside the Active-state session folder,
    ''' whatever state the session is in.
    ''' </summary>
    Private Function GetSessionHeaderFromCloudDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetSessionType As Session.SessionTypeEnumeration) As SessionHeader
        Dim returnsessionheader As New SessionHeader()
        Dim metaData As Specialized.NameValueCollection
        Try

            If Me.DataStoreLocation = DataStoreLocationEnumeration.Cloud Then
                metaData = GetMetaDataFromCloudDataStore(SessionKeyToDataStoreFileName(TargetSessionKey), LocalPathRelativeToRoot & "\" & DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Active))
                returnsessionheader = SessionHeaderFromMetaData(metaData)
            End If
        Catch ex As Exception
            HandleException("GetSessionHeaderFromCloudDataStore(" & SessionKeyToDataStoreFileName(TargetSessionKey) & ")", ex)
        End Try
        Return returnsessionheader
    End Function

    ''' <summary>
    ''' Reads the whole Active-state session and reduces it to its header; on failure an empty
    ''' SessionHeader is returned.
    ''' </summary>
    Private Function GetSessionHeaderFromLocalDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetSessionType As Session.SessionTypeEnumeration) As SessionHeader
        Dim sessionHeader As New SessionHeader()
        Try
            sessionHeader = DeserializeSessionFromDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Active).ToSessionHeader()
        Catch ex As Exception
            HandleException("GetSessionHeaderFromLocalDataStore()", ex)
        End Try
        Return sessionHeader
    End Function


End Class
