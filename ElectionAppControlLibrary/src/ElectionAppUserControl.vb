' Turns keyboard input, navigation buttons and hardware-detection callbacks into state changes and
' raised events for the election polling control. HandleKeyDown handles F4 and Space directly.
' Control-key combinations go first through KeyIsEnabled, which filters keys by grid type and by
' preview, review, polling or popup state, and then through HandleKeyDownEvent, which maps them to
' actions per UIMode. Left and Right arrows become synthetic mouse-wheel notches so paging reuses
' the wheel handler. Leaving the screen (exit, start screen, window close) depends on
' IsPollingReadyToClosed: the control either raises navigation events or shows the
' ClosePollingFirst popup. Hardware completion callbacks queue work on the dispatcher, and
' AutoDetectBase_Completed then reopens a resumed session or prepares preload or ad hoc polling.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Xml.Serialization
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels
Imports HardwarePollingManager
Imports LoggingLibrary
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports PollHubProxyForWPF
Imports PollModels
Imports PollServiceLibrary
Imports System.Windows.Threading
Imports CSVLibrary

Partial Public Class ElectionAppUserControl
    Inherits UserControl
    Implements INotifyPropertyChanged
#Region "Keyboard handling"

    ''' <summary>
    ''' source is the element name the caller passes in, or when empty the runtime type name of the
    ''' element the key event came from; Space from OperatorPanel or VotingGrid never toggles the
    ''' polling view here.
    ''' </summary>
    Public Sub HandleKeyDown(TargetKeyEventArgs As KeyEventArgs, Optional source As String = "")
        Try
            If TargetKeyEventArgs.Key = Key.F4 Then
                ChangeSessionRule()
            ElseIf TargetKeyEventArgs.Key = Key.Space Then
                If IsPreviewingSetting = False AndAlso IsProjectorScreen = False Then

                    If String.IsNullOrEmpty(source) Then
                        source = TargetKeyEventArgs.OriginalSource.GetType.Name
                    End If

                    If Not source.Equals("OperatorPanel") AndAlso Not source.Equals("VotingGrid") Then
                        TogglePollingView()
                    End If
                End If
            ElseIf IsControlKeyPressed() Then
                HandleKeyDownEvent(TargetKeyEventArgs.Key)
            End If

            ' The arrow check runs after the chain above, so Ctrl+Left or Ctrl+Right is dispatched
            ' and also scrolls. Right gives -120, one wheel notch toward the next page, and Left
            ' gives +120; the participant groups grid gets no rotation.
            Dim rotation = 0
            If TargetKeyEventArgs.Key = Key.Right Then
                If CurrentGridType <> ElectionAppEnums.VotingGridTypeEnum.ParticipantGroupsGrid Then
                    rotation = -120
                End If
            ElseIf TargetKeyEventArgs.Key = Key.Left Then
                If CurrentGridType <> ElectionAppEnums.VotingGridTypeEnum.ParticipantGroupsGrid Then
                    rotation = 120
                End If
            End If

            If rotation <> 0 Then
                ' A synthetic wheel event stamped with the current tick count goes straight to the
                ' wheel handler, so arrow paging and mouse-wheel paging share one code path.
                ThisElectionAppUserControl_PreviewMouseWheel(New Object(), New MouseWheelEventArgs(Mouse.PrimaryDevice, Environment.TickCount, rotation))
            End If
        Catch ex As Exception
            ' Errors go to HandleException with False, so no exception leaves the key handler.
            HandleException(ex, "HandleKeyDown()", False)
        End Try

    End Sub

    ''' <summary>
    ''' The bitwise And tests only the Control flag, so the result stays True when Shift or Alt is
    ''' held as well.
    ''' </summary>
    Private Function IsControlKeyPressed() As Boolean
        Return (Keyboard.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
    End Function

    Public Sub ChangeSessionRule()
        ' This cycles None to TwoByThreeMajority to SimpleMajority, and SimpleMajority back to
        ' TwoByThreeMajority. Custom and SessionRule have no branch and stay as they are.
        If CurrentTopicVotingRule.Rule = VotingRuleEnum.None OrElse CurrentTopicVotingRule.Rule = VotingRuleEnum.SimpleMajority Then
            CurrentTopicVotingRule.Rule = VotingRuleEnum.TwoByThreeMajority
        ElseIf CurrentTopicVotingRule.Rule = VotingRuleEnum.TwoByThreeMajority Then
            CurrentTopicVotingRule.Rule = VotingRuleEnum.SimpleMajority
        End If
    End Sub
    ''' <summary>
    ''' Switches between percentage and absolute while keeping raw or weighted.
    ''' UpdateResultsDisplaySettings treats indexes 0 and 2 as percentage, so "Raw Percentage" moves
    ''' to 1 and "Weighted Absolute" moves to 2. Any other ResultsTypeString leaves the index
    ''' unchanged.
    ''' </summary>
    Public Sub ToggleElectionPercentAbsolute()

        Select Case ResultsTypeString
            Case "Raw Percentage"
                ResultsDisplaySelectedIndex = 1
            Case "Raw Absolute"
                ResultsDisplaySelectedIndex = 0
            Case "Weighted Percentage"
                ResultsDisplaySelectedIndex = 3
            Case "Weighted Absolute"
                ResultsDisplaySelectedIndex = 2
        End Select
    End Sub

    ''' <summary>
    ''' Switches between raw and weighted while keeping percentage or absolute, by moving two index
    ''' places: 0↔2 and 1↔3. An unmatched string changes nothing.
    ''' </summary>
    Public Sub ToggleElectionRawWeight()

        Select Case ResultsTypeString
            Case "Raw Percentage"
                ResultsDisplaySelectedIndex = 2
            Case "Raw Absolute"
                ResultsDisplaySelectedIndex = 3
            Case "Weighted Percentage"
                ResultsDisplaySelectedIndex = 0
            Case "Weighted Absolute"
                ResultsDisplaySelectedIndex = 1

        End Select
    End Sub

    Public Sub SettingsScreenToggle()
        If ShowSidebar Then
            ShowSidebar = False
        Else
            ShowSidebar = True
        End If
    End Sub


    ''' <summary>
    ''' Escape on the projector screen takes the same start-screen path as the button, including the
    ''' ClosePollingFirst check.
    ''' </summary>
    Public Sub HandleEscKeyForProjector()
        BtnGoToStartScreen_Click()
    End Sub

    ''' <summary>
    ''' Returns the control to its idle state. The steps run in order, and an exception part-way
    ''' leaves the later steps undone.
    ''' </summary>
    Public Sub ResetElectionControl()
        Try
            IsPolling = False
            ClosePollingView.Visibility = Visibility.Collapsed
            VoteTitle = "Title"
            updatePollingStatusIndicator(False, False)
            TotalVoteCount = 0
            CurrentPage = 1
            If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantGroupsGrid Then
                ' Page status is reset to 0 only for the participant groups grid, even though
                ' CurrentPage is set to 1 for every grid.
                UpdatePageStatus(0)
            End If
            IsPreloadResultShown = False
            ' IsPolling was cleared above, so re-applying the current index refreshes the display
            ' flags without raising VotingRuleUpdateEvent.
            UpdateResultsDisplaySettings(ResultsDisplaySelectedIndex)
            _IsLastPollAdhoc = False
            ClearPollingDisplay()

        Catch ex As Exception
            HandleException(ex, "ResetElectionControl()", False)
        End Try
    End Sub
    ''' <summary>
    ''' index must be a valid position in ResultsDisplayOptions. For example, index 2 sets
    ''' IsPercentResult True and takes the third option's text.
    ''' </summary>
    Public Sub UpdateResultsDisplaySettings(index As Integer)
        IsPercentResult = (index = 0 OrElse index = 2)
        ResultsTypeString = ResultsDisplayOptions(index)
        If IsPolling = True Then
            ' Listeners only get the rule again while a poll is open, so live results can be
            ' recomputed for the new display type.
            RaiseEvent VotingRuleUpdateEvent(CurrentTopicVotingRule)
        End If


    End Sub
    ''' <summary>
    ''' The sidebar is closed first. Exit is only announced when polling can be closed; otherwise
    ''' the operator is told to close polling.
    ''' </summary>
    Private Sub BtnExit_Click(sender As Object, e As RoutedEventArgs)
        Try
            ShowSidebar = False

            If IsPollingReadyToClosed() Then
                RaiseEvent ExitAppInitiatedEvent()
            Else

                ShowPopup(ElectionAppEnums.ElectionAppPopupType.ClosePollingFirst)
            End If
        Catch ex As Exception
            HandleException(ex, "BtnExit_Click", True)
        End Try
    End Sub
    ''' <summary>
    ''' When polling can close, a preview is stopped and PreviewClosed,
    ''' GoToStartScreenInitiatedEvent and ElectionAppControlClosed are raised in that order. A
    ''' review only navigates, and any other state raises nothing. When polling can't close,
    ''' navigation still happens if no poll is open or the projector view is enabled.
    ''' </summary>
    Public Sub BtnGoToStartScreen_Click()
        Try
            NoGridPreviewIsReady = False
            GridSizeBtnShow = False
            ShowSidebar = False

            If IsPollingReadyToClosed() Then

                If IsPreviewing Then
                    ' Polling state is cleared before the events fire, so handlers see a stopped
                    ' preview.
                    SetPollingState(False, False, False)

                    RaiseEvent PreviewClosed()

                    RaiseEvent GoToStartScreenInitiatedEvent()

                    ResetVotingGridScreenStatus()

                    RaiseEvent ElectionAppControlClosed()

                ElseIf IsReviewing Then
                    RaiseEvent GoToStartScreenInitiatedEvent()
                End If

            Else

                If Not IsPolling Then
                    RaiseEvent GoToStartScreenInitiatedEvent()

                ElseIf IsProjectorViewEnabled Then
                    RaiseEvent GoToStartScreenInitiatedEvent()
                Else

                    ShowPopup(ElectionAppEnums.ElectionAppPopupType.ClosePollingFirst)

                End If
            End If
        Catch ex As Exception
            HandleException(ex, "BtnGoToStartScreen_Click", True)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the preview and review flags and makes the screenshot area visible again.
    ''' </summary>
    Public Sub ResetVotingGridScreenStatus()
        IsPreviewGridShown = False
        IsReviewing = False
        IsPreviewingSetting = False
        ElementDefiningScreenShotArea.Visibility = Visibility.Visible
    End Sub

