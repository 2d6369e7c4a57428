' Keeps the participant grids of several election controls sorted and in step with participant
' changes. The online and offline sort column and direction live on the window. They are saved
' through the state manager's restore-session settings and mirrored onto the main app user
' control. Single and batched participant updates change grid rows, then call
' ScheduleParticipantGridSorting, which debounces with a background DispatcherTimer and waits
' while the participant operation queue has work. Its tick sorts either online or offline grids,
' depending on the active control. Every fan-out to controls goes through
' GetAllElectionAppUserControls, which collects the non-null controls.
Imports System.Collections.Concurrent
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Net.Mime.MediaTypeNames
Imports System.Runtime.Remoting.Messaging
Imports System.Security.Claims
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Automation.Peers
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Threading
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels
Imports CSVLibrary
Imports EZVotePPTXParser
Imports EZVOTEConnect.ConnectionAppointmentHandler
Imports EZVOTEConnect.VotePlatform
Imports LoggingLibrary
Imports TorvaNex
Imports Microsoft.AspNetCore.SignalR.Client
Imports Newtonsoft.Json
Imports PollDataStore
Imports PollHubProxyForWPF
Imports PollModels
Imports PollServiceLibrary
Imports ProxyAwareComponents

Imports TwoButtonPrompt
Imports ScreenLibrary
Imports SubscriptionModels
Imports System.Drawing
Imports System.Windows.Input
Imports System.Media
Imports System.Data.SqlTypes
Imports System.ComponentModel.Design

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Window
    Implements IDisposable

    ''' <summary>
    ''' Read with a null-conditional in GetAllElectionAppUserControls, so while it is Nothing its
    ''' control is simply left out of every fan-out.
    ''' </summary>
    Dim OperatorPanel As EZVOTEConnect.OperatorPanel



