Imports CloudVoteAPIClientLibrary
Imports PollServiceLibrary
Imports LockBoxManager
Imports DorravoCloudVoteEnums
Imports PollModels
Imports System.Threading
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports MelreTor.ViewModels.Polling
Imports PPTXConvertor
Imports ARServiceForFileSystem
Imports ListViewerControl
Imports TorvaNex
Imports CloudVoteAPIViewModels
Imports ARModels
Imports CloudVotePathsLocator
Imports EZVotePPTXParser
Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Fields"

    Private _PollSessionsToDownloadCount As Integer
    Private _PollSessionsToUploadCount As Integer
    Private _PollSessionsMetadataToUploadCount As Integer
    Private _PollSessionsToChangeStatusCount As Integer

    Private _SyncPollsTask As Task
    Private _StartSyncPollsTask As Task

    Private _PollSessionsToProcessCount As Integer

    Private _PollListItemViewModels As List(Of ListItemViewModel)
    Private _ArchivedPollsListItemViewModels As List(Of ListItemViewModel)

    Private _SelectedPollsToUpload As ObjectModel.ObservableCollection(Of ListItemViewModel)
    Private _UnprocessedPollsFailedToSync As Boolean





#End Region

#Region "Methods"

    Private Sub ShowProcessPollsPopup()
        Try
            ShowLongOperationPopup(LongOperationType.ProcessPolls)
        Catch ex As Exception
            HandleException(NameOf(ShowProcessPollsPopup), ex)
        End Try
    End Sub

    ''' <summary>
    ''' changes the Visibility and content of sync polls Popup when sync is completed
    ''' </summary>
    Private Sub SyncPollsCompleted()
        Try
            ' ContinueWith with no options runs whether the sync task completed, faulted or was
            ' canceled, so the sync time is stored even after a failed sync.
            _MainWindowViewModelObj.LastSyncDateTime = Now
            ' Save LastSyncDateTime
            CommonComponents.MyLockboxManager.PutPollsSyncDateTime(_MainWindowViewModelObj.LastSyncDateTime)
            ' This runs as a continuation on a pool thread, so window work is marshalled through
            ' the Dispatcher. BeginInvoke calls at the same priority run in the order queued, so
            ' the list refresh starts before the popup is hidden.
            Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf DisplayPollSessionsAsync))
            Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf HideLongOperationPopup))
            ' This flag is cleared at the start of each sync and read only here, after that sync's
            ' task has finished.
            If _UnprocessedPollsFailedToSync Then
                Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf ShowIncompletePollUploadFailedToastMessage))
            End If
            If _MainWindowViewModelObj.ShowSyncNotification Then
                _PollListItemViewModels.Clear()
            End If
        Catch ex As Exception
            HandleException(NameOf(SyncPollsCompleted), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the displayed poll sessions when Slides Conversion is Completed
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SlidesConversionCompleted()
        Try
            ' This is marshalled through the Dispatcher so the refresh runs on the window's
            ' thread, whatever thread calls this method.
            Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf Me.DisplayPollSessionsAsync))
        Catch ex As Exception
            HandleException(NameOf(SlidesConversionCompleted), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Synchronizes Polls Sessions between Machine and Cloud
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SyncPollSessionWorkhorse()
        Try
            ' This is cleared before the new task starts, so a failure from an earlier run cannot
            ' raise the toast at the end of this one.
            _UnprocessedPollsFailedToSync = False
            ' These resets are queued before the task starts. Dispatcher items of equal priority
            ' run in order, so count updates the task queues at Normal priority always run after
            ' the resets.
            Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf ResetDownloadPollsCount))
            Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf ResetUploadPollSessionsCount))
            Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf ResetChangeStatusPollSessionsCount))
            Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf ShowSyncPollsPopup))

            ' SyncPollSessions checks this task to tell whether a sync is still running.
            _StartSyncPollsTask = Task.Run(AddressOf StartSynchronizingPolls)
            _StartSyncPollsTask.ContinueWith(
                AddressOf SyncPollsCompleted)
        Catch ex As Exception
            HandleException(System.Reflection.MethodBase.GetCurrentMethod().Name, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Checks whether syncing is allowed and shows the sync polls confirmation or progress popup
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SyncPollSessions()
        Try
            ' If user logged out of app then if user selects option from System Tray to sync poll then it should not work.
            If Not CommonComponents.IsFeatureEnable(AppSetting.DataSync) Then
                If CommonComponents.IsSubscriptionExpired Then
                    ShowToastMessage("This feature is currently disabled becuase your subscription has expired.", "Sync Reports", 3000)
                Else
                    ShowToastMessage("This feature is currently disabled in your subscription.", "Sync Reports", 3000)
                End If
                Return
            End If

            If CommonComponents.CloudServerUpdateManager.GetServerUpdateStatus() = CloudServerUpdateStatusEnum.Updated Then
                ' A request made while a sync is running only shows the progress popup again; it
                ' does not start a second sync.
                If _StartSyncPollsTask Is Nothing OrElse _StartSyncPollsTask.IsCompleted Then
                    Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf ShowSyncPollsConfirmationPopup))
                Else
                    Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf ShowSyncPollsPopup))
                End If
            Else
                ShowToastMessageWithHyperlink()
            End If
        Catch ex As Exception
            HandleException(NameOf(SyncPollSessions), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Function to create dictionary that contains all the local active polling sessions with its metdata
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetLocalActivePollsDictionary() As Dictionary(Of Integer, PollingDataGetInfoViewModel)

        Dim localActivePollsDictionary = New Dictionary(Of Integer, PollingDataGetInfoViewModel)
        Dim localActivePolls As PollingDataGetInfoViewModel = Nothing

        Try

            Dim activeSessions As ObjectModel.ObservableCollection(Of ListItemViewModel)
            If Not _MainWindowViewModelObj.ShowStepByStepView Then
                ' Items with ID 0 are left out in the full view. In step-by-step view the user's
                ' selection is used as is, without that filter.
                activeSessions = New ObjectModel.ObservableCollection(Of ListItemViewModel)(_PollListItemViewModels.Where(Function(p) p.ID <> 0))
            Else
                activeSessions = _SelectedPollsToUpload
            End If

            For Each activeSession In activeSessions
                localActivePolls = New PollingDataGetInfoViewModel()
                localActivePolls.PollingDataId = CInt(activeSession.ID)
                localActivePolls.LastModifiedDate = activeSession.LastModifiedDate
                localActivePolls.TemplateName = activeSession.Caption
                ' Add throws on a duplicate ID. The catch then returns only the polls added before
                ' it.
                localActivePollsDictionary.Add(localActivePolls.PollingDataId, localActivePolls)
            Next
        Catch ex As Exception
            HandleException(NameOf(GetLocalActivePollsDictionary), ex)
        End Try


        Return localActivePollsDictionary

    End Function

    ''' <summary>
    ''' Function to create dictionary that contains all the local archived polling sessions with its metdata
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetLocalArchivedPollsDictionary() As Dictionary(Of Integer, PollingDataGetInfoViewModel)

        Dim localArchivedPollsDictionary = New Dictionary(Of Integer, PollingDataGetInfoViewModel)
        Dim localArchivedPolls As PollingDataGetInfoViewModel = Nothing

        Try

            Dim archivedSessions = _ArchivedPollsListItemViewModels
            For Each archivedSession In archivedSessions
                localArchivedPolls = New PollingDataGetInfoViewModel()
                localArchivedPolls.PollingDataId = archivedSession.ID
                localArchivedPolls.LastModifiedDate = archivedSession.LastModifiedDate
                localArchivedPolls.TemplateName = archivedSession.Caption
                ' Add throws on a duplicate ID. The catch then returns only the polls added before
                ' it.
                localArchivedPollsDictionary.Add(localArchivedPolls.PollingDataId, localArchivedPolls)
            Next
        Catch ex As Exception
            HandleException(NameOf(GetLocalArchivedPollsDictionary), ex)
        End Try


        Return localArchivedPollsDictionary

    End Function

    ''' <summary>
    ''' Function to create dictionary that contains all the cloud active polling sessions with its metdata
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetCloudActivePollsDictionary() As Dictionary(Of Integer, PollingDataGetInfoViewModel)

        Dim cloudActivePollsDictionary = New Dictionary(Of Integer, PollingDataGetInfoViewModel)
        Dim cloudActivePolls As PollingDataGetInfoViewModel = Nothing

        Try

            ' If this call throws, the handler below reports it and rethrows, so the sync does
            ' not go on with an incomplete list of cloud active polls.
            Dim cloudControlActivePolls = CommonComponents.CloudVoteApiClientObj.GetPollsInfoByUserId()

            For Each activeSession In cloudControlActivePolls
                cloudActivePolls = New PollingDataGetInfoViewModel()
                cloudActivePolls.PollingDataId = activeSession.PollingDataId
                cloudActivePolls.LastModifiedDate = activeSession.LastModifiedDate
                cloudActivePolls.TemplateName = activeSession.TemplateName
                ' Add throws on a duplicate PollingDataId. The catch then reports and rethrows it.
                cloudActivePollsDictionary.Add(cloudActivePolls.PollingDataId, cloudActivePolls)
            Next
        Catch ex As Exception
            HandleException(NameOf(GetCloudActivePollsDictionary), ex)
            Throw
        End Try


        Return cloudActivePollsDictionary

    End Function

    ''' <summary>
    ''' Function to create dictionary that contains all the cloud archived polling sessions with its metdata
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetCloudArchivedPollsDictionary() As Dictionary(Of Integer, PollingDataGetInfoViewModel)

        Dim cloudArchivedPollsDictionary = New Dictionary(Of Integer, PollingDataGetInfoViewModel)
        Dim cloudArchivedPolls As PollingDataGetInfoViewModel = Nothing

        Try
            Dim cloudControlArchivedPolls = CommonComponents.CloudVoteApiClientObj.GetArchivedPollsInfoByUserId()

            For Each archivedSession In cloudControlArchivedPolls
                cloudArchivedPolls = New PollingDataGetInfoViewModel()
                cloudArchivedPolls.PollingDataId = archivedSession.PollingDataId
                cloudArchivedPolls.LastModifiedDate = archivedSession.LastModifiedDate
                cloudArchivedPolls.TemplateName = archivedSession.TemplateName
                cloudArchivedPollsDictionary.Add(cloudArchivedPolls.PollingDataId, cloudArchivedPolls)
            Next
        Catch ex As Exception
            HandleException(NameOf(GetCloudArchivedPollsDictionary), ex)
            Throw
        End Try


        Return cloudArchivedPollsDictionary

    End Function

    ''' <summary>
    ''' Function to create dictionary that contains all the cloud deleted polling sessions with its metdata
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetCloudDeletedPollsDictionary() As Dictionary(Of Integer, PollingDataGetInfoViewModel)
        Dim cloudDeletedPollsDictionary = New Dictionary(Of Integer, PollingDataGetInfoViewModel)
        Dim cloudDeletedPolls As PollingDataGetInfoViewModel = Nothing

        Try
            Dim deletedPolls = CommonComponents.CloudVoteApiClientObj.GetDeletedPollsByUserId()
            For Each deletedPoll In deletedPolls
                cloudDeletedPolls = New PollingDataGetInfoViewModel()
                cloudDeletedPolls.PollingDataId = deletedPoll.PollingDataId
                cloudDeletedPolls.LastModifiedDate = deletedPoll.LastModifiedDate
                cloudDeletedPolls.TemplateName = deletedPoll.TemplateName
                cloudDeletedPollsDictionary.Add(cloudDeletedPolls.PollingDataId, cloudDeletedPolls)
            Next
        Catch ex As Exception
            HandleException(NameOf(GetCloudDeletedPollsDictionary), ex)
            Throw
        End Try
        Return cloudDeletedPollsDictionary
    End Function

    ''' <summary>
    ''' Function to populate the Lists containing composition of active, archived polls on server and local
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PopulateSynchronizationPollsLists(ByRef lAcPD As Dictionary(Of Integer, PollingDataGetInfoViewModel),
                                                     ByRef lArPD As Dictionary(Of Integer, PollingDataGetInfoViewModel),
                                                     ByRef wAcPD As Dictionary(Of Integer, PollingDataGetInfoViewModel),
                                                     ByRef wArPD As Dictionary(Of Integer, PollingDataGetInfoViewModel),
                                                     ByRef wDePD As Dictionary(Of Integer, PollingDataGetInfoViewModel),
                                                     ByRef lstDownAcP As List(Of Integer),
                                                     ByRef lstDownArP As List(Of Integer),
                                                     ByRef lstDelLAcP As List(Of Integer),
                                                     ByRef lstDelLArP As List(Of Integer),
                                                     ByRef lstUpdSWArP As List(Of Integer),
                                                     ByRef lstUpdSWAcP As List(Of Integer),
                                                     ByRef lstUpdtWArP As List(Of Integer),
                                                     ByRef lstUpdtWAcP As List(Of Integer),
                                                     ByRef lstUpAcP As List(Of Integer),
                                                     ByRef lstUpArP As List(Of Integer))
        Dim pdLAc As PollingDataGetInfoViewModel = Nothing
        Dim pdLAr As PollingDataGetInfoViewModel = Nothing
        Dim pdWAc As PollingDataGetInfoViewModel = Nothing
        Dim pdWAr As PollingDataGetInfoViewModel = Nothing
        Dim pdWDe As PollingDataGetInfoViewModel = Nothing
        Try
            'Check each item in local active collection
            For Each pdLAc In lAcPD.Values
                'Find if the local active item is present in web active collection
                If wAcPD.ContainsKey(pdLAc.PollingDataId) Then
                    ' Equal dates add the poll to no list, so an unchanged poll is neither
                    ' downloaded nor uploaded.
                    pdWAc = wAcPD(pdLAc.PollingDataId)
                    ' Find if the local active item is older
                    If (pdLAc.LastModifiedDate < pdWAc.LastModifiedDate) Then
                        ' if yes, add it to both delete from local list and to download active session list
                        lstDelLAcP.Add(pdLAc.PollingDataId)
                        lstDownAcP.Add(pdLAc.PollingDataId)
                        ' Find if the local active item is newer
                    ElseIf (pdLAc.LastModifiedDate > pdWAc.LastModifiedDate) Then
                        '  If Yes, add it to update to web active list
                        lstUpdtWAcP.Add(pdLAc.PollingDataId)
                    End If
                    ' find if the local active item is present in web archived collection       
                ElseIf wArPD.ContainsKey(pdLAc.PollingDataId) Then
                    ' This poll is active locally but archived on the cloud. An older local copy
                    ' is deleted and the archived one is downloaded. A newer one goes to
                    ' lstUpdSWAcP. Equal dates do nothing.
                    pdWAr = wArPD(pdLAc.PollingDataId)
                    ' find if the local active item is older
                    If (pdLAc.LastModifiedDate < pdWAr.LastModifiedDate) Then
                        ' If Yes, delete the item from local active and download from web archived
                        lstDelLAcP.Add(pdLAc.PollingDataId)
                        lstDownArP.Add(pdLAc.PollingDataId)
                    ElseIf (pdLAc.LastModifiedDate > pdWAr.LastModifiedDate) Then
                        'if newer, add the item to update on server active list
                        lstUpdSWAcP.Add(pdLAc.PollingDataId)
                    End If
                    ' find if the local active item is present in web deleted collection        
                ElseIf wDePD.ContainsKey(pdLAc.PollingDataId) Then
                    ' Unlike the active and archived branches, equal dates fall into the Else
                    ' here. A local poll that is not older than its cloud deletion date is
                    ' uploaded again rather than left alone.
                    pdWDe = wDePD(pdLAc.PollingDataId)
                    If (pdLAc.LastModifiedDate < pdWDe.LastModifiedDate) Then
                        lstDelLAcP.Add(pdLAc.PollingDataId)
                    Else
                        lstUpAcP.Add(pdLAc.PollingDataId)
                    End If
                Else
                    'Upload the item on web active polls list
                    lstUpAcP.Add(pdLAc.PollingDataId)
                End If
            Next

            ' Local archived polls follow the active loop with the roles swapped. They are matched
            ' first against cloud archived, then cloud active, then cloud deleted. A poll found in
            ' none of these is queued for upload as archived.
            For Each pdLAr In lArPD.Values
                If wArPD.ContainsKey(pdLAr.PollingDataId) Then
                    pdWAr = wArPD(pdLAr.PollingDataId)
                    If (pdLAr.LastModifiedDate < pdWAr.LastModifiedDate) Then
                        lstDelLArP.Add(pdLAr.PollingDataId)
                        lstDownArP.Add(pdLAr.PollingDataId)
                    ElseIf (pdLAr.LastModifiedDate > pdWAr.LastModifiedDate) Then
                        lstUpdtWArP.Add(pdLAr.PollingDataId)
                    End If
                ElseIf wAcPD.ContainsKey(pdLAr.PollingDataId) Then
                    pdWAc = wAcPD(pdLAr.PollingDataId)
                    If (pdLAr.LastModifiedDate < pdWAc.LastModifiedDate) Then
                        lstDelLArP.Add(pdLAr.PollingDataId)
                        lstDownAcP.Add(pdLAr.PollingDataId)
                    ElseIf (pdLAr.LastModifiedDate > pdWAc.LastModifiedDate) Then
                        lstUpdSWArP.Add(pdLAr.PollingDataId)
                    End If
                ElseIf wDePD.ContainsKey(pdLAr.PollingDataId) Then
                    pdWDe = wDePD(pdLAr.PollingDataId)
                    If (pdLAr.LastModifiedDate < pdWDe.LastModifiedDate) Then
                        lstDelLArP.Add(pdLAr.PollingDataId)
                    Else
                        lstUpArP.Add(pdLAr.PollingDataId)
                    End If
                Else
                    lstUpArP.Add(pdLAr.PollingDataId)
                End If
            Next
            'check each item in web active polls list
            For Each pdWAc In wAcPD.Values
                'If not available in local active or archive list, then add it to download list
                If Not lAcPD.ContainsKey(pdWAc.PollingDataId) AndAlso Not lArPD.ContainsKey(pdWAc.PollingDataId) Then
                    ' Polls present in either local dictionary were already classified by the
                    ' loops above. Only polls absent from both are downloaded here, so an ID is
                    ' never queued twice by this loop and the first one.
                    lstDownAcP.Add(pdWAc.PollingDataId)
                End If
            Next

            'check each item in web archived polls list
            For Each pdWAr In wArPD.Values
                'If not available in local active or archive list, then add it to download list
                If Not lAcPD.ContainsKey(pdWAr.PollingDataId) AndAlso Not lArPD.ContainsKey(pdWAr.PollingDataId) Then
                    lstDownArP.Add(pdWAr.PollingDataId)
                End If
            Next

        Catch ex As Exception
            ' An exception stops classification part way. The lists keep what was added so far,
            ' and the caller gets no signal.
            HandleException(NameOf(PopulateSynchronizationPollsLists), ex)
        End Try


    End Sub

    ''' <summary>
    ''' Updates the Download Poll count
    ''' whenever a poll is downloded 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateDownloadPollsCount()
        Try
            ' The text shows the count before it is decremented. With 3 downloads queued, the
            ' label reads 3, 2, then 1 as each download starts. There is no zero guard here,
            ' unlike the upload counters.
            tblSyncPollsStatus.Text = _PollSessionsToDownloadCount & " poll(s) to download"
            _PollSessionsToDownloadCount -= 1
        Catch ex As Exception
            HandleException(NameOf(UpdateDownloadPollsCount), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the Sessions To Upload Count
    ''' whenever a session is uploaded
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateUploadPollsCount()
        Try
            ' The guard keeps the count from going below zero if more updates are queued than were
            ' counted.
            If _PollSessionsToUploadCount > 0 Then
                tblSyncPollsStatus.Text = _PollSessionsToUploadCount & " poll(s) to upload"
                _PollSessionsToUploadCount -= 1
            End If
        Catch ex As Exception
            HandleException(NameOf(UpdateUploadPollsCount), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the Sessions To Upload Metadata Count
    ''' whenever a session metadata is uploaded
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateUploadPollsMetadataCount()
        Try

            If _PollSessionsMetadataToUploadCount > 0 Then
                tblSyncPollsStatus.Text = _PollSessionsMetadataToUploadCount & " poll(s) metadata to upload"
                _PollSessionsMetadataToUploadCount -= 1
            End If
        Catch ex As Exception
            HandleException(NameOf(UpdateUploadPollsCount), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the Sessions To Process Count
    ''' whenever a session is procesed
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateProcessPollsCount()
        Try
            ' The count is shown before it is decremented. The first call shows the full total and
            ' the last shows 1.
            tblProcessPollsStatus.Text = _PollSessionsToProcessCount & " poll(s) to process"
            _PollSessionsToProcessCount -= 1
        Catch ex As Exception
            HandleException(NameOf(UpdateProcessPollsCount), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the Sessions To Change Status Count
    ''' whenever a status of a session is changed
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateStatusChangePollsCount()
        Try
            ' The count is shown before it is decremented. The first call shows the full total and
            ' the last shows 1.
            tblSyncPollsStatus.Text = _PollSessionsToChangeStatusCount & " poll(s) to sync status"
            _PollSessionsToChangeStatusCount -= 1
        Catch ex As Exception
            HandleException(NameOf(UpdateDownloadPollsCount), ex)
        End Try
    End Sub


    ''' <summary>
    ''' Updates the Templates To Change Status Count
    ''' whenever a status of a template is changed
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateStatusChangeTemplatesCount()
        Try
            tblSyncTemplatesStatus.Text = _SessionsToChangeStatusCount & " template(s) to sync status"
            _SessionsToChangeStatusCount -= 1
        Catch ex As Exception
            HandleException(NameOf(UpdateStatusChangeTemplatesCount), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Subroutine that detects polls that are older on the local server and 
    ''' downloads them from the polling server
    ''' </summary>
    ''' <param name="lstDownAcS">List of active polls to be downloaded from the polling server</param>
    ''' <remarks></remarks>
    Private Sub DownloadActivePolls(ByRef lstDownAcS As List(Of Integer))

        Try
            For Each PollId In lstDownAcS
                ' The label update is queued before the download runs, so it shows the remaining
                ' count including the poll now starting.
                Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf Me.UpdateDownloadPollsCount))
                ' An exception from one download ends the loop, and later IDs in the list are not
                ' downloaded in this run.
                MyCloudPollService.MoveSessionFromCloudDrive(CommonComponents.MyLocalCredential, PollId, PollModels.Session.SessionTypeEnumeration.POLLING, PollModels.Session.SessionState.Active)
            Next
        Catch ex As Exception
            HandleException(NameOf(DownloadActivePolls), ex)
        End Try

    End Sub

    ''' <summary>
    ''' Subroutine that detects archived polls that are older on the local server and downloads them from the polling server
    ''' </summary>
    ''' <param name="lstDownArS">List of archived polls to be downloaded from the polling server</param>
    ''' <remarks></remarks>
    Private Sub DownloadArchivedPolls(ByRef lstDownArS As List(Of Integer))

        Try
            For Each PollId In lstDownArS
                Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf Me.UpdateDownloadPollsCount))
                ' An exception from one download ends the loop, and later IDs in the list are not
                ' downloaded in this run.
                MyCloudPollService.MoveSessionFromCloudDrive(CommonComponents.MyLocalCredential, PollId, PollModels.Session.SessionTypeEnumeration.POLLING, PollModels.Session.SessionState.Archived)
            Next
        Catch ex As Exception
            HandleException(NameOf(DownloadArchivedPolls), ex)
        End Try

    End Sub

    ''' <summary>
    ''' Function that Synchronizes all recycled Poll Metadata to cloud
    ''' </summary>
    ''' <remarks></remarks>
    Private Function SyncRecycledPollsMetadata() As Boolean
        ' This stays True when there are no recycled polls to sync.
        Dim success As Boolean = True
        Dim recycledPollsMetaDataList As List(Of List(Of AddPolledTemplateMetaDataViewModel))

        Try
            recycledPollsMetaDataList = MyLocalPollService.GetMetadataFromRecycledPollingSessions(CommonComponents.MyLocalCredential)
            ' The count is set before any update is queued, so the first queued update shows the
            ' full total.
            _PollSessionsMetadataToUploadCount = recycledPollsMetaDataList.Count
            ' Syncing recycledPollsMetaData
            For Each recycledPollsMetaData In recycledPollsMetaDataList
                Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf Me.UpdateUploadPollsMetadataCount))
                ' The sync status is updated only after the cloud accepts the metadata. A rejected
                ' item keeps its local status and only clears the success flag.
                If CommonComponents.CloudVoteApiClientObj.AddPolledTemplateMetaData(recycledPollsMetaData) Then
                    ' Each inner list is identified by the PollingDataId of its first entry. An
                    ' empty inner list makes First throw, which ends the loop and returns False.
                    MyLocalPollService.UpdateRecycledPollSyncStatus(CommonComponents.MyLocalCredential, recycledPollsMetaData.First.PollingDataId.ToString())
                Else
                    ' Mark the result unsuccessful if atleast some recycledPollsMetaData is not synced
                    success = False
                End If
            Next

        Catch ex As Exception
            ' Any exception, including one from fetching the local metadata, makes the whole
            ' result unsuccessful.
            success = False
            HandleException(ex, NameOf(SyncRecycledPollsMetadata))
        End Try

        Return success

    End Function

    ''' <summary>
    ''' Event Handler for Sync Polls Button Click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub SyncPollsButton_Click(sender As Object, e As RoutedEventArgs) Handles SyncPollsButton.Click
        Try
            HidePopup()
            If Not IsInternetConnectionVerifiedByUser() Then
                Return
            End If
            ' The selection is read here on the UI thread, before the sync moves to a pool thread.
            _SelectedPollsToUpload = PollsListViewerControl.SelectedItems
            If _MainWindowViewModelObj.ShowStepByStepView Then
                ' Step-by-step view syncs only the selected sessions, so an empty selection stops
                ' the sync here.
                If _SelectedPollsToUpload Is Nothing OrElse _SelectedPollsToUpload.Count = 0 Then
                    ShowToastMessage("Please select session(s) to sync.", "Alert", 3000)
                    Return
                End If
            End If
            If CommonComponents.MyCloudCredential.IsAuthenticated Then
                ' SyncPollSessions then runs off the UI thread, which is why it queues its popups
                ' through the Dispatcher.
                _SyncPollsTask = Task.Run(AddressOf SyncPollSessions)
            Else
                PendingAction = "SyncPollingSessions"
                LoginThroughServer(False)
            End If
        Catch ex As Exception
            HandleException((GetType(MainWindow).Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name), ex)
        End Try

    End Sub

    Private Sub ShowPollUploadFailureMessage()
        Try
            ShowToastMessage("Unable to upload session. Could not find associated template on cloud.", "Alert", 3000)
        Catch ex As Exception
            HandleException((GetType(MainWindow).Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name), ex)
        End Try
    End Sub
#End Region

End Class
