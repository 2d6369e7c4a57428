' Handles the main window's secondary interactions: focusing the first participant name box,
' shutting down background workers and timers, auto-hiding the settings sidebar, playing the
' tutorial video, ending sessions, reconnecting voting bases and showing their status, and the
' keyboard shortcuts for the question editor and polling screens. Hardware work is delegated to
' HardwarePollingManagerObj, whose events are re-subscribed with a remove-then-add pair each time
' so a handler is never attached twice. The Ctrl shortcuts are handled before the Delete and
' Escape handling, and an early exit in that branch also skips the later handling. Grid sidebar
' settings are copied into a PollHubProxyForWPF GridSettings model by ConvertGridSettings.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ElectionAppControlLibrary
Imports System.Windows.Threading
Imports LoggingLibrary

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window
    Implements IDisposable

    ''' <summary>
    ''' ReconnectBases and BaseIndicatorSetter both read these two lockbox keys, so renaming either
    ''' one changes which stored value both paths pass to the hardware manager.
    ''' </summary>
    Private Const LockboxKey_SaveEthernetIp As String = "EthernetIp"
    Private Const LockboxKey_SaveEthernetId As String = "EthernetId"
    ''' <summary>
    ''' In this part of the class, this timer is only stopped, in Dispose.
    ''' </summary>
    Private _AutosavePlTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Created on first use in SetupSettingSidebarHideTimer and reused afterwards, so each setup
    ''' call reconfigures the same instance.
    ''' </summary>
    Private _HideSettingsSidebarTimer As DispatcherTimer
    ''' <summary>
    ''' Used as the hide timer interval in milliseconds, so 5000 hides the sidebar five seconds
    ''' after setup.
    ''' </summary>
    Private _SidebarAutoHideTime As Integer
    ''' <summary>
    ''' Declared as Integer rather than Boolean so that Interlocked.Exchange can set it atomically;
    ''' Dispose sets it to 1.
    ''' </summary>
    Private _PollingResponsesSaveWorkerStopping As Integer


    ''' <summary>
    ''' Looks up the generated container for item 0. It is Nothing when no container exists yet, and
    ''' then nothing happens. ApplyTemplate makes sure the template's named parts exist before
    ''' FindName looks for the text box. If the container is not a ContentPresenter, CType throws
    ''' and the error goes to HandleException.
    ''' </summary>
    Private Sub FocusFirstParticipantTextBox()
        Try
            Dim firstContentPresenter = CType(hicParticipants.ItemContainerGenerator.ContainerFromIndex(0), ContentPresenter)
            If firstContentPresenter IsNot Nothing Then
                firstContentPresenter.ApplyTemplate()
                Dim textBoxName = TryCast(firstContentPresenter.ContentTemplate.FindName("textBoxName", firstContentPresenter), TextBox)
                If textBoxName IsNot Nothing Then
                    textBoxName.Focus()
                End If
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(FocusFirstParticipantTextBox))
        End Try
    End Sub
    ''' <summary>
    ''' First tries to focus the name box straight away, without ApplyTemplate and with errors
    ''' ignored. Then it watches ItemsSource so that focus is set again whenever the list is
    ''' replaced. The remove-then-add pair keeps a single subscription when Loaded fires more than
    ''' once.
    ''' </summary>
    Private Sub hicParticipants_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles hicParticipants.Loaded
        Try
            Try
                Dim firstContentPresenter = CType(hicParticipants.ItemContainerGenerator.ContainerFromIndex(0), ContentPresenter)
                If firstContentPresenter IsNot Nothing Then
                    Dim textBoxName = TryCast(firstContentPresenter.ContentTemplate.FindName("textBoxName", firstContentPresenter), TextBox)
                    If textBoxName IsNot Nothing Then
                        textBoxName.Focus()
                    End If
                End If
            Catch ex As Exception

            End Try
            ' The descriptor is looked up for ItemsSourceProperty as registered on DataGrid;
            ' AddValueChanged then reports each replacement of hicParticipants' ItemsSource to the
            ' handler below.
            Dim dpd As System.ComponentModel.DependencyPropertyDescriptor = System.ComponentModel.DependencyPropertyDescriptor.FromProperty(ItemsControl.ItemsSourceProperty, GetType(DataGrid))
            If dpd IsNot Nothing Then
                dpd.RemoveValueChanged(hicParticipants, AddressOf ParticipantsItemSource_PropertyChanged)
                dpd.AddValueChanged(hicParticipants, AddressOf ParticipantsItemSource_PropertyChanged)
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(hicParticipants_Loaded))
        End Try
    End Sub
    ''' <summary>
    ''' Queues FocusFirstParticipantTextBox on the dispatcher, so it runs after this change
    ''' notification returns rather than inside it; errors raised while queuing are ignored.
    ''' </summary>
    Private Sub ParticipantsItemSource_PropertyChanged(sender As Object, e As EventArgs)
        Try
            Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf FocusFirstParticipantTextBox))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Any exception is swallowed, so Dispose itself never throws.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Both stop flags are set before the workers are signalled, so a worker that wakes on
            ' the signal already sees the flag set to 1.
            Interlocked.Exchange(_ResponseWorkerStopping, 1)
            Interlocked.Exchange(_PollingResponsesSaveWorkerStopping, 1)
            SignalResponseWorker()
            SignalPollingResponsesSaveWorker()
            ' Each timer is checked for Nothing before Stop, so Dispose also works when a timer
            ' was never created.
            If _AutosavePlTimer IsNot Nothing Then
                _AutosavePlTimer.Stop()
            End If
            If _HideBallonTimer IsNot Nothing Then
                _HideBallonTimer.Stop()
            End If
            If OfflinePollingTimer IsNot Nothing Then
                OfflinePollingTimer.Stop()
            End If
            If _HideToastTimer IsNot Nothing Then
                _HideToastTimer.Stop()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The mailto URI is handed to the shell, which opens the default mail client. Handled is set
    ''' so the routed click does not reach further handlers.
    ''' </summary>
    Public Sub MailtoSupportHyperLinkButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            Process.Start(New ProcessStartInfo("mailto:support@helpdesk.example"))
            e.Handled = True
        Catch ex As Exception
            HandleException(ex, NameOf(MailtoSupportHyperLinkButton_Click))
        End Try
    End Sub
    ''' <summary>
    ''' The bypass flag is set before InitializeHardware runs, so that call already sees it. The
    ''' popup is shown first so it stays visible while initialization is in progress.
    ''' </summary>
    Private Sub AnywhereHardwareInitialize_Click(sender As Object, e As RoutedEventArgs)
        Try
            _ByPassStartPollingPrompt = True
            ShowLongOperationPopup("InitializeHardware")
            InitializeHardware()
        Catch ex As Exception
            HandleException(ex, NameOf(AnywhereHardwareInitialize_Click))
        End Try
    End Sub

    Private Sub ShowTutorialSideBar()

    End Sub

#Region "Setting Sidebars"
    ''' <summary>
    ''' The interval is applied and the timer enabled on every call. The Tick handler is removed and
    ''' re-added, so repeated setups leave exactly one subscription, and a handler removed by
    ''' SettingSidebar_MouseEnter is restored. The mouse handlers are attached last.
    ''' </summary>
    Private Sub SetupSettingSidebarHideTimer()
        Try
            If _HideSettingsSidebarTimer Is Nothing Then
                _HideSettingsSidebarTimer = New DispatcherTimer()
            End If

            _HideSettingsSidebarTimer.Interval = TimeSpan.FromMilliseconds(_SidebarAutoHideTime)
            _HideSettingsSidebarTimer.IsEnabled = True

            RemoveHandler _HideSettingsSidebarTimer.Tick, AddressOf HideSettingsSidebarTimer_Tick
            AddHandler _HideSettingsSidebarTimer.Tick, AddressOf HideSettingsSidebarTimer_Tick
            AddSettingSideBarMouseEventHandlers()
        Catch ex As Exception
            HandleException(ex, NameOf(SetupSettingSidebarHideTimer))
        End Try
    End Sub
    ''' <summary>
    ''' Cancelling hardware initialization closes the whole application through QuitApp instead of
    ''' returning to a previous screen.
    ''' </summary>
    Private Sub AnywhereCancelHardwareInitialize_Click(sender As Object, e As RoutedEventArgs)
        Try
            QuitApp()
        Catch ex As Exception
            HandleException(ex, NameOf(AnywhereCancelHardwareInitialize_Click))
        End Try
    End Sub
    ''' <summary>
    ''' The timer is stopped before the view is hidden, so each setup hides the sidebar at most
    ''' once.
    ''' </summary>
    Private Sub HideSettingsSidebarTimer_Tick(sender As Object, e As EventArgs)
        Try
            _HideSettingsSidebarTimer.Stop()
            _PresenterViewModelObj.ShowSettingsView = False
        Catch ex As Exception
            HandleException(ex, NameOf(HideSettingsSidebarTimer_Tick))
        End Try
    End Sub
    ''' <summary>
    ''' Stops a pending hide while the pointer is over the sidebar. It also detaches Tick, so only a
    ''' new call to SetupSettingSidebarHideTimer can hide the sidebar automatically again. If the
    ''' timer was never created or is already stopped, nothing happens.
    ''' </summary>
    Private Sub SettingSidebar_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs)
        Try
            If _HideSettingsSidebarTimer IsNot Nothing AndAlso _HideSettingsSidebarTimer.IsEnabled Then
                RemoveHandler _HideSettingsSidebarTimer.Tick, AddressOf HideSettingsSidebarTimer_Tick
                _HideSettingsSidebarTimer.Stop()
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(SettingSidebar_MouseEnter))
        End Try
    End Sub
    Private Sub SettingSidebar_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs)
    End Sub
    ''' <summary>
    ''' The remove-then-add pairs keep one subscription for each event, however often setup runs.
    ''' </summary>
    Private Sub AddSettingSideBarMouseEventHandlers()
        Try
            RemoveHandler Me.SettingSidebar.MouseEnter, AddressOf SettingSidebar_MouseEnter
            AddHandler Me.SettingSidebar.MouseEnter, AddressOf SettingSidebar_MouseEnter
            RemoveHandler Me.SettingSidebar.MouseLeave, AddressOf SettingSidebar_MouseLeave
            AddHandler Me.SettingSidebar.MouseLeave, AddressOf SettingSidebar_MouseLeave
        Catch ex As Exception
            HandleException(ex, NameOf(AddSettingSideBarMouseEventHandlers))
        End Try
    End Sub
    ''' <summary>
    ''' Removing a handler that was never attached has no effect, so this may be called without a
    ''' prior add.
    ''' </summary>
    Private Sub RemoveSettingSideBarMouseEventHandlers()
        Try
            RemoveHandler Me.SettingSidebar.MouseEnter, AddressOf SettingSidebar_MouseEnter
            RemoveHandler Me.SettingSidebar.MouseLeave, AddressOf SettingSidebar_MouseLeave
        Catch ex As Exception
            HandleException(ex, NameOf(RemoveSettingSideBarMouseEventHandlers))
        End Try
    End Sub
