' Builds the presenter window, starts the app, and handles polling commands pushed by the operator
' hub proxy. Construction runs in a fixed order: it releases the main window's slide converter,
' builds the UI, reads settings and command-line parameters, picks the slide show mode and starts
' storage and services. After that it creates the hardware polling manager and the in-memory vote
' stores. Each hub handler updates the shared _ActivePollingSessionHeader and then queues
' HandleHubPollingSessionHeaderChanged on the window's dispatcher. Errors in the handlers go
' through HandleExceptionOnUiThread, which wraps them with the caller name and logs them on the UI
' thread.
Imports LoggingLibrary
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Linq
Imports MelreTor.ViewModels
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Drawing
Imports PollModels
Imports LockboxManager
Imports ScreenLibrary

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window

#Region " REGIONS "
#Region " PRIVATE CONSTANTS "
#End Region

#Region " PRIVATE VARIABLES "

#Region " ELECTION APP VARIABLES "

    ''' <summary>
    ''' Get the total number of participants of the presenter or observer user control depedning on the defaul active user control
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetParticipantCount() As Decimal
        ' Decimal is used so the same return value can hold either a head count or a summed
        ' response weight.
        Dim totalParticipantCount As Decimal = 0
        ' Numeric and Percent results count participants, and the two weighted result types use
        ' the total response weight instead. Any other result type leaves the value at 0.
        Select Case MyElectionAppUserControl.DefaultResultType
            Case ElectionAppControlLibrary.ElectionAppUserControl.ResultsTypeEnumeration.Numeric, ElectionAppControlLibrary.ElectionAppUserControl.ResultsTypeEnumeration.Percent
                totalParticipantCount = MyElectionAppUserControl.TotalNumberOfParticipants
            Case ElectionAppControlLibrary.ElectionAppUserControl.ResultsTypeEnumeration.WeightedAbsolute, ElectionAppControlLibrary.ElectionAppUserControl.ResultsTypeEnumeration.WeightedPercent
                totalParticipantCount = MyElectionAppUserControl._TotalParticipantResponseWeight
        End Select

        Return totalParticipantCount
    End Function


