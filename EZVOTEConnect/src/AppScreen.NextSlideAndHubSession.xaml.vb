' Drives the operator side of a polling session: advancing the slideshow and its media, opening a
' polling session on the cloud service and the operator hub, authenticating a subscription, and
' collecting keypad responses for multivote. SlideShowNextButtonHandler reads the refreshed
' session header and either starts a slide's video or moves to the next slide, depending on slide
' type and media state. HubCreatePollingSession starts polling through the API client and stores
' the returned polling data id in the session header. Only then does it run one of the
' LoadParticipantList methods, which read that id back to initialize the hub slideshow.
' Authenticate persists credentials to the lockbox and hands off on the dispatcher to
' PostAuthenticationTask, which resumes whatever view was pending, while
' RecordNewResponsesForMultiVote turns new hardware responses into poll responses for the active
' slide.
Option Explicit On
Option Strict Off
Option Infer On


Imports System.ComponentModel
Imports System.DirectoryServices.ActiveDirectory
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.Windows.Media.Animation
Imports ARModels
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels.CVEnum.Templates
Imports CloudVoteAPIViewModels.ViewModels
Imports CloudVoteAPIViewModels.ViewModels.Presentations
Imports CloudVoteAPIViewModels.ViewModels.Templates
Imports CloudVotePathsLocator
Imports ElectionAppControlLibrary
Imports EZVOTEConnect.DBLogging
Imports LockboxManager
Imports LoggingLibrary
Imports MelreTor.ViewModels.Polling
Imports TorvaNex
Imports Microsoft.AspNetCore.SignalR.Client
Imports Microsoft.Win32
Imports MobileAPI.ViewModels.PPReports
Imports MobilePollingLocalService.Reference
Imports Newtonsoft.Json
Imports PollModels
Imports PollServiceLibrary.Reference
Imports PresentationViewModels
Imports ScreenLibrary
Imports SlideShowPollingControl
Imports SlideShowSetupControl
Imports SlideShowViewerControl
Imports SubscriptionModels
Imports CloudVoteAPIViewModels.CVEnum

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window


