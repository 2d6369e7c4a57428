' Builds voting slides for the polling session and keeps the polling grid, result counters and
' keypad responses in step while a vote is open, paused, reviewed or run in demo mode. The
' GetNewSlide overloads and GetNewPreVoteSlide read the control's current vote settings and number
' each new slide after the slides already in _MyPollingSession. Keypad responses flow from
' _PollingResponses (merged with earlier responses on resume) through UpdatePollingView into the
' GridParticipant rows, then into the response summary and result counters. Manual edits from grid
' buttons go through the single-vote or multi-vote data manager under onlineVoteLock before the
' snapshot is saved locally. Pause, resume, close and recalculation methods switch UIMode, the
' status text and the hardware polling manager.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Xml.Serialization
Imports ElectionAppControlLibrary.ElectionAppEnums
Imports ElectionAppControlLibrary.PollingSessionViewModel
Imports HardwarePollingManager
Imports PollDataStore.InMenoryDataManagement
Imports PollDataStore.PollStorageDirectory
Imports PollHubProxyForWPF
Imports PollModels

Partial Public Class ElectionAppUserControl
    Inherits UserControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Method to get new slide
    ''' </summary>
    ''' <param name="answerText1"></param>
    ''' <param name="answerText2"></param>
    ''' <param name="answerText3"></param>
    ''' <returns></returns>
    Private Function GetNewSlide(ByVal answerText1 As String, ByVal answerText2 As String, ByVal answerText3 As String) As Slide
        ' Builds a three-answer voting slide from the control's current title, voting rule, grid
        ' type, notes, motion and second; the question's ResultStatus is taken from the current
        ' StatusText.
        Dim newSlide As New Slide
        Dim newQuestion As New Question
        Dim new1stAnswer As New Answer
        Dim new2ndAnswer As New Answer
        Dim new3rdAnswer As New Answer
        newQuestion.QuestionText = VoteTitle
        newQuestion.IsCustomSubRulePercent = CurrentTopicVotingRule.IsCustomSubRulePercent
        newQuestion.VotingRule = VotingRule
        newQuestion.Count3rdAnswerVote = Count3rdAnswerVote
        newQuestion.PassingThreshold = GetUserDefinedPassPercentage()
        newQuestion.IsAnswerGrid = (CurrentGridType = VotingGridTypeEnum.AnswersGrid)
        newQuestion.ResultStatus = StatusText
        newQuestion.IgnoreNonVoters = GetIgnoreNonVoters()
        newQuestion.GridType = CurrentGridType.ToString()

        ' The three answers share group 0 and get ordinals 1, 2 and 3 in order; GetResponseState
        ' reads ordinal 1 as yes and 2 as no.
        new1stAnswer.AnswerGroupID = 0
        new1stAnswer.AnswerOrdinal = 1
        new1stAnswer.AnswerText = answerText1
        new1stAnswer.OrdinalLabelType = 0
        new2ndAnswer.AnswerGroupID = 0
        new2ndAnswer.AnswerOrdinal = 2
        new2ndAnswer.AnswerText = answerText2
        new2ndAnswer.OrdinalLabelType = 0
        new3rdAnswer.AnswerGroupID = 0
        new3rdAnswer.AnswerOrdinal = 3
        new3rdAnswer.AnswerText = answerText3
        new3rdAnswer.OrdinalLabelType = 0

        newQuestion.Answers.Add(new1stAnswer)
        newQuestion.Answers.Add(new2ndAnswer)
        newQuestion.Answers.Add(new3rdAnswer)

        newSlide.SlideType = Slide.SlideTypeEnumeration.VotingSlide
        ' Slide ordinals are 1-based and continue the session's list, so a session that already
        ' has 4 slides gets ordinal 5.
        newSlide.SlideOrdinal = _MyPollingSession.Slides.Count + 1
        newSlide.Question = newQuestion
        newSlide.IsAnonymous = IsAnonymous
        newSlide.notes = notes
        newSlide.MotionPersonName = motion
        newSlide.SecondPersonName = Second

        Return newSlide
    End Function
    Private Function GetNewPreVoteSlide(ByVal Topic As String, ByVal Notes As String, ByVal MotionSelectedItem As String, ByVal SecondSelectedItem As String, ByVal result_status As String) As Slide
        ' Builds a slide for a vote already decided by hand or voice: it has a single answer, is
        ' flagged PreVotedSlide, and carries the given result both as the question's ResultStatus
        ' and as the slide's PreVotedResult.
        Dim newSlide As New Slide
        Dim newQuestion As New Question
        Dim newAnswer As New Answer
        newQuestion.QuestionText = Topic
        newQuestion.IsCustomSubRulePercent = CurrentTopicVotingRule.IsCustomSubRulePercent
        newQuestion.Count3rdAnswerVote = Count3rdAnswerVote
        newQuestion.VotingRule = VotingRule
        newQuestion.PassingThreshold = GetUserDefinedPassPercentage()
        newQuestion.IsAnswerGrid = (CurrentGridType = VotingGridTypeEnum.AnswersGrid)
        newQuestion.ResultStatus = result_status
        newQuestion.Notes = Notes
        newQuestion.IgnoreNonVoters = GetIgnoreNonVoters()
        newQuestion.GridType = CurrentGridType.ToString()

        newAnswer.AnswerGroupID = 0
        newAnswer.AnswerOrdinal = 1
        newAnswer.AnswerText = "Hand/Voice vote"
        newAnswer.OrdinalLabelType = 0

        newQuestion.Answers.Add(newAnswer)


        ' Unlike the other builders, this one also attaches a VotingRule object to the slide,
        ' holding the non-voter setting, pass percentage and selected rule type at the moment of
        ' creation.
        Dim newVotingRule As New PollModels.VotingRule With {
            .IgnoreNonVoters = GetIgnoreNonVoters(),
            .DefinedPassPercentage = GetUserDefinedPassPercentage(),
            .Rule = GetSelectedVotingRuleType()
        }

        newSlide.SlideType = Slide.SlideTypeEnumeration.VotingSlide
        newSlide.SlideOrdinal = _MyPollingSession.Slides.Count + 1
        newSlide.Question = newQuestion
        newSlide.IsAnonymous = IsAnonymous
        newSlide.PreVotedSlide = True
        newSlide.notes = Notes
        newSlide.MotionPersonName = MotionSelectedItem
        newSlide.SecondPersonName = SecondSelectedItem
        newSlide.PreVotedResult = result_status
        newSlide.VotingRule = newVotingRule

        Return newSlide
    End Function

    ''' <summary>
    ''' Add question for answer grid. 
    ''' </summary>
    Private Function GetNewSlide(ByVal myAnswersList As ObservableCollection(Of ElectionAnswer), ByVal isMultiVote As Boolean) As Slide
        ' Answers-grid variant: one Answer per ElectionAnswer, with ordinals following list order
        ' starting at 1, so a three-item list gives ordinals 1, 2, 3.
        Dim newSlide As New Slide
        Dim newQuestion As New Question

        'For Answers Grid Type
        newQuestion.QuestionText = VoteTitle
        newQuestion.IsAnswerGrid = (CurrentGridType = VotingGridTypeEnum.AnswersGrid)

        For index As Integer = 0 To myAnswersList.Count - 1
            Dim newAnswer As New Answer With {
                .AnswerGroupID = 0,
                .AnswerOrdinal = index + 1,
                .AnswerText = myAnswersList(index).AnswerText,
                .OrdinalLabelType = 0
            }
            newQuestion.Answers.Add(newAnswer)
        Next

        With newSlide
            ' Only multi-vote slides get a SlideType set here; otherwise the Slide's default type
            ' is kept.
            .SlideType = If(isMultiVote, Slide.SlideTypeEnumeration.MultiVoteSlide, .SlideType)
            .SlideOrdinal = _MyPollingSession.Slides.Count + 1
            .Question = newQuestion
            .IsAnonymous = IsAnonymous
            .notes = notes
            .MotionPersonName = motion
            .SecondPersonName = Second
        End With

        Return newSlide

    End Function

    Private Sub OnCancelOpenPolling()
        ' Hides the open-polling panel, returns to polling mode and shows the spacebar tip again.
        Me.OpenPollingView.Visibility = Visibility.Collapsed
        UIMode = UIModeEnumeration.PollingMode
        helpMessageBlock.Text = "Tip: Press Spacebar to Open and Close the Vote."
        ShowHelpMessage = True
    End Sub

    ''' <summary>
    ''' Method to create directory paths. 
    ''' </summary>
    Private Sub CreateDirectoryPath(ByVal path As String)

        ' Creates the parent folder of a file path; DirectoryInfo.Create does nothing when the
        ' folder already exists, and the check covers paths whose Directory is Nothing, such as a
        ' root path.
        Dim _FileInfo As New FileInfo(path)
        If _FileInfo.Directory IsNot Nothing Then
            _FileInfo.Directory.Create()
        End If
    End Sub
    Private Sub HandleOnlineSessionPolling()

        'Don't keep processing if no response is added.
        'check single or multi vote response
        If ResponseNotAdded() Then
            Return
        End If


        RefreshPollState()
        ' Flags are cleared only after the refresh, so a response that arrives later sets them
        ' again and is picked up on the next pass.
        ResetResponseFlags()
        RaiseVotesCountUpdated()


    End Sub

    Private Function ResponseNotAdded() As Boolean
        'Condition to process single/Multivote response
        Return SingleVoteDataManager.ResponseAdded = False AndAlso MultiVoteDataManager.ResponseAdded = False

    End Function

    ''' <summary>
    ''' Check if a response has been added or if the system is in demo mode.
    ''' </summary>
    ''' <returns>True if a response has been added or demo mode is active, false otherwise.</returns>
    Private Function ResponseAddedOrDemoMode() As Boolean
        Dim demoModeActive As Boolean = IsDemoModeActive()
        ' Only the single-vote manager's flag is read here, unlike ResponseNotAdded, which checks
        ' both managers.
        Dim isResponseAdded As Boolean = SingleVoteDataManager.ResponseAdded

        Return isResponseAdded OrElse demoModeActive
    End Function

    ''' <summary>
    ''' Determines whether demo mode is active.
    ''' </summary>
    ''' <returns>True if demo mode is active, false otherwise.</returns>
    Private Function IsDemoModeActive() As Boolean
        ' False when no hardware polling manager has been created.
        Return (MyHardwarePollingManager IsNot Nothing AndAlso MyHardwarePollingManager.DemoMode)
    End Function

    ''' <summary>
    ''' Reset flags indicating that a response has been added.
    ''' </summary>
    Private Sub ResetResponseFlags()
        SingleVoteDataManager.ResponseAdded = False
        MultiVoteDataManager.ResponseAdded = False
    End Sub

    ''' <summary>
    ''' Raises the Vote Count updated event.
    ''' </summary>
    Private Sub RaiseVotesCountUpdated()
        ' Participants are sent before the counts, so listeners update the grid rows before the
        ' totals.
        RaiseEvent UpdateGridParticipantsEvent(DisplayParticipants)
        RaiseEvent VotesCountUpdated(TotalVoteCount, YesResultsCount, NoResultsCount, AbstainResultsCount)

    End Sub
    Private Sub EditResponse_Click(sender As Object, e As RoutedEventArgs)
        Dim clickedButton As Button = CType(sender, Button)
        ' The button Tag holds "serial,ordinal", for example "12345,2" edits keypad 12345 to
        ' answer 2; Integer.Parse throws if the second part is not a whole number.
        Dim tagComponents As String() = clickedButton.Tag.ToString().Split(","c)
        Dim keypadSerialNumber = tagComponents(0)
        Dim buttonAnswerOrdinal As Integer = Integer.Parse(tagComponents(1))

        Dim foundParticipant As GridParticipant = MyParticipants.FirstOrDefault(Function(x) x.KeypadSerialNumberStr = keypadSerialNumber)

        'updates UI immediately
        foundParticipant.ResponseState = buttonAnswerOrdinal

        Dim participantResponse As PollModels.Response = Nothing
        Dim responsesForLocalSnapshot As List(Of PollModels.Response) = Nothing

        ' onlineVoteLock keeps this manual edit from interleaving with other updates of the same
        ' data managers.
        SyncLock onlineVoteLock

            ' Multi-vote sessions keep responses in their own manager, so the edit must go to the
            ' one that owns the active slide.
            If CurrentMultiVoteSettings IsNot Nothing AndAlso CurrentMultiVoteSettings.IsEnabled = True Then

                participantResponse = MyMultiVoteDataManager.GetResponses(_ActivePollSlideOrdinal).FirstOrDefault(Function(x) x.KeypadID = keypadSerialNumber)

                ' A keypad with no stored response yet is handed to AddCustomResponses, and the
                ' Return leaves the SyncLock, which releases the lock.
                If participantResponse Is Nothing Then
                    ' Participant not found: create and add a custom response.
                    AddCustomResponses(buttonAnswerOrdinal, keypadSerialNumber)
                    Return
                End If

                participantResponse.SelectedAnswerOrdinal = buttonAnswerOrdinal
                ' The existing response object is changed in place and re-submitted, with the
                ' active question's VoteOverwrite setting passed along.
                MyMultiVoteDataManager.AddResponse(_ActivePollSlideOrdinal, participantResponse, QuestionViewModel.currentQuestion.VotingRule.VoteOverwrite, False, "")

            Else
                participantResponse = MySingleVoteDataManager.GetResponses(_ActivePollSlideOrdinal).FirstOrDefault(Function(x) x.KeypadID = keypadSerialNumber)
                If participantResponse Is Nothing Then
                    ' Participant not found: create and add a custom response.
                    AddCustomResponses(buttonAnswerOrdinal, keypadSerialNumber)
                    Return
                End If

                participantResponse.SelectedAnswerOrdinal = buttonAnswerOrdinal
                MySingleVoteDataManager.AddResponse(_ActivePollSlideOrdinal, participantResponse, QuestionViewModel.currentQuestion.VotingRule.VoteOverwrite, "")
            End If

            ' The snapshot is taken while the lock is still held, and UpdateResponsesLocally then
            ' works from it after the lock is released.
            responsesForLocalSnapshot = GetResponsesSnapshotForLocalPersistence()

        End SyncLock

        UpdateResponsesLocally(responsesForLocalSnapshot)

    End Sub

    Private Sub UpdatePollingView()
        'updates UI during manual voting
        Try
            Dim groupingChanged As Boolean = False
            Dim groupParticipant As GridParticipant = Nothing

            ' Locking _PollingResponses keeps the list unchanged while it is merged, relabelled
            ' and walked below.
            SyncLock _PollingResponses

                ' On a resumed session, responses saved before the interruption are added for
                ' keypads that have not answered again.
                If ResumeSession = True AndAlso _PreviousPollingResponses IsNot Nothing Then
                    MergePreviousResponsesWithCurrentResponses(_PollingResponses, _PreviousPollingResponses)
                End If

                If MyHardwarePollingManager IsNot Nothing AndAlso MyHardwarePollingManager.DemoMode = True AndAlso IsHybrid = False Then
                    UpdatePollResponsesForDemoParticipants(_PollingResponses)
                End If

                Dim participantsOnly As Boolean = (CurrentGridType = VotingGridTypeEnum.AnswersGrid Or CurrentGridType = VotingGridTypeEnum.ParticipantAnswersGrid)
                ' Two lookups are built: local participants by KeypadSerialNumber for the detail
                ' list, and all participants except "Online" ones by KeypadSerialNumberStr for the
                ' group list. Keys ignore case, and on duplicates the first participant wins.
                Dim participantDic As New Dictionary(Of String, GridParticipant)(StringComparer.OrdinalIgnoreCase)
                Dim groupParticipantDic As New Dictionary(Of String, GridParticipant)(StringComparer.OrdinalIgnoreCase)

                For Each p In MyParticipants
                    If p.IsOnlineParticipant = False AndAlso
                        Not String.IsNullOrEmpty(p.KeypadSerialNumber) Then
                        If Not participantDic.ContainsKey(p.KeypadSerialNumber) Then participantDic.Add(p.KeypadSerialNumber, p)
                    End If

                    If Not String.IsNullOrEmpty(p.KeypadSerialNumberStr) AndAlso p.KeypadSerialNumberStr <> "Online" Then
                        If Not groupParticipantDic.ContainsKey(p.KeypadSerialNumberStr) Then groupParticipantDic.Add(p.KeypadSerialNumberStr, p)
                    End If
                Next
                For Each resp In _PollingResponses
                    ' Responses from blocked participants or blocked groups never reach the grid
                    ' or the summary.
                    If BlockedParticipants.Contains(resp.KeypadID) = False AndAlso BlockedGroupParticipants.Contains(resp.KeypadID) = False Then

                        'Paused mode and Reviewing mode needs updates on ui. Used for DemoMode.
                        If IsPolling = False OrElse IsDemoModeActive() Then

                            'Grouping scenario, update on group parent list
                            If GroupAnswers AndAlso Not participantsOnly Then
                                Dim foundParticipant As GridParticipant = Nothing
                                If Not String.IsNullOrEmpty(resp.KeypadID) AndAlso groupParticipantDic.TryGetValue(resp.KeypadID, foundParticipant) Then
                                    ' With grouped answers the group-list row is updated, and
                                    ' groupingChanged triggers a regrouping after the lock is
                                    ' released.
                                    foundParticipant.ResponseState = GetResponseState(resp.SelectedAnswerOrdinal)
                                    groupingChanged = True
                                End If
                            ElseIf IsReviewing = True OrElse IsDemoModeActive() Then
                                'Updates on detail/opened group child list
                                Dim participant As GridParticipant = Nothing
                                If Not String.IsNullOrEmpty(resp.KeypadID) AndAlso participantDic.TryGetValue(resp.KeypadID, participant) Then
                                    ' Answer grids show the chosen ordinal and a voted flag (any
                                    ' ordinal above 0); other grids show a yes/no/no-response
                                    ' state.
                                    If CurrentGridType = VotingGridTypeEnum.AnswersGrid OrElse CurrentGridType = VotingGridTypeEnum.ParticipantAnswersGrid Then
                                        participant.SelectedAnswerOrdinal = resp.SelectedAnswerOrdinal
                                        participant.HasParticipantVoted = resp.SelectedAnswerOrdinal > 0
                                    Else
                                        participant.ResponseState = GetResponseState(resp.SelectedAnswerOrdinal)
                                    End If
                                End If
                            End If

                            'Override ResponseState for Group parent state and update summary on group parent list
                            If OnlineSession = False AndAlso CurrentGridType = VotingGridTypeEnum.ParticipantGroupsGrid Then
                                ' In offline group grids, the matching child in
                                ' ParticipantGroupsDic is also given the response state.
                                groupParticipant = GetGroupParticipant(resp.KeypadID)
                                If groupParticipant IsNot Nothing Then
                                    groupParticipant.ResponseState = GetResponseState(resp.SelectedAnswerOrdinal)
                                End If

                            End If
                        End If
                    End If
                Next

                If CurrentGridType <> VotingGridTypeEnum.AnswersGrid AndAlso CurrentGridType <> VotingGridTypeEnum.ParticipantAnswersGrid Then
                    ' For yes/no grids the participant projection is reconciled from the stored
                    ' responses first. If some responses could not be mapped to a participant, the
                    ' canonical totals replace the counters that CalculateResponseSummary just
                    ' produced.
                    Dim canonicalSummary = ReconcileParticipantVoteProjectionFromCanonicalResponses("PollingViewUpdate")
                    CalculateResponseSummary()
                    If canonicalSummary IsNot Nothing AndAlso canonicalSummary.UnmappedResponses > 0 Then
                        ApplyCanonicalVoteSummaryToResultCounters(canonicalSummary.CanonicalSummary)
                    End If
                End If

                SetResultsType()
            End SyncLock

            If groupingChanged = True Then
                ' Runs outside the lock, since it only rearranges the grid rows already updated
                ' above.
                CheckAnswersGrouping(False)
            End If

            'In reveal mode, update the option highlights on grid 
            RaiseEvent ResetSetOPSource(DisplayParticipants)
        Catch ex As Exception
            HandleException(ex, "UpdatePollingView()", False)
        End Try
    End Sub
    Private Sub MoveParticipantToPosition(ByVal participantList As BindingList(Of GridParticipant), ByVal participant As GridParticipant, ByVal position As Integer)
        ' Does nothing if the participant is not in the list. The position is clamped after
        ' removal: in a five-item list, position 10 becomes 4 (the end) and -2 becomes 0.
        If participantList.Contains(participant) = True Then
            participantList.Remove(participant)
            participantList.Insert(Math.Max(0, Math.Min(position, participantList.Count)), participant)
        End If
    End Sub
    Private Function GetResponseState(selectedAnswerOrdinal As Integer) As GridParticipant.ResponseStateEnumeration
        ' Ordinal 3 (abstain), 0 and any other value all map to NoResponse.
        Select Case selectedAnswerOrdinal
            Case 1 : Return GridParticipant.ResponseStateEnumeration.voteYesState
            Case 2 : Return GridParticipant.ResponseStateEnumeration.voteNoState
            Case Else : Return GridParticipant.ResponseStateEnumeration.NoResponse
        End Select
    End Function
    Private Function GetGroupParticipant(ByVal keypadID As String) As GridParticipant
        ' Returns the first matching item found when walking the groups in order, or Nothing if no
        ' group contains the keypad.
        For Each gp In ParticipantGroupsDic
            Dim matchedParticipant = gp.GroupItems.FirstOrDefault(Function(p) p.KeypadSerialNumberStr = keypadID)
            If matchedParticipant IsNot Nothing Then Return matchedParticipant
        Next

        Return Nothing
    End Function

    Public Function MergePreviousResponsesWithCurrentResponses(ByVal currentResponses As BindingList(Of HardwarePollingManager.Response), ByVal previousResponses As List(Of PollModels.Response)) As BindingList(Of HardwarePollingManager.Response)
        Try
            Dim newResponse As HardwarePollingManager.Response
            ' Numeric keypad IDs already in the current list go into a hash set, so membership
            ' checks stay fast.
            Dim existingKeypadIDs = New HashSet(Of Integer)(currentResponses.Select(Function(x) x.KeypadID))

            For Each previousResponse In previousResponses
                Dim numericKeypadID As Integer
                Dim shouldAdd As Boolean

                If Integer.TryParse(previousResponse.KeypadID, numericKeypadID) Then
                    ' HashSet.Add returns False for an ID already present and records new ones.
                    ' For example, with current keypad 101 and previous 101, 102, 102, only one
                    ' 102 is added.
                    shouldAdd = existingKeypadIDs.Add(numericKeypadID)
                Else
                    ' Non-numeric IDs fall back to scanning the current list, which is not updated
                    ' within this loop.
                    shouldAdd = Not currentResponses.Any(Function(x) x.KeypadID = previousResponse.KeypadID)
                End If

                If shouldAdd Then
                    newResponse = New HardwarePollingManager.Response With {
                    .KeypadID = previousResponse.KeypadID,
                    .SelectedAnswerOrdinal = previousResponse.SelectedAnswerOrdinal
                }
                    ' The current list is changed in place; the returned list is the same object.
                    currentResponses.Add(newResponse)
                End If
            Next
            Return currentResponses
        Catch ex As Exception
            HandleException(ex, "MergePreviousResponsesWithCurrentResponses()", False)
            ' On failure the list is returned as far as it had been merged.
            Return currentResponses
        End Try

    End Function

    Private Sub UpdatePollResponsesForDemoParticipants(ByRef PollingResponses As BindingList(Of HardwarePollingManager.Response))
        Try
            ' Takes the participants not flagged as online, in grid order, as the keypads that
            ' demo responses are assigned to.
            Dim onlineParticipants = MyParticipants.Where(Function(x) Not x.IsOnlineParticipant).ToList()
            'Only demo participants

            If PollingResponses.Count >= onlineParticipants.Count() Then
                For i = 0 To onlineParticipants.Count() - 1
                    PollingResponses(i).KeypadID = onlineParticipants(i).KeypadSerialNumber
                Next
            End If
        Catch ex As Exception
            HandleException(ex, "UpdatePollResponsesForDemoParticipants()", True)
        End Try

    End Sub

    Private Sub ShowClosePollingView()
        ' When the projector view is enabled, the admin close panel is not shown.
        If IsProjectorViewEnabled = False Then
            UIMode = UIModeEnumeration.AdminMode
            ClosePollingView.Visibility = Visibility.Visible
        End If
    End Sub
    Public Sub OnPausePolling()
        IsPaused = True
        StatusText = PAUSE_TXT
        BtnPauseResume.Content = "Resume Vote"
        UIMode = UIModeEnumeration.PollingMode
        ' Pause and resume set the status and button states even when no hardware manager exists,
        ' since the ?. call is simply skipped.
        MyHardwarePollingManager?.PausePolling("")
        updatePollingStatusIndicator(False, True)
        BtnPauseResume.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#008800"))
    End Sub
    Public Sub OnResumePolling()
        IsPaused = False
        StatusText = OPEN_TXT
        BtnPauseResume.Content = "Pause Vote"
        UIMode = UIModeEnumeration.PollingMode
        MyHardwarePollingManager?.ResumePolling("")
        updatePollingStatusIndicator(True, False)
        BtnPauseResume.Background = New SolidColorBrush(ColorConverter.ConvertFromString("DarkOrange"))
    End Sub
    Public Sub ClosePoll()
        OnClosePolling()
    End Sub
    Private Function GetResponseDictForResult(Optional canonicalSummary As CanonicalVoteSummary = Nothing) As Dictionary(Of Integer, Double)
        ' Returns Nothing unless the session is hybrid or being reviewed; callers must allow for
        ' that.
        If Not IsHybrid AndAlso Not IsReviewing Then Return Nothing

        Dim responseDict = New Dictionary(Of Integer, Double)()

        If IsAnswerGridType() Then
            For Each answer In MyAnswersList
                ' Answer grids key the dictionary by answer ordinal; a repeated ordinal would make
                ' Dictionary.Add throw.
                responseDict.Add(answer.AnswerOrdinal, GetResultCountAsDouble(answer.DisplayVotes))
            Next
        Else
            ' With a canonical summary and a numeric or percent display, values come from the
            ' summary; otherwise the displayed counters are parsed. Key 3 is added only when the
            ' third answer is enabled.
            If canonicalSummary IsNot Nothing AndAlso (DefaultResultType = ResultsTypeEnumeration.Numeric OrElse DefaultResultType = ResultsTypeEnumeration.Percent) Then
                responseDict.Add(1, GetCanonicalResultValueForResponseDict(canonicalSummary.Yes, canonicalSummary))
                responseDict.Add(2, GetCanonicalResultValueForResponseDict(canonicalSummary.No, canonicalSummary))
                If Enable3rdAnswerOption Then responseDict.Add(3, GetCanonicalResultValueForResponseDict(canonicalSummary.Abstain, canonicalSummary))
            Else
                responseDict.Add(1, GetResultCountAsDouble(YesResultsCount))
                responseDict.Add(2, GetResultCountAsDouble(NoResultsCount))
                If Enable3rdAnswerOption Then responseDict.Add(3, GetResultCountAsDouble(AbstainResultsCount))
            End If
        End If

        Return responseDict
    End Function

    Private Function GetCanonicalResultValueForResponseDict(rawVotes As Decimal, summary As CanonicalVoteSummary) As Double
        If DefaultResultType = ResultsTypeEnumeration.Percent Then
            ' When non-voters are ignored, the percentage base is the votes counted; otherwise it
            ' is all participants. For example, 7 yes of a total of 20 with 2 decimal places gives
            ' 35.
            Dim basePollingTotal As Decimal = If(GetIgnoreNonVoters(), summary.Total, CDec(TotalNumberOfParticipants))
            ' A zero or negative base returns 0 instead of dividing by zero.
            If basePollingTotal <= 0D Then Return 0.0
            ' Decimal Math.Round rounds midpoints to even by default.
            Return CDbl(Math.Round((100D * rawVotes) / basePollingTotal, NoOfDecimalPlaces))
        Else
            Return CDbl(rawVotes)
        End If
    End Function

    Private Function GetResultCountAsDouble(resultCount As String) As Double
        Dim parsedValue As Double
        ' Counters that are empty, Nothing or not numeric in the current culture count as 0.
        If Double.TryParse(resultCount, parsedValue) Then
            Return parsedValue
        End If
        Return 0.0
    End Function

    Public Sub ReSaveRulesAfterUpdation(ordinal As Integer)
        ' Demo and online sessions skip saving the rule and recalculating, but the resume reset
        ' and status logging below still run.
        If IsDemoMode = False AndAlso OnlineSession = False Then
            SavePollVotingRule()

            If CurrentGridType = VotingGridTypeEnum.AnswersGrid Then
                UpdateVotingRuleResultForAnswerGrid(ordinal)

                Dim winnerAnswers As List(Of ElectionAnswer) = MyAnswersList.Where(Function(ans) ans.IsWinner = True).ToList()
                ' Winning answers are joined with ", ", for example "A, C", or an empty string
                ' when none wins; the text goes both to WinText and to the closed-poll event.
                Dim winnerText As String = String.Join(", ", winnerAnswers.Select(Function(ans) ans.AnswerText).ToArray())
                WinText = winnerText

                RaiseEvent ElectionQuestionPollingClosed(GetAnswerGridPolledQuestionState(), winnerText)

            Else
                CalculatePollStatus()
            End If

        End If
        ResetResumeSessionValues()
        LogPollingStatus(ordinal)

    End Sub

    Public Sub SaveEditorInfo(EditorName As String, initials As String, newTopic As String, pollOrdinal As Integer)
        ' The editor details are stored against the current session key and the given poll
        ' ordinal.
        _MyLocalPollService.SaveEditorInfo(MyLocalCredential, _MyPollingSession.SessionKey, EditorName, initials, newTopic, pollOrdinal)
    End Sub

    Public Sub HandleRecalculateVotingGrid()
        ' Recalculates results like ReSaveRulesAfterUpdation but without saving the voting rule,
        ' raising the closed event or logging; answer grids use the active slide's ordinal.
        If IsDemoMode = False AndAlso OnlineSession = False Then
            If CurrentGridType = VotingGridTypeEnum.AnswersGrid Then
                CalculatePollStatusForAnswerGrid(_ActivePollSlideOrdinal)

            Else
                CalculatePollStatus()
            End If
        End If
        ResetResumeSessionValues()
    End Sub

End Class