#Region "Sorting By Column"

    ''' <summary>
    ''' Loads the saved sort settings and offline flag into the window, then re-sorts the online and
    ''' offline grids. Fields assigned before an exception keep their new values, because
    ''' HandleException only reports it.
    ''' </summary>
    Public Sub GetSortingSettings()
        Try
            Dim RestoreSessionSettings = _ElectionAppStateManager.GetRestoreSessionSettings()
            Me.SortingOfflineColumn = RestoreSessionSettings.SortingOfflineColumn
            Me.SortOfflineDirection = RestoreSessionSettings.SortOfflineDirection
            Me.SortingOnlineColumn = RestoreSessionSettings.SortingOnlineColumn
            Me.SortOnlineDirection = RestoreSessionSettings.SortOnlineDirection
            Me.OfflineSupport = RestoreSessionSettings.OfflineSupport
            ' Online sorting is queued before offline sorting. IsOnlineTab is passed back
            ' unchanged, so this call only re-sorts.
            Me.SortOnlineParticipantGrid(Me.IsOnlineTab)
            Me.SortOfflineParticipantGrid()


        Catch ex As Exception
            HandleException(ex, "GetSortingSettings")
        End Try
    End Sub

    ''' <summary>
    ''' Stores the offline-support flag in the saved settings and on the main control. It then
    ''' saves, passing only the restore-session settings and Nothing for the other arguments.
    ''' </summary>
    Public Sub SetOfflineSupportEvent_Handler(value As Boolean)
        Try

            Dim RestoreSessionSettings = _ElectionAppStateManager.GetRestoreSessionSettings()

            RestoreSessionSettings.OfflineSupport = value
            Me.MyElectionMainAppUserControl.OfflineSupport = value
            _ElectionAppStateManager.SaveState(Nothing, Nothing, RestoreSessionSettings, Nothing, Nothing)

        Catch ex As Exception
            HandleException(ex, "SetOfflineSupportEvent_Handler")
        End Try

    End Sub

    ''' <summary>
    ''' Sets the sort settings for the participant grid
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetSortingSettings()
        Try

            ' The whole settings object is read back, so only the four sort fields change before
            ' it is saved again.
            Dim RestoreSessionSettings = _ElectionAppStateManager.GetRestoreSessionSettings()

            RestoreSessionSettings.SortingOfflineColumn = Me.SortingOfflineColumn
            RestoreSessionSettings.SortOfflineDirection = Me.SortOfflineDirection

            RestoreSessionSettings.SortingOnlineColumn = Me.SortingOnlineColumn
            RestoreSessionSettings.SortOnlineDirection = Me.SortOnlineDirection

            ' Mirrors the window's sort fields onto the main control, so it holds the same sort
            ' that is being persisted.
            Me.MyElectionMainAppUserControl.SortingOfflineColumn = Me.SortingOfflineColumn
            Me.MyElectionMainAppUserControl.SortOfflineDirection = Me.SortOfflineDirection

            Me.MyElectionMainAppUserControl.SortingOnlineColumn = Me.SortingOnlineColumn
            Me.MyElectionMainAppUserControl.SortOnlineDirection = Me.SortOnlineDirection

            _ElectionAppStateManager.SaveState(Nothing, Nothing, RestoreSessionSettings, Nothing, Nothing)

        Catch ex As Exception
            HandleException(ex, "SetSortingSettings")
        End Try
    End Sub

    ''' <summary>
    ''' Updates the online sorting fields and reorders the online grids to match
    ''' </summary>
    Private Sub SetOnlineSortingColumn(_sortBy As String, _sortDirection As System.ComponentModel.ListSortDirection, _isOnlineTab As Boolean)

        Me.IsOnlineTab = _isOnlineTab
        Me.SortingOnlineColumn = If(_sortBy Is String.Empty, "Last Name", _sortBy)
        Me.SortOnlineDirection = _sortDirection

        ' The sort fields and saved settings are updated even when sorting is disabled; only the
        ' reordering of the grids is skipped.
        If SortingEnabled Then
            SortOnlineParticipantGrid(Me.IsOnlineTab)
        End If

        ' Persists after the sort is queued. The sort itself runs later on each control's
        ' dispatcher, so saving does not wait for it.
        SetSortingSettings()
    End Sub

    ''' <summary>
    ''' Updates the offline sorting fields and reorders the offline grids to match
    ''' </summary>
    Private Sub SetOfflineSortingColumn(_sortBy As String, _sortDirection As System.ComponentModel.ListSortDirection)

        Me.SortingOfflineColumn = If(_sortBy Is String.Empty, "DisplaySN", _sortBy)
        Me.SortOfflineDirection = _sortDirection
        ' As with the online variant, the fields are still saved when SortingEnabled is False.
        If SortingEnabled Then SortOfflineParticipantGrid()
        SetSortingSettings()
    End Sub


    ''' <summary>
    ''' Sorts the online participant grid based on the current settings.
    ''' </summary>
    ''' <remarks>Gets called when the Sort by column on the settings screen changes</remarks>
    Public Sub SortOnlineParticipantGrid(_isOnlineTab As Boolean)

        Try

            Me.IsOnlineTab = _isOnlineTab

            ' Controls whose grid type is ParticipantsGrid match neither branch and are not
            ' sorted. Every other grid type, including ParticipantAnswersGrid, gets the same
            ' online sort call.
            Dim allControls = GetAllElectionAppUserControls()
            For Each ctrl As ElectionAppControlLibrary.ElectionAppUserControl In allControls

                If ctrl.CurrentGridType <> ElectionAppControlLibrary.ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid AndAlso ctrl.CurrentGridType <> ElectionAppControlLibrary.ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid Then

                    ' BeginInvoke only queues the sort, so this method returns before any grid is
                    ' reordered. The lambda reads SortingOnlineColumn and SortOnlineDirection when
                    ' it runs, so a change made before then is what gets applied. Exceptions
                    ' thrown inside the queued lambda are not caught by this Try.
                    ctrl.Dispatcher.BeginInvoke(Sub() ctrl.SortOnlineParticipants(SortingOnlineColumn, SortOnlineDirection, True))

                ElseIf ctrl.CurrentGridType = ElectionAppControlLibrary.ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid Then

                    ctrl.Dispatcher.BeginInvoke(Sub()

                                                    ctrl.SortOnlineParticipants(SortingOnlineColumn, SortOnlineDirection, True)

                                                End Sub)

                End If

            Next

        Catch ex As Exception
            HandleException(ex, "SortOnlineParticipantGrid")
        End Try
    End Sub

    ''' <summary>
    ''' Sorts the offline participant grid based on the current settings.
    ''' </summary>
    ''' <remarks>Gets called when the Sort by column on the settings screen changes</remarks>
    Public Sub SortOfflineParticipantGrid()

        Try
            Dim allControls = GetAllElectionAppUserControls()
            For Each ctrl As ElectionAppControlLibrary.ElectionAppUserControl In allControls

                ' Same selection as the online version: ParticipantsGrid controls are skipped, and
                ' the rest get the offline sort on their own dispatcher.
                If ctrl.CurrentGridType <> ElectionAppControlLibrary.ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid AndAlso ctrl.CurrentGridType <> ElectionAppControlLibrary.ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid Then

                    ctrl.Dispatcher.BeginInvoke(Sub() ctrl.SortOfflineParticipant(SortingOfflineColumn, SortOfflineDirection))

                ElseIf ctrl.CurrentGridType = ElectionAppControlLibrary.ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid Then

                    ctrl.Dispatcher.BeginInvoke(Sub()

                                                    ctrl.SortOfflineParticipant(SortingOfflineColumn, SortOfflineDirection)

                                                End Sub)

                End If

            Next

        Catch ex As Exception
            HandleException(ex, "SortOfflineParticipantGrid")
        End Try
    End Sub

    Private Sub ScheduleParticipantGridSorting()
        ' When sorting is disabled, nothing is marked pending, so a later tick will not sort for
        ' this call.
        If Not SortingEnabled Then Return

        ' A DispatcherTimer ticks on the dispatcher of the thread that created it. Calls from
        ' other threads are therefore re-posted to the window's dispatcher, so the timer is
        ' created and restarted there.
        If Not Me.Dispatcher.CheckAccess() Then
            Me.Dispatcher.BeginInvoke(Sub()
                                          ScheduleParticipantGridSorting()
                                      End Sub)
            Return
        End If

        ' The timer is created lazily and only once. Background priority lets its ticks run after
        ' higher-priority UI work.
        If _ParticipantGridSortTimer Is Nothing Then
            _ParticipantGridSortTimer = New DispatcherTimer(DispatcherPriority.Background)
            _ParticipantGridSortTimer.Interval = TimeSpan.FromMilliseconds(ParticipantGridSortDebounceMs)
            AddHandler _ParticipantGridSortTimer.Tick,
                       AddressOf ParticipantGridSortTimer_Tick
        End If

        ' Stop followed by Start restarts the interval, so a burst of calls gives a single sort
        ' after the last one. With an interval of d, calls at 0, 100 and 250 ms give one tick at
        ' 250 + d.
        _ParticipantGridSortPending = True
        _ParticipantGridSortTimer.Stop()
        _ParticipantGridSortTimer.Start()
    End Sub

    Private Sub ParticipantGridSortTimer_Tick(sender As Object,
                                          e As EventArgs)
        ' The timer is stopped on every tick so it fires once per schedule. The queue check below
        ' restarts it explicitly when it has to wait.
        _ParticipantGridSortTimer.Stop()

        ' A tick with nothing pending, or with sorting turned off since scheduling, does nothing
        ' and leaves the timer stopped.
        If Not _ParticipantGridSortPending OrElse Not SortingEnabled Then Return

        'avoid sorting collections while batch op pending or in progress 

        If Not _ParticipantOpQueue.IsEmpty Then
            ' The timer is restarted while the operation queue still holds work, and the pending
            ' flag stays True. Sorting is retried one interval later until the queue is empty.
            _ParticipantGridSortTimer.Start()
            Return
        End If

        ' The flag is cleared before sorting. A schedule call made during the sort sets it again,
        ' and that sort is not lost.
        _ParticipantGridSortPending = False
        SetSortingState()
        ' A hybrid or online active control causes only the online sort, applied across all
        ' controls. With no active control, or an offline one, the offline sort runs.
        If MyActiveElectionAppUserControl IsNot Nothing AndAlso (MyActiveElectionAppUserControl.IsHybrid OrElse MyActiveElectionAppUserControl.OnlineSession) Then

            SortOnlineParticipantGrid(Me.IsOnlineTab)
            Return

        End If

        SortOfflineParticipantGrid()

    End Sub

    Public Sub UpdateParticipantGrid(Optional ParticipantUniqueId As String = "",
                                 Optional activeState As Integer = GridParticipant.ActiveStateEnumeration.NotActive)

        _LogerTest.LogInformation("UpdateParticipantGrid()", "Start")

        ' With no participant id, the full online list is pushed to every control, but only in an
        ' online session. The active control then reloads its current page of participants, unless
        ' it shows one of the two participant grid types.
        If String.IsNullOrEmpty(ParticipantUniqueId) Then
            If MyActiveElectionAppUserControl.OnlineSession Then
                Dim onlineParticipants = Me.ElectionParticipantListViewModel.GetParticipantList()
                GetAllElectionAppUserControls().ForEach(
                    Sub(ctrl)
                        ctrl.UpdateOnlineParticipantList(onlineParticipants)
                    End Sub)
            End If


            If Not {ElectionAppControlLibrary.ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid,
            ElectionAppControlLibrary.ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid
            }.Contains(MyActiveElectionAppUserControl.CurrentGridType) Then
                ' Reloads the same window of participants: the same first ordinal and the same
                ' count.
                MyActiveElectionAppUserControl.LoadParticipantView(MyActiveElectionAppUserControl.FirstParticipantOrdinalToDisplay, MyActiveElectionAppUserControl.NumberOfParticipantsToDisplay, False)
            End If


        Else

            'to avoid adding BindingList directly to the collection
            Dim destParticipants = MyActiveElectionAppUserControl.MyParticipants
            ' Hybrid sessions fetch the list with the online required column names; other sessions
            ' fetch the plain list.
            Dim participants As List(Of GridParticipant)
            If MyActiveElectionAppUserControl.IsHybrid Then
                participants = Me.ElectionParticipantListViewModel.GetHybridParticipantList(GetOnlineRequiredColumnNames())
            Else
                participants = Me.ElectionParticipantListViewModel.GetParticipantList()
            End If

            ' Transfer the ResponseState from the voting-grid grid or table control (always kept up to date)...
            Dim sourceActiveStates As Dictionary(Of String, GridParticipant) =
                                   destParticipants.ToDictionary(Function(p) p.KeypadSerialNumber, StringComparer.OrdinalIgnoreCase)
            ' The dictionary above needs keypad serial numbers that are unique regardless of case.
            ' ToDictionary throws on a duplicate, and nothing here catches it.
            For Each participant As GridParticipant In participants
                ' Only participants with a matching serial take the grid's ResponseState; the
                ' others keep their own.
                If sourceActiveStates.ContainsKey(participant.KeypadSerialNumber) Then participant.ResponseState = sourceActiveStates(participant.KeypadSerialNumber).ResponseState
            Next
            ' ...and then transfer everything from the participant-management page.
            Dim existingKeys = New HashSet(Of String)(destParticipants _
                                       .Where(Function(gp) gp.IsOnlineParticipant = True) _
                                       .Select(Function(gp) gp.KeypadSerialNumber))
            ' Participants already shown online in the active grid are dropped, all but the target,
            ' so its new state is still applied below.
            participants.RemoveAll(Function(p) existingKeys.Contains(p.KeypadSerialNumber) AndAlso p.ParticipantUniqueId <> ParticipantUniqueId)


            ' The target is matched with a case-sensitive comparison of ParticipantUniqueId. If no
            ' participant matches, the only work left is the town vote transfer.
            Dim targetParticipant = participants.FirstOrDefault(Function(p) p.ParticipantUniqueId = ParticipantUniqueId)

            If targetParticipant IsNot Nothing Then
                ' ActiveState is set on the item in the freshly fetched list. Only the Leave state
                ' pushes that list to the controls and schedules a sort.
                targetParticipant.ActiveState = activeState

                If activeState = GridParticipant.ActiveStateEnumeration.Leave Then
                    ' The list has already been trimmed. If the grid shows online A and B, the
                    ' fetched list holds A, B and C, and the target is B, then the controls
                    ' receive B and C.
                    GetAllElectionAppUserControls().ForEach(Sub(ctrl) ctrl.UpdateOnlineParticipantList(participants))
                    ScheduleParticipantGridSorting()
                End If
            End If
        End If

        ' Runs on both paths: the full refresh and the single-participant update.
        TransferTownVoteSettingsToParticipant()
        _LogerTest.LogInformation("UpdateParticipantGrid()", "End")

    End Sub

    ''' <summary>
    ''' The updates map keypad serial numbers to new active states. Each join batch holds key/value
    ''' rows describing one participant; its two flags are not read here.
    ''' </summary>
    Public Sub BatchUpdateParticipantGrid(updates As Dictionary(Of String, Integer), joins As List(Of (List(Of GetPLJoinSessionDataViewModel), Boolean, Boolean)))

        _LogerTest.LogInformation("BatchUpdateParticipantGrid()", "Start")

        ' With no work, the method returns early, and the end log entry is not written.
        If ((updates Is Nothing OrElse updates.Count = 0) AndAlso
        (joins Is Nothing OrElse joins.Count = 0)) Then

            Return

        End If

        Dim destParticipants As BindingList(Of GridParticipant) =
                MyActiveElectionAppUserControl.MyParticipants

        Dim affectedParticipants As New List(Of GridParticipant)


        ' Rows are looked up case-insensitively. As in UpdateParticipantGrid, duplicate serials
        ' make ToDictionary throw.
        Dim destByKey As Dictionary(Of String, GridParticipant) =
            destParticipants.ToDictionary(
                                        Function(p) p.KeypadSerialNumber,
                                        StringComparer.OrdinalIgnoreCase)
        If updates IsNot Nothing Then
            For Each kvp In updates
                Dim target As GridParticipant = Nothing
                ' Unknown serials are ignored. A row whose state already equals the new value is
                ' not collected; for example, a row already at 2 that receives 2 adds nothing.
                If destByKey.TryGetValue(kvp.Key, target) Then
                    If target.ActiveState <> kvp.Value Then
                        target.ActiveState = kvp.Value
                        affectedParticipants.Add(target)
                    End If
                End If
            Next
        End If


        If joins IsNot Nothing AndAlso joins.Count > 0 Then
            Dim Columns = ElectionParticipantListViewModel.AllColumns
            Dim NumericColumns = ElectionParticipantListViewModel.NumericColumns
            Dim SelectedColumns = ElectionParticipantListViewModel.SelectedColumns

            For Each joinBatch In joins

                Dim participantList = joinBatch.Item1

                ' The whole batch is keyed by the ParticipantUniqueId of its first row. An empty
                ' batch yields Nothing and is skipped.
                Dim uniqueId = participantList.FirstOrDefault()?.ParticipantUniqueId

                ' The unique id is checked against keypad serials, because online participants use
                ' their unique id as the serial, as set just below. Joins for participants already
                ' in the grid are dropped.
                If Not String.IsNullOrEmpty(uniqueId) AndAlso
                    Not destByKey.ContainsKey(uniqueId) Then

                    Dim newParticipant As GridParticipant = New GridParticipant()
                    newParticipant.IsOnlineParticipant = True
                    newParticipant.KeypadSerialNumber = uniqueId
                    newParticipant.KeypadSerialNumberStr = "Online"

                    ' Keys are case-insensitive, so the descriptor and weight lookups below ignore
                    ' case. Two rows with keys that differ only in case make ToDictionary throw.
                    Dim canonicalStringValues =
                         participantList.
                                    ToDictionary(
                                        Function(x) x.Key,
                                        Function(x) x.Value, StringComparer.OrdinalIgnoreCase)


                    Dim stringValue = String.Empty
                    Dim weight As Decimal
                    ' The weight is written with a "." decimal point whatever the local culture.
                    ' An empty or non-numeric weight is left unset, as a missing one is.
                    If (canonicalStringValues.TryGetValue("Weight", stringValue)) AndAlso Decimal.TryParse(stringValue, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, weight) Then
                        newParticipant.Weight = weight
                    End If

                    Dim fn = String.Empty
                    Dim ln = String.Empty
                    ' The first two selected columns supply first and last name. If the batch has
                    ' no value for a named column, TryGetValue sets the name to Nothing rather
                    ' than leaving it empty.
                    Dim fnCol As String = SelectedColumns.ElementAtOrDefault(0)
                    Dim lnCol As String = SelectedColumns.ElementAtOrDefault(1)
                    If Not String.IsNullOrEmpty(fnCol) Then
                        canonicalStringValues.TryGetValue(fnCol, fn)
                    End If
                    If Not String.IsNullOrEmpty(lnCol) Then
                        canonicalStringValues.TryGetValue(lnCol, ln)
                    End If
                    newParticipant.FirstName = fn
                    newParticipant.LastName = ln

                    newParticipant.FN = fn
                    newParticipant.LN = ln

                    ' Every known column gets a descriptor entry. A column missing from the batch
                    ' ends up as Nothing, because a failed TryGetValue resets stringValue.
                    For Each descriptor In Columns
                        stringValue = String.Empty
                        If canonicalStringValues.TryGetValue(descriptor, stringValue) Then
                            If NumericColumns.Contains(descriptor) OrElse descriptor = "Keypad ID" Then
                                ' Numeric columns and "Keypad ID" are left-padded with zeros to
                                ' seven characters: "42" becomes "0000042". Longer values are
                                ' unchanged, and empty ones stay empty.
                                stringValue = If(String.IsNullOrEmpty(stringValue), String.Empty, stringValue.PadLeft(7, "0"c))
                            End If
                        End If
                        newParticipant.Descriptors(descriptor) = stringValue
                    Next
                    affectedParticipants.Add(newParticipant)
                End If
            Next
        End If

        ' Changed rows and new participants go to every control in one top-up, followed by a
        ' single debounced sort.
        If affectedParticipants.Count > 0 Then

            GetAllElectionAppUserControls().ForEach(Sub(ctrl) ctrl.TopUpParticipants(affectedParticipants))
            ScheduleParticipantGridSorting()
        End If

        _LogerTest.LogInformation("BatchUpdateParticipantGrid()", "End")

    End Sub

    ''' <summary>
    ''' Copies properties from source to target.
    ''' 
    ''' Use with caution: copies all compatible public read/write properties.
    ''' </summary>
    ''' <remarks>Copy Properties For Grid Participant</remarks>
    Private Sub CopyProperties(source As Object, target As Object)
        ' Properties come from the source's runtime type. The target must be that type or derive
        ' from it, or SetValue throws.
        For Each prop In source.GetType().GetProperties()
            If prop.CanRead AndAlso prop.CanWrite Then
                prop.SetValue(target, prop.GetValue(source))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Refreshes the participant grid.
    ''' </summary>
    ''' <remarks>Copy Properties For Grid Participant, Refresh Participant Grid All Elections Window</remarks>
    Public Sub RefreshParticipants(TargetParticipants As List(Of PollModels.GridParticipant), Overwrite As Boolean)

        Dim AllElectionAppUserControls As List(Of ElectionAppControlLibrary.ElectionAppUserControl) = GetAllElectionAppUserControls()

        ' The sort state is refreshed once, before the loop. ApplySorting is then called with
        ' False, so it is not refreshed again for each control.
        If Me.SortingEnabled Then SetSortingState()

        For Each ctrl As ElectionAppControlLibrary.ElectionAppUserControl In AllElectionAppUserControls

            ' Votes are cleared before the participants are replaced, in each control.
            ctrl.ResetVotes()
            ctrl.SetParticipants(TargetParticipants, Overwrite)

            If Me.SortingEnabled Then ApplySorting(ctrl, False)

        Next

    End Sub

    Private Function GetAllElectionAppUserControls() As List(Of ElectionAppControlLibrary.ElectionAppUserControl)

        ' The list is not de-duplicated. A control referenced by two of these sources is processed
        ' twice by every fan-out.
        Dim controls As ElectionAppControlLibrary.ElectionAppUserControl() = {
            MyElectionAppUserControl,
            MyActiveElectionAppUserControl,
            If(Me.VotingGrid?.VotingGridElectionAppUserControl, Nothing),
            If(OperatorPanel?.ElectionAppUserControl, Nothing),
            If(Me.OperatorPanelViewModel?.MyActiveElectionAppUserControl, Nothing)
        }

        ' The optional controls are Nothing when their owner is Nothing and are filtered out here,
        ' so callers never see null entries.
        Return controls.Where(Function(ctrl) ctrl IsNot Nothing).ToList()

    End Function

    Private Sub ConfigureVoteFinalizationHooks()
        For Each ctrl In GetAllElectionAppUserControls()
            ' Only controls present at call time get the flush delegate. A control added later
            ' needs this method called again.
            ctrl.FlushPendingResponseOperationsAsync = AddressOf FlushOnlineResponseQueueAsync
        Next
    End Sub

    ''' <summary>
    ''' Sorts one control synchronously on the calling thread, unlike the grid-wide sorts, which
    ''' queue through each control's dispatcher.
    ''' </summary>
    Private Sub ApplySorting(control As ElectionAppControlLibrary.ElectionAppUserControl, Optional reloadSortingState As Boolean = True)

        If reloadSortingState Then SetSortingState()

        ' The choice of online or offline follows this control's own session type, not the active
        ' control's.
        If control.IsHybrid OrElse control.OnlineSession Then
            control.SortOnlineParticipants(SortingOnlineColumn, SortOnlineDirection, True)
            Return
        End If

        control.SortOfflineParticipant(SortingOfflineColumn, SortOfflineDirection)

    End Sub

#End Region

    Private Sub SetProjectorEnabled(value As Boolean)
        Try
            ' Failures are reported through HandleExceptionOnUiThread rather than HandleException.
            GetAllElectionAppUserControls().ForEach(Sub(ctrl) ctrl.IsProjectorViewEnabled = value)
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "SetProjectorEnabled")
        End Try
    End Sub

    Private Sub ShowReportsView()
        ' The reports view is set up and its tab selected before the main window is shown and
        ' focused. This window is hidden only after that.
        _RefMainWindow.SetupReportsViewForPresenter()
        _RefMainWindow.OnReportsTabSelected()
        _RefMainWindow.Show()
        _RefMainWindow.Focus()
        Me.Hide()
    End Sub

    Private Sub BackToAgendaEvent_Handler()
        MyElectionMainAppUserControl.IsAgendaScreen = True
        MyElectionMainAppUserControl.QuestionViewModel.IsAgendaTextBoxFocused = False
    End Sub

    Public Sub HideReportsView()
        ' Reverses ShowReportsView: the main window's reports view is reset and screenshot
        ' settings are saved before this window is shown again and the main window is hidden.
        _RefMainWindow.ResetReportsView()
        _RefMainWindow.ShowTabSelectedIndicator("Software")
        SaveScreenShotSettings()
        Me.Show()
        _RefMainWindow.HideLongOperationPopup()
        _RefMainWindow.Hide()
    End Sub

    Private Sub ApplyGridSettingsToAllEvent_Handler(gridSettings As ElectionAppControlLibrary.QuestionGridSettings, gridType As Object)

        ' gridType arrives as Object and is compared with the enum. Settings for ParticipantsGrid
        ' are also applied to, and saved for, ParticipantAnswersGrid before the settings for the
        ' given type itself.
        If gridType = ElectionAppControlLibrary.ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid Then
            MyElectionMainAppUserControl.QuestionViewModel.ApplyGridSettingsToAll(gridSettings, ElectionAppControlLibrary.ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid)
            _ElectionAppStateManager.GetTopicTypeGridSettings().UpdateGridSetting(ElectionAppControlLibrary.ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid, gridSettings)
        End If

        MyElectionMainAppUserControl.QuestionViewModel.ApplyGridSettingsToAll(gridSettings, CType(gridType, ElectionAppControlLibrary.ElectionAppEnums.VotingGridTypeEnum))
        _ElectionAppStateManager.GetTopicTypeGridSettings().UpdateGridSetting(CType(gridType, ElectionAppControlLibrary.ElectionAppEnums.VotingGridTypeEnum), gridSettings)

    End Sub

    Private Sub ApplyNoGridLayoutToAllEvent_Handler(NoGridLayout As List(Of String))
        MyElectionMainAppUserControl.QuestionViewModel.ApplyNoGridLayoutToAll(NoGridLayout)
    End Sub

    Private Sub ClearResponseConfimationUpdatedEvent_Hanlder(confirm As Boolean)
        Try
            If MyActiveElectionAppUserControl IsNot Nothing Then
                ' The flag is the inverse of confirm. The active control may be Nothing and is
                ' then skipped, while the main control is always updated.
                MyActiveElectionAppUserControl.DoNotConfirmResetPoll = Not confirm
            End If
            MyElectionMainAppUserControl.SetClearDataConfirm(confirm)
        Catch ex As Exception
            HandleException(ex, "ClearResponseConfimationUpdatedEvent_Hanlder")
        End Try
    End Sub



#Region "Sort query callback"




#End Region

End Class
End Namespace
