' Drives the operator side of a polling session through a hub proxy: it saves session metadata,
' registers participants, joins an active poll and deactivates a session, and it also switches the
' setup panels and autosaves the participant list. Calls on OperatorPollHubProxy only send
' requests; the Handle…Complete methods clear the wait cursor and forward to the matching
' …Complete method, which does the follow-up work. Metadata, participant and join steps each set
' their own flag (_IsMetadataSaved, _IsPollingSessionParticipantsCreated,
' _IsJoinedToPollingSession) and then call ContinueWithPollingInitialization, so whichever step
' finishes last is the one that lets initialization advance. Deactivation clears these session
' flags and drops the proxy so the next session starts from scratch.
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels
Imports EZVOTEConnect.ARModelsandConstants
Imports EZVOTEConnect.ClassConverter
Imports LoggingLibrary
Imports LoadingSpinnerControl
Imports MelreTor.ViewModels.Polling
Imports DorravoAppControlLibrary
Imports EZVOTEConnect.DorravoCloudVoteEnums
Imports TorvaNex
Imports WelneVex
Imports Microsoft.AspNetCore.SignalR.Client
Imports Microsoft.Office.Interop
Imports Newtonsoft.Json
Imports OfficeOpenXml
Imports PollDataStore
Imports PollModels
Imports PollHubProxyForWPF
Imports PollServiceLibrary
Imports SlideShowPollingControl

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Window

#Region "SignalR Methods for CloudVote Hub"

