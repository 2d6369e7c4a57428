' Holds the election control's state and wires it up when it is created. Most of this state is in
' Shared fields, so every instance in the process reads and writes the same values. The
' constructor builds result dictionaries keyed by the current answer labels and subscribes to
' settings and poll-state events. When the control loads, the title bar is sized to its window.
' The host must supply a credential and poll service through SetAppCredentialsObj and
' SetPollServiceObj before SaveSession, DicardSession or SaveNonPolledTopics can reach the
' service, and those methods do nothing while no polling session is held. Voting rules are stored
' and turned into a display string, and incoming participant lists are merged into MyParticipants
' by keypad serial number.
Imports ElectionAppControlLibrary.TownVoteAppSettings
Imports PollModels
Imports System.Windows.Threading
Imports System.Timers
Imports System.ComponentModel
Imports PollHubProxy
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Collections.ObjectModel
Imports LoggingLibrary
Partial Public Class ElectionAppUserControl
    Inherits UserControl
    Implements INotifyPropertyChanged
    Private Delegate Sub VoteCountValuesUI(YesVote As String(), NoVote As String(), AbstainVote As String())
    Private Delegate Sub VoteRatioValuesUI(YesVote As Decimal, NoVote As Decimal, AbstainVote As Decimal)
    Private _Loger As Logging = New Logging("ElectionAppUserControl")

    Public Event BlockingModeApplied(VotingRule As VotingRule)
    Public Event EndActionPerformed()
    Public Event CloseSessionRequested()
    Private _LogerTest As Logging = New Logging("SessionResumeLogs")

#Region "----------------- Constant values-------------"
    ''' <summary>
    ''' Default answer labels. SetCustomAnswerText overwrites them, and ClearPolledResults copies
    ''' them into YesResultsText, NoResultsText and AbstainResultsText. Because they are Shared, a
    ''' change made through one instance affects every instance.
    ''' </summary>
    Private Shared _CustomAnswerText1Str As String = "Yes"
    Private Shared _CustomAnswerText2Str As String = "No"
    Private Shared _CustomAnswerText3Str As String = "Abs"

    Dim _suppressNotification As Boolean = False

    Public MovedParticipant As PollModels.GridParticipant
    Public motion As String = String.Empty
    Public Second As String = String.Empty
    Public notes As String = String.Empty
    Shared _IsAnonymous As Boolean = False
    Shared _ScreenShotSavingEnabled As Boolean = True
    Public OldIndex As Integer
    Public CurrentIndex As Integer


    Private _ReviewPollSlideOrdinal As Integer = 1

    Private _IsApplyingReviewQuestionState As Boolean = False

    Private _IsVoteChangeAllowed As Boolean = False
    Private _IsConfirmVote As Boolean = False

    Private Shared _ResumeSession As Boolean = False
    Private Shared _SessionName As String = "Voting & Elections"

    Private Shared _Enable3rdAnswerOption As Boolean = True
    Private Shared _Count3rdAnswerVote As Boolean = False

    Public tipCount As Integer = 0
    Public Shared ShowTips As Boolean = False

    Private _ShowHelpMessage As Boolean = False


    ''' <summary>
    ''' Represents the state of poll and possible values could be as
    ''' Paused: the poll is open but all keypad are locked and cant send vote
    ''' Reviwing: the question is open regardless of close or open state of poll, only to view votes
    ''' Previewing: All keypad off and can't set vote and the question is also in closed state. 
    ''' This denotes that the poll is ready for Administartor to give to operator.
    ''' Polling: The poll is open now and the question is also in opened state polling is done. 
    ''' This state denotes that the poll is ready for operator now.
    ''' </summary>
    Private Shared _IsHybrid As Boolean = False
    Private Shared _IsPaused As Boolean = False
    Private Shared _IsReviewing As Boolean = False
    ''' <summary>
    ''' A new control starts in the previewing state, with the paused, reviewing and polling flags
    ''' all False.
    ''' </summary>
    Private Shared _IsPreviewing As Boolean = True
    Private Shared _IsPolling As Boolean = False
    Private Shared _IsProjectorViewEnabled As Boolean = False
    Private Shared _DelayedResults As Boolean = True
    Private Shared _NoOfDecimalPlaces As Integer = 2
    Private Shared _NoGridFontSize As Integer = 18
    Private Shared _CategoryFontSize As Double = 40

    Private Shared _VotingRule As String = "None"
    Private Shared _IsProjectorScreen As Boolean = False
    Private Shared _IsCompactLayout As Boolean = True

    Private Shared _Orientation As String = "Vertical"

    Private Shared _ShowParticipantResponse As Boolean = True
    Private Shared _SortParticipants As Boolean = False

    Private Shared _ForcedHideParticipantResponse As Boolean = False

    Private Shared _ShowSplitGuideColor As Boolean = False

    Public WithEvents _SessionVotingRule As VotingRule
    Public WithEvents _CurrentQuestionGridSettings As QuestionGridSettings

    Private Shared _ListDirectionSelectedIndex As Integer = 1
    ''' <summary>
    ''' Three display options; with _TopicTextSelectedIndex at 1, the second entry, "Short", is
    ''' selected at start.
    ''' </summary>
    Private Shared _TopicTextOptions As ObservableCollection(Of String) = New ObservableCollection(Of String)(New String(2) {"Off", "Short", "Full"})
    Private Shared _TopicTextSelectedIndex As Integer = 1
    Private Shared _ChartLabelType As String = "Numeric"

    Private Shared _ResultsDisplaySelectedIndex As Integer = 1
    Private Shared _CurrentTopicVotingRule As VotingRule = New VotingRule

    Private Shared _PollType As PollingType = PollingType.Adhoc
    Private Shared _OfflineSupport As Boolean = False

    'for showing individual response  or previous session
    Private Shared _RestrictIndividualEvent As Boolean = True
    Public Shared UpdateSettingsLocally As Boolean = False

