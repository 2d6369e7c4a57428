' Holds MainWindow's shutdown, archive-admin unlock, connectivity probe and command-line launch
' helpers. Most small wrappers either queue work on the window's Dispatcher with BeginInvoke or
' run a loader inside a SyncLock, so each can be passed as a parameterless delegate. The
' connectivity probe records its result in a shared flag and updates the indicator asynchronously.
' The slide-deck routine uploads the file named by the command-line source, waits on an upload
' state that other code in the class changes, and moves the resulting session into active
' templates. It then overwrites that same source field with the session id.
Imports System.IO
Imports System.Net
Imports System.Runtime.Remoting.Contexts
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading
Imports System.Windows
Imports System.Windows.Threading
Imports ARModels
Imports CloudVoteAPIViewModels
Imports LockboxManager
Imports TorvaNex
Imports WelneVex
Imports Microsoft.AspNetCore.SignalR.Client
Imports Newtonsoft.Json
Imports PollDataStore
Imports PollHubProxyForWPF
Imports PollServiceLibrary
Imports SubscriptionModels
Imports System.Windows.Resources

Partial Public Class MainWindow
    Inherits Window

#Region "Private Members"

    ''' <summary>
    ''' Lock object for LoadActivePolls_Event. It must refer to an instance before that handler
    ''' runs, because SyncLock on Nothing throws.
    ''' </summary>
    Private loadReportsLock As Object

#End Region

#Region "Delegate Methods"


#End Region

#Region "Event Handlers"

#Region "User Interface Events"


#End Region


#Region "UI close functions"

    ''' <summary>
    ''' The close flag is set before any await, so it is already true when Close runs the window's
    ''' closing logic. Open settings are processed by the view model first.
    ''' </summary>
    Private Async Sub QuitApp()
        Try
            AppStateModel.CloseAppFlag = True
            If SettingsView.Visibility = Visibility.Visible Then
                Await _MainWindowViewModelObj.OnClosingSettingsViewAsync()
            End If
            Me.Close()
        Catch ex As Exception
            HandleException("MainWindow.QuitApp", ex)
        End Try
    End Sub

    Private Async Sub SubmittArchiveAdminPasswd_Click(sender As Object, e As RoutedEventArgs)

        Try

            ' This is an exact, case-sensitive comparison with a fixed literal. On a mismatch the
            ' code only shows the error text and leaves the admin flag unchanged.
            If pbxArchiveAdmin.Password = "ARCHIVE_ADMIN_PASSWORD" Then
                ' Deleted-poll restore is enabled and the list is shown only outside the
                ' step-by-step view. The admin flag is set in both cases.
                If (Not _MainWindowViewModelObj.ShowStepByStepView) Then
                    _MainWindowViewModelObj.AllowRestoreDeletedPolls = True
                    Await DisplayDeletedPollSessionsAsync()
                End If
                tblInvalidArchiveAdmin.Visibility = Visibility.Collapsed
                _MainWindowViewModelObj.ArchiveAdminFlag = True
                HideLongOperationPopup()
            Else
                tblInvalidArchiveAdmin.Visibility = Visibility.Visible
            End If
        Catch ex As Exception
            HandleException("MainWindow.SubmittArchiveAdminPasswd_Click", ex)
        End Try

    End Sub

#End Region

#End Region

#Region "Connectivity"

    Private Async Function IsConnectedToInternet() As Task(Of Boolean)
        ' Forced offline mode returns at once and leaves both the flag and the indicator
        ' untouched.
        If ForceOffline Then
            Return False
        End If
        Try
            _Loger.LogInformation("MainWindow.IsConnectedToInternet", "Initialize web client object")
            ' There is no Await in this function, so it runs to completion on the caller's thread.
            ' Reachability means only that OpenRead returned a stream through the configured
            ' proxy; the response body is never read.
            Using webClient As New ProxyAwareComponents.ProxyAwareWebClient(CommonComponents.proxySettingsMod.IsAutoProxy, CommonComponents.proxySettingsMod.proxyAddress, CommonComponents.proxySettingsMod.Proxyport, CommonComponents.proxySettingsMod.Proxyusername, CommonComponents.proxySettingsMod.Proxypasswd, CommonComponents.proxySettingsMod.UseDefaultCreds)
                _Loger.LogInformation("MainWindow.IsConnectedToInternet", "Call open read")
                Using responseStream As Stream = webClient.OpenRead(_InternetConnectCheckURL)
                    _Loger.LogInformation("MainWindow.IsConnectedToInternet", "Called open read successfully")
                    _AdhocIsConnectedToInternet = True
                    ' BeginInvoke only queues the indicator update, so True can be returned before
                    ' the UI changes. The failure path works the same way.
                    Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf MarkIndicatorAsConnected))
                    Return True
                End Using
            End Using
        Catch ex As Exception
            ' Any exception, such as a timeout or a proxy error, counts as offline.
            HandleException("MainWindow.IsConnectedToInternet", ex)
            _AdhocIsConnectedToInternet = False
            Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf MarkIndicatorAsDisconnected))
            Return False
        End Try
    End Function

