' Handles online response queue draining, reconnecting the operator poll hub, generic popups,
' subscription-specific settings and first-time UI setup for the AppScreen window. InitializeAppUi
' copies subscription settings into _PresenterViewModelObj first, then starts
' PerformSubscriptionSpecificTasks on a pool thread and keeps its task in
' _PerformSubscriptionSpecificTask; that background work reaches UI controls only through
' Dispatcher. Hub recovery is started by the tbpGeneric ReconnectPollHub event and runs the
' blocking reconnect on a pool thread. Exceptions are caught in each method and routed to
' HandleException or HandleExceptionOnUiThread rather than propagated.
Imports System.Reflection
Imports System.IO
Imports System.Threading
Imports System.IO.Ports
Imports System.Windows.Threading
Imports Newtonsoft.Json
Imports CommonComponents = HardwarePollingManager.CommonComponents
Imports DorravoCloudVoteEnums = EZVOTEConnect.DorravoCloudVoteEnums
Imports System.Net.WebSockets
Imports System.Management
Imports Dorravo_SDK
Imports EZVOTECustomGameSharp
Imports HardwarePollingManager
Imports EZVOTEConnect_Trivia
Imports Path = System.IO.Path
Imports Microsoft.AspNetCore.SignalR.Client


Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window

#Region "Queued Online Response Worker"
    ''' <summary>
    ''' Starts and wakes the response worker, then polls every 25 ms until the queue is empty and no
    ''' batch is running, or until ResponseQueueDrainTimeoutMs passes. A timeout is only logged, so
    ''' callers cannot tell from the returned task whether everything was sent.
    ''' </summary>
    Public Async Function FlushOnlineResponseQueueAsync() As Task
        Try
            StartResponseWorker()
            SignalResponseWorker()
            Dim sw As Stopwatch = Stopwatch.StartNew()
            ' Both conditions are needed because a batch already taken off the queue leaves it
            ' empty while still in flight; CompareExchange with equal values is used only as an
            ' atomic read.
            While Not _ResponseOpQueue.IsEmpty OrElse Interlocked.CompareExchange(_ResponseBatchInProgress, 0, 0) <> 0
                Await Task.Delay(25)
                ' Checked after each delay, so the real wait can overrun; with a 5000 ms limit the
                ' loop exits on the first check at or after 5000 ms.
                If sw.ElapsedMilliseconds >= ResponseQueueDrainTimeoutMs Then
                    Exit While
                End If
            End While
            ' Rechecked after the loop to tell a timeout apart from a completed drain.
            If Not _ResponseOpQueue.IsEmpty OrElse Interlocked.CompareExchange(_ResponseBatchInProgress, 0, 0) <> 0 Then
                _LogerTest.LogInformation("FlushOnlineResponseQueueAsync", $"Timed out. QueueDepth={_ResponseOpQueue.Count}, BatchInProgress={Interlocked.CompareExchange(_ResponseBatchInProgress, 0, 0)}")
            End If
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "FlushOnlineResponseQueueAsync")
        End Try
    End Function
#End Region

#Region "SignalR Reconnection Helpers"

    Private Async Sub ReconnectWithHub() Handles tbpGeneric.ReconnectPollHub

        ' Only a fully Disconnected hub is restarted; in any other state the event does nothing.
        If OperatorPollHubProxy.HubState = Microsoft.AspNetCore.SignalR.Client.HubConnectionState.Disconnected Then
            IsReconnectingWithHub = True
            ' Called directly so the reconnecting state is shown before the slow reconnect starts.
            HubReconnecting_Handler(Microsoft.AspNetCore.SignalR.Client.HubConnectionState.Reconnecting)
            'reconnect
            Await Task.Run(AddressOf ReconnectWithPollingHub)

            ' Runs after the await on the captured UI context, and also when the reconnect failed,
            ' because ReconnectWithPollingHub swallows its own exceptions.
            MyElectionAppUserControl.AccessKey = MyCloudCredential.JoinAccessKey
        End If

    End Sub

    ''' <summary>
    ''' Starts a new connection on the same proxy once its own retries have given up, then restores
    ''' the session as an automatic reconnect does.
    ''' </summary>
    Private Sub ReconnectWithPollingHub()
        Try
            OperatorPollHubProxy.InitializeHubConnection()
            ' Reached only if InitializeHubConnection did not throw.
            HubReconnected_Handler()
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, NameOf(ReconnectWithPollingHub))
        End Try
    End Sub

#End Region

#Region "Popup Heljper"

    ' Extracted message-setting logic to a separate method
    Private Async Sub ShowAsyncPopupMessage(dict As Dictionary(Of String, String))
        ' The dictionary must hold the keys "message" and "buttontext"; a missing key raises
        ' KeyNotFoundException, which goes to HandleException. Nothing is awaited, so this runs
        ' synchronously and ShowDialog blocks until the popup closes.
        Try
            ' Set up the popup and show dialog logic here
            tbpGeneric.ShowButtonTwo = False

            tbpGeneric.PopupSubtitle = dict("message")

            tbpGeneric.ButtonOneText = dict("buttontext")

            tbpGeneric.ShowDialog()
        Catch ex As Exception
            HandleException(ex, "ShowAsyncPopupMessage")
        End Try



    End Sub
    Private Async Sub ShowAsyncDisconnectedMessage(dict As Dictionary(Of String, String))
        Try
            ' Set before the dialog opens and not cleared here.
            tbpGeneric._IsDisconnectOperation = True
            ' Set up the popup and show dialog logic here
            tbpGeneric.ShowButtonTwo = True

            ' Expects the keys "message", "button1text" and "button2text".
            tbpGeneric.PopupSubtitle = dict("message")
            tbpGeneric.ButtonOneText = dict("button1text")
            tbpGeneric.ButtonTwoText = dict("button2text")
            tbpGeneric.ShowDialog()
        Catch ex As Exception
            HandleException(ex, "ShowAsyncDisconnectedMessage")
        End Try
    End Sub

#End Region

#Region "Subscription Specific Tasks"
    ''' <summary>
    ''' Started on a pool thread by InitializeAppUi, so it relies on the settings already copied
    ''' into _PresenterViewModelObj.
    ''' </summary>
    Private Async Function PerformSubscriptionSpecificTasks() As Task
        Try
            ' since this method is running in different thread and using UI property (_PresenterViewModelObj.ShowBrandLogo) and UI controls (brand image)
            ' we need to run this with UI thread using the dispatcher.
            If Not _PresenterViewModelObj.ShowStepByStepView Then
                _PresenterViewModelObj.ShowBrandLogo = True
            End If
            ' Failures while copying validation settings are swallowed so that the playlist flags
            ' and brand image are still set.
            Try
                _ParticipantValidationManager.KeypadValidationExpression = _PresenterViewModelObj.KeypadValidationExpression
                _ParticipantValidationManager.TagValidationExpression = _PresenterViewModelObj.TagValidationExpression
                _ParticipantValidationManager.AllowedCharactersInTag = _PresenterViewModelObj.AllowedCharactersInTag
                _ParticipantValidationManager.Participants = _ParticipantViewModels
                ' Assigned through the type name, so every ParticipantViewModel shares this one
                ' validation manager.
                ParticipantViewModel.ParticipantValidationManager = _ParticipantValidationManager
            Catch
            End Try


            If _PresenterViewModelObj.ShowStepByStepView Then
                'if the ShowStepByStepView flag is set to true, set ProcessLaterFeatureEnabled and ShowCreatePlaylistButton to true.
                _PresenterViewModelObj.ProcessLaterFeatureEnabled = True
                _PresenterViewModelObj.ShowCreatePlaylistButton = True
                ' The manager was given the empty value earlier, so the "an_" default must be
                ' pushed to it again.
                If String.IsNullOrEmpty(_PresenterViewModelObj.AllowedCharactersInTag) Then
                    'use default value, if the property is not set in the cloud.
                    _PresenterViewModelObj.AllowedCharactersInTag = "an_"
                    _ParticipantValidationManager.AllowedCharactersInTag = _PresenterViewModelObj.AllowedCharactersInTag
                End If
            Else
                _PresenterViewModelObj.ShowCreatePlaylistButton = False
            End If
            'set the brand image (using the dispatcher since it interacts with UI Thread)
            If CachedBrandLogoImg Is Nothing Then
                ' Awaiting the DispatcherOperation waits until the image has been set on the UI
                ' thread.
                Await Dispatcher.BeginInvoke(DispatcherPriority.Normal, New System.Threading.ThreadStart(AddressOf SetDefaultBrandImageSource))
            Else
                Await Dispatcher.BeginInvoke(DispatcherPriority.Normal, New System.Threading.ThreadStart(AddressOf SetCachedBrandImageSource))
            End If

        Catch ex As Exception
            HandleException(ex, Reflection.MethodBase.GetCurrentMethod.Name)

        End Try
    End Function
#End Region
#Region "Init UI"
    Private Async Sub InitializeAppUi()
        Try
            ' Must come first: later steps and the background task read flags such as
            ' ShowStepByStepView from the view model.
            CommonComponents.CopySettingsDataToViewModel(Me._PresenterViewModelObj, CommonComponents.SubscriptionSettingsMod)
            ParticipantViewModel.AllowLateComerDeletionFlag = _PresenterViewModelObj.AllowLateComerDeletion
            ' Not awaited here; the task is kept in a field and runs alongside the rest of the
            ' setup.
            _PerformSubscriptionSpecificTask = Task.Run(AddressOf Me.PerformSubscriptionSpecificTasks)

            Me.DataContext = _PresenterViewModelObj
            InitializeStoryboards()
            If _DeploymentType = DeploymentTypeEnumeration.Demo Then
                MsgBox("NOTE:  You are running the restricted Demo Version.")
            End If
            If _PresenterViewModelObj.ShowStepByStepView = False AndAlso AppStateModel.PollingAppType = DorravoCloudVoteEnums.PollingAppType.MobilePolling Then
                ' The internet check runs only for mobile polling outside step-by-step view, and
                ' setup waits for it to finish.
                Await Task.Run(Function() IsInternetConnectionVerifiedByUser())
            End If
            InitializeReportTypeList()

            SetupPollingAppLandingView()

            ApplyDefaultSettings()
            HandleChildAppsEvents()

            ' A pending session key loads that session and its participants from the local store,
            ' records it as polled and opens the end-session save view.
            If Not String.IsNullOrEmpty(_ShowEndSessionViewSessionKey) Then
                _ActivePollingSession = _MyLocalPollService.GetPollingSession(MyLocalCredential, _ShowEndSessionViewSessionKey)
                _BackToReportsView = True
                PopulateParticipantsFromLocalDataStore(_ShowEndSessionViewSessionKey)
                PopulateParticipantsViewModel()
                _LstPolledSessionsKey.Add(_ShowEndSessionViewSessionKey)
                ShowLongOperationPopup("EndSessionSaveView")
            End If

            SetTopBannerMessage()


        Catch ex As Exception
            HandleException(ex, "InitializeAppUI()")
        End Try

    End Sub

#End Region
#Region "Perform Asynchronous Wait"
    ''' <summary>
    ''' A negative delay other than -1 makes Task.Delay throw ArgumentOutOfRangeException, which is
    ''' handled here instead of faulting the returned task.
    ''' </summary>
    Private Async Function PerformAsyncWait(timeInMiliseconds As Integer) As Task
        Try
            Await Task.Delay(timeInMiliseconds)
        Catch ex As Exception
            HandleException(ex, "PerformAsyncWait()")
        End Try
    End Function
#End Region
End Class
End Namespace