#End Region

#Region "show tutorial video"
    ''' <summary>
    ''' The popup is shown before the media source is set, so playback starts inside a visible
    ''' popup.
    ''' </summary>
    Private Sub TutorialBtn_Click(sender As Object, e As RoutedEventArgs)
        Try
            ShowLongOperationPopup("TutorialPopup")
            SetupTutorialMedia()
        Catch ex As Exception
            HandleException(ex, NameOf(TutorialBtn_Click))
        End Try
    End Sub
    ''' <summary>
    ''' The file name is appended directly to the folder path, so GetFolderPath must return a path
    ''' that ends with a directory separator.
    ''' </summary>
    Private Sub SetupTutorialMedia()
        Try
            Dim AppType As DorravoCloudVoteEnums.PollingAppType = AppStateModel.PollingAppType
            Dim mediaSource = CloudVotePathsLocator.PathsLocator.GetFolderPath(CloudVotePathsLocator.PathsLocator.LocationNames.Tutorial_Video) & "Lorneren.mp4"
            tutorialPlayer.MediaSource = mediaSource
            tutorialPlayer.Play()
        Catch ex As Exception
            HandleException(ex, NameOf(SetupTutorialMedia))
        End Try
    End Sub

    ''' <summary>
    ''' Closes the popup that TutorialBtn_Click opened.
    ''' </summary>
    Private Sub HideTutorialBtn_Click(sender As Object, e As RoutedEventArgs)
        Try
            HidePopup()
        Catch ex As Exception
            HandleException(ex, NameOf(HideTutorialBtn_Click))
        End Try
    End Sub
#End Region
#Region " End session gridView "
    ''' <summary>
    ''' Both the main control's session and the voting grid's session are discarded before QuitApp,
    ''' so neither is left open when the application exits.
    ''' </summary>
    Private Sub DiscardTownVoteSessionDataButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            MyElectionAppUserControl.DicardSession()
            VotingGrid.VotingGridElectionAppUserControl.DicardSession()
            QuitApp()
        Catch ex As Exception
            HandleException(ex, NameOf(DiscardTownVoteSessionDataButton_Click))
        End Try
    End Sub

    ''' <summary>
    ''' This handler has no Try block, so an exception in any step reaches the caller and the steps
    ''' after it do not run. The slideshow is ended without saving before the operator views are
    ''' hidden and the home screen is shown.
    ''' </summary>
    Private Sub EndDemoSessionButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        EndSlideShowWithoutSave()
        HideOperatorView()
        BeginHideOperatorPollingControlsStoryboard()
        HideLongOperationPopup()
        GoToHomeScreen()
    End Sub
