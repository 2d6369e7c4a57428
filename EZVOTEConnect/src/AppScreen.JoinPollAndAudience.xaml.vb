' Runs the sequence for joining a network poll and keeps the audience display in step with the
' active polling session for the AppScreen window. ContinueWithJoinPoll works in stages and calls
' itself again after each one: it initializes keypad hardware (optionally after a prompt),
' connects the hub proxy, joins the session, and finally starts online polling, with boolean
' fields recording which stages are done. On each offline timer tick, the session header is
' reloaded from the local poll service, and settings held by MyLockboxManager are copied into both
' the header and the setup control. The audience and operator views are then refreshed, and the
' current slide may be opened automatically. When a template session with settings is active, its
' values take precedence over stored or header values for the vote-prompt position and the
' background style.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports System.Windows.Threading
Imports ARServiceForFileSystem
Imports ARServiceForFileSystem.ARService
Imports CloudVoteAPIClientLibrary
Imports ElectionAppControlLibrary
Imports HardwarePollingManager
Imports WelneVex
Imports Newtonsoft.Json
Imports PollModels.Slide
Imports PollServiceLibrary
Imports SlideShowSetupControl

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window

#Region "Fields"
    ''' <summary>
    ''' Set to True only by JoinActivePollButton_Click, just before the join sequence starts.
    ''' </summary>
    Private _isJoinedActivePoll As Boolean

    ''' <summary>
    ''' When True, ContinueWithJoinPoll skips the hardware-initialization dialog and goes straight
    ''' to InitializeHardware.
    ''' </summary>
    Private _ByPassAutoDetectionPrompt As Boolean

    ''' <summary>
    ''' Set to True once the hardware-initialization dialog has been shown to the user.
    ''' </summary>
    Private _ByPassStartPollingPrompt As Boolean

    ''' <summary>
    ''' Filled from the Clickers app setting after ContinueWithJoinPoll returns, so it is not yet
    ''' updated while the join stages run.
    ''' </summary>
    Private ClickerParticipants As Integer

    ''' <summary>
    ''' Only the Offline value makes UpdateActivePollingSessionHeader reload the header from the
    ''' local poll service.
    ''' </summary>
    Private _SlideShowType As SlideShowTypeEnumeration

    ''' <summary>
    ''' The KeypadsOnly and BothKeypadsAndWebpads values send the join sequence through hardware
    ''' initialization; any other value skips that stage.
    ''' </summary>
    Private _AudienceDeviceType As DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration

    ''' <summary>
    ''' Stage flag for ContinueWithJoinPoll: True after InitializeOperatorHubProxy succeeds, so
    ''' later passes go on to the join step.
    ''' </summary>
    Private _IsConnectedToCloudVoteHub As Boolean

    ''' <summary>
    ''' Stage flag for ContinueWithJoinPoll: it is reset to False at the start of each join, and the
    ''' final start-polling branch runs only while it is True.
    ''' </summary>
    Private _IsJoinedToPollingSession As Boolean

    ''' <summary>
    ''' Key used to fetch the offline session header; when it is Nothing or empty, no reload
    ''' happens.
    ''' </summary>
    Private _ActivePollingSessionKey As String

    ''' <summary>
    ''' When it is set and has TemplateSettings, those settings override the stored vote-prompt
    ''' position and the header's background style.
    ''' </summary>
    Private _ActiveTemplateSession As PollModels.Session

    ''' <summary>
    ''' True only while AutoOpenPollingCurrentSlide is inside OnOpenPolling, so the open can tell an
    ''' automatic start from a user click.
    ''' </summary>
    Private _IsAutoOpenPolling As Boolean





#End Region

