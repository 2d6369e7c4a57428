Imports System.ComponentModel
Imports Microsoft.VisualBasic.FileIO
Imports PollModels
Imports AzureBlobLibrary
Imports LoggingLibrary
Imports CloudVoteAPIClientLibrary
Imports MelreTor.ViewModels.Polling
Imports MelreTor.ViewModels.Tag

Partial Public Class SessionsDataStore
    Inherits GenericDataStore


#Region "            Globals"
    'Consts
    'creating it's own name for the resource file AND there is no way to force it to give this file a specific name
    'Session Resource File
    '   -PollingSummary.???
    'Poll File
    '   -PollingTool responses per answer

    ''' <summary>
    ''' This is the root segment shared by local folders and blob names; changing it moves every
    ''' stored path.
    ''' </summary>
    Private Const _LocalPathRelativeToRoot As String = "v1"
    'AutoProxy
    'IP of the proxy
    'port of the proxy
    'Credentials username
    'Credentials password

    Private SystemGeneratedTags As List(Of TagGetViewModel)

    Private _Repo As IRepository

#End Region

#Region "              Message Helpers"

    Private Function ToSessionMessage(ByRef messages As TextMessage) As PollingSessionMessageViewModel
        ' Only the recorded time and text are carried over; other message fields are dropped.
        Return New PollingSessionMessageViewModel() With {.Date = messages.RecordedDateTime, .Text = messages.Text}
    End Function

    Private Function ToSessionMessages(ByRef messages As BindingList(Of TextMessage)) As List(Of PollingSessionMessageViewModel)
        Dim result As New List(Of PollingSessionMessageViewModel)
        For Each message In messages
            result.Add(ToSessionMessage(message))
        Next
        Return result
    End Function

#End Region

#Region "              FILE and FOLDER NAME Management"

    '--------------------------------------------------------------------    SUBSCRIPTION LEVEL
    Private Function DataStoreSubscriptionFolderName(ByVal TargetSubscriptionKey As String) As String
        Dim Values As String = ""
        Try
            '           Folder:= "-Sub00001X"
            '           
            Values = DataStoreSubscriptionFolderNamePrefix + TargetSubscriptionKey

        Catch ex As Exception
            HandleException("DataStoreSubscriptionFolderName()", ex)
        End Try
        Return Values
    End Function

    Private Function SubscriptionKeyToDataStoreFileName(ByVal TargetSubscriptionKey As String) As String
        Dim Values As String = ""
        Try
            '           FILE:= "Sub00005.xml"
            '           
            Values = DataStoreSubscriptionFileNamePrefix + TargetSubscriptionKey + "." + DataStoreFileExtension

        Catch ex As Exception
            HandleException("SubscriptionKeyToDataStoreFileName()", ex)
        End Try
        Return Values
    End Function


    '-------------------------------------------------------------------------------------    RESOURCES 
    Private Function DataStoreResourceFolderName(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetSessionType As Session.SessionTypeEnumeration) As String
        Dim Values As String = ""
        Try
            '           Folder:= "Sub00001X\-Sess1XXXXXXXXXXXXXXXXXXXX-\Resources"
            '           
            Values = DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Active)
            Values += DataStorePathDelimiter + DataStoreSessionResourcesFolderName

        Catch ex As Exception
            HandleException("DataStoreResourceFolderName()", ex)
        End Try
        Return Values
    End Function

    '-------------------------------------------------------------------------------------    TEXT MESSAGES
    Private Function TextMessageToDataStoreFileName(ByVal TargetTextMessage As TextMessage) As String
        Dim Values As String = ""
        Try
            '           FILE:= "Sub00001X\-Sess1XXXXXXXXXXXXXXXXXXXX-\PollingResponse\-Poll-00000X\TextMessageXXXXX.xml"
            '           
            Values = DataStoreTextMessageFileNamePrefix + TargetTextMessage.TextMessageKey + "." + DataStoreFileExtension

        Catch ex As Exception
            HandleException("TextMessageToDataStoreFileName()", ex)
        End Try
        Return Values
    End Function

    Private Function DataStoreTextMessageFolderName(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, Optional ByVal State As Session.SessionState = Session.SessionState.Active) As String
        Dim Values As String = ""
        Try
            '           Folder:= "Sub00001X\-Sess1XXXXXXXXXXXXXXXXXXXX-\TextMessage"
            '           
            Values = DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, State)
            Values += DataStorePathDelimiter + DataStoreSessionTextMessagesFolderName

        Catch ex As Exception
            HandleException("DataStoreTextMessageFolderName()", ex)
        End Try
        Return Values
    End Function

    Private Function TextMessageKeyToDataStoreFileName(ByVal TargetTextMessageKey As String) As String
        Dim Values As String = ""
        Try
            '           FILE:= "Sub00001X\-Sess1XXXXXXXXXXXXXXXXXXXX-\TextMessage\TextMessageXXXX.xml"
            '           
            Values = DataStoreTextMessageFileNamePrefix + TargetTextMessageKey + "." + DataStoreFileExtension

        Catch ex As Exception
            HandleException("TextMessageKeyToDataStoreFileName()", ex)
        End Try
        Return Values
    End Function


    '-------------------------------------------------------------------------------------    REPORTS
    Private Function ReportToDataStoreFileName(ByVal TargetReport As Object) As String
        Dim Values As String = ""
        Try
            '           FILE:= "Sub00001X\-Sess1XXXXXXXXXXXXXXXXXXXX-\Reports\.Rpt.-00001X-.xml"
            '           
            Values = DataStoreReportFileNamePrefix & TargetReport.ReportKey & "." & DataStoreFileExtension

        Catch ex As Exception
            HandleException("ReportToDataStoreFileName()", ex)
        End Try
        Return Values
    End Function

    Private Function DataStoreReportFolderName(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String) As String
        Dim Values As String = ""
        Try
            '           Folder:= "Sub00001X\-Sess1XXXXXXXXXXXXXXXXXXXX-\Reports"
            '
            Values = DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)
            Values += DataStorePathDelimiter + DataStoreSessionReportsFolderName

        Catch ex As Exception
            HandleException("DataStoreReportFolderName()", ex)
        End Try
        Return Values
    End Function

    Private Function ReportKeyToDataStoreFileName(ByVal TargetReportKey As String) As String
        Dim Values As String = ""
        Try
            '           FILE:= "Sub00001X\-Sess1XXXXXXXXXXXXXXXXXXXX-\Reports\.Rpt.00001X.xml"
            '           
            Values = DataStoreReportFileNamePrefix + TargetReportKey + "." + DataStoreFileExtension

        Catch ex As Exception
            HandleException("ReportKeyToDataStoreFileName()", ex)
        End Try
        Return Values
    End Function

