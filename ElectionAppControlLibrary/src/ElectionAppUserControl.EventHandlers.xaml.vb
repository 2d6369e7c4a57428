' Event handlers and public entry points for the election control's voting display, mostly reading
' user input, updating this control's properties and raising events for the host to act on.
' Setting changes pass through the UpdateSettingsLocally flag: single edits raise
' VotingGridSettingsUpdated at once, while the layout presets clear the flag, apply their settings
' and then raise the event once. The no-grid view sizes its question text by measuring it against
' the first row of NoGrid, and it exchanges a two-item layout list (row height, font size) with
' the host. Toasts, grid-size entry, participant join/leave counts and category font steps are
' handled at the end.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports CloudVoteAPIClientLibrary.CloudVoteAPI
Imports CloudVoteAPIClientLibrary.Models.HTTP_API_Models
Imports CloudVoteAPIClientLibrary.Models.JSON_Models
Imports CloudVoteAPIViewModels
Imports CloudVoteAPIViewModels.PollStreaming
Imports CloudVoteTools.BasicTypes
Imports CloudVoteTools.LoggingLibrary
Imports CloudVoteTools.PathLocatorLibrary
Imports CSVLibrary
Imports ElectionAppControlLibrary.ElectionAppViewModels
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports PollHubProxyForWPF
Imports PollModels
Imports PollServiceLibrary.ServiceModels
Imports Xceed.Wpf.Toolkit.Zoombox

Partial Public Class ElectionAppUserControl
    Inherits UserControl
    Implements INotifyPropertyChanged


#Region "Event Handlers"

    Private Sub DelaySubtotalsCheckBox_Updated(sender As Object, e As RoutedEventArgs)
        Try
            ' Only raise the settings event while local updates are enabled; the Comfortable and
            ' Compact handlers turn this off so that one event is raised once the preset has been
            ' applied.
            If Me.UpdateSettingsLocally Then
                RaiseEvent VotingGridSettingsUpdated()
            End If

            ' Checking the box can turn DelayedResults on, but unchecking it never turns it off
            ' here.
            If DelaySubtotal Then
                DelayedResults = True
            End If
        Catch ex As Exception
            Me.HandleException(ex, "DelaySubtotalsCheckBox_Updated()", False)
        End Try
    End Sub

    Public Sub SetAppName(appName As String)
        APP_NAME = appName
    End Sub

    Public Sub ReconnectBases_Click()
        Try
            ' The flag is set only after the event returns without throwing, and the catch clears
            ' it, so a failed reconnect request does not leave the control marked as reconnecting.
            RaiseEvent ReconnectBases()
            _ReconnectingBases = True
        Catch ex As Exception
            _ReconnectingBases = False
            Me.HandleException(ex, "ReconnectBases_Click()", False)
        End Try
    End Sub

    Public Sub SetGroups(groups As ObservableCollection(Of ParticipantGroupModel))
        Try
            ' The count is taken from the same collection before the participant list source is
            ' rebuilt from it, so a Nothing argument fails here and is passed to HandleException.
            Me.ParticipantGroupsDic = groups
            GroupCount = groups.Count
            SetParticipantListBoxSourceForParticipantGroupGrid()
        Catch ex As Exception
            Me.HandleException(ex, "SetGroups()", False)
        End Try
    End Sub

    Private Sub VotingGridSettingChanged(sender As Object, e As RoutedEventArgs)
        Try
            If UpdateSettingsLocally Then
                RaiseEvent VotingGridSettingsUpdated()
            End If
        Catch ex As Exception
            Me.HandleException(ex, "VotingGridSettingChanged()", False)
        End Try
    End Sub

    Private Sub GridSplitterDragCompletedHandler()
        Try
            ' The list carries two strings in a fixed order, row height first and font size
            ' second; UpdateNoGridLayout relies on this shape, needing exactly two items and
            ' reading the height from index 0.
            Dim UpdatedLayout As New List(Of String)()

            UpdatedLayout.Add(NoGrid.RowDefinitions(0).Height.Value.ToString())
            UpdatedLayout.Add(NoGridFontSize)

            RaiseEvent NoGridLayoutUpdated(UpdatedLayout)
        Catch ex As Exception
            Me.HandleException(ex, "GridSplitterDragCompletedHandler()", False)
        End Try
    End Sub

    Private Sub ApplyNoGridSettingsToAll_Click(sender As Object, e As RoutedEventArgs)
        ' Sends the stored layout, not a fresh reading of the splitter, so it applies whatever
        ' NoGridLayout held last.
        RaiseEvent ApplyNoGridLayoutToAll(NoGridLayout)
        RaiseEvent ShowToastMessage("Layout applied successfully", "Success", 3000)
    End Sub

    Public Sub SetPollingMode()
        Me.UIMode = UIModeEnumeration.PollingMode
    End Sub

    Private Sub HighContrastToggleChecked()

        ' In high contrast all four result panels share a plain white background instead of the
        ' colour-coded ones set when the toggle is unchecked.
        YesResultsPanel.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#ffffff"))  ' white
        NoResultsPanel.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#ffffff"))  ' white
        TotalResultsPanel.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#ffffff"))  ' white
        AbsResultsPanel.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#ffffff"))  ' white


    End Sub
    Private Sub HighContrastToggleUnchecked()
        ' Restores the colour coding: green for yes, red for no, silver for total and yellow for
        ' abstain.
        YesResultsPanel.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#008000"))
        NoResultsPanel.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FF0000"))
        TotalResultsPanel.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#c0c0c0"))
        AbsResultsPanel.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFF00"))

    End Sub
    Private Sub SettingsUpdatedNoGrid(sender As Object, e As RoutedEventArgs)
        If UpdateSettingsLocally Then
            RaiseEvent VotingGridSettingsUpdated()
        End If
    End Sub
    Private Sub SettingsUpdatedNoGridUnchecked(sender As Object, e As RoutedEventArgs)
        If UpdateSettingsLocally Then
            RaiseEvent VotingGridSettingsUpdated()
        End If
    End Sub

    Public Sub ApplyNoGridChecked()

        ' The grid type is set before the settings are applied, so later handlers such as
        ' SizeChanged_handler see NoGrid and refit the font. An empty list is passed as the
        ' layout.
        CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.NoGrid

        ApplyNoGridSettings(New List(Of String))
        RaiseEvent ApplyNoGridForProjector()
        RaiseEvent ResetOPOnToggle()
    End Sub
    Public Sub ApplyParticipantGridChecked()

        CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid
        ' The first page is shown before the page settings are reset, and the toggle is cleared
        ' before the projector and OP reset events are raised.
        DisplayFirstPageOfParticipants()
        ResetParticipantGridPageSettings()
        ToggletoParticipantGrid.IsChecked = False
        RaiseEvent ApplyParticipantGridForProjector()
        RaiseEvent ResetOPOnToggle()
    End Sub

