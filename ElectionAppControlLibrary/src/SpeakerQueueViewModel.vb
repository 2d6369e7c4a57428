' Keeps a speaker queue of participants who want to speak for or against an election question, and
' shows the two sides as ordered lists the view can bind to. Votes come either from hardware
' keypads or from online votes raised by an ElectionAppUserControl. Voters are built once from the
' participant list, keyed by keypad serial number, and can take back their side and timestamp from
' an earlier result. In hardware mode, keypad events toggle a voter's side and a DispatcherTimer
' calls UpdateGrids to rebuild the lists; in online mode, the control's vote event sets or clears
' sides directly. Closing raises SQMoveBackToListEvent with only the voters who still hold a side,
' and errors go through HandleException to the HandleExceptiions event.
Imports HardwarePollingManager
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Windows.Threading
Imports System.Windows.Input
Imports System.Runtime.CompilerServices
Imports System.Security.Permissions
Imports PollServiceLibrary
Imports HardwarePollingManager.HardwarePollingManager

Public Class SpeakerQueueViewModel
    Implements INotifyPropertyChanged

#Region "Variable Declarations"

    ''' <summary>
    ''' OnlineResponseReceived compares Rejected with an online response's SelectedAnswerOrdinal to
    ''' tell a withdrawal from a vote; every other ordinal counts as a vote.
    ''' </summary>
    Private Enum ReceivedVoteType As Integer
        Rejected = -11
        Accepted = 1
    End Enum

#End Region

#Region "Events"

    ''' <summary>
    ''' Carries only the voters whose SpeakIn is not None when the queue closes, keyed by keypad
    ''' serial number.
    ''' </summary>
    Public Event SQMoveBackToListEvent(ByVal result As Dictionary(Of String, Voter))
    ''' <summary>
    ''' Raised in online mode with the keys of every voter who currently holds a side, so the owner
    ''' can clear them at the source.
    ''' </summary>
    Public Event ClearAllSpeakerQueueResponses(ByVal VotersToRemove As List(Of String))
    Public Event ResetQuestionList()
    ''' <summary>
    ''' Carries the original exception, a message made of the context and every nested exception
    ''' message, and whether the caller treats the error as fatal.
    ''' </summary>
    Public Event HandleExceptiions(ByVal TargetException As Exception, ByVal ContextMessage As String, ByVal IsFatal As Boolean)

#End Region


#Region "Data Members"

    Private MyHardwarePollingManager As HardwarePollingManager.HardwarePollingManager

    Private PollingViewUpdateTimerIntervalInSeconds As Double = 3

    ''' <summary>
    ''' Replaced on every UpdateGrids call by the manager's latest response list; it is only read in
    ''' demo mode.
    ''' </summary>
    Private _PollingResponses As New BindingList(Of HardwarePollingManager.Response)

#End Region

