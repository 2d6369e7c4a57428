' Part of the AppScreen window that runs one shared long-operation popup, toast notifications and
' the review of the draft participant list. ShowLongOperationPopupBodyAndFooter collapses the
' popup's bodies and footers and then reveals the content for one operation key.
' HideLongOperationPopup restores keyboard state and plays the hide storyboards, and the button
' handlers save settings or filters before calling it. Two validation-error counters are summed by
' NoValidationErrorExists to decide whether latecomers may be merged into the participant list.
' Toasts hide themselves through one reused DispatcherTimer, and the window lifecycle handlers
' switch spinners on load and stop hardware, timers and game controls on close.
#Region "imports"
Imports System.Runtime.InteropServices
Imports PollModels
Imports System.Windows.Media.Animation
Imports Microsoft.AspNetCore.SignalR.Client
Imports Microsoft.Win32
Imports OfficeOpenXml
Imports SubscriptionModels
Imports System.Collections.ObjectModel
Imports PollDataStore
Imports System.ComponentModel
Imports PollHubProxyForWPF
Imports TriviaGameAppControlLibrary
Imports CategoryGameAppControlLibrary
Imports ScholarGameAppControlLibrary
Imports System.Windows.Threading
Imports WelneVex
Imports System.Timers
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels
Imports ARModels
Imports PollServiceLibrary
Imports System.Net.Http
Imports Newtonsoft.Json
Imports System.Windows.Forms
Imports ProxyAwareComponents
Imports ELECTION = CloudVoteAPIClientLibrary.ELECTION
Imports CloudVoteAPIViewModels.ELECTION
Imports System.Windows
Imports System.Windows.Input
Imports TorvaNex
Imports System.Windows.Controls
Imports HardwarePollingManager
Imports Microsoft.AspNetCore.SignalR
#End Region

Namespace MelvoZa
Partial Class AppScreen
    Inherits System.Windows.Window

#Region "Generic Methods"