#End Region


#Region "              SESSION Management"

    Public Sub PublishSessionToCloudDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetSessionType As Session.SessionTypeEnumeration)
        'Push session 
        Try
            If DataStoreLocation = GenericDataStore.DataStoreLocationEnumeration.Cloud Then
                ' The whole Active session folder is uploaded, not just changed files.
                UploadFolderToCloudDataStore(DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Active))
            Else
                Throw New Exception("Can only publish session from a LOCAL data store.")
            End If

        Catch ex As Exception
            HandleException("PublishSessionToCloudDataStore()", ex)
        End Try

    End Sub
    Private Sub DeleteSessionFolder(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String, ByVal TargetSessionType As Session.SessionTypeEnumeration)
        Try
            Dim SourceRootPath As String = String.Empty
            Dim DestinationSessionPath As String = String.Empty

            SourceRootPath = SessionsDataStoreRootFolderName()
            SourceRootPath += DataStorePathDelimiter + DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Active)

            Select Case TargetSessionType
                Case Session.SessionTypeEnumeration.MasterSession
                    SourceRootPath = SourceRootPath.Replace(DataStorePollingSessionFolderName, DataStoreMasterSessionArchiveFolderName)
                Case Session.SessionTypeEnumeration.TemplateSession
                    SourceRootPath = SourceRootPath.Replace(DataStoreTemplateSessionFolderName, DataStoreArchivedTemplateSessionFolderName)
                Case Session.SessionTypeEnumeration.PollingSession
                    SourceRootPath = SourceRootPath.Replace(DataStorePollingSessionFolderName, DataStoreArchivedPollingSessionFolderName)
            End Select

            ' DeleteAllContents removes every file and subfolder under the computed folder without
            ' prompting.
            My.Computer.FileSystem.DeleteDirectory(SourceRootPath, DeleteDirectoryOption.DeleteAllContents)

        Catch ex As Exception
            HandleException("UploadFolderToCloudDataStore()", ex)
        End Try

    End Sub


    Public Sub MoveSessionInDataStore(ByVal SourceSubscriptionKey As String, ByVal DestinationSubscriptionKey As String,
                                   ByVal TargetAppID As Integer, ByVal TargetSessionType As Session.SessionTypeEnumeration,
                                   ByVal TargetSessionKey As String)
        Try
            ' Blob paths start with the "v1" segment and the blob manager's own delimiter, not
            ' DataStorePathDelimiter, which is used for local paths.
            Dim SourceRootPath As String = _LocalPathRelativeToRoot + MyBlobManager.BlobFolderDelimiter
            Dim DestinationSessionPath As String = _LocalPathRelativeToRoot + MyBlobManager.BlobFolderDelimiter

            SourceRootPath += DataStoreSessionFolderName(SourceSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Active)
            DestinationSessionPath += DataStoreSessionFolderName(DestinationSubscriptionKey, TargetAppID, TargetSessionKey, TargetSessionType, Session.SessionState.Active)

            If MyBlobManager IsNot Nothing Then
                MyBlobManager.MoveBlobFiles(SourceRootPath, DestinationSessionPath)
            End If

        Catch ex As Exception
            HandleException("MoveSessionInDataStore()", ex)
        End Try

    End Sub
    Public Sub CopySessionInDataStore(ByVal SourceSubscriptionKey As String, ByVal DestinationSubscriptionKey As String,
                                   ByVal TargetAppID As Integer, ByVal TargetSessionType As Session.SessionTypeEnumeration,
                                   ByVal SourceSessionKey As String, ByVal DestinationSessionKey As String)
        Try

            '1)     Verify both SOURCE and DESTINATION are different.
            '
            If SourceSessionKey = DestinationSessionKey Then
                Throw New Exception("Unable to copy session.  Destination session must have a different Key from the source session.")
            End If

            '2)     Copy all files in the SESSION FOLDER to the new session key folder
            '   
            '           .....Sub0002\-Sess-D9C2G7HA94M3S7-\
            '           
            Dim SourceRootPath As String = _LocalPathRelativeToRoot + MyBlobManager.BlobFolderDelimiter
            Dim DestinationSessionPath As String = _LocalPathRelativeToRoot + MyBlobManager.BlobFolderDelimiter
            '
            SourceRootPath += DataStoreSessionFolderName(SourceSubscriptionKey, TargetAppID, SourceSessionKey, TargetSessionType, Session.SessionState.Active)
            DestinationSessionPath += DataStoreSessionFolderName(DestinationSubscriptionKey, TargetAppID, DestinationSessionKey, TargetSessionType, Session.SessionState.Active)
            '
            If MyBlobManager IsNot Nothing Then
                ' The whole source session folder is copied first, so the destination briefly
                ' holds the session file under the source key.
                MyBlobManager.CopyBlobFiles(SourceRootPath, DestinationSessionPath)
                '
                '   3)  Make a COPY of the session filename  AND delete the ORIGINAL
                '           -  Even though this IS the one we actually NEED, there is no way,
                '              using an AZURE FolderCopy, to change the session filename AND
                '              guarantee a working file.
                '           -  So we:
                '               a)   Need to make a copy with the CORRECT NAME
                '               b)   Delete the ORIGINAL with the WRONG NAME
                Dim SourceSessionFileName = "Session" + SourceSessionKey + ".xml"
                Dim DestinationSessionFileName = "Session" + DestinationSessionKey + ".xml"
                ' Source and destination folders are both the new session folder. The copied
                ' session file is renamed inside it from the source key to the destination key.
                MyBlobManager.CopyBlobFile(SourceSessionFileName,
                                           DestinationSessionFileName,
                                           DestinationSessionPath,
                                           DestinationSessionPath)

                ' Delete PREVOIUS SESSION file
                MyBlobManager.DeleteFileFromBlob(SourceSessionFileName, DestinationSessionPath)

            End If

        Catch ex As Exception
            HandleException("CopySessionInDataStore()", ex)
        End Try

    End Sub
    Public Sub ImportTemplateSessionSlideBackgroundFile(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String,
                                            ByVal TargetSession As Session, ByVal TargetSlideOrdinal As Integer, ByVal TargetImageFilePath As String)

        'This MUST do the following:
        'For SINGLE slide:
        '   -Check existence of file as target path and name
        '   -if file does NOT exist, copy the file with the required name into folder
        '   -If file does exist, 


        '1)     Check to see if file exists in the import source folder
        '
        Dim NewFilePath As String = String.Empty

        Try
            '1)     If SLIDE ordinal exists
            '           a)  construct path to new image file 
            '               -use session target path (_LocalRootFolder and _LocalPathRelativeToRoot) and the slide (background) resource parameter (DataStoreSessionSlideBackgroundFileNamePrefix)
            '               -session key (TargetSessionKey)
            '               -file extension (as appropriate)
            '
            '
            '           b)   if path to new file does NOT exist, make copy of existing file in new location and name
            '
            If TargetSession.Slides.Count < TargetSlideOrdinal Then
                Throw New Exception("Specified slide ordinal does not exist in specified session.")
            End If

            If Not My.Computer.FileSystem.FileExists(TargetImageFilePath) Then
                Throw New Exception("Specified image file does not exist.")
            End If

            For index = 0 To TargetSession.Slides.Count - 1
                If TargetSession.Slides(index).SlideOrdinal = TargetSlideOrdinal Then
                    NewFilePath = SessionFolderAbsolutePath(TargetSubscriptionKey, TargetAppID, TargetSessionKey, Session.SessionTypeEnumeration.TemplateSession, Session.SessionState.Active)
                    NewFilePath += DataStorePathDelimiter + DataStoreSessionResourcesFolderName
                    ' The new name is the prefix plus the source file name after the last
                    ' delimiter. With delimiter "\", "C:\img\bg1.png" becomes prefix + "bg1.png".
                    ' With no delimiter in the path, LastIndexOf gives -1, so the whole path is
                    ' appended.
                    NewFilePath += DataStorePathDelimiter + DataStoreSessionSlideBackgroundFileNamePrefix + TargetImageFilePath.Substring(TargetImageFilePath.LastIndexOf(DataStorePathDelimiter) + 1)
                    'Move file to NEW location
                    My.Computer.FileSystem.MoveFile(TargetImageFilePath, NewFilePath)
                End If
            Next

        Catch ex As Exception
            HandleException("ImportSessionSlideBackground()", ex)
        End Try

    End Sub

    Public Function SaveResourcesAsLocalFiles(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String, ByVal TargetSessionKey As String) As String
        Dim Values As String = String.Empty
        Try

            Dim SourceResourcesPath As String = DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)
            SourceResourcesPath += DataStorePathDelimiter + DataStoreSessionResourcesFolderName

            ' The local target is root, delimiter, "v1", delimiter, then the same session folder
            ' name used in the cloud. Local and cloud layouts mirror each other below "v1".
            Dim DestinationResourcesPath As String = _LocalRootFolder + DataStorePathDelimiter + _LocalPathRelativeToRoot + DataStorePathDelimiter + DataStoreSessionFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)

            'Move the files
            Values = DownloadFolderFromCloudDataStore(SourceResourcesPath, DestinationResourcesPath)

        Catch ex As Exception
            HandleException("SaveResourcesAsLocalFiles()", ex)
        End Try
        Return Values
    End Function
    Public Function DownloadResourceFileFromCloudDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                                     ByVal TargetSessionKey As String, ByVal TargetResourceType As ResourceTypeEnumeration) As String
        Dim Values As String = ""
        ' Any resource type other than PollingSummaryFile keeps this empty initial value and is
        ' rejected before the download call.
        Dim TargetResourceFileName As String = ""
        Try
            Select Case TargetResourceType
                Case ResourceTypeEnumeration.PollingSummaryFile
                    TargetResourceFileName = DataStorePollingSummaryFileName
                Case Else
                    'just leave as it is... maybe add a new resource here.
            End Select
            '
            If TargetResourceFileName <> "" Then
                ' This uses the LocalPathRelativeToRoot property and a literal "\" separator, not
                ' the constant and DataStorePathDelimiter used elsewhere.
                Values = DownloadFileFromCloudDataStore(TargetResourceFileName, LocalPathRelativeToRoot + "\" + DataStoreResourceFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession))
            Else
                Throw New Exception("TargetResourceFileName=" & TargetResourceFileName & "(TargetResourceType=" & TargetResourceType & ")")
            End If
            '
            If Values = "" Then Throw New Exception("??? TargetResourceFileName=" & TargetResourceFileName & "(TargetResourceType=" & TargetResourceType & ")")

        Catch ex As Exception
            HandleException("DownloadResourceFileFromCloudDataStore(" + TargetResourceFileName + ")", ex)
        End Try
        Return Values
    End Function

#End Region


#Region "              PARTICIPANTS Collection Management"

    ''' <summary>
    ''' Gets the list of participants by deserializing session xml
    ''' </summary>
    ''' <param name="TargetSubscriptionKey"></param>
    ''' <param name="TargetAppID"></param>
    ''' <param name="TargetSessionKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Private Function GetParticipantsFromCloudDataStoreOLD(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                                           ByVal TargetSessionKey As String) As BindingList(Of Participant)
        Dim Values As New BindingList(Of Participant)
        Try
            '1)     Get list of ALL blobheaders and leave only PARTICIPANT files that belong to the TARGET session 
            '           .....PATH\Participant*.*            
            Dim ParticipantsList As New BindingList(Of String)
            ' This lists every blob in the container and filters in memory, so the cost grows with
            ' the whole store, not with one session.
            For Each BlobHeader As BlobHeader In MyBlobManager.GetBlobHeaders()
                '
                '           The table os blobheaders DOES include the FULL PATH to each file
                '
                'Isolate the ParticipantKey given the following example:
                '           Path=..v1/Sub0001/-Sess-00000_0000000/Participant/ParticipantKey.json
                '
                If BlobHeader.BlobName.Contains(DataStoreSubscriptionFolderNamePrefix + TargetSubscriptionKey + DataStorePathDelimiter) Then
                    '
                    If BlobHeader.BlobName.Contains(DataStoreSessionFolderNamePrefix + TargetSessionKey + DataStorePathDelimiter + DataStoreSessionParticipantsFolderName + DataStorePathDelimiter) Then
                        '
                        If BlobHeader.BlobFileName.Contains(DataStoreParticipantFileNamePrefix) Then
                            'Then get the PARTICIPANTKEY
                            If BlobHeader.BlobFileName.Substring(Txt_IndexToParticipantKey, Txt_LengthOfParticipantKey).Length = Txt_LengthOfParticipantKey Then
                                ParticipantsList.Add(BlobHeader.BlobFileName.Substring(Txt_IndexToParticipantKey, Txt_LengthOfParticipantKey))
                            End If
                        End If
                    End If
                End If
            Next
            '2)     For EACH participant file found, retrieve and desterilize the file.
            '
            For Each ParticipantKey As String In ParticipantsList
                'Deserialize the participant file
                Dim TargetParticipant As Participant = DeserializeParticipantFromDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, ParticipantKey, Session.SessionState.Active)
                ' Each participant is deserialized separately, one store read per participant key
                ' found.
                Values.Add(TargetParticipant)
            Next

        Catch ex As Exception
            HandleException("GetParticipantsFromCloudDataStore()", ex)
        End Try
        Return Values
    End Function

