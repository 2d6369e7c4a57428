' Reconciles the templates kept on this machine with those on the cloud service, in both the
' active and the archived state. StartSynchronizingTemplates builds four dictionaries keyed by
' template id, two from the in-memory local list items and two from the cloud.
' PopulateSynchronizationTemplatesLists turns differences in state and last-modified date into id
' lists, GetModifiedTemplatesIdsFromCloud adds ids changed on the cloud since the stored sync
' date, and ExecuteOnSyncTemplatesLists acts on those lists in a fixed order. Newer local template
' settings are then pushed up and the sync date is stored. In demo mode every per-id loop stops
' before its first id.
Imports System.Management
Imports System.Net.Http.Headers
Imports System.Reflection
Imports System.Runtime.Remoting.Messaging
Imports System.Threading
Imports System.Windows.Threading
Imports System.Xml.Serialization
Imports ARModels
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels
Imports EZVotePPTXParser
Imports ListViewerControl
Imports LockboxManager
Imports LoggingLibrary
Imports MelreTor.ViewModels.Helper
Imports Microsoft.AspNetCore.SignalR.Client
Imports Microsoft.Win32
Imports PollDataStore
Imports PollModels
Imports PollModels.Session
Imports System.Windows.Forms
Imports PollServiceLibrary
Imports PPTXConvertor
Imports HardwarePollingManager
Imports CustomControlLibrary
Imports SubscriptionModels
Imports TimelineGraphicsOverlay
Imports QRCoder
Imports System.Security.Policy
Imports System.Data.SqlClient
Imports System.Windows.Controls

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Totals for one template sync, set in StartSynchronizingTemplates just before
    ''' ExecuteOnSyncTemplatesLists runs, which is where the per-item count updates are queued to
    ''' the dispatcher.
    ''' </summary>
    Private _SessionsToDownloadCount As Integer
    Private _SessionsToChangeStatusCount As Integer


    ''' <summary>
    ''' Held while the matching list field below is copied into a dictionary, so the copy sees the
    ''' list as one consistent set with respect to any code that locks the same object.
    ''' </summary>
    Dim loadTemplatesLock As Object
    Dim loadArchiveTemplatesLock As Object
    ''' <summary>
    ''' Local template list items; their ID, LastModifiedDate and Caption become TemplateId,
    ''' LastModifiedDate and TemplateName in the local dictionaries used for comparison.
    ''' </summary>
    Private _TemplateListItemViewModels As List(Of ListItemViewModel)
    Private _ArchivedTemplateListItemViewModels As List(Of ListItemViewModel)
    ''' <summary>
    ''' Builds the cloud archived dictionary from the user's archived templates plus the
    ''' subscription's child or shared archived templates, copying only TemplateId, LastModifiedDate
    ''' and TemplateName into fresh view models. Unlike the local dictionary builders, an outer
    ''' failure is rethrown, so StartSynchronizingTemplates abandons the whole sync, including
    ''' writing the sync date.
    ''' </summary>
    Private Function GetCloudArchivedTemplatesDictionary() As Dictionary(Of Integer, MelreTor.ViewModels.Template.TemplateGetInfoViewModel)
        Dim ArchivedTemplatesTemp As New Dictionary(Of Integer, MelreTor.ViewModels.Template.TemplateGetInfoViewModel)
        Dim ArchivedTemplatesInfo As List(Of MelreTor.ViewModels.Template.TemplateGetInfoViewModel)
        Dim ChildOrSharedArchivedTemplatesInfo As List(Of MelreTor.ViewModels.Template.TemplateGetInfoViewModel)
        Dim ArchivedTemplateViewModel As MelreTor.ViewModels.Template.TemplateGetInfoViewModel = Nothing
        Try
            ChildOrSharedArchivedTemplatesInfo = Nothing
            ArchivedTemplatesInfo = CloudVoteApiClientObj.GetArchivedTemplatesInfoByUserId()
            Try
                ' A Child subscription reads its child archived templates and every other
                ' subscription type reads the shared ones. A failure here is only logged, which
                ' leaves the list Nothing, so the user's own archived templates still go through.
                If MyCloudCredential.SubscriptionType = PollModels.Credential.SubscriptionTypeEnumeration.Child Then
                    ChildOrSharedArchivedTemplatesInfo = CloudVoteApiClientObj.GetChildArchivedTemplatesInfo(MyCloudCredential.SubscriptionId)
                Else
                    ChildOrSharedArchivedTemplatesInfo = CloudVoteApiClientObj.GetSharedArchivedTemplatesInfo(MyCloudCredential.SubscriptionId)
                End If
            Catch ex As Exception
                _Loger.LogException("GetCloudArchivedTemplatesDictionary", ex)
            End Try
            If ChildOrSharedArchivedTemplatesInfo IsNot Nothing Then
                ArchivedTemplatesInfo.AddRange(ChildOrSharedArchivedTemplatesInfo)
            End If
            For Each ArchivedTemplateInfo As MelreTor.ViewModels.Template.TemplateGetInfoViewModel In ArchivedTemplatesInfo
                ArchivedTemplateViewModel = New MelreTor.ViewModels.Template.TemplateGetInfoViewModel
                ArchivedTemplateViewModel.TemplateId = ArchivedTemplateInfo.TemplateId
                ArchivedTemplateViewModel.LastModifiedDate = ArchivedTemplateInfo.LastModifiedDate
                ArchivedTemplateViewModel.TemplateName = ArchivedTemplateInfo.TemplateName
                ' A TemplateId that repeats across the two lists keeps the last entry read.
                ArchivedTemplatesTemp(ArchivedTemplateViewModel.TemplateId) = ArchivedTemplateViewModel
            Next
        Catch ex As Exception
            HandleException("GetCloudArchivedTemplatesDictionary", ex)
            Throw
        End Try
        Return ArchivedTemplatesTemp
    End Function

    ''' <summary>
    ''' Copies the local archived list items into a dictionary keyed by ID while holding
    ''' loadArchiveTemplatesLock. Add throws on a repeated ID; the exception is handled and the
    ''' entries copied so far are returned, so a failure yields a partial or empty dictionary
    ''' instead of stopping the sync, and any cloud template then missing from it is queued for
    ''' download.
    ''' </summary>
    Private Function GetLocalArchivedTemplatesDictionary() As Dictionary(Of Integer, MelreTor.ViewModels.Template.TemplateGetInfoViewModel)
        Dim ArchivedTemplatesDictionaryTemp As New Dictionary(Of Integer, MelreTor.ViewModels.Template.TemplateGetInfoViewModel)
        Dim ArchivedTemplateViewModel As MelreTor.ViewModels.Template.TemplateGetInfoViewModel = Nothing
        Try
            SyncLock loadArchiveTemplatesLock
                For Each templateItem In _ArchivedTemplateListItemViewModels
                    ArchivedTemplateViewModel = New MelreTor.ViewModels.Template.TemplateGetInfoViewModel
                    ArchivedTemplateViewModel.TemplateId = templateItem.ID
                    ArchivedTemplateViewModel.LastModifiedDate = templateItem.LastModifiedDate
                    ArchivedTemplateViewModel.TemplateName = templateItem.Caption
                    ArchivedTemplatesDictionaryTemp.Add(ArchivedTemplateViewModel.TemplateId, ArchivedTemplateViewModel)
                Next
            End SyncLock
        Catch ex As Exception
            HandleException("GetLocalArchivedTemplatesDictionary", ex)
        End Try
        Return ArchivedTemplatesDictionaryTemp
    End Function

    ''' <summary>
    ''' Same copy as GetLocalArchivedTemplatesDictionary, done for the active list under
    ''' loadTemplatesLock, with the same result on a repeated ID or any other failure.
    ''' </summary>
    Private Function GetLocalActiveTemplatesDictionary() As Dictionary(Of Integer, MelreTor.ViewModels.Template.TemplateGetInfoViewModel)
        Dim ActiveTemplatesDictionaryTemp As New Dictionary(Of Integer, MelreTor.ViewModels.Template.TemplateGetInfoViewModel)
        Dim ActiveTemplateViewModel As MelreTor.ViewModels.Template.TemplateGetInfoViewModel = Nothing
        Try
            SyncLock loadTemplatesLock
                For Each templateItem In _TemplateListItemViewModels
                    ActiveTemplateViewModel = New MelreTor.ViewModels.Template.TemplateGetInfoViewModel
                    ActiveTemplateViewModel.TemplateId = templateItem.ID
                    ActiveTemplateViewModel.LastModifiedDate = templateItem.LastModifiedDate
                    ActiveTemplateViewModel.TemplateName = templateItem.Caption
                    ActiveTemplatesDictionaryTemp.Add(ActiveTemplateViewModel.TemplateId, ActiveTemplateViewModel)
                Next
            End SyncLock
        Catch ex As Exception
            HandleException("GetLocalActiveTemplatesDictionary", ex)
        End Try
        Return ActiveTemplatesDictionaryTemp
    End Function

    ''' <summary>
    ''' Pushes template settings to the cloud for the ids GetModifiedTemplatesIdsFromLocal reports,
    ''' but only where the local settings are strictly newer than the cloud copy. Equal or older
    ''' settings, or a missing side, are left alone. Any exception ends the loop, so the remaining
    ''' ids wait for the next sync.
    ''' </summary>
    Private Sub SyncTemplateSettings()
        Try
            Dim convertor As New ClassConverter.TemplateSettingsConverter
            'Find all active template ids  which have changed locally.
            Dim onlineLocalTemplateIdsToSync As List(Of Integer) = GetModifiedTemplatesIdsFromLocal()
            Dim lastModifiedTemplateSettingsTemp As PollModels.TemplateSettings = Nothing
            Dim localTemplateSettingsTemp As PollModels.TemplateSettings = Nothing
            Dim templateSession As PollModels.Session = Nothing
            'Update template settings to cloud only if local settings are newer than cloud settings.
            If onlineLocalTemplateIdsToSync IsNot Nothing Then
                For Each templateId As Integer In onlineLocalTemplateIdsToSync
                    If IsDemoMode Then
                        Exit For
                    End If
                    lastModifiedTemplateSettingsTemp = Nothing
                    templateSession = Nothing
                    lastModifiedTemplateSettingsTemp = CloudVoteApiClientObj.GetTemplateSettings(templateId)
                    templateSession = MyLocalPollService.GetTemplateSession(MyLocalCredential, templateId)
                    localTemplateSettingsTemp = templateSession?.TemplateSettings
                    ' A blank template name is filled from the session name before upload. The
                    ' filled name is stored locally only when PutTemplateSession runs below, which
                    ' happens only when the settings are uploaded.
                    If localTemplateSettingsTemp IsNot Nothing AndAlso
                        String.IsNullOrWhiteSpace(templateSession.TemplateSettings.TemplateName) Then
                        templateSession.TemplateSettings.TemplateName = templateSession.SessionName
                    End If
                    If localTemplateSettingsTemp IsNot Nothing AndAlso
                        lastModifiedTemplateSettingsTemp IsNot Nothing Then
                        ' Example: local settings at 10:05 and cloud settings at 10:00 upload the
                        ' local copy; with both at 10:00 nothing is sent.
                        If localTemplateSettingsTemp.LastModifiedDateTime > lastModifiedTemplateSettingsTemp.LastModifiedDateTime Then
                            CloudVoteApiClientObj.UpdateTemplateSettings(convertor.ConvertPollModelsTemplateSettings(localTemplateSettingsTemp, True))
                            ' Writes the session back so the local store holds the settings just
                            ' uploaded, including any name filled in above.
                            MyLocalPollService.PutTemplateSession(MyLocalCredential, templateSession.SessionKey, templateSession)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            HandleException(MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the sync lists in a fixed order: downloads into the active and archived state first,
    ''' then local deletions, then archiving and restoring on the cloud. Each step handles its own
    ''' exceptions, so a failure in one list does not stop the later ones. Each delete list has
    ''' already had its own state's download ids removed. A template re-downloaded into the same
    ''' state is therefore not deleted locally first, while one changing state is downloaded before
    ''' its old local copy is deleted.
    ''' </summary>
    Private Sub ExecuteOnSyncTemplatesLists(ByRef lstDownAcT As List(Of Integer),
                                        ByRef lstDownArT As List(Of Integer),
                                        ByRef lstDelLAcT As List(Of Integer),
                                        ByRef lstDelLArT As List(Of Integer),
                                        ByRef lstUpdSWArT As List(Of Integer),
                                        ByRef lstUpdSWAcT As List(Of Integer),
                                        ByRef lstUpdtWArT As List(Of Integer),
                                        ByRef lstUpdtWAcT As List(Of Integer),
                                        ByRef lstUpAcT As List(Of Integer),
                                        ByRef lstUpArT As List(Of Integer))
        Try
            DownloadActiveTemplates(lstDownAcT)
            DownloadArchivedTemplates(lstDownArT)
            DeleteLocalActiveSession(lstDelLAcT, SessionTypeEnumeration.Template)
            DeleteLocalArchivedSession(lstDelLArT, SessionTypeEnumeration.Template)
            ' Ids archived locally whose local date is newer than the cloud active copy are
            ' archived on the cloud. The next line restores on the cloud the ids that are active
            ' locally and newer than the cloud archived copy.
            UpdateSessionStatusOnCloud(lstUpdSWArT, True, SessionTypeEnumeration.Template)
            UpdateSessionStatusOnCloud(lstUpdSWAcT, False, SessionTypeEnumeration.Template)
        Catch ex As Exception
            HandleException("ExecuteOnSyncTemplatesLists", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes each local active session of the given type. The first failure ends this list only,
    ''' and demo mode stops it before any deletion.
    ''' </summary>
    Private Sub DeleteLocalActiveSession(ByRef lstDelLAcS As List(Of Integer),
                            ByVal sessionType As SessionTypeEnumeration)
        Try

            For Each sessionId As Integer In lstDelLAcS
                If IsDemoMode Then
                    Exit For
                End If
                MyLocalPollService.DeleteLocalSession(MyLocalCredential, sessionId, sessionType, SessionState.Active)

            Next
        Catch ex As Exception
            HandleException("DeleteLocalActiveSession", ex)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Archived counterpart of DeleteLocalActiveSession, with the same stop-at-first-failure
    ''' behavior.
    ''' </summary>
    Private Sub DeleteLocalArchivedSession(ByRef lstDelLArS As List(Of Integer),
                            ByVal sessionType As SessionTypeEnumeration)
        Try

            For Each sessionId As Integer In lstDelLArS
                If IsDemoMode Then
                    Exit For
                End If
                MyLocalPollService.DeleteLocalSession(MyLocalCredential, sessionId, sessionType, SessionState.Archived)

            Next
        Catch ex As Exception
            HandleException("DeleteLocalArchivedSession", ex)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Moves each id from the cloud into the local active state. The count update is queued
    ''' asynchronously on the window's dispatcher before each move, so it can run on the UI thread
    ''' before that move finishes. One update is queued per id attempted, not per id completed.
    ''' </summary>
    Private Sub DownloadActiveTemplates(ByRef lstDownAcT As List(Of Integer))

        Try
            For Each sessionId As Integer In lstDownAcT
                If IsDemoMode Then
                    Exit For
                End If
                Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf UpdateDownloadTemplatesCount))
                MyCloudPollService.MoveSessionFromCloudDrive(MyLocalCredential, sessionId, SessionTypeEnumeration.Template, SessionState.Active)
            Next
        Catch ex As Exception
            HandleException("DownloadActiveTemplates", ex)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Same as DownloadActiveTemplates, but places each session in the archived state.
    ''' </summary>
    Private Sub DownloadArchivedTemplates(ByRef lstDownArT As List(Of Integer))
        Try
            For Each sessionId As Integer In lstDownArT
                If IsDemoMode Then
                    Exit For
                End If
                Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf UpdateDownloadTemplatesCount))
                MyCloudPollService.MoveSessionFromCloudDrive(MyLocalCredential, sessionId, SessionTypeEnumeration.Template, SessionState.Archived)
            Next
        Catch ex As Exception
            HandleException("DownloadArchivedTemplates", ex)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Archives each id on the cloud when doArchiveSession is True and restores it when False. A
    ''' Poll session type queues the polls status counter and any other type queues the templates
    ''' counter, one update per id before its cloud call. The first failure ends the loop.
    ''' </summary>
    Private Sub UpdateSessionStatusOnCloud(ByRef lstTemplates As List(Of Integer),
                                      ByRef doArchiveSession As Boolean,
                                      sessionType As PollModels.Session.SessionTypeEnumeration)
        Try
            For Each id As Integer In lstTemplates
                If IsDemoMode Then
                    Exit For
                End If
                If sessionType = PollModels.Session.SessionTypeEnumeration.Poll Then
                    Dispatcher.BeginInvoke(DispatcherPriority.Normal,
                                          New ThreadStart(AddressOf UpdateStatusChangePollsCount))
                Else
                    Dispatcher.BeginInvoke(DispatcherPriority.Normal,
                                          New ThreadStart(AddressOf UpdateStatusChangeTemplatesCount))
                End If


                If doArchiveSession Then
                    MyCloudPollService.ArchiveSession(MyLocalCredential, id, sessionType)
                Else
                    MyCloudPollService.RestoreSesssion(MyLocalCredential, id, sessionType)
                End If

            Next
        Catch ex As Exception
            HandleException("UpdateSessionStatusOnCloud", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sorts ids into action lists from four dictionaries. As filled by
    ''' StartSynchronizingTemplates, lAcTD and lArTD hold the local active and archived templates,
    ''' and wAcTD and wArTD the cloud ones. Each local id is matched first against the cloud
    ''' dictionary of its own state, then the other. The older side loses, equal dates produce no
    ''' action, and a local id missing from the cloud is queued for local deletion. Cloud ids absent
    ''' locally are queued for download in their cloud state. On an exception the lists keep what
    ''' was added so far, and the caller still acts on them.
    ''' </summary>
    Private Sub PopulateSynchronizationTemplatesLists(ByRef lAcTD As Dictionary(Of Integer, MelreTor.ViewModels.Template.TemplateGetInfoViewModel),
                                     ByRef lArTD As Dictionary(Of Integer, MelreTor.ViewModels.Template.TemplateGetInfoViewModel),
                                     ByRef wAcTD As Dictionary(Of Integer, MelreTor.ViewModels.Template.TemplateGetInfoViewModel),
                                     ByRef wArTD As Dictionary(Of Integer, MelreTor.ViewModels.Template.TemplateGetInfoViewModel),
                                     ByRef lstDownAcT As List(Of Integer),
                                     ByRef lstDownArT As List(Of Integer),
                                     ByRef lstDelLAcT As List(Of Integer),
                                     ByRef lstDelLArT As List(Of Integer),
                                     ByRef lstUpdSWArT As List(Of Integer),
                                     ByRef lstUpdSWAcT As List(Of Integer),
                                     ByRef lstUpdtWArT As List(Of Integer),
                                     ByRef lstUpdtWAcT As List(Of Integer),
                                     ByRef lstUpAcT As List(Of Integer),
                                     ByRef lstUpArT As List(Of Integer))
        Dim lAcTV As MelreTor.ViewModels.Template.TemplateGetInfoViewModel = Nothing
        Dim lArTV As MelreTor.ViewModels.Template.TemplateGetInfoViewModel = Nothing
        Dim wAcTV As MelreTor.ViewModels.Template.TemplateGetInfoViewModel = Nothing
        Dim wArTV As MelreTor.ViewModels.Template.TemplateGetInfoViewModel = Nothing

        Try
            For Each lAcTV In lAcTD.Values
                ' An id in BlockedTemplateIds, compared as a string, is queued for an active
                ' download whatever the cloud holds, and this branch never queues it for deletion.
                If BlockedTemplateIds.Contains(lAcTV.TemplateId.ToString) Then
                    lstDownAcT.Add(lAcTV.TemplateId)
                ElseIf wAcTD.ContainsKey(lAcTV.TemplateId) Then
                    wAcTV = wAcTD(lAcTV.TemplateId)
                    ' Example: local 09:00 against cloud active 10:00 queues the id for deletion
                    ' and for active download, and the deletion is dropped again at the end. Local
                    ' 11:00 goes to lstUpdtWAcT instead.
                    If lAcTV.LastModifiedDate < wAcTV.LastModifiedDate Then
                        lstDelLAcT.Add(lAcTV.TemplateId)
                        lstDownAcT.Add(lAcTV.TemplateId)
                    ElseIf lAcTV.LastModifiedDate > wAcTV.LastModifiedDate Then
                        lstUpdtWAcT.Add(lAcTV.TemplateId)
                    End If
                ElseIf wArTD.ContainsKey(lAcTV.TemplateId) Then
                    wArTV = wArTD(lAcTV.TemplateId)
                    ' Example: id 7 active locally at 10:00 but archived on the cloud at 11:00 is
                    ' queued for local active deletion and archived download. Because the final
                    ' Except only subtracts the active download list, both steps run. If the local
                    ' copy is newer, the id is restored on the cloud instead.
                    If lAcTV.LastModifiedDate < wArTV.LastModifiedDate Then
                        lstDelLAcT.Add(lAcTV.TemplateId)
                        lstDownArT.Add(lAcTV.TemplateId)
                    ElseIf lAcTV.LastModifiedDate > wArTV.LastModifiedDate Then
                        lstUpdSWAcT.Add(lAcTV.TemplateId)
                    End If
                Else
                    ' The id is active locally but in neither cloud dictionary, so the local copy
                    ' is removed.
                    lstDelLAcT.Add(lAcTV.TemplateId)
                End If

            Next

            ' Mirror of the loop above for local archived templates, checking the cloud archived
            ' dictionary first; blocked ids get no special handling here. A newer local archived
            ' copy of a cloud active template is archived on the cloud.
            For Each lArTV In lArTD.Values
                If wArTD.ContainsKey(lArTV.TemplateId) Then
                    wArTV = wArTD(lArTV.TemplateId)
                    If lArTV.LastModifiedDate < wArTV.LastModifiedDate Then
                        lstDelLArT.Add(lArTV.TemplateId)
                        lstDownArT.Add(lArTV.TemplateId)
                    ElseIf lArTV.LastModifiedDate > wArTV.LastModifiedDate Then
                        lstUpdtWArT.Add(lArTV.TemplateId)
                    End If
                ElseIf wAcTD.ContainsKey(lArTV.TemplateId) Then
                    wAcTV = wAcTD(lArTV.TemplateId)
                    If lArTV.LastModifiedDate < wAcTV.LastModifiedDate Then
                        lstDelLArT.Add(lArTV.TemplateId)
                        lstDownAcT.Add(lArTV.TemplateId)
                    ElseIf lArTV.LastModifiedDate > wAcTV.LastModifiedDate Then
                        lstUpdSWArT.Add(lArTV.TemplateId)
                    End If
                Else
                    lstDelLArT.Add(lArTV.TemplateId)
                End If
            Next

            ' Templates found only on the cloud are downloaded into the state the cloud reports.
            ' An id present in both cloud dictionaries and absent locally lands in both download
            ' lists.
            For Each wAcTV In wAcTD.Values
                If Not lAcTD.ContainsKey(wAcTV.TemplateId) AndAlso
                    Not lArTD.ContainsKey(wAcTV.TemplateId) Then

                    lstDownAcT.Add(wAcTV.TemplateId)

                End If
            Next

            For Each wArTV In wArTD.Values
                If Not lAcTD.ContainsKey(wArTV.TemplateId) AndAlso
                    Not lArTD.ContainsKey(wArTV.TemplateId) Then

                    lstDownArT.Add(wArTV.TemplateId)

                End If
            Next


            ' Except removes ids that will be re-downloaded into the same state and also drops
            ' duplicates. Because the lists are ByRef, these new lists replace the caller's
            ' variables; with ByVal the caller would keep the unfiltered lists.
            lstDelLAcT = lstDelLAcT.Except(lstDownAcT).ToList
            lstDelLArT = lstDelLArT.Except(lstDownArT).ToList

        Catch ex As Exception
            HandleException("PopulateSynchronizationTemplatesLists", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Drives one template sync. A failure in the cloud archived fetch is rethrown and ends the
    ''' sync here before any list is acted on. PopulateSynchronizationTemplatesLists,
    ''' ExecuteOnSyncTemplatesLists and SyncTemplateSettings each handle their own exceptions, so
    ''' later steps still run.
    ''' </summary>
    Private Sub StartSynchronizingTemplates()
        Try

            Dim lAcTD As New Dictionary(Of Integer, MelreTor.ViewModels.Template.TemplateGetInfoViewModel)
            Dim lArTD As New Dictionary(Of Integer, MelreTor.ViewModels.Template.TemplateGetInfoViewModel)
            Dim wAcTD As New Dictionary(Of Integer, MelreTor.ViewModels.Template.TemplateGetInfoViewModel)
            Dim wArTD As New Dictionary(Of Integer, MelreTor.ViewModels.Template.TemplateGetInfoViewModel)
            Dim lstDownAcT As New List(Of Integer)
            Dim lstDownArT As New List(Of Integer)
            Dim lstDelLAcT As New List(Of Integer)
            Dim lstDelLArT As New List(Of Integer)
            Dim lstUpdSWArT As New List(Of Integer)
            Dim lstUpdSWAcT As New List(Of Integer)
            Dim lstUpdtWArT As New List(Of Integer)
            Dim lstUpdtWAcT As New List(Of Integer)
            Dim lstUpAcT As New List(Of Integer)
            Dim lstUpArT As New List(Of Integer)
            lAcTD = GetLocalActiveTemplatesDictionary()
            lArTD = GetLocalArchivedTemplatesDictionary()
            wAcTD = GetCloudActiveTemplatesDictionary()
            wArTD = GetCloudArchivedTemplatesDictionary()
            PopulateSynchronizationTemplatesLists(lAcTD, lArTD, wAcTD, wArTD,
                                            lstDownAcT, lstDownArT, lstDelLAcT, lstDelLArT,
                                            lstUpdSWArT, lstUpdSWAcT, lstUpdtWArT, lstUpdtWAcT,
                                            lstUpAcT, lstUpArT)
            ' Runs after the date comparison, so ids the cloud reports as modified since the last
            ' sync are downloaded even when their dates match or the local copy is newer. Ids
            ' already queued are skipped.
            GetModifiedTemplatesIdsFromCloud(lstDownAcT, lstDownArT, wAcTD, wArTD)

            ' The download total counts both states. The status-change total counts only the
            ' archive and restore lists that ExecuteOnSyncTemplatesLists acts on.
            _SessionsToDownloadCount = lstDownAcT.Count + lstDownArT.Count
            _SessionsToChangeStatusCount = lstUpdSWAcT.Count + lstUpdSWArT.Count
            ExecuteOnSyncTemplatesLists(lstDownAcT, lstDownArT, lstDelLAcT, lstDelLArT,
                                        lstUpdSWArT, lstUpdSWAcT, lstUpdtWArT, lstUpdtWAcT,
                                        lstUpAcT, lstUpArT)
            SyncTemplateSettings()
            ' The sync date is written even when the steps after the cloud lists failed, because
            ' each of them handles its own exceptions. The next run asks the cloud for templates
            ' modified since this moment.
            If Not IsDemoMode Then
                MyLockboxManager.PutTemplatesLastSyncDate(MyCloudCredential.SubscriptionId, Now)
            End If
        Catch ex As Exception
            HandleException("StartSynchronizingTemplates", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the last template sync date stored for the subscription and asks the cloud for the
    ''' template ids modified since then. Each id not yet queued is appended to the download list of
    ''' whichever cloud dictionary holds it, and ids in neither cloud dictionary are ignored. On a
    ''' failure the lists keep the ids added so far.
    ''' </summary>
    Private Function GetModifiedTemplatesIdsFromCloud(ByRef lstDownAcT As List(Of Integer),
                                 ByRef lstDownArT As List(Of Integer),
                                 ByRef wAcTD As Dictionary(Of Integer, MelreTor.ViewModels.Template.TemplateGetInfoViewModel),
                                 ByRef wArTD As Dictionary(Of Integer, MelreTor.ViewModels.Template.TemplateGetInfoViewModel)) As List(Of Integer)

        Dim modifiedTemplates As New List(Of Integer)
        Dim syncDate As DateTime
        Dim items As List(Of Integer)
        Try
            syncDate = MyLockboxManager.GetTemplatesLastSyncDate(MyCloudCredential.SubscriptionId)
            ' The date is logged after conversion to UTC, while the cloud call below receives the
            ' stored value unconverted.
            _Loger.LogInformation("GetModifiedTemplatesIdsFromCloud", "Last Sync Date is " & Utility.ConvertDateTimeFromLocalTimeZoneToUTC(syncDate).ToString)
            items = CloudVoteApiClientObj.GetModifiedTemplatesIds(MyCloudCredential.SubscriptionId, syncDate)
            For Each item As Integer In items
                If Not lstDownAcT.Contains(item) AndAlso
                Not lstDownArT.Contains(item) Then
                    ' An id found in both cloud dictionaries is queued for both states.
                    If wAcTD.ContainsKey(item) Then
                        lstDownAcT.Add(item)
                    End If

                    If wArTD.ContainsKey(item) Then
                        lstDownArT.Add(item)
                    End If
                End If
            Next
        Catch ex As Exception
            HandleException(MethodBase.GetCurrentMethod().Name, ex)
        End Try
        Return modifiedTemplates
    End Function

End Class