#End Region

#Region "Command Line Parameters"

    Private Sub ShowSpinner_()
        Try
            Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf LoadingSpinner.ShowSpinner))
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The DispatcherOperation is returned so the caller can wait for the launch to finish.
    ''' </summary>
    Private Function InvokeLaunchAppFromCommandLine_() As DispatcherOperation
        Return Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf LaunchAppFromCommandLine))
    End Function
    Private Sub UpdateLastEligibleBuild_()
        UpdateLastEligibleBuild(_MainWindowViewModelObj.IsSubscriptionExpired, CommonComponents.MyLockboxManager.GetMySubscriptionExpirationDate())
    End Sub
    Private Sub SyncWithCloudVotePrompt_()
        SyncWithCloudVotePrompt()
    End Sub
    Private Sub EstablishNotificationSystemConnection_()
        _MainWindowViewModelObj.EstablishNotificationSystemConnection()
    End Sub
    ''' <summary>
    ''' This only queues the spinner. Exceptions are logged under the launch button's label.
    ''' </summary>
    Private Sub CreateNewTemplateNDownloadFromCloud_Event()
        Try
            Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf LoadingSpinner.ShowSpinner))
        Catch ex As Exception
            HandleException(ex, "LaunchAppButton_Click")
        End Try
    End Sub
    Private Sub LoginThroughServer_()
        LoginThroughServer(False)
    End Sub
    Private Sub ShowLongOperationPopup_()
        ShowLongOperationPopup(DorravoCloudVoteEnums.LongOperationType.None)
    End Sub
    Private Sub LoginThroughServer_Event()
        LoginThroughServer(False)
    End Sub
    ''' <summary>
    ''' The archive-template, archive-poll and deleted-poll loaders share one lock, so none of them
    ''' overlaps another. Active templates and active polls each use their own lock.
    ''' </summary>
    Private Sub LoadActiveTemplates_Event()
        SyncLock loadTemplatesLock
            LoadActiveTemplates()
        End SyncLock
    End Sub
    Private Sub LoadArchiveTemplates_Event()
        SyncLock loadArchiveTemplatesLock
            LoadArchiveTemplates()
        End SyncLock
    End Sub
    Private Sub LoadActivePolls_Event()
        SyncLock loadReportsLock
            LoadActivePolls()
        End SyncLock
    End Sub
    Private Sub LoadArchivePolls_Event()
        SyncLock loadArchiveTemplatesLock
            LoadArchivePolls()
        End SyncLock
    End Sub
    Private Sub LoadDeletedPolls_Event()
        SyncLock loadArchiveTemplatesLock
            LoadDeletedPolls()
        End SyncLock
    End Sub
    Private Sub LaunchAppFromCommandLine_()
        Try
            Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf LoadingSpinner.ShowSpinner))
        Catch ex As Exception
        End Try
    End Sub
    Private Sub ShowSpinnerOnDispatcher_()
        Try
            Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf LoadingSpinner.ShowSpinner))
        Catch ex As Exception
        End Try
    End Sub

    Private Async Function CreateNewTemplateNDownloadFromCloud() As Task
        Try
            Dim fileName As String = String.Empty
            Dim sessionId As Integer = 0
            ' With no source, nothing is uploaded and sessionId stays 0. That value is still
            ' written back and the session is still marked as created.
            If Not String.IsNullOrEmpty(CommandLineParameter_SlideDeckSource) Then
                ' The file name is the last backslash-separated segment: C:\Decks\talk.pptx gives
                ' talk.pptx. A path without backslashes is used whole.
                Dim pathParts As String() = CommandLineParameter_SlideDeckSource.Split("\"c)
                If pathParts.Count > 0 Then
                    fileName = pathParts(pathParts.Count - 1)
                End If
                _MainWindowViewModelObj.LongOperationExtraInfo = "Uploading presentation..."
                _UploadTemplateActionState = DorravoCloudVoteEnums.UploadTemplateActionsState.Uploading
                Try
                    ' Upload exceptions are only logged. A Nothing or empty result is what sends
                    ' control into the loop below.
                    _lstTemplateSessionsUploaded = CommonComponents.CloudVoteApiClientObj.UploadPPTX(CommandLineParameter_SlideDeckSource, fileName, _OldFileUrl)
                Catch ex As Exception
                    _Loger.LogException("CreateNewTemplateNDownloadFromCloud1", ex)
                End Try
                If _lstTemplateSessionsUploaded IsNot Nothing AndAlso _lstTemplateSessionsUploaded.Count > 0 Then
                    sessionId = CInt(_lstTemplateSessionsUploaded(0))
                Else
                    ' The loop checks the state every 500 ms. If the state is still Uploading, it
                    ' becomes Failed and the failure handler runs once. The loop then waits until
                    ' other code sets Retry, which uploads again, or CancelUpload, which
                    ' force-closes. Any other state just waits.
                    Do While _lstTemplateSessionsUploaded Is Nothing OrElse _lstTemplateSessionsUploaded.Count < 1
                        If _UploadTemplateActionState = DorravoCloudVoteEnums.UploadTemplateActionsState.Retry Then
                            _UploadTemplateActionState = DorravoCloudVoteEnums.UploadTemplateActionsState.Uploading
                            Try
                                _lstTemplateSessionsUploaded = CommonComponents.CloudVoteApiClientObj.UploadPPTX(CommandLineParameter_SlideDeckSource, fileName, _OldFileUrl)
                            Catch ex As Exception
                                _Loger.LogException("CreateNewTemplateNDownloadFromCloud2", ex)
                            End Try
                        ElseIf _UploadTemplateActionState = DorravoCloudVoteEnums.UploadTemplateActionsState.CancelUpload Then
                            ForceClose()
                        ElseIf _UploadTemplateActionState = DorravoCloudVoteEnums.UploadTemplateActionsState.Uploading Then
                            _UploadTemplateActionState = DorravoCloudVoteEnums.UploadTemplateActionsState.Failed
                            FileUploadFailed_Handler(_OldFileUrl)
                        End If
                        Await Task.Delay(500)
                    Loop
                    ' This line is reached only after the list holds at least one entry. The first
                    ' entry is taken as the session id.
                    sessionId = CInt(_lstTemplateSessionsUploaded(0))
                End If
                _Loger.LogInformation("CreateNewTemplateNDownloadFromCloud", "commandline: " & CommandLineParameter_SlideDeckSource)
                ' A zero or negative id skips moving the session and leaves the progress text at
                ' "Uploading presentation...".
                If sessionId > 0 Then
                    _MainWindowViewModelObj.LongOperationExtraInfo = "Converting slides..."
                    MyCloudPollService.MoveSessionFromCloudDrive(CommonComponents.MyLocalCredential, CStr(sessionId), PollModels.Session.SessionTypeEnumeration.Template, PollModels.Session.SessionState.Active)
                    _MainWindowViewModelObj.LongOperationExtraInfo = "Initiating a CloudVOTE session..."
                    ' The 750 ms delay keeps the last progress text on screen before the function
                    ' returns.
                    Await Task.Delay(750)
                End If
            End If
            ' From here on, the source field carries the session id as text, for example "42", or
            ' "0" when nothing was uploaded.
            CommandLineParameter_SlideDeckSource = CStr(sessionId)
            _IsSessionCreatedSuccess = True
        Catch ex As Exception
            ' Failures are logged under the command-line processing label.
            ' _IsSessionCreatedSuccess is not set on this path.
            HandleException("MainWindow.OnProcessCommandLineParameters", ex)
        Finally
            ' The state always ends as Uploaded, even when an exception was caught.
            _UploadTemplateActionState = DorravoCloudVoteEnums.UploadTemplateActionsState.Uploaded
        End Try
    End Function
#End Region
End Class
