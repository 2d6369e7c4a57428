' Implements part of the presenter window: saving, validating and deleting playlists, starting a
' presentation or playlist, showing a timed toast, switching projector grids, preparing the
' control for a speaker queue, the login label and connectivity dot, and deleting or merging
' participants. Playlists live in _LstPlaylists, and after every add or delete the whole list is
' serialized to JSON and stored through MyLockboxManager under the subscription key. The list
' viewer controls hold a separate copy as list item view models, so each change updates both.
' Participant changes update the view model collection and then the poll service, first for the
' active session and then for its sibling or previously polled sessions.
Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports ElectionAppControlLibrary
Imports ElectionAppControlLibrary.ElectionAppEnums
Imports Newtonsoft.Json
Imports PollModels

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Window

#Region "Playlist"
    Private Sub btnSavePlaylist_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' The name is checked before anything is built. On failure only the error message is
            ' set and the name and description fields keep their text so the user can edit them.
            If IsValidPlaylist() Then
                _PresenterViewModelObj.SavePlaylistErrorMessage = String.Empty
                Dim tempPlaylistModel As New PlaylistModel()
                tempPlaylistModel.Name = _PresenterViewModelObj.PlaylistName
                ' Built from the selected templates, e.g. name "Intro" with two templates gives
                ' "Description: ...", a blank line, "Templates:", then "1) A" and "2) B", each on
                ' its own line.
                tempPlaylistModel.Description = "Description: " & _PresenterViewModelObj.PlaylistDescription & vbCrLf & vbCrLf & "Templates: " & vbCrLf & GetPlaylistTemplateNames()
                tempPlaylistModel.TemplateIds = GetPlaylistTemplateIds()
                tempPlaylistModel.DateCreated = Now()
                ' The in-memory list is updated first because the serialized JSON is the full
                ' list, not just the new entry.
                _LstPlaylists.Add(tempPlaylistModel)
                Dim playlists As String = JsonConvert.SerializeObject(_LstPlaylists)
                MyLockboxManager.PutPlaylistsData(MyLocalCredential.SubscriptionKey, playlists)
                AddPlaylistItemInViewModel(tempPlaylistModel, False)
                ' Unselecting must come after the two helper calls above, since both read
                ' TemplateListViewerControl.SelectedItems.
                TemplateListViewerControl.UnselectAll()
                HideLongOperationPopup()
                _PresenterViewModelObj.PlaylistName = String.Empty
                _PresenterViewModelObj.PlaylistDescription = String.Empty
            Else
                _PresenterViewModelObj.SavePlaylistErrorMessage = "Given playlist name is either empty or used by another playlist. Please try a different name."
            End If
        Catch ex As Exception
            HandleException(ex, MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False for an empty or null name, for a name equal to an existing playlist name, and
    ''' when the check throws. The comparison is case-sensitive, so "Week1" blocks "Week1" but not
    ''' "week1".
    ''' </summary>
    Private Function IsValidPlaylist() As Boolean
        Dim isValid As Boolean = False

        Try
            If String.IsNullOrEmpty(_PresenterViewModelObj.PlaylistName) Then
                Return isValid
            End If

            'playlist name cannot be repeated
            Dim playlists = (From playlist In _LstPlaylists Where Not String.IsNullOrEmpty(playlist.Name) AndAlso playlist.Name.Equals(_PresenterViewModelObj.PlaylistName) Select playlist)

            ' Any match makes the name a duplicate; stored playlists with an empty name never
            ' match.
            If playlists.Count() < 1 Then
                isValid = True
            End If
        Catch ex As Exception
            HandleException(ex, MethodBase.GetCurrentMethod.Name)
        End Try

        Return isValid
    End Function

    ''' <summary>
    ''' Joins the IDs of the selected templates with commas, e.g. IDs 12 and 34 give "12,34". The
    ''' trailing comma is trimmed, and no selection gives an empty string.
    ''' </summary>
    Private Function GetPlaylistTemplateIds() As String
        Dim playlistTemplateIds As String = String.Empty

        Try
            For Each listItemViewModel As ListViewerControl.ListItemViewModel In TemplateListViewerControl.SelectedItems
                playlistTemplateIds += listItemViewModel.ID & ","
            Next
            playlistTemplateIds = playlistTemplateIds.Trim(","c)
        Catch ex As Exception
            HandleException(ex, MethodBase.GetCurrentMethod.Name)
        End Try

        Return playlistTemplateIds
    End Function

    ''' <summary>
    ''' Numbers the selected templates from 1, one per line, each line ending in a line break. No
    ''' selection gives an empty string.
    ''' </summary>
    Private Function GetPlaylistTemplateNames() As String
        Dim playlistDetails As String = String.Empty
        Dim templateNumber As Integer = 1

        Try
            For Each listItemViewModel As ListViewerControl.ListItemViewModel In TemplateListViewerControl.SelectedItems
                playlistDetails += templateNumber & ") " & listItemViewModel.Descriptor & vbCrLf
                templateNumber += 1
            Next
        Catch ex As Exception
            HandleException(ex, "GetPlaylistTemplateNames")
        End Try

        Return playlistDetails
    End Function

#End Region

#Region "Start Presentation"

    Private Sub btnStartPresentation_Click(sender As Object, e As RoutedEventArgs) Handles btnStartPresentation.Click
        Try
            If Me._PresenterViewModelObj.ShowStepByStepView Then 'on restart presentation, if step-by-step view is on, switch to offline setup on init
                SetToOffline()   '(this is because when instructor go back to edit the template, the app sets to online so web projector will automatically load the template)
            End If

            ' Per-run state is cleared before either start path runs, so a restarted presentation
            ' does not carry template IDs, polled session keys, latecomer keypads or a forced end
            ' from the previous run.
            _LstTemplateIdsOfActivePlaylist.Clear()
            _LstPolledSessionsKey.Clear()
            _ExistingLateComersKeypadSn = Nothing
            _ForceEndSession = False
            ' The button caption selects the mode: exactly "Start Presentation" starts the
            ' selected presentation, and any other caption starts the playlist. Changing the
            ' caption text changes which path runs.
            If _PresenterViewModelObj.StartPresentationText.Equals("Start Presentation") Then
                StartSelectedPresentation()
            Else
                StartPlaylist()
            End If
        Catch ex As Exception
            HandleException(ex, MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub


    Private Sub BeginShowToastMessageWithHyperLinkStoryboard()
        Try
            ' Stop before Begin makes a storyboard that is still running restart from its first
            ' frame instead of continuing.
            _ShowToastMessageWithHyperlinkStoryboard.Stop()
            _ShowToastMessageWithHyperlinkStoryboard.Begin()
        Catch ex As Exception
            HandleException(ex, "BeginShowToastMessageWithHyperLinkStoryboard")
        End Try
    End Sub

    Private Sub BeginHideToastMessageWithHyperlinkStoryboard()
        Try
            _HideToastMessageWithHyperlinkStoryboard.Stop()
            _HideToastMessageWithHyperlinkStoryboard.Begin()
        Catch ex As Exception
            HandleException(ex, "BeginHideToastMessageWithHyperlinkStoryboard")
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the hide animation finishes, so the toast is only marked hidden once it has faded
    ''' out.
    ''' </summary>
    Public Sub HideToastMessageWithHyperlinkStoryboard_Completed()
        _PresenterViewModelObj.ShowToastMessageWithHyperlink = False
    End Sub

#End Region

    ''' <summary>
    ''' Both the operator panel and its user control may be absent; either one missing makes this a
    ''' no-op.
    ''' </summary>
    Private Sub ResetOPOnToggle()
        If OperatorPanel IsNot Nothing Then
            If OperatorPanel.ElectionAppUserControl IsNot Nothing Then
                OperatorPanel.ElectionAppUserControl.ResetParticipantGridPageSettings()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the participants grid in up to three places: the local projector window when it is
    ''' enabled and open, the web projector through the hub when allowed, and the local question
    ''' view model in every case. The hub receives the grid type as a plain string.
    ''' </summary>
    Private Sub ApplyParticipantGridForProjector()
        If IsProjectorViewEnabled Then
            If Me.VotingGrid IsNot Nothing Then
                Me.VotingGrid.VotingGridElectionAppUserControl.ApplyParticipantGridChecked()
            End If
        End If
        If IsWebProjectorAllowed Then
            OperatorPollHubProxy.UpdateGridType("ParticipantsGrid")
        End If
        MyElectionMainAppUserControl.QuestionViewModel.UpdateInLocal(VotingGridTypeEnum.ParticipantsGrid)
    End Sub
    ''' <summary>
    ''' Same three targets as ApplyParticipantGridForProjector, but with the no-grid setting and the
    ''' "NoGrid" hub string.
    ''' </summary>
    Private Sub ApplyNoGridForProjector()
        If IsProjectorViewEnabled Then
            If Me.VotingGrid IsNot Nothing Then
                Me.VotingGrid.VotingGridElectionAppUserControl.ApplyNoGridChecked()
            End If
        End If
        If IsWebProjectorAllowed Then
            OperatorPollHubProxy.UpdateGridType("NoGrid")
        End If
        MyElectionMainAppUserControl.QuestionViewModel.UpdateInLocal(VotingGridTypeEnum.NoGrid)
    End Sub

    Private Sub ShowToastMessageWithHyperlink()
        Try
            _PresenterViewModelObj.ShowToastMessageWithHyperlink = True
            ' The storyboard is queued on the dispatcher rather than started directly, so it runs
            ' after the flag change above has been processed.
            Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf BeginShowToastMessageWithHyperLinkStoryboard))

            ' A single timer is created once and reused by later toasts.
            If _HideToastTimer Is Nothing Then
                _HideToastTimer = New DispatcherTimer
            End If

            ' Each call resets the timer to 7.5 seconds.
            _HideToastTimer.Interval = TimeSpan.FromMilliseconds(7500)
            _HideToastTimer.IsEnabled = True
            ' Removing before adding keeps exactly one Tick subscription however many times a
            ' toast is shown. Enabling the timer first is harmless because Tick can only run on
            ' this dispatcher after the method returns.
            RemoveHandler _HideToastTimer.Tick, AddressOf HideToastTimer_Tick
            AddHandler _HideToastTimer.Tick, AddressOf HideToastTimer_Tick
        Catch ex As Exception
            HandleException(ex, "ShowToastMessageWithHyperlink")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the two fixed answers of a speaker queue, ordinals 1 and 2, with every vote count,
    ''' percentage and winner flag starting at zero or False.
    ''' </summary>
    Private Function GetAnswersForSpeakerQueue() As List(Of ElectionAnswer)
        Dim inFavorElectionAnswer As New ElectionAnswer
        Dim inOppositionElectionAnswer As New ElectionAnswer

        With inFavorElectionAnswer
            .AnswerOrdinal = 1
            .AnswerText = "Speak In Favor"
            .DisplayVotes = 0
            .AbsoluteVotes = 0
            .WeightedVotes = 0
            .AbsolutePercentVotes = 0.0
            .WeightedPercentVotes = 0.0
            .IsWinner = False
        End With
        With inOppositionElectionAnswer
            .AnswerOrdinal = 2
            .AnswerText = "Speak In Opposition"
            .DisplayVotes = 0
            .AbsoluteVotes = 0
            .WeightedVotes = 0
            .AbsolutePercentVotes = 0.0
            .WeightedPercentVotes = 0.0
            .IsWinner = False
        End With

        Return {inFavorElectionAnswer, inOppositionElectionAnswer}.ToList
    End Function

    ''' <summary>
    ''' Prepares the election control for an online speaker queue: answer grid settings, event
    ''' wiring, credentials and poll service, then a reset.
    ''' </summary>
    Private Sub SetElectionControlForSpeakerQueue()
        MyActiveElectionAppUserControl.ApplyAnswerGridSettings()
        MyElectionAppUserControl.IsReviewing = False
        'set voting control properties
        '************************************'
        'These handlers were pulled from ElecAppWindow. We need to add them to
        'avoid runtime errors related to poll timer not being assigned
        RemoveHandler MyElectionAppUserControl.StartPreloadQuestionPolling, AddressOf StartPreloadQuestionPolling_Handler
        ' Each RemoveHandler before its AddHandler stops repeated calls from subscribing the same
        ' handler twice, which would make it run once per subscription.
        AddHandler MyElectionAppUserControl.StartPreloadQuestionPolling, AddressOf StartPreloadQuestionPolling_Handler
        RemoveHandler MyActiveElectionAppUserControl.ElectionAppControlClosed, AddressOf ElectionAppControlClosed_Handler
        AddHandler MyActiveElectionAppUserControl.ElectionAppControlClosed, AddressOf ElectionAppControlClosed_Handler
        '************************************'
        RemoveHandler MyElectionAppUserControl.PollingOpened, AddressOf SetQuestionPollingInProgress
        AddHandler MyElectionAppUserControl.PollingOpened, AddressOf SetQuestionPollingInProgress
        RemoveHandler MyElectionAppUserControl.SaveQuestionStateOnClosePoll, AddressOf SaveQuestionStateOnClosePoll
        AddHandler MyElectionAppUserControl.SaveQuestionStateOnClosePoll, AddressOf SaveQuestionStateOnClosePoll
        'add handler for count update
        RemoveHandler MyElectionAppUserControl.VotesCountUpdated, AddressOf OperatorPanelViewModel.SetVotesCount
        AddHandler MyElectionAppUserControl.VotesCountUpdated, AddressOf OperatorPanelViewModel.SetVotesCount
        RemoveHandler MyActiveElectionAppUserControl.ResponseMonitoringEvent, AddressOf OperatorPanelViewModel.UpdateCountOverlayOnPoll
        AddHandler MyActiveElectionAppUserControl.ResponseMonitoringEvent, AddressOf OperatorPanelViewModel.UpdateCountOverlayOnPoll
        OperatorPanel.IsOnlineSpeakerQueue = True
        ' Credentials and the poll service are assigned before ResetElectionControl runs.
        MyElectionAppUserControl.SetAppCredentialsObj(MyLocalCredential)
        MyElectionAppUserControl.SetPollServiceObj(_MyLocalPollService)
        MyElectionAppUserControl.ResetElectionControl()
        ' Set after the reset, so it is the last value applied to the control.
        MyElectionAppUserControl.RestrictiveListModeChecked = True
    End Sub

    ''' <summary>
    ''' While the pointer is over the label, the text shows the available action. "Demo" becomes
    ''' "Login" and also stores "Demo" as the credential access key. Any other user key becomes
    ''' "Logout", e.g. a key "abc" reads "Logout" during the hover.
    ''' </summary>
    Private Sub LoggedInUserTextLabel_MouseEnter(sender As Object, e As MouseEventArgs)
        Try
            Mouse.OverrideCursor = Cursors.Hand
            If _PresenterViewModelObj.LoggedInUserAccessKey.Equals("Demo") Then
                MyLocalCredential.AccessKey = "Demo"
                _PresenterViewModelObj.LoggedInUserAccessKey = "Login"
            Else
                ' If the label already reads "Login" or "Logout", it is left as is.
                If Not _PresenterViewModelObj.LoggedInUserAccessKey.Equals("Logout") AndAlso Not _PresenterViewModelObj.LoggedInUserAccessKey.Equals("Login") Then
                    _PresenterViewModelObj.LoggedInUserAccessKey = "Logout"
                End If
            End If
        Catch ex As Exception
            HandleException(ex, MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    Private Sub LoggedInUserTextLabel_MouseLeave(sender As Object, e As MouseEventArgs)
        Try
            Mouse.OverrideCursor = Cursors.Arrow
            ' Restores the label from the stored credential key, so "Logout" goes back to "abc"
            ' and a demo session goes back to "Demo".
            _PresenterViewModelObj.LoggedInUserAccessKey = MyLocalCredential.AccessKey
        Catch ex As Exception
            HandleException(ex, MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    Private Sub LoggedInUserTextLabel_MouseUp(sender As Object, e As MouseEventArgs)
        Try
            ' The click acts on the text the hover handler put on the label.
            If _PresenterViewModelObj.LoggedInUserAccessKey.Equals("Logout") Then
                Logout()
            Else
                ShowLongOperationPopup(CStr(2))
            End If
        Catch ex As Exception
            HandleException(ex, MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub
    Private Sub ConnectivityIndicator_MouseUp(sender As Object, e As MouseButtonEventArgs)
        Try
            ' The Finally block restores the arrow cursor even if the connectivity check throws.
            Mouse.OverrideCursor = Cursors.Wait
            IsConnectedToInternet()
        Catch ex As Exception
            HandleException(ex, MethodBase.GetCurrentMethod.Name)
        Finally
            Mouse.OverrideCursor = Cursors.Arrow
        End Try
    End Sub

    Private Sub MarkIndicatorAsConnected()
        Try
            elpsConnectivityIndicator.Fill = Brushes.Green
            elpsConnectivityIndicator.Stroke = Brushes.DarkGreen
        Catch ex As Exception
            HandleException(ex, "MarkIndicatorAsConnected")
        End Try
    End Sub

    Private Sub MarkIndicatorAsDisconnected()
        Try
            elpsConnectivityIndicator.Fill = Brushes.Red
            elpsConnectivityIndicator.Stroke = Brushes.DarkRed
        Catch ex As Exception
            HandleException(ex, "MarkIndicatorAsDisconnected")
        End Try
    End Sub

    Private Sub DeleteParticipantsButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' The long-operation popup is hidden so the confirmation dialog can be shown. The
            ' Finally block shows the save view popup again after a Yes, a No or an exception.
            HideLongOperationPopup()
            ' The query is deferred, so each Count below re-reads the IsChecked flags at that
            ' moment.
            Dim selParticipantModels = (From selParticipants In _ParticipantViewModels Where selParticipants.IsChecked Select selParticipants)
            ' If any rows are checked, the bulk delete path runs. Otherwise the button's own row,
            ' found through the sender's DataContext, is deleted.
            If selParticipantModels.Count > 0 Then
                tbpGeneric.PopupSubtitle = "Are you sure you want to delete selected record(s)?"
            Else
                tbpGeneric.PopupSubtitle = "Are you sure you want to do this?"
            End If
            tbpGeneric.ButtonOneText = "Yes"
            tbpGeneric.ButtonTwoText = "No"
            If tbpGeneric.ShowDialog() Then
                If selParticipantModels.Count > 0 Then
                    _DeletedLateComersId.AddRange((From par In selParticipantModels Select par.ParticipantKey))
                    Dim remainingParticipants = (From lateComers In _ParticipantViewModels Where lateComers.IsChecked = False Select lateComers)
                    ' Builds a new collection from the unchecked rows and gives it to the
                    ' validation manager. Because the removed rows took their errors with them,
                    ' the error counter starts again at zero.
                    _ParticipantViewModels = New ObservableCollection(Of ParticipantViewModel)(remainingParticipants)
                    _ParticipantValidationManager.Participants = _ParticipantViewModels
                    _NoOfParticipantsValidationErrors = 0
                    SetParticipantsItemsSource()
                    ' Goes through every ID in _DeletedLateComersId, which this method never
                    ' clears, so IDs recorded by earlier single-row deletions are also removed
                    ' from the service here.
                    For Each lateComer In _DeletedLateComersId
                        SaveParticipantsInfo(_ActivePollingSession.SessionKey)
                        _MyLocalPollService.RemoveResponses(MyLocalCredential.SubscriptionKey, MyLocalCredential.WebAppID, _ActivePollingSession.SessionKey, lateComer, Session.SessionState.StartSession)
                        _MyLocalPollService.RemoveParticipant(MyLocalCredential.SubscriptionKey, MyLocalCredential.WebAppID, _ActivePollingSession.SessionKey, lateComer, Session.SessionState.StartSession)
                    Next

                    ' Sibling sessions come from different sources: offline uses the keys polled
                    ' during this run, while online asks the service for the active session's
                    ' SiblingPollSessionIds. If the service returns no session, the siblings are
                    ' skipped.
                    If _ActivePollingSession.SessionKey = "0" Then 'offline
                        For Each polledSessionKey In _LstPolledSessionsKey
                            SaveParticipantsInfo(polledSessionKey)
                            For Each lateComer In _DeletedLateComersId
                                _MyLocalPollService.RemoveResponses(MyLocalCredential.SubscriptionKey, MyLocalCredential.WebAppID, polledSessionKey, lateComer, Session.SessionState.StartSession)
                                _MyLocalPollService.RemoveParticipant(MyLocalCredential.SubscriptionKey, MyLocalCredential.WebAppID, polledSessionKey, lateComer, Session.SessionState.StartSession)
                            Next
                        Next
                    Else 'online
                        Dim activeSession As Session = _MyLocalPollService.GetPollingSession(MyLocalCredential, _ActivePollingSession.SessionKey)
                        If activeSession IsNot Nothing Then
                            For Each polledSessionKey In activeSession.SiblingPollSessionIds
                                SaveParticipantsInfo(polledSessionKey)
                                For Each lateComer In _DeletedLateComersId
                                    _MyLocalPollService.RemoveResponses(MyLocalCredential.SubscriptionKey, MyLocalCredential.WebAppID, polledSessionKey, lateComer, Session.SessionState.StartSession)
                                    _MyLocalPollService.RemoveParticipant(MyLocalCredential.SubscriptionKey, MyLocalCredential.WebAppID, polledSessionKey, lateComer, Session.SessionState.StartSession)
                                Next
                            Next
                        End If
                    End If
                    ' Rebuilt from the reduced collection, so later latecomer checks only see
                    ' keypads that remain.
                    _ExistingLateComersKeypadSn = (From latecomers In _ParticipantViewModels Select latecomers.ParticipantKey)
                Else
                    ' If no row matches the sender's DataContext, FirstOrDefault returns Nothing,
                    ' the property access throws, and HandleException handles it.
                    Dim getParticipantToDelete = _ParticipantViewModels.Where(Function(latecomers) latecomers Is CType(sender, FrameworkElement).DataContext)
                    ' This path only records the ID and removes the row. Service calls for deleted
                    ' IDs happen only in the bulk path above.
                    _DeletedLateComersId.Add(getParticipantToDelete.FirstOrDefault.ParticipantKey)
                    ' The row's tag is checked as its grid binding checks it, while the row is
                    ' still on the list.
                    Dim hadValidationError As Boolean = Not ParticipantViewModel.ParticipantValidationManager.IsValidKeypadTag(getParticipantToDelete.FirstOrDefault.ParticipantTag, True)
                    _ParticipantViewModels.Remove(getParticipantToDelete.FirstOrDefault)
                    ' The bulk path resets this counter to zero, but the single-row path lowers it
                    ' by one when the deleted row had a validation error.
                    If hadValidationError Then _NoOfParticipantsValidationErrors -= 1
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "DeleteParticipantsButton_Click")
        Finally
            ShowLongOperationPopup("EndSessionSaveView")
        End Try
    End Sub
    ''' <summary>
    ''' The save button is enabled only when the box is checked and no validation errors exist.
    ''' Unchecking always disables it, while checking with errors present leaves its state
    ''' unchanged.
    ''' </summary>
    Private Sub ICertifyCheckBox_Click(sender As Object, e As RoutedEventArgs)
        Try
            If NoValidationErrorExists() Then
                _PresenterViewModelObj.SaveSessionButtonIsEnabled = True
            End If
            If Not CType(sender, CheckBox).IsChecked Then
                _PresenterViewModelObj.SaveSessionButtonIsEnabled = False
            End If
        Catch ex As Exception
            HandleException(ex, "ICertifyCheckBox_Click")
        End Try
    End Sub

    Private Sub BackToReportsView()
        Try
            ForceClose()
        Catch ex As Exception
            HandleException(ex, "BackToReportsView")
        End Try
    End Sub
    Private Sub BtnDeletePlaylist_Click(sender As Object, e As RoutedEventArgs)
        Try
            tbpGeneric.PopupSubtitle = "Are you sure you want to delete selected playlist(s)?"
            tbpGeneric.ButtonOneText = "Yes"
            tbpGeneric.ButtonTwoText = "No"
            If tbpGeneric.ShowDialog() Then
                ' Two snapshots are taken: the remaining items and the selected ones. The selected
                ' copy is needed because UnselectAll below empties SelectedItems.
                Dim tmpPlaylistListViewModel = _PlaylistListViewModel.Except(PlaylistsListViewerControl.SelectedItems).ToList
                Dim tmpSelectedPlaylistListViewModel = PlaylistsListViewerControl.SelectedItems.ToList
                _PlaylistListViewModel = New List(Of ListViewerControl.ListItemViewModel)(tmpPlaylistListViewModel)
                PlaylistsListViewerControl.UnselectAll()
                ' The old binding is cleared before the reduced list is loaded into the control.
                PlaylistsListViewerControl.ItemsSource = Nothing
                PlaylistsListViewerControl.LoadItems(_PlaylistListViewModel, False)

                ' Stored playlists are matched to the deleted list items by name against Caption.
                ' Names are unique because IsValidPlaylist rejects duplicates, so each deleted
                ' item removes one stored playlist.
                _LstPlaylists.RemoveAll(Function(playList) tmpSelectedPlaylistListViewModel.Exists(Function(listItemModel) playList.Name.Equals(listItemModel.Caption)))

                Dim playlists As String = JsonConvert.SerializeObject(_LstPlaylists)
                MyLockboxManager.PutPlaylistsData(MyLocalCredential.SubscriptionKey, playlists)
            End If
        Catch ex As Exception
            HandleException(ex, "BtnDeletePlaylist_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Moves each latecomer into the main participant list and registers it as a regular
    ''' participant, with IsLatecomer False, in the active session and in every session polled
    ''' during this run.
    ''' </summary>
    Private Sub MergeAndSaveLatecomerViewModel()
        Try
            Dim participant As PollModels.Participant = Nothing
            For Each lateComer In _LateComersViewModels
                _ParticipantViewModels.Add(lateComer)
                participant = New PollModels.Participant
                participant.ParticipantKey = lateComer.ParticipantKey
                participant.Tag = lateComer.ParticipantTag
                participant.IsLatecomer = False
                _MyLocalPollService.RegisterParticipantToPollingSession(MyLocalCredential, participant, _ActivePollingSession.SessionKey)
                For Each polledSessionKey In _LstPolledSessionsKey
                    _MyLocalPollService.RegisterParticipantToPollingSession(MyLocalCredential, participant, polledSessionKey)
                Next
            Next

            ' Cleared only after the whole loop. If a registration throws, the catch skips this
            ' step, so the latecomer list is not cleared and the participant grid is not rebound.
            _LateComersViewModels.Clear()
            SetParticipantsItemsSource()
        Catch ex As Exception
            HandleException(ex, "MergeAndSaveLatecomerViewModel")
        End Try
    End Sub
End Class
End Namespace
