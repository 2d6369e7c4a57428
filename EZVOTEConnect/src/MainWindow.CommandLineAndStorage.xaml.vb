' Turns the values given at startup into the launch of one feature, and holds the window helpers
' that path uses: the connectivity check, exception logging, routing of sign-in errors, local
' storage and poll-service setup, and popup and progress animations. Control runs from
' OnProcessCommandLineParameters, through an internet check and sign-in for online slide shows, to
' ProcessCommandLineParameters. That method either starts a cloud template task whose continuation
' calls LaunchAppFromCommandLine, or calls LaunchAppFromCommandLine directly. The
' CommandLineParameter_ fields, PendingAction and _IsSessionCreatedSuccess are the state shared
' along that path. InitializeStoryboards must run before any Begin method, since the storyboard
' fields stay Nothing until then.
Imports System.Reflection
Imports System.Threading
Imports System.Windows
Imports System.Windows.Media
Imports ScreenLibrary
Imports PollModels
Imports ClassConverter
Imports PollDataStore
Imports ObjectSerializer
Imports PollDataStore.GenericDataStore
Imports PPTXConvertor.PPTXConvertor
Imports WelneVex
Imports PollServiceLibrary
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels
Imports System.IO
Imports System.Windows.Media.Animation
Imports CloudVotePathsLocator
Imports Microsoft.AspNetCore.SignalR.Client
Imports System.Windows.Threading
Imports LoggingLibrary
Imports PollDataStore.SessionDataStore
Imports PollDataStore.ResponseDataStore
Imports ARServiceForFileSystem
Imports ElectionAppControlLibrary
Imports SlideShowPollingControl
Imports TriviaGameAppControlLibrary
Imports CategoryGameAppControlLibrary
Imports ScholarGameAppControlLibrary
Imports SlideShowSetupControl
Imports PollDataStore.ResponderDataStore
Imports PollDataStore.DistributionListDataStore

Partial Public Class MainWindow
    Inherits Window

#Region "Fields"

    ''' <summary>
    ''' Filled from the window resources by InitializeStoryboards and Nothing before that call.
    ''' </summary>
    Private _ShowToastMessageStoryboard As Storyboard
    Private _HideToastMessageStoryboard As Storyboard
    Private _ShowToastMessageWithHyperlinkStoryboard As Storyboard
    Private _HideToastMessageWithHyperlinkStoryboard As Storyboard
    ''' <summary>
    ''' Set to True by HideAnimationCompleted once the long-operation popup has been hidden.
    ''' </summary>
    Private _IsInMainWindow As Boolean
    ''' <summary>
    ''' Background task that makes the cloud template for an online slide-deck session; a
    ''' continuation on it launches the app.
    ''' </summary>
    Private _CreateTemplateOnCloudTask As Task
    Private _MainWindowViewModelObj As MainWindowViewModel
    ''' <summary>
    ''' Read by HandleAuthenticationException to choose between the two-factor login popup and the
    ''' configure screen.
    ''' </summary>
    Private TwoFactorAuth As LoginResponseViewModel

#End Region

#Region "Private Data"

    ''' <summary>
    ''' Target of HandleException; anything it throws is swallowed there.
    ''' </summary>
    Private _Loger As Logging

    ''' <summary>
    ''' Name of the step to resume after sign-in; this file only ever stores
    ''' "ProcessCommandLineParameters" here, with an empty parameter.
    ''' </summary>
    Private PendingAction As String
    Private PendingActionParameter As String

    ''' <summary>
    ''' When True, choosing Work Offline in the connectivity popup closes the window instead of
    ''' carrying on offline.
    ''' </summary>
    Private CommandLineParametersExist As Boolean
    ''' <summary>
    ''' Compared case-insensitively, through ToUpper or OrdinalIgnoreCase, by the methods below.
    ''' </summary>
    Private CommandLineParameter_FeatureID As String
    Private CommandLineParameter_SlideShowType As String
    Private CommandLineParameter_AudienceDeviceType As String
    Private CommandLineParameter_SlideDeckSourceType As String
    Private CommandLineParameter_SlideDeckSource As String

    ''' <summary>
    ''' Passed to the cloud PollService only; the local service gets empty strings instead.
    ''' </summary>
    Private StorageAccountName As String
    Private StorageAccountKey As String
    ''' <summary>
    ''' Set by InitializeLocalStorage to the per-user application data folder.
    ''' </summary>
    Private AppDataRootPath As String
    Private MyCloudPollService As PollService
    ''' <summary>
    ''' Built with the same repository, version and proxy settings as the cloud service, but with
    ''' the Local location and no storage credentials.
    ''' </summary>
    Private MyLocalPollService As PollService

    Private ShowProgressBarStoryboard As Storyboard
    Private HideProgressBarStoryboard As Storyboard
    Private ShowLongOperationPopupStoryboard As Storyboard
    Private HideLongOperationPopupStoryboard As Storyboard

    ''' <summary>
    ''' Gates LaunchAppFromCommandLine: True launches the app, False offers a retry dialog. In this
    ''' file it is set True only for the apps that need no session.
    ''' </summary>
    Private _IsSessionCreatedSuccess As Boolean

