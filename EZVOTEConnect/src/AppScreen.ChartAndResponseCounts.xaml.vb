' Turns poll response counts into chart data points and a response-count indicator on the slide
' show viewer for the AppScreen window, and drives keypad hardware when the polling state changes.
' Each update method branches on _SlideShowType. Online shows take counts from the SessionHeader,
' either as comma-separated text or from the shared tempResponsePerAnswersCount dictionary.
' Offline shows recompute counts from the local poll service's data store or from the multi-vote
' cache. Variants cover single-vote, multi-vote, filtered and comparison slides. State shared
' across calls includes _ActivePollingSession, _ActivePollingSessionHeader, _PreviousPollingState
' and _ActivePollResponseCount, and most methods pass exceptions to HandleException rather than
' letting them propagate.
Imports System.ComponentModel
Imports System.Windows.Media
Imports System.Windows.Threading
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels
Imports EZVOTEConnect.DorravoCloudVoteEnums
Imports Imaging = System.Windows.Media.Imaging
Imports LoadingSpinnerControl
Imports DorravoExportData
Imports PollHubProxy
Imports PollModels
Imports PollServiceLibrary.Services.Client
Imports SlideShowViewerControl
Imports TimelineGraphicsOverlayLibrary

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window

#Region "PRIVATE vars"