#Region "on demand: HubSaveMetadata()"

    ''' <summary>
    ''' Copies each metadata view model into a PollModels.MetadataKeyValuePair and sends the whole
    ''' list in a single hub call. An empty list never reaches the hub; the saved flag is set
    ''' locally right away so the initialization gate does not wait for a completion that would
    ''' never arrive.
    ''' </summary>
    Private Sub HubSaveMetadata(targetMetadataKeyValuePairViewModels As BindingList(Of MetadataKeyValuePairViewModel))
        Try
            Dim myMetadataKeyValuePairs As New BindingList(Of MetadataKeyValuePair)
            Dim myMetadataKeyValuePair As MetadataKeyValuePair
            ' Empty input, e.g. zero pairs: the flag is set here and
            ' ContinueWithPollingInitialization runs at once, the same as the end of
            ' HubSaveMetadataToPollingSessionComplete.
            If targetMetadataKeyValuePairViewModels.Count = 0 Then
                'If there are no metadata Key Value pairs,  then code for HubSaveMetadataToPollingSessionComplete() here... 
                _IsMetadataSaved = True
                'set flag True so to indicate Metadata has been saved.
                ContinueWithPollingInitialization()
            Else
                'Build List of Metadata Key Value Pairs
                For Each metadataKeyValuePairViewModel As MetadataKeyValuePairViewModel In targetMetadataKeyValuePairViewModels
                    ' A new object per pair is needed; reusing one instance would leave every list
                    ' entry pointing at the same key and value.
                    myMetadataKeyValuePair = New PollModels.MetadataKeyValuePair
                    myMetadataKeyValuePair.MetadataKey = metadataKeyValuePairViewModel.MetadataKey
                    myMetadataKeyValuePair.MetadataValue = metadataKeyValuePairViewModel.MetadataValue
                    myMetadataKeyValuePairs.Add(myMetadataKeyValuePair)
                Next
                'process all Key/Value pairs in one Hub call ... call SaveMetadataTo...Session... once with a list of all Key/Value pairs ...
                OperatorPollHubProxy.SaveMetadataToPollingSession(CommonComponents.MyCloudCredential, "0", myMetadataKeyValuePairs)
            End If
        Catch ex As Exception
            ' On an exception _IsMetadataSaved stays False, so this path does not open the
            ' initialization gate.
            HandleException(ex, "HubSaveMetadata")
        End Try
    End Sub

    ''' <summary>
    ''' Setting Mouse.OverrideCursor to Nothing removes any wait cursor forced for the whole
    ''' application before the follow-up work runs.
    ''' </summary>
    Private Sub HandleHubSaveMetadataToPollingSessionComplete()
        Try
            Mouse.OverrideCursor = Nothing
            HubSaveMetadataToPollingSessionComplete()
        Catch ex As System.Exception
            HandleException(ex, "HandleHubSaveMetadataToPollingSessionComplete()")
        End Try
    End Sub

    ''' <summary>
    ''' This method should be executed after processing all Metadata Key Value pairs
    ''' </summary>
    Private Sub HubSaveMetadataToPollingSessionComplete()
        ' Runs once for the single metadata hub call, not once per pair, because all pairs were
        ' sent together.
        Try
            'Set flag indicating Metadata was saved. Then call ContinueWithPollingInitialization.
            ' ContinueWithPollingInitialization will return true provided other dependent initializations
            ' have completed.
            _IsMetadataSaved = True
            ContinueWithPollingInitialization()
        Catch ex As System.Exception
            HandleException(ex, "HubSaveMetadataToPollingSessionComplete()")
        End Try
    End Sub
#End Region

#Region "on demand: HubRegisterParticipants()"
    ''' <summary>
    ''' Registers each participant with its own hub call and tracks how many were sent and how many
    ''' have completed, so the participants flag is set only after the last completion arrives. The
    ''' counters are reset first so that counts from an earlier session cannot match early.
    ''' </summary>
    Private Sub HubRegisterParticipants(ParticipantViewModels As ComponentModel.BindingList(Of ParticipantViewModel))
        Try
            '   Initialize the number of Audience Member Registrations started and completed.
            '   These two values are used to determine when all Audience Member Registrations have completed ...
            _NumberOfParticipantRegistrationsCompleted = 0
            _NumberOfParticipantRegistrationsStarted = 0
            ' With no participants no hub call is made, so the flag is set here instead of in the
            ' completion handler.
            If ParticipantViewModels.Count = 0 Then
                _IsPollingSessionParticipantsCreated = True
                ContinueWithPollingInitialization()    '   Will return the thread proceeding  if other Activities have completed...
            Else
                'Register all Participants created for this session to the session...
                Dim currentParticipant As PollModels.Participant
                For Each participantViewModel As ParticipantViewModel In ParticipantViewModels
                    ' Only ParticipantKey and Tag are copied from the view model into the model
                    ' sent to the hub.
                    currentParticipant = New PollModels.Participant
                    currentParticipant.ParticipantKey = participantViewModel.ParticipantKey
                    currentParticipant.Tag = participantViewModel.ParticipantTag
                    ' The started count is raised before the call.
                    ' RegisterParticipantToActivePollingSession catches its own exceptions, so a
                    ' failed send does not stop the loop, but it is still counted as started and
                    ' the flag then waits for its completion.
                    _NumberOfParticipantRegistrationsStarted += 1
                    RegisterParticipantToActivePollingSession(currentParticipant)
                Next
            End If
        Catch ex As Exception
            HandleException(ex, "HubRegisterParticipants")
        End Try
    End Sub

    ''' <summary>
    ''' Sends one participant together with the current cloud credential; the response is handled
    ''' later by HandleHubRegisterParticipantToActivePollingSessionComplete.
    ''' </summary>
    Private Sub RegisterParticipantToActivePollingSession(targetParticipant As PollModels.Participant)
        Try
            Me.OperatorPollHubProxy.RegisterParticipantToActivePollingSession(CommonComponents.MyCloudCredential, targetParticipant)

        Catch ex As Exception
            HandleException(ex, "RegisterParticipantToActivePollingSession")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the wait cursor on every single completion, not only on the last one.
    ''' </summary>
    Private Sub HandleHubRegisterParticipantToActivePollingSessionComplete(targetParticipant As PollModels.Participant)
        Try
            Mouse.OverrideCursor = Nothing
            HubRegisterParticipantToActivePollingSessionComplete(targetParticipant)
        Catch ex As System.Exception
            HandleException(ex, "HandleHubRegisterParticipantToActivePollingSessionComplete()")
        End Try
    End Sub

    ''' <summary>
    ''' Each completion raises the completed count. For example, with 3 participants started, the
    ''' first two completions give 1 and 2 and do nothing, and the third gives 3 = 3, which sets the
    ''' flag and calls ContinueWithPollingInitialization.
    ''' </summary>
    Private Sub HubRegisterParticipantToActivePollingSessionComplete(targetParticipant As PollModels.Participant)
        Try
            '   If the number of Audience Member Registartions complete matches the number started, then set IsPollingSessionParticipantsCreated = True
            '   If IsPollingSessionCreated and IsMetadataSaved = True, then continue with Session Initialization.
            _NumberOfParticipantRegistrationsCompleted += 1
            ' This is an equality test, so a completion that pushes the count past the started
            ' number does not run initialization a second time.
            If _NumberOfParticipantRegistrationsCompleted = _NumberOfParticipantRegistrationsStarted Then   '   All Audience Members Have Been Registered ...
                _IsPollingSessionParticipantsCreated = True
                ContinueWithPollingInitialization()   '   Will return true provided all needed activities have completed.
            End If

        Catch ex As System.Exception
            HandleException(ex, "HubRegisterParticipantToPollingSessionComplete()")
        End Try
    End Sub