#Region "Pop Up Related Methods"

    ''' <summary>
    ''' Each listed section is collapsed first, so content left from an earlier operation never
    ''' shows beside the new one. The Select then reveals the content for operationType:
    ''' "ProxySettings" shows the proxy body and footer, and any unlisted key, such as "Foo", shows
    ''' the generic pair. Some keys reveal only part of the popup, and "SettingsPopup" and
    ''' "TutorialPopup" set view-model flags instead of panel visibility.
    ''' </summary>
    Private Sub ShowLongOperationPopupBodyAndFooter(ByVal operationType As Object)
        Try
            ' The width is taken from the window's ActualWidth at the moment of the call, so the
            ' popup spans the window as it is sized now.
            LongOperationPopup.Width = Me.ActualWidth
            LongOperationPopup.HorizontalAlignment = System.Windows.HorizontalAlignment.Center

            ResumeSessionPopupBody.Visibility = Visibility.Collapsed
            ' The resume body is reset on every call, before the Select runs, so the
            ' "ResumeOnlineSession" case shows it from its reset state.
            ResetResumePopUpBody()
            AuthenticationPopupBody.Visibility = Visibility.Collapsed
            AuthenticationPopupFooter.Visibility = Visibility.Collapsed
            DownloadTemplatesPopupBody.Visibility = Visibility.Collapsed
            DownloadTemplatesPopupFooter.Visibility = Visibility.Collapsed
            InitializeHardwarePopupBody.Visibility = Visibility.Collapsed
            InitializeHardwarePopupFooter.Visibility = Visibility.Collapsed
            CreatePollPopupBody.Visibility = Visibility.Collapsed
            CreatePollPopupFooter.Visibility = Visibility.Collapsed
            MetadataPopupBody.Visibility = Visibility.Collapsed
            MetadataPopupFooter.Visibility = Visibility.Collapsed
            CreatePlaylistPopupBody.Visibility = Visibility.Collapsed
            CreatePlaylistPopupFooter.Visibility = Visibility.Collapsed
            GenericPopupBody.Visibility = Visibility.Collapsed
            GenericPopupFooter.Visibility = Visibility.Collapsed
            ProxySettingsPopupBody.Visibility = Visibility.Collapsed
            ProxySettingsPopupFooter.Visibility = Visibility.Collapsed
            ReviewPLBody.Visibility = Visibility.Collapsed
            EndSessionFooter.Visibility = Visibility.Collapsed
            ElectionEndSessionFooter.Visibility = Visibility.Collapsed
            CloseAppPopupFooter.Visibility = Visibility.Collapsed
            CloseElectionAppPopupFooter.Visibility = Visibility.Collapsed
            SaveDataPopupBody.Visibility = Visibility.Collapsed
            TimelineFiltersPopupBody.Visibility = Visibility.Collapsed
            TimelineFiltersPopupFooter.Visibility = Visibility.Collapsed
            AnywhereHardwarePromptPopupBody.Visibility = Visibility.Collapsed
            HidePopupFooter.Visibility = Visibility.Collapsed

            ' Both flags are cleared here, so only the "SettingsPopup" or "TutorialPopup" case can
            ' turn its own view back on.
            _PresenterViewModelObj.ShowSettingsView = False
            _PresenterViewModelObj.ShowTutorialPopup = False

            Select Case operationType
                Case "Authentication"
                    AuthenticationPopupBody.Visibility = Visibility.Visible
                    AuthenticationPopupFooter.Visibility = Visibility.Visible

                Case "DownloadTemplates"
                    DownloadTemplatesPopupBody.Visibility = Visibility.Visible
                    DownloadTemplatesPopupFooter.Visibility = Visibility.Visible

                Case "InitializeHardware"
                    InitializeHardwarePopupBody.Visibility = Visibility.Visible
                    InitializeHardwarePopupFooter.Visibility = Visibility.Visible

                Case "CreatePoll"
                    CreatePollPopupBody.Visibility = Visibility.Visible
                    CreatePollPopupFooter.Visibility = Visibility.Visible

                Case "Metadata"
                    MetadataPopupBody.Visibility = Visibility.Visible
                    MetadataPopupFooter.Visibility = Visibility.Visible

                Case "SettingsPopup"
                    _PresenterViewModelObj.ShowSettingsView = True
                    RemoveSettingSideBarMouseEventHandlers()
                    ' The MobilePolling and Case Else branches are empty, so only Anywhere polling
                    ' turns on the on-the-fly answer control while settings are open.
                    Select Case AppStateModel.PollingAppType
                        Case DorravoCloudVoteEnums.PollingAppType.MobilePolling
                        Case DorravoCloudVoteEnums.PollingAppType.Anywhere
                            AnywherePollingSlideShowSetupControl.EnableOnFlyAnswerControl()
                        Case Else
                    End Select

                Case "ProxySettings"
                    ProxySettingsPopupBody.Visibility = Visibility.Visible
                    ProxySettingsPopupFooter.Visibility = Visibility.Visible

                Case "EndSessionSaveView"
                    ' ElectionsTownvote sessions get their own end-session footer, and every other
                    ' app type gets the common one.
                    If AppStateModel.PollingAppType = DorravoCloudVoteEnums.PollingAppType.ElectionsTownvote Then
                        ElectionEndSessionFooter.Visibility = Visibility.Visible
                    Else
                        EndSessionFooter.Visibility = Visibility.Visible
                    End If

                Case "CloseAppPopup"
                    CloseAppPopupFooter.Visibility = Visibility.Visible

                Case "CloseElectionAppPopup"
                    ' Hidden keeps the message's layout space when auto-save is not allowed.
                    ' ElectionAutoSaveMsg is not in the collapse list above, so it keeps the value
                    ' set by the last call of this case.
                    ElectionAutoSaveMsg.Visibility = If(IsElectionAutoSaveSessionAllowed(), Visibility.Visible, Visibility.Hidden)
                    CloseElectionAppPopupFooter.Visibility = Visibility.Visible

                Case "SaveDataPopup"
                    SaveDataPopupBody.Visibility = Visibility.Visible

                Case "CreatePlaylist"
                    CreatePlaylistPopupBody.Visibility = Visibility.Visible
                    CreatePlaylistPopupFooter.Visibility = Visibility.Visible

                Case "SetFilters"
                    TimelineFiltersPopupBody.Visibility = Visibility.Visible
                    TimelineFiltersPopupFooter.Visibility = Visibility.Visible

                Case "TutorialPopup"
                    _PresenterViewModelObj.ShowTutorialPopup = True

                Case "AnywhereHardwarePrompt"
                    AnywhereHardwarePromptPopupBody.Visibility = Visibility.Visible

                ' This case shows only a footer, and "ResumeOnlineSession" below shows only a
                ' body.
                Case "ClickersLimitReached"
                    HidePopupFooter.Visibility = Visibility.Visible
                Case "ResumeOnlineSession"
                    ResumeSessionPopupBody.Visibility = Visibility.Visible
                Case Else
                    GenericPopupBody.Visibility = Visibility.Visible
                    GenericPopupFooter.Visibility = Visibility.Visible

            End Select


        Catch ex As Exception
            HandleException(ex, "ShowLongOperationPopupBodyAndFooter")
        End Try
    End Sub

    ''' <summary>
    ''' Keyboard state is restored before the popup and progress-bar hide storyboards start.
    ''' Handlers that save data do it before calling this method.
    ''' </summary>
    Private Sub HideLongOperationPopup()
        Try
            EnableKeyboardState()
            BeginHideLongOperationPopupStoryboard()
            BeginHideProgressBarStoryboard()
        Catch ex As Exception
            HandleException(ex, "HideLongOperationPopup")
        End Try
    End Sub

    ''' <summary>
    ''' The popup is hidden first. In the step-by-step view the active session's participants are
    ''' saved, and then the related sessions' participants. When SessionKey is "0" these are the
    ''' keys in _LstPolledSessionsKey, so SaveParticipantsInfo also runs once with "0" itself. For
    ''' any other key the active session's sibling ids are used.
    ''' </summary>
    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs)
        Try

            HideLongOperationPopup()
            If _PresenterViewModelObj.ShowStepByStepView Then
                SaveParticipantsInfo(_ActivePollingSession.SessionKey)
                If _ActivePollingSession.SessionKey = "0" Then
                    For Each pollSessionKey As String In _LstPolledSessionsKey
                        SaveParticipantsInfo(pollSessionKey.ToString)
                    Next
                Else
                    For Each pollSessionKey As String In _ActivePollingSession.SiblingPollSessionIds
                        SaveParticipantsInfo(pollSessionKey)
                    Next
                End If
            End If

            ' This is cleared on every cancel, whether or not the step-by-step branch ran.
            _ExistingLateComersKeypadSn = Nothing
            If _BackToReportsView Then
                BackToReportsView()
            End If

        Catch ex As Exception
            HandleException(ex, "Presenter.CancelButton_Click")
        End Try
    End Sub

    Private Sub CancelPopup_Click(sender As Object, e As RoutedEventArgs)
        Try
            HideLongOperationPopup()
        Catch ex As Exception
            HandleException(ex, "CancelPopup_Click")
        End Try
    End Sub

    ''' <summary>
    ''' When the session is Idle, the filters are written into the template session and stored at
    ''' once through the local poll service. In any other state they are held in
    ''' _TempTimelineFilters. Each path builds a new collection, so later adds and removes on the
    ''' view model's list don't change the stored one, although the TimelineFilter objects
    ''' themselves are shared.
    ''' </summary>
    Private Sub SaveFilters_Click(sender As Object, e As RoutedEventArgs)
        Try
            If AppStateModel.PollingSessionState = DorravoCloudVoteEnums.PollingSessionState.Idle Then
                _ActiveTemplateSession.TimelineFilters = New List(Of TimelineFilter)(_PresenterViewModelObj.TimelineFilters)
                _MyLocalPollService.PutTemplateSession(CommonComponents.MyLocalCredential, _ActiveTemplateSession.SessionKey, _ActiveTemplateSession)
            Else
                _TempTimelineFilters = New BindingList(Of TimelineFilter)(_PresenterViewModelObj.TimelineFilters)
            End If

            HideLongOperationPopup()
        Catch ex As Exception
            HandleException(ex, "SaveFilters_Click")
        End Try
    End Sub

    ''' <summary>
    ''' The values are copied into the shared settings object before the popup closes. A failure is
    ''' handled inside SaveProxySettings, so the popup still hides.
    ''' </summary>
    Private Sub ProxySettingsSaveButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            SaveProxySettings()
            HideLongOperationPopup()

        Catch ex As Exception
            HandleException(ex, "Presenter.ProxySettingsSaveButton_Click")
        End Try
    End Sub
    ''' <summary>
    ''' The proxy form controls are copied field by field into the shared
    ''' CommonComponents.proxySettingsMod object. The password comes from the PasswordBox's Password
    ''' property.
    ''' </summary>
    Private Sub SaveProxySettings()
        Try
            CommonComponents.proxySettingsMod.IsAutoProxy = rbtnAutoProxy.IsChecked
            CommonComponents.proxySettingsMod.proxyAddress = txtProxyAddress.Text
            CommonComponents.proxySettingsMod.Proxyport = txtProxyPort.Text
            CommonComponents.proxySettingsMod.Proxyusername = txtProxyUserName.Text
            CommonComponents.proxySettingsMod.Proxypasswd = pbxProxyPassword.Password
            CommonComponents.proxySettingsMod.UseDefaultCreds = cbxUseDefaultCreds.IsChecked
        Catch ex As Exception
            HandleException(ex, "Presenter.SaveProxySettings")
        End Try
    End Sub
    Private Sub ProxySettingsButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' The key string must match the "ProxySettings" case in
            ' ShowLongOperationPopupBodyAndFooter, or the generic body would show instead.
            ShowLongOperationPopup("ProxySettings")
        Catch ex As Exception
            HandleException(ex, "ProxySettingsButton_Click")
        End Try
    End Sub

    Private Sub SwapColumnsButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            SwapColumnValues()
        Catch ex As Exception
            HandleException(ex, "SwapColumnsButton_Click")
        End Try
    End Sub

    ''' <summary>
    ''' The key and tag of each latecomer are swapped through a temporary. A row with key "1234" and
    ''' tag "Alice" becomes key "Alice" and tag "1234", and a second call swaps them back. A Nothing
    ''' or empty list is left as it is.
    ''' </summary>
    Private Sub SwapColumnValues()
        Try
            Dim tempKey As String = String.Empty
            If _LateComersViewModels IsNot Nothing AndAlso _LateComersViewModels.Count > 0 Then
                For Each participantVM As ParticipantViewModel In _LateComersViewModels
                    tempKey = participantVM.ParticipantKey
                    participantVM.ParticipantKey = participantVM.ParticipantTag
                    participantVM.ParticipantTag = tempKey
                Next
            End If
        Catch ex As Exception
            HandleException(ex, "SwapColumnValues")
        End Try
    End Sub

    ''' <summary>
    ''' The binding is pushed to its source at once, so validation runs before focus moves. When the
    ''' value is invalid and the box holds text, the text is cleared and the event is marked
    ''' Handled, which in WPF keeps focus in the box. An invalid but blank box resets Handled to
    ''' False, so focus may leave. A box without a Text binding gives a Nothing expression, and the
    ''' exception goes to HandleException.
    ''' </summary>
    Private Sub ParticipantTag_PreviewLostKeyboardFocus(ByVal sender As Object, ByVal e As System.Windows.Input.KeyboardFocusChangedEventArgs)
        Try
            'On Loss Of Focus Of the Participant tag TextBoxes
            Dim participantTagTextBox As System.Windows.Controls.TextBox = TryCast(sender, System.Windows.Controls.TextBox)
            Dim textBoxExpression = TryCast(sender, FrameworkElement).GetBindingExpression(System.Windows.Controls.TextBox.TextProperty)
            textBoxExpression.UpdateSource()
            If Validation.GetHasError(TryCast(sender, DependencyObject)) Then
                e.Handled = True

                If Not String.IsNullOrWhiteSpace(participantTagTextBox.Text) Then
                    participantTagTextBox.Text = String.Empty
                Else
                    e.Handled = False
                End If

            End If

        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' The count of active latecomer validation errors. ApplyEndOfSessionBl runs only when the
    ''' count moves from 0 to 1 or from 1 to 0. With errors added in two rows the count goes 1
    ''' (runs), then 2 (skipped). Removing both gives 1 (skipped), then 0 (runs).
    ''' </summary>
    Public Sub LateComer_ValidationError(sender As Object, e As ValidationErrorEventArgs)
        Try
            If e.Action = ValidationErrorEventAction.Added Then
                _NoOfLateComersValidationErrors += 1
                If _NoOfLateComersValidationErrors = 1 Then ApplyEndOfSessionBl()
            Else
                _NoOfLateComersValidationErrors -= 1
                If _NoOfLateComersValidationErrors = 0 Then ApplyEndOfSessionBl()
            End If

        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' The same counting pattern for the participant grid, with its own counter.
    ''' NoValidationErrorExists sums both counters.
    ''' </summary>
    Public Sub Participant_ValidationError(sender As Object, e As ValidationErrorEventArgs)
        Try
            If e.Action = ValidationErrorEventAction.Added Then
                _NoOfParticipantsValidationErrors += 1
                If _NoOfParticipantsValidationErrors = 1 Then ApplyEndOfSessionBl()
            Else
                _NoOfParticipantsValidationErrors -= 1
                If _NoOfParticipantsValidationErrors = 0 Then ApplyEndOfSessionBl()
            End If

        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