#End Region
#Region " Base Reconnect "
    ''' <summary>
    ''' Set only after ReconnectHardware returns. The click handler resets it when the reconnect
    ''' throws.
    ''' </summary>
    Private ReconnectingBases As Boolean

    ''' <summary>
    ''' When ReconnectHardware throws, the flag is never set to True, so resetting it here also
    ''' clears a True left over from an earlier reconnect.
    ''' </summary>
    Private Sub ReconnectBases_Click(sender As Object, e As RoutedEventArgs)
        Try
            ReconnectBases()
        Catch ex As Exception
            ReconnectingBases = False
            HandleException(ex, NameOf(ReconnectBases_Click))
        End Try
    End Sub

    ''' <summary>
    ''' Passes the configured base type and the saved ethernet id and then the saved ip, in that
    ''' order, to the hardware manager. The popup is shown before the call, so it covers the whole
    ''' reconnect.
    ''' </summary>
    Public Sub ReconnectBases()
        ShowLongOperationPopup("InitializeHardware")
        HardwarePollingManagerObj.ReconnectHardware(CommonComponents.BaseTypeToDetect, CommonComponents.MyLockboxManager.GetString(LockboxKey_SaveEthernetId), CommonComponents.MyLockboxManager.GetString(LockboxKey_SaveEthernetIp))
        ReconnectingBases = True
    End Sub
    ''' <summary>
    ''' While BaseIndicatorSetter's initialization is still running (isStarting is True), this only
    ''' shows a toast and returns. Otherwise it re-subscribes eight hardware events, each through a
    ''' remove-then-add pair so none fires twice, and then reconnects.
    ''' </summary>
    Public Sub ReconnectBasesFromTownVotemain()
        If isStarting Then
            ShowToastMessage("Base Connectivity indicator is initializing", "Please Wait", 3000)
            Exit Sub
        End If
        RemoveHandler HardwarePollingManagerObj.HardwareInitializationComplete, AddressOf OnHardwareInitializationComplete
        AddHandler HardwarePollingManagerObj.HardwareInitializationComplete, AddressOf OnHardwareInitializationComplete

        RemoveHandler HardwarePollingManagerObj.MyVoteBaseConfigRecieved, AddressOf OnMyVoteBaseConfigRecieved
        AddHandler HardwarePollingManagerObj.MyVoteBaseConfigRecieved, AddressOf OnMyVoteBaseConfigRecieved


        RemoveHandler HardwarePollingManagerObj.KeypadResponseReceived, AddressOf OnKeypadResponseReceived
        AddHandler HardwarePollingManagerObj.KeypadResponseReceived, AddressOf OnKeypadResponseReceived

        RemoveHandler HardwarePollingManagerObj.OnBaseProperties, AddressOf OnBaseConnect_handler
        AddHandler HardwarePollingManagerObj.OnBaseProperties, AddressOf OnBaseConnect_handler

        RemoveHandler HardwarePollingManagerObj.OnBaseDisconnect, AddressOf OnBaseDisconnect
        AddHandler HardwarePollingManagerObj.OnBaseDisconnect, AddressOf OnBaseDisconnect

        RemoveHandler HardwarePollingManagerObj.AutoChannelChanged, AddressOf OnAutoChannelChanged
        AddHandler HardwarePollingManagerObj.AutoChannelChanged, AddressOf OnAutoChannelChanged

        RemoveHandler HardwarePollingManagerObj.InterferenceDetected, AddressOf OnInterferenceDetected
        AddHandler HardwarePollingManagerObj.InterferenceDetected, AddressOf OnInterferenceDetected

        RemoveHandler HardwarePollingManagerObj.OnKeyStatusEvent, AddressOf Hardware_KeyStatusHandler
        AddHandler HardwarePollingManagerObj.OnKeyStatusEvent, AddressOf Hardware_KeyStatusHandler

        ReconnectBases()
    End Sub
    ''' <summary>
    ''' isStarting is set first, so ReconnectBasesFromTownVotemain refuses to run during this
    ''' initialization. The four handlers are attached before InitializeHardware, so events raised
    ''' during initialization are not missed.
    ''' </summary>
    Public Sub BaseIndicatorSetter()
        isStarting = True
        RemoveHandler HardwarePollingManagerObj.HardwareInitializationComplete, AddressOf OnHardwareInitializationComplete
        AddHandler HardwarePollingManagerObj.HardwareInitializationComplete, AddressOf OnHardwareInitializationComplete
        RemoveHandler HardwarePollingManagerObj.OnBaseProperties, AddressOf OnBaseConnect_handler
        AddHandler HardwarePollingManagerObj.OnBaseProperties, AddressOf OnBaseConnect_handler
        RemoveHandler HardwarePollingManagerObj.OnBaseDisconnect, AddressOf OnBaseDisconnect
        AddHandler HardwarePollingManagerObj.OnBaseDisconnect, AddressOf OnBaseDisconnect
        RemoveHandler HardwarePollingManagerObj.MyVoteBaseConfigRecieved, AddressOf OnMyVoteBaseConfigRecieved
        AddHandler HardwarePollingManagerObj.MyVoteBaseConfigRecieved, AddressOf OnMyVoteBaseConfigRecieved
        Me.HardwarePollingManagerObj.InitializeHardware(False, CommonComponents.BaseTypeToDetect, CommonComponents.MyLockboxManager.GetString(LockboxKey_SaveEthernetId), CommonComponents.MyLockboxManager.GetString(LockboxKey_SaveEthernetIp))
    End Sub
    ''' <summary>
    ''' With connected bases, both indicators turn green and the main control also gets the base
    ''' count. For example, two connected bases give "green" with 2, and the long-operation popup
    ''' closes unless a session is being resumed. With no bases, both indicators turn red with a
    ''' count of 0, and the popup is left as it is.
    ''' </summary>
    Public Sub SetBaseIndicator()
        If _PresenterViewModelObj.ConnectedBases.Count > 0 Then
            Me.MyElectionMainAppUserControl.SetBaseIndicator("green", _PresenterViewModelObj.ConnectedBases.Count)
            If Me.OperatorPanelViewModel IsNot Nothing Then
                Me.OperatorPanelViewModel.PollingSummaryViewModel.setBaseIndicator("green")
            End If
            If ResumeSessionActionState = DorravoCloudVoteEnums.ResumeSessionActionState.Resuming Then
                Exit Sub
            End If
            HideLongOperationPopup()
        Else
            Me.MyElectionMainAppUserControl.SetBaseIndicator("red", 0)
            If Me.OperatorPanelViewModel IsNot Nothing Then
                Me.OperatorPanelViewModel.PollingSummaryViewModel.setBaseIndicator("red")
            End If
        End If
    End Sub
#End Region

#Region "Handle Keyboard Events From Key Down (Election App User Control)"
    ''' <summary>
    ''' Runs as a preview handler, so it sees keys before the focused child does. Any exception ends
    ''' the handler silently.
    ''' </summary>
    Private Sub Presenter_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        Try
            If IsControlKeyPressed() Then
                Dim SelectedQuestion As ElectionQuestion = MyElectionMainAppUserControl.QuestionViewModel.QuestionList.FirstOrDefault(Function(Q) Q.IsSelected)
                ' This Exit Sub leaves the whole handler, not just the Ctrl block. With Ctrl held
                ' and no selected question, a popup open, or polling in progress or passed, the
                ' Delete, Escape and Space handling below is skipped as well.
                If SelectedQuestion Is Nothing OrElse MyElectionMainAppUserControl.IsPopupShown OrElse IsPollingInProgressOrPassed() Then
                    Exit Sub
                End If
                Select Case e.Key
                    Case Key.T
                        'Topic list
                        MyElectionMainAppUserControl.OpenQuestionList()
                        MyElectionMainAppUserControl.HideLeftMenu()
                    Case Key.L
                        'Participant list
                        MyElectionMainAppUserControl.OpenParticipantList()
                        MyElectionMainAppUserControl.HideLeftMenu()
                    Case Key.R
                        'Reports list
                        ShowReportsView()
                    ' Ctrl+Space starts a poll only for a question that has not been polled yet; a
                    ' question that has already been polled is left alone.
                    Case Key.Space 'Poll
                        If SelectedQuestion Is Nothing OrElse SelectedQuestion.HasPolled Then
                            Exit Select
                        End If
                        MyElectionMainAppUserControl.QuestionViewModel.PollQuestionCommand_Handler(SelectedQuestion)
                    Case Key.E
                        'Edit topic
                        If SelectedQuestion Is Nothing Then
                            Exit Select
                        End If
                        MyElectionMainAppUserControl.QuestionViewModel.EditQuestion_Handler(SelectedQuestion)
                    Case Key.D
                        'duplicate topic
                        If SelectedQuestion Is Nothing Then
                            Exit Select
                        End If
                        MyElectionMainAppUserControl.QuestionViewModel.DuplicateQuestionCommand_Handler(SelectedQuestion)
                    Case Key.Down
                        'Move Down
                        If SelectedQuestion Is Nothing Then
                            Exit Select
                        End If
                        MyElectionMainAppUserControl.QuestionViewModel.ArrowDownQuestionCommand_Handler(SelectedQuestion)
                    Case Key.Up
                        'Move up
                        If SelectedQuestion Is Nothing Then
                            Exit Select
                        End If
                        MyElectionMainAppUserControl.QuestionViewModel.ArrowUpQuestionCommand_Handler(SelectedQuestion)
                End Select
            End If
            ' Delete needs no modifier, and it also runs after a Ctrl shortcut as long as the
            ' check above did not exit.
            If e.Key = Key.Delete AndAlso Not IsPollingInProgressOrPassed() AndAlso Not MyElectionMainAppUserControl.IsPopupShown Then
                MyElectionMainAppUserControl.QuestionViewModel.DeleteSelectedTopics()
            End If
            ' Both pending edits are cancelled before the view-specific Escape handling below, so
            ' one press does both.
            If e.Key = Key.Escape AndAlso Not MyElectionMainAppUserControl.IsPopupShown Then
                MyElectionMainAppUserControl.QuestionViewModel.CancelSaveQuestionRuleCommand_Handler()
                MyElectionMainAppUserControl.ElectionParticipantListViewModel.CancelSaveParticipantCommand_Handler()
            End If
            ' Without the projector view, Space during polling is passed to
            ' MyElectionAppUserControl and marked handled, so no other control acts on it.
            If IsProjectorViewEnabled = False Then
                If e.Key = Key.Space AndAlso IsPollingInProgress() Then
                    MyElectionAppUserControl.HandleKeyDown(e, "")
                    e.Handled = True
                ElseIf e.Key = Key.Escape Then
                    ' Outside polling and reviewing, Escape resolves in this order: previewing
                    ' closes the settings screen and stops; then topic preview; then an open
                    ' popup, which also hides the popups of both controls; otherwise the left menu
                    ' is toggled. During polling or reviewing, it only toggles the settings
                    ' screen.
                    If Not MyElectionAppUserControl.IsPolling AndAlso Not MyElectionAppUserControl.IsReviewing Then
                        If MyElectionAppUserControl.IsPreviewing Then
                            MyElectionAppUserControl.SettingsScreenToggle()
                            e.Handled = True
                            Exit Sub
                        End If
                        If MyElectionMainAppUserControl.IsPreviewingTopic Then
                            MyElectionAppUserControl.SettingsScreenToggle()
                        ElseIf MyElectionMainAppUserControl.IsPopupShown Then
                            MyElectionAppUserControl.SettingsScreenToggle()
                            MyElectionAppUserControl.HidePopups()
                            MyElectionMainAppUserControl.HidePopups()
                        Else
                            MyElectionMainAppUserControl.ToggleLeftSidMenu()
                        End If
                    Else
                        MyElectionAppUserControl.SettingsScreenToggle()
                    End If
                End If
            Else
                If e.Key = Key.Escape Then
                    If ElectionAppControlLibrary.QuestionViewModel.currentQuestion IsNot Nothing AndAlso ElectionAppControlLibrary.QuestionViewModel.currentQuestion.IsPreVote Then 'if serving pre-vote related question then Escape will be disabled
                        e.Handled = True
                        Exit Sub
                    End If
                    ' With the projector view, topic preview, then an open popup, then the left
                    ' menu decide what Escape does, and the settings toggle goes to the voting
                    ' grid's control.
                    If Not VotingGrid.VotingGridElectionAppUserControl.IsPolling AndAlso Not MyElectionAppUserControl.IsReviewing Then
                        If MyElectionMainAppUserControl.IsPreviewingTopic Then
                            VotingGrid.VotingGridElectionAppUserControl.SettingsScreenToggle()
                        ElseIf MyElectionMainAppUserControl.IsPopupShown Then
                            MyElectionMainAppUserControl.HidePopups()
                        Else
                            MyElectionMainAppUserControl.ToggleLeftSidMenu()
                        End If
                    Else
                        ' While polling or reviewing, Escape with a popup open returns to the
                        ' start screen before the popups are hidden.
                        If MyElectionMainAppUserControl.IsPopupShown Then
                            MyElectionAppUserControl.BtnGoToStartScreen_Click()
                            MyElectionMainAppUserControl.HidePopups()
                        Else
                            MyElectionMainAppUserControl.ToggleLeftSidMenu()
                        End If
                    End If
                Else
                    ' Keys other than Escape reach HandleElectionKeyDownEvents_Handler only when
                    ' the projector view is enabled.
                    HandleElectionKeyDownEvents_Handler(sender, e)
                End If
            End If
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub
    Public Sub ToggleSideBarEvent_Handler()
        MyElectionMainAppUserControl.ToggleLeftSidMenu()
    End Sub
    Public Sub ShowSideBarEvent_Handler(val As Boolean)
        MyElectionMainAppUserControl.ShowSideBar(val)
    End Sub

    ''' <summary>
    ''' A bitmask test, so this is also True when other modifiers are held. For example, with
    ''' Ctrl+Shift, Modifiers is Control Or Shift, the And gives Control, and the result is True.
    ''' </summary>
    Private Function IsControlKeyPressed() As Boolean
        Dim CtrlKeyCode = ModifierKeys.Control
        If (System.Windows.Input.Keyboard.Modifiers And CtrlKeyCode) = CtrlKeyCode Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Uses the same mask test as IsControlKeyPressed, so Shift combined with other modifiers also
    ''' counts.
    ''' </summary>
    Private Function IsShiftKeyPressedd() As Boolean
        Dim shiftKeyCode = ModifierKeys.Shift
        If (System.Windows.Input.Keyboard.Modifiers And shiftKeyCode) = shiftKeyCode Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Focus goes back to the window itself, taking it from whichever child held it.
    ''' </summary>
    Private Sub Presenter_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        'hack -this method catches  miss space key pressed event
        Me.Focus()
    End Sub
    ''' <summary>
    ''' A Nothing source gives a default-constructed GridSettings instead of throwing. Otherwise
    ''' each property is copied one by one, and the three colours are turned into strings with
    ''' ToString. A property added to either type keeps its default here until it is added to this
    ''' initializer.
    ''' </summary>
    Public Function ConvertGridSettings(ByVal source As VotingGridSideBarSettings) As PollHubProxyForWPF.Models.GridSettings
        If source Is Nothing Then
            Return New PollHubProxyForWPF.Models.GridSettings
        Else
            Dim result = New PollHubProxyForWPF.Models.GridSettings With {
                .ShowAvatar = source.ShowAvatar,
                .ShowKeypadID = source.ShowKeypadID,
                .ShowNames = source.ShowNames,
                .ShowTotal = source.ShowTotal,
                .GroupAnswers = source.GroupAnswers,
                .ShowSubTotal = source.ShowSubTotal,
                .TopicText = source.TopicText,
                .ShowVotes = source.ShowVotes,
                .ShowStatusBar = source.ShowStatusBar,
                .TruncateText = source.TruncateText,
                .ShowIndicator = source.ShowIndicator,
                .ListDirection = source.ListDirection,
                .FontColor = source.FontColor.ToString(),
                .BackColor = source.BackColor.ToString(),
                .IndicatorColor = source.IndicatorColor.ToString(),
                .IsCompactLayout = source.IsCompactLayout,
                .DontShowSidebarOnStart = source.DontShowSidebarOnStart,
                .DelayResults = source.DelayResults,
                .ResultsDisplay = source.ResultsDisplay,
                .Force100Percent = source.Force100Percent,
                .ShowHeader = source.ShowHeader,
                .ShowChart = source.ShowChart,
                .DelaySubtotal = source.DelaySubtotal,
                .NoOfDecimalPlaces = source.NoOfDecimalPlaces,
                .ShowColorBlind = source.ShowColorBlind,
                .HighlightWinner = source.HighlightWinner,
                .SortParticipants = source.SortParticipants,
                .CategoryFontSize = source.CategoryFontSize
                }
            Return result
        End If
    End Function

#End Region
End Class
End Namespace
