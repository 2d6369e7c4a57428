' Keeps the operator's view of session participants in three DataTables, joined, inactive and
' late-comer, each bound to its own grid. Batched joins and leaves can arrive from any thread.
' They are copied and applied on the WPF dispatcher, and rows move by position between the joined
' and inactive tables while two hash sets mirror the unique ids those tables hold. Every grid
' refresh request only sets a pending flag and restarts a 150 ms DispatcherTimer, so a burst of
' requests collapses into one rebind. Operator actions such as approving latecomers, blocking,
' kicking out or clearing are raised as events for other code to carry out. Tables must be built
' by InitializeHeaders, AddHeaders or InitializeDataTables before rows arrive, and the reset
' methods set them to Nothing, which turns batch updates into no-ops.
Imports System.Net.Http
Imports System.ComponentModel
Imports System.Management
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports ElectionAppControlLibrary
Imports HardwarePollingManager
Imports LoggingLibrary
Imports PollHubProxyForWPF
Imports Newtonsoft.Json
Imports CloudVoteAPIViewModels
Imports System.Windows.Threading
Imports System.ComponentModel.Design
''' <summary>
''' PropertyChanged is raised by the table and mode property setters, so XAML bindings to this
''' window see each table replacement, including replacement by Nothing.
''' </summary>
Public Class OperatorPanel
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Holds the last value passed to SetWindowOnTop; Topmost is the setting that actually takes
    ''' effect.
    ''' </summary>
    Private WindowOnTop As Boolean = False
    ''' <summary>
    ''' These start as empty storyboards and are replaced by the window resources of the same keys
    ''' in the Loaded handler. Popup or progress calls made before then run an empty timeline
    ''' instead of failing on Nothing.
    ''' </summary>
    Private _ShowLongOperationPopupStoryboard As New Storyboard
    Private _HideLongOperationPopupStoryboard As New Storyboard
    Private _ShowProgressBarStoryboard As New Storyboard
    Private _HideProgressBarStoryboard As New Storyboard
    ''' <summary>
    ''' Every log call in this window goes through this logger, either directly or through
    ''' HandleException and LogInformation.
    ''' </summary>
    Private _Loger As New Logging("OperatorPanel")
    ''' <summary>
    ''' The setter replaces the table reference and notifies bindings. BatchUpdateParticipants and
    ''' ApplyBatchUpdateParticipants treat a Nothing reference as a panel with no session, and the
    ''' current instance is the lock object for batch updates.
    ''' </summary>
    Public Property JoinedParticipants As DataTable
        Get
            Return _JoinedParticipants
        End Get
        Set(value As DataTable)
            _JoinedParticipants = value
            OnPropertyChanged("JoinedParticipants")
        End Set
    End Property
    ''' <summary>
    ''' This table can be Nothing while the joined table exists, as in offline speaker-queue mode,
    ''' so the batch, add and refresh paths check for Nothing before touching it.
    ''' </summary>
    Public Property InActiveParticipants As DataTable
        Get
            Return _InActiveParticipants
        End Get
        Set(value As DataTable)
            _InActiveParticipants = value
            OnPropertyChanged("InActiveParticipants")
        End Set
    End Property
    ''' <summary>
    ''' Rows here are matched to LateParticipantList entries through the LateParticipantHashString
    ''' column, which the late fixed-column list places at position 1.
    ''' </summary>
    Public Property LateParticipants As DataTable
        Get
            Return _LateParticipants
        End Get
        Set(value As DataTable)
            _LateParticipants = value
            OnPropertyChanged("LateParticipants")
        End Set
    End Property
    ''' <summary>
    ''' Setting True also starts the long-operation popup. Setting False only stores the value, so
    ''' the popup stays up until HideLongOperationPopup runs.
    ''' </summary>
    Public Property VotingClicked As Boolean
        Get
            Return _VotingClicked
        End Get
        Set(value As Boolean)
            _VotingClicked = value
            If value Then
                ShowLongOperationPopup()
            End If
            OnPropertyChanged("VotingClicked")
        End Set
    End Property
    ''' <summary>
    ''' Same popup behaviour as VotingClicked: True shows it, and False leaves the hiding to
    ''' HideLongOperationPopup.
    ''' </summary>
    Public Property IsOnlineSpeakerQueue As Boolean
        Get
            Return _IsOnlineSpeakerQueue
        End Get
        Set(value As Boolean)
            _IsOnlineSpeakerQueue = value
            If value Then
                ShowLongOperationPopup()
            End If
            OnPropertyChanged("IsOnlineSpeakerQueue")
        End Set
    End Property
    ''' <summary>
    ''' Unlike the two properties above, this one shows no popup. ClearSpeakerqueueResponse reads it
    ''' to choose the KeypadId column and an inactive flag for offline rows.
    ''' </summary>
    Public Property IsOflineSpeakerQueue As Boolean
        Get
            Return _IsOflineSpeakerQueue
        End Get
        Set(value As Boolean)
            _IsOflineSpeakerQueue = value
            OnPropertyChanged("IsOflineSpeakerQueue")
        End Set
    End Property
    ''' <summary>
    ''' Any assignment, True or False, also turns off full-screen grid mode. DataContext is typed
    ''' Object, so ShowGridOnFullScreen is resolved by late binding at run time, and the context
    ''' must expose that member or the setter throws.
    ''' </summary>
    Public Property IsAnonymousSession As Boolean
        Get
            Return _IsAnonymousSession
        End Get
        Set(value As Boolean)
            _IsAnonymousSession = value
            DataContext.ShowGridOnFullScreen = False
            OnPropertyChanged("IsAnonymousSession")
        End Set
    End Property

#Region " EVENTS "
    ''' <summary>
    ''' Raised both for real wheel events and for the synthetic ones that the Left and Right arrow
    ''' keys produce in the participant answers grid.
    ''' </summary>
    Event MyPreviewMouseWheelEvent(sender As Object, e As MouseWheelEventArgs)
    Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' The view model's IsLocallyApproved tells handlers where the approval came from: True from
    ''' the row and Approve All buttons, False from ApproveLatecomer.
    ''' </summary>
    Event ParticipantApproved(participant As ValidateParticipantViewModel)
    ''' <summary>
    ''' Carries the late-comer hash string, not a participant unique id.
    ''' </summary>
    Event ParticipantRejected(hashString As String)
    Event BlockParticipant(participantUniqueId As String)
    Event UnblockParticipant(participantUniqueId As String)
    ''' <summary>
    ''' Raised only after the operator confirms the kick-out popup.
    ''' </summary>
    Event ForceRemovePollingParticipant(participantUniqueId As String)
    Event KeyPressed(key As Object)
    ''' <summary>
    ''' IsActive is True for rows in the joined grid and False for inactive or offline rows. The
    ''' clear-all button sends the literal ClearAll with False.
    ''' </summary>
    Event ClearParticipant(participantUniqueId As String, IsActive As Boolean)
    ''' <summary>
    ''' Raised only when the operator ticks the checkbox that turns off future close confirmations.
    ''' </summary>
    Event CloseOperatorPanelConfirmed()
