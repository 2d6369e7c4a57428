' Drives the presenter's setup wizard and the keypad participant list, and turns keypad responses
' into cloud polling records. The choices are kept in shared fields: _SlideShowType for online or
' offline, _AudienceDeviceType for keypads, webpads or both, _SlideDeckSourceType with its
' template key or pptx path, and _PendingView. InitializeSlideShowSetup reads these fields to pick
' the next view. Going offline always forces keypads only and disables the webpad and join
' buttons. The participant list lives in _ParticipantViewModels. It is edited through the keypad
' ID and tag text boxes, and GetParticipantTag reads it to name participants on responses. Nearly
' every method catches its own exceptions and passes them to HandleException, so a failing step is
' logged rather than thrown to the caller.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Threading
Imports ScholarGameAppControlLibrary.Scholar
Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window
#Region "Participant List View"

    ''' <summary>
    ''' Builds the payload for one response using the join key and the active session's data id and
    ''' token. Each response has a fixed weight of 1. The polling participant id is first looked up
    ''' in a cache keyed by the keypad id string. On a miss, the participant is registered with the
    ''' cloud API, and its display name is the list tag, or the participant key when no tag matches.
    ''' </summary>
    Private Function PopulateResponseViewModel(ByRef responseObj As PollModels.Response) As MelreTor.ViewModels.PollingHub.ParticipantPollingViewModel
        Dim ret As New MelreTor.ViewModels.PollingHub.ParticipantPollingViewModel()
        ret.AnswerOrdinal = responseObj.SelectedAnswerOrdinal
        ret.AccessKey = MyCloudCredential.JoinAccessKey
        ret.PollingDataId = _ActivePollingSessionHeader.ActivePollingDataId
        ret.PollingToken = _ActivePollingSessionHeader.ActivePollingToken
        ret.WeightedResponse = 1

        ' Cache hit: this keypad was already registered in this session, so no API call is made.
        If (_DictKeypadIdParticipantPollingId.ContainsKey(responseObj.KeypadID.ToString())) Then
            ret.PollingParticipantId = _DictKeypadIdParticipantPollingId(responseObj.KeypadID.ToString())
        Else
            'Save polling participant on-the-fly
            Dim pp As New MelreTor.ViewModels.Polling.PollingParticipantAddViewModel With {
                .ParticipantKey = responseObj.ParticipantKey,
                .ParticipantUniqueId = responseObj.ParticipantKey,
                .ParticipantName = IIf(String.IsNullOrEmpty(GetParticipantTag(responseObj.ParticipantKey)),
                                       responseObj.ParticipantKey, GetParticipantTag(responseObj.ParticipantKey)),
                .PollingDataId = _ActivePollingSessionHeader.ActivePollingDataId
            }
            Dim ppid As Integer
            _Loger.LogInformation(NameOf(PopulateResponseViewModel), "getting polling participant id")
            ' The returned id is assigned to the payload even when it is zero or negative. Only a
            ' positive id is cached below, so a failed registration is retried on that keypad's
            ' next response.
            ppid = CloudVoteApiClientObj.SavePollingParticipant(pp, _ActivePollingSessionHeader.ActivePollingToken)
            _Loger.LogInformation(NameOf(PopulateResponseViewModel), $"polling participant id: {ppid}")
            ret.PollingParticipantId = ppid
            If (ppid > 0) Then
                _DictKeypadIdParticipantPollingId.Add(responseObj.KeypadID, ppid)
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Returns the tag of the first list entry whose DisplayParticipantKey equals the given value.
    ''' It returns an empty string when the list is Nothing or empty, or when nothing matches.
    ''' Matching is an exact, case-sensitive string compare. AddItemToParticipantList stores keys
    ''' upper-cased, so the caller must pass an upper-case value.
    ''' </summary>
    Private Function GetParticipantTag(keypadSerialNumber As String) As String
        Dim ret As String = String.Empty
        If Not _ParticipantViewModels Is Nothing AndAlso _ParticipantViewModels.Count > 0 Then
            Dim resultStrArr = (From participants As ParticipantViewModel In _ParticipantViewModels
                                Where participants.DisplayParticipantKey = keypadSerialNumber
                                Select participants.ParticipantTag)
            If resultStrArr.Count > 0 Then
                ret = resultStrArr.ElementAt(0)
            End If
        End If
        Return ret
    End Function