#End Region


    ''' <summary>
    ''' Calculates the number of responses per multi-polling session in which only one participant can answer a given question once per session and sets the results chart data points.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetChartDataByPollOrdinalForMultiVote()
        Try
            ' Its return value is discarded here; the call is made before ActivePollSlideOrdinal
            ' is read below.
            GetActiveSlidePollOrdinal()
            ' ActivePollSlideOrdinal counts from 1, so it is shifted by one to index Slides:
            ' ordinal 3 reads Slides(2). Only that slide's answer count is used.
            Dim totalCount As Integer = _ActivePollingSession.Slides(_ActivePollingSessionHeader.ActivePollSlideOrdinal - 1).Question.Answers.Count
            If totalCount = 0 Then
                ' A slide with no answers makes the loop below read 30 entries instead. The cached
                ' list must then hold at least 30 entries, or the indexing throws and lands in the
                ' handler.
                totalCount = 30
            End If
            Dim tempDataPoint As DataPoint
            Dim tempDataPointList As New List(Of DataPoint)
            Dim tempResponseCountPerAnswer As System.ComponentModel.BindingList(Of Integer)
            ' The multi-vote manager returns one count per answer position for the active slide
            ' ordinal; entry i-1 becomes the i-th data point.
            tempResponseCountPerAnswer = CommonComponents.MultiVoteDataManagerObj.GetListOfAnswerResponsesCached(Me._ActivePollingSessionHeader.ActivePollSlideOrdinal)

            ' An empty cached list leaves the chart as it was rather than clearing it.
            If tempResponseCountPerAnswer.Count > 0 Then
                For i As Integer = 1 To totalCount
                    tempDataPoint = New DataPoint()
                    tempDataPoint.Number = tempResponseCountPerAnswer.Item(i - 1)
                    tempDataPointList.Add(tempDataPoint)
                Next

                ' The whole series is replaced in one call, in answer order.
                Me.SlideShowViewerControlObj.PollingResult.Series.SetDataPointValues(tempDataPointList)

            End If

        Catch ex As Exception
            Me.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub


    Private Sub UpdateTimelineOverlayWithResponse(ByVal resp As Response)
        Try
            'check if participant key exists in group mapping
            Dim tempParticipantKey As String = String.Empty
            ' Leading zeros are stripped, so a key read as 00123 is looked up and plotted as 123.
            ' Only the trimmed form is used below.
            tempParticipantKey = resp.ParticipantKey.TrimStart("0")
            If _ParticipantGroupMappingDict.ContainsKey(tempParticipantKey) = True Then
                ' Participants found in the group map are plotted under their group. VideoTime is
                ' divided with floating-point /, so 2500 becomes 2.5, not 2.
                Me.SlideShowViewerControlObj.TimelineOverlay.AddDataPoint(tempParticipantKey, _ParticipantGroupMappingDict(tempParticipantKey), resp.SelectedAnswerOrdinal, resp.VideoTime / 1000)
            Else
                ' Participants with no mapping still get a point, under the group label NA.
                Me.SlideShowViewerControlObj.TimelineOverlay.AddDataPoint(tempParticipantKey, "NA", resp.SelectedAnswerOrdinal, resp.VideoTime / 1000)
            End If

        Catch ex As Exception
            Me.HandleException(ex, "UpdateTimelineOverlayWithResponse")
        End Try

    End Sub

    Private Sub UpdateResponseCount(ByVal targetPollingSessionHeader As SessionHeader)
        Try
            Dim responseCountStr As String = String.Empty
            Dim responseCount As Integer
            ' Online and Offline take different data paths; any other slide show type does
            ' nothing.
            Select Case _SlideShowType
                Case SlideShowTypeEnumeration.Online

                    Dim dps As New List(Of DataPoint)
                    ' The chart is emptied on every online call and refilled below only when
                    ' polling is Closed, so the online chart stays blank while a poll is open.
                    Me.SlideShowViewerControlObj.PollingResult.Series.SetDataPointValues(dps)
                    If targetPollingSessionHeader.PollingState = Session.PollingStateEnumeration.Closed Then
                        If tempResponsePerAnswersCount Is Nothing Then
                            ' With no pending counts, the chart is left empty.
                            Return
                        End If
                        Dim dp As DataPoint
                        ' Keys are treated as answer ordinals starting at 1, and only 1 through
                        ' Count are tried. A missing key adds no point, so later answers move
                        ' left: keys {1,3} give Count 2 and a single point, for answer 1.
                        For i As Integer = 1 To tempResponsePerAnswersCount.Count

                            If tempResponsePerAnswersCount.ContainsKey(i) Then
                                dp = New DataPoint With {
                                    .Number = tempResponsePerAnswersCount.Item(i)
                                }

                                dps.Add(dp)
                            End If
                        Next
                        'clear up temp
                        tempResponsePerAnswersCount.Clear()
                        ' The counts were just cleared, so they are used once. A later Closed call
                        ' finds Count 0 and sets an empty chart.
                        Me.SlideShowViewerControlObj.PollingResult.Series.SetDataPointValues(dps)

                    End If

                Case SlideShowTypeEnumeration.Offline

                    ' Runs on every offline call, before the polling-state check, so it happens
                    ' whether or not the poll is open.
                    RecordNewResponses()

                    If targetPollingSessionHeader.PollingState = Session.PollingStateEnumeration.Open Then

                        Dim dps As BindingList(Of Integer)
                        ' GetActiveSlidePollOrdinal is called here for its value, the poll ordinal
                        ' whose current responses are counted.
                        dps = _MyLocalPollService.CalculatePollResponsesPerAnswerFromDataStore(CommonComponents.MyLocalCredential, _ActivePollingSession.SessionKey, GetActiveSlidePollOrdinal, PollModels.Slide.ResponseCollectionTypeEnumeration.Current, False)

                        If dps.Count > 0 Then
                            ' Only the first ActivePollSlideAnswerCount entries are summed: counts
                            ' 3,0,5,2 with an answer count of 3 give 8. The list must hold at
                            ' least that many entries.
                            For i As Integer = 1 To _ActivePollingSessionHeader.ActivePollSlideAnswerCount
                                responseCount += dps(i - 1)
                            Next

                        End If

                        If Me._IsPlSelected = True Then
                            ' With _IsPlSelected, the indicator shows responses over the initial
                            ' participant count, for example 8\40; otherwise it shows just 8.
                            responseCountStr = responseCount.ToString() & "\" & _InitialParticipantCount
                        Else
                            ' The integer is converted to a string implicitly.
                            responseCountStr = responseCount
                        End If

                        ' Stores the plain number, never the combined text.
                        Me._ActivePollResponseCount = responseCount

                        Me.SlideShowViewerControlObj.PollingInfo.ShowResponseIndicator(Colors.Transparent, Colors.Transparent, responseCountStr)

                    End If

            End Select

        Catch ex As Exception
            Me.HandleException(ex, "UpdateResponseCount()")
        End Try
    End Sub


    ''' <summary>
    ''' Calculates and updates the number of responses for multiple vote sessions
    ''' </summary>
    ''' <param name="targetPollingSessionHeader"></param>
    ''' <remarks></remarks>
    Private Sub UpdateResponseCountForMultiVote(ByVal targetPollingSessionHeader As SessionHeader)
        Try
            Dim responseCountStr As String = String.Empty
            Dim responseCount As Integer
            ' Same flow as UpdateResponseCount; only the offline recording step and the source of
            ' the counts differ.
            Select Case _SlideShowType
                Case SlideShowTypeEnumeration.Online

                    Dim dps As New List(Of DataPoint)
                    Me.SlideShowViewerControlObj.PollingResult.Series.SetDataPointValues(dps)
                    If targetPollingSessionHeader.PollingState = Session.PollingStateEnumeration.Closed Then
                        If tempResponsePerAnswersCount Is Nothing Then
                            Return
                        End If
                        Dim dp As DataPoint
                        For i As Integer = 1 To tempResponsePerAnswersCount.Count

                            If tempResponsePerAnswersCount.ContainsKey(i) Then
                                dp = New DataPoint With {
                                    .Number = tempResponsePerAnswersCount.Item(i)
                                }

                                dps.Add(dp)
                            End If
                        Next
                        'clear up temp
                        tempResponsePerAnswersCount.Clear()
                        Me.SlideShowViewerControlObj.PollingResult.Series.SetDataPointValues(dps)

                    End If

                Case SlideShowTypeEnumeration.Offline

                    ' Multi-vote responses are recorded first, again whatever the polling state.
                    RecordNewResponsesForMultiVote()

                    If targetPollingSessionHeader.PollingState = Session.PollingStateEnumeration.Open Then

                        Dim listOfAnswerCount As System.ComponentModel.BindingList(Of Integer)
                        ' Counts come from the multi-vote cache for the active slide ordinal
                        ' rather than from the data store.
                        listOfAnswerCount = CommonComponents.MultiVoteDataManagerObj.GetListOfAnswerResponsesCached(Me._ActivePollingSessionHeader.ActivePollSlideOrdinal)

                        If listOfAnswerCount.Count > 0 Then
                            ' Summing is bounded by the slide's answer count, as in the
                            ' single-vote method; the cached list must hold that many entries.
                            For i As Integer = 1 To _ActivePollingSessionHeader.ActivePollSlideAnswerCount
                                responseCount += listOfAnswerCount(i - 1)
                            Next

                        End If

                        If Me._IsPlSelected = True Then
                            responseCountStr = responseCount.ToString() & "\" & _InitialParticipantCount
                        Else
                            responseCountStr = responseCount
                        End If

                        Me._ActivePollResponseCount = responseCount

                        Me.SlideShowViewerControlObj.PollingInfo.ShowResponseIndicator(Colors.Transparent, Colors.Transparent, responseCountStr)

                    End If

            End Select

        Catch ex As Exception
            ' Errors are logged under the name UpdateResponseCount(), so entries from the two
            ' methods read alike.
            Me.HandleException(ex, "UpdateResponseCount()")
        End Try
    End Sub

    Private Sub UpdateFilteredResponseCount(ByVal targetPollingSessionHeader As SessionHeader)
        Try
            Dim answerCounts As New BindingList(Of Integer)
            Dim pollSlide As PollModels.Slide = Nothing
            ' The session is loaded from the local poll service before the show type is checked,
            ' so online calls load it too.
            Dim pollingSession As Session = _MyLocalPollService.GetPollingSession(CommonComponents.MyLocalCredential, targetPollingSessionHeader.SessionKey)

            ' The loop does not stop at the first match, so if two slides share the ordinal, the
            ' last one wins.
            For Each sl As PollModels.Slide In pollingSession.Slides
                If sl.SlideOrdinal = targetPollingSessionHeader.ActivePollSlideOrdinal Then
                    pollSlide = sl
                End If
            Next

            If pollSlide Is Nothing = False Then

                ' From here on, pollSlide carries the filter slide's question text and answers, in
                ' memory only. Their count bounds the answerCounts loop below, so the count list read
                ' just before it must hold at least that many entries.
                For Each sl As PollModels.Slide In pollingSession.Slides
                    If sl.SlideOrdinal = pollSlide.FilterSlideOrdinal Then
                        pollSlide.Question.QuestionText = sl.Question.QuestionText
                        pollSlide.Question.Answers.Clear()

                        For Each a As Answer In sl.Question.Answers
                            pollSlide.Question.Answers.Add(a)
                            If a.AnswerOrdinal = pollSlide.FilterAnswerOrdinal Then
                                ' Indexing by FilterAnswerOrdinal - 1 takes the answer at that
                                ' list position. That is the same answer as a only when ordinals
                                ' match positions. The text is appended after a | separator.
                                pollSlide.Question.QuestionText += "|" & sl.Question.Answers(pollSlide.FilterAnswerOrdinal - 1).AnswerText 'get target (filtered) answer table
                                ' The chart title becomes the filter answer's text alone.
                                Me.SlideShowViewerControlObj.PollingResult.Chart.Title = sl.Question.Answers(pollSlide.FilterAnswerOrdinal - 1).AnswerText 'get target (filtered) answer table
                            End If
                        Next
                    End If
                Next

                ' Keys of the participants who chose the filter answer on the filter slide.
                Dim participantKeys As BindingList(Of String) = _MyLocalPollService.GetAnswerResponseParticipantKeys(CommonComponents.MyLocalCredential, _ActivePollingSession.SessionKey, pollSlide.FilterSlideOrdinal, pollSlide.FilterAnswerOrdinal)
                ' Counts on FilteredSlideOrdinal, restricted to those participants, one entry per
                ' answer position.
                Dim tmpResponseCountList As BindingList(Of Integer) = _MyLocalPollService.CalculatePollResponsesPerAnswerFromDataStore(CommonComponents.MyLocalCredential, _ActivePollingSession.SessionKey, pollSlide.FilteredSlideOrdinal, participantKeys)

                For i = 1 To pollSlide.Question.Answers.Count
                    answerCounts.Add(tmpResponseCountList(i - 1))
                Next


                Select Case _SlideShowType
                    Case SlideShowTypeEnumeration.Online

                        Dim responseCount As Integer
                        Dim dps As New List(Of DataPoint)
                        Me.SlideShowViewerControlObj.PollingResult.Series.SetDataPointValues(dps)
                        ' The Online branch does not use answerCounts; it reads the live counts
                        ' carried on the session header.
                        If targetPollingSessionHeader.PollingState = Session.PollingStateEnumeration.Open OrElse
                                targetPollingSessionHeader.PollingState = Session.PollingStateEnumeration.Closed Then

                            ' The header holds counts as comma-separated text: 4,0,7 with an
                            ' answer count of 3 yields points 4, 0 and 7 and a total of 11.
                            Dim caSplit = targetPollingSessionHeader.MostRecentPollResponseCountPerAnswer.Split(",")

                            If caSplit.Count > 0 Then
                                For i = 1 To targetPollingSessionHeader.ActivePollSlideAnswerCount
                                    ' Entries past the end of the text, and non-numeric entries,
                                    ' add no point, so later values move left.
                                    If i <= caSplit.Length Then
                                        If IsNumeric(caSplit(i - 1)) Then
                                            Dim tempPoint As DataPoint = New DataPoint With {
                                                .Number = CInt(caSplit(i - 1))
                                            }
                                            dps.Add(tempPoint)
                                            ' The string entry is added to the integer by implicit
                                            ' conversion.
                                            responseCount += caSplit(i - 1)
                                        End If
                                    End If
                                Next
                                Me.SlideShowViewerControlObj.PollingResult.Series.SetDataPointValues(dps)
                            End If

                        End If

                    Case SlideShowTypeEnumeration.Offline

                        Dim responseCount As Integer

                        ' answerCounts holds one entry per filter-slide answer, and the offline
                        ' chart takes all of them.
                        If answerCounts.Count > 0 Then

                            Dim tempDataPoint As DataPoint
                            Dim tempDataPointList As New List(Of DataPoint)
                            For i As Integer = 0 To answerCounts.Count - 1
                                tempDataPoint = New DataPoint With {
                                    .Number = answerCounts.Item(i)
                                }
                                tempDataPointList.Add(tempDataPoint)
                                responseCount += answerCounts(i)
                            Next

                            Me.SlideShowViewerControlObj.PollingResult.Series.SetDataPointValues(tempDataPointList)


                        End If

                        ' The indicator is updated even when answerCounts is empty, and then shows
                        ' 0.
                        Me.SlideShowViewerControlObj.PollingInfo.ShowResponseIndicator(Colors.Transparent, Colors.Transparent, responseCount)

                End Select

            End If

        Catch ex As Exception
            Me.HandleException(ex, "UpdateFilteredResponseCount()")
        End Try

    End Sub

    Private Sub UpdateComparisonResponseCount(ByVal targetPollingSessionHeader As SessionHeader)
        Try
            Dim allResponses As New BindingList(Of Integer)
            Dim pollSlide As PollModels.Slide = Nothing
            Dim poll1Slide As PollModels.Slide = Nothing
            Dim poll2Slide As PollModels.Slide = Nothing
            Dim dp As DataPoint = Nothing

            Select Case _SlideShowType
                Case SlideShowTypeEnumeration.Online

                    Dim responseCount As Integer
                    Dim dps As New List(Of DataPoint)
                    ' Online comparison charts fill only the main series from the header counts.
                    ' The comparison series is not filled here but is still switched on at the
                    ' end.
                    Me.SlideShowViewerControlObj.PollingResult.Series.SetDataPointValues(dps)
                    If targetPollingSessionHeader.PollingState = Session.PollingStateEnumeration.Open OrElse
                            targetPollingSessionHeader.PollingState = Session.PollingStateEnumeration.Closed Then

                        Dim caSplit = targetPollingSessionHeader.MostRecentPollResponseCountPerAnswer.Split(",")

                        If caSplit.Count > 0 Then
                            For i = 1 To targetPollingSessionHeader.ActivePollSlideAnswerCount
                                If i <= caSplit.Length Then
                                    If IsNumeric(caSplit(i - 1)) Then
                                        dp = New DataPoint With {
                                            .Number = CInt(caSplit(i - 1))
                                        }
                                        dps.Add(dp)
                                        responseCount += caSplit(i - 1)
                                    End If
                                End If
                            Next
                            Me.SlideShowViewerControlObj.PollingResult.Series.SetDataPointValues(dps)
                        End If

                    End If

                Case SlideShowTypeEnumeration.Offline

                    ' Slide lookup keeps the last slide whose ordinal matches the active one.
                    Dim pollingSession As Session = _MyLocalPollService.GetPollingSession(CommonComponents.MyLocalCredential, targetPollingSessionHeader.SessionKey)

                    For Each sl As PollModels.Slide In pollingSession.Slides
                        If sl.SlideOrdinal = targetPollingSessionHeader.ActivePollSlideOrdinal Then
                            pollSlide = sl
                        End If
                    Next

                    If pollSlide Is Nothing = False Then

                        ' The exception goes to the handler, so the comparison series and legend
                        ' at the end are not switched on.
                        If pollSlide.SlideType <> PollModels.Slide.SlideTypeEnumeration.Comparison Then
                            Throw New Exception("Active slide Is Not a comparison slide.")
                        End If

                        For Each sl As PollModels.Slide In pollingSession.Slides
                            ' Both compared slides are found in one pass; either may stay Nothing,
                            ' and each is checked separately.
                            If sl.SlideOrdinal = pollSlide.CompareSlide1Ordinal Then
                                poll1Slide = sl
                            End If
                            If sl.SlideOrdinal = pollSlide.CompareSlide2Ordinal Then
                                poll2Slide = sl
                            End If
                        Next

                        If poll1Slide Is Nothing Then
                            Throw New Exception("Unable to find first slide to compare.")
                        End If

                        Dim responses As BindingList(Of Response)
                        ' Responses are fetched by the compared slide's PollOrdinal, not by its
                        ' slide ordinal.
                        responses = _MyLocalPollService.GetPollResponsesFromDataStore(CommonComponents.MyLocalCredential.SubscriptionKey, CommonComponents.MyLocalCredential.WebAppID, targetPollingSessionHeader.SessionKey, poll1Slide.PollOrdinal, PollModels.Slide.ResponseCollectionTypeEnumeration.Current, False)

                        ' One zero-filled slot per answer of the first slide. Responses with a
                        ' higher ordinal are dropped below.
                        Dim poll1AnswerCounts As New BindingList(Of Integer)
                        For Each sAnswer As Answer In poll1Slide.Question.Answers
                            poll1AnswerCounts.Add(0)
                        Next

                        ' Responses choosing 2, 2, 4 and 5 on a four-answer slide give counts 0,
                        ' 2, 0, 1.
                        For Each r As Response In responses
                            If r.SelectedAnswerOrdinal <= poll1AnswerCounts.Count Then
                                poll1AnswerCounts(r.SelectedAnswerOrdinal - 1) += 1
                            End If
                        Next

                        Dim dps As New List(Of DataPoint)
                        Dim tempDataPoint As DataPoint
                        For Each ac As Integer In poll1AnswerCounts
                            'get label A-J from answerCount
                            tempDataPoint = New DataPoint()
                            tempDataPoint.Number = ac
                            ' dps.Count + 1 is the 1-based position of the point being added, so
                            ' the first bar is labelled A1. From the 11th point on, the label is
                            ' empty.
                            tempDataPoint.Category = Me.LabelFromOrdinal(dps.Count + 1)

                            dps.Add(tempDataPoint)
                        Next

                        Me.SlideShowViewerControlObj.PollingResult.Series.SetTitle("Q1")
                        ' The first series is drawn before the second slide is checked. A missing
                        ' second slide therefore leaves Q1 on screen while the comparison view
                        ' stays off.
                        Me.SlideShowViewerControlObj.PollingResult.Series.SetDataPointValues(dps)

                        If poll2Slide Is Nothing Then
                            Throw New Exception("Unable to find second slide to compare.")
                        End If

                        responses = _MyLocalPollService.GetPollResponsesFromDataStore(CommonComponents.MyLocalCredential.SubscriptionKey, CommonComponents.MyLocalCredential.WebAppID, targetPollingSessionHeader.SessionKey, poll2Slide.PollOrdinal, PollModels.Slide.ResponseCollectionTypeEnumeration.Current, False)

                        Dim poll2AnswerCounts As New BindingList(Of Integer)
                        For Each sAnswer As Answer In poll2Slide.Question.Answers
                            poll2AnswerCounts.Add(0)
                        Next

                        For Each r As Response In responses
                            If r.SelectedAnswerOrdinal <= poll2AnswerCounts.Count Then
                                poll2AnswerCounts(r.SelectedAnswerOrdinal - 1) += 1
                            End If
                        Next

                        dps = New List(Of DataPoint)
                        For Each ac As Integer In poll2AnswerCounts
                            'get label A-J from answerCount
                            tempDataPoint = New DataPoint()
                            tempDataPoint.Number = ac
                            tempDataPoint.Category = Me.LabelFromOrdinal(dps.Count + 1)

                            dps.Add(tempDataPoint)
                        Next

                        Me.SlideShowViewerControlObj.PollingResult.ComparisonSeries.SetTitle("Q2")
                        ' The second slide's counts go to the separate comparison series, with
                        ' their own labels.
                        Me.SlideShowViewerControlObj.PollingResult.ComparisonSeries.SetDataPointValues(dps)

                    End If
            End Select

            ' Reached by online calls, by offline calls that find no active slide, and by the full
            ' offline path.
            Me.SlideShowViewerControlObj.PollingResult.Chart.IsComparisonSeriesShown = True
            Me.SlideShowViewerControlObj.PollingResult.Chart.IsLegendShown = True

        Catch ex As Exception
            Me.HandleException(ex, "UpdateComparisonResponseCount()")
        End Try

    End Sub

    ''' <summary>
    ''' Maps ordinals 1 to 10 to a letter followed by the number, such as C3; any other value
    ''' returns an empty string.
    ''' </summary>
    Private Function LabelFromOrdinal(ByVal targetOrdinal As Integer) As String
        Dim labelText As String = ""
        Try

            Select Case targetOrdinal
                Case 1
                    labelText = "A1"
                Case 2
                    labelText = "B2"
                Case 3
                    labelText = "C3"
                Case 4
                    labelText = "D4"
                Case 5
                    labelText = "E5"
                Case 6
                    labelText = "F6"
                Case 7
                    labelText = "G7"
                Case 8
                    labelText = "H8"
                Case 9
                    labelText = "I9"
                Case 10
                    labelText = "J10"
            End Select

        Catch ex As Exception
            Me.HandleException(ex, "LabelFromOrdinal()")
        End Try
        Return labelText
    End Function

    Private Function UpdateHardwarePollingState(ByVal targetPollingSessionHeader As SessionHeader) As Boolean
        Dim WasStateChanged As Boolean = False
        Try
            ' Nothing happens unless the state differs from the last one recorded, so repeated
            ' calls with the same state return False.
            If targetPollingSessionHeader.PollingState <> Me._PreviousPollingState Then
                WasStateChanged = True
                'data changed
                If _AudienceDeviceType = AudienceDeviceTypeEnumeration.BothKeypadsAndWebpads Or
                        _AudienceDeviceType = AudienceDeviceTypeEnumeration.KeypadsOnly Then
                    ' Hardware is driven only for the keypad device types; other device types
                    ' still record and report the change.
                    Select Case targetPollingSessionHeader.PollingState
                        Case Session.PollingStateEnumeration.Open
                            ' Opening passes the slide's answer count to the hardware.
                            OpenHardwarePolling(targetPollingSessionHeader.ActivePollSlideAnswerCount)
                        Case Session.PollingStateEnumeration.Closed
                            ' Closed and Locked close the hardware only when the previous state
                            ' was Open, so a change from Locked to Closed sends nothing.
                            If Me._PreviousPollingState = Session.PollingStateEnumeration.Open Then
                                CloseHardwarePolling()
                            End If
                        Case Session.PollingStateEnumeration.Locked
                            If Me._PreviousPollingState = Session.PollingStateEnumeration.Open Then
                                CloseHardwarePolling()
                            End If
                        Case Else
                    End Select
                End If
                ' Recorded for every change, keypad or not. If opening or closing throws, this
                ' line is skipped, so the next call sees the change again and retries; this call
                ' still returns True.
                Me._PreviousPollingState = targetPollingSessionHeader.PollingState
            End If
        Catch ex As Exception
            Me.HandleException(ex, "UpdateHardwarePollingState()")
        End Try
        Return WasStateChanged
    End Function

    Private Sub UpdateAnswerHighlighting(ByVal targetPollingSessionHeader As SessionHeader)
        Try
            ' Highlights are computed only once polling is Closed.
            If targetPollingSessionHeader.PollingState = Session.PollingStateEnumeration.Closed Then
                Dim strCorrectAnswerLetter As String = String.Empty
                ' HighlightAnswerOrdinals is comma-separated text, such as 2,4.
                Dim sCorrectAnswerOrdinals() As String = targetPollingSessionHeader.AudienceView.HighlightAnswerOrdinals.Split(",")
                Dim lstColor As New List(Of System.Windows.Media.Color)

                ' Each of the ten answer slots gets Gold if listed and Blue otherwise. Listed
                ' slots also add a number-letter pair to the title text.
                For i As Integer = 1 To 10
                    If sCorrectAnswerOrdinals.Contains(i) = True Then
                        lstColor.Add(Colors.Gold)
                        Dim strAlpha As String = String.Empty
                        Select Case i
                            Case 1
                                strAlpha = "A"
                            Case 2
                                strAlpha = "B"
                            Case 3
                                strAlpha = "C"
                            Case 4
                                strAlpha = "D"
                            Case 5
                                strAlpha = "E"
                            Case 6
                                strAlpha = "F"
                            Case 7
                                strAlpha = "G"
                            Case 8
                                strAlpha = "H"
                            Case 9
                                strAlpha = "I"
                            Case 10
                                strAlpha = "J"
                        End Select

                        ' The number comes before the letter, so a listed answer 2 adds two spaces
                        ' and then 2B.
                        strCorrectAnswerLetter += "  " & i & strAlpha
                    Else
                        lstColor.Add(Colors.Blue)
                    End If
                Next
                ' The title is switched on in both cases; with nothing highlighted, it is blanked
                ' rather than hidden.
                If Not strCorrectAnswerLetter = "" Then
                    Me.SlideShowViewerControlObj.PollingResult.Chart.IsTitleShown = True
                    Me.SlideShowViewerControlObj.PollingResult.Chart.Title = "Correct Answer(s): " & strCorrectAnswerLetter
                Else
                    Me.SlideShowViewerControlObj.PollingResult.Chart.IsTitleShown = True
                    Me.SlideShowViewerControlObj.PollingResult.Chart.Title = ""
                End If

            End If
        Catch ex As Exception
            Me.HandleException(ex, "UpdateAnswerHighlighting()")
        End Try
    End Sub


    Private Function GetChartTypeEnum(ByVal chartType As String) As SlideShowViewerControl.Enums.ChartTypeEnumeration
        Dim ChartTypeEnum As SlideShowViewerControl.Enums.ChartTypeEnumeration
        Try
            ' Matching ignores case, so Pie and PIE both give Pie; unrecognised text gives Unset.
            Select Case chartType.ToLower()
                Case "bar"
                    ChartTypeEnum = SlideShowViewerControl.Enums.ChartTypeEnumeration.Bar
                Case "pie"
                    ChartTypeEnum = SlideShowViewerControl.Enums.ChartTypeEnumeration.Pie
                Case "column"
                    ChartTypeEnum = SlideShowViewerControl.Enums.ChartTypeEnumeration.Column
                Case Else
                    ChartTypeEnum = SlideShowViewerControl.Enums.ChartTypeEnumeration.Unset
            End Select

        Catch ex As Exception
            ' A failure here, such as a Nothing argument, is only logged, not passed to
            ' HandleException, and the result falls back to Bar.
            _Loger.LogException(System.Reflection.MethodBase.GetCurrentMethod().Name, ex)
            ChartTypeEnum = SlideShowViewerControl.Enums.ChartTypeEnumeration.Bar
        End Try
        Return ChartTypeEnum
    End Function

End Class
End Namespace
