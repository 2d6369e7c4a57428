' Handles the presenter window's startup argument string, its close requests, its window state and
' look, and the Back command during a running slide show. InterpretCommandLineParameters turns a
' semicolon-separated list of name=value pairs into AppStateModel settings and into the fields
' _PendingView, _SlideDeckSourceType and the slide deck source fields. Presenter_Closing cancels
' any close while AppStateModel.CloseAppFlag is False and shows the settings or close popup
' instead, as ToggleExitAppView does. Once the flag is set, it resets polling state and hands
' control back to _RefMainWindow. SlideShowBackButtonHandler decides whether Back pauses or stops
' media on the current slide or moves to the previous slide.
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports TColor = System.Windows.Media.Color
Imports System.Windows.Threading
Imports System.Windows.Markup
Imports EZVOTEConnect.CommonComponents
Imports ClassConverter
Imports ElectionAppControlLibrary
Imports LoggingLibrary
Imports Dorravo.SlideDeckService.OfficeOXMLLibrary
Imports Dorravo.SlideDeckService.PPTXLibrary
Imports EZVOTEConnect.DorravoCloudVoteEnums
Imports DorravoCloudVoteUtilities
Imports Dorravo.SlideDeckService.CSVLibrary
Imports Dorravo.Charting
Imports SlideShowSetupControl
Imports Microsoft.AspNetCore.SignalR.Client

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Window
    Implements IDisposable, IComponentConnector

#Region "Class Member Variables"

    ''' <summary>
    ''' Main window that is made visible again and told which view to show once this window really
    ''' closes.
    ''' </summary>
    Private _RefMainWindow As MainWindow
    ''' <summary>
    ''' Balloon control that is closed at the start of every close attempt, including the ones that
    ''' get cancelled.
    ''' </summary>
    Private _Balloon As New WarningBallon.WarningBalloonControl

    Private _IsPlSelected As Boolean
    ''' <summary>
    ''' Decides in ResetAppPollingState whether the playlist unsaved flag is checked.
    ''' </summary>
    Private _SlideShowExecutionType As SlideShowExecutionType 'Specifies the slideshow execution type
    ''' <summary>
    ''' When True, a real close returns the main window to its reports tab instead of the dashboard.
    ''' </summary>
    Private _BackToReportsView As Boolean




    ''' <summary>
    ''' Name of the view to open, filled in from the startup arguments; when several arguments set
    ''' it, the last one in the string wins.
    ''' </summary>
    Private _PendingView As String

    ''' <summary>
    ''' Represents the type of this instance of slide show
    ''' </summary>
    ''' <remarks></remarks>


    Private _SlideDeckSourceType As SlideDeckSourceTypeEnumeration

    ''' <summary>
    ''' Only set when a SlideDeckSource argument arrives while the source type is Import.
    ''' </summary>
    Private _SlideDeckSource_ImportPptxFullPathName As String
    ''' <summary>
    ''' Only set when a SlideDeckSource argument arrives while the source type is Template.
    ''' </summary>
    Private _SlideDeckSource_TemplateSessionKey As String

    ''' <summary>
    ''' Converted with CInt before use, so fractions are rounded to whole seconds; for example 2.6
    ''' becomes a 3 second interval.
    ''' </summary>
    Private _OfflinePollingTimerIntervalInSeconds As Double
    Private _StartupParameters As String
    ''' <summary>
    ''' A one-shot flag: ResetAppPollingState reads it for a playlist run and then clears it.
    ''' </summary>
    Private _PlaylistUnsavedSessionFlag As Boolean
    ''' <summary>
    ''' To get filter slide question ordinal.
    ''' </summary>
    ''' <remarks></remarks>
    Private _ActiveFilterSlidePollOrdinal As Integer

    ''' <summary>
    ''' Cancelled when Back is pressed on an Audio slide past the first slide.
    ''' </summary>
    Private audioPlayTokenSource As System.Threading.CancellationTokenSource

    ''' <summary>
    ''' Set by the Back handler in offline slide shows so that chart data is updated when an earlier
    ''' slide is shown again.
    ''' </summary>
    Private _UpdateChartData As Boolean 'MER-3070


