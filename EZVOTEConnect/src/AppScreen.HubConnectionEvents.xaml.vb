' Handles the events raised by the operator poll hub proxy for the AppScreen window, and forwards
' UI work to the window's Dispatcher. Each handler is wrapped in Try/Catch and reports failures
' through HandleExceptionOnUiThread or HandleException. The connection lifecycle runs as follows:
' a retry shows the shared reconnecting prompt. Reconnecting hands the proxy back to every
' election app control, restores the slideshow state for the current app type and hides the
' prompt. Disconnecting marks moved keypads offline and may ask the operator to reconnect.
' Template settings and town vote settings are turned into view models and pushed to the hub with
' the cloud credential's JoinAccessKey.
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels
Imports ListViewerControl
Imports ElectionAppControlLibrary
Imports EZVOTEConnect.DorravoCloudVoteEnums
Imports SubscriptionModels

Imports System.Threading
Imports System.Windows.Automation
Imports System.Windows.Threading
Imports PollModels
Imports WindowsManager
Imports LoadingSpinnerControl
Imports WelneVex
Imports System.Data.SqlTypes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports SlideShowViewerControl
Imports System.Windows.Media.Animation
Imports LoggingLibrary
Imports ObjectSerializer
Imports PollHubProxyForWPF
Imports HardwarePollingManager
Imports PPTXConvertor
Imports ScreenLibrary
Imports MelreTor.ViewModels.Template
Imports CategoryDetailViewModels
Imports CategoryGameAppControlLibrary
Imports MelreTor.ViewModels.Setting
Imports TwoButtonPrompt

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Window

#Region "Private Objects"

    '' Used by Polling Hub V2 (Operator side)





