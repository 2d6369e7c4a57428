' Connects login and the base receiver hardware to the polling screens of this window. Login
' either fills in the saved access key and password and authenticates at once, or clears the
' fields and waits for the user. InitializeHardware subscribes to the polling manager's events,
' hands the manager to the controls for the current app type, and starts detection. When detection
' ends, OnHardwareInitializationComplete either records the bases and continues through
' UpdateHardwareDataBoundToUi, ConfirmBaseHasBeenDetected and AutoDetectBase_Completed, or offers
' Retry, Demo Mode or Cancel. Base connect, disconnect and config events keep ConnectedBases and
' the election BaseList in step, and the last three methods open, record and close a hardware
' poll.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Threading
Imports ElectionAppControlLibrary
Imports HardwarePollingManager
Imports HardwarePollingManager.HardwarePollingManager
Imports LoggingLibrary
Imports EZVOTEConnect.DorravoCloudVoteEnums
Imports PollModels
Imports PollServiceLibrary
Imports TwoButtonPrompt

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window



    ''' <summary>
    ''' Shared manager for every hardware call and event in this class; it must be assigned before
    ''' InitializeHardware runs, or the first RemoveHandler throws and the exception goes to
    ''' HandleException with nothing subscribed.
    ''' </summary>
    Public HardwarePollingManagerObj As HardwarePollingManager.HardwarePollingManager
#Region "Hardware"






#End Region


    ''' <summary>
    ''' Read through CBool in OnHardwareInitializationComplete; when it is true, a later detection
    ''' result hands the manager to the three election controls again.
    ''' </summary>
    Dim reconnectFromTownVoteMain As Object


    ''' <summary>
    ''' Returns True only when the lockbox reports an activation time later than the default Date
    ''' value; any exception is logged and the result stays False.
    ''' </summary>
    Private Function ThisComputerIsActivated() As Boolean
        Dim myReturn As Boolean = False
        Try
            ' Comparing with Nothing compares with the default Date, so an activation time that
            ' was never stored counts as not activated.
            If (CommonComponents.MyLockboxManager.GetActivationDateTime > Nothing) Then
                myReturn = True
            Else
                myReturn = False
            End If
        Catch ex As Exception
            HandleException(ex, "ThisComputerIsActivated()")
        End Try
        Return myReturn
    End Function

    ''' <summary>
    ''' Validates the two inputs, shows progress, then calls Authenticate with trimmed values; a
    ''' failure is reported both to HandleException and to the main window's authentication handler.
    ''' </summary>
    Private Sub AuthenticateButton_Click()
        Dim methodBaseName As String = String.Empty
        Try
            methodBaseName = MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name
            ' Empty fields are rejected by throwing, so the catch below shows the message through
            ' the same path as a failed login.
            If (AccessKeyTextBox.Text = "") Then
                Throw New Exception("Must specify Access Key.")
            End If
            If (PasswordBox.Password = "") Then
                Throw New Exception("Must specify Password.")
            End If
            BeginShowProgressBarStoryboard()
            _Loger.LogInformation(methodBaseName, "log in using: username: " & AccessKeyTextBox.Text)
            Authenticate(AccessKeyTextBox.Text.Trim(), PasswordBox.Password.Trim())
        Catch ex As Exception
            HandleException(ex, "AuthenticateButton_Click ")
            _RefMainWindow.HandleAuthenticationException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only hides the long-operation popup; no credential state is changed.
    ''' </summary>
    Private Sub AuthenticateCancelButton_Click()
        Try
            HideLongOperationPopup()
        Catch ex As Exception
            HandleException(ex, "AuthenticateCancelButton_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Throws instead of returning a flag, so callers must catch; it fails when the cloud
    ''' credential is not authenticated, or when its WebAppID differs from this app's configured
    ''' identifier.
    ''' </summary>
    Private Sub VerifyUserAuthenticated()
        If (CommonComponents.MyCloudCredential.IsAuthenticated = False) Then
            Throw New Exception("You are not authenticated.")
        End If

        If (CommonComponents.MyCloudCredential.WebAppID <> CommonComponents.MyWebAppIdentifier.WebAppID) Then
            Throw New Exception("This app is not configured for specified subscription.")
        End If
    End Sub

    ''' <summary>
    ''' With an authenticated subscription, the saved key and password are put into the fields and
    ''' AuthenticateButton_Click runs at once; otherwise both fields are cleared and the popup waits
    ''' for manual entry.
    ''' </summary>
    Private Sub Login()
        Try
            If CommonComponents.IsSubscriptionAuthenticated() Then
                AccessKeyTextBox.Text = CommonComponents.MyLockboxManager.GetMostRecentAccessKey()
                PasswordBox.Password = CommonComponents.MyLockboxManager.GetMostRecentPassword()
                ShowLongOperationPopup("Authentication")
                AuthenticateButton_Click()
            Else
                AccessKeyTextBox.Text = ""
                PasswordBox.Password = ""
                ShowLongOperationPopup("Authentication")
            End If
        Catch ex As Exception
            HandleException(ex, "Login()")
        End Try
    End Sub

    ''' <summary>
    ''' Writes False to the lockbox "IsAuthenticated" entry so the setting outlasts this session,
    ''' then clears the flag on both the cloud and local credentials.
    ''' </summary>
    Private Sub Logout()
        Try
            CommonComponents.MyLockboxManager.PutString("IsAuthenticated", False.ToString())
            CommonComponents.MyCloudCredential.IsAuthenticated = False
            CommonComponents.MyLocalCredential.IsAuthenticated = False
        Catch ex As Exception
            HandleException(ex, "Logout()")
        End Try
    End Sub


    ''' <summary>
    ''' Can run more than once, since RetryHardwareInitialization calls it again after a failed
    ''' detection.
    ''' </summary>
    Private Sub InitializeHardware()
        Try
            ' Stays False until ConfirmBaseHasBeenDetected sets it, so the hardware counts as
            ' ready only after a base is found or Demo Mode is chosen.
            _IsPollingHardwareInitialized = False
            ' Each RemoveHandler before its AddHandler keeps exactly one subscription per event,
            ' so repeated calls do not make a handler run twice.
            RemoveHandler HardwarePollingManagerObj.HardwareInitializationComplete, AddressOf OnHardwareInitializationComplete
            AddHandler HardwarePollingManagerObj.HardwareInitializationComplete, AddressOf OnHardwareInitializationComplete
            RemoveHandler HardwarePollingManagerObj.KeypadResponseReceived, AddressOf OnKeypadResponseReceived
            AddHandler HardwarePollingManagerObj.KeypadResponseReceived, AddressOf OnKeypadResponseReceived

            RemoveHandler HardwarePollingManagerObj.OnBaseProperties, AddressOf OnBaseConnect_handler
            AddHandler HardwarePollingManagerObj.OnBaseProperties, AddressOf OnBaseConnect_handler

            RemoveHandler HardwarePollingManagerObj.OnBaseDisconnect, AddressOf OnBaseDisconnect
            AddHandler HardwarePollingManagerObj.OnBaseDisconnect, AddressOf OnBaseDisconnect

            RemoveHandler HardwarePollingManagerObj.MyVoteBaseConfigRecieved, AddressOf OnMyVoteBaseConfigRecieved
            AddHandler HardwarePollingManagerObj.MyVoteBaseConfigRecieved, AddressOf OnMyVoteBaseConfigRecieved

            ' Only the election and game app types get the manager here; any other type gets it
            ' from nowhere in this method.
            Select Case AppStateModel.PollingAppType
                Case PollingAppType.ElectionsTownvote
                    MyElectionMainAppUserControl.SetHardwarePollingManager(HardwarePollingManagerObj)
                    MyElectionAppUserControl.SetHardwarePollingManager(HardwarePollingManagerObj)
                    VotingGrid.VotingGridElectionAppUserControl.SetHardwarePollingManager(HardwarePollingManagerObj)
                Case PollingAppType.GameTrivia
                    MyTriviaGameAppUserControl.Initialize(HardwarePollingManagerObj, My.Application.Info, My.Computer)
                Case PollingAppType.GameCategories
                    MyCategoryGameAppUserControl.Initialize(HardwarePollingManagerObj, My.Application.Info, My.Computer)
                Case PollingAppType.GameScholar
                    MyScholarGameAppUserControl.Initialize(HardwarePollingManagerObj, My.Application.Info, My.Computer)
            End Select

            ' Starts detection for the configured base type, passing the saved Ethernet ID and IP
            ' strings from the lockbox; the result arrives later through
            ' HardwareInitializationComplete.
            HardwarePollingManagerObj.InitializeHardware(False, CommonComponents.BaseTypeToDetect, CommonComponents.MyLockboxManager.GetString(LockboxKey_SaveEthernetId), CommonComponents.MyLockboxManager.GetString(LockboxKey_SaveEthernetIp))
        Catch ex As Exception
            HandleException(ex, "InitializeHardware()")
        End Try
    End Sub

    ''' <summary>
    ''' The Contains check makes a disconnect for an unknown serial change nothing but the
    ''' indicator.
    ''' </summary>
    Private Sub OnBaseDisconnect(baseID As Long, baseSerial As String)
        Try

            If _PresenterViewModelObj.ConnectedBases.Contains(baseSerial) Then
                _PresenterViewModelObj.ConnectedBases.Remove(baseSerial)

                If AppStateModel.PollingAppType = PollingAppType.ElectionsTownvote Then
                    MyElectionAppUserControl.ConnectedBasesCount = _PresenterViewModelObj.ConnectedBases.Count
                    VotingGrid.VotingGridElectionAppUserControl.ConnectedBasesCount = _PresenterViewModelObj.ConnectedBases.Count
                    ' The matches are copied with ToList first, because removing items from
                    ' BaseList while enumerating it directly would throw.
                    Dim lstBases = MyElectionAppUserControl.BaseList.Where(Function(c) c.BaseId = baseID).ToList()
                    For Each item In lstBases
                        MyElectionAppUserControl.BaseList.Remove(item)
                    Next
                End If
            End If
            SetBaseIndicator()
        Catch ex As Exception
            HandleException(ex, "OnBaseDisconnect")
        End Try
    End Sub

    ''' <summary>
    ''' Ignores a null model or an empty serial, and adds each serial once, so repeated connect
    ''' events do not raise the count.
    ''' </summary>
    Private Sub OnBaseConnect_handler(properties As BasePropertiesModel)
        Try
            If properties Is Nothing OrElse String.IsNullOrEmpty(properties.TargetBaseSerialNumber) Then
                Return
            End If
            If Not _PresenterViewModelObj.ConnectedBases.Contains(properties.TargetBaseSerialNumber) Then
                _PresenterViewModelObj.ConnectedBases.Add(properties.TargetBaseSerialNumber)

                If AppStateModel.PollingAppType = PollingAppType.ElectionsTownvote Then
                    MyElectionAppUserControl.ConnectedBasesCount = _PresenterViewModelObj.ConnectedBases.Count
                    ' VotingGrid and its control are checked for Nothing here, so a connect event
                    ' that arrives before the grid exists only updates the main election control.
                    If VotingGrid IsNot Nothing AndAlso VotingGrid.VotingGridElectionAppUserControl IsNot Nothing Then
                        VotingGrid.VotingGridElectionAppUserControl.ConnectedBasesCount = _PresenterViewModelObj.ConnectedBases.Count
                    End If
                End If

            End If
            SetBaseIndicator()
        Catch ex As Exception
            HandleException(ex, "OnBaseConnect_handler")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces any entry with the same BaseId, so a base reporting its config again is listed once
    ''' with fresh values.
    ''' </summary>
    Private Sub OnMyVoteBaseConfigRecieved(ByVal BaseID As Long, ByVal BaseChannel As Long, KeyIDMin As Long, KeyIDMax As Long, RFPower As Long)
        Try
            ' Only an Ethernet base type reads the saved comma-separated IP list; for other types
            ' this is Nothing and BaseIp ends up empty.
            Dim ethernetBaseIps = If(CommonComponents.BaseTypeToDetect = HardwarePollingManager.HardwarePollingManager.BaseType.Ethernet, CommonComponents.MyLockboxManager.GetString(LockboxKey_SaveEthernetIp).Split(","c), Nothing)

            Dim oldBase = MyElectionAppUserControl.BaseList.FirstOrDefault(Function(c) c.BaseId = BaseID)
            If oldBase IsNot Nothing Then
                MyElectionAppUserControl.BaseList.Remove(oldBase)
            End If

            ' The IP is picked by the list count after the old entry is removed: with three saved
            ' IPs and one base already listed, the new base gets the second IP (index 1); with
            ' three already listed, 3 is not below 3, so BaseIp is "".
            Dim baseDetails As BaseDetails = New BaseDetails With {.BaseId = BaseID, .Channel = BaseChannel, .KeypadRange = String.Format("{0} - {1}", KeyIDMin, KeyIDMax), .BaseIp = If(CommonComponents.BaseTypeToDetect = HardwarePollingManager.HardwarePollingManager.BaseType.Ethernet AndAlso ethernetBaseIps IsNot Nothing AndAlso MyElectionAppUserControl.BaseList.Count < ethernetBaseIps.Length, ethernetBaseIps(MyElectionAppUserControl.BaseList.Count), "")}
            MyElectionAppUserControl.BaseList.Add(baseDetails)
        Catch ex As Exception
            HandleException(ex, "OnMyVoteBaseConfigReceived()")
        End Try
    End Sub

    ''' <summary>
    ''' The channel is updated whether or not monitoring is on; if no listed base has this BaseId,
    ''' the dereference throws, HandleException logs it, and the interference flag is left as it
    ''' was.
    ''' </summary>
    Private Sub OnAutoChannelChanged(ByVal BaseID As Long, ByVal BaseChannel As Long)
        Try
            Dim baseDetail As BaseDetails = MyElectionAppUserControl.BaseList.FirstOrDefault(Function(c) c.BaseId = BaseID)
            baseDetail.Channel = BaseChannel
            If Not OperatorPanelViewModel.MonitorInterference Then
                Return
            End If
            ' A channel change clears the interference flag, but only while interference
            ' monitoring is enabled.
            OperatorPanelViewModel.IsInterferenceDetected = False
        Catch ex As Exception
            HandleException(ex, $"HardwarePollingManager.OnAutoChannelChanged(BaseID({BaseID}), BaseChannel({BaseChannel}))")
        End Try
    End Sub

    ''' <summary>
    ''' When monitoring is off the event is dropped entirely, with no UI change and no log entry.
    ''' </summary>
    Private Sub OnInterferenceDetected(ByVal BaseID As Long, ByVal BaseChannel As Long)
        Try
            If Not OperatorPanelViewModel.MonitorInterference Then
                Return
            End If
            MyElectionMainAppUserControl.SetBaseInterference(True)
            OperatorPanelViewModel.IsInterferenceDetected = True
            _Loger.LogInformation("OnInterferenceDetected", $"BaseID({BaseID}), BaseChannel({BaseChannel})")
        Catch ex As Exception
            HandleException(ex, $"HardwarePollingManager.OnInterferenceDetected(BaseID(BaseID({BaseID}), BaseChannel({BaseChannel}))")
        End Try
    End Sub

    ''' <summary>
    ''' Only writes the key status values to the console and the log; no state is changed.
    ''' </summary>
    Private Sub Hardware_KeyStatusHandler(BaseTag As String, KeyID As Long, InputStatus As Long, ChargeStatus As Long, BatteryVoltage As Double, RfIntensity As Long)
        Try
            Console.WriteLine($"BaseTag:{BaseTag}, KeyID:{KeyID}, InputStatus:{InputStatus}, ChargeStatus:{ChargeStatus}, BatteryVoltage:{BatteryVoltage}, RfIntensity:{RfIntensity}")
            _Loger.LogInformation("OnInterferenceDetected", $"BaseTag:{BaseTag}, KeyID:{KeyID}, InputStatus:{InputStatus}, ChargeStatus:{ChargeStatus}, BatteryVoltage:{BatteryVoltage}, RfIntensity:{RfIntensity}")
        Catch ex As Exception
            HandleException(ex, $"BaseTag:{BaseTag}, KeyID:{KeyID}, InputStatus:{InputStatus}, ChargeStatus:{ChargeStatus}, BatteryVoltage:{BatteryVoltage}, RfIntensity:{RfIntensity}")
        End Try
    End Sub



    ''' <summary>
    ''' Raised by the polling manager, where the code's own comments treat it as possibly off the UI
    ''' thread, so dialogs and UI continuation are queued through the Dispatcher.
    ''' </summary>
    Private Sub OnHardwareInitializationComplete(enabledBaseSerialNumbers As List(Of String), detectedBaseSerialNumbers As List(Of String))
        Try
            ' For the first time, let keep saying "we're connecting to the base" as the screen my still lag
            If CBool(isStarting) Then
                ' The first result after startup only records the enabled bases and refreshes the
                ' indicator; demo mode, popups and continuation all wait for a later detection.
                isStarting = False
                _PresenterViewModelObj.ConnectedBases = enabledBaseSerialNumbers
                SetBaseIndicator()
                Return
            Else
                HardwarePollingManagerObj.DemoMode = False

                If CBool(reconnectFromTownVoteMain) Then
                    MyElectionMainAppUserControl.SetHardwarePollingManager(HardwarePollingManagerObj)
                    MyElectionAppUserControl.SetHardwarePollingManager(HardwarePollingManagerObj)
                    VotingGrid.VotingGridElectionAppUserControl.SetHardwarePollingManager(HardwarePollingManagerObj)
                End If

                ' A base counts as missing only when both the detected and the enabled lists are
                ' empty; a base in either list lets polling continue.
                If (detectedBaseSerialNumbers.Count = 0 AndAlso enabledBaseSerialNumbers.Count = 0) Then
                    ' For a TownVote subscription in the step-by-step view, no popup is shown and
                    ' Demo Mode stays off.
                    If CommonComponents.MyLocalCredential.SubscriptionType = Credential.SubscriptionTypeEnumeration.TownVote AndAlso _PresenterViewModelObj.ShowStepByStepView Then
                        HardwarePollingManagerObj.DemoMode = False
                        Dim resumeReconnect = False
                        Me.Dispatcher.Invoke(Sub()
                                                 resumeReconnect = False
                                             End Sub, Windows.Threading.DispatcherPriority.Normal)
                        ' we are using a non-ui thread be careful around global variables edited alot
                        If resumeReconnect Then
                            Me.Dispatcher.BeginInvoke(New ThreadStart(AddressOf RetryHardwareInitialization), Windows.Threading.DispatcherPriority.Normal)
                        End If
                    Else
                        ' The PowerPoint check runs on this thread and its result is passed into
                        ' the queued popup, which then adds a warning.
                        Dim isPowerPointRunning As Boolean = Process.GetProcessesByName("POWERPNT").Any
                        ' we are using a non-ui thread be careful around global variables edited alot
                        Me.Dispatcher.BeginInvoke(New ParameterizedThreadStart(AddressOf ShowHardwareNotDetectedPopup), Windows.Threading.DispatcherPriority.Normal, isPowerPointRunning)

                    End If
                Else
                    ' Continuation is queued, so the ConnectedBases update below runs before
                    ' UpdateHardwareDataBoundToUi reaches the UI.
                    Me.Dispatcher.BeginInvoke(New ThreadStart(AddressOf UpdateHardwareDataBoundToUi), System.Windows.Threading.DispatcherPriority.Normal)
                End If
                ' Replaces ConnectedBases with the enabled list, overwriting whatever the connect
                ' and disconnect handlers had built.
                _PresenterViewModelObj.ConnectedBases = enabledBaseSerialNumbers
                SetBaseIndicator()
            End If
        Catch ex As Exception
            HandleException(ex, "OnHardwareInitializationComplete()")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the progress popup before detection restarts, so the user sees activity until the next
    ''' completion event.
    ''' </summary>
    Private Sub RetryHardwareInitialization()
        Try
            ShowLongOperationPopup("InitializeHardware")
            InitializeHardware()
        Catch ex As Exception
            HandleException(ex, "RetryHardwareInitialization")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the dialog result from the shared two-button prompt; if anything throws, the default
    ''' False is returned.
    ''' </summary>
    Private Function GetRetryBaseDetectionPopupResponse() As Boolean
        Dim myReturn As Boolean
        Try
            HideLongOperationPopup()
            tbpGeneric.ButtonOneText = "Retry"
            tbpGeneric.ButtonTwoText = "Cancel"

            tbpGeneric.PopupSubtitle = "Base not detected. Plug in again and retry."
            myReturn = tbpGeneric.ShowDialog()

        Catch ex As Exception
            HandleException(ex, "GetRetryBaseDetectionPopupResponse")
        End Try
        Return myReturn
    End Function

    ''' <summary>
    ''' Three outcomes: First retries detection with Demo Mode off, Second turns Demo Mode on and
    ''' continues as if a base were found, and any other result cancels.
    ''' </summary>
    Private Sub ShowHardwareNotDetectedPopup(isPowerPointRunning As Boolean)
        Dim resumeReconnect As TwoButtonPrompt.MultiButtonPrompt.BtnClickEnumeration
        Try
            HideLongOperationPopup()
            mbpGeneric.ButtonOneText = "Retry"
            mbpGeneric.ButtonTwoText = "Demo Mode"
            mbpGeneric.ButtonThreeText = "Cancel"

            mbpGeneric.PopupTitle = "Base Not Detected"
            If CommonComponents.BaseTypeToDetect = HardwarePollingManager.HardwarePollingManager.BaseType.Ethernet Then
                mbpGeneric.PopupSubtitle = "We are having trouble detecting the Ethernet base receiver. If you continue, we'll turn on Demo Mode and you'll only be " & vbCrLf &
                    "able to use five (5) keypads, or use Simulated Data (50 computer-generated votes)." & vbCrLf &
                    vbCrLf &
                    "To properly detect the base receiver, please try one of these solutions:" & vbCrLf &
                    "- make sure that Ethernet receiver is plugged in (check all cables and connections e.g. extension cord, Ethernet Port, etc...)" & vbCrLf &
                    "- check if other polling programs are running and close them" & vbCrLf &
                    "- close PowerPoint" & vbCrLf &
                    "- Try to Reconnect base in Main settings again"
            Else
                mbpGeneric.PopupSubtitle = "We are having trouble detecting the USB base receiver. If you continue, we'll turn on Demo Mode and you'll only be " & vbCrLf &
                    "able to use five (5) keypads, or use Simulated Data (50 computer-generated votes)." & vbCrLf &
                    vbCrLf &
                    "To properly detect the base receiver, please try one of these solutions:" & vbCrLf &
                    "- make sure that USB receiver is plugged in (check all cables and connections e.g. extension cord, USB hub, etc...)" & vbCrLf &
                    "- check if other polling programs are running and close them" & vbCrLf &
                    "- close PowerPoint" & vbCrLf &
                    "- unplug the base and reconnect it to a new USB port"
            End If
            ' The warning is shown only when a PowerPoint process was found when detection
            ' finished.
            If isPowerPointRunning Then
                mbpGeneric.WarningMsg = vbCrLf &
                    "Warning: we detected PowerPoint running in the background. Please use Task Manager to find and close any " & vbCrLf &
                    "PowerPoint instances (including Background Processes) and then try the auto-detection again."
                mbpGeneric.ShowWarningMsg = True
            End If
            mbpGeneric.ShowFirstThreeButtonOnly()
            resumeReconnect = mbpGeneric.ShowDialog()
            ' The shared prompt's warning is turned off after the dialog closes, so the next
            ' caller does not show it.
            mbpGeneric.ShowWarningMsg = False
            If resumeReconnect = TwoButtonPrompt.MultiButtonPrompt.BtnClickEnumeration.First Then
                HardwarePollingManagerObj.DemoMode = False
                RetryHardwareInitialization()
            ElseIf resumeReconnect = TwoButtonPrompt.MultiButtonPrompt.BtnClickEnumeration.Second Then
                HardwarePollingManagerObj.DemoMode = True

                UpdateHardwareDataBoundToUi()
            Else ' cancel
                CancelHardwareDetection()
            End If
        Catch ex As Exception
            HandleException(ex, "ShowHardwareNotDetectedPopup")
        End Try
    End Sub

    ''' <summary>
    ''' Only the Anywhere and election app types react; for others, cancelling leaves the screen as
    ''' it is.
    ''' </summary>
    Private Sub CancelHardwareDetection()
        Try
            Select Case AppStateModel.PollingAppType
                Case PollingAppType.Anywhere
                    QuitApp()
                Case PollingAppType.ElectionsTownvote
                    ' Popups are hidden through the Dispatcher, since this can run from the
                    ' no-base popup path.
                    Me.Dispatcher.BeginInvoke(New ThreadStart(AddressOf HidePopups), Windows.Threading.DispatcherPriority.Normal)

                    baseInitializingForPreVote = False
                    ' A session being resumed is not sent back to the home screen.
                    If ResumeSessionActionState <> DorravoCloudVoteEnums.ResumeSessionActionState.Resuming Then
                        GoToHomeScreen()
                    End If
            End Select
        Catch ex As Exception
            HandleException(ex, "CancelHardwareDetection")
        End Try
    End Sub

    Private Sub HidePopups()
        MyElectionMainAppUserControl.HidePopups()
    End Sub

    ''' <summary>
    ''' Reconnect is allowed only outside Demo Mode, then the flow goes on through
    ''' ConfirmBaseHasBeenDetected.
    ''' </summary>
    Private Sub UpdateHardwareDataBoundToUi()
        Try
            _PresenterViewModelObj.AllowReconnect = Not HardwarePollingManagerObj.DemoMode
            ConfirmBaseHasBeenDetected()
        Catch ex As Exception
            HandleException(ex, "UpdateHardwareDataBoundToUI()")
        End Try
    End Sub

    Private Sub ConfirmBaseHasBeenDetected()
        Try
            _IsPollingHardwareInitialized = True
            AutoDetectBase_Completed()
        Catch ex As Exception
            HandleException(ex, "ConfirmBaseHasBeenDetected")
        End Try
    End Sub

    ''' <summary>
    ''' Picks the next setup step by app type; types with no case of their own go by slide deck
    ''' source, where Join resumes a joined poll and every other source gets the general setup.
    ''' </summary>
    Private Sub AutoDetectBase_Completed()
        Try
            Select Case AppStateModel.PollingAppType
                Case PollingAppType.ElectionsTownvote
                    ContinueWithElectionPollingInitialization()
                Case PollingAppType.GameTrivia
                    ContinueWithTriviaPollingInitialization()
                Case PollingAppType.GameCategories
                    ContinueWithCategoriesPollingInitialization()
                Case PollingAppType.GameScholar
                    ContinueWithScholarPollingInitialization()
                Case Else
                    Select Case _SlideDeckSourceType
                        Case SlideDeckSourceTypeEnumeration.Join
                            ContinueWithJoinPoll()
                        Case Else
                            ContinueWithPollingInitialization()
                    End Select
            End Select
        Catch ex As Exception
            HandleException(ex, "AutoDetectBase_Completed()")
        End Try
    End Sub

    ''' <summary>
    ''' The slide type is set before OpenPolling; the header it returns is what CloseHardwarePolling
    ''' later checks.
    ''' </summary>
    Private Sub OpenHardwarePolling(ByVal maxValidAnswer As Integer)
        Try
            HardwarePollingManagerObj.ActiveSlideType = _ActivePollingSessionHeader.ActivePollSlideType
            _ActivePollHeader = HardwarePollingManagerObj.OpenPolling(maxValidAnswer, True)
        Catch ex As Exception
            HandleException(ex, "OpenHardwarePolling")
        End Try
    End Sub

    ''' <summary>
    ''' Runs only while the session is Open; responses are gathered from the manager, mapped to
    ''' response models and recorded in one call.
    ''' </summary>
    Private Sub RecordNewResponses()
        Dim newResponseList As New BindingList(Of PollModels.Response)
        Dim newResponseEF As PollModels.Response
        Try

            If (_ActivePollingSessionHeader.PollingState = Session.PollingStateEnumeration.Open) Then
                For Each entry In HardwarePollingManagerObj.GetNewResponsesForOpenPoll(20)
                    Select Case entry.SelectedAnswerOrdinal
                        ' Only ordinals 1 through 10 become responses; an entry with 0 or 11, for
                        ' example, is dropped without being logged.
                        Case 1 To 10
                            newResponseEF = New PollModels.Response()
                            newResponseEF.SelectedAnswerOrdinal = entry.SelectedAnswerOrdinal
                            newResponseEF.ParticipantKey = entry.KeypadSerialNumber
                            newResponseEF.KeypadID = CStr(entry.KeypadID)
                            ' The time stamp is the moment this method reads the entry, not when
                            ' the keypad sent it.
                            newResponseEF.RecordedDateTime = Now
                            newResponseList.Add(newResponseEF)
                        Case Else
                            ' we are ignoring un-map selections
                    End Select
                Next
                ' RecordResponses is called even when the list is empty, and it uses the active
                ' slide's poll ordinal.
                _MyLocalPollService.RecordResponses(CommonComponents.MyLocalCredential, _ActivePollingSession.SessionKey, newResponseList, GetActiveSlidePollOrdinal())
            End If
        Catch ex As Exception
            HandleException(ex, "RecordNewResponses()")
        End Try
    End Sub

    ''' <summary>
    ''' Closes when no header exists or the header says polling is still on; a header that is
    ''' already closed is kept and the manager is not called.
    ''' </summary>
    Private Sub CloseHardwarePolling()
        Try
            If (_ActivePollHeader Is Nothing) Then
                _ActivePollHeader = HardwarePollingManagerObj.ClosePolling()
            ElseIf _ActivePollHeader.IsPolling Then
                _ActivePollHeader = HardwarePollingManagerObj.ClosePolling()
            End If
        Catch ex As Exception
            HandleException(ex, "CloseHardwarePolling()")
        End Try
    End Sub

#Region "Preserving collapsed properties"
#End Region

End Class
End Namespace