#End Region

#Region "App Lifetime"
    ''' <summary>
    ''' UBound of the process array is its count minus one, so one running copy gives 0 and False,
    ''' and two copies give 1 and True. If the lookup fails, False is returned.
    ''' </summary>
    Private Function IsAppAlreadyRunning() As Boolean
        Dim appIsAlreadyRunning As Boolean = False
        Try
            If UBound(Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)) > 0 Then
                appIsAlreadyRunning = True
            End If
        Catch ex As Exception
            HandleException(ex, "IsAppAlreadyRunning()", True)

        End Try
        Return appIsAlreadyRunning
    End Function
    Private Sub InitializeApp()
        Try
            ' The collections are created before InitializeDataBindings sets DataContext, so
            ' bindings resolve against non-null lists.
            _MyAnswersList = New ObservableCollection(Of ElectionAnswer)
            _DisplayParticipants = New BindingList(Of GridParticipant)
            _MyParticipants = New BindingList(Of GridParticipant)
            _ParticipantGroupsDic = New ObservableCollection(Of ParticipantGroupModel)

            InitializeAppState()
            InitializeAppSurface()
        Catch ex As Exception
            HandleException(ex, "InitializeApp()", False)
        End Try
    End Sub
    Private Sub InitializeAppState()
        Try
            MasterTimer = New DispatcherTimer
            ' CInt rounds the interval to whole seconds, using banker's rounding, so 2.5 becomes a
            ' 2-second interval. No Tick handler is attached in this method.
            MasterTimer.Interval = New TimeSpan(0, 0, CInt(MasterTimerIntervalInSeconds))
            MasterTimer.Start()
        Catch ex As Exception
            HandleException(ex, "InitializeAppState()", False)
        End Try
    End Sub
    Private Sub InitializeAppSurface()
        InitializeDataBindings()
    End Sub
    Private Sub InitializeDataBindings()
        ThisElectionAppUserControl.DataContext = Me
    End Sub
    ''' <summary>
    ''' DefaultButton2 makes Cancel the default, so pressing Enter keeps the window open; choosing
    ''' Cancel sets e.Cancel.
    ''' </summary>
    Private Sub MyMainWindow_Closing(sender As Object, e As CancelEventArgs)
        If MsgBox("Close application (and save results)?",
                  MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2, Nothing) = MsgBoxResult.Cancel Then

            e.Cancel = True
        End If
    End Sub