#End Region

#Region "Toast Related Methods"

    ''' <summary>
    ''' The text is set and the show storyboard started. A positive time creates the single
    ''' DispatcherTimer on first use, sets its interval and enables it. The default of 3000 ms hides
    ''' the toast after three seconds. The Tick handler is removed before it is added, so repeated
    ''' toasts never attach more than one handler. A time of zero or less starts no hide timer.
    ''' </summary>
    Private Sub ShowToastMessage(message As String, header As String, Optional toastVisibilityTime As Double = 3000)
        Try
            _PresenterViewModelObj.ToastHeaderMessage = header
            _PresenterViewModelObj.ToastMessage = message
            _PresenterViewModelObj.ShowToastMessage = True
            BeginShowToastMessageStoryboard()
            If toastVisibilityTime > 0 Then
                If _HideToastTimer Is Nothing Then
                    _HideToastTimer = New System.Windows.Threading.DispatcherTimer
                End If
                _HideToastTimer.Interval = TimeSpan.FromMilliseconds(toastVisibilityTime)
                _HideToastTimer.IsEnabled = True
                RemoveHandler _HideToastTimer.Tick, AddressOf HideToastTimer_Tick
                AddHandler _HideToastTimer.Tick, AddressOf HideToastTimer_Tick
            End If
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub HideToastMessage()
        Try
            ' The hide storyboard starts only while the toast flag is set, so a call with no toast
            ' showing does nothing.
            If _PresenterViewModelObj.ShowToastMessage Then BeginHideToastMessageStoryboard()
        Catch ex As Exception
            HandleException(ex, "HideToastMessage")
        End Try
    End Sub

    Private Sub HideToastTimer_Tick(sender As Object, e As EventArgs)
        Try
            ' The timer is stopped on its first tick, so each enabling hides the toast once. Both
            ' the plain toast and the hyperlink toast hide storyboards run.
            _HideToastTimer.Stop()
            BeginHideToastMessageStoryboard()
            BeginHideToastMessageWithHyperlinkStoryboard()
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub


