' Applies web-originated votes and vote removals to the active poll slide's response store, then
' persists a snapshot and updates the voting grid. Two entry styles exist:
' ApplyOnlineResponseBatch processes many operations under one hold of onlineVoteLock, persists
' once and queues grid updates, while OnlineResponseReceived, OnlineResponseRemoved and
' OnlineResponsesRemoved handle one event each. In every path the responses snapshot is taken
' inside the lock and written by UpdateResponsesLocally after it is released. The rest of the
' class part toggles the demo-mode indicator, reads and applies sidebar settings, and imports
' participants from a CSV file, handing the parsed list to the UI thread.
Imports System.ComponentModel
Imports System.IO
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Threading
Imports CSVLibrary
Imports ElectionAppControlLibrary.ElectionAppEnums

Imports LoggingLibrary
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports PollDataStore
Imports PollModels
Imports PollServiceLibrary


Partial Public Class ElectionAppUserControl
    Inherits System.Windows.Controls.UserControl
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Operations are applied in list order, so an add followed by a remove for the same key ends
    ''' with no response. Speaker-queue events and grid updates are collected during the loop and
    ''' only released after the lock is dropped and the snapshot is persisted.
    ''' </summary>
    Public Sub ApplyOnlineResponseBatch(operations As IList(Of OnlineResponseOperation))

        Try

            ' An empty or missing batch exits before any map building or locking.
            If operations Is Nothing OrElse operations.Count = 0 Then
                Return
            End If

            ' Batches arriving while polling is off are dropped whole. The single-event methods
            ' below do not make this check.
            If IsPolling = False Then
                Return
            End If

            ' The participant map is built once per batch, outside the lock, and shared by every
            ' operation in it.
            Dim participantsMap = BuildOnlineParticipantMap()
            Dim acceptedOperations As New List(Of Response)
            Dim uiUpdates As New List(Of OnlineVoteUiUpdate)
            Dim requiresVoteSummaryRefresh As Boolean = False
            Dim appliedAnyOperation As Boolean = False
            Dim responsesSnapshot As List(Of Response) = Nothing

            SyncLock onlineVoteLock
                For Each operation In operations
                    ' Each operation has its own handler, so one failing operation is logged and
                    ' the rest of the batch still applies.
                    Try
                        Select Case operation.OperationType

                            Case OnlineResponseOperationType.AddResponse
                                If ApplyOnlineResponseAdd(operation, participantsMap, acceptedOperations, uiUpdates) Then
                                    appliedAnyOperation = True
                                End If

                            Case OnlineResponseOperationType.RemoveResponse
                                If ApplyOnlineResponseRemove(operation, participantsMap, acceptedOperations, uiUpdates, False) Then
                                    appliedAnyOperation = True
                                    ' Only removals set this flag; adds rely on their grid updates
                                    ' alone.
                                    requiresVoteSummaryRefresh = True
                                End If

                            Case OnlineResponseOperationType.RemoveAllResponses
                                If ApplyOnlineResponseRemove(operation, participantsMap, acceptedOperations, uiUpdates, True) Then
                                    appliedAnyOperation = True
                                    requiresVoteSummaryRefresh = True
                                End If

                        End Select
                    Catch ex As System.Exception
                        HandleException(ex, "ApplyOnlineResponseBatch.Operation", False)
                    End Try
                Next

                If appliedAnyOperation Then
                    ' Taking the snapshot inside the lock keeps the persisted list consistent with
                    ' the state left by the whole batch.
                    responsesSnapshot = GetResponsesSnapshotForLocalPersistence()
                End If

            End SyncLock

            ' Persistence runs once per batch, outside the lock, and only when at least one
            ' operation was accepted; the duration and batch size are logged.
            If appliedAnyOperation AndAlso responsesSnapshot IsNot Nothing Then
                Dim stopWatch As Stopwatch = Stopwatch.StartNew

                UpdateResponsesLocally(responsesSnapshot)

                stopWatch.Stop()
                _LogerTest.LogInformation("ApplyOnlineResponseBatch", $"PersistQueueDurationMs: {stopWatch.ElapsedMilliseconds}, Operations: {operations.Count}")
            End If

            ' Events for both adds and removals are raised only after persistence, each guarded so
            ' a failing handler does not stop the others.
            For Each response In acceptedOperations
                Try
                    RaiseEvent OnlineVoteForSpeakerQueue(response)
                Catch ex As System.Exception
                    HandleException(ex, "ApplyOnlineResponseBatch.SpeakerQueue", False)
                End Try
            Next

            For Each update In uiUpdates
                QueueOnlineVoteUiUpdate(update)
            Next

            ' When removals were applied but produced no grid update (participant not found or an
            ' answers-type grid), the vote summary refresh is scheduled here directly.
            If requiresVoteSummaryRefresh AndAlso uiUpdates.Count = 0 Then
                ScheduleVoteSummaryRefresh(False)
            End If

        Catch ex As System.Exception
            HandleException(ex, "ApplyOnlineResponseBatch", False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True once the vote is handed to a data manager, and False when it is rejected or no
    ''' manager exists. Output goes into the two caller-owned lists, not the UI.
    ''' </summary>
    Private Function ApplyOnlineResponseAdd(operation As OnlineResponseOperation,
                                             participantsMap As Dictionary(Of System.String, GridParticipant),
                                             speakerQueueResponses As List(Of Response),
                                             uiUpdates As List(Of OnlineVoteUiUpdate)) As Boolean

        Dim electionQuestion As ElectionQuestion = QuestionViewModel.currentQuestion
        If String.IsNullOrWhiteSpace(operation.ParticipantKey) OrElse MyParticipants Is Nothing OrElse electionQuestion Is Nothing Then
            Return False
        End If

        ' The offline check only runs when connected and offline responses exist; a web vote older
        ' than the latest offline vote for the same key is rejected.
        If IsInternetConnceted AndAlso LastOfflineResponses IsNot Nothing AndAlso LastOfflineResponses.Count > 0 AndAlso
           IsLatestWebResponse(LastOfflineResponses, New OfflineResponseData With {.KeypadSerialNumber = operation.ParticipantKey, .SelectedAnswerOrdinal = operation.AnswerOrdinal, .TimeStamp = operation.TimeStamp}) = False Then
            Return False
        End If

        ' Keys in either blocked list are rejected before anything is stored.
        If (BlockedParticipants IsNot Nothing AndAlso BlockedParticipants.Contains(operation.ParticipantKey)) OrElse
           (BlockedGroupParticipants IsNot Nothing AndAlso BlockedGroupParticipants.Contains(operation.ParticipantKey)) Then
            Return False
        End If

        Dim participantForStatus As GridParticipant = Nothing
        If participantsMap IsNot Nothing Then
            ' The key is tried as both participant key and keypad ID, since either may be the
            ' map's key.
            TryFindParticipantForResponse(New Response With {.ParticipantKey = operation.ParticipantKey, .KeypadID = operation.ParticipantKey}, participantsMap, participantForStatus)
        End If

        ' When a participant is found with a positive KeypadID, that number becomes the stored
        ' keypad ID. For example, key "00042" matched to KeypadID 42 is stored as "42". Otherwise
        ' the raw key is kept.
        Dim canonicalKeypadID As String = If(participantForStatus IsNot Nothing AndAlso participantForStatus.KeypadID > 0, participantForStatus.KeypadID.ToString(), operation.ParticipantKey)
        Dim voteMadeResponse As New Response With {
            .SelectedAnswerOrdinal = operation.AnswerOrdinal,
            .ParticipantKey = operation.ParticipantKey,
            .KeypadID = canonicalKeypadID,
            .RecordedDateTime = Now
        }

        Dim voteRule = electionQuestion.VotingRule
        ' Overwriting is allowed only when the question has a rule and that rule enables it.
        Dim canOverwrite As Boolean = (voteRule IsNot Nothing AndAlso voteRule.VoteOverwrite)

        ' Multi-vote settings decide which data manager owns the response; a missing manager
        ' rejects the vote.
        If CurrentMultiVoteSettings IsNot Nothing AndAlso CurrentMultiVoteSettings.IsEnabled Then
            If MyMultiVoteDataManager Is Nothing Then
                Return False
            End If

            MyMultiVoteDataManager.AddResponse(_ActivePollSlideOrdinal, voteMadeResponse, canOverwrite, True, operation.LogSuffix)
        Else
            If MySingleVoteDataManager Is Nothing Then
                Return False
            End If

            MySingleVoteDataManager.AddResponse(_ActivePollSlideOrdinal, voteMadeResponse, canOverwrite, operation.LogSuffix)
        End If

        ' The vote is queued for the speaker queue even when no grid participant matches the key.
        speakerQueueResponses.Add(voteMadeResponse)

        ' Grid updates are produced only for participants found in the map; the vote itself is
        ' already stored.
        If participantForStatus IsNot Nothing Then

            uiUpdates.Add(New OnlineVoteUiUpdate With {
                              .TargetParticipant = participantForStatus,
                              .GroupParticipant = FindOnlineGroupParticipant(operation.ParticipantKey, canonicalKeypadID),
                              .SelectedAnswerOrdinal = voteMadeResponse.SelectedAnswerOrdinal,
                              .IsAnswerGrid = Me.IsAnswerGridType(),
                              .UpdateGroupParticipant = (Me.CurrentGridType = VotingGridTypeEnum.ParticipantGroupsGrid)
                          })
        End If

        Return True
    End Function

    ''' <summary>
    ''' Past the guards this always returns True, so every removal that reaches a manager makes the
    ''' batch schedule a vote summary refresh.
    ''' </summary>
    Private Function ApplyOnlineResponseRemove(operation As OnlineResponseOperation,
                                                participantsMap As Dictionary(Of System.String, GridParticipant),
                                                speakerQueueResponses As List(Of Response),
                                                uiUpdates As List(Of OnlineVoteUiUpdate),
                                                removeAll As Boolean) As Boolean

        If String.IsNullOrWhiteSpace(operation.ParticipantKey) OrElse MyParticipants Is Nothing Then
            Return False
        End If

        ' Every removal path sends this fixed ordinal -11 to the speaker queue in place of an
        ' answer.
        Dim voteMadeResponse As New Response With {
            .SelectedAnswerOrdinal = -11,
            .ParticipantKey = operation.ParticipantKey,
            .KeypadID = operation.ParticipantKey,
            .RecordedDateTime = Now
        }

        Dim responseRemoved As Boolean = False

        If CurrentMultiVoteSettings IsNot Nothing AndAlso CurrentMultiVoteSettings.IsEnabled Then
            If MyMultiVoteDataManager Is Nothing Then
                Return False
            End If

            If removeAll Then
                MyMultiVoteDataManager.RemoveResponses(_ActivePollSlideOrdinal, operation.ParticipantKey)
            Else
                MyMultiVoteDataManager.RemoveResponse(_ActivePollSlideOrdinal, operation.ParticipantKey, operation.AnswerOrdinal)
            End If

            ' In multi-vote mode, removing one answer of several leaves other answers in place.
            ' The grid status is then cleared only when no response remains for that key on the
            ' slide.
            responseRemoved = Not MyMultiVoteDataManager.ResponseExists(_ActivePollSlideOrdinal, operation.ParticipantKey)
        Else
            If MySingleVoteDataManager Is Nothing Then
                Return False
            End If

            MySingleVoteDataManager.RemoveResponse(_ActivePollSlideOrdinal, operation.ParticipantKey)
            ' The single-vote manager holds one response per key, so removal always counts as
            ' complete.
            responseRemoved = True
        End If

        speakerQueueResponses.Add(voteMadeResponse)

        ' Answer-type grids get no per-participant status update on removal.
        If responseRemoved AndAlso CurrentGridType <> VotingGridTypeEnum.AnswersGrid AndAlso
           CurrentGridType <> VotingGridTypeEnum.ParticipantAnswersGrid Then

            Dim participant As GridParticipant = Nothing
            If participantsMap IsNot Nothing Then
                TryFindParticipantForResponse(New Response With {.ParticipantKey = operation.ParticipantKey, .KeypadID = operation.ParticipantKey}, participantsMap, participant)
            End If

            If participant IsNot Nothing Then
                ' The removal update resets the ordinal to 0. The group lookup passes an empty
                ' keypad ID, so it matches on participant key only.
                uiUpdates.Add(New OnlineVoteUiUpdate With {
                                  .TargetParticipant = participant,
                                  .GroupParticipant = FindOnlineGroupParticipant(operation.ParticipantKey, String.Empty),
                                  .SelectedAnswerOrdinal = 0,
                                  .IsAnswerGrid = False,
                                  .UpdateGroupParticipant = (Me.CurrentGridType = VotingGridTypeEnum.ParticipantGroupsGrid),
                                  .IsRemoval = True
                              })

            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Rebuilt from MyParticipants on every call, so callers that look up repeatedly should reuse
    ''' one map, as the batch path does.
    ''' </summary>
    Private Function BuildOnlineParticipantMap() As Dictionary(Of System.String, GridParticipant)
        Return BuildParticipantVoteProjectionMap(MyParticipants)
    End Function

    ''' <summary>
    ''' Returns a group only on the participant groups grid. A new group map is built on each call.
    ''' </summary>
    Private Function FindOnlineGroupParticipant(participantKey As System.String, keypadID As System.String) As GridParticipant

        If CurrentGridType <> VotingGridTypeEnum.ParticipantGroupsGrid OrElse ParticipantGroupsDic Is Nothing Then
            Return Nothing
        End If

        Dim groupParticipantsMap = BuildGroupParticipantVoteProjectionMap()
        Dim groupParticipant As GridParticipant = Nothing
        If TryFindParticipantForResponse(New Response With {.ParticipantKey = participantKey, .KeypadID = keypadID}, groupParticipantsMap, groupParticipant) Then
            Return groupParticipant
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Worked case: with offline responses for the same key at T and T+5s, a web response at T+3s
    ''' loses to T+5s and returns False. At T+5s or later it returns True. With no offline response
    ''' for that key, it is compared with DateTime.MinValue and always passes.
    ''' </summary>
    Public Function IsLatestWebResponse(offlineResponses As List(Of OfflineResponseData), webResponse As OfflineResponseData) As Boolean
        ' Find all offline responses for the same keypad serial number
        Dim matchingResponses = offlineResponses.Where(Function(r) r.KeypadSerialNumber = webResponse.KeypadSerialNumber)

        ' Get the latest timestamped offline response for this keypad
        Dim latestOfflineResponse = matchingResponses.OrderByDescending(Function(r) r.TimeStamp).FirstOrDefault()

        ' If the web response is newer or the same as the latest offline response, return true
        If webResponse.TimeStamp >= If(latestOfflineResponse?.TimeStamp, DateTime.MinValue) Then
            Return True
        Else
            Return False  ' Offline response is newer, so ignore this web response
        End If
    End Function

    ''' <summary>
    ''' Unlike the batch path, this skips the polling check, persists on every call and applies the
    ''' grid update through the same queue. The speaker-queue event fires before the vote is stored.
    ''' </summary>
    Sub OnlineResponseReceived(participantKey As System.String, answerOrdinal As System.Int32, Optional timeStamp As DateTime = Nothing, Optional LogSuffix As String = "")
        Try

            Dim electionQuestion As ElectionQuestion = QuestionViewModel.currentQuestion
            If String.IsNullOrWhiteSpace(participantKey) OrElse MyParticipants Is Nothing OrElse electionQuestion Is Nothing Then
                Return
            End If

            ' When timeStamp is omitted it is DateTime.MinValue, so any offline response for the
            ' same key with a later time rejects this vote.
            If IsInternetConnceted AndAlso LastOfflineResponses IsNot Nothing AndAlso LastOfflineResponses.Count > 0 AndAlso
           IsLatestWebResponse(LastOfflineResponses, New OfflineResponseData With {.KeypadSerialNumber = participantKey, .SelectedAnswerOrdinal = answerOrdinal, .TimeStamp = timeStamp}) = False Then
                Return
            End If

            If (BlockedParticipants IsNot Nothing AndAlso BlockedParticipants.Contains(participantKey)) OrElse
               (BlockedGroupParticipants IsNot Nothing AndAlso BlockedGroupParticipants.Contains(participantKey)) Then
                Return

            End If

            Dim participantsMap = BuildOnlineParticipantMap()
            Dim participantForStatus As GridParticipant = Nothing
            TryFindParticipantForResponse(New Response With {.ParticipantKey = participantKey, .KeypadID = participantKey}, participantsMap, participantForStatus)

            Dim resolvedKeypadID As System.String = If(participantForStatus IsNot Nothing AndAlso participantForStatus.KeypadID > 0,
                                                       participantForStatus.KeypadID.ToString(),
                                                       participantKey)
            Dim voteMadeResponse As New Response With {
                        .SelectedAnswerOrdinal = answerOrdinal,
                        .ParticipantKey = participantKey,
                        .KeypadID = resolvedKeypadID,
                        .RecordedDateTime = Now
                          }
            ' Raised before the data manager checks, so a vote later dropped for a missing manager
            ' has still reached the speaker queue.
            RaiseEvent OnlineVoteForSpeakerQueue(voteMadeResponse)

            Dim responsesList As List(Of Response) = Nothing

            SyncLock onlineVoteLock
                Dim voteRule = electionQuestion.VotingRule
                Dim canOverwrite As Boolean = (voteRule IsNot Nothing AndAlso voteRule.VoteOverwrite)

                If CurrentMultiVoteSettings IsNot Nothing AndAlso CurrentMultiVoteSettings.IsEnabled Then
                    If MyMultiVoteDataManager Is Nothing Then
                        ' Returning from inside SyncLock still releases the lock; nothing is
                        ' persisted in this case.
                        Return
                    End If

                    MyMultiVoteDataManager.AddResponse(_ActivePollSlideOrdinal, voteMadeResponse, canOverwrite, True, LogSuffix)
                Else
                    If MySingleVoteDataManager Is Nothing Then
                        Return
                    End If

                    MySingleVoteDataManager.AddResponse(_ActivePollSlideOrdinal, voteMadeResponse, canOverwrite, LogSuffix)
                End If

                responsesList = GetResponsesSnapshotForLocalPersistence()

            End SyncLock

            ' Written outside the lock so file work does not block other vote threads.
            UpdateResponsesLocally(responsesList)

            ' A key not in the grid is still stored and persisted; only the visual update is
            ' skipped.
            If participantForStatus Is Nothing Then
                Return
            End If

            Dim groupParticipant As GridParticipant = Nothing
            If CurrentGridType = VotingGridTypeEnum.ParticipantGroupsGrid AndAlso ParticipantGroupsDic IsNot Nothing Then
                groupParticipant = FindOnlineGroupParticipant(participantKey, resolvedKeypadID)
            End If

            QueueOnlineVoteUiUpdate(New OnlineVoteUiUpdate With {
                                        .TargetParticipant = participantForStatus,
                                        .GroupParticipant = groupParticipant,
                                        .SelectedAnswerOrdinal = voteMadeResponse.SelectedAnswerOrdinal,
                                        .IsAnswerGrid = Me.IsAnswerGridType(),
                                        .UpdateGroupParticipant = (Me.CurrentGridType = VotingGridTypeEnum.ParticipantGroupsGrid)
                                    })

        Catch ex As System.Exception
            HandleException(ex, "OnlineResponseReceived", False)
        End Try

    End Sub

    ''' <summary>
    ''' Removes one answer for a participant. Grid state is changed directly through
    ''' MarkOnlineResponseRemoved rather than the update queue used by the batch path.
    ''' </summary>
    Sub OnlineResponseRemoved(participantKey As System.String, ans As Integer)
        Try

            If String.IsNullOrWhiteSpace(participantKey) OrElse MyParticipants Is Nothing Then
                Return
            End If
            ' record a log
            LogInformation("ResponseRemoved()", " Answer Ordinal : " + ans.ToString + vbTab + ", Participant Key : " + participantKey)

            Dim voteMadeResponse As New Response With {
                        .SelectedAnswerOrdinal = -11,
                        .ParticipantKey = participantKey,
                        .KeypadID = participantKey,
                        .RecordedDateTime = Now
                       }
            ' The removal marker reaches the speaker queue before the store changes, even if a
            ' missing manager later stops the removal.
            RaiseEvent OnlineVoteForSpeakerQueue(voteMadeResponse)

            Dim responsesList As List(Of Response) = Nothing

            If CurrentMultiVoteSettings IsNot Nothing AndAlso CurrentMultiVoteSettings.IsEnabled Then
                If MyMultiVoteDataManager Is Nothing Then
                    Return
                End If

                SyncLock onlineVoteLock
                    MyMultiVoteDataManager.RemoveResponse(_ActivePollSlideOrdinal, participantKey, ans)

                    ' The grid status is reset only when this was the participant's last response
                    ' on the slide.
                    If Not MyMultiVoteDataManager.ResponseExists(_ActivePollSlideOrdinal, participantKey) Then
                        MarkOnlineResponseRemoved(participantKey)
                    End If

                    responsesList = GetResponsesSnapshotForLocalPersistence()
                End SyncLock
            Else
                If MySingleVoteDataManager Is Nothing Then
                    Return
                End If

                SyncLock onlineVoteLock
                    MySingleVoteDataManager.RemoveResponse(_ActivePollSlideOrdinal, participantKey)
                    responsesList = GetResponsesSnapshotForLocalPersistence()
                End SyncLock

                ' Single-vote removal always clears the participant, so marking happens
                ' unconditionally, outside the lock.
                MarkOnlineResponseRemoved(participantKey)
            End If

            UpdateResponsesLocally(responsesList)
            ' Runs after persistence so regrouping and summary see the updated store.
            RefreshAfterOnlineResponseRemoved()
        Catch ex As System.Exception
            HandleException(ex, "OnlineResponseRemoved", False)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as OnlineResponseRemoved, but all of the participant's responses on the active
    ''' slide are removed at once.
    ''' </summary>
    Sub OnlineResponsesRemoved(participantKey As System.String)
        Try

            If String.IsNullOrWhiteSpace(participantKey) OrElse MyParticipants Is Nothing Then
                Return
            End If
            ' record a log
            LogInformation("ResponseRemoved()", " Participant Key : " + participantKey)

            Dim voteMadeResponse As New Response With {
                        .SelectedAnswerOrdinal = -11,
                        .ParticipantKey = participantKey,
                        .KeypadID = participantKey,
                        .RecordedDateTime = Now
                       }
            RaiseEvent OnlineVoteForSpeakerQueue(voteMadeResponse)

            Dim responsesList As List(Of Response) = Nothing

            If CurrentMultiVoteSettings IsNot Nothing AndAlso CurrentMultiVoteSettings.IsEnabled Then
                If MyMultiVoteDataManager Is Nothing Then
                    Return
                End If

                SyncLock onlineVoteLock
                    MyMultiVoteDataManager.RemoveResponses(_ActivePollSlideOrdinal, participantKey)

                    If Not MyMultiVoteDataManager.ResponseExists(_ActivePollSlideOrdinal, participantKey) Then
                        MarkOnlineResponseRemoved(participantKey)
                    End If

                    responsesList = GetResponsesSnapshotForLocalPersistence()
                End SyncLock
            Else
                If MySingleVoteDataManager Is Nothing Then
                    Return
                End If

                SyncLock onlineVoteLock
                    MySingleVoteDataManager.RemoveResponse(_ActivePollSlideOrdinal, participantKey)
                    responsesList = GetResponsesSnapshotForLocalPersistence()
                End SyncLock

                MarkOnlineResponseRemoved(participantKey)
            End If

            UpdateResponsesLocally(responsesList)
            RefreshAfterOnlineResponseRemoved()

        Catch ex As System.Exception
            HandleException(ex, "OnlineResponseRemoved", False)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the matching grid participant, and on the groups grid its group entry, to NoResponse
    ''' with ordinal 0. Nothing happens on answer-type grids or for unknown keys.
    ''' </summary>
    Private Sub MarkOnlineResponseRemoved(participantKey As System.String)

        If CurrentGridType <> VotingGridTypeEnum.AnswersGrid AndAlso
           CurrentGridType <> VotingGridTypeEnum.ParticipantAnswersGrid Then

            Dim participantForStatus As GridParticipant = Nothing
            TryFindParticipantForResponse(New Response With {.ParticipantKey = participantKey, .KeypadID = participantKey}, BuildOnlineParticipantMap(), participantForStatus)
            If participantForStatus IsNot Nothing Then
                participantForStatus.ResponseState = GridParticipant.ResponseStateEnumeration.NoResponse
                participantForStatus.SelectedAnswerOrdinal = 0
            End If

            If CurrentGridType = VotingGridTypeEnum.ParticipantGroupsGrid AndAlso ParticipantGroupsDic IsNot Nothing Then
                ' The key is passed as both participant key and keypad ID for the group lookup.
                Dim groupParticipant As GridParticipant = FindOnlineGroupParticipant(participantKey, participantKey)
                If groupParticipant IsNot Nothing Then
                    groupParticipant.ResponseState = GridParticipant.ResponseStateEnumeration.NoResponse
                    groupParticipant.SelectedAnswerOrdinal = 0
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Regrouping runs only when answer grouping is on and the grid is not answer-type. The vote
    ''' summary refresh is always scheduled.
    ''' </summary>
    Private Sub RefreshAfterOnlineResponseRemoved()

        If GroupAnswers AndAlso
           CurrentGridType <> VotingGridTypeEnum.AnswersGrid AndAlso
           CurrentGridType <> VotingGridTypeEnum.ParticipantAnswersGrid Then

            CheckAnswersGrouping(False)

        End If

        ScheduleVoteSummaryRefresh(False)

    End Sub

#Region "Demo Mode "
    ''' <summary>
    ''' While demo mode is on, each call flips the indicator between visible and collapsed. With
    ''' demo mode off it is always collapsed.
    ''' </summary>
    Private Sub ToggleDemoMode()
        Try
            If MyHardwarePollingManager.DemoMode Then
                If DemoModeIndicatorElement.Visibility = Visibility.Visible Then
                    DemoModeIndicatorElement.Visibility = Visibility.Collapsed
                Else
                    DemoModeIndicatorElement.Visibility = Visibility.Visible
                End If
            Else
                DemoModeIndicatorElement.Visibility = Visibility.Collapsed
            End If
        Catch ex As System.Exception
            HandleException(ex, "ToggleDemoMode()", False)
        End Try


    End Sub

#End Region
    ''' <summary>
    ''' Copies the current display properties into a new settings object. If a property read throws,
    ''' the partly filled object is still returned.
    ''' </summary>
    Public Function GetVotingGridSidebarSettings() As VotingGridSideBarSettings

        Dim settings As New VotingGridSideBarSettings
        Try
            settings.ShowColorBlind = Me.ShowColorBlind
            settings.ShowAvatar = Me.ShowAvatar
            settings.ShowKeypadID = Me.ShowKeypadID
            settings.ShowNames = Me.ShowNames
            settings.ShowTotal = Me.ShowTotal
            settings.ShowSubTotal = Me.ShowSubtotal
            settings.TopicText = Me.TopicTextSelectedIndex
            settings.ShowVotes = Me.ShowParticipantResponse
            settings.ShowStatusBar = Me.ShowStatusBar
            settings.TruncateText = Me.TruncateName
            settings.ShowIndicator = Me.ShowIndicator
            settings.ListDirection = Me.ListDirectionSelectedIndex
            settings.IsCompactLayout = Me.IsCompactLayout
            settings.DontShowSidebarOnStart = Me.DontShowSidebarOnStart
            settings.DelayResults = Me.DelayedResults
            settings.ResultsDisplay = Me.ResultsDisplaySelectedIndex
            settings.Force100Percent = Me.Force100Percent
            settings.ShowHeader = Me.ShowHeader
            settings.ShowChart = Me.ShowChart
            settings.FontColor = Me.FontColor
            settings.BackColor = Me.BackColor
            settings.IndicatorColor = Me.IndicatorColor
            settings.DelaySubtotal = Me.DelaySubtotal
            settings.NoOfDecimalPlaces = Me.NoOfDecimalPlaces
            settings.GroupAnswers = Me.GroupAnswers
            settings.HighlightWinner = Me.HighlightWinner
            settings.SortParticipants = Me.SortParticipants
            settings.CategoryFontSize = Me.CategoryFontSize
        Catch ex As System.Exception
            HandleException(ex, "GetVotingGridSidebarSettings()", False)
        End Try

        Return settings
    End Function

    Public Sub ApplyVotingGridSidebarSettings(ByRef settings As VotingGridSideBarSettings)
        Try
            ' Compared before LocalSettings is replaced, so it reflects the current value against
            ' the incoming one.
            Dim requiresFullRefresh = (NoOfDecimalPlaces <> settings.NoOfDecimalPlaces)

            ' The layout is applied before the settings are stored and before listeners are
            ' notified.
            If settings.IsCompactLayout = True Then
                ApplyCompactLayoutSettings()
            Else
                ApplyComfortableLayoutSettings()
            End If

            Me.LocalSettings = settings

            ' Listeners receive the settings first, then the grid size from GetRows and GetCols.
            RaiseEvent UpdateGridSettingsEvent(settings)
            RaiseEvent UpdateGridSizeEvent(Me.GetRows, Me.GetCols)

            ' A full poll-state refresh runs only when the number of decimal places changed; other
            ' setting changes rely on the events above.
            If requiresFullRefresh Then
                RefreshPollState()
            End If

        Catch ex As System.Exception
            HandleException(ex, "ApplyVotingGridSidebarSettings()", False)
        End Try

    End Sub

#Region "Import Participant Data"

    ''' <summary>
    ''' Cancelling the dialog throws, and that is handled like any other failure: it is logged and
    ''' the import view stays visible. The cursor is cleared on success and in the handler.
    ''' </summary>
    Private Sub ImportParticipants()
        Try

            Dim dialog As New OpenFileDialog()

            dialog.DefaultExt = ".csv"
            dialog.Filter = "Participant Import file (.csv)|*.csv"
            dialog.Title = "Specify file containing keypad information for this voting session."

            If dialog.ShowDialog().Value Then

                Mouse.OverrideCursor = Cursors.Wait

                ' LoadParticipantData returns the count of rows it accepted, which is stored here
                ' as the participant total.
                TotalNumberOfParticipants = LoadParticipantData(dialog.FileName)

                Mouse.OverrideCursor = Nothing

                ImportKeypadDisplayTextView.Visibility = Visibility.Collapsed
            Else
                Throw New Exception("Can not run application without first specifying keypad display text.")
            End If

        Catch ex As Exception
            HandleException(ex, "ImportParticipants()", False)
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 without touching the UI for an empty or missing path. Otherwise it returns the
    ''' number of rows that had at least three fields.
    ''' </summary>
    Private Function LoadParticipantData(TargetImportFileFullPath As System.String) As System.Int32

        Dim RecordCount As Integer = 0

        Dim participantsList As New List(Of GridParticipant)

        If String.IsNullOrWhiteSpace(TargetImportFileFullPath) OrElse Not System.IO.File.Exists(TargetImportFileFullPath) Then
            Return 0
        End If

        Dim fileInfo As New CSVFile
        Dim daFileDirectory As System.String = System.IO.Path.GetDirectoryName(TargetImportFileFullPath)
        Dim daFileName As System.String = System.IO.Path.GetFileName(TargetImportFileFullPath)
        fileInfo.Path = daFileDirectory
        fileInfo.FileName = daFileName

        ' The file is opened through CSVFile, split into directory and name as that class expects.
        Dim csvFileLines = fileInfo.LoadRecordsFromFile(True)

        For Each line In csvFileLines

            ' Rows are split on every comma with no quote handling. By position, the first three
            ' pieces are used as keypad serial, first name and last name, and extra pieces are
            ' ignored.
            Dim fields() = line.Split(","c)   ' The string was of the format:  "Keypad number", participantName, ParticipantNumber  (this order looking from the left)

            ' Rows with fewer than three pieces are skipped and not counted.
            If fields.Length >= 3 Then
                Dim participant As New GridParticipant
                ' For example, with LengthOfParticipantKey 6, "42" becomes "000042". Values
                ' already that long or longer are left unchanged, because PadLeft never truncates.
                participant.KeypadSerialNumber = fields(0).PadLeft(LengthOfParticipantKey, "0"c) ' (as a best practice we ensure that the keypad's are always the expected width, adding leading zeros if necessary to pad out the input to the right width).
                participant.FirstName = fields(1)
                participant.LastName = fields(2)

                participantsList.Add(participant)
                RecordCount += 1
            End If
        Next

        ' Invoke blocks until the UI thread has replaced the participant list and raised the load
        ' flag, so the count is returned only after the handoff.
        Application.Current.Dispatcher.Invoke(Sub()
                                                  Me.ParticipantsFromCsvFileList = participantsList
                                                  Me.NeedToLoadParticipants = True


                                              End Sub)

        Return RecordCount

    End Function

#End Region

  
End Class
