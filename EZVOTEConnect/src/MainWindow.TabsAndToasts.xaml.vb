' Code-behind for the main window's poll tabs, home-screen shortcut buttons, login label, toast
' notifications and the first step after the window renders. Tab buttons swap which poll list and
' action buttons are visible. Action buttons then open a confirmation or long-operation popup,
' usually only when the relevant list has a selection. Toasts work as a chain: a show call sets
' view-model flags and starts the show storyboard, then arms the shared timer. Its tick starts the
' hide storyboards, whose Completed handlers clear the flags. Exceptions are passed to
' HandleException, which logs them and never rethrows.
Imports LockboxManager
Imports Dorravo.CloudVote.SubscriptionModels
Imports Dorravo.CloudVoteModels
Imports CloudVotePollDataStore
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Windows.Threading
Imports System.Runtime.CompilerServices
Imports Dorravo.CloudVoteEnums
Imports System.Windows
Imports System.Windows.Controls
Imports ElectionLibrary
Imports System.Windows.Input
Imports ElectionAppControlLibrary
Imports Dorravo.CloudVoteModels.PollDisplayItems
Imports System.Windows.Media.Animation
Imports CloudVoteAPIViewModels
Imports Dorravo.CloudVoteAPIs
Imports System.Security
Imports System.Windows.Documents
Imports System.Reflection
Imports LoggingLibrary
Imports Prism
Imports Dorravo.CloudVoteModels.Enums
Imports System.Windows.Controls.Primitives
Imports Dorravo.CloudVoteModels.Utilities

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Shared by both kinds of toast. ShowToastMessage expects it to exist already, while
    ''' ShowToastMessageWithHyperlink creates it when it is Nothing.
    ''' </summary>
    Private _HideToastTimer As DispatcherTimer
    ''' <summary>
    ''' When True, the web-link handlers skip the IsConnectedToInternet check and open the link at
    ''' once.
    ''' </summary>
    Private _AdhocIsConnectedToInternet As Boolean
    ''' <summary>
    ''' Holds the data-file relocation task started in MainWindow_ContentRendered; InitializeApp is
    ''' chained onto it as a continuation.
    ''' </summary>
    Private _PerformSubscriptionSpecificTask As Task
    Private _BackwardCompatibiltyMngrObj As BackwardCompatibiltyManager
    ''' <summary>
    ''' Set by the two reports shortcut buttons just before OnReportsTabSelected runs: True for the
    ''' upload view, False for the local reports view.
    ''' </summary>
    Private _HideSyncedPolledSessions As Boolean
    ''' <summary>
    ''' Both reports shortcut buttons set this to False before selecting the reports tab.
    ''' </summary>
    Private _HideUnprocessedSessions As Boolean
    ''' <summary>
    ''' Opened by btnUploadNew_Click, but only when the app is known or found to be online.
    ''' </summary>
    Private _CloudVoteAccountLoginURL As String