#Region "Methods"
#Region "Helper Methods"
    ''' <summary>
    ''' Maps the stored answer-count name to a number, for example "FourAnswers" gives 4. Any other
    ''' string, or a failed read, leaves the result at the Integer default of 0.
    ''' </summary>
    Private Function GetNumberOfAnswersFromLockbox() As Integer
        Dim myNumberOfSlideAnswers As Integer
        Try
            ' The string is compared exactly and case-sensitively against the names below.
            Dim mynumberofanswers As String = MyLockboxManager.GetString("SlideShowViewerControlNumberOfAnswers")

            Select Case mynumberofanswers
                Case "TwoAnswers"
                    myNumberOfSlideAnswers = 2
                Case "ThreeAnswers"
                    myNumberOfSlideAnswers = 3
                Case "FourAnswers"
                    myNumberOfSlideAnswers = 4
                Case "FiveAnswers"
                    myNumberOfSlideAnswers = 5
                Case "SixAnswers"
                    myNumberOfSlideAnswers = 6
                Case "SevenAnswers"
                    myNumberOfSlideAnswers = 7
                Case "EightAnswers"
                    myNumberOfSlideAnswers = 8
                Case "NineAnswers"
                    myNumberOfSlideAnswers = 9
                Case "TenAnswers"
                    myNumberOfSlideAnswers = 10
            End Select


        Catch ex As Exception

        End Try
        GetNumberOfAnswersFromLockbox = myNumberOfSlideAnswers


    End Function

    ''' <summary>
    ''' Marks the poll as joined by the user, then starts the staged join sequence.
    ''' </summary>
    Private Sub JoinActivePollButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' The flag is set before the join runs, so it stays True even if a later stage fails.
            _isJoinedActivePoll = True
            JoinActivePoll()
        Catch ex As Exception
            HandleException(ex, "JoinActivePollButton_Click")
        End Try
    End Sub

#Region "Join Network Poll"
    ''' <summary>
    ''' Starts a fresh join in Join source mode and records the clicker count once the sequence has
    ''' returned.
    ''' </summary>
    Private Sub JoinActivePoll()
        Try
            ' Clearing this flag means the last branch of ContinueWithJoinPoll (start online
            ' polling) cannot run until the session has been joined again.
            _IsJoinedToPollingSession = False
            _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.Join
            ContinueWithJoinPoll()
            ' This runs after ContinueWithJoinPoll returns, so code inside the join stages still
            ' sees the earlier clicker count.
            ClickerParticipants = GetSettingValue(DorravoCloudVoteEnums.AppSetting.Clickers)
        Catch ex As Exception
            HandleException(ex, "JoinActivePoll")
        End Try
    End Sub

    ''' <summary>
    ''' Performs whichever join stage is next, judged from the flags: hardware first, then hub
    ''' connection, then session join, then starting the slide show. Stages that finish
    ''' synchronously call this method again so the following stage runs straight away. The
    ''' long-operation popup is shown at entry and hidden before any dialog or message box, and
    ''' before the template search.
    ''' </summary>
    Private Sub ContinueWithJoinPoll()
        Try
            ShowLongOperationPopup("JoinPoll")

            'First Initialize local hardware if exists
            If Not _IsPollingHardwareInitialized Then
                ' Only keypad-capable audience types need local hardware; other types mark
                ' hardware as done and move on.
                If _AudienceDeviceType = DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration.BothKeypadsAndWebpads Or _AudienceDeviceType = DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration.KeypadsOnly Then
                    'Display the option to initialize hardware
                    Dim response As Boolean = False
                    If Not _ByPassAutoDetectionPrompt Then
                        SetupHardwareInitializationPopup()
                        ' The long-operation popup is hidden before the modal dialog, so the two
                        ' do not overlap.
                        HideLongOperationPopup()
                        response = tbpGeneric.ShowDialog()
                        _ByPassStartPollingPrompt = True
                    End If
                    ' If the user declines, hardware is not initialized and
                    ' _IsPollingHardwareInitialized stays False; the code shows template sessions
                    ' instead.
                    If _ByPassAutoDetectionPrompt OrElse response Then
                        ShowLongOperationPopup("InitializeHardware")
                        InitializeHardware()
                    Else
                        'AutoDetection did not occur, so search for templates
                        HideLongOperationPopup()
                        DisplayTemplateSessionsAsync()
                    End If
                Else
                    'There is no hardware detected.  Either it was disconnected after choosing the setting for clickers or
                    'This web machine was selected as a simulator 
                    _IsPollingHardwareInitialized = True
                    ContinueWithJoinPoll()
                End If

            ElseIf Not _IsConnectedToCloudVoteHub Then
                ' A successful proxy setup marks the hub as connected and recurses into the join
                ' stage; a failure leaves the sequence stopped in off-line mode.
                If InitializeOperatorHubProxy() Then
                    _IsConnectedToCloudVoteHub = True
                    CreatePollStatusTextBlock.Text = "Joining CloudVOTE poll session..."
                    ContinueWithJoinPoll()
                Else
                    _IsConnectedToCloudVoteHub = False
                    HideLongOperationPopup()
                    ' The sequence ends here; nothing retries the hub connection until
                    ' ContinueWithJoinPoll is called again.
                    MsgBox("Running in OFF-LINE ONLY mode.  Unable to connect to web service.")
                End If
            ElseIf Not _IsJoinedToPollingSession Then
                _IsConnectedToCloudVoteHub = True
                CreatePollStatusTextBlock.Text = "Joining CloudVOTE poll session..."
                ' This branch sets no stage flag and does not recurse. The final branch runs only
                ' on a later call once _IsJoinedToPollingSession is True.
                HubJoin(MyLockboxManager.GetMySubscriptionKey(), MyCloudCredential.JoinAccessKey)
            Else
                'Show Slide show viewer
                'Start SlideShow (Open First Slide)
                SlideShowSetupView.Visibility = Visibility.Collapsed
                StartOnlinePollingSession()
                ShowJoinedToWebPollView()
            End If
        Catch ex As Exception
            HandleException(ex, "ContinueWithJoinPoll()")
        End Try
    End Sub
