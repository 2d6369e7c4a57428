Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media
Imports ElectionAppControlLibrary
Imports LoggingLibrary
Imports PollModels
Imports PollServiceLibrary

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window

#Region "Private member"
    ''' <summary>
    ''' The local poll service.
    ''' </summary>

    ''' <summary>
    ''' The full path to the resource directory for the poll service results.
    ''' </summary>

    ''' <summary>
    ''' Refers to the current polling session key.
    ''' </summary>

    ''' <summary>
    ''' This variable is used to hold the critical polling info in the session.
    ''' </summary>

    ''' <summary>
    ''' Refers to the current polling session object.
    ''' </summary>

    ''' <summary>
    ''' Refers to the current template slide object used for polling.
    ''' </summary>

    ''' <summary>
    ''' Indicates whether the polling is triggered automatically when a PowerPoint slide is displayed
    ''' or triggered manually by clicking the "Open/Close Polling View" button.
    ''' </summary>
    ''' <summary>
    ''' Set on every close and whenever fixed-count trimming clears a keypad's responses.
    ''' </summary>
    ''' <summary>
    ''' Running set of latecomer keypad SNs across refreshes. It stays Nothing until the first
    ''' successful lookup.
    ''' </summary>
    ''' <summary>
    ''' Set to 0 when polling opens. OnClosePolling checks it and resets it.
    ''' </summary>
    ''' <summary>
    ''' Number of placeholder answers created for a no-deck Anywhere slide.
    ''' </summary>
#End Region


#Region "Controls"
#End Region ' Controls


#Region "Operator Events: Participants"
    ''' <summary>
    ''' Refresh/set latecomers view
    ''' </summary>
    Private Sub SetLatecomersItemsSource()
        Try
            _NoOfLateComersValidationErrors = 0
            ' Assigning the same collection again would not change the property. Clearing it first
            ' makes the ItemsControl rebuild its items.
            hicLateComers.ItemsSource = Nothing
            hicLateComers.ItemsSource = _LateComersViewModels
        Catch ex As Exception
            HandleException(ex, "SetLatecomersItemsSource()")
        End Try
    End Sub

    ''' <summary>
    ''' Refresh/set particpants view
    ''' </summary>
    Private Sub SetParticipantsItemsSource()
        Try
            _NoOfParticipantsValidationErrors = 0
            ' This is a shared flag read by every ParticipantViewModel. It is set before rebinding
            ' so the rebuilt items pick up the current setting.
            ParticipantViewModel.AllowLateComerDeletionFlag = _PresenterViewModelObj.AllowLateComerDeletion

            hicParticipants.ItemsSource = Nothing
            ' Sorts the collection's default view, which the ItemsControl displays, by
            ' ParticipantTag ascending. It is applied before the source is set back.
            SortParticipantsViewModel()
            hicParticipants.ItemsSource = _ParticipantViewModels
        Catch ex As Exception
            HandleException(ex, "SetParticipantsItemsSource()")
        End Try
    End Sub

    ''' <summary>
    ''' Sort participant viewmodel that are binding on UI
    ''' </summary>
    Private Sub SortParticipantsViewModel()
        Try
            Dim view As ICollectionView = CollectionViewSource.GetDefaultView(_ParticipantViewModels)
            view.SortDescriptions.Clear()
            view.SortDescriptions.Add(New SortDescription("ParticipantTag", ComponentModel.ListSortDirection.Ascending))
            view.Refresh()
        Catch ex As Exception
            HandleException(ex, "SortParticipantsViewModel")
        End Try
    End Sub

    ''' <summary>
    ''' process view model for latecomers: it gets keypad in and out time from PRSession.
    ''' 
    ''' if particpant Is without intime, remove it from the list
    ''' if the participants got collected on keypad without an ID. prompt user for entring the id 
    ''' 
    ''' </summary>
    Private Sub PopulateLateComersViewModel()
        Try
            'reset error. Every time when late comers view musted be refresh
            _NoOfLateComersValidationErrors = 0
            _DeletedLateComersId.Clear()
            ' The participants grid is hidden while the latecomers list is shown.
            _PresenterViewModelObj.ShowParticipantsGrid = False
            If _LateComersViewModels Is Nothing Then
                _LateComersViewModels = New ObservableCollection(Of ParticipantViewModel)
            Else
                _LateComersViewModels.Clear()
            End If
            'step 1: get late comers
            Dim lateComersKeypadSNs As IEnumerable(Of String) = GetLateComersKeypadSNs()
            ' Count enumerates the returned sequence.
            If lateComersKeypadSNs IsNot Nothing AndAlso lateComersKeypadSNs.Count > 0 Then
                'sport 2: get participants for the string of keypad SNs
                'ParticipantViewModels has all in out time. Get sub colleciton
                Dim dicLateComersInfo = New Dictionary(Of String, PollModels.Participant)
                ' Keeps only participants flagged as latecomers. The Select returns each one
                ' unchanged.
                Dim singleParticipants As IEnumerable(Of PollModels.Participant) = _MyLocalPollService.GetPollingSessionParticipants(CommonComponents.MyLocalCredential, _ActivePollingSession.SessionKey).Where(Function(singleParticipant) singleParticipant.IsLatecomer).Select(Function(singleParticipant) singleParticipant)

                For Each singleParticipant As PollModels.Participant In singleParticipants
                    ' ParticipantKey must be unique among latecomers. Dictionary.Add throws on a
                    ' duplicate, and the refresh then ends in HandleException with the latecomer
                    ' list left empty.
                    dicLateComersInfo.Add(singleParticipant.ParticipantKey, singleParticipant)
                Next

                If _PresenterViewModelObj.ShowStepByStepView Then
                    'if show step by step is on
                    'and there is keypad without IDs
                    'latecomers are not allowed to remove.
                    If lateComersKeypadSNs IsNot Nothing AndAlso lateComersKeypadSNs.Count > 0 Then
                        ParticipantViewModel.AllowLateComerDeletionFlag = False
                    Else
                        ParticipantViewModel.AllowLateComerDeletionFlag = True
                    End If
                End If
                Dim singleParticipantViewModel As ParticipantViewModel = Nothing
                For Each singleParticipantKeypadSN As String In lateComersKeypadSNs
                    singleParticipantViewModel = New ParticipantViewModel
                    singleParticipantViewModel.ParticipantKey = singleParticipantKeypadSN
                    ' Only the keypad SN passes through ReplaceFirstOccurrance. The prefix and
                    ' postfix are upper-cased and added around it.
                    singleParticipantViewModel.DisplayParticipantKey = _ParticipantValidationManager.KeypadSnPrefix.ToUpper() & MyExtensions.ReplaceFirstOccurrance(singleParticipantKeypadSN, "000", "") & _ParticipantValidationManager.KeypadSnPostfix.ToUpper()

                    If dicLateComersInfo.ContainsKey(singleParticipantKeypadSN) = True Then
                        singleParticipantViewModel.ParticipantTag = dicLateComersInfo.Item(singleParticipantKeypadSN).Tag
                    Else
                        ' A keypad that has responses but no latecomer participant record is still
                        ' listed, with an empty tag.
                        singleParticipantViewModel.ParticipantTag = ""
                    End If

                    _LateComersViewModels.Add(singleParticipantViewModel)

                Next

            End If


            'Binding in validation manager with data object to execute any required validation while a poll ha sta score of 1 or more
            If _LateComersViewModels IsNot Nothing AndAlso _LateComersViewModels.Count > 0 Then
                tbNoLateComers.Visibility = Windows.Visibility.Collapsed
                _PresenterViewModelObj.ShowLateComersGrid = True
                _ParticipantValidationManager.LateComers = _LateComersViewModels
                SetLatecomersItemsSource()

                btnCheckLateComers.BorderBrush = Brushes.LightSkyBlue
                btnReviewPL.BorderBrush = (New BrushConverter()).ConvertFromString("#EEEEEE")
            Else
                _PresenterViewModelObj.ShowLateComersGrid = False
                tbNoLateComers.Visibility = Windows.Visibility.Visible
            End If

            tbNoParticipantExists.Visibility = Windows.Visibility.Collapsed
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' return only latecomers with response.
    ''' </summary>
    ''' <returns>
    ''' Ennumerable keypads
    ''' </returns>
    Private Function GetLateComersKeypadSNs() As IEnumerable(Of String)
        Dim uniqueLateComers As IEnumerable(Of String) = Nothing
        Try

            Dim currentOnlinePollSession As PollModels.Session = Nothing

            Try
                currentOnlinePollSession = _MyLocalPollService.GetPollingSession(CommonComponents.MyLocalCredential, _ActivePollingSession.SessionKey)
            Catch ex As Exception
                'no response can be handled
                _Loger.LogException("GetLateComersKeypadSNs", ex)
            End Try

            If currentOnlinePollSession IsNot Nothing Then
                'All responses for all participant at all slide
                Dim allResponses = _MyLocalPollService.GetAllPollResponsesFromDataStore(CommonComponents.MyLocalCredential.SubscriptionKey, CommonComponents.MyLocalCredential.WebAppID, currentOnlinePollSession, Slide.ResponseCollectionTypeEnumeration.AllResponses, False)
                Dim uniqueParticipants As IEnumerable(Of String) = allResponses.Select(Function(responses) responses.ParticipantKey).Distinct()

                Dim participantsAlreadyInList = (From pollingParticipant In _ParticipantViewModels
                                                  Select pollingParticipant.ParticipantKey)
                ' A latecomer is any keypad that has a response on any slide but is not in the
                ' participant list.
                uniqueLateComers = uniqueParticipants.Except(participantsAlreadyInList)
                If _ExistingLateComersKeypadSn Is Nothing Then
                    _ExistingLateComersKeypadSn = uniqueLateComers
                End If

                'if new one, add it to the global list 
                If _ExistingLateComersKeypadSn IsNot Nothing AndAlso uniqueLateComers IsNot Nothing Then
                    ' Worked example: the first call finds latecomers {B, C} and seeds the set
                    ' with them. A later call that finds {B, C, D} keeps only {D} here, and the
                    ' Union makes the set {B, C, D}.
                    uniqueLateComers = uniqueLateComers.Except(_ExistingLateComersKeypadSn)
                    _ExistingLateComersKeypadSn = _ExistingLateComersKeypadSn.Union(uniqueLateComers)
                End If

            End If
        Catch ex As Exception
            HandleException(ex, "GetLateComersKeypadSNs")
        End Try


        ' Returns the running set of every latecomer found since the window opened, not only the
        ' new ones. If the session lookup fails, the previous set comes back unchanged, which is
        ' Nothing before the first successful lookup.
        Return _ExistingLateComersKeypadSn
    End Function

#End Region ' Operator Events


#Region "Operator Events: Slides"
    Private Sub OnOpenPolling()
        Try
            ' The count is restarted for each open. OnClosePolling marks the slide only when
            ' responses were counted after this point.
            _ActivePollResponseCount = 0
            ' With no slide deck in the Anywhere app, the slide's answers are replaced with
            ' _NumberOfAnswers placeholders named "Answer 1" to "Answer N". Slide ordinals are
            ' 1-based, hence the -1.
            If _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.NoSlideDeck AndAlso AppStateModel.PollingAppType = DorravoCloudVoteEnums.PollingAppType.Anywhere Then
                'clear answer but need to maintain answer placeholder
                _ActivePollingSession.Slides(_ActivePollingSessionHeader.ActivePollSlideOrdinal - 1).Question.Answers.Clear()

                For answerordinal As Integer = 1 To _NumberOfAnswers
                    Dim ans As New Answer
                    ans.AnswerOrdinal = answerordinal
                    ans.AnswerText = "Answer " & answerordinal

                    _ActivePollingSession.Slides(_ActivePollingSessionHeader.ActivePollSlideOrdinal - 1).Question.Answers.Add(ans)
                Next

                ' Saves the placeholder answers to the service before the screenshot is taken.
                _MyLocalPollService.PutPollingSession(CommonComponents.MyLocalCredential, _ActivePollingSession.SessionKey, _ActivePollingSession)

                ' For example, ordinal 3 gives "<resources path>\Slide3.jpg".
                Dim slideResultSnapShotPath As String = _MyPollingSessionResourcesPath & "\Slide" & _ActivePollingSessionHeader.ActivePollSlideOrdinal & ".jpg"
                ' The trailing "\" makes FileInfo treat the whole path as the directory to create.
                CreateDirectoryPath(_MyPollingSessionResourcesPath & "\")
                CaptureScreen(slideResultSnapShotPath)
            End If

            UpdateActivePollingSessionHeader()

            ' A new timeline manager is made on each open of an offline timeline slide. Otherwise
            ' it is cleared, so a manager from an earlier slide is never reused.
            If _SlideShowType = SlideShowTypeEnumeration.Offline AndAlso CommonComponents.ActiveTemplateSlide.SlideType = Slide.SlideTypeEnumeration.Timeline Then
                _OfflineKeypadResponseManager = New OfflineTimelineResponseManager(_MyLocalPollService)
            Else
                _OfflineKeypadResponseManager = Nothing
            End If

            'make sure result screen closed
            SlideShowViewerControlObj.PollingResult.Hide()

            'call Open Polling service and update polling state

            OpenPolling(_ActivePollingSessionHeader.ActivePollSlideOrdinal)
            HideOperatorView()
            SetKeyboardState(PollModels.Session.SlideShowStateEnumeration.OpenPolling)

            If CommonComponents.ActiveTemplateSlide.SlideType = Slide.SlideTypeEnumeration.Multivote OrElse CommonComponents.ActiveTemplateSlide.SlideType = Slide.SlideTypeEnumeration.Timeline Then
                ' Registered after OpenPolling, which has already cleared any earlier multi-vote
                ' responses for this slide.
                CommonComponents.MultiVoteDataManagerObj.AddSlide(_ActivePollingSessionHeader.ActivePollSlideOrdinal, CommonComponents.ActiveTemplateSlide.MaxParticipantResponse, CommonComponents.ActiveTemplateSlide.AllowRepeatSelection, CommonComponents.ActiveTemplateSlide.MaxResponseType, QuestionViewModel.currentQuestion.VotingRule.VoteOverwrite)
            End If

            ' Resets the response indicator to "0" to match the count reset above.
            SlideShowViewerControlObj.PollingInfo.ShowResponseIndicator(Colors.Transparent, Colors.Transparent, "0")
        Catch ex As Exception
            HandleException(ex, "OnOpenPolling()")
        End Try
    End Sub

    Private Sub RemoveOldMultiVoteResponses()
        Try
            ' Only Multivote slides are affected, not Timeline.
            If CommonComponents.ActiveTemplateSlide.SlideType = Slide.SlideTypeEnumeration.Multivote Then
                Dim responses As List(Of Response) = GetMultiVoteResponses()
                For Each singleResponse As Response In responses
                    _MyLocalPollService.RemoveResponse(CommonComponents.MyLocalCredential.SubscriptionKey, CommonComponents.MyLocalCredential.WebAppID, _ActivePollingSession.SessionKey, singleResponse, PollModels.Session.SessionState.Initial)
                Next
            End If
        Catch ex As Exception
            HandleException(ex, "RemoveOldMultiVoteResponses()")
        End Try
    End Sub

    Private Function GetMultiVoteResponses() As List(Of Response)
        Try
            'responses are accumulated into the multivote data store when keypad click event is received
            Dim multiVoteSlideOrdinal As Integer = _ActivePollingSessionHeader.ActivePollSlideOrdinal
            Dim allMultiVoteSlides As Dictionary(Of String, MultiVoteSlide) = CommonComponents.MultiVoteDataManagerObj.MultiVoteDataStoreObj.MultiVoteResponses

            ' The store is keyed by String. The Integer ordinal is converted implicitly, so slide
            ' 3 is looked up as "3".
            If allMultiVoteSlides.ContainsKey(multiVoteSlideOrdinal) Then
                Dim singleMultiSlideAllResponses As Dictionary(Of String, List(Of Response)) = allMultiVoteSlides(multiVoteSlideOrdinal).ResponseCollection
                ' Flattens the per-keypad lists into one list of every response on this slide.
                Return singleMultiSlideAllResponses.SelectMany(Function(res) res.Value).ToList
            End If

        Catch ex As Exception
            HandleException(ex, "GetMultiVoteResponses()")
        End Try

        ' Returns an empty list rather than Nothing when the slide is not in the store or the
        ' lookup fails, so callers can use Count directly.
        Return Enumerable.Empty(Of Response).ToList
    End Function

    ''' <summary>
    ''' Create folders if not exist
    ''' </summary>
    ''' <param name="path">
    ''' File path.  The method creates the folder of this path that can be used to store images
    ''' </param>
    Private Sub CreateDirectoryPath(path As String)
        Dim file As New FileInfo(path)
        ' Directory is Nothing for a root path, and nothing is created then.
        If file.Directory IsNot Nothing Then
            file.Directory.Create() ' If the directory already exists, this method does nothing.
        End If
    End Sub

#End Region ' Operator Events


#Region "PollHub "
    Private Sub OnClosePolling()
        Try
            ' Charts are flagged for refresh on every close, whether or not responses arrived.
            _UpdateChartData = True
            If _SlideShowType = SlideShowTypeEnumeration.Offline Then
                ' Offline state is updated before polling is closed.
                UpdateOfflineSlideShowState()
            End If

            ' The slide is marked as having collected responses only when responses were counted
            ' since it was opened.
            If _ActivePollResponseCount > 0 Then
                _ActivePollResponseCount = 0
                _ActivePollingSession.ActivePollSlideOrdinal = _ActivePollingSessionHeader.ActivePollSlideOrdinal
                If _SlideShowType = SlideShowTypeEnumeration.Offline Then
                    'if new polling then don't display the aggregate collection
                    _ActivePollingSession.Slides(_ActivePollingSessionHeader.ActivePollSlideOrdinal - 1).PollingDisposition = Slide.PollingDispositionEnumeration.PollingWithResponseCollected
                End If
            End If
            ClosePolling(_ActivePollingSessionHeader.ActivePollSlideOrdinal)
            If _SlideShowType = SlideShowTypeEnumeration.Offline Then
                ' Reloads the session from the service after ClosePolling committed, so later
                ' reads see the committed responses.
                _ActivePollingSession = _MyLocalPollService.GetPollingSession(CommonComponents.MyLocalCredential, _ActivePollingSession.SessionKey)
            End If

            HideOperatorView()
        Catch ex As Exception
            HandleException(ex, "OnClosePolling()")
        End Try
    End Sub

    Private Sub OnCloseResults()
        Try
            CloseResults(_ActivePollingSessionHeader.ActivePollSlideOrdinal)
        Catch ex As Exception
            HandleException(ex, "OnCloseResults()")
        End Try
    End Sub

    ''' <summary>
    ''' unhook from Next, Previous Slide event that may initiate from PPT if using online app
    ''' </summary>
    Private Sub DisableHandlingPollHubNextPrevSlide()
        Try
            RemoveHandler OperatorPollHubProxy.OnNextSlide, AddressOf OnNextSlideHandler
            RemoveHandler OperatorPollHubProxy.OnPrevSlide, AddressOf OnPrevSlideHandler
        Catch ex As Exception
            HandleException(ex, "DisableHandlingPollHubNextPrevSlide")
        End Try

    End Sub

    ''' <summary>
    ''' hook to next/prev slide even at PPT if using online app
    ''' </summary>
    Private Sub EnableHandlingPollHubNextPrevSlide()
        Try
            ' Removing before adding keeps exactly one subscription, however often this is called.
            RemoveHandler OperatorPollHubProxy.OnNextSlide, AddressOf OnNextSlideHandler
            AddHandler OperatorPollHubProxy.OnNextSlide, AddressOf OnNextSlideHandler

            RemoveHandler OperatorPollHubProxy.OnPrevSlide, AddressOf OnPrevSlideHandler
            AddHandler OperatorPollHubProxy.OnPrevSlide, AddressOf OnPrevSlideHandler
        Catch ex As Exception
            HandleException(ex, "EnableHandlingPollHubNextPrevSlide")
        End Try

    End Sub

    Private Sub OpenPolling(targetSlideOrdinal As Integer)
        Try
            Select Case _SlideShowType
                Case SlideShowTypeEnumeration.Online

                    If _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.Template Or _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.Import Then
                        'correctness for multi vote is handled in server side 
                        'in APP: RemoveOldMultivoteResponses
                        If CommonComponents.ActiveTemplateSlide.SlideType = Slide.SlideTypeEnumeration.Multivote Then
                            If GetMultiVoteResponses().Count > 0 Then
                                Dim multiVoteSlideOrdinal As Integer = _ActivePollingSessionHeader.ActivePollSlideOrdinal
                                ' Online, old multi-vote responses are cleared only from the local
                                ' store. The service copy is left as is.
                                CommonComponents.MultiVoteDataManagerObj.MultiVoteDataStoreObj.MultiVoteResponses(multiVoteSlideOrdinal).ResponseCollection.Clear()
                            End If
                        End If

                        ' A slide change that came from the web is handled once here, and the flag
                        ' is cleared. OpenPolling is sent only when auto-open polling is off.
                        If _IsWebSlideIndexChanged Then
                            _IsWebSlideIndexChanged = False
                            ' open polling if setting is true and not showing slide
                            If _IsAutoOpenPolling = False Then
                                OperatorPollHubProxy.SetSlideShowState(PollModels.Session.SlideShowStateEnumeration.OpenPolling, True, Nothing, "")
                            End If
                        Else
                            ' Next/previous handlers are detached while the state is sent, so
                            ' next/previous events raised by the hub during that call are not
                            ' handled here.
                            DisableHandlingPollHubNextPrevSlide()
                            OperatorPollHubProxy.SetSlideShowState(PollModels.Session.SlideShowStateEnumeration.OpenPollingView, True, Nothing, "")
                            EnableHandlingPollHubNextPrevSlide()
                        End If
                    End If

                Case SlideShowTypeEnumeration.Offline
                    ' Offline, polling is opened on the service first. Then any earlier multi-vote
                    ' responses for the slide are removed from it.
                    _MyLocalPollService.OpenPolling(CommonComponents.MyLocalCredential, _ActivePollingSession.SessionKey, _ActivePollingSessionHeader.ActivePollSlideOrdinal)
                    If CommonComponents.ActiveTemplateSlide.SlideType = Slide.SlideTypeEnumeration.Multivote Then
                        If GetMultiVoteResponses().Count > 0 Then
                            RemoveOldMultiVoteResponses()
                        End If
                    End If
            End Select

        Catch ex As Exception
            HandleException(ex, "OpenPolling")
        End Try
    End Sub

    ''' <summary>
    ''' Get highlight answer ordinals from template answers for display on audience resp
    ''' </summary>
    ''' <returns>PollModels.AudienceView class with highlightAnswerOrdinals and other state</returns>
    Private Function SetHighlightAnswerOrdinals() As AudienceView
        ' Returns Nothing if an exception is caught.
        SetHighlightAnswerOrdinals = Nothing
        Try
            Dim ActiveAudienceView As AudienceView = _ActivePollingSessionHeader.AudienceView
            ' This edits the header's AudienceView object in place, so the header holds the new
            ' ordinals too.
            ActiveAudienceView.HighlightAnswerOrdinals = ""

            If _SlideDeckSourceType <> SlideDeckSourceTypeEnumeration.NoSlideDeck Then
                ' Example: if answers 2 and 4 are marked correct, the result is "2,4". With no
                ' slide deck it stays "".
                For Each singleAnswer In _ActiveTemplateSession.Slides(_ActivePollingSessionHeader.ActivePollSlideOrdinal - 1).Question.Answers
                    If singleAnswer.AnswerIsCorrect = True Then
                        If ActiveAudienceView.HighlightAnswerOrdinals = "" Then
                            ActiveAudienceView.HighlightAnswerOrdinals = singleAnswer.AnswerOrdinal
                        Else
                            ActiveAudienceView.HighlightAnswerOrdinals = ActiveAudienceView.HighlightAnswerOrdinals & "," & singleAnswer.AnswerOrdinal
                        End If
                    End If
                Next
            End If

            Return ActiveAudienceView

        Catch ex As Exception
            HandleException(ex, "SetHighlightAnswerOrdinals")
        End Try
    End Function

    ''' <summary>
    ''' close the polling service to begin accepting late commers at every script.
    ''' </summary>
    Private Sub ClosePolling(targetSlideOrdinal As Integer)
        Try
            Select Case _SlideShowType
                Case SlideShowTypeEnumeration.Online
                    _Loger.LogInformation("ClosePolling", "close online polling. state: " + _ActivePollingSessionHeader.PollingState.ToString())
                    ' Only an OpenForPolling state moves to ClosePolling. A second online close
                    ' sends nothing.
                    If _ActivePollingSessionHeader.PollingState = PollModels.Session.PollingStateEnumeration.OpenForPolling Then
                        _ActivePollingSessionHeader.PollingState = PollModels.Session.PollingStateEnumeration.ClosePolling
                        SetKeyboardState(PollModels.Session.SlideShowStateEnumeration.ClosePolling)
                        If _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.Template Or _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.Import Then
                            OperatorPollHubProxy.SetSlideShowState(PollModels.Session.SlideShowStateEnumeration.ClosePolling, True, Nothing, CommonComponents.MyCloudCredential.JoinAccessKey)
                        End If
                    End If
                Case SlideShowTypeEnumeration.Offline
                    Dim isMultiVoteSlide As Boolean = False

                    If CommonComponents.ActiveTemplateSlide.SlideType = Slide.SlideTypeEnumeration.Multivote Then
                        'indicate multi-vote slide for overwrite voting rule and validation
                        'RespondingAppType is only for cloud app
                        isMultiVoteSlide = True
                        Dim multiVoteSlideOrdinal As Integer = _ActivePollingSessionHeader.ActivePollSlideOrdinal
                        Dim singleMultiVoteSlide As MultiVoteSlide = CommonComponents.MultiVoteDataManagerObj.MultiVoteDataStoreObj.MultiVoteResponses(multiVoteSlideOrdinal)
                        ' Trimming applies only when each keypad must give a fixed number of
                        ' selections.
                        If singleMultiVoteSlide.MaxResponseType = Slide.MaxResponseTypeEnumeration.FixNumberSelected Then
                            RemoveResponsesNotEqualToMaxResponse(singleMultiVoteSlide.ResponseCollection, singleMultiVoteSlide.NumberOfResponsesPerKeypad)
                        End If
                        'send a record of action and affected responses to the server
                        Dim MultiVoteResponsesToPersist As List(Of Response) = GetMultiVoteResponses()

                        _MyLocalPollService.RecordResponsesForMultiSlidePoll(CommonComponents.MyLocalCredential, _ActivePollingSessionKey, GetActiveSlidePollOrdinal(), MultiVoteResponsesToPersist, PollModels.Session.SessionState.Initial)
                    End If

                    'Save highlight answer ordinals in DB
                    Dim ActiveAudienceView As PollModels.AudienceView = SetHighlightAnswerOrdinals()
                    ' The highlight ordinals are stored before the responses are committed.
                    _MyLocalPollService.SetAudienceView(CommonComponents.MyLocalCredential, _ActivePollingSessionKey, ActiveAudienceView)

                    _MyLocalPollService.CommitResponses(CommonComponents.MyLocalCredential, _ActivePollingSession.SessionKey, isMultiVoteSlide)
                    SetKeyboardState(PollModels.Session.SlideShowStateEnumeration.ClosePolling)
            End Select
        Catch ex As Exception
            HandleException(ex, "ClosePolling")
        End Try
    End Sub

    'Poll can have prevent voting rule set for a slide that requires user to give a fixed number of responses. 
    'So, poll over completed responses are also needed to be removed from the response collection in the Multivote data store.
    Private Sub RemoveResponsesNotEqualToMaxResponse(responseCollecttion As Dictionary(Of String, List(Of Response)), numberOfResponsesPerKeypad As Integer)
        Try
            ' Zero means no fixed count, and nothing is removed.
            If numberOfResponsesPerKeypad = 0 Then Return

            ' Only the lists are cleared and no keys are removed, so enumerating Keys stays valid.
            For Each participantKey As String In responseCollecttion.Keys
                ' Example: with 3 required, keypads with 2 or 4 responses lose all of them, and a
                ' keypad with exactly 3 keeps them.
                If responseCollecttion(participantKey).Count <> numberOfResponsesPerKeypad Then
                    'does not have exact number responses required
                    'Remove ALL responses from this slide because of prevent voting rule
                    responseCollecttion(participantKey).Clear()
                    _UpdateChartData = True
                End If
            Next
        Catch ex As Exception
            HandleException(ex, "RemoveResponsesNotEqualToMaxResponse")
        End Try
    End Sub

    Private Sub CloseResults(targetSlideOrdinal As Integer)
        Try

            Select Case _SlideShowType
                Case SlideShowTypeEnumeration.Online
                    If _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.Template Or _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.Import Then
                        OperatorPollHubProxy.SetSlideShowState(PollModels.Session.SlideShowStateEnumeration.CloseResults, True, Nothing, "")
                    End If
                ' Offline results need no hub message.
                Case SlideShowTypeEnumeration.Offline
            End Select

        Catch ex As Exception
            HandleException(ex, "CloseResults")
        End Try
    End Sub


    Private Sub UpdateOnlinePollingViewResponseStatus()

    End Sub
#End Region


End Class
End Namespace