#End Region

#Region "Controls"


#End Region


#Region "Class Properties"
    ''' <summary>
    ''' Implements PollingSessionElapsedTimer
    ''' </summary>
    ''' <remarks></remarks>

#End Region

#Region "Class Constants"
#End Region

#Region "Class Methods"


    ''' <summary>
    ''' Returns True once a non-empty argument string has been processed. It returns False, the
    ''' Function default, when the string is empty or an exception is handled. For example,
    ''' "PollingAppType=Election;SlideDeckSourceType=Template;SlideDeckSource=abc" sets
    ''' ElectionsTownvote, then Template, then stores "abc" as the template session key.
    ''' </summary>
    Private Function InterpretCommandLineParameters() As Boolean

        Try
            Dim ArgumentName As String = String.Empty
            Dim ArgumentValue As String = String.Empty
            If Not String.IsNullOrEmpty(_StartupParameters) Then
                ' Any non-empty argument string defaults to MobilePolling before the pairs are
                ' read, so a string with no PollingAppType pair still leaves mobile polling
                ' selected.
                AppStateModel.PollingAppType = PollingAppType.MobilePolling
                Dim Delimiter As String() = {";"}
                Dim EncodedArguments As String() = _StartupParameters.Split(Delimiter, StringSplitOptions.None)
                ' A string made only of separators, such as ";;", splits into empty entries only.
                ' It is cleared so it is not interpreted again.
                If IsArgumentsEmpty(EncodedArguments) Then
                    _StartupParameters = String.Empty
                    Return False
                End If
                For Each EncodedArgument In EncodedArguments
                    Delimiter = {"="}
                    ' Only the first two pieces are used, so a value that itself contains "=" is
                    ' cut off at that sign, and a name with no "=" gets an empty value.
                    Dim ArgumentEmbeddedArgumentValue As String() = EncodedArgument.Split(Delimiter, StringSplitOptions.None)
                    ArgumentName = ""
                    If ArgumentEmbeddedArgumentValue.Count > 0 Then ArgumentName = ArgumentEmbeddedArgumentValue(0)
                    ArgumentValue = ""
                    If ArgumentEmbeddedArgumentValue.Count > 1 Then ArgumentValue = ArgumentEmbeddedArgumentValue(1)
                    ' Names and values are compared in upper case, so "slideshowtype=offline"
                    ' matches as well. Unknown names and empty entries fall through without
                    ' effect.
                    Select Case ArgumentName.ToUpper
                        Case "POLLINGAPPTYPE"
                            Select Case ArgumentValue.ToUpper
                                Case "SLIDESHOW"
                                    AppStateModel.PollingAppType = PollingAppType.MobilePolling
                                    ' If the subscription lists hybrid polling as disabled, online
                                    ' and webpad choices are shut off before any later
                                    ' SlideShowType argument is applied.
                                    If (SubscriptionAppSettings.Any(Function(x) x.App = AppSetting.HybridPolling AndAlso x.IsEnable = False)) Then
                                        DisableHybridPolling()
                                    End If
                                    _PendingView = "AudienceDeviceTypeView"
                                    _disableNumberButtons()
                                Case "GLASS"
                                    AppStateModel.PollingAppType = PollingAppType.Anywhere
                                Case "ELECTION"
                                    AppStateModel.PollingAppType = PollingAppType.ElectionsTownvote
                                Case "GAMETRIVIA"
                                    AppStateModel.PollingAppType = PollingAppType.GameTrivia
                                Case "GAMECATEGORIES"
                                    AppStateModel.PollingAppType = PollingAppType.GameCategories
                                Case "GAMESCHOLAR"
                                    AppStateModel.PollingAppType = PollingAppType.GameScholar

                                Case "TIMELINE"
                                    AppStateModel.PollingAppType = PollingAppType.Timeline

                                Case Else
                                    ' An unrecognised app type is not ignored; it overwrites the
                                    ' MobilePolling default with Undefined.
                                    AppStateModel.PollingAppType = PollingAppType.Undefined

                            End Select
                        Case "SLIDESHOWTYPE"
                            Select Case ArgumentValue.ToUpper
                                ' Any value other than OFFLINE or ONLINE leaves the current slide
                                ' show type unchanged.
                                Case "OFFLINE"
                                    SetToOffline()
                                Case "ONLINE"
                                    SetToOnline()
                            End Select

                        Case "AUDIENCEDEVICETYPE" 'We are trying to get slide show type eg : poll=offline&AudienceDeviceType=KeypadsOnly 
                            ' Any AudienceDeviceType pair sets the bypass, even one whose value
                            ' matches none of the cases below.
                            _ByPassStartPollingPrompt = True
                            Select Case ArgumentValue.ToUpper
                                Case "KEYPADSONLY"
                                    SetToKeypadsOnly()
                                Case "WEBPADSONLY"
                                    SetToWebpadsOnly()
                                Case "BOTHKEYPADSANDWEBPADS"
                                    _ByPassAutoDetectionPrompt = True
                                    SetToBothKeypadsAndWebpads()
                            End Select
                        Case "SLIDEDECKSOURCETYPE"
                            Select Case ArgumentValue.ToUpper
                                Case "TEMPLATE"
                                    _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.Template
                                Case "IMPORT"
                                    _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.Import
                                Case "JOIN"
                                    _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.Join
                                Case "NOSLIDEDECK"
                                    _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.NoSlideDeck

                                Case Else
                                    _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.Undefined

                            End Select
                        ' The value is stored according to the source type already read, so
                        ' SlideDeckSourceType must come before SlideDeckSource in the string.
                        ' Otherwise the value is dropped, or filed under an earlier type. Join and
                        ' NoSlideDeck keep no source value.
                        Case "SLIDEDECKSOURCE"
                            Select Case _SlideDeckSourceType
                                Case SlideDeckSourceTypeEnumeration.Template
                                    _SlideDeckSource_TemplateSessionKey = ArgumentValue
                                Case SlideDeckSourceTypeEnumeration.Import
                                    _SlideDeckSource_ImportPptxFullPathName = ArgumentValue

                            End Select
                        ' Only the exact value TRUE (in any case) selects the participant list
                        ' view; any other value leaves _PendingView as it was.
                        Case "ASSIGNKEYPADS"
                            Dim assignkeypadValue As String
                            assignkeypadValue = ArgumentValue.ToUpper
                            If assignkeypadValue = "TRUE" Then
                                _PendingView = "ParticipantListView"
                            End If


                        Case "SETUPSLIDESHOWVIEW"
                            Dim setupSlideshowValue As String
                            setupSlideshowValue = ArgumentValue.ToUpper
                            If setupSlideshowValue = "TRUE" Then
                                _PendingView = "SlideShowSetupView"
                            End If
                    End Select
                Next
                Return True
            End If
        Catch ex As Exception
            HandleException(ex, "InterpretCommandLineParameters")
        End Try

    End Function
    ''' <summary>
    ''' disable hybrid scenarios if not subscribed
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DisableHybridPolling()
        appSettingsMod.OnlineModeFlag = False
        appSettingsMod.AudienceDeviceType = AudienceDeviceTypeEnumeration.KeypadsOnly
        SlideShowOnlineButton.IsEnabled = False
        SlideShowOnlineButton.ToolTip =
                    "This feature is currently disabled in your subscription. Please contact " & vbCrLf &
                    "support@vendor.example to learn more about and/or enable it."
        AudienceDeviceTypeButton_WebpadsOnly.ToolTip =
                   "This feature is currently disabled in your subscription. Please contact " & vbCrLf &
                   "support@vendor.example to learn more about and/or enable it."
        AudienceDeviceTypeButton_BothKeypadsAndWebpads.ToolTip =
                  "This feature is currently disabled in your subscription. Please contact " & vbCrLf &
                  "support@vendor.example to learn more about and/or enable it."
    End Sub

    ''' <summary>
    ''' Shows the parsed slide show type, audience device type, source type and template key in a
    ''' message box. The enum values are joined to the text with the &amp; operator.
    ''' </summary>
    Private Sub DisplayCommandLineParameters()

        Dim ArgumentSummary As String = String.Empty

        Try
            ArgumentSummary = ArgumentSummary & vbCrLf & "SlideShowType=" & _SlideShowType
            ArgumentSummary = ArgumentSummary & vbCrLf & "AudienceDeviceType=" & _AudienceDeviceType
            ArgumentSummary = ArgumentSummary & vbCrLf & "SlideDeckSourceType=" & _SlideDeckSourceType
            ArgumentSummary = ArgumentSummary & vbCrLf & "SlideDeckSource_TemplateSessionKey=" & _SlideDeckSource_TemplateSessionKey

            MsgBox(ArgumentSummary)
        Catch ex As Exception
            HandleException(ex, "DisplayCommandLineParameters")
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when every entry is Nothing or empty, and also for an array with no entries;
    ''' the first non-empty entry stops the scan.
    ''' </summary>
    Private Function IsArgumentsEmpty(ByRef arguments As String()) As Boolean
        Dim result As Boolean = True
        Try
            For Each arg In arguments
                If Not String.IsNullOrEmpty(arg) Then
                    result = False
                    Exit For
                End If
            Next
        Catch ex As Exception
            HandleException(ex, "IsArgumentsEmpty")
        End Try
        Return result
    End Function

    Private Sub EndSession()


    End Sub
    ''' <summary>
    ''' Show popup which can be closed before exit
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CloseApp()

        Try
            ShowLongOperationPopup("CloseAppPopup")
        Catch ex As Exception
            HandleException(ex, "CloseApp()")
        End Try
    End Sub

    ''' <summary>
    ''' True when either the anywhere or the mobile polling settings are shown. Returns False after
    ''' a handled exception, for example when the view model is Nothing.
    ''' </summary>
    Private Function IsSettingsViewEnabled() As Boolean
        Try
            Return _PresenterViewModelObj.ShowAnywherePollingSettings OrElse
                _PresenterViewModelObj.ShowMobilePollingSettings
        Catch ex As Exception
            HandleException(ex, "IsSettingsViewEnabled")
        End Try

        Return False
    End Function

    ''' <summary>
    ''' A close only goes through once AppStateModel.CloseAppFlag is True. Until then the close is
    ''' cancelled and routed to the settings popup, the election exit flow or the close popup.
    ''' Unlike the other handlers here, a failure is rethrown wrapped in a new exception.
    ''' </summary>
    Private Sub Presenter_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            _Balloon.Close()

            If AppStateModel.CloseAppFlag = False Then
                'Dev Note: Prevents window from closing
                e.Cancel = True
                ' The settings popup takes priority over both the election handling and the plain
                ' close popup.
                If IsSettingsViewEnabled() Then
                    ShowLongOperationPopup("SettingsPopup")
                    Return
                ElseIf AppStateModel.PollingAppType.Equals(PollingAppType.ElectionsTownvote) Then
                    ' In an election with no polling type active, the close starts the election
                    ' exit flow. With polling stopped, it closes the election user control. While
                    ' the voting grid is still polling, the close is refused with a toast message.
                    If MyElectionMainAppUserControl.IsCurrentPollingTypeNone Then
                        MyElectionMainAppUserControl.HideLeftMenu()
                        ElectionExitAppInitiatedEvent_Handler()
                    ElseIf VotingGrid.VotingGridElectionAppUserControl.IsPolling = False Then
                        MyElectionMainAppUserControl.ClearCurrentObject()
                        MyElectionAppUserControl.OnWindowsCloseButton_Click()
                    Else
                        MyElectionMainAppUserControl.ShowLeftSideMenu()
                        ShowToastMessage("Please close polling to complete this action.", "Error", 3500)

                    End If
                    Return
                Else
                    ShowLongOperationPopup("CloseAppPopup")
                    Return
                End If
            Else

                ' A real close in an election first force-closes the voting grid and marks the
                ' operator panel offline, so neither outlives this window.
                If AppStateModel.PollingAppType.Equals(PollingAppType.ElectionsTownvote) Then
                    If (VotingGrid IsNot Nothing) Then
                        VotingGrid.ForceClose = True
                        VotingGrid.Close()
                    End If
                    If (OperatorPanel IsNot Nothing) Then
                        OperatorPanel.OnlineSession = False
                    End If
                End If
                _IsPlSelected = False
                ResetAppPollingState()
                ' The flag is cleared again so that the next session's close attempts are
                ' intercepted once more.
                AppStateModel.CloseAppFlag = False
                ' The value 0 is Visibility.Visible, so the main window reappears before it
                ' reloads its session lists.
                _RefMainWindow.Visibility = 0
                _RefMainWindow.DisplayPollSessionsAsync()
                If (_BackToReportsView) Then
                    _RefMainWindow.OnReportsTabSelected()
                Else
                    _RefMainWindow.DisplayTemplateSessionsAsync()
                    _RefMainWindow.ShowView("DashboardView")
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Presenter_Closing", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets polling to Idle and picks the data saving state. For example, a playlist run with the
    ''' unsaved flag set ends as Unsaved and clears the flag; every other case ends as Saved.
    ''' </summary>
    Private Sub ResetAppPollingState()
        AppStateModel.PollingSessionState = EZVOTEConnect.DorravoCloudVoteEnums.PollingSessionState.Idle
        If _SlideShowExecutionType = SlideShowExecutionType.Playlist Then
            If _PlaylistUnsavedSessionFlag Then
                'When polling a playlist session without slides(i.e. pipe, activity), the session will have this flag = False to avoid setting the data saving state to Saved(2)
                AppStateModel.DataSavingState = DataSavingState.Unsaved
                _PlaylistUnsavedSessionFlag = False
            Else
                AppStateModel.DataSavingState = DataSavingState.Saved
            End If
        Else
            AppStateModel.DataSavingState = DataSavingState.Saved
        End If
    End Sub

#Region "Window Change State"


    ''' <summary>
    ''' Uses WindowStyle.None as the sign of fullscreen mode to choose which of the two setters to
    ''' call.
    ''' </summary>
    Private Sub ToggleWindowState()
        'Dev Note: To provide some measure for toggling from fullscreen to maximized for testing purposes
        Try

            If Presenter.WindowStyle = WindowStyle.None Then
                SetWindowStateToMaximized()
            Else
                SetWindowStateToFullScreen()
            End If

        Catch ex As Exception
            HandleException(ex, "ToggleWindowState()")
        End Try
    End Sub

    Private Sub SetWindowStateToFullScreen()
        Try
            'Dev Note: Fullscreen is accomplished ONLY after the window is set to Maximized (why? idk, it's the rules of WPF)
            'See: http://support.microsoft.com/kb/318250
            'So basically, no matter what, we're always going to set it to Maximized and only give us the illusion of Fullscreen

            'Dev Note: Just sets the actual window state to fullscreen, without changing anything else (in particular any WindowID considerations)

            Presenter.WindowState = WindowState.Maximized
        Catch ex As Exception
            HandleException(ex, "SetWindowStateToFullScreen()")
        End Try
    End Sub

    Private Sub SetWindowStateToMaximized()
        Try
            Presenter.WindowState = WindowState.Maximized
        Catch ex As Exception
            HandleException(ex, "SetWindowStateToMaximized()")
        End Try
    End Sub

    Private Sub SetWindowStateToMinimized()
        Try
            Presenter.WindowState = WindowState.Minimized
        Catch ex As Exception
            HandleException(ex, "SetWindowStateToMinimized()")
        End Try
    End Sub


#End Region

#Region "Window UI Look"

    ''' <summary>
    ''' Gives the window an opaque black background for slide deck display and hides the
    ''' no-slide-deck settings button.
    ''' </summary>
    Private Sub InitializeAppLookForSlideDeck()
        Try


            Presenter.AllowsTransparency = False
            Presenter.Background = Brushes.Black

            Presenter.Topmost = False
            NoSlideDeckSettingsButton.Visibility = Visibility.Hidden

        Catch ex As Exception
            HandleException(ex, "InitializeAppLookForSlideDeck()")
        End Try
    End Sub

    ''' <summary>
    ''' Sets up a transparent window for anywhere polling and shows the no-slide-deck settings
    ''' button.
    ''' </summary>
    Private Sub InitializeAppLookForGlass()
        Try

            ' WPF only accepts AllowsTransparency = True when WindowStyle is None, so the style
            ' must be set first.
            Presenter.WindowStyle = WindowStyle.None
            Presenter.AllowsTransparency = True

            Presenter.Background = Brushes.Transparent

            Presenter.Topmost = False

            NoSlideDeckSettingsButton.Visibility = Visibility.Visible

            'Dev Note: This conditional block handles the possibility that the setup control is not loaded yet
            '(so initialization happens again when the control's Loaded event fires)
            If AnywherePollingSlideShowSetupControl.IsLoaded Then
                InitializeAnywherePollingSlideShowSetupControl()
            Else
                RemoveHandler AnywherePollingSlideShowSetupControl.Loaded, Sub()
                                                                               InitializeAnywherePollingSlideShowSetupControl()
                                                                           End Sub
                AddHandler AnywherePollingSlideShowSetupControl.Loaded, Sub()
                                                                            InitializeAnywherePollingSlideShowSetupControl()
                                                                        End Sub
            End If

        Catch ex As Exception
            HandleException(ex, "InitializeAppLookForGlass()")
        End Try
    End Sub
    ''' <summary>
    ''' Creates a new DispatcherTimer on each call and starts it at once, with the interval set in
    ''' whole seconds as described at the field. An interval that CInt cannot convert is handled by
    ''' the Catch and the timer is not started.
    ''' </summary>
    Private Sub InitializeOfflinePollingTimer()
        Try
            OfflinePollingTimer = New DispatcherTimer()
            OfflinePollingTimer.Interval = New TimeSpan(0, 0, CInt(_OfflinePollingTimerIntervalInSeconds))
            OfflinePollingTimer.Start()
        Catch ex As Exception
            HandleException(ex, "InitializeOfflinePollingTimer")
        End Try
    End Sub