#End Region
#End Region

    ''' <summary>
    ''' Handles PrevSlide projection request from hub
    ''' </summary>
    ''' <param name="nextSlideUrl">string</param>
    ''' <remarks></remarks>
    Public Sub OnPrevSlideHandler(ByRef nextSlideUrl As String) Handles OperatorPollHubProxy.OnPrevSlide
        Try
            ' Set first, so later header processing can tell that the move came from the web side
            ' and not from the presenter.
            _IsWebSlideIndexChanged = True
            ' A missing header is created here, so the decrement below always has an object to
            ' work on.
            If _ActivePollingSessionHeader Is Nothing Then _ActivePollingSessionHeader = New PollModels.SessionHeader()
            With _ActivePollingSessionHeader
                .ActivePollSlideOrdinal -= 1
            End With

            ' Only when not joined to an active poll is the header refilled from the local
            ' template. A joined session keeps the fields it already has and only gets the new
            ' ordinal.
            If _isJoinedActivePoll = False Then
                ' Hidden slides are skipped and the rest are ordered by SlideOrdinal before
                ' indexing. If the ordinal falls outside the visible list, the element is Nothing,
                ' the With block throws, and the Catch logs the error.
                CommonComponents.ActiveTemplateSlide = _ActiveTemplateSession.Slides.Where(Function(y) y.IsVisible = True).OrderBy(Function(x) x.SlideOrdinal).ElementAtOrDefault(_ActivePollingSessionHeader.ActivePollSlideOrdinal - 1)
                With _ActivePollingSessionHeader
                    .ActivePollSlideType = CommonComponents.ActiveTemplateSlide.SlideType
                    .ParticipantView.BackgroundImageURL = CommonComponents.ActiveTemplateSlide.SlideImageURL
                    .ActivePollSlideId = CommonComponents.ActiveTemplateSlide.MasterSlideExternalID
                    .ActivePollPollingDisposition = CommonComponents.ActiveTemplateSlide.PollingDisposition
                    .SlideShowState = PollModels.Session.SlideShowStateEnumeration.SessionStarted
                    .PollingState = PollModels.Session.PollingStateEnumeration.NotInitiated
                    .ActivePollSlideAnswerCount = CommonComponents.ActiveTemplateSlide.Question.Answers.Count
                End With
            End If
            ' Hands the shared header object itself to the UI thread. The queued call sees any
            ' change made to the header before it runs, and this handler returns without waiting.
            Dispatcher.BeginInvoke(New ParameterizedThreadStart(AddressOf HandleHubPollingSessionHeaderChanged), DispatcherPriority.Normal, _ActivePollingSessionHeader)

        Catch ex As Exception
            HandleExceptionOnUiThread(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Handles PollStart command from the hub. Sets params for SesssionHeader
    ''' </summary>
    ''' <param name="svvm">SlideVoteViewModel</param>
    ''' <remarks></remarks>
    Public Sub OnPollStartHandler(svvm As MelreTor.ViewModels.PollingHub.SlideVoteViewModel) Handles OperatorPollHubProxy.OnPollStart
        Try
            ' Town-vote elections ignore hub poll starts entirely, and the same guard appears in
            ' the close and response handlers.
            If AppStateModel.PollingAppType = DorravoCloudVoteEnums.PollingAppType.ElectionsTownvote Then Exit Sub
            If _ActivePollingSessionHeader Is Nothing Then _ActivePollingSessionHeader = New PollModels.SessionHeader
            ' Looks up the poll by the cloud join access key. The PollingDataId is replaced only
            ' when a result comes back, so a failed lookup keeps the previous id.
            Dim currentPollParticipantVM = CommonComponents.CloudVoteApiClientObj.VerifyPollingByAccessKey(CommonComponents.MyCloudCredential.JoinAccessKey)
            If currentPollParticipantVM IsNot Nothing Then
                _ActivePollingSessionHeader.ActivePollingDataId = currentPollParticipantVM.PollingDataId
            End If
            If (svvm.IsMultiVote) Then
                _ActivePollingSessionHeader.ActivePollSlideType = PollModels.Slide.SlideTypeEnumeration.MultiVote
                If _isJoinedActivePoll = True Then
                    ' Removing before adding means a repeated start for the same ordinal replaces
                    ' that slide's multi-vote setup instead of adding a second one.
                    CommonComponents.MultiVoteDataManagerObj.RemoveSlide(_ActivePollingSessionHeader.ActivePollSlideOrdinal)
                    ' The hub sends the maximum response type as text. "variable", in any letter
                    ' case, maps to Variable, and every other value maps to Fixed. The overwrite
                    ' rule is taken from the current question's voting rule.
                    CommonComponents.MultiVoteDataManagerObj.AddSlide(_ActivePollingSessionHeader.ActivePollSlideOrdinal, svvm.MaxParticipantResponse, svvm.AllowRepeatSelection, If(svvm.MaxParticipantResponseType.Equals("variable", StringComparison.OrdinalIgnoreCase), Slide.MaxResponseTypeEnumeration.Variable, Slide.MaxResponseTypeEnumeration.Fixed), ElectionAppControlLibrary.QuestionViewModel.currentQuestion.VotingRule.VoteOverwrite)
                End If
            Else
                _ActivePollingSessionHeader.ActivePollSlideType = PollModels.Slide.SlideTypeEnumeration.SingleVote
            End If
            _ActivePollingSessionHeader.SlideShowState = PollModels.Session.SlideShowStateEnumeration.PollingInitiatedAndInProgress
            With _ActivePollingSessionHeader
                .PollingState = PollModels.Session.PollingStateEnumeration.InProgress
                ' The answer count comes from the hub's view model, not from the local template
                ' slide.
                .ActivePollSlideAnswerCount = svvm.AnswerOptions
                .SlideShowState = PollModels.Session.SlideShowStateEnumeration.PollingInitiatedAndInProgress
                Dispatcher.BeginInvoke(New ParameterizedThreadStart(AddressOf HandleHubPollingSessionHeaderChanged), DispatcherPriority.Normal, _ActivePollingSessionHeader)
            End With
        Catch ex As Exception
            HandleExceptionOnUiThread(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Handles PollClose called programatically on the presenter and indirectly by web presentart.
    ''' sets PollState to PollClosed and shows highlight
    ''' </summary>
    ''' <param name="responsesPerAnswer">Dictionary(Of Integer, Integer)</param>
    ''' <remarks></remarks>
    Public Sub OnClosePollingHandler(ByVal responsesPerAnswer As Dictionary(Of Integer, Integer)) Handles OperatorPollHubProxy.OnClosePolling
        Try
            If AppStateModel.PollingAppType = DorravoCloudVoteEnums.PollingAppType.ElectionsTownvote Then Exit Sub
            ' The hub's per-answer counts are stored before the highlighting calls run. The state
            ' moves to PollingClosed only after those calls.
            tempResponsePerAnswersCount = responsesPerAnswer
            If _ActivePollingSessionHeader Is Nothing Then _ActivePollingSessionHeader = New PollModels.SessionHeader
            ' The highlight ordinals are computed before UpdateAnswerHighlighting applies them to
            ' the header, so these two calls must stay in this order.
            SetHighlightAnswerOrdinals()
            UpdateAnswerHighlighting(_ActivePollingSessionHeader)
            _ActivePollingSessionHeader.SlideShowState = PollModels.Session.SlideShowStateEnumeration.PollingClosed
            With _ActivePollingSessionHeader
                .PollingState = PollModels.Session.PollingStateEnumeration.PollingClosed
                .SlideShowState = PollModels.Session.SlideShowStateEnumeration.PollingClosed
                Dispatcher.BeginInvoke(New ParameterizedThreadStart(AddressOf HandleHubPollingSessionHeaderChanged), DispatcherPriority.Normal, _ActivePollingSessionHeader)
            End With
        Catch ex As Exception
            HandleExceptionOnUiThread(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Show Response Indicator on the presenter end
    ''' </summary>
    ''' <param name="responseCount">int</param>
    ''' <remarks></remarks>
    Public Sub OnResponsesReceived(responseCount As Integer, overrideTotal As Boolean) Handles OperatorPollHubProxy.OnUpdateResponseCount
        Try
            If AppStateModel.PollingAppType = DorravoCloudVoteEnums.PollingAppType.ElectionsTownvote Then Exit Sub
            ' When overrideTotal is set, the count replaces the running total. Otherwise it is
            ' added to it. With a running total of 10, an override of 12 gives 12, while an
            ' override of 8 gives 8.
            If overrideTotal Then
                _ActivePollResponseCount = responseCount
            Else
                _ActivePollResponseCount += responseCount
            End If

            ' The lambda reads _ActivePollResponseCount when it runs on the UI thread, not when it
            ' is queued. If several updates arrive first, each queued call shows the latest total.
            Dispatcher.BeginInvoke(New ThreadStart(
                Sub()
                    Me.SlideShowViewerControlObj.PollingInfo.ShowResponseIndicator(Colors.Transparent, Colors.Transparent, _ActivePollResponseCount)
                End Sub), DispatcherPriority.Normal)
        Catch ex As Exception
            ' An explicit name is passed here, so CallerMemberName does not supply the label for
            ' this handler.
            HandleExceptionOnUiThread(ex, "OnResponseReceived")
        End Try

    End Sub

    ''' <summary>
    ''' Capture Screen and Saves the image to provided File name
    ''' </summary>
    ''' <param name="fileName">string</param>
    ''' <remarks></remarks>
    Private Sub CaptureScreen(fileName As String)
        Dim g As Graphics = Nothing
        ' Points the screen manager's current screen at the primary screen, so the capture always
        ' uses the primary display. This setting stays in the manager after the method returns.
        _MyScreenManager.CurrentScreen = _MyScreenManager.PrimaryScreen
        ' The bitmap takes the primary screen's width and height, cast to Integer, so a 1920 by
        ' 1080 screen gives a 1920 by 1080 image.
        Dim capturedBitmap = New Bitmap(CInt(_MyScreenManager.CurrentScreen.Width), CInt(_MyScreenManager.CurrentScreen.Height))

        Try
            g = Graphics.FromImage(capturedBitmap)
            ' Copies from the screen's top-left corner in desktop coordinates to pixel 0,0 of the
            ' bitmap, covering the full bitmap size.
            g.CopyFromScreen(_MyScreenManager.CurrentScreen.Left, _MyScreenManager.CurrentScreen.Top, 0, 0, capturedBitmap.Size)
            capturedBitmap.Save(fileName, System.Drawing.Imaging.ImageFormat.Jpeg)

        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)

        Finally
            g.Dispose()
            capturedBitmap.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Executes HandleException on Ui Thread, Adds caller name to the message being logged
    ''' </summary>
    ''' <param name="targetException">Exception</param>
    ''' <param name="CallerMessage">string</param>
    ''' <remarks></remarks>
    Public Sub HandleExceptionOnUiThread(targetException As Exception, <CallerMemberName()> Optional ByVal CallerMessage As String = "")
        ' The caller name becomes the message of a wrapper exception, with the original as its
        ' inner exception. Logging is then queued on the dispatcher instead of running on the
        ' calling thread.
        Dispatcher.BeginInvoke(New ParameterizedThreadStart(AddressOf HandleException), DispatcherPriority.Normal, New Exception(CallerMessage, targetException))
    End Sub
    ''' <summary>
    ''' Log Exceptions encountered in the app.
    ''' </summary>
    ''' <param name="targetException"></param>
    ''' <remarks></remarks>
    Public Sub HandleException(targetException As Exception, <CallerMemberName()> Optional ByVal CallerMessage As String = "")
        Try
            ' Errors thrown by the logger are swallowed, so a logging failure never escapes into
            ' the caller's own Catch block.
            _Loger.LogException(CallerMessage, targetException)
        Catch ex As Exception
        End Try

    End Sub
    Private Sub LogMessage(targetMessage As String)
        Try
            If _IsLoggingEnabled Then
                ' Despite the name, the message is shown in a modal message box, which blocks the
                ' UI thread until it is closed. Nothing is shown while logging is disabled.
                MsgBox(targetMessage)
            End If
        Catch ex As Exception
            HandleException(ex, "LogMessage()")
        End Try
    End Sub

#End Region
#Region " CONSTRUCTORS "
    Sub New(ByRef refMainWindow As MainWindow, ByRef startupParameters As String, isDemoMode As Boolean)
        Try
            _IsDemoMode = isDemoMode
            _RefMainWindow = refMainWindow
            ' Runs before InitializeComponent, so the main window's slide converter is released
            ' before this window builds its own UI.
            DisposeMainWindowPPT()
            _StartupParameters = startupParameters
            InitializeComponent()
            ' Settings, services and the slide show mode are set up first, because the polling
            ' manager and data stores below are created after them.
            InitializeApp()
            ' The hardware polling manager is always created offline. It keeps its files in the
            ' hidden folder that the paths locator resolves.
            HardwarePollingManagerObj = New HardwarePollingManager.HardwarePollingManager(isOffline:=True, HiddenFolderPath:=CloudVotePathsLocator.PathsLocator.GetFolderPath(CloudVotePathsLocator.PathsLocator.LocationNames.HardwarePollingManagerHiddenFolder), isDemoMode:=_IsDemoMode)
            If AppStateModel.PollingAppType = DorravoCloudVoteEnums.PollingAppType.ElectionsTownvote Then
                BaseIndicatorSetter()
                SaveScreenShotSettings()
            End If
            ' In demo mode the keypad response limit is capped at _MaxDemoModeKeypadResponses.
            If _IsDemoMode Then HardwarePollingManagerObj.MaxKeypadResponses = _MaxDemoModeKeypadResponses 'set the pooling manager max allowed responses
            ' The saved Ethernet id and IP are read from the lockbox and passed to the main
            ' election control.
            MyElectionMainAppUserControl.SetEthernetbase(CommonComponents.MyLockboxManager.GetString(LockboxKey_SaveEthernetId), CommonComponents.MyLockboxManager.GetString(LockboxKey_SaveEthernetIp))
            Dim singleVoteManager = New PollDataStore.InMenoryDataManagement.SingleVoteDataManager()
            Dim multiVoteManager = New PollDataStore.InMenoryDataManagement.MultiVoteDataManager()
            ' Both stores are in memory, so poll data held here lasts only as long as this window.
            SetDataManagers(singleVoteManager, multiVoteManager)
            SetPollingState(False, True, False)

        Catch ex As Exception
            ' Any failure stops the remaining setup steps, but the window is still constructed and
            ' the error is only logged.
            HandleException(ex, "New()")

        End Try
    End Sub
    '''This code saves screenshot setting based on the checkbox state in the minimum banner
    Public Sub SaveScreenShotSettings()
        Try
            If MyElectionAppUserControl IsNot Nothing Then
                ' The main window's checkbox value is copied to each election control that exists.
                ' A Nothing check skips any control that has not been created.
                MyElectionAppUserControl.ScreenShotSavingEnabled = _RefMainWindow.isSaveScreenshotsEnabled()
            End If
            If MyActiveElectionAppUserControl IsNot Nothing Then
                MyActiveElectionAppUserControl.ScreenShotSavingEnabled = _RefMainWindow.isSaveScreenshotsEnabled()
            End If
            If OperatorPanel IsNot Nothing Then
                If OperatorPanel.ElectionAppUserControl IsNot Nothing Then
                    OperatorPanel.ElectionAppUserControl.ScreenShotSavingEnabled = _RefMainWindow.isSaveScreenshotsEnabled()
                End If
            End If
            If VotingGrid IsNot Nothing Then
                If VotingGrid.VotingGridElectionAppUserControl IsNot Nothing Then
                    VotingGrid.VotingGridElectionAppUserControl.ScreenShotSavingEnabled = _RefMainWindow.isSaveScreenshotsEnabled()
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "SaveScreenShotSettings")
        End Try
    End Sub
    Private Sub DisposeMainWindowPPT()
        Try
            If _RefMainWindow.MyPPTXSlideToImageFileConvertor IsNot Nothing Then
                _RefMainWindow.MyPPTXSlideToImageFileConvertor.ClosePPTProcessSafely()
                _RefMainWindow.MyPPTXSlideToImageFileConvertor = Nothing
                ' After the reference is dropped, forcing a collection and waiting for finalizers
                ' lets the released converter's finalizers run before construction continues.
                GC.Collect() 'force garbage collection
                GC.WaitForPendingFinalizers() 'wait for all finalizers to complete before continuing
            End If
        Catch ex As Exception
            HandleException(ex, "DisposeMainWindowPPT")
        End Try
    End Sub
    ''' <summary>
    ''' Show End_Session view
    ''' </summary>
    ''' <param name="sessionKey"></param>
    ''' <remarks></remarks>
    Public Sub ShowEndSessionView(ByVal sessionKey As String)
        Try
            ' Only records the session key and raises ProcessLaterFlag, so the view change is
            ' deferred instead of happening here.
            _ParticipantValidationManager.ProcessLaterFlag = True
            _ShowEndSessionViewSessionKey = sessionKey
        Catch ex As Exception
            HandleException(ex, "ShowEndSessionView()")
        End Try
    End Sub

    Public Sub InitilizeContainerView()
        Try
            Dim lengthConverter As New GridLengthConverter()

            If CommonComponents.IsLicenseModeDemo Then
                ' These are star sizes, so in demo license mode the top row gets 5 parts of 100
                ' and the content row gets 95. Outside demo mode the top row is sized 0* and takes
                ' no height.
                Me.ContainerView.RowDefinitions(0).Height = lengthConverter.ConvertFromString("5*")
                Me.ContainerView.RowDefinitions(1).Height = lengthConverter.ConvertFromString("95*")
            Else
                Me.ContainerView.RowDefinitions(0).Height = lengthConverter.ConvertFromString("0*")
                Me.ContainerView.RowDefinitions(1).Height = lengthConverter.ConvertFromString("100*")
            End If
        Catch ex As Exception

            HandleException(ex, "InitilizeContainerView()")
        End Try
    End Sub
    Private Function IsAppAlreadyRunning() As Boolean
        Dim isAppRunning As Boolean = False
        Try
            ' UBound is the last index of the array, so a single matching process gives 0 and
            ' returns False. Two matching processes give 1 and return True.
            If UBound(Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)) > 0 Then
                isAppRunning = True
            End If
        Catch ex As Exception
            HandleException(ex, "IsAppAlreadyRunning()")
        End Try
        Return isAppRunning
    End Function

    Private Sub SetSlideShowType()
        Try
            ' Only MobilePolling can go online, and only when OnlineModeFlag is set and
            ' SetToOnline returns True. If SetToOnline returns False, no mode is applied at all.
            Select Case AppStateModel.PollingAppType

                Case DorravoCloudVoteEnums.PollingAppType.MobilePolling
                    If CommonComponents.appSettingsMod.OnlineModeFlag Then
                        If Me.SetToOnline = True Then
                            ' WebpadsOnly and BothKeypadsAndWebpads map to their own modes. Any
                            ' other audience device type falls back to keypads only.
                            Select Case CommonComponents.appSettingsMod.AudienceDeviceType
                                Case DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration.WebpadsOnly
                                    Me.SetToWebpadsOnly()
                                Case DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration.BothKeypadsAndWebpads
                                    Me.SetToBothKeypadsAndWebpads()
                                Case Else
                                    Me.SetToKeypadsOnly()
                            End Select
                        End If
                    Else
                        Me.SetToOffline()
                    End If
                Case DorravoCloudVoteEnums.PollingAppType.ElectionsTownvote, DorravoCloudVoteEnums.PollingAppType.Anywhere
                    Me.SetToOffline()
                Case Else
                    Me.SetToOffline()
            End Select
        Catch ex As Exception
            HandleException(ex, "SetSlideShowType")
        End Try
    End Sub
    Private Sub InitializeApp()
        Try
            ' Storage account and the folders slide images are imported through, before the stores are made.
            InitializeAppSettings()
            Me.tblAppVersionFooter.Text = "Copyright © 2015-" & Now.Year & " | Dorravo Interactive Solutions | v" & My.Application.Info.Version.ToString
            _AppVersionTag = My.Application.Info.Version.ToString
            Presenter.Title = String.Format("{0} v{1}", My.Application.Info.ProductName, _AppVersionTag)
            Me.SlideShowSetupViewFooterMessage.Text = "Copyright © 2015-" & Now.Year & " - Dorravo Interactive Solutions - v" & _AppVersionTag
            ' Command-line parameters are read before the slide show type is chosen and before the
            ' layout, storage and services are initialized.
            InterpretCommandLineParameters()
            SetSlideShowType()

            ' The Anywhere app type gets the glass layout, and every other type gets the slide
            ' deck layout.
            Select Case AppStateModel.PollingAppType
                Case DorravoCloudVoteEnums.PollingAppType.Anywhere
                    InitializeAppLookForGlass()

                Case Else
                    InitializeAppLookForSlideDeck()
            End Select
            ' Local storage and local services are started before cloud services, and local
            ' authentication runs only after all three are started.
            InitializeLocalStorage()
            InitializeLocalServices()
            InitializeCloudServices()
            CommonComponents.LocalAuthenticate("")
            ' Removing the handler before adding it keeps a single subscription on this shared
            ' event, even if InitializeApp runs more than once.
            RemoveHandler ParticipantViewModel.ValidationEnforced, AddressOf OnParticipantValidationEnforced
            AddHandler ParticipantViewModel.ValidationEnforced, AddressOf OnParticipantValidationEnforced


            ' The viewer control is set up after all services are started. The spinner is turned
            ' off only after that, once setup has finished.
            SetupSlideShowViewerControl()
            DisableSpinner()

        Catch ex As Exception
            HandleException(ex, "InitializeApp()")

        End Try
    End Sub


#End Region


End Class
End Namespace
