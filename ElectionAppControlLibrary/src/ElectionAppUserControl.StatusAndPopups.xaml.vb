#Region "Imports"

Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Markup
Imports ElectionAppControlLibrary.ElectionAppUserControlEnums
Imports System.Windows.Media.Animation
Imports CloudVote.PollModels
Imports CloudVoteConstants

#End Region

Partial Public Class ElectionAppUserControl
    Inherits UserControl
    Implements INotifyPropertyChanged

#Region "Methods"

#Region "Single Topic"


    ''' <summary>
    ''' This will update the voting status text displayed below the answers
    '''     Closed Status: Passed, Failed, Complete, None or Inconclusive
    '''     In Progress Status: Inprogress
    ''' </summary>
    Public Sub UpdateVotingStatusText(Optional pollPassed As Boolean = False)
        Try
            ' Answer grids report a winner and keep StatusText as set by SetWinner. pollPassed is
            ' only used for the other grid types.
            If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid _
                OrElse CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid Then
                If TotalVoteCount > 0 Then
                    If StatusText <> INPROGRESS Then
                        ' With votes but no winner text, the status becomes Inconclusive and all
                        ' winner flags are cleared, so no answer stays highlighted.
                        If StatusText = "None" OrElse StatusText = "Inconclusive" Then
                            StatusText = "Inconclusive"
                            PollingStatusBarColor = StatusBarGeneralColor
                            For Each ans As ElectionAnswer In MyAnswersList
                                ans.IsWinner = False
                            Next
                            Return
                        End If
                        PollingStatusBarColor = StatusBarPassedColor
                    Else
                        PollingStatusBarColor = StatusBarGeneralColor
                    End If
                Else
                    If StatusText <> INPROGRESS Then
                        StatusText = "None"
                        PollingStatusBarColor = StatusBarGeneralColor
                    Else
                        PollingStatusBarColor = StatusBarGeneralColor
                    End If
                    ' A preloaded result with no votes is shown as Inconclusive instead of None.
                    ' This replaces the None set just above.
                    If IsPreloadResultShown AndAlso TotalVoteCount <= 0 Then
                        StatusText = "Inconclusive"
                        For Each ans As ElectionAnswer In MyAnswersList
                            ans.IsWinner = False
                        Next
                        PollingStatusBarColor = StatusBarGeneralColor
                    End If
                End If
            Else
                If TotalVoteCount > 0 Then
                    If pollPassed Then
                        StatusText = "Passed"
                        PollingStatusBarColor = StatusBarPassedColor
                    Else
                        StatusText = "Failed"
                        PollingStatusBarColor = StatusBarFailedColor
                    End If
                Else
                    StatusText = "None"
                    PollingStatusBarColor = StatusBarGeneralColor
                End If
                ' Same override for pass/fail grids: preloaded results with no votes read
                ' Inconclusive, not None or Failed.
                If IsPreloadResultShown AndAlso TotalVoteCount <= 0 Then
                    StatusText = "Inconclusive"
                    PollingStatusBarColor = StatusBarGeneralColor
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "UpdateVotingStatusText()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the winner for the current topic.
    ''' </summary>
    Public Sub SetWinner()
        Dim winners = MyAnswersList.Where(Function(ans) ans.IsWinner).ToList()
        Dim winnersText As String = String.Join(", ", winners.Select(Function(ans) ans.AnswerText).ToArray())

        ' StatusText becomes the winners' answer texts joined by ", ", e.g. "Yes, No" for a tie.
        ' No winners gives Inconclusive.
        StatusText = If(Not String.IsNullOrEmpty(winnersText), winnersText, "Inconclusive")

        'if counted votes is greater than zero, set statusbar color to winning answer color other wise general color
        If TotalVoteCount > 0 Then
            ' An answer whose text is exactly "None" or "Inconclusive" is treated here as no
            ' winner, and all winner flags are cleared.
            If StatusText = "None" OrElse StatusText = "Inconclusive" Then
                PollingStatusBarColor = StatusBarGeneralColor
                For Each ans As ElectionAnswer In MyAnswersList
                    ans.IsWinner = False
                Next
            Else
                PollingStatusBarColor = StatusBarPassedColor
                Return
            End If
        Else
            PollingStatusBarColor = StatusBarGeneralColor
        End If
    End Sub

    Public Sub UpdateStatusBarColor(status As String, isWinnerExists As Boolean)
        Try
            ' Only AnswersGrid uses isWinnerExists. ParticipantAnswersGrid falls to the status
            ' text, unlike UpdateVotingStatusText, which groups the two.
            Select Case CurrentGridType
                Case ElectionAppEnums.VotingGridTypeEnum.AnswersGrid
                    PollingStatusBarColor = If(isWinnerExists, StatusBarPassedColor, StatusBarGeneralColor)
                Case Else
                    ' The comparison ignores case. A Nothing status throws here and ends up in the
                    ' exception handler, leaving the colour unchanged.
                    Select Case status.ToLowerInvariant()
                        Case "passed"
                            PollingStatusBarColor = StatusBarPassedColor
                        Case "failed"
                            PollingStatusBarColor = StatusBarFailedColor
                        Case Else
                            PollingStatusBarColor = StatusBarGeneralColor
                    End Select
            End Select
        Catch ex As Exception
            HandleException(ex, "UpdateStatusBarColor()", False)
        End Try
    End Sub
    ''' <summary>
    ''' Determines pass/fail status of polls on topic change.
    ''' </summary>
    Private Sub ProcessPollByVotingRule()
        Try
            Select Case DefaultResultType
                ' Every result type ordered below WeightedPercent is scored on plain counts. WeightedPercent and
                ' WeightedAbsolute are scored on weights. Any value above those falls through and
                ' leaves IsPollPassed untouched.
                Case Is < ResultsTypeEnumeration.WeightedPercent
                    ProcessSimplePollByVotingRule()
                Case ResultsTypeEnumeration.WeightedPercent, ResultsTypeEnumeration.WeightedAbsolute
                    ProcessWeightedPollByVotingRule()
            End Select
        Catch ex As Exception
            HandleException(ex, "ProcessPollByVotingRule()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Determines pass/fail status of polls on topic change for simple results type.
    ''' </summary>
    Private Sub ProcessSimplePollByVotingRule()
        Try
            Dim participantsResponseCount As Integer
            ' When Ignore Non Voters is enabled, and Count 3rd answer as a vote is enabled as well, it will find the total votes from the "votesAsCount" dictionary by getting the sum of all the values from the NO, YES, and ABSTAIN keys.
            ' Else, it will find the total votes from the "votesAsCount" dictionary by getting the sum of all the values from the NO and YES keys.
            ' Otherwise, it will just use the TotalNumberOfParticipants property.
            If GetIgnoreNonVoters() Then
                ' Take(2) sums whichever two entries _VotesAsCount enumerates first, so the Yes
                ' and No entries must have been added before the third answer. The third answer
                ' counts toward the total only when Count3rdAnswerVote is set.
                participantsResponseCount = CType(If(Count3rdAnswerVote, _VotesAsCount.Values.Sum(), _VotesAsCount.Values.Take(2).Sum()), Integer)
            Else
                participantsResponseCount = TotalNumberOfParticipants
            End If

            ' A zero or negative total is routed to a 0% result instead of dividing by it.
            If participantsResponseCount <= 0 Then
                UpdatePollResult(0, 0)
            Else
                ' If there is no Yes entry, the poll is scored as zero Yes votes rather than left
                ' unchanged.
                If _VotesAsCount.ContainsKey(YesResultsText) Then
                    Dim winnerVotesCount As Integer = CInt(_VotesAsCount(YesResultsText))
                    ' Example: 7 Yes out of 12 responses gives 7 * 100 / 12 = 58.33 after rounding
                    ' to two places. The rounding happens before the pass comparison, so it can
                    ' move a value onto the threshold.
                    Dim winnerPercentage As Decimal = Math.Round(CDec(winnerVotesCount) * 100D / participantsResponseCount, 2)
                    UpdatePollResult(winnerPercentage, winnerVotesCount)
                Else
                    UpdatePollResult(0, 0)
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "ProcessSimplePollByVotingRule()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Determines pass/fail status of polls on topic change for advance results type.
    ''' </summary>
    Private Sub ProcessWeightedPollByVotingRule()
        Try
            Dim participantsResponseWeight As Decimal
            ' When Ignore Non Voters is enabled, and Count 3rd answer as a vote is enabled as well, it will find the total votes from the "votesAsWeighted" dictionary by getting the sum of all the values from the NO, YES, and ABSTAIN keys.
            ' Else, it will find the total votes from the "votesAsWeighted" dictionary by getting the sum of all the values from the NO and YES keys.
            ' Otherwise, it will just use the "_TotalParticipantResponseWeight".
            If GetIgnoreNonVoters() Then
                ' Same rule as the simple case: Take(2) depends on the Yes and No entries coming
                ' first in _VotesAsWeighted.
                participantsResponseWeight = If(Count3rdAnswerVote, _VotesAsWeighted.Values.Sum(), _VotesAsWeighted.Values.Take(2).Sum())
            Else
                participantsResponseWeight = _TotalParticipantResponseWeight
            End If

            ' A zero weight total is treated as a 0% result so the division below never sees zero.
            If participantsResponseWeight <= 0 Then
                UpdatePollResult(0, 0)
            Else
                If _VotesAsWeighted.ContainsKey(YesResultsText) Then
                    Dim winnerVotesWeight As Decimal = _VotesAsWeighted(YesResultsText)
                    Dim winnerPercentage As Decimal = Math.Round(winnerVotesWeight * 100D / participantsResponseWeight, 2)
                    UpdatePollResult(winnerPercentage, winnerVotesWeight)
                Else
                    UpdatePollResult(0, 0)
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "ProcessWeightedPollByVotingRule()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the poll result status (IsPollPassed) based on the vote result.
    ''' </summary>
    ''' <param name="winnerPercentage">The winners percentage value.</param>
    ''' <param name="winnerVotes">The winners votes even if it's weighted votes value.</param>
    Private Sub UpdatePollResult(winnerPercentage As Decimal, winnerVotes As Decimal)
        Try
            Const _FIFTY_PERCENT As Decimal = 50D
            Const _SIXTY_SEVEN_PERCENT As Decimal = 66.67D
            Dim passPercentage As Decimal = _FIFTY_PERCENT
            Dim passPercentageIsEqualAllowed As Boolean = False
            Select Case GetSelectedVotingRuleType()
                Case VotingRuleEnum.SimpleMajority
                    passPercentage = _FIFTY_PERCENT
                Case VotingRuleEnum.TwoByThreeMajority
                    passPercentage = _SIXTY_SEVEN_PERCENT
                    passPercentageIsEqualAllowed = True
                Case VotingRuleEnum.Custom
                    passPercentage = GetUserDefinedPassPercentage()
                    ' A Custom rule compares the percentage only when IsCustomSubRulePercent is
                    ' set. Otherwise the raw Yes count or weight is compared against the same
                    ' defined value as a threshold, e.g. 7 Yes votes pass a threshold of 7. With a
                    ' threshold of 0, a topic with no votes (0 >= 0) is marked passed.
                    IsPollPassed = If(If(CurrentTopicVotingRule.Rule = VotingRuleEnum.SessionRule, _SessionVotingRule.IsCustomSubRulePercent, CurrentTopicVotingRule.IsCustomSubRulePercent),
                                  If(winnerPercentage >= passPercentage, True, False),
                                  If(winnerVotes >= passPercentage, True, False))
                    Return
            End Select
            ' Simple majority needs strictly more than 50%, so 5 Yes of 10 (50.00) fails and 6 of
            ' 10 (60.00) passes. Two-thirds compares with >= against 66.67, so 2 of 3 (66.666…
            ' rounded to 66.67) passes. Any rule not matched above, including SessionRule, keeps
            ' the default of strictly more than 50.
            IsPollPassed = If(passPercentageIsEqualAllowed,
                          If(winnerPercentage >= passPercentage, True, False),
                          If(winnerPercentage > passPercentage, True, False))
        Catch ex As Exception
            HandleException(ex, "UpdatePollResult()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the voting rule for a given agenda topic.
    ''' </summary>
    ''' <returns>The enumeration value for the voting rule type of the current topic.</returns>
    Private Function GetSelectedVotingRuleType() As VotingRuleEnum
        ' With no topic rule this returns SessionRule itself rather than resolving it, which
        ' UpdatePollResult handles with the default strict 50% test.
        If CurrentTopicVotingRule Is Nothing Then
            Return VotingRuleEnum.SessionRule
        ElseIf CurrentTopicVotingRule.Rule = VotingRuleEnum.SessionRule Then
            ' A topic that defers to the session uses the session rule, or SimpleMajority when no
            ' session rule is set.
            Return If(_SessionVotingRule?.Rule, VotingRuleEnum.SimpleMajority)
        Else
            Return CurrentTopicVotingRule.Rule
        End If
    End Function

    ''' <summary>
    ''' Returns the user defined pass percentage value for a given agenda topic.
    ''' </summary>
    ''' <returns>The user defined pass percentage value of the current topic.</returns>
    Private Function GetUserDefinedPassPercentage() As Decimal
        If CurrentTopicVotingRule Is Nothing Then
            Return CDec(0)
        ElseIf CurrentTopicVotingRule.Rule = VotingRuleEnum.SessionRule Then
            ' Without a session rule the custom threshold is 0.
            Return CDec(If(_SessionVotingRule?.DefinedPassPercentag, CDec(0)))
        Else
            Return CDec(CurrentTopicVotingRule.DefinedPassPercentag)
        End If
    End Function

    ''' <summary>
    ''' Returns whether to ignore the non-voters when determining the results for a given agenda topic.
    ''' </summary>
    ''' <returns>The boolean value for ignoring the non-voters or not of the current topic.</returns>
    Public Function GetIgnoreNonVoters() As Boolean
        If CurrentTopicVotingRule Is Nothing Then
            Return False
        ElseIf CurrentTopicVotingRule.Rule = VotingRuleEnum.SessionRule Then
            ' Non-voters count toward the total unless a rule explicitly says otherwise.
            Return If(_SessionVotingRule?.IgnoreNonVoters, False)
        Else
            Return CurrentTopicVotingRule.IgnoreNonVoters
        End If
    End Function

    ''' <summary>
    ''' Switch back to Main view.
    ''' </summary>
    Public Sub SwitchtoMainView()
        Try
            ' IsReviewing is cleared before the closed event, so handlers already see review mode
            ' ended.
            IsReviewing = False
            RaiseEvent ElectionAppControlClosed()
        Catch ex As Exception
            HandleException(ex, "SwitchtoMainView()", False)
        End Try
    End Sub


    ''' <summary>
    ''' Checks to ensure that polling has been stopped.
    ''' </summary>
    Public Function IsPollingReadyToClosed() As Boolean
        Try
            If IsPolling Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            HandleException(ex, "IsPollingReadyToClosed()", True)
        End Try
        ' Reached only after an exception, which reports polling as not ready to close.
        Return False
    End Function

    ''' <summary>
    ''' Clears the voting cards from the display.
    ''' </summary>
    Private Sub ClearPollingDisplay()
        Try
            ResetParticipantVoteUiState(True, True, False)
            ' The polling view is redrawn only for a local session that is not being previewed.
            If Not OnlineSession AndAlso Not IsPreviewing Then
                UpdatePollingView()
            End If
        Catch ex As Exception
            HandleException(ex, "ClearPollingDisplay()", True)
        End Try
    End Sub

    ''' <summary>
    ''' Moves back to main view to cancel the latest editing when space key is clicked.
    ''' </summary>
    Private Sub MoveBackToTopicList()
        Try
            If IsPreloadResultShown Then
                SwitchtoMainView()
            End If
        Catch ex As Exception
            HandleException(ex, "MoveBackToTopicList()", False)
        End Try
    End Sub

    Public Sub MoveBackToAgenda()
        Try
            SwitchtoMainView()
            HidePopups()
        Catch ex As Exception
            HandleException(ex, "MoveBackToTopicList()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the space keyboard event to allow user to press space. to cancel the latest editing
    ''' </summary>
    Private Sub Space_KeyDown(sender As Object, e As KeyEventArgs)
        Try
            ' Space is ignored while reviewing with the sidebar open.
            If IsReviewing AndAlso ShowSidebar Then Return
            ' Only a preloaded poll with the sidebar hidden returns to the topic list on Space.
            If _PollType = PollingType.Preload AndAlso ShowSidebar = False AndAlso e.Key = System.Windows.Input.Key.Space Then
                MoveBackToTopicList()
            End If
        Catch ex As Exception
            HandleException(ex, "Space_KeyDown()", False)
        End Try
    End Sub

    Private Sub NumberValidationTextBox(sender As Object, e As TextCompositionEventArgs)
        e.Handled = IsNonNumericLetter(e.Text)
    End Sub

    Private Function IsNonNumericLetter(letter As String) As Boolean
        ' Matches any character outside 0-9, and a match sets e.Handled to reject the input. An
        ' empty string does not match and is let through.
        Dim numberRegex As New Regex("[^0-9]+")
        Return numberRegex.IsMatch(letter)
    End Function

    ''' <summary>
    ''' Will apply the comfortable layout settings accordingly
    ''' </summary>
    Private Sub ApplyComfortableLayoutSettings()
        Try
            ' This only runs when switching from compact, so repeat calls change nothing.
            ' TruncateName and ShowSubtotal are set here but are not reset by the compact layout.
            If IsCompactLayout Then
                ShowAvatar = True
                ShowKeypadID = True
                ShowStatusBar = True
                ShowTotal = True
                TruncateName = True
                ShowSubtotal = True
                ' Index 1 is the Vertical orientation in ListDirections_SelectionChanged.
                ListDirectionSelectedIndex = 1
                IsCompactLayout = False
                ' Index 2 is the same topic text choice that the compact layout forces.
                TopicTextSelectedIndex = If(ShowColorBlind, 2, 1)
            End If
        Catch ex As Exception
            HandleException(ex, "ApplyComfortableLayoutSettings()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Will apply the compact layout settings accordingly
    ''' </summary>
    Private Sub ApplyCompactLayoutSettings()
        Try
            If Not IsCompactLayout Then

                ShowAvatar = False
                ShowKeypadID = False
                ShowStatusBar = False
                ShowTotal = False
                IsCompactLayout = True
                TopicTextSelectedIndex = 2

            End If
        Catch ex As Exception
            HandleException(ex, "ApplyCompactLayoutSettings()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Upon change of List Direction in user settings panel, it will update the orientation of the Voting Cards.
    ''' </summary>
    Private Sub ListDirections_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            If UpdateSettingsLocally Then
                RaiseEvent VotingGridSettingsUpdated()
            End If
            ' Indexes other than 0 and 1 leave Orientation as it was.
            If ListDirectionSelectedIndex = 0 Then
                Orientation = "Horizontal"
            ElseIf ListDirectionSelectedIndex = 1 Then
                Orientation = "Vertical"
            End If
            If Not GroupAnswers Then RemoveGrouping()
        Catch ex As Exception
            HandleException(ex, "ListDirections_SelectionChanged()", False)
        End Try
    End Sub
    ''' <summary>
    ''' Upon change of Topic Text in user settings panel, it will update the visibility of topic title and description on the topic title bar.
    ''' </summary>
    Private Sub UpdateTopicTextSettings()
        Try
            ' The host is notified only when both flags are set, unlike the other settings
            ' handlers, which check UpdateSettingsLocally alone.
            If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then
                RaiseEvent VotingGridSettingsUpdated()
            End If
            If CurrentGridType <> ElectionAppEnums.VotingGridTypeEnum.NoGrid Then SetupTitleBarVisibility()
        Catch ex As Exception
            HandleException(ex, "UpdateTopicTextSettings()", False)
        End Try
    End Sub

    Public Sub SetupTitleBarVisibility()
        Try
            TopTitleBarViewBox.Visibility = Visibility.Visible
            VoteSummaryView.Visibility = Visibility.Collapsed
            TitleBarOnlyViewBox.Visibility = Visibility.Collapsed
            ' Index 0 hides the title panel and 1 shows it. Any other value swaps the top title
            ' bar for the vote summary.
            If TopicTextSelectedIndex = 0 Then
                TitlePanel.Visibility = Visibility.Collapsed
            ElseIf TopicTextSelectedIndex = 1 Then
                TitlePanel.Visibility = Visibility.Visible
            Else
                VoteSummaryView.Visibility = Visibility.Visible
                TopTitleBarViewBox.Visibility = Visibility.Collapsed
            End If

            ' Answer grids always use the title-bar-only view, whatever the topic text setting.
            If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid _
                OrElse CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid Then
                TopTitleBarViewBox.Visibility = Visibility.Collapsed
                TitleBarOnlyViewBox.Visibility = Visibility.Visible
                VoteSummaryView.Visibility = Visibility.Collapsed
            End If
        Catch ex As Exception
            HandleException(ex, "SetupTitleBarVisibility()", False)
        End Try
    End Sub

    Private Sub ShowNamesCheckBox_Unchecked()
        ' Hiding names forces keypad IDs on.
        ShowKeypadID = True
    End Sub

    ''' <summary>
    '''Sets up the grid for display
    ''' </summary>
    Private Sub GridSettingUpdatedEvent_Handler()
        Try
            ' Page settings are reset before the host receives the new row and column counts, so
            ' paging starts fresh for the new layout.
            ResetParticipantGridPageSettings()

            RaiseEvent SetCurrentQuestionsGrid(RowCount, ColumnCount)
            RaiseEvent OnGridSettingUpdated(CurrentGridType, _CurrentQuestionGridSettings)
            If UpdateSettingsLocally Then RaiseEvent VotingGridSettingsUpdated()
        Catch ex As Exception
            HandleException(ex, "GridSettingUpdatedEvent_Handler()", False)
        End Try
    End Sub
    ''' <summary>
    ''' It will display the popup depending on popup type if it's not shown
    ''' </summary>
    ''' <param name="popupType"></param>
    Public Sub ShowPopup(popupType As ElectionAppEnums.ElectionAppPopupType)
        Try
            ' On the projector screen the host shows the popup, and this control's own popups are
            ' left untouched.
            If IsProjectorScreen Then
                RaiseEvent ShowVotingGridPopUp(popupType)
            Else
                ' Everything else is hidden first so that at most one popup is visible. A popup
                ' type not listed still sets IsPopupShown with nothing shown.
                HidePopups()
                IsPopupShown = True
                Select Case popupType
                    Case ElectionAppEnums.ElectionAppPopupType.ClosePollingFirst
                        ClosePollingFirst_Popup.Visibility = Visibility.Visible
                    Case ElectionAppEnums.ElectionAppPopupType.ScreenshotProgressBar
                        ProgressBarPopup.Visibility = Visibility.Visible
                    Case ElectionAppEnums.ElectionAppPopupType.ClearResponses
                        ClearResponsesPopup.Visibility = Visibility.Visible
                    Case ElectionAppEnums.ElectionAppPopupType.SyncParticipantFirst
                        SyncGroupParticipant_Popup.Visibility = Visibility.Visible
                End Select
            End If
        Catch ex As Exception
            HandleException(ex, "ShowPopup()", False)
        End Try
    End Sub
    ''' <summary>
    ''' It will hide every popup
    ''' </summary>
    Public Sub HidePopups()
        Try
            ProgressBarPopup.Visibility = Visibility.Collapsed
            ClosePollingFirst_Popup.Visibility = Visibility.Collapsed
            ClearResponsesPopup.Visibility = Visibility.Collapsed
            SyncGroupParticipant_Popup.Visibility = Visibility.Collapsed
            IsPopupShown = False
        Catch ex As Exception
            HandleException(ex, "HidePopups()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Closes all popups
    ''' </summary>
    Private Sub CancelPopup_click()
        HidePopups()
    End Sub

    Private Sub ResultsDisplayComboBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            If UpdateSettingsLocally Then
                RaiseEvent VotingGridSettingsUpdated()
            End If
            ' The selected index is cast straight to ResultsTypeEnumeration, so the combo box
            ' items must stay in the enum's order.
            DefaultResultType = CType(ResultsDisplaySelectedIndex, ResultsTypeEnumeration)
            ' Pass/fail is recomputed so the new results type takes effect on the current topic.
            RefreshPollState()
        Catch ex As Exception
            HandleException(ex, "ResultsDisplayComboBox_SelectionChanged()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Raising the "MyPreviewMouseWheelEvent" which is handled by the dashboard to prevent conflict between the dashboard view and the voting view.
    ''' </summary>
    Public Sub ThisElectionAppUserControl_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs) Handles ThisElectionAppUserControl.PreviewMouseWheel
        Try
            RaiseEvent MyPreviewMouseWheelEvent(sender, e)
        Catch ex As Exception
            HandleException(ex, "ThisElectionAppUserControl_PreviewMouseWheel()", False)
        End Try
    End Sub

    ''' <summary>
    ''' On SelectionGrid scrolling view by Mouse Scrolling  
    ''' </summary>
    Public Sub ElectionAppUserControl_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs)
        Try
            ' Paging by wheel only applies to participant-style grids and the no-grid view.
            If IsNoGrid OrElse UseParticipantGrid OrElse UseParticipantAnswerGrid Then
                ' A positive delta (wheel away from the user) pages back, a negative one pages
                ' forward, and zero does nothing.
                If e.Delta > 0 Then
                    DisplayPreviousPageOfParticipants()
                ElseIf e.Delta < 0 Then
                    DisplayNextPageOfParticipants(False)
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "OpElectionAppUserControl_PreviewMouseWheel()", False)
        End Try
    End Sub
    ''' <summary>
    ''' It will toggle the preview grid icon
    ''' </summary>
    Private Sub PreviewGridIcon_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        Try
            ShowSidebar = Not ShowSidebar
        Catch ex As Exception
            HandleException(ex, "PreviewGridIcon_MouseLeftButtonDown()", False)
        End Try
    End Sub

    Private Sub TextBox_GotKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        Try
            Dim focusedTextBox As TextBox = DirectCast(sender, TextBox)
            ' Select all only when focus arrives via Tab, so a mouse click still places the caret
            ' normally. A sender that is not a TextBox makes DirectCast throw into the handler.
            If focusedTextBox IsNot Nothing AndAlso (Not focusedTextBox.IsReadOnly) AndAlso e.KeyboardDevice.IsKeyDown(System.Windows.Input.Key.Tab) Then
                focusedTextBox.SelectAll()
            End If
        Catch ex As Exception
            HandleException(ex, "TextBox_GotKeyboardFocus()", False)
        End Try
    End Sub

    Private Sub ConfirmResetPollingSession_Click()
        Try
            ' The session is reset and its history cleared before the host is told, so listeners
            ' see the emptied state.
            ResetCurrentPollingSession()
            HidePopups()
            ResponseHistory.Clear()
            RaiseEvent ResponseMonitoringResetEvent()
        Catch ex As Exception
            HandleException(ex, "ConfirmResetPollingSession_Click()", False)
        End Try
    End Sub
    ''' <summary>
    ''' We will use this preloaded topic grid as a preview grid to setup question and configure settings
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetupPreviewGrid()
        Try
            IsPreviewGridShown = True
            UIMode = UIModeEnumeration.PollingMode
            ShowSidebar = True
            ResetParticipantVoteUiState(True, True, True)
            ResetParticipantGridPageSettings()
            ClearPolledResults()
        Catch ex As Exception
            HandleException(ex, "SetupPreviewGrid()", False)
        End Try
    End Sub
    ''' <summary>
    ''' We will use this preloaded topic grid as a preview grid to setup question and configure settings
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetupPreviewGridOnProjectorScreen()
        Try
            ' Unlike SetupPreviewGrid, the projector copy does not mark the preview grid as shown
            ' and does not open the sidebar.
            IsPreviewGridShown = False
            UIMode = UIModeEnumeration.PollingMode
            ResetParticipantVoteUiState(True, True, True)
            ResetParticipantGridPageSettings()
            ClearPolledResults()
        Catch ex As Exception
            HandleException(ex, "SetupPreviewGridOnProjectorScreen()", False)
        End Try
    End Sub
    ''' <summary>
    ''' Applying grid settings for all agenda questions
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ApplyGridSettingsToAll_Click(sender As System.Windows.Controls.Button, e As System.Windows.RoutedEventArgs)
        Try
            RaiseEvent ApplyGridSettingsToAll(_CurrentQuestionGridSettings, CurrentGridType)
            RaiseEvent ShowToastMessage("Grid settings applied successfully", "Success", 3000)
            RaiseEvent GridSettingUpdated()
        Catch ex As Exception
            HandleException(ex, "ApplyGridSettingsToAll_Click()", False)
        End Try
    End Sub

#End Region

#End Region

End Class
