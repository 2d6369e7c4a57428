#Region "Settings Section Variables Declarations"

Imports ElectionAppControlLibrary.ElectionAppEnums
Imports PollDataStore
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports ElectionAppControlLibrary.PollingUI.Components
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading

Partial Public Class ElectionAppUserControl
	Inherits System.Windows.Controls.UserControl

#Region "Settings Section Property Declarations"

	''' <summary>
	''' Gets or Sets TruncateName Property
	''' </summary>
	''' <value>Name To be truncated or not</value>
	''' <returns>Name To be truncated or not</returns>
	Public Property TruncateName As Boolean
		Get
			Return _TruncateName
		End Get
		Set(ByVal value As Boolean)
			_TruncateName = value
			NotifyPropertyChanged("TruncateName")
			' The settings event fires only when both UpdateSettingsLocally and
			' RestrictIndividualEvent are true; the change notification is raised regardless.
			If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then _
										   RaiseEvent VotingGridSettingsUpdated()
		End Set
	End Property

	''' <summary>
	''' Gets or Sets ShowIndicator Property
	''' </summary>
	''' <value>Indicator To be Shown or not</value>
	''' <returns>Indicator To be Shown or not</returns>
	Public Property ShowIndicator As Boolean
		Get
			Return _ShowIndicator
		End Get
		Set(ByVal value As Boolean)
			_ShowIndicator = value
			NotifyPropertyChanged("ShowIndicator")
			If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then _
										   RaiseEvent VotingGridSettingsUpdated()
		End Set
	End Property


	''' <summary>
	''' Gets or sets Show Status Bar value
	''' </summary>
	''' <value>It decides whther to show status bar or not</value>
	''' <returns>It decides whther to show status bar or not</returns>
	Public Property ShowStatusBar As Boolean
		Get
			Return _ShowStatusBar
		End Get
		Set(ByVal value As Boolean)
			_ShowStatusBar = value

			' Here the settings event is raised before the change notification, the reverse of the
			' order in TruncateName and ShowIndicator.
			If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then _
										   RaiseEvent VotingGridSettingsUpdated()
			NotifyPropertyChanged("ShowStatusBar")
		End Set
	End Property

	Public Property CurrentMultiVoteSettings As MultiVoteSettings

	''' <summary>
	''' It handles if the Winner has to be highlighted or not
	''' </summary>
	''' <value>True if Winner to be highlighted False if not to be highlighted </value>
	''' <returns>True if Winner to be highlighted False if not to be highlighted </returns>
	Public Property HighlightWinner As Boolean
		Get
			Return _HighlightWinner
		End Get
		Set(ByVal value As Boolean)
			_HighlightWinner = value
			If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then _
										   RaiseEvent VotingGridSettingsUpdated()
			NotifyPropertyChanged("HighlightWinner")
		End Set
	End Property

	''' <summary>
	''' Gets or sets Force 100% Precision value
	''' </summary>
	''' <value>It decides whether to Force 100% preision or not</value>
	''' <returns>it decides whether to Force 100% Precision or not</returns>
	Public Property Force100Percent As Boolean
		Get
			Return _Force100Percent
		End Get
		Set(ByVal value As Boolean)
			_Force100Percent = value
			NotifyPropertyChanged("Force100Percent")
			If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then _
										   RaiseEvent VotingGridSettingsUpdated()
		End Set
	End Property

	''' <summary>
	''' Gets or sets Connected Bases Count
	''' </summary>
	''' <value>It get or sets the connected bases count</value>
	''' <returns>It get or sets the connected bases count</returns>
	Public Property ConnectedBasesCount As Integer
		Get
			Return _ConnectedBasesCount
		End Get
		Set(ByVal value As Integer)
			_ConnectedBasesCount = value
			NotifyPropertyChanged("ConnectedBasesCount")
		End Set
	End Property

	''' <summary>
	''' gets or sets the list of bases
	''' </summary>
	''' <value>It gets or sets the list of bases</value>
	''' <returns>It gets or sets the list of bases</returns>
	Public Property BaseList As ObservableCollection(Of BaseDetails)
		Get
			Return _baseList
		End Get
		Set(ByVal value As ObservableCollection(Of BaseDetails))
			_baseList = value
			NotifyPropertyChanged("BaseList")
		End Set
	End Property

	''' <summary>
	''' gets or sets whether Reconnect Mode is Allowed or not
	''' </summary>
	''' <value>It gets or sets whether Reconnect Mode is Allowed or not</value>
	''' <returns>It gets or sets whether Reconnect Mode is Allowed or not</returns>
	Public Property AllowReconnect As Boolean
		Get
			Return _AllowReconnect
		End Get
		Set(ByVal value As Boolean)
			_AllowReconnect = value
			NotifyPropertyChanged("AllowReconnect")
		End Set
	End Property

	''' <summary>
	''' gets or sets whether it is Online Pollig or not
	''' </summary>
	''' <value>it gets or sets whether it is Online Pollig or not</value>
	''' <returns>it gets or sets whether it is Online Pollig or not</returns>
	Public Property OnlineSession As Boolean
		Get
			Return _OnlineSession
		End Get
		Set(ByVal value As Boolean)
			_OnlineSession = value
			NotifyPropertyChanged("OnlineSession")
		End Set
	End Property

	''' <summary>
	''' gets or Sets Polling Data it from the Data Base
	''' </summary>
	''' <value>it gets or Sets Polling Data it from the Data Base</value>
	''' <returns>it gets or Sets Polling Data it from the Data Base</returns>
	Public Property PollingDataId As String
		Get
			Return _PollingDataId
		End Get
		Set(ByVal value As String)
			_PollingDataId = value
			NotifyPropertyChanged("PollingDataId")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets Response History Dictionary
	''' </summary>
	''' <value>Respose History Dictionary</value>
	''' <returns>Respose History Dictionary</returns>
	Public Property ResponseHistory As Dictionary(Of Integer, List(Of Integer))
		Get
			Return _ResponseHistory
		End Get
		Set(ByVal value As Dictionary(Of Integer, List(Of Integer)))
			' Raises no change notification, so bindings to ConflictingVoters, ConflictingVotes
			' and ThresholdValue are not refreshed by this setter.
			_ResponseHistory = value
		End Set
	End Property

	''' <summary>
	''' gets Conflicting Voters Count Property 
	''' </summary>
	''' <value>Conflicting Voters Count</value>
	''' <returns>Conflicting Voters Count</returns>
	Public ReadOnly Property ConflictingVoters() As Integer
		Get
			' Counts keys whose response list holds more than one entry; a single answer or an
			' empty list is not a conflict. With the lists {1}, {2,3} and {1,2,3} this gives 2.
			Return ResponseHistory.[Select](Function(pair As KeyValuePair(Of Integer, List(Of Integer))) pair.Value).
				Where(Function(responseList As List(Of Integer)) responseList.Count > 1).Count()
		End Get
	End Property

	''' <summary>
	''' Gets ConflictingVotes Property
	''' </summary>
	''' <value>Number of Conflicting Votes</value>
	''' <returns>Number of Conflicting Votes</returns>
	Public ReadOnly Property ConflictingVotes() As Integer
		Get
			' Sums every response of each conflicting voter, the first one included, so this is
			' never less than twice ConflictingVoters. Example: lists {1}, {2,3} and {1,2,3} give
			' 2 + 3 = 5 votes.
			Return ResponseHistory.[Select](Function(pair As KeyValuePair(Of Integer, List(Of Integer))) pair.Value).
				Where(Function(responseList As List(Of Integer)) responseList.Count > 1). _
				Sum(Function(responseList As List(Of Integer)) responseList.Count)
		End Get
	End Property

	''' <summary>
	''' Gets ThreshholdValue Property
	''' </summary>
	''' <value>It calculates ThreshholdValue</value>
	''' <returns>It calculates ThreshholdValue</returns>
	Public ReadOnly Property ThresholdValue() As String
		Get
			' Double division, so an empty ResponseHistory gives 0/0 = NaN rather than an
			' exception, and NaN is what gets formatted. Example: 3 conflicting voters among 12
			' keys gives 3 / 12 * 100 = "25.00", two decimals in the current culture.
			Return ((CDbl(ConflictingVoters) / CDbl(ResponseHistory.Count)) * 100).ToString("N2")
		End Get
	End Property

	''' <summary>
	''' gets or Sets whether Panel is OperatorPanel or not
	''' </summary>
	''' <value>it gets or Sets whether Panel is OperatorPanel or not</value>
	''' <returns>it gets or Sets whether Panel is OperatorPanel or not</returns>
	Public Property IsOperatorPanel() As Boolean
		Get
			' Backed by the dependency property IsOperatorPanelProperty, so it can be bound or
			' styled; the backing value is read and written through GetValue and SetValue.
			Return CBool(GetValue(IsOperatorPanelProperty))
		End Get
		Set(ByVal value As Boolean)
			SetValue(IsOperatorPanelProperty, value)
		End Set
	End Property

	''' <summary>
	''' Gets or Sets Default Result Type 
	''' </summary>
	''' <value>It gets The Default Result Type</value>
	''' <returns>It gets The Deafult Result Type</returns>
	Public Property DefaultResultType As ResultsTypeEnumeration
		Get
			Return _DefaultResultType
		End Get
		Set(ByVal value As ResultsTypeEnumeration)
			_DefaultResultType = value
		End Set
	End Property

	''' <summary>
	''' Gets or Sets Result Type
	''' </summary>
	''' <value>Result Type</value>
	''' <returns>Result Type</returns>
	Public Property ResultType As ResultsTypeEnumeration
		Get
			Return _ResultType
		End Get
		Set(ByVal value As ResultsTypeEnumeration)
			_ResultType = value
			NotifyPropertyChanged("ResultType")
			' On the answers grids the new type is stored and announced, but the displayed counts
			' are not recomputed.
			If CurrentGridType = VotingGridTypeEnum.AnswersGrid OrElse
			CurrentGridType = VotingGridTypeEnum.ParticipantAnswersGrid Then Exit Property

			UpdateVotingResults(_ResultType)
		End Set
	End Property

	Public Sub ToggleToHighContrast()
		' ShowColorBlind alone chooses between the checked and unchecked high contrast handlers.
		If ShowColorBlind = True Then
			HighContrastToggleChecked()
		Else
			HighContrastToggleUnchecked()
		End If

	End Sub


	''' <summary>
	''' Update The answers grid status
	''' </summary>
	Public Sub UpdateAnswerGridPolledQuestionState(state As QuestionState, title As String)
		Try
			_ReviewQuestionState = state
			' The flag is true only while the grid settings, slide ordinal and display index are
			' applied. It is cleared before RefreshReviewPollState, so the refresh runs with it
			' off, and Finally clears it again when any step throws.
			_IsApplyingReviewQuestionState = True

			ApplyAnswerGridSettings()

			' then re-create the vote summary with the actual question results
			ReviewPollSlideOrdinal = state.PollSlideOrdinal
			ResultsDisplaySelectedIndex = state.ResultsDisplayIndex

			_IsApplyingReviewQuestionState = False
			RefreshReviewPollState()
		Catch ex As Exception
			HandleException(ex, "UpdateAnswerGridPolledQuestionState()", False)
		Finally
			_IsApplyingReviewQuestionState = False
		End Try
	End Sub

	''' <summary>
	''' RESPONSIBLE FOR UPDATING RESULT
	''' </summary>
	Private Sub UpdateVotingResults(_ResultType As ResultsTypeEnumeration)
		Select Case _ResultType
			Case ResultsTypeEnumeration.Numeric
				YesResultsCount = CStr(Me(YesResultsText))
				NoResultsCount = CStr(Me(NoResultsText))
				AbstainResultsCount = CStr(Me(AbstainResultsText))
				' Me(...) goes through the default VotesAsCount property, which yields 0 for a
				' state with no entry. Numeric and Percent rebuild the total from the raw counts;
				' the weighted cases below only round the total already held.
				TotalVoteCount = Me(YesResultsText) + Me(NoResultsText) + Me(AbstainResultsText)
			Case ResultsTypeEnumeration.Percent
				YesResultsCount = VotesAsPercent(YesResultsText)
				NoResultsCount = VotesAsPercent(NoResultsText)
				AbstainResultsCount = VotesAsPercent(AbstainResultsText)
				TotalVoteCount = Me(YesResultsText) + Me(NoResultsText) + Me(AbstainResultsText)
			Case ResultsTypeEnumeration.WeightedAbsolute
				' The rounded value passes through FormatPercentNumber as a string; for the total
				' it comes back through CDec, which parses using the current culture.
				YesResultsCount = FormatPercentNumber(Math.Round(VotesAsWeighted(YesResultsText), NoOfDecimalPlaces).ToString())
				NoResultsCount = FormatPercentNumber(Math.Round(VotesAsWeighted(NoResultsText), NoOfDecimalPlaces).ToString())
				AbstainResultsCount = FormatPercentNumber(Math.Round(VotesAsWeighted(AbstainResultsText), NoOfDecimalPlaces).ToString())
				TotalVoteCount = CDec(FormatPercentNumber(Math.Round(TotalVoteCount, NoOfDecimalPlaces).ToString()))
			Case ResultsTypeEnumeration.WeightedPercent
				YesResultsCount = VotesAsWeightedPercent(YesResultsText)
				NoResultsCount = VotesAsWeightedPercent(NoResultsText)
				AbstainResultsCount = VotesAsWeightedPercent(AbstainResultsText)
				TotalVoteCount = CDec(FormatPercentNumber(Math.Round(TotalVoteCount, NoOfDecimalPlaces).ToString()))
			' Any other result type leaves the displayed counts and total as they were.
			Case Else
				Exit Select
		End Select
	End Sub

	''' <summary>
	''' Gets or Sets UIMode
	''' </summary>
	''' <value>UIMode</value>
	''' <returns>UIMode</returns>
	Public Property UIMode As UIModeEnumeration
		Get
			Return _UIMode
		End Get
		Set(ByVal value As UIModeEnumeration)
			_UIMode = value
			NotifyPropertyChanged("UIMode")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets Total Number of Participants
	''' </summary>
	''' <value>Total Number of Participants</value>
	''' <returns>Total Number of Participants</returns>
	Public Property TotalNumberOfParticipants As Integer
		Get
			Return _TotalNumberOfParticipants
		End Get
		Set(ByVal value As Integer)
			_TotalNumberOfParticipants = value
			NotifyPropertyChanged("TotalNumberOfParticipants")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets the Total Vote Count
	''' </summary>
	''' <value>Total Count</value>
	''' <returns>Total Vote Count</returns>
	Public Property TotalVoteCount As Decimal
		Get
			Return _TotalVoteCount
		End Get
		Set(ByVal value As Decimal)
			_TotalVoteCount = value
			' Recomputes TitleCountOrientation from the new total; the string "check" itself is
			' never stored.
			TitleCountOrientation = "check"
			NotifyPropertyChanged("TotalVoteCount")
		End Set
	End Property

	''' <summary>
	''' Gets _VotesAsCount
	''' </summary>
	''' <value>Votes As count</value>
	''' <returns>Votes As count</returns>
	Private Property _VotesAsCount As Dictionary(Of String, Decimal)

	''' <summary>
	''' Gets or Sets the votes as count
	''' </summary>
	''' <param name="state">State of Vote</param>
	''' <value>Vote Decimal Value</value>
	''' <returns>Votes As Count</returns>  	
	Default Public Property VotesAsCount(ByVal state As String) As Decimal
		Get
			' A missing state reads as 0 without adding a key; only the setter adds one.
			If _VotesAsCount.ContainsKey(state) Then
				Return _VotesAsCount.Item(state)
			Else
				Return 0
			End If

		End Get
		Set(ByVal value As Decimal)
			' Each write recomputes every raw percentage, so setting Yes, No and Abstain in turn
			' runs the recalculation three times and raises a notification per state each time.
			_VotesAsCount(state) = value
			NotifyPropertyChanged(state + "VotesAsCount")
			UpdateRawPercentages()
		End Set
	End Property

	''' <summary>
	''' Gets and Sets Votes As Percent
	''' </summary>
	''' <value>Vote As Percent</value>
	''' <returns>Vote as Percent</returns>
	Private Property _VotesAsPercent As Dictionary(Of String, String)

	''' <summary>
	''' Gets or Sets the votes as percent
	''' </summary>
	''' <param name="state">Vote state</param>
	''' <value>Vote as Percent</value>
	''' <returns>Vote As percent String</returns>  	
	Public Property VotesAsPercent(ByVal state As String) As String
		Get
			' A missing state reads as the string "0" without adding a key.
			If _VotesAsPercent.ContainsKey(state) Then
				Return _VotesAsPercent.Item(state)
			Else
				Return "0"
			End If

		End Get
		Set(ByVal value As String)
			_VotesAsPercent(state) = value
			NotifyPropertyChanged(state + "VotesAsPercent")
		End Set
	End Property


	''' <summary>
	''' Gets and Sets Votes as Weighted
	''' </summary>
	''' <value>Votes As weighted</value>
	''' <returns>Votes as weighted</returns>
	Private Property _VotesAsWeighted As Dictionary(Of String, Decimal)

	''' <summary>
	''' Gets or Sets the votes as weighted
	''' </summary>
	''' <param name="state">Vote state</param>
	''' <value>Vote as weighted</value>
	''' <returns>Vote as weighted</returns>  	
	Public Property VotesAsWeighted(ByVal state As String) As Decimal
		Get
			If _VotesAsWeighted.ContainsKey(state) Then
				Return _VotesAsWeighted.Item(state)
			Else
				Return 0
			End If

		End Get
		Set(ByVal value As Decimal)

			' Each write recomputes every weighted percentage, as the count setter does for raw
			' percentages.
			_VotesAsWeighted(state) = value
			NotifyPropertyChanged(state + "VotesAsWeighted")
			UpdateWeightedPercentages()
		End Set
	End Property

	''' <summary>
	''' Gets or Sets VotesAsWeightedPercent
	''' </summary>
	''' <value>Votes As weighted percent</value>
	''' <returns>Votes as weighted percent</returns>
	Private Property _VotesAsWeightedPercent As Dictionary(Of String, String)

	''' <summary>
	''' Gets or Sets the votes as weighted Percent
	''' </summary>
	''' <param name="state">Vote state</param>
	''' <value>Vote as weighted percent</value>
	''' <returns>Vote as weighted percent</returns>  	
	Public Property VotesAsWeightedPercent(ByVal state As String) As String
		Get
			If _VotesAsWeightedPercent.ContainsKey(state) Then
				Return _VotesAsWeightedPercent.Item(state)
			Else
				Return "0"
			End If

		End Get
		Set(ByVal value As String)
			_VotesAsWeightedPercent(state) = value
			NotifyPropertyChanged(state + "VotesAsWeightedPercent")
		End Set
	End Property


	''' <summary>
	''' Resets Votes
	''' </summary>
	''' This method will reset the votes to empty values
	Public Sub ResetVotes()
		' Writes the backing dictionaries directly: no per-state notifications are raised,
		' percentages are not recomputed, the displayed count strings keep their old text, and
		' only states already present are reset, so no keys are added.
		Try
			TotalVoteCount = 0
			For Each item As String In {YesResultsText, NoResultsText, AbstainResultsText}
				If _VotesAsCount.ContainsKey(item) Then
					_VotesAsCount(item) = 0
				End If
				If _VotesAsPercent.ContainsKey(item) Then
					_VotesAsPercent(item) = "0"
				End If
				If _VotesAsWeighted.ContainsKey(item) Then
					_VotesAsWeighted(item) = 0
				End If
				If _VotesAsWeightedPercent.ContainsKey(item) Then
					_VotesAsWeightedPercent(item) = "0"
				End If
			Next
		Catch ex As Exception
			HandleException(ex, "ResetVotes()", False)
		End Try
	End Sub
	''' <summary>
	''' Updates Raw percentages
	''' </summary>
	Private Sub UpdateRawPercentages()
		Dim Quantity As Decimal

		If GetIgnoreNonVoters() Then
			' Reads the backing dictionary directly, not the indexer, so every entry of VoteStates
			' must already be a key here and in the loop below; a missing one throws
			' KeyNotFoundException instead of counting as 0.
			Quantity = VoteStates.Sum(Function(state) _VotesAsCount(state))
		Else
			Quantity = _TotalNumberOfParticipants
		End If

		Dim percent As Decimal
		' A zero base, from no votes or no participants, sets every percent to "0" instead of
		' dividing a Decimal by zero, which would throw.
		If Quantity <> 0 Then
			For Each state As String In VoteStates
				' Example: Yes 3, No 1, Abstain 0. Ignoring non-voters the base is 4, giving 75,
				' 25 and 0; otherwise with 10 participants the base is 10, giving 30, 10 and 0.
				percent = (100 * _VotesAsCount(state)) / Quantity
				VotesAsPercent(state) = FormatPercentNumber(percent.ToString())
			Next
		Else
			For Each state As String In VoteStates
				VotesAsPercent(state) = "0"
			Next
		End If
	End Sub

	''' <summary>
	''' Updates Weighted Percentages
	''' </summary>
	Private Sub UpdateWeightedPercentages()
		Dim Quantity As Decimal

		If GetIgnoreNonVoters() Then
			' Same rule as the raw percentages, with every state needing a key in the weighted
			' dictionary.
			Quantity = VoteStates.Sum(Function(state) _VotesAsWeighted(state))
		Else
			' Without ignoring non-voters the base is the summed weight of all participants, not
			' the weight that voted.
			Quantity = MyParticipants.Sum(Function(p) p.Weight)
		End If

		Dim percent As Decimal
		If Quantity <> 0 Then
			For Each state As String In VoteStates
				percent = (100 * _VotesAsWeighted(state)) / Quantity
				VotesAsWeightedPercent(state) = FormatPercentNumber(percent.ToString())
			Next
		Else
			For Each state As String In VoteStates
				VotesAsWeightedPercent(state) = "0"
			Next
		End If
	End Sub

	''' <summary>
	''' Gets FirstParticipantOrdinalToDisplay
	''' </summary>
	''' <value>First Participant Ordinal To Display</value>
	''' <returns>First Participant Ordinal To Display</returns>
	Public ReadOnly Property FirstParticipantOrdinalToDisplay() As Integer
		Get
			Return GetFirstParticipantOrdinalToDisplay()
		End Get
	End Property

	''' <summary>
	''' Gets or Sets NumberOfParticipantsToDisplay
	''' </summary>
	''' <value>Number Of Participants To Display</value>
	''' <returns>Number Of Participants To Display</returns>
	Public Property NumberOfParticipantsToDisplay As Integer
		Get
			Return _NumberOfParticipantsToDisplay
		End Get
		Set(ByVal value As Integer)
			_NumberOfParticipantsToDisplay = value
			' Row, column and group row counts are announced with this value so bindings to them
			' re-read it.
			NotifyPropertyChanged("RowCount")
			NotifyPropertyChanged("ColumnCount")
			NotifyPropertyChanged("GroupRowCount")
			NotifyPropertyChanged("NumberOfParticipantsToDisplay")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets PollingStatusText
	''' </summary>
	''' <value>Polling Text</value>
	''' <returns>Polling Status Text</returns>
	Public Property PollingStatusText As String
		Get
			Return _PollingStatusText
		End Get
		Set(ByVal value As String)
			' Every status text change first copies ConfirmVote from the side bar settings, when
			' those exist, so IsConfirmVote follows them on each update.
			If (MainLayout.SideBarSettings IsNot Nothing) Then
				Me.IsConfirmVote = MainLayout.SideBarSettings.ConfirmVote
			End If

			_PollingStatusText = value
			' The value is stored before AdhocPropertiesUpdated is raised, so listeners read the
			' new text; the binding notification comes after them.
			RaiseEvent AdhocPropertiesUpdated()
			NotifyPropertyChanged("PollingStatusText")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets PollingStatusBarColor
	''' </summary>
	''' <value>Polling Status Bar Colors</value>
	''' <returns>Polling Status Bar Colors</returns>
	Public Property PollingStatusBarColor As SolidColorBrush
		Get
			Return _PollingStatusBarColor
		End Get
		Set(ByVal value As SolidColorBrush)
			_PollingStatusBarColor = value
			RaiseEvent AdhocPropertiesUpdated()
			NotifyPropertyChanged("PollingStatusBarColor")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets PollingStatusTextColor
	''' </summary>
	''' <value>Polling status Text Color</value>
	''' <returns>Polling Status Text Color</returns>
	Public Property PollingStatusTextColor As SolidColorBrush
		Get
			Return _PollingStatusTextColor
		End Get
		Set(ByVal value As SolidColorBrush)
			_PollingStatusTextColor = value
			RaiseEvent AdhocPropertiesUpdated()
			NotifyPropertyChanged("PollingStatusTextColor")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets PollingStatusLineIndicator
	''' </summary>
	Public Property PollingStatusLineIndicator As SolidColorBrush
		Get
			Return _PollingStatusLineIndicator
		End Get
		Set(ByVal value As SolidColorBrush)
			_PollingStatusLineIndicator = value
			RaiseEvent AdhocPropertiesUpdated()
			NotifyPropertyChanged("PollingStatusLineIndicator")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets InstructionMessage
	''' </summary>
	''' <value>Instruction Message</value>
	''' <returns>Instruction Message</returns>
	Public Property InstructionMessage As String
		Get
			Return _InstructionMessage
		End Get
		Set(ByVal value As String)
			_InstructionMessage = value
			NotifyPropertyChanged("InstructionMessage")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets CurrentPageString
	''' </summary>
	''' <value>Current Page Strting</value>
	''' <returns>Current Page String</returns>
	Public Property CurrentPageString As String
		Get
			Return _CurrentPageString
		End Get
		Set(ByVal value As String)
			_CurrentPageString = value
			NotifyPropertyChanged("CurrentPageString")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets ActiveParticipantsCount
	''' </summary>
	''' <value>Active Participants Count </value>
	''' <returns>Active Participants Count</returns>
	Public Property ActiveParticipantsCount As Integer
		Get
			Return _ActiveParticipantsCount
		End Get
		Set(ByVal value As Integer)
			_ActiveParticipantsCount = value
			NotifyPropertyChanged("ActiveParticipantsCount")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets InActiveParticipantsCount
	''' </summary>
	''' <value>Inactive Participants Count</value>
	''' <returns>Inactive Participants Count</returns>
	Public Property InActiveParticipantsCount As Integer
		Get
			Return _InActiveParticipantsCount
		End Get
		Set(ByVal value As Integer)
			_InActiveParticipantsCount = value
			NotifyPropertyChanged("InActiveParticipantsCount")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets CurrentPage
	''' </summary>
	''' <value>current Page</value>
	''' <returns>Current Page</returns>
	Public Property CurrentPage As Integer
		Get
			Return _CurrentPage
		End Get
		Set(ByVal value As Integer)
			_CurrentPage = value
			NotifyPropertyChanged("CurrentPage")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets TotalPages
	''' </summary>
	''' <value>Total Pages</value>
	''' <returns>Total Pages</returns>
	Public Property TotalPages As Integer
		Get
			Return _TotalPages
		End Get
		Set(ByVal value As Integer)
			_TotalPages = value
			NotifyPropertyChanged("TotalPages")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets VoteTitle
	''' </summary>
	''' <value>Vote Title</value>
	''' <returns>Vote Title</returns>
	Public Property VoteTitle As String
		Get
			Return _VoteTitle
		End Get
		Set(ByVal value As String)
			_VoteTitle = value
			NotifyPropertyChanged("VoteTitle")
			RaiseEvent AdhocPropertiesUpdated()
		End Set
	End Property

	Public Property NoGridPreviewIsReady As Boolean
		Get
			Return _NoGridPreviewIsReady
		End Get
		Set(ByVal value As Boolean)
			_NoGridPreviewIsReady = value
			NotifyPropertyChanged("NoGridPreviewIsReady")
		End Set
	End Property


	''' <summary>
	''' Gets or Sets KeypadSerialNumberVisibility
	''' </summary>
	''' <value>Keypad Serial Number Visibility</value>
	Public Property KeypadSerialNumberVisibility As Visibility
		Get
			Return _KeypadSerialNumberVisibility
		End Get
		Set(ByVal value As Visibility)
			_KeypadSerialNumberVisibility = value
			NotifyPropertyChanged("KeypadSerialNumberVisibility")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets VoteIndicatorVisibility
	''' </summary>
	''' <value>Vote Indicator Visibility</value>
	''' <returns>Vote Indicator Visibility</returns>
	Public Property VoteIndicatorVisibility As Visibility
		Get
			Return _VoteIndicatorVisibility
		End Get
		Set(ByVal value As Visibility)
			_VoteIndicatorVisibility = value
			NotifyPropertyChanged("VoteIndicatorVisibility")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets YesResultsText
	''' </summary>
	Public Property YesResultsText() As String
		Get
			Return _YesResultsText
		End Get
		Set(ByVal value As String)
			_YesResultsText = value
			NotifyPropertyChanged("YesResultsText")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets NoResultsText
	''' </summary>
	Public Property NoResultsText() As String
		Get
			Return _NoResultsText
		End Get
		Set(ByVal value As String)
			_NoResultsText = value
			NotifyPropertyChanged("NoResultsText")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets AbstainResultsText
	''' </summary>
	Public Property AbstainResultsText() As String
		Get
			Return _AbstainResultsText
		End Get
		Set(ByVal value As String)
			_AbstainResultsText = value
			NotifyPropertyChanged("AbstainResultsText")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets TitleCountOrientation
	''' </summary>
	Public Property TitleCountOrientation As String
		Get
			Return _TitleCountOrientation
		End Get
		Set(ByVal value As String)
			' The assigned value is ignored; any assignment, such as the "check" written by the
			' count setters, recomputes the orientation from the current strings. Yes and the
			' total allow four characters but No and Abstain only three, so Yes "1234" stays
			' horizontal while No "1234" turns vertical. A total of 100.5 is "100.5", five
			' characters, and also gives vertical. Or does not short-circuit, so every length is
			' read on each call.
			If _YesResultsCount.Length > 4 Or _NoResultsCount.Length > 3 Or _AbstainResultsCount.Length > 3 Or _TotalVoteCount.ToString().Length > 4 Then
				_TitleCountOrientation = "Vertical"
			Else
				_TitleCountOrientation = "horizontal"
			End If
			NotifyPropertyChanged("TitleCountOrientation")
		End Set
	End Property


	''' <summary>
	''' Gets TotalResultsText
	''' </summary>
	Public ReadOnly Property TotalResultsText() As String
		Get
			Return _TotalResultsText
		End Get
	End Property

	''' <summary>
	''' Gets or Sets YesResultsCount
	''' </summary>
	Public Property YesResultsCount() As String
		Get
			Return _YesResultsCount
		End Get
		Set(ByVal value As String)
			_YesResultsCount = value
			TitleCountOrientation = "check"
			NotifyPropertyChanged("YesResultsCount")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets NoResultsCount
	''' </summary>
	Public Property NoResultsCount() As String
		Get
			Return _NoResultsCount
		End Get
		Set(ByVal value As String)
			_NoResultsCount = value
			TitleCountOrientation = "check"
			NotifyPropertyChanged("NoResultsCount")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets AbstainResultsCount
	''' </summary>
	Public Property AbstainResultsCount() As String
		Get
			Return _AbstainResultsCount
		End Get
		Set(ByVal value As String)
			_AbstainResultsCount = value
			TitleCountOrientation = "check"
			NotifyPropertyChanged("AbstainResultsCount")
		End Set
	End Property
	''' <summary>
	''' Gets FontColorBrush
	''' </summary>
	Public ReadOnly Property FontColorBrush() As SolidColorBrush
		Get
			Return _FontColorBrush
		End Get
	End Property

	''' <summary>
	''' Gets or Sets FontColor
	''' </summary>
	Public Property FontColor() As System.Windows.Media.Color
		Get
			Return _FontColor
		End Get
		Set(ByVal value As System.Windows.Media.Color)
			_FontColor = value
			' The brush properties are read-only, so this setter is the only place a new brush is
			' built; a reference to the earlier brush keeps the old colour.
			_FontColorBrush = New SolidColorBrush(_FontColor)


			NotifyPropertyChanged("FontColorBrush")
			NotifyPropertyChanged("FontColor")
			If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then _
										   RaiseEvent VotingGridSettingsUpdated()
		End Set
	End Property

	''' <summary>
	''' Gets BackColorBrush
	''' </summary>
	Public ReadOnly Property BackColorBrush() As SolidColorBrush
		Get
			Return _BackColorBrush
		End Get
	End Property

	''' <summary>
	''' Gets or Sets BackColor
	''' </summary>
	Public Property BackColor() As System.Windows.Media.Color
		Get
			Return _BackColor
		End Get
		Set(ByVal value As System.Windows.Media.Color)
			_BackColor = value
			_BackColorBrush = New SolidColorBrush(_BackColor)
			NotifyPropertyChanged("BackColorBrush")
			NotifyPropertyChanged("BackColor")
			If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then _
										   RaiseEvent VotingGridSettingsUpdated()
		End Set
	End Property

	''' <summary>
	''' Gets IndicatorBrush
	''' </summary>
	Public ReadOnly Property IndicatorBrush() As SolidColorBrush
		Get
			Return _IndicatorBrush
		End Get
	End Property

	''' <summary>
	''' Gets or Sets IndicatorColor
	''' </summary>
	Public Property IndicatorColor() As System.Windows.Media.Color
		Get
			Return _IndicatorColor
		End Get
		Set(ByVal value As System.Windows.Media.Color)
			_IndicatorColor = value
			_IndicatorBrush = New SolidColorBrush(_IndicatorColor)
			NotifyPropertyChanged("IndicatorColor")
			NotifyPropertyChanged("IndicatorBrush")
			If UpdateSettingsLocally AndAlso RestrictIndividualEvent Then _
										   RaiseEvent VotingGridSettingsUpdated()
		End Set
	End Property

	''' <summary>
	''' Gets or Sets ScreenshotProgress
	''' </summary>
	Public Property ScreenshotProgress() As Double
		Get
			Return _ScreenshotProgress
		End Get
		Set(ByVal value As Double)
			_ScreenshotProgress = value
			NotifyPropertyChanged("ScreenshotProgress")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets IsPopupShown
	''' </summary>
	Public Property IsPopupShown() As Boolean
		Get
			Return _IsPopupShown
		End Get
		Set(ByVal value As Boolean)
			_IsPopupShown = value
			NotifyPropertyChanged("IsPopupShown")
		End Set
	End Property


	''' <summary>
	''' Gets GroupVoteSummaryViewModel
	''' </summary>
	Public ReadOnly Property GroupVoteSummaryViewModel As GroupVoteSummaryViewModel
		Get
			Return _GroupVoteSummaryViewModel
		End Get
	End Property

	''' <summary>
	''' Gets or Sets DoNotConfirmResetPoll
	''' </summary>
	Public Property DoNotConfirmResetPoll As Boolean
		Get
			Return _DoNotConfirmResetPoll
		End Get
		Set(ByVal value As Boolean)
			If value <> _DoNotConfirmResetPoll Then
				_DoNotConfirmResetPoll = value
				' Raised only on an actual change, and with the inverted value: true means a reset
				' now needs confirmation. The binding notification is raised either way.
				RaiseEvent ClearResponseConfimationUpdatedEvent(Not _DoNotConfirmResetPoll)
			End If

			NotifyPropertyChanged("DoNotConfirmResetPoll")
		End Set
	End Property

	''' <summary>
	''' Gets or Sets IsPercentResult
	''' </summary>
	Public Property IsPercentResult As Boolean
		Get
			Return _IsPercentResult
		End Get
		Set(ByVal value As Boolean)
			_IsPercentResult = value
			NotifyPropertyChanged("IsPercentResult")
		End Set
	End Property


	''' <summary>
	''' Gets or sets ResultsTypeString
	''' </summary>
	Public Property ResultsTypeString As String
		Get
			Return _ResultsTypeString
		End Get
		Set(ByVal value As String)
			_ResultsTypeString = value
			' NoOfDecimalValueChanged is raised on every set; the other two events only while
			' polling.
			RaiseEvent NoOfDecimalValueChanged()
			If (Me.IsPolling) Then
				RaiseEvent ResultTypeStringUpdated(value)
				' Sends the counts and total as they stand; nothing here recomputes them for the
				' new result type.
				RaiseEvent VotesCountUpdated(TotalVoteCount, YesResultsCount, NoResultsCount, AbstainResultsCount)
			End If
			NotifyPropertyChanged("ResultsTypeString")
		End Set
	End Property

	''' <summary>
	''' Gets or sets the name existence.
	''' </summary>
	Public Property IsNameExist As Boolean
		Get
			Return _IsNameExist
		End Get
		Set(ByVal value As Boolean)
			_IsNameExist = value
			' Clearing IsNameExist forces ShowNames off; setting it true does not turn ShowNames
			' back on. ShowNames is announced even when it did not change.
			If Not IsNameExist Then
				Me.ShowNames = False
			End If

			NotifyPropertyChanged("ShowNames")
			NotifyPropertyChanged("IsNameExist")
		End Set
	End Property
#End Region


End Class
#End Region