#End Region

#Region "Polling Session Timer"
    ''' <summary>
    ''' Each tick of the offline timer refreshes the slide-show state; an exception is reported and
    ''' the timer keeps running.
    ''' </summary>
    Private Sub OfflinePollingTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles OfflinePollingTimer.Tick
        Try
            UpdateOfflineSlideShowState()
        Catch ex As Exception
            HandleException(ex, "OfflinePollingTimer_Tick()")
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the header first, so the stored settings below are written onto the fresh header
    ''' rather than the previous one. Only the Anywhere app type takes these settings from the
    ''' lockbox. For every app type, if a header exists, the audience and operator views are redrawn
    ''' and the current slide may auto-open.
    ''' </summary>
    Private Sub UpdateOfflineSlideShowState()
        Try
            UpdateActivePollingSessionHeader()
            If AppStateModel.PollingAppType = DorravoCloudVoteEnums.PollingAppType.Anywhere Then
                ' LightGlass is the fallback when the stored background string matches none of the
                ' cases.
                Dim targetBackgroundStyleEnum As PollModels.AudienceView.BackgroundStyleEnumeration = PollModels.AudienceView.BackgroundStyleEnumeration.LightGlass
                Dim targetBackgroundStyleControlEnum As SlideShowSetupControl.Enums.BackgroundStyleEnumeration = SlideShowSetupControl.Enums.BackgroundStyleEnumeration.LightGlass
                Select Case MyLockboxManager.GetString("SlideShowViewerControlBackgroundStyle")
                    Case "Transparent"
                        targetBackgroundStyleEnum = PollModels.AudienceView.BackgroundStyleEnumeration.Transparent
                        targetBackgroundStyleControlEnum = SlideShowSetupControl.Enums.BackgroundStyleEnumeration.Transparent
                    Case "LightGlass"
                        targetBackgroundStyleEnum = PollModels.AudienceView.BackgroundStyleEnumeration.LightGlass
                        targetBackgroundStyleControlEnum = SlideShowSetupControl.Enums.BackgroundStyleEnumeration.LightGlass
                    Case "DarkGlass"
                        targetBackgroundStyleEnum = PollModels.AudienceView.BackgroundStyleEnumeration.DarkGlass
                        targetBackgroundStyleControlEnum = SlideShowSetupControl.Enums.BackgroundStyleEnumeration.DarkGlass
                    Case "SolidBlack"
                        targetBackgroundStyleEnum = PollModels.AudienceView.BackgroundStyleEnumeration.SolidBlack
                        targetBackgroundStyleControlEnum = SlideShowSetupControl.Enums.BackgroundStyleEnumeration.SolidBlack
                    Case "SolidWhite"
                        targetBackgroundStyleEnum = PollModels.AudienceView.BackgroundStyleEnumeration.SolidWhite
                        targetBackgroundStyleControlEnum = SlideShowSetupControl.Enums.BackgroundStyleEnumeration.SolidWhite
                End Select

                ' The header is updated only if it exists, while the setup control is always set,
                ' so the control shows the choice even with no active session.
                If Not _ActivePollingSessionHeader Is Nothing Then _ActivePollingSessionHeader.AudienceView.BackgroundStyle = targetBackgroundStyleEnum
                AnywherePollingSlideShowSetupControl.GeneralSettings.SetBackgroundStyle(targetBackgroundStyleControlEnum)

                ' Bar is the fallback chart type for an unknown stored string.
                Dim targetGraphTypeEnum As PollModels.AudienceView.GraphTypeEnumeration = PollModels.AudienceView.GraphTypeEnumeration.Bar
                Dim targetChartTypeEnum As SlideShowSetupControl.Enums.ChartTypeEnumeration = SlideShowSetupControl.Enums.ChartTypeEnumeration.Bar
                Select Case MyLockboxManager.GetString("SlideShowViewerControlChartType")
                    Case "None"
                        targetGraphTypeEnum = PollModels.AudienceView.GraphTypeEnumeration.None
                        targetChartTypeEnum = SlideShowSetupControl.Enums.ChartTypeEnumeration.None
                    Case "Bar"
                        targetGraphTypeEnum = PollModels.AudienceView.GraphTypeEnumeration.Bar
                        targetChartTypeEnum = SlideShowSetupControl.Enums.ChartTypeEnumeration.Bar
                    Case "Column"
                        targetGraphTypeEnum = PollModels.AudienceView.GraphTypeEnumeration.Column
                        targetChartTypeEnum = SlideShowSetupControl.Enums.ChartTypeEnumeration.Column
                    Case "Pie"
                        targetGraphTypeEnum = PollModels.AudienceView.GraphTypeEnumeration.Pie
                        targetChartTypeEnum = SlideShowSetupControl.Enums.ChartTypeEnumeration.Pie
                End Select

                ' Any value other than "Numeric", including an empty or unknown one, gives Alpha
                ' labels.
                Select Case MyLockboxManager.GetString("SlideShowViewerControlChartLabelType")
                    Case "Alpha"
                        AnywherePollingSlideShowSetupControl.PollingResultsSettings.SetChartLabelType(SlideShowSetupControl.Enums.ChartLabelTypeEnumeration.Alpha)
                        ' The viewer's label type is assigned only when it differs, so ticks with
                        ' no change leave the chart property untouched.
                        If SlideShowViewerControlObj.PollingResult.Chart.LabelType <> SlideShowViewerControl.Enums.LabelTypeEnumeration.Alpha Then
                            SlideShowViewerControlObj.PollingResult.Chart.LabelType = SlideShowViewerControl.Enums.LabelTypeEnumeration.Alpha
                        End If
                    Case "Numeric"
                        AnywherePollingSlideShowSetupControl.PollingResultsSettings.SetChartLabelType(SlideShowSetupControl.Enums.ChartLabelTypeEnumeration.Numeric)
                        If SlideShowViewerControlObj.PollingResult.Chart.LabelType <> SlideShowViewerControl.Enums.LabelTypeEnumeration.Numeric Then
                            SlideShowViewerControlObj.PollingResult.Chart.LabelType = SlideShowViewerControl.Enums.LabelTypeEnumeration.Numeric
                        End If
                    Case Else
                        AnywherePollingSlideShowSetupControl.PollingResultsSettings.SetChartLabelType(SlideShowSetupControl.Enums.ChartLabelTypeEnumeration.Alpha)
                        If SlideShowViewerControlObj.PollingResult.Chart.LabelType <> SlideShowViewerControl.Enums.LabelTypeEnumeration.Alpha Then
                            SlideShowViewerControlObj.PollingResult.Chart.LabelType = SlideShowViewerControl.Enums.LabelTypeEnumeration.Alpha
                        End If
                End Select

                If Not _ActivePollingSessionHeader Is Nothing Then _ActivePollingSessionHeader.AudienceView.GraphType = targetGraphTypeEnum
                AnywherePollingSlideShowSetupControl.PollingResultsSettings.SetChartType(targetChartTypeEnum)

                ' Percent is used unless the stored value is exactly "Absolute", which selects
                ' Both on the model enum and the control enum.
                Dim targetResponseSummaryViewTypeEnum As PollModels.AudienceView.ResponseSummaryViewTypeEnumeration = PollModels.AudienceView.ResponseSummaryViewTypeEnumeration.Percent
                Dim targetChartValueTypeEnum As SlideShowSetupControl.Enums.ChartValueTypeEnumeration = SlideShowSetupControl.Enums.ChartValueTypeEnumeration.Percent
                Select Case MyLockboxManager.GetString("SlideShowViewerControlChartValueType")
                    Case "Absolute"
                        targetResponseSummaryViewTypeEnum = PollModels.AudienceView.ResponseSummaryViewTypeEnumeration.Both
                        targetChartValueTypeEnum = SlideShowSetupControl.Enums.ChartValueTypeEnumeration.Both
                    Case "Percent"
                        targetResponseSummaryViewTypeEnum = PollModels.AudienceView.ResponseSummaryViewTypeEnumeration.Percent
                        targetChartValueTypeEnum = SlideShowSetupControl.Enums.ChartValueTypeEnumeration.Percent
                    Case Else
                        targetResponseSummaryViewTypeEnum = PollModels.AudienceView.ResponseSummaryViewTypeEnumeration.Percent
                        targetChartValueTypeEnum = SlideShowSetupControl.Enums.ChartValueTypeEnumeration.Percent
                End Select

                If Not _ActivePollingSessionHeader Is Nothing Then _ActivePollingSessionHeader.AudienceView.ResponseSummaryViewType = targetResponseSummaryViewTypeEnum
                AnywherePollingSlideShowSetupControl.PollingResultsSettings.SetChartValueType(targetChartValueTypeEnum)


                'Updating number of answers in slide header also.
                Dim myNumberOfSlideAnswers As Integer = 10
                ' Unlike GetNumberOfAnswersFromLockbox, which yields 0, an unknown or empty value
                ' here defaults to ten answers.
                Dim myNumberOfSlideAnswersEnum As SlideShowSetupControl.Enums.NumberOfAnswersEnumeration = Enums.NumberOfAnswersEnumeration.TenAnswers
                Dim mynumberofanswers As String = MyLockboxManager.GetString("SlideShowViewerControlNumberOfAnswers")

                ' For example, "SevenAnswers" sets the count to 7 and the enum to SevenAnswers, so
                ' the header's DefaultAnswerCount and ActivePollSlideAnswerCount both become 7.
                Select Case mynumberofanswers
                    Case "TwoAnswers"
                        myNumberOfSlideAnswers = 2
                        myNumberOfSlideAnswersEnum = Enums.NumberOfAnswersEnumeration.TwoAnswers
                    Case "ThreeAnswers"
                        myNumberOfSlideAnswers = 3
                        myNumberOfSlideAnswersEnum = Enums.NumberOfAnswersEnumeration.ThreeAnswers
                    Case "FourAnswers"
                        myNumberOfSlideAnswers = 4
                        myNumberOfSlideAnswersEnum = Enums.NumberOfAnswersEnumeration.FourAnswers
                    Case "FiveAnswers"
                        myNumberOfSlideAnswers = 5
                        myNumberOfSlideAnswersEnum = Enums.NumberOfAnswersEnumeration.FiveAnswers
                    Case "SixAnswers"
                        myNumberOfSlideAnswers = 6
                        myNumberOfSlideAnswersEnum = Enums.NumberOfAnswersEnumeration.SixAnswers
                    Case "SevenAnswers"
                        myNumberOfSlideAnswers = 7
                        myNumberOfSlideAnswersEnum = Enums.NumberOfAnswersEnumeration.SevenAnswers
                    Case "EightAnswers"
                        myNumberOfSlideAnswers = 8
                        myNumberOfSlideAnswersEnum = Enums.NumberOfAnswersEnumeration.EightAnswers
                    Case "NineAnswers"
                        myNumberOfSlideAnswers = 9
                        myNumberOfSlideAnswersEnum = Enums.NumberOfAnswersEnumeration.NineAnswers
                    Case "TenAnswers"
                        myNumberOfSlideAnswers = 10
                        myNumberOfSlideAnswersEnum = Enums.NumberOfAnswersEnumeration.TenAnswers
                End Select
                If Not _ActivePollingSessionHeader Is Nothing Then
                    ' The count type is forced to Global, so the stored count applies to the
                    ' session as a whole and replaces the active slide's answer count.
                    _ActivePollingSessionHeader.PresenterView.AnswerCountType = PollModels.PresenterView.AnswerCountTypeEnumeration.[Global]
                    _ActivePollingSessionHeader.PresenterView.DefaultAnswerCount = myNumberOfSlideAnswers
                    _ActivePollingSessionHeader.ActivePollSlideAnswerCount = myNumberOfSlideAnswers
                End If
                AnywherePollingSlideShowSetupControl.PollingInfoSettings.SetNumberOfAnswers(myNumberOfSlideAnswersEnum)
            End If
            ' View updates and auto-open run for every app type, but only once a header is
            ' present.
            If Not _ActivePollingSessionHeader Is Nothing Then
                UpdateAudienceView(_ActivePollingSessionHeader)
                UpdateOperatorView(_ActivePollingSessionHeader)
                AutoOpenPollingCurrentSlide()
            End If
        Catch ex As Exception
            HandleException(ex, "UpdateOfflineSlideShowState()")
        End Try
    End Sub

    ''' <summary>
    ''' Picks the "please vote now" position, applies it to both setup controls and the viewer, and
    ''' sets a matching transition. The template's setting wins; otherwise a non-blank stored value
    ''' is used; otherwise BelowGraph.
    ''' </summary>
    Private Sub SetPleaseVotePosition()
        Try
            Dim targetPleaseVoteNowPositionValue As SlideShowSetupControl.Enums.PleaseVoteNowPosition = Enums.PleaseVoteNowPosition.BelowGraph
            If Not _ActiveTemplateSession Is Nothing AndAlso Not _ActiveTemplateSession.TemplateSettings Is Nothing Then
                targetPleaseVoteNowPositionValue = _ActiveTemplateSession.TemplateSettings.PleaseVoteNowPosition
            Else
                Dim fetchedPleaseVoteNowPosition As String = MyLockboxManager.GetString("PleaseVoteNowPosition")
                ' A blank or whitespace stored value keeps the BelowGraph default.
                If Not String.IsNullOrWhiteSpace(fetchedPleaseVoteNowPosition) Then
                    targetPleaseVoteNowPositionValue = fetchedPleaseVoteNowPosition
                End If
            End If

            AnywherePollingSlideShowSetupControl.GeneralSettings.SetPleaseVoteNowPostion(targetPleaseVoteNowPositionValue)
            MobilePollingSlideShowSetupControl.GeneralSettings.SetPleaseVoteNowPostion(targetPleaseVoteNowPositionValue)

            SlideShowViewerControlObj.PollingInfo.Location = targetPleaseVoteNowPositionValue

            ' The transition follows the position: SlideDown when below the graph, Transparent for
            ' any other position.
            If SlideShowViewerControlObj.PollingInfo.Location = SlideShowViewerControl.Enums.MessageLocationEnumeration.BelowGraph Then
                SlideShowViewerControlObj.PollingInfo.Transition = SlideShowViewerControl.Enums.MessageTransitionEnumeration.SlideDown
            Else
                SlideShowViewerControlObj.PollingInfo.Transition = SlideShowViewerControl.Enums.MessageTransitionEnumeration.Transparent
            End If

        Catch ex As Exception
            HandleException(ex, "SetPleaseVotePosition()")
        End Try
    End Sub

    ''' <summary>
    ''' Opens polling automatically only on non-Report slides whose disposition is Always and whose
    ''' slide show is still NotStarted, so a slide already started is not reopened on later ticks.
    ''' It uses _ActivePollingSessionHeader without checking it, and its caller in this file invokes
    ''' it only when the header exists.
    ''' </summary>
    Private Sub AutoOpenPollingCurrentSlide()
        Try
            If CommonComponents.ActiveTemplateSlide.SlideType <> PollModels.Slide.SlideTypeEnumeration.Report Then
                If _ActivePollingSessionHeader.ActivePollPollingDisposition = PollModels.Slide.PollingDispositionEnumeration.Always AndAlso _ActivePollingSessionHeader.SlideShowState = PollModels.Session.SlideShowStateEnumeration.NotStarted Then
                    'This is set to allow Open Polling() to know that it is proceeding an auto start and not a user initiated start.
                    _IsAutoOpenPolling = True
                    OnOpenPolling()
                    _IsAutoOpenPolling = False
                End If
            End If

        Catch ex As Exception
            ' Cleared here as well, so an exception from OnOpenPolling cannot leave later
            ' user-started opens marked as automatic.
            _IsAutoOpenPolling = False
            HandleException(ex, "AutoOpenPollingCurrentSlide()")
        End Try
    End Sub

    ''' <summary>
    ''' Only offline slide shows with a session key reload the header; in other modes, the current
    ''' _ActivePollingSessionHeader is left as it is.
    ''' </summary>
    Private Sub UpdateActivePollingSessionHeader()
        Try
            If _SlideShowType = SlideShowTypeEnumeration.Offline Then
                If Not _ActivePollingSessionKey Is Nothing AndAlso _ActivePollingSessionKey IsNot "" Then
                    ' Replaces the shared header with the copy held by the local poll service, so
                    ' edits made to the previous object are not carried over.
                    _ActivePollingSessionHeader = _MyLocalPollService.GetPollingSessionHeader(CommonComponents.MyLocalCredential, _ActivePollingSessionKey)
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "UpdateActivePollingSessionHeader()")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Shows text centred on the viewer with a slide-down transition; HideAudienceMessage removes
    ''' it.
    ''' </summary>
    Private Sub ShowAudienceMessage(ByVal targetMessage As String)
        Try
            SlideShowViewerControlObj.Message.Location = SlideShowViewerControl.Enums.MessageLocationEnumeration.Center
            SlideShowViewerControlObj.Message.Transition = SlideShowViewerControl.Enums.MessageTransitionEnumeration.SlideDown
            SlideShowViewerControlObj.Message.Height = 1
            SlideShowViewerControlObj.Message.Show(targetMessage)
        Catch ex As Exception
            HandleException(ex, "ShowAudienceMessage()")
        End Try
    End Sub

    Private Sub HideAudienceMessage()
        Try
            SlideShowViewerControlObj.Message.Hide()
        Catch ex As Exception
            HandleException(ex, "HideAudienceMessage()")
        End Try
    End Sub

    ''' <summary>
    ''' Stores the given header as the active one, then picks the renderer from its slide type.
    ''' Slide types not listed, including single-question slides, fall through to
    ''' UpdateAudienceView_SingleResponse.
    ''' </summary>
    Private Sub UpdateAudienceView(ByVal targetPollingSessionHeader As PollModels.SessionHeader)
        Try
            ' This assignment makes the argument the shared active header, replacing whatever was
            ' there, before any renderer runs.
            _ActivePollingSessionHeader = targetPollingSessionHeader
            Select Case _ActivePollingSessionHeader.ActivePollSlideType
                Case SlideTypeEnumeration.FilteredByQuestion
                    UpdateAudienceView_FilteredByQuestion(_ActivePollingSessionHeader)
                Case SlideTypeEnumeration.ComparedResponses
                    UpdateAudienceView_CompareResponses(_ActivePollingSessionHeader)
                Case SlideTypeEnumeration.IndividualScores
                    UpdateAudienceView_IndividualScores(_ActivePollingSessionHeader)
                Case SlideTypeEnumeration.TeamScores
                    UpdateAudienceView_TeamScores(_ActivePollingSessionHeader)
                Case SlideTypeEnumeration.FastestResponder
                    UpdateAudienceView_FastestResponder(_ActivePollingSessionHeader)
                Case Else
                    UpdateAudienceView_SingleResponse(_ActivePollingSessionHeader)
            End Select

        Catch ex As Exception
            HandleException(ex, "UpdateAudienceView()")
        End Try
    End Sub

    ''' <summary>
    ''' Sets background colour and opacity on the four viewer areas. The style comes from the
    ''' template when one with settings is active, otherwise from the given header. A null header
    ''' without template settings throws and is reported by the Catch.
    ''' </summary>
    Private Sub UpdateSlideShowViewerProperties(ByVal targetPollingSessionHeader As PollModels.SessionHeader)
        Try

            Dim targetBackgroundStyle As PollModels.AudienceView.BackgroundStyleEnumeration = PollModels.AudienceView.BackgroundStyleEnumeration.LightGlass
            If Not _ActiveTemplateSession Is Nothing AndAlso Not _ActiveTemplateSession.TemplateSettings Is Nothing Then
                targetBackgroundStyle = _ActiveTemplateSession.TemplateSettings.BackgroundStyle
            Else
                targetBackgroundStyle = targetPollingSessionHeader.AudienceView.BackgroundStyle
            End If

            ' Opacity rises from 0 (Transparent) through 0.3 (LightGlass) and 0.8 (DarkGlass) to 1
            ' (the solid styles). A style outside these cases leaves the viewer unchanged.
            Select Case targetBackgroundStyle
                Case PollModels.AudienceView.BackgroundStyleEnumeration.Transparent
                    SlideShowViewerControlObj.PollingInfo.BackgroundColor = Colors.Transparent
                    SlideShowViewerControlObj.PollingResult.BackgroundColor = Colors.Transparent
                    SlideShowViewerControlObj.ResponseGrid.BackgroundColor = Colors.Transparent
                    ' The message area keeps a black colour even for Transparent, but with opacity
                    ' 0 it is not seen.
                    SlideShowViewerControlObj.Message.BackgroundColor = Colors.Black
                    SlideShowViewerControlObj.PollingInfo.BackgroundOpacity = 0
                    SlideShowViewerControlObj.PollingResult.BackgroundOpacity = 0
                    SlideShowViewerControlObj.ResponseGrid.BackgroundOpacity = 0
                    SlideShowViewerControlObj.Message.BackgroundOpacity = 0
                Case PollModels.AudienceView.BackgroundStyleEnumeration.LightGlass
                    SlideShowViewerControlObj.PollingInfo.BackgroundColor = Colors.Black
                    SlideShowViewerControlObj.PollingResult.BackgroundColor = Colors.Black
                    SlideShowViewerControlObj.ResponseGrid.BackgroundColor = Colors.Black
                    SlideShowViewerControlObj.Message.BackgroundColor = Colors.Black
                    SlideShowViewerControlObj.PollingInfo.BackgroundOpacity = 0.3
                    SlideShowViewerControlObj.PollingResult.BackgroundOpacity = 0.3
                    SlideShowViewerControlObj.ResponseGrid.BackgroundOpacity = 0.3
                    SlideShowViewerControlObj.Message.BackgroundOpacity = 0.3
                Case PollModels.AudienceView.BackgroundStyleEnumeration.DarkGlass
                    SlideShowViewerControlObj.PollingInfo.BackgroundColor = Colors.Black
                    SlideShowViewerControlObj.PollingResult.BackgroundColor = Colors.Black
                    SlideShowViewerControlObj.ResponseGrid.BackgroundColor = Colors.Black
                    SlideShowViewerControlObj.Message.BackgroundColor = Colors.Black
                    SlideShowViewerControlObj.PollingInfo.BackgroundOpacity = 0.8
                    SlideShowViewerControlObj.PollingResult.BackgroundOpacity = 0.8
                    SlideShowViewerControlObj.ResponseGrid.BackgroundOpacity = 0.8
                    SlideShowViewerControlObj.Message.BackgroundOpacity = 0.8
                Case PollModels.AudienceView.BackgroundStyleEnumeration.SolidBlack
                    SlideShowViewerControlObj.PollingInfo.BackgroundColor = Colors.Black
                    SlideShowViewerControlObj.PollingResult.BackgroundColor = Colors.Black
                    SlideShowViewerControlObj.ResponseGrid.BackgroundColor = Colors.Black
                    SlideShowViewerControlObj.Message.BackgroundColor = Colors.Black
                    SlideShowViewerControlObj.PollingInfo.BackgroundOpacity = 1
                    SlideShowViewerControlObj.PollingResult.BackgroundOpacity = 1
                    SlideShowViewerControlObj.ResponseGrid.BackgroundOpacity = 1
                    SlideShowViewerControlObj.Message.BackgroundOpacity = 1
                Case PollModels.AudienceView.BackgroundStyleEnumeration.SolidWhite
                    SlideShowViewerControlObj.PollingInfo.BackgroundColor = Colors.White
                    SlideShowViewerControlObj.PollingResult.BackgroundColor = Colors.White
                    SlideShowViewerControlObj.ResponseGrid.BackgroundColor = Colors.White
                    SlideShowViewerControlObj.Message.BackgroundColor = Colors.White
                    SlideShowViewerControlObj.PollingInfo.BackgroundOpacity = 1
                    SlideShowViewerControlObj.PollingResult.BackgroundOpacity = 1
                    SlideShowViewerControlObj.ResponseGrid.BackgroundOpacity = 1
                    SlideShowViewerControlObj.Message.BackgroundOpacity = 1
            End Select

        Catch ex As Exception
            HandleException(ex, "UpdateSlideShowViewerProperties()")
        End Try
    End Sub

#End Region
#End Region

End Class
End Namespace