#Region "Properties"

    ''' <summary>
    ''' Declared WithEvents so that PollingViewUpdateTimer_Tick is attached through its Handles
    ''' clause each time OnOpenPolling assigns a new timer.
    ''' </summary>
    Private WithEvents PollingViewUpdateTimer As DispatcherTimer

    Private MyParticipants As ObservableCollection(Of PollModels.GridParticipant)

    ''' <summary>
    ''' The single store of queue state, keyed by keypad serial number (online participant key in
    ''' online mode); the display lists are rebuilt from it and never edited directly.
    ''' </summary>
    Private _DictionaryOfVoters As New Dictionary(Of String, Voter)

    Private OnlineVoteElectionApp As ElectionAppUserControl

    Private IsOnline = False

#End Region

#Region "CTOR"

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Hardware mode: fields are set before ParseParticipantsIntoVoters, which reads
    ''' MyParticipants, and before OnOpenPolling, which needs the manager to attach its handler and
    ''' open the poll.
    ''' </summary>
    Public Sub New(ByVal question As ElectionQuestion,
                   ByVal HardwarePollingManagerObj As HardwarePollingManager.HardwarePollingManager,
                   ByVal Participants As ObservableCollection(Of PollModels.GridParticipant),
                   LastPollResults As Dictionary(Of String, Voter))
        _question = question

        MyHardwarePollingManager = HardwarePollingManagerObj

        MyParticipants = Participants

        ParseParticipantsIntoVoters(LastPollResults)

        OnOpenPolling()
    End Sub

    ''' <summary>
    ''' Stores only the question: no voters are built and no polling or online handler is started.
    ''' </summary>
    Public Sub New(question As ElectionQuestion, LastPollResults As Dictionary(Of String, Voter))
        _question = question
    End Sub

    ''' <summary>
    ''' Online mode: voters come from a copy of the control's own participant list, and no hardware
    ''' manager is set, so UpdateGrids only rebuilds the lists.
    ''' </summary>
    Public Sub New(ByVal question As ElectionQuestion,
                   ByVal ElectionUserControl As ElectionAppUserControl,
                   ByVal Participants As List(Of PollModels.GridParticipant),
                   LastPollResults As Dictionary(Of String, Voter))
        _question = question
        MyParticipants = New ObservableCollection(Of PollModels.GridParticipant)(ElectionUserControl.MyParticipants)
        ParseParticipantsIntoVoters(LastPollResults)
        OnlineVoteElectionApp = ElectionUserControl
        IsOnline = True
        ' Removing before adding keeps exactly one subscription if the handler was already
        ' attached to this control.
        RemoveHandler OnlineVoteElectionApp.OnlineVoteForSpeakerQueue, AddressOf OnlineResponseReceived
        AddHandler OnlineVoteElectionApp.OnlineVoteForSpeakerQueue, AddressOf OnlineResponseReceived
    End Sub

#End Region


#Region "Bindings"

    Private _question As ElectionQuestion

    Public Property Question() As ElectionQuestion
        Get
            Return _question
        End Get
        Set
            _question = Value
            NotifyPropertyChanged("Question")
        End Set
    End Property

    Private _inFavorVoters As New ObservableCollection(Of Voter)

    ''' <summary>
    ''' The setter swaps in a whole new collection and raises PropertyChanged, so bindings follow
    ''' each rebuild by RefreshDisplayLists.
    ''' </summary>
    Public Property InFavorVoters() As ObservableCollection(Of Voter)
        Get
            Return _inFavorVoters
        End Get
        Set(ByVal value As ObservableCollection(Of Voter))
            _inFavorVoters = value
            NotifyPropertyChanged("InFavorVoters")
        End Set
    End Property

    Private _inOpposeVoters As New ObservableCollection(Of Voter)

    Public Property InOpposeVoters() As ObservableCollection(Of Voter)
        Get
            Return _inOpposeVoters
        End Get
        Set(ByVal value As ObservableCollection(Of Voter))
            _inOpposeVoters = value
            NotifyPropertyChanged("InOpposeVoters")
        End Set
    End Property


#End Region

#Region "Notify Property Change Interface"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub NotifyPropertyChanged(<CallerMemberNameAttribute()> Optional ByVal PropertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

#End Region

#Region "Buttons"

    ''' <summary>
    ''' RelayCommand wraps parameterless handlers, so the view's command parameter is not used.
    ''' </summary>
    Private _BackToQuestionListSQCommand As New RelayCommand(AddressOf BackToQuestionListSQCommand_Handler)
    Private _ClearListSQCommand As New RelayCommand(AddressOf ClearAllDataHandler)

    Public ReadOnly Property BackToQuestionListSQCommand As ICommand
        Get
            Return _BackToQuestionListSQCommand
        End Get
    End Property

    Public ReadOnly Property ClearListSQCommand As ICommand
        Get
            Return _ClearListSQCommand
        End Get
    End Property

#End Region

#Region "Command Handlers"

    ''' <summary>
    ''' In online mode the vote handler is detached first, so no late vote changes voters while the
    ''' queue is closing; CloseSpeakerQueue then runs in both modes.
    ''' </summary>
    Private Sub BackToQuestionListSQCommand_Handler()
        Try
            If OnlineVoteElectionApp IsNot Nothing Then
                RemoveHandler OnlineVoteElectionApp.OnlineVoteForSpeakerQueue, AddressOf OnlineResponseReceived
                OnlineVoteElectionApp.OnClosePolling()
                RaiseEvent ResetQuestionList()
            End If
            CloseSpeakerQueue()
        Catch ex As Exception
            HandleException(ex, "BackToQuestionListSQCommand_Handler()", True)
        End Try

    End Sub

    ''' <summary>
    ''' Public entry that runs the same close path as the back button.
    ''' </summary>
    Public Sub CallBackToList()
        BackToQuestionListSQCommand_Handler()
    End Sub

    ''' <summary>
    ''' Online mode does not reset local sides: it only reports the keys that hold a side and waits
    ''' for the owner to clear them. Offline mode sets every voter to None at once.
    ''' </summary>
    Private Sub ClearAllDataHandler()
        Try
            Dim VoterList As New List(Of String)
            If Not OnlineVoteElectionApp Is Nothing Then
                For Each Row As KeyValuePair(Of String, Voter) In _DictionaryOfVoters
                    If Row.Value.SpeakIn <> Voter.SpeakInType.None Then
                        VoterList.Add(Row.Key)
                    End If
                Next
                RaiseEvent ClearAllSpeakerQueueResponses(VoterList)
            Else
                For Each p As Voter In _DictionaryOfVoters.Values
                    p.SpeakIn = Voter.SpeakInType.None
                Next
            End If
            RefreshDisplayLists()
        Catch ex As Exception
            HandleException(ex, "ClearAllDataHandler()", True)
        End Try
    End Sub


    ''' <summary>
    ''' This subroutine creates a dictionary that holds all of The speaker queue, for all questions, and then gives it back to the GUI via an event
    ''' </summary>
    Public Sub CloseSpeakerQueue()
        ' Hardware polling is stopped only when there is no online control; online closing is done
        ' by BackToQuestionListSQCommand_Handler.
        Try
            If OnlineVoteElectionApp Is Nothing Then
                OnClosePolling()
            End If
            ' The result holds the same Voter objects as the store, filtered to those with a side,
            ' so it can be passed back in later as LastPollResults.
            Dim result As Dictionary(Of String, Voter) = _DictionaryOfVoters.Where(Function(v) Not v.Value.SpeakIn = CInt(Voter.SpeakInType.None)) _
                                                                            .ToDictionary(Function(t) t.Key, Function(v) v.Value)
            RaiseEvent SQMoveBackToListEvent(result)
        Catch ex As Exception
            HandleException(ex, "CloseSpeakerQueue", True)
        End Try
    End Sub

#End Region

#Region "Message Handlers"

    ''' <summary>
    ''' The first participant with a given serial wins and later duplicates are skipped. Restoring
    ''' VoteTimeStamp along with SpeakIn keeps each voter's earlier place in the queue.
    ''' </summary>
    Private Sub ParseParticipantsIntoVoters(LastPollResults As Dictionary(Of String, Voter))
        Try
            For Each participant In MyParticipants
                If Not _DictionaryOfVoters.ContainsKey(participant.KeypadSerialNumber) Then
                    Dim NewVoter As New Voter
                    NewVoter.KeyPadId = participant.KeypadSerialNumber
                    NewVoter.FirstName = participant.FirstName
                    NewVoter.LastName = participant.LastName
                    NewVoter.SpeakIn = Voter.SpeakInType.None
                    NewVoter.IsOnlineParticipant = participant.IsOnlineParticipant
                    If LastPollResults IsNot Nothing Then
                        If LastPollResults.ContainsKey(participant.KeypadSerialNumber) Then
                            NewVoter.SpeakIn = LastPollResults(participant.KeypadSerialNumber).SpeakIn
                            NewVoter.VoteTimeStamp = LastPollResults(participant.KeypadSerialNumber).VoteTimeStamp
                        End If
                    End If
                    _DictionaryOfVoters.Add(participant.KeypadSerialNumber, NewVoter)
                End If
            Next

            ' Lists are rebuilt only when earlier results were restored; otherwise every voter
            ' starts at None and there is nothing to show.
            If LastPollResults IsNot Nothing Then
                UpdateGrids()
            End If
        Catch ex As Exception
            HandleException(ex, "ParseParticipantsIntoVoters()", True)
        End Try
    End Sub

    ''' <summary>
    ''' A press on the side the voter already holds toggles it off: Favor then Favor gives None,
    ''' while Favor then Oppose gives Oppose. The timestamp is renewed in both cases, so a voter who
    ''' switches or returns goes to the back of that side's queue. Unknown keypads are ignored.
    ''' </summary>
    Private Sub ProcessResponse(ByVal keypadId As String, ByVal response As Voter.SpeakInType)
        Try
            If _DictionaryOfVoters.ContainsKey(keypadId) Then
                Dim currentVoter As Voter = _DictionaryOfVoters(keypadId)
                If (currentVoter.SpeakIn.Equals(response)) Then
                    currentVoter.SpeakIn = Voter.SpeakInType.None
                Else
                    currentVoter.SpeakIn = response
                End If

                currentVoter.VoteTimeStamp = Now.Ticks
            End If
        Catch ex As Exception
            HandleException(ex, "ProcessResponse()", True)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike ProcessResponse there is no toggle: the online vote sets the side directly, and
    ''' withdrawals arrive separately as rejections.
    ''' </summary>
    Private Sub ProcessOnlineResponse(ByVal keypadId As String, ByVal response As Voter.SpeakInType)
        Try
            If _DictionaryOfVoters.ContainsKey(keypadId) Then
                Dim currentVoter As Voter = _DictionaryOfVoters(keypadId)
                currentVoter.SpeakIn = response
                currentVoter.VoteTimeStamp = Now.Ticks
            End If
        Catch ex As Exception
            HandleException(ex, "ProcessResponse()", True)
        End Try
    End Sub

    ''' <summary>
    ''' Each side is sorted by VoteTimeStamp ascending, so the earliest voter is first; for example,
    ''' ticks 300, 100, 200 show in the order 100, 200, 300.
    ''' </summary>
    Private Sub RefreshDisplayLists()
        Try
            InFavorVoters = New ObservableCollection(Of Voter)(_DictionaryOfVoters.Where(Function(v) v.Value.SpeakIn = Voter.SpeakInType.Favor) _
                                                                                  .OrderBy(Function(v) v.Value.VoteTimeStamp) _
                                                                                    .Select(Function(v) v.Value))
            InOpposeVoters = New ObservableCollection(Of Voter)(_DictionaryOfVoters.Where(Function(v) v.Value.SpeakIn = Voter.SpeakInType.Oppose) _
                                                                                  .OrderBy(Function(v) v.Value.VoteTimeStamp) _
                                                                                    .Select(Function(v) v.Value))
        Catch ex As Exception
            HandleException(ex, "RefreshDisplayLists()", True)
        End Try
    End Sub

#Region "Speaker Queue Online Vote Updates"

    Private Sub OnOpenPolling()
        Try
            PollingViewUpdateTimer = New DispatcherTimer
            ' With the default of 3 this builds a 0 h 0 m 3 s interval; the Double is converted to
            ' an Integer seconds argument.
            PollingViewUpdateTimer.Interval = New TimeSpan(0, 0, PollingViewUpdateTimerIntervalInSeconds)
            PollingViewUpdateTimer.Start()

            ' Hook Up to the Keypad responses.
            RemoveHandler MyHardwarePollingManager.KeypadResponseReceived, AddressOf OnKeypadResponseReceived
            AddHandler MyHardwarePollingManager.KeypadResponseReceived, AddressOf OnKeypadResponseReceived

            MyHardwarePollingManager.OpenPolling(2) 'we are handling 2 candidates responses -- For and Other
        Catch ex As Exception
            HandleException(ex, "OnOpenPolling", True)
        End Try
    End Sub

    ''' <summary>
    ''' Every online message rebuilds the lists at once, since online mode has no timer.
    ''' </summary>
    Private Sub OnlineResponseReceived(ByVal response As PollModels.Response)
        If response.SelectedAnswerOrdinal = ReceivedVoteType.Rejected Then
            RemoveOnlineParticipantResponse(response.ParticipantKey)
        Else
            AddOnlineParticipantResponse(response)
        End If

        RefreshDisplayLists()
    End Sub

    ''' <summary>
    ''' The key "ClearAll" clears every response through ClearAllDataHandler; any other key resets
    ''' just that voter's side, and unknown keys do nothing.
    ''' </summary>
    Public Sub RemoveOnlineParticipantResponse(ByVal response As String)
        If response = "ClearAll" Then
            ClearAllDataHandler()
        End If
        If _DictionaryOfVoters.ContainsKey(response) Then
            _DictionaryOfVoters(response).SpeakIn = Voter.SpeakInType.None
        End If
        RefreshDisplayLists()
    End Sub

    Public Sub AddOnlineParticipantResponse(ByVal response As PollModels.Response)

        If Not _DictionaryOfVoters.ContainsKey(response.ParticipantKey) Then
            ' A participant who joined after the queue opened is looked up by key in the control's
            ' current participant list and added as an online voter before the vote is applied.
            Dim NewParticipant As PollModels.GridParticipant = OnlineVoteElectionApp.MyParticipants.FirstOrDefault(Function(par) par.KeypadSerialNumber = response.ParticipantKey)
            Dim NewVoter As New Voter
            NewVoter.KeyPadId = response.ParticipantKey
            NewVoter.FirstName = NewParticipant.FirstName
            NewVoter.LastName = NewParticipant.LastName
            NewVoter.SpeakIn = Voter.SpeakInType.None
            NewVoter.IsOnlineParticipant = True
            _DictionaryOfVoters.Add(response.ParticipantKey, NewVoter)
        End If
        ' Ordinal 1 maps to Favor and every other ordinal to Oppose.
        ProcessOnlineResponse(response.ParticipantKey, If(response.SelectedAnswerOrdinal = 1, Voter.SpeakInType.Favor, Voter.SpeakInType.Oppose))

    End Sub

    ''' <summary>
    ''' Stops the timer before closing the poll, so no tick fetches responses from a closed poll,
    ''' then detaches the keypad handler.
    ''' </summary>
    Private Sub OnClosePolling()
        Try
            PollingViewUpdateTimer.Stop()

            MyHardwarePollingManager.ClosePolling()

            RemoveHandler MyHardwarePollingManager.KeypadResponseReceived, AddressOf OnKeypadResponseReceived
        Catch ex As Exception
            HandleException(ex, "OnClosePolling", True)
        End Try
    End Sub

    Private Sub PollingViewUpdateTimer_Tick(sender As Object, e As EventArgs) Handles PollingViewUpdateTimer.Tick
        Try
            UpdateGrids()
        Catch ex As Exception
            HandleException(ex, "PollingViewUpdateTimer_Tick()", True)
        End Try
    End Sub

    ''' <summary>
    ''' In demo mode the fetched responses are relabelled to real participants and applied, except
    ''' when the voter already holds that side, because ProcessResponse would otherwise toggle it
    ''' off on every tick. Outside demo mode, live votes arrive through OnKeypadResponseReceived and
    ''' this only rebuilds the lists.
    ''' </summary>
    Private Sub UpdateGrids()
        Try
            SyncLock _PollingResponses
                If MyHardwarePollingManager IsNot Nothing Then
                    _PollingResponses = MyHardwarePollingManager.GetAllResponsesForOpenPoll(50)
                End If

                If MyHardwarePollingManager IsNot Nothing AndAlso MyHardwarePollingManager.DemoMode Then
                    UpdatePollResponsesForDemoParticipants(_PollingResponses)
                    For Each pollResponse As Response In _PollingResponses
                        Dim DemoSide As Voter.SpeakInType = If(pollResponse.SelectedAnswerOrdinal = 1, Voter.SpeakInType.Favor, Voter.SpeakInType.Oppose)
                        If Not (_DictionaryOfVoters.ContainsKey(pollResponse.KeypadID) AndAlso _DictionaryOfVoters(pollResponse.KeypadID).SpeakIn = DemoSide) Then
                            ProcessResponse(pollResponse.KeypadID, DemoSide)
                        End If
                    Next
                End If
                RefreshDisplayLists()
            End SyncLock
        Catch ex As Exception
            ' The lists are still rebuilt so the display matches the store, and the error is
            ' reported as non-fatal.
            RefreshDisplayLists()
            HandleException(ex, "UpdateGrids()", False)
        End Try

    End Sub

    Private Sub OnKeypadResponseReceived(ByVal hardwareResponse As Response)
        Try
            ' Same mapping as the online path: ordinal 1 is Favor, anything else is Oppose, then
            ' toggled by ProcessResponse.
            ProcessResponse(hardwareResponse.KeypadID, If(hardwareResponse.SelectedAnswerOrdinal = 1, Voter.SpeakInType.Favor, Voter.SpeakInType.Oppose))
        Catch
        End Try
    End Sub

    Private Sub CategoriesDemoResponses()
        Try
            'in this method we are categorizing the demo responses
            'we will only assing half to Favor, and half to Oppose

            If _DictionaryOfVoters.Count > 0 Then
                For j = 1 To _DictionaryOfVoters.Count
                    Dim divisor As Integer = Math.Abs((_DictionaryOfVoters.Count - 1) / 2)
                    Dim rnd1 As New Random
                    Dim rnd2 As New Random
                    _DictionaryOfVoters.ElementAt(rnd1.Next(0, divisor)).Value.SpeakIn = Voter.SpeakInType.Favor
                    _DictionaryOfVoters.ElementAt(rnd2.Next(divisor, _DictionaryOfVoters.Count)).Value.SpeakIn = Voter.SpeakInType.Oppose
                Next
            End If
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' This method is used during demos to replace real polling situations where participants do cast votes during a demo.
    ''' We are using this method to fake that of the demo is running and the button nodes are off, the program acts like the first N number of 
    ''' participants have elected their vote in the positive and the same number also on the other side but with negative vote, while the rest are 
    ''' not voting. This creates the effect of 50% cast voteing 50% opposing and the remaining not voting.
    ''' 
    ''' This method is being executed before the normalized data is being sent to populate the displays.
    ''' </summary>
    ''' <param name="PollingResponses"></param>
    ''' <remarks></remarks>
    Private Sub UpdatePollResponsesForDemoParticipants(ByRef PollingResponses As BindingList(Of HardwarePollingManager.Response))

        ' Response i gets participant i's keypad serial; with 5 responses and 3 participants, the
        ' first 3 are relabelled and the loop exits, so the last 2 keep their own keypad IDs.
        Try
            For i As Integer = 0 To PollingResponses.Count - 1
                If (i >= MyParticipants.Count) Then
                    Exit Sub
                End If
                PollingResponses.Item(i).KeypadID = MyParticipants(i).KeypadSerialNumber
            Next

        Catch ex As Exception
            HandleException(ex, "UpdatePollResponsesForDemoParticipants()", True)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the context line followed by each message down the InnerException chain, one per
    ''' line; for context "X", outer message "A" and inner message "B" the text is "X", "A", "B" on
    ''' three lines.
    ''' </summary>
    Private Sub HandleException(ByVal TargetException As Exception, ByVal ContextMessage As String, ByVal IsFatal As Boolean)
        Dim CurrentException As Exception = TargetException
        Dim Message As String = ContextMessage & vbCrLf
        Do Until (CurrentException Is Nothing)
            Message = Message & CurrentException.Message & vbCrLf
            CurrentException = CurrentException.InnerException
        Loop

        ' Clears any override cursor set during a long operation, so an error does not leave it on
        ' screen.
        Mouse.OverrideCursor = Nothing

        RaiseEvent HandleExceptiions(TargetException, Message, IsFatal)

    End Sub

#End Region

#End Region

End Class
