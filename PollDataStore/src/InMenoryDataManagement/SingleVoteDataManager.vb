Imports PollModels

Namespace InMenoryDataManagement
''' <summary>
''' SingleVoteDatamanager maintains the responses for a single slide at
''' a time so as to ensure that the response data stays strictly in memory. 
''' The protection is for volatility of data being protected in the case of 
''' unintccounted crashes of the application.
''' This class maintains the collection of responses in a dictionary implementation 
''' and removal of response in memory will be effectuated by removal of responses 
''' from the shared collection.
''' The pitfalls for storing the responses in memory are:
''' <list type="bullet">
''' <item>Dependency of the class on a single slidecollection to be exists and present for successfull processing on a per slide basis</item>
''' </list>
''' </summary>
Public Class SingleVoteDataManager
    ''' <summary>
    ''' Keys are slide ordinals stored as strings; Integer ordinals passed to these members convert
    ''' implicitly, so ordinal 3 is key "3".
    ''' </summary>
    Dim _SlideDictionary As New Dictionary(Of String, SingleVoteSlide)
    Property SlideDictionary As Dictionary(Of String, SingleVoteSlide)
        Get
            Return _SlideDictionary
        End Get
        Set(value As Dictionary(Of String, SingleVoteSlide))
            _SlideDictionary = value
        End Set
    End Property

    Private _Loger As New LoggingLibrary.Logging("ElectionAppUserControl")

    ''' <summary>
    ''' Returns False when the ordinal is already present, leaving that slide's existing settings
    ''' untouched.
    ''' </summary>
    Public Function AddSlide(ByVal slideordinal As Integer, ByVal useMostRecentResponse As Boolean, ByVal vtOverwrite As Boolean) As Boolean
        If Not SlideDictionary.ContainsKey(slideordinal) Then
            SlideDictionary.Add(slideordinal, New SingleVoteSlide(slideordinal, useMostRecentResponse, vtOverwrite))
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Shared by every instance and reset at the start of each AddResponse call, so it reflects
    ''' only the most recent call.
    ''' </summary>
    Public Shared ResponseAdded As Boolean = False
    Public Function AddResponse(ByVal SlideOrdinal As Integer, ByVal receivedResponse As Response, Optional ByVal IsOverwrite As Boolean = True, Optional ByVal LogSuffix As String = "") As Boolean
        Dim isAdded As Boolean = False
        ResponseAdded = isAdded
        Dim ParticipantKey As String = receivedResponse.ParticipantKey
        If Me.SlideDictionary.ContainsKey(SlideOrdinal) Then
            Dim slide As SingleVoteSlide = Me.SlideDictionary(SlideOrdinal)
            Dim votesContainer As Dictionary(Of String, Response) = slide.ResponseCollection
            ' A repeat vote is replaced only when the slide keeps the most recent response and the
            ' caller allows overwriting; otherwise the earlier answer stays and False is returned.
            If votesContainer.ContainsKey(ParticipantKey) Then
                If IsOverwrite AndAlso slide.UseMostRecentResponse Then
                    ' The stored response is replaced even when the answer is unchanged, but only
                    ' a changed answer is logged.
                    If Not votesContainer(ParticipantKey).SelectedAnswerOrdinal = receivedResponse.SelectedAnswerOrdinal Then
                        ' Logging runs on the thread pool without being awaited, so this method
                        ' returns before the entries are written and their order is not
                        ' guaranteed.
                        Me.LogInformation("ResponseRemoved()", " Answer Ordinal : -" & votesContainer(ParticipantKey).SelectedAnswerOrdinal & vbTab & ", Participant Key : " & votesContainer(ParticipantKey).KeypadID & LogSuffix)
                        Me.LogInformation("ResponseReceived()", " Answer Ordinal : " & receivedResponse.SelectedAnswerOrdinal & vbTab & ", Participant Key : " & receivedResponse.KeypadID & LogSuffix)
                    End If
                    votesContainer(ParticipantKey) = receivedResponse
                    isAdded = True
                    ResponseAdded = isAdded
                End If
            Else
                Call Me.LogInformation("ResponseReceived()", " Answer Ordinal : " & receivedResponse.SelectedAnswerOrdinal & vbTab & ", Participant Key : " & receivedResponse.KeypadID & LogSuffix)
                votesContainer.Add(ParticipantKey, receivedResponse)
                isAdded = True
                ResponseAdded = isAdded
            End If
        End If

        Return isAdded
    End Function

    Public Function GetResponses(ByVal slideOrdinal As Integer) As List(Of Response)
        If Me.SlideDictionary.ContainsKey(slideOrdinal) Then
            Return Me.SlideDictionary(slideOrdinal).ResponseCollection.Select(Function(res As KeyValuePair(Of String, Response)) res.Value).ToList
        End If
        ' An unknown slide yields an empty list rather than Nothing.
        Return Enumerable.Empty(Of Response).ToList
    End Function

    Public Sub RemoveSlide(ByVal slideordinal As Integer)
        If Me.SlideDictionary.ContainsKey(slideordinal) Then
            Me.SlideDictionary.Remove(slideordinal)
        End If
    End Sub

    Public Function PurgeHistoricalSlides(ByVal keepOrdinal As Integer) As Integer
        ' The keys are copied first because removing from a dictionary while enumerating its keys
        ' fails. With keys "1", "2", "3" and keepOrdinal 2, two slides are removed and 2 is
        ' returned.
        Dim slidesToRemove As List(Of String) = Me.SlideDictionary.Keys.Where(Function(k) k <> CStr(keepOrdinal)).ToList()
        For Each Slide In slidesToRemove
            Me.SlideDictionary.Remove(Slide)
        Next
        Return slidesToRemove.Count
    End Function

    Public Function GetTotalVotes(ByVal slideordinal As Integer) As Integer
        Dim totalvotes As Integer = 0
        If Me.SlideDictionary.ContainsKey(slideordinal) Then
            totalvotes = Me.SlideDictionary(slideordinal).ResponseCollection.Count
        End If
        Return totalvotes
    End Function

    Public Sub ClearResponses(ByVal slideordinal As Integer)
        If Me.SlideDictionary.ContainsKey(slideordinal) Then
            Me.SlideDictionary(slideordinal).ResponseCollection.Clear()
        End If
    End Sub

    Public Sub RemoveResponse(ByVal slideOrdinal As Integer, ByVal keypadId As String)
        ' The slide must exist; this lookup is not guarded like the others.
        Dim votesContainer As Dictionary(Of String, Response) = Me.SlideDictionary(slideOrdinal).ResponseCollection
        If votesContainer.ContainsKey(keypadId) Then
            votesContainer.Remove(keypadId)
        End If
    End Sub

    Private Async Function LogInformation(ByVal methodName As String, ByVal message As String) As Task
        Await Task.Run(Sub()
                           Me._Loger.LogInformation(methodName, message)
                       End Sub)
    End Function

End Class
End Namespace