#End Region
#Region " EVENTS CALLERS"
    ''' <summary>
    ''' Public, so other code can notify bindings of any property by name.
    ''' </summary>
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
#End Region


    ''' <summary>
    ''' Parallel to the LateParticipants rows and matched by HashString. Add and remove paths set
    ''' the late-comer count label from this list's count, while the debounced refresh sets it from
    ''' the table's row count.
    ''' </summary>
    Public Property LateParticipantList As New List(Of ValidateParticipantViewModel)
    Public Property OnlineSession As Boolean = True
    ''' <summary>
    ''' When False, a close request hides the window at once without showing the confirmation popup.
    ''' </summary>
    Public Property ShowCloseConfirmation As Boolean = True
    ''' <summary>
    ''' Header names from InitializeHeaders, AddHeaders or offline setup. FilterQueryMaker searches
    ''' only the columns named here.
    ''' </summary>
    Public Property ColumnValues As List(Of String)
    ''' <summary>
    ''' Built by the field initializers. List order is the ordinal each visible fixed column
    ''' receives, and other methods read row values by those positions: unique id at 1, blocked at
    ''' 2, group blocked at 3.
    ''' </summary>
    Public Property ParticipantTableFixedColumns As List(Of ParticipantTableFixedColumnsViewModel) = SetParticipantTableFixedColumns()
    Public Property LateParticipantTableFixedColumns As List(Of ParticipantTableFixedColumnsViewModel) = SetLateParticipantTableFixedColumns()
    Private Property NoOfJoinedParticipants As Object = 0
    ''' <summary>
    ''' Holds the id picked by a kick-out or clear button until the confirmation handler raises its
    ''' event. Cancelling the kick-out resets it to empty.
    ''' </summary>
    Private Property ParticipantUniqueId As String = String.Empty

    Private _JoinedParticipants As DataTable
    Private _InActiveParticipants As DataTable
    Private _LateParticipants As DataTable
    Private _VotingClicked As Boolean = False
    Private _IsOnlineSpeakerQueue As Boolean = False
    Private _IsOflineSpeakerQueue As Boolean = False
    Private _IsAnonymousSession As Boolean = False

    ''' <summary>
    ''' These sets mirror the ParticipantUniqueId values in the joined and inactive tables, so joins
    ''' and leaves can test membership without scanning rows. The paths that add or remove such a
    ''' row update the matching set, and a set is cleared whenever its table is recreated.
    ''' </summary>
    Private _JoinedParticipantIds As New HashSet(Of String)
    Private _InactiveParticipantIds As New HashSet(Of String)
    ''' <summary>
    ''' Created on first use on the UI thread and then reused.
    ''' </summary>
    Private _ParticipantGridRefreshTimer As DispatcherTimer
    ''' <summary>
    ''' Pending flags collect refresh requests between ticks and are consumed by the next timer
    ''' tick.
    ''' </summary>
    Private _RefreshJoinedParticipantsPending As Boolean
    Private _RefreshLateParticipantsPending As Boolean
    Private _RefreshInactiveParticipantsPending As Boolean
    ''' <summary>
    ''' Quiet period after the last refresh request. Requests at 0, 100 and 200 ms each restart the
    ''' timer, so a single refresh runs at about 350 ms.
    ''' </summary>
    Private Const ParticipantGridRefreshDebounceMs As Integer = 150


    ''' <summary>
    ''' Each join tuple holds the participant's step list, the blocked flag and the group-blocked
    ''' flag. Callers may be on any thread; this method only checks the panel, copies the lists and
    ''' hands the work to the dispatcher.
    ''' </summary>
    Public Sub BatchUpdateParticipants(joins As List(Of (List(Of GetPLJoinSessionDataViewModel), Boolean, Boolean)),
                                       leaves As List(Of String))
        Try
            ' Fast guard before dispatch: never join a UI queue behind a closing panel.
            If JoinedParticipants Is Nothing Then
                Return
            End If
            ' ToList makes new lists, so a caller that clears or refills its own lists after this
            ' returns does not change a batch still waiting in the dispatcher queue. The view
            ' models inside are shared, not copied.
            Dim joinSnapshot As List(Of (List(Of GetPLJoinSessionDataViewModel), Boolean, Boolean)) = joins.ToList()
            Dim leaveSnapshot As List(Of String) = leaves.ToList()

            ' On the UI thread the batch is applied before this returns. From other threads
            ' BeginInvoke queues the batch and returns at once, so the tables may not yet reflect
            ' it when the caller continues.
            If Application.Current.Dispatcher.CheckAccess() Then
                ApplyBatchUpdateParticipants(joinSnapshot, leaveSnapshot)
            Else
                Application.Current.Dispatcher.BeginInvoke(Sub() ApplyBatchUpdateParticipants(joinSnapshot, leaveSnapshot))
            End If
        Catch ex As Exception
            HandleException(ex, "BatchUpdateParticipants")
        End Try
    End Sub

    ''' <summary>
    ''' Checks JoinedParticipants again because a reset can run between queueing and execution.
    ''' Joins are handled before leaves, so an id that appears in both lists of one batch ends in
    ''' the inactive table: the join adds it to the joined set and the leave then moves it.
    ''' </summary>
    Private Sub ApplyBatchUpdateParticipants(joins As List(Of (List(Of GetPLJoinSessionDataViewModel), Boolean, Boolean)),
                                             leaves As List(Of String))
        If JoinedParticipants IsNot Nothing Then
            Dim shouldRefreshInactive As Boolean = False
            ' Log lines are collected here and written only after the lock is released.
            Dim logEntries As List(Of KeyValuePair(Of String, String)) = New List(Of KeyValuePair(Of String, String))()

            Try
                ' Locks the current JoinedParticipants instance for the whole update of both
                ' tables.
                SyncLock JoinedParticipants
                    Try
                        ' BeginLoadData turns off notifications, index upkeep and constraint
                        ' checks until EndLoadData runs in the Finally block. EndLoadData
                        ' re-checks constraints such as the primary key, and a violation found
                        ' there throws into the outer Catch, skipping the logging and refresh.
                        JoinedParticipants.BeginLoadData()
                        If InActiveParticipants IsNot Nothing Then
                            InActiveParticipants.BeginLoadData()
                        End If

                        If joins.Count > 0 Then
                            ' Fixed columns must exist before the rows below write them by name.
                            AddParticipantTableFixedColumns(DorravoCloudVoteEnums.ParticipantTables.ActiveParticipants)
                            For Each join As (List(Of GetPLJoinSessionDataViewModel), Boolean, Boolean) In joins
                                Dim participantSteps = join.Item1

                                ' A join with no steps is skipped, because its ids come from the
                                ' first step.
                                If participantSteps Is Nothing OrElse participantSteps.Count = 0 Then Continue For
                                Dim joinedUniqueId As String = participantSteps(0).ParticipantUniqueId

                                ' A repeated join for an id already in the joined set adds
                                ' nothing, which keeps primary-key duplicates out of the table.
                                If _JoinedParticipantIds.Contains(joinedUniqueId) Then Continue For

                                Dim newRow As DataRow = JoinedParticipants.NewRow()
                                newRow("PollingParticipantId") = participantSteps(0).PollingParticipantId
                                newRow("ParticipantUniqueId") = joinedUniqueId
                                newRow("IsParticipantBlocked") = join.Item2
                                newRow("IsParticipantGroupBlocked") = join.Item3

                                ' Only operator-visible steps become cells. A key not yet in the
                                ' table is appended as a new column at the end, and the later
                                ' refresh rebinds the grid because its column count no longer
                                ' matches.
                                For Each [step] In participantSteps
                                    If [step].IsOperatorVisible AndAlso Not JoinedParticipants.Columns.Contains([step].Key) Then
                                        JoinedParticipants.Columns.Add([step].Key)
                                    End If
                                    If [step].IsOperatorVisible Then
                                        newRow([step].Key) = [step].Value
                                    End If
                                Next

                                JoinedParticipants.Rows.Add(newRow)
                                _JoinedParticipantIds.Add(joinedUniqueId)
                                logEntries.Add(New KeyValuePair(Of String, String)("ParticipantJoined()", " Participant Key : " + joinedUniqueId))

                                ' Remove any previous inactive entry for this participant
                                If InActiveParticipants IsNot Nothing AndAlso _InactiveParticipantIds.Contains(joinedUniqueId) Then
                                    Dim existingInactive = InActiveParticipants.AsEnumerable().FirstOrDefault(Function(r) r("ParticipantUniqueId").ToString().Equals(joinedUniqueId))
                                    If existingInactive IsNot Nothing Then
                                        InActiveParticipants.Rows.Remove(existingInactive)
                                        _InactiveParticipantIds.Remove(joinedUniqueId)
                                        shouldRefreshInactive = True
                                    End If
                                End If
                            Next
                        End If

                        ' Leaves need the fixed columns on the inactive table too, so that its
                        ' ordinals match the joined table's before rows are copied by position.
                        If leaves.Count > 0 Then
                            If InActiveParticipants IsNot Nothing Then
                                AddParticipantTableFixedColumns(DorravoCloudVoteEnums.ParticipantTables.InactiveParticipants)
                            End If
                            For Each leave In leaves
                                If String.IsNullOrWhiteSpace(leave) Then Continue For
                                ' An id that is not currently joined, whether it was never seen or
                                ' has already moved, is ignored.
                                If Not _JoinedParticipantIds.Contains(leave) Then Continue For

                                Dim existingRow As DataRow = Nothing
                                ' Rows.Find needs a primary key, which exists only when the header
                                ' list contained ParticipantUniqueId; otherwise the rows are
                                ' scanned.
                                If JoinedParticipants.PrimaryKey.Length > 0 Then
                                    existingRow = JoinedParticipants.Rows.Find(leave)
                                Else
                                    existingRow = JoinedParticipants.AsEnumerable().FirstOrDefault(Function(r) r("ParticipantUniqueId").ToString().Equals(leave))
                                End If

                                If existingRow Is Nothing Then Continue For

                                ' Values are captured before the row leaves the joined table, so
                                ' they can be copied into the inactive row afterwards.
                                Dim rowValues = existingRow.ItemArray.Clone()
                                logEntries.Add(New KeyValuePair(Of String, String)("ParticipantLeft()", " Participant Key : " + leave))
                                JoinedParticipants.Rows.Remove(existingRow)
                                _JoinedParticipantIds.Remove(leave)

                                If InActiveParticipants IsNot Nothing AndAlso Not _InactiveParticipantIds.Contains(leave) Then
                                    ' The row is copied by position, so the inactive table must
                                    ' have the same columns in the same order as the joined table.
                                    ' InitializeHeaders adds the same header list to both tables,
                                    ' and both use ParticipantTableFixedColumns, which keeps the
                                    ' fixed columns at matching ordinals. Columns that joins added
                                    ' to the joined table alone are added here in the same order.
                                    For Each column As DataColumn In JoinedParticipants.Columns
                                        If Not InActiveParticipants.Columns.Contains(column.ColumnName) Then InActiveParticipants.Columns.Add(column.ColumnName)
                                    Next
                                    Dim inactiveRow = InActiveParticipants.NewRow()
                                    ' ItemArray assigns values by position, so column k of the
                                    ' joined row lands in column k of the inactive row.
                                    inactiveRow.ItemArray = rowValues
                                    InActiveParticipants.Rows.Add(inactiveRow)
                                    _InactiveParticipantIds.Add(leave)
                                    shouldRefreshInactive = True
                                End If
                            Next
                        End If
                    Finally
                        ' EndLoadData runs even after an exception, so neither table is left in
                        ' load mode.
                        JoinedParticipants.EndLoadData()
                        If InActiveParticipants IsNot Nothing Then
                            InActiveParticipants.EndLoadData()
                        End If
                    End Try
                End SyncLock

                For Each entry In logEntries
                    _Loger.LogInformation(entry.Key, entry.Value)
                Next

                ' The joined grid is refreshed for every batch, while the inactive grid is
                ' refreshed only when a row entered or left it.
                UpdateJoinedParticipantDataGridView()
                If shouldRefreshInactive Then
                    UpdateInactiveParticipantDataGridView()
                End If
            Catch ex As Exception
                HandleException(ex, "ApplyBatchUpdateParticipants")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Handles an approval that arrives from outside the window. The entry is marked not locally
    ''' approved and removed from the late table and list, and only then announced, so handlers see
    ''' the list without it. An unknown hash string does nothing.
    ''' </summary>
    Public Sub ApproveLatecomer(hashString As String)
        Try
            Dim participant = LateParticipantList.Where(Function(x) x.HashString = hashString).FirstOrDefault
            If participant Is Nothing Then Exit Sub
            participant.IsLocallyApproved = False
            RemoveLateParticipant(hashString)
            RaiseEvent ParticipantApproved(participant)
            ' Non-blank values are joined with a bar, so the values Ann, blank and Lee are logged
            ' as Ann|Lee.
            Dim approvedParticipantData = String.Join("|", participant.ParticipantData.
                                                           Where(Function(p) Not String.IsNullOrWhiteSpace(p.Value)).
                                                           Select(Function(x) x.Value).ToArray)
            LogInformation("Late comer request (" & approvedParticipantData & ") approved at " & DateTime.Now, "ApproveLatecomer")
            UpdateLateParticipantDataGridView()
        Catch ex As Exception
            HandleException(ex, "ApproveLatecomer")
        End Try
    End Sub
    ''' <summary>
    ''' Needs the KeypadId, First Name, Last Name and Category columns that SetForOflineSpeakerQueue
    ''' adds. On any other table the name lookups throw and the error is only logged. Offline rows
    ''' bypass the id sets, so a repeated key produces a second row.
    ''' </summary>
    Public Sub AddOfflineParticipantsList(ByVal ParticipantKey As String, ByVal FirstName As String, ByVal LastName As String, Category As String)

        Try
            InitializeDataTables()
            Dim RowJoinedParticipants As DataRow
            RowJoinedParticipants = JoinedParticipants.NewRow
            RowJoinedParticipants("KeypadId") = ParticipantKey
            RowJoinedParticipants("First Name") = FirstName
            RowJoinedParticipants("Last Name") = LastName
            RowJoinedParticipants("Category") = Category
            JoinedParticipants.Rows.Add(RowJoinedParticipants)
            UpdateJoinedParticipantDataGridView()


        Catch ex As Exception
            HandleException(ex, "AddOfflineParticipantsList")
        End Try

    End Sub
    ''' <summary>
    ''' Stores the flag and mirrors it onto the window's Topmost property.
    ''' </summary>
    Public Sub SetWindowOnTop(WindowOnTop As Boolean)
        Me.WindowOnTop = WindowOnTop
        If WindowOnTop Then
            Me.Topmost = True
        Else
            Me.Topmost = False
        End If

    End Sub

    ''' <summary>
    ''' Adds the table's visible fixed columns that are missing, each moved to its index in the
    ''' fixed list. The counter also advances for hidden entries, so positions follow the list: for
    ''' the joined list that gives PollingParticipantId 0, ParticipantUniqueId 1 and the two Boolean
    ''' block flags 2 and 3. A column already present keeps its current position. Errors are logged,
    ''' not thrown, so callers carry on.
    ''' </summary>
    Public Sub AddParticipantTableFixedColumns(participantTableType As DorravoCloudVoteEnums.ParticipantTables)
        Try
            Dim activeDT As DataTable = GetActiveParticipantTable(participantTableType)
            Dim activeFC As List(Of ParticipantTableFixedColumnsViewModel) = GetActiveFixedColumns(participantTableType)
            Dim colOrdinal As Integer = 0

            For Each fixedColumn As ParticipantTableFixedColumnsViewModel In activeFC
                If fixedColumn.IsVisible Then
                    If fixedColumn.IsCheckbox Then
                        If Not activeDT.Columns.Contains(fixedColumn.ColumnName) Then activeDT.Columns.Add(fixedColumn.ColumnName, GetType(Boolean)).SetOrdinal(colOrdinal)
                    Else
                        If Not activeDT.Columns.Contains(fixedColumn.ColumnName) Then activeDT.Columns.Add(fixedColumn.ColumnName).SetOrdinal(colOrdinal)
                    End If
                End If
                colOrdinal += 1
            Next


        Catch ex As Exception
            HandleException(ex, "AddParticipantTableFixedColumns")
        End Try
    End Sub

    ''' <summary>
    ''' ActiveParticipants maps to the joined table, InactiveParticipants to the inactive one, and
    ''' any other value to the late table.
    ''' </summary>
    Private Function GetActiveParticipantTable(participantTableType As DorravoCloudVoteEnums.ParticipantTables) As DataTable
        Try
            Return If(
                participantTableType = DorravoCloudVoteEnums.ParticipantTables.ActiveParticipants,
                JoinedParticipants,
                If(
                    participantTableType = DorravoCloudVoteEnums.ParticipantTables.InactiveParticipants,
                    InActiveParticipants,
                    LateParticipants
                )
            )
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The joined and inactive tables share one fixed list, which gives both the same fixed
    ''' ordinals for the positional row copy; any other value maps to the late list.
    ''' </summary>
    Private Function GetActiveFixedColumns(participantTableType As DorravoCloudVoteEnums.ParticipantTables) As List(Of ParticipantTableFixedColumnsViewModel)
        Try
            Return If(
                participantTableType = DorravoCloudVoteEnums.ParticipantTables.ActiveParticipants,
                ParticipantTableFixedColumns,
                If(
                    participantTableType = DorravoCloudVoteEnums.ParticipantTables.InactiveParticipants,
                    ParticipantTableFixedColumns,
                    LateParticipantTableFixedColumns
                )
            )
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Expects values in joined-table column order, with the unique id at position 1. An empty or
    ''' already inactive id adds no row, but a refresh is still scheduled.
    ''' </summary>
    Public Sub AddInactiveParticipant(participantRowItemArray As Object)
        Try
            If participantRowItemArray Is Nothing OrElse InActiveParticipants Is Nothing Then Exit Sub
            AddParticipantTableFixedColumns(DorravoCloudVoteEnums.ParticipantTables.InactiveParticipants)

            ' Extract ParticipantUniqueId (index 1 in the row array)
            Dim uniqueId As String = participantRowItemArray(1)?.ToString()
            If Not String.IsNullOrEmpty(uniqueId) AndAlso Not _InactiveParticipantIds.Contains(uniqueId) Then
                Dim inactiveRow As DataRow = InActiveParticipants.NewRow()
                inactiveRow.ItemArray = participantRowItemArray
                InActiveParticipants.Rows.Add(inactiveRow)
                _InactiveParticipantIds.Add(uniqueId)
            End If
            UpdateInactiveParticipantDataGridView()
        Catch ex As Exception
            HandleException(ex, "AddInactiveParticipant")
        End Try
    End Sub

    ''' <summary>
    ''' Removes the inactive row for an id. Blank ids and ids that are not in the inactive set are
    ''' ignored.
    ''' </summary>
    Public Sub RemoveInactiveParticipant(participantUniqueId As String)
        Try
            If String.IsNullOrWhiteSpace(participantUniqueId) Then Exit Sub
            SyncLock InActiveParticipants
                If InActiveParticipants Is Nothing OrElse InActiveParticipants.Rows.Count = 0 Then Exit Sub
                If _InactiveParticipantIds.Contains(participantUniqueId) Then
                    Dim participantRow As DataRow = Nothing
                    ' Find is used when the primary key exists. Otherwise a Select filter is
                    ' built, with single quotes doubled, so an id a'b becomes 'a''b' inside the
                    ' expression.
                    If InActiveParticipants.PrimaryKey.Length > 0 AndAlso InActiveParticipants.Columns.Contains("ParticipantUniqueId") Then
                        participantRow = InActiveParticipants.Rows.Find(participantUniqueId)
                    Else
                        If Not InActiveParticipants.Columns.Contains("ParticipantUniqueId") Then Exit Sub
                        Dim results() As DataRow = InActiveParticipants.Select(String.Format("ParticipantUniqueId = '{0}'", Replace(participantUniqueId, "'", "''")))
                        If results IsNot Nothing AndAlso results.Length > 0 Then participantRow = results(0)
                    End If

                    If participantRow IsNot Nothing Then
                        ' Delete on a detached row would throw, so it is called only for rows that
                        ' are still attached.
                        If participantRow.RowState <> DataRowState.Detached Then
                            participantRow.Delete()
                        End If
                        _InactiveParticipantIds.Remove(participantUniqueId)
                    End If
                End If
            End SyncLock
            UpdateInactiveParticipantDataGridView()
        Catch ex As Exception
            HandleException(ex, "RemoveInactiveParticipant")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a late-comer row and its list entry, and requires LateParticipants to exist. The
    ''' Selection cell copies the current Select All state, so a late-comer who arrives while it is
    ''' checked is included in the next Approve All or Reject All. Participant data keys not yet in
    ''' the table become new columns.
    ''' </summary>
    Public Sub AddLateParticipant(vpvm As ValidateParticipantViewModel)
        Try
            AddParticipantTableFixedColumns(DorravoCloudVoteEnums.ParticipantTables.LateComerParticipants)
            LateParticipantList.Add(vpvm)
            Dim lateParticipantRow = LateParticipants.NewRow
            Dim lateParticipant As List(Of ValidateParticipantHelperViewModel) = vpvm.ParticipantData
            lateParticipantRow.Item("LateParticipantHashString") = vpvm.HashString
            lateParticipantRow.Item("Selection") = SelectAllButton.IsChecked
            For Each participant As ValidateParticipantHelperViewModel In lateParticipant
                If Not LateParticipants.Columns.Contains(participant.Key) Then
                    LateParticipants.Columns.Add(participant.Key)
                End If
                lateParticipantRow.Item(participant.Key) = participant.Value
            Next
            LateParticipants.Rows.Add(lateParticipantRow)
            UpdateLateParticipantDataGridView()
            ' The label is set from the list count now; the debounced refresh later overwrites it
            ' with the table's row count.
            LateComerNumber.Text = LateParticipantList.Count.ToString
            Dim successParticipantData = String.Join("|", vpvm.ParticipantData.
                                                         Where(Function(p) Not String.IsNullOrWhiteSpace(p.Value)).
                                                         Select(Function(x) x.Value).ToArray)
            LogInformation("Late comer request (" & successParticipantData & ") received at " & DateTime.Now, "RequestOperatorForLatecomerApproval")
        Catch ex As Exception
            HandleException(ex, "AddLateParticipant")
        End Try

    End Sub
    ''' <summary>
    ''' Each row's button has the row's DataRowView as its DataContext. Position 1 of the row is the
    ''' LateParticipantHashString fixed column.
    ''' </summary>
    Private Sub ApproveParticipantBtnClick(sender As Object, eventArgs As RoutedEventArgs)
        Try
            Dim clickedButton As Button = CType(sender, Button)
            Dim rowView = TryCast(clickedButton?.DataContext, DataRowView)
            If rowView Is Nothing Then Exit Sub
            Dim hashString As String = TryCast(rowView.Row.ItemArray(1), String)
            If String.IsNullOrWhiteSpace(hashString) Then Exit Sub
            ' The row is removed here directly rather than through RemoveLateParticipant, and the
            ' entry is marked locally approved before the event is raised.
            If LateParticipants IsNot Nothing AndAlso rowView.Row IsNot Nothing Then LateParticipants.Rows.Remove(rowView.Row)
            Dim participant = LateParticipantList.FirstOrDefault(Function(x) x.HashString = hashString)
            If participant Is Nothing Then Exit Sub
            participant.IsLocallyApproved = True
            LateParticipantList.Remove(participant)
            LateComerNumber.Text = LateParticipantList.Count.ToString()
            RaiseEvent ParticipantApproved(participant)
            Dim approvedParticipantData = String.Join("|", participant.ParticipantData.
                                                            Where(Function(p) Not String.IsNullOrWhiteSpace(p.Value)).
                                                            Select(Function(x) x.Value))
            ' Nothing is logged when every participant value is blank.
            If Not String.IsNullOrWhiteSpace(approvedParticipantData) Then LogInformation($"Late comer request ({approvedParticipantData}) approved at {DateTime.Now}", "ApproveParticipantBtnClick")
        Catch ex As Exception
            HandleException(ex, "ApproveParticipantBtnClick")
        End Try
    End Sub
    ''' <summary>
    ''' Rejection goes through RemoveLateParticipant, which removes the row and the list entry and
    ''' updates the count before the event is raised.
    ''' </summary>
    Private Sub RejectParticipantBtnClick(sender As Object, eventArgs As RoutedEventArgs)
        Try
            Dim clickedButton As Button = CType(sender, Button)
            Dim rowView = TryCast(clickedButton?.DataContext, DataRowView)
            If rowView Is Nothing Then Exit Sub
            Dim hashString As String = TryCast(rowView.Row.ItemArray(1), String)
            If String.IsNullOrWhiteSpace(hashString) Then Exit Sub
            RemoveLateParticipant(hashString)
            _Loger.LogInformation("LatecomerRejected()", " Participant Key : " + hashString)
            RaiseEvent ParticipantRejected(hashString)
        Catch ex As Exception
            HandleException(ex, "RejectParticipantBtnClick")
        End Try
    End Sub


    ''' <summary>
    ''' Stop then Begin restarts the storyboard from its start even if it is already running.
    ''' BeginInvoke lets this be called from any thread.
    ''' </summary>
    Private Sub BeginHideProgressBarStoryboard()
        Try
            Application.Current.Dispatcher.BeginInvoke(Sub()
                                                           _HideProgressBarStoryboard.Stop()
                                                           _HideProgressBarStoryboard.Begin()
                                                       End Sub)
        Catch ex As Exception
            HandleException(ex, "BeginHideProgressBarStoryboard")
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors BeginHideProgressBarStoryboard using the show storyboard.
    ''' </summary>
    Private Sub BeginShowProgressBarStoryboard()
        Try
            Application.Current.Dispatcher.BeginInvoke(Sub()
                                                           _ShowProgressBarStoryboard.Stop()
                                                           _ShowProgressBarStoryboard.Begin()
                                                       End Sub)
        Catch ex As Exception
            HandleException(ex, "BeginShowProgressBarStoryboard")
        End Try
    End Sub
    ''' <summary>
    ''' True while the long-operation popup is meant to be shown; a close request while it is set
    ''' only hides the popup. It is stored as Object but holds only Boolean values.
    ''' </summary>
    Private _longPopUpOperation As Object = False

    ''' <summary>
    ''' Sets Visibility directly rather than through the dispatcher, so it must run on the UI
    ''' thread, unlike the storyboard calls it makes.
    ''' </summary>
    Private Sub ShowLongOperationPopup()
        _longPopUpOperation = True
        LongOperationPopup.Visibility = Visibility.Visible ' Ensure popup is visible before animation
        BeginShowLongOperationPopupStoryboard()
    End Sub

    ''' <summary>
    ''' The flag is cleared at once, but the popup is collapsed only when the hide storyboard
    ''' completes. The progress bar's hide storyboard runs alongside.
    ''' </summary>
    Public Sub HideLongOperationPopup()
        _longPopUpOperation = False

        BeginHideLongOperationPopupStoryboard()
        BeginHideProgressBarStoryboard()
    End Sub

    Private Sub BeginShowLongOperationPopupStoryboard()
        ' Disconnect first to prevent stacking handlers
        RemoveHandler _ShowLongOperationPopupStoryboard.Completed, AddressOf ShowLongOperationPopupAnimationCompleted
        AddHandler _ShowLongOperationPopupStoryboard.Completed, AddressOf ShowLongOperationPopupAnimationCompleted
        ' The handler change happens on the caller's thread, while the storyboard restart is
        ' queued to the dispatcher. The progress bar's show storyboard starts with it.
        Application.Current.Dispatcher.BeginInvoke(Sub()
                                                       _ShowLongOperationPopupStoryboard.Stop()
                                                       _ShowLongOperationPopupStoryboard.Begin()
                                                   End Sub)
        BeginShowProgressBarStoryboard()
    End Sub

    Private Sub HideAnimationCompleted(sender As Object, e As EventArgs)
        ' Called when the Hide animation completes
        LongOperationPopup.Visibility = Visibility.Collapsed
    End Sub

    Private Sub ShowLongOperationPopupAnimationCompleted(sender As Object, e As EventArgs)
        ' Ensure the popup remains visible after the Show animation completes
        LongOperationPopup.Visibility = Visibility.Visible
    End Sub

    ''' <summary>
    ''' Unlike the show path, the handler is rewired inside the dispatched lambda, so the change
    ''' happens on the UI thread just before the restart.
    ''' </summary>
    Private Sub BeginHideLongOperationPopupStoryboard()
        Try
            Application.Current.Dispatcher.BeginInvoke(Sub()
                                                           ' Connect to the completed event to set Visibility after animation completes
                                                           RemoveHandler _HideLongOperationPopupStoryboard.Completed, AddressOf HideAnimationCompleted
                                                           AddHandler _HideLongOperationPopupStoryboard.Completed, AddressOf HideAnimationCompleted
                                                           _HideLongOperationPopupStoryboard.Stop()
                                                           _HideLongOperationPopupStoryboard.Begin()
                                                       End Sub)

        Catch ex As Exception
            HandleException(ex, "BeginHideLongOperationPopupStoryboard")
        End Try
    End Sub
    ''' <summary>
    ''' Despite the parameter name, the value is a late-comer hash string, matched against the
    ''' LateParticipantHashString column and the list entries' HashString. The row and the list
    ''' entry are removed independently: a row with no list entry is still removed, and then nothing
    ''' is logged.
    ''' </summary>
    Public Sub RemoveLateParticipant(participantUniqueId As String)
        Try
            If LateParticipants Is Nothing OrElse String.IsNullOrWhiteSpace(participantUniqueId) Then Exit Sub
            ' Quotes are doubled for the filter expression, so a hash a'b is matched as 'a''b'.
            Dim rows() As DataRow = LateParticipants.Select(String.Format("LateParticipantHashString = '{0}'", Replace(participantUniqueId, "'", "''")))
            ' The colon puts the refresh inside the single-line If, so a refresh is scheduled only
            ' when a row was found. Only the first match is removed.
            If rows.Any Then LateParticipants.Rows.Remove(rows(0)) : UpdateLateParticipantDataGridView()
            Dim participant = LateParticipantList.FirstOrDefault(Function(x) x.HashString = participantUniqueId)
            If participant Is Nothing Then Exit Sub
            LateParticipantList.Remove(participant)
            LateComerNumber.Text = LateParticipantList.Count.ToString()
            Dim lateParticipantData = String.Join("|", participant.ParticipantData.
                                                        Where(Function(p) Not String.IsNullOrWhiteSpace(p.Value)).
                                                        Select(Function(x) x.Value))
            If Not String.IsNullOrWhiteSpace(lateParticipantData) Then LogInformation($"Late comer request ({lateParticipantData}) removed at {DateTime.Now}", "RemoveLateParticipant")
        Catch ex As Exception
            HandleException(ex, "RemoveLateParticipant")
        End Try
    End Sub
    ''' <summary>
    ''' The three Update methods only mark one grid as pending; the rebind itself happens on the
    ''' next timer tick.
    ''' </summary>
    Private Sub UpdateJoinedParticipantDataGridView()
        Try
            ScheduleParticipantGridRefresh(True, False, False)
        Catch ex As Exception
            HandleException(ex, "UpdateJoinedParticipantDataGridView")
        End Try

    End Sub
    Private Sub UpdateLateParticipantDataGridView()
        Try
            ScheduleParticipantGridRefresh(False, True, False)
        Catch ex As Exception
            HandleException(ex, "UpdateLateParticipantDataGridView")
        End Try

    End Sub
    Private Sub UpdateInactiveParticipantDataGridView()
        Try
            ScheduleParticipantGridRefresh(False, False, True)
        Catch ex As Exception
            HandleException(ex, "UpdateInactiveParticipantDataGridView")
        End Try

    End Sub

    ''' <summary>
    ''' Callable from any thread: off the UI thread it re-posts itself to the dispatcher with the
    ''' same flags. Flags are ORed into the pending ones, so a joined request followed by a late
    ''' request within the window yields one tick that refreshes both.
    ''' </summary>
    Private Sub ScheduleParticipantGridRefresh(refreshJoined As Boolean, refreshLate As Boolean, refreshInactive As Boolean)
        If Not Application.Current.Dispatcher.CheckAccess() Then
            Application.Current.Dispatcher.BeginInvoke(Sub() ScheduleParticipantGridRefresh(refreshJoined, refreshLate, refreshInactive))
            Exit Sub
        End If

        _RefreshJoinedParticipantsPending = _RefreshJoinedParticipantsPending OrElse refreshJoined
        _RefreshLateParticipantsPending = _RefreshLateParticipantsPending OrElse refreshLate
        _RefreshInactiveParticipantsPending = _RefreshInactiveParticipantsPending OrElse refreshInactive

        If _ParticipantGridRefreshTimer Is Nothing Then
            ' Background priority lets the tick wait behind input and rendering work on the
            ' dispatcher.
            _ParticipantGridRefreshTimer = New DispatcherTimer(DispatcherPriority.Background)
            _ParticipantGridRefreshTimer.Interval = TimeSpan.FromMilliseconds(ParticipantGridRefreshDebounceMs)
            AddHandler _ParticipantGridRefreshTimer.Tick, AddressOf ParticipantGridRefreshTimer_Tick
        End If

        ' Stop then Start restarts the countdown, so the tick fires 150 ms after the most recent
        ' request rather than the first.
        _ParticipantGridRefreshTimer.Stop()
        _ParticipantGridRefreshTimer.Start()
    End Sub

    ''' <summary>
    ''' Stopping makes the timer fire once per burst. The flags are copied and cleared before any
    ''' grid work, so a request made while the grids are applied sets them again and starts a new
    ''' tick instead of being lost.
    ''' </summary>
    Private Sub ParticipantGridRefreshTimer_Tick(sender As Object, e As EventArgs)
        _ParticipantGridRefreshTimer.Stop()

        Dim refreshJoined = _RefreshJoinedParticipantsPending
        Dim refreshLate = _RefreshLateParticipantsPending
        Dim refreshInactive = _RefreshInactiveParticipantsPending

        _RefreshJoinedParticipantsPending = False
        _RefreshLateParticipantsPending = False
        _RefreshInactiveParticipantsPending = False

        If refreshJoined Then
            ApplyJoinedParticipantDataGridView()
        End If

        If refreshLate Then
            ApplyLateParticipantDataGridView()
        End If

        If refreshInactive Then
            ApplyInactiveParticipantDataGridView()
        End If
    End Sub

    ''' <summary>
    ''' The grid is rebound when its ItemsSource is not the current table's view, as after the table
    ''' is replaced, or when the column counts differ, as after a new step column. Clearing
    ''' ItemsSource first makes the grid regenerate its columns; otherwise only the items are
    ''' refreshed.
    ''' </summary>
    Private Sub ApplyJoinedParticipantDataGridView()
        If JoinedParticipants IsNot Nothing Then
            ' Update the participant count to reflect the number of rows in the JoinedParticipants DataTable
            ActiveParticipantCount.Text = JoinedParticipants.Rows.Count.ToString
            If Not ReferenceEquals(JoinedParticipantDataGrid.ItemsSource, JoinedParticipants.DefaultView) _
               OrElse JoinedParticipantDataGrid.Columns.Count <> JoinedParticipants.Columns.Count Then
                JoinedParticipantDataGrid.ItemsSource = Nothing
                JoinedParticipantDataGrid.ItemsSource = JoinedParticipants.DefaultView
            Else
                JoinedParticipantDataGrid.Items.Refresh()
            End If
        End If

    End Sub
    ''' <summary>
    ''' The late-comer label here comes from the table's row count, so it overwrites the list count
    ''' written by the add and remove paths.
    ''' </summary>
    Private Sub ApplyLateParticipantDataGridView()

        If LateParticipants IsNot Nothing Then
            ' Update the participant count to reflect the number of rows in the LateParticipant DataTable
            LateComerNumber.Text = LateParticipants.Rows.Count.ToString
            If Not ReferenceEquals(LateParticipantDataGrid.ItemsSource, LateParticipants.DefaultView) _
               OrElse LateParticipantDataGrid.Columns.Count <> LateParticipants.Columns.Count Then
                LateParticipantDataGrid.ItemsSource = Nothing
                LateParticipantDataGrid.ItemsSource = LateParticipants.DefaultView
            Else
                LateParticipantDataGrid.Items.Refresh()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Applies the same rebind rule as the joined grid to the inactive table and its count label.
    ''' </summary>
    Private Sub ApplyInactiveParticipantDataGridView()
        If InActiveParticipants IsNot Nothing Then
            ' Update the participant count to reflect the number of rows in the InActiveParticipants DataTable
            InActiveParticipantCount.Text = InActiveParticipants.Rows.Count.ToString
            If Not ReferenceEquals(InactiveParticipantDataGrid.ItemsSource, InActiveParticipants.DefaultView) _
               OrElse InactiveParticipantDataGrid.Columns.Count <> InActiveParticipants.Columns.Count Then
                InactiveParticipantDataGrid.ItemsSource = Nothing
                InactiveParticipantDataGrid.ItemsSource = InActiveParticipants.DefaultView
            Else
                InactiveParticipantDataGrid.Items.Refresh()
            End If
        End If

    End Sub
    ''' <summary>
    ''' All three requests fall inside one debounce window, so they yield a single tick that
    ''' refreshes each grid whose table exists.
    ''' </summary>
    Private Sub UpdateTablesDataGridView()
        Try
            UpdateJoinedParticipantDataGridView()
            UpdateLateParticipantDataGridView()
            UpdateInactiveParticipantDataGridView()
        Catch ex As Exception
            HandleException(ex, "UpdateTablesDataGridView")
        End Try
    End Sub
    ''' <summary>
    ''' Invoke is synchronous, so the caller waits until the grid is unbound on the UI thread.
    ''' </summary>
    Private Sub ClearDataGrid(dataGrid As DataGrid)
        System.Windows.Application.Current.Dispatcher.Invoke(Sub()
                                                                 dataGrid.ItemsSource = Nothing
                                                                 dataGrid.Items.Refresh()
                                                             End Sub)
    End Sub
    ''' <summary>
    ''' Starts a fresh session layout. All three tables are replaced, each setter notifying
    ''' bindings, and the id sets are cleared because their ids belonged to the discarded tables.
    ''' Each header is added to all three tables in the same order, which keeps the joined and
    ''' inactive columns aligned for positional copies. A repeated header name is added once.
    ''' </summary>
    Public Sub InitializeHeaders(colValues As List(Of String))
        JoinedParticipants = New DataTable()
        _JoinedParticipantIds.Clear()
        LateParticipants = New DataTable()
        InActiveParticipants = New DataTable()
        _InactiveParticipantIds.Clear()
        ColumnValues = colValues

        For Each columnValue As String In colValues
            ' The backing fields refer to the tables just assigned through the properties.
            If Not _JoinedParticipants.Columns.Contains(columnValue) Then
                _JoinedParticipants.Columns.Add(columnValue)
            End If
            If Not _LateParticipants.Columns.Contains(columnValue) Then
                _LateParticipants.Columns.Add(columnValue)
            End If
            If Not _InActiveParticipants.Columns.Contains(columnValue) Then
                _InActiveParticipants.Columns.Add(columnValue)
            End If
        Next

        ' The refresh is deferred by the timer, so the primary keys set after this call still take
        ' effect before the grids rebind.
        Call UpdateTablesDataGridView()
        ' Ensure primary keys are set for the new tables
        If _JoinedParticipants.Columns.Contains("ParticipantUniqueId") Then
            _JoinedParticipants.PrimaryKey = New DataColumn() {_JoinedParticipants.Columns("ParticipantUniqueId")}
        End If
        If _InActiveParticipants.Columns.Contains("ParticipantUniqueId") Then
            _InActiveParticipants.PrimaryKey = New DataColumn() {_InActiveParticipants.Columns("ParticipantUniqueId")}
        End If
    End Sub
    ''' <summary>
    ''' Unlike InitializeHeaders, this keeps the existing tables and rows and only appends missing
    ''' columns. A ParticipantUniqueId column added here gets its primary key only on a later
    ''' InitializeDataTables call, because the key check runs before the columns are added.
    ''' </summary>
    Public Sub AddHeaders(colValues As List(Of String))
        Try
            InitializeDataTables()
            Me.ColumnValues = colValues
            For Each columnValue As String In colValues
                If Not _JoinedParticipants.Columns.Contains(columnValue) Then
                    _JoinedParticipants.Columns.Add(columnValue)
                End If
                If Not _LateParticipants.Columns.Contains(columnValue) Then
                    _LateParticipants.Columns.Add(columnValue)
                End If
                If Not _InActiveParticipants.Columns.Contains(columnValue) Then
                    _InActiveParticipants.Columns.Add(columnValue)
                End If
            Next

            Call UpdateTablesDataGridView()
        Catch ex As Exception
            HandleException(ex, "AddHeaders")
        End Try

    End Sub

    ''' <summary>
    ''' Switches to offline mode using only the joined table. Its rows are cleared but its columns
    ''' are kept, so Columns.Add throws if the table already has one of these four names.
    ''' ReSetForOflineSpeakerQueue sets the table to Nothing, so the next call starts from a new
    ''' table.
    ''' </summary>
    Public Sub SetForOflineSpeakerQueue()
        Try
            InitializeDataTables()
            Me._JoinedParticipants.Clear()
            Me._JoinedParticipantIds.Clear()
            ' The late and inactive tables are dropped and their grids unbound; paths that check
            ' those tables for Nothing then skip them.
            LateParticipants = Nothing
            InActiveParticipants = Nothing
            _InactiveParticipantIds.Clear()
            Me.LateParticipantDataGrid.ItemsSource = Nothing
            Me.InactiveParticipantDataGrid.ItemsSource = Nothing
            Me.IsOflineSpeakerQueue = True
            _JoinedParticipants.Columns.Add("KeypadId")
            _JoinedParticipants.Columns.Add("First Name")
            _JoinedParticipants.Columns.Add("Last Name")
            _JoinedParticipants.Columns.Add("Category")

            ' Search filtering uses these four names.
            Me.ColumnValues = New List(Of String) From {"KeypadId", "First Name", "Last Name", "Category"}

        Catch ex As Exception
            HandleException(ex, "SetForOflineSpeakerQueue")
        End Try
    End Sub

    ''' <summary>
    ''' The id sets are not cleared here; InitializeHeaders or InitializeDataTables clears them when
    ''' it creates the tables again. While JoinedParticipants is Nothing, batch updates are ignored.
    ''' </summary>
    Public Sub ReSetForOflineSpeakerQueue()
        JoinedParticipants = Nothing
        LateParticipants = Nothing
        InActiveParticipants = Nothing
        Me.IsOflineSpeakerQueue = False
        Me.ColumnValues = Nothing
    End Sub


    ''' <summary>
    ''' Creates only the tables that are Nothing and keeps existing ones with their rows. An id set
    ''' is cleared only together with the creation of its table; the late table has no id set.
    ''' </summary>
    Private Sub InitializeDataTables()
        Try
            ' Initialize table and set primary key if not already done
            If IsNothing(JoinedParticipants) Then
                JoinedParticipants = New DataTable
                _JoinedParticipantIds.Clear()
            End If
            If IsNothing(LateParticipants) Then
                LateParticipants = New DataTable
            End If
            If IsNothing(InActiveParticipants) Then
                InActiveParticipants = New DataTable
                _InactiveParticipantIds.Clear()
            End If
            UpdateTablesDataGridView()
            ' Ensure primary keys are set for the new tables
            If _JoinedParticipants IsNot Nothing AndAlso _JoinedParticipants.Columns.Contains("ParticipantUniqueId") AndAlso _JoinedParticipants.PrimaryKey.Length = 0 Then
                _JoinedParticipants.PrimaryKey = New DataColumn() {_JoinedParticipants.Columns("ParticipantUniqueId")}
            End If
            If _InActiveParticipants IsNot Nothing AndAlso _InActiveParticipants.Columns.Contains("ParticipantUniqueId") AndAlso _InActiveParticipants.PrimaryKey.Length = 0 Then
                _InActiveParticipants.PrimaryKey = New DataColumn() {_InActiveParticipants.Columns("ParticipantUniqueId")}
            End If
        Catch ex As Exception
            HandleException(ex, "InitializeDataTables")
        End Try

    End Sub
    Public Function SetParticipantTableFixedColumns() As List(Of ParticipantTableFixedColumnsViewModel)
        Try
            Return New List(Of ParticipantTableFixedColumnsViewModel) From {
                GetFixedColumnViewModel("PollingParticipantId", False, True),
                GetFixedColumnViewModel("ParticipantUniqueId", False, True),
                GetFixedColumnViewModel("IsParticipantBlocked", True, True),
                GetFixedColumnViewModel("IsParticipantGroupBlocked", True, True),
                GetFixedColumnViewModel("KeypadSerialNumber", False, False),
                GetFixedColumnViewModel("Weight", False, False)
            }
        Catch ex As Exception
            HandleException(ex, NameOf(SetParticipantTableFixedColumns))
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Selection at 0 is the Boolean that the select-all and bulk handlers read;
    ''' LateParticipantHashString at 1 is the key that the row buttons read.
    ''' </summary>
    Public Function SetLateParticipantTableFixedColumns() As List(Of ParticipantTableFixedColumnsViewModel)
        Try
            Return New List(Of ParticipantTableFixedColumnsViewModel) From {
                GetFixedColumnViewModel("Selection", True, True),
                GetFixedColumnViewModel("LateParticipantHashString", False, True),
                GetFixedColumnViewModel("KeypadSerialNumber", False, False),
                GetFixedColumnViewModel("Weight", False, False)
            }
        Catch ex As Exception
            HandleException(ex, NameOf(SetLateParticipantTableFixedColumns))
            Throw ex
        End Try
    End Function

    Public Function GetFixedColumnViewModel(columnName As String, isCheckbox As Boolean, isVisible As Boolean) As ParticipantTableFixedColumnsViewModel
        Try
            Return New ParticipantTableFixedColumnsViewModel With {
                .ColumnName = columnName,
                .IsCheckbox = isCheckbox,
                .IsVisible = isVisible
            }
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Drops all tables and the late list for the online session. Until InitializeHeaders or
    ''' InitializeDataTables runs again, batch updates do nothing. The labels receive the number 0,
    ''' which is converted to the text 0.
    ''' </summary>
    Public Sub ResetOnlineParticipantsData()
        Try
            LateParticipantList.Clear()
            JoinedParticipants = Nothing
            _JoinedParticipantIds.Clear()
            LateParticipants = Nothing
            InActiveParticipants = Nothing
            _InactiveParticipantIds.Clear()
            NoOfJoinedParticipants = 0
            LateComerNumber.Text = 0
            InActiveParticipantCount.Text = 0
        Catch ex As Exception
            HandleException(ex, NameOf(ResetOnlineParticipantsData))
        End Try

    End Sub

    ''' <summary>
    ''' With no late-comers, the toggle is forced back off. Otherwise its state shows or hides the
    ''' bulk buttons and is written into the Selection cell, position 0, of each late row. For
    ''' example, checking it with three rows sets all three Selection cells to True.
    ''' </summary>
    Private Sub SelectAllButtonClickHandler(sender As Object, e As RoutedEventArgs)
        Try
            If LateParticipantList.Count = 0 Then
                If SelectAllButton.IsChecked Then SelectAllButton.IsChecked = False
                Exit Sub
            End If

            Dim isSelectionState As Boolean
            If SelectAllButton.IsChecked Then
                ApproveAll.Visibility = Visibility.Visible
                RejectAll.Visibility = Visibility.Visible
                isSelectionState = True
            Else
                ApproveAll.Visibility = Visibility.Collapsed
                RejectAll.Visibility = Visibility.Collapsed
                isSelectionState = False
            End If

            ' Update each row in the DataTable
            For Each row As DataRow In _LateParticipants.Rows
                ' Assuming that getting a whole row as an object returns an array of objects
                Dim rowItemArray As Object = row.ItemArray.Clone()

                ' Modify the array to set the first column's value to true/false as appropriate
                rowItemArray(0) = isSelectionState ' Set the first column (Selection) to true or false

                ' Set the modified array back to the row
                row.ItemArray = rowItemArray
            Next

        Catch ex As Exception
            HandleException(ex, NameOf(SelectAllButtonClickHandler))
        End Try
    End Sub

    ''' <summary>
    ''' Works in two passes because a DataRowCollection must not change while For Each walks it:
    ''' rows are collected first and removed after the loop. Each selected row raises
    ''' ParticipantApproved with IsLocallyApproved True and drops its list entry.
    ''' </summary>
    Private Sub ApproveAllHandler(sender As Object, e As RoutedEventArgs)
        Try
            Dim approvedParticipantHashStrings As New List(Of String)()
            Dim rowsToDelete As New List(Of DataRow)()

            ' First pass: collect the row states and perform necessary actions
            For Each row As DataRow In LateParticipants.Rows
                ' Selection is a Boolean column, so this matches rows ticked one by one as well as
                ' rows ticked by Select All.
                If row.ItemArray(0) = True Then ' Check if the row is marked as selected
                    rowsToDelete.Add(row) ' Collect the row to delete later
                    Dim hashString As Object = row.ItemArray(1)
                    approvedParticipantHashStrings.Add(hashString)

                    Dim participantToRemove = LateParticipantList.Where(Function(x) x.HashString = hashString).FirstOrDefault()
                    participantToRemove.IsLocallyApproved = True
                    RaiseEvent ParticipantApproved(participantToRemove)

                    Dim participant = LateParticipantList.Where(Function(x) x.HashString = hashString).FirstOrDefault()
                    LateParticipantList.Remove(participant)
                End If
            Next

            ' Second pass: now actually remove the rows from the DataTable
            For Each row As DataRow In rowsToDelete
                LateParticipants.Rows.Remove(row)
            Next

            UpdateLateParticipantDataGridView()

            ' After a bulk action, the select-all state and the bulk buttons are reset.
            SelectAllButton.IsChecked = False
            ApproveAll.Visibility = Visibility.Collapsed
            RejectAll.Visibility = Visibility.Collapsed
            LateComerNumber.Text = LateParticipantList.Count.ToString()
        Catch ex As Exception
            HandleException(ex, NameOf(ApproveAllHandler))
        End Try
    End Sub


    ''' <summary>
    ''' Uses the same two-pass removal as Approve All. Each selected row is logged as rejected,
    ''' raises ParticipantRejected with its hash string and drops its list entry.
    ''' </summary>
    Private Sub RejectAllHandler(sender As Object, e As RoutedEventArgs)
        Try

            Dim rejectedParticipantHashStrings As New List(Of String)()
            Dim rowsToDelete As New List(Of DataRow)()

            ' First pass: collect the row states and perform necessary actions
            For Each row As DataRow In LateParticipants.Rows
                If row.ItemArray(0) = True Then ' Check if the row is marked as selected
                    rowsToDelete.Add(row) ' Collect the row to delete later
                    Dim hashString As Object = row.ItemArray(1)
                    rejectedParticipantHashStrings.Add(hashString)
                    _Loger.LogInformation("LatecomerRejected()", " Participant Key : " & hashString)
                    RaiseEvent ParticipantRejected(hashString)

                    Dim participant = LateParticipantList.Where(Function(x) x.HashString = hashString).FirstOrDefault()
                    LateParticipantList.Remove(participant)
                End If
            Next

            ' Second pass: now actually remove the rows from the DataTable
            For Each row As DataRow In rowsToDelete
                LateParticipants.Rows.Remove(row)
            Next

            UpdateLateParticipantDataGridView()

            SelectAllButton.IsChecked = False
            ApproveAll.Visibility = Visibility.Collapsed
            RejectAll.Visibility = Visibility.Collapsed
            LateComerNumber.Text = LateParticipantList.Count.ToString()
        Catch ex As Exception
            HandleException(ex, NameOf(RejectAllHandler))
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the empty storyboards with the window resources of the same keys; the Loaded
    ''' handler calls this.
    ''' </summary>
    Private Sub InitializeStoryboards()
        Try
            Me._ShowProgressBarStoryboard = CType(Resources("ShowProgressBarStoryboard"), Storyboard)
            Me._HideProgressBarStoryboard = CType(Resources("HideProgressBarStoryboard"), Storyboard)
            Me._ShowLongOperationPopupStoryboard = CType(Resources("ShowLongOperationPopupStoryboard"), Storyboard)
            Me._HideLongOperationPopupStoryboard = CType(Resources("HideLongOperationPopupStoryboard"), Storyboard)
        Catch ex As Exception
            HandleException(ex, NameOf(InitializeStoryboards))
        End Try

    End Sub
    Private Sub OperatorPanel_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            InitializeStoryboards()
        Catch ex As Exception
            HandleException(ex, NameOf(OperatorPanel_Loaded))
        End Try
    End Sub

    ''' <summary>
    ''' While Alt is held, WPF reports the key as Key.System with the real key in SystemKey, so Alt
    ''' combinations other than Escape and Space are passed on through KeyPressed. Ctrl+F turns
    ''' full-screen grid mode on and Escape turns it off, through the late-bound DataContext.
    ''' </summary>
    Private Sub OperatorPanel_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        Try
            Dim isAltKeyPressed As Boolean
            isAltKeyPressed = Keyboard.IsKeyDown(Key.LeftAlt) Or Keyboard.IsKeyDown(Key.RightAlt)
            Select Case e.SystemKey
                Case Key.Escape, Key.Space
                Case Else
                    If isAltKeyPressed Then
                        RaiseEvent KeyPressed(e.SystemKey)
                    End If
            End Select
            ' Determine if Ctrl is pressed
            Dim isCtrlPressed As Boolean = Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl)

            ' Detect Ctrl+F and Escape
            If e.Key = Key.F AndAlso isCtrlPressed Then
                DataContext.ShowGridOnFullScreen = True
            ElseIf e.Key = Key.Escape Then
                DataContext.ShowGridOnFullScreen = False
            End If
            ' In the participant answers grid, an arrow key becomes one wheel notch of 120: Right
            ' sends -120, a downward scroll, and Left sends 120, an upward one. The synthetic
            ' event goes through the same handler as a real wheel, so listeners treat both alike.
            Dim WheelingClicked As Integer = 0
            If e.Key = Key.Right AndAlso ElectionAppUserControl.CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid Then
                WheelingClicked = -120
            ElseIf e.Key = Key.Left AndAlso ElectionAppUserControl.CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid Then
                WheelingClicked = 120
            End If
            If WheelingClicked <> 0 Then
                OperatorPanel_PreviewMouseWheel(New Object, New System.Windows.Input.MouseWheelEventArgs(Mouse.PrimaryDevice, Environment.TickCount, WheelingClicked))
            End If

        Catch ex As Exception
            HandleException(ex, NameOf(OperatorPanel_KeyDown))
        End Try

    End Sub

    ''' <summary>
    ''' Forwards the event to MyPreviewMouseWheelEvent and then marks it handled. Handled is set
    ''' outside the Try, so it is set even when forwarding throws, and the window's own controls do
    ''' not scroll.
    ''' </summary>
    Public Sub OperatorPanel_PreviewMouseWheel(sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles Me.PreviewMouseWheel
        Try
            RaiseEvent MyPreviewMouseWheelEvent(sender, e)
        Catch ex As Exception
            HandleException(ex, NameOf(OperatorPanel_PreviewMouseWheel))
        End Try

        e.Handled = True
    End Sub

    ''' <summary>
    ''' When True, the window really closes; otherwise each close request is cancelled and handled
    ''' below. It is stored as Object but used as a Boolean.
    ''' </summary>
    Public forceClosing As Object = False

    ''' <summary>
    ''' Checks run in order: an active long-operation popup is dismissed first, then the close
    ''' confirmation popup is shown if enabled, and otherwise the window is simply collapsed.
    ''' </summary>
    Private Sub WindowClosingHandler(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        Try
            ' If forceClosing is True, allow the close
            If forceClosing Then
                e.Cancel = False
                Exit Sub
            End If

            ' Block the close regardless (we'll hide instead if Me.visibility = true OR we will ignore if We are reClosing after confirmation)
            e.Cancel = True

            ' Now check if we should show confirmation or just hide
            If _longPopUpOperation Then
                HideLongOperationPopup()
            ElseIf ShowCloseConfirmation Then
                ' Show confirmation popup
                ShowPopup(DorravoCloudVoteEnums.OperatorPanelPopups.ConfirmCloseOperatorPanel)
            Else
                ' Hide operator panel
                Me.Visibility = Visibility.Collapsed
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(WindowClosingHandler))
        End Try
    End Sub




    Private Sub BlockParticipantBtnClick(sender As Object, e As RoutedEventArgs)
        Try
            ' The cell value is set locally before the event, so the grid shows the change at
            ' once. A later UpdateBlockedParticipants call overwrites it with the full list.
            JoinedParticipantDataGrid.CurrentItem.Row("IsParticipantBlocked") = True
            ' CurrentItem is late bound here and is expected to be a DataRowView from the joined
            ' table.
            Dim uniqueId = JoinedParticipantDataGrid.CurrentItem.Row("ParticipantUniqueId")
            RaiseEvent BlockParticipant(uniqueId)
            LogInformation("Polling Participant blocked at " & DateTime.Now & ". Participant Unique Id: " & uniqueId.ToString, "BlockParticipantBtnClick")
        Catch ex As Exception
            HandleException(ex, NameOf(BlockParticipantBtnClick))
        End Try
    End Sub
    Private Sub UnblockParticipantBtnClick(sender As Object, e As RoutedEventArgs)
        Try
            ' Mirrors the block handler with False. The cell changes at once, and a later
            ' UpdateBlockedParticipants call replaces the value.
            JoinedParticipantDataGrid.CurrentItem.Row("IsParticipantBlocked") = False
            Dim uniqueId = JoinedParticipantDataGrid.CurrentItem.Row("ParticipantUniqueId")
            RaiseEvent UnblockParticipant(uniqueId)
            LogInformation("Polling Participant unblocked at " & DateTime.Now & ". Participant Unique Id: " & uniqueId.ToString, "UnblockParticipantBtnClick")
        Catch ex As Exception
            HandleException(ex, NameOf(UnblockParticipantBtnClick))
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites position 3 of every joined row from the given list: listed ids become True and all
    ''' others False, so the list must hold every group-blocked id, not only the changes. For
    ''' example, with rows a and b and the list {b}, a becomes False and b True.
    ''' </summary>
    Public Sub UpdateBlockedGroupParticipants(blockedGroupParticipants As List(Of String))
        Try
            For Each row As DataRow In JoinedParticipants.Rows
                Dim rowItemArray As Object = row.ItemArray.Clone()
                Dim uniqueId As String = rowItemArray(1)
                If blockedGroupParticipants.Contains(uniqueId) Then
                    rowItemArray(3) = True
                Else
                    rowItemArray(3) = False
                End If
                row.ItemArray = rowItemArray
            Next
        Catch ex As Exception
            HandleException(ex, NameOf(UpdateBlockedGroupParticipants))
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same full rewrite to position 2, the individual blocked flag.
    ''' </summary>
    Public Sub UpdateBlockedParticipants(blockedparticipants As List(Of String))
        Try
            For Each row As DataRow In JoinedParticipants.Rows
                Dim rowItemArray As Object = row.ItemArray.Clone()
                Dim uniqueId As String = rowItemArray(1)
                If blockedparticipants.Contains(uniqueId) Then
                    rowItemArray(2) = True
                Else
                    rowItemArray(2) = False
                End If
                row.ItemArray = rowItemArray
            Next
        Catch ex As Exception
            HandleException(ex, NameOf(UpdateBlockedParticipants))
        End Try
    End Sub

    ''' <summary>
    ''' Builds a DataView RowFilter that ORs a LIKE test over each column of the table that is also
    ''' named in ColumnValues. Single quotes are doubled and names with spaces are bracketed. For
    ''' headers First Name and City and the search text a'b, the result is [First Name] LIKE
    ''' '%a''b%' followed by Or City LIKE '%a''b%'. When no column matches, the filter is empty and
    ''' all rows show.
    ''' </summary>
    Private Function FilterQueryMaker(ByVal searchText As String, activeData As DataTable)
        Try
            Dim filterQuery As String = String.Empty
            Dim filterOperator As String = ""
            searchText = Replace(searchText, "'", "''")

            For Each col As DataColumn In activeData.Columns
                If Me.ColumnValues.Contains(col.ColumnName) Then
                    If InStr(col.ColumnName, " ") > 0 Then
                        filterQuery += filterOperator & " [" & col.ColumnName & "] LIKE '%" & searchText & "%'"
                    Else
                        filterQuery += filterOperator & " " & col.ColumnName & " LIKE '%" & searchText & "%'"
                    End If
                    filterOperator = "Or"
                End If

            Next

            Return filterQuery
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Filters whichever of the joined and inactive tables has its grid visible. Only leading
    ''' spaces are trimmed, so trailing spaces still take part in the match.
    ''' </summary>
    Private Sub ParticipantSearchBarDataChanged(sender As Object, e As TextChangedEventArgs)
        Try
            Dim searchText As String = ParticipantSearchBar.Text.ToString()
            Dim activeDT As DataTable = If(JoinedParticipantDataGrid.Visibility = Visibility.Visible, _JoinedParticipants, _InActiveParticipants)
            searchText = searchText.TrimStart()
            activeDT.DefaultView.RowFilter = FilterQueryMaker(searchText, activeDT)
        Catch ex As Exception
            HandleException(ex, NameOf(ParticipantSearchBarDataChanged))
        End Try
    End Sub

    ''' <summary>
    ''' Builds the same kind of filter over the late table.
    ''' </summary>
    Private Sub LateComerSearchBarDataCHanged(sender As Object, e As TextChangedEventArgs)
        Try
            Dim searchText As String = LateComerSearchBar.Text.ToString()
            searchText = searchText.TrimStart()
            _LateParticipants.DefaultView.RowFilter = FilterQueryMaker(searchText, _LateParticipants)
        Catch ex As Exception
            HandleException(ex, NameOf(LateComerSearchBarDataCHanged))
        End Try
    End Sub

    Private Sub ClearSearchBox()
        ParticipantSearchBar.Text = String.Empty
    End Sub

    Private Sub HideParticipantTables()
        Try
            JoinedParticipantDataGrid.Visibility = Visibility.Collapsed
            InactiveParticipantDataGrid.Visibility = Visibility.Collapsed
        Catch ex As Exception
            HandleException(ex, NameOf(HideParticipantTables))
        End Try
    End Sub

    ''' <summary>
    ''' Only one participant grid is visible at a time, and the search handler uses that visibility
    ''' to pick its table.
    ''' </summary>
    Private Sub ShowActiveParticipantTable()
        Try
            HideParticipantTables()
            JoinedParticipantDataGrid.Visibility = Visibility.Visible
        Catch ex As Exception
            HandleException(ex, NameOf(ShowActiveParticipantTable))
        End Try
    End Sub

    Private Sub ShowInactiveParticipantTable()
        Try
            HideParticipantTables()
            InactiveParticipantDataGrid.Visibility = Visibility.Visible
        Catch ex As Exception
            HandleException(ex, NameOf(ShowInactiveParticipantTable))
        End Try
    End Sub

    ''' <summary>
    ''' The view model's ActiveParticipantTable records which tab is open. Nothing changes when that
    ''' table is already selected; otherwise the search box is cleared before the grids are
    ''' switched.
    ''' </summary>
    Private Sub ShowActiveParticipantTableHandler(sender As Object, e As RoutedEventArgs)
        Try
            Dim context As OperatorPanelViewModel = DataContext
            If context.ActiveParticipantTable <> DorravoCloudVoteEnums.ParticipantTables.ActiveParticipants Then
                context.ActiveParticipantTable = DorravoCloudVoteEnums.ParticipantTables.ActiveParticipants
                ClearSearchBox()
                ShowActiveParticipantTable()
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(ShowActiveParticipantTableHandler))
        End Try
    End Sub

    Private Sub ShowInactiveParticipantTableHandler(sender As Object, e As RoutedEventArgs)
        Try
            Dim context As OperatorPanelViewModel = DataContext
            If context.ActiveParticipantTable <> DorravoCloudVoteEnums.ParticipantTables.InactiveParticipants Then
                context.ActiveParticipantTable = DorravoCloudVoteEnums.ParticipantTables.InactiveParticipants
                ClearSearchBox()
                ShowInactiveParticipantTable()
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(ShowInactiveParticipantTableHandler))
        End Try
    End Sub

    Private Sub AutoGeneratingParticipantTableColumnsHander(sender As Object, e As DataGridAutoGeneratingColumnEventArgs)
        If ParticipantTableFixedColumns.Any(Function(x) x.ColumnName = e.PropertyName) Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Applies the same suppression using the late fixed-column list.
    ''' </summary>
    Private Sub AutoGeneratingLateParticipantTableColumnsHander(sender As Object, e As DataGridAutoGeneratingColumnEventArgs)
        If LateParticipantTableFixedColumns.Any(Function(x) x.ColumnName = e.PropertyName) Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Stores the value at position 1 of the current row in ParticipantUniqueId and in
    ''' MelvoZa.AppScreen.KeypadSN, then asks for confirmation. When the joined grid has a
    ''' selection, the inactive grid's current row is tried first, and the joined grid's current row
    ''' is used if that read throws.
    ''' </summary>
    Private Sub KickOutParticipantBtnClick(sender As Object, e As RoutedEventArgs)
        Try
            If JoinedParticipantDataGrid.SelectedItem IsNot Nothing Then
                Try
                    ParticipantUniqueId = InactiveParticipantDataGrid.CurrentItem.Row.ItemArray(1)
                    MelvoZa.AppScreen.KeypadSN = InactiveParticipantDataGrid.CurrentItem.Row.ItemArray(1)
                Catch
                    ParticipantUniqueId = JoinedParticipantDataGrid.CurrentItem.Row.ItemArray(1)
                    MelvoZa.AppScreen.KeypadSN = JoinedParticipantDataGrid.CurrentItem.Row.ItemArray(1)
                End Try

            Else
                ParticipantUniqueId = JoinedParticipantDataGrid.CurrentItem.Row.ItemArray(1)
                MelvoZa.AppScreen.KeypadSN = JoinedParticipantDataGrid.CurrentItem.Row.ItemArray(1)
            End If

            ShowPopup(DorravoCloudVoteEnums.OperatorPanelPopups.ConfirmKickoutParticipant)
        Catch ex As Exception
            HandleException(ex, NameOf(KickOutParticipantBtnClick))
        End Try
    End Sub

    ''' <summary>
    ''' Uses the id stored by the kick-out button; the popup's confirm handler calls this.
    ''' </summary>
    Private Sub KickoutParticipant()
        Try
            RaiseEvent ForceRemovePollingParticipant(ParticipantUniqueId)
            LogInformation("Polling Participant kickout at " & DateTime.Now & ". PollingParticipantId: " & ParticipantUniqueId, "KickoutParticipant")
        Catch ex As Exception
            HandleException(ex, NameOf(KickoutParticipant))
        End Try

    End Sub

    Private Sub KickoutParticipantHandler(sender As Object, e As RoutedEventArgs)
        Try
            Call KickoutParticipant()
            HidePopups()
        Catch ex As Exception
            HandleException(ex, NameOf(KickoutParticipantHandler))
        End Try
    End Sub

    Private Sub CancelKickoutParticipantHandler(sender As Object, e As RoutedEventArgs)
        Try
            ' Clearing the stored id keeps a cancelled choice from lingering.
            ParticipantUniqueId = String.Empty
            HidePopups()
        Catch ex As Exception
            HandleException(ex, NameOf(CancelKickoutParticipantHandler))
        End Try
    End Sub

    ''' <summary>
    ''' Hides every popup first so that only one is shown. A type not listed shows the panel with no
    ''' popup in it.
    ''' </summary>
    Private Sub ShowPopup(popupType As DorravoCloudVoteEnums.OperatorPanelPopups)
        Try
            HidePopups()

            PopupsPanel.Visibility = Visibility.Visible

            Select Case popupType
                Case DorravoCloudVoteEnums.OperatorPanelPopups.ConfirmKickoutParticipant
                    ConfirmKickoutParticipantPopup.Visibility = Visibility.Visible
                Case DorravoCloudVoteEnums.OperatorPanelPopups.ConfirmClearParticipant
                    ConfirmClearParticipantPopup.Visibility = Visibility.Visible
                Case DorravoCloudVoteEnums.OperatorPanelPopups.ConfirmCloseOperatorPanel
                    ConfirmCloseOperatorPanelPopup.Visibility = Visibility.Visible
            End Select
        Catch ex As Exception
            HandleException(ex, NameOf(ShowPopup))
        End Try
    End Sub

    Private Sub HidePopups()
        Try
            PopupsPanel.Visibility = Visibility.Collapsed
            ConfirmKickoutParticipantPopup.Visibility = Visibility.Collapsed
            ConfirmClearParticipantPopup.Visibility = Visibility.Collapsed
            ConfirmCloseOperatorPanelPopup.Visibility = Visibility.Collapsed
        Catch ex As Exception
            HandleException(ex, NameOf(HidePopups))
        End Try
    End Sub

    ''' <summary>
    ''' Paired with ParticipantUniqueId to supply the IsActive argument of ClearParticipant.
    ''' </summary>
    Private IsActiveParticipant As Boolean
    ''' <summary>
    ''' Offline rows have no unique id column, so their KeypadId is used with IsActive False; online
    ''' rows use ParticipantUniqueId with True.
    ''' </summary>
    Private Sub ClearSpeakerqueueResponse(sender As Object, e As RoutedEventArgs)
        Try
            IsActiveParticipant = True
            If IsOflineSpeakerQueue Then
                IsActiveParticipant = False
                ParticipantUniqueId = JoinedParticipantDataGrid.CurrentItem.Row("KeypadId")
            Else
                IsActiveParticipant = True
                ParticipantUniqueId = JoinedParticipantDataGrid.CurrentItem.Row("ParticipantUniqueId")
            End If
            ShowPopup(DorravoCloudVoteEnums.OperatorPanelPopups.ConfirmClearParticipant)
        Catch ex As Exception
            HandleException(ex, NameOf(ClearSpeakerqueueResponse))
        End Try
    End Sub

    ''' <summary>
    ''' Rows in the inactive grid are cleared with IsActive False.
    ''' </summary>
    Private Sub ClearSpeakerqueueResponseInActive(sender As Object, e As RoutedEventArgs)
        Try
            IsActiveParticipant = False
            ParticipantUniqueId = InactiveParticipantDataGrid.CurrentItem.Row("ParticipantUniqueId")
            ShowPopup(DorravoCloudVoteEnums.OperatorPanelPopups.ConfirmClearParticipant)
        Catch ex As Exception
            HandleException(ex, NameOf(ClearSpeakerqueueResponseInActive))
        End Try
    End Sub

    ''' <summary>
    ''' Raises the event with the id and flag stored by the clear button, then hides the popups.
    ''' </summary>
    Private Sub ClearParticipantHandler()
        Try
            RaiseEvent ClearParticipant(ParticipantUniqueId, IsActiveParticipant)
            HidePopups()
        Catch ex As Exception
            HandleException(ex, NameOf(ClearParticipantHandler))
        End Try
    End Sub

    ''' <summary>
    ''' Decides for each id by looking it up in the joined table: found means IsActive True, not
    ''' found means False. Quotes in ids are doubled for the filter. The joined table must have a
    ''' ParticipantUniqueId column.
    ''' </summary>
    Public Sub RemoveAllSpeakerQueueParticipants(UniqueIdList As List(Of String))
        Try
            For Each UniqueId In UniqueIdList
                If JoinedParticipants.Select("ParticipantUniqueId = '" & Replace(UniqueId, "'", "''") & "'").Count = 0 Then
                    'the participant is in the inactive Grid .. so we have to reset the name.
                    RaiseEvent ClearParticipant(UniqueId, False)

                Else
                    'the participant is in the active Grid .. so we have to delete the participant.
                    RaiseEvent ClearParticipant(UniqueId, True)
                End If
            Next

        Catch ex As Exception
            HandleException(ex, NameOf(RemoveAllSpeakerQueueParticipants))
        End Try
    End Sub

    ''' <summary>
    ''' Failures in the logger are swallowed, so an error path never throws. CallerMemberName fills
    ''' in the caller's name when the argument is omitted; most callers here pass their own name.
    ''' </summary>
    Public Sub HandleException(targetException As Exception, <System.Runtime.CompilerServices.CallerMemberName> Optional ByVal CallerMessage As String = "")
        Try
            _Loger.LogException(CallerMessage, targetException)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Also swallows logger failures, so informational logging never interrupts the caller.
    ''' </summary>
    Public Sub LogInformation(message As String, <System.Runtime.CompilerServices.CallerMemberName> Optional ByVal CallerMessage As String = "")
        Try
            _Loger.LogInformation(message, CallerMessage)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A ticked checkbox turns off future confirmations and raises CloseOperatorPanelConfirmed.
    ''' Either way, the panel is hidden, not closed.
    ''' </summary>
    Private Sub ConfirmCloseHandler(sender As Object, e As RoutedEventArgs)
        HidePopups()
        ShowCloseConfirmation = Not CloseConfirmCheckBox.IsChecked
        If Not ShowCloseConfirmation Then
            RaiseEvent CloseOperatorPanelConfirmed()
        End If
        Me.Visibility = Visibility.Collapsed
    End Sub

    Private Sub CancelCloseOperatorPanel(sender As Object, e As RoutedEventArgs)
        HidePopups()
    End Sub

    ''' <summary>
    ''' Sends the literal ClearAll in place of an id, with IsActive False, and opens no confirmation
    ''' popup.
    ''' </summary>
    Private Sub ClearAllSpeakerqueueResponse(sender As Object, e As RoutedEventArgs)
        RaiseEvent ClearParticipant("ClearAll", False)
    End Sub

End Class
