' View model behind a pre-vote screen where an operator records who moved and who seconded a
' motion, runs a countdown, gathers keypad and online votes for a speaker queue, and then hands
' off to the actual poll. The motion and second names live in private lists that are mirrored into
' observable collections for the UI, and each change is pushed out through
' SaveMotionMembersDataLocally. Votes come from a hardware polling manager in offline or hybrid
' mode, or through OnlineResponseReceived and OnlineResponseRemoved, and land in
' VotedParticipants. After every change CheckForDisplayParticipants cuts VotedParticipants into
' pages of 15 for DisplayParticipants. SetHardwareManager, SetParticipantsList and, for online
' votes, setHubProxy must be called before polling opens or votes arrive, because those methods
' dereference the objects without checks.
Imports System.ComponentModel
Imports System.Windows.Threading
Imports HardwarePollingManager
Imports PollHubProxyForWPF
Imports System.Collections.ObjectModel
Imports System.Windows.Markup
Imports System.Windows
Imports System.Windows.Input
Imports PollModels
Partial Public Class PreVoteViewModel
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raises PropertyChanged with the given name; every bound property setter below calls it after
    ''' storing its value.
    ''' </summary>
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
    Const sample As Boolean = True
#Region "Events"
    Public Event PreVoteClosed()
    Public Event SaveMotionMembersDataLocally(ByVal motionData As List(Of String), ByVal secondData As List(Of String))
    Public Event InitializPollingforCurrentQuestion(ByVal index As Integer)
    Public Event ShowToastMessagePreVote(ByVal message As String, title As String, time As Double)

#End Region

    Private _Topic As String = "Topic"
    Public Property Topic As String
        Get
            Return _Topic


        End Get
        Set(value As String)
            _Topic = value
            OnPropertyChanged("Topic")

        End Set
    End Property
    Private _TotalPages As Integer = 1
    Public Property TotalPages As Integer
        Get
            Return _TotalPages


        End Get
        Set(value As Integer)
            _TotalPages = value
            OnPropertyChanged("TotalPages")

        End Set
    End Property
    Private _currentPage As Integer = 1
    Public Property currentPage As Integer
        Get
            Return _currentPage


        End Get
        Set(value As Integer)
            _currentPage = value
            OnPropertyChanged("currentPage")

        End Set
    End Property
    Private _Notes As String = String.Empty
    Public Property Notes As String
        Get
            Return _Notes


        End Get
        Set(value As String)
            _Notes = value
            OnPropertyChanged("Notes")

        End Set
    End Property
    Private _buttonVal As String = "Start"
    Public Property buttonVal As String
        Get
            Return _buttonVal


        End Get
        Set(value As String)
            _buttonVal = value
            OnPropertyChanged("buttonVal")

        End Set
    End Property
    Private _timerString As String = "00 : 00"
    Public Property timerString As String
        Get
            Return _timerString


        End Get
        Set(value As String)
            _timerString = value
            OnPropertyChanged("timerString")

        End Set
    End Property

    Private _MotionSelectedItem As String = String.Empty
    Public Property MotionSelectedItem As String
        Get
            Return _MotionSelectedItem


        End Get
        Set(value As String)
            _MotionSelectedItem = value
            OnPropertyChanged("MotionSelectedItem")

        End Set
    End Property
    Private _SecondSelectedItem As String = String.Empty
    Public Property SecondSelectedItem As String
        Get
            Return _SecondSelectedItem


        End Get
        Set(value As String)
            _SecondSelectedItem = value
            OnPropertyChanged("SecondSelectedItem")

        End Set
    End Property
    ''' <summary>
    ''' Holds the chosen voice-vote option, with "none" meaning no option is selected;
    ''' VoiceVoteOptionSelectedCommand_Handler toggles it.
    ''' </summary>
    Private _result_status As String = "none"
    Public Property result_status As String
        Get
            Return _result_status


        End Get
        Set(value As String)
            _result_status = value
            OnPropertyChanged("result_status")

        End Set
    End Property
    Private _TopicFont As Double = 12
    Public Property TopicFont As Double
        Get
            Return _TopicFont


        End Get
        Set(value As Double)
            _TopicFont = value
            OnPropertyChanged("TopicFont")
        End Set
    End Property
    Private _isHighContrastMode As Boolean = False
    Public Property isHighContrastMode As Boolean
        Get
            Return _isHighContrastMode


        End Get
        Set(value As Boolean)
            _isHighContrastMode = value
            OnPropertyChanged("isHighContrastMode")

        End Set
    End Property
    Private _IsVotigEnable As Boolean = False
    Public Property IsVotigEnable As Boolean
        Get
            Return _IsVotigEnable


        End Get
        Set(value As Boolean)
            _IsVotigEnable = value
            OnPropertyChanged("IsVotigEnable")

        End Set
    End Property
    Private _isAlreadyPolled As Boolean = False
    Public Property isAlreadyPolled As Boolean
        Get
            Return _isAlreadyPolled


        End Get
        Set(value As Boolean)
            _isAlreadyPolled = value
            ' Setting this to True empties VotedParticipants, so any votes collected so far are
            ' dropped once the question counts as already polled.
            If value Then VotedParticipants.Clear()
            OnPropertyChanged("isAlreadyPolled")

        End Set
    End Property
    Private _AllParticipantsList As List(Of GridParticipant)
    Public Property AllParticipantsList As List(Of GridParticipant)
        Get
            Return _AllParticipantsList


        End Get
        Set(value As List(Of GridParticipant))
            _AllParticipantsList = value
            OnPropertyChanged("isAlreadyPolled")

        End Set
    End Property
    Private _RecentMotionMembers As New ObservableCollection(Of String)
    Public Property RecentMotionMembers As ObservableCollection(Of String)
        Get
            Return _RecentMotionMembers
        End Get
        Set(value As ObservableCollection(Of String))
            _RecentMotionMembers = value

        End Set
    End Property
    ''' <summary>
    ''' Chooses how ClosePreVoteCommand_Handler shuts down, with offline as the default value.
    ''' </summary>
    Enum polltype
        Ofline = 0 'default
        Online = 1
        Hybrid = 2
    End Enum
    ''' <summary>
    ''' Public field read only by ClosePreVoteCommand_Handler to decide whether the hardware poll
    ''' must be closed or only result_status reset.
    ''' </summary>
    Public PollingType As polltype = polltype.Ofline
    ''' <summary>
    ''' Used to tell the hub when an online participant's speaker-queue vote is cleared from this
    ''' screen.
    ''' </summary>
    Private WithEvents OperatorHubProxy As PollHubProxyForWPF.PollHubProxy
    ''' <summary>
    ''' Question index passed on through InitializPollingforCurrentQuestion when voting starts.
    ''' </summary>
    Public Property index As Integer = 0
    Public Property RecentSecondMembers As ObservableCollection(Of String) = New ObservableCollection(Of String)
    ''' <summary>
    ''' List of Participants in the Gird regardless of attending status
    ''' Need this for mamnual voting simulation
    ''' </summary>
    Public Property VotedParticipants As ObservableCollection(Of GridParticipant) = New ObservableCollection(Of GridParticipant)


    ''' <summary>
    ''' Only displays current page participants
    ''' </summary>
    Public Property DisplayParticipants As ObservableCollection(Of GridParticipant) = New ObservableCollection(Of GridParticipant)

#Region "Events"
    Public Event SaveLastTimerValue(ByVal timerStr As String)
#End Region
#Region "private List to keep"
    ''' <summary>
    ''' Backing lists for the recent motion and second names, oldest first and newest last; the
    ''' observable collections are rebuilt from them and filtered copies are shown from them.
    ''' </summary>
    Private motionList As New List(Of String)
    Private secondMemberList As New List(Of String)
    ''' <summary>
    ''' Created anew on each Start, so a paused countdown resumes through a new timer instance.
    ''' </summary>
    Private CountDownTimer As DispatcherTimer
    ''' <summary>
    ''' Value the countdown returns to on reset; it holds the text that was showing when Start was
    ''' last pressed.
    ''' </summary>
    Public LastTimerUsed As String = "00 : 00"
