' Loads archived poll sessions into their list viewer and reopens the presenter on the end-session
' view. It also synchronizes poll sessions between local storage and the cloud, and exports a
' local report. Synchronization starts in StartSynchronizingPolls, which reads local, cloud and
' cloud-deleted polls into dictionaries keyed by session id. PopulateSynchronizationPollsLists
' sorts those ids into per-action lists, and ExecuteOnSyncPollsLists then deletes, downloads and
' uploads them. Each upload passes from UploadPollingSessions to UploadPollingSession, one session
' at a time. Every method catches its own exceptions and passes them to HandleException instead of
' rethrowing them, so a failure ends only that method and its caller carries on.
Imports System.DirectoryServices.ActiveDirectory
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading
Imports Amazon.S3.Model
Imports SelnoRex.BackOfficeServices.VoicingModels
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels
Imports EZVOTEConnect.ARModels
Imports EZVOTEConnect.GlassYesNoPrompt
Imports EZVOTEConnect.MelreTor.ViewModels.Estimator
Imports MelreTor.ViewModels.Polling
Imports EZVOTEConnect.My.Resources
Imports EZVOTEConnect.PollDataStore
Imports EZVOTEConnect.PollExtAppControlLibrary
Imports EZVOTEConnect.PollHubProxy
Imports EZVOTEConnect.PollServiceLibrary
Imports EZVOTEConnect.ScreenLibrary
Imports EZVOTEConnect.TriviaGameAppControlLibrary
Imports EZVotePPTXParser
Imports HardwarePollingManager
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports ObjectSerializer
Imports OfficeOpenXml
Imports PollModels
Imports PPTXConvertor
Imports SubscriptionModels
Imports System.Windows.Media.Animation
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Windows.Interop
Imports EZVOTEConnect.GridTableModels
Imports System.Windows.Media.Media3D
Imports LoggingLibrary
Imports System.Runtime.InteropServices
Imports ProxyAwareComponents
Imports System.Net.Sockets
Imports WelneVex
Imports TwoButtonPrompt
Imports CSVLibrary
Imports PowerPointBarChart
Imports PowerPointLineChart
Imports PowerPointPieChart
Imports LockboxManager
Imports Microsoft.AspNetCore.SignalR.Client
Imports ClassConverter
Imports System.Drawing.Imaging
Imports System.Text
Imports WarningBalloon
Imports CaptiveImage
Imports System.Threading.Thread
Imports ARServiceForFileSystem


Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "DeletedPolls"

    ''' <summary>
    ''' The loading message is shown first, then GetDeletedSessionsDictionary runs on a thread-pool
    ''' thread so the window stays responsive. The viewer is loaded from
    ''' _DeletedPollsListItemViewModels only after that await, so it reads what the background call
    ''' produced.
    ''' </summary>
    Private Async Function DisplayDeletedPollSessionsAsync() As Task
        Try
            DeletedPollsListViewerControl.ShowLoadingMessage("Loading Archived Reports")
            Await Task.Run(AddressOf GetDeletedSessionsDictionary)
            DeletedPollsListViewerControl.LoadItems(_DeletedPollsListItemViewModels, True)
            ApplyListViewersDefaultSettings()
            DeletedPollsListViewerControl.HideLoadingMessage()
        Catch ex As Exception
            HandleException("MainWindow.DisplayArchivedPollSessions", ex)
        End Try
    End Function

#End Region