#End Region 'Participant List View

#Region "Dorravo Timeline"
    ''' <summary>
    ''' Timeline polling supports keypads only, so the audience type is fixed here instead of being
    ''' asked in the audience view.
    ''' </summary>
    Private Sub ConfigureTimelinePolling()
        Try
            'For timeline, only keypads are allowed
            _AudienceDeviceType = DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration.KeypadsOnly
        Catch ex As Exception
            HandleException(ex, NameOf(ConfigureTimelinePolling))
        End Try
    End Sub
    Private Sub PopulateTimelineData()
        Try
            PopulateTimelineTemplateSessionsAsync()
        Catch ex As Exception
            HandleException(ex, NameOf(PopulateTimelineData))
        End Try
    End Sub
    ''' <summary>
    ''' Shows the plain header titled "Timeline Polling" and hides the navigation panel. It opens
    ''' the slide deck source view and clears any previous template selection, so the presenter must
    ''' pick a template again.
    ''' </summary>
    Private Sub InitializeTimelineUi()
        Try
            _PresenterViewModelObj.ShowMainHeaderWithoutTabs = True
            _PresenterViewModelObj.ShowMainHeaderWithTabs = False
            _PresenterViewModelObj.MainHeaderWithoutTabText = "Timeline Polling"
            SlideDeckSourceTypeView.Visibility = Windows.Visibility.Visible
            NavigationPanel.Visibility = Windows.Visibility.Hidden
            ShowView(NameOf(SlideDeckSourceTypeView))
            TemplateListViewerControl.UnselectAll()
        Catch ex As Exception
            HandleException(ex, NameOf(InitializeTimelineUi))
        End Try
    End Sub


    ''' <summary>
    ''' The order is audience type first, then template data, then UI. Each step catches its own
    ''' exceptions, so a failure in one step is logged and the following steps still run.
    ''' </summary>
    Private Sub InitializeTimeline()
        Try
            ConfigureTimelinePolling()
            PopulateTimelineData()
            InitializeTimelineUi()
        Catch ex As Exception
            HandleException(ex, NameOf(InitializeTimeline))
        End Try
    End Sub

#End Region 'Dorravo Timeline

#Region "SlideShowSetupView"
    ''' <summary>
    ''' Decides which setup view to show next, or starts polling once every choice is made. The
    ''' order of the checks matters: forced defaults come first, then any pending view, then
    ''' undefined slide show type, then undefined audience type, then the deck source. The first
    ''' unanswered question wins. For example, an Import source with no pptx path goes back to the
    ''' deck source view.
    ''' </summary>
    Private Sub InitializeSlideShowSetup()
        Try
            ' Without a slide deck, only an offline keypad session is possible, so both choices
            ' are forced before the undefined checks below.
            If _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.NoSlideDeck Then
                _SlideShowType = SlideShowTypeEnumeration.Offline
                _AudienceDeviceType = DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration.KeypadsOnly
            End If

            ' With no internet, online mode is disabled unless the step-by-step view is shown.
            ' SetToOffline also forces keypads only.
            If Not _AdhocIsConnectedToInternet AndAlso Not _PresenterViewModelObj.ShowStepByStepView Then
                SlideShowOnlineButton.IsEnabled = False
                SetToOffline()
            End If

            'if there is a pending action to perform, execute it now
            If Not String.IsNullOrEmpty(_PendingView) Then
                ' The pending view is cleared after showing it so that the next call falls through
                ' to the normal checks. Exiting here skips the deck source handling for this call.
                ShowView(_PendingView)
                _PendingView = String.Empty
                Exit Sub
            End If

            'if there is no view current selection, then jump to the display view
            Select Case _SlideShowType
                Case SlideShowTypeEnumeration.Undefined
                    ShowView(NameOf(SlideShowTypeView))
                    Exit Sub
            End Select

            Select Case _AudienceDeviceType
                Case DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration.Undefined
                    ShowView(NameOf(AudienceDeviceTypeView))
                    Exit Sub
            End Select

            Select Case _SlideDeckSourceType
                Case SlideDeckSourceTypeEnumeration.Template
                    ' A template source with no chosen template key is treated as unanswered.
                    If _SlideDeckSource_TemplateSessionKey = "" Then
                        ShowView(NameOf(SlideDeckSourceTypeView))
                        Exit Sub
                    End If
                    ' The chosen template key becomes the active one before polling initialization
                    ' continues.
                    _ActivePollingTemplateSessionKey = _SlideDeckSource_TemplateSessionKey
                    ContinueWithPollingInitialization()
                Case SlideDeckSourceTypeEnumeration.Import
                    If _SlideDeckSource_ImportPptxFullPathName = "" Then
                        ShowView(NameOf(SlideDeckSourceTypeView))
                        Exit Sub
                    End If
                    'set the pending action
                    _PendingView = "PollingInitializationView"
                    Login()

                Case SlideDeckSourceTypeEnumeration.Join
                    JoinActivePoll()
                Case SlideDeckSourceTypeEnumeration.NoSlideDeck
                    ContinueWithPollingInitialization()
                Case SlideDeckSourceTypeEnumeration.Undefined
                    'if there is no view current slection, then jump to the view
                    ShowView(NameOf(SlideDeckSourceTypeView))
                    Exit Sub

            End Select

        Catch ex As Exception
            HandleException(ex, "InitializeSlideShowSetup()")
        End Try
    End Sub

    ''' <summary>
    ''' Makes the setup summary visible and fills its two labels from the current choices. Any enum
    ''' value without a case, such as Undefined, leaves the label blank.
    ''' </summary>
    Private Sub DisplaySetupSummary()
        Try
            SlideShowSetupView.Visibility = Windows.Visibility.Visible

            Select Case _SlideShowType
                Case SlideShowTypeEnumeration.Online
                    SlideShowSettingsLabel.Text = "Online"
                Case SlideShowTypeEnumeration.Offline
                    SlideShowSettingsLabel.Text = "Offline"
                Case Else
                    SlideShowSettingsLabel.Text = ""
            End Select

            Select Case _AudienceDeviceType
                Case DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration.KeypadsOnly
                    AudienceSettingsLabel.Text = "Keypads"
                Case DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration.WebpadsOnly
                    AudienceSettingsLabel.Text = "Webpads"
                Case DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration.BothKeypadsAndWebpads
                    AudienceSettingsLabel.Text = "Keypads & Webpads"
                Case Else
                    AudienceSettingsLabel.Text = ""
            End Select

        Catch ex As Exception
            HandleException(ex, "DisplaySetupSummary()")
        End Try
    End Sub

    Private Sub TabSlideShowSettings_Click(sender As Object, e As RoutedEventArgs)
        ShowView(NameOf(SlideShowTypeView))
    End Sub

    Private Sub TabAudienceSettings_Click(sender As Object, e As RoutedEventArgs)
        ShowView(NameOf(AudienceDeviceTypeView))
    End Sub

    ''' <summary>
    ''' Goes through SetupSlideDeckSourceTypeView rather than ShowView, the same path the audience
    ''' and participant list steps use to enter this view.
    ''' </summary>
    Private Sub TabSlideDeckSettings_Click(sender As Object, e As RoutedEventArgs)
        SetupSlideDeckSourceTypeView()
    End Sub

    ''' <summary>
    ''' One shared brush, white at 40% opacity, dims all three tabs. The target tab is then set to
    ''' solid white. Any targetTab value other than the three listed names leaves all tabs dimmed.
    ''' </summary>
    Private Sub SelectSettingsTab(targetTab As String)
        Try
            Dim backgroundBrush As New SolidColorBrush
            backgroundBrush.Color = Colors.White
            backgroundBrush.Opacity = 0.4
            'Reset the bacground color for each tab control first
            TabSlideShowSettings.Background = backgroundBrush
            TabAudienceSettings.Background = backgroundBrush
            TabSlideDeckSettings.Background = backgroundBrush
            'now set the tab control background color of the target tab based on what teh button clicked is
            Select Case targetTab
                Case "SlideShowSettings"
                    TabSlideShowSettings.Background = Brushes.White
                Case "AudienceSettings"
                    TabAudienceSettings.Background = Brushes.White
                Case "SlideDeckSettings"
                    TabSlideDeckSettings.Background = Brushes.White
            End Select
        Catch ex As Exception
            HandleException(ex, "SelectSettingsTab()")
        End Try
    End Sub

    ''' <summary>
    ''' Switches to online only when CloudServerUpdateStatus is Updated, enabling the webpad and
    ''' join buttons and saving the flag. Otherwise it shows the toast and falls back to offline. If
    ''' an exception is caught, the function returns its default value, False, so the caller does
    ''' not proceed to login.
    ''' </summary>
    Private Function SetToOnline() As Boolean
        Try
            If (CloudServerUpdateStatus = CloudServerUpdateStatusEnum.Updated) Then
                _SlideShowType = SlideShowTypeEnumeration.Online
                AudienceDeviceTypeButton_WebpadsOnly.IsEnabled = True
                AudienceDeviceTypeButton_BothKeypadsAndWebpads.IsEnabled = True
                JoinActivePollButton.IsEnabled = True
                SetToOnline = True
                appSettingsMod.OnlineModeFlag = True
            Else
                SetToOnline = False
                ShowToastMessageWithHyperlink()
                SetToOffline()
            End If
        Catch ex As Exception
            HandleException(ex, "SetToOnline()")
        End Try
    End Function

    ''' <summary>
    ''' Besides disabling webpad use, this calls SetToKeypadsOnly, which refreshes the views through
    ''' SetViewsToCurrentSelections. Any earlier webpad choice is therefore overwritten.
    ''' </summary>
    Private Sub SetToOffline()
        Try
            _SlideShowType = SlideShowTypeEnumeration.Offline
            AudienceDeviceTypeButton_WebpadsOnly.IsEnabled = False
            AudienceDeviceTypeButton_BothKeypadsAndWebpads.IsEnabled = False
            JoinActivePollButton.IsEnabled = False
            SetToKeypadsOnly()
            appSettingsMod.OnlineModeFlag = False
        Catch ex As Exception
            HandleException(ex, "SetToOffline()")
        End Try
    End Sub

    Private Sub SlideShowOfflineButton_Click()
        Try
            SetToOffline()
            ShowView(NameOf(AudienceDeviceTypeView))
        Catch ex As Exception
            HandleException(ex, "SlideShowOfflineButton_Click()")
        End Try
    End Sub

    ''' <summary>
    ''' Login runs only after online mode is accepted. The audience view is shown first, so the
    ''' wizard has already moved on while login proceeds.
    ''' </summary>
    Private Sub SlideShowOnlineButton_Click()
        Try
            If SetToOnline() = True Then
                ShowView(NameOf(AudienceDeviceTypeView))
                Login()
            End If
        Catch ex As Exception
            HandleException(ex, "SlideShowOnlineButton_Click()")
        End Try
    End Sub

    Private Sub SlideShowTypeNextButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ShowView(NameOf(AudienceDeviceTypeView))
        Catch ex As Exception
            HandleException(ex, "SlideShowTypeNextButton_Click()")
        End Try
    End Sub

    Private Sub SetToKeypadsOnly()
        Try
            _AudienceDeviceType = DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration.KeypadsOnly
            SetViewsToCurrentSelections()
        Catch ex As Exception
            HandleException(ex, "SetToKeypadsOnly()")
        End Try
    End Sub

    ''' <summary>
    ''' Webpads need an online session. Offline, the user is told so and the choice falls back to
    ''' keypads only, and the views are refreshed either way.
    ''' </summary>
    Private Sub SetToWebpadsOnly()
        Try
            If _SlideShowType = SlideShowTypeEnumeration.Online Then
                _AudienceDeviceType = DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration.WebpadsOnly
            Else
                MsgBox("Can only use webpads with an Online slide show.")
                _AudienceDeviceType = DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration.KeypadsOnly
            End If
            SetViewsToCurrentSelections()
        Catch ex As Exception
            HandleException(ex, "SetToWebpadsOnly()")
        End Try
    End Sub

    ''' <summary>
    ''' Same rule as SetToWebpadsOnly: a mixed audience needs an online session, otherwise it is
    ''' downgraded to keypads only.
    ''' </summary>
    Private Sub SetToBothKeypadsAndWebpads()
        Try
            If _SlideShowType = SlideShowTypeEnumeration.Online Then
                _AudienceDeviceType = DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration.BothKeypadsAndWebpads
            Else
                MsgBox("Can only use webpads with an Online slide show.")
                _AudienceDeviceType = DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration.KeypadsOnly
            End If
            SetViewsToCurrentSelections()
        Catch ex As Exception
            HandleException(ex, "SetToBothKeypadsAndWebpads()")
        End Try
    End Sub

    Private Sub AudienceDeviceTypeButton_KeypadsOnly_Click()
        Try
            SetToKeypadsOnly()
            ' Saves _AudienceDeviceType after the setter runs, so the stored setting is the actual
            ' result. For example, a webpad click while offline saves KeypadsOnly.
            appSettingsMod.AudienceDeviceType = _AudienceDeviceType
            AudienceDeviceTypeNextButton_Click()
        Catch ex As Exception
            HandleException(ex, "AudienceDeviceTypeButton_KeypadsOnly_Click()")
        End Try
    End Sub

    Private Sub AudienceDeviceTypeButton_WebpadsOnly_Click()
        Try
            SetToWebpadsOnly()
            appSettingsMod.AudienceDeviceType = _AudienceDeviceType
            AudienceDeviceTypeNextButton_Click()
        Catch ex As Exception
            HandleException(ex, "AudienceDeviceTypeButton_WebpadsOnly_Click()")
        End Try
    End Sub

    Private Sub AudienceDeviceTypeButton_BothKeypadsAndWebpads_Click()
        Try
            SetToBothKeypadsAndWebpads()
            appSettingsMod.AudienceDeviceType = _AudienceDeviceType
            AudienceDeviceTypeNextButton_Click()
        Catch ex As Exception
            HandleException(ex, "AudienceDeviceTypeButton_BothKeypadsAndWebpads_Click()")
        End Try
    End Sub

    ''' <summary>
    ''' The participant list step applies only to audiences that include keypads, and only when the
    ''' checkbox is ticked. An unticked or indeterminate (Nothing) checkbox reads as False and goes
    ''' straight to the deck source step. Webpads only always skips the list.
    ''' </summary>
    Private Sub AudienceDeviceTypeNextButton_Click()
        Try
            Select Case _AudienceDeviceType
                Case DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration.KeypadsOnly, DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration.BothKeypadsAndWebpads
                    If UseParticipantListCheckBox.IsChecked.GetValueOrDefault Then
                        ShowView(NameOf(ParticipantListView))
                    Else
                        SetupSlideDeckSourceTypeView()
                    End If
                Case Else
                    SetupSlideDeckSourceTypeView()
            End Select

        Catch ex As Exception
            HandleException(ex, "AudienceDeviceTypeNextButton_Click()")
        End Try
    End Sub

    Private Sub AudienceDeviceTypePreviousButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ShowView(NameOf(SlideShowTypeView))
        Catch ex As Exception
            HandleException(ex, "AudienceDeviceTypePreviousButton_Click()")
        End Try
    End Sub

#End Region

#Region "ParticipantListView"

    Private Sub ParticipantListViewPreviousButton_Click()
        Try
            ShowView(NameOf(AudienceDeviceTypeView))
        Catch ex As Exception
            HandleException(ex, "ParticipantListViewPreviousButton_Click()")
        End Try
    End Sub

    ''' <summary>
    ''' Stops the autosave timer and detaches its Tick handler. RemoveHandler does nothing if the
    ''' handler is not attached, so a repeated call is harmless.
    ''' </summary>
    Private Sub StopAutoSavePlTimer()
        Try
            _AutosavePlTimer.Stop()
            RemoveHandler _AutosavePlTimer.Tick, AddressOf AutosavePLTimerHandler
        Catch ex As Exception
            HandleException(ex, MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Records the list size when the user leaves the participant list. The timer is stopped before
    ''' the final save so that no tick can run alongside the direct handler call.
    ''' </summary>
    Private Sub ParticipantListViewNextButton_Click()
        Try
            _InitialParticipantCount = _ParticipantViewModels.Count

            StopAutoSavePlTimer()
            ' Runs the autosave handler once directly, with no sender or arguments, to save the
            ' list as it stands when leaving.
            AutosavePLTimerHandler(Nothing, Nothing)
            If _PendingAction = DorravoCloudVoteEnums.PendingAction.ContinueWithPollingInitialization Then
                ' The pending action is reset before continuing, so a later visit to this view
                ' does not start polling initialization a second time.
                _PendingAction = DorravoCloudVoteEnums.PendingAction.None
                ContinueWithPollingInitialization()
            Else
                SetupSlideDeckSourceTypeView()
            End If

        Catch ex As Exception
            HandleException(ex, "ParticipantListViewNextButton_Click()")
        End Try
    End Sub

    ''' <summary>
    ''' Enter validates the keypad ID. A valid ID restores the normal style, hides the error and
    ''' moves focus to the tag box. An invalid ID gets a red border and selected text so the user
    ''' can retype it. Any other key trims the text to its first 7 characters. For example,
    ''' "ABCDEFGH" becomes "ABCDEFG".
    ''' </summary>
    Private Sub ParticipantKeypadIDTextBox_KeyUp(sender As Object, e As Input.KeyEventArgs)
        Try
            Dim validationError As String = String.Empty
            If e.Key = Key.Enter Then
                If IsValidKeypadId(ParticipantKeypadIDTextBox.Text, validationError) Then
                    ParticipantKeypadIDTextBox.Style = Me.Resources("TextBoxBaseStyle")
                    HideValidationError()
                    ParticipantTagTextBox.Focus()
                Else
                    ParticipantKeypadIDTextBox.Style = Me.Resources("RedBorderTextBoxStyle")
                    ParticipantKeypadIDTextBox.SelectAll()
                    ShowValidationError(validationError)
                End If
            Else
                If Not String.IsNullOrWhiteSpace(ParticipantKeypadIDTextBox.Text) AndAlso ParticipantKeypadIDTextBox.Text.Length >= 7 Then
                    ParticipantKeypadIDTextBox.Text = ParticipantKeypadIDTextBox.Text.Substring(0, 7)
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "ParticipantKeypadIDTextBox_KeyUp()")
        End Try
    End Sub

    ''' <summary>
    ''' The balloon is updated on every key. On Enter, both the tag and the keypad ID must pass
    ''' before the entry is added.
    ''' </summary>
    Private Sub ParticipantTagTextBox_KeyUp(sender As Object, e As Input.KeyEventArgs)
        Try
            ShowHideBalloon()
            Dim validationError As String = String.Empty
            If e.Key = Key.Enter Then
                If e.Key = Key.Enter Then
                    If IsValidKeypadTag(ParticipantTagTextBox.Text, validationError) AndAlso
                        IsValidKeypadId(ParticipantKeypadIDTextBox.Text, validationError) Then
                        ParticipantTagTextBox.Style = Me.Resources("TextBoxBaseStyle")
                        HideValidationError()
                        AddItemToParticipantList()
                    Else
                        ' On failure each field is checked again on its own, so only the failing
                        ' boxes turn red. When both fail, the tag's error is shown last and is the
                        ' one left visible.
                        If Not IsValidKeypadId(ParticipantKeypadIDTextBox.Text, validationError) Then
                            ParticipantKeypadIDTextBox.Style = Me.Resources("RedBorderTextBoxStyle")
                            ParticipantKeypadIDTextBox.SelectAll()
                            ShowValidationError(validationError)
                        End If
                        If Not IsValidKeypadTag(ParticipantTagTextBox.Text, validationError) Then
                            ParticipantTagTextBox.Style = Me.Resources("RedBorderTextBoxStyle")
                            ParticipantTagTextBox.SelectAll()
                            ShowValidationError(validationError)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            HandleException(ex, "ParticipantTagTextBox_KeyUp()")
        End Try
    End Sub

    Private Sub ParticipantListAddButton_Click()
        Try
            'validate keypad id and keypad tag.  If valid set the style of their text boxes.
            'else set them to red border style to indicate invalid entry
            Dim validationError As String = String.Empty
            ' AndAlso skips the tag check when the ID fails, so the message shown is the first
            ' failure found. Both boxes get the red border whichever one failed.
            If IsValidKeypadId(ParticipantKeypadIDTextBox.Text, validationError) AndAlso
                IsValidKeypadTag(ParticipantTagTextBox.Text, validationError) Then
                ParticipantTagTextBox.Style = Me.Resources("TextBoxBaseStyle")
                ParticipantKeypadIDTextBox.Style = Me.Resources("TextBoxBaseStyle")
                HideValidationError()
                AddItemToParticipantList()
            Else
                ParticipantTagTextBox.Style = Me.Resources("RedBorderTextBoxStyle")
                ParticipantKeypadIDTextBox.Style = Me.Resources("RedBorderTextBoxStyle")
                ShowValidationError(validationError)
            End If

        Catch ex As Exception
            HandleException(ex, "ParticipantListAddButton_Click()")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one entry from the two text boxes, then clears them and returns focus to the keypad ID
    ''' box for the next entry. The displayed key and tag are stored upper-cased.
    ''' </summary>
    Private Sub AddItemToParticipantList()
        Try
            'add the keypad id and tag to the participant list and wait for the next entry

            Dim participantViewModelObj As New ParticipantViewModel()

            participantViewModelObj.DisplayParticipantKey = ParticipantKeypadIDTextBox.Text.ToUpper()

            ' Derives the stored key from the displayed key. The first occurrence of the
            ' validation manager's prefix is replaced with an empty string, and the first
            ' occurrence of its postfix is replaced with a single space. Both are upper-cased to
            ' match the upper-cased display key.
            participantViewModelObj.ParticipantKey = ReplaceFirstOccurrance(
                ReplaceFirstOccurrance(participantViewModelObj.DisplayParticipantKey,
                                        _ParticipantValidationManager.KeypadSnPrefix.ToUpper, ""),
                                        _ParticipantValidationManager.KeypadSnPostfix.ToUpper,
                                        " ")

            ' Left-pads with zeros to _LengthOfParticipantKey. For example, with a length of 8,
            ' "1A2B3C" becomes "001A2B3C". A longer key is left unchanged.
            participantViewModelObj.ParticipantKey = participantViewModelObj.ParticipantKey.PadLeft(_LengthOfParticipantKey, "0")

            participantViewModelObj.ParticipantTag = ParticipantTagTextBox.Text.ToUpper()

            _ParticipantViewModels.Add(participantViewModelObj)
            ' ItemsSource is assigned again after each change so the list box shows the current
            ' collection.
            ParticipantListBox.ItemsSource = _ParticipantViewModels
            ParticipantKeypadIDTextBox.Text = ""
            ParticipantTagTextBox.Text = ""
            ParticipantKeypadIDTextBox.Focus()
        Catch ex As Exception
            HandleException(ex, "AddItemToParticipantList()")
        End Try
    End Sub

    Private Sub ParticipantListDeleteButton_Click(sender As Object, e As RoutedEventArgs)
        Dim vbResult As MsgBoxResult = Nothing

        Try
            ' Deletion needs exactly one selected item and a confirmed OK. Cancel or any other
            ' selection count leaves the list unchanged.
            If ParticipantListBox.SelectedItems.Count = 1 Then
                vbResult = MsgBox("Are you sure you want to perminently delete the selected item?",
                                  MsgBoxStyle.OkCancel, "Delete Selected Item?")
                Select Case vbResult
                    Case MsgBoxResult.Ok
                        _ParticipantViewModels.Remove(ParticipantListBox.SelectedItem)
                        ParticipantListBox.ItemsSource = _ParticipantViewModels
                End Select
            End If
        Catch ex As Exception
            HandleException(ex, "ParticipantListDeleteButton_Click()")
        End Try
    End Sub

    Private Sub ParticipantListClearButton_Click(sender As Object, e As RoutedEventArgs)
        Dim vbResult As MsgBoxResult = Nothing

        Try
            ' Asks for confirmation even when the list is already empty. Only OK clears it.
            vbResult = MsgBox("Are you sure you want to perminently clear all items?",
                                  MsgBoxStyle.OkCancel, "Clear All Items?")
            Select Case vbResult
                Case MsgBoxResult.Ok
                    _ParticipantViewModels.Clear()
                    ParticipantListBox.ItemsSource = _ParticipantViewModels
            End Select

        Catch ex As Exception
            HandleException(ex, "ParticipantListClearButton_Click()")
        End Try
    End Sub


    ''' <summary>
    ''' Reloads the last exported participant list from the temporary CSV. The current list is
    ''' cleared only when that file exists, so a missing file leaves the list as it was.
    ''' </summary>
    Private Sub ImportRecentPl()
        Try
            If File.Exists(_TemporaryExportPLFilePath) Then
                _ParticipantViewModels.Clear()
                ImportPlFromCsv(_TemporaryExportPLFilePath)
            End If
        Catch ex As Exception
            HandleException(ex, MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

#End Region 'ParticipantListView

End Class
End Namespace