#End Region


#Region "Polling constrols"
    ''' <summary>
    ''' Supplied by SetHardwareManager; offline and hybrid polling use it without null checks.
    ''' </summary>
    Private MyHardwarePollingManager As HardwarePollingManager.HardwarePollingManager
    ''' <summary>
    ''' Filled once a second with the open poll's responses, which are replayed as keypad votes only
    ''' in demo mode.
    ''' </summary>
    Private _PollingResponses As BindingList(Of HardwarePollingManager.Response) = New BindingList(Of HardwarePollingManager.Response)
#End Region



    ''' <summary>
    ''' Declared WithEvents, so assigning a new timer in OpenOflinePolling hooks
    ''' PollingViewUpdateTimer_Tick through its Handles clause.
    ''' </summary>
    Private WithEvents PollingViewUpdateTimer As DispatcherTimer

#Region "COMMANDS"
    Public ReadOnly Property ClearAllCommand As ICommand
        Get
            Return _ClearAllCommand
        End Get
    End Property
    ''' <summary>
    ''' Each command wraps a private handler; the XAML binds to the read-only ICommand properties.
    ''' </summary>
    Private _ClearAllCommand As New RelayCommand(AddressOf ClearAllCommand_Handler)
    Public ReadOnly Property ClearParticipantCommand As ICommand
        Get
            Return _ClearParticipantCommand
        End Get
    End Property
    Private _ClearParticipantCommand As New RelayCommand(AddressOf ClearParticipantCommand_Handler)

    Public ReadOnly Property StartTimerCommand As ICommand
        Get
            Return _StartTimerCommand
        End Get
    End Property
    Private _StartTimerCommand As New RelayCommand(AddressOf StartTimerCommand_Handler)

    Public ReadOnly Property ResetTimerCommand As ICommand
        Get
            Return _ResetTimerCommand
        End Get
    End Property
    Private _ResetTimerCommand As New RelayCommand(AddressOf ResetTimerCommand_Handler)

    Public ReadOnly Property StartVotingCommand As ICommand
        Get
            Return _StartVotingCommand
        End Get
    End Property
    Private _StartVotingCommand As New RelayCommand(AddressOf StartVotingCommand_Handler)

    Public ReadOnly Property VoiceVoteOptionSelectedCommand As ICommand
        Get
            Return _VoiceVoteOptionSelectedCommand
        End Get
    End Property
    Private _VoiceVoteOptionSelectedCommand As New RelayCommand(AddressOf VoiceVoteOptionSelectedCommand_Handler)


    Public ReadOnly Property ClosePreVoteCommand As ICommand
        Get
            Return _ClosePreVoteCommand
        End Get
    End Property
    Private _ClosePreVoteCommand As New RelayCommand(AddressOf ClosePreVoteCommand_Handler)

    Public ReadOnly Property ShowNextPageCommand As ICommand
        Get
            Return _ShowNextPageCommand
        End Get
    End Property
    Private _ShowNextPageCommand As New RelayCommand(AddressOf ShowNextPageCommand_Handler)

    Public ReadOnly Property ShowPreviousPageCommand As ICommand
        Get
            Return _ShowPreviousPageCommand
        End Get
    End Property
    Private _ShowPreviousPageCommand As New RelayCommand(AddressOf ShowPreviousPageCommand_Handler)

    Public Property initials As String
    Public Property EditorName As String
    Private displayList As Boolean = False