#End Region

#Region "----------------- globally  used values-------------"
    ''' <summary>
    ''' Read once, when the class's shared fields are first initialized, so later changes to the
    ''' primary screen size are not picked up here.
    ''' </summary>
    Private Shared _ScreenWidth As Double = System.Windows.SystemParameters.FullPrimaryScreenWidth
    Private Shared _GroupCount As String = "0"
    Private Shared _RowCount As String = "10"

    Private Shared _ColumnCount As String = "4"
    Private Shared _SetRows As String = "10"
    Private Shared _SetCols As String = "4"
    Private Shared _GridSizeBtnShow As Boolean = False
    Private Shared _TruncateName As Boolean = True
    Private Shared _ShowIndicator As Boolean = False
    Private Shared _ShowStatusBar As Boolean = True
    Private Shared _HighlightWinner As Boolean = True
    Private Shared _baseList As ObservableCollection(Of BaseDetails) = New ObservableCollection(Of BaseDetails)

#End Region

#Region "----------------- globally  used Class objects-------------"
    Private Shared _AllowReconnect As Boolean = True      'property defined for hybrid settings
    Private Shared _OnlineSession As Boolean = False      'if online session flag true then show online session related options
    Private Shared _PollingDataId As String = "0"         'Id of the polling data required for online sessions
    Private Shared _ResponseHistory As Dictionary(Of Integer, List(Of Integer)) = New Dictionary(Of Integer, List(Of Integer))
    Private Shared _DefaultResultType As ResultsTypeEnumeration = ResultsTypeEnumeration.Numeric
    Private Shared _ResultType As ResultsTypeEnumeration = ResultsTypeEnumeration.Numeric
    Private Shared _UIMode As UIModeEnumeration = UIModeEnumeration.AdminMode
    Private Shared _TotalNumberOfParticipants As Integer = MaxOfflineKeypadVoteUiUpdatesPerTick
    ''' <summary>
    ''' VB multiplies the two strings as numbers, so "10" * "4" gives 40, which CInt turns into 40
    ''' cells. This works only because _RowCount and _ColumnCount are declared above, so their
    ''' initializers run first.
    ''' </summary>
    Private Shared _NumberOfParticipantsToDisplay As Integer = CInt(_RowCount * _ColumnCount)
    ''' <summary>
    ''' Starts with the same text that updatePollingStatusIndicator sets for a closed, unpaused
    ''' poll, so a new control shows the poll as closed.
    ''' </summary>
    Private Shared _PollingStatusText As String = CLOSED_TXT
    ''' <summary>
    ''' Uses the same RGB values as StatusBarGeneralColor, which ClearPolledResults assigns, but it
    ''' is a separate brush object.
    ''' </summary>
    Private Shared _PollingStatusBarColor As SolidColorBrush = New SolidColorBrush(Color.FromRgb(&H48, &H9F, &HA5))
    Private Shared _PollingStatusTextColor As SolidColorBrush = New SolidColorBrush(Color.FromRgb(&HE2, &H41, &H59))
    Private Shared _PollingStatusLineIndicator As SolidColorBrush = New SolidColorBrush(Color.FromRgb(&H3A, &HD1, &H10))
    Private Shared _InstructionMessage As String = "Press Spacebar to open or close the poll"
    Private Shared _CurrentPageString As String = "1/1"
    Private Shared _ActiveParticipantsCount As Integer = 0
    Private Shared _InActiveParticipantsCount As Integer = 0
    Private Shared _CurrentPage As Integer = 1
    Private Shared _TotalPages As Integer = 1

    Private Shared _VoteTitle As String = "Title"
    Private Shared _NoGridPreviewIsReady As Boolean = False
    Private Shared _KeypadSerialNumberVisibility As Visibility = Visibility.Visible
    Private Shared _VoteIndicatorVisibility As Visibility = Visibility.Collapsed
    Private Shared _YesResultsText As String = "Yes"
    Private Shared _NoResultsText As String = "No"
    Private Shared _AbstainResultsText As String = "Abs"
    Private Shared _TitleCountOrientation As String = "horizontal"
    Private Shared _TotalResultsText As String = "Total"
    Private Shared _YesResultsCount As String = "0"
    Private Shared _NoResultsCount As String = "0"
    Private Shared _AbstainResultsCount As String = "0"
    Private Shared _FontColor As System.Windows.Media.Color = Colors.Black
    Private Shared _BackColor As System.Windows.Media.Color = CType(ColorConverter.ConvertFromString("#FFFFFF"), System.Windows.Media.Color)
    Private Shared _IndicatorColor As System.Windows.Media.Color = CType(ColorConverter.ConvertFromString("#0000FF"), System.Windows.Media.Color)

    Private Shared _GroupVoteSummaryViewModel As GroupVoteSummaryViewModel = New GroupVoteSummaryViewModel
    Private Shared _IsNameExist As Boolean = True
    Private Shared _ShowNames As Boolean = True
    Private Shared _DelaySubtotal As Boolean = True
    Private Shared _ShowAvatar As Boolean = True
    Private Shared _ShowKeypadID As Boolean = True
    Private Shared _ShowTotal As Boolean = True
    Private Shared _ShowSubtotal As Boolean = True
    Private Shared _ShowHeader As Boolean = True
    Private Shared _BlockingEnabled As Boolean = False

    Public Event VotingCleared(CurrentVotingRule As VotingRule)

    Public Shared APP_NAME As String = "Voting & Elections"
    Private Shared PollingViewUpdateTimerIntervalInSeconds As Double = 1
    Private Shared MasterTimerIntervalInSeconds As Double = 1
    Private Shared AutoDetectPeriod As Double = 2
    ''' <summary>
    ''' The length of the seven-character literal, so this is 7.
    ''' </summary>
    Private Shared LengthOfParticipantKey As Integer = "1234567".Length

    Private Shared PollingOpenSolidColorBrush As SolidColorBrush = New SolidColorBrush(Color.FromRgb(&H0, &HDD, &H0))
    Private Shared PollingClosedSolidColorBrush As SolidColorBrush = New SolidColorBrush(Color.FromRgb(&HA, &H84, &H8C))
    Private Shared PollingOpenTxtColor As SolidColorBrush = New SolidColorBrush(Color.FromRgb(&H2F, &HE2, &H62))
    Private Shared PollingClosedTxtColor As SolidColorBrush = New SolidColorBrush(Color.FromRgb(&HEA, &HEA, &HEA))
    Private Shared PollingPausedTxtColor As SolidColorBrush = New SolidColorBrush(Color.FromRgb(&HFF, &H8C, &H0))

    Private Shared PollingOpenLineColor As SolidColorBrush = New SolidColorBrush(Color.FromRgb(&HFF, &H8C, &H0))
    Private Shared PollingClosedLineColor As SolidColorBrush = New SolidColorBrush(Color.FromRgb(&H9, &HE5, &HDA))
    Private Shared PollingPausedLineColor As SolidColorBrush = New SolidColorBrush(Color.FromRgb(&HF8, &HA3, &H0))

    Private Shared StatusBarGeneralColor As SolidColorBrush = New SolidColorBrush(Color.FromRgb(&H48, &H9F, &HA5))
    Private Shared StatusBarFailedColor As SolidColorBrush = New SolidColorBrush(Color.FromRgb(&HE2, &H41, &H5A))
    Private Shared StatusBarPassedColor As SolidColorBrush = New SolidColorBrush(Color.FromRgb(&H33, &HB2, &H4D))

    ''' <summary>
    ''' A BindingList raises ListChanged when items are added, removed or replaced, so anything
    ''' bound to it sees the response changes.
    ''' </summary>
    Private Shared _PollingResponses As BindingList(Of HardwarePollingManager.Response) = New BindingList(Of HardwarePollingManager.Response)
    Private Shared _PreviousPollingResponses As List(Of Response) = Nothing
    Private Shared _PollingViewUpdateInProgress As Integer = 0
    Private Shared _IsLastPollAdhoc As Boolean = False
    Public Shared LastOfflineResponses As List(Of OfflineResponseData) = New List(Of OfflineResponseData)
    Public Shared StatusOFWindow As String = "normal"
    Private _IsRestoringAnswerGridReviewSnapshot As Boolean = False
    Public IsInitializingHardware As Boolean = False