#End Region

#Region "Update to NoGrid"

    Private Sub UpdateNoGridLayout()
        Try
            If NoGridLayout IsNot Nothing AndAlso NoGridLayout.Count = 2 Then
                NoGrid.RowDefinitions(0).Height = New GridLength(Convert.ToDouble(NoGridLayout(0)), GridUnitType.Pixel)
            End If
        Catch ex As Exception
            Me.HandleException(ex, "UpdateNoGridLayout()", False)
        End Try
    End Sub

#End Region

#Region "Help Box"

    Public Sub ChangeFontHandler()
        ' The target height is the first NoGrid row. A row that has not been laid out yet (height
        ' 0) falls back to 500 px so the search still has a target.
        Dim desiredHeight = NoGrid.RowDefinitions(0).ActualHeight
        If desiredHeight = 0 Then
            desiredHeight = 500
        End If
        Dim desiredWidth = NoGrid.ActualWidth

        If desiredHeight <= 1 Then
            Return
        End If

        ' Set minimum and maximum font size values
        Dim minFontSize As Double = 2
        Dim maxFontSize As Double = 250
        ' The value read here is not used afterwards, because the loop overwrites NoGridFontSize
        ' on every pass.
        Dim currentFont As Double = NoGridFontSize
        Dim toleranceFont As Double = 0.5

        ' Binary search on font size between 2 and 250. Each pass tries the midpoint and
        ' halves the range: the first try is 126, and if that is too tall the next is 64. It
        ' stops once the measured height is within 0.5 px of the target, or once the search
        ' range is narrower than that tolerance.
        Do While maxFontSize - minFontSize > toleranceFont
            NoGridFontSize = (minFontSize + maxFontSize) / 2
            ' Measuring with unlimited space gives the text's natural size at the current
            ' NoGridFontSize, so the height compared below reflects the font just tried.
            NoGridTopic.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim desiredFontSize = NoGridTopic.DesiredSize
            Dim difHeight = desiredFontSize.Height - desiredHeight
            Dim absoluteDifHeight = Math.Abs(difHeight)
            If absoluteDifHeight < toleranceFont Then
                Exit Do
            ElseIf desiredFontSize.Height < desiredHeight Then
                minFontSize = NoGridFontSize
            Else
                maxFontSize = NoGridFontSize
            End If
        Loop



        NoGridTopic.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim finalDesiredFontSize = NoGridTopic.DesiredSize
        ' Split the question into words and extract the last word

        Dim words As String() = NoGridTopic.Text.Split(" "c)
        ' A single-word question skips this step. Otherwise the last word is measured separately
        ' at the chosen font, and the font is cut by 2 when the computed width exceeds the
        ' available width.
        If words.Length > 1 Then
            Dim lastWord As String = words.Last()
            Dim remainingText As String = String.Join(" ", words.Take(words.Length - 1))

            ' Create a new TextBlock with only the last word
            Dim lastWordTextBlock As New TextBlock() With {
                .Text = lastWord,
                .FontSize = NoGridFontSize,
                .FontFamily = NoGridTopic.FontFamily
            }
            ' Measure the last word
            lastWordTextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim finalLastWordSize = lastWordTextBlock.DesiredSize
            Dim totalWidth = finalLastWordSize.Width + finalDesiredFontSize.Width - finalLastWordSize.Width
            If totalWidth > desiredWidth Then
                NoGridFontSize = NoGridFontSize - 2
            End If
        End If
        NoGridTopic.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        ' A second 2-point reduction applies when the whole topic is still wider than NoGrid. This
        ' check uses the measurement from before the reduction above, so one call can lower the
        ' font by up to 4.
        If NoGridTopic.DesiredSize.Width > desiredWidth Then
            NoGridFontSize = NoGridFontSize - 2
        End If
        ' The first row is resized to the text height only once, on the first fit. Later calls
        ' keep the row height and change only the font.
        If NoGridPreviewIsReady = False Then
            'Update First Row to match the height of the top results panel to fit the question
            NoGrid.RowDefinitions(0).Height = New GridLength(NoGridTopic.DesiredSize.Height)
            NoGridPreviewIsReady = True
        End If
        Return
    End Sub

    Private Sub hideHelpMessage(sender As Object, e As RoutedEventArgs)
        ShowHelpMessage = False

        ' tipCount means: positive is the number of hints left, 0 is none left, and -1 is no user
        ' settings. Each case raises UpdateTipsCount; only -1 shows no toast. The count 2 gets the
        ' plural wording, but other counts above 1 use the singular.
        If tipCount > 0 Then  'Timer passed and tips should be shown again for user
            If tipCount = 2 Then
                ShowToastMessageLocal(tipCount.ToString + " more hints remaining", "Tips")
            Else
                ShowToastMessageLocal(tipCount.ToString + " more hint remaining", "Tips")
            End If

            RaiseEvent UpdateTipsCount()

        ElseIf tipCount = 0 Then
            ShowToastMessageLocal("No more hints. Go to Settings Sidebar to reset tutorials.", "Tips")
            RaiseEvent UpdateTipsCount()
        ElseIf tipCount = -1 Then
            RaiseEvent UpdateTipsCount()  'No user Settings
        End If
    End Sub

    Private Sub OnOpenPollingMain(sender As Object, e As RoutedEventArgs)
        ' Opening from this button does nothing while the sidebar is shown. When it does open, it
        ' also shows the spacebar tip, which hideHelpMessage later dismisses.
        If Not ShowSidebar Then
            OnOpenPolling(-1)
            helpMessageBlock.Text = "Tip: Press Spacebar to Open and Close the Vote."
            ShowHelpMessage = True
        End If
    End Sub
    ''' <summary>
    ''' Shows Toast messages with customizable visibility time.
    ''' </summary>
    ''' <param name="message">String Message to be displayed.</param>
    ''' <param name="header">Title of the Message box.</param>
    ''' <param name="toastVisibilityTime">Time for which the toast message should be visible.</param>
    ''' <remarks></remarks>
    Private Sub ShowToastMessageLocal(message As String, header As String, Optional toastVisibilityTime As Double = 3000)
        Try
            ToastHeader.Text = header
            ToastMessage.Text = message
            ToastMessageGrid.Visibility = Visibility.Visible
            'Start the timer to hide the toast message
            If (toastVisibilityTime > 0) Then

                ' A single timer is created lazily and reused by later toasts, each of which sets
                ' its own interval. A visibility time of 0 or less leaves the toast shown with no
                ' timer.
                If _HideToastTimer Is Nothing Then
                    _HideToastTimer = New System.Windows.Threading.DispatcherTimer
                End If

                _HideToastTimer.Interval = TimeSpan.FromMilliseconds(toastVisibilityTime)
                _HideToastTimer.IsEnabled = True
                ' Removing before adding keeps at most one Tick subscription, so repeated toasts
                ' do not stack handlers.
                RemoveHandler _HideToastTimer.Tick, AddressOf HideToastTimer_Tick
                AddHandler _HideToastTimer.Tick, AddressOf HideToastTimer_Tick

            End If
        Catch ex As Exception
            Me.HandleException(ex, "ShowToastMessageLocal()", False)
        End Try

    End Sub
    Private Sub HideToastTimer_Tick()
        ' Only collapses the toast grid; the timer's enabled state is left as it is.
        ToastMessageGrid.Visibility = Visibility.Collapsed


    End Sub
    Private Sub SizeChanged_handler(sender As Object, e As SizeChangedEventArgs)
        ' The font is refitted on resize only in the no-grid view, because ChangeFontHandler
        ' measures against NoGrid's row and width.
        If CurrentGridType = ElectionAppEnums.VotingGridTypeEnum.NoGrid Then
            ' Code to resize or adjust textbox size
            ChangeFontHandler()
        End If
    End Sub

    Private Sub BtnPauseResume_Click(sender As Object, e As RoutedEventArgs)
        If IsPaused = True Then
            OnResumePolling()
        Else
            OnPausePolling()
        End If

    End Sub

    Private Sub BackColorPicker_SelectedColorChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Color?))
        Try

            ' The view model brush sets the not-voted colour used from now on. The loop below
            ' recolours participants already in the not-voted state so the current grid matches at
            ' once.
            VoteColorsViewModel.DidNotVoteSolidColorBrush = BackColorBrush


            For Each participant In MyParticipants.Where(Function(x) x.ResponseState = GridParticipant.ResponseStateEnumeration.HasNotVoted)
                participant.ResponseStateColor = BackColorBrush
            Next
        Catch ex As Exception
            Me.HandleException(ex, "BackColorPicker_SelectedColorChanged()", False)
        End Try
    End Sub

    Private Sub TxbGridSize_GotFocus(sender As Object, e As RoutedEventArgs)
        ' Selecting all text on focus lets a new size be typed over the old one.
        CType(sender, TextBox).SelectAll()
    End Sub

    Private Sub TxbGridSize_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' The apply button is shown only for edits made while the sidebar is open.
        If ShowSidebar Then
            GridSizeBtnShow = True
        End If
    End Sub

    Private Sub TxbGridSize_KeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Enter Then
            Select Case CurrentGridType
                ' The no-grid view has no rows or columns, so Enter does nothing there.
                Case ElectionAppEnums.VotingGridTypeEnum.NoGrid
                Case ElectionAppEnums.VotingGridTypeEnum.AnswersGrid
                    SetGridSize(TxbAGridRows, TxbAGridCols, AGridSizeButton)
                Case ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid
                    SetGridSize(TxbPGridRows, TxbPGridCols, PGridSizeButton)
                Case ElectionAppEnums.VotingGridTypeEnum.ParticipantGroupsGrid
                    SetGridSize(TxbGGridRows, TxbGGridCols, GGridSizeButton)
            End Select
        End If
    End Sub
    Private Sub SetGridSize(rowTextBox As TextBox, colTextBox As TextBox, _button As Button)

        ' The text boxes' raw strings are copied into SetRows/SetCols, which GridSizeButton_Click
        ' then validates. Running the click handler directly applies the size without a real
        ' button press.
        SetRows = rowTextBox.Text
        SetCols = colTextBox.Text
        GridSizeButton_Click(_button, New RoutedEventArgs(ButtonBase.ClickEvent, _button))

        ' Handle the focus based on the currently focused textbox
        If rowTextBox.IsFocused Then
            colTextBox.Focus()
        Else
            _button.Focus()
        End If
    End Sub
    Private Sub GridSizeButton_Click(sender As Object, e As RoutedEventArgs)


        ' Check if SetRows and SetCols are numeric
        Dim rowValue As Integer
        Dim colValue As Integer

        ' A size is accepted only when both values parse as integers between 1 and 20.
        If Integer.TryParse(SetRows, rowValue) AndAlso Integer.TryParse(SetCols, colValue) Then
            ' Check if both inputs are between 1 and 20
            If rowValue > 20 OrElse colValue > 20 OrElse rowValue < 1 OrElse colValue < 1 Then
                ' For example rows "0" and columns "5" parse but fail the range, so this toast is
                ' shown and nothing changes. "abc" fails parsing and reaches the second toast
                ' instead.
                RaiseEvent ShowToastMessage("Both Row and Column values must be between 1 and 20.", "Input Validation", 2000)
                Return
            End If
        Else

            RaiseEvent ShowToastMessage("Please enter valid numeric values for Row and Column.", "Input Validation", 2000)
            Return
        End If

        'Set the number of rows and columns
        RowCount = SetRows
        ' Once both values pass, the grid events go out in order: the questions grid first, then
        ' the size update. The participant paging is reset for the new cell count, and the apply
        ' button is hidden again.
        ColumnCount = SetCols
        RaiseEvent SetCurrentQuestionsGrid(RowCount, ColumnCount)
        RaiseEvent UpdateGridSizeEvent(RowCount, ColumnCount)
        ResetParticipantGridPageSettings()
        GridSizeBtnShow = False
    End Sub
#End Region


#Region "Layouts Comfortable_Click/Compact Click"

    Private Sub Comfortable_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Turning local updates off before applying the preset means this control's setting
            ' handlers that fire during the change skip their own VotingGridSettingsUpdated. The
            ' flag is restored before the single event is raised.
            Me.UpdateSettingsLocally = False
            ApplyComfortableLayoutSettings()
            UpdateSettingsLocally = True
            RaiseEvent VotingGridSettingsUpdated()

        Catch ex As Exception
            Me.HandleException(ex, "Comfortable_Click()", False)
        End Try
    End Sub
    Private Sub Compact_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Same suppression pattern as Comfortable_Click. If applying the settings throws, the
            ' flag stays False and later single setting changes raise no settings event.
            Me.UpdateSettingsLocally = False
            ApplyCompactLayoutSettings()
            UpdateSettingsLocally = True

            RaiseEvent VotingGridSettingsUpdated()

        Catch ex As Exception
            Me.HandleException(ex, "Compact_Click()", False)
        End Try

    End Sub
#End Region


    Private Sub SubmitResponse_Button_Click(sender As Object, e As RoutedEventArgs)
        ' The button only switches the hardware polling manager into demo mode; it does not submit
        ' anything itself.
        MyHardwarePollingManager.DemoMode = True
    End Sub

    ''' <summary>
    ''' Handles when a participant joins.
    ''' </summary>
    ''' <param name="pollingParticipantId">Participant ID</param>
    ''' <param name="participantDataList">GridParticipantList from Service</param>
    Public Sub TownVoteParticipantJoined(pollingParticipantId As Integer, participantDataList As List(Of ParticipantData), finished As Boolean, GetPLJoinSessionDataVM As List(Of GetPLJoinSessionDataVM)) Handles CloudVoteProHubProxy.NewParticipantJoined

        ' Each join moves the id into the active set and out of the inactive one before the counts
        ' are recomputed. The participant data and finished arguments are not used here.
        _ActiveParticipants.Add(pollingParticipantId)
        _InactiveParticipants.Remove(pollingParticipantId)
        UpdateParticipantCounts()
    End Sub

    Public Sub TownVoteParticipantLeft(pollingParticipantId As Integer) Handles CloudVoteProHubProxy.ParticipantLeft

        ' The mirror of a join: the id moves from active to inactive, and the counts are pushed to
        ' the host.
        _ActiveParticipants.Remove(pollingParticipantId)
        _InactiveParticipants.Add(pollingParticipantId)
        UpdateParticipantCounts()
    End Sub

    Private Sub UpdateParticipantCounts()
        ' The counts are always taken from the collections rather than kept as running totals, so
        ' they cannot drift from the stored ids.
        ActiveParticipantsCount = _ActiveParticipants.Count
        InActiveParticipantsCount = _InactiveParticipants.Count
        RaiseEvent UpdateParticipantCountsEvent(ActiveParticipantsCount, InActiveParticipantsCount)
    End Sub

    Public Sub IncreaseCategoryFontSize()
        ' Starting from a multiple of ten, the size steps by 10 and stays between 10 and 90. For
        ' example 80 goes to 90, and a further increase is refused.
        If CategoryFontSize < 90 Then
            CategoryFontSize += 10
        End If
    End Sub

    Public Sub DecreaseCategoryFontSize()
        ' The lower limit mirrors the increase: 20 steps down to 10, and at 10 the decrease is
        ' ignored.
        If CategoryFontSize > 10 Then
            CategoryFontSize -= 10
        End If
    End Sub

    Private Sub IncreaseCategoryFontSize_Click(sender As Object, e As RoutedEventArgs)
        IncreaseCategoryFontSize()
    End Sub

    Private Sub DecreaseCategoryFontSize_Click(sender As Object, e As RoutedEventArgs)
        DecreaseCategoryFontSize()
    End Sub
End Class
