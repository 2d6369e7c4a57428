' Processes offline responses, closes a polling session, and saves screenshots and participant
' data for the active poll. HandleOfflinePolling records new responses first, then refreshes the
' view and summaries according to the grid type. OnClosePolling is guarded by an interlocked flag.
' It waits for pending view updates, stops the countdown, closes the hardware manager, and
' finalizes the vote state. It then sets the status text, stores the result, and raises results
' and closed events. Finally, it either commits or discards locally recorded responses, exports
' screenshots and renders the closed question state.
Imports System.Windows.Threading
Imports PollingConnectivityModels
Imports CloudVoteAPIViewModels
Imports System.Windows.Media.Animation
Imports System.Timers
Imports System.ComponentModel
Imports PollModels
Imports PollDataStore
Imports System.Windows
Imports System.Windows.Controls
Imports System.Threading
Imports System.Drawing
Imports Xceed.Wpf.Toolkit

Partial Public Class ElectionAppUserControl
    Inherits UserControl
    Implements INotifyPropertyChanged

#Region "Polling"
    ''' <summary>
    ''' Handles offline polling (polling when using keypads or IR devices that are unable to connect to the server in real-time)
    ''' </summary>
    Private Async Function HandleOfflinePolling() As Task
        ' Responses are recorded before any check below, so the added-response tests see this
        ' round's data.
        Await RecordNewResponses()

        If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Then
            ' The early return also skips ResetResponseFlags and RaiseVotesCountUpdated, so the
            ' flags stay as they were for the next call.
            If ResponseNotAdded() Then
                Return
            Else
                UpdatePollingView()
                ' The answer-grid summary is recalculated for the active slide only after the view
                ' has been refreshed.
                CalculateResponseSummaryForAnswerGrid(_ActivePollSlideOrdinal)
            End If
        Else

            'here if the hardware device connected remotely or if demo mode viewmodel flag is hiding untimely device interaction until time elapsed (OnDeviceInteraction event)
            If ResponseAddedOrDemoMode() Then
                UpdatePollingView()
            End If
        End If

        ' Flags are reset only after the view work above, and the vote-count event is raised on
        ' every path that reaches here.
        ResetResponseFlags()
        RaiseVotesCountUpdated()


    End Function

    ''' <summary>
    ''' Operation/Methods to be executed when closing a polling session
    ''' </summary>
    Public Async Sub OnClosePolling()
        ' Exchange stores 1 and returns the old value. If the old value was already 1, another
        ' close is still running, because this Async Sub can be re-entered during its awaits, and
        ' this call returns. The Finally block resets the flag to 0.
        If Interlocked.Exchange(_ClosePollingInProgress, 1) = 1 Then
            Return
        End If

        Try
            ' Pending polling view updates must settle before the countdown stops and the vote
            ' state is finalized.
            Await WaitForPollingViewUpdateIdleAsync()

            CountdownVM.StopCommand.Execute(Nothing)

            IsReviewing = True

            ' Only grid types other than the answers grid call OnResumePolling here.
            If CurrentGridType <> ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Then OnResumePolling()

            ShowHelpMessage = False

            ' The hardware manager is closed for hybrid sessions and for offline sessions. Purely
            ' online sessions leave it alone, and both branches check it for Nothing.
            If IsHybrid Then
                If Not MyHardwarePollingManager Is Nothing Then
                    MyHardwarePollingManager.ClosePolling()
                End If
            ElseIf Not OnlineSession AndAlso Not MyHardwarePollingManager Is Nothing Then
                MyHardwarePollingManager.ClosePolling()
            End If

            ' The result may be Nothing. The ?. below and the fallback when votesFinal is built
            ' handle that case.
            Dim votesReconApply As VoteProjectionReconciliationResult = Await FinalizeVoteStateBeforeCloseAsync()

            If IsHybrid OrElse OnlineSession Then
                RaiseEvent ClosePollOnline(GetIgnoreNonVoters(), GetResponseDictForResult(votesReconApply?.CanonicalSummary))
                ' Finalization runs again after the ClosePollOnline handlers, and the second
                ' result replaces the first for everything that follows.
                votesReconApply = Await FinalizeVoteStateBeforeCloseAsync()
            End If

            IsPolling = False

            RaiseEvent UpdateAutoPreviewEvent()
            ScreenshotProgress = 0

            UIMode = UIModeEnumeration.PollingMode

            updatePollingStatusIndicator(IsPolling, False)

            If DelayedResults Then
                ForcedHideParticipantResponse = False
            End If

            If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Then

                ' Several winners are joined with commas. For example, winners "A" and "B" give
                ' the status text "A, B".
                Dim WinningAnswerList As List(Of ElectionAnswer) = MyAnswersList.Where(Function(ans) ans.IsWinner = True).ToList()
                Dim WinningAnswers As String = String.Join(", ", WinningAnswerList.Select(Function(ans) ans.AnswerText).ToArray())

                If Not String.IsNullOrEmpty(WinningAnswers) Then
                    StatusText = WinningAnswers
                Else 'if there is no winner
                    ' With no winner, the status is "Inconclusive" if any votes were counted and
                    ' "None" when TotalVoteCount is 0.
                    If TotalVoteCount > 0 Then
                        StatusText = "Inconclusive"
                    Else
                        StatusText = "None"
                    End If
                End If

                UpdateStatusBarColor(StatusText, WinningAnswerList.Count > 0)
            Else
                ' For other grid types StatusText is not changed here. Only the ad hoc flag may be
                ' set.
                If _PollType = PollingType.Adhoc Then
                    _IsLastPollAdhoc = True
                End If
            End If

            ' The status text computed above is stored as the polled question's result for this
            ' slide ordinal.
            _MyLocalPollService.UpdatePolledQuestionResult(MyLocalCredential, _MyPollingSession.SessionKey, _ActivePollSlideOrdinal, StatusText)

            ' The reconciled canonical summary is preferred. When it is missing, a summary is
            ' computed directly.
            Dim votesFinal As CanonicalVoteSummary = If(votesReconApply IsNot Nothing AndAlso votesReconApply.CanonicalSummary IsNot Nothing, votesReconApply.CanonicalSummary, GetCanonicalVoteSummary(Nothing))
            Dim participantProjectionSummary As CanonicalVoteSummary = GetParticipantProjectionSummary()
            Dim FinalTotalVoteCount As Decimal = votesFinal.Total
            Dim FinalYesVoteCount As Decimal = votesFinal.Yes
            Dim FinalNoVoteCount As Decimal = votesFinal.No
            Dim FinalAbstainVoteCount As Decimal = votesFinal.Abstain

            ' For the answers grid, the results event is raised only when the answer list exists
            ' and has items. Other grid types always raise it.
            Dim shouldRaiseResultsUpdate As Boolean = (CurrentGridType <> ElectionAppEnums.VotingGridTypeEnum.AnswersGrid) Or (MyAnswersList IsNot Nothing AndAlso MyAnswersList.Count > 0)
            If shouldRaiseResultsUpdate Then
                RaiseEvent UpdateResultsDisplayAndChart(_ResultsDisplaySelectedIndex, GetResponseDictForResult(votesFinal))
            End If
            If CurrentGridType <> ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Then
                ' Counts from the data summary and from the UI display are logged side by side so
                ' they can be compared.
                LogInformation("OnClosePolling()", $"Final Vote Count in DataManager: Total Votes = {FinalTotalVoteCount}, Yes = {FinalYesVoteCount}, No = {FinalNoVoteCount}, Abstain = {FinalAbstainVoteCount}")
                LogInformation("OnClosePolling()", $"Final Vote Count on UI Display: Total Votes = {TotalVoteCount}, Yes = {Me(YesResultsText)}, No = {Me(NoResultsText)}, Abstain = {Me(AbstainResultsText)}")
            End If
            ClosePollingView.Visibility = Visibility.Collapsed

            ' Non-hybrid demo and online sessions skip the local commit. Only online sessions
            ' discard local responses; demo sessions keep them.
            If (IsDemoMode OrElse OnlineSession) AndAlso Not IsHybrid Then
                If OnlineSession Then
                    RaiseEvent DiscardLocallyRecordedResponses()
                End If
            Else
                ' Local discard and hardware cleanup happen only after a successful commit, so
                ' responses are not dropped when saving fails.
                If CommitResponsesToDataStore() Then
                    RaiseEvent DiscardLocallyRecordedResponses()

                    ClearHardwareResponsesAfterPollClose()
                Else
                    LogInformation("OnClosePolling()", "Skipped local response discard and hardware response cleanup because final response commit failed.")
                End If

                SaveActivePollVotingRule()

                ' The session is reloaded after the voting rule is saved so later steps use the
                ' stored state.
                _MyPollingSession = _MyLocalPollService.GetPollingSession(MyLocalCredential, _MyPollingSession.SessionKey)

                ' For example, a resources path "R" with slide ordinal 3 gives "R/Poll3/".
                Dim exportPath As String = _MyPollingSessionResourcesPath & "/Poll" & _ActivePollSlideOrdinal & "/"

                If ScreenShotSavingEnabled Then
                    ShowPopup(ElectionAppEnums.ElectionAppPopupType.ScreenshotProgressBar)

                    ' Participant-based grids export vote data screenshots. Other grids export
                    ' answer-grid screenshots.
                    If UseParticipantGrid OrElse UseParticipantAnswerGrid Then
                        Await ExportVoteDataAsScreenShotsAsync(exportPath)
                    Else
                        Await ExportAnswerGridVoteDataAsScreenShotsAsync(exportPath)
                    End If
                End If
            End If

            Dim closedPollQuestionState As QuestionState = GetClosedPollQuestionState()

            ' Q&A polls pass the winner text. Other grid types pass an empty string.
            If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Then
                'Q & A
                RaiseEvent ElectionQuestionPollingClosed(closedPollQuestionState, StatusText)
            Else
                RaiseEvent ElectionQuestionPollingClosed(closedPollQuestionState, String.Empty)

                ' A group summary is built only for the participant groups grid when at least one
                ' group exists.
                If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantGroupsGrid AndAlso ParticipantGroupsDic IsNot Nothing AndAlso ParticipantGroupsDic.Count > 0 AndAlso FinalTotalVoteCount >= 0 Then
                    _GroupVoteSummaryViewModel.YesResultsText = YesResultsText
                    _GroupVoteSummaryViewModel.NoResultsText = NoResultsText
                    _GroupVoteSummaryViewModel.ResultType = ResultType

                    _GroupVoteSummaryViewModel.Enable3rdAnswerOption = Enable3rdAnswerOption
                    _GroupVoteSummaryViewModel.Count3rdAnswerVote = Count3rdAnswerVote

                    'set voting rule for the gridtype responses
                    _GroupVoteSummaryViewModel.CurrentTopicVotingRule = New VotingRule() With {.Rule = GetSelectedVotingRuleType(), .IgnoreNonVoters = CurrentTopicVotingRule.IgnoreNonVoters, .DefinedPassPercentag = GetUserDefinedPassPercentage(), .IsCustomSubRulePercent = If(CurrentTopicVotingRule.Rule = VotingRuleEnum.SessionRule AndAlso _SessionVotingRule IsNot Nothing, _SessionVotingRule.IsCustomSubRulePercent, CurrentTopicVotingRule.IsCustomSubRulePercent)}

                    _GroupVoteSummaryViewModel.ShowSummary(ParticipantGroupsDic, StatusText)

                    ' The summary is always computed by ShowSummary and then closed when it should
                    ' not be shown.
                    If Not ShouldShowGroupVoteSummary() Then
                        _GroupVoteSummaryViewModel.CloseSummary()
                    End If
                End If
            End If

            RenderClosedPollQuestionState(closedPollQuestionState)

            HidePopups()

            CheckAnswersGrouping(True)

            ResetResumeSessionValues()

            LogPollingStatus(_ActivePollSlideOrdinal)

            ' Participants are flushed for reports before the question may be moved to the end and
            ' its state saved.
            Await FlushParticipantsForReportsAsync()

            If MainLayout.SideBarSettings.MoveItemstoBottom Then
                QuestionViewModel.MoveQuestionToEnd()
            End If

            RaiseEvent SaveQuestionStateOnClosePoll()

            NoGridPreviewIsReady = False
        Catch ex As Exception
            ' Failures are handled and logged instead of propagating, since nothing can await this
            ' Async Sub.
            HandleException(ex, "OnClosePolling()", False)
            LogInformation("OnClosePolling()", $"Error encountered: {ex.Message}")
        Finally
            ' The guard is cleared even after an exception, so a later close attempt can run.
            Interlocked.Exchange(_ClosePollingInProgress, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Saves a screen shot of the participant's response feedback at a specified "slide ordinal"
    ''' </summary>
    Public Async Sub SaveScreenShot(SlideOrdinal As Integer)
        ' The path uses the same "/Poll<ordinal>/" layout as the export done when polling closes.
        Dim savePath As String = _MyPollingSessionResourcesPath & "/Poll" & SlideOrdinal & "/"

        If UseParticipantGrid OrElse UseParticipantAnswerGrid Then
            Await ExportVoteDataAsScreenShotsAsync(savePath)
        Else
            Await ExportAnswerGridVoteDataAsScreenShotsAsync(savePath)
        End If
    End Sub

    ''' <summary>
    ''' Safely saves listed participants to EDI backup for in-progress polls
    ''' </summary>
    ''' <remarks>Failure to save won't affect ongoing polls</remarks>
    Public Async Sub SaveParticipantsForReports()
        ' False is passed to the async save. This wrapper lets callers start the save without
        ' awaiting it.
        Await SaveParticipantsForReportsAsync(False)
    End Sub
#End Region

End Class
