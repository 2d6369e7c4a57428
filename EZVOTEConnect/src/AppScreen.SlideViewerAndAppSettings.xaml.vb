' Drives the presenter window's slide viewer, application settings, polling events and startup
' connectivity check. Startup reads the version, storage settings and local folder paths, then
' applies saved list-viewer layout and sort choices, and picks a landing view from the current
' polling app type. Events from the media player, the three game user controls and the list
' viewers are routed into shared handlers. Those handlers update the shared polling state in
' AppStateModel, the active poll header and the hub proxy. The connectivity check may run off the
' UI thread, so UI work is marshalled through the Dispatcher.
Imports System.ComponentModel
Imports EZVOTEConnect.CustomItemSources
Imports System.Threading
Imports System.Windows
Imports System.Windows.Threading
Imports EZVOTEConnect.TimelineGraphicsOverlay
Imports System.IO
Imports System.Collections.ObjectModel
Imports PollModels
Imports PollDataStore
Imports PollServiceLibrary
Imports HardwarePollingManager
Imports PPTXConvertor
Imports Microsoft.Win32
Imports EZVOTPPTTemplateImages

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window

    ''' <summary>
    ''' When set, the end of any child game's polling session ends the slideshow without saving.
    ''' </summary>
    Private _IsDemoMode As Boolean
    ''' <summary>
    ''' Playlists read from the lockbox store; empty when nothing is stored for the current
    ''' subscription key.
    ''' </summary>
    Private _LstPlaylists As List(Of PlaylistModel)
    Private _Loger As New LoggingLibrary.Logging("Presenter")
    ''' <summary>
    ''' Result of the most recent internet check, set on both success and failure.
    ''' </summary>
    Private _AdhocIsConnectedToInternet As Boolean

    Private _AppVersionTag As String
    Private _ImportedSlideImageFilesFolderPath As String
    Private _LockboxKey_AppVersionLastLaunched As String

    Private _StorageAccountName As String
    Private _StorageAccountKey As String





    ''' <summary>
    ''' Both the slide viewer and the tutorial player use the same player choice from the shared
    ''' flag.
    ''' </summary>
    Private Sub SetupSlideShowViewerControl()
        Try
            SlideShowViewerControlObj.MediaPlayer.SelectMediaPlayer(CommonComponents.UseWindowsMediaPlayer)
            tutorialPlayer.SelectMediaPlayer(CommonComponents.UseWindowsMediaPlayer)
            ' Removing the handler before adding it keeps exactly one subscription, even if setup
            ' runs more than once, so end-of-media is not handled twice.
            RemoveHandler SlideShowViewerControlObj.MediaPlayer.EndOfMedia, AddressOf EndOfMedia_Handler
            AddHandler SlideShowViewerControlObj.MediaPlayer.EndOfMedia, AddressOf EndOfMedia_Handler

        Catch ex As Exception
            HandleException(ex, "SetupSlideShowViewerControl")
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when no hub proxy exists, for example before a connection is made.
    ''' </summary>
    Private Sub ShowChartValueUpdate(showChart As Boolean)
        If OperatorPollHubProxy IsNot Nothing Then
            OperatorPollHubProxy.UpdateShowChartValue(showChart)
        End If

    End Sub

    ''' <summary>
    ''' This handler and the VG variant below test IsProjectorViewEnabled in opposite ways, so in
    ''' any state only one of them forwards results to the hub.
    ''' </summary>
    Private Sub UpdateResultsDisplayAndChart_Handler(index As Integer, responses As Dictionary(Of Integer, Double))
        'Only update when projector is not being used
        If OperatorPollHubProxy IsNot Nothing _
            AndAlso Not IsProjectorViewEnabled Then
            OperatorPollHubProxy.UpdateResultDisplayAndChart(index, responses)
        End If
    End Sub

    Private Sub UpdateResultsDisplayAndChartVG_Handler(index As Integer, responses As Dictionary(Of Integer, Double))
        'Only update when projector is being used
        If OperatorPollHubProxy IsNot Nothing _
            AndAlso IsProjectorViewEnabled Then
            OperatorPollHubProxy.UpdateResultDisplayAndChart(index, responses)
        End If
    End Sub

    ''' <summary>
    ''' Chooses what to do when playback ends from the active slide's type: a poll media slide
    ''' closes polling, a timeline media slide moves to the next slide, and any other slide shows a
    ''' notice and hides the player controls.
    ''' </summary>
    Private Sub EndOfMedia_Handler()
        Try
            If CommonComponents.ActiveTemplateSlide.SlideType = Slide.SlideTypeEnumeration.PollMedia Then
                OnClosePolling()
            Else
                If CommonComponents.ActiveTemplateSlide.SlideType = Slide.SlideTypeEnumeration.TimelineMedia Then
                    SlideShowNextButtonHandler()
                Else
                    ShowToastMessage("Playback has stopped. To replay the video, navigate backwards, or go forward to continue the slideshow.", "Info", -1)
                    SlideShowViewerControlObj.MediaPlayer.HideControls()

                End If
            End If

        Catch ex As Exception
            HandleException(ex, "EndOfMedia_Handler")
        End Try
    End Sub

    Private Sub OnParticipantValidationEnforced()
        Try
            ' BeginInvoke queues the refresh on the UI thread and returns without waiting, so this
            ' can be called from a non-UI thread.
            Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf SetParticipantsItemsSource))
        Catch ex As Exception
            HandleException(ex, "OnParticipantValidationEnforced")
        End Try
    End Sub

    ''' <summary>
    ''' A null string from the lockbox gives an empty list rather than Nothing. If reading or
    ''' deserializing throws, the field keeps whatever value it already held.
    ''' </summary>
    Private Sub LoadPlaylistsData()
        Try
            Dim playlistsDatastring As String = CommonComponents.MyLockboxManager.GetPlaylistsData(CommonComponents.MyLocalCredential.SubscriptionKey)
            If playlistsDatastring IsNot Nothing Then
                _LstPlaylists = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of PlaylistModel))(playlistsDatastring)
            Else
                _LstPlaylists = New List(Of PlaylistModel)
            End If
        Catch ex As Exception
            HandleException(ex, "LoadPlaylistsData")
        End Try
    End Sub

    Private Sub ApplyDefaultSettings()
        Try
            UseParticipantListCheckBox.IsChecked = CommonComponents.appSettingsMod.RegisterParticipantFlag
        Catch ex As Exception
            HandleException(ex, "ApplyDefaultAppSettings()")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the title, footers and stored last-launched version, then the storage settings and
    ''' local folder paths.
    ''' </summary>
    Private Sub InitializeAppSettings()
        Try
            _AppVersionTag = My.Application.Info.Version.ToString
            Presenter.Title = String.Format("{0} v{1}", My.Application.Info.ProductName, _AppVersionTag)
            SlideShowSetupViewFooterMessage.Text = "Copyright © 2015-" & Now.Year & "- Dorravo Interactive Solutions - v" & _AppVersionTag
            SlideShowSetupViewFooterMessage.Text = "Copyright © 2015, " & Now.Year & " - Dorravo Interactive Solutions - v" & _AppVersionTag
            LocalPolledSessionsViewFooterMessage.Text = "Copyright © 2015, " & Now.Year & " - Dorravo Interactive Solutions - v" & _AppVersionTag
            ElectionSetupViewFooterMessage.Text = "Copyright © 2015, " & Now.Year & " - Dorravo Interactive Solutions - v" & _AppVersionTag
            ' Stores the four version parts joined with dots, for example 3.1.0.12.
            CommonComponents.MyLockboxManager.PutString(_LockboxKey_AppVersionLastLaunched, My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build & "." & My.Application.Info.Version.Revision)

            Try
                _StorageAccountName = My.Settings.StorageAccountName
                _StorageAccountKey = My.Settings.StorageAccountKey
            Catch ex As Exception
                ' Wrapping and rethrowing here sends control to the outer Catch, so a failure to
                ' read storage settings also skips the folder paths and directory creation below.
                Throw New Exception("Unable to initialize cloud storage parameters.", ex)
            End Try

            _ImportedSlideImageFilesFolderPath = CloudVotePathsLocator.PathsLocator.GetFolderPath(CloudVotePathsLocator.PathsLocator.LocationNames.ImportedPPTXImageFiles)
            ' Imported slide images go below the sessions folder of the local store, in its "v1" folder.
            _LocalRootFolder = CloudVotePathsLocator.PathsLocator.GetFolderPath(CloudVotePathsLocator.PathsLocator.LocationNames.LocalSessionsFolder).TrimEnd("\"c)
            _DatastoreVersion = "v1"

            ' Makes sure the imported image folder exists before any slide images are written to
            ' it.
            If Not My.Computer.FileSystem.DirectoryExists(_ImportedSlideImageFilesFolderPath) Then
                My.Computer.FileSystem.CreateDirectory(_ImportedSlideImageFilesFolderPath)
            End If

        Catch ex As Exception
            HandleException(ex, "InitializeAppSettings")
        End Try
    End Sub

    Private Sub SetCachedBrandImageSource()
        Try
            imgBrandLogoForTownVote.Source = CommonComponents.CachedBrandLogoImg
        Catch ex As Exception
            ' Uses the current method's name as the context reported to the exception handler.
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    Private Sub SetDefaultBrandImageSource()
        Try
            imgBrandLogoForTownVote.Source = CommonComponents.DefaultBrandLogoImg
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Raised by the game user controls; marks polling as running and keeps the header they pass as
    ''' the active one.
    ''' </summary>
    Private Sub OnPollingSessionStarted(ByRef pollHeaderObj As PollHeader)
        AppStateModel.PollingSessionState = DorravoCloudVoteEnums.PollingSessionState.Running
        _ActivePollHeader = pollHeaderObj
    End Sub

    ''' <summary>
    ''' The long-operation popup is requested before hardware initialization starts.
    ''' </summary>
    Private Sub OnGameStartHandler()
        ShowLongOperationPopup("InitializeHardware")
        InitializeHardware()
    End Sub
    Private Sub OnPollingClosed(ByRef pollHeaderObj As PollHeader)
        _ActivePollHeader = pollHeaderObj
    End Sub

    ''' <summary>
    ''' Returns polling to Idle; in demo mode the slideshow is also ended without saving.
    ''' </summary>
    Private Sub OnPollingSessionEnded()
        AppStateModel.PollingSessionState = DorravoCloudVoteEnums.PollingSessionState.Idle
        If _IsDemoMode Then
            EndSlideShowWithoutSave()
        End If
    End Sub

    ''' <summary>
    ''' Trivia, scholar and category games each raise the same four events to the same handlers, so
    ''' the window tracks polling the same way whichever game runs. Each subscription is removed
    ''' before it is added so repeated calls never double-subscribe.
    ''' </summary>
    Private Sub HandleChildAppsEvents()

        Try
            RemoveHandler MyTriviaGameAppUserControl.PollingSessionStarted, AddressOf OnPollingSessionStarted
            AddHandler MyTriviaGameAppUserControl.PollingSessionStarted, AddressOf OnPollingSessionStarted
            RemoveHandler MyTriviaGameAppUserControl.PollingClosed, AddressOf OnPollingClosed
            AddHandler MyTriviaGameAppUserControl.PollingClosed, AddressOf OnPollingClosed
            RemoveHandler MyTriviaGameAppUserControl.PollingSessionEnded, AddressOf OnPollingSessionEnded
            AddHandler MyTriviaGameAppUserControl.PollingSessionEnded, AddressOf OnPollingSessionEnded
            RemoveHandler MyTriviaGameAppUserControl.GameStart, AddressOf OnGameStartHandler
            AddHandler MyTriviaGameAppUserControl.GameStart, AddressOf OnGameStartHandler

            RemoveHandler MyScholarGameAppUserControl.PollingSessionStarted, AddressOf OnPollingSessionStarted
            AddHandler MyScholarGameAppUserControl.PollingSessionStarted, AddressOf OnPollingSessionStarted
            RemoveHandler MyScholarGameAppUserControl.PollingClosed, AddressOf OnPollingClosed
            AddHandler MyScholarGameAppUserControl.PollingClosed, AddressOf OnPollingClosed
            RemoveHandler MyScholarGameAppUserControl.PollingSessionEnded, AddressOf OnPollingSessionEnded
            AddHandler MyScholarGameAppUserControl.PollingSessionEnded, AddressOf OnPollingSessionEnded
            RemoveHandler MyScholarGameAppUserControl.GameStart, AddressOf OnGameStartHandler
            AddHandler MyScholarGameAppUserControl.GameStart, AddressOf OnGameStartHandler

            RemoveHandler MyCategoryGameAppUserControl.PollingSessionStarted, AddressOf OnPollingSessionStarted
            AddHandler MyCategoryGameAppUserControl.PollingSessionStarted, AddressOf OnPollingSessionStarted
            RemoveHandler MyCategoryGameAppUserControl.PollingClosed, AddressOf OnPollingClosed
            AddHandler MyCategoryGameAppUserControl.PollingClosed, AddressOf OnPollingClosed
            RemoveHandler MyCategoryGameAppUserControl.PollingSessionEnded, AddressOf OnPollingSessionEnded
            AddHandler MyCategoryGameAppUserControl.PollingSessionEnded, AddressOf OnPollingSessionEnded
            RemoveHandler MyCategoryGameAppUserControl.GameStart, AddressOf OnGameStartHandler
            AddHandler MyCategoryGameAppUserControl.GameStart, AddressOf OnGameStartHandler
        Catch ex As Exception
            HandleException(ex, "HandleChildAppsEvents()")
        End Try
    End Sub

    ''' <summary>
    ''' Shared by all three list viewers, so a layout or sort change in any one is written to the
    ''' common settings. Other property names are ignored. The sender must be a ListViewerControl or
    ''' the cast throws.
    ''' </summary>
    Private Sub TemplateListViewerControl_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case "LayoutType"
                CommonComponents.appSettingsMod.ListViewerLayoutType = CType(sender, ListViewerControl.ListViewerControl).LayoutType
            Case "SortOrder"
                CommonComponents.appSettingsMod.ListViewerSortOrder = CType(sender, ListViewerControl.ListViewerControl).SortOrder


        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds the view model's timeline filters for a template session. The collection is cleared
    ''' first, so a missing session leaves it empty. Filters stored with the session are used as
    ''' they are. Otherwise one filter is built per timeline slide, and its demographic slides are
    ''' the non-timeline, non-feedback slides with a smaller ordinal. For example, a timeline slide
    ''' at ordinal 5 with question slides at 1, 3 and 7 gets slides 1 and 3.
    ''' </summary>
    Private Sub PopulateTemplateFiltersInfo(sessionKey As String)
        Try
            Dim templateSession As Session = _MyLocalPollService.GetTemplateSession(CommonComponents.MyLocalCredential, sessionKey)
            Dim timelineSlides
            Dim questionSlides
            Dim filter As TimelineFilter = Nothing
            _PresenterViewModelObj.TimelineFilters.Clear()

            If templateSession IsNot Nothing Then
                timelineSlides = (From slds In templateSession.Slides Where slds.IsTimeline
                                  Select slds)
                questionSlides = (From slds In templateSession.Slides Where Not slds.IsTimeline AndAlso Not slds.SlideType = Slide.SlideTypeEnumeration.Feedback
                                  Select slds)

                ' If TimelineFilters is Nothing, the null-conditional comparison yields Nothing,
                ' which If treats as False, so the filters are built from the slides.
                If templateSession.TimelineFilters?.Count > 0 Then
                    ' Replaces the collection instance with a copy of the stored filters instead
                    ' of adding to the cleared one.
                    _PresenterViewModelObj.TimelineFilters = New ObservableCollection(Of TimelineFilter)(templateSession.TimelineFilters)
                Else
                    For Each timelineSlide As Slide In timelineSlides
                        filter = New TimelineFilter
                        filter.TimelineSlide = New PartialSlideInfo With {.QuestionText = timelineSlide.Question.QuestionText,
                                                                .SlideId = timelineSlide.MasterSlideExternalID,
                                                                .SlideOrdinal = timelineSlide.SlideOrdinal}
                        For Each s As Slide In questionSlides
                            ' Only slides that come before the timeline slide can act as its
                            ' demographic filters.
                            If s.SlideOrdinal < timelineSlide.SlideOrdinal Then
                                filter.DemographicSlides.Add(New PartialSlideInfo With {.QuestionText = s.Question.QuestionText,
                                                                .SlideId = s.MasterSlideExternalID,
                                                                .SlideOrdinal = s.SlideOrdinal})
                            End If
                        Next
                        _PresenterViewModelObj.TimelineFilters.Add(filter)
                    Next
                End If

            End If
        Catch ex As Exception
            HandleException(ex, "PopulateTemplateFiltersInfo")
        End Try

    End Sub


    Private Sub TemplateListViewerControl_SetFilters(sessionKey As String)

        Try
            InitializeSetFilters(sessionKey)

        Catch ex As Exception
            HandleException(ex, "TemplateListViewerControl_SetFilters")
        End Try

    End Sub

    ''' <summary>
    ''' Loads the template session as the active one and fills its filters before the SetFilters
    ''' popup is requested.
    ''' </summary>
    Private Sub InitializeSetFilters(sessionKey As String)
        Try
            _ActiveTemplateSession = _MyLocalPollService.GetTemplateSession(CommonComponents.MyLocalCredential, sessionKey)
            PopulateTemplateFiltersInfo(sessionKey)
            ShowLongOperationPopup("SetFilters")
        Catch ex As Exception
            HandleException(ex, "InitializeSetFilters")
        End Try
    End Sub

    ''' <summary>
    ''' Initialize list viewer controls
    ''' </summary>
    Private Sub ApplyListViewersDefaultSettings()
        Try
            ' The same property handler is attached to all three viewers; it is removed first so
            ' repeated calls keep a single subscription.
            For Each lvc In {PollListViewerControl, TemplateListViewerControl, PlaylistsListViewerControl}
                RemoveHandler lvc.PropertyChanged, AddressOf TemplateListViewerControl_PropertyChanged
                AddHandler lvc.PropertyChanged, AddressOf TemplateListViewerControl_PropertyChanged
            Next

            RemoveHandler TemplateListViewerControl.SetFilters, AddressOf TemplateListViewerControl_SetFilters
            AddHandler TemplateListViewerControl.SetFilters, AddressOf TemplateListViewerControl_SetFilters

            ' These are set after the handlers are attached, so any PropertyChanged raised here
            ' writes the same values back to the settings.
            PollListViewerControl.LayoutType = CommonComponents.appSettingsMod.ListViewerLayoutType
            PollListViewerControl.SortOrder = CommonComponents.appSettingsMod.ListViewerSortOrder
            TemplateListViewerControl.LayoutType = CommonComponents.appSettingsMod.ListViewerLayoutType
            TemplateListViewerControl.SortOrder = CommonComponents.appSettingsMod.ListViewerSortOrder
            PlaylistsListViewerControl.LayoutType = CommonComponents.appSettingsMod.ListViewerLayoutType
            PlaylistsListViewerControl.SortOrder = CommonComponents.appSettingsMod.ListViewerSortOrder

        Catch ex As Exception
            HandleException(ex, "InitializeListViewersDefaultSettings()")
        End Try
    End Sub

    Private Sub Presenter_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            'ATTN: DO NOT REMOVE OR MODIFY
            AppStateModel.CloseAppFlag = False
            InitializeAppUi()

        Catch ex As Exception
            HandleException(ex, "Presenter_Loaded")
        End Try


    End Sub

    Private Sub PromptIfNeverLoggedInBefore()
        Try

            ' AndAlso means the message box appears only when no subscription key is stored;
            ' authentication starts only if the user picks OK.
            If CommonComponents.MyLockboxManager.GetMySubscriptionKey = String.Empty _
                AndAlso MsgBox("You have not yet logged into CloudVOTE.  Until you do, you will be using a temporary demo database.  Your data can not be synced to you CloudVOTE account.  And will be lost once you login to your CloudVOTE account.  Login to your CloudVOTE account now?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                ShowLongOperationPopup("Authentication")
            End If

        Catch ex As Exception
            HandleException(ex, "PromptIfNeverLoggedInBefore()")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the configured test URL through a proxy-aware web client built from the proxy
    ''' settings. Success counts as connected. Any exception, including a normal offline failure, is
    ''' passed to HandleException and gives False. Both results are stored in
    ''' _AdhocIsConnectedToInternet.
    ''' </summary>
    Private Function IsConnectedToInternet() As Boolean
        Try
            _Loger.LogInformation("Presenter.IsConnectedToInternet", "Initialize web client object")
            Using webclient = New ProxyAwareComponents.ProxyAwareWebClient(
                        CommonComponents.proxySettingsMod.IsAutoProxy,
                        CommonComponents.proxySettingsMod.proxyAddress,
                        CommonComponents.proxySettingsMod.Proxyport,
                        CommonComponents.proxySettingsMod.Proxyusername,
                        CommonComponents.proxySettingsMod.Proxypasswd,
                        CommonComponents.proxySettingsMod.UseDefaultCreds)
                _Loger.LogInformation("Presenter.IsConnectedToInternet", "Call open read")
                Using openreadcache = webclient.OpenRead(My.Settings.InternetConnectivityTestURL)
                    _AdhocIsConnectedToInternet = True
                    _Loger.LogInformation("Presenter.IsConnectedToInternet", "Called open read successfully")
                    'USE ONLY IF CONNECTED
                    Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf MarkIndicatorAsConnected))
                    Return True
                End Using
            End Using
        Catch ex As Exception
            HandleException(ex, "Presenter.IsConnectedToInternet")
            _AdhocIsConnectedToInternet = False
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks once, and if offline asks the user whether to retry until either a check succeeds or
    ''' the user cancels. Once "don't show again" is stored, no more prompts appear and the function
    ''' returns False. Exceptions are logged and rethrown wrapped, so callers must handle them.
    ''' </summary>
    Private Function IsInternetConnectionVerifiedByUser() As Boolean

        Dim returnResult As Boolean = False

        Try
            returnResult = IsConnectedToInternet()

            If Not returnResult Then

                Dim connectivityCheckIsComplete As Boolean = False

                Do Until connectivityCheckIsComplete

                    If CommonComponents.MyLockboxManager.GetString("ShowReconnect") = Nothing Then
                        'This requires the bool be non-nullable to set default value
                        retryConfirmation = Dispatcher.Invoke(Of Boolean)(Function() ConfirmRetryInternetConnectionPopup())

                        ' The checkbox state is read after the dialog closes. If it is ticked, the
                        ' suppression flag is stored, and the next pass after a failed retry
                        ' exits.
                        If tbpGeneric.confirmBox = True Then
                            CommonComponents.MyLockboxManager.PutString("ShowReconnect", "DontShowBox")
                        End If
                    Else
                        ' Exit Function returns the function's default value, False, rather than
                        ' returnResult.
                        Exit Function
                    End If

                    ' A successful retry ends the loop with True. A failed retry prompts again,
                    ' and a cancel ends with the last result, False.
                    If retryConfirmation Then
                        returnResult = IsConnectedToInternet()
                        If returnResult Then connectivityCheckIsComplete = True
                    Else
                        connectivityCheckIsComplete = True
                    End If

                Loop

            End If

        Catch ex As Exception
            HandleException(ex, "IsInternetConnectionVerifiedByUser")
            Throw New Exception("IsInternetConnectionVerifiedByUser()", ex)
        End Try

        Return returnResult

    End Function

    ''' <summary>
    ''' Hides the loading spinner so it does not sit over the dialog. It then sets up the shared
    ''' popup with two buttons and the "don't show again" checkbox, and returns the dialog result.
    ''' The caller reads the checkbox state separately.
    ''' </summary>
    Public Function ConfirmRetryInternetConnectionPopup() As Boolean

        LoadingSpinner.HideSpinner()

        tbpGeneric.PopupTitle = "Retry Internet Connection?"
        tbpGeneric.PopupSubtitle = "It seems you're offline. That's OK, but certain functionality requires the Internet. Would you like to retry the connection?"
        tbpGeneric.confirmMessage = "Don't show this message again"
        tbpGeneric.ButtonOneText = "OK"
        tbpGeneric.ButtonTwoText = "Cancel"
        tbpGeneric.ShowButtonTwo = True
        tbpGeneric.ShowCheckBox()
        Return tbpGeneric.ShowDialog()

    End Function

    ''' <summary>
    ''' Opens the landing view for the current polling app type; any unlisted type falls back to
    ''' slideshow setup.
    ''' </summary>
    Private Sub SetupPollingAppLandingView()
        Try

            Select Case AppStateModel.PollingAppType
                Case DorravoCloudVoteEnums.PollingAppType.MobilePolling 'or hardware polling
                    ' Mobile polling shows the tutorial sidebar only when the step-by-step view
                    ' has not already been shown; timeline polling always shows it.
                    If Not _PresenterViewModelObj.ShowStepByStepView Then 'if we already showed the getting started view, no need to show the tutorial slider popup, we just did that in the getting started view
                        ShowTutorialSideBar()
                    End If

                    InitializeSlideShowSetup()

                Case DorravoCloudVoteEnums.PollingAppType.Anywhere
                    InitializeSlideShowSetup()

                Case DorravoCloudVoteEnums.PollingAppType.ElectionsTownvote
                    ' The flag is set before the election view is initialized.
                    reconnectFromTownVoteMain = True
                    InitializeElection()

                Case DorravoCloudVoteEnums.PollingAppType.GameTrivia
                    InitializeTriviaGame()

                Case DorravoCloudVoteEnums.PollingAppType.GameCategories
                    InitializeCategoriesGame()

                Case DorravoCloudVoteEnums.PollingAppType.GameScholar
                    InitializeScholarGame()

                Case DorravoCloudVoteEnums.PollingAppType.Timeline
                    ShowTutorialSideBar()
                    InitializeTimeline()

                Case Else
                    InitializeSlideShowSetup()

            End Select

        Catch ex As Exception
            HandleException(ex, "InitializeAppBasedOnCommandLineArguments()")
        End Try
    End Sub


End Class
End Namespace