#End Region
    Public Sub SetParticipantState(_KeypadSerialNumber As String)
        Try
            ' Exact serial-number match; if AllParticipantsList is Nothing the resulting exception
            ' is swallowed by the empty Catch and nothing changes.
            Dim MyParticipant = AllParticipantsList.FirstOrDefault(Function(p) p.KeypadSerialNumber = _KeypadSerialNumber)
            If (MyParticipant IsNot Nothing) Then
                MyParticipant.ActiveState = GridParticipant.ActiveStateEnumeration.Online
                MyParticipant.KeypadSerialNumberStr = "Online"
            End If
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Update multiple participants ActiveState in a single batch operation
    ''' </summary>
    ''' <param name="updates">Dictionary of participant serial numbers and their new ActiveState values</param>
    Public Sub BatchSetParticipantState(updates As Dictionary(Of String, Integer))
        ' Builds a case-insensitive lookup from serial number to participant; if two participants
        ' share a serial ignoring case, ToDictionary throws before any update is made, so the
        ' whole batch is silently skipped.
        Try
            If updates Is Nothing OrElse updates.Count = 0 OrElse AllParticipantsList Is Nothing Then
                Return
            End If

            ' Create a dictionary for faster lookup
            Dim participantDict = AllParticipantsList.ToDictionary(Function(p) p.KeypadSerialNumber, Function(p) p, StringComparer.OrdinalIgnoreCase)

            ' Update all participants in a batch
            For Each kvp In updates
                ' Serials that match no participant are ignored.
                If participantDict.ContainsKey(kvp.Key) Then
                    Dim participant = participantDict(kvp.Key)
                    ' The integer value is cast straight into the state enumeration; states other
                    ' than Online and LowBattery change only ActiveState and leave the displayed
                    ' serial text as it was.
                    participant.ActiveState = CType(kvp.Value, GridParticipant.ActiveStateEnumeration)

                    ' Update the KeypadSerialNumberStr based on ActiveState
                    If kvp.Value = GridParticipant.ActiveStateEnumeration.Online Then
                        participant.KeypadSerialNumberStr = "Online"
                    ElseIf kvp.Value = GridParticipant.ActiveStateEnumeration.LowBattery Then
                        ' A low-battery keypad shows its KeypadID, or "Online" when that ID is 0.
                        participant.KeypadSerialNumberStr = If(participant.KeypadID = 0, "Online", participant.KeypadID)
                    End If
                End If
            Next
        Catch ex As Exception
            ' Silent exception handling to prevent UI disruption
        End Try
    End Sub

    ''' <summary>
    ''' Moves forward only while pages remain, e.g. on page 2 of 3 it goes to page 3 and then stops
    ''' there.
    ''' </summary>
    Private Sub ShowNextPageCommand_Handler(obj As Object)
        If currentPage < TotalPages Then
            currentPage = currentPage + 1
            displayCurrentPageParticipants()
        End If

    End Sub

    ''' <summary>
    ''' Moves back one page unless already on page 1.
    ''' </summary>
    Private Sub ShowPreviousPageCommand_Handler(obj As Object)
        If currentPage <> 1 Then
            currentPage = currentPage - 1
            displayCurrentPageParticipants()
        End If

    End Sub
    ''' <summary>
    ''' Keeps at most ten recent names with the newest last; a repeated name is moved to the end
    ''' rather than added twice, e.g. adding a new name to ten drops index 0, while re-adding an
    ''' existing one keeps the count at ten.
    ''' </summary>
    Public Sub AddRecentMotionMember(newMotion As String)
        ' Check if the string is not null or empty
        If Not String.IsNullOrEmpty(newMotion) Then

            ' If the list already contains the same string, remove it
            If motionList.Contains(newMotion) Then
                motionList.Remove(newMotion)
            End If

            ' Add the new string to the list
            motionList.Add(newMotion)

            ' Check if the list size exceeds 10
            If motionList.Count > 10 Then
                ' Remove the first string (queue behavior)
                motionList.RemoveAt(0)
            End If
            ' Refresh the collection with the updated list
            RecentMotionMembers.Clear()
            ' The collection is refilled item by item so the bound list keeps the same instance
            ' and shows the new order.
            For Each item In motionList
                RecentMotionMembers.Add(item)
            Next
            ' The new name becomes the selection, and both lists are sent out so a saved copy
            ' always holds motion and second together.
            MotionSelectedItem = newMotion
            ' Raise the event to save motion and second queue
            RaiseEvent SaveMotionMembersDataLocally(motionList, secondMemberList)
        End If
    End Sub

    ''' <summary>
    ''' Same queue rules as AddRecentMotionMember, applied to the seconders' list and its selection.
    ''' </summary>
    Public Sub AddRecentSecondMember(newSecond As String)
        ' Check if the string is not null or empty
        If Not String.IsNullOrEmpty(newSecond) Then

            ' If the list already contains the same string, remove it
            If secondMemberList.Contains(newSecond) Then
                secondMemberList.Remove(newSecond)
            End If

            ' Add the new string to the list
            secondMemberList.Add(newSecond)

            ' Check if the list size exceeds 10
            If secondMemberList.Count > 10 Then
                ' Remove the first string (queue behavior)
                secondMemberList.RemoveAt(0)
            End If
            ' Refresh the collection with the updated list
            RecentSecondMembers.Clear()
            For Each item In secondMemberList
                RecentSecondMembers.Add(item)
            Next

            SecondSelectedItem = newSecond
            ' Raise the event to save motion and second queue
            RaiseEvent SaveMotionMembersDataLocally(motionList, secondMemberList)
        End If
    End Sub
    ''' <summary>
    ''' Moves or appends the item to the end of the motion list and raises the save event; unlike
    ''' AddRecentMotionMember it does not trim to ten, refresh RecentMotionMembers or change the
    ''' selection, and it does not check for empty text.
    ''' </summary>
    Public Sub updateMotionMember(motionItem As String)
        ' If the list already contains the same string, remove it
        If motionList.Contains(motionItem) Then
            motionList.Remove(motionItem)
        End If


        ' Add the new string to the end of the list
        motionList.Add(motionItem)

        ' Raise the event to save motion and second queue
        RaiseEvent SaveMotionMembersDataLocally(motionList, secondMemberList)

    End Sub

    ''' <summary>
    ''' Seconder counterpart of updateMotionMember, with the same move-to-end behaviour and no
    ''' trimming or UI refresh.
    ''' </summary>
    Public Sub updateSecondMember(motionItem As String)
        ' If the list already contains the same string, remove it
        If secondMemberList.Contains(motionItem) Then
            secondMemberList.Remove(motionItem)
        End If


        ' Add the new string to the end of the list
        secondMemberList.Add(motionItem)

        ' Raise the event to save motion and second queue
        RaiseEvent SaveMotionMembersDataLocally(motionList, secondMemberList)

    End Sub
    ''' <summary>
    ''' Stores the shared hardware manager; it must be set before OpenOflinePolling,
    ''' ClosePreVoteCommand_Handler in offline or hybrid mode, or a polling tick runs.
    ''' </summary>
    Public Sub SetHardwareManager(ByRef hardwareManagerobj As HardwarePollingManager.HardwarePollingManager)
        MyHardwarePollingManager = hardwareManagerobj

    End Sub
    ''' <summary>
    ''' Assigning the WithEvents field attaches any Handles-based handlers to the new proxy.
    ''' </summary>
    Public Sub setHubProxy(OperatorPollHubProxy As PollHubProxy)
        OperatorHubProxy = OperatorPollHubProxy
    End Sub
    ''' <summary>
    ''' Starts hardware polling for the pre-vote: subscribes to keypad responses, starts the
    ''' one-second view timer, then opens the poll on the manager.
    ''' </summary>
    Public Sub OpenOflinePolling()
        'Setup Event Handlers
        RemoveHandler MyHardwarePollingManager.KeypadResponseReceived, AddressOf OnKeypadResponseReceived
        ' Removing first keeps a second call from subscribing OnKeypadResponseReceived twice,
        ' which would count each keypad press twice.
        AddHandler MyHardwarePollingManager.KeypadResponseReceived, AddressOf OnKeypadResponseReceived

        'Timer that updates the main view
        PollingViewUpdateTimer = New DispatcherTimer
        ' Each tick pulls the open poll's responses, and in demo mode feeds them through
        ' OnKeypadResponseReceived.
        PollingViewUpdateTimer.Interval = New TimeSpan(0, 0, 1) '1 second delay on polling timer
        PollingViewUpdateTimer.Start()
        MyHardwarePollingManager.OpenPolling(3) 'signal for 3 sec max flash rate for speaker keypad (should receive about 25 response a second)

    End Sub
    ''' <summary>
    ''' Routes one keypad press: presses from online participants that are in the None or LowBattery
    ''' state go through OnlineResponseReceived by serial number, and presses from offline
    ''' participants are toggled here.
    ''' </summary>
    Private Sub OnKeypadResponseReceived(hardwareResponse As HardwarePollingManager.Response)
        ' Offline vote will simulate online vote first and update the UI 
        'Goto screen to see if the user is already voted
        Dim isOnlineParticipantsInVote = AllParticipantsList.Where(Function(p) (p.ActiveState = GridParticipant.ActiveStateEnumeration.None OrElse p.ActiveState = GridParticipant.ActiveStateEnumeration.LowBattery) AndAlso p.IsOnlineParticipant = True).ToList()

        ' Online participants are matched by their KeypadID against the response's KeypadID.
        Dim MyParticipant = isOnlineParticipantsInVote.FirstOrDefault(Function(p) p.KeypadID = hardwareResponse.KeypadID) ' must be use mac address  not KeypadID
        If (MyParticipant IsNot Nothing) Then

            ' OnlineResponseReceived refreshes the display pages itself, so the refresh below runs
            ' only for the offline branch.
            OnlineResponseReceived(MyParticipant.KeypadSerialNumber, hardwareResponse.SelectedAnswerOrdinal)
        Else
            ' Offline participants are matched by comparing their KeypadSerialNumber with the
            ' response's KeypadID; presses from keypads that match no one change nothing.
            If AllParticipantsList.Any(Function(x) x.IsOnlineParticipant = False AndAlso x.KeypadSerialNumber = hardwareResponse.KeypadID) Then 'run with this guy
                MyParticipant = AllParticipantsList.FirstOrDefault(Function(x) x.IsOnlineParticipant = False AndAlso x.KeypadSerialNumber = hardwareResponse.KeypadID)
                ' Toggle rule for a participant who already voted: pressing the same answer again
                ' withdraws the vote, and pressing a different one switches it, e.g. 2 then 2
                ' removes them with ordinal 0, while 2 then 3 keeps them with ordinal 3.
                If VotedParticipants.Any(Function(x) x.IsOnlineParticipant = False AndAlso x.KeypadSerialNumber = hardwareResponse.KeypadID.ToString()) And MyParticipant IsNot Nothing Then
                    If MyParticipant.SelectedAnswerOrdinal = hardwareResponse.SelectedAnswerOrdinal Then 'Is the same ordinal then remove - to change ordinal must be removed first
                        MyParticipant.SelectedAnswerOrdinal = 0
                        VotedParticipants.Remove(MyParticipant)
                    Else 'This will change their ordinal
                        MyParticipant.SelectedAnswerOrdinal = hardwareResponse.SelectedAnswerOrdinal
                    End If
                Else
                    ' First press from this participant adds them to the voted list with the
                    ' chosen answer.
                    VotedParticipants.Add(MyParticipant)
                    MyParticipant.SelectedAnswerOrdinal = hardwareResponse.SelectedAnswerOrdinal
                End If
            End If

            ' Recomputes the pages after the change so DisplayParticipants matches
            ' VotedParticipants.
            CheckForDisplayParticipants()
        End If
    End Sub
    ''' <summary>
    ''' Applies an online participant's answer with the same toggle rule as offline keypads; called
    ''' from OnKeypadResponseReceived and usable for votes from the hub, with the participant
    ''' identified by serial number.
    ''' </summary>
    Public Sub OnlineResponseReceived(ByVal participantKey As String, ByVal ans As Integer)
        ' Check online
        Dim MyParticipant = AllParticipantsList.FirstOrDefault(Function(x) x.IsOnlineParticipant = True AndAlso x.KeypadSerialNumber = participantKey)
        ' Only participants flagged as online are matched here, so an offline participant's serial
        ' passed in has no effect.
        If (MyParticipant IsNot Nothing) Then 'Do not allow online participants offline keypad responses to reg
            'Goto screen to see if the user is already voted

            If (VotedParticipants.Any(Function(x) x.IsOnlineParticipant = True AndAlso x.KeypadSerialNumber = participantKey) And MyParticipant IsNot Nothing) Then

                'Check self if can remove on Online So the UI will remove tick mark

                Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub()
                                                                                                ' Runs on the UI thread because VotedParticipants
                                                                                                ' and the ordinal are bound to the view; same answer
                                                                                                ' twice withdraws the vote, a different answer
                                                                                                ' replaces it.
                                                                                                If MyParticipant.SelectedAnswerOrdinal = ans Then 'Is the same ordinal then remove - to change ordinal must be removed first
                                                                                                    MyParticipant.SelectedAnswerOrdinal = 0
                                                                                                    VotedParticipants.Remove(MyParticipant)
                                                                                                Else 'This will change their ordinal
                                                                                                    MyParticipant.SelectedAnswerOrdinal = ans
                                                                                                End If

                                                                                            End Sub))
            Else
                ' New voter: added on the UI thread together with their answer.
                Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub()

                                                                                                VotedParticipants.Add(MyParticipant)
                                                                                                MyParticipant.SelectedAnswerOrdinal = ans

                                                                                            End Sub))
            End If
        End If
        ' Refreshes the pages even when no participant matched, which leaves the display unchanged
        ' in that case.
        CheckForDisplayParticipants()
    End Sub
    ''' <summary>
    ''' Withdraws an online participant's vote by serial number, removing them on the UI thread and
    ''' resetting their ordinal to 0; unknown or not-yet-voted serials change nothing.
    ''' </summary>
    Public Sub OnlineResponseRemoved(ByVal participantKey As String)
        If AllParticipantsList.Any(Function(x) x.IsOnlineParticipant = True AndAlso x.KeypadSerialNumber = participantKey) Then
            'Goto screen to see if the user is already voted
            Dim MyParticipant = AllParticipantsList.FirstOrDefault(Function(x) x.IsOnlineParticipant = True AndAlso x.KeypadSerialNumber = participantKey)
            If (VotedParticipants.Any(Function(x) x.IsOnlineParticipant = True AndAlso x.KeypadSerialNumber = participantKey) And MyParticipant IsNot Nothing) Then

                ' The removal and ordinal reset are marshalled to the dispatcher because the
                ' collection is bound to the view.
                Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub()
                                                                                                VotedParticipants.Remove(MyParticipant)
                                                                                                MyParticipant.SelectedAnswerOrdinal = 0
                                                                                            End Sub))
            End If
        End If

        CheckForDisplayParticipants()

    End Sub
    ''' <summary>
    ''' Runs on the dispatcher every second while offline polling is open.
    ''' </summary>
    Private Sub PollingViewUpdateTimer_Tick(sender As Object, e As EventArgs) Handles PollingViewUpdateTimer.Tick
        SyncLock _PollingResponses
            ' The field is replaced by the manager's fresh list on each tick.
            _PollingResponses = MyHardwarePollingManager.GetAllResponsesForOpenPoll(50)
            ' Outside demo mode responses arrive through the KeypadResponseReceived event instead,
            ' so they are not replayed here.
            If MyHardwarePollingManager.DemoMode Then
                For Each r As HardwarePollingManager.Response In _PollingResponses
                    OnKeypadResponseReceived(r)
                Next
            End If
        End SyncLock
    End Sub
    ''' <summary>
    ''' The list object itself is stored, so changes made here to participants are seen by whoever
    ''' supplied the list.
    ''' </summary>
    Public Sub SetParticipantsList(participantsList As List(Of GridParticipant))
        AllParticipantsList = participantsList

    End Sub
    ''' <summary>
    ''' Restores saved motion and second lists; an empty or Nothing list leaves the current one in
    ''' place, and the newest entry (last item) becomes the selection.
    ''' </summary>
    Public Sub UpdateMotionLists(motionList As List(Of String), secondList As List(Of String))
        If motionList IsNot Nothing AndAlso motionList.Count > 0 Then
            ' The caller's list object is kept and later mutated by the add and update methods.
            Me.motionList = motionList
            RecentMotionMembers = New ObservableCollection(Of String)(motionList)
            ' With a saved list of three names, index 2, the most recent, is selected.
            MotionSelectedItem = Me.motionList(Me.motionList.Count - 1)
        End If
        If secondList IsNot Nothing AndAlso secondList.Count > 0 Then
            secondMemberList = secondList
            RecentSecondMembers = New ObservableCollection(Of String)(secondList)
            SecondSelectedItem = secondMemberList(secondMemberList.Count - 1)
        End If
    End Sub

    ''' <summary>
    ''' Restores a saved countdown value both as the reset target and as the shown time; empty input
    ''' is ignored.
    ''' </summary>
    Public Sub setTimerSavedValues(timeVal As String)
        If Not String.IsNullOrEmpty(timeVal) Then
            LastTimerUsed = timeVal
            timerString = timeVal
        End If
    End Sub

    ''' <summary>
    ''' Clears every vote on the UI thread, telling the hub about each online participant before
    ''' removing them locally.
    ''' </summary>
    Private Sub ClearAllCommand_Handler()
        Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub()
                                                                                        ' ToList takes a snapshot so items can be removed
                                                                                        ' from VotedParticipants while looping; removing
                                                                                        ' while enumerating the live query would throw.
                                                                                        For Each item In VotedParticipants.Where(Function(x) x.IsOnlineParticipant).ToList
                                                                                            OperatorHubProxy.RemoveParticipantVoteForSpeakerQueue(item.KeypadSerialNumber)
                                                                                            VotedParticipants.Remove(item)
                                                                                        Next

                                                                                        ' Offline votes exist only here, so they are removed
                                                                                        ' without any hub call.
                                                                                        For Each item In VotedParticipants.Where(Function(x) x.IsOnlineParticipant = False).ToList
                                                                                            VotedParticipants.Remove(item)
                                                                                        Next

                                                                                    End Sub))
        ' Runs after the dispatcher work, so the pages are rebuilt from the emptied list and page
        ' 1 is shown.
        CheckForDisplayParticipants()

    End Sub

    ''' <summary>
    ''' The clear button of one voted participant; the command parameter is its keypad serial number.
    ''' </summary>
    Private Sub ClearParticipantCommand_Handler(keypadId As Object)
        ' The command parameter is converted to text and treated as a keypad serial number.
        RemoveResponse(CStr(keypadId))
    End Sub

    ''' <summary>
    ''' Removes one voted participant by serial number; for an online participant the hub is told
    ''' first, so the speaker queue also drops the vote.
    ''' </summary>
    Public Sub RemoveResponse(keypadid As String)
        Dim MyParticipant = VotedParticipants.FirstOrDefault(Function(x) x.KeypadSerialNumber = keypadid)
        ' The online branch removes directly, while the offline branch removes on the dispatcher;
        ' both then rebuild the pages.
        If MyParticipant.IsOnlineParticipant Then
            OperatorHubProxy.RemoveParticipantVoteForSpeakerQueue(MyParticipant.KeypadSerialNumber)
            VotedParticipants.Remove(MyParticipant)
        Else
            Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub()
                                                                                            VotedParticipants.Remove(MyParticipant)
                                                                                        End Sub))
        End If
        CheckForDisplayParticipants()

    End Sub
    ''' <summary>
    ''' The button text is the state: "Start" begins counting down from the shown time, anything
    ''' else pauses it.
    ''' </summary>
    Public Sub StartTimerCommand_Handler()
        If buttonVal = "Start" Then
            'save the last used a countdown  
            LastTimerUsed = timerString
            ' The value is remembered before it is normalised, so reset restores exactly what was
            ' shown, e.g. "45" rather than "00 : 45"; pressing Start again after a pause at "01 :
            ' 30" makes "01 : 30" the new reset value.
            RaiseEvent SaveLastTimerValue(timerString)
            buttonVal = "Stop"
            ' A new timer is built on each Start; the stopped one from a pause is not reused.
            CountDownTimer = New DispatcherTimer

            ' Removing before adding guarantees a single CountDownTick subscription on this timer.
            RemoveHandler CountDownTimer.Tick, AddressOf CountDownTick
            AddHandler CountDownTimer.Tick, AddressOf CountDownTick

            ' Input without a colon is read as seconds, e.g. "45" becomes "00 : 45".
            If (timerString.Split(":").Length < 2) Then
                timerString = "00 : " & timerString.ToString
            End If

            ' One-second ticks, each taking one second off the shown time.
            CountDownTimer.Interval = New TimeSpan(0, 0, 1)
            CountDownTimer.Start()
        Else
            ' Pausing leaves timerString at the remaining time.
            buttonVal = "Start"
            CountDownTimer.Stop()
        End If
    End Sub
    ''' <summary>
    ''' Shows only recent motion names containing the text, using the VB Like operator with "*" on
    ''' both sides; leading spaces are dropped, empty text restores the full list, and characters
    ''' such as ?, # or [ in the text act as pattern characters.
    ''' </summary>
    Public Sub FilterMotionItems(filterText As String)
        filterText = filterText.TrimStart()
        ' Matching follows the file's Option Compare setting for case.
        Dim filteredMotions = motionList.Where(Function(x) x Like "*" & filterText & "*").ToList()
        RecentMotionMembers.Clear()
        For Each item In filteredMotions
            RecentMotionMembers.Add(item)
        Next
    End Sub
    ''' <summary>
    ''' Seconder counterpart of FilterMotionItems, filtering secondMemberList into
    ''' RecentSecondMembers.
    ''' </summary>
    Public Sub FilterSecondItems(filterText As String)
        filterText = filterText.TrimStart()
        Dim filteredMotions = secondMemberList.Where(Function(x) x Like "*" & filterText & "*").ToList()
        RecentSecondMembers.Clear()
        For Each item In filteredMotions
            RecentSecondMembers.Add(item)
        Next
    End Sub


    ''' <summary>
    ''' Parses "mm : ss" from the shown text and takes one second off each tick, stopping and
    ''' resetting the button when it reaches zero.
    ''' </summary>
    Private Sub CountDownTick(sender As Object, e As EventArgs)
        'lower timer by 1 sec each tick
        Dim timerParts() As String = timerString.Split(":")

        ' Minutes come from the text before the colon and seconds from the text after it.
        Dim minutes As Integer = timerParts(0)
        Dim seconds As Integer = timerParts(1)
        ' At "00 : 00" the timer stops on the next tick and the button returns to Start.
        If minutes = 0 And seconds = 0 Then
            CountDownTimer.Stop()
            buttonVal = "Start"
            Exit Sub
        End If
        ' Borrowing: "01 : 00" becomes "00 : 59", and "02 : 15" becomes "02 : 14".
        seconds -= 1

        ' Seconds above 59 are not normalised, e.g. "00 : 90" simply counts down to "00 : 89".
        If seconds < 0 Then
            seconds = 59
            If minutes > 0 Then
                minutes -= 1
            Else
                minutes = 0
            End If
        End If
        ' Rewrites the time with two digits each, in the same "mm : ss" form the parser splits.
        timerString = minutes.ToString("00") & " : " & seconds.ToString("00")
    End Sub
    ''' <summary>
    ''' Checks timer input before use, raising a toast with a 3000 duration value and returning
    ''' False when it is rejected.
    ''' </summary>
    Public Function validateTimmerValue(Timervalue As String) As Boolean
        Dim result As Boolean = True
        ' Empty or Nothing input is rejected.
        If String.IsNullOrEmpty(Timervalue) Then
            result = False
            RaiseEvent ShowToastMessagePreVote("Enterded Value is Invalid", "Invalid", 3000)
        Else
            Dim timerParts() As String = Timervalue.Split(":")
            ' Text without a colon must be numeric as a whole, e.g. "45" passes and "4x" fails.
            If timerParts.Length < 2 Then
                If Not IsNumeric(timerParts(0)) Then
                    RaiseEvent ShowToastMessagePreVote("Enterded Value is Invalid", "Invalid", 3000)

                    result = False
                End If
            Else
                ' With a colon, the parts before and after it must each be numeric; any further
                ' colon-separated parts are not checked.
                If Not IsNumeric(timerParts(0)) Or Not IsNumeric(timerParts(1)) Then
                    RaiseEvent ShowToastMessagePreVote("Enterded Value is Invalid", "Invalid", 3000)

                    result = False
                End If
            End If

        End If
        Return result
    End Function
    ''' <summary>
    ''' Stops a running countdown, if one was ever started, and shows the last value Start saved.
    ''' </summary>
    Private Sub ResetTimerCommand_Handler(obj As Object)
        If (CountDownTimer IsNot Nothing) Then
            CountDownTimer.Stop()
            buttonVal = "Start"
        End If

        timerString = LastTimerUsed

    End Sub
    ''' <summary>
    ''' Clears the voice-vote choice, closes the pre-vote (which shuts hardware polling in offline
    ''' or hybrid mode), and only then asks for the poll on the current question, so the pre-vote
    ''' poll is closed before the new one opens.
    ''' </summary>
    Private Sub StartVotingCommand_Handler(obj As Object)
        result_status = "none"
        ClosePreVoteCommand_Handler(obj)
        RaiseEvent InitializPollingforCurrentQuestion(index)
    End Sub
    ''' <summary>
    ''' Toggles the voice-vote option: choosing the selected option again goes back to "none",
    ''' choosing another option replaces it.
    ''' </summary>
    Private Sub VoiceVoteOptionSelectedCommand_Handler(param As String)

        If result_status = param Then
            result_status = "none"
        Else
            result_status = param
        End If

    End Sub
    ''' <summary>
    ''' Closes the screen; polling is shut down only if the question has not already been polled,
    ''' and PreVoteClosed is raised in every case.
    ''' </summary>
    Private Sub ClosePreVoteCommand_Handler(obj As Object)
        If Not isAlreadyPolled Then
            ' Offline and hybrid modes both use the hardware manager, so both stop the view timer
            ' and close the hardware poll.
            If PollingType = polltype.Ofline Or PollingType = polltype.Hybrid Then


                If (PollingViewUpdateTimer IsNot Nothing) Then
                    PollingViewUpdateTimer.Stop()
                End If
                MyHardwarePollingManager.ClosePolling()
            End If
            ' Online mode has no hardware poll to close and only clears the voice-vote choice.
            If PollingType = polltype.Online Then
                result_status = "none"
            End If
        End If


        RaiseEvent PreVoteClosed()
    End Sub

    ''' <summary>
    ''' Rebuilds DisplayParticipants after any change to VotedParticipants: up to 15 voters are all
    ''' shown on one page, more are split into pages of 15.
    ''' </summary>
    Private Sub CheckForDisplayParticipants()
        ' Page count rounds up, e.g. 32 voters give Ceiling(32 / 15) = 3 pages.
        TotalPages = Math.Ceiling(VotedParticipants.Count / 15)
        ' Above 15 voters the current page is kept and redrawn; at 15 or fewer the page count and
        ' current page are set back to 1.
        If VotedParticipants.Count > 15 Then
            displayCurrentPageParticipants()


        Else
            ' Overrides the computed count so an empty list still shows one page rather than zero.
            TotalPages = 1
            currentPage = 1
            Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub()
                                                                                            DisplayParticipants.Clear()
                                                                                        End Sub))
            For Each item In VotedParticipants
                Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub()
                                                                                                DisplayParticipants.Add(item)
                                                                                            End Sub))
            Next

        End If
    End Sub
    ''' <summary>
    ''' Copies the current page's slice of VotedParticipants into DisplayParticipants on the UI
    ''' thread.
    ''' </summary>
    Private Sub displayCurrentPageParticipants()
        ' Zero-based index of the first entry on the page, e.g. page 3 starts at (3 - 1) * 15 =
        ' 30.
        Dim initStart As Integer = (currentPage - 1) * 15
        ' Last index is 14 past the start unless the list ends sooner, e.g. with 32 voters page 1
        ' ends at 14 and page 3 at 31.
        Dim initEnd As Integer = If(((initStart + 14) < VotedParticipants.Count), initStart + 14, VotedParticipants.Count - 1)
        Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub()
                                                                                        DisplayParticipants.Clear()
                                                                                    End Sub))
        ' Each index is added through its own dispatcher call; the loop variable is a fresh
        ' variable per iteration, so each call adds its own entry.
        For i As Integer = initStart To initEnd
            Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub()
                                                                                            DisplayParticipants.Add(VotedParticipants(i))

                                                                                        End Sub))
        Next
    End Sub

End Class