#Region "POLL NAVIGATION AND MANIPULATION METHODS"

    ''' <summary>
    ''' In step-by-step view the sync confirmation needs at least one selected poll, and nothing
    ''' happens otherwise. In the full view it is shown even with no selection.
    ''' </summary>
    Private Sub ShowSyncPollsConfirmationPopup()
        Try
            If _MainWindowViewModelObj.ShowStepByStepView = True Then
                If PollsListViewerControl.SelectedItems IsNot Nothing AndAlso PollsListViewerControl.SelectedItems.Count > 0 Then
                    SetConfirmationPopup(DorravoCloudVoteEnums.ConfirmAction.SyncPolls)
                End If
            Else
                SetConfirmationPopup(DorravoCloudVoteEnums.ConfirmAction.SyncPolls)
            End If
        Catch ex As Exception
            HandleException("MainWindow.ShowSyncPollsConfirmationPopup", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Archiving reads the active polls list; with a null or empty selection no popup appears.
    ''' </summary>
    Private Sub ShowArchivePollsConfirmationPopup()
        Try
            If (PollsListViewerControl.SelectedItems IsNot Nothing AndAlso PollsListViewerControl.SelectedItems.Count > 0) Then
                SetConfirmationPopup(DorravoCloudVoteEnums.ConfirmAction.ArchivePolls)
            End If
        Catch ex As Exception
            HandleException("MainWindow.ShowArchivePollsConfirmationPopup", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Restoring templates starts from the long-operation popup rather than going straight to the
    ''' confirmation.
    ''' </summary>
    Private Sub btnRestoreTemplates_Click(sender As Object, e As RoutedEventArgs) Handles btnRestoreTemplates.Click
        Try
            ShowLongOperationPopup(DorravoCloudVoteEnums.LongOperationType.RestoreTemplates)
        Catch ex As Exception
            HandleException("MainWindow.btnRestoreTemplates_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The confirmation is only raised when archived templates are selected; an empty selection is
    ''' silently ignored.
    ''' </summary>
    Private Sub ShowRestoreTemplatesConfirmationPopup()
        Try
            If (ArchivedTemplateListViewerControl.SelectedItems IsNot Nothing AndAlso ArchivedTemplateListViewerControl.SelectedItems.Count > 0) Then
                SetConfirmationPopup(DorravoCloudVoteEnums.ConfirmAction.RestoreTemplates)
            End If
        Catch ex As Exception
            HandleException("MainWindow.ShowRestoreConfirmationPopup", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Restore needs at least one selected archived poll; otherwise the call does nothing.
    ''' </summary>
    Private Sub ShowRestorePollsConfirmationPopup()
        Try
            If (ArchivedPollsListViewerControl.SelectedItems IsNot Nothing AndAlso ArchivedPollsListViewerControl.SelectedItems.Count > 0) Then
                SetConfirmationPopup(DorravoCloudVoteEnums.ConfirmAction.RestorePolls)
            End If
        Catch ex As Exception
            HandleException("MainWindow.ShowRestorePollsConfirmationPopup", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Any open popup is closed first so it does not sit under the long-operation popup.
    ''' </summary>
    Private Sub btnArchivePoll_Click(sender As Object, e As RoutedEventArgs) Handles btnArchivePolls.Click
        Try
            HidePopup()
            ShowLongOperationPopup(DorravoCloudVoteEnums.LongOperationType.ArchivePolls)
        Catch ex As Exception
            HandleException("MainWindow.btnArchivePoll_Click", ex)
        End Try
    End Sub

    Private Sub btnRestorePoll_Click(sender As Object, e As RoutedEventArgs) Handles btnRestorePolls.Click
        Try
            HidePopup()
            ShowLongOperationPopup(DorravoCloudVoteEnums.LongOperationType.RestorePolls)
        Catch ex As Exception
            HandleException("MainWindow.btnRestorePoll_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each of the three tab handlers gives its own button the selected style and resets the other
    ''' two. It shows only its own list and the action buttons for that tab. Selections in the
    ''' hidden lists are cleared so they do not carry over into the selection checks made by the
    ''' confirmation popups.
    ''' </summary>
    Private Sub btnActivePolls_Click(sender As Object, e As RoutedEventArgs) Handles btnActivePolls.Click
        Try
            HidePopup()
            Me.btnActivePolls.Style = CType(Me.Resources("SelectedTabItemButtonStyle"), Style)
            Me.btnArchivedPolls.Style = CType(Me.Resources("TabItemButtonStyle"), Style)
            Me.btnDeletedPolls.Style = CType(Me.Resources("TabItemButtonStyle"), Style)
            Me.PollsListViewerControl.Visibility = Visibility.Visible
            Me.ArchivedPollsListViewerControl.Visibility = Visibility.Collapsed
            ArchivedPollsListViewerControl.UnselectAll()
            Me.DeletedPollsListViewerControl.Visibility = Visibility.Collapsed
            DeletedPollsListViewerControl.UnselectAll()
            Me.btnRestorePolls.Visibility = Visibility.Collapsed
            Me.btnDeletePolls.Visibility = Visibility.Collapsed
            Me.btnRestoreDeletedPolls.Visibility = Visibility.Collapsed
            Me.btnArchivePolls.Visibility = Visibility.Visible
            Me.PollReportsButton.Visibility = Visibility.Visible
            Me.SyncPollsButton.Visibility = Visibility.Visible
        Catch ex As Exception
            HandleException("MainWindow.btnActivePolls_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The archived tab offers Restore, and offers Delete only outside step-by-step view. Archive,
    ''' reports and sync are hidden here.
    ''' </summary>
    Private Sub btnArchivedPolls_Click(sender As Object, e As RoutedEventArgs) Handles btnArchivedPolls.Click
        Try
            HidePopup()
            Me.btnActivePolls.Style = CType(Me.Resources("TabItemButtonStyle"), Style)
            Me.btnArchivedPolls.Style = CType(Me.Resources("SelectedTabItemButtonStyle"), Style)
            Me.btnDeletedPolls.Style = CType(Me.Resources("TabItemButtonStyle"), Style)
            Me.ArchivedPollsListViewerControl.Visibility = Visibility.Visible
            PollsListViewerControl.UnselectAll()
            Me.PollsListViewerControl.Visibility = Visibility.Collapsed
            DeletedPollsListViewerControl.UnselectAll()
            Me.DeletedPollsListViewerControl.Visibility = Visibility.Collapsed
            Me.btnRestorePolls.Visibility = Visibility.Visible
            Me.btnArchivePolls.Visibility = Visibility.Collapsed
            Me.PollReportsButton.Visibility = Visibility.Collapsed
            Me.SyncPollsButton.Visibility = Visibility.Collapsed
            Me.btnRestoreDeletedPolls.Visibility = Visibility.Collapsed
            ' In step-by-step view the Delete button stays in whatever state it already had, which
            ' the other two tabs leave Collapsed.
            If _MainWindowViewModelObj.ShowStepByStepView = False Then
                Me.btnDeletePolls.Visibility = Visibility.Visible
            End If
        Catch ex As Exception
            HandleException("MainWindow.btnArchivedPolls_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The deleted tab shows only its own list and the Restore Deleted button. Unlike the other
    ''' tabs it does not clear any list's selection.
    ''' </summary>
    Private Sub btnDeletedPolls_Click(sender As Object, e As RoutedEventArgs) Handles btnDeletedPolls.Click
        Try
            HidePopup()
            Me.btnActivePolls.Style = CType(Me.Resources("TabItemButtonStyle"), Style)
            Me.btnArchivedPolls.Style = CType(Me.Resources("TabItemButtonStyle"), Style)
            Me.btnDeletedPolls.Style = CType(Me.Resources("SelectedTabItemButtonStyle"), Style)
            Me.ArchivedPollsListViewerControl.Visibility = Visibility.Collapsed
            Me.PollsListViewerControl.Visibility = Visibility.Collapsed
            Me.DeletedPollsListViewerControl.Visibility = Visibility.Visible
            Me.btnRestorePolls.Visibility = Visibility.Collapsed
            Me.btnDeletePolls.Visibility = Visibility.Collapsed
            Me.btnArchivePolls.Visibility = Visibility.Collapsed
            Me.PollReportsButton.Visibility = Visibility.Collapsed
            Me.SyncPollsButton.Visibility = Visibility.Collapsed
            Me.btnRestoreDeletedPolls.Visibility = Visibility.Visible
        Catch ex As Exception
            HandleException("MainWindow.DoRestoreDeletedPolls", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Both this handler and btnHideProcessPolls_Click close the long-operation popup and refresh
    ''' the poll list. DisplayPollSessionsAsync is started but not awaited, so the handler returns
    ''' before the refresh finishes.
    ''' </summary>
    Private Sub btnStopSyncingPolls_Click(sender As Object, e As RoutedEventArgs) Handles btnStopSyncingPolls.Click
        Try
            HideLongOperationPopup()
            DisplayPollSessionsAsync()
        Catch ex As Exception
            HandleException("MainWindow.btnStopSyncingPolls_Click", ex)
        End Try
    End Sub

    Private Sub btnHideProcessPolls_Click(sender As Object, e As RoutedEventArgs) Handles btnHideProcessPolls.Click
        Try
            HideLongOperationPopup()
            DisplayPollSessionsAsync()
        Catch ex As Exception
            HandleException("MainWindow.btnHideProcessPolls_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The button's Content text is used as the target for Process.Start, so the visible caption
    ''' must be the link itself. Marking the event handled stops the click from bubbling to parent
    ''' elements.
    ''' </summary>
    Private Sub HyperLinkButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            Process.Start(New ProcessStartInfo(CStr(CType(sender, Button).Content)))
            e.Handled = True
        Catch ex As Exception
            HandleException("MainWindow.HyperLinkButton_Click", ex)
        End Try
    End Sub

#End Region

#Region "Secondary Tabs Button Handlers"

    ''' <summary>
    ''' The brand logo and the Go To Home button are kept as an either/or pair: sub-screens show the
    ''' button, the home screen shows the logo.
    ''' </summary>
    Private Sub ShowGoToHomeButton()
        Try
            _MainWindowViewModelObj.ShowBrandLogo = False
            _MainWindowViewModelObj.ShowGoToHomeBtn = True
        Catch ex As Exception
            HandleException(MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Sub

    Private Sub HideGoToHomeButton()
        Try
            _MainWindowViewModelObj.ShowBrandLogo = True
            _MainWindowViewModelObj.ShowGoToHomeBtn = False
        Catch ex As Exception
            HandleException(MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The header text is set before the templates tab is selected, so the tab opens with the
    ''' download heading already in place.
    ''' </summary>
    Private Sub btnDownloadTrainingContent_Click(sender As Object, e As RoutedEventArgs) Handles btnDownloadTrainingContent.Click
        Try
            _MainWindowViewModelObj.MainHeaderWithoutTabText = _MainWindowViewModelObj.DownloadTemplatesHeading
            ShowGoToHomeButton()
            OnTemplateTabSelected()
        Catch ex As Exception
            HandleException(MethodBase.GetCurrentMethod().Name, ex)
        End Try

    End Sub
    ''' <summary>
    ''' Both keypad and slideshow buttons launch the same app; only the semicolon-separated argument
    ''' string picks the mode it opens in.
    ''' </summary>
    Private Sub btnAssignKeypads_Click(sender As Object, e As RoutedEventArgs) Handles btnAssignKeypads.Click
        Try
            HideGoToHomeButton()
            LaunchApp("SlideDeckPolling", "POLLINGAPPTYPE=SLIDESHOW;ASSIGNKEYPADS=TRUE")
        Catch ex As Exception
            HandleException(MethodBase.GetCurrentMethod().Name, ex)
        End Try

    End Sub
    Private Sub btnPresentLinkEmployees_Click(sender As Object, e As RoutedEventArgs) Handles btnPresentLinkEmployees.Click
        Try
            HideGoToHomeButton()
            LaunchApp("SlideDeckPolling", "POLLINGAPPTYPE=SLIDESHOW;SETUPSLIDESHOWVIEW=TRUE")
        Catch ex As Exception
            HandleException(MethodBase.GetCurrentMethod().Name, ex)
        End Try

    End Sub
    ''' <summary>
    ''' Upload mode shows Sync and Archive and hides Reports. These settings are made before
    ''' OnReportsTabSelected so the tab opens in this layout.
    ''' </summary>
    Private Sub btnUploadResults_Click(sender As Object, e As RoutedEventArgs) Handles btnUploadResults.Click
        Try
            _HideSyncedPolledSessions = True
            _HideUnprocessedSessions = False
            _MainWindowViewModelObj.ReportsTabSubtitleText = _MainWindowViewModelObj.UploadPollUISubTitle
            SyncPollsButton.Visibility = Visibility.Visible
            PollReportsButton.Visibility = Visibility.Collapsed
            _MainWindowViewModelObj.ShowArchivePollsBtn = True
            _MainWindowViewModelObj.MainHeaderWithoutTabText = _MainWindowViewModelObj.UploadPollsUIHeading
            ShowGoToHomeButton()
            OnReportsTabSelected()
        Catch ex As Exception
            HandleException(MethodBase.GetCurrentMethod().Name, ex)
        End Try

    End Sub
    ''' <summary>
    ''' Step-by-step view switches to the reporting layout: Reports visible, Sync and Archive
    ''' hidden, report heading. In the full view only the heading changes, and the button states
    ''' from the last selection are kept.
    ''' </summary>
    Private Sub btnViewLocalReports_Click(sender As Object, e As RoutedEventArgs) Handles btnViewLocalReports.Click
        Try
            _HideSyncedPolledSessions = False
            _HideUnprocessedSessions = False
            If _MainWindowViewModelObj.ShowStepByStepView = True Then
                _MainWindowViewModelObj.ReportsTabSubtitleText = _MainWindowViewModelObj.ReportPollsUISubtitle
                SyncPollsButton.Visibility = Visibility.Collapsed
                PollReportsButton.Visibility = Visibility.Visible
                _MainWindowViewModelObj.ShowArchivePollsBtn = False
                _MainWindowViewModelObj.MainHeaderWithoutTabText = _MainWindowViewModelObj.ReportPollsUIHeading
            Else
                _MainWindowViewModelObj.MainHeaderWithoutTabText = _MainWindowViewModelObj.UploadPollsUIHeading
            End If
            ShowGoToHomeButton()
            OnReportsTabSelected()
        Catch ex As Exception
            HandleException(MethodBase.GetCurrentMethod().Name, ex)
        End Try

    End Sub
    Private Sub btnCreateContentPowerPoint_Click(sender As Object, e As RoutedEventArgs) Handles btnCreateContentPowerPoint.Click
        Try
            LaunchApp("PowerPointPolling", "")
        Catch ex As Exception
            HandleException(MethodBase.GetCurrentMethod().Name, ex)
        End Try

    End Sub
    Private Sub btnUploadNew_Click(sender As Object, e As RoutedEventArgs) Handles btnUploadNew.Click
        Try
            ' OrElse skips the online check when the flag is already True. Otherwise .Result
            ' blocks the UI thread until IsConnectedToInternet completes, and the URL is opened
            ' only when it returns True.
            If _AdhocIsConnectedToInternet = True OrElse IsConnectedToInternet().Result Then
                LaunchWebURL(_CloudVoteAccountLoginURL)
            End If

        Catch ex As Exception
            HandleException(MethodBase.GetCurrentMethod().Name, ex)
        End Try

    End Sub
    ''' <summary>
    ''' The feature lists only name what the plan holds (VotePlusFeatures); a line has nothing to
    ''' launch, so a picked line is let go at once and none stays marked.
    ''' </summary>
    Private Sub FeatureSelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' Setting SelectedIndex to -1 raises SelectionChanged again. The >= 0 guard makes that
        ' second call do nothing, so the handler does not loop.
        Try
            Dim featureList As ListView = TryCast(sender, ListView)
            If featureList IsNot Nothing AndAlso featureList.SelectedIndex >= 0 Then featureList.SelectedIndex = -1
        Catch ex As Exception
            HandleException(MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The URL comes from the TextBlock's Tag. This handler has no Try block, so a failure here
    ''' reaches the caller instead of HandleException.
    ''' </summary>
    Private Sub AuthAppDownloadLinkHandler(sender As TextBlock, e As MouseButtonEventArgs)
        If _AdhocIsConnectedToInternet = True OrElse IsConnectedToInternet().Result Then
            LaunchWebURL(CStr(sender.Tag))
        End If
    End Sub

#End Region

#Region "ADMIN REALATED EVENTS"

    Private Sub MainWindow_Closed(sender As Object, e As EventArgs)
        Try
            ' CommonComponents.DeleteTempPl runs once, when the window closes; any error is only
            ' logged.
            CommonComponents.DeleteTempPl()
        Catch ex As Exception
            HandleException(MethodBase.GetCurrentMethod().Name, ex)
        End Try

    End Sub

    Private Sub ImgBrandLogo_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Try
            ' Only a left-button double-click opens the ArchiveAdmin operation; single clicks and
            ' other buttons are ignored.
            If e.ChangedButton = MouseButton.Left AndAlso e.ClickCount = 2 Then
                ShowLongOperationPopup(DorravoCloudVoteEnums.LongOperationType.ArchiveAdmin)
            End If
        Catch ex As Exception
            HandleException(MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' While hovered, the label shows an action word instead of the key. A Demo key shows Login and
    ''' writes Demo into the stored credential. Any other real key, such as abc, shows Logout. Text
    ''' already reading Login or Logout is left alone. MouseLeave then restores the stored
    ''' AccessKey, so abc reappears when the pointer leaves.
    ''' </summary>
    Private Sub LoggedInUserTextLabel_MouseEnter(sender As Object, e As MouseEventArgs)
        Try
            Mouse.OverrideCursor = Cursors.Hand
            If _MainWindowViewModelObj.LoggedInUserAccessKey.Equals("Demo") Then
                CommonComponents.MyLocalCredential.AccessKey = "Demo"
                _MainWindowViewModelObj.LoggedInUserAccessKey = "Login"
            Else
                If Not _MainWindowViewModelObj.LoggedInUserAccessKey.Equals("Logout") AndAlso Not _MainWindowViewModelObj.LoggedInUserAccessKey.Equals("Login") Then
                    _MainWindowViewModelObj.LoggedInUserAccessKey = "Logout"
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "LoggedInUserTextLabel_MouseEnter")
        End Try
    End Sub

    Private Sub LoggedInUserTextLabel_MouseLeave(sender As Object, e As MouseEventArgs)
        Try
            ' The label is reset from the stored credential rather than from a saved copy of the
            ' hover text, so the Demo case set on enter is what comes back.
            Mouse.OverrideCursor = Cursors.Arrow
            _MainWindowViewModelObj.LoggedInUserAccessKey = CommonComponents.MyLocalCredential.AccessKey
        Catch ex As Exception
            HandleException(ex, "LoggedInUserTextLabel_MouseLeave")
        End Try
    End Sub

    ''' <summary>
    ''' Logout and Login are the click actions behind the words the hover handler puts on the label.
    ''' </summary>
    Private Sub LogoutClickHandler(sender As Object, e As RoutedEventArgs)
        Try
            Logout()
        Catch ex As Exception
            HandleException(ex, "LogoutClickHandler")
        End Try
    End Sub
    Private Sub LoginClickHandler(sender As Object, e As RoutedEventArgs)
        Try
            ShowLongOperationPopup(DorravoCloudVoteEnums.LongOperationType.Authentication)
        Catch ex As Exception
            HandleException(ex, "LoginClickHandler")
        End Try
    End Sub

#End Region

#Region "SHOW_TOAST_MESSAGE"

    ' =====================================================================================================
    ' Show Toast Popup
    ' =====================================================================================================

    Public Sub HandleException(targetException As Exception, <CallerMemberName()> Optional CallerMessage As String = "")
        ' CallerMemberName fills in the calling method's name when no message is passed. Any
        ' failure while logging is swallowed, so the handlers that call this never throw from
        ' their Catch blocks.
        Try
            _Loger.LogException(CallerMessage, targetException)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The default visibility time is 3000 ms. The view-model flag is set before the storyboard
    ''' starts, so the toast is shown before it animates in. Removing the Tick handler before adding
    ''' it keeps exactly one handler however many toasts are shown.
    ''' </summary>
    Private Sub ShowToastMessage(message As String, header As String, Optional toastVisibilityTime As Double = 3000.0)
        Try
            _MainWindowViewModelObj.ToastHeaderMessage = header
            _MainWindowViewModelObj.ToastMessage = message
            _MainWindowViewModelObj.ShowToastMessage = True
            ' BeginInvoke queues the storyboard at Normal priority, so it starts only after this
            ' method has returned and the dispatcher gets to it.
            Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf BeginShowToastMessageStoryboard))

            _HideToastTimer.Interval = TimeSpan.FromMilliseconds(toastVisibilityTime)
            _HideToastTimer.Start()
            RemoveHandler _HideToastTimer.Tick, AddressOf HideToastTimer_Tick
            AddHandler _HideToastTimer.Tick, AddressOf HideToastTimer_Tick

        Catch ex As Exception
            HandleException(ex, "ShowToastMessage")
        End Try
    End Sub

    ''' <summary>
    ''' The hyperlink toast always stays up for 7500 ms. Setting IsEnabled to True starts the timer
    ''' just as Start would.
    ''' </summary>
    Private Sub ShowToastMessageWithHyperlink()
        Try
            _MainWindowViewModelObj.ShowToastMessageWithHyperlink = True
            Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf BeginShowToastMessageWithHyperLinkStoryboard))
            If _HideToastTimer Is Nothing Then _HideToastTimer = New DispatcherTimer()
            _HideToastTimer.Interval = TimeSpan.FromMilliseconds(7500.0)
            _HideToastTimer.IsEnabled = True
            RemoveHandler _HideToastTimer.Tick, AddressOf HideToastTimer_Tick
            AddHandler _HideToastTimer.Tick, AddressOf HideToastTimer_Tick
        Catch ex As Exception
            HandleException(ex, "ShowToastMessageWithHyperlink")
        End Try
    End Sub

    ''' <summary>
    ''' A fixed Alert toast with the default 3000 ms display time.
    ''' </summary>
    Private Sub ShowIncompletePollUploadFailedToastMessage()
        Try
            ShowToastMessage("Cannot upload unprocessed polling session.", "Alert")
        Catch ex As Exception
            HandleException(ex, "ShowUploadFailedToastMessage")
        End Try
    End Sub

    ''' <summary>
    ''' Stopping the timer makes each toast hide once. Both hide storyboards run on every tick,
    ''' whichever kind of toast was shown.
    ''' </summary>
    Private Sub HideToastTimer_Tick(sender As Object, e As EventArgs)
        Try
            _HideToastTimer.Stop()
            BeginHideToastMessageStoryboard()
            BeginHideToastMessageWithHyperlinkStoryboard()
        Catch ex As Exception
            HandleException(ex, "HideToastTimer_Tick")
        End Try
    End Sub

    ''' <summary>
    ''' Stop before Begin makes a toast shown while one is still animating restart from the start of
    ''' the animation.
    ''' </summary>
    Private Sub BeginShowToastMessageStoryboard()
        Try
            _ShowToastMessageStoryboard.Stop()
            _ShowToastMessageStoryboard.Begin()
        Catch ex As Exception
            HandleException(ex, "BeginShowToastMessageStoryboard")
        End Try

    End Sub


    Private Sub BeginShowToastMessageWithHyperLinkStoryboard()
        Try
            _ShowToastMessageWithHyperlinkStoryboard.Stop()
            _ShowToastMessageWithHyperlinkStoryboard.Begin()
        Catch ex As Exception
            HandleException(ex, "BeginShowToastMessageWithHyperLinkStoryboard")
        End Try
    End Sub

    ''' <summary>
    ''' The Completed handler clears the flag only after the fade-out ends, so the toast stays
    ''' visible while it animates away. Remove-then-add keeps the handler subscribed once.
    ''' </summary>
    Private Sub BeginHideToastMessageWithHyperlinkStoryboard()
        Try
            _HideToastMessageWithHyperlinkStoryboard.Stop()
            _HideToastMessageWithHyperlinkStoryboard.Begin()
            RemoveHandler _HideToastMessageWithHyperlinkStoryboard.Completed, AddressOf HideToastMessageWithHyperlinkStoryboard_Completed
            AddHandler _HideToastMessageWithHyperlinkStoryboard.Completed, AddressOf HideToastMessageWithHyperlinkStoryboard_Completed
        Catch ex As Exception
            HandleException(ex, "BeginHideToastMessageWithHyperlinkStoryboard")
        End Try
    End Sub

    ''' <summary>
    ''' Clearing this flag is the last step of the hyperlink toast's life cycle.
    ''' </summary>
    Private Sub HideToastMessageWithHyperlinkStoryboard_Completed(sender As Object, e As EventArgs)
        _MainWindowViewModelObj.ShowToastMessageWithHyperlink = False
    End Sub

    ''' <summary>
    ''' Stops the show animation without starting the hide one or clearing the view-model flag.
    ''' </summary>
    Private Sub StopShowToastMessageStoryboard()
        Try
            _ShowToastMessageStoryboard.Stop()
        Catch ex As Exception
            HandleException(ex, "StopShowToastMessageStoryboard")
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the hyperlink version: ShowToastMessage is set to False only when this
    ''' storyboard completes.
    ''' </summary>
    Private Sub BeginHideToastMessageStoryboard()
        Try
            _HideToastMessageStoryboard.Stop()
            _HideToastMessageStoryboard.Begin()
            RemoveHandler _HideToastMessageStoryboard.Completed, AddressOf HideToastMessageStoryboard_Completed
            AddHandler _HideToastMessageStoryboard.Completed, AddressOf HideToastMessageStoryboard_Completed
        Catch ex As Exception
            HandleException(ex, "BeginHideToastMessageStoryboard")
        End Try
    End Sub

    Private Sub HideToastMessageStoryboard_Completed(sender As Object, e As EventArgs)
        _MainWindowViewModelObj.ShowToastMessage = False
    End Sub

    ''' <summary>
    ''' Stopping the hide storyboard before it completes means its Completed handler does not clear
    ''' ShowToastMessage.
    ''' </summary>
    Private Sub StopHideToastMessageStoryboard()
        Try
            _HideToastMessageStoryboard.Stop()
        Catch ex As Exception
            HandleException(ex, "StopHideToastMessageStoryboard")
        End Try
    End Sub
#End Region

#Region "VARIOUS STEPS OF MAIN WINDOW INTIALIZATION"

    ''' <summary>
    ''' When data files must be relocated, the outer container, long-operation popup and progress
    ''' bar are shown first. The relocation then runs on a thread-pool task so the UI stays
    ''' responsive. Otherwise InitializeApp runs straight away on the UI thread.
    ''' </summary>
    Private Sub MainWindow_ContentRendered(sender As Object, e As EventArgs)
        Try
            If _BackwardCompatibiltyMngrObj.IsDataFileRelocationRequired() Then
                ShowOuterContainer()
                ShowLongOperationPopup(DorravoCloudVoteEnums.LongOperationType.BackwardCompatibility)
                BeginShowProgressBarStoryboard()
                BackwardCompatibilityTaskRunning = True
                _PerformSubscriptionSpecificTask = Task.Run(AddressOf _BackwardCompatibiltyMngrObj.PerformDataFilesRelocation)
                ' ContinueWith with no options runs InitializeApp once the relocation task ends,
                ' whether it completed or faulted.
                _PerformSubscriptionSpecificTask.ContinueWith(Sub() InitializeApp())
            Else
                InitializeApp()
            End If
        Catch ex As Exception
            HandleException(ex, "MainWindow_ContentRendered")
        End Try
    End Sub

#End Region


End Class
