Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Media
Imports ElectionAppControlLibrary
Imports LockboxManager
Imports Microsoft.AspNetCore.SignalR.Client
Imports Microsoft.Win32
Imports TorvaNex
Imports WelneVex
Imports PollServiceLibrary
Imports ScreenLibrary
Imports EZVOTEConnect.DorravoCloudVoteEnums
Imports PollModels
Imports PollDataStore
Imports System.Windows.Threading
Imports System.Windows
Imports QRCoder
Imports System.Drawing

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Window

#Region "Declarations"

    '*********************************************************************************************
    '*** Private variables for this window** - columns ordered by ordinal position
    '*********************************************************************************************

    ''' <summary>
    ''' Keys of earlier polled sessions. DeleteAllParticipantsInfo clears participants for each
    ''' of them as well as for "0".
    ''' </summary>


    '0-No slide show; 1-Online; 2-Offline
    '0-No slide deck(use for anywhere and tying apps); 1-PowerPoint; 2-PDF
    '*********************************************************************************************
    '******* Private variables for Participant can be moved from ASC window** 
    '*********************************************************************************************
    '*********************************************************************************************
    '*** Private variables for metadata properties** 
    '*********************************************************************************************
    ''' <summary>
    ''' Holds only the template metadata entries whose value is blank. It is rebuilt each time
    ''' the offline template is loaded.
    ''' </summary>

    '*********************************************************************************************
    '*** Private variables for Polling properties** 
    '*********************************************************************************************

    'Indicates whether the polling session is created

    'Used to keep track of the active polling template session record in the poll data store
    'Used keep track of the active polling session record in the poll data store

    'Tracks the length of the character string used to identify a student or object uniquely 
    'This value will be provided by the lead presenter when options are provided to them

    ''' <summary>
    ''' Set when a blank slide is added. Taken from the lockbox, or 10 when the lockbox gives
    ''' zero or less.
    ''' </summary>

    'Used to support local polling

    ''' <summary>
    ''' Replaced by the create call during initialization. After activation its key is always
    ''' "0".
    ''' </summary>

    ''' <summary>
    ''' the path to the translation data for the active polling session
    ''' </summary>
    ''' <remarks></remarks>

    ''' <summary>
    ''' the path to the translation data for the active template session
    ''' </summary>
    ''' <remarks></remarks>
    '*********************************************************************************************
    '*** Private variables for ComerView properties** 
    '*********************************************************************************************
    ''' <summary>
    ''' This is a collection of late comers who show up after their name slide is shown;
    ''' these participants and their data need to be saved in a separate directory
    ''' </summary>

    ''' <summary>
    ''' Reset to False whenever an offline polling session starts.
    ''' </summary>

#End Region

#Region "Local Member Functions"
    Private Sub ShowJoinedToWebPollView()
        Try
            ' Joining a web poll minimizes this window and drops Topmost so that other windows
            ' can be used while the web poll runs.
            SetWindowStateToMinimized()

            JoinedToWebPollView.Visibility = System.Windows.Visibility.Visible

            WebPollConnectionStatusTextBlock.Text = "Joined to CloudVOTE web poll..."

            Presenter.Topmost = False
        Catch ex As Exception
            HandleException(ex, "ShowJoinedToWebPollView()")
        End Try

    End Sub
    Private Sub HideJoinedToWebPollView()
        Try
            ' Leaving the web poll restores the window to maximized. Topmost stays off.
            SetWindowStateToMaximized()

            JoinedToWebPollView.Visibility = System.Windows.Visibility.Collapsed

            WebPollConnectionStatusTextBlock.Text = "CloudVOTE web poll session ended."

            Presenter.Topmost = False
        Catch ex As Exception
            HandleException(ex, "HideJoinedToWebPollView()")
        End Try

    End Sub

    Private Sub DeleteAllParticipantsInfo()
        Try
            ' The "0" session is cleared first. If _LstPolledSessionsKey is Nothing, the loop
            ' throws after that and the exception is handled, so only "0" is cleared.
            _MyLocalPollService.RemoveAllParticipants(MyLocalCredential.SubscriptionKey, MyLocalCredential.WebAppID, "0", Session.SessionState.NotSet)

            For Each sessionKey As String In _LstPolledSessionsKey
                _MyLocalPollService.RemoveAllParticipants(MyLocalCredential.SubscriptionKey, MyLocalCredential.WebAppID, sessionKey, Session.SessionState.NotSet)
            Next
        Catch ex As Exception
            HandleException(ex, "DeleteAllParticipantsInfo")
        End Try

    End Sub
    ''' <summary>
    ''' Saves the information for each participant to data store
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveParticipantsInfo(Optional ByVal sessionKey As String = "0")
        Try

            'Create participant record for each participant
            Dim alParticipant As PollModels.Participant = Nothing

            'First save participants record
            For Each objNextParticipantViewModel As ParticipantViewModel In _ParticipantViewModels
                alParticipant = New PollModels.Participant
                alParticipant.ParticipantKey = objNextParticipantViewModel.ParticipantKey
                alParticipant.Tag = objNextParticipantViewModel.ParticipantTag
                alParticipant.IsLatecomer = False
                'Participants created from slide show view are not Latecomer
                _MyLocalPollService.RegisterParticipantToPollingSession(MyLocalCredential, alParticipant, sessionKey)
            Next

            ' A Nothing latecomer collection is allowed and simply means no latecomers are
            ' registered.
            If _LateComersViewModels IsNot Nothing Then
                'Then save any late comers record
                For Each objLateComersInfo As ParticipantViewModel In _LateComersViewModels
                    alParticipant = New PollModels.Participant
                    'Latecomers need to be saved with its corresponding ordinal number
                    'now that the list counts can be as long as 6 numbers
                    alParticipant.ParticipantKey = objLateComersInfo.ParticipantKey.PadLeft(_LengthOfParticipantKey, "0"c)
                    alParticipant.Tag = objLateComersInfo.ParticipantTag
                    alParticipant.IsLatecomer = True
                    'Participants created through offline and auto list are not latecomers 
                    _MyLocalPollService.RegisterParticipantToPollingSession(MyLocalCredential, alParticipant, sessionKey)
                Next
            Else
                'do nothing
            End If


        Catch ex As Exception
            HandleException(ex, "SavePartipantsInfor")
        End Try
    End Sub
    ''' <summary>
    ''' Continues initializing a polling session started with offline attendees input
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ContinueWithOfflinePollingInitialization()
        Try

            'Load required metadata info if metadata hasn't been entered
            If Not _IsMetadataComplete Then
                ' If the template cannot be loaded, the required list is left empty. The check
                ' below then goes straight to MetadataDone.
                LoadRequiredMetadataKeyValuePairViewModelsFromOfflineTemplate(_ActivePollingTemplateSessionKey)
                ' When no metadata is missing, this calls MetadataDone before the Anywhere
                ' settings popup below is shown.
                CheckForIncompleteMetadataOffline()
                'Load the polling and chart settings from the previously
                'saved user settings
                If AppStateModel.PollingAppType = PollingAppType.Anywhere Then
                    ' The Anywhere settings popup and its hide timer are set up only in the
                    ' metadata phase and only for Anywhere polling.
                    ShowLongOperationPopup("SettingsPopup")
                    SetupSettingSidebarHideTimer()
                End If


            Else

                'Work started here
                ShowLongOperationPopup("CreatePoll")

                'Create a polling session based on the template
                If _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.NoSlideDeck Then
                    ' The ad hoc path reads the name from the existing _ActivePollingSession,
                    ' so that object must already be set before this point. The result
                    ' replaces it, including its key.
                    _ActivePollingSession = _MyLocalPollService.CreateAdHocPollingSession(MyLocalCredential, GetPollingAppName, _ActivePollingSession.SessionName, "0")

                Else
                    _ActivePollingSession = _MyLocalPollService.CreatePollingSession(MyLocalCredential, _ActivePollingTemplateSessionKey, GetPollingAppName)
                End If

                ' Activation must use the key returned by the create call, so it has to run
                ' before the key is replaced on the next line.
                _MyLocalPollService.ActivatePollingSession(MyLocalCredential, _ActivePollingSession.SessionKey)
                ' From here on the session is addressed by the key "0", not the key returned
                ' at creation. _ActivePollingSessionKey, both resource path lookups and the
                ' PutPollingSession call below all use "0". SaveParticipantsInfo also defaults
                ' to "0", and DeleteAllParticipantsInfo clears "0", so all of them refer to
                ' the same record.
                _ActivePollingSession.SessionKey = "0"

                'Work ended here
                HideLongOperationPopup()

                'Record the active polling session key so that the polling session record can be 
                'retrieved from the poll data store later
                _ActivePollingSessionKey = _ActivePollingSession.SessionKey
                'Get the path to the translation data folder used for this polling session
                _MyPollingSessionResourcesPath = _MyLocalPollService.GetPollingSessionResourcesFolderAbsolutePath(MyLocalCredential, _ActivePollingSession.SessionKey, "\", Session.SessionState.NotSet)
                _ActiveTemplatesSessionResourcePath = _MyLocalPollService.GetTemplateSessionResourcesFolderAbsolutePath(MyLocalCredential, _ActivePollingTemplateSessionKey, "\", Session.SessionState.NotSet)
                'update the flag
                _IsPollingSessionCreated = True

                'Update the polling session with metadata info
                For Each alNextMetadataKeyValuePairViewModel As MetadataKeyValuePairViewModel In _RequiredMetadataKeyValuePairViewModels
                    Dim alMetadataKeyValuePair As New MetadataKeyValuePair
                    alMetadataKeyValuePair.MetadataKey = alNextMetadataKeyValuePairViewModel.MetadataKey
                    alMetadataKeyValuePair.MetadataValue = alNextMetadataKeyValuePairViewModel.MetadataValue
                    _ActivePollingSession.UpdateOrInsertMetadataKeyValuePair(alMetadataKeyValuePair)
                Next
                'Save the metadata with the polling session in the poll data store
                _MyLocalPollService.PutPollingSession(MyLocalCredential, _ActivePollingSession.SessionKey, _ActivePollingSession)

                ' Finishing runs only after the session is created, activated and saved. An
                ' exception earlier in this block skips it.
                FinishOfflinePollingInitialization()

            End If

        Catch ex As Exception
            HandleException(ex, "ContinueWithOfflinePollingInitialization()")
        End Try
    End Sub

    Private Function GetPollingAppName() As String
        'String to hold the poll service instance name
        Dim strPollServiceInstanceName As String = String.Empty

        ' Application types not listed here return an empty instance name.
        Select Case AppStateModel.PollingAppType
            Case PollingAppType.Anywhere
                strPollServiceInstanceName = "Anywhere Polling"
            Case PollingAppType.ElectionsTownvote
                strPollServiceInstanceName = "Voting & Elections"
            Case PollingAppType.GameTrivia, PollingAppType.GameCategories, PollingAppType.GameScholar
                strPollServiceInstanceName = "Team Games"
            Case PollingAppType.MobilePolling
                strPollServiceInstanceName = "CloudVOTE Desktop"
            Case PollingAppType.Timeline
                strPollServiceInstanceName = "Timeline"
        End Select

        Return strPollServiceInstanceName
    End Function
    ''' <summary>
    ''' Loads the required metadata key value pair view models based on info in the offline template
    ''' </summary>
    ''' <param name="targetTemplateSessionKey">Holds the current active template session key</param>
    ''' <remarks></remarks>
    Private Sub LoadRequiredMetadataKeyValuePairViewModelsFromOfflineTemplate(ByVal targetTemplateSessionKey As String)
        Try

            Dim localMetadataKeyValuePairsFileListPath As String = String.Empty

            ' The list is replaced before the template is read, so a failed read leaves an
            ' empty list rather than the previous one.
            _RequiredMetadataKeyValuePairViewModels = New BindingList(Of MetadataKeyValuePairViewModel)

            'Load the template session
            Dim alTemplateSession As Session = _MyLocalPollService.GetTemplateSession(MyLocalCredential, targetTemplateSessionKey)

            'Load the blank metadata keys/values
            For Each alMetadataKeyValuePair As MetadataKeyValuePair In alTemplateSession.MetadataKeyValuePairs
                'BUG 481: Only present metadata that is not set in the template
                If alMetadataKeyValuePair.MetadataValue = "" Then
                    Dim mdkvp As New MetadataKeyValuePairViewModel
                    mdkvp.MetadataKey = alMetadataKeyValuePair.MetadataKey
                    mdkvp.MetadataValue = alMetadataKeyValuePair.MetadataValue
                    _RequiredMetadataKeyValuePairViewModels.Add(mdkvp)
                End If
            Next

        Catch ex As Exception
            HandleException(ex, "LoadRequiredMetadataKeyValuePairViewModelsFromOfflineTemplate()")
        End Try
    End Sub
    ''' <summary>
    ''' Checks for any blank metadata info
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckForIncompleteMetadataOffline()
        Try

            Dim errorMessage = String.Empty

            ' An empty list skips the metadata popup entirely and completes the metadata step
            ' at once.
            If _RequiredMetadataKeyValuePairViewModels.Count > 0 Then
                MetadataListBox.ItemsSource = _RequiredMetadataKeyValuePairViewModels
                ShowLongOperationPopup("Metadata")
            Else
                MetadataDone()
            End If
        Catch ex As Exception
            HandleException(ex, "CheckForIncompleteMetadataOffline()")
        End Try
    End Sub
    ''' <summary>
    ''' Finishes initializing offine polling for one of the polling applications
    ''' Note: This function is used when polling is run in Team Game app, 
    ''' Voting & Elections app, or Anywhere Polling app
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FinishOfflinePollingInitialization()
        Try

            ' Pending timeline filters are dropped before the slide show starts.
            _TempTimelineFilters = Nothing
            SlideShowSetupView.Visibility = Visibility.Collapsed

            StartOfflinePollingSession()

        Catch ex As Exception
            HandleException(ex, "FinishOfflinePollingInitialization()")
        End Try
    End Sub
    Private Function GetSlideShowSetupChartTypeEnum(chartType As String) As SlideShowSetupControl.Enums.ChartTypeEnumeration
        Try
            ' Matching ignores case, so "Bar" and "bar" give the same result. Unknown names
            ' return NotSet, and a Nothing chartType raises an exception that is handled and
            ' also yields NotSet.
            Select Case chartType.ToLower
                Case "bar"
                    Return SlideShowSetupControl.Enums.ChartTypeEnumeration.Bar
                Case "column"
                    Return SlideShowSetupControl.Enums.ChartTypeEnumeration.Column
                Case "pie"
                    Return SlideShowSetupControl.Enums.ChartTypeEnumeration.Pie
                Case Else
                    Return SlideShowSetupControl.Enums.ChartTypeEnumeration.NotSet
            End Select
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodInfo.GetCurrentMethod().Name)
        End Try

        ' This line is reached only when the Select above threw an exception.
        Return SlideShowSetupControl.Enums.ChartTypeEnumeration.NotSet
    End Function

    Private Sub InitializeMobilePollingSlideShowSetup()
        Try

            'Set polling settings for Mobile polling
            _PresenterViewModelObj.ShowMobilePollingSettings = True
            _PresenterViewModelObj.ShowFullHeightTutorialSetting = False


            'Start setting up sidebar user control
            'First detach events before they attached to make sure that events are not being attached more than once

            'Set chart settings
            RemoveHandler MobilePollingSlideShowSetupControl.PollingResultsSettings.OnChartTypeSelected, AddressOf MobilePollingSetChartType
            AddHandler MobilePollingSlideShowSetupControl.PollingResultsSettings.OnChartTypeSelected, AddressOf MobilePollingSetChartType

            RemoveHandler MobilePollingSlideShowSetupControl.PollingResultsSettings.OnChartValueTypeSelected, AddressOf MobilePollingSetChartValueType
            AddHandler MobilePollingSlideShowSetupControl.PollingResultsSettings.OnChartValueTypeSelected, AddressOf MobilePollingSetChartValueType

            RemoveHandler MobilePollingSlideShowSetupControl.PollingResultsSettings.OnChartLabelTypeSelected, AddressOf MobilePollingSetChartLabelType
            AddHandler MobilePollingSlideShowSetupControl.PollingResultsSettings.OnChartLabelTypeSelected, AddressOf MobilePollingSetChartLabelType

            RemoveHandler MobilePollingSlideShowSetupControl.GeneralSettings.OnPleaseVoteNowPostionSelected, AddressOf MobilePleaseVoteNowPositionSelected_Handler
            AddHandler MobilePollingSlideShowSetupControl.GeneralSettings.OnPleaseVoteNowPostionSelected, AddressOf MobilePleaseVoteNowPositionSelected_Handler

            RemoveHandler MobilePollingSlideShowSetupControl.GeneralSettings.OnVotingOpenMessageChanged, AddressOf MobileVotingOpenMessageChanged
            AddHandler MobilePollingSlideShowSetupControl.GeneralSettings.OnVotingOpenMessageChanged, AddressOf MobileVotingOpenMessageChanged

            RemoveHandler MobilePollingSlideShowSetupControl.GeneralSettings.OnBackgroundStyleSelected, AddressOf SetBackgroundStyleMobilePolling
            AddHandler MobilePollingSlideShowSetupControl.GeneralSettings.OnBackgroundStyleSelected, AddressOf SetBackgroundStyleMobilePolling

            RemoveHandler MobilePollingSlideShowSetupControl.GeneralSettings.OnForegroundColorSelected, AddressOf MobileForegroundColorSelected_Handler
            AddHandler MobilePollingSlideShowSetupControl.GeneralSettings.OnForegroundColorSelected, AddressOf MobileForegroundColorSelected_Handler

            RemoveHandler MobilePollingSlideShowSetupControl.FiltersSettingsObj.SetFilters, AddressOf SlideShowSetupSetFilters_Handler
            AddHandler MobilePollingSlideShowSetupControl.FiltersSettingsObj.SetFilters, AddressOf SlideShowSetupSetFilters_Handler

            'initially set charts to match the default template or slide specific summary chart spec
            '*** initial settings must be set here
            MobilePollingSlideShowSetupControl.PollingResultsSettings.SetChartType(GetSlideShowSetupChartTypeEnum(_ActiveTemplateSession.TemplateSettings.DefaultChartType))
            MobilePollingSlideShowSetupControl.PollingResultsSettings.SetChartValueType(_ActiveTemplateSession.TemplateSettings.ChartValueType)
            MobilePollingSlideShowSetupControl.PollingResultsSettings.SetChartLabelType(_ActiveTemplateSession.TemplateSettings.ChartLabelType)
            MobilePollingSlideShowSetupControl.GeneralSettings.SetBackgroundStyle(_ActiveTemplateSession.TemplateSettings.BackgroundStyle)

            RemoveHandler MobilePollingSlideShowSetupControl.PollingInfoSettings.OnControlBarVisibilityChanged, AddressOf onControlBarVisibilityChangedHandler
            AddHandler MobilePollingSlideShowSetupControl.PollingInfoSettings.OnControlBarVisibilityChanged, AddressOf onControlBarVisibilityChangedHandler

            ' In mobile polling the control bar starts hidden but can be toggled. Anywhere
            ' polling below starts it shown but disabled.
            MobilePollingSlideShowSetupControl.ControlBarState = False
            MobilePollingSlideShowSetupControl.EnableControlBar = True
            'initially set the please vote now position
            SetPleaseVotePosition()
            SetSlideShowSetupForegroundColor()
            SetVotingOpenMessage()


            ' The filters button appears only for timeline template sessions.
            MobilePollingSlideShowSetupControl.FiltersSettingsObj.ShowFiltersButton = _ActiveTemplateSession.IsTimelineSession

        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try

    End Sub
    Private Sub MobilePollingSlideShowSetupControlLoaded(sender As Object, e As RoutedEventArgs)
        RemoveHandler MobilePollingSlideShowSetupControl.Loaded, AddressOf MobilePollingSlideShowSetupControlLoaded
        InitializeMobilePollingSlideShowSetup()
    End Sub
    Private Sub MobileVotingOpenMessageChanged(customPrompt As String)
        Try
            ' The guard allows the message to change before a template is loaded, without
            ' raising an exception. Such changes are dropped.
            If _ActiveTemplateSession IsNot Nothing AndAlso _ActiveTemplateSession.TemplateSettings IsNot Nothing Then
                ' Mobile polling keeps the prompt on the active template's settings. Anywhere
                ' polling stores it in the lockbox instead.
                _ActiveTemplateSession.TemplateSettings.PleaseVoteNowMessage = customPrompt
            End If
        Catch ex As Exception
            HandleException(ex, "MobileVotingOpenMessageChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Initializes the anywhere polling slide show setup control
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeAnywherePollingSlideShowSetupControl()
        Try

            'Set polling settings for Anywhere polling
            _PresenterViewModelObj.ShowAnywherePollingSettings = True
            AnywherePollingSlideShowSetupControl.ControlBarState = True
            AnywherePollingSlideShowSetupControl.EnableControlBar = False

            'initialize anywhere sidebars by attaching anywhere event handlers
            RemoveHandler AnywherePollingSlideShowSetupControl.GeneralSettings.OnForegroundColorSelected, AddressOf AnywhereForegroundColorSelected_Handler
            AddHandler AnywherePollingSlideShowSetupControl.GeneralSettings.OnForegroundColorSelected, AddressOf AnywhereForegroundColorSelected_Handler

            RemoveHandler AnywherePollingSlideShowSetupControl.GeneralSettings.OnBackgroundStyleSelected, AddressOf SetBackgroundStyle
            AddHandler AnywherePollingSlideShowSetupControl.GeneralSettings.OnBackgroundStyleSelected, AddressOf SetBackgroundStyle

            RemoveHandler AnywherePollingSlideShowSetupControl.PollingResultsSettings.OnChartTypeSelected, AddressOf SetChartType
            AddHandler AnywherePollingSlideShowSetupControl.PollingResultsSettings.OnChartTypeSelected, AddressOf SetChartType

            RemoveHandler AnywherePollingSlideShowSetupControl.PollingResultsSettings.OnChartValueTypeSelected, AddressOf SetChartValueType
            AddHandler AnywherePollingSlideShowSetupControl.PollingResultsSettings.OnChartValueTypeSelected, AddressOf SetChartValueType

            RemoveHandler AnywherePollingSlideShowSetupControl.PollingResultsSettings.OnChartLabelTypeSelected, AddressOf SetChartLabelType
            AddHandler AnywherePollingSlideShowSetupControl.PollingResultsSettings.OnChartLabelTypeSelected, AddressOf SetChartLabelType

            'Handle when a a number of answer is selected
            RemoveHandler AnywherePollingSlideShowSetupControl.PollingInfoSettings.OnNumberOfAnswersSelected, AddressOf SetNumberOfAnswers
            AddHandler AnywherePollingSlideShowSetupControl.PollingInfoSettings.OnNumberOfAnswersSelected, AddressOf SetNumberOfAnswers

            _disableNumberButtons()

            RemoveHandler AnywherePollingSlideShowSetupControl.PollingInfoSettings.OnFlyAnswerSelecte, AddressOf onFlyAnswerSelectHandler
            AddHandler AnywherePollingSlideShowSetupControl.PollingInfoSettings.OnFlyAnswerSelecte, AddressOf onFlyAnswerSelectHandler
            RemoveHandler AnywherePollingSlideShowSetupControl.PollingInfoSettings.OnControlBarVisibilityChanged, AddressOf onControlBarVisibilityChangedHandler
            AddHandler AnywherePollingSlideShowSetupControl.PollingInfoSettings.OnControlBarVisibilityChanged, AddressOf onControlBarVisibilityChangedHandler


            RemoveHandler AnywherePollingSlideShowSetupControl.GeneralSettings.OnPleaseVoteNowPostionSelected, AddressOf AnywherePleaseVoteNowPositionSelected_Handler
            AddHandler AnywherePollingSlideShowSetupControl.GeneralSettings.OnPleaseVoteNowPostionSelected, AddressOf AnywherePleaseVoteNowPositionSelected_Handler

            RemoveHandler AnywherePollingSlideShowSetupControl.GeneralSettings.OnVotingOpenMessageChanged, AddressOf AnywhereVotingOpenMessageChanged
            AddHandler AnywherePollingSlideShowSetupControl.GeneralSettings.OnVotingOpenMessageChanged, AddressOf AnywhereVotingOpenMessageChanged

            SetSlideShowSetupForegroundColor()

            SetPleaseVotePosition()

            SetVotingOpenMessage()

        Catch ex As Exception
            HandleException(ex, "InitializeSlideShowSetupControl()")
        End Try
    End Sub

    Private Sub AnywhereVotingOpenMessageChanged(customMessage As String)
        Try
            ' Anywhere polling persists the prompt under the lockbox key
            ' "PleaseVoteNowMessage" instead of the template settings.
            MyLockboxManager.PutString("PleaseVoteNowMessage", customMessage)
        Catch ex As Exception
            HandleException(ex, "AnywhereVotingOpenMessageChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Starts an offline polling session for Team Games
    ''' Accessed when an activate polling session is selected
    ''' in the polls datagrid in the setup wizard
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub StartOfflinePollingSession()
        Try
            'Disable the JoinKeyInfo View once the polling session is active
            DisableJoinKeyInfoView()

            'Reset flag
            _ProcessLaterPressed = False

            ' A blank slide is added only for offline sessions with no slide deck. Online and
            ' no-slideshow sessions get no slide here.
            If (_SlideDeckSourceType = SlideDeckSourceTypeEnumeration.NoSlideDeck) Then
                Select Case _SlideShowType
                    Case SlideShowTypeEnumeration.Online
                        'do nothing, since no template slides are expected to be defined when connected to the web app
                    Case SlideShowTypeEnumeration.Offline
                        'if there are no polls or the active poll ordinal is the same as the last poll ordinal, add a new initialized slide
                        'for the user to work with
                        Dim addNewSlide As Boolean = False
                        If _ActivePollingSession.Polls.Count = 0 Then
                            addNewSlide = True
                        Else

                            ' A new slide is needed when the presenter is on or past the last
                            ' poll. For example, with a last poll ordinal of 3 and an active
                            ' ordinal of 3, a new slide is added.
                            If _ActivePollingSession.Polls.Last.SlideOrdinal <= _ActivePollingSession.ActivePollSlideOrdinal Then
                                'a new initialized slide is needed
                                addNewSlide = True
                            End If
                        End If

                        'No polling templates are in place yet, set one for the current poll
                        If addNewSlide Then
                            Dim temporaryTemplateAndPollSlide As New Slide
                            ' The new ordinal follows the existing slide count. With 3 slides
                            ' the new one is 4, and its question reads "Slide 4".
                            temporaryTemplateAndPollSlide.SlideOrdinal = _ActivePollingSession.Slides.Count + 1
                            temporaryTemplateAndPollSlide.Question = New PollModels.Question
                            temporaryTemplateAndPollSlide.Question.QuestionText = "Slide " & temporaryTemplateAndPollSlide.SlideOrdinal
                            temporaryTemplateAndPollSlide.SlideType = Slide.SlideTypeEnumeration.PollName
                            Dim alNextAnswer As PollModels.Answer
                            Dim numAnswers = GetNumberOfAnswersFromLockbox()
                            ' A lockbox value of zero or less falls back to 10 answers. The
                            ' field keeps whichever count was used, and answers are numbered
                            ' from 1, as in "Answer 1" to "Answer 10".
                            _NumberOfAnswers = If(numAnswers > 0, numAnswers, 10)
                            For i = 1 To _NumberOfAnswers
                                alNextAnswer = New PollModels.Answer
                                alNextAnswer.AnswerOrdinal = i
                                alNextAnswer.AnswerText = "Answer " & i
                                temporaryTemplateAndPollSlide.Question.Answers.Add(alNextAnswer)
                            Next
                            _ActivePollingSession.Slides.Add(temporaryTemplateAndPollSlide)
                            CommonComponents.ActivePollingSlide = _ActivePollingSession.Slides.Last
                            CommonComponents.ActiveTemplateSlide = CommonComponents.ActivePollingSlide
                            ' The session is saved with the added slide before slide 1 is
                            ' shown below, so the data store already holds it when showing
                            ' starts.
                            _MyLocalPollService.PutPollingSession(MyLocalCredential, _ActivePollingSession.SessionKey, _ActivePollingSession)
                        End If
                    Case SlideShowTypeEnumeration.Undefined

                End Select
            End If

            'Show activated polling session slide #1
            _MyLocalPollService.ShowSlide(MyLocalCredential, _ActivePollingSession.SessionKey, 1, Session.SlideShowStateEnumeration.NotSet)

            SetKeyboardState(Session.SlideShowStateEnumeration.NotSet)

            'Show SlideShow view
            ShowSlideShowView()
            InitializeOfflinePollingTimer()

            ' Mobile sidebar setup runs only when there is a slide deck. If the control has
            ' not finished loading, setup waits for its Loaded event.
            If _SlideDeckSourceType <> SlideDeckSourceTypeEnumeration.NoSlideDeck Then
                If MobilePollingSlideShowSetupControl.IsLoaded Then
                    InitializeMobilePollingSlideShowSetup()
                Else
                    RemoveHandler MobilePollingSlideShowSetupControl.Loaded, AddressOf MobilePollingSlideShowSetupControlLoaded
                    AddHandler MobilePollingSlideShowSetupControl.Loaded, AddressOf MobilePollingSlideShowSetupControlLoaded
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "StartOfflinePollingSession")
        End Try
    End Sub
#End Region

End Class
End Namespace