#End Region

#Region "on demand: HubDeactivatePollingSession()"
    ''' <summary>
    ''' Creates the proxy first if it is Nothing, which is the state
    ''' HandleHubDeactivatePollingSessionComplete leaves behind. Only the join access key is sent,
    ''' not the full credential.
    ''' </summary>
    Private Sub HubDeactivatePollingSession()
        Try
            If Me.OperatorPollHubProxy Is Nothing Then
                Me.InitializeOperatorHubProxy()
            End If
            Me.OperatorPollHubProxy.DeactivatePollingSession(CommonComponents.MyCloudCredential.JoinAccessKey)

        Catch ex As Exception
            HandleException(ex, "HubDeactivatePollingSession")
        End Try
    End Sub

    ''' <summary>
    ''' In the elections app type, the operator panel is switched off online mode and its online
    ''' participant data and menu item are reset before the shared teardown runs.
    ''' </summary>
    Private Sub HandleHubDeactivatePollingSessionComplete()
        Try
            If AppStateModel.PollingAppType = PollingAppType.ElectionsTownvote Then
                OperatorPanelViewModel.OnlineSession = False
                OperatorPanel.ResetOnlineParticipantsData()
                OperatorPanelViewModel.ChangeMenuItemFromOnlineParticipants()
            End If

            '   Discard the SignalR Proxy Object ...
            '   It will be created again when OnlineSession Part 2 is processed.
            OperatorPollHubProxy = Nothing

            ' Clearing these four flags means a later session must create, join, connect and
            ' authenticate again before initialization can advance.
            _IsPollingSessionCreated = False
            _IsJoinedToPollingSession = False
            _IsConnectedToCloudVoteHub = False
            _IsOperatorAuthenticated = False
            Mouse.OverrideCursor = Nothing
            ' The keypad teardown runs first, hiding the popup, slide show and joined web-poll
            ' view; then the general teardown returns the screen to the template session list.
            HandleKeypadHubDeactivatePollingSessionComplete()
            HubDeactivatePollingSessionComplete()
        Catch ex As System.Exception
            HandleException(ex, "HandleHubDeactivatePollingSessionComplete()")
        End Try
    End Sub


    ''' <summary>
    ''' Ends the online session on screen: it hides the long-operation popup and the slide show,
    ''' calls OnlineSessionStopped and then reloads the template sessions.
    ''' </summary>
    Private Sub HubDeactivatePollingSessionComplete()
        Try
            HideLongOperationPopup()
            HideSlideShowView()
            OnlineSessionStopped()
            DisplayTemplateSessionsAsync()
        Catch ex As System.Exception
            HandleException(ex, "HubDeactivatePollingSessionComplete()")
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same pattern as the other handlers: clear the forced cursor, then forward.
    ''' </summary>
    Private Sub HandleKeypadHubDeactivatePollingSessionComplete()
        Try
            Mouse.OverrideCursor = Nothing
            KeypadHubDeactivatePollingSessionComplete()

        Catch ex As System.Exception
            HandleException(ex, "HandleKeypadHubDeactivatePollingSessionComplete()")
        End Try
    End Sub


    ''' <summary>
    ''' Only hides views; no session state is changed here.
    ''' </summary>
    Private Sub KeypadHubDeactivatePollingSessionComplete()
        Try

            HideLongOperationPopup()
            HideSlideShowView()
            HideJoinedToWebPollView()

        Catch ex As System.Exception
            HandleException(ex, "KeypadHubDeactivatePollingSessionComplete()")
        End Try
    End Sub

#End Region

#Region "on demand: HubGetSlideShowState()"
    ''' <summary>
    ''' Only requests the state; the reply is handled elsewhere.
    ''' </summary>
    Private Sub HubGetSlideShowState()
        Try
            OperatorPollHubProxy.GetSlideShowState(CommonComponents.MyCloudCredential)
        Catch ex As Exception
            HandleException(ex, "HubGetSlideShowState")
        End Try
    End Sub
#End Region


