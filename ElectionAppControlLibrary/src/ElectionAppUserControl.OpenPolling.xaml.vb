' Drives the election control's participant paging and the opening of a poll. Participant pages
' are cut from MyParticipants and pushed to the list boxes on the UI dispatcher, with the page
' counters kept in step. Opening a vote moves the active slide ordinal forward and registers the
' slide with the single- or multi-vote data manager. It then starts online, hardware or local
' polling depending on the session mode. The local poll service keeps one session under key "0",
' which the pre-voted save and update methods also read back and rewrite.
Imports System.ComponentModel
Imports System.Timers
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports CloudVotePathsLocator
Imports LoggingLibrary
Imports PollHubProxyForWPF
Imports PollModels
Imports PollServiceLibrary
Imports CloudVoteAPIClientLibrary
Imports Newtonsoft.Json
Imports CloudVoteAPIViewModels
Imports Xceed.Wpf.Toolkit
Imports System.IO
Imports Path = System.IO.Path
Imports System.Windows.Markup.Primitives
Imports System.Windows.Controls.Primitives

Partial Public Class ElectionAppUserControl
    Inherits UserControl
    Implements INotifyPropertyChanged

#Region "Load 10 Participents"

    ''' <summary>
    ''' Shows one page of MyParticipants from a 1-based ordinal. With 25 participants, first 11 and
    ''' size 10 gives Skip 10 Take 10, which is participants 11 to 20. First 21 gives 21 to 25. A
    ''' first ordinal of 0, or one past the count, leaves the list empty, so both list boxes are
    ''' cleared. Groups grids are left alone here.
    ''' </summary>
    Public Sub LoadParticipantView(FirstParticipantOrdinalToDisplay As Integer, NumberOfParticipantsToDisplay As Integer, Optional updateOPPageNumber As Boolean = False)
        If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantGroupsGrid Then Return
        _LogerTest.LogInformation("LoadParticipantView()", "Start")
        Dim SourceCount = MyParticipants.Count
        Dim LastParticipantOrdinalToDisplay = Math.Min(FirstParticipantOrdinalToDisplay - 1 + NumberOfParticipantsToDisplay, SourceCount)
        Dim TheseParticipantsToDisplay As New List(Of GridParticipant)
        If FirstParticipantOrdinalToDisplay > 0 AndAlso FirstParticipantOrdinalToDisplay <= SourceCount Then
            TheseParticipantsToDisplay = (From p In MyParticipants Skip FirstParticipantOrdinalToDisplay - 1 Take NumberOfParticipantsToDisplay).ToList
        End If

        ' Both list boxes get the same list instance, and the assignment runs on the dispatcher so
        ' the method can be called from non-UI threads.
        Application.Current.Dispatcher.Invoke(Sub()

                                                  Me.DisplableParticipantsListBox.ItemsSource = TheseParticipantsToDisplay
                                                  Me.ParticipantsgridControl.ParticipantListBox.ItemsSourceData = TheseParticipantsToDisplay
                                              End Sub)
        ' Grouping is re-checked on the new page before answer selection is redrawn, so the
        ' selection refresh sees the final item source.
        CheckAnswersGrouping(True)
        Application.Current.Dispatcher.Invoke(Sub()
                                                  UpdateParticipantsListboxAnswerSelection()
                                              End Sub)
        _LogerTest.LogInformation("LoadParticipantView()", "End")
    End Sub


    ''' <summary>
    ''' Rebuilds the current page from the FirstParticipantOrdinalToDisplay and
    ''' NumberOfParticipantsToDisplay properties without any grouping. The index bounds check drops
    ''' slots beyond the list, so a last page that is only partly filled yields fewer items rather
    ''' than an exception.
    ''' </summary>
    Private Sub RemoveGrouping()
        Dim TheseParticipantsToDisplay As New List(Of GridParticipant)
        Dim FirstParticipantIndex As Integer = FirstParticipantOrdinalToDisplay - 1
        Dim LastParticipantIndex As Integer = FirstParticipantIndex + NumberOfParticipantsToDisplay - 1
        For i = FirstParticipantIndex To LastParticipantIndex
            If i >= 0 AndAlso i < MyParticipants.Count Then
                TheseParticipantsToDisplay.Add(MyParticipants(i))
            End If
        Next


        Application.Current.Dispatcher.Invoke(Sub()
                                                  Me.ParticipantsgridControl.ParticipantListBox.ItemsSourceData = TheseParticipantsToDisplay
                                                  Me.DisplableParticipantsListBox.ItemsSource = TheseParticipantsToDisplay
                                              End Sub)
    End Sub
    Private Sub RemoveGroupingHandler(sender As Object, e As RoutedEventArgs)
        RemoveGrouping()
    End Sub

    ''' <summary>
    ''' Rebinds the operator panel only for grids without answer text; the answer grids are handled
    ''' by ResetParticipantAnswerOPSource. The groups grid builds its own source instead of using
    ''' the list passed in.
    ''' </summary>
    Public Sub ResetOperatorPanelSource(displayParticipants As BindingList(Of GridParticipant))
        If CurrentGridType <> ElectionAppEnums.VotingGridTypeEnum.AnswersGrid AndAlso CurrentGridType <> ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid Then
            If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantGroupsGrid Then
                SetParticipantListBoxSourceForParticipantGroupGrid()
            Else
                Application.Current.Dispatcher.Invoke(Sub()
                                                          ' Clearing ItemsSource first makes WPF regenerate
                                                          ' items even when the same list instance is passed
                                                          ' again, because setting a dependency property to
                                                          ' its current value raises no change.
                                                          Me.ParticipantListBox.ItemsSource = Nothing
                                                          Me.ParticipantListBox.ItemsSource = displayParticipants
                                                      End Sub)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of ResetOperatorPanelSource for the answers and participant-answers grids, using
    ''' the same clear-then-assign rebind on the ParticipantAnswers panel.
    ''' </summary>
    Public Sub ResetParticipantAnswerOPSource(displayParticipants As BindingList(Of GridParticipant))
        If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid OrElse CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid Then
            Application.Current.Dispatcher.Invoke(Sub()
                                                      Me.ParticipantAnswers.ParticipantListBox.ItemsSource = Nothing
                                                      Me.ParticipantAnswers.ParticipantListBox.ItemsSource = displayParticipants
                                                  End Sub)
        End If
    End Sub


    Private Sub DisplayFirstPageOfParticipants()
        Try
            CurrentPage = 1
            ' UpdatePageStatus clamps an ordinal of 0 up to 1, so page 1 and the "1/N" label are
            ' set before the view loads.
            UpdatePageStatus(0)
            LoadParticipantView(FirstParticipantOrdinalToDisplay, NumberOfParticipantsToDisplay, False)
        Catch ex As Exception
            HandleException(ex, "DisplayFirstPageOfParticipants()", False)
        End Try
    End Sub


    ''' <summary>
    ''' Moves back one page and stops at page 1. Going back from page 1 changes nothing and skips
    ''' the reload.
    ''' </summary>
    Public Sub DisplayPreviousPageOfParticipants()
        Dim LastPage As Integer = CurrentPage
        CurrentPage = If(CurrentPage - 1 = 0, 1, (CurrentPage - 1))
        If LastPage > 1 Then
            LoadParticipantView(FirstParticipantOrdinalToDisplay, NumberOfParticipantsToDisplay, False)
        End If
    End Sub

    Private Function GetFirstParticipantOrdinalToDisplay() As Integer
        ' Converts the current page to its first 1-based ordinal. Page 3 with 10 per page gives 10
        ' * 2 + 1 = 21.
        Return NumberOfParticipantsToDisplay * (CurrentPage - 1) + 1
    End Function

    ''' <summary>
    ''' Recomputes TotalPages and CurrentPage from a 1-based ordinal, and updates the
    ''' "current/total" label. For example, 25 participants at 10 per page gives Ceiling(2.5) = 3
    ''' pages, and ordinal 11 gives (11 - 1) \ 10 + 1 = page 2. A page size of 0 is treated as 1,
    ''' and zero participants still counts as one page.
    ''' </summary>
    Public Sub UpdatePageStatus(FirstOrdinal As Integer)
        Try
            Dim PageSize As Integer = Math.Max(1, NumberOfParticipantsToDisplay)
            Dim PageCount As Integer = Math.Max(1, CInt(Math.Ceiling(TotalNumberOfParticipants / PageSize)))
            FirstOrdinal = Math.Max(1, FirstOrdinal)
            Dim PageOfFirstOrdinal As Integer = (FirstOrdinal - 1) \ PageSize + 1
            TotalPages = PageCount
            CurrentPage = Math.Min(PageCount, Math.Max(1, PageOfFirstOrdinal))
            ' The groups grid shows everything at once, so its label is fixed at one page.
            If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantGroupsGrid Then
                CurrentPageString = "1/1"
            Else
                CurrentPageString = String.Format("{0}/{1}", CurrentPage, TotalPages)
            End If
        Catch ex As Exception
            HandleException(ex, "UpdatePageStatus()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Moves forward one page unless already on the last page, where the page and the view stay
    ''' unchanged. Returns the last ordinal of the page size counted from
    ''' FirstParticipantOrdinalToDisplay. This can exceed the participant count on a short last
    ''' page.
    ''' </summary>
    Public Function DisplayNextPageOfParticipants(Optional updateOPPageNumber As Boolean = False) As Integer
        Dim LastPage As Integer = CurrentPage
        CurrentPage = If(CurrentPage + 1 > TotalPages, CurrentPage, (CurrentPage + 1))
        If LastPage < TotalPages Then
            LoadParticipantView(FirstParticipantOrdinalToDisplay, NumberOfParticipantsToDisplay, updateOPPageNumber)
        End If
        Return FirstParticipantOrdinalToDisplay + NumberOfParticipantsToDisplay - 1
    End Function

    ''' <summary>
    ''' Flips between showing keypad serial numbers and vote indicators. The two visibilities are
    ''' always set opposite to each other.
    ''' </summary>
    Private Sub ToggleKeypadNumberDisplay()
        Try

            If Me.KeypadSerialNumberVisibility = Visibility.Visible Then
                KeypadSerialNumberVisibility = Visibility.Collapsed
                VoteIndicatorVisibility = Visibility.Visible
            Else
                KeypadSerialNumberVisibility = Visibility.Visible
                VoteIndicatorVisibility = Visibility.Collapsed
            End If
        Catch ex As Exception
            Me.HandleException(ex, "ToggleKeypadNumberDisplay()", False)
        End Try
    End Sub

    ''' <summary>
    ''' While polling, this closes the poll. Otherwise only preload polls react: they go back to the
    ''' topic list if results are on screen, or else show the preload open view. An ad hoc poll that
    ''' is not running does nothing.
    ''' </summary>
    Public Sub TogglePollingView()
        Try
            If IsPolling Then
                ShowClosePollingView()
            ElseIf _PollType.Equals(PollingType.Preload) Then
                If IsPreloadResultShown Then
                    MoveBackToTopicList()
                Else
                    ShowOpenPollingView_Preload()
                End If
            End If

        Catch ex As Exception
            Me.HandleException(ex, "TogglePollingView()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Ad hoc open view: the title box is prefilled with the current VoteTitle and fully selected
    ''' so typing replaces it. OnOpenPolling later reads the title from this box.
    ''' </summary>
    Private Sub ShowOpenPollingView()
        UIMode = UIModeEnumeration.AdminMode
        OpenPollingTitleTextbox.Text = VoteTitle
        OpenPollingView.Visibility = Visibility.Visible
        OpenPollingTitleTextbox.Visibility = Visibility.Visible
        OpenPollingQuestionLbl.Visibility = Visibility.Visible
        OpenPollingTitleTextbox.Focus()
        OpenPollingTitleTextbox.SelectAll()
    End Sub

    ''' <summary>
    ''' Preload polls hide the title box and question label, because OnOpenPolling takes their title
    ''' from _PollQuestiontext rather than from the box.
    ''' </summary>
    Public Sub ShowOpenPollingView_Preload()
        UIMode = UIModeEnumeration.AdminMode
        OpenPollingTitleTextbox.Visibility = Visibility.Collapsed
        OpenPollingQuestionLbl.Visibility = Visibility.Collapsed
        OpenPollingView.Visibility = Visibility.Visible
    End Sub

    ''' <summary>
    ''' Same hidden title controls as ShowOpenPollingView_Preload, but the open-polling view's own
    ''' visibility is left as it is when resuming.
    ''' </summary>
    Public Sub ShowOpenPollingViewOnResume_Preload()
        UIMode = UIModeEnumeration.AdminMode
        OpenPollingTitleTextbox.Visibility = Visibility.Collapsed
        OpenPollingQuestionLbl.Visibility = Visibility.Collapsed
    End Sub

    Public Sub HideOpenPollingView_Preload()
        OpenPollingView.Visibility = Visibility.Collapsed
    End Sub

    Public Sub SetQuestionStateToInProgress()
        RaiseEvent PollingOpened()
    End Sub

    ''' <summary>
    ''' For ad hoc votes the given title goes into the title box, where OnOpenPolling picks it up as
    ''' VoteTitle. Passing -1 makes OnOpenPolling advance the active slide ordinal.
    ''' </summary>
    Public Sub OpenVote(ByVal IsAdhoc As Boolean, title As String)
        If IsAdhoc Then OpenPollingTitleTextbox.Text = title
        UIMode = UIModeEnumeration.PollingMode
        OnOpenPolling(-1)
    End Sub

    ''' <summary>
    ''' Reapplies stored responses to participants by matching KeypadID to KeypadSerialNumber. Every
    ''' participant with that serial number is updated. Nothing happens when no previous responses
    ''' were recorded, and the open view is then left visible.
    ''' </summary>
    Public Sub RestorePreviousOfflineResponsesAndStartHardware()
        If _PreviousPollingResponses IsNot Nothing Then
            Dim isAnswerWithText = CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Or CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid
            For Each response In _PreviousPollingResponses
                For Each participant In MyParticipants
                    If participant.KeypadSerialNumber = response.KeypadID Then
                        ' Answer grids keep the raw ordinal, and an ordinal above 0 counts as
                        ' voted. Other grids map 1 to For and 2 to Against, and every other value,
                        ' 0 included, to Abstain.
                        If isAnswerWithText Then
                            participant.SelectedAnswerOrdinal = response.SelectedAnswerOrdinal
                            participant.HasParticipantVoted = response.SelectedAnswerOrdinal > 0
                        Else

                            Select Case response.SelectedAnswerOrdinal
                                Case 1 'FOR
                                    participant.ResponseState = GridParticipant.ResponseStateEnumeration.VotedFor
                                Case 2 'AGAINST
                                    participant.ResponseState = GridParticipant.ResponseStateEnumeration.VotedAgainst
                                Case Else 'ABSTAIN
                                    participant.ResponseState = GridParticipant.ResponseStateEnumeration.VotedAbstain
                            End Select
                        End If
                    End If
                Next
            Next

            Me.OpenPollingView.Visibility = Visibility.Collapsed
        End If

    End Sub

    ''' <summary>
    ''' Opens a poll. It resets and starts the countdown, then either stops for a participant sync
    ''' or registers the slide, starts the update timer, opens online, hardware and/or local
    ''' polling, and switches the UI to polling mode. Exceptions are passed to HandleException and
    ''' not rethrown.
    ''' </summary>
    Public Sub OnOpenPolling(Optional activePollOrdinal As Integer = -1)
        Try
            CountdownVM.ResetCommand.Execute(Nothing)
            CountdownVM.StartCommand.Execute(Nothing)
            IsReviewing = False
            _ReviewQuestionState = Nothing
            ' isHybridResumed is raised only for this call and cleared at the end of the method.
            If IsHybrid And ResumeSession Then isHybridResumed = True
            ' An online session whose participants are not yet synced only shows the sync popup.
            ' No slide, timer or service call is started.
            If OnlineSession And Not isParticipantsSynced Then
                OpenPollingView.Visibility = Visibility.Collapsed
                ShowPopup(ElectionAppEnums.ElectionAppPopupType.SyncParticipantFirst)


            Else
                ' The next slide ordinal is always one past the current one. Only the default -1
                ' stores it back. Any other argument leaves _ActivePollSlideOrdinal unchanged,
                ' while the data managers and the log still use the incremented number.
                Dim PollOrdinal As Integer = _ActivePollSlideOrdinal + 1

                If activePollOrdinal = -1 Then
                    _ActivePollSlideOrdinal = PollOrdinal
                End If

                If CurrentMultiVoteSettings IsNot Nothing AndAlso CurrentMultiVoteSettings.IsEnabled Then
                    ' Removing before adding makes reopening the same ordinal rebuild that slide
                    ' with the current settings. When fixed votes are required the slide takes
                    ' exactly MaxVotes responses; otherwise it takes up to MaxVotes.
                    MyMultiVoteDataManager.RemoveSlide(PollOrdinal)
                    MyMultiVoteDataManager.AddSlide(PollOrdinal, CurrentMultiVoteSettings.MaxVotes,
                                                    CurrentMultiVoteSettings.AllowRepeatSelection,
                                                    If(CurrentMultiVoteSettings.IsFixedVotesRequired, Slide.MaxResponseTypeEnumeration.FixedResponses, Slide.MaxResponseTypeEnumeration.EqualOrLessThanMaxNumberOfResponses),
                                                    QuestionViewModel.currentQuestion.VotingRule.VoteOverwrite)
                Else
                    MySingleVoteDataManager.RemoveSlide(PollOrdinal)
                    MySingleVoteDataManager.AddSlide(PollOrdinal, True, QuestionViewModel.currentQuestion.VotingRule.VoteOverwrite)
                End If

                RecordPreviousPollingResponses()
                'Create a timmer to trigger the timmer-based ui update code
                PollingViewUpdateTimer = New DispatcherTimer
                ' CInt rounds the configured seconds, so for example 2.5 becomes 2 under banker's
                ' rounding. A new timer is created on every open.
                PollingViewUpdateTimer.Interval = New TimeSpan(0, 0, CInt(PollingViewUpdateTimerIntervalInSeconds))
                PollingViewUpdateTimer.Start()

                ' A follow-up ad hoc poll gets cloned grid settings and cloned participants, then
                ' returns to page 1.
                If _PollType.Equals(PollingType.Adhoc) AndAlso _IsLastPollAdhoc Then
                    _CurrentQuestionGridSettings = _CurrentQuestionGridSettings.Clone
                    SetParticipants(PollModels.GridParticipant.CloneList(MyParticipants.ToList), True)
                    Me.DisplayFirstPageOfParticipants()
                End If

                ResetParticipantVoteUiState(True, True, True)

                ForcedHideParticipantResponse = DelayedResults
                IsPreloadResultShown = False

                If _PollType.Equals(PollingType.Preload) Then
                    VoteTitle = _PollQuestiontext
                Else
                    VoteTitle = OpenPollingTitleTextbox.Text
                End If

                If _PollType = PollingType.Adhoc Then

                    RaiseEvent AddAdhocPollQuestion(CreateAdhocPollQuestion)
                End If

                If OnlineSession Then

                    If IsNothing(_MyPollingSession) Then InitializePollingSession()

                    If Not ResumeSession Then
                        ' A fresh online poll sends individual and group blocks together. A
                        ' resumed one only resends the group blocks.
                        RaiseEvent OpenPollOnline(GetBlockedParticipants)

                    Else
                        RaiseEvent UpdateBlockedGroupPartcipants(BlockedGroupParticipants)
                    End If
                ElseIf CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid OrElse CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid Then
                    ' Answer grids with more than 10 answers use the nine-choice keypad slide, and
                    ' 10 or fewer use four-choice. Hardware is opened with the answer count. Other
                    ' grids open 2 options, or 3 when the third answer is enabled.
                    If MyAnswersList.Count > 10 Then
                        MyHardwarePollingManager.ActiveSlideType = Slide.SlideTypeEnumeration.NineChoice
                    Else
                        MyHardwarePollingManager.ActiveSlideType = Slide.SlideTypeEnumeration.FourChoice
                    End If
                    MyHardwarePollingManager.OpenPolling(MyAnswersList.Count)
                Else
                    MyHardwarePollingManager.ActiveSlideType = Slide.SlideTypeEnumeration.FourChoice
                    If Enable3rdAnswerOption Then
                        MyHardwarePollingManager.OpenPolling(3)
                    Else
                        MyHardwarePollingManager.OpenPolling(2)
                    End If
                End If

                ' Hybrid sessions outside demo mode also open the hardware keypads, so they
                ' collect both online and hardware votes.
                If IsHybrid AndAlso Not MyHardwarePollingManager.DemoMode Then
                    If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid OrElse CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid Then
                        If MyAnswersList.Count > 10 Then
                            MyHardwarePollingManager.ActiveSlideType = Slide.SlideTypeEnumeration.NineChoice
                        Else
                            MyHardwarePollingManager.ActiveSlideType = Slide.SlideTypeEnumeration.FourChoice
                        End If
                        MyHardwarePollingManager.OpenPolling(MyAnswersList.Count)
                    Else
                        MyHardwarePollingManager.ActiveSlideType = Slide.SlideTypeEnumeration.FourChoice
                        If Enable3rdAnswerOption Then
                            MyHardwarePollingManager.OpenPolling(3)
                        Else
                            MyHardwarePollingManager.OpenPolling(2)
                        End If
                    End If
                End If

                TotalNumberOfParticipants = MyParticipants.Count

                ' The local poll service records the poll for offline non-demo sessions and for
                ' any hybrid session. The session is re-read by key so that changes saved
                ' elsewhere are picked up. If the key no longer resolves, a new session is
                ' created.
                If (Not IsDemoMode And Not OnlineSession) Or IsHybrid Then    ' If Im not in demo mode & not in OnlineSession
                    If IsNothing(_MyPollingSession) Then
                        InitializePollingSession()
                    Else
                        _MyPollingSession = _MyLocalPollService.GetPollingSession(MyLocalCredential, _MyPollingSession.SessionKey)

                        If IsNothing(_MyPollingSession) Then
                            InitializePollingSession()
                        ElseIf String.IsNullOrEmpty(_MyPollingSessionResourcesPath) Then
                            _MyPollingSessionResourcesPath = _MyLocalPollService.GetPollingSessionResourcesFolderAbsolutePath(MyLocalCredential, _MyPollingSession.SessionKey, "\")  'entire voting transaction (including resuming a previous transaction) are all contained in a single session
                        End If
                    End If
                    ' Only a new poll adds a slide. A resumed one reuses the slide already stored
                    ' for this ordinal. The slide image file is named from the ordinal, for
                    ' example Slide4.jpg for ordinal 4.
                    If Not ResumeSession Then

                        Dim slidePath = _MyPollingSessionResourcesPath & "\Slide" & _ActivePollSlideOrdinal & ".jpg"
                        CreateDirectoryPath(_MyPollingSessionResourcesPath & "\")
                        createLogoImage(slidePath)
                        If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Then
                            _MyPollingSession.Slides.Add(GetNewSlide(Me.MyAnswersList, CurrentMultiVoteSettings IsNot Nothing AndAlso CurrentMultiVoteSettings.IsEnabled)) 'Adds Cached answers 1, 2, 3, ...
                        Else
                            _MyPollingSession.Slides.Add(GetNewSlide(_CustomAnswerText1Str, _CustomAnswerText2Str, _CustomAnswerText3Str))
                        End If
                    End If
                    ' The updated session must be saved before OpenPolling so the service sees the
                    ' newly added slide for this ordinal.
                    _MyPollingSession = _MyLocalPollService.PutPollingSession(MyLocalCredential, _MyPollingSession.SessionKey, _MyPollingSession)

                    _MyLocalPollService.OpenPolling(MyLocalCredential, _MyPollingSession.SessionKey, _ActivePollSlideOrdinal)
                End If

                DisplableParticipantsListBox.Visibility = Visibility.Visible
                IsPolling = True
                OpenPollingView.Visibility = Visibility.Collapsed
                SetQuestionStateToInProgress()
                updatePollingStatusIndicator(IsPolling, False)
                ClearPolledResults()

                UIMode = UIModeEnumeration.PollingMode
                ShowSidebar = False

                StatusText = INPROGRESS

                RaiseEvent StartPreloadQuestionPolling(OnlineSession, IsAnonymous)

                LogPollingStatus(PollOrdinal)

                ' Previous responses are reapplied last, after ResetParticipantVoteUiState and
                ' ClearPolledResults have already cleared the display.
                RestorePreviousOfflineResponsesAndStartHardware()
            End If
            ' Takes the largest numeric keypad serial number. Non-numeric serials count as 0, and
            ' an empty participant list gives 50. For example, serials "12", "7" and "abc" give
            ' 12. This also runs when the method stopped early for a sync.
            Me.DemoVotesCount = Me.MyParticipants.Select(Function(p)
                                                             Dim output As Integer = 0
                                                             Return If(Integer.TryParse(p.KeypadSerialNumber, output), output, 0)
                                                         End Function).DefaultIfEmpty(50).Max

            isHybridResumed = False
        Catch ex As Exception
            HandleException(ex, "OnOpenPolling()", False)
        End Try
    End Sub


    ''' <summary>
    ''' Creates and activates a new ad hoc session, then stores its key locally as "0".
    ''' UpdatePreVotedPolledData and SavePreVotePolledData read the session back with that key. The
    ''' resources path is resolved after the key change, so it uses "0". Errors are passed to
    ''' HandleException and not rethrown, which can leave _MyPollingSession unset.
    ''' </summary>
    Public Sub InitializePollingSession()
        Try
            _MyPollingSession = _MyLocalPollService.CreateAdHocPollingSession(MyLocalCredential, APP_NAME, SessionName, PollingDataId)
            _MyLocalPollService.ActivatePollingSession(MyLocalCredential, _MyPollingSession.SessionKey)

            _MyPollingSession.SessionKey = "0"

            _MyPollingSessionResourcesPath = _MyLocalPollService.GetPollingSessionResourcesFolderAbsolutePath(MyLocalCredential, _MyPollingSession.SessionKey, "\")
            _MyPollingSession.SessionName = SessionName
        Catch ex As Exception
            HandleException(ex, "SetPollingSession()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites a slide of a poll that has already been voted on, and marks it as pre-voted and
    ''' resaved. The ordinal is 1-based, so ordinal 3 edits Slides(2). An ordinal outside the slide
    ''' list throws, and the exception goes to the handler. The service and credentials passed in
    ''' are installed only when none is set yet.
    ''' </summary>
    Public Sub UpdatePreVotedPolledData(pollService As PollService, creds As Credential, Topic As String, Notes As String, MotionSelectedItem As String, SecondSelectedItem As String,
                                        result_status As String, ordinal As Integer, initials As String, editorName As String)
        Try

            Dim log_message As String = ""
            If _MyLocalPollService Is Nothing Then
                SetPollServiceObj(pollService)
                SetAppCredentialsObj(creds)
            End If
            _MyPollingSession = _MyLocalPollService.GetPollingSession(MyLocalCredential, "0")
            Dim slide = _MyPollingSession.Slides(ordinal - 1)
            If slide IsNot Nothing Then
                slide.notes = Notes
                slide.MotionPersonName = MotionSelectedItem
                slide.SecondPersonName = SecondSelectedItem
                slide.PreVotedResult = result_status

                slide.PreVotedSlide = True
                slide.IsTopicResaved = True
                slide.EditorName = editorName
                slide.initials = initials
                ' The session is saved before the result update so that the service applies the
                ' result to the stored, edited slide.
                _MyPollingSession = _MyLocalPollService.PutPollingSession(MyLocalCredential, _MyPollingSession.SessionKey, _MyPollingSession)

                _MyLocalPollService.UpdatePolledQuestionResult(MyLocalCredential, _MyPollingSession.SessionKey, ordinal, result_status)


                log_message = Environment.NewLine & "********************Updating already polled Question***********************" & Environment.NewLine
                log_message = log_message & "Poll Ordinal : " & ordinal.ToString & Environment.NewLine
                log_message = log_message & "Topic Text : " & slide.Question.QuestionText & Environment.NewLine
                log_message = log_message & "Motion Person : " & MotionSelectedItem & ", Second Person : " & SecondSelectedItem & Environment.NewLine
                log_message = log_message & "result status : " & result_status & Environment.NewLine
                log_message = log_message & "Initials : " & initials & ", Editor Name : " & editorName & Environment.NewLine
                log_message = log_message & "IsAnonymous : " & IsAnonymous & Environment.NewLine
                log_message = log_message & "****************************************************************" & Environment.NewLine

                Me.LogInformation("UpdatePreVotedPolledData()", log_message)
            End If


        Catch ex As Exception
            HandleException(ex, "SetPollingSession()", False)
        End Try
    End Sub
    ''' <summary>
    ''' Adds a topic that was decided without live voting as the next slide. It advances the slide
    ''' ordinal, saves a slide built from the given fields and opens polling on it. It then commits
    ''' one response with answer ordinal 1 for every participant.
    ''' </summary>
    Public Sub SavePreVotePolledData(pollService As PollService, creds As Credential, Topic As String, Notes As String, MotionSelectedItem As String, SecondSelectedItem As String, result_status As String)
        Try

            Dim log_message As String = ""
            ' The ordinal is raised before anything is saved, so a failure further down still
            ' leaves it advanced.
            _ActivePollSlideOrdinal += 1
            If _MyLocalPollService Is Nothing Then
                SetPollServiceObj(pollService)
                SetAppCredentialsObj(creds)
            End If
            _MyPollingSession = _MyLocalPollService.GetPollingSession(MyLocalCredential, "0")
            ' A new session is started here when none exists. Otherwise the existing resources
            ' folder is reused.
            If IsNothing(_MyPollingSession) Then
                InitializePollingSession()
            End If

            ' The resources path is looked up only when it has not been set yet, so a path
            ' resolved earlier is reused.
            If String.IsNullOrEmpty(_MyPollingSessionResourcesPath) Then _MyPollingSessionResourcesPath = _MyLocalPollService.GetPollingSessionResourcesFolderAbsolutePath(MyLocalCredential, _MyPollingSession.SessionKey, "\")

            Dim slidePath = _MyPollingSessionResourcesPath & "\Slide" & _ActivePollSlideOrdinal & ".jpg"
            CreateDirectoryPath(_MyPollingSessionResourcesPath & "\")
            createLogoImage(slidePath)

            _MyPollingSession.Slides.Add(GetNewPreVoteSlide(Topic, Notes, MotionSelectedItem, SecondSelectedItem, result_status))
            _MyPollingSession = _MyLocalPollService.PutPollingSession(MyLocalCredential, _MyPollingSession.SessionKey, _MyPollingSession)

            _MyLocalPollService.OpenPolling(MyLocalCredential, _MyPollingSession.SessionKey, _ActivePollSlideOrdinal)
            RaiseEvent StartPreloadQuestionPolling(False, False)

            Dim responses As New Global.System.ComponentModel.BindingList(Of Response)
            For Each participant In MyParticipants
                ' Every participant is recorded with answer 1, whatever the result status passed
                ' in.
                Dim response As New Response With {.KeypadID = participant.KeypadSerialNumber, .SelectedAnswerOrdinal = 1, .ParticipantKey = participant.KeypadSerialNumberStr}
                responses.Add(response)
            Next

            _MyLocalPollService.RecordResponsesForPollOrdinal(MyLocalCredential, _MyPollingSession.SessionKey, 0, responses)
            _MyLocalPollService.CommitResponses(MyLocalCredential, _MyPollingSession.SessionKey, False)


            log_message = Environment.NewLine & "********************Saving Pre Polled Question Data***********************" & Environment.NewLine
            log_message = log_message & "Poll Ordinal : " & _ActivePollSlideOrdinal.ToString & Environment.NewLine
            log_message = log_message & "Topic Text : " & Topic & Environment.NewLine
            log_message = log_message & "Motion Person : " & MotionSelectedItem & ", Second Person : " & SecondSelectedItem & Environment.NewLine
            log_message = log_message & "result status : " & result_status & Environment.NewLine
            log_message = log_message & "Notes : " & Notes & Environment.NewLine
            log_message = log_message & "IsAnonymous : " & IsAnonymous & Environment.NewLine

            Me.LogInformation("SavePreVotePolledData()", log_message)
        Catch ex As Exception
            HandleException(ex, "SavePreVotePolledData", True)
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' Concatenates individual blocks, then group blocks. A participant blocked both ways appears
    ''' twice.
    ''' </summary>
    Public Function GetBlockedParticipants() As List(Of String)
        Dim BlockedParticipantsList As New List(Of String)
        BlockedParticipantsList.AddRange(BlockedParticipants)
        BlockedParticipantsList.AddRange(BlockedGroupParticipants)
        Return BlockedParticipantsList
    End Function

    Public Sub DisplayParticipantsListBox()
        Application.Current.Dispatcher.Invoke(Sub()
                                                  DisplableParticipantsListBox.Visibility = Visibility.Visible
                                              End Sub)
    End Sub

    ''' <summary>
    ''' After this reset, the next OnOpenPolling call with -1 uses ordinal 1.
    ''' </summary>
    Public Sub ResetPollSlideOrdinal()
        _ActivePollSlideOrdinal = 0
    End Sub

    ''' <summary>
    ''' Writes the embedded slide image to the given file path, which is a full .jpg name rather
    ''' than a folder. Failures are logged through HandleException, so slide creation carries on
    ''' without the image.
    ''' </summary>
    Private Sub createLogoImage(dirPath As String)
        Try
            My.Resources.Slideimg.Save(dirPath)
        Catch ex As Exception
            HandleException(ex, "createLogoImage()", False)
        End Try
    End Sub

End Class
