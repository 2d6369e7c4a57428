' Computes poll results for the election control. Per-response counts or summed weights come from
' MyParticipants, are turned into percentages of either the voters or the whole pool, and are
' raised through VotesCountUpdated. For answer grids, CalculatePollStatusForAnswerGrid refreshes
' the answer votes, then compares each answer against a pass percentage drawn from the voting
' rule. It then handles the runoff review phase and flags winners once polling has stopped.
' Removing an answer updates both MyAnswersList and the current question's answers, then relabels
' them. Grid totals come from the single-vote or multi-vote data manager for the given slide
' ordinal.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Xaml.Behaviors
Imports PollModels
Imports ElectionAppControlLibrary.ElectionAppUserControl
Imports PollModels.GridParticipant
Imports PollDataStore.InMenoryDataManagement
Imports CloudVotePathsLocator
Imports HardwarePollingManager
Imports CSVLibrary
Imports Newtonsoft.Json
Imports LoggingLibrary.DataLogging
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels
Imports PollServiceLibrary
Imports PollHubProxyForWPF

Partial Public Class ElectionAppUserControl
    Inherits UserControl
    Implements INotifyPropertyChanged



    ''' <summary>
    ''' Counts participants per response text and publishes either the counts or their percentages.
    ''' With no participants it returns before resetting, so earlier tallies and percentages stay as
    ''' they were.
    ''' </summary>
    Public Sub CalculateSimpleResponseSummary()

        Try
            If MyParticipants Is Nothing OrElse MyParticipants.Count = 0 Then
                Return
            End If
            ResetVotes()

            ' Only the yes, no and abstain texts map to a response state. Any other entry in
            ' VoteStates gets a count of 0, so it adds nothing to the total.
            Dim votesMapping As Dictionary(Of String, GridParticipant.ResponseStateEnumeration) = New Dictionary(Of String, GridParticipant.ResponseStateEnumeration)() From {
                {YesResultsText, GridParticipant.ResponseStateEnumeration.Yes},
                {NoResultsText, GridParticipant.ResponseStateEnumeration.No},
                {AbstainResultsText, GridParticipant.ResponseStateEnumeration.Abstain}
            }

            For Each voteState As String In VoteStates
                If Not votesMapping.ContainsKey(voteState) Then
                    ' Me(voteState) is the control's default indexer, keyed by the state text.
                    Me(voteState) = 0
                Else
                    Dim response As ResponseStateEnumeration = votesMapping(voteState)
                    Me(voteState) = New Decimal(Me.MyParticipants.Where(Function(p) p.ResponseState = response).Count)
                End If
            Next
            Me.TotalVoteCount = VoteStates.Sum(Function(p) Me(p))
            ' The denominator depends on GetIgnoreNonVoters. Example: 10 participants with 4 yes,
            ' 2 no and 0 abstain give a pool of 6 when non-voters are ignored (yes 66.67%), or 10
            ' otherwise (yes 40%).
            Dim totalPoolPercent As Integer = Convert.ToInt32(If(Me.GetIgnoreNonVoters(), Me.TotalVoteCount, Me.TotalNumberOfParticipants))

            ' A zero total sets every percentage to "0" instead of dividing, which matters when
            ' the pool is the vote total itself.
            If Me.TotalVoteCount = 0 Then
                Dim r As String
                For Each r In VoteStates
                    Me.VotesAsPercent(r) = "0"
                Next

            Else
                For Each r In VoteStates

                    ' Rounds to NoOfDecimalPlaces. For example, 100*4/6 = 66.666… becomes 66.67
                    ' with two places.
                    Dim percent As Decimal = Math.Round(100 * Me(r) / totalPoolPercent, Me.NoOfDecimalPlaces)
                    Me.VotesAsPercent(r) = FormatPercentNumber(percent.ToString())
                Next

            End If

            ' IsPercentResult decides whether the event carries the formatted percent strings or
            ' the raw counts, always in yes, no, abstain order.
            If Me.IsPercentResult Then

                RaiseEvent VotesCountUpdated(TotalVoteCount, Me.VotesAsPercent(YesResultsText), Me.VotesAsPercent(NoResultsText), Me.VotesAsPercent(AbstainResultsText))
            Else

                RaiseEvent VotesCountUpdated(Me.TotalVoteCount, Me(YesResultsText), Me(NoResultsText), Me(AbstainResultsText))
            End If


        Catch ex As Exception
            HandleException(ex, "CalculateSimpleResponseSummary", False)
        End Try
    End Sub


    ''' <summary>
    ''' Weighted counterpart of CalculateSimpleResponseSummary. Each response state's value is the
    ''' sum of the Weight of the participants who gave it, stored in _VotesAsWeighted rather than
    ''' through the indexer.
    ''' </summary>
    Public Sub CalculateWeightedResponseSummary()
        Try
            If MyParticipants Is Nothing OrElse MyParticipants.Count = 0 Then
                Return
            End If
            ResetVotes()

            Dim votesMapping As Dictionary(Of String, GridParticipant.ResponseStateEnumeration) = New Dictionary(Of String, GridParticipant.ResponseStateEnumeration)() From {
                {YesResultsText, GridParticipant.ResponseStateEnumeration.Yes},
                {NoResultsText, GridParticipant.ResponseStateEnumeration.No},
                {AbstainResultsText, GridParticipant.ResponseStateEnumeration.Abstain}
            }


            For Each voteState As String In VoteStates
                If Not votesMapping.ContainsKey(voteState) Then
                    Me._VotesAsWeighted(voteState) = 0
                Else
                    Dim response As ResponseStateEnumeration = votesMapping(voteState)
                    Dim sum As Decimal = Me.MyParticipants.Where(Function(p) p.ResponseState = response).
                                            Sum(Function(p) p.Weight)
                    Me._VotesAsWeighted(voteState) = sum
                End If
            Next
            ' Here TotalVoteCount holds the total weight voted, not a head count.
            Me.TotalVoteCount = VoteStates.Sum(Function(p) Me.VotesAsWeighted(p))
            Dim totalPoolWeight As Double
            ' Example: yes weight 3.5, no 1.5 and a participant pool weight of 10 give yes 70%
            ' when non-voters are ignored (pool 5), or 35% against the full pool.
            If Me.GetIgnoreNonVoters() Then
                totalPoolWeight = Me.TotalVoteCount
            Else
                totalPoolWeight = Me._TotalParticipantResponseWeight
            End If

            If Me.TotalVoteCount = 0 Then
                Dim r As String
                For Each r In VoteStates
                    Me.VotesAsWeightedPercent(r) = "0"
                Next

            Else
                For Each r In VoteStates

                    Dim percent As Double


                    ' Computed as Double, so weights are converted before rounding to
                    ' NoOfDecimalPlaces.
                    percent = Math.Round(100 * Me.VotesAsWeighted(r) / totalPoolWeight, Me.NoOfDecimalPlaces)
                    Me.VotesAsWeightedPercent(r) = FormatPercentNumber(percent.ToString())
                Next

            End If

            If Me.IsPercentResult Then

                RaiseEvent VotesCountUpdated(Me.TotalVoteCount, Me.VotesAsWeightedPercent(YesResultsText), Me.VotesAsWeightedPercent(NoResultsText), Me.VotesAsWeightedPercent(AbstainResultsText))

            Else
                RaiseEvent VotesCountUpdated(TotalVoteCount, Me.VotesAsWeighted(YesResultsText), Me.VotesAsWeighted(NoResultsText), Me.VotesAsWeighted(AbstainResultsText))
            End If

        Catch ex As Exception
            HandleException(ex, "CalculateWeightedResponseSummary", False)
        End Try
    End Sub


    ''' <summary>
    ''' Stores the three values on the motion, Second and notes members as given, without any
    ''' checks.
    ''' </summary>
    Public Sub SetPreVoteDetails(motionPerson As String, secondPerson As String, notes As String)
        Me.motion = motionPerson
        Me.Second = secondPerson
        Me.notes = notes
    End Sub


    ''' <summary>
    ''' Re-renders a numeric string with the fixed-point "F" format and NoOfDecimalPlaces, so 50
    ''' becomes "50.00" with two places. A string that does not parse as Decimal is returned
    ''' unchanged.
    ''' </summary>
    Private Function FormatPercentNumber(number As String) As String
        Dim num As Decimal

        Dim returnValue As String
        If Decimal.TryParse(number, num) Then
            returnValue = num.ToString("F" & NoOfDecimalPlaces)
        Else

            returnValue = number
        End If

        Return returnValue
    End Function


    ''' <summary>
    ''' The response summary runs first so the rule step reads answer votes from the current slide.
    ''' </summary>
    Public Sub CalculatePollStatusForAnswerGrid(pollSlideOrdinal As Integer)
        CalculateResponseSummaryForAnswerGrid(pollSlideOrdinal)

        UpdateVotingRuleResultForAnswerGrid(pollSlideOrdinal)
    End Sub

    Private Sub UpdateVotingRuleResultForAnswerGrid(pollSlideOrdinal As Integer)
        Try

            If Me.MyAnswersList Is Nothing OrElse Me.MyAnswersList.Count = 0 Then
                Return
            End If
            ' Refreshes the answer votes for every result type before any of them are compared
            ' below.
            UpdateAnsweGridVotesForAllResultTypes(pollSlideOrdinal)

            ' Resuming defaults to allowed. HandleReviewPhase may turn it off for questions with
            ' two or fewer answers.
            CanResume = True
            Dim passPercentage As Decimal = GetPassPercentage()
            Dim winners As List(Of ElectionAnswer) = New List(Of ElectionAnswer)()
            Dim answersList As List(Of ElectionAnswer) = Me.MyAnswersList.ToList
            ' Picks the value each answer is judged by. A custom numeric sub-rule, set on the
            ' topic or inherited from a custom session rule, compares raw votes; every other rule
            ' compares percentages. Numeric and Percent result types use absolute figures, and the
            ' other types use weighted ones.
            Dim votingResultFunc As Func(Of ElectionAnswer, Decimal) = Function(ans)
                                                                           If (Me.CurrentTopicVotingRule.Rule = VotingRuleEnum.Custom AndAlso Me.CurrentTopicVotingRule.IsCustomSubRuleNumber) OrElse (
                                                    Me.CurrentTopicVotingRule.Rule = VotingRuleEnum.SessionRule AndAlso If(_SessionVotingRule?.IsCustomSubRuleNumber, False) AndAlso _SessionVotingRule.Rule = VotingRuleEnum.Custom) Then
                                                                               Return If(Me.DefaultResultType = ResultsTypeEnumeration.Numeric OrElse Me.DefaultResultType = ResultsTypeEnumeration.Percent, ans.AbsoluteVotes, ans.WeightedVotes)
                                                                           End If

                                                                           Return If(Me.DefaultResultType = ResultsTypeEnumeration.Numeric OrElse Me.DefaultResultType = ResultsTypeEnumeration.Percent, ans.AbsolutePercentVotes, ans.WeightedPercentVotes)
                                                                       End Function

            ' The top value among answers whose state is HadVotes, or 0 when none qualifies.
            Dim winningVotesCount As Decimal = answersList.Where(Function(a) a.AnswerState = AnswerStateEnumeration.HadVotes).Select(votingResultFunc).DefaultIfEmpty(0).Max


            ' A winner must reach the pass threshold and also equal the top value, so ties produce
            ' several winners. Example: with a 50 threshold, A 60 and B 40 make A the winner; A 45
            ' and B 40 produce none.
            winners = answersList.Where(Function(a) votingResultFunc(a) >= passPercentage AndAlso votingResultFunc(a) = winningVotesCount).ToList()
            ' With two or fewer answers the minimum is fixed at 0, so only answers with zero
            ' absolute votes count as lowest. Otherwise the true minimum is used, and every answer
            ' tied at it is collected.
            Dim allVoteCompleteMinVoted As Decimal = If(answersList.Count <= 2, 0, answersList.Min(Function(ans) ans.AbsoluteVotes))
            Dim minVoteAnswers As List(Of ElectionAnswer) = answersList.Where(Function(a) a.AbsoluteVotes = allVoteCompleteMinVoted).ToList()
            ' The total is rounded up, so a weighted total of 7.2 becomes 8.
            Dim total As Integer = CInt(Math.Ceiling(GetTotalForResultCalculation(pollSlideOrdinal)))

            ' Uses the same custom-numeric test as votingResultFunc. The top value goes into
            ' UpdatePollResult's second argument for that rule and into its first argument
            ' otherwise.
            If (Me.CurrentTopicVotingRule.Rule = VotingRuleEnum.Custom AndAlso Me.CurrentTopicVotingRule.IsCustomSubRuleNumber) OrElse (Me.CurrentTopicVotingRule.Rule = VotingRuleEnum.SessionRule AndAlso If(_SessionVotingRule?.IsCustomSubRuleNumber, False) AndAlso _SessionVotingRule.Rule = VotingRuleEnum.Custom) Then

                UpdatePollResult(0, winningVotesCount)
            Else
                UpdatePollResult(winningVotesCount, 0)
            End If

            ' Clears every winner flag first, so answers that no longer qualify lose it.
            answersList.ForEach(Sub(ans) ans.IsWinner = False)


            ' The review phase applies only while reviewing a question that has not yet polled.
            If Not QuestionViewModel.currentQuestion.HasPolled AndAlso Me.IsReviewing Then

                HandleReviewPhase(minVoteAnswers, total)


            End If
            ' Winner flags are set only after polling ends. Each winner takes the current
            ' IsPollPassed value, so a failed poll leaves them all unflagged.
            If Not IsPolling Then
                winners.ForEach(Sub(ans)

                                    ans.IsWinner = IsPollPassed

                                End Sub)
                SetWinner()
            End If


        Catch ex As Exception
            HandleException(ex, "UpdateVotingRuleResultForAnswerGrid", False)
        End Try
    End Sub

    ''' <summary>
    ''' Adjusts the question's answers between runoff rounds. With more than two answers, a single
    ''' lowest answer is removed when RemoveLeastVoteGetter is set. With two or fewer, CanResume
    ''' decides whether another round may start.
    ''' </summary>
    Private Sub HandleReviewPhase(minVoteAnswers As List(Of ElectionAnswer), total As Integer)
        Dim currentAnswers As List(Of ElectionAnswer) = QuestionViewModel.currentQuestion.Answers
        If currentAnswers.Count > 2 Then


            If minVoteAnswers.Count > 1 Then
                currentAnswers.ForEach(Sub(ans)

                                       End Sub)
            ElseIf minVoteAnswers.Count = 1 AndAlso Me.RemoveLeastVoteGetter Then
                ' This removes the answer from the current question's list only; MyAnswersList is
                ' left as it is.
                currentAnswers.Remove(minVoteAnswers(0))




            End If
        Else

            ' Fewer than two answers leaves nothing to vote between, so resuming is blocked.
            CanResume = If(currentAnswers.Count >= 2, True, False)
            If currentAnswers.Count = 2 Then
                ' With exactly two answers, resuming is allowed only when the computed total is
                ' zero.
                CanResume = If(total = 0, True, False)
            End If


        End If
    End Sub

    Public Property AllowLeastVoteGetterRemoval As Boolean
        Get
            Return _AllowLeastVoteGetterRemoval
        End Get
        Set(value As Boolean)
            _AllowLeastVoteGetterRemoval = value
        End Set
    End Property

    ''' <summary>
    ''' Clears every LeastVotes flag, then re-flags the lowest answers. That happens only when both
    ''' removal switches are on, there are more than two answers, and not every answer is tied.
    ''' Example: votes 5, 3, 3 flag both 3s; votes 4, 4, 4 flag none. Answers not in the HadVotes
    ''' state are never flagged.
    ''' </summary>
    Private Sub MarkLeastVoteGetters(answersList As List(Of ElectionAnswer))
        Dim minVotesAllComplete As Decimal
        If answersList IsNot Nothing Then

            answersList.ForEach(Sub(a)

                                    a.LeastVotes = False
                                End Sub)
            If Me.RemoveLeastVoteGetter AndAlso Me.AllowLeastVoteGetterRemoval AndAlso answersList.Count > 2 Then

                minVotesAllComplete = answersList.Min(Function(a) a.AbsoluteVotes)
                Dim maxVote As Decimal = answersList.Max(Function(a) a.AbsoluteVotes)
                If minVotesAllComplete < maxVote Then

                    Dim result As List(Of ElectionAnswer) = answersList.Where(Function(a)

                                                                                  Return a.AbsoluteVotes = minVotesAllComplete AndAlso a.AnswerState = AnswerStateEnumeration.HadVotes
                                                                              End Function).ToList()
                    result.ForEach(Sub(a) a.LeastVotes = True)

                End If

            End If
        End If
    End Sub


    ''' <summary>
    ''' Maps the selected rule to a threshold: 50 for a simple majority, 66.67 for two thirds, or
    ''' the user-defined value for custom rules. Every other rule gives 0, so any answer at the top
    ''' value passes.
    ''' </summary>
    Private Function GetPassPercentage() As Decimal

        Dim passPercentage As Decimal
        Select Case GetSelectedVotingRuleType()
            Case VotingRuleEnum.SimpleMajority
                passPercentage = 50
            Case VotingRuleEnum.TwoByThreeMajority
                passPercentage = 66.67
            Case VotingRuleEnum.Custom
                passPercentage = GetUserDefinedPassPercentage()
            Case Else
                passPercentage = 0
        End Select
        Return passPercentage
    End Function

    Private Sub RemoveAnswerButton_Click(sender As Object, e As RoutedEventArgs)

        ' The clicked button's Tag carries the answer it belongs to.
        Dim selectedItem As ElectionAnswer = CType(CType(sender, Button).Tag, ElectionAnswer)
        If selectedItem IsNot Nothing AndAlso
            QuestionViewModel.currentQuestion?.Answers IsNot Nothing Then

            Dim gridIndex As Integer

            ' The grid index is captured before removal so RemoveQuestionAnswer can fall back to
            ' matching by position.
            gridIndex = MyAnswersList.IndexOf(selectedItem)


            ' Removal needs at least three answers, so at least two always remain.
            If QuestionViewModel.currentQuestion.Answers.Count >= 3 Then
                RemoveQuestionAnswer(selectedItem, gridIndex)

                MyAnswersList.Remove(selectedItem)

                ' Renumbers the remaining answers so labels stay contiguous after a removal.
                ResetAnswerOrdinal()

                If QuestionViewModel.currentQuestion IsNot Nothing Then
                    QuestionViewModel.currentQuestion.IsRunoffPending = True
                End If
                ' Once only two answers are left, least-vote markers are cleared on both the grid
                ' list and the question's list, since no answer can be eliminated any more.
                If Me.MyAnswersList.Count <= 2 Then
                    For Each answer In MyAnswersList

                        answer.LeastVotes = False
                    Next

                    For Each answer In QuestionViewModel.currentQuestion.Answers

                        answer.LeastVotes = False
                    Next
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the answer from the question using three tries in turn. The first is List.Remove by
    ''' equality. Next comes the entry at the grid index if its text matches. Last is the first
    ''' entry with the same AnswerText. The list is left as it is when all three fail.
    ''' </summary>
    Private Sub RemoveQuestionAnswer(item As ElectionAnswer, gridIndex As Integer)
        Dim question As List(Of ElectionAnswer) = QuestionViewModel.currentQuestion?.Answers
        If item IsNot Nothing AndAlso
            question IsNot Nothing Then

            If (Not question.Remove(item)) Then

                If (gridIndex >= 0 AndAlso
                    gridIndex < question.Count AndAlso
                    String.Equals(question(gridIndex).AnswerText, item.AnswerText)) Then

                    question.RemoveAt(gridIndex)

                Else

                    Dim ans As ElectionAnswer = question.FirstOrDefault(Function(a)

                                                                            Return String.Equals(item.AnswerText, a.AnswerText)
                                                                        End Function)
                    If ans IsNot Nothing Then

                        question.Remove(ans)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Numbers answers from 1 in list order and derives the label with Chr(ordinal + 64), so 1
    ''' gives "A", 2 gives "B" and so on.
    ''' </summary>
    Private Sub ResetAnswerOrdinal()
        Dim answersList As List(Of ElectionAnswer) = QuestionViewModel.currentQuestion?.Answers
        If answersList IsNot Nothing Then
            Dim ordinal As Integer
            ordinal = 1
            For Each ans In answersList


                ans.AnswerOrdinal = ordinal
                ans.AnswerLabel = Chr(ordinal + 64)
                ordinal += 1
            Next
        End If
    End Sub


    ''' <summary>
    ''' Returns the pool used for grid results: a voter count or participant count for Numeric and
    ''' Percent, and a voter weight or total participant weight for the weighted types. It returns 0
    ''' when nobody has voted, for any other result type, or when an exception is handled.
    ''' </summary>
    Private Function GetTotalForResultCalculation(pollSlideOrdinal As Integer) As Decimal
        Dim totalParticipantResponseWeightOrNumeric As Decimal
        Try
            If (Not MyParticipants.Any(Function(p) p.HasParticipantVoted)) Then
                Return 0
            End If
            ' Maps each keypad serial number to its participant weight. Duplicate serial numbers
            ' make ToDictionary throw, which ends in the handler and a result of 0.
            Dim participantWeightMapping As Dictionary(Of String, Decimal) = MyParticipants.ToDictionary(Function(p1) p1.KeypadSerialNumber, Function(p2) p2.Weight)

            If Me.DefaultResultType = ResultsTypeEnumeration.Numeric OrElse Me.DefaultResultType = ResultsTypeEnumeration.Percent Then
                totalParticipantResponseWeightOrNumeric = CType(If(Me.GetIgnoreNonVoters(), GetTotalVotersCount(pollSlideOrdinal), Me.TotalNumberOfParticipants), Decimal)
            ElseIf Me.DefaultResultType = ResultsTypeEnumeration.WeightedAbsolute OrElse Me.DefaultResultType = ResultsTypeEnumeration.WeightedPercent Then
                totalParticipantResponseWeightOrNumeric = If(Me.GetIgnoreNonVoters(), GetTotalVotersWeight(pollSlideOrdinal, participantWeightMapping), Me._TotalParticipantResponseWeight)


            End If
        Catch ex As Exception
            HandleException(ex, "GetTotalForResultCalculation", False)
        End Try
        Return totalParticipantResponseWeightOrNumeric
    End Function

    ''' <summary>
    ''' In multi-vote mode, every response on every keypad counts, so a keypad with three responses
    ''' adds 3; a null response list adds 0. In single-vote mode the result is the number of
    ''' responses. With neither manager, or on an exception, it returns 0.
    ''' </summary>
    Private Function GetTotalVotersCount(pollSlideOrdinal As Integer) As Integer
        Try


            If Me.CurrentMultiVoteSettings IsNot Nothing AndAlso CurrentMultiVoteSettings.IsEnabled Then
                Dim votesDict As Dictionary(Of String, List(Of PollModels.Response)) = MyMultiVoteDataManager.GetResponseDictionary(pollSlideOrdinal)
                If votesDict Is Nothing Then
                    Return 0
                End If
                Return votesDict.Values.Sum(Function(list) CInt(If(list, 0).Count))

            ElseIf MySingleVoteDataManager IsNot Nothing Then
                Dim responses As List(Of PollModels.Response) = MySingleVoteDataManager.GetResponses(pollSlideOrdinal)
                If responses IsNot Nothing Then

                    Return responses.Count
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "GetTotalVotersCount", False)
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Adds the participant weight for each keypad that responded. Keypads whose serial is not in
    ''' keypadWeight are skipped.
    ''' </summary>
    Private Function GetTotalVotersWeight(pollSlideOrdinal As Integer, keypadWeight As Dictionary(Of String, Decimal)) As Decimal
        Dim value As Decimal
        Try

            If Me.CurrentMultiVoteSettings IsNot Nothing AndAlso CurrentMultiVoteSettings.IsEnabled Then
                Dim votesDict As Dictionary(Of String, List(Of PollModels.Response)) = MyMultiVoteDataManager.GetResponseDictionary(pollSlideOrdinal)
                ' In multi-vote mode, a keypad's weight is added once per response, so a weight of
                ' 2 with three responses adds 6. A keypad with an empty list still goes through
                ' the Else branch and adds its weight once.
                For Each item In votesDict
                    Dim keypadSerialNumber As String
                    If item.Value.Count > 1 Then

                        For Each ans In item.Value

                            ' Leading zeros are trimmed so dictionary keys such as "00123" match
                            ' the participant serial "123".
                            keypadSerialNumber = item.Key.TrimStart("0")
                            If keypadWeight.ContainsKey(keypadSerialNumber) Then
                                value += keypadWeight(keypadSerialNumber)
                            End If
                        Next

                    Else

                        keypadSerialNumber = item.Key.TrimStart("0")
                        If keypadWeight.ContainsKey(keypadSerialNumber) Then
                            value += keypadWeight(keypadSerialNumber)
                        End If

                    End If

                Next
            ElseIf MySingleVoteDataManager IsNot Nothing Then
                Dim responses As List(Of PollModels.Response) = MySingleVoteDataManager.GetResponses(pollSlideOrdinal)
                If responses IsNot Nothing Then

                    For Each response In responses


                        ' In single-vote mode, KeypadID is looked up as given, with no zero
                        ' trimming.
                        If keypadWeight.ContainsKey(response.KeypadID) Then
                            value += keypadWeight(response.KeypadID)
                        End If
                    Next
                End If


            End If
        Catch ex As Exception
            HandleException(ex, "GetTotalVotersWeight", False)
        End Try

        Return value
    End Function


    ''' <summary>
    ''' Runs the response summary and then the voting-rule evaluation. An exception is logged here
    ''' and stops whatever step remains.
    ''' </summary>
    Public Sub CalculatePollStatus()


        Try


            Me.CalculateResponseSummary()


            Me.VotingRuleResult()


        Catch ex As Exception
            HandleException(ex, "CalculatePollStatus()", False)
        End Try
    End Sub

    ''' <summary>
    ''' The status text is driven by IsPollPassed as it stands after ProcessPollByVotingRule
    ''' returns.
    ''' </summary>
    Private Sub VotingRuleResult()

        Try


            Me.ProcessPollByVotingRule()


            Me.UpdateVotingStatusText(Me.IsPollPassed)

        Catch ex As Exception
            HandleException(ex, "VotingRuleResult()", False)
        End Try
    End Sub


End Class
