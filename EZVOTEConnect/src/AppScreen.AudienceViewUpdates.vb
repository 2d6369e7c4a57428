Imports ConstantsManager
Imports HardwarePollingManager
Imports LoggingLibrary
Imports TorvaNex
Imports PollDataStore
Imports TimelineGraphicsOverlay
Imports EZVOTEConnect.CommonComponents
Imports EZVOTEConnect.Enumerations
Imports ExtensionMethods
Imports CloudVoteAPIViewModels
Imports PowerPointToolkit
Imports System.Timers
Imports System.Windows.Threading
Imports SlideShowViewerControl
Imports System.Threading
Imports System.Threading.Tasks
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window
    Implements IDisposable

#Region "Member Variables"

    ''' <summary>
    ''' When True, UpdateAudienceView_SingleResponse does not update the response counts.
    ''' </summary>





#End Region

#Region "New Member Variables"


    Private _ActivePollingSessionHeader As PollModels.SessionHeader

    ''' <summary>
    ''' Starts at 0, so the first slide with an ordinal above zero counts as a change. It is updated
    ''' only in UpdateSlideImage.
    ''' </summary>



    ''' <summary>
    ''' Set elsewhere to request one chart recalculation on the next audience refresh.
    ''' </summary>


#End Region


#Region "New Code"

    '------------------------------------------
    '       UPDATE AUDIENCE VIEW
    '------------------------------------------
    Private Sub UpdateAudienceView_SingleResponse(targetPollingSessionHeader As PollModels.SessionHeader)
        Try

            'Update the big Image to show the SLIDE (active)
            Dim bImageUpdated As Boolean
            bImageUpdated = UpdateSlideImage(_ActivePollingSessionHeader)
            'Stop playing audio even if we are not switching slide but only polling state
            If bImageUpdated Then

                If ActiveTemplateSlide.SlideType.Equals(PollModels.Slide.SlideTypeEnumeration.AudioOnDorravo) Then
                    audioPlayTokenSource = New CancellationTokenSource
                    Dim cancelToken = audioPlayTokenSource.Token
                    Dim t = Task.Run(
                        Async Function()

                        End Function
                        )

                End If
            End If
            'End Of Audio Play

            'Update the chart values variable by the new values
            If (_UpdateChartData) Then
                ' The flag is cleared before the recalculation, so one request produces one chart
                ' refresh even if the refresh fails.
                _UpdateChartData = False  ' Reset it
                'Set the Chart Data with the values from Data Store:
                If ActiveTemplateSlide.SlideType.Equals(PollModels.Slide.SlideTypeEnumeration.MultiVote) Then
                    SetChartDataByPollOrdinalForMultiVote()
                ElseIf ActiveTemplateSlide.SlideType.Equals(PollModels.Slide.SlideTypeEnumeration.Timeline) Then
                    'Do nothing
                Else
                    SetChartDataByPollOrdinal()
                End If


            End If

            'Update the Green Circles 
            If bImageUpdated Then
                ' The three hide calls all act on the same Message control. Any one of them clears
                ' whichever overlay (fastest responder, individual or team scores) is currently
                ' shown.
                HideFastestResponder()
                HideIndividualScores()
                HideTeamScores()
            End If

            'The flow will go further in this method and will update the big screen response text and responses count in the pie-chart
            'Do not update when it is HW Kit
            'Change the Big Screen Response Text and Response Count on pie chart
            If Not _isJoinedActivePoll Then
                If ActiveTemplateSlide.SlideType = PollModels.Slide.SlideTypeEnumeration.MultiVote Then
                    UpdateResponseCountForMultiVote(_ActivePollingSessionHeader)
                ElseIf ActiveTemplateSlide.SlideType = PollModels.Slide.SlideTypeEnumeration.Timeline Then
                    CreateDemoResponseForTimeline(_ActivePollingSessionHeader)


                Else
                    UpdateResponseCount(_ActivePollingSessionHeader)
                End If
            End If


            'Update the text above the chart with the Polling State on the big screen
            Dim bPollingStateUpdated As Boolean
            ' The return value records whether the displayed polling state changed. It is combined
            ' with the slide-change flag below.
            bPollingStateUpdated = UpdateHardwarePollingState(_ActivePollingSessionHeader)

            'Highlight the answer that is correct if the polling state is closed
            UpdateAnswerHighlighting(_ActivePollingSessionHeader)

            'Update the graph of responses submitted per minutes
            UpdateGraph(_ActivePollingSessionHeader)


            'Change the audience view screen to whatever state necessary based on active Poll-Slide or Slide state
            If bPollingStateUpdated OrElse bImageUpdated Then
                ' 1 = open, 2 = closed, 0 = idle. Any other value leaves the current view as it
                ' is. This switch runs only when the polling-state text or the slide changed, so
                ' repeated refreshes do not restart view transitions.
                Select Case _ActivePollingSessionHeader.PollingState
                    Case 1
                        ActivatePollingOpenAudienceView()
                    Case 2
                        ActivatePollingClosedAudienceView()
                    Case 0
                        ActivatePollingIdleAudienceView()
                    Case Else
                        'do nothing
                End Select
            End If

            'Hide the pie chart when the current slide is a New Timeline slide
            If _SlideDeckSourceType <> SlideDeckSourceTypeEnumeration.NoSlideDeck AndAlso _ActiveTemplateSession IsNot Nothing Then 'Do not add the following if offline only with Jpegs
                ' The slide type is looked up by the header's active ordinal, so this can run even
                ' when the chart-type checks above used ActiveTemplateSlide.
                If _ActiveTemplateSession.GetSlideType(_ActivePollingSessionHeader.ActivePollSlideOrdinal) = PollModels.Slide.SlideTypeEnumeration.Timeline Then
                    Try
                        ' The hide runs 6 seconds later without being awaited. It is marshalled
                        ' back through the Dispatcher because the continuation runs off the UI
                        ' thread and PollingInfo is a UI element.
                        Task.Delay(6000).ContinueWith(Sub()
                                                                                            Dispatcher.Invoke(DispatcherPriority.ApplicationIdle, New ThreadStart(Sub() SlideShowViewerControlObj.PollingInfo.Hide()))

                                                                                        End Sub)


                    Catch ex As Exception
                        HandleException(ex, "UpdateAudienceView_SingleResponse")
                    End Try
                End If
            End If

        Catch ex As Exception
            HandleException(ex, "UpdateAudienceView_SingleResponse")
        End Try


    End Sub

    Private Sub CreateDemoResponseForTimeline(activePollingSessionHeader As PollModels.SessionHeader)
        Try
            ' Demo responses are produced only while the poll is open, so closing the poll stops
            ' them.
            If HardwarePollingManagerObj.DemoMode AndAlso
                        activePollingSessionHeader.PollingState = PollModels.Session.PollingStateEnumeration.Open Then


                ' Demo responses go through the same OnKeypadResponseReceived path as real keypad
                ' input, so they update the view in the same way.
                For Each r In HardwarePollingManagerObj.GetNewResponsesForOpenPoll(50)

                    OnKeypadResponseReceived(r)

                Next
            End If
        Catch ex As Exception
            HandleException(ex, "CreateDemoResponseForTimeline")
        End Try
    End Sub


    '------------------------------------------
    '       UPDATE AUDIENCE VIEW FILTERED BY QUESTION
    '------------------------------------------
    Private Sub UpdateAudienceView_FilteredByQuestion(targetPollingSessionHeader As PollModels.SessionHeader)

        Try

            'Update the Image
            Dim bImageUpdated As Boolean
            bImageUpdated = UpdateSlideImage(_ActivePollingSessionHeader)

            'Hide the Fastest Responder Message
            If bImageUpdated Then
                HideFastestResponder()
                HideIndividualScores()
                HideTeamScores()
            End If


            'Show the number of responses filtered by selected answer and question
            If bImageUpdated Then
                ' The filtered count is refreshed only on a slide change, not on every timer tick.
                UpdateFilteredResponseCount(_ActivePollingSessionHeader)
            End If

            UpdateHardwarePollingState(_ActivePollingSessionHeader)
            UpdateGraph(_ActivePollingSessionHeader)


            If bImageUpdated Then
                ' A filtered-results slide is always shown in the closed view, whatever the
                ' session's polling state is.
                ActivatePollingClosedAudienceView()
            End If


        Catch ex As Exception
            HandleException(ex, "UpdateAudienceView_FilteredByQuestion()")
        End Try


    End Sub


    '------------------------------------------
    '       UPDATE AUDIENCE VIEW WITH COMPARE RESPONSES
    '------------------------------------------
    Private Sub UpdateAudienceView_CompareResponses(targetPollingSessionHeader As PollModels.SessionHeader)

        Try

            'Update the Image
            Dim bImageUpdated As Boolean
            bImageUpdated = UpdateSlideImage(_ActivePollingSessionHeader)

            'Show the number of responses filtered by selected answer and question
            If bImageUpdated Then
                ' The comparison count is refreshed only when the slide changes.
                UpdateComparisonResponseCount(_ActivePollingSessionHeader)
            End If

            UpdateHardwarePollingState(_ActivePollingSessionHeader)
            UpdateGraph(_ActivePollingSessionHeader)


            If bImageUpdated Then
                ActivatePollingClosedAudienceView()
            End If


        Catch ex As Exception
            HandleException(ex, "UpdateAudienceView_CompareResponses()")
        End Try


    End Sub


    '------------------------------------------
    '       UPDATE AUDIENCE VIEW FOR FASTEST RESPONDER
    '------------------------------------------
    Private Sub UpdateAudienceView_FastestResponder(targetPollingSessionHeader As PollModels.SessionHeader)

        Try

            'Update the Image
            Dim bImageUpdated As Boolean
            bImageUpdated = UpdateSlideImage(_ActivePollingSessionHeader)

            'Show the number of responses filtered by selected answer and question
            UpdateHardwarePollingState(_ActivePollingSessionHeader)


            'Do not clean the response canvas because it is being used to display the "fastest responder (team name)"
            If bImageUpdated Then
                ' The message is shown only on a slide change. Staying on the slide keeps the
                ' first result rather than recomputing it.
                ShowFastestResponder(targetPollingSessionHeader)
            End If


            If bImageUpdated Then
                ' Score and fastest-responder slides use the idle view, so the message overlay is
                ' not covered by open-poll elements.
                ActivatePollingIdleAudienceView()
            End If


        Catch ex As Exception
            HandleException(ex, "UpdateAudienceView_FastestResponder()")
        End Try


    End Sub
    '------------------------------------------
    '       UPDATE AUDIENCE VIEW FOR INDIVIDUAL SCORES
    '------------------------------------------
    Private Sub UpdateAudienceView_IndividualScores(targetPollingSessionHeader As PollModels.SessionHeader)

        Try

            'Update the Image
            Dim bImageUpdated As Boolean
            bImageUpdated = UpdateSlideImage(_ActivePollingSessionHeader)

            UpdateHardwarePollingState(_ActivePollingSessionHeader)


            'Do not clean the response canvas because it is being used to display the "fastest responder (team name)"
            If bImageUpdated Then
                ' Scores are totalled across every scored slide in the session, not only the
                ' active one.
                ShowIndividualScores(_ActivePollingSessionHeader)
            End If


            If bImageUpdated Then
                ActivatePollingIdleAudienceView()
            End If


        Catch ex As Exception
            HandleException(ex, "UpdateAudienceView_IndividualScores()")
        End Try


    End Sub

    '------------------------------------------
    '       UPDATE AUDIENCE VIEW FOR TEAM SCORES
    '------------------------------------------
    Private Sub UpdateAudienceView_TeamScores(targetPollingSessionHeader As PollModels.SessionHeader)

        Try

            'Update the Image
            Dim bImageUpdated As Boolean
            bImageUpdated = UpdateSlideImage(_ActivePollingSessionHeader)

            UpdateHardwarePollingState(_ActivePollingSessionHeader)


            'Do not clean the response canvas because it is being used to display the "fastest responder (team name)"
            If bImageUpdated Then
                ShowTeamScores(_ActivePollingSessionHeader)
            End If


            If bImageUpdated Then
                ActivatePollingIdleAudienceView()
            End If


        Catch ex As Exception
            HandleException(ex, "UpdateAudienceView_TeamScores()")
        End Try


    End Sub

    '------------------------------------------
    '       SHOW FASTEST RESPONDER
    '------------------------------------------
    Private Sub ShowFastestResponder(targetPollingSessionHeader As PollModels.SessionHeader)

        Try

            Dim TeamName As String
            Dim response As PollModels.Response
            Dim fastestResponse As PollModels.Response
            Dim selectedPollSlide As PollModels.Slide
            Dim selectedQuestionSlide As PollModels.Slide
            Dim pollResponses As BindingList(Of PollModels.Response)
            Dim selectedPollSession As PollModels.Session

            TeamName = "no responses found"

            ' The session is fetched again from the poll service on each call, so the data used is
            ' whatever is currently in the local data store.
            selectedPollSession = _MyLocalPollService.GetPollingSession(MyLocalCredential, targetPollingSessionHeader.SessionKey)

            'Iterate thru the Selected Poll-Team to find the Fastest Responder
            '=================================================================
            'Get the poll by selected ordinal
            selectedPollSlide = Nothing
            For Each Slide In selectedPollSession.Slides
                ' There is no early exit, so if several slides share the ordinal, the last match
                ' is used. The same holds for the other slide lookups in this file.
                If Slide.SlideOrdinal = targetPollingSessionHeader.ActivePollSlideOrdinal Then
                    selectedPollSlide = Slide
                End If
            Next

            'Get the question from the selected slide so we can get the QuestionOrdinal (so we can minitor for responses updates)        
            'Highlight the answers under the question slide
            If selectedPollSlide IsNot Nothing Then
                'Get the Filtered Question Slide
                selectedQuestionSlide = Nothing
                For Each Slide In selectedPollSession.Slides
                    If Slide.SlideOrdinal = selectedPollSlide.FilteredSlideOrdinal Then
                        selectedQuestionSlide = Slide
                    End If
                Next

                'Show the fastest Answer
                If selectedQuestionSlide IsNot Nothing Then

                    'Iterate thru the responses                
                    'Get responses for each answer
                    pollResponses = _MyLocalPollService.GetPollResponsesFromDataStore(MyLocalCredential.SubscriptionKey, MyLocalCredential.WebAppID, targetPollingSessionHeader.SessionKey, selectedQuestionSlide.PollOrdinal, 0, False)

                    'Find the Fastest response
                    fastestResponse = New PollModels.Response
                    ' These sentinel values make any real response earlier. If the list is empty,
                    ' the key stays "0000000" and the text stays "no responses found".
                    fastestResponse.RecordedDateTime = DateTime.MaxValue
                    fastestResponse.ParticipantKey = "0000000"
                    For Each response In pollResponses
                        ' The strict comparison keeps the first response seen among ones with an
                        ' identical timestamp.
                        If response.RecordedDateTime < fastestResponse.RecordedDateTime Then
                            fastestResponse = response
                        End If
                    Next

                    ' Only the keypad number is shown, never the participant key.
                    If fastestResponse.ParticipantKey <> "0000000" Then
                        TeamName = "Keypad " & fastestResponse.KeypadID
                    End If
                End If
            End If

            'Show "fastest Responder Message on the HUB"
            SlideShowViewerControlObj.Message.Location = Enums.MessageLocationEnumeration.Center
            SlideShowViewerControlObj.Message.Transition = Enums.MessageTransitionEnumeration.FromBottom
            SlideShowViewerControlObj.Message.Height = 0.2 '20%

            SlideShowViewerControlObj.Message.Show(TeamName)

        Catch ex As Exception
            HandleException(ex, "ShowFastestResponder()")
        End Try
    End Sub


    '------------------------------------------
    '       HIDE FASTEST RESPONDER
    '------------------------------------------
    Private Sub HideFastestResponder()
        Try

            'Hide the Fastest Responder Message
            SlideShowViewerControlObj.Message.Hide()
        Catch ex As Exception
            HandleException(ex, "HideFastestResponder()")
        End Try

    End Sub

    '------------------------------------------
    '       SHOW INDIVIDUAL SCORES 
    '------------------------------------------
    Private Sub ShowIndividualScores(targetPollingSessionHeader As PollModels.SessionHeader)

        Try
            'Idv.Score - 1 KEY ****
            Dim totalScores As New BindingList(Of ParticipantScoreViewModel)

            Dim displayText As String
            ' The session is fetched again here, so scores reflect responses stored up to this
            ' call.
            Dim selectedPollSession = _MyLocalPollService.GetPollingSession(MyLocalCredential, targetPollingSessionHeader.SessionKey)
            Dim pollSlides As New BindingList(Of PollModels.Slide)

            For Each Slide In selectedPollSession.Slides
                'Only get slides which have scored answers
                For Each Ans In Slide.Question.Answers
                    ' The Contains check adds a slide once even when several of its answers carry
                    ' points.
                    If Ans.AnswerPoints > 0 AndAlso Not pollSlides.Contains(Slide) Then
                        pollSlides.Add(Slide)
                    End If
                Next

            Next

            For Each Slide In pollSlides
                Dim pollResponses = _MyLocalPollService.GetPollResponsesFromDataStore(MyLocalCredential.SubscriptionKey, MyLocalCredential.WebAppID, targetPollingSessionHeader.SessionKey, Slide.PollOrdinal, 0, False)
                For Each response In pollResponses

                    ' SelectedAnswerOrdinal is 1-based, so answer 1 reads index 0 of the slide's
                    ' answer list.
                    Dim responseAnswerPoints = Slide.Question.Answers(response.SelectedAnswerOrdinal - 1).AnswerPoints
                    Dim pScoreExisted As Boolean = False

                    ' Scores are keyed by ParticipantKey, so repeated responses from one
                    ' participant add up into a single entry.
                    For Each pScore In totalScores
                        If pScore.ParticipantKey = response.ParticipantKey Then
                            pScore.Score += responseAnswerPoints
                            pScoreExisted = True
                        End If
                    Next

                    If Not pScoreExisted Then
                        totalScores.Add(New ParticipantScoreViewModel With {
                        .ParticipantKey = response.ParticipantKey,
                        .KeypadID = response.KeypadID,
                        .Score = responseAnswerPoints})

                    End If

                Next
            Next


            'Here we have got total scores for all Participants
            Dim totalScoresInString = (From participantScoreViewModel In totalScores
                                      Order By participantScoreViewModel.Score Descending
                                      Select participantScoreViewModel.Score & " - Keypad " & participantScoreViewModel.KeypadID)

            Dim Top5Count = 5

            ' At most five entries are shown, highest score first. With 3 participants, Top5Count
            ' is 3 and three lines are built. With 8 participants, only the top 5 appear.
            If totalScoresInString.Count < 5 Then Top5Count = totalScoresInString.Count
            displayText = String.Empty

            'If there are scores
            If Top5Count > 0 Then
                'Attach all the scores in string, each line more
                For i = 1 To Top5Count - 1
                    ' This joins all but the last entry with a line break; the last one is
                    ' appended below without a trailing break.
                    displayText &= totalScoresInString(i - 1) & vbNewLine
                Next
                displayText &= totalScoresInString(Top5Count - 1)

            Else
                displayText = "no scores"
            End If


            SlideShowViewerControlObj.Message.Location = Enums.MessageLocationEnumeration.Center
            SlideShowViewerControlObj.Message.Transition = Enums.MessageTransitionEnumeration.FromBottom

            ' A count of 1 or 0 falls to Case Else and keeps whatever height the message already
            ' had.
            Select Case Top5Count
                Case 2
                    SlideShowViewerControlObj.Message.Height = 0.2 '20%

                Case 3, 4
                    SlideShowViewerControlObj.Message.Height = 0.4 '40%

                ' Only 2 to 5 can occur here because the count is capped at 5.
                Case 5, 6, 7
                    SlideShowViewerControlObj.Message.Height = 0.6 '60%

                Case 8, 9, 10
                    SlideShowViewerControlObj.Message.Height = 0.7 '70%
                Case Else

            End Select


            SlideShowViewerControlObj.Message.Show(displayText)
        Catch ex As Exception
            HandleException(ex, "ShowIndividualScores()")
        End Try

    End Sub

    '------------------------------------------
    '       HIDE INDIVIDUAL SCORES
    '------------------------------------------
    Private Sub HideIndividualScores()
        Try

            'Hide the Individual Scores Message
            SlideShowViewerControlObj.Message.Hide()

        Catch ex As Exception
            HandleException(ex, "HideIndividualScores()")
        End Try

    End Sub

    '------------------------------------------
    '       SHOW TEAM SCORES
    '------------------------------------------
    Private Sub ShowTeamScores(targetPollingSessionHeader As PollModels.SessionHeader)

        Try
            Dim TeamScores As New BindingList(Of TeamScoreViewModel)
            Dim displayText As String
            Dim selectedPollSession = _MyLocalPollService.GetPollingSession(MyLocalCredential, targetPollingSessionHeader.SessionKey)
            Dim selectedPollSlide As PollModels.Slide = Nothing
            Dim selectedPollSlideFilteredSlide As PollModels.Slide

            'Load the Teams
            '**************
            'Idv.Score_2_TeamScores
            'Get the Active Poll Slide Object that holds the Teams
            For Each slide In selectedPollSession.Slides
                If slide.SlideOrdinal = targetPollingSessionHeader.ActivePollSlideOrdinal Then
                    selectedPollSlide = slide
                End If
            Next

            'Populate the Teams in TeamScore object
            If selectedPollSlide IsNot Nothing Then

                ' Teams exist only when the active slide's question text is "QUESTION", in any
                ' case. Its answer texts become the team names, in answer order. Any other text
                ' leaves the list empty and "no scores" is shown.
                If selectedPollSlide.Question.QuestionText.ToUpper = "QUESTION" Then
                    For Each Answer In selectedPollSlide.Question.Answers
                        Dim TScore = New TeamScoreViewModel
                        TScore.Name = Answer.AnswerText
                        TeamScores.Add(TScore)
                    Next

                    'Set the list of participants contributed in the filtered question
                    'So it could be used to caclulate the total points accrued per team
                    'for each scored answer
                    'Find Filtered Question Slide
                    selectedPollSlideFilteredSlide = Nothing
                    For Each slide In selectedPollSession.Slides
                        If slide.SlideOrdinal = selectedPollSlide.FilteredSlideOrdinal Then
                            selectedPollSlideFilteredSlide = slide
                        End If
                    Next


                    For Each filteredQuestionSlideAnswer In selectedPollSlideFilteredSlide.Question.Answers
                        If TeamScores.Count >= filteredQuestionSlideAnswer.AnswerOrdinal Then
                            ' The filtered question's answer ordinal N maps to team N - 1, so
                            ' answer 1 fills the first team. Answers with an ordinal beyond the
                            ' number of teams are skipped.
                            TeamScores(filteredQuestionSlideAnswer.AnswerOrdinal - 1).ParticipantKeys = _MyLocalPollService.GetAnswerResponseParticipantKeys(MyLocalCredential, _ActivePollingSession.SessionKey, selectedPollSlideFilteredSlide.SlideOrdinal, filteredQuestionSlideAnswer.AnswerOrdinal)
                        End If
                    Next

                    'Populate the score array by accessing scored polls from slides
                    'for each team with their participant key list
                    Dim pollingSlides As New BindingList(Of PollModels.Slide)

                    For Each slide In selectedPollSession.Slides
                        ' Only slides with a poll ordinal above zero can add to team scores, while
                        ' individual scores consider every slide in the session.
                        If slide.PollOrdinal > 0 Then
                            'Only consider slides having scored answer(s)
                            For Each Ans In slide.Question.Answers
                                If Ans.AnswerPoints > 0 AndAlso Not pollingSlides.Contains(slide) Then
                                    pollingSlides.Add(slide)
                                End If
                            Next
                        End If

                    Next

                    For Each pollingSlide In pollingSlides
                        For Each t In TeamScores
                            If t.ParticipantKeys Is Nothing OrElse t.ParticipantKeys.Count = 0 Then Continue For
                            ' Counts are limited to this team's participant keys, so each team is
                            ' scored on its own members' responses only.
                            Dim pollingSlideAnswersCounts = _MyLocalPollService.CalculatePollResponsesPerAnswerFromDataStore(MyLocalCredential, _ActivePollingSession.SessionKey, pollingSlide.PollOrdinal, t.ParticipantKeys)
                            'Teams points are calculated as follows
                            For j = 1 To pollingSlide.Question.Answers.Count
                                Dim answerScore As Single = pollingSlide.Question.Answers(j - 1).AnswerPoints
                                ' Each team earns an answer's points weighted by the share of its
                                ' members who picked that answer. For example, with 10 points, a
                                ' team of 4 and 3 picks, 10 * 3/4 = 7.5 is added. The counts list
                                ' is read by position j - 1, in the same order as the slide's
                                ' answers.
                                Dim perCent As Single = CSng(pollingSlideAnswersCounts(j - 1) / t.ParticipantKeys.Count)
                                t.Score += (answerScore * perCent)
                            Next
                        Next

                    Next


                End If

            End If

            displayText = String.Empty

            If TeamScores.Count > 0 Then
                For i = 0 To TeamScores.Count - 2
                    ' Int drops the fraction of the accumulated score, so a team at 7.5 shows as
                    ' 7. Lines are joined with CRLF and the last line has no trailing break.
                    displayText &= TeamScores(i).Name & " " & Int(TeamScores(i).Score) & vbCrLf
                Next
                displayText &= TeamScores.Last.Name & " " & Int(TeamScores.Last.Score)
            Else
                displayText = "no scores"
            End If

            SlideShowViewerControlObj.Message.Location = Enums.MessageLocationEnumeration.Center
            SlideShowViewerControlObj.Message.Transition = Enums.MessageTransitionEnumeration.FromBottom

            ' The height steps with the number of teams. One team or none keeps the previous
            ' height.
            Select Case TeamScores.Count
                Case 2
                    SlideShowViewerControlObj.Message.Height = 0.2 '20%

                Case 3, 4
                    SlideShowViewerControlObj.Message.Height = 0.4 '40%

                Case 5, 6, 7
                    SlideShowViewerControlObj.Message.Height = 0.6 '60%

                Case 8, 9, 10
                    SlideShowViewerControlObj.Message.Height = 0.7 '70%
                Case Else

            End Select


            SlideShowViewerControlObj.Message.Show(displayText)

        Catch ex As Exception
            HandleException(ex, "ShowTeamScores()")
        End Try

    End Sub

    '------------------------------------------
    '       HIDE TEAM SCORES
    '------------------------------------------
    Private Sub HideTeamScores()

        Try

            'Hide the Individual Scores Message
            SlideShowViewerControlObj.Message.Hide()

        Catch ex As Exception
            HandleException(ex, "HideTeamScores()")
        End Try

    End Sub

    '------------------------------------------
    '       UPDATE SLIDE IMAGES
    '-----------------------------------------------------------------
    Private Function UpdateSlideImage(targetPollingSessionHeader As PollModels.SessionHeader) As Boolean
        Dim targetImageURL As String = String.Empty

        UpdateSlideImage = False

        Try
            'Is there a current poll
            If targetPollingSessionHeader IsNot Nothing Then

                'If this is a timer refresh, check if the audience view is displaying a JPEG now
                If Me._SlideDeckSourceType = SlideDeckSourceTypeEnumeration.NoSlideDeck Then
                    'Hide the Slide
                    Me.SlideShowViewerControlObj.Slide.Hide()
                Else
                    ' The slide is redrawn only when the active ordinal differs from the last one
                    ' shown. Repeated refreshes of the same slide therefore return False and leave
                    ' the image alone.
                    If Not targetPollingSessionHeader.ActivePollSlideOrdinal = _PreviousActivePollSlideOrdinal Then

                        ' Callers use this flag to clear score overlays and to switch the audience
                        ' view. Only a real slide change should trigger those.
                        UpdateSlideImage = True 'tell caller the slide changed

                        'Set the Slide Transition direction
                        If targetPollingSessionHeader.ActivePollSlideOrdinal > _PreviousActivePollSlideOrdinal Then
                            'Transition to the Next Slide
                            SlideShowViewerControlObj.Slide.Transition = Enums.SlideTransitionEnumeration.FromRight
                        End If

                        ' Equal ordinals never get here, so one of the two transition directions
                        ' is always set before the new slide is shown.
                        If targetPollingSessionHeader.ActivePollSlideOrdinal < _PreviousActivePollSlideOrdinal Then
                            'Transition to the Previous Slide
                            SlideShowViewerControlObj.Slide.Transition = Enums.SlideTransitionEnumeration.FromLeft
                        End If

                        'Set the Target Slide URL
                        If targetPollingSessionHeader.ActivePollSlideOrdinal > 0 Then
                            If _SlideShowType = SlideShowTypeEnumeration.Offline Then
                                ' Offline slides are read as numbered JPEG files from the template
                                ' resource folder. For example, ordinal 3 becomes
                                ' "<path>\Slide3.jpg". A missing file leaves the previous image on
                                ' screen.
                                targetImageURL = _ActiveTemplatesSessionResourcePath & "\Slide" & targetPollingSessionHeader.ActivePollSlideOrdinal & ".jpg"
                                If My.Computer.FileSystem.FileExists(targetImageURL) Then
                                    SlideShowViewerControlObj.Slide.Show(targetImageURL)
                                End If
                            Else
                                'Online SlideURL
                                If targetPollingSessionHeader.ParticipantView.BackgroundImageURL <> "" Then
                                    'Target Slide URL
                                    targetImageURL = targetPollingSessionHeader.ParticipantView.BackgroundImageURL
                                    SlideShowViewerControlObj.Slide.Show(targetImageURL)
                                End If

                            End If

                        End If

                        ' The ordinal is recorded even when nothing was shown (ordinal 0, a
                        ' missing file, or an empty URL), so the same ordinal is not retried on
                        ' the next refresh.
                        _PreviousActivePollSlideOrdinal = targetPollingSessionHeader.ActivePollSlideOrdinal
                    End If
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "UpdateSlideImage() [" & targetImageURL & "]")
        End Try

        Return UpdateSlideImage

    End Function


    Private Function GetActiveSlidePollOrdinal() As Integer

        Try
            ' Slide ordinal N is expected at list position N - 1. Any failure here, such as no
            ' active session or an out-of-range ordinal, is logged and treated as poll ordinal 0.
            Return _ActivePollingSession.Slides.Item(_ActivePollingSessionHeader.ActivePollSlideOrdinal - 1).PollOrdinal
        Catch ex As Exception
            _Loger.LogInformation("GetActiveSlidePollOrdinal", "No poll id exists against slide: " & _ActivePollingSessionHeader.ActivePollSlideOrdinal)
        End Try
        Return 0

    End Function
    Private Sub SetChartDataByPollOrdinal()

        Try
            'ActivePolingPollOrdinal
            Dim activeSlidePollOrdinal = GetActiveSlidePollOrdinal()

            'Get the Count of the piechart data variables
            Dim nDataCount As Integer = _ActivePollingSession.Slides.Item(_ActivePollingSessionHeader.ActivePollSlideOrdinal - 1).Question.Answers.Count

            ' When the slide defines no answers, ten chart points are requested instead.
            If nDataCount = 0 Then nDataCount = 10


            Dim dataPoint As DataPoint
            Dim values As List(Of DataPoint) = New List(Of DataPoint)

            Dim bindingListResponsesPerAnswer = _MyLocalPollService.CalculatePollResponsesPerAnswerFromDataStore(MyLocalCredential, _ActivePollingSession.SessionKey, activeSlidePollOrdinal, 0, False)

            ' An empty result leaves the chart showing its previous values.
            If bindingListResponsesPerAnswer.Count > 0 Then
                ' This reads one count per answer position, so a 4-answer slide gives 4 data
                ' points in answer order.
                For i = 1 To nDataCount
                    dataPoint = New DataPoint
                    dataPoint.Number = bindingListResponsesPerAnswer(i - 1)
                    values.Add(dataPoint)
                Next

                SlideShowViewerControlObj.PollingResult.Series.SetDataPointValues(values)
            End If


        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
#End Region


End Class
End Namespace