#Region "Compose Response Proxies"

    ''' <summary>
    ''' Acts only while the polling session is running, and works as a two-step button on clicker
    ''' and video slides. A press that finds no playing media starts the slide's video and stays on
    ''' the slide, while a press during playback stops or ignores it and advances. reloadQRCode
    ''' carries that decision; it starts True, so any slide type or media state not handled below
    ''' advances. As an Async Sub it cannot be awaited by callers, and every exception is routed to
    ''' HandleException.
    ''' </summary>
    Private Async Sub SlideShowNextButtonHandler()

        Try

            Dim reloadQRCode As Boolean = True

            ' The header is refreshed first so the checks below see the current polling and
            ' slideshow state; without a header there is nothing to advance.
            UpdateActivePollingSessionHeader()

            If _ActivePollingSessionHeader Is Nothing Then Exit Sub

            If AppStateModel.PollingSessionState = DorravoCloudVoteEnums.PollingSessionState.Running Then
                If _SlideShowType = SlideShowTypeEnumeration.Offline Then
                    If Not _ActivePollingSessionHeader Is Nothing Then


                        ' For offline slideshows an open poll flags the chart data for refresh
                        ' before the offline slideshow state is updated.
                        If _ActivePollingSessionHeader.PollingState = PollModels.Session.PollingStateEnumeration.PollingOpen Then
                            _UpdateChartData = True
                        End If

                        UpdateOfflineSlideShowState()

                    End If
                End If
                If Not Me._ActiveTemplateSession Is Nothing Then
                    Select Case CommonComponents.ActiveTemplateSlide.SlideType
                        Case PollModels.Slide.SlideTypeEnumeration.Clickers
                            ' In Play state the clicker slide skips the video handling and goes
                            ' straight to the common advance path below, with reloadQRCode still
                            ' True.
                            If _ActivePollingSessionHeader.SlideShowState = PollModels.Session.SlideShowStateEnumeration.Play Then
                                Exit Select
                            Else
                                ' No media, buffering or paused means the video has not run yet,
                                ' so this press opens polling and plays it instead of advancing.
                                If SlideShowViewerControlObj.MediaPlayer.MediaState = Enums.MediaStateEnum.NoMedia _
                                OrElse SlideShowViewerControlObj.MediaPlayer.MediaState = Enums.MediaStateEnum.Buffering _
                                OrElse SlideShowViewerControlObj.MediaPlayer.MediaState = Enums.MediaStateEnum.Paused Then

                                    reloadQRCode = False

                                    'Play the background video again
                                    Me.PopulateParticipantGroupMappingDict(_ActivePollingSessionHeader.ActivePollSlideOrdinal)
                                    OnOpenPolling()
                                    ' The video path is the resource folder plus "Slide" and the
                                    ' ordinal, so ordinal 3 gives ...\Slide3.mp4.
                                    SlideShowViewerControlObj.MediaPlayer.PlayVideo(_ActiveTemplatesSessionResourcePath & "\Slide" & _ActivePollingSessionHeader.ActivePollSlideOrdinal & ".mp4")
                                    'MediaState is now playing
                                    Await Task.Delay(500)

                                    ' The 500 ms delay lets the player reach Playing before the
                                    ' timeline overlay is set up and its length read; that length
                                    ' is stored on the active slide, and the template session is
                                    ' saved through the local poll service.
                                    SetupTimelineOverlay()

                                    CommonComponents.ActiveTemplateSlide.VideoLengthInSeconds = SlideShowViewerControlObj.TimelineOverlay.GetTimelineLength()

                                    Me._MyLocalPollService.PutTemplateSession(CommonComponents.MyLocalCredential, Me._ActiveTemplateSession.SessionKey, Me._ActiveTemplateSession)

                                    Me._Loger.LogInformation("next button handler", "timeline ticks count: " & CommonComponents.ActiveTemplateSlide.VideoLengthInSeconds)
                                Else
                                    ' With the video playing or opening, this press closes the
                                    ' poll for the current ordinal and clears the player and
                                    ' overlay; reloadQRCode stays True so the code below advances.
                                    Me.ClosePolling(Me._ActivePollingSessionHeader.ActivePollSlideOrdinal)
                                    SlideShowViewerControlObj.MediaPlayer.Stop()    'This also sets the MediaState to NoMedia
                                    SlideShowViewerControlObj.TimelineOverlay.Hide()
                                    SlideShowViewerControlObj.TimelineOverlay.Reset()
                                End If
                            End If
                        Case PollModels.Slide.SlideTypeEnumeration.Video
                            ' Video slides advance when Playing or Opening; when Paused, Buffering
                            ' or NoMedia they start the slide's video and stay on the slide.
                            If SlideShowViewerControlObj.MediaPlayer.MediaState = Enums.MediaStateEnum.Playing Then
                                reloadQRCode = True
                            ElseIf SlideShowViewerControlObj.MediaPlayer.MediaState = Enums.MediaStateEnum.Paused Then
                                reloadQRCode = False
                                SlideShowViewerControlObj.MediaPlayer.PlayVideo(_ActiveTemplatesSessionResourcePath & "\Slide" & _ActivePollingSessionHeader.ActivePollSlideOrdinal & ".mp4")
                            ElseIf SlideShowViewerControlObj.MediaPlayer.MediaState = Enums.MediaStateEnum.Opening Then
                                reloadQRCode = True
                            ElseIf SlideShowViewerControlObj.MediaPlayer.MediaState = Enums.MediaStateEnum.Buffering _
                                OrElse SlideShowViewerControlObj.MediaPlayer.MediaState = Enums.MediaStateEnum.NoMedia Then
                                reloadQRCode = False
                                SlideShowViewerControlObj.MediaPlayer.PlayVideo(_ActiveTemplatesSessionResourcePath & "\Slide" & _ActivePollingSessionHeader.ActivePollSlideOrdinal & ".mp4")
                            End If
                        Case PollModels.Slide.SlideTypeEnumeration.LiveMobileVote
                            ' Live mobile vote slides cancel pending audio playback, then advance
                            ' through the common path.
                            audioPlayTokenSource.Cancel()
                    End Select
                End If
                ' The toast is hidden on every press while running, whether or not the slide
                ' changes.
                HideToastMessage()
                ' The overlay, media state and slide loaded flag are reset so the next slide
                ' starts from a clean state.
                If reloadQRCode Then
                    SlideShowViewerControlObj.TimelineOverlay.Hide()
                    SlideShowViewerControlObj.TimelineOverlay.Reset()
                    SlideShowViewerControlObj.MediaPlayer.ResetMediaState()
                    SlideShowViewerControlObj.Slide.IsLoaded = False

                    ' Stop, Play and Idle move to the next slide; Pause closes polling instead;
                    ' any other state leaves the slide as it is.
                    Select Case _ActivePollingSessionHeader.SlideShowState
                        Case PollModels.Session.SlideShowStateEnumeration.Stop
                            OnNextSlide()
                        Case PollModels.Session.SlideShowStateEnumeration.Pause
                            OnClosePolling()
                        Case PollModels.Session.SlideShowStateEnumeration.Play
                            OnNextSlide()
                        Case PollModels.Session.SlideShowStateEnumeration.Idle
                            OnNextSlide()
                    End Select
                End If
            End If

        Catch ex As Exception
            Me.HandleException(ex, "SlideShowNextButtonHandler")
        End Try
    End Sub

    ''' <summary>
    ''' Opens a polling session on the cloud service for the active template and initializes the hub
    ''' slideshow for the current app type. The polling data id must be stored before the
    ''' participant list loaders run, since they convert it back to an integer, and before a
    ''' moderator invitation is sent, which carries it. Errors thrown inside the background loaders
    ''' surface through Await and reach HandleException like the rest.
    ''' </summary>
    Private Async Sub HubCreatePollingSession(targetTemplateSessionKey As String,
                                             Optional participantListId As Integer = 0,
                                             Optional msimv As ModeratorList.ModeratorsSendInvitationViewModel = Nothing,
                                             Optional IsWebProjectorAllowed As Boolean = False
                                             )
        Try
            ' Keypad to participant polling id mappings from a previous session are discarded; the
            ' header is created on first use and its slide ordinal restarted at 0.
            Me._DictKeypadIdParticipantPollingId.Clear()
            If Me._ActivePollingSessionHeader Is Nothing Then Me._ActivePollingSessionHeader = New PollModels.SessionHeader

            Me._ActivePollingSessionHeader.ActivePollSlideOrdinal = 0

            'Tell Web Service to start polling
            Dim pollingViewModel As PollingViewModel = CommonComponents.CloudVoteApiClientObj.StartPolling(Me._ActivePollingTemplateSessionKey, CommonComponents.MyCloudCredential.JoinAccessKey, participantListId)
            ' StartPolling is called with the _ActivePollingTemplateSessionKey field, not
            ' targetTemplateSessionKey; the returned id is kept as a string both on the header and
            ' in the session.
            Me._ActivePollingSessionHeader.ActivePollingDataId = CStr(pollingViewModel.PollingDataId)
            Me.SetSessionPollingDataId(CStr(pollingViewModel.PollingDataId))

            ' Each required metadata pair is tagged with the new polling data id and all are sent
            ' in a single call; with no pairs nothing is sent.
            If Me._RequiredMetadataKeyValuePairViewModels.Count > 0 Then
                Dim metaData As List(Of AddPolledTemplateMetaDataViewModel) = Me._RequiredMetadataKeyValuePairViewModels.Select(Function(kvp As MetadataKeyValuePairViewModel) New AddPolledTemplateMetaDataViewModel With {
                                                                                                                                    .PollingDataId = pollingViewModel.PollingDataId,
                                                                                                                                    .MetaDataKey = kvp.MetadataKey,
                                                                                                                                    .MetaDataValue = kvp.MetadataValue
                                                                                                                                }).ToList()
                CommonComponents.CloudVoteApiClientObj.AddPolledTemplateMetaData(metaData)
            End If

            If AppStateModel.PollingAppType = DorravoCloudVoteEnums.PollingAppType.ElectionsTownvote Then
                ' For town vote the participant list is loaded only when a list id above 0 was
                ' given; with 0 the hub slideshow is not initialized here.
                If participantListId > 0 Then
                    Dim subscriptionTemplateSettings = CommonComponents.CloudVoteApiClientObj.GetSubscriptionTemplateSettings()
                    ' The hub call runs on a thread-pool thread and is awaited, so the window
                    ' stays responsive while it completes.
                    Await Task.Run(Sub()
                                       If participantListId = subscriptionTemplateSettings.ParticipantListId Then
                                           Me.LoadParticipantListForTownvote(participantListId)
                                       Else
                                           Me.LoadParticipantListForTownvote(participantListId)
                                       End If
                                   End Sub)
                End If

            ElseIf AppStateModel.PollingAppType = DorravoCloudVoteEnums.PollingAppType.MobilePolling Then
                ' Handle tablet device group
                Dim settings = CommonComponents.CloudVoteApiClientObj.GetTemplateSettings(CInt(Me._ActiveTemplateSession.TemplateSessionKey))

                ' Mobile polling fetches settings for the active template session, keeps them on
                ' the session, mirrors ShowChart on the setup control and saves the session
                ' locally before the hub is initialized with the same settings.
                Me._ActiveTemplateSession.TemplateSettings = settings
                Me.MobilePollingSlideShowSetupControl.ShowChart = settings.ShowChart
                Me._MyLocalPollService.PutTemplateSession(CommonComponents.MyCloudCredential, Me._ActiveTemplateSession.TemplateSessionKey, Me._ActiveTemplateSession)

                Await Task.Run(Sub() Me.LoadParticipantListForMobilePolling(settings))
            Else
                ' Every other app type initializes from the target template's settings; CInt fails
                ' on a non-numeric key and the error reaches the catch below.
                Await Task.Run(Sub() Me.LoadParticipantListForNonTownvote(targetTemplateSessionKey, IsWebProjectorAllowed))
            End If

            ' The clicker participants setting is read after the hub is initialized, for every app
            ' type.
            Me.ClickerParticipants = CommonComponents.GetSettingValue(DorravoCloudVoteEnums.AppSetting.Clickers)

            ' The invitation is sent only when a view model was passed, stamped with the polling
            ' data id just created.
            If Not msimv Is Nothing Then
                msimv.PollingDataId = CInt(Me._ActivePollingSessionHeader.ActivePollingDataId)
                CommonComponents.CloudVoteApiClientObj.SendModeratorInvitation(msimv)
            End If

        Catch ex As Exception
            Me.HandleException(ex, "HubCreatePollingSession")
        End Try
    End Sub

    ''' <summary>
    ''' Starts the town vote slideshow on the hub with the columns of the session's participant
    ''' list, so joining participants are checked against it.
    ''' </summary>
    Private Sub LoadParticipantListForTownvote(participantListId As Integer)
        ' Uses subscription-level settings and the operator control's ShowChart rather than the
        ' template's own settings.
        Dim templateSettings As TemplateSettings = CommonComponents.CloudVoteApiClientObj.GetSubscriptionTemplateSettings()
        Me.OperatorPollHubProxy.InitializeSlideshowForTownVote(CommonComponents.MyCloudCredential, Me._ActivePollingTemplateSessionKey, CInt(Me._ActivePollingSessionHeader.ActivePollingDataId), Me.MyElectionAppUserControl.ShowChart, templateSettings, CommonComponents.CloudVoteApiClientObj.GetParticipantGroupColumnsNames(participantListId), Me.IsWebProjectorAllowed)
        ' The global list column info is cached on the window after the hub call.
        Me.OnlineParticipantsManageCloumnsMetaData = CommonComponents.CloudVoteApiClientObj.GetGlobalListColumnInfo
    End Sub

    ''' <summary>
    ''' Starts the mobile polling slideshow on the hub with the template's settings and the columns
    ''' of the participant list they name, if any.
    ''' </summary>
    Private Sub LoadParticipantListForMobilePolling(settings As TemplateSettings)
        Dim columnNames As List(Of String) = Nothing
        ' columnNames stays Nothing when the settings name no list (id 0 or below); the web
        ' projector flag is always passed as False here.
        If settings.ParticipantListId > 0 Then columnNames = CommonComponents.CloudVoteApiClientObj.GetParticipantGroupColumnsNames(settings.ParticipantListId)
        Me.OperatorPollHubProxy.InitializeSlideshowForTownVote(CommonComponents.MyCloudCredential, Me._ActivePollingTemplateSessionKey, CInt(Me._ActivePollingSessionHeader.ActivePollingDataId), settings.ShowChart, settings, columnNames, False)
    End Sub

    ''' <summary>
    ''' Starts the slideshow of any other app type on the hub with the template's settings.
    ''' </summary>
    Private Sub LoadParticipantListForNonTownvote(targetTemplateSessionKey As String, isWebProjectorAllowed As Boolean)
        ' CInt of the key throws for non-numeric input; no participant columns are passed to the
        ' hub.
        Dim settings As TemplateSettings = CommonComponents.CloudVoteApiClientObj.GetTemplateSettings(CInt(targetTemplateSessionKey))
        Me.OperatorPollHubProxy.InitializeSlideshowForTownVote(CommonComponents.MyCloudCredential, targetTemplateSessionKey, CInt(Me._ActivePollingSessionHeader.ActivePollingDataId), settings.ShowChart, settings, Nothing, isWebProjectorAllowed)
    End Sub

    ''' <summary>
    ''' Authenticates against the cloud with trimmed credentials and, only if the subscription
    ''' belongs to this app, records the activation in the lockbox and authenticates locally. A
    ''' failure in cloud authentication or the app mismatch thrown below goes to HandleException
    ''' before any lockbox write happens.
    ''' </summary>
    Private Async Sub Authenticate(targetAccessKey As String, targetPassword As String)
        Try

            Me.CloudAuthenticate(targetAccessKey.Trim, targetPassword.Trim)
            If Not CommonComponents.MyCloudCredential.WebAppID = CommonComponents.MyWebAppIdentifier.WebAppID Then
                Throw New Exception("This app is not configured for specified subscription.")
            End If

            ' The maximum participant count is taken from the main window.
            CommonComponents.MyCloudCredential.MaxParticipants = Me._RefMainWindow.GetMaximumParticipantsValue()

            '---Write to lockbox: ActivationDateTime, SubscriptionKey, SubscriptionId, IsAuthenticated, AccessKey, Password

            CommonComponents.MyLockboxManager.PutActivationDateTime(Now)
            CommonComponents.MyLockboxManager.PutMySubscriptionKey(CommonComponents.MyCloudCredential.SubscriptionKey)
            CommonComponents.MyLockboxManager.PutMySubscriptionId(CommonComponents.MyCloudCredential.SubscriptionId)
            ' IsAuthenticated is stored as the string "True".
            CommonComponents.MyLockboxManager.PutString("IsAuthenticated", True.ToString)

            ' The access key and password are stored as entered, without the trimming used for the
            ' cloud call.
            CommonComponents.MyLockboxManager.PutMostRecentAccessKey(targetAccessKey)
            CommonComponents.MyLockboxManager.PutMostRecentPassword(targetPassword)

            CommonComponents.LocalAuthenticate(CommonComponents.MyCloudCredential.SubscriptionKey)

            ' Runs PostAuthenticationTask on the window's dispatcher and awaits the Task it
            ' returns, so view changes happen on the UI thread.
            Await Me.Dispatcher.Invoke(AddressOf PostAuthenticationTask)


        Catch ex As Exception
            Me.HandleException(ex, "Authenticate")
        End Try
    End Sub

    ''' <summary>
    ''' Hides the long operation popup and resumes the view requested before authentication.
    ''' _PendingView is cleared before the view is shown, so it is not resumed twice; an empty or
    ''' unknown value only hides the popup.
    ''' </summary>
    Public Async Function PostAuthenticationTask() As Task
        Try
            Me.HideLongOperationPopup()

            Select Case Me._PendingView
                Case "MySubscriptionView"
                    Me._PendingView = ""
                    Me.ShowView("MySubscriptionView")

                Case "SlideShowSetupView"
                    Me._PendingView = ""
                    Me.SetupSlideDeckSourceTypeView()

                Case "PollingInitializationView"
                    Me._PendingView = ""
                    ' The deck at _SlideDeckSource_ImportPptxFullPathName is imported as a slide
                    ' session; its key becomes both the credential's session key and the active
                    ' polling template key before initialization continues.
                    CommonComponents.MyCloudCredential.SessionKey = Await ImportSessionToDatastore(PollModels.Session.SessionTypeEnumeration.Slide, Me._SlideDeckSource_ImportPptxFullPathName, True)
                    Me._ActivePollingTemplateSessionKey = CommonComponents.MyCloudCredential.SessionKey
                    Me.ContinueWithPollingInitialization()

            End Select

        Catch ex As Exception
            Me.HandleException(ex, "PostAuthenticationTask")
        End Try
    End Function

    ''' <summary>
    ''' Builds poll responses from new hardware responses only while polling is open; otherwise the
    ''' returned list is empty. Nothing inside is awaited, so the task it returns is already
    ''' complete.
    ''' </summary>
    Private Async Function RecordNewResponsesForMultiVote() As Task(Of BindingList(Of [PollModels].[Response]))
        Dim targetResponses As New BindingList(Of PollModels.Response)

        If Me._ActivePollingSessionHeader.PollingState = PollModels.Session.PollingStateEnumeration.PollingOpen Then
            For Each hwResponse As HardwarePollingManager.Response In Me.HardwarePollingManagerObj.GetNewResponsesForOpenPoll(20)
                Select Case hwResponse.SelectedAnswerOrdinal
                    ' Only answer ordinals 1 to 30 are kept; a response with 0 or 31, for example,
                    ' is dropped without notice.
                    Case 1 To 30
                        Dim mlResponse As New PollModels.Response
                        mlResponse.SelectedAnswerOrdinal = hwResponse.SelectedAnswerOrdinal
                        ' The keypad serial number becomes the participant key, and the keypad id
                        ' is stored as text.
                        mlResponse.ParticipantKey = hwResponse.KeypadSerialNumber
                        mlResponse.KeypadID = CStr(hwResponse.KeypadID)
                        mlResponse.RecordedDateTime = Now

                        'Attempt to record hardware response to MultiVoteDataManager:
                        If CommonComponents.MultiVoteDataManagerObj.AddResponse(Me._ActivePollingSessionHeader.ActivePollSlideOrdinal, mlResponse, QuestionViewModel.currentQuestion.VotingRule.VoteOverwrite, False, "") Then
                            ' Only responses the MultiVoteDataManager accepted for the active
                            ' slide, under the current question's VoteOverwrite rule, are
                            ' returned.
                            targetResponses.Add(mlResponse)
                        End If

                End Select
            Next
        End If

        Return targetResponses
    End Function
#End Region


End Class
End Namespace