#End Region

#Region "Input Processing"
    ''' <summary>
    ''' Either Shift key counts; both keys are always tested because Or does not short-circuit.
    ''' </summary>
    Private Function IsShiftKeyPressed() As Boolean
        If Keyboard.IsKeyDown(Key.LeftShift) Or Keyboard.IsKeyDown(Key.RightShift) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Works as a toggle. If the long-operation popup, the settings view or the tutorial popup is
    ''' showing, it is hidden. Otherwise the settings popup or the close popup opens, chosen the
    ''' same way as in Presenter_Closing.
    ''' </summary>
    Private Sub ToggleExitAppView()
        Try

            If LongOperationPopup.Visibility = Visibility.Visible OrElse
               _PresenterViewModelObj.ShowSettingsView OrElse
               _PresenterViewModelObj.ShowTutorialPopup Then
                HidePopup()
            ElseIf IsSettingsViewEnabled() Then
                ShowLongOperationPopup("SettingsPopup")
            Else
                ShowLongOperationPopup("CloseAppPopup")
            End If


        Catch ex As Exception
            HandleException(ex, "ToggleExitAppView()")
        End Try
    End Sub

#End Region 'Complete Where Required

#Region "SlideShowControl"


    ''' <summary>
    ''' Setup the TimelineGraphics overlay for this slide.
    ''' </summary>
    Private Sub SetupTimelineOverlay()

        ' _ActiveFilterSlidePollOrdinal is 1-based, and values below 1 mean no filter poll. In
        ' that case no series are added, but the overlay is still sized, shown and started.
        Try
            If (_ActiveFilterSlidePollOrdinal >= 1) Then
                ' The poll ordinal and the poll's SlideOrdinal are both 1-based. For example,
                ' ordinal 2 reads Polls(1), and if that poll's SlideOrdinal is 5 the slide used is
                ' Slides(4).
                Dim _activeSlide As PollModels.Slide = _ActivePollingSession.Slides(_ActivePollingSession.Polls(_ActiveFilterSlidePollOrdinal - 1).SlideOrdinal - 1)

                Dim colorPropertyName As String = String.Empty
                Dim seriesOrdinal As Integer = 1
                Dim colorConvertor As BrushConverter = New BrushConverter
                Dim myAnswerlist As List(Of PollModels.Answer) = _activeSlide.Question.Answers.ToList
                ' Answers are sorted by AnswerOrdinal so that series colours follow answer order
                ' and not the order in the collection.
                myAnswerlist.Sort(Function(c1, c2) c1.AnswerOrdinal.CompareTo(c2.AnswerOrdinal))
                For Each _answer As PollModels.Answer In myAnswerlist

                    ' The first answer uses the template's ChartOption1Color, the second
                    ' ChartOption2Color, and so on. BrushConverter turns each setting string into
                    ' the series brush.
                    colorPropertyName = "ChartOption" & seriesOrdinal & "Color"

                    SlideShowViewerControlObj.TimelineOverlay.AddSeries(_answer.AnswerText, colorConvertor.ConvertFromString(CommonComponents.GetPropertyValue(_ActiveTemplateSession.TemplateSettings, colorPropertyName)))
                    seriesOrdinal += 1
                Next

            End If

            SlideShowViewerControlObj.TimelineOverlay.SetMaxXAxisValue()
            SlideShowViewerControlObj.TimelineOverlay.Show()
            SlideShowViewerControlObj.TimelineOverlay.Start()
        Catch ex As Exception
            HandleException(ex, "SetupTimelineOverlay")
        End Try

    End Sub

    ''' <summary>
    ''' Acts only while the polling session state is Running and a session header exists. Media
    ''' still playing or paused on the current slide takes the Back press; otherwise the slide show
    ''' moves back or closes the poll-results display.
    ''' </summary>
    Private Sub SlideShowBackButtonHandler()
        Try
            UpdateActivePollingSessionHeader()
            If _ActivePollingSessionHeader IsNot Nothing Then
                If AppStateModel.PollingSessionState = EZVOTEConnect.DorravoCloudVoteEnums.PollingSessionState.Running Then

                    'Dev Note: We will avoid doing a back to the previous slide if something like a Media slide is playing
                    'instead we will stop or pause it, to satisfy the only back control we have
                    Dim GoBackToPreviousSlide As Boolean = True

                    If _ActiveTemplateSession IsNot Nothing Then

                        'Dev Note: Ensures that ChartData will be updated when going back to a previous slide
                        'e.g. when displaying PollResults and then going back to a previous slide where voting was closed
                        If _SlideShowType = SlideShowTypeEnumeration.Offline Then
                            ' The offline slide show state is refreshed on every Back press; chart
                            ' data is flagged for update only when the header's PollingState is 1.
                            If _ActivePollingSessionHeader.PollingState = 1 Then
                                _UpdateChartData = True
                            End If
                            UpdateOfflineSlideShowState()
                        End If

                        'Dev Note: change the foreseen need to double back into a single back
                        Select Case CommonComponents.ActiveTemplateSlide.SlideType
                            Case PollModels.Slide.SlideTypeEnumeration.Media
                                ' A playing Media slide is paused, along with its polling and
                                ' timeline overlay, and Back stops there. A Media slide that is
                                ' not playing is stopped, its overlay hidden and reset, and Back
                                ' goes on to the previous slide.
                                If SlideShowViewerControlObj.MediaPlayer.MediaState = SlideShowViewerControl.Enums.MediaStateEnum.MEDIA_STATE_PLAYING Then
                                    'Media is playing; pause it
                                    GoBackToPreviousSlide = False
                                    SlideShowViewerControlObj.MediaPlayer.Pause()
                                    ClosePolling(_ActivePollingSessionHeader.ActivePollSlideOrdinal)
                                    SlideShowViewerControlObj.TimelineOverlay.Pause()
                                Else
                                    SlideShowViewerControlObj.MediaPlayer.Stop()
                                    SlideShowViewerControlObj.TimelineOverlay.Hide()
                                    SlideShowViewerControlObj.TimelineOverlay.Reset()
                                End If

                            Case PollModels.Slide.SlideTypeEnumeration.AV
                                ' On an AV slide, playing, paused and stopped states each take the
                                ' Back press, by pausing or by resetting the media state. Only an
                                ' ended clip, or any other state, lets Back move to the previous
                                ' slide.
                                If SlideShowViewerControlObj.MediaPlayer.MediaState = SlideShowViewerControl.Enums.MediaStateEnum.MEDIA_STATE_PLAYING Then
                                    'Media is playing; pause it
                                    GoBackToPreviousSlide = False
                                    SlideShowViewerControlObj.MediaPlayer.Pause()

                                ElseIf SlideShowViewerControlObj.MediaPlayer.MediaState = SlideShowViewerControl.Enums.MediaStateEnum.MEDIA_STATE_PAUSED Then
                                    GoBackToPreviousSlide = False
                                    SlideShowViewerControlObj.MediaPlayer.ResetMediaState()

                                ElseIf SlideShowViewerControlObj.MediaPlayer.MediaState = SlideShowViewerControl.Enums.MediaStateEnum.MEDIA_STATE_STOPPED Then
                                    GoBackToPreviousSlide = False
                                    SlideShowViewerControlObj.MediaPlayer.ResetMediaState()

                                ElseIf SlideShowViewerControlObj.MediaPlayer.MediaState = SlideShowViewerControl.Enums.MediaStateEnum.MEDIA_STATE_ENDED Then
                                    GoBackToPreviousSlide = True

                                End If

                            Case PollModels.Slide.SlideTypeEnumeration.Audio

                                ' On an Audio slide past the first, any audio playback is
                                ' cancelled and Back continues. On the first slide Back does
                                ' nothing, since there is no earlier slide.
                                If CommonComponents.ActiveTemplateSlide.SlideOrdinal > 1 Then
                                    'Dev Note: If any, stop the Audio
                                    audioPlayTokenSource.Cancel()

                                Else
                                    'Dev Note : for audio slide when moved to  1 and click back don not move ot pre slide.
                                    GoBackToPreviousSlide = False

                                End If

                        End Select

                    End If
                    HideToastMessage()

                    If GoBackToPreviousSlide = True Then
                        ' The media state is reset and the slide marked not loaded before moving,
                        ' so the target slide loads fresh.
                        SlideShowViewerControlObj.MediaPlayer.ResetMediaState()
                        SlideShowViewerControlObj.Slide.IsLoaded = False
                        'If the slide show is running, Back will have the same effect as Reset.
                        Select Case _ActivePollingSessionHeader.SlideShowState

                            Case PollModels.Session.SlideShowStateEnumeration.SlideActive

                                OnPreviousSlide()
                            ' While poll results are shown, Back closes the results display
                            ' instead of leaving the slide. The other listed states move to the
                            ' previous slide, and any state not listed does not move.
                            Case PollModels.Session.SlideShowStateEnumeration.PollResultsDisplay

                                OnClosePolling()

                            Case PollModels.Session.SlideShowStateEnumeration.PollOpen

                                OnPreviousSlide()
                            Case PollModels.Session.SlideShowStateEnumeration.PollClosed
                                OnPreviousSlide()
                        End Select
                    End If
                End If
            End If

        Catch ex As Exception
            HandleException(ex, "SlideShowBackButtonHandler")
        End Try
    End Sub

#End Region

#Region "Class Helper Functions"

#End Region
#End Region

End Class
End Namespace
