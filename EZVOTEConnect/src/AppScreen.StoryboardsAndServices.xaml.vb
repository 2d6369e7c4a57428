' Drives the window's animations, its poll services, cloud sign-in, the hub callbacks of the
' polling-session lifecycle and the number-answer buttons. InitializeStoryboards reads each
' storyboard from the window resources once. The Begin and Stop helpers then queue their work on
' the UI dispatcher, so hub callbacks can call them from any thread. The hub completion handlers
' each set a flag (authenticated, session created, session activated) and then call
' ContinueWithPollingInitialization, which advances the setup one step at a time.
' NumberButton_Click and the enable and disable helpers switch the operator bar between its
' compact layout and its answer-count layout.
Option Explicit On

Imports EZVOTEConnect.Classes
Imports EZVOTEConnect.Poll_Do
Imports EZVOTEConnect.Poll_Models
Imports EZVOTEConnect.PollHubInterfaces
Imports EZVOTEConnect.PollHubModels
Imports EZVOTEConnect.PollModels
Imports EZVOTEConnect.Utils
Imports EZVOTEConnect.Utils.ElectionUtils
Imports ElectionAppControlLibrary
Imports LoadingImageLibrary
Imports LoggingLibrary
Imports EZVOTEConnect.DorravoCloudVoteEnums
Imports WelneVex
Imports Newtonsoft.Json
Imports OfficeOpenXml
Imports ObjectSerializer
Imports PollHubProxyForWPF
Imports PollServiceLibrary
Imports ScholarGameAppControlLibrary
Imports SlideShowSetupControl
Imports SlideShowSetupControl.Enums
Imports TriviaGameAppControlLibrary
Imports WarningBalloon
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports CategoryGameAppControlLibrary
Imports Microsoft.AspNetCore.SignalR.Client
Imports PollDataStore.GenericDataStore
Imports System.Windows.Threading
Imports System.Windows.Media.Animation
Imports System.Collections.ObjectModel
Imports PollModels
Imports CloudVotePathsLocator

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Window

