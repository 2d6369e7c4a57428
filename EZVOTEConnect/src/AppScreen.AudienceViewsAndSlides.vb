' Drives the audience-facing slide show viewer for a polling session and moves the presentation
' between slides. Chart type, legend, value mode and label mode come from the template settings
' when they exist, and from the session header's audience view otherwise. Open, closed and idle
' polling each get their own viewer look. Slide navigation branches on whether there is a slide
' deck and whether the show is online (sent to the hub) or offline (run through the local poll
' service). Offline moves clear highlighted answers, write the audience view, show a slide as
' Active or Idle, set the keyboard state, and then realign ActiveTemplateSlide and
' ActivePollingSlide. The methods share state through _ActivePollingSessionHeader,
' _ActivePollingSession, _ActiveTemplateSession, _UpdateChartData and _ActivePollResponseCount,
' and each one routes its exceptions to HandleException rather than letting them reach the caller.
Option Explicit On

Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports EZVOTEConnect.CloudVote
Imports EZVOTEConnect.CommonComponents
Imports CloudVoteAPIViewModels
Imports SlideShowSetupControl
Imports System.Collections.ObjectModel
Imports Microsoft.AspNetCore.SignalR.Client
Imports PollServiceLibrary
Imports System.IO

Imports EZVOTE.CloudVotePathsLocator
Imports EZVOTEConnect.AppState
Imports PollModels

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window

#Region "VariableDeclarations"



#End Region