#End Region

#Region "Draft Participant List Related Methods"

    ''' <summary>
    ''' Returns False as soon as either grid has an error; for example, counts of 0 and 2 sum to 2.
    ''' </summary>
    Private Function NoValidationErrorExists() As Boolean
        If (_NoOfLateComersValidationErrors + _NoOfParticipantsValidationErrors) > 0 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Nothing happens, and no message shows, while any validation error exists. The loop goes from
    ''' the last index down so that RemoveAt never shifts rows not yet visited. As a result the
    ''' latecomers are appended in reverse: [A, B, C] is added as C, B, A. The review grid is then
    ''' rebuilt with the merged list.
    ''' </summary>
    Private Sub btnSaveCurrentPL_Click(sender As Object, e As RoutedEventArgs) Handles btnSaveCurrentPL.Click
        Try
            If NoValidationErrorExists() Then
                Dim lateComer As ParticipantViewModel = Nothing
                For Ictr As Integer = _LateComersViewModels.Count - 1 To 0 Step -1
                    lateComer = _LateComersViewModels(Ictr)
                    _LateComersViewModels.RemoveAt(Ictr)
                    _ParticipantViewModels.Add(lateComer)
                Next
                _LateComersViewModels.Clear()
                ReviewPLButton_Click(Me, Nothing)
                ShowToastMessage("Current Participant List has been saved.", "Success")
            End If
        Catch ex As Exception
            HandleException(ex, "btnSaveCurrentPL_Click")
        End Try
    End Sub

    ''' <summary>
    ''' The operator panel switches between the offline speaker queue and its normal mode. Entering
    ''' the queue selects the OnlineParticipants menu, loads each election participant's keypad
    ''' serial, names and category, and shows the panel. Leaving it selects PollingSummary and hides
    ''' the panel. This method has no Try, so its exceptions reach the caller.
    ''' </summary>
    Private Sub ResetOperatorPanelOflineParticipantList()
        If OperatorPanel.IsOflineSpeakerQueue = False Then
            Dim ParticipantsList As ObservableCollection(Of GridParticipant) = MyElectionMainAppUserControl.ElectionParticipantListViewModel.ParticipantList

            OperatorPanel.SetForOflineSpeakerQueue()
            Me.OperatorPanelViewModel.MenuButtonCommand_Handler(DorravoCloudVoteEnums.OperatorPanelMenuItems.OnlineParticipants)
            For Each participant As GridParticipant In ParticipantsList
                OperatorPanel.AddOfflineParticipantsList(participant.KeypadSerialNumberStr, participant.FirstName, participant.LastName, participant.Category)
            Next
            OperatorPanel.Show()
        Else
            OperatorPanel.ReSetForOflineSpeakerQueue()
            Me.OperatorPanelViewModel.MenuButtonCommand_Handler(DorravoCloudVoteEnums.OperatorPanelMenuItems.PollingSummary)
            OperatorPanel.Hide()
        End If
    End Sub

    ''' <summary>
    ''' This button is highlighted and the latecomers button is greyed to #EEEEEE. The participant
    ''' error counter is zeroed before the grid is rebound, so errors from rows shown earlier are
    ''' not carried over. A Nothing or empty list hides the grid and shows the "no participants"
    ''' text instead.
    ''' </summary>
    Private Sub ReviewPLButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            btnReviewPL.BorderBrush = System.Windows.Media.Brushes.LightSkyBlue
            btnCheckLateComers.BorderBrush = New System.Windows.Media.BrushConverter().ConvertFromString("#EEEEEE")
            tbNoLateComers.Visibility = Visibility.Collapsed
            _NoOfParticipantsValidationErrors = 0
            hicParticipants.ItemsSource = Nothing
            _PresenterViewModelObj.ShowLateComersGrid = False
            If _ParticipantViewModels Is Nothing OrElse _ParticipantViewModels.Count < 1 Then
                _PresenterViewModelObj.ShowParticipantsGrid = False
                tbNoParticipantExists.Visibility = Visibility.Visible
            Else
                _PresenterViewModelObj.ShowParticipantsGrid = True
                SetParticipantsItemsSource()
                tbNoParticipantExists.Visibility = Visibility.Collapsed
            End If
        Catch ex As Exception
            HandleException(ex, "ReviewPLButton_Click")
        End Try
    End Sub

    ''' <summary>
    ''' This mirrors ReviewPLButton_Click for the latecomers grid. It resets the latecomer counter
    ''' and swaps the button highlight the other way.
    ''' </summary>
    Private Sub btnCheckLateComers_Click(sender As Object, e As RoutedEventArgs) Handles btnCheckLateComers.Click
        Try
            _NoOfLateComersValidationErrors = 0
            btnCheckLateComers.BorderBrush = System.Windows.Media.Brushes.LightSkyBlue
            btnReviewPL.BorderBrush = New System.Windows.Media.BrushConverter().ConvertFromString("#EEEEEE")
            tbNoParticipantExists.Visibility = Visibility.Collapsed
            _PresenterViewModelObj.ShowParticipantsGrid = False
            hicLateComers.ItemsSource = Nothing
            If _LateComersViewModels Is Nothing OrElse _LateComersViewModels.Count < 1 Then
                _PresenterViewModelObj.ShowLateComersGrid = False
                tbNoLateComers.Visibility = Visibility.Visible
            Else
                _PresenterViewModelObj.ShowLateComersGrid = True
                SetLatecomersItemsSource()
                tbNoLateComers.Visibility = Visibility.Collapsed
            End If
        Catch ex As Exception
            HandleException(ex, "btnCheckLateComers_Click")
        End Try
    End Sub

    Private Sub Presenter_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        Try
            ' Failures while showing or hiding spinners on load are swallowed without
            ' HandleException.
            LoadingSpinner.ShowSpinner()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the first render: the main window's spinner is hidden, this window is shown and
    ''' the main window hidden, and then this window's own spinner goes.
    ''' </summary>
    Private Sub Presenter_ContentLoaded(sender As Object, e As System.EventArgs) Handles Me.ContentRendered
        Try
            _RefMainWindow.LoadingSpinner.HideSpinner()
            Me.Visibility = Visibility.Visible
            _RefMainWindow.Hide()
            LoadingSpinner.HideSpinner()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This method does the same handover, but hides this window's spinner only for Anywhere
    ''' polling.
    ''' </summary>
    Private Sub DisableSpinner()
        Try
            _RefMainWindow.LoadingSpinner.HideSpinner()
            Me.Visibility = Visibility.Visible
            _RefMainWindow.Hide()
            If AppStateModel.PollingAppType.Equals(DorravoCloudVoteEnums.PollingAppType.Anywhere) Then
                LoadingSpinner.HideSpinner()
            End If
        Catch ex As Exception
            HandleException(ex, "DisableSpinner")
        End Try
    End Sub

    Private Sub StopOfflinePollingTimer()
        Try
            If OfflinePollingTimer IsNot Nothing Then OfflinePollingTimer.Stop()
        Catch ex As Exception
            HandleException(ex, "StopOfflinePollingTimer")
        End Try
    End Sub

    Private Sub DisconnectAllBases()
        Try
            ' Stops the offline polling timer when it exists.
            If HardwarePollingManagerObj IsNot Nothing Then HardwarePollingManagerObj.DisconnectAll()
        Catch ex As Exception
            HandleException(ex, "DisconnectAllBases")
        End Try
    End Sub

    ''' <summary>
    ''' The three game controls' master timers are stopped in order. A failure in one skips those
    ''' after it.
    ''' </summary>
    Private Sub FreeGameResources()
        Try
            MyTriviaGameAppUserControl.StopMasterTimer()
            MyCategoryGameAppUserControl.StopMasterTimer()
            MyScholarGameAppUserControl.StopMasterTimer()
        Catch ex As Exception
            HandleException(ex, "FreeGameResources")
        End Try
    End Sub


    ''' <summary>
    ''' Each cleanup helper catches its own exceptions, so a failure in one doesn't skip the others.
    ''' Dispose sits in Finally, so it runs after cleanup in every case.
    ''' </summary>
    Private Sub Presenter_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        Try
            DisconnectAllBases()
            StopOfflinePollingTimer()
            FreeGameResources()
        Catch ex As Exception
            HandleException(ex, "Presenter_Closed")
        Finally
            Dispose()
        End Try
    End Sub

    Private Sub UseParticipantListCheckBox_Click(sender As Object, e As RoutedEventArgs) Handles UseParticipantListCheckBox.Click
        Try
            ' sender is late-bound. An indeterminate (Nothing) IsChecked converts to False through
            ' CBool.
            CommonComponents.appSettingsMod.RegisterParticipantFlag = CBool(sender.IsChecked)
        Catch ex As Exception
            HandleException(ex, "UseParticipantListCheckBox_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Playing video is stopped and the exit flag reset. A running, unsaved session in demo mode
    ''' discards its data without asking. Outside demo mode it opens the save prompt and stays on
    ''' this screen. Otherwise a running session is ended without saving, since nothing unsaved
    ''' remains, and the app returns home. Topic preview is cleared on every path that doesn't
    ''' throw.
    ''' </summary>
    Private Sub btnGoToStart_Click(sender As Object, e As RoutedEventArgs)
        Try
            StopAndResetPlayingVideo()
            _ExitButtonPressed = False
            If AppStateModel.PollingSessionState = DorravoCloudVoteEnums.PollingSessionState.Running AndAlso AppStateModel.DataSavingState = DorravoCloudVoteEnums.DataSavingState.Unsaved Then
                If _IsDemoMode Then
                    HidePopup()
                    btnDontSaveData_Click(sender, e)
                Else
                    ShowLongOperationPopup("SaveDataPopup")
                End If
            Else
                If AppStateModel.PollingSessionState = DorravoCloudVoteEnums.PollingSessionState.Running Then
                    EndSlideShowWithoutSave()
                End If
                HidePopup()
                GoToHomeScreen()
            End If
            MyElectionMainAppUserControl.IsPreviewingTopic = False
        Catch ex As Exception
            HandleException(ex, "btnGoToStart_Click")
        End Try
    End Sub

#End Region

#End Region

End Class
End Namespace