#End Region

    ''' <summary>
    ''' These lock objects are Shared, so a lock taken on one of them excludes every instance of the
    ''' control, not just one.
    ''' </summary>
    Private Shared onlineVoteLock As New Object
    Private Shared onlineVoteUiUpdateLock As New Object
    Private Shared offlineKeypadVoteUiUpdateLock As New Object
    Private Shared _PendingOnlineVoteUiUpdates As New List(Of OnlineVoteUiUpdate)
    Private Shared _PendingOfflineKeypadVoteUiUpdates As New List(Of OfflineKeypadVoteUiUpdate)
    Private Shared _OnlineParticipantKeypadIds As New Dictionary(Of String, Integer)
    Private Shared _OnlineKeypadsCount As Integer = 0
    Public Shared isHybridResumed As Boolean = False
    Public Shared WinText As String = ""

    Private _HideToastTimer As New DispatcherTimer
    Private _ActiveParticipants As New HashSet(Of Integer)
    Private _InactiveParticipants As New HashSet(Of Integer)

    ''' <summary>
    ''' InitializeComponent runs first so that XAML-named elements such as TopTitleBar exist before
    ''' InitializeApp and the Loaded handler use them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        InitializeApp()
        ' Each dictionary's keys are the current answer label strings, so results are looked up by
        ' label. The collection initializer calls Add, so two equal labels would throw on a
        ' duplicate key.
        _VotesAsCount = New Dictionary(Of String, Decimal) From {
            {YesResultsText, 0},
            {NoResultsText, 0},
            {AbstainResultsText, 0}
        }
        _VotesAsPercent = New Dictionary(Of String, String) From {
            {YesResultsText, "0"},
            {NoResultsText, "0"},
            {AbstainResultsText, "0"}
        }
        _VotesAsWeighted = New Dictionary(Of String, Decimal) From {
            {YesResultsText, 0},
            {NoResultsText, 0},
            {AbstainResultsText, 0}
        }
        _VotesAsWeightedPercent = New Dictionary(Of String, String) From {
            {YesResultsText, "0"},
            {NoResultsText, "0"},
            {AbstainResultsText, "0"}
        }
        ' Fixes the order of the answer labels as Yes, No, Abstain.
        VoteStates = {YesResultsText, NoResultsText, AbstainResultsText}
        TownVoteAppSettings.RemoveEventHandler(AddressOf StubResultIndexDisplayIndex)
        TownVoteAppSettings.AddEventHandler(AddressOf StubResultIndexDisplayIndex)
        ' Detaching before attaching leaves exactly one subscription for this instance's handler.
        ' VB's RemoveHandler does nothing when the delegate is not attached.
        RemoveHandler TownVoteAppSettings.PollStateRefreshed, AddressOf StubRefreshPollState
        AddHandler TownVoteAppSettings.PollStateRefreshed, AddressOf StubRefreshPollState
        RemoveHandler Me.Loaded, AddressOf UserControl_Loaded
        AddHandler Me.Loaded, AddressOf UserControl_Loaded
    End Sub

    ''' <summary>
    ''' Runs on every property change the settings object reports, whichever property changed, and
    ''' copies the shared results-display index into this control's property.
    ''' </summary>
    Private Sub StubResultIndexDisplayIndex(sender As Object, args As PropertyChangedEventArgs)
        ResultsDisplaySelectedIndex = TownVoteAppSettings.TwResultsDisplaySelectedIndex
    End Sub

    Private Sub StubRefreshPollState(sender As Object, e As EventArgs)
        RefreshPollState()
    End Sub

    ''' <summary>
    ''' Handled on Loaded rather than in the constructor because the hosting window and its
    ''' ActualWidth are only available once the control is in the visual tree.
    ''' </summary>
    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        Window.GetWindow(Me)
        AdjustUiControlsDimension()
    End Sub

    ''' <summary>
    ''' Requires the control to be hosted in a Window. Window.GetWindow returns Nothing when it is
    ''' not, and reading ActualWidth would then throw.
    ''' </summary>
    Private Sub AdjustUiControlsDimension()
        TopTitleBar.Width = Window.GetWindow(Me).ActualWidth
    End Sub

    ''' <summary>
    ''' Pause takes priority over open. For example, calling updatePollingStatusIndicator(True,
    ''' True) shows the paused text and colors. Only the status text, text color and line indicator
    ''' change; the status bar color is left as it is.
    ''' </summary>
    Public Sub updatePollingStatusIndicator(PollingOpen As Boolean, Optional IsPaused As Boolean = False)
        Try
            If IsPaused Then
                PollingStatusText = PAUSE_TXT
                PollingStatusTextColor = PollingPausedTxtColor
                PollingStatusLineIndicator = PollingPausedLineColor
            ElseIf PollingOpen Then
                PollingStatusText = OPEN_TXT
                PollingStatusTextColor = PollingOpenTxtColor
                PollingStatusLineIndicator = PollingOpenLineColor
            Else
                PollingStatusText = CLOSED_TXT
                PollingStatusTextColor = PollingClosedTxtColor
                PollingStatusLineIndicator = PollingClosedLineColor
            End If
        Catch ex As Exception
            HandleException(ex, "updatePollingStatusIndicator()", False)
        End Try

    End Sub
    ''' <summary>
    ''' Resets the results to zero for a fresh poll. The labels are restored first because the
    ''' rebuilt dictionaries and VoteStates take their keys from them.
    ''' </summary>
    Public Sub ClearPolledResults()
        Try
            YesResultsText = _CustomAnswerText1Str
            NoResultsText = _CustomAnswerText2Str
            AbstainResultsText = _CustomAnswerText3Str

            _VotesAsCount = New Dictionary(Of String, Decimal) From {
                {YesResultsText, 0},
                {NoResultsText, 0},
                {AbstainResultsText, 0}
            }
            _VotesAsPercent = New Dictionary(Of String, String) From {
                {YesResultsText, "0"},
                {NoResultsText, "0"},
                {AbstainResultsText, "0"}
            }
            _VotesAsWeighted = New Dictionary(Of String, Decimal) From {
                {YesResultsText, 0},
                {NoResultsText, 0},
                {AbstainResultsText, 0}
            }
            _VotesAsWeightedPercent = New Dictionary(Of String, String) From {
                {YesResultsText, "0"},
                {NoResultsText, "0"},
                {AbstainResultsText, "0"}
            }

            VoteStates = {YesResultsText, NoResultsText, AbstainResultsText}
            PollingStatusBarColor = StatusBarGeneralColor
            YesResultsCount = "0"
            NoResultsCount = "0"
            AbstainResultsCount = "0"
            TotalVoteCount = 0
            ' Subscribers to VotesCountUpdated receive the zeroed totals here, so any display they
            ' keep also resets.
            StatusText = "None"
            RaiseEvent VotesCountUpdated(TotalVoteCount, YesResultsCount, NoResultsCount, AbstainResultsCount)
        Catch ex As Exception
            HandleException(ex, "ClearPolledResults()", False)
        End Try
    End Sub

    ''' <summary>
    ''' If the session has no data, the service discards it. When DiscardEmptySessionData returns
    ''' False, the session is deactivated instead, so a session with data is kept rather than thrown
    ''' away.
    ''' </summary>
    Private Sub controlClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            If Not IsNothing(_MyPollingSession) Then
                If _MyLocalPollService.DiscardEmptySessionData(MyLocalCredential, "0") = False Then
                    _MyLocalPollService.DeactivatePollingSession(MyLocalCredential, "0")
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "controlClosing()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Public entry point for the same discard-or-deactivate step as controlClosing. It does
    ''' nothing when no polling session is held.
    ''' </summary>
    Public Sub DicardSession()
        Try
            If Not IsNothing(_MyPollingSession) Then
                If _MyLocalPollService.DiscardEmptySessionData(MyLocalCredential, "0") = False Then

                    _MyLocalPollService.DeactivatePollingSession(MyLocalCredential, "0")
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "DicardSession()", False)
        End Try
    End Sub
    Public Sub setOperatorPanelSource()
        CheckAnswersGrouping(True)
    End Sub

    ''' <summary>
    ''' Unlike the two methods above, this one also requires a credential. After deactivating, it
    ''' saves participant information under the key the service returned and reloads the session so
    ''' _MyPollingSession matches what the service stored.
    ''' </summary>
    Private Sub OnClosingControl()
        Try
            If Not IsNothing(_MyPollingSession) AndAlso Not IsNothing(MyLocalCredential) Then
                If _MyLocalPollService.DiscardEmptySessionData(MyLocalCredential, "0") = False Then

                    Dim sessionKey = _MyLocalPollService.DeactivatePollingSession(MyLocalCredential, "0")
                    SaveParticipantsInfo(sessionKey, Nothing)
                    ' The reload uses the key of the session object held before deactivation, not
                    ' the key returned by DeactivatePollingSession.
                    _MyPollingSession = _MyLocalPollService.GetPollingSession(MyLocalCredential, _MyPollingSession.SessionKey)
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "OnClosingControl()", False)
        End Try

    End Sub
    ''' <summary>
    ''' Builds one NonPolledQuestion per question and replaces the session's whole NonPolledTopics
    ''' list with them. An empty input list leaves the session unchanged, including any topics saved
    ''' before.
    ''' </summary>
    Public Sub SaveNonPolledTopics(nonPolledElectionQuestions As List(Of ElectionQuestion), ByVal answerOptionSettings As AnswerOptionSettings)
        If Not _MyPollingSession Is Nothing AndAlso nonPolledElectionQuestions.Count > 0 Then
            Dim nonPolledSessionTopics As New List(Of NonPolledQuestion)
            For Each electionQuestion In nonPolledElectionQuestions
                Dim nonPolledTopic As New NonPolledQuestion
                nonPolledTopic.QuestionText = electionQuestion.Title
                nonPolledTopic.Notes = electionQuestion.notes
                If electionQuestion.Answers.Count > 0 Then
                    For i = 0 To electionQuestion.Answers.Count - 1
                        Dim electionQuestionAnswer As New Answer
                        ' Answer ordinals are 1-based, so a question with three answers produces
                        ' ordinals 1, 2 and 3.
                        electionQuestionAnswer.AnswerOrdinal = i + 1
                        electionQuestionAnswer.AnswerText = electionQuestion.Answers(i).AnswerText
                        nonPolledTopic.Answers.Add(electionQuestionAnswer)
                    Next
                Else
                    'Retrieves the answer options and adds them to non-polled topics
                    'When ask for answer is disabled
                    nonPolledTopic.Answers.AddRange({
                        New Answer() With {.AnswerOrdinal = 1, .AnswerText = answerOptionSettings.AnswerOptions("TownvoteCustomAnswerText1")},
                        New Answer() With {.AnswerOrdinal = 2, .AnswerText = answerOptionSettings.AnswerOptions("TownvoteCustomAnswerText2")}
                    })
                    ' The third configured answer is added only when Enable3rdAnswer is set,
                    ' giving either two or three default answers.
                    If answerOptionSettings.Enable3rdAnswer Then
                        nonPolledTopic.Answers.Add(New Answer() With {.AnswerOrdinal = 3, .AnswerText = answerOptionSettings.AnswerOptions("TownvoteCustomAnswerText3")})
                    End If
                End If

                nonPolledSessionTopics.Add(nonPolledTopic)

            Next
            ' If no poll service has been set, the topics are changed only on the in-memory
            ' session object.
            _MyPollingSession.NonPolledTopics = nonPolledSessionTopics
            If Not _MyLocalPollService Is Nothing Then
                ' The object returned by PutPollingSession replaces the local session, so later
                ' calls work on the service's copy.
                _MyPollingSession = _MyLocalPollService.PutPollingSession(MyLocalCredential, _MyPollingSession.SessionKey, _MyPollingSession)

            End If
        End If
    End Sub
    ''' <summary>
    ''' Reports only whether a polling session object is held. It does not check whether the session
    ''' contains any data.
    ''' </summary>
    Public Function IsSessionExistToSave() As Boolean
        Dim result As Boolean
        Try
            If Not IsNothing(_MyPollingSession) Then
                result = True
            Else
                result = False
            End If
        Catch ex As Exception
        End Try
        Return result
    End Function
    ''' <summary>
    ''' The GridSettingUpdated handler is detached while the four grid properties are assigned, so
    ''' any GridSettingUpdated raised during those assignments is not handled here. It is
    ''' re-attached at the end.
    ''' </summary>
    Public Sub SetGridSettings(gridSettings As QuestionGridSettings)
        RemoveHandler GridSettingUpdated, AddressOf GridSettingUpdatedEvent_Handler
        _CurrentQuestionGridSettings = gridSettings
        RowCount = gridSettings.Rows
        ColumnCount = gridSettings.Cols
        SetRows = gridSettings.Rows

        SetCols = gridSettings.Cols
        RemoveHandler GridSettingUpdated, AddressOf GridSettingUpdatedEvent_Handler
        AddHandler GridSettingUpdated, AddressOf GridSettingUpdatedEvent_Handler
    End Sub
    ''' <summary>
    ''' If a lookup throws partway through, the labels already assigned keep their new values; the
    ''' exception is passed to HandleException.
    ''' </summary>
    Public Sub SetCustomAnswerText(answersOptionsSettings As AnswerOptionSettings)
        Try
            _CustomAnswerText1Str = answersOptionsSettings.AnswerOptions("TownvoteCustomAnswerText1")
            _CustomAnswerText2Str = answersOptionsSettings.AnswerOptions("TownvoteCustomAnswerText2")
            _CustomAnswerText3Str = answersOptionsSettings.AnswerOptions("TownvoteCustomAnswerText3")
            Enable3rdAnswerOption = answersOptionsSettings.Enable3rdAnswer
            Count3rdAnswerVote = answersOptionsSettings.Count3rdAnswerVote
        Catch ex As Exception
            HandleException(ex, "SetCustomAnswerText()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Persists the session through the same path used when the control closes. Exceptions that
    ''' escape OnClosingControl are swallowed here.
    ''' </summary>
    Public Sub SaveSession()

        Try

            OnClosingControl()

        Catch ex As Exception

        End Try

    End Sub



    ''' <summary>
    ''' Stores the credential that every service call in the session methods passes along.
    ''' </summary>
    Public Sub SetAppCredentialsObj(creds As PollModels.Credential)
        Try
            MyLocalCredential = creds
        Catch ex As Exception
            HandleException(ex, "SetAppCredentialsObj()", False)
        End Try
    End Sub
    ''' <summary>
    ''' Stores the service used by the discard, deactivate, save and put calls. Until it is set,
    ''' SaveNonPolledTopics updates only the in-memory session.
    ''' </summary>
    Public Sub SetPollServiceObj(pollService As PollServiceLibrary.PollService)
        Try
            _MyLocalPollService = pollService
        Catch ex As Exception
            HandleException(ex, "SetPollServiceObj()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Copies only the custom number/percent sub-rule flags, the percent flag and the pass
    ''' percentage from the session rule into the topic rule. Other fields of the topic rule are
    ''' left as they are.
    ''' </summary>
    Private Sub SessionVotingRule_Checked(sender As Object, e As RoutedEventArgs)
        CurrentTopicVotingRule.IsCustomSubRuleNumber = _SessionVotingRule.IsCustomSubRuleNumber
        CurrentTopicVotingRule.IsCustomSubRulePercent = _SessionVotingRule.IsCustomSubRulePercent
        CurrentTopicVotingRule.IsPercent = _SessionVotingRule.IsPercent
        CurrentTopicVotingRule.DefinedPassPercentag = _SessionVotingRule.DefinedPassPercentag
    End Sub
    ''' <summary>
    ''' Stores the passed object itself, not a clone. It neither attaches the VotingRuleTypeUpdated
    ''' handler nor refreshes the VotingRule display string, unlike SetVotingRules.
    ''' </summary>
    Public Sub SetCurrentVotingRules(_CurrentTopicVotingRule As VotingRule)
        Try
            CurrentTopicVotingRule = _CurrentTopicVotingRule

        Catch ex As Exception
            HandleException(ex, "SetVotingRules()", False)
        End Try
    End Sub
    ''' <summary>
    ''' Stores the results of Clone instead of the passed objects. It then overwrites
    ''' IgnoreNonVoters and the pass percentage with values from the Get helpers.
    ''' </summary>
    Public Sub SetVotingRules(SessionVotingRule As VotingRule, TopicVotingRule As VotingRule)
        Try
            _SessionVotingRule = SessionVotingRule.Clone
            CurrentTopicVotingRule = TopicVotingRule.Clone

            CurrentTopicVotingRule.IgnoreNonVoters = GetIgnoreNonVoters()
            CurrentTopicVotingRule.DefinedPassPercentag = GetUserDefinedPassPercentage()
            ' The handler is attached to the rule object just assigned, so later type changes on
            ' this rule refresh the display string. The direct call after it applies the new rule
            ' immediately, without waiting for a type change.
            RemoveHandler CurrentTopicVotingRule.VotingRuleTypeUpdated, AddressOf OnVotingRuleTypeUpdated
            AddHandler CurrentTopicVotingRule.VotingRuleTypeUpdated, AddressOf OnVotingRuleTypeUpdated
            OnVotingRuleTypeUpdated()
        Catch ex As Exception
            HandleException(ex, "SetVotingRules()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the rule display string from the selected rule type and the user-defined
    ''' percentage, then raises VotingRuleUpdateEvent with the current topic rule so listeners see
    ''' the change.
    ''' </summary>
    Private Sub OnVotingRuleTypeUpdated()
        UpdateVotingRuleString(GetSelectedVotingRuleType, GetUserDefinedPassPercentage)
        RaiseEvent VotingRuleUpdateEvent(CurrentTopicVotingRule)
    End Sub

    ''' <summary>
    ''' Assigns the passed objects directly and refreshes only the display string. It does not
    ''' subscribe to rule-type changes or raise VotingRuleUpdateEvent.
    ''' </summary>
    Public Sub SetVotingRuleforProjectorScreen(SessionVotingRule As VotingRule, TopicVotingRule As VotingRule)
        _SessionVotingRule = SessionVotingRule
        CurrentTopicVotingRule = TopicVotingRule
        UpdateVotingRuleString(GetSelectedVotingRuleType, GetUserDefinedPassPercentage)

    End Sub
    ''' <summary>
    ''' Rule types other than the three listed leave the VotingRule property unchanged.
    ''' </summary>
    Public Sub UpdateVotingRuleString(VotingRuleParam As VotingRuleEnum, userDefinedPassPercentage As Decimal)
        Try
            Select Case VotingRuleParam
                Case VotingRuleEnum.SimpleMajority
                    Me.VotingRule = "Majority"
                Case VotingRuleEnum.TwoByThreeMajority
                    Me.VotingRule = "2/3 Majority"
                Case VotingRuleEnum.Custom
                    Dim userDefinedPassPercentageStr = CType(userDefinedPassPercentage, String)
                    ' A fractional part longer than four digits is cut to four and followed by
                    ' "...". For example, 66.666666 becomes "66.6666...", shown as "66.6666...%
                    ' Majority" when IsCustomSubRulePercent is set and "66.6666... Votes"
                    ' otherwise. A value of 50 becomes "50% Majority" or "50 Votes".
                    If userDefinedPassPercentageStr.Contains(".") Then
                        Dim userDefinedPassPercentagePercentage = userDefinedPassPercentageStr.Split(".")
                        If userDefinedPassPercentagePercentage.Count > 1 AndAlso userDefinedPassPercentagePercentage(1).Length > 4 Then
                            'need to truncate and add "..." to the end
                            userDefinedPassPercentagePercentage(1) = userDefinedPassPercentagePercentage(1).Substring(0, 4) & "..."
                        End If
                        userDefinedPassPercentageStr = String.Join(".", userDefinedPassPercentagePercentage)
                    End If
                    Me.VotingRule = If(CurrentTopicVotingRule.IsCustomSubRulePercent, $"{userDefinedPassPercentageStr}% Majority", $"{userDefinedPassPercentageStr} Votes")
            End Select

        Catch ex As Exception
            HandleException(ex, "UpdateVotingRuleString()", False)
        End Try

    End Sub
    ''' <summary>
    ''' Updates the UI datasource (MyParticipants) with information from the source list
    ''' </summary>
    ''' <param name="TargetParticipants">Source list of participants</param>
    ''' <param name="Overwrite">
    ''' If <c>True</c>, overwrite the contents of MyParticipants with the target list;
    ''' If <c>False</c>, update the contents (matched by KeypadSerialNumber)
    ''' </param>
    ''' <remarks></remarks>
    Public Sub SetParticipants(TargetParticipants As List(Of GridParticipant), Overwrite As Boolean)
        Try
            ' If either list is Nothing, the method returns at once and MyParticipants is left
            ' unchanged.
            If TargetParticipants Is Nothing OrElse MyParticipants Is Nothing Then
                Exit Sub
            End If

            Dim HasNewParticipant As Boolean = False
            ' Vote state is carried over only when merging, not overwriting, while a poll is open,
            ' so replacing a participant's object mid-poll does not lose its vote.
            Dim PreserveExistingVoteState As Boolean = Not Overwrite AndAlso IsPolling

            If Overwrite Then
                MyParticipants.Clear()
                HasNewParticipant = True
            End If

            ' Serial numbers are matched without regard to case. If the current list holds two
            ' entries with the same serial, the first one is kept as the match. After an overwrite
            ' the list is empty, so every incoming participant is appended.
            Dim participantIndexByKeypadId As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            For i As Integer = 0 To MyParticipants.Count - 1
                Dim keypadSerialNumber = MyParticipants(i).KeypadSerialNumber
                If Not String.IsNullOrEmpty(keypadSerialNumber) AndAlso Not participantIndexByKeypadId.ContainsKey(keypadSerialNumber) Then
                    participantIndexByKeypadId(keypadSerialNumber) = i
                End If
            Next

            ' Boolean False sorts before True, so offline participants are processed and appended
            ' before online ones. OrderBy keeps the original order within each group.
            For Each Participant In TargetParticipants.OrderBy(Function(x) x.IsOnlineParticipant)
                If Not String.IsNullOrEmpty(Participant.KeypadSerialNumber) AndAlso participantIndexByKeypadId.ContainsKey(Participant.KeypadSerialNumber) Then
                    Dim correspondingIndex = participantIndexByKeypadId(Participant.KeypadSerialNumber)
                    If PreserveExistingVoteState Then
                        PreserveParticipantVoteState(MyParticipants(correspondingIndex), Participant)
                    End If
                    MyParticipants(correspondingIndex) = Participant
                Else
                    ' Entries that are appended are not added to the index map. Two incoming
                    ' participants sharing a serial that is not already listed are therefore both
                    ' appended, and so is every participant with an empty serial.
                    MyParticipants.Add(Participant)
                    HasNewParticipant = True
                End If
            Next

            ' A report save is scheduled only when a participant was added or the list was
            ' overwritten; replacing existing entries alone does not schedule one.
            If HasNewParticipant Then
                ScheduleSaveParticipantsForReports()
            End If

            ' Recomputed over the whole list on every call, so participants weighted 1, 2 and 3
            ' give a total of 6, whichever entries changed.
            _TotalParticipantResponseWeight = MyParticipants.Sum(Function(p) p.Weight)
        Catch ex As Exception
            HandleException(ex, "SetParticipants()", False)
        End Try
    End Sub

End Class
