' Keeps multiple-answer poll responses in memory. They are keyed first by slide ordinal and then
' by participant key. Each slide's per-participant limit and repeat-selection setting are applied
' when a response arrives. A slide must be registered with AddSlide before AddResponse stores
' anything for it, and CommitResponses later drops participants who gave fewer answers than the
' slide requires. A single-slide count cache is shared by the read methods, and each method here
' that changes stored slides or responses clears its valid flag so the next cached read
' recomputes.
Imports System.ComponentModel
Imports LoggingLibrary
Imports PollModels
Namespace InMenoryDataManagement
Public Class MultiVoteDataManager
    ''' <summary>
    ''' Public field, so changes made to this store directly bypass the cache invalidation done by
    ''' this class's methods.
    ''' </summary>
    Public MultiVoteDataStoreObj As MultiVoteDataStore = New MultiVoteDataStore
    ''' <summary>
    ''' Used only by LogInformation, which runs each write on the thread pool.
    ''' </summary>
    Private _Loger As New LoggingLibrary.Logging("ElectionAppUserControl")

    ' ── Answer count cache (avoids expensive SelectMany/Count on every query) ──
    Private _answerCountCache(29) As Integer  ' 30 answer ordinals (1-30 → index 0-29)
    ''' <summary>
    ''' GetListOfAnswerResponsesCached reuses _answerCountCache only while this flag is True and the
    ''' requested slide equals _answerCountCachedOrdinal.
    ''' </summary>
    Private _answerCountCacheValid As Boolean = False
    ''' <summary>
    ''' -1 means no slide's counts have been cached yet.
    ''' </summary>
    Private _answerCountCachedOrdinal As Integer = -1

    ''' <summary>
    ''' Returns True only when a new slide entry was created. An existing ordinal keeps its settings
    ''' and responses, and the function falls through to False, as it also does when an exception is
    ''' swallowed.
    ''' </summary>
    Public Function AddSlide(ByVal Slideordinal As Integer, ByVal TotalNumberOfReponsesPerKeypad As Integer, ByVal AllowRepetSelection As Boolean, ByVal MaxResponseType As Slide.MaxResponseTypeEnumeration, ByVal vtOverwrite As Boolean) As Boolean
        Try
            If Not (MultiVoteDataStoreObj.MultiVoteResponses.ContainsKey(Slideordinal)) Then
                MultiVoteDataStoreObj.MultiVoteResponses.Add(Slideordinal, New MultiVoteSlide(TotalNumberOfReponsesPerKeypad, AllowRepetSelection, MaxResponseType, vtOverwrite))
                InvalidateAnswerCountCache()
                Return True
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Unknown ordinals are ignored. Removing a slide discards all of its responses.
    ''' </summary>
    Public Sub RemoveSlide(ByVal Slideordinal As Integer)
        Try
            If (MultiVoteDataStoreObj.MultiVoteResponses.ContainsKey(Slideordinal)) Then
                MultiVoteDataStoreObj.MultiVoteResponses.Remove(Slideordinal)
                InvalidateAnswerCountCache()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing for an unknown ordinal rather than throwing, which ClearResponses relies on.
    ''' </summary>
    Public Function GetSlide(ByVal Slideordinal As Integer) As MultiVoteSlide
        Dim Result As MultiVoteSlide = Nothing
        Try
            If (MultiVoteDataStoreObj.MultiVoteResponses.ContainsKey(Slideordinal)) Then
                Result = MultiVoteDataStoreObj.MultiVoteResponses(Slideordinal)
            End If
        Catch ex As Exception
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Shared across all instances and only ever set to True here on a successful add. Nothing in
    ''' this class resets it.
    ''' </summary>
    Public Shared ResponseAdded As Boolean = False

    ''' <summary>
    ''' Returns True when the response was stored, either appended or swapped in for the
    ''' participant's oldest response. Returns False when it was rejected, the slide is unknown or
    ''' an exception was swallowed. Example with NumberOfResponsesPerKeypad = 2 and repeats not
    ''' allowed: answers 3 then 5 are appended, giving [3, 5]. A later 7 finds the list full, so
    ''' when not online polling and IsOverwrite is set, 3 is removed and 7 appended, giving [5, 7].
    ''' A later 5 is rejected as a repeat.
    ''' </summary>
    Public Function AddResponse(ByVal SlideOrdinal As Integer, ByVal receivedResponse As Response, Optional ByVal IsOverwrite As Boolean = True, Optional ByVal IsOnlinePolling As Boolean = False, Optional ByVal LogSuffix As String = "") As Boolean
        Dim Result As Boolean
        Try
            Dim ParticipantKey As String = receivedResponse.ParticipantKey
            If (MultiVoteDataStoreObj.MultiVoteResponses.ContainsKey(SlideOrdinal)) Then
                Dim CurrentMultiVoteSlide As MultiVoteSlide = MultiVoteDataStoreObj.MultiVoteResponses(SlideOrdinal)
                Dim responses As Dictionary(Of String, List(Of Response)) = CurrentMultiVoteSlide.ResponseCollection
                If (responses.ContainsKey(ParticipantKey)) Then
                    ' -1 means no per-participant limit. A repeated answer is stored only when
                    ' repeat selection is allowed.
                    If (CurrentMultiVoteSlide.NumberOfResponsesPerKeypad = -1) Then 'Unlimited responses
                        If (CurrentMultiVoteSlide.AllowRepeatSelection OrElse Not (isRepeatSelection(receivedResponse, responses))) Then
                            CurrentMultiVoteSlide.ResponseCollection(ParticipantKey).Add(receivedResponse)
                            LogInformation("ResponseReceived()", " Answer Ordinal : " & receivedResponse.SelectedAnswerOrdinal & vbTab & ", Participant Key : " & receivedResponse.KeypadID & LogSuffix)
                            Result = True
                            ResponseAdded = Result
                        End If
                    ElseIf (CurrentMultiVoteSlide.NumberOfResponsesPerKeypad = 0) Then 'Only one response per keypad
                        If (Not isRepeatSelection(receivedResponse, responses)) Then
                            CurrentMultiVoteSlide.ResponseCollection(ParticipantKey).Add(receivedResponse)
                            LogInformation("ResponseReceived()", " Answer Ordinal : " & receivedResponse.SelectedAnswerOrdinal & vbTab & ", Participant Key : " & receivedResponse.KeypadID & LogSuffix)
                            Result = True
                            ResponseAdded = Result
                        End If
                    ElseIf (responses(ParticipantKey).Count < (CurrentMultiVoteSlide.NumberOfResponsesPerKeypad)) Then 'Only exact number of responses per keypad
                        If (CurrentMultiVoteSlide.AllowRepeatSelection OrElse Not (isRepeatSelection(receivedResponse, responses))) Then
                            If (IsOverwrite) Then
                                CurrentMultiVoteSlide.ResponseCollection(ParticipantKey).Add(receivedResponse)
                                LogInformation("ResponseReceived()", " Answer Ordinal : " & receivedResponse.SelectedAnswerOrdinal & vbTab & ", Participant Key : " & receivedResponse.KeypadID & LogSuffix)
                                Result = True
                                ResponseAdded = Result
                            Else
                                CurrentMultiVoteSlide.ResponseCollection(ParticipantKey).Add(receivedResponse)
                                LogInformation("ResponseReceived()", " Answer Ordinal : " & receivedResponse.SelectedAnswerOrdinal & vbTab & ", Participant Key : " & receivedResponse.KeypadID & LogSuffix)
                                Result = True
                                ResponseAdded = Result
                            End If
                        Else
                            If CurrentMultiVoteSlide.AllowRepeatSelection Then
                                CurrentMultiVoteSlide.ResponseCollection(ParticipantKey).Add(receivedResponse)
                                LogInformation("ResponseReceived()", " Answer Ordinal : " & receivedResponse.SelectedAnswerOrdinal & vbTab & ", Participant Key : " & receivedResponse.KeypadID & LogSuffix)
                                Result = True
                                ResponseAdded = Result
                            Else
                                'Else No additions or overwrite allowed for repeat selections
                            End If
                        End If
                    ElseIf (Not IsOnlinePolling AndAlso (CurrentMultiVoteSlide.AllowRepeatSelection OrElse Not (isRepeatSelection(receivedResponse, responses)))) Then 'This logic should match the logic in the other overwrite condition above
                        If (IsOverwrite) Then
                            'This condition is in use if not online polling (QA polling only)
                            Dim existingResponse As Response = CurrentMultiVoteSlide.ResponseCollection(ParticipantKey).First
                            ' Removal and receipt are logged only when the answer actually
                            ' changes. Re-sending the same answer, possible only when repeats are
                            ' allowed, swaps the entry without logging.
                            If (existingResponse.SelectedAnswerOrdinal <> receivedResponse.SelectedAnswerOrdinal) Then
                                LogInformation("ResponseRemoved()", " Answer Ordinal : -" & existingResponse.SelectedAnswerOrdinal & vbTab & ", Participant Key : " & existingResponse.KeypadID & LogSuffix)
                                LogInformation("ResponseReceived()", " Answer Ordinal : " & receivedResponse.SelectedAnswerOrdinal & vbTab & ", Participant Key : " & receivedResponse.KeypadID & LogSuffix)
                            End If
                            CurrentMultiVoteSlide.ResponseCollection(ParticipantKey).Remove(existingResponse)
                            CurrentMultiVoteSlide.ResponseCollection(ParticipantKey).Add(receivedResponse)
                            Result = True
                            ResponseAdded = Result
                        Else
                            'Else No addition or overwrite allowed if not online polling
                        End If
                    Else
                        'Else No additions or overwrite allowed for online polling
                    End If
                Else
                    ' A participant's first answer is always accepted, regardless of limit or
                    ' repeat settings.
                    LogInformation("ResponseReceived()", " Answer Ordinal : " & receivedResponse.SelectedAnswerOrdinal & vbTab & ", Participant Key : " & receivedResponse.KeypadID & LogSuffix)
                    responses.Add(ParticipantKey, New List(Of Response) From {receivedResponse})
                    Result = True
                    ResponseAdded = Result
                End If
            End If

        Catch ex As Exception
        End Try

        ' The shared count cache is invalidated only when something was stored.
        If Result Then InvalidateAnswerCountCache()
        Return Result
    End Function

    ''' <summary>
    ''' True when the participant already has a response with the same answer ordinal. Any failure,
    ''' such as the participant key being absent, also yields True, so AddResponse treats the
    ''' response as a repeat.
    ''' </summary>
    Private Function isRepeatSelection(ByVal receivedResponse As Response, ByVal responses As Dictionary(Of String, List(Of Response))) As Boolean
        Try
            Return responses(receivedResponse.ParticipantKey).Any(Function(r) r.ParticipantKey = receivedResponse.ParticipantKey AndAlso r.SelectedAnswerOrdinal = receivedResponse.SelectedAnswerOrdinal)
        Catch
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Builds 30 counts: index 0 holds how many stored responses chose answer 1, and index 29 holds
    ''' answer 30. Ordinals outside 1 to 30 are not counted, and each slot rescans every
    ''' participant's responses. Example: participants A=[2, 5] and B=[5] give 0, 1, 0, 0, 2
    ''' followed by 25 zeros. An unknown slide yields an empty list, not 30 zeros.
    ''' </summary>
    Public Function GetListOfAnswerResponses(ByVal SlideOrdinal As Integer) As BindingList(Of Integer)
        Dim AnswerCount As New BindingList(Of Integer)
        Try
            If (MultiVoteDataStoreObj.MultiVoteResponses.ContainsKey(SlideOrdinal)) Then
                Dim Slide As MultiVoteSlide = MultiVoteDataStoreObj.MultiVoteResponses(SlideOrdinal)
                If Slide.ResponseCollection.Count > 0 Then
                    For optNum As Integer = 1 To 30
                        AnswerCount.Add(Slide.ResponseCollection.SelectMany(Function(res) res.Value.Where(Function(f) f.SelectedAnswerOrdinal = optNum)).Count)
                    Next
                Else
                    For i As Integer = 1 To 30
                        AnswerCount.Add(0)
                    Next
                End If
            End If

        Catch ex As Exception
        End Try
        Return AnswerCount
    End Function

    ''' <summary>
    ''' Flattens every participant's responses into one new list, so callers can add or remove list
    ''' items without changing the store. An unknown slide gives an empty list.
    ''' </summary>
    Public Function GetResponses(ByVal slideOrdinal As Integer) As List(Of Response)
        Try
            Dim dataStore As Dictionary(Of String, MultiVoteSlide) = MultiVoteDataStoreObj.MultiVoteResponses
            If dataStore.ContainsKey(slideOrdinal) Then
                Dim responseCollection As Dictionary(Of String, List(Of Response)) = dataStore(slideOrdinal).ResponseCollection
                Return responseCollection.SelectMany(Function(res) res.Value).ToList()
            End If
        Catch ex As Exception
        End Try
        Return Enumerable.Empty(Of Response).ToList
    End Function

    ''' <summary>
    ''' Returns the slide's own participant dictionary rather than a copy, so edits through it
    ''' change the store directly and do not invalidate the count cache. An unknown slide gets a
    ''' fresh empty dictionary that is not stored.
    ''' </summary>
    Public Function GetResponseDictionary(ByVal slideOrdinal As Integer) As Dictionary(Of String, List(Of Response))
        Try
            Dim dataStore As Dictionary(Of String, MultiVoteSlide) = MultiVoteDataStoreObj.MultiVoteResponses
            If dataStore.ContainsKey(slideOrdinal) Then
                Return dataStore(slideOrdinal).ResponseCollection
            End If
        Catch ex As Exception
        End Try
        Return New Dictionary(Of String, List(Of Response))
    End Function

    ''' <summary>
    ''' Applies only to slides whose MaxResponseType is Default, dropping every participant who gave
    ''' fewer answers than NumberOfResponsesPerKeypad. Example: with a limit of 3, a participant
    ''' holding [1, 4] is removed while one holding [1, 4, 6] stays. A limit of 0 returns early, and
    ''' -1 removes nothing because no count is below -1. An unknown ordinal throws inside the Try
    ''' and is ignored.
    ''' </summary>
    Public Sub CommitResponses(ByVal slideOrdinal As Integer)
        Try
            Dim currentSlide As MultiVoteSlide = MultiVoteDataStoreObj.MultiVoteResponses(slideOrdinal)
            Dim totalNumberOfResponses As Integer = currentSlide.NumberOfResponsesPerKeypad
            Dim responses As Dictionary(Of String, List(Of Response)) = currentSlide.ResponseCollection
            If (currentSlide.MaxResponseType = Slide.MaxResponseTypeEnumeration.Default) Then
                If (totalNumberOfResponses = 0) Then Return
                ' Materialised with ToList before removing, since removing keys while enumerating
                ' the dictionary would throw.
                Dim unCompletedResponses As List(Of KeyValuePair(Of String, List(Of Response))) = responses.Where(Function(pair) pair.Value.Count < totalNumberOfResponses).ToList
                For Each entry As KeyValuePair(Of String, List(Of Response)) In unCompletedResponses
                    responses.Remove(entry.Key)
                Next
                If unCompletedResponses.Count > 0 Then InvalidateAnswerCountCache()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Counts individual responses, not participants, so A=[2, 5] and B=[5] give 3. An unknown
    ''' slide gives 0.
    ''' </summary>
    Public Function GetTotalVotes(ByVal activePollSlideOrdinal As Integer) As Decimal
        Dim TotalVotes As Integer = 0
        If (MultiVoteDataStoreObj.MultiVoteResponses.ContainsKey(activePollSlideOrdinal)) Then
            TotalVotes = MultiVoteDataStoreObj.MultiVoteResponses(activePollSlideOrdinal).ResponseCollection.Values.Sum(Function(list) list.Count)
        End If
        Return CType(TotalVotes, Decimal)

    End Function
    Public Sub ClearResponses(ByVal slideOrdinal As Integer)
        Dim slide As MultiVoteSlide = GetSlide(slideOrdinal)
        If Not slide Is Nothing Then
            slide.ResponseCollection.Clear()
            InvalidateAnswerCountCache()
        End If
    End Sub
    ''' <summary>
    ''' A negative ans removes every response with ordinal -ans, so -4 removes all 4s; zero or a
    ''' positive ans removes only the first match. The participant key stays even if its list
    ''' empties, and ResponseExists then reports False. An unknown slide throws to the caller, and
    ''' the cache is invalidated whenever the participant exists, even if nothing matched.
    ''' </summary>
    Public Sub RemoveResponse(ByVal slideOrdinal As Integer, ByVal keypadId As String, ByVal ans As Integer)
        Dim responseCollection As Dictionary(Of String, List(Of Response)) = MultiVoteDataStoreObj.MultiVoteResponses(slideOrdinal).ResponseCollection
        If responseCollection.ContainsKey(keypadId) Then
            Dim responses As List(Of Response) = responseCollection(keypadId)
            If (ans < 0) Then
                responses.RemoveAll(Function(r) (r.SelectedAnswerOrdinal = (0 - (ans))))
            Else
                Dim res As Response = (responses.FirstOrDefault(Function(r) r.SelectedAnswerOrdinal = ans))
                If (Not res Is Nothing) Then
                    responses.Remove(res)
                End If
            End If
            InvalidateAnswerCountCache()
        End If
    End Sub
    ''' <summary>
    ''' Removes the participant entirely, so AddResponse treats their next response as a first
    ''' answer. An unknown slide throws to the caller.
    ''' </summary>
    Public Sub RemoveResponses(ByVal slideOrdinal As Integer, ByVal keypadId As String)
        Dim responseCollection As Dictionary(Of String, List(Of Response)) = MultiVoteDataStoreObj.MultiVoteResponses(slideOrdinal).ResponseCollection
        If responseCollection.ContainsKey(keypadId) Then
            responseCollection.Remove(keypadId)
            InvalidateAnswerCountCache()
        End If
    End Sub

    ''' <summary>
    ''' True only when the participant has at least one stored response. An unknown slide throws.
    ''' </summary>
    Public Function ResponseExists(ByVal slideOrdinal As Integer, ByVal keypadId As String) As Boolean
        Dim responses As Dictionary(Of String, List(Of Response)) = MultiVoteDataStoreObj.MultiVoteResponses(slideOrdinal).ResponseCollection
        If responses.ContainsKey(keypadId) Then
            Return responses(keypadId).Any
        End If
        Return False
    End Function

    ''' <summary>
    ''' Only clears the flag. The stored array and ordinal stay until the next recompute overwrites
    ''' them.
    ''' </summary>
    Private Sub InvalidateAnswerCountCache()
        _answerCountCacheValid = False
    End Sub

    ''' <summary>
    ''' Reuses stored counts only when they are valid and belong to the same slide, and returns a
    ''' fresh BindingList copy so callers cannot alter the cache. Asking for a different slide
    ''' recomputes and replaces the single cached entry. After a recompute the caller gets the
    ''' computed list itself, while the cache keeps its own array made by ToArray.
    ''' </summary>
    Public Function GetListOfAnswerResponsesCached(ByVal slideOrdinal As Integer) As BindingList(Of Integer)
        If _answerCountCacheValid AndAlso _answerCountCachedOrdinal = slideOrdinal Then
            Return New BindingList(Of Integer)(_answerCountCache.ToList())
        End If
        Dim result As BindingList(Of Integer) = GetListOfAnswerResponses(slideOrdinal)
        ' For an unknown slide this stores an empty array, so later cached reads of that ordinal
        ' also return an empty list until invalidated.
        _answerCountCache = result.ToArray()
        _answerCountCachedOrdinal = slideOrdinal
        _answerCountCacheValid = True
        Return result
    End Function

    ''' <summary>
    ''' Removes every slide except keepOrdinal and returns how many were removed. Keys are compared
    ''' as strings, so keepOrdinal 7 keeps the entry keyed "7". If that key is absent, every slide
    ''' is removed.
    ''' </summary>
    Public Function PurgeHistoricalSlides(ByVal keepOrdinal As Integer) As Integer
        ' ToList snapshots the keys first because the loop removes from the same dictionary.
        Dim toRemove = MultiVoteDataStoreObj.MultiVoteResponses.Keys.Where(Function(k) k <> CStr(keepOrdinal)).ToList()
        For Each key In toRemove
            MultiVoteDataStoreObj.MultiVoteResponses.Remove(key)
        Next
        InvalidateAnswerCountCache()
        Return toRemove.Count
    End Function

    ''' <summary>
    ''' Queues the write on the thread pool. Callers do not await the returned task, so entries can
    ''' be written out of order, and a logging exception stays inside the task.
    ''' </summary>
    Private Async Function LogInformation(ByVal methodName As String, ByVal message As String) As Task
        Await Task.Run(Sub() _Loger.LogInformation(methodName, message))
    End Function
End Class
End Namespace