#Region "Local Initialization"

    ''' <summary>
    ''' Makes J an enabled key and shows the join access key of the current cloud credential.
    ''' DisableJoinKeyInfoView undoes each of these three changes.
    ''' </summary>
    Private Sub EnableJoinKeyInfoView()
        Try
            _EnabledKeys.Add(Key.J)
            _PresenterViewModelObj.SessionAccessKey = CommonComponents.MyCloudCredential.JoinAccessKey
            _PresenterViewModelObj.ShowJoinSessionInfoText = True
        Catch ex As Exception
            HandleException(ex, "enableJoinKeyInfoView")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the key to String.Empty rather than leaving the old value, so a stale join key cannot
    ''' show if the info text is turned on again.
    ''' </summary>
    Private Sub DisableJoinKeyInfoView()
        Try
            _EnabledKeys.Remove(Key.J)
            _PresenterViewModelObj.SessionAccessKey = String.Empty
            _PresenterViewModelObj.ShowJoinSessionInfoText = False
        Catch ex As Exception
            HandleException(ex, NameOf(DisableJoinKeyInfoView))
        End Try
    End Sub

    ''' <summary>
    ''' Initializes window level storyboard
    ''' </summary>
    Private Sub InitializeStoryboards()
        ' The ResourceDictionary indexer returns Nothing for a missing key, and CType passes that
        ' Nothing through. A missing hide-toast resource therefore throws at the handler wiring
        ' below, and HandleException reports it; the other storyboards would fail only later,
        ' inside the dispatched Begin lambdas.
        Try
            _ShowProgressBarStoryboard = CType(Me.Resources("ShowProgressBarStoryboard"), Storyboard)
            _HideProgressBarStoryboard = CType(Me.Resources("HideProgressBarStoryboard"), Storyboard)

            _ShowLongOperationPopupStoryboard = CType(Me.Resources("ShowLongOperationPopupStoryboard"), Storyboard)
            _HideLongOperationPopupStoryboard = CType(Me.Resources("HideLongOperationPopupStoryboard"), Storyboard)

            _ShowOperatorPollingControlsStoryboard = CType(Me.Resources("ShowOperatorPollingControlsStoryboard"), Storyboard)
            _HideOperatorPollingControlsStoryboard = CType(Me.Resources("HideOperatorPollingControlsStoryboard"), Storyboard)

            _ShowToastMessageStoryboard = CType(Me.Resources("ShowToastMessageStoryboard"), Storyboard)
            _HideToastMessageStoryboard = CType(Me.Resources("HideToastMessageStoryboard"), Storyboard)
            _ShowToastMessageWithHyperlinkStoryboard = CType(Me.Resources("ShowToastMessageWithHyperlinkStoryboard"), Storyboard)
            _HideToastMessageWithHyperlinkStoryboard = CType(Me.Resources("HideToastMessageWithHyperlinkStoryboard"), Storyboard)

            ' Removing before adding keeps exactly one Completed subscription even if this method
            ' runs more than once. RemoveHandler does nothing when the handler is not attached.
            RemoveHandler _HideToastMessageStoryboard.Completed, AddressOf HideToastMessageStoryboard_Completed
            AddHandler _HideToastMessageStoryboard.Completed, AddressOf HideToastMessageStoryboard_Completed
            RemoveHandler _HideToastMessageWithHyperlinkStoryboard.Completed, AddressOf HideToastMessageWithHyperlinkStoryboard_Completed
            AddHandler _HideToastMessageWithHyperlinkStoryboard.Completed, AddressOf HideToastMessageWithHyperlinkStoryboard_Completed

        Catch ex As Exception
            HandleException(ex, NameOf(InitializeStoryboards))
        End Try
    End Sub

    ''' <summary>
    ''' Play the ShowProgessBarStoryboard
    ''' </summary>
    Private Sub BeginShowProgressBarStoryboard()
        Try
            ' BeginInvoke only queues the lambda, so this Try catches errors raised while queuing.
            ' An exception thrown inside the lambda surfaces later on the dispatcher, not here.
            Me.Dispatcher.BeginInvoke(Sub()
                                          ' Stopping first makes Begin restart the animation from
                                          ' its start, even if an earlier run is still playing.
                                          _ShowProgressBarStoryboard.Stop()
                                          _ShowProgressBarStoryboard.Begin()
                                      End Sub)
        Catch ex As Exception
            HandleException(ex, NameOf(BeginShowProgressBarStoryboard))
        End Try
    End Sub
    ''' <summary>
    ''' Play the HideProgessBarStoryboard
    ''' </summary>
    Private Sub BeginHideProgressBarStoryboard()
        Try
            Me.Dispatcher.BeginInvoke(Sub()
                                          _HideProgressBarStoryboard.Stop()
                                          _HideProgressBarStoryboard.Begin()
                                      End Sub)
        Catch ex As Exception
            HandleException(ex, NameOf(BeginHideProgressBarStoryboard))
        End Try
    End Sub

    ''' <summary>
    ''' Play the ShowLongOperationPopupStorybaord
    ''' </summary>
    Private Sub BeginShowLongOperationPopupStoryboard()
        Try
            Me.Dispatcher.BeginInvoke(Sub()
                                          ' The Completed handler is attached again on each call,
                                          ' and the remove-then-add keeps it to one subscription.
                                          ' The popup is made Visible only once the show animation
                                          ' finishes.
                                          RemoveHandler _ShowLongOperationPopupStoryboard.Completed, AddressOf ShowLongOperationPopupAnimationCompleted
                                          AddHandler _ShowLongOperationPopupStoryboard.Completed, AddressOf ShowLongOperationPopupAnimationCompleted
                                          _ShowLongOperationPopupStoryboard.Stop()
                                          _ShowLongOperationPopupStoryboard.Begin()
                                      End Sub)
        Catch ex As Exception
            HandleException(ex, NameOf(BeginShowLongOperationPopupStoryboard))
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the hide storyboard completes. Setting Hidden here, not before Begin, lets the
    ''' hide animation play on a visible popup.
    ''' </summary>
    Private Sub HideAnimationCompleted(sender As Object, e As EventArgs)
        LongOperationPopup.Visibility = Visibility.Hidden
    End Sub
    Private Sub ShowLongOperationPopupAnimationCompleted(sender As Object, e As EventArgs)
        LongOperationPopup.Visibility = Visibility.Visible
    End Sub
    ''' <summary>
    ''' Play the HideLongOperationPopupStoryboard
    ''' </summary>
    Private Sub BeginHideLongOperationPopupStoryboard()
        Try
            Me.Dispatcher.BeginInvoke(Sub()
                                          ' Same single-subscription pattern as the show path.
                                          ' Visibility switches to Hidden only at the end of this
                                          ' animation.
                                          RemoveHandler _HideLongOperationPopupStoryboard.Completed, AddressOf HideAnimationCompleted
                                          AddHandler _HideLongOperationPopupStoryboard.Completed, AddressOf HideAnimationCompleted
                                          _HideLongOperationPopupStoryboard.Stop()
                                          _HideLongOperationPopupStoryboard.Begin()
                                      End Sub)
        Catch ex As Exception
            HandleException(ex, NameOf(BeginHideLongOperationPopupStoryboard))
        End Try
    End Sub

    ''' <summary>
    ''' Play the ShowOperatorPollingControlsStoryboard
    ''' </summary>
    Private Sub BeginShowOperatorPollingControlsStoryboard()
        Try
            Me.Dispatcher.BeginInvoke(Sub()
                                          _ShowOperatorPollingControlsStoryboard.Stop()
                                          _ShowOperatorPollingControlsStoryboard.Begin()
                                      End Sub)
        Catch ex As Exception
            HandleException(ex, NameOf(BeginShowOperatorPollingControlsStoryboard))
        End Try
    End Sub

    ''' <summary>
    ''' Play the HideOperatorPollingControlsStoryboard
    ''' </summary>
    Private Sub BeginHideOperatorPollingControlsStoryboard()
        Try
            Me.Dispatcher.BeginInvoke(Sub()
                                          _HideOperatorPollingControlsStoryboard.Stop()
                                          _HideOperatorPollingControlsStoryboard.Begin()
                                      End Sub)
        Catch ex As Exception
            HandleException(ex, NameOf(BeginHideOperatorPollingControlsStoryboard))
        End Try
    End Sub
    ''' <summary>
    ''' Only halts the hide animation and does not start the show animation. A caller that wants the
    ''' controls shown must also call BeginShowOperatorPollingControlsStoryboard.
    ''' </summary>
    Private Sub StopHideOperatorPollingControlsStoryboard()
        Try
            Me.Dispatcher.BeginInvoke(Sub()
                                          _HideOperatorPollingControlsStoryboard.Stop()
                                      End Sub)
        Catch ex As Exception
            HandleException(ex, NameOf(StopHideOperatorPollingControlsStoryboard))
        End Try
    End Sub
    Private Sub BeginShowToastMessageStoryboard()
        Try
            Me.Dispatcher.BeginInvoke(Sub()
                                          _ShowToastMessageStoryboard.Stop()
                                          _ShowToastMessageStoryboard.Begin()
                                      End Sub)
        Catch ex As Exception
            ' GetCurrentMethod is evaluated in this method's body, not in the lambda, so the name
            ' reported is this helper's own name.
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub
    ''' <summary>
    ''' Stop the ShowToastMessageStoryboard
    ''' </summary>
    Private Sub StopShowToastMessageStoryboard()
        Try
            Me.Dispatcher.BeginInvoke(Sub()
                                          _ShowToastMessageStoryboard.Stop()
                                      End Sub)
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub
    Private Sub BeginHideToastMessageStoryboard()
        Try
            Me.Dispatcher.BeginInvoke(Sub()
                                          _HideToastMessageStoryboard.Stop()
                                          _HideToastMessageStoryboard.Begin()
                                      End Sub)
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub
    ''' <summary>
    ''' Attached to the hide-toast storyboard's Completed event in InitializeStoryboards. VB relaxed
    ''' delegate conversion allows a parameterless Sub to be attached. Resetting the flag keeps the
    ''' view model in step with what the animation left on screen.
    ''' </summary>
    Public Sub HideToastMessageStoryboard_Completed()
        ' Make sure the toast message is hidden
        _PresenterViewModelObj.ShowToastMessage = False
    End Sub
    ''' <summary>
    ''' Stops only the hide-toast animation. Because this does not run to completion,
    ''' HideToastMessageStoryboard_Completed is not triggered by this call.
    ''' </summary>
    Private Sub StopHideToastMessageStoryboard()
        Try
            Me.Dispatcher.BeginInvoke(Sub()
                                          _HideToastMessageStoryboard.Stop()
                                      End Sub)
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Initialize the local AppData storage area
    ''' </summary>
    Private Sub InitializeLocalStorage()
        Try
            ' Builds the path as the roaming user data folder plus a backslash and the application
            ' title. CreateDirectory also creates any missing parent folders.
            _AppDataRootPath = PathsLocator.GetFolderPath(PathsLocator.LocationNames.UserRoamingDataFolder) + "\" + My.Application.Info.Title

            If (Not My.Computer.FileSystem.DirectoryExists(_AppDataRootPath)) Then
                My.Computer.FileSystem.CreateDirectory(_AppDataRootPath)
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(InitializeLocalStorage) & "()")
        End Try
    End Sub

    ''' <summary>
    ''' Initialize the Poll Service for Local cache
    ''' </summary>
    Private Sub InitializeLocalServices()
        ' The local service gets empty account name and key strings and the Local location. The
        ' cloud service below passes _StorageAccountName and _StorageAccountKey, so those fields
        ' must be set before InitializeCloudServices runs. Both services use "v1" and the same
        ' proxy settings from CommonComponents.
        Try
            '   Initialise the Data Cache service
            _MyLocalPollService = New PollService(CommonComponents.Repository, String.Empty, String.Empty, DataStoreLocationEnumeration.Local, "v1", CommonComponents.proxySettingsMod.IsAutoProxy, CommonComponents.proxySettingsMod.proxyAddress, CommonComponents.proxySettingsMod.Proxyport, CommonComponents.proxySettingsMod.Proxyusername, CommonComponents.proxySettingsMod.Proxypasswd, CommonComponents.proxySettingsMod.UseDefaultCreds)
        Catch ex As Exception
            HandleException(ex, NameOf(InitializeLocalServices))
        End Try
    End Sub

    ''' <summary>
    ''' Initialize the Poll Service for Cloud storage
    ''' </summary>
    Private Sub InitializeCloudServices()
        Try
            ' Initialise the Cloud service
            _MyCloudPollService = New PollService(CommonComponents.Repository, _StorageAccountName, _StorageAccountKey, DataStoreLocationEnumeration.Cloud, "v1", CommonComponents.proxySettingsMod.IsAutoProxy, CommonComponents.proxySettingsMod.proxyAddress, CommonComponents.proxySettingsMod.Proxyport, CommonComponents.proxySettingsMod.Proxyusername, CommonComponents.proxySettingsMod.Proxypasswd, CommonComponents.proxySettingsMod.UseDefaultCreds)
        Catch ex As Exception
            HandleException(ex, NameOf(InitializeCloudServices))
        End Try
    End Sub

