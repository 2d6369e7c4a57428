' Drives the floating operator panel and the slide-show appearance settings for the AppScreen
' window. InitializeOperatorView wires the slide-control events and button images.
' UpdateOperatorView turns the session header's slide type and polling state into button states.
' Mouse enter and leave change the panel's opacity and start its show or hide storyboards, and
' mouse down, move and up drag the panel through a translate transform. Each settings handler
' either stores the choice in MyLockboxManager under a string key, or writes it into
' _ActiveTemplateSession.TemplateSettings and redraws. EndSlideShowWithoutSave tears a session
' down according to the app type.
Imports System.DirectoryServices
Imports System.Net.Http
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Collections.ObjectModel
Imports ARModels
Imports PollModels
Imports Microsoft.AspNetCore.SignalR.Client
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports PollServiceLibrary
Imports QRCoder
Imports CloudVoteLEDMatrixSettings
Imports LoggingLibrary
Imports EZVOTEConnect.DorravoCloudVoteEnums

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Window

    ''' <summary>
    ''' Joined straight onto image file names such as "NextSlide.png" with no separator added, so
    ''' the value needs its own trailing path separator.
    ''' </summary>
    Private _ResouresPackRootPath As String
    ''' <summary>
    ''' Set on mouse down and cleared on release, so mouse moves drag the panel only while a button
    ''' is held over it.
    ''' </summary>
    Private _IsDragging As Boolean
    ''' <summary>
    ''' Pointer position at mouse down, measured in OperatorView's own coordinates, not the
    ''' window's.
    ''' </summary>
    Private _DragOriginPoint As Point

    ''' <summary>
    ''' Created with the window, unlike _LateComersViewModels, which starts as Nothing until it is
    ''' assigned elsewhere.
    ''' </summary>
    Private _ParticipantViewModels As New ObservableCollection(Of ParticipantViewModel)
    ''' <summary>
    ''' Holds the integer value of the NumberOfAnswersEnumeration last chosen in SetNumberOfAnswers.
    ''' </summary>
    Private _NumberOfAnswers As Integer

    ''' <summary>
    ''' Can be Nothing, which is why DiscardCloudVoteDesktopData checks it before clearing.
    ''' </summary>
    Private _LateComersViewModels As ObservableCollection(Of ParticipantViewModel)


    ''' <summary>
    ''' Removing each handler before adding it means repeated calls leave one subscription per event
    ''' instead of stacking duplicates, since RemoveHandler on a handler that is not attached does
    ''' nothing.
    ''' </summary>
    Private Sub InitializeOperatorView()

        Try

            RemoveHandler MySlideShowPollingControl.OnPreviousSlide, AddressOf OnPreviousSlide
            AddHandler MySlideShowPollingControl.OnPreviousSlide, AddressOf OnPreviousSlide
            RemoveHandler MySlideShowPollingControl.OnNextSlide, AddressOf OnNextSlide
            AddHandler MySlideShowPollingControl.OnNextSlide, AddressOf OnNextSlide
            RemoveHandler MySlideShowPollingControl.OnOpenPolling, AddressOf OnOpenPolling
            AddHandler MySlideShowPollingControl.OnOpenPolling, AddressOf OnOpenPolling
            RemoveHandler MySlideShowPollingControl.OnClosePolling, AddressOf OnClosePolling
            AddHandler MySlideShowPollingControl.OnClosePolling, AddressOf OnClosePolling
            ' Close-and-next shares the OnNextSlide handler with the plain next-slide event, so
            ' both raise the same slide advance.
            RemoveHandler MySlideShowPollingControl.OnCloseNextSlide, AddressOf OnNextSlide
            AddHandler MySlideShowPollingControl.OnCloseNextSlide, AddressOf OnNextSlide

            ' The four button images come from the resource pack folder, so changing
            ' _ResouresPackRootPath changes the images on the next call.
            MySlideShowPollingControl.SetPreviousSlideButtonImage(_ResouresPackRootPath & "PreviousSlide.png")
            MySlideShowPollingControl.SetNextSlideButtonImage(_ResouresPackRootPath & "NextSlide.png")
            MySlideShowPollingControl.SetOpenPollingButtonImage(_ResouresPackRootPath & "OpenPollingWhite.png")
            MySlideShowPollingControl.SetClosePollingButtonImage(_ResouresPackRootPath & "ClosePollingWhite.png")

        Catch ex As Exception
            HandleException(ex, "InitializeOperatorView()")
        End Try

    End Sub
    Private Sub ShowOperatorView()

        Try
            OperatorView.Opacity = 1
        Catch ex As Exception
            HandleException(ex, "ShowOperatorView()")
        End Try

    End Sub
    ''' <summary>
    ''' A Nothing header puts the control in the Ready layout with the last three flags True. A
    ''' non-null header is first split by slide type and then, for the remaining types, by polling
    ''' state.
    ''' </summary>
    Private Sub UpdateOperatorView(targetPollingSessionHeader As PollModels.SessionHeader)
        Try
            If targetPollingSessionHeader IsNot Nothing Then

                ' Always True here; it is kept as a variable so both closed-state calls pass the
                ' same value.
                Dim canEnableQanda As Boolean = True
                Dim canEnableNextSlide As Boolean = True

                ' With no slide deck there is nothing to advance to, so the next-slide button
                ' stays off in every layout below.
                If _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.NoSlideDeck Then
                    canEnableNextSlide = False
                End If

                ' These five slide types always get the Closed layout, whatever their polling
                ' state. For example, a Keypad slide whose PollingState is Open still shows closed
                ' controls, while a slide of any other type that is Open gets
                ' SetSlideShowStateToPollOpen.
                Select Case targetPollingSessionHeader.ActivePollSlideType
                    Case PollModels.Slide.SlideTypeEnumeration.Keypad,
                    PollModels.Slide.SlideTypeEnumeration.LongAnswers,
                    PollModels.Slide.SlideTypeEnumeration.AutoLongAnswers,
                    PollModels.Slide.SlideTypeEnumeration.AutoMultipleChoice,
                    PollModels.Slide.SlideTypeEnumeration.TrueFalse
                        MySlideShowPollingControl.SetSlideShowStateToPollClosed(False, False, False, False, canEnableQanda, canEnableNextSlide)
                    Case Else
                        ' A PollingState outside Ready, Open and Closed matches no case, so the
                        ' control keeps its current layout.
                        Select Case targetPollingSessionHeader.PollingState
                            Case PollModels.Session.PollingStateEnumeration.Ready
                                MySlideShowPollingControl.SetSlideShowStateToPollReady(False, False, True, False, canEnableNextSlide)
                            Case PollModels.Session.PollingStateEnumeration.Open
                                MySlideShowPollingControl.SetSlideShowStateToPollOpen(False)
                            Case PollModels.Session.PollingStateEnumeration.Closed
                                MySlideShowPollingControl.SetSlideShowStateToPollClosed(False, False, False, False, canEnableQanda, canEnableNextSlide)
                        End Select
                End Select

            Else
                MySlideShowPollingControl.SetSlideShowStateToPollReady(False, False, True, True, True)
            End If
        Catch ex As Exception
            HandleException(ex, "UpdateOperatorView()")
        End Try

    End Sub
    ''' <summary>
    ''' Dims the panel to 0.5 when polling is Ready and to 0.8 when it is Open or Closed. Any other
    ''' state leaves the opacity unchanged. It reads _ActivePollingSessionHeader without a null
    ''' check, so it needs an active header.
    ''' </summary>
    Private Sub HideOperatorView()

        Try
            If _ActivePollingSessionHeader.PollingState = PollModels.Session.PollingStateEnumeration.Ready Then
                OperatorView.Opacity = 0.5
            ElseIf _ActivePollingSessionHeader.PollingState = PollModels.Session.PollingStateEnumeration.Open Then
                OperatorView.Opacity = 0.8
            ElseIf _ActivePollingSessionHeader.PollingState = PollModels.Session.PollingStateEnumeration.Closed Then
                OperatorView.Opacity = 0.8
            End If
        Catch ex As Exception
            HandleException(ex, "HideOperatorView()")
        End Try

    End Sub
    ''' <summary>
    ''' The hide storyboard is stopped before the panel is shown, so a fade already running cannot
    ''' dim the panel again while the pointer is over it.
    ''' </summary>
    Private Sub OnMouseEnterOperatorView()

        Try

            StopHideOperatorPollingControlsStoryboard()
            ShowOperatorView()

        Catch ex As Exception
            HandleException(ex, "OnMouseEnterOperatorView()")
        End Try

    End Sub
    ''' <summary>
    ''' Dims the panel first. It then starts the hide storyboard only when polling is Ready or there
    ''' is no header, so open or closed polls keep their controls on screen.
    ''' </summary>
    Private Sub OnMouseLeaveOperatorView()

        Try

            HideOperatorView()

            If _ActivePollingSessionHeader IsNot Nothing Then

                Select Case _ActivePollingSessionHeader.PollingState
                    Case PollModels.Session.PollingStateEnumeration.Open

                    Case PollModels.Session.PollingStateEnumeration.Closed

                    Case PollModels.Session.PollingStateEnumeration.Ready
                        BeginHideOperatorPollingControlsStoryboard()
                End Select
            Else
                BeginHideOperatorPollingControlsStoryboard()
            End If

        Catch ex As Exception
            HandleException(ex, "OnMouseLeaveOperatorView()")
        End Try

    End Sub
    Private Sub OnMouseEnterOperatorTab()

        Try

            BeginShowOperatorPollingControlsStoryboard()

        Catch ex As Exception
            HandleException(ex, "OnMouseEnterOperatorTab()")
        End Try

    End Sub
    Private Sub OnMouseLeaveOperatorTab()

    End Sub
    ''' <summary>
    ''' Mouse capture keeps move and release events coming to the panel even when the pointer leaves
    ''' it during a fast drag.
    ''' </summary>
    Private Sub OnOperatorViewClicked(sender As Object, targetMouseButtonEventArgs As MouseButtonEventArgs)

        Try
            _IsDragging = True
            _DragOriginPoint = targetMouseButtonEventArgs.GetPosition(Me.OperatorView)
            OperatorView.CaptureMouse()
        Catch ex As Exception
            HandleException(ex, "OnOperatorViewClicked()")
        End Try

    End Sub
    Private Sub OnOperatorViewMoving(sender As Object, targetMouseEventArgs As MouseEventArgs)

        Try
            If _IsDragging = True Then
                DragOperatorView(targetMouseEventArgs)
            End If
        Catch ex As Exception
            HandleException(ex, "OnOperatorViewMoving()")
        End Try

    End Sub
    ''' <summary>
    ''' The pointer offset from the drag origin is added to the panel's translation. For example,
    ''' with the origin at (10,10), a pointer at (15,12) and a transform at (100,40), the transform
    ''' becomes (105,42). Because the panel moves with the pointer, the next reading starts again
    ''' near (10,10), so each move adds only its own small step.
    ''' </summary>
    Private Sub DragOperatorView(targetMouseEventArgs As MouseEventArgs)

        Try
            Dim position = targetMouseEventArgs.GetPosition(Me.OperatorView)
            Dim newX = Me.OperatorViewTranslateTransform.X + (position.X - _DragOriginPoint.X)
            Dim newY = Me.OperatorViewTranslateTransform.Y + (position.Y - _DragOriginPoint.Y)

            OperatorViewTranslateTransform.X = newX
            OperatorViewTranslateTransform.Y = newY
        Catch ex As Exception
            HandleException(ex, "DragOperatorView()")
        End Try

    End Sub
    ''' <summary>
    ''' Clearing the flag before releasing capture stops any late move event from dragging the
    ''' panel.
    ''' </summary>
    Private Sub OnOperatorViewReleased(sender As Object, e As MouseButtonEventArgs)

        Try
            _IsDragging = False
            OperatorView.ReleaseMouseCapture()
        Catch ex As Exception
            HandleException(ex, "OnOperatorViewReleased()")
        End Try

    End Sub
    ''' <summary>
    ''' Only stores the style name under "SlideShowViewerControlBackgroundStyle"; nothing on screen
    ''' is redrawn here.
    ''' </summary>
    Private Sub SetBackgroundStyle(targetBackgroundStyle As SlideShowSetupControl.Enums.BackgroundStyleEnumeration)

        Try
            MyLockboxManager.PutString("SlideShowViewerControlBackgroundStyle", targetBackgroundStyle.ToString())

        Catch ex As Exception
            HandleException(ex)
        End Try

    End Sub
    ''' <summary>
    ''' The color is stored first so that ApplySlideShowForegroundColor can read it back. While a
    ''' template session with settings exists, though, the template's MessageFontColor wins and the
    ''' stored color does not show.
    ''' </summary>
    Private Sub AnywhereForegroundColorSelected_Handler(targetForegroundColor As Color)
        Try
            MyLockboxManager.PutString("SlideShowViewerControlForegroundColor", targetForegroundColor.ToString())
            ApplySlideShowForegroundColor()
        Catch ex As Exception
            HandleException(ex, "AnywhereForegroundColorSelected_Handler")
        End Try
    End Sub

    ''' <summary>
    ''' Needs _ActiveTemplateSession to be set, because its SessionKey is read with no null check.
    ''' </summary>
    Private Sub SlideShowSetupSetFilters_Handler()
        Try
            InitializeSetFilters(_ActiveTemplateSession.SessionKey)
        Catch ex As Exception
            HandleException(ex, "SlideShowSetupSetFilters_Handler")
        End Try
    End Sub

    ''' <summary>
    ''' Mobile polling keeps its color in the template settings rather than in the lockbox. If there
    ''' is no template session, the color is dropped and the apply step falls back to the stored or
    ''' Gold color.
    ''' </summary>
    Private Sub MobileForegroundColorSelected_Handler(targetForegroundColor As Color)
        Try

            If _ActiveTemplateSession IsNot Nothing Then
                If _ActiveTemplateSession.TemplateSettings IsNot Nothing Then
                    _ActiveTemplateSession.TemplateSettings.MessageFontColor = targetForegroundColor.ToString()
                End If
            End If

            ApplySlideShowForegroundColor()
        Catch ex As Exception
            HandleException(ex, "MobileForegroundColorSelected_Handler")
        End Try
    End Sub

    ''' <summary>
    ''' Syncs the setup control's color picker with the current source. With template settings, the
    ''' mobile control gets MessageFontColor. Otherwise the Anywhere control gets the stored color,
    ''' or Gold when the key is empty or whitespace.
    ''' </summary>
    Private Sub SetSlideShowSetupForegroundColor()
        Try
            If _ActiveTemplateSession IsNot Nothing AndAlso _ActiveTemplateSession.TemplateSettings IsNot Nothing Then
                MobilePollingSlideShowSetupControl.GeneralSettings.SetForegroundColor(ColorConverter.ConvertFromString(_ActiveTemplateSession.TemplateSettings.MessageFontColor))
            Else

                Dim SlideShowViewerControlForegroundColorString As String = MyLockboxManager.GetString("SlideShowViewerControlForegroundColor")
                Dim SlideShowViewerControlForegroundColor As Color = Colors.Gold
                If Not String.IsNullOrWhiteSpace(SlideShowViewerControlForegroundColorString) Then SlideShowViewerControlForegroundColor = ColorConverter.ConvertFromString(SlideShowViewerControlForegroundColorString)
                AnywherePollingSlideShowSetupControl.GeneralSettings.SetForegroundColor(SlideShowViewerControlForegroundColor)
            End If
        Catch ex As Exception
            HandleException(ex, "SetSlideShowForegroundColor")
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same source order as SetSlideShowSetupForegroundColor: template MessageFontColor
    ''' first, then the lockbox value, then Gold. It applies the result to the info, result,
    ''' response grid and message parts of the viewer.
    ''' </summary>
    Private Sub ApplySlideShowForegroundColor()
        Try
            Dim SlideShowViewerControlForegroundColor As Color = Colors.Gold

            If _ActiveTemplateSession IsNot Nothing AndAlso _ActiveTemplateSession.TemplateSettings IsNot Nothing Then
                Me.SlideShowViewerControlObj.PollingInfo.ForegroundColor = ColorConverter.ConvertFromString(_ActiveTemplateSession.TemplateSettings.MessageFontColor)
                Me.SlideShowViewerControlObj.PollingResult.ForegroundColor = ColorConverter.ConvertFromString(_ActiveTemplateSession.TemplateSettings.MessageFontColor)
                Me.SlideShowViewerControlObj.ResponseGrid.ForegroundColor = ColorConverter.ConvertFromString(_ActiveTemplateSession.TemplateSettings.MessageFontColor)
                Me.SlideShowViewerControlObj.Message.ForegroundColor = ColorConverter.ConvertFromString(_ActiveTemplateSession.TemplateSettings.MessageFontColor)
            Else
                Dim SlideShowViewerControlForegroundColorString As String = MyLockboxManager.GetString("SlideShowViewerControlForegroundColor")
                If Not String.IsNullOrWhiteSpace(SlideShowViewerControlForegroundColorString) Then SlideShowViewerControlForegroundColor = ColorConverter.ConvertFromString(SlideShowViewerControlForegroundColorString)
                SlideShowViewerControlObj.PollingInfo.ForegroundColor = SlideShowViewerControlForegroundColor
                SlideShowViewerControlObj.PollingResult.ForegroundColor = SlideShowViewerControlForegroundColor
                SlideShowViewerControlObj.ResponseGrid.ForegroundColor = SlideShowViewerControlForegroundColor
                SlideShowViewerControlObj.Message.ForegroundColor = SlideShowViewerControlForegroundColor
            End If
        Catch ex As Exception
            HandleException(ex, "ApplySlideShowForegroundColor")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the style into three places, the audience view, the Anywhere setup control and the
    ''' template settings, and then refreshes the viewer. It needs both _ActivePollingSessionHeader
    ''' and _ActiveTemplateSession with its TemplateSettings to be set.
    ''' </summary>
    Private Sub SetBackgroundStyleMobilePolling(targetBackgroundStyle As SlideShowSetupControl.Enums.BackgroundStyleEnumeration)
        Try
            _ActivePollingSessionHeader.AudienceView.BackgroundStyle = targetBackgroundStyle
            AnywherePollingSlideShowSetupControl.GeneralSettings.SetBackgroundStyle(targetBackgroundStyle)
            _ActiveTemplateSession.TemplateSettings.BackgroundStyle = targetBackgroundStyle
            UpdateSlideShowViewerProperties(_ActivePollingSessionHeader)
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the enum name, for example "Pie", under "SlideShowViewerControlChartType".
    ''' </summary>
    Private Sub SetChartType(targetChartType As SlideShowSetupControl.Enums.ChartTypeEnumeration)
        Try
            MyLockboxManager.PutString("SlideShowViewerControlChartType", targetChartType.ToString())
        Catch ex As Exception
            HandleException(ex, "SetChartType()")
        End Try
    End Sub

    ''' <summary>
    ''' Turns the enum into the lowercase string kept in the template. Bar becomes "bar", Column
    ''' "column" and Pie "pie", while None and any other value both become "none". TemplateSettings
    ''' is assumed non-null once a template session exists.
    ''' </summary>
    Private Sub MobilePollingSetChartType(targetChartType As SlideShowSetupControl.Enums.ChartTypeEnumeration)
        Try
            If _ActiveTemplateSession IsNot Nothing Then
                Select Case targetChartType
                    Case SlideShowSetupControl.Enums.ChartTypeEnumeration.Bar
                        _ActiveTemplateSession.TemplateSettings.DefaultChartType = "bar"
                    Case SlideShowSetupControl.Enums.ChartTypeEnumeration.Column
                        _ActiveTemplateSession.TemplateSettings.DefaultChartType = "column"
                    Case SlideShowSetupControl.Enums.ChartTypeEnumeration.Pie
                        _ActiveTemplateSession.TemplateSettings.DefaultChartType = "pie"
                    Case SlideShowSetupControl.Enums.ChartTypeEnumeration.None
                        _ActiveTemplateSession.TemplateSettings.DefaultChartType = "none"
                    Case Else
                        _ActiveTemplateSession.TemplateSettings.DefaultChartType = "none"
                End Select
                ' Redraws the chart at once from the active header, so the new chart type shows
                ' without waiting for new results.
                UpdateGraph(_ActivePollingSessionHeader)
            End If
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the enum name under "SlideShowViewerControlChartValueType"; the mobile version below
    ''' keeps the enum itself in the template.
    ''' </summary>
    Private Sub SetChartValueType(targetChartValueType As SlideShowSetupControl.Enums.ChartValueTypeEnumeration)

        Try
            MyLockboxManager.PutString("SlideShowViewerControlChartValueType", targetChartValueType.ToString())
        Catch ex As Exception
            HandleException(ex, "SetChartValueType()")
        End Try

    End Sub

    ''' <summary>
    ''' Does nothing without a template session. Otherwise it writes the enum directly and redraws
    ''' through UpdateGraph.
    ''' </summary>
    Private Sub MobilePollingSetChartValueType(targetChartValueType As SlideShowSetupControl.Enums.ChartValueTypeEnumeration)

        Try
            If _ActiveTemplateSession IsNot Nothing Then
                _ActiveTemplateSession.TemplateSettings.ChartValueType = targetChartValueType
                UpdateGraph(_ActivePollingSessionHeader)
            End If

        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub

    ''' <summary>
    ''' Stores the label type name under "SlideShowViewerControlChartLabelType".
    ''' </summary>
    Private Sub SetChartLabelType(chartLabelTypeSelected As SlideShowSetupControl.Enums.ChartLabelTypeEnumeration)

        Try
            MyLockboxManager.PutString("SlideShowViewerControlChartLabelType", chartLabelTypeSelected.ToString())
        Catch ex As Exception
            HandleException(ex, "SetChartValueType()")
        End Try

    End Sub

    ''' <summary>
    ''' Like MobilePollingSetChartValueType, it writes into the template and redraws only when a
    ''' template session exists.
    ''' </summary>
    Private Sub MobilePollingSetChartLabelType(chartLabelTypeSelected As SlideShowSetupControl.Enums.ChartLabelTypeEnumeration)

        Try
            If _ActiveTemplateSession IsNot Nothing Then
                _ActiveTemplateSession.TemplateSettings.ChartLabelType = chartLabelTypeSelected
                UpdateGraph(_ActivePollingSessionHeader)
            End If

        Catch ex As Exception
            HandleException(ex, "MobilePollingSetChartLabelType")
        End Try

    End Sub

    ''' <summary>
    ''' Stores the enum's numeric value, converted to text, rather than its name, unlike the other
    ''' keys in this class.
    ''' </summary>
    Private Sub AnywherePleaseVoteNowPositionSelected_Handler(position As SlideShowSetupControl.Enums.PleaseVoteNowPosition)

        Try
            MyLockboxManager.PutString("PleaseVoteNowPosition", CInt(position))
        Catch ex As Exception
            HandleException(ex, "AnywherePleaseVoteNowPositionSelected_Handler")
        End Try

    End Sub
    ''' <summary>
    ''' Changes only the template setting. Nothing is redrawn here, so the new position shows the
    ''' next time the viewer reads the template.
    ''' </summary>
    Private Sub MobilePleaseVoteNowPositionSelected_Handler(position As SlideShowSetupControl.Enums.PleaseVoteNowPosition)

        Try
            If _ActiveTemplateSession IsNot Nothing Then
                If _ActiveTemplateSession.TemplateSettings IsNot Nothing Then
                    _ActiveTemplateSession.TemplateSettings.PleaseVoteNowPosition = position
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "MobilePleaseVoteNowPositionSelected_Handler")
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the integer value in memory and the enum name in the lockbox, so the two forms differ.
    ''' For example, a member with value 4 is stored as its name, not as "4".
    ''' </summary>
    Private Sub SetNumberOfAnswers(targetNumberOfAnswers As SlideShowSetupControl.Enums.NumberOfAnswersEnumeration)

        Try
            _NumberOfAnswers = targetNumberOfAnswers
            MyLockboxManager.PutString("SlideShowViewerControlNumberOfAnswers", targetNumberOfAnswers.ToString())
        Catch ex As Exception
            HandleException(ex)
        End Try

    End Sub
    Private Sub OnShowSettings()

        Try
            ShowLongOperationPopup(NameOf(SettingsPopup))
        Catch ex As Exception
            HandleException(ex, "OnShowSettings()")
        End Try

    End Sub
    Private Sub SettingsDoneButton_Click()

        Try
            HidePopup()
        Catch ex As Exception
            HandleException(ex, "SettingsDoneButton_Click()")
        End Try

    End Sub
    ''' <summary>
    ''' Returns True when either collection has any items and False only when both are empty. Any
    ''' exception, including the one raised when _LateComersViewModels is Nothing, also gives False.
    ''' </summary>
    Private Function IsParticipantsViewModelPopulated() As Boolean

        Dim retval As Boolean = False

        Try

            If _ParticipantViewModels.Count = 0 AndAlso _LateComersViewModels.Count = 0 Then
                retval = False
            Else
                retval = True
            End If

        Catch ex As Exception
            retval = False
            HandleException(ex, "IsLateComersPopulatedYet()")
        End Try

        Return retval

    End Function

    ''' <summary>
    ''' For online shows, the popup is opened with an empty name, and the hub session is deactivated
    ''' only when a header is active. For offline shows, the polling timer is stopped before the
    ''' local session data is discarded and the late comers are cleared.
    ''' </summary>
    Private Sub DiscardCloudVoteDesktopData()
        Try
            Select Case _SlideShowType
                Case SlideShowTypeEnumeration.Online
                    ShowLongOperationPopup("")
                    If (_ActivePollingSessionHeader IsNot Nothing) Then
                        HubDeactivatePollingSession()
                    End If

                Case SlideShowTypeEnumeration.Offline
                    If (OfflinePollingTimer IsNot Nothing) Then
                        OfflinePollingTimer.Stop()
                    End If
                    _MyLocalPollService.DiscardCurrentSessionData(MyLocalCredential)
                    If (_LateComersViewModels IsNot Nothing) Then
                        _LateComersViewModels.Clear()
                    End If
            End Select
        Catch ex As Exception
            HandleException(ex, "DiscardCloudVoteDesktopData()")
        End Try

    End Sub

    ''' <summary>
    ''' Hides the join code and the settings panes and drops Topmost from the presenter. It then
    ''' discards data in the way that fits the app type, with the three cloud types sharing
    ''' DiscardCloudVoteDesktopData. The timeline overlay, the current list, hardware polling and
    ''' app polling state are reset last.
    ''' </summary>
    Private Sub EndSlideShowWithoutSave()

        Try
            HideJoinCodeView()
            _PresenterViewModelObj.ShowMobilePollingSettings = False
            _PresenterViewModelObj.ShowAnywherePollingSettings = False
            ' The full-height tutorial setting is turned on only when the step-by-step view is not
            ' showing.
            If _PresenterViewModelObj.ShowStepByStepView = False Then
                _PresenterViewModelObj.ShowFullHeightTutorialSetting = True
            End If

            Presenter.Topmost = False

            ' An app type outside the listed cases discards no session data but still goes through
            ' the resets below.
            Select Case AppStateModel.PollingAppType
                Case PollingAppType.MobilePolling, PollingAppType.Anywhere, PollingAppType.Timeline
                    DiscardCloudVoteDesktopData()
                Case PollingAppType.GameTrivia
                    MyTriviaGameAppUserControl.DiscardPollingSession()
                Case PollingAppType.GameScholar
                    MyScholarGameAppUserControl.DiscardPollingSession()
                Case PollingAppType.GameCategories
                    MyCategoryGameAppUserControl.DiscardPollingSession()

            End Select

            SlideShowViewerControlObj.TimelineOverlay.HideNReset()
            ClearCurrentPl()

            CloseHardwarePolling()
            ResetAppPollingState()

        Catch ex As Exception
            HandleException(ex, "EndSlideShowWithoutSave()")
        End Try

    End Sub
    ''' <summary>
    ''' Shows the list of stored sessions and fills it through DisplayPollSessions each time the
    ''' view is opened.
    ''' </summary>
    Private Sub ShowManageDataView()

        Try
            LocalPolledSessionsView.Visibility = Visibility.Visible
            DisplayPollSessions()
        Catch ex As Exception
            HandleException(ex, "ShowManageDataView()")
        End Try

    End Sub
    ''' <summary>
    ''' Collapses the stored-sessions list; nothing is cleared, so reopening it refills the list
    ''' from scratch.
    ''' </summary>
    Private Sub ShowNewPollView()

        Try
            LocalPolledSessionsView.Visibility = Visibility.Collapsed
        Catch ex As Exception
            HandleException(ex, "ShowNewPollView()")
        End Try

    End Sub
End Class
End Namespace