#End Region



    ''' <summary>
    ''' The dictionary keys are ignored, and each value list becomes one row for the operator panel.
    ''' The row holds the first entry's PollingParticipantId, the first entry's ParticipantUniqueId,
    ''' a blocked flag, False for inactive, and then every entry's Value. For example, a list of two
    ''' entries yields a six-item array. An empty list gives default ids from FirstOrDefault.
    ''' </summary>
    Public Sub TownVoteAddInactiveParticipant(inactiveParticipants As Dictionary(Of Integer, List(Of GetPLJoinSessionDataVM))) Handles OperatorPollHubProxy.AddInactiveParticipant
        Try
            For Each p As List(Of GetPLJoinSessionDataVM) In inactiveParticipants.Values
                Dim participantKeypadData As New List(Of Object) From {p.Select(Function(x) x.PollingParticipantId).FirstOrDefault(), p.Select(Function(x) x.ParticipantUniqueId).FirstOrDefault()}
                ' The unique id at index 1 is converted with CStr so it can be looked up in the
                ' blocked-participant collection by string.
                participantKeypadData.Add(ElectionAppUserControl.BlockedParticipants.Contains(CStr(participantKeypadData(1))))
                participantKeypadData.Add(False) 'Active
                participantKeypadData.AddRange(p.Select(Function(x) x.Value))

                ' participantKeypadData is declared inside the loop, so each queued UI call
                ' captures its own row. If OperatorPanel is Nothing when the delegate runs, the
                ' row is dropped.
                Me.Dispatcher.BeginInvoke(Sub()
                                              OperatorPanel?.AddInactiveParticipant(participantKeypadData.ToArray())
                                          End Sub)
            Next
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "TownVoteAddInactiveParticipant")
        End Try
    End Sub

    Public Sub OnOperatorHubException(targetMessage As String) Handles OperatorPollHubProxy.OnException
        ' The hub's error text is wrapped in an Exception so that it goes through the same
        ' UI-thread reporting path as real exceptions.
        HandleExceptionOnUiThread(New Exception(targetMessage), "Hub: ")
    End Sub

    Public Sub OnStartSlideshow_Handler() Handles OperatorPollHubProxy.OnStartSlideshow
        Try
            ' The create-session completion is skipped only when a mobile polling session is
            ' reconnecting. The flag is cleared right after, so the next slideshow start runs the
            ' completion normally.
            If Not (AppStateModel.PollingAppType = PollingAppType.MobilePolling And IsReconnectingWithHub) Then
                Me.Dispatcher.BeginInvoke(New ThreadStart(AddressOf HandleHubCreatePollingSessionComplete), DispatcherPriority.Normal)
            End If

            IsReconnectingWithHub = False

            'Set Template Setting
            If OperatorPollHubProxy IsNot Nothing AndAlso _TownvoteTemplateSettings IsNot Nothing Then
                ' The settings are copied into TemplateSettingsViewModel only when both the proxy
                ' and the cached town vote settings exist. Otherwise nothing is sent.
                Dim templateSetting As TemplateSettingGetViewModel = _TownvoteTemplateSettings
                ' ColorPalette joins the ten chart option colors, in order 1 to 10, into one
                ' comma-separated string. An empty color still keeps its comma slot, so the
                ' positions stay stable.
                Dim setting As TemplateSettingsViewModel = New TemplateSettingsViewModel() With {
                    .ChartLabelType = templateSetting.ChartLabelType,
                    .ChartType = templateSetting.DefaultChartType,
                    .ChartValuesType = templateSetting.ChartValuesType,
                    .ColorPalette = $"{templateSetting.ChartOption1Color},{templateSetting.ChartOption2Color},{templateSetting.ChartOption3Color},{templateSetting.ChartOption4Color},{templateSetting.ChartOption5Color},{templateSetting.ChartOption6Color},{templateSetting.ChartOption7Color},{templateSetting.ChartOption8Color},{templateSetting.ChartOption9Color},{templateSetting.ChartOption10Color}",
                    .FontColor = templateSetting.MessageFontColor,
                    .FontSize = templateSetting.MessageFontSize,
                    .MessageBackgroundColor = templateSetting.MessageBackgroundColor,
                    .MessagePosition = templateSetting.MessagePosition,
                    .Opacity = templateSetting.MessageBackgroundOpacity,
                    .ShowChart = templateSetting.ShowChart,
                    .ChartValueDecimalPlaces = templateSetting.ChartValueDecimalPlaces
                }
                OperatorPollHubProxy.SetTemplateSettings(setting, CommonComponents.MyCloudCredential.JoinAccessKey)
            End If

        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "OnStartSlideshow_Handler")
        End Try
    End Sub

    ''' <summary>
    ''' Called when the Signal R connection between the app and the hub has become slow
    ''' </summary>
    Public Sub SlowHubConnection_Handler() Handles OperatorPollHubProxy.OnConnectionSlow
        Try

            Dim propDict As New Dictionary(Of String, String)
            propDict.Add("message", "We are experiencing slow Internet connection. This might affect current polling session.")
            propDict.Add("buttontext", "OK")
            ' Dispatcher.Invoke is synchronous, so the hub callback waits until
            ' ShowAsyncPopupMessage returns on the UI thread. The "message" and "buttontext" keys
            ' are what that method receives.
            Me.Dispatcher.Invoke(New ParameterizedThreadStart(AddressOf ShowAsyncPopupMessage), DispatcherPriority.Normal, propDict)

        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "SlowHubConnection_Handler")
        End Try
    End Sub

    Public Sub ConnectionError_Handler(ex As Exception) Handles OperatorPollHubProxy.OnConnectionError
        Try
            ' Connection errors are only logged here and show nothing to the user. The catch
            ' covers failures of the logger itself.
            _Loger.LogException("ConnectionError_Handler", ex)
        Catch inner As Exception
            HandleExceptionOnUiThread(inner, "ConnectionError_Handler")
        End Try
    End Sub

    Public Sub RetryAttemptCount_Handler(retryCount As Integer) Handles OperatorPollHubProxy.RetryAttemptCount
        Try
            ' Each retry reopens the reconnecting prompt before the attempt number is logged. The
            ' prompt is not hidden here; HubReconnected_Handler hides it.
            HubReconnecting_Handler(retryCount)
            _Loger.LogInformation("RetryAttemptCount_Handler", String.Format("Retry attempt: {0}", retryCount))
        Catch inner As Exception
            HandleExceptionOnUiThread(inner, "RetryAttemptCount_Handler")
        End Try
    End Sub

    ''' <summary>
    ''' Reconfigures the shared tbpGeneric prompt as a one-button "Hide" notice and shows it on the
    ''' UI thread. The same prompt instance is used for other messages, so its subtitle and buttons
    ''' are overwritten each time.
    ''' </summary>
    Public Sub HubReconnecting_Handler(Optional count As Integer = 1)

        Try
            Me.Dispatcher.BeginInvoke(
                Sub()
                    tbpGeneric.PopupSubtitle = "Reconnecting to Cloud..."
                    tbpGeneric.ShowButtonTwo = False
                    tbpGeneric.ButtonOneText = "Hide"
                    tbpGeneric.ShowDialog()
                End Sub, DispatcherPriority.Normal)

        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "HubReconnecting_Handler")
        End Try
    End Sub

    ''' <summary>
    ''' The order matters: the active control is told first, then every control gets the proxy
    ''' again, then the session state is restored for the app type, and only then is the
    ''' reconnecting prompt hidden.
    ''' </summary>
    Public Sub HubReconnected_Handler() Handles OperatorPollHubProxy.OnReconnected
        Try
            Me.MyActiveElectionAppUserControl?.HubReconnected()
            ReInitializePollHubProxy(OperatorPollHubProxy)
            If AppStateModel.PollingAppType = PollingAppType.ElectionsTownvote Then
                ' The town vote slideshow is rebuilt from the active template session key, the
                ' active polling data id and the current ShowChart choice.
                OperatorPollHubProxy.RefreshSlideshowForTownVote(CommonComponents.MyCloudCredential,
                                                       _ActivePollingTemplateSessionKey, CInt(_ActivePollingSessionHeader.ActivePollingDataId), MyElectionAppUserControl.ShowChart)
                ' Responses are fetched only while a poll is open. Their timestamps are replayed
                ' into the local model before the operator panel is repopulated.
                If IsPollingInProgress() Then
                    Dim responses = CommonComponents.PollingHubService.GetCurrentSlideResponsesWithTimeStamp(CommonComponents.MyCloudCredential.JoinAccessKey)
                    GetCurrentSlideResponsesWithTimeStamp(responses)
                End If

                'End of restoring model data
                Me.Dispatcher.BeginInvoke(Sub() RepopulateOperatorPanel())

            ElseIf AppStateModel.PollingAppType = PollingAppType.MobilePolling Then
                ' Mobile polling restores the response counter by summing the list sizes per key,
                ' then adding responses held by the hardware manager for the open poll. For
                ' example, keys with 3 and 2 responses plus 4 unmapped responses call
                ' OnResponsesReceived with 9.
                Dim responseDictionary = CommonComponents.PollingHubService.GetCurrentSlideResponses(CommonComponents.MyCloudCredential.JoinAccessKey)
                Dim totalCount As Integer = 0
                For Each key In responseDictionary.Keys
                    totalCount += responseDictionary(key).Count
                Next
                Dim unmappedResponses = HardwarePollingManagerObj.GetAllResponsesForOpenPoll(50)
                OnResponsesReceived(totalCount + unmappedResponses.Count, True)

                ' The template settings are fetched again from the cloud API and stored in the
                ' active template session. They are then saved to the local poll service, so the
                ' local copy and the slideshow's ShowChart match what the cloud returns.
                Dim templateSettings = CommonComponents.CloudVoteApiClientObj.GetTemplateSettings(CInt(_ActiveTemplateSession.TemplateSessionKey))
                _ActiveTemplateSession.TemplateSettings = templateSettings
                MobilePollingSlideShowSetupControl.ShowChart = templateSettings.ShowChart
                _MyLocalPollService.PutTemplateSession(CommonComponents.MyCloudCredential, _ActiveTemplateSession.TemplateSessionKey, _ActiveTemplateSession)

                ' The slideshow is reinitialized with the freshly fetched ShowChart value rather
                ' than the value held before the reconnect.
                OperatorPollHubProxy.InitializeSlideshow(CommonComponents.MyCloudCredential, _ActivePollingTemplateSessionKey, CInt(_ActivePollingSessionHeader.ActivePollingDataId), templateSettings.ShowChart)
            End If

            ' The reconnecting prompt is hidden for every app type.
            Me.Dispatcher.BeginInvoke(New ThreadStart(AddressOf tbpGeneric.HideHandlerDialog), DispatcherPriority.Normal)
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "HubReconnected_Handler")
        End Try
    End Sub


    ''' <summary>
    ''' Gives the given proxy to every election app control through HubConnected, so each one works
    ''' with the current connection. It is called both after a reconnect and whenever the state
    ''' changes to Connected.
    ''' </summary>
    Private Sub ReInitializePollHubProxy(ByRef _OperatorPollHubProxy As PollHubProxy)
        Try
            Dim myElectionAppList = Me.GetAllElectionAppUserControls()

            For Each electionApp In myElectionAppList
                electionApp.HubConnected(_OperatorPollHubProxy)
            Next
        Catch ex As Exception
            HandleException(ex, "ReInitializePollHubProxy")
        End Try

    End Sub

    Public Sub HubDisconnected_Handler() Handles OperatorPollHubProxy.OnDisconnected
        Try

            ' This applies only to hybrid sessions with offline support. Participants whose keypad
            ' was in the Moved state are switched to Offline, and their serial text is reset to
            ' their keypad id.
            If MyActiveElectionAppUserControl IsNot Nothing AndAlso MyActiveElectionAppUserControl.OfflineSupport AndAlso MyActiveElectionAppUserControl.IsHybrid Then 'If offline support is enabled and the session is a hybrid session
                For Each participant As GridParticipant In MyActiveElectionAppUserControl.MyParticipants.Where(Function(p) p.ActiveState = GridParticipant.ActiveStateEnumeration.Moved) 'If a keypad is moved, make its keypad ID as offline
                    participant.ActiveState = GridParticipant.ActiveStateEnumeration.Offline 'Make it offline
                    participant.KeypadSerialNumberStr = CStr(participant.KeypadID)
                Next
            End If

            _Loger.LogInformation("HubDisconnected_Handler", "Hub connection disconnected")

            ' The reconnect prompt appears only when the proxy still reports Connected and its
            ' _Retry flag is set. Both conditions are evaluated, because the check uses And.
            If OperatorPollHubProxy.HubState = Microsoft.AspNetCore.SignalR.Client.HubConnectionState.Connected And OperatorPollHubProxy._Retry Then
                ' ShowAsyncDisconnectedMessage reads the "message", "button1text" and
                ' "button2text" keys. It is run synchronously on the UI thread through Invoke.
                Dim propDict As New Dictionary(Of String, String) From {
                {"message", "The connection to Cloud has been terminated unexpectedly. "}, {"button1text", "Reconnect"}, {"button2text", "Cancel"}}
                Me.Dispatcher.Invoke(New ParameterizedThreadStart(AddressOf ShowAsyncDisconnectedMessage), DispatcherPriority.Normal, propDict)
            End If

        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "HubDisconnected_Handler")
        End Try
    End Sub


    Public Sub OnConnectionStateChanged_Handler(state As Integer) Handles OperatorPollHubProxy.OnConnectionStateChanged
        Try
            ' The integer state is compared against the SignalR Connected value. Any other state,
            ' including Connecting or Reconnecting, tells the active control that the hub is
            ' disconnected.
            If state = Microsoft.AspNetCore.SignalR.Client.HubConnectionState.Connected Then
                ReInitializePollHubProxy(OperatorPollHubProxy)
            Else
                Me.MyActiveElectionAppUserControl?.HubDisconnect()
            End If
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "OnConnectionStateChanged_Handler")
        End Try
    End Sub


    ''' <summary>
    ''' Returns the value, with trailing spaces trimmed, of the first entry whose key contains the
    ''' active control's offline support column. "Online" is returned when the column is empty or no
    ''' key matches, because the default pair's Value is Nothing. For example, a column "Keypad" and
    ''' an entry "Keypad ID" = "123  " give "123".
    ''' </summary>
    Private Function GetOfflineSupportKeypadId(Participant As Dictionary(Of String, String)) As String
        Dim keypadId As String = Participant.FirstOrDefault(Function(kv As KeyValuePair(Of String, String)) MyActiveElectionAppUserControl.OfflineSupportColumn <> String.Empty AndAlso kv.Key.Contains(MyActiveElectionAppUserControl.OfflineSupportColumn)).Value?.TrimEnd()
        Return If(keypadId, "Online")
    End Function

    Public Sub OnHubActivatePollingSessionComplete() Handles OperatorPollHubProxy.OnActivatePollingSessionComplete
        Try
            ' The empty string is passed only to fit the ParameterizedThreadStart signature of the
            ' completion handler.
            Me.Dispatcher.BeginInvoke(New ParameterizedThreadStart(AddressOf HandleHubActivatePollingSessionComplete), DispatcherPriority.Normal, "")

        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "OnHubActivatePollingSessionComplete")
        End Try
    End Sub

    Public Sub OnHubDeactivatePollingSessionComplete() Handles OperatorPollHubProxy.OnDeactivatePollingSessionComplete
        Try

            ' The deactivate completion is queued with BeginInvoke, so this hub callback returns
            ' without waiting for the UI work.
            Me.Dispatcher.BeginInvoke(New ThreadStart(AddressOf HandleHubDeactivatePollingSessionComplete), DispatcherPriority.Normal)

        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "OnHubDeactivatePollingSessionComplete")
        End Try
    End Sub

    Public Sub OnSaveMetadataToPollingSessionComplete() Handles OperatorPollHubProxy.OnSaveMetadataToPollingSessionComplete
        Try
            Me.Dispatcher.BeginInvoke(New ParameterizedThreadStart(AddressOf HandleHubSaveMetadataToPollingSessionComplete), DispatcherPriority.Normal, "")

        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "OnHubRegisterParticipantToActivePollingSessionComplete")
        End Try
    End Sub

    Public Sub OnHubRegisterParticipantToActivePollingSessionComplete(targetParticipant As PollModels.Participant) Handles OperatorPollHubProxy.OnRegisterParticipantToActivePollingSessionComplete
        Try
            ' The registered participant is passed unchanged to the UI-thread handler as its
            ' single object argument.
            Me.Dispatcher.BeginInvoke(New ParameterizedThreadStart(AddressOf HandleHubRegisterParticipantToActivePollingSessionComplete), DispatcherPriority.Normal, targetParticipant)
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "OnHubRegisterParticipantToActivePollingSessionComplete")
        End Try
    End Sub

    Public Sub OnHubPollingSessionHeaderChanged(targetPollingSessionHeader As SessionHeader) Handles OperatorPollHubProxy.OnPollingSessionHeaderChanged
        Try
            ' The hub's header object is handed to the UI thread as it arrives. OnNextSlideHandler
            ' also uses this same handler with a locally built header.
            Me.Dispatcher.BeginInvoke(New ParameterizedThreadStart(AddressOf HandleHubPollingSessionHeaderChanged), DispatcherPriority.Normal, targetPollingSessionHeader)
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "OnHubPollingSessionHeaderChanged")
        End Try
    End Sub

    Public Sub OnNextSlideHandler(ByRef nextSlideUrl As String) Handles OperatorPollHubProxy.OnNextSlide
        Try
            ' Town vote sessions ignore next-slide events here. All other app types advance a
            ' local header.
            If AppStateModel.PollingAppType <> PollingAppType.ElectionsTownvote Then

                _IsWebSlideIndexChanged = True

                ' A missing header is created so the ordinal can be incremented. The slide ordinal
                ' is 1-based.
                If _ActivePollingSessionHeader Is Nothing Then _ActivePollingSessionHeader = New SessionHeader()

                _ActivePollingSessionHeader.ActivePollSlideOrdinal += 1
                If Not _isJoinedActivePoll Then
                    ' The slide is picked from the visible slides sorted by SlideOrdinal, at
                    ' position ordinal minus 1. For example, moving from ordinal 2 to 3 selects
                    ' the third visible slide. Operators who joined an active poll skip this and
                    ' keep the header as it is.
                    CommonComponents.ActiveTemplateSlide = (From y In _ActiveTemplateSession.Slides
                                                            Where y.IsVisible = True
                                                            Order By y.SlideOrdinal).ElementAtOrDefault(_ActivePollingSessionHeader.ActivePollSlideOrdinal - 1)

                    With _ActivePollingSessionHeader
                        .ActivePollSlideType = CommonComponents.ActiveTemplateSlide.SlideType
                        .ParticipantView.BackgroundImageURL = CommonComponents.ActiveTemplateSlide.SlideImageURL
                        .ActivePollSlideId = CommonComponents.ActiveTemplateSlide.MasterSlideExternalID
                        .ActivePollPollingDisposition = CommonComponents.ActiveTemplateSlide.PollingDisposition
                        ' Each new slide starts with the slideshow Started and polling
                        ' NotYetActive. The answer count is taken from the slide's question.
                        .SlideShowState = Session.SlideShowStateEnumeration.Started
                        .PollingState = Session.PollingStateEnumeration.NotYetActive
                        .ActivePollSlideAnswerCount = CommonComponents.ActiveTemplateSlide.Question.Answers.Count
                    End With
                End If
                Me.Dispatcher.BeginInvoke(New ParameterizedThreadStart(AddressOf HandleHubPollingSessionHeaderChanged), DispatcherPriority.Normal, _ActivePollingSessionHeader)

            End If
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "OnNextSlideHandler")
        End Try

    End Sub

    Public Sub OnSendTemplateSettingsHandler() Handles OperatorPollHubProxy.SendTemplateSettingsEvent
        Try
            'Set Template Setting
            Dim resultType As String = "Percent"
            ' The chart values type is "Absolute" for the two absolute result types and "Percent"
            ' for everything else. It is applied only in the town vote branch.
            If MyElectionAppUserControl.ResultsTypeString = "Weighted Absolute" Or MyElectionAppUserControl.ResultsTypeString = "Raw Absolute" Then
                resultType = "Absolute"
            End If

            Dim oTemplateSetting As TemplateSettingGetViewModel = Nothing

            If AppStateModel.PollingAppType = PollingAppType.ElectionsTownvote Then
                ' This writes the decimal places and values type into the cached town vote
                ' settings object itself. A later OnStartSlideshow_Handler therefore sends these
                ' values too.
                oTemplateSetting = _TownvoteTemplateSettings
                oTemplateSetting.ChartValueDecimalPlaces = MyElectionAppUserControl.NoOfDecimalPlaces
                oTemplateSetting.ChartValuesType = resultType
            ElseIf _ActiveTemplateSession IsNot Nothing AndAlso _ActiveTemplateSession.TemplateSettings IsNot Nothing Then
                ' Other app types convert the active template session's settings. When no session
                ' or settings exist, oTemplateSetting stays Nothing and nothing is sent.
                oTemplateSetting = (New ClassConverter.TemplateSettingsConverter).ConvertPollModelsTemplateSettings(_ActiveTemplateSession.TemplateSettings)
            End If

            If oTemplateSetting IsNot Nothing Then

                Dim setting As New TemplateSettingsViewModel() With {
                    .ChartLabelType = oTemplateSetting.ChartLabelType,
                    .ChartType = oTemplateSetting.DefaultChartType,
                    .ChartValuesType = oTemplateSetting.ChartValuesType,
                    .ColorPalette = $"{oTemplateSetting.ChartOption1Color},{oTemplateSetting.ChartOption2Color},{oTemplateSetting.ChartOption3Color},{oTemplateSetting.ChartOption4Color},{oTemplateSetting.ChartOption5Color},{oTemplateSetting.ChartOption6Color},{oTemplateSetting.ChartOption7Color},{oTemplateSetting.ChartOption8Color},{oTemplateSetting.ChartOption9Color},{oTemplateSetting.ChartOption10Color}",
                    .FontColor = oTemplateSetting.MessageFontColor,
                    .FontSize = oTemplateSetting.MessageFontSize,
                    .MessageBackgroundColor = oTemplateSetting.MessageBackgroundColor,
                    .MessagePosition = oTemplateSetting.MessagePosition,
                    .Opacity = oTemplateSetting.MessageBackgroundOpacity,
                    .ShowChart = oTemplateSetting.ShowChart,
                    .ChartValueDecimalPlaces = oTemplateSetting.ChartValueDecimalPlaces
                }

                If OperatorPollHubProxy IsNot Nothing Then
                    OperatorPollHubProxy.TransferTemplateSettings(setting, CommonComponents.MyCloudCredential.JoinAccessKey)
                End If
            End If
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "OnSendTemplateSettingsHandler")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the town vote settings sent during review: the participant count as a Double, the
    ''' hybrid flag, and the voting rule. The rule comes from the given rule, or from the session
    ''' rule and the last used ignore-non-voters choice when the argument is Nothing. After sending,
    ''' it refreshes the town vote poll state.
    ''' </summary>
    Private Sub TransferTownVoteSettingsInReview(ByVal _votingRule As ElectionAppControlLibrary.VotingRule)
        'Fill some information from Election App
        Dim _TownVoteSetting As New TownVoteSettingsViewModel
        _TownVoteSetting.ParticipantsCount = Convert.ToDouble(GetParticipantCount())
        _TownVoteSetting.IsHybridSession = MyElectionAppUserControl.IsHybrid
        If _votingRule IsNot Nothing Then
            _TownVoteSetting.VotingRule = _votingRule.VotingRuleString
            _TownVoteSetting.IgnoreNonVoters = _votingRule.IgnoreNonVoters
        Else
            _TownVoteSetting.VotingRule = MyElectionMainAppUserControl.SessionVotingRule.VotingRuleString
            _TownVoteSetting.IgnoreNonVoters = MyElectionMainAppUserControl.LastUsedIgnoreNonVoter
        End If

        ' The settings are sent only when a proxy exists, but RefreshPollState runs either way.
        If OperatorPollHubProxy IsNot Nothing Then OperatorPollHubProxy.TransferTownVoteSettings(_TownVoteSetting, CommonComponents.MyCloudCredential.JoinAccessKey)
        ElectionAppControlLibrary.TownVoteAppSettings.RefreshPollState()
    End Sub

    ''' <summary>
    ''' Applies one voting rule to every election app control. Failures are reported through
    ''' HandleException rather than the UI-thread variant.
    ''' </summary>
    Private Sub UpdateVotingRule(ByVal votingRule As ElectionAppControlLibrary.VotingRule)
        Try
            Dim myElectionAppList = Me.GetAllElectionAppUserControls()

            For Each electionApp In myElectionAppList
                electionApp.SetCurrentVotingRules(votingRule)
            Next
        Catch ex As Exception
            HandleException(ex, "UpdateVotingRule")
        End Try

    End Sub


    ''' <summary>
    ''' Works like the review transfer, except that the rule comes from the current voting question
    ''' when there is one. Otherwise it falls back to the session rule and the last used
    ''' ignore-non-voters choice.
    ''' </summary>
    Private Sub TransferTownVoteSettingsToParticipant()
        Dim _TownVoteSetting As New TownVoteSettingsViewModel
        _TownVoteSetting.ParticipantsCount = Convert.ToDouble(GetParticipantCount())
        _TownVoteSetting.IsHybridSession = MyElectionAppUserControl.IsHybrid
        If MyElectionMainAppUserControl.QuestionViewModel.VotingQuestion IsNot Nothing Then
            _TownVoteSetting.VotingRule = MyElectionMainAppUserControl.QuestionViewModel.VotingQuestion.VotingRule.VotingRuleString
            _TownVoteSetting.IgnoreNonVoters = MyElectionMainAppUserControl.QuestionViewModel.VotingQuestion.VotingRule.IgnoreNonVoters
        Else
            _TownVoteSetting.VotingRule = MyElectionMainAppUserControl.SessionVotingRule.VotingRuleString
            _TownVoteSetting.IgnoreNonVoters = MyElectionMainAppUserControl.LastUsedIgnoreNonVoter
        End If

        If OperatorPollHubProxy IsNot Nothing Then
            OperatorPollHubProxy.TransferTownVoteSettings(_TownVoteSetting, CommonComponents.MyCloudCredential.JoinAccessKey)
        End If
    End Sub


    ''' <summary>
    ''' A change to the number of decimal places is pushed to the hub only for online sessions, by
    ''' resending the full template settings.
    ''' </summary>
    Private Sub UpdateNoOfDecimalsValue() Handles MyElectionAppUserControl.NoOfDecimalValueChanged
        If MyElectionMainAppUserControl.OnlineSession Then
            OnSendTemplateSettingsHandler()

        End If
    End Sub

End Class
End Namespace