#Region "PollingAppEventHandlers"

    ''' <summary>
    ''' The main window is hidden, and the test keypads are awaited until stopped, before the
    ''' presenter screen is created with a slideshow setup option string. The end-session view for
    ''' sessionKey is then shown, and the first-start flag is cleared.
    ''' </summary>
    Public Async Sub ProcessingEnable_Handler(sessionKey As String)
        Try
            Hide()
            Await _MainWindowViewModelObj.EnsureTestKeypadsStoppedAsync()
            presenterAppObj = New MelvoZa.AppScreen(Me, "POLLINGAPPTYPE=SLIDESHOW;SETUPSLIDESHOWVIEW=TRUE", False)
            presenterAppObj.ShowEndSessionView(sessionKey)
            StartingPresenterFirstTime = False
        Catch ex As Exception
            HandleException("ProcessingEnable_Handler", ex)
        End Try

    End Sub

#End Region

#Region "AzuresyncCode"


    ''' <summary>
    ''' Ids are handled in list order, one at a time. Because the Try wraps the whole loop, an
    ''' exception from reading a header skips every remaining id in the list.
    ''' </summary>
    Private Async Function UploadPollingSessions(lstSessionsId As List(Of Integer), state As PollModels.Session.SessionState) As Task

        Try

            For Each SessionId As Integer In lstSessionsId

                ' In demo mode the loop exits on its first pass, so nothing is uploaded for the
                ' list.
                If CommonComponents.IsDemoMode Then
                    Exit For
                End If

                ' BeginInvoke queues the count update on the UI thread without waiting for it, so
                ' the upload does not block on the display.
                Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf UpdateUploadPollsCount))

                Dim sessionheader As SessionHeader = MyLocalPollService.GetPollingSessionHeader(CommonComponents.MyLocalCredential, CStr(SessionId))

                ' Only processed sessions are uploaded. An unprocessed one is skipped and sets
                ' _UnprocessedPollsFailedToSync instead.
                If sessionheader.IsProcessed Then
                    'Handling Window Close Click Event when UploadPollingSession is already being executed by adding a condition to check
                    If UserHasConfirmedExitApp Then
                        ' Once the user has confirmed closing the app, the remaining sessions are
                        ' left unuploaded rather than started during shutdown.
                        Exit For
                    End If
                    Await UploadPollingSession(CStr(SessionId), state, _MainWindowViewModelObj.KeepLocalReports, _MainWindowViewModelObj.ShowSyncNotification)
                Else
                    _UnprocessedPollsFailedToSync = True
                End If
            Next

        Catch ex As Exception
            HandleException("UploadPollingSessions", ex)

        End Try
    End Function

    ''' <summary>
    ''' The ten lists arrive already classified by PopulateSynchronizationPollsLists. Because of the
    ''' single Try, an exception in any delete or download step stops every later step, including
    ''' all uploads.
    ''' </summary>
    Private Async Function ExecuteOnSyncPollsLists(lstDownAcP As List(Of Integer), lstDownArP As List(Of Integer), lstDelLAcP As List(Of Integer), lstDelLArP As List(Of Integer), lstUpdSWArP As List(Of Integer), lstUpdSWAcP As List(Of Integer), lstUpdtWArP As List(Of Integer), lstUpdtWAcP As List(Of Integer), lstUpAcP As List(Of Integer), lstUpArP As List(Of Integer)) As Task

        Try
            _Loger.LogInformation("ExecuteOnSyncPollsLists", "Started")

            ' An older local copy is deleted before the cloud copy is downloaded, as one poll can
            ' be queued for both in the same state. Step-by-step view syncs only the selected polls,
            ' where every other cloud poll would count as cloud-only, so it downloads and deletes
            ' nothing. Status changes then run before new uploads, and each list finishes before
            ' the next starts because every call is awaited.
            If Not _MainWindowViewModelObj.ShowStepByStepView Then
                DeleteLocalActiveSession(lstDelLAcP, PollModels.Session.SessionTypeEnumeration.Poll)
                DeleteLocalArchivedSession(lstDelLArP, PollModels.Session.SessionTypeEnumeration.Poll)
                DownloadActivePolls(lstDownAcP)
                DownloadArchivedPolls(lstDownArP)
            End If
            ' Sessions whose status changed are uploaded with the target state given here,
            ' archived ones first and then active ones. New uploads follow, active first and then
            ' archived.
            Await UploadPollingSessions(lstUpdSWArP, PollModels.Session.SessionState.Archived)
            Await UploadPollingSessions(lstUpdSWAcP, PollModels.Session.SessionState.Active)
            Await UploadPollingSessions(lstUpAcP, PollModels.Session.SessionState.Active)
            Await UploadPollingSessions(lstUpArP, PollModels.Session.SessionState.Archived)

            _Loger.LogInformation("ExecuteOnSyncPollsLists", "End")
        Catch ex As Exception
            HandleException("ExecuteOnSyncPollsLists", ex)
        End Try
    End Function

    ''' <summary>
    ''' The work runs in three phases: gather dictionaries, classify ids into lists, then act on the
    ''' lists. The three count fields are set between classification and execution, so they hold the
    ''' full totals before the first upload begins.
    ''' </summary>
    Private Async Function StartSynchronizingPolls() As Task

        Try
            Dim dictLocalActivePolls As New Dictionary(Of Integer, PollingDataGetInfoViewModel)
            Dim dictLocalArchivedPolls As New Dictionary(Of Integer, PollingDataGetInfoViewModel)
            Dim dictCloudActivePolls As New Dictionary(Of Integer, PollingDataGetInfoViewModel)
            Dim dictCloudArchivedPolls As New Dictionary(Of Integer, PollingDataGetInfoViewModel)
            Dim dictCloudDeletedPolls As New Dictionary(Of Integer, PollingDataGetInfoViewModel)
            Dim lstDownAcP As New List(Of Integer)
            Dim lstDownArP As New List(Of Integer)
            Dim lstDelLAcP As New List(Of Integer)
            Dim lstDelLArP As New List(Of Integer)
            Dim lstUpdSWArP As New List(Of Integer)
            Dim lstUpdSWAcP As New List(Of Integer)
            Dim lstUpdtWArP As New List(Of Integer)
            Dim lstUpdtWAcP As New List(Of Integer)
            Dim lstUpAcP As New List(Of Integer)
            Dim lstUpArP As New List(Of Integer)
            Dim recycledPollsSynced As Boolean

            ' The recycled-polls metadata sync runs only while the lockbox entry is missing or
            ' empty. After a success, "True" is stored so the sync is not repeated. After a
            ' failure nothing is stored, so the sync is tried again on the next run.
            If String.IsNullOrEmpty(CommonComponents.MyLockboxManager.GetString("RecycledPollsMetadataSynced")) Then
                recycledPollsSynced = SyncRecycledPollsMetadata()
                If recycledPollsSynced Then
                    CommonComponents.MyLockboxManager.PutString("RecycledPollsMetadataSynced", recycledPollsSynced.ToString())
                End If
            End If

            dictLocalActivePolls = GetLocalActivePollsDictionary()
            ' In step-by-step view both archived dictionaries stay empty, so classification sees
            ' no archived polls on either side. Cloud active and cloud deleted polls are always
            ' fetched.
            If Not _MainWindowViewModelObj.ShowStepByStepView Then
                dictLocalArchivedPolls = GetLocalArchivedPollsDictionary()
                dictCloudArchivedPolls = GetCloudArchivedPollsDictionary()
            End If
            dictCloudActivePolls = GetCloudActivePollsDictionary()
            dictCloudDeletedPolls = GetCloudDeletedPollsDictionary()

            PopulateSynchronizationPollsLists(dictLocalActivePolls, dictLocalArchivedPolls, dictCloudActivePolls, dictCloudArchivedPolls, dictCloudDeletedPolls, lstDownAcP, lstDownArP, lstDelLAcP, lstDelLArP, lstUpdSWArP, lstUpdSWAcP, lstUpdtWArP, lstUpdtWAcP, lstUpAcP, lstUpArP)

            ' Each total adds the active and archived lists. For example, 2 active and 1 archived
            ' downloads give 3. The delete lists and the lstUpdt lists are not counted in any
            ' total.
            _PollSessionsToDownloadCount = lstDownAcP.Count + lstDownArP.Count
            _PollSessionsToUploadCount = lstUpAcP.Count + lstUpArP.Count
            _PollSessionsToChangeStatusCount = lstUpdSWAcP.Count + lstUpdSWArP.Count

            Await ExecuteOnSyncPollsLists(lstDownAcP, lstDownArP, lstDelLAcP, lstDelLArP, lstUpdSWArP, lstUpdSWAcP, lstUpdtWArP, lstUpdtWAcP, lstUpAcP, lstUpArP)
        Catch ex As Exception
            HandleException("StartSynchronizingPolls", ex)
        End Try
    End Function

    ''' <summary>
    ''' The method contains no Await, so the move runs synchronously, and the caller's loop waits
    ''' for it to finish before it goes to the next session.
    ''' </summary>
    Private Async Function UploadPollingSession(TargetSessionKey As String, state As PollModels.Session.SessionState, DoNotkeepLocalReports As Boolean, Optional KeepLocalReportsData As Boolean = False) As Task

        Try
            MyCloudPollService.MovePollingSessionToCloudDrive(CommonComponents.MyCloudCredential, TargetSessionKey, state, DoNotkeepLocalReports, KeepLocalReportsData)

        Catch ex As Exception
            ' The match is on the exact message text. Only that missing-template error also posts
            ' a failure message to the UI thread, and both branches log the exception. Nothing is
            ' rethrown, so UploadPollingSessions goes on with the next session.
            If (ex.Message.Equals("Unable to upload session. Could not find associated template on cloud.")) Then
                Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf ShowPollUploadFailureMessage))
                HandleException("MainWindow.UploadPollingSession", ex)
            Else
                HandleException("MainWindow.UploadPollingSession", ex)
            End If


        End Try
    End Function

#End Region

#Region "Report Generations"

    ''' <summary>
    ''' The export reads PollingSessionToExport, ReportTypeToExport, _targetExportFileType and
    ''' _targetExportFileOrientation, so these must be set before the call. If either target object
    ''' is Nothing, reading its ID throws, and HandleException handles that exception.
    ''' </summary>
    Private Async Function GenerateReport() As Task

        Try
            ExportLocalReport(PollingSessionToExport, ReportTypeToExport, _targetExportFileType.ID, _targetExportFileOrientation.ID)
        Catch ex As Exception
            HandleException("MainWindow.GenerateReport", ex)

        End Try

    End Function

#End Region


End Class
