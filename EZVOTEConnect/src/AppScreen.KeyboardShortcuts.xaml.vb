' Routes the presenter window's keystrokes to the election, voting-grid, operator-panel and game
' controls, and keeps an allow-list of keys that gates the window's own slideshow navigation.
' Presenter_KeyDown is the entry point. For the elections app type it asks GetShortCutCase to sort
' the key into a named case and acts on that case. For game app types it forwards the key to the
' matching game control. Both then fall through to the _EnabledKeys check and the navigation
' Select. SetKeyboardState rebuilds that allow-list from the slideshow state and records the
' state, so EnableKeyboardState can restore the list after DisableKeyboardState empties it.
' PopulateParticipantGroupMappingDict separately maps each participant to the answer they gave on
' the poll behind a timeline slide's filter.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Markup
Imports EZVOTEConnect.DorravoCloudVoteEnums
Imports PollModels

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Window
    Implements IDisposable
    Implements IComponentConnector

#Region "Methods - Private"

    ''' <summary>
    ''' Rebuilds _ParticipantGroupMappingDict for one timeline slide, keyed by participant key and
    ''' valued with the answer text that participant chose on the filter poll. If no filter, slide
    ''' or poll matches, the map stays empty and _ActiveFilterSlidePollOrdinal stays -1.
    ''' </summary>
    Private Sub PopulateParticipantGroupMappingDict(timelineSlideOrdinal As Integer)
        Try
            Me._ParticipantGroupMappingDict.Clear()

            ' Reset before the lookup so that any early miss leaves -1 to mean no active filter
            ' poll.
            Me._ActiveFilterSlidePollOrdinal = -1
            Dim filteredTimelineFilters As List(Of TimelineFilter) = Nothing

            ' When _TempTimelineFilters is set it replaces the template session's filters as the
            ' source.
            If Me._TempTimelineFilters Is Nothing Then
                filteredTimelineFilters = (From tlFilters In Me._ActiveTemplateSession.TimelineFilters
                                           Where tlFilters.TimelineSlideOrdinal = timelineSlideOrdinal
                                           Select tlFilters).ToList()
            Else
                filteredTimelineFilters = (From tlFilters In Me._TempTimelineFilters
                                           Where tlFilters.TimelineSlideOrdinal = timelineSlideOrdinal
                                           Select tlFilters).ToList()
            End If

            ' Get the first filtered slide with a poll
            ' Execute the query
            Dim filteredSlide As Slide = Nothing

            ' Only the first filter for this slide ordinal is used; any later ones are ignored.
            If filteredTimelineFilters.Count > 0 Then
                ' Takes slides tied to that filter's ID whose SlideTypeID equals 1; the first such
                ' slide, if any, supplies the poll ordinal.
                Dim topicFilters = (From sld In Me._ActivePollingSession.Slides
                                    Where sld.TimelineFilterID = filteredTimelineFilters(0).ID And sld.SlideTypeID = 1
                                    Select sld)

                If topicFilters.Count > 0 Then
                    filteredSlide = topicFilters(0)
                End If

                If filteredSlide IsNot Nothing AndAlso Me._ActivePollingSession.Polls.Count > 0 Then
                    ' Only the Official response collection of the filter slide's poll is read
                    ' from the local data store.
                    Dim filteredPollResponses = Me._MyLocalPollService.GetPollResponsesFromDataStore(CommonComponents.MyLocalCredential.SubscriptionKey, CStr(CommonComponents.MyLocalCredential.WebAppID), Me._ActivePollingSession.SessionKey, filteredSlide.PollOrdinal, Slide.ResponseCollectionTypeEnumeration.Official, False)
                    Me._ActiveFilterSlidePollOrdinal = filteredSlide.PollOrdinal

                    ' PollOrdinal and SlideOrdinal are one-based, so each is reduced by one to
                    ' index the lists: poll ordinal 3 reads Polls(2), and if that poll's
                    ' SlideOrdinal is 5 the topic is Slides(4).
                    Dim filteredTopic = Me._ActivePollingSession.Slides(Me._ActivePollingSession.Polls(filteredSlide.PollOrdinal - 1).SlideOrdinal - 1)

                    For Each response As Response In filteredPollResponses
                        ' Leading zeros are stripped from the key, so "000123" is stored as "123".
                        ' A key that repeats after trimming makes Add throw, the catch passes the
                        ' error to HandleException, and the map is left partly filled.
                        Me._ParticipantGroupMappingDict.Add(response.ParticipantKey.TrimStart("0"c), CommonComponents.GetAnswerText(filteredTopic.Question.Answers, response.SelectedAnswerOrdinal))
                    Next
                End If
            End If

        Catch ex As Exception
            Me.HandleException(ex, Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the D key. The text is cleared first. The banner is hidden once the cloud update
    ''' status is Updated or the step-by-step view is showing. Demo mode then forces "Demo Mode" to
    ''' show. With Shift also held in demo mode, that forced True is flipped to False, so Shift+D
    ''' hides the banner and plain D shows it.
    ''' </summary>
    Private Sub SetTopBannerMessage()
        Try
            _PresenterViewModelObj.TopBannerMsgText = String.Empty

            ' When neither condition holds, ShowTopBannerMsg keeps whatever value it already had.
            If CommonComponents.CloudServerUpdateStatus = CloudServerUpdateStatusEnum.Updated OrElse _PresenterViewModelObj.ShowStepByStepView Then
                _PresenterViewModelObj.ShowTopBannerMsg = False
            End If

            If _IsDemoMode Then
                _PresenterViewModelObj.ShowTopBannerMsg = True
                _PresenterViewModelObj.TopBannerMsgText = "Demo Mode"
                MyElectionMainAppUserControl.IsDemoMode = True
            End If

            If IsShiftKeyPressed() AndAlso _IsDemoMode Then
                _PresenterViewModelObj.ShowTopBannerMsg = Not _PresenterViewModelObj.ShowTopBannerMsg
            End If

        Catch ex As Exception
            Me.HandleException(ex, Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Public entry for the voting grid's shortcuts; keys are passed on only while that grid's
    ''' control is polling and are otherwise dropped.
    ''' </summary>
    Public Sub HandleVotingGridShortcutKeys(pressedKey As Object)
        If Me.VotingGrid.VotingGridElectionAppUserControl.IsPolling Then
            Me.VotingGrid.VotingGridElectionAppUserControl.HandleKeyDownEvent(pressedKey)
        End If
    End Sub

    ''' <summary>
    ''' Chooses which election control receives a key. Space is dropped in projector view while
    ''' reviewing. C goes to both the voting grid and the election control. Left and Right go to one
    ''' control depending on projector view. During polling, any other key goes to the election
    ''' control. Otherwise the key goes to the voting grid control and, except for P and W, to the
    ''' operator panel too.
    ''' </summary>
    Private Sub HandleElectionKeyDownEvents_Handler(sender As Object, e As KeyEventArgs)
        Try
            If IsProjectorViewEnabled AndAlso MyElectionAppUserControl.IsReviewing AndAlso e.Key = Key.Space Then
                Exit Sub
            Else
                If e.Key = Key.C Then
                    Me.VotingGrid.HandleCShortCutFromOperatorPanel(e)
                    MyElectionAppUserControl.HandleKeyDown(e, "")
                ElseIf e.Key = Key.Left OrElse e.Key = Key.Right Then
                    If IsProjectorViewEnabled Then
                        Me.VotingGrid.VotingGridElectionAppUserControl.HandleKeyDown(e, "")
                    Else
                        MyElectionAppUserControl.HandleKeyDown(e, "")
                    End If
                ElseIf IsPollingInProgress() Then
                    MyElectionAppUserControl.HandleKeyDown(e, "")
                Else
                    Me.VotingGrid.VotingGridElectionAppUserControl.HandleKeyDown(e, "")
                    '51-3836 disable pause key when in presenter screen
                    If (e.Key <> Key.P AndAlso e.Key <> Key.W) Then
                        OperatorPanel.ElectionAppUserControl.HandleKeyDown(e, "OperatorPanel")
                    End If
                End If
            End If

        Catch ex As Exception
            Me.HandleException(ex, Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the key only when the election control lists it as enabled and polling is in
    ''' progress.
    ''' </summary>
    Private Sub HandleElectionAKeyDownEvents_Handler(e As KeyEventArgs)
        Try
            If MyElectionAppUserControl.KeyIsEnabled(e.Key) AndAlso (IsPollingInProgress()) Then
                MyElectionAppUserControl.HandleKeyDownEvent(e.Key)
            End If
        Catch ex As Exception
            Me.HandleException(ex, Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Window-level KeyDown handler. D is handled alone and stops here. System keys that pass the
    ''' LeftAlt/RightAlt HasFlag test are dropped before any routing.
    ''' </summary>
    Private Sub Presenter_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Try
            If e.Key = Key.D Then
                SetTopBannerMessage()
                Exit Sub
            ElseIf e.Key = Key.System AndAlso (e.SystemKey.HasFlag(Key.LeftAlt) Or e.SystemKey.HasFlag(Key.RightAlt)) Then
                Exit Sub
            End If

            ' In the elections app every named shortcut case ends with Exit Sub, so the window's
            ' own navigation never runs for it. Only a "none" case, or a visible loading popup,
            ' falls through to the allow-list below. Game app types forward the key and then
            ' always fall through.
            Select Case AppStateModel.PollingAppType
                Case PollingAppType.ElectionsTownvote
                    ' Bubble the key up if there is no loading popup
                    If LongOperationPopup.Visibility <> Visibility.Visible Then

                        Select Case Me.GetShortCutCase(e)
                            Case Is = "ToggleSettingScreenForProjector"
                                ' Projector-view Escape swaps the election control out for the
                                ' main election control.
                                Me.MyElectionAppUserControl.Visibility = Visibility.Collapsed
                                Me.MyElectionMainAppUserControl.Visibility = Visibility.Visible
                                Exit Sub
                            ' Projector variants toggle both the voting grid control and the
                            ' election control so the two displays stay in step.
                            Case Is = "ToggleElectionRawWeightProjector"
                                Me.VotingGrid.VotingGridElectionAppUserControl.ToggleElectionRawWeight()
                                Me.MyElectionAppUserControl.ToggleElectionRawWeight()
                                Exit Sub
                            Case Is = "ToggleElectionPercentAbsoluteProjector"
                                Me.VotingGrid.VotingGridElectionAppUserControl.ToggleElectionPercentAbsolute()
                                Me.MyElectionAppUserControl.ToggleElectionPercentAbsolute()
                                Exit Sub
                            Case Is = "ToggleElectionRawWeight"
                                Me.MyElectionAppUserControl.ToggleElectionRawWeight()
                                Exit Sub
                            Case Is = "ToggleElectionPercentAbsolute"
                                Me.MyElectionAppUserControl.ToggleElectionPercentAbsolute()
                                Exit Sub
                            Case Is = "StartPollEvent"
                                MyElectionMainAppUserControl.StartPollEvent()
                                Exit Sub
                            Case Is = "HandleEscapeKeyForProjector"
                                Me.MyElectionAppUserControl.HandleEscKeyForProjector()
                                Exit Sub
                            Case Is = "HideTopicDetails"
                                Me.MyElectionMainAppUserControl.HideTopicDetails()
                                Exit Sub
                            Case Is = "GoToStartScreenClick"
                                MyElectionAppUserControl.BtnGoToStartScreen_Click()
                                Exit Sub
                            Case Is = "HandleElectionQuestionKeyDown"
                                MyElectionMainAppUserControl.HandleKeyDown(e)
                                Exit Sub
                            Case Is = "HandleElectionKeyDown"
                                ' Escape is not forwarded from this case, and Space is swallowed
                                ' while a topic is being previewed.
                                If e.Key <> Key.Escape Then
                                    If e.Key = Key.Space AndAlso MyElectionMainAppUserControl.IsPreviewingTopic Then
                                    Else
                                        MyElectionAppUserControl.HandleKeyDown(e, "")
                                    End If
                                End If
                                Exit Sub

                            Case Is = "HandleMainlayoutKeyDown"
                                MyElectionMainAppUserControl.HandleKeyDown(e)
                                Exit Sub

                        End Select
                    End If
                Case PollingAppType.GameTrivia
                    MyTriviaGameAppUserControl.HandleKeyDown(e)
                Case PollingAppType.GameCategories
                    MyCategoryGameAppUserControl.HandleKeyDown(e)
                Case PollingAppType.GameScholar
                    MyScholarGameAppUserControl.HandleKeyDown(e)
            End Select


            ' F11 serves as a marker that Escape and F11 were added since the list was last
            ' cleared. Because SetKeyboardState and DisableKeyboardState clear it, the next key
            ' press adds them again.
            If Not _EnabledKeys.Contains(Key.F11) Then
                'Allow F11 key for exiting app in fullscreen mode
                _EnabledKeys.Add(Key.Escape)
                _EnabledKeys.Add(Key.F11)
            End If

            ' J, the join-view key, is allowed only when the audience uses webpads, alone or
            ' together with keypads.
            If _AudienceDeviceType.Equals(AudienceDeviceTypeEnumeration.BothKeypadsAndWebpads) Or _AudienceDeviceType.Equals(AudienceDeviceTypeEnumeration.WebpadsOnly) Then
                _EnabledKeys.Add(Key.J)
            End If

            _Loger.LogInformation("Presenter_KeyDown", "key pressed: " & e.Key.ToString)
            ' Only allow-listed keys reach this Select. Next and Prior are PageDown and PageUp, so
            ' PageDown advances the slideshow while PageUp and Backspace go back. Allowed keys
            ' with no case here, such as F5, A, N and the digits, do nothing.
            If KeyIsEnabled(e.Key) Then
                Select Case e.Key
                    Case Key.Escape
                        Me.ToggleExitAppView()
                    Case Key.Up
                        OnOpenPolling()
                    Case Key.Down
                        OnClosePolling()
                    Case Key.Right, Key.Next
                        Me.SlideShowNextButtonHandler()
                    Case Key.Left, Key.Prior, Key.Back
                        Me.SlideShowBackButtonHandler()
                    Case Key.J
                        ' The join view toggles only while a session header exists and the polling
                        ' session is Running.
                        If Not _ActivePollingSessionHeader Is Nothing AndAlso AppStateModel.PollingSessionState = PollingSessionState.Running Then
                            toggleJoinView()
                        End If
                    Case Key.F11
                        ToggleWindowState()
                    Case Key.L
                        ToggleChartLabelType()
                End Select
            End If
        Catch ex As Exception
            Me.HandleException(ex, Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a case name for Presenter_KeyDown, or "none". Some keys are acted on here and still
    ''' return "none": in projector view, Ctrl+A/G/T go to the election control and Ctrl+C to the
    ''' voting grid; outside projector view, any Ctrl combination goes to the election control.
    ''' Trace for plain Space outside projector view with the adhoc check false: the case becomes
    ''' "HandleElectionKeyDown" and stays so, because the key is not Escape.
    ''' </summary>
    Private Function GetShortCutCase(e As KeyEventArgs)
        Dim eventCase As String = "none"

        ' True when the voting grid is not polling and the current polling type is adhoc or
        ' preload, or the election control is reviewing. Because And does not short-circuit, both
        ' sides are always evaluated.
        Dim adHocAndPreLoadCheck As Boolean = Not Me.VotingGrid.VotingGridElectionAppUserControl.IsPolling And (MyElectionMainAppUserControl.IsCurrentPollingTypeAdhoc() OrElse MyElectionMainAppUserControl.IsCurrentPollingTypePreload() OrElse MyElectionAppUserControl.IsReviewing)
        Dim myElectionAppControlCheck As Boolean = Me.VotingGrid.VotingGridElectionAppUserControl.IsPolling
        Dim myAppState As Boolean = Me.MyElectionAppUserControl.Visibility

        ' Projector view always returns from inside this block, so the checks after it run only
        ' with projector view off.
        If IsProjectorViewEnabled Then '51-567 87
            Select Case e.Key
                Case Is = Key.Escape
                    eventCase = "ToggleSettingScreenForProjector"
                Case Is = Key.P, Key.W
                    ' The modifier test is an exact match, so Ctrl+Shift+P does not count as
                    ' Ctrl+P.
                    If Keyboard.Modifiers = ModifierKeys.Control Then
                        eventCase = "HandleElectionKeyDown"
                    End If
                Case Is = Key.A, Key.G, Key.T
                    If Keyboard.Modifiers = ModifierKeys.Control Then
                        MyElectionAppUserControl.HandleKeyDown(e, "")
                    End If
                Case Is = Key.C
                    If Keyboard.Modifiers = ModifierKeys.Control Then
                        Me.VotingGrid.VotingGridElectionAppUserControl.HandleKeyDown(e, "")
                    End If
                Case Is = Key.Space
                    eventCase = "HandleElectionQuestionKeyDown"
            End Select
            Return eventCase
        ElseIf Not IsProjectorViewEnabled Then
            If Keyboard.Modifiers = ModifierKeys.Control Then
                MyElectionAppUserControl.HandleKeyDown(e, "")
                Return eventCase
            End If

            ' Default for the non-projector view; the branches below may replace it.
            eventCase = "HandleElectionKeyDown"
        End If

        If adHocAndPreLoadCheck Then
            If IsProjectorViewEnabled And e.Key = Key.Escape And Me.MyElectionAppUserControl.ShowSidebar Then
                eventCase = "HandleEscapeKeyForProjector"
            ElseIf Me.MyElectionMainAppUserControl.GoBack() And e.Key = Key.Escape And Me.MyElectionAppUserControl.ShowSidebar = False Then
                eventCase = "HideTopicDetails"
            ElseIf Me.MyElectionMainAppUserControl.GoBack() And e.Key = Key.Escape Then
                eventCase = "GoToStartScreenClick"
            Else
                eventCase = "HandleElectionKeyDown"
            End If

            Return eventCase
        ElseIf Me.MyElectionMainAppUserControl.GoBack() And e.Key = Key.Escape And Me.MyElectionAppUserControl.ShowSidebar = False Then
            Me.MyElectionMainAppUserControl.HideTopicDetails()
            eventCase = "HideTopicDetails"
            Return eventCase
        Else
            ' Otherwise non-Escape keys keep "HandleElectionKeyDown" and Escape becomes
            ' "HandleMainlayoutKeyDown".
            If e.Key = Key.Escape Then
                eventCase = "HandleMainlayoutKeyDown"
            End If
        End If

        Return eventCase
    End Function

    ''' <summary>
    ''' Refreshes the session access key on the view model before toggling. Visible becomes
    ''' Collapsed and Collapsed becomes Visible; a Hidden view becomes Visible. Any error is
    ''' swallowed without being reported.
    ''' </summary>
    Private Sub toggleJoinView()
        Try
            _PresenterViewModelObj.SessionAccessKey = CommonComponents.MyCloudCredential.JoinAccessKey

            If Me.JoinCodeView.Visibility = Windows.Visibility.Collapsed Then
                Me.JoinCodeView.Visibility = Windows.Visibility.Visible
            Else
                Me.JoinCodeView.Visibility = Windows.Visibility.Collapsed
            End If

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Bound to L. If the viewer chart shows numbers it switches to percentages; any other label
    ''' type switches to numbers. The same choice is written to both setup controls, the session
    ''' header's audience view and the viewer chart, so all four agree.
    ''' </summary>
    Private Sub ToggleChartLabelType()
        Try


            If SlideShowViewerControlObj.PollingResult.Chart.LabelType = SlideShowViewerControl.Enums.LabelTypeEnumeration.Number Then
                Me.AnywherePollingSlideShowSetupControl.PollingResultsSettings.SetChartLabelType(SlideShowSetupControl.Enums.ChartLabelTypeEnumeration.Percentage)
                Me.MobilePollingSlideShowSetupControl.PollingResultsSettings.SetChartLabelType(SlideShowSetupControl.Enums.ChartLabelTypeEnumeration.Percentage)
                _ActivePollingSessionHeader.AudienceView.AnswerLabelType = AudienceView.AnswerLabelTypeEnumeration.Percentage

                SlideShowViewerControlObj.PollingResult.Chart.LabelType = SlideShowViewerControl.Enums.LabelTypeEnumeration.Percentage
            Else
                Me.AnywherePollingSlideShowSetupControl.PollingResultsSettings.SetChartLabelType(SlideShowSetupControl.Enums.ChartLabelTypeEnumeration.Number)
                Me.MobilePollingSlideShowSetupControl.PollingResultsSettings.SetChartLabelType(SlideShowSetupControl.Enums.ChartLabelTypeEnumeration.Number)
                _ActivePollingSessionHeader.AudienceView.AnswerLabelType = AudienceView.AnswerLabelTypeEnumeration.Number

                SlideShowViewerControlObj.PollingResult.Chart.LabelType = SlideShowViewerControl.Enums.LabelTypeEnumeration.Number
            End If

        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub


    ''' <summary>
    ''' Starts at False, so an exception while reading the list also yields False.
    ''' </summary>
    Private Function KeyIsEnabled(targetKey As Key) As Boolean
        Try
            KeyIsEnabled = False
            If _EnabledKeys.Contains(targetKey) Then
                KeyIsEnabled = True
            End If
        Catch ex As Exception
            Me.HandleException(ex, Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        Return KeyIsEnabled
    End Function

    ''' <summary>
    ''' Leaves _PrevSlideShowState untouched so EnableKeyboardState can rebuild the same list later.
    ''' </summary>
    Private Sub DisableKeyboardState()
        Try
            _EnabledKeys.Clear()
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub EnableKeyboardState()
        Try
            SetKeyboardState(Me._PrevSlideShowState)
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Records the state first so EnableKeyboardState can replay it, then rebuilds the list from
    ''' scratch. Intro allows navigation plus Up to open polling. Slideshow allows navigation plus
    ''' Down to close polling. Polling adds Up, A, N, L and the top-row and numpad digits. Any other
    ''' state leaves the list empty.
    ''' </summary>
    Private Sub SetKeyboardState(slideShowState As Session.SlideShowStateEnumeration)
        Try

            Me._PrevSlideShowState = slideShowState
            _EnabledKeys.Clear()
            Select Case slideShowState
                Case Session.SlideShowStateEnumeration.Intro
                    _EnabledKeys.Add(Key.Right)
                    _EnabledKeys.Add(Key.Left)
                    _EnabledKeys.Add(Key.Up)
                    _EnabledKeys.Add(Key.F5)
                    _EnabledKeys.Add(Key.Next)
                    _EnabledKeys.Add(Key.Back)
                    _EnabledKeys.Add(Key.Next)
                    _EnabledKeys.Add(Key.Prior)
                Case Session.SlideShowStateEnumeration.Slideshow
                    _EnabledKeys.Add(Key.Down)
                    _EnabledKeys.Add(Key.F5)
                    _EnabledKeys.Add(Key.Next)
                    _EnabledKeys.Add(Key.Back)
                    _EnabledKeys.Add(Key.Next)
                    _EnabledKeys.Add(Key.Prior)
                    _EnabledKeys.Add(Key.Right)
                    _EnabledKeys.Add(Key.Left)
                Case Session.SlideShowStateEnumeration.Polling
                    _EnabledKeys.Add(Key.Up)
                    _EnabledKeys.Add(Key.Right)
                    _EnabledKeys.Add(Key.Left)
                    _EnabledKeys.Add(Key.A)
                    _EnabledKeys.Add(Key.N)
                    _EnabledKeys.Add(Key.NumPad1)
                    _EnabledKeys.Add(Key.D1)
                    _EnabledKeys.Add(Key.NumPad2)
                    _EnabledKeys.Add(Key.D2)
                    _EnabledKeys.Add(Key.NumPad3)
                    _EnabledKeys.Add(Key.D3)
                    _EnabledKeys.Add(Key.NumPad4)
                    _EnabledKeys.Add(Key.D4)
                    _EnabledKeys.Add(Key.NumPad5)
                    _EnabledKeys.Add(Key.D5)
                    _EnabledKeys.Add(Key.NumPad6)
                    _EnabledKeys.Add(Key.D6)
                    _EnabledKeys.Add(Key.NumPad7)
                    _EnabledKeys.Add(Key.D7)
                    _EnabledKeys.Add(Key.NumPad8)
                    _EnabledKeys.Add(Key.D8)
                    _EnabledKeys.Add(Key.NumPad9)
                    _EnabledKeys.Add(Key.D9)
                    _EnabledKeys.Add(Key.NumPad0)
                    _EnabledKeys.Add(Key.D0)
                    _EnabledKeys.Add(Key.F5)
                    _EnabledKeys.Add(Key.Next)
                    _EnabledKeys.Add(Key.Back)
                    _EnabledKeys.Add(Key.Next)
                    _EnabledKeys.Add(Key.Prior)
                    _EnabledKeys.Add(Key.L)
            End Select

        Catch ex As Exception
            Me.HandleException(ex, Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

#End Region

End Class
End Namespace
