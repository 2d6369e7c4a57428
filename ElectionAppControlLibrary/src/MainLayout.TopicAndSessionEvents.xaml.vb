' Handles topic editing, participant-list confirmations, restore-session settings and online or
' hybrid session toggling for MainLayout. Most handlers pass work to QuestionViewModel or
' ElectionParticipantListViewModel and then raise a MainLayout event for the host, or open a popup
' with ShowPopup and close it with HidePopups. Confirmations run in two steps: a request handler
' stores state such as CurrentParticipant and opens a popup, and the matching Confirm*_Click acts
' on that stored state. Restore settings make a round trip: GetRestoreSessionSettings reads the
' checkboxes and sort fields, and ApplyRestoreSessionSettings writes them back and pushes the
' sorting into the participant view model.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports CloudVoteAPIViewModels.ViewModels.ModeratorList
Imports ElectionAppEnums
Imports ElectionAppUserControl
Imports HardwarePollingManager
Imports PollModels

Partial Public Class MainLayout
    Inherits UserControl

    ''' <summary>
    ''' Sort direction for the offline participant column. GetRestoreSessionSettings reads it, and
    ''' ApplyRestoreSessionSettings restores it and forwards it to SetSorting.
    ''' </summary>
    Public Property SortOfflineDirection As ComponentModel.ListSortDirection

    ''' <summary>
    ''' Provides restore session settings
    ''' to the backend
    ''' </summary>
    Function GetRestoreSessionSettings() As RestoreSessionSettings
        ' The object is created before the Try, so a failed read still returns it: fields set
        ' before the failure keep their values and later fields keep their defaults.
        Dim settings As New RestoreSessionSettings
        Try
            ' IsChecked is a nullable Boolean, and .Value throws when it holds no value. That
            ' exception is caught below, and the settings come back only partly filled.
            settings.RestoreParticipants = RestoreParticipantCheckBox.IsChecked.Value
            settings.RestoreTopicList = RestoreTopicListCheckBox.IsChecked.Value
            settings.SortingOfflineColumn = SortingOfflineColumn
            settings.SortOfflineDirection = SortOfflineDirection
            settings.SortingOnlineColumn = SortingOnlineColumn
            settings.SortOnlineDirection = SortOnlineDirection
            settings.OfflineSupport = OfflineSupport
        Catch ex As Exception
            HandleException(ex, "GetRestoreSessionSettings", False)
        End Try
        Return settings
    End Function

    ''' <summary>
    ''' Apply the restore session settings from
    ''' the backend
    ''' </summary>
    Public Sub ApplyRestoreSessionSettings(settings As RestoreSessionSettings)
        Try
            ' A Nothing argument leaves the checkboxes, sort fields and view model unchanged and
            ' raises no error.
            If settings IsNot Nothing Then
                'Update UI
                RestoreParticipantCheckBox.IsChecked = settings.RestoreParticipants
                RestoreTopicListCheckBox.IsChecked = settings.RestoreTopicList
                'Update local variables
                Me.SortingOfflineColumn = settings.SortingOfflineColumn
                Me.SortOfflineDirection = settings.SortOfflineDirection
                Me.SortingOnlineColumn = settings.SortingOnlineColumn
                Me.SortOnlineDirection = settings.SortOnlineDirection
                Me.OfflineSupport = settings.OfflineSupport
                'Update dependent modules
                Me.ElectionParticipantListViewModel.OfflineSupport = Me.OfflineSupport
                ' The fields are assigned first so that SetSorting gets the restored values. The
                ' offline and online column/direction pairs go over in one call.
                Me.ElectionParticipantListViewModel.SetSorting(
                    Me.SortingOfflineColumn, Me.SortOfflineDirection,
                    Me.SortingOnlineColumn, Me.SortOnlineDirection)
            End If
        Catch ex As Exception
            HandleException(ex, "ApplyRestoreSessionSettings", False)
        End Try
    End Sub

    ''' <summary>
    ''' Handle update of restore session settings checkboxes
    ''' </summary>
    Private Sub SessionSettingsCheckBox_Updated(sender As Object, e As RoutedEventArgs)
        ' The restore button is enabled when at least one of the two checkboxes is checked.
        ' GetValueOrDefault treats an indeterminate (Nothing) state as unchecked.
        If RestoreParticipantCheckBox.IsChecked.GetValueOrDefault() OrElse
            RestoreTopicListCheckBox.IsChecked.GetValueOrDefault() Then
            RestoreSessionState.IsEnabled = True
        Else
            RestoreSessionState.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Reads a keypad number range from the two popup text boxes. If both are blank, only the
    ''' popups close here. If both are filled, the range is checked and added. If only one is
    ''' filled, an error toast is shown. CInt throws on text it cannot convert, including values
    ''' beyond the Integer range, and HandleException catches that.
    ''' </summary>
    Private Sub NoParticipantFoundBtn_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim minValue As String = FromKeypadPopupText.Text
            Dim maxValue As String = ToKeypadPopupText.Text

            Dim minValueNotNull = Not String.IsNullOrWhiteSpace(minValue)
            Dim maxValueNotNull = Not String.IsNullOrWhiteSpace(maxValue)

            If Not minValueNotNull AndAlso Not maxValueNotNull Then
                'add empty participant with number from 1 to 9999
                HidePopups()
            ElseIf minValueNotNull AndAlso maxValueNotNull Then

                'add from number min to number max
                Dim intMin = CInt(minValue)
                Dim intMax = CInt(maxValue)
                ' The range must rise strictly and neither end may be zero. For example, 45 and
                ' 220 pass; 100 and 100 fail because intMin >= intMax; 0 and 50 fail on the zero
                ' check.
                If intMin >= intMax OrElse intMin = 0 OrElse intMax = 0 Then
                    RaiseEvent ShowToastMessage("Please enter a valid range, e.g. 1 and 100, or 45 and 220.", "Error", 5000)
                Else
                    HidePopups()
                    _ElectionParticipantListViewModel.AddKeypadRange(intMin, intMax)
                    ' The participant list continues with the anonymity flag of the current
                    ' session, taken from the question view model.
                    ContinueWithParticipantList(_QuestionViewModel.IsAnonymousSession)
                End If

            Else
                RaiseEvent ShowToastMessage("Please fill out BOTH fields and try again.", "Error", 5000)
                'only one field is not null
                Exit Sub
            End If

        Catch ex As Exception
            HandleException(ex, "NoParticipantFoundBtn_Click", False)
        End Try

    End Sub

    ''' <summary>
    ''' Marking the text composition as handled discards the typed characters, so only input that
    ''' IsNonNumericText accepts reaches the box.
    ''' </summary>
    Private Sub NumberValidationTextBox(ByVal sender As Object, ByVal e As System.Windows.Input.TextCompositionEventArgs)
        e.Handled = IsNonNumericText(e.Text)
    End Sub

    Private Function IsNonNumericText(text As String) As Boolean
        Try
            ' The pattern matches any run of characters other than ASCII 0-9. So "123" gives
            ' False, "12a" gives True, and an empty string gives False. Minus signs and decimal
            ' points count as non-numeric.
            Dim regex As New System.Text.RegularExpressions.Regex("[^0-9]+")
            Return regex.IsMatch(text)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Covers pasting, which bypasses the text-input check. Non-string clipboard data is cancelled,
    ''' and so is any string containing a non-digit.
    ''' </summary>
    Private Sub NumericTextBoxPasting(ByVal sender As Object, ByVal e As DataObjectPastingEventArgs)
        If (e.DataObject.GetDataPresent(GetType([String]))) Then
            Dim text As String = CStr(e.DataObject.GetData(GetType([String])))
            If (IsNonNumericText(text)) Then e.CancelCommand()
        Else
            e.CancelCommand()
        End If
    End Sub

    ''' <summary>
    ''' Adds the question with this control's IsAnonymousVoting appended. It then clears the preview
    ''' state and, when IsApplyAll is set, copies the same answer, grid and rule settings to every
    ''' question.
    ''' </summary>
    Private Sub AddNewQuestionEvent_Handler(ByVal questionText As String, answer As List(Of ElectionAnswer), multivoteSettings As MultiVoteSettings, gridSettings As QuestionGridSettings, groupingField As String, gridType As VotingGridTypeEnum, NoGridLayout As List(Of String), IsApplyAll As Boolean, rule As VotingRuleEnum, Passing As Decimal, isCustomSubRulePercent As Boolean, IgnNonVoters As Boolean, Optional vtOverwrite As Boolean = True)

        QuestionViewModel.AddNewQuestion(questionText, answer, multivoteSettings, gridSettings, groupingField, gridType, NoGridLayout, Nothing, rule, Passing, isCustomSubRulePercent, IgnNonVoters, vtOverwrite, IsAnonymousVoting)
        IsPreviewingTopic = False


        If IsApplyAll Then
            QuestionViewModel.ApplySettingsToALL(answer, multivoteSettings, gridSettings, groupingField, gridType, NoGridLayout, rule, Passing, isCustomSubRulePercent, IgnNonVoters, vtOverwrite, IsAnonymousVoting)
        End If
        ' QuestionText is cleared only after ApplySettingsToALL, so the next topic entry starts
        ' empty.
        QuestionViewModel.QuestionText = String.Empty
    End Sub

    ''' <summary>
    ''' Saves an edited question, using the same apply-to-all rule as adding. Unlike adding, it
    ''' leaves QuestionText alone and raises UpdateTopicsLocally so the host refreshes its topic
    ''' list.
    ''' </summary>
    Private Sub SaveEditedQuestionEvent_Handler(ByVal questionText As String, answer As List(Of ElectionAnswer), multivoteSettings As MultiVoteSettings, gridSettings As QuestionGridSettings, groupingField As String, gridType As VotingGridTypeEnum, NoGridLayout As List(Of String), IsApplyAll As Boolean, rule As VotingRuleEnum, Passing As Decimal, isCustomSubRulePercent As Boolean, IgnNonVoters As Boolean, Optional vtOverwrite As Boolean = True)
        QuestionViewModel.SaveEditedQuestion(questionText, answer, multivoteSettings, gridSettings, groupingField, gridType, NoGridLayout, rule, Passing, isCustomSubRulePercent, IgnNonVoters, vtOverwrite, IsAnonymousVoting)
        IsPreviewingTopic = False

        If IsApplyAll Then
            QuestionViewModel.ApplySettingsToALL(answer, multivoteSettings, gridSettings, groupingField, gridType, NoGridLayout, rule, Passing, isCustomSubRulePercent, IgnNonVoters, vtOverwrite, IsAnonymousVoting)
        End If
        RaiseEvent UpdateTopicsLocally()
    End Sub

    ''' <summary>
    ''' Cancelling an edit deselects every question and ends the preview state.
    ''' </summary>
    Private Sub CancelEditQuestionEvent_Handler()
        QuestionViewModel.SetQuestionsIsSelectedState(False)
        IsPreviewingTopic = False
    End Sub

    ''' <summary>
    ''' Relays a toast request from a child control through MainLayout's own ShowToastMessage event
    ''' with the same arguments.
    ''' </summary>
    Private Sub ShowToastMessageEvent_Handler(message As String, header As String, toastVisibilityTime As Double)
        RaiseEvent ShowToastMessage(message, header, toastVisibilityTime)
    End Sub

    ''' <summary>
    ''' The popups close only if DeleteUnPolledQuestions returns normally; an exception skips
    ''' HidePopups and goes to HandleException.
    ''' </summary>
    Private Sub ConfirmClearTopics_Click(sender As Object, e As RoutedEventArgs)
        Try
            _QuestionViewModel.DeleteUnPolledQuestions()
            HidePopups()
        Catch ex As Exception
            HandleException(ex, "ConfirmClearTopics_Click", False)
        End Try
    End Sub

    ''' <summary>
    ''' Only opens the confirmation; ConfirmClearParticipants_Click performs the clear.
    ''' </summary>
    Private Sub ClearParticipantsConfirmationEvent_Hanlder()
        ShowPopup(MainLayoutPopupType.ClearParticipants)
    End Sub

    Private Sub DeleteParticipantConfirmationEvent_Handler(participantObj As GridParticipant)
        ' CurrentParticipant holds the delete target until ConfirmDeleteParticipant_Click runs. A
        ' second request before confirming replaces it.
        CurrentParticipant = participantObj
        ShowPopup(MainLayoutPopupType.DeleteParticipant)
    End Sub

    Private Sub ConfirmClearParticipants_Click(sender As Object, e As RoutedEventArgs)
        ' Clears the list, notifies listeners through ParticipantsListUpdated, then closes the
        ' popup. No Try surrounds these steps, so a failure propagates to the caller.
        ElectionParticipantListViewModel.ClearParticipants()
        RaiseEvent ParticipantsListUpdated()
        HidePopups()
    End Sub

    Private Sub ConfirmDeleteParticipant_Click(sender As Object, e As RoutedEventArgs)
        ElectionParticipantListViewModel.DeleteParticipant(CurrentParticipant)
        RaiseEvent ParticipantsListUpdated()
        HidePopups()
    End Sub

    ''' <summary>
    ''' Forwards the global list metadata id unchanged to MainLayout's OfflineSupportUpdateEvent.
    ''' </summary>
    Private Sub OfflineSupportUpdateEvent_Hanlder(_GlobalListMetaDataId As String)
        RaiseEvent OfflineSupportUpdateEvent(_GlobalListMetaDataId)
    End Sub

    Private Sub CreateParticipantGroupEvent_Hanlder()
        ShowPopup(MainLayoutPopupType.CreateGroup)
    End Sub

    Private Sub AddOnlineParticipantEvent_Hanlder()
        ShowPopup(MainLayoutPopupType.AddOnlineParticipant)
    End Sub

    ''' <summary>
    ''' Prepares and opens the block-participants popup for one question, whose index is stored in
    ''' the shared field _currentQuestionIndex. In an online session, the category choices come from
    ''' the online category field of the question. Otherwise they come from the offline Categories,
    ''' and the question's BlockedGroups are used.
    ''' </summary>
    Private Sub ShowBlockParticipantsPopup(questionIndex As Integer)
        _currentQuestionIndex = questionIndex

        SelectOnlineCategory.Visibility = If(OnlineSession, Visibility.Visible, Visibility.Collapsed)

        Dim blockedGroups As List(Of String)

        If OnlineSession Then
            ' Apply consistent styling to the combobox
            CategoriesCombobox.Background = New SolidColorBrush(
                CType(ColorConverter.ConvertFromString("#FFE3E3E3"), Color))

            OnlineCategoryCombobox.ItemsSource = ElectionParticipantListViewModel.
                                              OnlineCategoryColors.Keys
            OnlineCategoryCombobox.SelectedItem = QuestionViewModel.QuestionList(_currentQuestionIndex).OnlineCategoryField
            ' An empty selection, or a field missing from ColumnValues, gets an empty list. This
            ' keeps the dictionary lookup from failing on a missing key.
            If Not String.IsNullOrEmpty(OnlineCategoryCombobox.SelectedItem) AndAlso
                    ElectionParticipantListViewModel.ColumnValues.ContainsKey(OnlineCategoryCombobox.SelectedItem) Then
                CategoriesCombobox.ItemsSource = ElectionParticipantListViewModel.ColumnValues(OnlineCategoryCombobox.SelectedItem.ToString)
            Else
                CategoriesCombobox.ItemsSource = New List(Of String)
            End If
            blockedGroups = QuestionViewModel.QuestionList(_currentQuestionIndex).OnlineBlockedGroups
        Else
            'set background to white in case it was changed by the previous online question
            CategoriesCombobox.Background = Brushes.White
            CategoriesCombobox.ItemsSource = ElectionParticipantListViewModel.Categories
            blockedGroups = QuestionViewModel.QuestionList(_currentQuestionIndex).BlockedGroups
        End If

        ' Get current items in combobox
        Dim fullList = New List(Of String)(CategoriesCombobox.ItemsSource)

        'clean selected groups
        CategoriesCombobox.SelectedItems.Clear()
        ' Only blocked groups still present in the combobox are preselected. For example, blocked
        ' {"A","Z"} against items {"A","B"} selects only "A".
        For Each categoryName As String In blockedGroups
            'check if selected participant group is part of the combobox
            If fullList.Contains(categoryName) Then
                CategoriesCombobox.SelectedItems.Add(categoryName)
            End If
        Next
        ShowPopup(MainLayoutPopupType.BlockParticipants)
    End Sub

    ''' <summary>
    ''' Raises the specific confirmation event and then a full sidebar settings snapshot, so
    ''' listeners of either event see the change.
    ''' </summary>
    Private Sub ClearDataConfirmChkBox_Updated(sender As Object, e As RoutedEventArgs)
        RaiseEvent ClearResponseConfimationUpdatedEvent(ClearDataConfirmChkBox.IsChecked)
        RaiseEvent MainSideBarSettingsChanged(GetMainSidebarSettings())
    End Sub

    Private Sub RemoveLeastVoteGetterChkBox_Updated(sender As Object, e As RoutedEventArgs)
        RaiseEvent MainSideBarSettingsChanged(GetMainSidebarSettings())
    End Sub

    Private Sub ConfirmVoteChkBox_Updated(sender As Object, e As RoutedEventArgs)
        RaiseEvent VoteConfimationUpdatedEvent(ConfirmVoteChkBox.IsChecked)
        RaiseEvent MainSideBarSettingsChanged(GetMainSidebarSettings())
    End Sub

    Public Sub SetClearDataConfirm(confirm As Boolean)
        ClearDataConfirmChkBox.IsChecked = confirm
    End Sub

    ''' <summary>
    ''' Returns True only while the add-topic popup is visible and no topic is being previewed. Any
    ''' other state returns False.
    ''' </summary>
    Public Function GoBack() As Boolean
        If Not IsPreviewingTopic And AddTopicPopup.Visibility = Visibility.Visible Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The gridType argument is overwritten with the current question's VotingGridType, so the
    ''' caller's value is ignored. If any question is polling, the preview is raised at once,
    ''' skipping the participant checks and leaving _currentPollingMode unchanged.
    ''' </summary>
    Private Sub PreviewTopicEvent_Handler(questionText As String, answers As List(Of ElectionAnswer), gridSettings As QuestionGridSettings, groupingField As String, gridType As VotingGridTypeEnum, noGridLayout As List(Of String))
        CurrentQuestion = AddTopicPopup.CurrentQuestion
        gridType = CurrentQuestion.VotingGridType

        Dim existingQuestionChange As Boolean = _QuestionViewModel.QuestionList.Any(Function(x) x.PollingInProgress)
        If existingQuestionChange Then
            IsPreviewingTopic = True
            RaiseEvent PreviewQuestionGrid(CurrentQuestion, questionText, answers, gridSettings, groupingField, gridType, noGridLayout, SessionVotingRule)
            Exit Sub
        End If

        ' Showing the online participants tab without a started online session and with no offline
        ' participants is reported as an error.
        If _ElectionParticipantListViewModel.OnlineParticipantsTab And Not OnlineSession And Not IsParticipantListAvailable() Then
            RaiseEvent ShowToastMessage("Online polling session not started", "Error", 3000)
        ElseIf IsParticipantListAvailable() OrElse answers IsNot Nothing OrElse OnlineSession Then
            ' A preview needs participants, a non-Nothing answers list, or an online session. When
            ' one holds, the polling mode becomes Preload before the grid event is raised.
            _currentPollingMode = PollingType.Preload
            IsPreviewingTopic = True
            If Not String.IsNullOrEmpty(groupingField) Or OnlineSession Then
                ' The grouping field "Category" is renamed "Offline_Grouping" for the grid. For
                ' example, "Category" is sent as "Offline_Grouping", while "Region" or an empty
                ' field is sent as given.
                If groupingField = "Category" Then
                    RaiseEvent PreviewQuestionGrid(CurrentQuestion, questionText, answers, gridSettings, "Offline_Grouping", gridType, noGridLayout, SessionVotingRule)
                Else
                    RaiseEvent PreviewQuestionGrid(CurrentQuestion, questionText, answers, gridSettings, groupingField, gridType, noGridLayout, SessionVotingRule)
                End If
            Else
                RaiseEvent PreviewQuestionGrid(CurrentQuestion, questionText, answers, gridSettings, groupingField, gridType, noGridLayout, SessionVotingRule)
            End If
        Else
            RaiseEvent ShowToastMessage("Participant list not found", "Error", 3000)
        End If

    End Sub

    Public Sub NoGridLayoutUpdatedHandler(NoGridLayout As List(Of String))
        AddTopicPopup.SetNoGridLayout(NoGridLayout)
    End Sub

    ''' <summary>
    ''' Returns False when the view model is Nothing as well as when the participant list is empty.
    ''' </summary>
    Private Function IsParticipantListAvailable() As Boolean
        'check if the participant list contains any participants
        Return Not IsNothing(_ElectionParticipantListViewModel) AndAlso _ElectionParticipantListViewModel.ParticipantList.Count > 0
    End Function

    Public Sub GridSettingsUpdated(gridType As VotingGridTypeEnum, settings As QuestionGridSettings)
        AddTopicPopup.GridSettingsUpdatedEvent_Handler(gridType, settings)
    End Sub

    ''' <summary>
    ''' Topic-type grid settings live on AddTopicPopup. This getter and ApplyTopicTypeGridSettings
    ''' let the host save and restore them.
    ''' </summary>
    Public Function GetTopicTypeGridSettings() As TopicTypeGridSettings
        Return AddTopicPopup.TopicTypeGridSetting
    End Function

    Public Sub ApplyTopicTypeGridSettings(topicTypeGridSettings As TopicTypeGridSettings)
        AddTopicPopup.TopicTypeGridSetting = topicTypeGridSettings
    End Sub

    ''' <summary>
    ''' Returns the most recently used grid settings stored for the given grid type.
    ''' </summary>
    Public Function GetLastGridSettings(gridType As VotingGridTypeEnum) As QuestionGridSettings
        Return AddTopicPopup.TopicTypeGridSetting.GetLastGridSetting(gridType)
    End Function

    ''' <summary>
    ''' Leaves the agenda screen state before asking the host to show reports.
    ''' </summary>
    Private Sub BtnReports_Click(sender As Object, e As RoutedEventArgs)
        IsAgendaScreen = False
        RaiseEvent ShowReportsView()
    End Sub

    ''' <summary>
    ''' Reports auto-save as enabled in every case.
    ''' </summary>
    Public Function IsAutoSaveEnabled() As Boolean
        Return True
    End Function

    Private Sub CustomizeTopicActions_Click(sender As Object, e As RoutedEventArgs)
        ShowPopup(MainLayoutPopupType.EditTopicActions)
    End Sub

    Private Sub HardwareActions_Click(sender As Object, e As RoutedEventArgs)
        ShowPopup(MainLayoutPopupType.EthernetInfoPopUp)
    End Sub

    ''' <summary>
    ''' Handles starting a hybrid session
    ''' </summary>
    Public Sub StartHybridEvent(msimv As ModeratorsSendInvitationViewModel, isWebProjectorAllowed As Boolean)
        ' A hybrid session needs a selected participant group (id above zero) and no participants
        ' waiting to sync. Otherwise an error toast is shown and nothing starts.
        If ElectionParticipantListViewModel.ParticipantGroupId > 0 Then

            If ElectionParticipantListViewModel.participantsToSync.Count > 0 Then
                RaiseEvent ShowToastMessage("Participants not synced.", "Error", 3500)
            Else
                RaiseEvent StartHybridSession(ElectionParticipantListViewModel.ParticipantGroupId.ToString, msimv, isWebProjectorAllowed)
                ' When the sidebar's channel change key is "Session" and a hardware polling
                ' manager exists, the channel is changed and base interference is set off.
                If SideBarSettings.ChannelChangeKey = "Session" And MyHardwarePollingManager IsNot Nothing Then
                    MyHardwarePollingManager.ChannelChange()
                    SetBaseInterference(False)
                End If
                ' The in-progress flag is set right after the start event is raised, in the same
                ' call.
                IsHybridSessionInProgress = True
            End If
        Else
            RaiseEvent ShowToastMessage("Please select/create a participant group first.", "Error", 3500)
        End If
    End Sub

    ''' <summary>
    ''' Stopping clears the participant view model's OnlineSession flag. MainLayout's own
    ''' OnlineSession flag is not changed here.
    ''' </summary>
    Public Sub StopHybridEvent()
        RaiseEvent StopHybridSession()
        IsHybridSessionInProgress = False
        ElectionParticipantListViewModel.OnlineSession = False
    End Sub

    ''' <summary>
    ''' Highlights the current export type and orientation, then opens the export confirmation. The
    ''' orientation panel is shown only for non-Json exports, and any OrientationType other than
    ''' "portrait" highlights landscape.
    ''' </summary>
    Public Sub ShowOrientationOption()

        If ExportType = "Json" Then
            jsonTypebtn.Background = selectedColor
            printTypebtn.Background = notSelectedColor
            OrientationPanel.Visibility = Visibility.Collapsed
        Else
            jsonTypebtn.Background = notSelectedColor
            printTypebtn.Background = selectedColor
            OrientationPanel.Visibility = Visibility.Visible
        End If

        If OrientationType = "portrait" Then
            portraitBtn.Background = selectedColor
            landscapeBtn.Background = notSelectedColor
        Else
            portraitBtn.Background = notSelectedColor
            landscapeBtn.Background = selectedColor

        End If

        ShowPopup(MainLayoutPopupType.ExportTopicConfirmation)

    End Sub

    ''' <summary>
    ''' Handles toggling of Online Session
    ''' </summary>
    Public Sub OnlineSessionEvent_Handler(isStarted As Boolean, Optional ByVal msimv As ModeratorsSendInvitationViewModel = Nothing)
        ' Starting applies the same group and sync checks as a hybrid session but only raises
        ' StartOnlineSession. The online flags are set later by OnlineSessionStarted. Stopping
        ' resets both flags and sets slidesCount back to 1.
        If isStarted Then
            If ElectionParticipantListViewModel.ParticipantGroupId > 0 Then

                If ElectionParticipantListViewModel.participantsToSync.Count > 0 Then
                    RaiseEvent ShowToastMessage("Participants not synced.", "Error", 3500)
                Else
                    RaiseEvent StartOnlineSession(ElectionParticipantListViewModel.ParticipantGroupId.ToString, msimv, False)
                End If
            Else
                RaiseEvent ShowToastMessage("Please select/create a participant group first.", "Error", 3500)
            End If
        Else
            RaiseEvent StopOnlineSession()
            OnlineSession = False
            ElectionParticipantListViewModel.OnlineSession = False
            slidesCount = 1
        End If
    End Sub

    Private Sub UpdateQuestionsLocally()
        RaiseEvent UpdateTopicsLocally()
    End Sub

    Private Sub ShowOperatorPanel_Handler()
        RaiseEvent ShowOperator()
    End Sub

    ''' <summary>
    ''' Marks the session online on this control and both view models, and hands the join access key
    ''' to the question view model.
    ''' </summary>
    Public Sub OnlineSessionStarted(joinAccessKey As String)
        OnlineSession = True
        ElectionParticipantListViewModel.OnlineSession = True
        QuestionViewModel.OnlineSession = True
        QuestionViewModel.JoinAccessKey = joinAccessKey
    End Sub

    Private Sub AddParticipantEvent_Handler(participant As Dictionary(Of String, String))
        ElectionParticipantListViewModel.AddOnlineParticipant(participant)
    End Sub

    Private Sub AddParticipantGroup_Click(sender As Object, e As RoutedEventArgs)
        AddParticipantGroup()
    End Sub

    ''' <summary>
    ''' A blank or whitespace-only group name is rejected with a toast. Otherwise the name is
    ''' raised, the text box is cleared and the popup closes.
    ''' </summary>
    Private Sub AddParticipantGroup()
        If String.IsNullOrWhiteSpace(GroupName.Text) Then
            RaiseEvent ShowToastMessage("Group name is required.", "Error", 3500)
            Exit Sub
        End If

        RaiseEvent CreateParticipantGroup(GroupName.Text)
        GroupName.Text = String.Empty
        HidePopups()
    End Sub

End Class