#Region "SignalR 2021 Client Implementation - Config Changes"

    ''' <summary>
    ''' Acts only when the header is non-null and its polling state is Open; any other state leaves
    ''' the chart as it is. Template settings take precedence over the header's audience view, so
    ''' the audience view is consulted only when there is no template session or it has no settings.
    ''' </summary>
    Private Sub UpdateGraph(targetPollingSessionHeader As SessionHeader)
        Try
            If targetPollingSessionHeader IsNot Nothing Then
                If targetPollingSessionHeader.PollingState = Session.PollingStateEnumeration.Open Then
                    If _ActiveTemplateSession IsNot Nothing AndAlso _ActiveTemplateSession.TemplateSettings IsNot Nothing Then
                        ' GetChartTypeEnum converts the template's default chart type into the
                        ' viewer's chart type enumeration.
                        Dim chartType As SlideShowViewerControl.Enums.ChartTypeEnumeration = GetChartTypeEnum(_ActiveTemplateSession.TemplateSettings.DefaultChartType)
                        ' The legend, the setup control and the Show call run only when the chart
                        ' type actually changes, so repeated updates with the same type do not
                        ' touch or re-show the chart.
                        If Not SlideShowViewerControlObj.PollingResult.Chart.ChartType = chartType Then
                            SlideShowViewerControlObj.PollingResult.Chart.ChartType = chartType
                            ' The legend is turned on only for Pie; for example, Donut or
                            ' StackedBar sets IsLegendShown to False.
                            SlideShowViewerControlObj.PollingResult.Chart.IsLegendShown = If(chartType = SlideShowViewerControl.Enums.ChartTypeEnumeration.Pie, True, False)

                            ' Keeps the setup control's results settings on the same chart type as
                            ' the viewer.
                            AnywherePollingSlideShowSetupControl.PollingResultsSettings.SetChartType(chartType)

                            ' ImageWithChart slides are not shown from here. This reads
                            ' ActiveTemplateSlide, so that property must already point at the
                            ' current slide.
                            If Not ActiveTemplateSlide.SlideType = Slide.SlideTypeEnumeration.ImageWithChart Then
                                SlideShowViewerControlObj.PollingResult.Show()
                            End If
                        End If

                        ' Number shows raw counts and Percent shows percentages; any other value
                        ' leaves IsDataShownAsPercent unchanged, and it is only written when it
                        ' differs.
                        Select Case _ActiveTemplateSession.TemplateSettings.ChartValueType
                            Case TemplateSettings.ChartValueTypeEnum.Number
                                If SlideShowViewerControlObj.PollingResult.Chart.IsDataShownAsPercent Then
                                    SlideShowViewerControlObj.PollingResult.Chart.IsDataShownAsPercent = False
                                End If
                            Case TemplateSettings.ChartValueTypeEnum.Percent
                                If Not SlideShowViewerControlObj.PollingResult.Chart.IsDataShownAsPercent Then
                                    SlideShowViewerControlObj.PollingResult.Chart.IsDataShownAsPercent = True
                                End If
                        End Select

                        ' PercentageAndLetter maps to AxisLabelAndPercentage and LetterOnly maps
                        ' to AxisLabelOnly; other label types leave the current LabelType in
                        ' place.
                        Select Case _ActiveTemplateSession.TemplateSettings.ChartLabelType
                            Case TemplateSettings.ChartLabelTypeEnum.PercentageAndLetter
                                If Not SlideShowViewerControlObj.PollingResult.Chart.LabelType = SlideShowViewerControl.Enums.LabelTypeEnumeration.AxisLabelAndPercentage Then
                                    SlideShowViewerControlObj.PollingResult.Chart.LabelType = SlideShowViewerControl.Enums.LabelTypeEnumeration.AxisLabelAndPercentage
                                End If
                            Case TemplateSettings.ChartLabelTypeEnum.LetterOnly
                                If Not SlideShowViewerControlObj.PollingResult.Chart.LabelType = SlideShowViewerControl.Enums.LabelTypeEnumeration.AxisLabelOnly Then
                                    SlideShowViewerControlObj.PollingResult.Chart.LabelType = SlideShowViewerControl.Enums.LabelTypeEnumeration.AxisLabelOnly
                                End If
                        End Select
                    Else
                        ' Without template settings, the graph type maps LineColumn to
                        ' StackedColumn, LineBar to StackedBar, Pie to Pie, and any other value to
                        ' Donut. The legend is shown only in the Pie case.
                        Select Case targetPollingSessionHeader.AudienceView.GraphType
                            Case AudienceView.GraphTypeEnumeration.LineColumn
                                If Not SlideShowViewerControlObj.PollingResult.Chart.ChartType = SlideShowViewerControl.Enums.ChartTypeEnumeration.StackedColumn Then
                                    SlideShowViewerControlObj.PollingResult.Chart.ChartType = SlideShowViewerControl.Enums.ChartTypeEnumeration.StackedColumn
                                    SlideShowViewerControlObj.PollingResult.Chart.IsLegendShown = False

                                    AnywherePollingSlideShowSetupControl.PollingResultsSettings.SetChartType(SlideShowSetupControl.Enums.ChartTypeEnumeration.StackedColumn)
                                End If
                            Case AudienceView.GraphTypeEnumeration.LineBar
                                If Not SlideShowViewerControlObj.PollingResult.Chart.ChartType = SlideShowViewerControl.Enums.ChartTypeEnumeration.StackedBar Then
                                    SlideShowViewerControlObj.PollingResult.Chart.ChartType = SlideShowViewerControl.Enums.ChartTypeEnumeration.StackedBar
                                    SlideShowViewerControlObj.PollingResult.Chart.IsLegendShown = False

                                    AnywherePollingSlideShowSetupControl.PollingResultsSettings.SetChartType(SlideShowSetupControl.Enums.ChartTypeEnumeration.StackedBar)
                                End If
                            Case AudienceView.GraphTypeEnumeration.Pie
                                If Not SlideShowViewerControlObj.PollingResult.Chart.ChartType = SlideShowViewerControl.Enums.ChartTypeEnumeration.Pie Then
                                    SlideShowViewerControlObj.PollingResult.Chart.ChartType = SlideShowViewerControl.Enums.ChartTypeEnumeration.Pie
                                    SlideShowViewerControlObj.PollingResult.Chart.IsLegendShown = True

                                    AnywherePollingSlideShowSetupControl.PollingResultsSettings.SetChartType(SlideShowSetupControl.Enums.ChartTypeEnumeration.Pie)
                                End If
                            Case Else
                                If Not SlideShowViewerControlObj.PollingResult.Chart.ChartType = SlideShowViewerControl.Enums.ChartTypeEnumeration.Donut Then
                                    SlideShowViewerControlObj.PollingResult.Chart.ChartType = SlideShowViewerControl.Enums.ChartTypeEnumeration.Donut
                                    SlideShowViewerControlObj.PollingResult.Chart.IsLegendShown = False

                                    AnywherePollingSlideShowSetupControl.PollingResultsSettings.SetChartType(SlideShowSetupControl.Enums.ChartTypeEnumeration.Donut)
                                End If
                        End Select

                        ' The value mode here is read from the _ActivePollingSessionHeader field's
                        ' audience view, not from the parameter. Percentage turns percentages on,
                        ' NumberOfVotes turns them off, and other values leave the chart
                        ' unchanged.
                        Select Case _ActivePollingSessionHeader.AudienceView.ResponseSummaryViewType
                            Case AudienceView.ResponseSummaryViewTypeEnumeration.Percentage
                                If Not SlideShowViewerControlObj.PollingResult.Chart.IsDataShownAsPercent Then
                                    SlideShowViewerControlObj.PollingResult.Chart.IsDataShownAsPercent = True
                                End If
                            Case AudienceView.ResponseSummaryViewTypeEnumeration.NumberOfVotes
                                If SlideShowViewerControlObj.PollingResult.Chart.IsDataShownAsPercent Then
                                    SlideShowViewerControlObj.PollingResult.Chart.IsDataShownAsPercent = False
                                End If
                        End Select
                    End If
                End If
            End If
        Catch ex As Exception
            ' Settings applied before the exception stay in effect, so the chart can end up only
            ' partly updated.
            HandleException(ex, "UpdateGraph()")
        End Try
    End Sub

    ''' <summary>
    ''' Maps a vertical percentage to a message corner. Anything below 50, including negatives,
    ''' gives TopLeft; 50 to 99 gives BottomLeft; 100 or more gives BottomCenter. For example, 75
    ''' gives BottomLeft and 120 gives BottomCenter.
    ''' </summary>
    Private Function GetPollingInfoLocation(topPercentage As Integer) As SlideShowViewerControl.Enums.MessageLocationEnumeration
        Try
            If topPercentage < 50 Then
                Return SlideShowViewerControl.Enums.MessageLocationEnumeration.TopLeft
            ElseIf topPercentage > 49 AndAlso topPercentage < 100 Then
                Return SlideShowViewerControl.Enums.MessageLocationEnumeration.BottomLeft
            Else
                Return SlideShowViewerControl.Enums.MessageLocationEnumeration.BottomCenter
            End If
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
        ' Reached only when the code above throws, so TopLeft serves as the fallback location.
        Return SlideShowViewerControl.Enums.MessageLocationEnumeration.TopLeft
    End Function

    ''' <summary>
    ''' Order matters here: viewer properties are taken from the active header first, then the info
    ''' band, shadow and font are styled, then the please-vote position is set, and only then is the
    ''' message pushed to the setup controls and shown.
    ''' </summary>
    Private Sub ActivatePollingOpenAudienceView()
        Try
            UpdateSlideShowViewerProperties(_ActivePollingSessionHeader)

            ' The viewer receives the band height as 0.15; the setup methods and Show calls that
            ' follow all run after it is in place.
            SlideShowViewerControlObj.PollingInfo.Height = 0.15

            SlideShowViewerControlObj.DropShadowColor = Colors.Black
            SlideShowViewerControlObj.DropShadowDepth = 4
            SlideShowViewerControlObj.DropShadowOpacity = 0.8

            SlideShowViewerControlObj.PollingInfo.FontFamily = New FontFamily("Verdana")

            SetPleaseVotePosition()

            SetVotingOpenMessage()

            ' The message is computed again here rather than passed back from
            ' SetVotingOpenMessage. Both calls follow the same precedence, so the setup controls
            ' and the viewer show the same text.
            Dim votingOpenMessage As String = GetVotingOpenMessage()
            SlideShowViewerControlObj.PollingInfo.Show(votingOpenMessage)
        Catch ex As Exception
            HandleException(ex, "ActivatePollingOpenAudienceView")
        End Try
    End Sub

    ''' <summary>
    ''' Pushes one message string into both the anywhere and the mobile setup controls so their
    ''' general settings stay identical.
    ''' </summary>
    Private Sub SetVotingOpenMessage()
        Try
            Dim votingOpenMessage As String = GetVotingOpenMessage()

            AnywherePollingSlideShowSetupControl.GeneralSettings.SetVotingOpenMessage(votingOpenMessage)
            MobilePollingSlideShowSetupControl.GeneralSettings.SetVotingOpenMessage(votingOpenMessage)
        Catch ex As Exception
            HandleException(ex, "SetVotingOpenMessage")
        End Try
    End Sub

    ''' <summary>
    ''' Precedence is the template's PleaseVoteNowMessage when template settings exist; otherwise
    ''' the lockbox string under "PleaseVoteNowMessage" when it is not blank; otherwise "Please Vote
    ''' Now". If template settings exist but their message is whitespace, the lockbox is not
    ''' consulted and the default is used.
    ''' </summary>
    Private Function GetVotingOpenMessage() As String
        Try
            Dim votingOpenMessage As String = String.Empty

            If _ActiveTemplateSession IsNot Nothing AndAlso _ActiveTemplateSession.TemplateSettings IsNot Nothing Then
                votingOpenMessage = _ActiveTemplateSession.TemplateSettings.PleaseVoteNowMessage
            Else
                Dim lockboxMessage As String = MyLockboxManager.GetString("PleaseVoteNowMessage")
                If Not String.IsNullOrWhiteSpace(lockboxMessage) Then
                    votingOpenMessage = lockboxMessage
                End If
            End If

            ' Blank or whitespace-only results from either source fall back to the default text,
            ' so callers never receive an empty message.
            If String.IsNullOrWhiteSpace(votingOpenMessage) Then
                votingOpenMessage = "Please Vote Now"
            End If

            Return votingOpenMessage
        Catch ex As Exception
            HandleException(ex, "GetVotingOpenMessage")
        End Try
        ' Reached only after an exception, so the same default text is returned.
        Return "Please Vote Now"
    End Function

    ''' <summary>
    ''' Hides the please-vote band and styles the results panel: fade transition at the top, a width
    ''' of 0.4, bar spacing of 15, the title shown and square corners. It then decides whether the
    ''' results are visible.
    ''' </summary>
    Private Sub ActivatePollingClosedAudienceView()
        Try
            SlideShowViewerControlObj.PollingInfo.Hide()

            SlideShowViewerControlObj.DropShadowColor = Colors.Black
            SlideShowViewerControlObj.DropShadowDepth = 4
            SlideShowViewerControlObj.DropShadowOpacity = 0.8

            SlideShowViewerControlObj.PollingResult.FontFamily = New FontFamily("Verdana")
            SlideShowViewerControlObj.PollingResult.Location = SlideShowViewerControl.Enums.ResultsLocationEnumeration.Top
            SlideShowViewerControlObj.PollingResult.Transition = SlideShowViewerControl.Enums.ResultTransitionEnumeration.Fade
            SlideShowViewerControlObj.PollingResult.Width = 0.4
            SlideShowViewerControlObj.PollingResult.Chart.BarsInnerSpace = 15
            SlideShowViewerControlObj.PollingResult.Chart.IsTitleShown = True

            SlideShowViewerControlObj.PollingResult.Chart.CornerRadius = 0

            If _ActiveTemplateSession IsNot Nothing AndAlso _ActiveTemplateSession.TemplateSettings IsNot Nothing Then
                ' Builds exactly ten colours, taken in order from ChartOption1Color to
                ' ChartOption10Color, so the first data point gets option 1's colour.
                ' ConvertFromString throws on a string it cannot parse, which ends the method in
                ' the catch before results are shown or hidden.
                Dim colors As New List(Of Color)

                Dim templateSettings As TemplateSettings = _ActiveTemplateSession.TemplateSettings

                colors.Add(ColorConverter.ConvertFromString(templateSettings.ChartOption1Color))
                colors.Add(ColorConverter.ConvertFromString(templateSettings.ChartOption2Color))
                colors.Add(ColorConverter.ConvertFromString(templateSettings.ChartOption3Color))
                colors.Add(ColorConverter.ConvertFromString(templateSettings.ChartOption4Color))
                colors.Add(ColorConverter.ConvertFromString(templateSettings.ChartOption5Color))
                colors.Add(ColorConverter.ConvertFromString(templateSettings.ChartOption6Color))
                colors.Add(ColorConverter.ConvertFromString(templateSettings.ChartOption7Color))
                colors.Add(ColorConverter.ConvertFromString(templateSettings.ChartOption8Color))
                colors.Add(ColorConverter.ConvertFromString(templateSettings.ChartOption9Color))
                colors.Add(ColorConverter.ConvertFromString(templateSettings.ChartOption10Color))

                ' The ten colours are handed to SetDataPointColors as one list before any Show or
                ' Hide below.
                SlideShowViewerControlObj.PollingResult.Series.SetDataPointColors(colors)
                ' Results appear only when the template's ShowChart is set and the chart type is
                ' not None. Because this uses And rather than AndAlso, both conditions are always
                ' evaluated.
                If _ActiveTemplateSession.TemplateSettings.ShowChart And SlideShowViewerControlObj.PollingResult.Chart.ChartType <> SlideShowViewerControl.Enums.ChartTypeEnumeration.None Then
                    ' ImageWithChart slides hide the results panel even when a chart is
                    ' configured.
                    If Not ActiveTemplateSlide.SlideType = Slide.SlideTypeEnumeration.ImageWithChart Then
                        SlideShowViewerControlObj.PollingResult.Show()
                    Else
                        SlideShowViewerControlObj.PollingResult.Hide()
                    End If
                Else
                    ' With no chart to show, the operator gets a "Voting is now closed" toast
                    ' (2000 is passed as its third argument) and the results stay hidden.
                    ShowToastMessage("Voting is now closed", "Success", 2000)
                    SlideShowViewerControlObj.PollingResult.Hide()
                End If

            Else
                ' Without template settings, results are always shown, using whatever chart
                ' settings UpdateGraph last applied.
                SlideShowViewerControlObj.PollingResult.Show()
            End If
        Catch ex As Exception
            HandleException(ex, "ActivatePollingClosedAudienceView")
        End Try
    End Sub

    ''' <summary>
    ''' Hides the results only once the viewer has a positive ActualWidth, which WPF sets during
    ''' layout. Before the viewer has been laid out, this does nothing.
    ''' </summary>
    Private Sub ActivatePollingIdleAudienceView()
        Try
            If SlideShowViewerControlObj.ActualWidth > 0 Then
                SlideShowViewerControlObj.PollingResult.Hide()
            End If

        Catch ex As Exception
            HandleException(ex, "ActivatePollingIdleAudienceView")
        End Try
    End Sub

    ''' <summary>
    ''' slideOrdinal is a zero-based index into Slides; callers convert one-based ordinals before
    ''' calling. An index out of range throws inside Item and yields Undefined through the catch.
    ''' </summary>
    Private Function GetSlidePollingDisposition(ByRef pollingSession As Session, slideOrdinal As Integer) As Slide.PollingDispositionEnumeration
        Try
            Return pollingSession.Slides.Item(slideOrdinal).PollingDisposition
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        Return Slide.PollingDispositionEnumeration.Undefined
    End Function

    ''' <summary>
    ''' Resets the response count and then steps back one slide. Online template or import decks ask
    ''' the hub, while offline sessions drive the local poll service. A session with no slide deck
    ''' skips straight to hiding the operator view.
    ''' </summary>
    Private Sub OnPreviousSlide()
        Try
            Dim currentSlidePollingDisposition As Slide.PollingDispositionEnumeration = Slide.PollingDispositionEnumeration.[Undefined]

            _ActivePollResponseCount = 0

            If Not _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.NoSlideDeck Then
                Select Case _SlideShowType
                    Case SlideShowTypeEnumeration.Online
                        If _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.Template Or _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.Import Then
                            ' The guard keeps slide 1 from moving backward. False is passed to
                            ' HubShowSlide here and True in OnNextSlide.
                            If _ActivePollingSessionHeader.ActivePollSlideOrdinal > 1 Then
                                HubShowSlide(_ActivePollingSessionHeader.ActivePollSlideOrdinal, False)
                            End If
                        End If
                    Case SlideShowTypeEnumeration.Offline
                        Dim updatedAudienceView As AudienceView = _ActivePollingSessionHeader.AudienceView
                        ' Highlighted answers are cleared before the audience view is written, so
                        ' the slide being returned to does not carry over the current slide's
                        ' highlights.
                        updatedAudienceView.HighlightAnswerOrdinals = ""

                        _MyLocalPollService.SetAudienceView(MyLocalCredential, _ActivePollingSessionKey, updatedAudienceView)

                        ' For ordinal 3, disposition is read at index 1 (slide 2) and the service
                        ' is asked to show ordinal 2, so both refer to the previous slide.
                        If _ActivePollingSessionHeader.ActivePollSlideOrdinal > 1 Then
                            'Get the polling disposition of the current slide

                            currentSlidePollingDisposition = GetSlidePollingDisposition(_ActivePollingSession, _ActivePollingSessionHeader.ActivePollSlideOrdinal - 2)

                            ' A previously active poll turns _UpdateChartData on and reopens the
                            ' slide as Active; any other disposition shows it as Idle.
                            If currentSlidePollingDisposition = Slide.PollingDispositionEnumeration.Active Then
                                _UpdateChartData = True

                                'Reactivate polling and show the polling results
                                _MyLocalPollService.ShowSlide(MyLocalCredential, _ActivePollingSession.SessionKey, _ActivePollingSessionHeader.ActivePollSlideOrdinal - 1,
                                                        Session.SlideShowStateEnumeration.Active)
                            Else
                                _UpdateChartData = False

                                'Set the active polling audience view to idle
                                _MyLocalPollService.ShowSlide(MyLocalCredential, _ActivePollingSession.SessionKey, _ActivePollingSessionHeader.ActivePollSlideOrdinal - 1,
                                                        Session.SlideShowStateEnumeration.Idle)
                            End If
                        End If

                        'Set the keyboard to active
                        If currentSlidePollingDisposition = Slide.PollingDispositionEnumeration.Active Then
                            ' The disposition stays Undefined when already on slide 1, so in that
                            ' case the keyboard is set to Idle.
                            SetKeyboardState(Session.SlideShowStateEnumeration.Active)
                        Else
                            SetKeyboardState(Session.SlideShowStateEnumeration.Idle)
                        End If
                End Select
            End If

            ' Runs on every path, including sessions with no slide deck and online shows.
            HideOperatorView()

            ' The header ordinal is not refreshed in this method, so it still holds the pre-move
            ' value, and ordinal minus 2 is the previous slide as a zero-based index. The template
            ' slide is updated only when the template has slides.
            If _ActivePollingSessionHeader.ActivePollSlideOrdinal > 1 AndAlso _SlideShowType = SlideShowTypeEnumeration.Offline Then
                If _ActiveTemplateSession.Slides.Count > 0 Then
                    ActiveTemplateSlide = Me._ActiveTemplateSession.Slides.Item(_ActivePollingSessionHeader.ActivePollSlideOrdinal - 2)
                End If

                ' ActivePollingSlide uses the same index as the template slide so the two stay
                ' aligned.
                ActivePollingSlide = Me._ActivePollingSession.Slides.Item(_ActivePollingSessionHeader.ActivePollSlideOrdinal - 2)
            End If
        Catch ex As Exception
            HandleException(ex, "OnPreviousSlide()")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the exit flag and response count, then advances. Without a slide deck offline, it may
    ''' append a blank slide; with a deck, it moves to the next existing slide or flags the end of
    ''' the session.
    ''' </summary>
    Private Sub OnNextSlide()
        Try
            _ExitButtonPressed = False
            Dim showEndSession As Boolean = False
            Dim currentSlidePollingDisposition As Slide.PollingDispositionEnumeration = Slide.PollingDispositionEnumeration.[Undefined]

            _ActivePollResponseCount = 0

            ' Online sessions without a slide deck do nothing in this branch. Offline ones reload
            ' the session from the local service first, so the blank-slide check uses current
            ' data.
            If _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.NoSlideDeck Then
                Select Case _SlideShowType
                    Case SlideShowTypeEnumeration.Online

                    Case SlideShowTypeEnumeration.Offline
                        _ActivePollingSession = _MyLocalPollService.GetPollingSession(MyLocalCredential, _ActivePollingSession.SessionKey)

                        Dim addBlankSlide As Boolean = False

                        ' A blank slide is appended when there are no polls yet, or when the last
                        ' poll's SlideOrdinal is at or before the active ordinal. For example, a
                        ' last poll on slide 3 with active ordinal 3 adds slide 4.
                        If _ActivePollingSession.Polls.Count = 0 Then
                            addBlankSlide = True
                        Else
                            If _ActivePollingSession.Polls.Last.SlideOrdinal <= _ActivePollingSession.ActivePollSlideOrdinal Then
                                addBlankSlide = True
                            End If
                        End If

                        If addBlankSlide Then
                            Dim newBlankSlide As New Slide
                            ' With 3 existing slides, the new slide gets ordinal 4, the question
                            ' "Slide 4", and answers "Answer 1" through "Answer n" for n equal to
                            ' _NumberOfAnswers. If n is zero or less, the slide has no answers.
                            newBlankSlide.SlideOrdinal = _ActivePollingSession.Slides.Count + 1
                            newBlankSlide.Question = New Question
                            newBlankSlide.Question.QuestionText = "Slide " & newBlankSlide.SlideOrdinal
                            For i As Integer = 1 To _NumberOfAnswers
                                Dim answer As New Answer
                                answer.AnswerOrdinal = i
                                answer.AnswerText = "Answer " & i
                                newBlankSlide.Question.Answers.Add(answer)
                            Next
                            _ActivePollingSession.Slides.Add(newBlankSlide)
                            ' Advances the active ordinal to match the appended slide, and the
                            ' placeholder image name below is built from this new value.
                            _ActivePollingSession.ActivePollSlideOrdinal += 1

                            'If this is a connect to a poll service poll then also copy the slidenotavailabl.jpg from the local templates folder to the slides folder in the localpollingsessionsfolder for the new slide
                            If AppStateModel.PollingAppType = DorravoCloudVoteEnums.PollingAppType.Anywhere Then
                                ' The placeholder image comes from the Resources folder under the
                                ' install root.
                                Dim sourceImageFilePath As String = CommonComponents.ConnectAppInstallDirRootPath & "\Resources\SlideNotAvailable.jpg"

                                Dim destinationFilePath As String = _MyPollingSessionResourcesPath & "\Slide" & _ActivePollingSession.ActivePollSlideOrdinal & ".jpg"
                                ' Copies the placeholder only when the destination is missing, so
                                ' an image already present for that slide number is kept.
                                Dim exists As Boolean = IO.File.Exists(destinationFilePath)
                                If Not exists Then
                                    My.Computer.FileSystem.CopyFile(sourceImageFilePath, destinationFilePath)
                                End If

                                ' Enabling the number buttons happens only for the Anywhere app
                                ' type, inside the same block as the image copy.
                                enableNumberButtons()

                            End If

                            ' The session, including the new slide and ordinal, is saved to the
                            ' local service before the slide is shown.
                            _MyLocalPollService.PutPollingSession(MyLocalCredential, _ActivePollingSession.SessionKey, _ActivePollingSession)

                        End If

                        Dim updatedAudienceView As AudienceView = _ActivePollingSessionHeader.AudienceView
                        updatedAudienceView.HighlightAnswerOrdinals = ""

                        _MyLocalPollService.SetAudienceView(MyLocalCredential, _ActivePollingSessionKey, updatedAudienceView)

                        ' Always shows the last slide, by Slides.Count, as Idle, whether or not a
                        ' slide was just added.
                        _MyLocalPollService.ShowSlide(MyLocalCredential, _ActivePollingSession.SessionKey, _ActivePollingSession.Slides.Count, Session.SlideShowStateEnumeration.Idle)

                        SetKeyboardState(Session.SlideShowStateEnumeration.Idle)
                End Select
            Else
                Select Case _SlideShowType
                    Case SlideShowTypeEnumeration.Online
                        If _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.Template Or _SlideDeckSourceType = SlideDeckSourceTypeEnumeration.Import Then
                            ' Online advances only while the ordinal is below SlideCount; on the
                            ' last slide, the end-session flow runs instead.
                            If _ActivePollingSessionHeader.ActivePollSlideOrdinal < _ActivePollingSessionHeader.SlideCount Then
                                HubShowSlide(_ActivePollingSessionHeader.ActivePollSlideOrdinal, True)
                            Else
                                showEndSession = True
                            End If
                        End If
                    Case SlideShowTypeEnumeration.Offline
                        Dim updatedAudienceView As AudienceView = _ActivePollingSessionHeader.AudienceView
                        updatedAudienceView.HighlightAnswerOrdinals = ""

                        _MyLocalPollService.SetAudienceView(MyLocalCredential, _ActivePollingSessionKey, updatedAudienceView)

                        'Get the highlight answer settings for the display

                        UpdateActivePollingSessionHeader()

                        ' Compared after the header has been refreshed. Because the ordinal is
                        ' one-based, used as a zero-based index it names the next slide: for
                        ' ordinal 2 of 5, index 2 is slide 3 and ShowSlide receives 3.
                        If _ActivePollingSessionHeader.ActivePollSlideOrdinal < _ActivePollingSessionHeader.SlideCount Then
                            'Get the polling disposition of the current slide
                            currentSlidePollingDisposition = GetSlidePollingDisposition(_ActivePollingSession, _ActivePollingSessionHeader.ActivePollSlideOrdinal)

                            ' The next slide's disposition decides between reopening it as Active,
                            ' which also turns _UpdateChartData on, and showing it as Idle.
                            If currentSlidePollingDisposition = Slide.PollingDispositionEnumeration.Active Then
                                _UpdateChartData = True

                                'Reactivate polling and show the polling results
                                _MyLocalPollService.ShowSlide(MyLocalCredential, _ActivePollingSession.SessionKey, _ActivePollingSessionHeader.ActivePollSlideOrdinal + 1,
                                                        Session.SlideShowStateEnumeration.Active)
                            Else
                                _UpdateChartData = False

                                'Set the active polling audience view to idle
                                _MyLocalPollService.ShowSlide(MyLocalCredential, _ActivePollingSession.SessionKey, _ActivePollingSessionHeader.ActivePollSlideOrdinal + 1,
                                                        Session.SlideShowStateEnumeration.Idle)
                            End If

                        Else
                            ' On the last slide nothing is shown, and the end-session flow below
                            ' takes over.
                            showEndSession = True
                        End If

                        ' The keyboard follows the disposition that was read. At the end of the
                        ' session it stays Undefined, so the keyboard goes to Idle.
                        If currentSlidePollingDisposition = Slide.PollingDispositionEnumeration.Active Then
                            SetKeyboardState(Session.SlideShowStateEnumeration.Active)
                        Else
                            SetKeyboardState(Session.SlideShowStateEnumeration.Idle)
                        End If
                End Select
            End If

            ' Participant view models are populated before the save popup opens.
            If showEndSession Then
                PopulateParticipantsViewModel()
                ShowLongOperationPopup("EndSessionSaveView")
            End If

            ' The operator view is hidden and its polling controls storyboard started on every
            ' path, including the end-of-session path.
            HideOperatorView()
            BeginHideOperatorPollingControlsStoryboard()

            ' Slide realignment is skipped when the session is ending, since there is no following
            ' slide to point at.
            If _SlideShowType = SlideShowTypeEnumeration.Offline AndAlso Not showEndSession Then
                If _ActiveTemplateSession.Slides.Count > 0 Then
                    ' This runs for every offline session that is not ending, with a slide deck or without one.
                    ' It indexes by the header's ordinal, which as a zero-based index is the
                    ' slide after the current one.
                    ActiveTemplateSlide = Me._ActiveTemplateSession.Slides.Item(_ActivePollingSessionHeader.ActivePollSlideOrdinal)
                End If

                ' Uses the same index as the template slide above; an index past the end throws
                ' and is handled by the catch.
                ActivePollingSlide = Me._ActivePollingSession.Slides.Item(_ActivePollingSessionHeader.ActivePollSlideOrdinal)
            End If

        Catch ex As Exception
            HandleException(ex, "OnNextSlide()")
        End Try
    End Sub

    ''' <summary>
    ''' Latecomers are always populated; merging and saving them happens only when the step-by-step
    ''' view is enabled.
    ''' </summary>
    Private Sub PopulateParticipantsViewModel()
        Try
            PopulateLateComersViewModel()
            If _PresenterViewModelObj.ShowStepByStepView Then
                MergeAndSaveLatecomerViewModel()
            End If
        Catch ex As Exception
            HandleException(ex, "PopulateParticipantsViewModel()")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a view model for each participant not flagged as a latecomer. The Where filter is
    ''' deferred until the For Each enumerates the query.
    ''' </summary>
    Private Sub PopulateParticipantsFromLocalDataStore(sessionKey As String)
        Try
            Dim participantViewModel As ParticipantViewModel = Nothing
            Dim participants = (From singleParticipant As Participant In _MyLocalPollService.GetPollingSessionParticipants(MyLocalCredential, sessionKey)
                                Where singleParticipant.IsLatecomer = False
                                Select singleParticipant)

            If participants IsNot Nothing Then
                For Each singleParticipant As Participant In participants
                    participantViewModel = New ParticipantViewModel
                    participantViewModel.ParticipantKey = singleParticipant.ParticipantKey
                    ' The display key is the keypad prefix in upper case, then the participant key
                    ' after ReplaceFirstOccurrance("000", ""), then the keypad postfix in upper
                    ' case.
                    participantViewModel.DisplayParticipantKey = _ParticipantValidationManager.KeypadSnPrefix.ToUpper() & singleParticipant.ParticipantKey.ReplaceFirstOccurrance("000", "") & _ParticipantValidationManager.KeypadSnPostfix.ToUpper()
                    participantViewModel.ParticipantTag = singleParticipant.Tag
                    ' Appends to _ParticipantViewModels; existing entries are kept.
                    _ParticipantViewModels.Add(participantViewModel)
                Next
            End If

        Catch ex As Exception
            HandleException(ex, "PopulateParticipantsViewModel()")
        End Try
    End Sub

#End Region


End Class
End Namespace