#Region "setup Method: HubPollingSessionHeaderChanged"
    ''' <summary>
    ''' For decks that are not of Join type, both the audience and operator views are refreshed from
    ''' the new header and the current slide is opened automatically; a Join deck only gets the
    ''' single-response audience update.
    ''' </summary>
    Private Sub HandleHubPollingSessionHeaderChanged(targetPollingSessionHeader As PollModels.SessionHeader)
        Try
            If _SlideDeckSourceType <> SlideDeckSourceTypeEnumeration.Join Then
                'Update Audience Views ... for the connections to Participant apps running on Octagon Audience devices.
                UpdateAudienceView(targetPollingSessionHeader)
                'Update Operator Views ... for the active  DorravoOperatorApp.
                UpdateOperatorView(targetPollingSessionHeader)
                AutoOpenPollingCurrentSlide()
            Else
                UpdateAudienceView_SingleResponse(targetPollingSessionHeader)
            End If
        Catch ex As Exception
            HandleException(ex, "HandleHubPollingSessionHeaderChanged()")
        End Try
    End Sub
#End Region

#Region "on demand: HubShowSlide()"
    ''' <summary>
    ''' Sends a Play state with showNextSlideFlag, passing Nothing and an empty string for the last
    ''' two arguments.
    ''' </summary>
    Private Sub HubShowSlide(targetSlideOrdinal As Integer, Optional showNextSlideFlag As Boolean = True)
        Try
            OperatorPollHubProxy.SetSlideShowState(PollModels.Session.SlideShowStateEnumeration.Play, showNextSlideFlag, Nothing, "")

        Catch ex As Exception
            HandleException(ex, "HubShowSlide")
        End Try
    End Sub
#End Region

#End Region

#Region "Initialize Hub Proxies (OperatorPollHubProxy and KeypadPollHubProxy)  "
    Private Function InitializeKeypadHubProxy() As Boolean
        Dim returnValue As Boolean = False
        Try

            returnValue = True
        Catch ex As Exception
            HandleException(ex, "InitializeKeypadHubProxy()")
        End Try
        Return returnValue
    End Function

#End Region

#Region "Hub Joins(Operator, Keypad, Web)"

#Region "Join PollingSession"
    ''' <summary>
    ''' Joins an existing poll as the operator. The order matters: the polling token is fetched
    ''' first because SavePollingParticipant needs it, and the participant id that call returns is
    ''' then passed to JoinSlideshow. The wait cursor set here stays until
    ''' HandleHubJoinParticipantToPollingSessionComplete clears it.
    ''' </summary>
    Private Sub HubJoin(subscriptionKey As String, joinAccessKey As String)
        Try
            'Get a polling token to use for the polling session
            Mouse.OverrideCursor = Cursors.Wait
            ' The header is created on demand so the token and slide ordinal below have an object
            ' to be stored on.
            If _ActivePollingSessionHeader Is Nothing Then
                _ActivePollingSessionHeader = New SessionHeader
            End If
            _ActivePollingSessionHeader.ActivePollingToken = CommonComponents.CloudVoteApiClientObj.GetJoinPollingToken(joinAccessKey)
            ' The join starts at slide ordinal 0, and a new MultiVoteDataManager replaces any data
            ' kept from an earlier session.
            _ActivePollingSessionHeader.ActivePollSlideOrdinal = 0
            CommonComponents.MultiVoteDataManagerObj = New InMenoryDataManagement.MultiVoteDataManager
            Dim PollingParticipantViewModel As New PollingParticipantAddViewModel
            ' The operator is saved as a polling participant with key and unique id "0" and the
            ' name "Operator", tied to the active polling data id.
            PollingParticipantViewModel.ParticipantKey = "0"
            PollingParticipantViewModel.ParticipantUniqueId = "0"
            PollingParticipantViewModel.ParticipantName = "Operator"
            PollingParticipantViewModel.PollingDataId = CInt(_ActivePollingSessionHeader.ActivePollingDataId)
            Dim ParticipantId As Integer
            ParticipantId = CommonComponents.CloudVoteApiClientObj.SavePollingParticipant(PollingParticipantViewModel, _ActivePollingSessionHeader.ActivePollingToken)
            OperatorPollHubProxy.JoinSlideshow(joinAccessKey, _ActivePollingSessionHeader.ActivePollingToken, CInt(_ActivePollingSessionHeader.ActivePollingDataId), ParticipantId)
        Catch ex As Exception
            HandleException(ex, "HubJoin()")
        End Try
    End Sub

    ''' <summary>
    ''' Checks two conditions in turn: the credential must be authenticated, and its WebAppID must
    ''' match this app's identifier. Either failure shows a message and returns early, so
    ''' HubJoinComplete does not run and _IsJoinedToPollingSession stays False.
    ''' </summary>
    Private Sub HandleHubJoinParticipantToPollingSessionComplete()
        Try
            Mouse.OverrideCursor = Nothing
            If Not CommonComponents.MyCloudCredential.IsAuthenticated Then
                MsgBox("Sorry, a polling session is not active for the specified subscription.   Please make sure CloudVote session has started, Access Key is correct, and try again.")
                Exit Sub
            Else
                If CommonComponents.MyCloudCredential.WebAppID <> CommonComponents.MyWebAppIdentifier.WebAppID Then   'This code is the same for all webApps
                    MsgBox("Sorry, this app can not be used with the specified subscription.   Please make sure Access Key is correct, and try again.")
                    Exit Sub
                Else
                    '   Save the SubscriptionKey so that it may be used as a "Default Value" next time.
                    '   Reaching this point of code means that Join Subscription is open and Keypad Application is connected to DorravoServerCloud.
                    CommonComponents.MyLockboxManager.PutMySubscriptionKey(CommonComponents.MyCloudCredential.SubscriptionKey)
                    ' The subscription key and id are stored in the lockbox so they can be offered
                    ' as the default next time.
                    CommonComponents.MyLockboxManager.PutMySubscriptionId(CommonComponents.MyCloudCredential.SubscriptionId)
                    ' If the stored key reads back empty, it is replaced with "000000" before
                    ' LocalAuthenticate reads it again, so LocalAuthenticate always receives the
                    ' value that is actually in the lockbox.
                    If CommonComponents.MyLockboxManager.GetMySubscriptionKey = "" Then
                        CommonComponents.MyLockboxManager.PutMySubscriptionKey("000000")
                    End If
                    CommonComponents.LocalAuthenticate(CommonComponents.MyLockboxManager.GetMySubscriptionKey)
                    HubJoinComplete()
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "HandleHubJoinParticipantToPollingSessionComplete()")
        End Try
    End Sub

    ''' <summary>
    ''' Marks the join as done and then branches on the deck source: a Join deck goes straight to
    ''' ContinueWithJoinPoll, and every other source goes through the shared
    ''' ContinueWithPollingInitialization gate, which may still be waiting on other flags.
    ''' </summary>
    Private Sub HubJoinComplete()
        Try
            _IsJoinedToPollingSession = True
            '   Determine if there are any additional Operator activities that need to b go through as part of DorravoCore Operator Initialization
            '   If there are none and all needed activities are completed, then initialize the DorravoCore app, but don't show screen.
            '   If there are none and all needed activities are completed, then initialize the DorravoCore app and change the view to OperatorView ...
            Select Case _SlideDeckSourceType
                Case SlideDeckSourceTypeEnumeration.Join
                    ContinueWithJoinPoll()
                    Exit Select
                Case Else
                    '   Determine if there are any additional Operator activities that need to be gone through as part of DorravoCore Operator Initialization
                    '   If there are none and all needed activities are completed, then initialize the DorravoCore app, but don't show screen.
                    '   If there are none and all needed activities are completed, then initialize the DorravoCore app and change the view to OperatorView ...
                    ContinueWithPollingInitialization()
                    '   If there is an outstanding activity, like creating a Polling Session Header and the activity has completed,
                    '   the App State Model "IsPollingSessionInitialized Flage will have been set. 
            End Select
        Catch ex As Exception
            HandleException(ex, "HubJoinComplete()")
        End Try
    End Sub


#End Region

#End Region

#Region "Handlers for Hub Responses"

#Region "on demand: HubPollingSessionProperyChanged ...changed via:FireAndForget: Call Hubproxy with Hub methods which has a Return Type of Void... specifically SetHeaderValue and ShowSlide"

    ''' <summary>
    ''' Acts only when the deck source is Join. It stamps the status text with the local short time
    ''' of this update, refreshes both views and shows or hides the audience message.
    ''' </summary>
    Private Sub HandleKeypadHubPollingSessionHeaderChanged(targetPollingSessionHeader As PollModels.SessionHeader)
        Try
            If _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.Join Then
                WebPollConnectionStatusTextBlock.Text = "Communicated last with CloudVOTE at: " & Now.ToShortTimeString
                UpdateAudienceView(targetPollingSessionHeader)
                UpdateOperatorView(targetPollingSessionHeader)

                'If using the Audience Message in OctagonCommunicator, then using the banner text as the Audience Message
                If targetPollingSessionHeader.AudienceView.NonPollingMessageText = "" Then
                    HideAudienceMessage()
                Else
                    ShowAudienceMessage(targetPollingSessionHeader.AudienceView.NonPollingMessageText)
                End If
            End If

        Catch ex As Exception
            HandleException(ex, "HandleKeypadHubPollingSessionHeaderChanged()")
        End Try
    End Sub


#End Region

#End Region

    ''' <summary>
    ''' Handles the ForceCloseApp event. In the elections app type, each force flag is set before
    ''' the matching Close call so that it is already in place while that window closes.
    ''' CloseAppFlag is set before Me.Close for the same reason.
    ''' </summary>
    Private Sub ForceClose() Handles tbpGeneric.ForceCloseApp
        Try
            'If we are in election mode then force the OperatorPanel to close
            If AppStateModel.PollingAppType = PollingAppType.ElectionsTownvote Then
                Me.VotingGrid.ForceClose = True
                VotingGrid.Close()
                If OperatorPanel IsNot Nothing Then
                    OperatorPanel.OnlineSession = False
                    OperatorPanel.forceClosing = True
                    OperatorPanel.Close()
                End If

            End If
            AppStateModel.CloseAppFlag = True
            Me.Close()
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Stops and resets any playing video before closing, so playback does not keep running during
    ''' shutdown.
    ''' </summary>
    Private Sub btnGoToHome_Click(sender As Object, e As RoutedEventArgs)
        Try
            StopAndResetPlayingVideo()
            ForceClose()
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    'Autosave PL code #MNCH4
#Region "autosave pl timer"
    ''' <summary>
    ''' Runs on each timer tick and writes the participant list to CSV. It uses the user's chosen
    ''' export path when one is set and otherwise falls back to the temporary export path, so an
    ''' autosave happens even before the user picks a file.
    ''' </summary>
    Private Sub AutosavePLTimerHandler(myObject As Object, myEventArgs As EventArgs)
        Try
            Dim filepath As String = String.Empty
            If String.IsNullOrEmpty(_ExportPlFilePath) Then
                filepath = CommonComponents._TemporaryExportPLFilePath
            Else
                filepath = _ExportPlFilePath
            End If
            ExportPltoCsv(filepath)
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the initial participant count, empties both lists when they exist (a Nothing list is
    ''' skipped) and deletes the temporary list file through CommonComponents.
    ''' </summary>
    Private Sub ClearCurrentPl()
        Try
            _InitialParticipantCount = 0
            If _ParticipantViewModels IsNot Nothing Then
                _ParticipantViewModels.Clear()
            End If

            If _LateComersViewModels IsNot Nothing Then
                _LateComersViewModels.Clear()
            End If

            CommonComponents.DeleteTempPl()
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    Private Sub StartAutoSavePlTimer()
        Try
            ' The interval is in milliseconds, so 60000 gives one autosave per minute.
            _AutosavePlTimer.Interval = 60000    '60,000 = 60 seconds
            ' Removing the handler before adding it keeps repeated calls from attaching it twice,
            ' which would export twice per tick; RemoveHandler does nothing if the handler is not
            ' attached.
            RemoveHandler _AutosavePlTimer.Tick, AddressOf AutosavePLTimerHandler
            AddHandler _AutosavePlTimer.Tick, AddressOf AutosavePLTimerHandler
            _AutosavePlTimer.Start()
        Catch ex As System.Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Runs each time the participant list view is shown: it imports the most recent list, then
    ''' (re)starts the autosave timer and marks a list as selected.
    ''' </summary>
    Private Sub InitializeParticipantListView()
        Try
            ImportRecentPl()
            StartAutoSavePlTimer()
            _IsPlSelected = True
        Catch ex As System.Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub
#End Region

#Region "ChangingViews - InternalLogic"

    ''' <summary>
    ''' Collapses the five setup panels first and then shows the one named by targetView. An
    ''' unrecognized name leaves all of them hidden. Every path ends with
    ''' SetViewsToCurrentSelections, so button highlights always follow the current selections.
    ''' </summary>
    Private Sub ShowView(targetView As String)
        Try
            HideViews()
            Select Case targetView
                Case "SlideShowTypeView"
                    SelectSettingsTab("SlideShowSettings")
                    SlideShowTypeView.Visibility = Visibility.Visible

                Case "AudienceDeviceTypeView"
                    ' In step-by-step mode, choosing the audience device view closes the app
                    ' instead of showing the panel.
                    If _PresenterViewModelObj.ShowStepByStepView = True Then
                        'close dialog and return
                        ForceClose()
                    Else
                        SelectSettingsTab("AudienceSettings")
                        AudienceDeviceTypeView.Visibility = Visibility.Visible
                    End If
                Case "ParticipantListView"
                    InitializeParticipantListView()
                    _PresenterViewModelObj.MainHeaderWithoutTabText = _PresenterViewModelObj.ParticipantsUIHeading
                    SelectSettingsTab("AudienceSettings")
                    ParticipantListView.Visibility = Visibility.Visible
                    Me.ParticipantKeypadIDTextBox.Focus()
                Case "SlideDeckSourceTypeView"
                    _PresenterViewModelObj.MainHeaderWithoutTabText = _PresenterViewModelObj.PresentationsUIHeadingText
                    SelectSettingsTab("SlideDeckSettings")
                    SlideDeckSourceTypeView.Visibility = Visibility.Visible

                    'Add the new settings pages
                Case "SlideShowSetupView"
                    ' This case and the election case below do not show any of the five panels;
                    ' they leave the display to other code.
                    SetupSlideDeckSourceTypeView()
                Case "ElectionOperatorView"
                    ' Exactly one election branch runs, and the first matching state wins: the
                    ' speaker queue is closed, a settings preview ends, or a preload, ad hoc or
                    ' review state reopens the question list with no question highlighted. If no
                    ' state matches, the election controls are left as they are.
                    If MyElectionMainAppUserControl.IsCurrentPollingTypeSpeakerQueue Then
                        Me.MyElectionAppUserControl.ResetVotingGridScreenStatus()
                        MyElectionMainAppUserControl.SpeakerQueueViewModel.CloseSpeakerQueue()
                        Me.MyElectionMainAppUserControl.Visibility = Windows.Visibility.Visible
                        Me.MyElectionAppUserControl.Visibility = Windows.Visibility.Collapsed
                    ElseIf MyElectionAppUserControl.IsPreviewingSetting Then
                        Me.MyElectionMainAppUserControl.Visibility = Windows.Visibility.Visible
                        Me.MyElectionAppUserControl.ResetVotingGridScreenStatus()
                        Me.MyElectionAppUserControl.Visibility = Windows.Visibility.Collapsed
                    ElseIf MyElectionMainAppUserControl.IsCurrentPollingTypePreload OrElse MyElectionMainAppUserControl.IsCurrentPollingTypeAdhoc OrElse MyElectionAppUserControl.IsReviewing Then
                        Me.MyElectionMainAppUserControl.Visibility = Windows.Visibility.Visible
                        Me.MyElectionAppUserControl.ResetVotingGridScreenStatus()
                        Me.MyElectionAppUserControl.Visibility = Windows.Visibility.Collapsed
                        MyElectionMainAppUserControl.OpenQuestionList()
                        MyElectionMainAppUserControl.QuestionViewModel.VotingQuestionHighlighted(False)
                    End If
            End Select
            SetViewsToCurrentSelections()
        Catch ex As Exception
            HandleException(ex, "ShowView()")
        End Try
    End Sub

    ''' <summary>
    ''' Only the five setup panels are collapsed; the election controls are not touched here.
    ''' </summary>
    Private Sub HideViews()
        Try
            SlideShowTypeView.Visibility = Visibility.Collapsed
            AudienceDeviceTypeView.Visibility = Visibility.Collapsed
            ParticipantListView.Visibility = Visibility.Collapsed
            SlideDeckSourceTypeView.Visibility = Visibility.Collapsed
            SlideShowAudienceView.Visibility = Visibility.Collapsed
        Catch ex As Exception
            HandleException(ex, "HideViews()")
        End Try
    End Sub

    ''' <summary>
    ''' Marks the selected option with a SlateBlue border and the others with WhiteSmoke. The
    ''' Offline slide show type also disables the two webpad-related device buttons and the join
    ''' button, while Undefined and Online enable them. The setup summary is refreshed at the end.
    ''' </summary>
    Private Sub SetViewsToCurrentSelections()
        Try
            Select Case _SlideShowType
                Case SlideShowTypeEnumeration.Undefined
                    SlideShowOfflineButton.BorderBrush = Brushes.WhiteSmoke
                    SlideShowOnlineButton.BorderBrush = Brushes.WhiteSmoke
                    ' The keypads-only button is never disabled here, so it stays usable for
                    ' offline shows.
                    AudienceDeviceTypeButton_WebpadsOnly.IsEnabled = True
                    AudienceDeviceTypeButton_BothKeypadsAndWebpads.IsEnabled = True
                    JoinActivePollButton.IsEnabled = True

                Case SlideShowTypeEnumeration.Offline
                    SlideShowOfflineButton.BorderBrush = Brushes.SlateBlue
                    SlideShowOnlineButton.BorderBrush = Brushes.WhiteSmoke
                    AudienceDeviceTypeButton_WebpadsOnly.IsEnabled = False
                    AudienceDeviceTypeButton_BothKeypadsAndWebpads.IsEnabled = False
                    JoinActivePollButton.IsEnabled = False

                Case SlideShowTypeEnumeration.Online
                    SlideShowOfflineButton.BorderBrush = Brushes.WhiteSmoke
                    SlideShowOnlineButton.BorderBrush = Brushes.SlateBlue
                    AudienceDeviceTypeButton_WebpadsOnly.IsEnabled = True
                    AudienceDeviceTypeButton_BothKeypadsAndWebpads.IsEnabled = True
                    JoinActivePollButton.IsEnabled = True

            End Select
            ' The Undefined device type leaves all three device buttons unhighlighted.
            Select Case _AudienceDeviceType
                Case AudienceDeviceTypeEnumeration.Undefined
                    AudienceDeviceTypeButton_KeypadsOnly.BorderBrush = Brushes.WhiteSmoke
                    AudienceDeviceTypeButton_WebpadsOnly.BorderBrush = Brushes.WhiteSmoke
                    AudienceDeviceTypeButton_BothKeypadsAndWebpads.BorderBrush = Brushes.WhiteSmoke

                Case AudienceDeviceTypeEnumeration.KeypadsOnly
                    AudienceDeviceTypeButton_KeypadsOnly.BorderBrush = Brushes.SlateBlue
                    AudienceDeviceTypeButton_WebpadsOnly.BorderBrush = Brushes.WhiteSmoke
                    AudienceDeviceTypeButton_BothKeypadsAndWebpads.BorderBrush = Brushes.WhiteSmoke

                Case AudienceDeviceTypeEnumeration.WebpadsOnly
                    AudienceDeviceTypeButton_KeypadsOnly.BorderBrush = Brushes.WhiteSmoke
                    AudienceDeviceTypeButton_WebpadsOnly.BorderBrush = Brushes.SlateBlue
                    AudienceDeviceTypeButton_BothKeypadsAndWebpads.BorderBrush = Brushes.WhiteSmoke

                Case AudienceDeviceTypeEnumeration.BothKeypadsAndWebpads
                    AudienceDeviceTypeButton_KeypadsOnly.BorderBrush = Brushes.WhiteSmoke
                    AudienceDeviceTypeButton_WebpadsOnly.BorderBrush = Brushes.WhiteSmoke
                    AudienceDeviceTypeButton_BothKeypadsAndWebpads.BorderBrush = Brushes.SlateBlue
            End Select

            Select Case _SlideDeckSourceType
                Case SlideDeckSourceTypeEnumeration.Undefined

                Case SlideDeckSourceTypeEnumeration.Template

                Case SlideDeckSourceTypeEnumeration.Import

                Case SlideDeckSourceTypeEnumeration.NoSlideDeck

                Case SlideDeckSourceTypeEnumeration.Join

            End Select

            DisplaySetupSummary()
        Catch ex As Exception
            HandleException(ex, "SetViewsToCurrentSelections()")
        End Try
    End Sub

    ''' <summary>
    ''' Clears all three selections together and refreshes, so the highlights and the setup summary
    ''' reflect the reset immediately.
    ''' </summary>
    Private Sub ResetViewToUndefined()
        Try
            _SlideShowType = SlideShowTypeEnumeration.Undefined
            _AudienceDeviceType = AudienceDeviceTypeEnumeration.Undefined
            _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.Undefined
            SetViewsToCurrentSelections()
        Catch ex As Exception
            HandleException(ex, "ResetViewToUndefined()")
        End Try
    End Sub

#End Region

End Class
End Namespace
