' A WPF window shows one of four panels at a time by switching visibility: the embedded voting
' control, the speaker queue, the pre-vote timer, or the holding screen. Keys pressed here are
' sorted by the key handler. Escape is swallowed, Space asks the host to stop polling, F11
' switches to and from borderless full screen, and the other listed keys go to the control's
' HandleKeyDown. The constructor wires the control's events so that finishing base detection
' reveals the grid and its popup requests become MainLayoutPopupType events for the host. A close
' request only hides the window unless ForceClose is set first.
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Windows.Threading
Imports ElectionAppControlLibrary.ElectionAppEnums

Public Class VotingGrid
    Inherits Window

    Private Event MyPreviewMouseWheelEvent(ByVal sender As Object, ByVal e As MouseWheelEventArgs)

    Public Event ShowVotingGridPopUp(ByVal popupType As MainLayoutPopupType)

    Public Event VotingGridScreenHidden()

    Public Event StopVotingVoting()

    Private WindowOnTop As Boolean = False

    Public EnabledKeys As New List(Of Key)

    Public ForceClose As Boolean = False

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        SetEnabledKeys()

        ' Removing before adding keeps each handler attached once; on a new instance the removal
        ' does nothing.
        RemoveHandler MyPreviewMouseWheelEvent, AddressOf VotingGridElectionAppUserControl.ThisElectionAppUserControl_PreviewMouseWheel
        AddHandler MyPreviewMouseWheelEvent, AddressOf VotingGridElectionAppUserControl.ThisElectionAppUserControl_PreviewMouseWheel

        RemoveHandler VotingGridElectionAppUserControl.BaseDetectionComplete, AddressOf HideHoldingScreen
        AddHandler VotingGridElectionAppUserControl.BaseDetectionComplete, AddressOf HideHoldingScreen

        RemoveHandler VotingGridElectionAppUserControl.ShowVotingGridPopUp, AddressOf ShowPopUp
        AddHandler VotingGridElectionAppUserControl.ShowVotingGridPopUp, AddressOf ShowPopUp

    End Sub

    Private Sub Presenter_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            e.Handled = True
            Return
        End If

        ' Space is not marked handled and is not in EnabledKeys, so after raising StopVotingVoting
        ' it gets no further handling here.
        If e.Key = Key.Space Then
            If VotingGridElectionAppUserControl.IsPolling Then
                RaiseEvent StopVotingVoting()
            End If
        End If

        ' F11 is also in EnabledKeys, but this branch runs first, so F11 never reaches
        ' HandleKeyDown.
        If e.Key = Key.F11 Then
            ToggleFullScreen()
            e.Handled = True
        ElseIf EnabledKeys.Contains(e.Key) Then
            VotingGridElectionAppUserControl.HandleKeyDown(e, "")
            e.Handled = True
        End If
    End Sub

    Private Sub ToggleFullScreen()
        ' The window style serves as the full-screen flag. SingleBorderWindow means windowed, and
        ' any other style is treated as full screen and restored.
        If Me.WindowStyle = Windows.WindowStyle.SingleBorderWindow Then
            Me.WindowStyle = Windows.WindowStyle.None
            Me.ResizeMode = Windows.ResizeMode.NoResize
            Me.WindowState = WindowState.Maximized
        Else
            Me.WindowStyle = Windows.WindowStyle.SingleBorderWindow
            Me.WindowState = WindowState.Normal
            Me.ResizeMode = Windows.ResizeMode.CanResize
        End If
    End Sub

    Public Sub InitializeSpeakerQueue(ByVal SpeakerQueueVM As ElectionAppControlLibrary.SpeakerQueueViewModel)
        ' The queue takes the whole screen; its buttons stay on the operator's screen.
        Me.VotingGridElectionAppUserControl.Visibility = Visibility.Collapsed
        Me.HoldingScreen.Visibility = Visibility.Collapsed
        Me.PreVoteProjector.Visibility = Visibility.Collapsed
        Me.VotingGridSpeakerQueue.DataContext = SpeakerQueueVM
        Me.VotingGridSpeakerQueue.HideButtonsForSpeakerQueue()
        Me.VotingGridSpeakerQueue.Visibility = Visibility.Visible
    End Sub

    Public Sub HideTimerScreen()
        Me.PreVoteProjector.Visibility = Visibility.Collapsed

        Me.HoldingScreen.Visibility = Visibility.Visible
    End Sub

    Public Sub ShowTimerScreen(ByVal CurrentPreVoteVM As PreVoteViewModel)
        Me.VotingGridElectionAppUserControl.Visibility = Visibility.Collapsed
        Me.VotingGridSpeakerQueue.Visibility = Visibility.Collapsed

        Me.HoldingScreen.Visibility = Visibility.Collapsed

        Me.PreVoteProjector.DataContext = CurrentPreVoteVM

        Me.PreVoteProjector.Visibility = Visibility.Visible

        ' ActualWidth and ActualHeight are zero until the window has been laid out, so the font
        ' fit depends on the window already being shown.
        Me.PreVoteProjector.UpdateFontSize(Me.ActualWidth, Me.ActualHeight)
    End Sub

    ''' <summary>
    ''' Passes the key straight on with the same empty argument as the local key path, so
    ''' operator-panel shortcuts act like keys pressed in this window.
    ''' </summary>
    Public Sub HandleCShortCutFromOperatorPanel(ByVal e As KeyEventArgs)
        VotingGridElectionAppUserControl.HandleKeyDown(e, "")
    End Sub

    Private Sub Presenter_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Both branches cancel the close. While polling, the host is asked to show
        ' ClosePollingFirst. Otherwise the window is hidden and VotingGridScreenHidden tells the
        ' host it can be shown again later.
        If Not ForceClose Then
            If VotingGridElectionAppUserControl.IsPolling Then
                e.Cancel = True

                RaiseEvent ShowVotingGridPopUp(MainLayoutPopupType.ClosePollingFirst)
            Else
                e.Cancel = True

                RaiseEvent VotingGridScreenHidden()

                Me.Hide()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only MediaSelectionScreen and PPTLibrary are forwarded, and every other popup type is
    ''' dropped.
    ''' </summary>
    Private Sub ShowPopUp(ByVal popupType As ElectionAppPopupType)
        If popupType = ElectionAppPopupType.MediaSelectionScreen Then
            RaiseEvent ShowVotingGridPopUp(MainLayoutPopupType.MediaPopUp)
        ElseIf popupType = ElectionAppPopupType.PPTLibrary Then
            RaiseEvent ShowVotingGridPopUp(MainLayoutPopupType.SelectExistingPPT)
        End If
    End Sub

    ''' <summary>
    ''' Runs when base detection completes and leaves PreVoteProjector as it is.
    ''' </summary>
    Public Sub HideHoldingScreen()
        Me.HoldingScreen.Visibility = Visibility.Collapsed
        Me.VotingGridSpeakerQueue.Visibility = Visibility.Collapsed

        Me.VotingGridElectionAppUserControl.Visibility = Visibility.Visible
    End Sub

    Public Sub ShowHoldingScreen()
        Me.HoldingScreen.Visibility = Visibility.Visible
        Me.VotingGridSpeakerQueue.Visibility = Visibility.Collapsed

        Me.VotingGridElectionAppUserControl.Visibility = Visibility.Collapsed
    End Sub

    Public Sub SetWindowOnTop(ByVal WindowOnTop As Boolean)
        Me.WindowOnTop = WindowOnTop

        If WindowOnTop Then
            Me.Topmost = True
        Else
            Me.Topmost = False
        End If
    End Sub

    ''' <summary>
    ''' Called once from the constructor. A second call would add duplicates, which Contains still
    ''' matches.
    ''' </summary>
    Private Sub SetEnabledKeys()
        EnabledKeys.Add(Key.F11)
        EnabledKeys.Add(Key.Right)
        EnabledKeys.Add(Key.Left)
        EnabledKeys.Add(Key.C)
    End Sub

End Class
