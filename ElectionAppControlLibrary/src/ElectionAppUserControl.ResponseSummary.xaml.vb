' Computes per-answer vote tallies and percentages for the answer grid and turns them into display
' text, totals and pass or winner status. Responses come from the multi-vote or single-vote data
' manager. When fixed votes are required and polling has stopped, keypads whose response count is
' not the required number are emptied first. When there are no responses during live polling, the
' list is built from the participants instead. The tallies are written onto each answer in
' MyAnswersList, and the display pass then raises VotesCountUpdated. In review,
' RefreshReviewPollState restores a saved snapshot, recomputes from the stored tallies, or
' recalculates from stored responses.
Imports PollDataStore
Imports PollModels
Imports Xceed.Wpf.Toolkit
Imports System.Data.SqlClient
Imports System.Windows.Threading
Imports System.Windows
Imports CloudVoteAPIViewModels
Imports System.Object

Partial Public Class ElectionAppUserControl
    Inherits System.Windows.Controls.UserControl



    ''' <summary>
    ''' Plain pass-through to the _VoteStates backing field; the assigned array is stored as given,
    ''' with no copy or check.
    ''' </summary>
    Private Property VoteStates As String()
        Get
            Return _VoteStates
        End Get
        Set(ByVal value As String())
            _VoteStates = value
        End Set
    End Property
    ''' <summary>
    ''' Dispatches on DefaultResultType to the simple or the weighted summary; any other result type
    ''' does nothing. Errors go to HandleException rather than propagating to the caller.
    ''' </summary>
    Public Sub CalculateResponseSummary()
        Try
            Select Case DefaultResultType
                Case ResultsTypeEnumeration.Numeric, ResultsTypeEnumeration.Percent
                    CalculateSimpleResponseSummary()
                Case ResultsTypeEnumeration.WeightedAbsolute, ResultsTypeEnumeration.WeightedPercent
                    CalculateWeightedResponseSummary()
            End Select
        Catch ex As Exception
            HandleException(ex, "CalculateResponseSummary", False)
        End Try

    End Sub

    ''' <summary>
    ''' Enforces the fixed-vote rule. With MaxVotes 3, a keypad holding 2 responses has its list
    ''' emptied, while a keypad holding 3 keeps all of them.
    ''' </summary>
    Private Sub RemoveResponsesNotEqualToMaxResponse(ByVal responseCollection As Dictionary(Of String, List(Of Response)),
                                                     ByVal numberOfResponsesPerKeypad As Integer)
        Try
            Dim keys As Dictionary(Of String, List(Of Response)).KeyCollection
            ' Zero means no fixed count is set, so every keypad's responses are left as they are.
            If numberOfResponsesPerKeypad = 0 Then Return
            keys = responseCollection.Keys
            For Each key As String In keys
                'remove if the votes recorded are not equal to max vote
                If responseCollection(key).Count <> numberOfResponsesPerKeypad Then
                    ' The list is cleared in place and its key is left alone, because removing a
                    ' key while enumerating Keys would throw.
                    responseCollection(key).Clear()
                End If
            Next

        Catch ex As Exception
            HandleException(ex, "RemoveResponsesNotEqualToMaxResponse", False)
        End Try
    End Sub

    ''' <summary>
    ''' Gathers responses for one slide, turns them into per-answer counts or weighted sums, stores
    ''' them on the answers, then refreshes the display and the polling view. It exits without any
    ''' change if the settings or the needed data manager are Nothing.
    ''' </summary>
    Private Sub CalculateResponseSummaryForAnswerGrid(ByVal pollSlideOrdinal As Integer)
        Try
            If CurrentMultiVoteSettings Is Nothing Then Exit Sub
            Dim responses As New List(Of Response)
            Dim responsePerAnswer As New List(Of Decimal)
            Dim weightedResponsePerAnswer As New List(Of Decimal)
            If CurrentMultiVoteSettings.IsEnabled Then
                If MyMultiVoteDataManager Is Nothing Then Exit Sub
                'check if Max fixed vote setting is ON
                If CurrentMultiVoteSettings.IsFixedVotesRequired AndAlso Not IsPolling Then
                    ' The filtering runs only once polling has stopped, so partial ballots still
                    ' show while voting is live.
                    Dim responseCollection = MyMultiVoteDataManager.GetResponseDictionary(pollSlideOrdinal)
                    RemoveResponsesNotEqualToMaxResponse(responseCollection, CurrentMultiVoteSettings.MaxVotes)
                End If
                responses = MyMultiVoteDataManager.GetResponses(pollSlideOrdinal)
            Else
                If MySingleVoteDataManager Is Nothing Then Exit Sub
                responses = MySingleVoteDataManager.GetResponses(pollSlideOrdinal)
            End If

            ' An empty result during live polling is replaced by one response per participant, so
            ' the grid reflects participants' current selections.
            responses = InitializeResponsesIfEmpty(responses)

            'calculate reponses per answers based on DefaultResultType
            Select Case DefaultResultType
                Case ResultsTypeEnumeration.Numeric, ResultsTypeEnumeration.Percent
                    responsePerAnswer = VotingResultsManager.GetResponsePerAnswer(responses, MyAnswersList.Count)
                Case ResultsTypeEnumeration.WeightedAbsolute, ResultsTypeEnumeration.WeightedPercent
                    ' Weight is looked up by keypad serial number. A repeated serial would make
                    ' ToDictionary throw, and the Catch below would then end the whole
                    ' calculation.
                    Dim votesByKeypadID As Dictionary(Of String, Decimal) = MyParticipants.ToDictionary(Function(p) p.KeypadSerialNumber, Function(p) p.Weight)
                    ' The total assigned next must be in place before ProcessWeightedResults,
                    ' which reads it as the denominator. For example, with weights 2, 3 and 5,
                    ' where the weight-5 participant has not voted and the weighted responses sum
                    ' to 5, the total is 10.
                    weightedResponsePerAnswer = VotingResultsManager.GetWeightedResponsePerAnswer(responses, votesByKeypadID, MyAnswersList.Count)

                    'total weight of the participants that didn't vote plus the weighted responses
                    _TotalParticipantResponseWeight = MyParticipants.Where(Function(p) p.HasParticipantVoted = False).Sum(Function(p) p.Weight) +
                                                        weightedResponsePerAnswer.Sum
            End Select

            'calculate the result
            Select Case DefaultResultType
                Case ResultsTypeEnumeration.Numeric, ResultsTypeEnumeration.Percent
                    ProcessNumericOrPercentResults(responses, responsePerAnswer)
                Case ResultsTypeEnumeration.WeightedAbsolute, ResultsTypeEnumeration.WeightedPercent
                    ProcessWeightedResults(responses, weightedResponsePerAnswer)
            End Select

            'update the display result
            UpdateAnswerGridDisplayResult()
            'update image count, etc
            UpdatePollingView()

        Catch ex As Exception
            HandleException(ex, "CalculateResponseSummaryForAnswerGrid", False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns a non-empty list unchanged. For an empty or Nothing list, it returns an empty list
    ''' when reviewing, when closing is in progress, or when there are no participants. Otherwise it
    ''' builds one response per participant, using the keypad serial as both KeypadID and
    ''' ParticipantKey and carrying the participant's SelectedAnswerOrdinal.
    ''' </summary>
    Private Function InitializeResponsesIfEmpty(ByVal responses As List(Of Response))
        If responses Is Nothing OrElse responses.Count = 0 Then
            'do not initialize when poll is over
            If IsReviewing OrElse _ClosePollingInProgress = 1 Then
                Return New List(Of Response)
            Else
                If MyParticipants Is Nothing Then Return New List(Of Response)
                Return MyParticipants.Select(Function(p) New Response() With {.KeypadID = p.KeypadSerialNumber, .ParticipantKey = p.KeypadSerialNumber,
                                             .SelectedAnswerOrdinal = p.SelectedAnswerOrdinal}).ToList
            End If
        End If
        Return responses
    End Function

    ''' <summary>
    ''' Follows the same gathering steps as CalculateResponseSummaryForAnswerGrid, but fills the
    ''' numeric and the weighted figures regardless of DefaultResultType, so every answer carries
    ''' all four values. It does not refresh the display or raise any event.
    ''' </summary>
    Private Sub UpdateAnsweGridVotesForAllResultTypes(ByVal pollSlideOrdinal As Integer)
        Try
            If CurrentMultiVoteSettings Is Nothing Then Exit Sub

            Dim responses As New List(Of Response)
            Dim responsePerAnswer As New List(Of Decimal)
            Dim weightedResponsePerAnswer As New List(Of Decimal)

            If CurrentMultiVoteSettings.IsEnabled Then
                If MyMultiVoteDataManager Is Nothing Then Exit Sub
                'check if Max fixed vote setting is ON
                If CurrentMultiVoteSettings.IsFixedVotesRequired AndAlso Not IsPolling Then
                    Dim responseCollection = MyMultiVoteDataManager.GetResponseDictionary(pollSlideOrdinal)
                    RemoveResponsesNotEqualToMaxResponse(responseCollection, CurrentMultiVoteSettings.MaxVotes)
                End If
                responses = MyMultiVoteDataManager.GetResponses(pollSlideOrdinal)
            Else
                If MySingleVoteDataManager Is Nothing Then Exit Sub
                responses = MySingleVoteDataManager.GetResponses(pollSlideOrdinal)
            End If

            'initializes responses
            responses = InitializeResponsesIfEmpty(responses)

            ' The responses are counted whatever the result type, so switching result types later
            ' needs no recalculation from the raw responses.
            responsePerAnswer = VotingResultsManager.GetResponsePerAnswer(responses, MyAnswersList.Count)

            Dim votesByKeypadID As Dictionary(Of String, Decimal) = MyParticipants.ToDictionary(Function(p) p.KeypadSerialNumber, Function(p) p.Weight)
            weightedResponsePerAnswer = VotingResultsManager.GetWeightedResponsePerAnswer(responses, votesByKeypadID, MyAnswersList.Count)


            'update numberic totals. Inculdes the Numeric, Percent. 
            ProcessNumericOrPercentResults(responses, responsePerAnswer)

            'total weight of the participants that didn't vote plus the weighted responses
            _TotalParticipantResponseWeight = MyParticipants.Where(Function(p) p.HasParticipantVoted = False).Sum(Function(p) p.Weight) +
                                                weightedResponsePerAnswer.Sum

            'update weighted totals
            ProcessWeightedResults(responses, weightedResponsePerAnswer)

        Catch ex As Exception
            HandleException(ex, "UpdateAnsweGridVotesForAllResultTypes", False)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the stored figure that matches DefaultResultType for each answer's DisplayVotes.
    ''' Numeric counts are shown with a plain ToString, and the other three types go through
    ''' FormatPercentNumber. TotalVoteCount sums absolute votes for both Numeric and Percent, and
    ''' weighted votes for both weighted types.
    ''' </summary>
    Private Sub UpdateAnswerGridDisplayResult()

        Select Case DefaultResultType
            Case ResultsTypeEnumeration.Numeric
                For i = 0 To MyAnswersList.Count - 1
                    Dim response = MyAnswersList(i).AbsoluteVotes
                    MyAnswersList(i).DisplayVotes = response.ToString
                Next
                TotalVoteCount = MyAnswersList.Sum(Function(v) v.AbsoluteVotes)
            Case ResultsTypeEnumeration.Percent
                For i = 0 To MyAnswersList.Count - 1
                    Dim response = MyAnswersList(i).AbsolutePercentVotes
                    MyAnswersList(i).DisplayVotes = FormatPercentNumber(response.ToString)
                Next
                TotalVoteCount = MyAnswersList.Sum(Function(v) v.AbsoluteVotes)
            Case ResultsTypeEnumeration.WeightedAbsolute
                For i = 0 To MyAnswersList.Count - 1
                    Dim response = MyAnswersList(i).WeightedVotes
                    MyAnswersList(i).DisplayVotes = FormatPercentNumber(response.ToString)
                Next
                TotalVoteCount = MyAnswersList.Sum(Function(v) v.WeightedVotes)

            Case ResultsTypeEnumeration.WeightedPercent
                For i = 0 To MyAnswersList.Count - 1
                    Dim response = MyAnswersList(i).WeightedPercentVotes
                    MyAnswersList(i).DisplayVotes = FormatPercentNumber(response.ToString)
                Next
                TotalVoteCount = MyAnswersList.Sum(Function(v) v.WeightedVotes)

        End Select

        ' The Yes, No and Abstain counts are passed along as they currently stand; they are not
        ' recomputed here.
        RaiseEvent VotesCountUpdated(TotalVoteCount, YesResultsCount, NoResultsCount, AbstainResultsCount)

    End Sub

    ''' <summary>
    ''' Writes counts and percentages onto each answer. Answers beyond the length of a returned list
    ''' get 0.
    ''' </summary>
    Private Sub ProcessNumericOrPercentResults(ByVal responses As List(Of Response), ByVal responsePerAnswer As List(Of Decimal))
        Dim GetAbsolutePercentVotes As List(Of Decimal)
        Dim numberOfNGvotes As Decimal

        ' Sets the percentage denominator. Ignoring non-voters uses the votes cast; otherwise
        ' every participant counts. With 10 participants and votes of 4 and 2, the denominator is
        ' 6 in the first case and 10 in the second.
        numberOfNGvotes = If(GetIgnoreNonVoters, responsePerAnswer.Sum, CType(MyParticipants.Count, Decimal))

        GetAbsolutePercentVotes = VotingResultsManager.GetPercentageResponsePerAnswer(responsePerAnswer, numberOfNGvotes, NoOfDecimalPlaces)

        For i = 0 To MyAnswersList.Count - 1
            MyAnswersList(i).AbsoluteVotes = If(i < responsePerAnswer.Count, responsePerAnswer(i), 0D)
            MyAnswersList(i).AbsolutePercentVotes = If(i < GetAbsolutePercentVotes.Count, GetAbsolutePercentVotes(i), 0D)
        Next

    End Sub

    ''' <summary>
    ''' This is the weighted counterpart of ProcessNumericOrPercentResults. When non-voters are
    ''' counted, it depends on _TotalParticipantResponseWeight having been set by the caller
    ''' beforehand.
    ''' </summary>
    Private Sub ProcessWeightedResults(ByVal responses As List(Of Response), ByVal responsePerAnswer As List(Of Decimal))
        Dim GetWeightedPercentVotes As List(Of Decimal)
        Dim totalResponseWeightPerAnswer As Decimal
        totalResponseWeightPerAnswer = If(GetIgnoreNonVoters, responsePerAnswer.Sum, _TotalParticipantResponseWeight)

        GetWeightedPercentVotes = VotingResultsManager.GetPercentageResponsePerAnswer(responsePerAnswer, totalResponseWeightPerAnswer, NoOfDecimalPlaces)

        For i = 0 To MyAnswersList.Count - 1
            MyAnswersList(i).WeightedVotes = If(i < responsePerAnswer.Count, responsePerAnswer(i), 0D)
            MyAnswersList(i).WeightedPercentVotes = If(i < GetWeightedPercentVotes.Count, GetWeightedPercentVotes(i), 0D)
        Next
    End Sub

    ''' <summary>
    ''' Recomputes only the percentage figures from the tallies already stored on the answers,
    ''' leaving the counts untouched. Result types other than Percent and WeightedPercent are left
    ''' unchanged.
    ''' </summary>
    Private Sub RecomputeAnswerGridReviewPercentages()
        Try
            If MyAnswersList Is Nothing OrElse MyAnswersList.Count = 0 Then Return

            Select Case DefaultResultType
                Case ResultsTypeEnumeration.Percent
                    Dim absoluteVotes = MyAnswersList.Select(Function(ans) ans.AbsoluteVotes).ToList()
                    Dim totalVotes = absoluteVotes.Sum()
                    ' With no participants loaded, it falls back to the votes cast, so the
                    ' denominator is not zero merely because the participant list is empty.
                    Dim totalNoOfVotes = If(GetIgnoreNonVoters(), totalVotes,
                                            If(MyParticipants IsNot Nothing AndAlso MyParticipants.Count > 0, CType(MyParticipants.Count, Decimal), totalVotes))
                    Dim percentVotes = VotingResultsManager.GetPercentageResponsePerAnswer(absoluteVotes, totalNoOfVotes, NoOfDecimalPlaces)
                    For i = 0 To MyAnswersList.Count - 1
                        MyAnswersList(i).AbsolutePercentVotes = If(i < percentVotes.Count, percentVotes(i), 0D)
                    Next
                Case ResultsTypeEnumeration.WeightedPercent
                    Dim weightedVotes = MyAnswersList.Select(Function(ans) ans.WeightedVotes).ToList()
                    Dim totalWeightedVotes = weightedVotes.Sum()
                    ' The denominator here is the weight of all participants. With stored weighted
                    ' votes of 6 and 4 and participant weights summing to 20, the percentages are
                    ' computed against 20; if the weights sum to 0, they are computed against 10.
                    Dim totalParticipantResponseWeight = If(MyParticipants IsNot Nothing AndAlso MyParticipants.Count > 0, MyParticipants.Sum(Function(participant) participant.Weight), 0D)
                    Dim totalNoOfVotes = If(GetIgnoreNonVoters(), totalWeightedVotes,
                                            If(totalParticipantResponseWeight > 0D, totalParticipantResponseWeight, totalWeightedVotes))
                    Dim percentVotes = VotingResultsManager.GetPercentageResponsePerAnswer(weightedVotes, totalNoOfVotes, NoOfDecimalPlaces)
                    For i = 0 To MyAnswersList.Count - 1
                        MyAnswersList(i).WeightedPercentVotes = If(i < percentVotes.Count, percentVotes(i), 0D)
                    Next
            End Select
        Catch ex As Exception
            HandleException(ex, "RecomputeAnswerGridReviewPercentages", False)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the review display. Answer grids first use any saved review state, then preloaded
    ''' results, then a full recalculation for ReviewPollSlideOrdinal. Other grid types recalculate
    ''' the session summary and also raise UpdateGridParticipantsEvent.
    ''' </summary>
    Private Sub RefreshReviewPollState()
        'refresh from ReviewPollSlideOrdinal
        If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid OrElse
            CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid Then
            ' This guard stops a refresh from running while a snapshot restore is already in
            ' progress.
            If _IsRestoringAnswerGridReviewSnapshot Then Return

            If _ReviewQuestionState IsNot Nothing AndAlso _ReviewQuestionState.Answers IsNot Nothing AndAlso _ReviewQuestionState.Answers.Count > 0 Then
                ' An empty grid is rebuilt from the snapshot. Otherwise the current tallies are
                ' kept and only the percentages, display and status are recomputed.
                If MyAnswersList Is Nothing OrElse MyAnswersList.Count = 0 Then
                    RestoreAnswerGridReviewSnapshot(_ReviewQuestionState)
                Else
                    RecomputeAnswerGridReviewPercentages()
                    UpdateAnswerGridDisplayResult()
                    UpdateAnswerGridReviewStatusFromCurrentSnapshot()
                End If
                SetResultsType()
                RaiseEvent UpdateResultsDisplayAndChart(_ResultsDisplaySelectedIndex, GetResponseDictForResult(Nothing))

            ElseIf IsPreloadResultShown Then
                CalculatePollStatusForAnswerGrid(ReviewPollSlideOrdinal)
                RaiseEvent UpdateResultsDisplayAndChart(_ResultsDisplaySelectedIndex, GetResponseDictForResult(Nothing))
            Else
                CalculateResponseSummaryForAnswerGrid(ReviewPollSlideOrdinal)
                RaiseEvent UpdateResultsDisplayAndChart(_ResultsDisplaySelectedIndex, GetResponseDictForResult(Nothing))
            End If
        Else
            If IsPreloadResultShown Then
                CalculatePollStatus()
            Else
                CalculateResponseSummary()
            End If
            SetResultsType()
            RaiseEvent UpdateResultsDisplayAndChart(_ResultsDisplaySelectedIndex, GetResponseDictForResult(Nothing))
            RaiseEvent UpdateGridParticipantsEvent(DisplayParticipants)

        End If

    End Sub

    ''' <summary>
    ''' Stores the flag in RemoveLeastVoteGetter as given, with no further action.
    ''' </summary>
    Public Sub SetemoveLeastVoteGetter(ByVal value As Boolean)

        RemoveLeastVoteGetter = value

    End Sub

    ''' <summary>
    ''' Re-evaluates pass and winner status from the answers' stored tallies. It uses absolute votes
    ''' for Numeric and Percent and weighted votes for the weighted types, then marks the least vote
    ''' getters and calls SetWinner.
    ''' </summary>
    Private Sub UpdateAnswerGridReviewStatusFromCurrentSnapshot()

        Try
            If MyAnswersList Is Nothing OrElse MyAnswersList.Count = 0 Then Return

            ' The reviewed poll is marked as resumable before any result is evaluated.
            CanResume = True
            GetPassPercentage()

            Dim answers = MyAnswersList.ToList()
            ' A custom tie rule applies when the topic rule is Custom with a custom sub-rule
            ' number, or is SessionRule while the session rule is Custom with that flag. Then
            ' UpdatePollResult gets the top vote count instead of a percentage.
            Dim hasSessionCustomTieRule As Boolean = CurrentTopicVotingRule IsNot Nothing AndAlso
                ((CurrentTopicVotingRule.Rule = VotingRuleEnum.Custom AndAlso CurrentTopicVotingRule.IsCustomSubRuleNumber) OrElse
                (CurrentTopicVotingRule.Rule = VotingRuleEnum.SessionRule AndAlso
                 _SessionVotingRule IsNot Nothing AndAlso
                 _SessionVotingRule.IsCustomSubRuleNumber AndAlso
                 _SessionVotingRule.Rule = VotingRuleEnum.Custom))

            Dim totalResponseCount = answers.Sum(Function(ans) If((DefaultResultType = ResultsTypeEnumeration.Numeric OrElse DefaultResultType = ResultsTypeEnumeration.Percent), ans.AbsoluteVotes, ans.WeightedVotes))
            ' When no votes were cast, the poll is marked not passed and no answer wins. Least
            ' vote getters and the winner display are still updated before returning.
            If totalResponseCount <= 0 Then
                IsPollPassed = False
                answers.ForEach(Sub(ans) ans.IsWinner = False)
                MarkLeastVoteGetters(answers)
                SetWinner()
                Return
            End If
            Dim maxVote = answers.Select(Function(ans) If((DefaultResultType = ResultsTypeEnumeration.Numeric OrElse DefaultResultType = ResultsTypeEnumeration.Percent), ans.AbsoluteVotes, ans.WeightedVotes)).DefaultIfEmpty(0D).Max()

            ' The leading subset includes every answer tied at the maximum, so a tie yields
            ' several leaders.
            Dim leadingSubset = answers.Where(Function(ans) If((DefaultResultType = ResultsTypeEnumeration.Numeric OrElse DefaultResultType = ResultsTypeEnumeration.Percent), ans.AbsoluteVotes = maxVote, ans.WeightedVotes = maxVote)).ToList()

            If hasSessionCustomTieRule Then
                ' Under the custom tie rule, the top count is passed in place of a percentage,
                ' which is given as 0.
                UpdatePollResult(0D, maxVote)
            Else

                Dim totalNoOfVotes = totalResponseCount

                If Not GetIgnoreNonVoters() Then
                    If DefaultResultType = ResultsTypeEnumeration.Numeric OrElse DefaultResultType = ResultsTypeEnumeration.Percent Then
                        totalNoOfVotes = If(MyParticipants IsNot Nothing AndAlso MyParticipants.Count > 0, CType(MyParticipants.Count, Decimal), totalResponseCount)
                    Else
                        Dim totalParticipantResponseWeight = If(MyParticipants IsNot Nothing AndAlso MyParticipants.Count > 0, MyParticipants.Sum(Function(participant) participant.Weight), 0D)
                        totalNoOfVotes = If(totalParticipantResponseWeight > 0D, totalParticipantResponseWeight, totalResponseCount)
                    End If
                End If

                ' For example, a top count of 7 against 20 participants gives 35.00, since the
                ' result is rounded to two decimals. A denominator of 0 gives 0.
                Dim computedPercentAfterCalculation = If(totalNoOfVotes > 0D, Math.Round(maxVote * 100D / totalNoOfVotes, 2), 0D)
                UpdatePollResult(computedPercentAfterCalculation, 0D)
            End If

            answers.ForEach(Sub(ans) ans.IsWinner = False)
            ' IsPollPassed is read after UpdatePollResult, so each tied leader is marked as a
            ' winner exactly when the poll stands as passed, and every other answer is not.
            leadingSubset.ForEach(Sub(ans) ans.IsWinner = IsPollPassed)

            MarkLeastVoteGetters(answers)
            SetWinner()
        Catch ex As Exception
            HandleException(ex, "UpdateAnswerGridReviewStatusFromCurrentSnapshot()", False)
        End Try
    End Sub

End Class
