' Projects the canonical poll responses onto the participant grid and onto the answer-grid result
' counters. Each response is matched to a GridParticipant through string lookup maps. The maps are
' keyed by serial number, display serial, keypad ID (plain and zero-padded) and selected
' descriptor values. Keys are trimmed and compared without regard to case.
' ApplyCanonicalAnswerGridProjection turns a response snapshot into plain and weighted per-answer
' tallies, using a weight map built the same way, and then refreshes the display and review
' status. ReconcileParticipantVoteProjectionFromCanonicalResponses rewrites participant vote state
' from the mapped responses and logs canonical totals against projected totals.
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports ElectionAppControlLibrary.ElectionAppEnums
Imports ElectionAppControlLibrary.ElectionAppUserControl
Imports LoggingLibrary
Imports PollModels
Partial Public Class ElectionAppUserControl
    Inherits UserControl
#Region "Answer Grid Response Projection API"

    ''' <summary>
    ''' Maps every identifier form of each participant to that participant's Weight, so weighted
    ''' tallies can find a response under whichever form it carries. The map comes back empty when
    ''' there are no participants. When two participants share a key, the first one added keeps it.
    ''' </summary>
    Private Function BuildParticipantWeightLookup() As Dictionary(Of String, Decimal)
        Dim keypadWeight As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)
        If MyParticipants Is Nothing Then
            Return keypadWeight
        End If
        For Each participant As GridParticipant In MyParticipants
            If participant IsNot Nothing Then
                AddParticipantWeightLookupKey(keypadWeight, participant.KeypadSerialNumber, participant.Weight)
                AddParticipantWeightLookupKey(keypadWeight, participant.KeypadSerialNumberStr, participant.Weight)
                AddParticipantWeightLookupKey(keypadWeight, participant.DisplaySN, participant.Weight)
                ' A KeypadID of zero or less adds no ID keys. For KeypadID 7, with a
                ' LengthOfParticipantKey of 3, the keys added are "7" and "007".
                If participant.KeypadID > 0 Then
                    AddParticipantWeightLookupKey(keypadWeight, participant.KeypadID.ToString(), participant.Weight)
                    AddParticipantWeightLookupKey(keypadWeight, participant.KeypadID.ToString().PadLeft(LengthOfParticipantKey, "0"c), participant.Weight)
                End If
            End If
        Next
        Return keypadWeight
    End Function

    ''' <summary>
    ''' Trims the key and ignores blank keys. A numeric key also registers its plain and zero-padded
    ''' integer forms. With a length of 4, "0042" parses to 42 and adds "0042", "42" and "0042"
    ''' again only if missing.
    ''' </summary>
    Private Sub AddParticipantWeightLookupKey(keypadWeight As Dictionary(Of String, Decimal), key As String, weight As Decimal)
        Dim normalizedKey As String = NormalizeVoteLookupKey(key)
        If String.IsNullOrEmpty(normalizedKey) Then Return
        ' When the trimmed key is already present, this returns before the numeric variants are
        ' considered, so those variants are not added on this call.
        If keypadWeight.ContainsKey(normalizedKey) Then Return
        keypadWeight.Add(normalizedKey, weight)
        Dim normalizedKeypadId As Integer
        ' Serials that do not parse as an Integer are stored only in their trimmed form.
        If Integer.TryParse(normalizedKey, normalizedKeypadId) Then
            Dim plainId As String = normalizedKeypadId.ToString()
            If Not keypadWeight.ContainsKey(plainId) Then
                keypadWeight.Add(plainId, weight)
            End If
            Dim paddedId As String = plainId.PadLeft(LengthOfParticipantKey, "0"c)
            If Not keypadWeight.ContainsKey(paddedId) Then
                keypadWeight.Add(paddedId, weight)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs only for answer-grid types that have at least one answer. Counters are processed before
    ''' the display and review status are updated. Exceptions are passed to HandleException instead
    ''' of propagating.
    ''' </summary>
    Private Sub ApplyCanonicalAnswerGridProjection(pollSlideOrdinal As Integer)
        Try
            If Not IsAnswerGridType() Then Return
            If MyAnswersList Is Nothing OrElse MyAnswersList.Count = 0 Then Return

            Dim Responses As List(Of Response) = GetAnswerGridCanonicalResponsesSnapshot(pollSlideOrdinal, True)
            ' A null snapshot becomes an empty list, so the tally calls below always receive a
            ' list.
            If Responses Is Nothing Then Responses = New List(Of Response)()

            Dim ResponsePerAnswer As List(Of Decimal) =
                VotingResultsManager.GetResponsePerAnswer(Responses, MyAnswersList.Count)
            Dim KeypadWeight As Dictionary(Of String, Decimal) = BuildParticipantWeightLookup()
            Dim WeightedResponsePerAnswer As List(Of Decimal) =
                VotingResultsManager.GetWeightedResponsePerAnswer(Responses, KeypadWeight, MyAnswersList.Count)
            If MyParticipants IsNot Nothing Then
                ' Adds the weight of every participant not yet marked as voted to the weighted
                ' response total. For example, two non-voters of weight 1 plus weighted answer
                ' sums totalling 3 give 5.
                _TotalParticipantResponseWeight = MyParticipants.Where(Function(p) p IsNot Nothing AndAlso Not p.HasParticipantVoted).Sum(Function(p) p.Weight) + WeightedResponsePerAnswer.Sum()
            Else
                _TotalParticipantResponseWeight = WeightedResponsePerAnswer.Sum()
            End If

            ProcessNumericOrPercentResults(Responses, ResponsePerAnswer)
            ProcessWeightedResults(Responses, WeightedResponsePerAnswer)
            UpdateAnswerGridDisplayResult()
            UpdateAnswerGridReviewStatusFromCurrentSnapshot()
        Catch ex As Exception
            HandleException(ex, "ApplyCanonicalAnswerGridProjection()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Counts participants whose ResponseState is Yes, No or Abstain. Any other state adds nothing,
    ''' so Total counts only participants in those three states. Here it feeds the reconciliation
    ''' log.
    ''' </summary>
    Private Function GetParticipantProjectionSummary() As CanonicalVoteSummary
        Dim summary As New CanonicalVoteSummary()
        If MyParticipants Is Nothing Then Return summary

        For Each participant As GridParticipant In MyParticipants
            If participant Is Nothing Then Continue For
            Select Case participant.ResponseState
                Case GridParticipant.ResponseStateEnumeration.Yes
                    summary.Yes += 1D
                    summary.Total += 1D
                Case GridParticipant.ResponseStateEnumeration.No
                    summary.No += 1D
                    summary.Total += 1D
                Case GridParticipant.ResponseStateEnumeration.Abstain
                    summary.Abstain += 1D
                    summary.Total += 1D
            End Select
        Next

        Return summary
    End Function

    ''' <summary>
    ''' Writes the summary into the Yes, No and Abstain counters and the total. This happens only
    ''' when the default result type is Numeric or has underlying value 0. Any other result type, or
    ''' a null summary, leaves the counters untouched.
    ''' </summary>
    Private Sub ApplyCanonicalVoteSummaryToResultCounters(summary As CanonicalVoteSummary)
        If summary Is Nothing Then Return
        If DefaultResultType = ResultsTypeEnumeration.Numeric OrElse CInt(DefaultResultType) = 0 Then
            Me(YesResultsText) = summary.Yes
            Me(NoResultsText) = summary.No
            Me(AbstainResultsText) = summary.Abstain
            TotalVoteCount = summary.Total
            SetResultsType()
        End If
    End Sub

    Private Function ReconcileParticipantVoteProjectionFromCanonicalResponses(context As String) As VoteProjectionReconciliationResult
        ' With no current Application there is no dispatcher, and the method runs on the caller's
        ' thread.
        Dim dispatcher As System.Windows.Threading.Dispatcher = If(Application.Current IsNot Nothing, Application.Current.Dispatcher, Nothing)
        If dispatcher IsNot Nothing AndAlso Not dispatcher.CheckAccess() Then
            Dim marshaledResult As VoteProjectionReconciliationResult = Nothing
            ' Off the UI thread, the call re-enters itself synchronously on the dispatcher and
            ' returns that run's result.
            dispatcher.Invoke(Sub() marshaledResult = ReconcileParticipantVoteProjectionFromCanonicalResponses(context))
            Return marshaledResult
        End If

        Dim responses As List(Of Response) = GetCanonicalResponsesSnapshot()
        ' The canonical summary is set before the Try, so the result carries it even if mapping
        ' later throws.
        Dim result As New VoteProjectionReconciliationResult() With {.CanonicalSummary = GetCanonicalVoteSummary(responses)}

        Try
            If MyParticipants Is Nothing Then
                ' With no participant list, every response in the snapshot is counted as unmapped,
                ' including empty ones.
                result.UnmappedResponses = responses.Count
                Return result
            End If

            Dim isAnswerGrid As Boolean = IsAnswerGridType()
            Dim participantLookup As Dictionary(Of String, GridParticipant) = BuildParticipantVoteProjectionMap(MyParticipants)
            Dim groupParticipantLookup As Dictionary(Of String, GridParticipant) = Nothing
            If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantGroupsGrid AndAlso ParticipantGroupsDic IsNot Nothing Then
                groupParticipantLookup = BuildGroupParticipantVoteProjectionMap()
            End If

            Dim mappedResponses As New Dictionary(Of GridParticipant, Response)()
            Dim mappedGroupResponses As New Dictionary(Of GridParticipant, Response)()

            For Each response As Response In responses
                ' Responses with an ordinal of zero or less count as neither mapped nor unmapped.
                If response Is Nothing OrElse response.SelectedAnswerOrdinal <= 0 Then
                    Continue For
                End If

                Dim participant As GridParticipant = Nothing
                If TryFindParticipantForResponse(response, participantLookup, participant) Then
                    ' The dictionary is keyed by participant, so a later response for the same
                    ' participant replaces an earlier one. MappedResponses still counts both.
                    mappedResponses(participant) = response
                    result.MappedResponses += 1
                Else
                    result.UnmappedResponses += 1
                End If

                ' The group lookup runs independently. A response can match both an individual and
                ' a group member, and a group miss does not count as unmapped.
                If groupParticipantLookup IsNot Nothing Then
                    Dim groupParticipant As GridParticipant = Nothing
                    If TryFindParticipantForResponse(response, groupParticipantLookup, groupParticipant) Then
                        mappedGroupResponses(groupParticipant) = response
                    End If
                End If
            Next

            ' Participant rows are rewritten only when not polling, in demo mode, or when the
            ' context contains "Close" or "Review" (case-insensitive substring). During live
            ' polling the method only counts and logs. Every participant without a mapped response
            ' is reset, so the rows mirror the snapshot.
            If Not IsPolling OrElse IsDemoModeActive() OrElse context.IndexOf("Close", StringComparison.OrdinalIgnoreCase) >= 0 OrElse context.IndexOf("Review", StringComparison.OrdinalIgnoreCase) >= 0 Then
                For Each participant As GridParticipant In MyParticipants
                    Dim response As Response = Nothing
                    If mappedResponses.TryGetValue(participant, response) Then
                        ApplyResponseToParticipantProjection(participant, response, isAnswerGrid)
                    Else
                        ResetParticipantVoteProjection(participant, isAnswerGrid)
                    End If
                Next

                If groupParticipantLookup IsNot Nothing Then
                    ' One participant is registered under several keys, so the map's values repeat
                    ' it. The HashSet applies each member once. Group members always use the
                    ' non-answer-grid path, so their ResponseState is set.
                    Dim uniqueGroupParticipants As New HashSet(Of GridParticipant)(groupParticipantLookup.Values.Where(Function(p) p IsNot Nothing))
                    For Each participant As GridParticipant In uniqueGroupParticipants
                        Dim response As Response = Nothing
                        If mappedGroupResponses.TryGetValue(participant, response) Then
                            ApplyResponseToParticipantProjection(participant, response, False)
                        Else
                            ResetParticipantVoteProjection(participant, False)
                        End If
                    Next
                End If
            End If

            ' Logging happens when any response failed to map or the context contains "Close". The
            ' participant-side summary is computed from the rows as they now stand.
            If result.UnmappedResponses > 0 OrElse context.IndexOf("Close", StringComparison.OrdinalIgnoreCase) >= 0 Then
                Dim participantSummary As CanonicalVoteSummary = GetParticipantProjectionSummary()
                LogInformation("VoteProjectionReconciliation",
                               String.Format("{0}: Canonical Total={1}, Yes={2}, No={3}, Abstain={4}; ", context, result.CanonicalSummary.Total, result.CanonicalSummary.Yes, result.CanonicalSummary.No, result.CanonicalSummary.Abstain) &
                               String.Format("Projection Total={0}, Yes={1}, No={2}, Abstain={3}; ", participantSummary.Total, participantSummary.Yes, participantSummary.No, participantSummary.Abstain) &
                               String.Format("Mapped={0}, Unmapped={1}", result.MappedResponses, result.UnmappedResponses))
            End If
        Catch ex As Exception
            HandleException(ex, "ReconcileParticipantVoteProjectionFromCanonicalResponses()", False)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' True only when OfflineSupport and IsHybrid are both set and demo mode is off.
    ''' </summary>
    Private Function IsOfflineSupportHybrid() As Boolean
        Return OfflineSupport AndAlso IsHybrid AndAlso Not IsDemoModeActive()
    End Function

    ''' <summary>
    ''' Case-insensitive map from every identifier form to its participant. A null sequence gives an
    ''' empty map.
    ''' </summary>
    Private Function BuildParticipantVoteProjectionMap(participants As IEnumerable(Of GridParticipant)) As Dictionary(Of String, GridParticipant)
        Dim map As New Dictionary(Of String, GridParticipant)(StringComparer.OrdinalIgnoreCase)
        If participants Is Nothing Then Return map

        For Each participant As GridParticipant In participants
            AddParticipantLookupKeys(map, participant)
        Next

        Return map
    End Function

    ''' <summary>
    ''' Covers participants reachable through the group items of every non-null group. A participant
    ''' in several groups keeps the entry from the first group that adds the key.
    ''' </summary>
    Private Function BuildGroupParticipantVoteProjectionMap() As Dictionary(Of String, GridParticipant)
        Dim map As New Dictionary(Of String, GridParticipant)(StringComparer.OrdinalIgnoreCase)
        If ParticipantGroupsDic Is Nothing Then Return map

        For Each group As ParticipantGroupModel In ParticipantGroupsDic
            If group IsNot Nothing AndAlso group.GroupItems IsNot Nothing Then
                For Each participant As GridParticipant In group.GroupItems
                    AddParticipantLookupKeys(map, participant)
                Next
            End If
        Next

        Return map
    End Function

    ''' <summary>
    ''' Adds the same identifier forms as the weight map. It also adds the values stored under four
    ''' descriptor names, so responses carrying those values can match. Keys are added in this
    ''' order, and an earlier participant keeps a shared key.
    ''' </summary>
    Private Sub AddParticipantLookupKeys(map As Dictionary(Of String, GridParticipant), participant As GridParticipant)
        If map Is Nothing OrElse participant Is Nothing Then Return
        AddVoteLookupKey(map, participant.KeypadSerialNumber, participant)
        AddVoteLookupKey(map, participant.KeypadSerialNumberStr, participant)
        AddVoteLookupKey(map, participant.DisplaySN, participant)
        If participant.KeypadID > 0 Then
            AddVoteLookupKey(map, participant.KeypadID.ToString(), participant)
            AddVoteLookupKey(map, participant.KeypadID.ToString().PadLeft(LengthOfParticipantKey, "0"c), participant)
        End If
        If participant.Descriptors IsNot Nothing Then
            For Each key As String In {"Keypad ID", "KeypadID", "Participant Key", "ParticipantKey"}
                Dim descriptorKey As String = Nothing
                If participant.Descriptors.TryGetValue(key, descriptorKey) Then
                    AddVoteLookupKey(map, descriptorKey, participant)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' A key equal to "Online" in any case is never registered, so no response matches on it.
    ''' Unlike the weight map, numeric variants are still added when the raw key already exists.
    ''' </summary>
    Private Sub AddVoteLookupKey(map As Dictionary(Of String, GridParticipant), key As String, participant As GridParticipant)
        Dim normalizedKey As String = NormalizeVoteLookupKey(key)
        If String.IsNullOrEmpty(normalizedKey) OrElse normalizedKey.Equals("Online", StringComparison.OrdinalIgnoreCase) Then Return

        If Not map.ContainsKey(normalizedKey) Then
            map.Add(normalizedKey, participant)
        End If

        Dim normalizedKeypadId As Integer
        If Integer.TryParse(normalizedKey, normalizedKeypadId) Then
            Dim plainId As String = normalizedKeypadId.ToString()
            If Not map.ContainsKey(plainId) Then
                map.Add(plainId, participant)
            End If

            Dim paddedId As String = plainId.PadLeft(LengthOfParticipantKey, "0"c)
            If Not map.ContainsKey(paddedId) Then
                map.Add(paddedId, participant)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Whitespace-only or null input becomes empty, which every caller treats as having no key.
    ''' Case is left as is; the dictionary comparers handle case.
    ''' </summary>
    Private Function NormalizeVoteLookupKey(key As String) As String
        If String.IsNullOrWhiteSpace(key) Then Return String.Empty
        Return key.Trim()
    End Function

    ''' <summary>
    ''' Tries each response key in turn: first as written, then as a plain integer, then
    ''' zero-padded. The first hit wins. A KeypadID of " 7 " tries "7", then "7" again, then the
    ''' padded form.
    ''' </summary>
    Private Function TryFindParticipantForResponse(response As Response, lookup As Dictionary(Of String, GridParticipant), ByRef participant As GridParticipant) As Boolean
        participant = Nothing
        If response Is Nothing OrElse lookup Is Nothing OrElse lookup.Count = 0 Then Return False

        For Each responseKey As String In GetResponseLookupKeys(response)
            Dim normalizedKey As String = NormalizeVoteLookupKey(responseKey)
            If String.IsNullOrEmpty(normalizedKey) Then Continue For

            If lookup.TryGetValue(normalizedKey, participant) Then Return True

            Dim normalizedKeypadId As Integer
            If Integer.TryParse(normalizedKey, normalizedKeypadId) Then
                If lookup.TryGetValue(normalizedKeypadId.ToString(), participant) Then Return True
                If lookup.TryGetValue(normalizedKeypadId.ToString().PadLeft(LengthOfParticipantKey, "0"c), participant) Then Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' ParticipantKey comes first, so it takes precedence over KeypadID when both match different
    ''' participants.
    ''' </summary>
    Private Function GetResponseLookupKeys(response As Response) As IEnumerable(Of String)
        Dim keys As New List(Of String)()
        If response Is Nothing Then Return keys
        keys.Add(response.ParticipantKey)
        keys.Add(response.KeypadID)
        Return keys
    End Function

    ''' <summary>
    ''' Clears the answer and the voted flag, and outside answer grids also sets the state to
    ''' NotVoted. Each property is written only when its value differs.
    ''' </summary>
    Private Sub ResetParticipantVoteProjection(participant As GridParticipant, isAnswerGrid As Boolean)
        If participant Is Nothing Then Return
        If isAnswerGrid Then
            If participant.SelectedAnswerOrdinal <> 0 Then participant.SelectedAnswerOrdinal = 0
            If participant.HasParticipantVoted Then participant.HasParticipantVoted = False
        Else
            If participant.ResponseState <> GridParticipant.ResponseStateEnumeration.NotVoted Then
                participant.ResponseState = GridParticipant.ResponseStateEnumeration.NotVoted
            End If
            If participant.SelectedAnswerOrdinal <> 0 Then participant.SelectedAnswerOrdinal = 0
            If participant.HasParticipantVoted Then participant.HasParticipantVoted = False
        End If
    End Sub

    ''' <summary>
    ''' Answer grids copy only the ordinal and the voted flag. Other grids also set ResponseState
    ''' from GetResponseState of the ordinal. Properties are written only when they change.
    ''' </summary>
    Private Sub ApplyResponseToParticipantProjection(participant As GridParticipant, response As Response, isAnswerGrid As Boolean)
        If participant Is Nothing OrElse response Is Nothing Then Return
        If isAnswerGrid Then
            If participant.SelectedAnswerOrdinal <> response.SelectedAnswerOrdinal Then
                participant.SelectedAnswerOrdinal = response.SelectedAnswerOrdinal
            End If
            ' The reconciliation loop skips ordinals of zero or less, so from that path this flag
            ' is set to True.
            Dim hasVoted As Boolean = response.SelectedAnswerOrdinal > 0
            If participant.HasParticipantVoted <> hasVoted Then participant.HasParticipantVoted = hasVoted
        Else
            Dim stateValue As GridParticipant.ResponseStateEnumeration = GetResponseState(response.SelectedAnswerOrdinal)
            If participant.ResponseState <> stateValue Then
                participant.ResponseState = stateValue
            End If
            If participant.SelectedAnswerOrdinal <> response.SelectedAnswerOrdinal Then
                participant.SelectedAnswerOrdinal = response.SelectedAnswerOrdinal
            End If
            Dim hasVoted As Boolean = response.SelectedAnswerOrdinal > 0
            If participant.HasParticipantVoted <> hasVoted Then participant.HasParticipantVoted = hasVoted
        End If
    End Sub

#End Region
End Class