#End Region



#Region "              RESPONSES Collection Management"

    ''' <summary>
    ''' Commits current responses and all other "pending" changes to the Polling Session into a PollingFolder
    ''' </summary>
    ''' <param name="TargetSubscriptionKey"></param>
    ''' <param name="TargetAppID"></param>
    ''' <param name="TargetSessionKey"></param>
    ''' <remarks>
    '''1)     Move Uncommitted Poll Responses into CURRENT POLLING FOLDER
    '           a)  Current POLLING FOLDER is, AT THE TIME OF THE CALL to this routine...
    '               a1) the Poll indicated as the ActivePollingSliceOrdinal
    '2)     IF ActivePollSlide.PollOrdinal=0
    '           If (ActivePollSlide.PollOrdinal=0 =TRUE) OR (ActivePollSlide.PollOrdinal does NOT EXIST=0 =TRUE)
    '           a)  Add a new PollingOrdinal to the new POLL (the index of the polling folder
    '               within the overall session for the CURRENT POLLING FOLDER and set all 
    '               the ActivePollingSlide.PollOrdinal equal to that PollingOrdinal value.
    '           a)  Create a new Poll
    '           b)  Set PollOrdinal to the value of the CURRENT POLL FOLDER
    '           c)  Set PollDateTime to DateAndTime.Now
    '           d)  Set CurrentPollingSlide.Poll SetPollCount=CurrentSlide.????.AnswersPerPoll
    '           e)  Set ResponseCount=TotalResponses?????
    '           f)  Add this new Poll to the ActivePollingSession.Poll collection (because this is a new PollFolder 
    '               for which there was ?????
    '       ELSE
    '           c)  Find the Poll in the Session that uses this PollingFolder
    '               and update the DateTime )And ???) 
    '3)     WRITE the Session XML back into the PollingFolder 
    '4)     UPDATE (AFTER WRITE TO FILE) the object
    '           a)  Deserializing the XML file in the POLL.FOLDER
    '2)  SAVE the Session
    '           a)  Write the Session.XML to the _CURRENT_POLL_ directory in AZURE


    Private Sub CommitResponsesToCloudDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As Integer,
                                               ByVal TargetSessionKey As String)
        Try

            '1)     Move Uncommitted Poll Responses into CURRENT POLLING FOLDER
            '           a)  Current POLLING FOLDER is, AT THE TIME OF THE CALL to this routine...
            '               a1) the Poll indicated as the ActivePollingSliceOrdinal
            '
            Dim TargetSession As Session = DeserializeSessionFromDataStore(TargetSubscriptionKey,
                                                                                  TargetAppID, TargetSessionKey,
                                                                                  Session.SessionTypeEnumeration.PollingSession,
                                                                                  Session.SessionState.Active)
            Dim TargetSlide As Slide = Nothing

            For Each slide In TargetSession.Slides
                ' There is no Exit For, so if several slides share the active ordinal, the last
                ' one wins.
                If slide.SlideOrdinal = TargetSession.ActivePollSlideOrdinal Then
                    TargetSlide = slide
                End If
            Next
            If TargetSlide Is Nothing Then
                Throw New Exception("Specified Active Polling Slide does not exist (Ordinal=" + TargetSession.ActivePollSlideOrdinal.ToString + ").")
            End If

            Dim DestinationResponsePollFolderName As String

            ' This check runs after the session is read, so a local store still costs one
            ' deserialize before failing.
            If DataStoreLocation <> DataStoreLocationEnumeration.Cloud Then
                Throw New Exception("Local datastore not supported.")
            End If
            'e)    MOVE all responses FROM "...PollingResponse\!Poll-000000".....(SOURCE) 
            'TO  "...PollingResponse\-Poll-0000000X".....(DESTINATION)
            Dim SourceResponsePollFolderName As String = "v1/" + DataStoreResponsePollFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, 0)
            'b)    if this new Poll is INITIALIZING this poll, 
            '   clear the values from this FIRST "Poll" and start with a clean NEW one
            If TargetSlide.PollOrdinal = 0 Then
                ' A PollOrdinal of 0 means the slide has no poll yet, and the new poll number is
                ' Polls.Count + 1. With 3 polls, responses move to poll folder 4. This assumes
                ' existing poll ordinals run 1..Count with no gaps.
                DestinationResponsePollFolderName = "v1/" + DataStoreResponsePollFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSession.Polls.Count + 1)
            Else
                DestinationResponsePollFolderName = "v1/" + DataStoreResponsePollFolderName(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSlide.PollOrdinal)
            End If

            If MyBlobManager IsNot Nothing Then
                ' Responses are moved before the session object is changed. If a later step
                ' throws, the files stay in the numbered folder but the session is not saved, so
                ' the slide still has PollOrdinal 0. A later commit targets Polls.Count + 1 again,
                ' which is the same folder.
                MyBlobManager.MoveBlobFiles(SourceResponsePollFolderName, DestinationResponsePollFolderName)
            End If

            '2)     IF ActivePollSlide.PollOrdinal=0
            '           If (ActivePollSlide.PollOrdinal=0 =TRUE) OR (ActivePollSlide.PollOrdinal does NOT EXIST=0 =TRUE)
            '           a)  Add a new PollingOrdinal to the new POLL (the index of the polling folder
            '               within the overall session for the CURRENT POLLING FOLDER and set all 
            '               the ActivePollingSlide.PollOrdinal equal to that PollingOrdinal value.
            '           a)  Create a new Poll
            '           b)  Set PollOrdinal to the value of the CURRENT POLL FOLDER
            '           c)  Set PollDateTime to DateAndTime.Now
            '           d)  Set CurrentPollingSlide.Poll SetPollCount=CurrentSlide.????.AnswersPerPoll
            '           e)  Set ResponseCount=TotalResponses?????
            '           f)  Add this new Poll to the ActivePollingSession.Poll collection (because this is a new PollFolder 
            '               for which there was ?????
            '       ELSE
            '           c)  Find the Poll in the Session that uses this PollingFolder
            '               and update the DateTime )And ???) 
            '
            '
            If TargetSlide.PollOrdinal = 0 Then
                '           j)  ASSUMED that when PollingOrdinal=0, we're creating a new Poll, 
                '               so we add a new POLL and clear the new response folder
                '           
                TargetSlide.PollOrdinal = TargetSession.Polls.Count + 1
                '           Create a new Poll
                Dim TargetPoll As New Poll(TargetSlide.PollOrdinal, False)
                '           Set PollDateTime to DateAndTime.Now
                TargetPoll.PollDateTime = DateAndTime.Now
                TargetPoll.SlideOrdinal = TargetSession.ActivePollSlideOrdinal
                '           Set CurrentPollingSlide.Poll SetPollCount=CurrentSlide.????.AnswersPerPoll
                TargetPoll.PollAnswerCount = TargetSlide.Question.Answers.Count
                '           Set ResponsesPerAnswer=value collection (array) of Responses per answer
                TargetPoll.ResponsesPerAnswer = CalculatePollResponsesPerAnswer(TargetSubscriptionKey,
                                                                                  TargetAppID,
                                                                                  TargetSessionKey,
                                                                                  TargetPoll.PollOrdinal,
                                                                                  TargetSlide.ResponseCollectionType)  'Value collection (array) of Responses per answer

                '           Add this new Poll to the ActivePollingSession.Poll collection (because this is a new PollFolder 
                TargetSession.Polls.Add(TargetPoll)
                '
            Else
                'With Existing POLL, find it and update the PollDateTime (and other critical values)
                ' because it is likely that additional responses were added.
                If TargetSlide.PollOrdinal > TargetSession.Polls.Count Then
                    Throw New Exception("Active polling slide points to a Poll (ordinal=" + TargetSlide.PollOrdinal.ToString + ") that does not exist.")
                End If
                '
                For Each Poll As Poll In TargetSession.Polls
                    If Poll.PollOrdinal = TargetSlide.PollOrdinal Then
                        Poll.PollDateTime = DateAndTime.Now
                        Poll.ResponsesPerAnswer = CalculatePollResponsesPerAnswer(TargetSubscriptionKey,
                                                                                  TargetAppID,
                                                                                  TargetSessionKey,
                                                                                  TargetSlide.PollOrdinal,
                                                                                  TargetSlide.ResponseCollectionType)  'Value collection (array) of Responses per answer
                    End If
                Next
            End If


            '2)     SAVE the Session
            '           a)  Write the Session.XML to the _CURRENT_POLL_ directory in AZURE

            'a)     SET the new Polling State AND Save the Sessionont he CLOUD
            '           i)  set PollingState=Polling.Closed
            '           ii) Set SlideShowState to Running SO THAT when user QUICKLY switches back to SlideShow mode, the show will still be running.
            '               There is a "delay" between sending this message down and switching back to SlideShow.StartMode, 
            '               so if we leave SlideShow in the Started state, then we end up with the PARTICIPANT VIEW scene, instead of the SLIDESHOW VIEW scene
            TargetSession.PollingState = Session.PollingStateEnumeration.Polling_Is_Paused
            TargetSession.SlideShowState = Session.SlideShowStateEnumeration.In_Slideshow_Paused
            TargetSession.AudienceView.IsResponseCounterVisible = False
            TargetSession.AudienceView.ResponseSummaryViewType = AudienceView.ResponseSummaryViewTypeEnumeration.Slide
            ' This is the single write of the session. The poll changes and the paused states
            ' above are lost if anything before this line throws.
            SerializeSessionToDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetSession, Session.SessionState.Active)
            '
        Catch ex As Exception
            'Not critical - IF there are no responses not recorded because:
            '   1)  They are already recorded in the earlier "Save" folder OR...
            '   2)  They are supposed to be discareded anyway.
            HandleException("CommitResponsesToCloudDataStore()", ex)
        End Try

    End Sub


    ''' <summary>
    ''' Deletes all poll responses from the TEMP NEW for the indicated polling slide.
    ''' </summary>
    ''' <param name="TargetSubscriptionKey"></param>
    ''' <param name="TargetAppID"></param>
    ''' <param name="TargetSessionKey"></param>
    ''' <remarks></remarks>
    Public Sub ClearUncommittedResponses(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As Integer,
                                               ByVal TargetSessionKey As String)
        Try
            ' Poll ordinal 0 is the staging folder, so only uncommitted responses are removed;
            ' numbered polls are untouched.
            DeletePollDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, 0)   'Just delete ALL files in this folder
        Catch ex As Exception
            HandleException("ClearUncommittedResponses()", ex)
        End Try
    End Sub
#End Region

#Region "              RESPONSES COUNT Collection Management"

    ''' <summary>
    ''' For Multiple Vote response, it is possible for ONE vote to have 
    ''' MULTIPLE answers selected.  THEREFORE, we must have a "tally'
    ''' for EACH answer selected on that vote.
    ''' </summary>
    ''' <param name="TargetSubscriptionKey"></param>
    ''' <param name="TargetAppID"></param>
    ''' <param name="TargetSessionKey"></param>
    ''' <param name="TargetPollID"></param>
    ''' <param name="TargetResponseCollectionType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CalculatePollResponsesPerAnswerFromDataStoreForMultiVote(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                                                  ByVal TargetSessionKey As String, ByVal TargetPollID As Integer,
                                                                  ByVal TargetResponseCollectionType As Slide.ResponseCollectionTypeEnumeration) As BindingList(Of Integer)
        '
        Dim Values As New BindingList(Of Integer)
        'Initialize values
        For index = 1 To 30
            Values.Add(0)
        Next
        Try
            If DataStoreLocation = DataStoreLocationEnumeration.Local Then
                Values = CalculatePollResponsesPerAnswerFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, TargetPollID, TargetResponseCollectionType, True)
            Else
                ' A cloud store always ends here, so cloud callers get only the prefilled zeros.
                Throw New Exception("Calculating poll responses per answer from Cloud datastore is not supported.")
            End If

        Catch ex As Exception
            HandleException("CalculatePollResponsesPerAnswerFromDataStore()", ex)
        End Try
        Return Values
    End Function

    ''' <summary>
    ''' Returns an INDEX (ordinal begins with ZERO)
    ''' of response counts for EACH answer
    ''' </summary>
    ''' <param name="TargetSubscriptionKey"></param>
    ''' <param name="TargetAppID"></param>
    ''' <param name="TargetSessionKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CalculatePollResponsesPerAnswerFromDataStore(ByVal TargetSubscriptionKey As String, ByVal TargetAppID As String,
                                                                  ByVal TargetSessionKey As String, ByVal TargetSlideOrdinal As Integer) As BindingList(Of Integer)
        '
        Dim Values As New BindingList(Of Integer)
        'Initialize values
        For index = 1 To 10
            Values.Add(0)
        Next
        Try
            If DataStoreLocation = DataStoreLocationEnumeration.Local Then

                'Get the SLIDE from ordinal
                Dim Session As Session = DeserializeSessionFromDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, Session.SessionTypeEnumeration.PollingSession, Session.SessionState.Active)
                ' Slide ordinals are treated as 1-based list positions: ordinal 3 reads Slides(2).
                ' An ordinal of 0 or above the count throws and is caught below, leaving the ten
                ' zeros.
                Dim PollOrdinal As Integer = Session.Slides(TargetSlideOrdinal - 1).PollOrdinal
                Dim CollectionType As Slide.ResponseCollectionTypeEnumeration = Session.Slides(TargetSlideOrdinal - 1).ResponseCollectionType
                'Get this counts using updated local dataskopr EVEN THOUGH it may not be "correct" because the sessionobject in polldatastore may not be up to data
                Values = CalculatePollResponsesPerAnswerFromLocalDataStore(TargetSubscriptionKey, TargetAppID, TargetSessionKey, PollOrdinal, CollectionType, False)
            Else
                Throw New Exception("Calculating poll responses per answer from Cloud datastore is not supported.")
            End If

        Catch ex As Exception
            HandleException("CalculatePollResponsesPerAnswerFromDataStore()", ex)
        End Try
        Return Values
    End Function


#End Region

End Class
