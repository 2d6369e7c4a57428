' Manages the participant roster, participant groups and answer list that this election control
' shows: it clears per-vote display state, sorts participants and groups, marks keypads online or
' offline, and takes in the participant, answer and hardware-polling objects the rest of the
' control works on. Callers hand in the participant BindingList and answer collection; later sorts
' and resets act on MyParticipants, ParticipantGroupsDic and MyAnswersList. Online sorts order by
' descriptor text with the keypad serial as tie-break, while offline sorts use the key from
' GetSortDelegate. After a sort the rows are redrawn, either through LoadParticipantView or by
' rebinding the list box on the dispatcher. Access to _PollingResponses is taken under its own
' lock.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports PollModels

Partial Public Class ElectionAppUserControl
    Inherits UserControl

    ''' <summary>
    ''' Carries an existing participant's vote state onto a different row without
    ''' copying identity, ordinal order, or grouping data.
    ''' </summary>
    Private Sub PreserveParticipantVoteState(existingParticipant As GridParticipant, targetParticipant As GridParticipant)
        ' When either side is missing nothing is copied, so the target keeps whatever vote state
        ' it already had.
        If existingParticipant Is Nothing OrElse targetParticipant Is Nothing Then
            Return
        End If

        ' Only the three vote fields move across. The target keeps its own serial, descriptors,
        ' ordinal and group data.
        targetParticipant.ResponseState = existingParticipant.ResponseState
        targetParticipant.SelectedAnswerOrdinal = existingParticipant.SelectedAnswerOrdinal
        targetParticipant.HasParticipantVoted = existingParticipant.HasParticipantVoted
    End Sub

    ''' <summary>
    ''' Clears the display-only vote state for one participant without touching
    ''' persistent roster data such as identity, weight, groups, or ordinal order.
    ''' </summary>
    Private Sub ClearParticipantVoteState(participant As GridParticipant)
        If participant Is Nothing Then
            Return
        End If

        ' Each field is written only when it differs from its cleared value, so a participant that
        ' is already clear is not assigned to again.
        If participant.ResponseState <> GridParticipant.ResponseStateEnumeration.Unknown Then
            participant.ResponseState = GridParticipant.ResponseStateEnumeration.Unknown
        End If
        If participant.SelectedAnswerOrdinal <> 0 Then
            participant.SelectedAnswerOrdinal = 0
        End If
        If participant.HasParticipantVoted Then
            participant.HasParticipantVoted = False
        End If
    End Sub

    ''' <summary>
    ''' Resets participant-facing vote UI without altering persistent roster membership.
    ''' </summary>
    Private Sub ResetParticipantVoteUiState(Optional clearGroups As Boolean = True, Optional clearPollingResponses As Boolean = True, Optional clearAnswerGridResults As Boolean = False)
        Try
            If clearPollingResponses Then
                ' The clear runs under the lock on the collection itself, so it does not
                ' interleave with other code that takes the same lock on _PollingResponses.
                SyncLock _PollingResponses
                    _PollingResponses.Clear()
                End SyncLock
            End If

            If MyParticipants IsNot Nothing Then
                For Each participant In MyParticipants
                    ClearParticipantVoteState(participant)
                Next
            End If

            ' Group rows are cleared in their own pass because GroupItems collections are kept
            ' separately from MyParticipants and may hold different objects.
            If clearGroups AndAlso ParticipantGroupsDic IsNot Nothing Then
                For Each group In ParticipantGroupsDic
                    If group IsNot Nothing AndAlso group.GroupItems IsNot Nothing Then
                        For Each groupItem In group.GroupItems
                            ClearParticipantVoteState(groupItem)
                        Next
                    End If
                Next
            End If

            If clearAnswerGridResults AndAlso MyAnswersList IsNot Nothing Then
                ClearAnswerGridPollingDisplay()
            End If
        Catch ex As Exception
            ' A failure partway through is only reported, so some rows may already be cleared
            ' while others are not.
            HandleException(ex, "ResetParticipantVoteUiState()", False)
        End Try
    End Sub


    '' ---SORTINGG---
    Public Function IsParticipantExist(participants As List(Of GridParticipant)) As Boolean
        ' True when at least one participant has a first or last name. In VB a Nothing string
        ' compares equal to String.Empty, so Nothing names count as blank. An empty list gives
        ' False. The result is also stored in IsNameExist, which is the effect
        ' SetParticipantsReference relies on.
        IsNameExist = participants.Any(Function(p) p.FirstName <> String.Empty OrElse p.LastName <> String.Empty)
        Return IsNameExist
    End Function

    ''' <summary>
    ''' Returns a participant's descriptor text for a column and falls back when there is none. An
    ''' exact key match is tried first, then a case-insensitive one. For example, a request for
    ''' "last name" against a stored key "Last Name" is found on the second lookup. An empty value
    ''' at either step falls through to fallbackValue.
    ''' </summary>
    Private Function GetParticipantDescriptorSortValue(participant As GridParticipant, propertyName As String, fallbackValue As String) As String
        If participant Is Nothing OrElse participant.Descriptors Is Nothing OrElse String.IsNullOrWhiteSpace(propertyName) Then
            Return fallbackValue
        End If

        Dim sortValue As String = Nothing
        If participant.Descriptors.TryGetValue(propertyName, sortValue) AndAlso Not String.IsNullOrEmpty(sortValue) Then
            Return sortValue
        End If

        Dim matchingDescriptorKey As String =
            participant.Descriptors.Keys.FirstOrDefault(Function(key) key.Equals(propertyName, StringComparison.OrdinalIgnoreCase))
        If matchingDescriptorKey IsNot Nothing AndAlso participant.Descriptors.TryGetValue(matchingDescriptorKey, sortValue) AndAlso
           Not String.IsNullOrEmpty(sortValue) Then
            Return sortValue
        End If

        Return fallbackValue
    End Function

    Public Sub SortOnlineParticipants(propertyName As String, sortDirection As ListSortDirection, _isOnlineTab As Boolean)

        Try
            ' In hybrid mode without offline support, a sort requested outside the online tab goes
            ' to the offline sort, which orders by GetSortDelegate rather than by descriptor text.
            If Not OfflineSupport AndAlso IsHybrid AndAlso Not _isOnlineTab Then
                SortOfflineParticipant(propertyName, sortDirection)
                Return
            End If

            ' An empty list or a blank column name leaves the order and the view unchanged.
            If MyParticipants IsNot Nothing AndAlso MyParticipants.Count > 0 AndAlso Not String.IsNullOrWhiteSpace(propertyName) Then
                Dim firstParticipant As GridParticipant = MyParticipants.FirstOrDefault()
                ' Only the first participant is checked for a "Last Name" descriptor. If it has
                ' none, a Last Name sort is turned into a sort on the "Weight" descriptor.
                Dim hasNameDescriptor As Boolean = firstParticipant IsNot Nothing AndAlso
                                                   firstParticipant.Descriptors IsNot Nothing AndAlso
                                                   firstParticipant.Descriptors.Keys.Any(Function(key) key.Equals("Last Name", StringComparison.OrdinalIgnoreCase))
                If propertyName.Equals("Last Name", StringComparison.OrdinalIgnoreCase) AndAlso Not hasNameDescriptor Then
                    propertyName = "Weight"
                End If

                Dim sortedParticipants As IEnumerable(Of GridParticipant)

                If sortDirection = ListSortDirection.Ascending Then
                    ' Participants whose descriptor is missing sort as an empty string. Equal
                    ' values are then ordered by KeypadSerialNumber, ascending in both directions,
                    ' so ties always come out in the same order.
                    sortedParticipants = MyParticipants.
                                    OrderBy(Function(p) GetParticipantDescriptorSortValue(p, propertyName, String.Empty)).
                                    ThenBy(Function(p) p.KeypadSerialNumber)
                Else
                    sortedParticipants = MyParticipants.
                                    OrderByDescending(Function(p) GetParticipantDescriptorSortValue(p, propertyName, String.Empty)).
                                    ThenBy(Function(p) p.KeypadSerialNumber)
                End If
                ' The sorted rows go into a new BindingList, which replaces MyParticipants. Code
                ' that still holds the list passed to SetParticipantsReference keeps the old
                ' order.
                Dim newBinding As New BindingList(Of GridParticipant)(sortedParticipants.ToList())

                If newBinding IsNot Nothing AndAlso newBinding.Count > 0 Then
                    MyParticipants = newBinding
                End If

                ' The answers grid does not show participant rows, so the participant view is
                ' reloaded only for the other grid types.
                If CurrentGridType <> ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Then
                    LoadParticipantView(FirstParticipantOrdinalToDisplay, NumberOfParticipantsToDisplay, False)
                End If

            End If
        Catch ex As Exception
            HandleException(ex, "SortOnlineParticipants()", False)
        End Try
    End Sub

    Public Sub SortOfflineParticipant(propertyName As String, sortDirection As ListSortDirection)
        Try
            If MyParticipants IsNot Nothing AndAlso MyParticipants.Count > 0 Then
                Dim sortedList As New List(Of GridParticipant)

                If sortDirection = ListSortDirection.Ascending Then
                    ' ToList materializes the sorted order before the Clear below. Because OrderBy
                    ' is deferred, clearing first would leave nothing to enumerate.
                    sortedList = MyParticipants.OrderBy(GetSortDelegate(propertyName)).ToList()
                Else
                    sortedList = MyParticipants.OrderByDescending(GetSortDelegate(propertyName)).ToList()
                End If

                ' Unlike the online sort, this refills the same list instance, so outside
                ' references to MyParticipants see the new order.
                MyParticipants.Clear()

                For Each item In sortedList
                    MyParticipants.Add(item)
                Next

                If CurrentGridType <> ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Then

                    LoadParticipantView(FirstParticipantOrdinalToDisplay, NumberOfParticipantsToDisplay, False)
                End If
            End If


        Catch ex As Exception
            HandleException(ex, "SortOfflineParticipant()", False)
        End Try
    End Sub

    Public Sub SortGroupParticipants(sortingColumn As String, sortDirection As ListSortDirection, Optional isOnlineTab As Boolean = False)

        Try
            ' If ParticipantGroupsDic is Nothing the loop throws, and HandleException reports it.
            For Each group In ParticipantGroupsDic

                ' A group with no item collection gets an empty one, so the sorts below and the
                ' list box binding never see Nothing.
                If group.GroupItems Is Nothing Then
                    group.GroupItems = New ObservableCollection(Of GridParticipant)()
                End If

                ' The online or offline path is chosen by OnlineSession, not by the isOnlineTab
                ' argument.
                If OnlineSession Then
                    group.GroupItems = SortOnlineGroup(group.GroupItems, sortingColumn, sortDirection, isOnlineTab)
                Else
                    group.GroupItems = SortOfflineGroup(group.GroupItems, sortingColumn, sortDirection)
                End If

            Next

            ' After every group is re-sorted, the list box is rebound to the groups so it shows
            ' the new collections.
            SetParticipantListBoxSourceForParticipantGroupGrid()

        Catch ex As Exception
            HandleException(ex, "SortGroupParticipants()", False)
        End Try

    End Sub

    Public Function SortOnlineGroup(groupItems As ObservableCollection(Of GridParticipant), sortingColumn As String, sortDirection As ListSortDirection, _isOnlineTab As Boolean) As ObservableCollection(Of GridParticipant)
        Try
            ' The "Last Name" fallback is decided from the first participant of MyParticipants,
            ' not of this group. With no participants the nullable stays Nothing and the column is
            ' kept.
            If sortingColumn.Equals("Last Name", StringComparison.OrdinalIgnoreCase) Then
                Dim firstParticipant As GridParticipant = MyParticipants.FirstOrDefault()
                Dim hasNameDescriptor As Boolean? = If(firstParticipant Is Nothing, CType(Nothing, Boolean?),
                                                       firstParticipant.Descriptors IsNot Nothing AndAlso
                                                       firstParticipant.Descriptors.Keys.Any(Function(key) key.Equals("Last Name", StringComparison.OrdinalIgnoreCase)))
                ' This inverts the flag. True now means the first participant lacks a Last Name
                ' descriptor, and that case switches the sort to "Weight".
                hasNameDescriptor = If(hasNameDescriptor.HasValue, Not hasNameDescriptor.Value, hasNameDescriptor)

                If hasNameDescriptor = True Then
                    sortingColumn = "Weight"
                End If
            End If

            If groupItems IsNot Nothing AndAlso groupItems.Count > 0 Then
                Dim sortedParticipants As IEnumerable(Of GridParticipant)

                If sortDirection = ListSortDirection.Ascending Then
                    ' Ordering matches SortOnlineParticipants: descriptor text first, then
                    ' KeypadSerialNumber ascending for ties.
                    sortedParticipants = groupItems.
                        OrderBy(Function(p) GetParticipantDescriptorSortValue(p, sortingColumn, String.Empty)).
                        ThenBy(Function(p) p.KeypadSerialNumber)
                Else
                    sortedParticipants = groupItems.
                        OrderByDescending(Function(p) GetParticipantDescriptorSortValue(p, sortingColumn, String.Empty)).
                        ThenBy(Function(p) p.KeypadSerialNumber)
                End If

                ' A new collection is returned, and the caller assigns it back to the group's
                ' GroupItems.
                Return New ObservableCollection(Of GridParticipant)(sortedParticipants)
            End If


        Catch ex As Exception
            HandleException(ex, "SortOnlineGroup()", False)
            Return groupItems
        End Try

        ' An empty input returns an empty collection. On an exception the original items are
        ' returned, so a failed sort leaves the group's rows in place.
        Return New ObservableCollection(Of GridParticipant)()
    End Function

    Public Function SortOfflineGroup(groupItems As ObservableCollection(Of GridParticipant), sortingColumn As String, sortDirection As ListSortDirection) As ObservableCollection(Of GridParticipant)
        Try

            If groupItems IsNot Nothing AndAlso groupItems.Count > 0 Then
                Dim sortedParticipants As IEnumerable(Of GridParticipant)

                If sortDirection = ListSortDirection.Ascending Then
                    ' Here the order comes from GetSortDelegate, with no keypad serial tie-break.
                    ' Ties keep their earlier order because OrderBy is a stable sort.
                    sortedParticipants = groupItems.OrderBy(GetSortDelegate(sortingColumn))
                Else
                    sortedParticipants = groupItems.OrderByDescending(GetSortDelegate(sortingColumn))
                End If

                Return New ObservableCollection(Of GridParticipant)(sortedParticipants)
            End If

        Catch ex As Exception
            HandleException(ex, "SortOfflineGroup()", False)
            Return groupItems
        End Try
        ' As with the online sort, an exception here returns the original items, and an empty
        ' input an empty collection.
        Return New ObservableCollection(Of GridParticipant)()

    End Function

    ''' <summary>
    ''' Set the activestate to online for specific user
    ''' </summary>
    ''' <param name="_KeypadSerialNumber"></param>
    Public Sub SetParticipantState(_KeypadSerialNumber As String)


        Try
            ' Matching uses VB's = operator, which is case-sensitive here unless Option Compare
            ' Text is set, and only the first participant with that serial is updated. The batch
            ' version below matches without regard to case.
            Dim _Participant As GridParticipant = MyParticipants.FirstOrDefault(Function(p) p.KeypadSerialNumber = _KeypadSerialNumber)
            If _Participant IsNot Nothing Then
                _Participant.ActiveState = GridParticipant.ActiveStateEnumeration.StatusOnline
                ' The serial column's display text becomes "Online" in place of the keypad ID.
                _Participant.KeypadSerialNumberStr = "Online"
            End If
        Catch ex As Exception
            HandleException(ex, "SetParticipant()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Batch updates participant online/offline status for better performance
    ''' </summary>
    ''' <param name="updates">Dictionary mapping KeypadSerialNumber to new state (1=Online, 2=Offline)</param>
    Public Sub BatchSetParticipantState(updates As Dictionary(Of String, Integer))
        Try
            ' An empty or missing batch returns before the lookup is built.
            If updates Is Nothing OrElse updates.Count = 0 Then Return

            ' ToDictionary throws if two participants share a serial that differs only in case, or
            ' if any serial is Nothing. The exception is caught below, so none of the batch is
            ' applied.
            Dim participantLookup = MyParticipants.ToDictionary(Function(p) p.KeypadSerialNumber, Function(p) p, StringComparer.OrdinalIgnoreCase)

            For Each update In updates

                ' Serials with no matching participant are skipped.
                If participantLookup.ContainsKey(update.Key) Then
                    Dim participant = participantLookup(update.Key)
                    ' The integer is cast straight to the enum, so values other than 1 and 2 still
                    ' set ActiveState but leave the display text as it was.
                    participant.ActiveState = CType(update.Value, GridParticipant.ActiveStateEnumeration)


                    If update.Value = 1 Then
                        participant.KeypadSerialNumberStr = "Online"
                    ElseIf update.Value = 2 Then
                        ' An offline participant shows its keypad ID. For example, KeypadID 15
                        ' displays "15", while KeypadID 0 displays "Online".
                        participant.KeypadSerialNumberStr = If(participant.KeypadID = 0, "Online", participant.KeypadID.ToString())
                    End If
                End If
            Next
        Catch ex As Exception
            HandleException(ex, "BatchSetParticipantState()", False)
        End Try
    End Sub

    ''' <summary>
    ''' True once MyLocalCredential holds an object.
    ''' </summary>
    Public Function getCredentialsStatus() As Boolean
        If MyLocalCredential IsNot Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub SetParticipantsReference(ByRef participants As BindingList(Of GridParticipant))
        ' The caller's list is shared, not copied, so later in-place changes such as the offline
        ' sort show through to the caller.
        MyParticipants = participants

        ' The call is made for its side effect of setting IsNameExist. A Nothing list throws here.
        IsParticipantExist(MyParticipants.ToList)

    End Sub

    ''' <summary>
    ''' Shared: every instance of the control reads and writes the same blocked-participant list.
    ''' </summary>
    Public Shared Property BlockedParticipants As List(Of String)
        Get
            Return _BlockedParticipants
        End Get
        Set(ByVal value As List(Of String))
            _BlockedParticipants = value
        End Set
    End Property

    ''' <summary>
    ''' Also shared across instances.
    ''' </summary>
    Public Shared Property BlockedGroupParticipants As List(Of String)
        Get
            Return _BlockedGroupParticipants
        End Get
        Set(ByVal value As List(Of String))
            _BlockedGroupParticipants = value
        End Set
    End Property

    Public Property AllowedGroups As List(Of String)
        Get
            Return _AllowedGroups
        End Get
        Set(ByVal value As List(Of String))
            _AllowedGroups = value
        End Set
    End Property

    Public Property isParticipantsSynced As Boolean
        Get
            Return _isParticipantsSynced
        End Get
        Set(ByVal value As Boolean)
            _isParticipantsSynced = value
        End Set
    End Property

    Public Sub SetAnswers(answers As List(Of ElectionAnswer), Overwrite As Boolean)
        Try
            ' Clearing happens before the Nothing check, so SetAnswers(Nothing, True) still
            ' empties the list.
            If Overwrite Then
                MyAnswersList.Clear()
            End If

            If answers Is Nothing Then
                Return
            End If

            For Each answer In answers
                If answer Is Nothing Then
                    Continue For
                End If

                ' Each answer is cloned and its tallies are reset, so results from an earlier poll
                ' are not carried into MyAnswersList. Without Overwrite, the answers are appended
                ' after the existing ones.
                Dim electionAnswerToAdd As ElectionAnswer = CType(answer.Clone(), ElectionAnswer)
                electionAnswerToAdd.IsWinner = False
                electionAnswerToAdd.LeastVotes = False
                ' The vote counts shown start as the text "0" to match the numeric counts, which
                ' are zeroed.
                electionAnswerToAdd.DisplayVotes = CStr(0)
                electionAnswerToAdd.AbsoluteVotes = 0
                electionAnswerToAdd.WeightedVotes = 0
                electionAnswerToAdd.AbsolutePercentVotes = 0
                electionAnswerToAdd.WeightedPercentVotes = 0
                MyAnswersList.Add(electionAnswerToAdd)
            Next
        Catch ex As Exception
            HandleException(ex, "SetAnswers()", False)
        End Try
    End Sub

    Public Sub SetAnswersReference(answers As ObservableCollection(Of ElectionAnswer))
        Try
            ' The caller's collection becomes MyAnswersList, so SetAnswers and the grid then
            ' change the caller's collection directly.
            MyAnswersList = answers


        Catch ex As Exception
            HandleException(ex, "SetAnswersReference()", False)
        End Try
    End Sub

    Public Sub SetHardwarePollingManager(ByRef TargetHardwarePollingManager As HardwarePollingManager.HardwarePollingManager)

        Try
            MyHardwarePollingManager = TargetHardwarePollingManager
            ' Each handler is removed before it is added, so calling this again with the same
            ' manager does not attach it twice. Removing a handler that is not attached does
            ' nothing.
            RemoveHandler MyHardwarePollingManager.HardwareInitializationComplete, AddressOf OnHardwareInitializationComplete
            AddHandler MyHardwarePollingManager.HardwareInitializationComplete, AddressOf OnHardwareInitializationComplete
            RemoveHandler MyHardwarePollingManager.KeypadResponseReceived, AddressOf OnKeypadResponseReceived
            AddHandler MyHardwarePollingManager.KeypadResponseReceived, AddressOf OnKeypadResponseReceived


        Catch ex As Exception
            HandleException(ex, "SetHardwarePollingManager()", False)
        End Try
    End Sub

    Public Sub ApplyAnswerGridSettings()
        ' Answer ordinals are reset unless a past poll is being reviewed, so review keeps its
        ' existing numbering.
        If IsReviewing = False Then
            ResetAnswerOrdinal()
        End If
        Dim clearList As Action =
        Sub()
            ' ReadLocalValue lets the clear run only when ItemsSource was set locally, leaving
            ' styles and other sources alone.
            If DisplableParticipantsListBox.ReadLocalValue(ItemsControl.ItemsSourceProperty) IsNot DependencyProperty.UnsetValue Then
                DisplableParticipantsListBox.ClearValue(ItemsControl.ItemsSourceProperty)
            End If
        End Sub

        ' The clear must run on the UI thread. Invoke waits for it, so the property notification
        ' below comes after the list box is cleared.
        If Application.Current.Dispatcher.CheckAccess() Then
            clearList()
        Else
            Application.Current.Dispatcher.Invoke(clearList)
        End If

        ' Raising the change for "MyAnswersList" makes bindings re-read the answer collection.
        NotifyPropertyChanged("MyAnswersList")

        UpdateVotingStatusText(False)
    End Sub

    Public Sub SetParticipantListBoxSourceForParticipantGrid()
        Application.Current.Dispatcher.BeginInvoke(Sub()
                                                       ' ItemsSource is set to Nothing first so the list
                                                       ' box rebuilds even when DisplayParticipants is the
                                                       ' same object as before. BeginInvoke queues this, so
                                                       ' the caller returns before the rebinding happens.
                                                       DisplableParticipantsListBox.ItemsSource = Nothing
                                                       DisplableParticipantsListBox.ItemsSource = DisplayParticipants
                                                   End Sub)
    End Sub

    Public Sub SetParticipantListBoxSourceForParticipantGroupGrid()
        Application.Current.Dispatcher.BeginInvoke(Sub()
                                                       ' Same reset-then-assign approach as the participant
                                                       ' grid, but here the bound source is the group
                                                       ' collection.
                                                       DisplableParticipantsListBox.ItemsSource = Nothing
                                                       DisplableParticipantsListBox.ItemsSource = ParticipantGroupsDic
                                                   End Sub)
    End Sub

    Public Sub ShowHelpMessageForOperatorPanel()
        ' The tip text is set before the flag that shows it.
        helpMessageBlock.Text = "Tip: Press ESC to change the display"
        ShowHelpMessage = True
    End Sub

    Public Sub ApplyNoGridSettings(noGridLayout As List(Of String))

        ' Setting CurrentGridType to NoGrid here is what lets SetPollQuestionText mark the no-grid
        ' preview ready, so this call has to come first.
        Me.NoGridLayout = noGridLayout
        CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.NoGrid

    End Sub

    Public Sub SetPollQuestionText(QuestionText As String)
        Try
            ' The preview flag is lowered while the title changes and raised again only in no-grid
            ' mode.
            NoGridPreviewIsReady = False
            ' The same question text goes to the backing field, the title text box and VoteTitle.
            _PollQuestiontext = QuestionText
            OpenPollingTitleTextbox.Text = QuestionText
            VoteTitle = QuestionText

            If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.NoGrid Then
                NoGridPreviewIsReady = True
            End If


        Catch ex As Exception
            HandleException(ex, "SetPollQuestionText()", False)
        End Try
    End Sub

    Public Sub SetPollType(pollingType As PollingType)
        Try
            _PollType = pollingType

        Catch ex As Exception
            HandleException(ex, "SetPollType()", False)
        End Try
    End Sub

    Public Sub SetupControlsVisibility()
        Try
            Me.Visibility = Visibility.Visible
            ' The sidebar follows DontShowSidebarOnStart, while the preview setup below always
            ' shows it.
            ShowSidebar = Not DontShowSidebarOnStart
            SetupTitleBarVisibility()
            ForcedHideParticipantResponse = False

        Catch ex As Exception
            HandleException(ex, "SetupControlsVisibility()", False)
        End Try
    End Sub

    Public Sub SetupUpPreviewQuestionSettingsVisibility()
        Try
            ' Preview mode hides the open-polling view and the screenshot-area element and marks
            ' the control as previewing settings.
            OpenPollingView.Visibility = Visibility.Collapsed
            Me.Visibility = Visibility.Visible
            IsPreviewingSetting = True
            ShowSidebar = True
            ElementDefiningScreenShotArea.Visibility = Visibility.Collapsed

        Catch ex As Exception
            HandleException(ex, "SetupUpPreviewQuestionSettingsVisibility()", False)
        End Try
    End Sub

    Public Sub SetGridNamesDisplayMode(showNames As Boolean)
        ' IsAnonymous is set to True whatever showNames is.
        IsAnonymous = True
        Me.ShowNames = showNames
        ' Hiding names turns on the keypad ID so rows still carry a label. Showing names leaves
        ' ShowKeypadID as it was.
        If showNames = False Then
            ShowKeypadID = True
        End If
    End Sub

    Public Sub ApplyAnonymousModeSettings()

    End Sub

#Region "UI Elements"
#End Region

End Class