#End Region

#Region "UI Event Handlers"

    Private Sub ElectionAppUserControl_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

    End Sub

    Private Function IsShiftKeyPressed() As Boolean
        ' Either Shift key counts.
        If (Keyboard.IsKeyDown(Key.LeftShift) Or Keyboard.IsKeyDown(Key.RightShift)) Then
            Return True
        Else
            Return False

        End If

    End Function
    Private Sub OnToggleWindowState()

    End Sub

    Private Sub OnTextBoxGotFocus(sender As Object, e As RoutedEventArgs)
        Dim targetTextBox = New TextBox
        ' The cast replaces the new TextBox from the line above, so the focused box's full text
        ' gets selected.
        targetTextBox = CType(sender, TextBox)
        targetTextBox.SelectAll()
    End Sub

    ''' <summary>
    ''' Decides whether a Control combination may be handled. With the preview grid shown,
    ''' participant grids allow every key except Space and D, and other grids allow only P, W, G and
    ''' C. Outside preview, non-participant grids allow Space, P, W, G and C. Participant grids
    ''' allow D, K, T, G, A, Space, P and W in review or preview, and the same plus C while polling.
    ''' Otherwise every key passes unless a popup is open, when only Escape passes.
    ''' </summary>
    Public Function KeyIsEnabled(targetKey As Key) As Boolean
        Dim controlKeyPressed As Boolean = True
        If IsPreviewGridShown Then
            ' controlKeyPressed is fixed at True, so this only tests whether a participant grid is
            ' in use.
            If (UseParticipantGrid OrElse UseParticipantAnswerGrid) = controlKeyPressed Then
                If (targetKey = Key.Space OrElse targetKey = Key.D) Then
                    Return False
                Else
                    Return True
                End If
            Else
                Select Case targetKey
                    Case Key.P, Key.W, Key.G, Key.C
                        Return True
                    Case Else
                        Return False
                End Select
            End If
        Else
            If Not (UseParticipantGrid OrElse UseParticipantAnswerGrid) Then
                Select Case targetKey
                    Case Key.Space, Key.P, Key.W, Key.G, Key.C
                        Return True
                    Case Else
                        Return False
                End Select
            Else
                If IsReviewing OrElse IsPreviewing Then
                    Select Case targetKey
                        Case Key.D, Key.K, Key.T, Key.G, Key.A, Key.Space, Key.P, Key.W
                            Return True
                        Case Else
                            Return False
                    End Select
                Else
                    If IsPolling Then
                        Select Case targetKey
                            Case Key.D, Key.K, Key.T, Key.G, Key.A, Key.Space, Key.P, Key.W, Key.C
                                Return True
                            Case Else
                                Return False
                        End Select
                    Else
                        If IsPopupShown Then
                            If targetKey <> Key.Escape Then
                                Return False
                            End If
                        End If

                    End If
                End If

            End If

        End If
        ' This is reached for the idle participant-grid case with no popup, or with Escape while a
        ' popup is open.
        Return True
    End Function

    ''' <summary>
    ''' key arrives as Object and is converted to Key for KeyIsEnabled. Admin mode handles only P
    ''' and W.
    ''' </summary>
    Public Sub HandleKeyDownEvent(key As Object)
        Try

            If Not KeyIsEnabled(key) Then
                Return
            End If

            Select Case UIMode
                Case UIModeEnumeration.AdminMode
                    Select Case key
                        Case key.P

                            TogglePercentResultsType()
                        Case key.W

                            ToggleWeightedResultsType()

                    End Select
                Case UIModeEnumeration.PollingMode
                    Select Case key
                        Case key.D
                            If IsShiftKeyPressed() Then
                                ToggleDemoMode()
                            End If

                        Case key.Add, key.OemPlus
                        Case key.Subtract, key.OemMinus
                        Case key.P
                            TogglePercentResultsType()
                        Case key.W
                            ToggleWeightedResultsType()
                        Case key.K
                            ToggleKeypadNumberDisplay()
                        Case key.Space
                            If IsPreviewingSetting = False AndAlso IsProjectorScreen = False Then
                                TogglePollingView()
                            End If
                        Case key.C
                            ' Clearing responses only happens offline and while the poll isn't
                            ' closed; DoNotConfirmResetPoll skips the confirmation popup.
                            If OnlineSession = False And PollingStatusText <> CLOSED_TXT Then
                                If DoNotConfirmResetPoll = True Then
                                    ResetCurrentPollingSession()
                                Else
                                    ShowPopup(ElectionAppEnums.ElectionAppPopupType.ClearResponses)
                                End If

                            End If
                        ' PageDown, Enter and PageUp all return to the topic list.
                        Case key.PageDown, key.Enter, key.PageUp
                            MoveBackToTopicList()
                        Case key.T
                            ShowSubtotal = Not ShowSubtotal
                        Case key.G
                            ShowParticipantResponse = Not ShowParticipantResponse
                        Case key.A
                            If IsNameExist Then
                                ShowNames = Not ShowNames
                            End If
                        ' Y and N only confirm or cancel while the clear-responses popup is
                        ' visible.
                        Case key.Y
                            If ClearResponsesPopup.Visibility = Visibility.Visible Then
                                ConfirmResetPollingSession_Click()
                            End If
                        Case key.N
                            If ClearResponsesPopup.Visibility = Visibility.Visible Then
                                CancelPopup_click()
                            End If
                    End Select
            End Select
        Catch ex As Exception
            HandleException(ex, "HandleKeyDownEvent()", False)
        End Try

    End Sub
    ''' <summary>
    ''' Responses for the active slide are cleared through the multi-vote manager when multi-vote
    ''' settings exist and are enabled, and through the single-vote manager otherwise. After that,
    ''' hardware responses are cleared and both displays are reset.
    ''' </summary>
    Public Sub ResetCurrentPollingSession()
        If CurrentMultiVoteSettings IsNot Nothing AndAlso CurrentMultiVoteSettings.IsEnabled Then
            MyMultiVoteDataManager.ClearResponses(_ActivePollSlideOrdinal)
        Else
            MySingleVoteDataManager.ClearResponses(_ActivePollSlideOrdinal)
        End If
        MyHardwarePollingManager.ClearAllResponses()
        ClearPollingDisplay()
        ClearAnswerGridPollingDisplay()
    End Sub

    ''' <summary>
    ''' Resets every answer's counters to VOTE_INIT_VALUE and reports the new totals through
    ''' VotesCountUpdated.
    ''' </summary>
    Private Sub ClearAnswerGridPollingDisplay()
        For Each item As ElectionAnswer In MyAnswersList
            item.DisplayVotes = VOTE_INIT_VALUE
            item.AbsoluteVotes = VOTE_INIT_VALUE
            item.WeightedVotes = VOTE_INIT_VALUE
            item.AbsolutePercentVotes = VOTE_INIT_VALUE
            item.WeightedPercentVotes = VOTE_INIT_VALUE
        Next
        TotalVoteCount = VOTE_INIT_VALUE
        RaiseEvent VotesCountUpdated(TotalVoteCount, YesResultsCount, NoResultsCount, AbstainResultsCount)
    End Sub
    ''' <summary>
    ''' With a popup open, the close button only dismisses popups; otherwise it leaves the screen
    ''' like the start-screen button.
    ''' </summary>
    Public Sub OnWindowsCloseButton_Click()
        If IsPopupShown = True Then

            HidePopups()

        Else

            BtnGoToStartScreen_Click()
        End If
    End Sub


    ''' <summary>
    ''' Only acts while hardware is initializing. A reconnect suppresses the switch to polling mode,
    ''' and the flag is cleared either way, so each reconnect skips exactly one completion.
    ''' </summary>
    Private Sub OnHardwareInitializationComplete(EnabledBaseSerialNumbers As List(Of String), DetectedBaseSerialNumbers As List(Of String))
        Try

            If IsInitializingHardware = True Then
                If _ReconnectingBases = False Then
                    UIMode = UIModeEnumeration.PollingMode

                    ' BeginInvoke queues the UI update on the control's dispatcher and returns
                    ' without waiting.
                    Me.Dispatcher.BeginInvoke(New ThreadStart(AddressOf UpdateHardwareDataBoundToUI), DispatcherPriority.Normal)
                End If
                _ReconnectingBases = False
            End If
        Catch ex As Exception
            HandleException(ex, "OnHardwareInitializationComplete()", False)
        End Try

    End Sub
    ''' <summary>
    ''' Unlike the handler above, this one doesn't check IsInitializingHardware. The base count is
    ''' rounded by CInt, so 2.5 becomes 2.
    ''' </summary>
    Public Sub OnHardwareInitializationCompleteTask(BaseCount As Double)
        Try
            ConnectedBasesCount = CInt(BaseCount)
            If _ReconnectingBases = False Then
                UIMode = UIModeEnumeration.PollingMode
                Me.Dispatcher.BeginInvoke(New ThreadStart(AddressOf UpdateHardwareDataBoundToUI), DispatcherPriority.Normal)
            End If
            _ReconnectingBases = False
        Catch ex As Exception
            HandleException(ex, "OnHardwareInitializationComplete()", False)
        End Try

    End Sub
    Private Sub UpdateHardwareDataBoundToUI()
        Try
            ConfirmBaseHasBeenDetected()
        Catch ex As Exception
            HandleException(ex, "UpdateHardwareDataBoundToUI()", False)
        End Try

    End Sub
    Private Sub ConfirmBaseHasBeenDetected()
        Try
            ' IsInitializingHardware is cleared only after detection handling returns, so further
            ' completions are ignored from then on.
            AutoDetectBase_Completed()
            IsInitializingHardware = False

        Catch ex As Exception
            HandleException(ex, "ConfirmBaseHasBeenDetected()", True)
        End Try
    End Sub
    Public Sub BaseAlreadyAttached()
        Try
            AutoDetectBase_Completed()
        Catch ex As Exception
            HandleException(ex, "BaseAlreadyAttached()", False)
        End Try
    End Sub
    ''' <summary>
    ''' Has no As clause, so it returns a boxed Boolean: True once a hardware polling manager
    ''' exists.
    ''' </summary>
    Public Function GetHardwareStatus()
        If MyHardwarePollingManager Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Handles base detection. A hybrid resume reopens polling on the active slide, and any other
    ''' resume that is offline or hybrid reopens it with -1. A fresh preload shows the open-polling
    ''' view, or on a projector raises the event with False. A fresh ad hoc poll enters polling
    ''' mode, and on a projector raises the event with True.
    ''' </summary>
    Private Sub AutoDetectBase_Completed()
        Try
            RaiseEvent BaseDetectionComplete()
            If OnlineSession = False AndAlso MyHardwarePollingManager.DemoMode = True Then
                ToggleDemoMode()
            End If
            If ResumeSession = True Then
                If IsHybrid And ResumeSession Then
                    OnOpenPolling(_ActivePollSlideOrdinal)
                ElseIf OnlineSession = False OrElse IsHybrid Then
                    OnOpenPolling(-1)
                End If

            Else

                If _PollType.Equals(PollingType.Preload) Then

                    ' A resumed hybrid session skips the preload view because it reconnects bases
                    ' at the end of this method.
                    If Not isHybridResumed Then
                        If IsProjectorScreen = False Then
                            ShowOpenPollingViewOnResume_Preload()
                        Else
                            RaiseEvent ProjectorScreenBaseDetectionComplete(False)
                        End If
                    End If


                    InstructionMessage = "Press Spacebar to close the poll"
                ElseIf _PollType.Equals(PollingType.Adhoc) Then
                    UIMode = UIModeEnumeration.PollingMode
                    If IsProjectorScreen Then
                        RaiseEvent ProjectorScreenBaseDetectionComplete(True)
                    End If
                    InstructionMessage = "Press Spacebar to open or close the poll"
                End If
            End If
            ' These cleanup steps run after every branch above.
            SplashScreenGrid.Visibility = Visibility.Collapsed


            ResetParticipantGridPageSettings()
            GrdInstructionMessage.Visibility = Visibility.Visible
            ClearPolledResults()

            If isHybridResumed Then

                ' Reconnecting comes last, after the grid and results have been reset.
                ReconnectBases_Click()
            End If
        Catch ex As Exception
            HandleException(ex, "AutoDetectBase_Completed()", False)
        End Try


    End Sub


#End Region


End Class
