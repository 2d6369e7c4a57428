' Holds the control's bindable state as properties over private backing fields, announced through
' NotifyPropertyChanged, which stays silent while _suppressNotification is set. Many setters also
' raise control-level events, most often VotingGridSettingsUpdated, but only when both
' UpdateSettingsLocally and RestrictIndividualEvent are true. The LocalSettings setter clears
' RestrictIndividualEvent while it copies a whole settings object into the individual properties,
' then restores it, so the batch does not fire one settings event per field. Some setters act
' directly: they resize title-bar columns, rename the session through the poll service, or refresh
' the poll state. CurrentGridType reports an unset (zero) field as ParticipantsGrid.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Xaml.Behaviors.Layout
Imports PollHubProxyForWPF
Imports PollModels

Partial Public Class ElectionAppUserControl
    Inherits UserControl
    Implements INotifyPropertyChanged

#Region "Local Properties"

    ''' <summary>
    ''' Every property setter in this file reports its change through here, so setting
    ''' _suppressNotification silences all of them at once. The control-level events raised by the
    ''' setters are not affected by that flag.
    ''' </summary>
    Public Sub NotifyPropertyChanged(PropertyName As String)
        If Not _suppressNotification Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
        End If
    End Sub

    'Is used to Show options for repoll multiple times

    Public Property IsPollPassed() As Boolean
        Get
            ' Unlike most properties here, the setter raises no PropertyChanged, so a binding sees
            ' a new value only when it re-reads the property.
            Return _IsPollPassed
        End Get
        Set(value As Boolean)
            _IsPollPassed = value
        End Set
    End Property

    Public Property LocalSettings() As VotingGridSideBarSettings
        Get
            Return _LocalSettings
        End Get
        Set(value As VotingGridSideBarSettings)

            ' Clearing the gate makes every setter below that checks "UpdateSettingsLocally
            ' AndAlso RestrictIndividualEvent" skip VotingGridSettingsUpdated. Steps that are not
            ' gated still run for each field, for example UpdateTopicTextSettings,
            ' NoOfDecimalValueChanged and the RefreshPollState in ResultsDisplaySelectedIndex.
            ' IsCompactLayout checks only UpdateSettingsLocally, so it can still fire the settings
            ' event during this batch.
            RestrictIndividualEvent = False
            ' value is read field by field with no Nothing check, so assigning Nothing throws
            ' here, after the gate has already been cleared.
            ShowAvatar = value.ShowAvatar
            ShowKeypadID = value.ShowKeypadID
            ShowNames = value.ShowNames
            ShowTotal = value.ShowTotal
            GroupAnswers = value.GroupAnswers
            ShowSubtotal = value.ShowSubTotal
            TopicTextSelectedIndex = value.TopicText
            ShowParticipantResponse = value.ShowVotes
            ShowStatusBar = value.ShowStatusBar
            TruncateName = value.TruncateText
            ShowIndicator = value.ShowIndicator
            ListDirectionSelectedIndex = value.ListDirection
            FontColor = value.FontColor
            BackColor = value.BackColor
            IndicatorColor = value.IndicatorColor
            IsCompactLayout = value.IsCompactLayout
            DontShowSidebarOnStart = value.DontShowSidebarOnStart
            ' DelayedResults is set before ResultsDisplaySelectedIndex. It derives
            ' ForcedHideParticipantResponse from the current IsPreloadResultShown, so that flag
            ' must already be correct when LocalSettings is assigned.
            DelayedResults = value.DelayResults

            ResultsDisplaySelectedIndex = value.ResultsDisplay
            Force100Percent = value.Force100Percent
            ShowHeader = value.ShowHeader
            ShowChart = value.ShowChart
            DelaySubtotal = value.DelaySubtotal
            NoOfDecimalPlaces = value.NoOfDecimalPlaces
            ShowColorBlind = value.ShowColorBlind
            HighlightWinner = value.HighlightWinner
            SortParticipants = value.SortParticipants
            CategoryFontSize = value.CategoryFontSize

            ' Each property is assigned to itself so that its setter runs again. For ColumnCount
            ' this re-applies the minimum of 1 and re-raises the notification. The
            ' ParticipantAnswersGrid layout skips this step.
            If CurrentGridType <> ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid Then
                RowCount = RowCount
                ColumnCount = ColumnCount
            End If


            ' Self-assignment re-runs these setters so bindings to paging re-read after the new
            ' settings are applied.
            CurrentPage = CurrentPage
            TotalPages = TotalPages

            NotifyPropertyChanged("LocalSettings")
            ' If any assignment above throws, this line is never reached and the gate stays False,
            ' which silences VotingGridSettingsUpdated in the individual setters until something
            ' sets it back.
            RestrictIndividualEvent = True
        End Set
    End Property


    Public Property ScreenShotSavingEnabled As Boolean
        Get
            Return _ScreenShotSavingEnabled
        End Get
        Set(value As Boolean)
            _ScreenShotSavingEnabled = value
            NotifyPropertyChanged("ScreenShotSavingEnabled")
        End Set
    End Property



    Public Property ReviewPollSlideOrdinal() As Integer
        Get
            Return _ReviewPollSlideOrdinal
        End Get
        Set(value As Integer)
            _ReviewPollSlideOrdinal = value

            NotifyPropertyChanged("ReviewPollSlideOrdinal")
        End Set
    End Property

    Public Property IsVoteChangeAllowed() As Boolean
        Get
            Return _IsVoteChangeAllowed
        End Get
        Set(value As Boolean)
            _IsVoteChangeAllowed = value

            NotifyPropertyChanged("IsVoteChangeAllowed")
        End Set
    End Property

    Public Property IsConfirmVote() As Boolean
        Get
            Return _IsConfirmVote
        End Get
        Set(ByVal value As Boolean)
            _IsConfirmVote = value
            NotifyPropertyChanged("IsConfirmVote")

        End Set
    End Property

    Public Property ResumeSession() As Boolean
        Get
            Return _ResumeSession
        End Get
        Set(value As Boolean)
            _ResumeSession = value

            NotifyPropertyChanged("ResumeSession")
        End Set
    End Property

    Public Property IsAnonymous() As Boolean
        Get
            Return _IsAnonymous
        End Get
        Set(value As Boolean)
            _IsAnonymous = value
            NotifyPropertyChanged("IsAnonymous")
        End Set
    End Property
    Public Property SessionName() As String
        Get
            Return _SessionName
        End Get
        Set(value As String)

            If _MyPollingSession IsNot Nothing AndAlso
                MyLocalCredential IsNot Nothing Then
                ' When a session and a credential both exist, the rename is pushed to the poll
                ' service before the local copy changes. If that call throws, the local name and
                ' its notification are skipped. With no session, only the local value changes.
                _MyLocalPollService.ChangePollingSessionName(MyLocalCredential, _MyPollingSession.SessionKey, value)
            End If
            _SessionName = value
            NotifyPropertyChanged("SessionName")
        End Set
    End Property

    Public Property Enable3rdAnswerOption() As Boolean
        Get
            Return _Enable3rdAnswerOption
        End Get
        Set(value As Boolean)
            _Enable3rdAnswerOption = value


            If Not value Then
                ' Column 3 of the title bar belongs to the third answer option. Width 0 collapses
                ' it, and MinWidth 0 lets the results panel shrink with it. The grid must define
                ' at least four columns.
                TopTitleBar.ColumnDefinitions(3).Width = New GridLength(0)
                AbsResultsPanel.MinWidth = 0
            Else
                ' Enabling the option copies column 2's GridLength, so the third column takes the
                ' same sizing as the second, whether fixed, star or auto. AbsResultsPanel.MinWidth
                ' is not restored on this branch.
                TopTitleBar.ColumnDefinitions(3).Width = TopTitleBar.ColumnDefinitions(2).Width
            End If

            NotifyPropertyChanged("Enable3rdAnswerOption")
        End Set
    End Property

    Public Property Count3rdAnswerVote() As Boolean
        Get
            Return _Count3rdAnswerVote
        End Get
        Set(value As Boolean)
            _Count3rdAnswerVote = value
            NotifyPropertyChanged("Count3rdAnswerVote")
        End Set
    End Property

    Public Property ShowHelpMessage() As Boolean
        Get
            Return _ShowHelpMessage
        End Get
        Set(value As Boolean)

            ' The message can only be switched on while ShowTips is true. For example, ShowTips
            ' False with value True stores False, and turning ShowTips off afterwards does not
            ' clear an already-stored True.
            If ShowTips And value Then
                _ShowHelpMessage = value
            Else
                _ShowHelpMessage = False
            End If

            NotifyPropertyChanged("ShowHelpMessage")
        End Set
    End Property

    Public Property RemoveLeastVoteGetter() As Boolean
        Get
            Return _RemoveLeastVoteGetter
        End Get
        Set(value As Boolean)
            _RemoveLeastVoteGetter = value
            NotifyPropertyChanged("RemoveLeastVoteGetter")
        End Set
    End Property

    Public Property IsHybrid() As Boolean
        Get
            Return _IsHybrid
        End Get
        Set(value As Boolean)
            _IsHybrid = value
            NotifyPropertyChanged("IsHybrid")
        End Set
    End Property

    Public Property IsPreviewGridShown() As Boolean
        Get
            Return _IsPreviewGridShown
        End Get
        Set(value As Boolean)
            _IsPreviewGridShown = value
            NotifyPropertyChanged("IsPreviewGridShown")

        End Set
    End Property

    Public Property IsPaused() As Boolean
        Get
            Return _IsPaused
        End Get
        Set(value As Boolean)
            _IsPaused = value
            NotifyPropertyChanged("IsPaused")
        End Set
    End Property


    Public Property IsReviewing() As Boolean
        Get
            Return _IsReviewing
        End Get
        Set(value As Boolean)
            _IsReviewing = value
            ' Reviewing and showing preloaded results move together. Because IsPreloadResultShown
            ' changes here, a later DelayedResults assignment will not force-hide responses while
            ' reviewing.
            IsPreloadResultShown = value

            NotifyPropertyChanged("IsReviewing")
            ' AllowedGroupsStr is announced as well, so its bindings re-read it whenever the
            ' reviewing state changes.
            NotifyPropertyChanged("AllowedGroupsStr")
        End Set
    End Property

    Public Property IsPreviewing() As Boolean
        Get
            Return _IsPreviewing
        End Get
        Set(value As Boolean)
            _IsPreviewing = value
            NotifyPropertyChanged("IsPreviewing")
        End Set
    End Property

    Public Property IsPolling() As Boolean
        Get
            Return _IsPolling
        End Get
        Set(value As Boolean)
            _IsPolling = value
            NotifyPropertyChanged("IsPolling")
        End Set
    End Property


    Public Property IsProjectorViewEnabled As Boolean
        Get
            Return _IsProjectorViewEnabled
        End Get
        Set(value As Boolean)
            _IsProjectorViewEnabled = value
            NotifyPropertyChanged("IsProjectorViewEnabled")
        End Set
    End Property
    Public Property IsPreviewingSetting As Boolean
        Get
            Return _IsPreviewingSetting
        End Get
        Set(value As Boolean)
            _IsPreviewingSetting = value
            NotifyPropertyChanged("IsPreviewingSetting")
        End Set
    End Property

    Public Property IsPreloadResultShown() As Boolean
        Get
            Return _IsPreloadResultShown
        End Get
        Set(value As Boolean)
            _IsPreloadResultShown = value
            NotifyPropertyChanged("IsPreloadResultShown")

        End Set
    End Property

    Public Property StatusText() As String
        Get
            Return _StatusText
        End Get
        Set(value As String)
            _StatusText = value
            NotifyPropertyChanged("StatusText")
            ' The event carries the new text to listeners and fires even when
            ' _suppressNotification blocks the PropertyChanged above.
            RaiseEvent VotingStatusTextUpdated(value)
        End Set
    End Property

    ''' <summary>
    ''' This presents the state of delay results in the voting grid, it is also responsible for delaying result of participants response
    ''' </summary>
    ''' <remarks>Participant response can still be delayed when it is been forced to hide due to delay results being enabled after the vote has been submitted</remarks>
    Public Property DelayedResults() As Boolean
        Get
            Return _DelayedResults
        End Get
        Set(value As Boolean)
            ' Responses are force-hidden only when delaying and no preloaded result is shown. For
            ' example, value True with IsPreloadResultShown False gives True, while value True
            ' during review gives False. Because this line runs before _DelayedResults is stored,
            ' when the gate is open the ForcedHideParticipantResponse setter raises
            ' VotingGridSettingsUpdated while the old delay value is still held, and this setter
            ' then raises it a second time.
            ForcedHideParticipantResponse = value AndAlso Not IsPreloadResultShown
            _DelayedResults = value
            If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then
                RaiseEvent VotingGridSettingsUpdated()
            End If
            NotifyPropertyChanged("DelayedResults")
        End Set
    End Property

    Public Property NoOfDecimalPlaces() As Integer
        Get
            Return _NoOfDecimalPlaces
        End Get
        Set(value As Integer)
            _NoOfDecimalPlaces = value
            If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then
                RaiseEvent VotingGridSettingsUpdated()
                ' Inside the gate, the poll state is rebuilt so displayed figures use the new
                ' precision. NoOfDecimalValueChanged below fires regardless of the gate.
                RefreshPollState()
            End If
            RaiseEvent NoOfDecimalValueChanged()
            NotifyPropertyChanged("NoOfDecimalPlaces")
        End Set
    End Property


    Public Property NoGridFontSize() As Double
        Get
            Return _NoGridFontSize
        End Get
        Set(value As Double)
            ' CInt rounds half to even before storing, so 12.5 becomes 12 and 13.5 becomes 14.
            ' Listeners are told through the same NoOfDecimalValueChanged event used for decimal
            ' places.
            _NoGridFontSize = CInt(value)
            RaiseEvent NoOfDecimalValueChanged()
            NotifyPropertyChanged("NoGridFontSize")
        End Set
    End Property


    Public Property CategoryFontSize() As Double
        Get
            Return _CategoryFontSize
        End Get
        Set(value As Double)
            _CategoryFontSize = value

            If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then
                RaiseEvent VotingGridSettingsUpdated()
            End If

            NotifyPropertyChanged("CategoryFontSize")
        End Set
    End Property

    Public Property VotingRule() As String
        Get
            Return _VotingRule
        End Get
        Set(value As String)
            _VotingRule = value
            ' The rule text is pushed to listeners only while a poll is running.
            ' AdhocPropertiesUpdated fires on every assignment.
            If IsPolling Then RaiseEvent VotingRuleStringUpdated(value)
            RaiseEvent AdhocPropertiesUpdated()
            NotifyPropertyChanged("VotingRule")
        End Set
    End Property

    Public Property IsDemoMode() As Boolean
        Get
            Return _IsDemoMode

        End Get
        Set(value As Boolean)
            _IsDemoMode = value
            NotifyPropertyChanged("IsDemoMode")
        End Set
    End Property

    Public Property IsProjectorScreen() As Boolean
        Get
            Return _IsProjectorScreen
        End Get
        Set(value As Boolean)
            _IsProjectorScreen = value
            NotifyPropertyChanged("IsProjectorScreen")

        End Set
    End Property

    Public Property ShowSidebar() As Boolean
        Get
            Return _ShowSidebar
        End Get
        Set(value As Boolean)
            _ShowSidebar = value
            ' ShowSideBarEvent fires on every assignment, even when the value does not change.
            RaiseEvent ShowSideBarEvent(value)
            NotifyPropertyChanged("ShowSidebar")
        End Set
    End Property

    Public Property IsCompactLayout() As Boolean
        Get
            Return _IsCompactLayout
        End Get
        Set(value As Boolean)
            _IsCompactLayout = value
            ' Unlike its neighbours, this setter ignores RestrictIndividualEvent, so it raises the
            ' settings event even while LocalSettings is applying a batch.
            If UpdateSettingsLocally Then
                RaiseEvent VotingGridSettingsUpdated()
            End If
            NotifyPropertyChanged("IsCompactLayout")
        End Set
    End Property

    Public ReadOnly Property GetRows As String
        Get

            ' The null-conditional chain makes the test false when currentQuestion or GridSettings
            ' is Nothing. In that case the default of 9 rows is returned and converted to the
            ' String result type.
            If Not QuestionViewModel.currentQuestion?.GridSettings?.Rows Is Nothing Then
                Return QuestionViewModel.currentQuestion.GridSettings.Rows
            Else
                Return 9
            End If

        End Get

    End Property

    Public ReadOnly Property GetCols As String
        Get

            ' Falls back to 4 columns, again converted to String, when the question or its grid
            ' settings are missing.
            If Not QuestionViewModel.currentQuestion?.GridSettings?.Cols Is Nothing Then
                Return QuestionViewModel.currentQuestion.GridSettings.Cols
            Else
                Return 4
            End If

        End Get

    End Property

    Public Property Orientation() As String
        Get
            Return _Orientation
        End Get
        Set(value As String)
            _Orientation = value
            ' Changing orientation re-sends the stored SetRows and SetCols as integers. Text that
            ' CInt cannot convert throws here, before the Orientation notification.
            RaiseEvent UpdateGridSizeEvent(CInt(SetRows), CInt(SetCols))
            NotifyPropertyChanged("Orientation")

        End Set
    End Property

    Public Property ShowParticipantResponse() As Boolean
        Get
            Return _ShowParticipantResponse
        End Get
        Set(value As Boolean)
            _ShowParticipantResponse = value
            If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then
                RaiseEvent VotingGridSettingsUpdated()
            End If
            NotifyPropertyChanged("ShowParticipantResponse")
        End Set
    End Property

    Public Property ShowChart() As Boolean
        Get
            Return _ShowChart
        End Get
        Set(value As Boolean)
            _ShowChart = value

            ' ShowChartValueChanged is raised only for an online session, and it is raised in
            ' addition to the gated settings event below.
            If OnlineSession Then
                RaiseEvent ShowChartValueChanged(_ShowChart)
            End If

            If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then
                RaiseEvent VotingGridSettingsUpdated()
            End If
            NotifyPropertyChanged("ShowChart")
        End Set
    End Property

    Public Property GroupAnswers() As Boolean
        Get
            Return _GroupAnswers
        End Get
        Set(value As Boolean)
            _GroupAnswers = value
            ' Grouping is re-evaluated before the notification. Unlike most setters here, the
            ' settings event is raised after PropertyChanged.
            CheckAnswersGrouping(False)


            NotifyPropertyChanged("GroupAnswers")
            If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then
                RaiseEvent VotingGridSettingsUpdated()
            End If
        End Set
    End Property

    Public Property SortParticipants() As Boolean
        Get
            Return _SortParticipants
        End Get
        Set(value As Boolean)
            _SortParticipants = value

            If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then
                RaiseEvent VotingGridSettingsUpdated()
                ' SortingUpdate shares the settings gate, so sorting changes made during a
                ' LocalSettings batch are not announced through this event.
                RaiseEvent SortingUpdate(value)
            End If

            NotifyPropertyChanged("SortParticipants")
        End Set
    End Property

    ''' <summary>
    ''' This presents the state of voting grid when it is hide
    ''' </summary>
    ''' <remarks><see cref="DelayedResults"/> param does not force this param to true, it just prevents user interaction when it is true</remarks>
    Public Property ForcedHideParticipantResponse() As Boolean
        Get
            Return _ForcedHideParticipantResponse
        End Get
        Set(value As Boolean)
            _ForcedHideParticipantResponse = value
            ' Also set indirectly by DelayedResults, so one DelayedResults assignment can raise
            ' this settings event too.
            If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then RaiseEvent VotingGridSettingsUpdated()
            NotifyPropertyChanged("ForcedHideParticipantResponse")
        End Set
    End Property

    Public Property ShowSplitGuideColor() As Boolean
        Get
            Return _ShowSplitGuideColor
        End Get
        Set(value As Boolean)
            _ShowSplitGuideColor = value
            NotifyPropertyChanged("ShowSplitGuideColor")
        End Set
    End Property

    ''' <summary>
    ''' No change notification is raised, so the array should be in place before anything binds to
    ''' it.
    ''' </summary>
    Public Property ListDirections() As String()
        Get
            Return _ListDirections
        End Get
        Set(value As String())
            _ListDirections = value
        End Set
    End Property

    Public Property ListDirectionSelectedIndex() As Integer
        Get
            Return _ListDirectionSelectedIndex
        End Get
        Set(value As Integer)
            _ListDirectionSelectedIndex = value
            If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then
                RaiseEvent VotingGridSettingsUpdated()
            End If
            NotifyPropertyChanged("ListDirectionSelectedIndex")
        End Set
    End Property

    Public Property ShowColorBlind() As Boolean
        Get
            Return _ShowColorBlind
        End Get
        Set(value As Boolean)
            _ShowColorBlind = value
            If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then
                RaiseEvent VotingGridSettingsUpdated()
            End If
            NotifyPropertyChanged("ShowColorBlind")
        End Set
    End Property

    Public Property TopicTextOptions() As ObservableCollection(Of String)
        Get
            Return _TopicTextOptions
        End Get
        Set(value As ObservableCollection(Of String))
            _TopicTextOptions = value
            NotifyPropertyChanged("TopicTextOptions")
        End Set
    End Property

    Public Property TopicTextSelectedIndex() As Integer
        Get
            Return _TopicTextSelectedIndex
        End Get
        Set(value As Integer)
            _TopicTextSelectedIndex = value

            If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then
                RaiseEvent VotingGridSettingsUpdated()
            End If

            ' The topic text display is refreshed on every assignment, including during a
            ' LocalSettings batch when the settings event is suppressed.
            UpdateTopicTextSettings()
            NotifyPropertyChanged("TopicTextSelectedIndex")
        End Set
    End Property

    Public Property ChartLabelType() As String
        Get
            Return _ChartLabelType
        End Get
        Set(value As String)
            _ChartLabelType = value
            NotifyPropertyChanged("ChartLabelType")
        End Set
    End Property

    Public Property ResultsDisplayOptions() As String()
        Get
            Return _ResultsDisplayOptions
        End Get
        Set(value As String())
            _ResultsDisplayOptions = value
        End Set
    End Property

    Public Property ResultsDisplaySelectedIndex() As Integer
        Get
            Return _ResultsDisplaySelectedIndex
        End Get
        Set(value As Integer)
            _ResultsDisplaySelectedIndex = value
            ' The chosen index also becomes DefaultResultType. The poll state is refreshed only
            ' while neither polling nor previewing, so a live poll is not rebuilt by this change.
            DefaultResultType = value

            If Not IsPolling AndAlso Not IsPreviewing Then
                RefreshPollState()
            End If


            ' SetResultsType runs before the display settings are updated and before
            ' ResultTypeStringUpdated is raised below, so listeners receive ResultsTypeString
            ' after it has run.
            SetResultsType()
            UpdateResultsDisplaySettings(_ResultsDisplaySelectedIndex)

            ' The chart update is skipped only for an AnswersGrid that has no answers. For
            ' example, an AnswersGrid with MyAnswersList Nothing or empty is skipped, while a
            ' ParticipantsGrid always gets the update. AndAlso keeps the Count check from running
            ' on Nothing.
            If CurrentGridType <> ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Or
                (MyAnswersList IsNot Nothing AndAlso MyAnswersList.Count > 0) Then
                RaiseEvent UpdateResultsDisplayAndChart(_ResultsDisplaySelectedIndex, GetResponseDictForResult(Nothing))
            End If

            RaiseEvent ResultTypeStringUpdated(ResultsTypeString)
            RaiseEvent AdhocPropertiesUpdated()

            If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then
                RaiseEvent VotingGridSettingsUpdated()
            End If

            NotifyPropertyChanged("ResultsDisplaySelectedIndex")
        End Set
    End Property

    Private Sub ResultType_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' The handler reads the stored _ResultsDisplaySelectedIndex, not the event arguments, so
        ' it relies on the bound property having been updated before the selection event fires.
        RaiseEvent ResultsSelectedIndexUpdated(_ResultsDisplaySelectedIndex)
        RaiseEvent UpdateGridResultsDisplayEvent(_ResultsDisplaySelectedIndex)
        RefreshPollState()
    End Sub

    Public Property DontShowSidebarOnStart() As Boolean
        Get
            Return _DontShowSidebarOnStart
        End Get
        Set(value As Boolean)
            _DontShowSidebarOnStart = value
            NotifyPropertyChanged("DontShowSidebarOnStart")
        End Set
    End Property

    Public Property CurrentTopicVotingRule() As VotingRule
        Get
            Return _CurrentTopicVotingRule
        End Get
        Set(value As VotingRule)
            _CurrentTopicVotingRule = value
            NotifyPropertyChanged("CurrentTopicVotingRule")
        End Set
    End Property

    Public Property CountdownVM() As CountdownViewModel
        Get
            Return _CountdownVM
        End Get
        Set(value As CountdownViewModel)
            ' Reference comparison means reassigning the same view model raises no notification.
            If _CountdownVM IsNot value Then

                _CountdownVM = value
                NotifyPropertyChanged("CountdownVM")

            End If
        End Set
    End Property

    Public Property PollType() As PollingType
        Get
            Return _PollType
        End Get
        Set(value As PollingType)
            ' No notification is raised, so bindings pick up a new poll type only when they
            ' re-read the property.
            _PollType = value
        End Set
    End Property

    'This is used to show the number of Summary Counts on Poll Results No Grid Screen

    Public Property NoGridLayout() As List(Of String)
        Get
            Return _NoGridLayout
        End Get
        Set(value As List(Of String))
            _NoGridLayout = value

            ' The Integer count is used as a Boolean: zero is False, so an empty list skips the
            ' layout update but is still announced. Assigning Nothing throws on Count.
            If _NoGridLayout.Count Then
                UpdateNoGridLayout()
            End If
            NotifyPropertyChanged("NoGridLayout")
        End Set
    End Property

    Public Property OfflineSupport() As Boolean
        Get
            Return _OfflineSupport
        End Get
        Set(value As Boolean)
            _OfflineSupport = value
            NotifyPropertyChanged("OfflineSupport")
        End Set
    End Property

    Public Property OfflineSupportColumn() As String
        Get
            Return _OfflineSupportColumn
        End Get
        Set(value As String)
            _OfflineSupportColumn = value
            NotifyPropertyChanged("OfflineSupportColumn")
        End Set
    End Property

    Public Property AccessKey() As String
        Get
            Return _AccessKey
        End Get
        Set(value As String)
            _AccessKey = value
            NotifyPropertyChanged("AccessKey")
        End Set
    End Property

    Public Property MySingleVoteDataManager() As PollDataStore.InMenoryDataManagement.SingleVoteDataManager
        Get
            Return _MySingleVoteDataManager
        End Get
        Set(value As PollDataStore.InMenoryDataManagement.SingleVoteDataManager)
            _MySingleVoteDataManager = value
            NotifyPropertyChanged("MySingleVoteDataManager")
        End Set
    End Property

    Public Property MyMultiVoteDataManager() As PollDataStore.InMenoryDataManagement.MultiVoteDataManager
        Get
            Return _MyMultiVoteDataManager
        End Get
        Set(value As PollDataStore.InMenoryDataManagement.MultiVoteDataManager)
            _MyMultiVoteDataManager = value
            NotifyPropertyChanged("MyMultiVoteDataManager")
        End Set
    End Property

    Public Property MyAnswersList As ObservableCollection(Of ElectionAnswer)
        Get
            Return _MyAnswersList
        End Get
        Set(value As ObservableCollection(Of ElectionAnswer))
            _MyAnswersList = value
            NotifyPropertyChanged("MyAnswersList")
        End Set
    End Property


    Public Property DisplayParticipants() As BindingList(Of GridParticipant)
        Get
            Return _DisplayParticipants
        End Get
        Set(value As BindingList(Of GridParticipant))
            _DisplayParticipants = value
            NotifyPropertyChanged("DisplayParticipants")
        End Set
    End Property

    Public Property MyParticipants() As BindingList(Of GridParticipant)
        Get
            Return _MyParticipants
        End Get
        Set(value As BindingList(Of GridParticipant))
            _MyParticipants = value
            NotifyPropertyChanged("MyParticipants")
        End Set
    End Property

    Public Property ParticipantGroupsDic() As ObservableCollection(Of ParticipantGroupModel)
        Get
            Return _ParticipantGroupsDic
        End Get
        Set(value As ObservableCollection(Of ParticipantGroupModel))
            _ParticipantGroupsDic = value
            NotifyPropertyChanged("ParticipantGroupsDic")
        End Set
    End Property

    Public Property RestrictIndividualEvent() As Boolean
        Get
            Return _RestrictIndividualEvent
        End Get
        Set(value As Boolean)
            ' This is the gate that most setters here check, together with UpdateSettingsLocally,
            ' before raising VotingGridSettingsUpdated. LocalSettings clears it for the length of
            ' a batch.
            _RestrictIndividualEvent = value
            NotifyPropertyChanged("RestrictIndividualEvent")

        End Set
    End Property

#Region "Public Properties"

    Public Property RestrictiveListModeChecked() As Boolean
        Get
            Return _RestrictiveListModeChecked
        End Get
        Set(value As Boolean)
            _RestrictiveListModeChecked = value
            NotifyPropertyChanged("RestrictiveListModeChecked")
        End Set
    End Property

    Public Property ScreenWidth() As Double
        Get
            Return _ScreenWidth
        End Get
        Set(value As Double)
            _ScreenWidth = value
            NotifyPropertyChanged("ScreenWidth")
        End Set
    End Property

    Public Property GroupCount() As String
        Get
            Return _GroupCount
        End Get
        Set(value As String)
            _GroupCount = value
            NotifyPropertyChanged("GroupCount")
        End Set
    End Property

    Public Property RowCount() As String
        Get
            Return _RowCount
        End Get
        Set(value As String)
            ' No lower bound is applied here, unlike ColumnCount.
            _RowCount = value


            NotifyPropertyChanged("RowCount")
        End Set
    End Property

    Public Property ColumnCount() As String
        Get
            Return _ColumnCount
        End Get
        Set(value As String)
            _ColumnCount = value

            ' Empty, Nothing or values below 1 are replaced by 1, stored back as text, so "0",
            ' "-3" and "" all become "1". Non-numeric text makes CInt throw after the field has
            ' already been assigned, and the notification is then skipped.
            If String.IsNullOrEmpty(_ColumnCount) OrElse CInt(_ColumnCount) < 1 Then
                _ColumnCount = 1
            End If

            NotifyPropertyChanged("ColumnCount")
        End Set
    End Property

    Public Property SetRows() As String
        Get
            Return _SetRows
        End Get
        Set(value As String)
            _SetRows = value
            NotifyPropertyChanged("SetRows")
        End Set
    End Property

    Public Property SetCols() As String
        Get
            Return _SetCols
        End Get
        Set(value As String)
            _SetCols = value
            NotifyPropertyChanged("SetCols")
        End Set
    End Property

    Public Property GridSizeBtnShow() As Boolean
        Get
            Return _GridSizeBtnShow
        End Get
        Set(value As Boolean)
            _GridSizeBtnShow = value
            NotifyPropertyChanged("GridSizeBtnShow")

        End Set
    End Property

    Public ReadOnly Property UseParticipantAnswerGrid() As Boolean
        Get
            ' These derived flags raise no notification of their own, and the CurrentGridType
            ' setter announces only its own name, so bindings to them re-read only when they are
            ' refreshed some other way.
            Return CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantAnswersGrid
        End Get
    End Property

    Public ReadOnly Property UseParticipantGrid() As Boolean
        Get
            Return CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid
        End Get
    End Property

    Public ReadOnly Property IsNoGrid() As Boolean
        Get
            Return CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.NoGrid
        End Get
    End Property

    Public Property CurrentGridType() As ElectionAppEnums.VotingGridTypeEnum
        Get


            ' An unset field (0) is reported as ParticipantsGrid, so UseParticipantGrid is true
            ' before any grid type is assigned.
            If _CurrentGridType = 0 Then
                Return ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid
            Else
                Return _CurrentGridType

            End If

        End Get
        Set(value As ElectionAppEnums.VotingGridTypeEnum)
            _CurrentGridType = value
            ' The title bar layout is adjusted before the change is announced, so listeners see a
            ' title bar that already matches the new grid type.
            SetupTitleBarVisibility()
            NotifyPropertyChanged("CurrentGridType")
        End Set
    End Property

#End Region

#Region "New Grid Properties"


#End Region

#End Region


End Class