#End Region

#Region "Private Functions"

#Region "Process and Launch by Command Line Parameters"
    ''' <summary>
    ''' Each line is prefixed with CRLF, so the message box opens with a blank line. SlideShowType
    ''' is shown even though FakeCommandLineParameters leaves it as it was.
    ''' </summary>
    Private Sub DisplayCommandLineParameters()
        Dim ParameterList As String = String.Empty

        Try
            ParameterList &= vbCrLf & "FeatureID=" & CommandLineParameter_FeatureID
            ParameterList &= vbCrLf & "SlideShowType=" & CommandLineParameter_SlideShowType
            ParameterList &= vbCrLf & "AudienceDeviceType=" & CommandLineParameter_AudienceDeviceType
            ParameterList &= vbCrLf & "SlideDeckSourceType=" & CommandLineParameter_SlideDeckSourceType
            ParameterList &= vbCrLf & "SlideDeckSource=" & CommandLineParameter_SlideDeckSource

            MsgBox(ParameterList)
        Catch ex As Exception
            HandleException("MainWindow.DisplayCommandLineParameters", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the parameter fields with fixed values and marks parameters as present. SlideShowType
    ''' is not assigned, so unless it is set elsewhere, OnProcessCommandLineParameters takes the
    ''' non-online branch. Returns True in every case.
    ''' </summary>
    Private Function FakeCommandLineParameters() As Boolean
        Try
            CommandLineParametersExist = True

            CommandLineParameter_FeatureID = "SLIDEDECKPOLLING"
            CommandLineParameter_AudienceDeviceType = "BOTHKEYPADSANDWEBPADS"
            CommandLineParameter_SlideDeckSourceType = "IMPORT"
            CommandLineParameter_SlideDeckSource = "C:\SampleCo\ProjectManagement\CloudVote\PPTX Files\EZVote3\SampleEZV3SlideTypes.pptx"
        Catch ex As Exception
            HandleException("MainWindow.FakeCommandLineParameters", ex)
        End Try

        Return True
    End Function


    ''' <summary>
    ''' First stage of command-line handling. An online slide show needs confirmed connectivity and
    ''' a signed-in user before processing. If the user chooses to work offline, nothing further
    ''' happens here.
    ''' </summary>
    Private Sub OnProcessCommandLineParameters()
        Try
            ' A slide show type that was never set (an app started by its FEATUREID alone) is not online.
            If String.Equals(CommandLineParameter_SlideShowType, "ONLINE", StringComparison.OrdinalIgnoreCase) Then
                If IsInternetConnectionVerifiedByUser() Then
                    If MyCloudCredential.IsAuthenticated Then
                        ProcessCommandLineParameters()
                    Else
                        '## Save pending action
                        PendingAction = "ProcessCommandLineParameters"
                        PendingActionParameter = ""

                        ' After sign-in, PendingAction names ProcessCommandLineParameters as the
                        ' step to run next.
                        LoginThroughServer(False)
                    End If
                End If
            Else
                ProcessCommandLineParameters()
            End If

        Catch ex As Exception
            HandleException("MainWindow.OnProcessCommandLineParameters", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Second stage: picks the work to do by feature ID. It is also rerun from the retry dialog in
    ''' LaunchAppFromCommandLine.
    ''' </summary>
    Private Sub ProcessCommandLineParameters()
        Try
            '## Even though we could expect that CommandLineParameter_FeatureID allways has a value, 
            '## we are not 100% sure this will be the case, so just account for when it could be null string.
            Select Case CommandLineParameter_FeatureID.ToUpper
                Case "SLIDEDECKPOLLING"
                    '## Simplify the possible values for CommandLineParameter_SlideShowType to Template
                    Select Case CommandLineParameter_SlideDeckSourceType.ToUpper
                        ' IMPORT is rewritten to TEMPLATE and TEMPLATE is left as it is, so an
                        ' IMPORT run later passes SLIDEDECKSOURCETYPE=TEMPLATE to LaunchApp; any
                        ' other value passes through unchanged.
                        Case "IMPORT"
                            CommandLineParameter_SlideDeckSourceType = "TEMPLATE"
                        Case "TEMPLATE"
                    End Select

                    ' Only ONLINE does anything for slide-deck polling; any other slide show type
                    ' ends here with no launch and no popup.
                    Select Case CommandLineParameter_SlideShowType.ToUpper
                        Case "ONLINE"
                            ShowLongOperationPopup(DorravoCloudVoteEnums.LongOperationType.None)
                            '## For now, go directly to the slidedeckpolling app.
                            If CloudServerUpdateStatus = CloudServerUpdateStatusEnum.Updated Then
                                ' ContinueWith without options runs the continuation whether the
                                ' task finished or faulted, and it runs on a pool thread, not the
                                ' UI thread.
                                _CreateTemplateOnCloudTask = Task.Run(AddressOf CreateNewTemplateNDownloadFromCloud)
                                _CreateTemplateOnCloudTask.ContinueWith(Sub() Me.LaunchAppFromCommandLine())
                            Else
                                ' With the cloud server not in the Updated state, no session is
                                ' attempted: the popup is closed and the hyperlink toast is shown
                                ' instead.
                                HideLongOperationPopup()
                                ShowToastMessageWithHyperlink()
                            End If
                    End Select

                Case "GLASS", "ELECTION", "GAMETRIVIA", "GAMECATEGORIES", "GAMESCHOLAR", "TIMELINE", "GAMES"
                    ' These apps need no session made first, but a signed-in user: without one the
                    ' sign-in runs first and then this again (PendingAction).
                    If MyCloudCredential.IsAuthenticated Then
                        ' Marks success so that LaunchAppFromCommandLine takes its launch branch
                        ' rather than the retry dialog.
                        _IsSessionCreatedSuccess = True
                        LaunchAppFromCommandLine()
                    Else
                        PendingAction = "ProcessCommandLineParameters"
                        PendingActionParameter = ""
                        LoginThroughServer(False)
                    End If

                ' Any other feature ID, including an empty one, ends here with nothing launched.
                Case Else
                    '## This could be an invalid feature or FeatureID was not specified in command line
            End Select
        Catch ex As Exception
            HandleException("MainWindow.ProcessCommandLineParameters", ex)
        End Try
    End Sub

    ''' <summary>
    ''' This function is intended to be called after ProcessCommandLineParameters method
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LaunchAppFromCommandLine()
        ' Reached either directly or as the continuation of the cloud template task, so it may run
        ' off the UI thread.
        Try
            If _IsSessionCreatedSuccess Then
                HideLongOperationPopup()

                Select Case CommandLineParameter_FeatureID.ToUpper
                    Case "REPORTS"
                        OnReportsTabSelected()

                    Case Else
                        ' An empty feature ID launches nothing.
                        If CommandLineParameter_FeatureID <> "" Then
                            Dim Parameters As String = String.Empty

                            ' Builds KEY=value pairs joined by ";" with no trailing separator, for
                            ' example
                            ' SLIDESHOWTYPE=ONLINE;AUDIENCEDEVICETYPE=BOTHKEYPADSANDWEBPADS;SLIDEDECKSOURCETYPE=TEMPLATE;SLIDEDECKSOURCE=
                            ' followed by the path.
                            Parameters &= "SLIDESHOWTYPE=" & CommandLineParameter_SlideShowType & ";"
                            Parameters &= "AUDIENCEDEVICETYPE=" & CommandLineParameter_AudienceDeviceType & ";"
                            Parameters &= "SLIDEDECKSOURCETYPE=" & CommandLineParameter_SlideDeckSourceType & ";"
                            Parameters &= "SLIDEDECKSOURCE=" & CommandLineParameter_SlideDeckSource

                            LaunchApp(CommandLineParameter_FeatureID, Parameters)
                        End If
                End Select
            Else
                ' The dialog is marshalled to the UI dispatcher because this branch can run on a
                ' pool thread. Yes reruns ProcessCommandLineParameters, which for an online slide
                ' show starts another cloud task; No closes the window through ForceClose.
                Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal,
                                      New ThreadStart(
                                      Sub()
                                          tbpGeneric.PopupSubtitle = "Something went wrong during creation of session. " &
                                                                     "Would you like to retry?"
                                          tbpGeneric.ButtonOneText = "Yes"
                                          tbpGeneric.ButtonTwoText = "No"
                                          If tbpGeneric.ShowDialog Then
                                              ProcessCommandLineParameters()
                                          Else
                                              ForceClose()
                                          End If
                                      End Sub))
            End If

        Catch ex As Exception
            HandleException("MainWindow.LaunchAppFromCommandLine", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when every element is Nothing or empty, and also for a zero-length array; {"",
    ''' "x"} returns False at the second element. A Nothing array raises inside the loop, is logged,
    ''' and the result stays True.
    ''' </summary>
    Private Function IsArgumentsEmpty(ByRef arguments() As String) As Boolean
        Dim Result As Boolean = True

        Try
            For Each a As String In arguments
                If String.IsNullOrEmpty(a) = False Then
                    Result = False
                    Exit For
                End If
            Next
        Catch ex As Exception
            HandleException("MainWindow.IsArgumentsEmpty", ex)
        End Try
        Return Result
    End Function
#End Region

#Region "Internet Connectivity"
    Private Sub MarkIndicatorAsConnected()
        Try
            ' Green fill and dark-green stroke show the online state; MarkIndicatorAsDisconnected
            ' uses the red pair.
            elpsConnectivityIndicator.Fill = Brushes.Green
            elpsConnectivityIndicator.Stroke = Brushes.DarkGreen
        Catch ex As Exception
            HandleException(MethodBase.GetCurrentMethod.Name, ex)
        End Try
    End Sub

    Private Sub MarkIndicatorAsDisconnected()
        Try
            elpsConnectivityIndicator.Fill = Brushes.Red
            elpsConnectivityIndicator.Stroke = Brushes.DarkRed
        Catch ex As Exception
            HandleException(MethodBase.GetCurrentMethod.Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The first check runs on the thread pool and is waited on through Result. Only when it fails
    ''' does the retry loop run. The return value is False after Work Offline, or after the window
    ''' is closed when command-line parameters exist.
    ''' </summary>
    Private Function IsInternetConnectionVerifiedByUser() As Boolean
        Dim InternetConnectionVerified As Boolean = False
        Try
            InternetConnectionVerified = Task.Run(AddressOf IsConnectedToInternet).Result

            If InternetConnectionVerified = False Then
                ' Invoke is synchronous, so the outer container is visible before the modal popup
                ' opens.
                Me.Dispatcher.Invoke(DispatcherPriority.Normal,
                                     New ThreadStart(AddressOf ShowOuterContainer))
                Dim validated = False
                While validated = False
                    ' Captions are set again on every pass of the loop, before each ShowDialog.
                    SetupInternetConnectivityPopup()
                    ' ShowDialog returns True for Retry (button one) and False for Work Offline.
                    If tbpInternetConnectivity.ShowDialog Then
                        InternetConnectionVerified = IsConnectedToInternet().Result
                        If InternetConnectionVerified Then
                            validated = True
                        Else
                            ' A failed retry hides the popup, and the loop shows it again.
                            tbpInternetConnectivity.ForceHide()
                        End If

                    Else
                        '## when command line parameters were provided we must stop attempting to
                        '## establish an internet connection if the user does not want to retry.
                        '## The command line parameter swhere calling for us to run an online session
                        '## with a Cloud Server which requires the network.
                        If CommandLineParametersExist Then
                            ForceClose()
                            Return False
                        Else
                            ' Ends the loop with InternetConnectionVerified still False, so the
                            ' caller proceeds as offline.
                            validated = True
                        End If
                    End If
                End While

            End If
        Catch ex As Exception
            HandleException("MainWindow.IsConnectedToInternet", ex)
        End Try
        Return InternetConnectionVerified
    End Function

    Private Sub SetupInternetConnectivityPopup()
        Try
            tbpInternetConnectivity.PopupSubtitle = "It seems you're offline. That's OK, but certain functionality requires the Internet. Would you like to retry the connection?"
            tbpInternetConnectivity.ButtonOneText = "Retry"
            tbpInternetConnectivity.ButtonTwoText = "Work Offline"
        Catch ex As Exception
            HandleException(ex, "SetupInternetConnectivityPopup")
        End Try
    End Sub

#End Region

#Region "Exception Handler"

    ''' <summary>
    ''' The empty Catch means a failure inside the logger never reaches the caller.
    ''' </summary>
    Public Sub HandleException(CallerMessage As String, TargetException As Exception)
        Try
            _Loger.LogException(CallerMessage, TargetException)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Has no Try block, so lockbox errors pass up to the caller.
    ''' </summary>
    Private Sub SaveEthernetInfoToLockBox(BaseIds As String, BaseIps As String)
        MyLockboxManager.PutString(LockboxKey_SaveEthernetId, BaseIds)
        MyLockboxManager.PutString(LockboxKey_SaveEthernetIp, BaseIps)

    End Sub

    ''' <summary>
    ''' Picks a reaction by case-sensitive substring match on the exception message. The expired
    ''' branch updates the view model on the calling thread, while the other two branches are
    ''' dispatched to the UI thread.
    ''' </summary>
    Public Sub HandleAuthenticationException(TargetException As Exception)
        If TargetException.Message.Contains("subscription has expired") Then
            ' Records the subscription expiration as one day before the current time.
            MyLockboxManager.PutMySubscriptionExpirationDate(Now.AddDays(-1))
            _MainWindowViewModelObj.ShowAuthenticateExpiredMessage = True
            _MainWindowViewModelObj.ShowAuthenticateFailedMessage = False
            _MainWindowViewModelObj.AuthenticateExpiredMessage = TargetException.Message
        ElseIf TargetException.Message.Contains("Two Factor Authentication Required.") Then
            Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal,
                                  New ThreadStart(
                                  Sub()

                                      ' Logout runs first in all cases. When two-factor
                                      ' authentication is not enabled, nothing else happens.
                                      Logout()

                                      If TwoFactorAuth.TwoFactorEnabled = True And TwoFactorAuth.TwoFactorSetup = True Then
                                          ShowLongOperationPopup(DorravoCloudVoteEnums.LongOperationType.LoginWithTwoFactorAuthentication)
                                      ElseIf TwoFactorAuth.TwoFactorEnabled = True And TwoFactorAuth.TwoFactorSetup = False Then
                                          DisplayConfigure2FA()
                                      End If
                                  End Sub))
        Else
            Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal,
                                  New ThreadStart(
                                  Sub()
                                      ' Any message matching neither known text shows the generic
                                      ' authentication-failed popup.
                                      ShowLongOperationPopup(DorravoCloudVoteEnums.LongOperationType.AccountAuthenticationFailed)
                                  End Sub))
        End If

    End Sub

#End Region

#Region "Local Storage and Data Management"

    '## Microsoft Windows 7 & Higher
    '## OS Drive: Users\<Windows User Account>\AppData\Local\<Application Info>
    Private Sub InitializeLocalStorage()
        Try
            ' The folder is the user application data folder joined with the application title by
            ' a backslash. CreateDirectory also makes any missing parent folders.
            AppDataRootPath = PathsLocator.GetFolderPath(PathsLocator.LocationNames.UserAppDataFolder) & "\" & My.Application.Info.Title

            If My.Computer.FileSystem.DirectoryExists(AppDataRootPath) = False Then
                My.Computer.FileSystem.CreateDirectory(AppDataRootPath)
            End If
        Catch ex As Exception
            HandleException("MainWindow.InitializeLocalStorage", ex)
        End Try
    End Sub

    Private Sub InitializeLocalServices()
        Try
            'Leave StorageAccountName and StorageAccountKey parameters empty since not required for local
            MyLocalPollService = New PollService(Repository, "", "", DataStoreLocationEnumeration.Local, DatastoreVersion, proxySettingsMod.IsAutoProxy, proxySettingsMod.proxyAddress, proxySettingsMod.Proxyport, proxySettingsMod.Proxyusername, proxySettingsMod.Proxypasswd, proxySettingsMod.UseDefaultCreds)
        Catch ex As Exception
            HandleException("MainWindow.InitializeLocalServices", ex)
        End Try
    End Sub

    Private Sub InitializeCloudServices()
        Try
            ' Reads StorageAccountName and StorageAccountKey at the moment of the call, so they
            ' must hold their values before this runs.
            MyCloudPollService = New PollService(Repository, StorageAccountName, StorageAccountKey, DataStoreLocationEnumeration.Cloud, DatastoreVersion, proxySettingsMod.IsAutoProxy, proxySettingsMod.proxyAddress, proxySettingsMod.Proxyport, proxySettingsMod.Proxyusername, proxySettingsMod.Proxypasswd, proxySettingsMod.UseDefaultCreds)
        Catch ex As Exception
            HandleException("MainWindow.InitializeCloudServices", ex)
        End Try
    End Sub

#End Region

#End Region

#Region "ShowProgressBar Storyboard"
    'Begin the storyboard that will gradually show the indefinite ProgressBar
    Private Sub InitializeStoryboards()
        Try
            ' The ResourceDictionary indexer returns Nothing for a missing key, so a misspelled
            ' key leaves that field Nothing. The matching Begin method then raises, and the error
            ' is logged.
            ShowProgressBarStoryboard = CType(Resources("ShowProgressBarStoryboard"), Storyboard)
            HideProgressBarStoryboard = CType(Resources("HideProgressBarStoryboard"), Storyboard)
            ShowLongOperationPopupStoryboard = CType(Resources("ShowLongOperationPopupStoryboard"), Storyboard)
            HideLongOperationPopupStoryboard = CType(Resources("HideLongOperationPopupStoryboard"), Storyboard)
            _ShowToastMessageStoryboard = CType(Resources("ShowToastMessageStoryboard"), Storyboard)
            _HideToastMessageStoryboard = CType(Resources("HideToastMessageStoryboard"), Storyboard)
            _ShowToastMessageWithHyperlinkStoryboard = CType(Resources("ShowToastMessageWithHyperlinkStoryboard"), Storyboard)
            _HideToastMessageWithHyperlinkStoryboard = CType(Resources("HideToastMessageWithHyperlinkStoryboard"), Storyboard)

        Catch ex As Exception
            HandleException("MainWindow.InitializeStoryboards", ex)
        End Try

    End Sub

    Private Sub BeginShowProgressBarStoryboard()
        Try
            ' Stop before Begin restarts the animation from its start even when it is already
            ' running.
            ShowProgressBarStoryboard.Stop()
            ShowProgressBarStoryboard.Begin()
        Catch ex As Exception
            HandleException("MainWindow.BeginShowProgressBarStoryboard", ex)
        End Try

    End Sub

    Private Sub BeginHideProgressBarStoryboard()
        Try
            HideProgressBarStoryboard.Stop()
            HideProgressBarStoryboard.Begin()
        Catch ex As Exception
            HandleException("MainWindow.BeginHideProgressBarStoryboard", ex)
        End Try

    End Sub

    'Begin the storyboard that will gradually show the LongOperationPopup
    Private Sub ShowLongOperationPopupAnimationCompleted(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Visibility is set only when the show animation completes, so the popup becomes
            ' Visible after the fade rather than before it.
            LongOperationPopup.Visibility = Windows.Visibility.Visible
        Catch ex As Exception
            HandleException(ex, "ShowLongOperationPopupAnimationCompleted")
        End Try
    End Sub

    Private Sub BeginShowLongOperationPopupStoryboard()
        Try
            ' Removing and then adding keeps exactly one subscription across repeated calls;
            ' RemoveHandler on a handler that is not attached does nothing.
            RemoveHandler ShowLongOperationPopupStoryboard.Completed, AddressOf ShowLongOperationPopupAnimationCompleted
            AddHandler ShowLongOperationPopupStoryboard.Completed, AddressOf ShowLongOperationPopupAnimationCompleted

            ShowLongOperationPopupStoryboard.Stop()
            ShowLongOperationPopupStoryboard.Begin()
        Catch ex As Exception
            HandleException("MainWindow.BeginShowLongOperationPopupStoryboard", ex)
        End Try

    End Sub

    Private Sub BeginHideLongOperationPopupStoryboard()
        Try
            '## IMPORTANT: We need to add the Completed handler because the LongOperationPopup remained visible even after storyboard ended.
            '## We cant us HideProgressBarAnimationCompleted because it hides the toast message disabled communication with the device.
            RemoveHandler HideLongOperationPopupStoryboard.Completed, AddressOf HideAnimationCompleted
            AddHandler HideLongOperationPopupStoryboard.Completed, AddressOf HideAnimationCompleted

            HideLongOperationPopupStoryboard.Stop()
            HideLongOperationPopupStoryboard.Begin()
        Catch ex As Exception
            HandleException("MainWindow.BeginHideLongOperationPopupStoryboard", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Hidden keeps the popup's layout space, unlike Collapsed. Setting _IsInMainWindow to True
    ''' marks the return to the main view after a long operation.
    ''' </summary>
    Private Sub HideAnimationCompleted(ByVal sender As Object, ByVal e As EventArgs)

        Me.LongOperationPopup.Visibility = Windows.Visibility.Hidden
        Me._IsInMainWindow = True

    End Sub


#End Region

End Class