#End Region

#Region "Cloud Vote Sevices"


    Private Sub CloudAuthenticate(ByVal targetAccessKey As String, ByVal targetPassword As String)
        Try
            ' Invoke, unlike BeginInvoke, blocks until the wait cursor is set, so the cursor shows
            ' before the blocking authentication call. If AuthenticateSessionAdminUsingAccessKey
            ' throws, the three lockbox writes are skipped, so IsAuthenticated and the recent
            ' access key and password are stored only after a successful sign-in. The Finally
            ' block restores the cursor in both cases.
            Dim myCloudVoteClientService As New SubscriptionProServiceProxy(_Loger)
            Me.Dispatcher.Invoke(Sub()
                                     Mouse.OverrideCursor = Cursors.Wait
                                 End Sub)
            CommonComponents.MyCloudCredential = myCloudVoteClientService.AuthenticateSessionAdminUsingAccessKey(targetAccessKey, targetPassword)
            CommonComponents.MyLockboxManager.PutString("IsAuthenticated", Boolean.TrueString)
            CommonComponents.MyLockboxManager.PutMostRecentAccessKey(targetAccessKey)
            CommonComponents.MyLockboxManager.PutMostRecentPassword(targetPassword)
        Catch ex As Exception
            HandleException(ex, NameOf(CloudAuthenticate) & "()")
        Finally
            Me.Dispatcher.Invoke(Sub()
                                     Mouse.OverrideCursor = Nothing
                                 End Sub)
        End Try
    End Sub


    ''' <summary>
    ''' Initializes the PollHubProxy by establishing the hub connection.
    ''' </summary>
    ''' <returns>True if initialization was succesful, otherwise False</returns>
    Private Function InitializeOperatorHubProxy() As Boolean
        ' Returns True once InitializeHubConnection has returned without throwing. result is set
        ' before ReInitializePollHubProxy, so an exception there is logged but the function still
        ' returns True.
        _LogerTest.LogInformation(NameOf(InitializeOperatorHubProxy) & "()", "Start")

        Dim result As Boolean = False

        Try
            OperatorPollHubProxy = New PollHubProxy
            OperatorPollHubProxy.InitializeHubConnection()
            result = True
            ReInitializePollHubProxy(OperatorPollHubProxy)

        Catch ex As Exception
            HandleException(ex, NameOf(InitializeOperatorHubProxy) & "()")
        End Try
        _LogerTest.LogInformation(NameOf(InitializeOperatorHubProxy) & "()", "End")
        Return result
    End Function

    ''' <summary>
    ''' Handles the Cloud Authentication complete
    ''' </summary>
    Private Sub HubAuthenticationComplete()
        ' The flag is set before continuing, so ContinueWithPollingInitialization sees that
        ' authentication has already finished.
        Try
            _IsOperatorAuthenticated = True
            ContinueWithPollingInitialization()
        Catch ex As Exception
            HandleException(ex, NameOf(HubAuthenticationComplete) & "()")
        End Try
    End Sub
    ''' <summary>
    ''' Handle Resume Online Polling Session Update, update template from subscription settings to reflect new group fields, clear local polledKeypadId dictionary
    ''' </summary>
    Private Sub HubResumePollingSession(ByVal PollingDataId As String, ByVal ActivePollSlideOrdinal As Integer, ByVal targetTemplateSessionKey As String, Optional ByVal IsWebProjectorAllowed As Boolean = False)
        _LogerTest.LogInformation(NameOf(HubResumePollingSession) & "()", "Start")
        Try
            ' Clears the keypad-to-participant polling map so that keypad ids polled before the
            ' resume are not counted against the resumed session. The header is then created if
            ' absent and repointed to the given slide and polling data.
            _DictKeypadIdParticipantPollingId.Clear()
            If _ActivePollingSessionHeader Is Nothing Then
                _ActivePollingSessionHeader = New SessionHeader()
            End If
            _ActivePollingSessionHeader.ActivePollSlideOrdinal = ActivePollSlideOrdinal
            _ActivePollingSessionHeader.ActivePollingDataId = PollingDataId
            ClickerParticipants = CommonComponents.GetSettingValue(DorravoCloudVoteEnums.AppSetting.Clickers)
            Dim _templateSetting As TemplateSettings = CommonComponents.CloudVoteApiClientObj.GetSubscriptionTemplateSettings()

            ' CInt converts the polling data id string, for example "42" to 42. A non-numeric id
            ' throws InvalidCastException, which skips both the slideshow setup and the column
            ' metadata refresh below and goes to HandleException.
            OperatorPollHubProxy.InitializeSlideshowForTownVote(CommonComponents.MyCloudCredential, targetTemplateSessionKey, CInt(_ActivePollingSessionHeader.ActivePollingDataId), MyElectionAppUserControl.ShowChart, _templateSetting, CommonComponents.CloudVoteApiClientObj.GetParticipantGroupColumnsNames(ElectionParticipantListViewModel.ParticipantGroupId), IsWebProjectorAllowed)
            OnlineParticipantsManageCloumnsMetaData = CommonComponents.CloudVoteApiClientObj.GetGlobalListColumnInfo
        Catch ex As Exception
            HandleException(ex, NameOf(HubResumePollingSession))
        End Try

        _LogerTest.LogInformation(NameOf(HubResumePollingSession) & "()", "End")
    End Sub



    ''' <summary>
    '''  Handles the Hub Create Polling Session Complete
    ''' </summary>
    Private Sub HandleHubCreatePollingSessionComplete()
        Try
            ' Need to update my global list of metadata about the online participant group columns just sent to website
            Mouse.OverrideCursor = Nothing
            Dim newtargetOnlineParticipantsManageColumnsMetaData = CommonComponents.CloudVoteApiClientObj.GetGlobalListColumnInfo
            ' Town-vote elections start an online or hybrid session here. Every other app type
            ' sets the first slide's disposition and goes through HubCreatePollingSessionComplete
            ' instead.
            If AppStateModel.PollingAppType = PollingAppType.ElectionsTownvote Then

                MyElectionMainAppUserControl.OnlineSessionStarted(CommonComponents.MyCloudCredential.JoinAccessKey)
                ToggleOnlineSession(True)
                If OperatorPanelViewModel IsNot Nothing Then
                    OperatorPanelViewModel.OnlineSession = True
                End If

                ' The participant group is fetched for every resume state except Cancel. It is
                ' queued on the dispatcher so the rest of this handler finishes first.
                If ResumeSessionActionState <> DorravoCloudVoteEnums.ResumeSessionActionState.Cancel Then
                    Me.Dispatcher.BeginInvoke(Sub()
                                                  GetParticipantGroup(ElectionParticipantListViewModel.ParticipantGroupId)
                                              End Sub)
                End If

                ' With no resume in progress, a new session is started and saved. For any other
                ' non-None state, only OnlineSessionStarted is raised and the session state is
                ' left as it is.
                If ResumeSessionActionState = DorravoCloudVoteEnums.ResumeSessionActionState.None Then
                    Me.Dispatcher.BeginInvoke(Sub() HideLongOperationPopup())

                    ' The New ObservableCollection constructor copies the selected columns, so
                    ' later changes to the view model's selection do not change the list handed to
                    ' the session state.
                    Dim columnNames As New ObservableCollection(Of String)(ElectionParticipantListViewModel.SelectedColumns)

                    ' The hybrid and online paths differ only in the session type they set and in
                    ' which start method receives the same group id, columns, polled type and
                    ' HasPolled values.
                    If MyActiveElectionAppUserControl.IsHybrid = True Then
                        _SessionState.Type = SessionTypeEnum.Hybrid
                        _SessionState.StartHybridSession(ElectionParticipantListViewModel.ParticipantGroupId, columnNames, _SessionState.PolledSessionType, _SessionState.HasPolled)
                    Else
                        _SessionState.Type = SessionTypeEnum.Online
                        _SessionState.StartOnlineSession(ElectionParticipantListViewModel.ParticipantGroupId, columnNames, _SessionState.PolledSessionType, _SessionState.HasPolled)
                    End If

                    SetSessionState(_SessionState)

                    UpdateCurrentSessionState(_SessionState)
                Else
                    RaiseEvent OnlineSessionStarted()
                End If
            Else
                If _ActivePollingSessionHeader Is Nothing Then
                    _ActivePollingSessionHeader = New SessionHeader()
                End If
                ' Uses the disposition of the first slide by position, hidden or not. An empty
                ' Slides list throws here, HandleException catches it, and
                ' HubCreatePollingSessionComplete is never called.
                _ActivePollingSessionHeader.ActivePollPollingDisposition = _ActiveTemplateSession.Slides.Item(0).PollingDisposition

                HubCreatePollingSessionComplete()
            End If

        Catch ex As Exception
            HandleException(ex, NameOf(HandleHubCreatePollingSessionComplete) & "()")
        End Try
    End Sub

    ''' <summary>
    '''  Handles the Hub Create Polling Session Complete
    ''' </summary>
    Private Sub HubCreatePollingSessionComplete()
        Try
            Mouse.OverrideCursor = Cursors.Wait

            ' Sets the wait cursor that HandleHubActivatePollingSessionComplete later resets.
            ' SlideCount counts only visible slides; for example, five slides with two hidden give
            ' 3.
            _ActivePollingSessionKey = "0"
            _ActivePollingSessionHeader.SlideCount = _ActiveTemplateSession.Slides.Where(Function(x) x.IsVisible = True).Count
            _IsPollingSessionCreated = True
            AppStateModel.PollingSessionState = DorravoCloudVoteEnums.PollingSessionState.Running
            ContinueWithPollingInitialization()
        Catch ex As Exception
            HandleException(ex, NameOf(HubCreatePollingSessionComplete) & "()")
        End Try
    End Sub
    ''' <summary>
    ''' Handle the ActivepollingSession request
    ''' </summary>
    ''' <param name="targetPollingSessionKey"></param>
    Private Sub HubActivatePollingSession(ByVal targetPollingSessionKey As String)
        Try
            ' Only sends the request. Completion arrives separately and is handled by
            ' HandleHubActivatePollingSessionComplete.
            OperatorPollHubProxy.ActivatePollingSession(CommonComponents.MyCloudCredential, targetPollingSessionKey)
        Catch ex As Exception
            HandleException(ex, NameOf(HubActivatePollingSession))
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Activate Polling Session asynchronous call completes
    ''' </summary>
    Private Sub HandleHubActivatePollingSessionComplete()
        Try
            Mouse.OverrideCursor = Nothing
            ' Resets the cursor set during session creation, then sets the activated flag and
            ' continues initialization.
            HubActivatePollingSessionComplete()
        Catch ex As Exception
            HandleException(ex, NameOf(HandleHubActivatePollingSessionComplete) & "()")
        End Try

    End Sub

    ''' <summary>
    ''' Handles the Activate Polling Session Complete event from the Hub Proxy
    ''' </summary>
    Private Sub HubActivatePollingSessionComplete()
        Try
            _IsPollingSessionActivated = True
            ContinueWithPollingInitialization()
        Catch ex As Exception
            HandleException(ex, NameOf(HubActivatePollingSessionComplete) & "()")
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Re-enables every child of NumberButtonsControl, which reverses the disabling done in
    ''' NumberButton_Click so that another answer count can be chosen.
    ''' </summary>
    Private Sub enableNumberButtons()
        Try
            For Each btn In NumberButtonsControl.Children
                btn.IsEnabled = True
            Next
        Catch ex As Exception
        End Try

    End Sub


    Private Sub NumberButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' The button's Tag must hold a value that converts to NumberOfAnswersEnumeration.
            ' Otherwise the CType throws and polling is not opened.
            Dim numAns As NumberOfAnswersEnumeration = CType(CType(sender, Button).Tag, NumberOfAnswersEnumeration)
            AnywherePollingSlideShowSetupControl.PollingInfoSettings.SetNumberOfAnswers(numAns)


            ' The answer count is stored before OnOpenPolling, so the poll opens with the count
            ' just chosen.
            OnOpenPolling()


            ' Disables all number buttons after polling opens, so only one count can be picked
            ' until enableNumberButtons runs.
            For Each btn In NumberButtonsControl.Children
                btn.IsEnabled = False
            Next
        Catch ex As Exception
            HandleException(ex, NameOf(NumberButton_Click) & "()")
        End Try

    End Sub

    ''' <summary>
    ''' Row 2 takes the whole star share and row 3 gets 0*, so the number-button row takes no
    ''' height. The bar then shrinks to 300 by 60 and the buttons are hidden.
    ''' </summary>
    Private Sub _disableNumberButtons()
        Try
            Dim gridLengthConverter As GridLengthConverter = New GridLengthConverter()
            OperatorView.RowDefinitions(2).Height = DirectCast(gridLengthConverter.ConvertFromString("1.00*"), GridLength)
            OperatorView.RowDefinitions(3).Height = DirectCast(gridLengthConverter.ConvertFromString("0*"), GridLength)
            OperatorView.Height = 60
            OperatorView.Width = 300
            NumberButtonsControl.Visibility = Visibility.Hidden
        Catch ex As Exception
            HandleException(ex, NameOf(_disableNumberButtons) & "()")
        End Try
    End Sub

    Private Sub _enableNumberButtons()

        Try
            Dim gridLengthConverter As GridLengthConverter = New GridLengthConverter()
            ' Star rows split the leftover height in a 0.40 to 0.60 ratio. For example, with 200
            ' units of star space, row 2 gets 80 and row 3 gets 120, which makes room for the
            ' buttons at the 400 by 210 size.
            OperatorView.RowDefinitions(2).Height = DirectCast(gridLengthConverter.ConvertFromString("0.40*"), GridLength)
            OperatorView.RowDefinitions(3).Height = DirectCast(gridLengthConverter.ConvertFromString("0.60*"), GridLength)
            OperatorView.Height = 210
            OperatorView.Width = 400
            NumberButtonsControl.Visibility = Visibility.Visible
        Catch ex As Exception
            HandleException(ex, NameOf(_enableNumberButtons) & "()")
        End Try
    End Sub

    ''' <summary>
    ''' True shows the expanded layout with the number buttons and False returns to the compact bar.
    ''' No other state is changed.
    ''' </summary>
    Private Sub onFlyAnswerSelectHandler(enable As Boolean)
        Try
            If enable Then
                _enableNumberButtons()
            Else
                _disableNumberButtons()
            End If

        Catch ex As Exception
            HandleException(ex, NameOf(onFlyAnswerSelectHandler) & "()")
        End Try
    End Sub

    Private Sub onControlBarVisibilityChangedHandler(enable As Boolean)
        Try
            If enable Then
                ' Hidden still takes up layout space, unlike Collapsed, so hiding the operator bar
                ' does not reflow the window's grid.
                OperatorView.Visibility = Visibility.Visible
            Else
                OperatorView.Visibility = Visibility.Hidden
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(onControlBarVisibilityChangedHandler) & "()")
        End Try
    End Sub

End Class
End Namespace
