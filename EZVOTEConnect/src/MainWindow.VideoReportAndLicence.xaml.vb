' Builds the timeline video report and wires up several smaller window actions: the media player
' choice, the reports-only layout, returning to the presenter, subscription links, poll deletion
' prompts, the two-factor caret and offline licence import. For the report,
' TimelineVideoButton_Click guards against a second viewer. SetupVideoReportViewer then has
' PopulateVideoReportViewModel fill _VideoReportDataModel, and the viewer window is created only
' after that. The model takes the selected timeline slide's responses and groups them by the
' answer each participant gave on the demographic slide. When there is no demographic slide, every
' participant goes into the "NA" group. Offline licence import feeds LoadLicense, which sets
' ForceOffline and logs in locally before copying the licence into the configuration folder.
Option Explicit On

Imports CloudVoteAPIViewModels.ResponseViewModels
Imports CloudVoteAPIClientLibrary
Imports LockboxManager
Imports PollServiceLibrary
Imports PollModels
Imports ProxyAwareComponents
Imports ObjectSerializer
Imports EasyOfficeXMLComponents
Imports System.Threading.Thread
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Collections.Concurrent
Imports Microsoft.AspNetCore.SignalR.Client
Imports System.Security.AccessControl
Imports Microsoft.Win32
Imports System.Windows.Xps
Imports System.Windows.Xps.Packaging
Imports CloudVoteAPIViewModels.EntityViewModels
Imports System.Text.RegularExpressions
Imports ARModels
Imports System.IO
Imports ClassConverter

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Private members"

    ''' <summary>
    ''' Viewer window for the timeline report; it is replaced with a new instance whenever it is
    ''' missing or no longer loaded.
    ''' </summary>
    Private _VideoReportViewer As VideoReportViewer
    ''' <summary>
    ''' Rebuilt from scratch by PopulateVideoReportViewModel each time the viewer is set up, so no
    ''' data carries over between runs.
    ''' </summary>
    Private _VideoReportDataModel As VideoReportViewerDataModel
    ''' <summary>
    ''' Set only after an offline licence loads successfully in LoadLicense.
    ''' </summary>
    Private ForceOffline As Boolean
    ''' <summary>
    ''' Raised first in btnBackToPresenter_Click, before this window resets its layout and hides.
    ''' </summary>
    Public Event BackToAgendaEvent As BackToAgendaEventEventHandler

    ''' <summary>
    ''' Lockbox key under which the chosen media player ("Windows" or "FFmpeg") is stored.
    ''' </summary>
    Private Const LockboxKey_MediaPlayer As String = "MediaPlayer"

#End Region

#Region "Timeline Video Report"

    ''' <summary>
    ''' Entry point for the report: it needs a timeline slide, and it opens a viewer only if none is
    ''' currently loaded.
    ''' </summary>
    Private Sub TimelineVideoButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            'Show the Timeline report
            If TimelineQuestionCombobox.SelectedItem Is Nothing Then
                ShowToastMessage("Please select a Timeline slide first.", "Alert", 3000)
                Return
            End If

            ' A closed viewer window is no longer loaded, so this lets the user reopen the report
            ' after closing it, while blocking a second concurrent viewer.
            If _VideoReportViewer Is Nothing OrElse Not _VideoReportViewer.IsLoaded Then
                SetupVideoReportViewer()
            Else
                ShowToastMessage("Cannot start the video. Make sure the Video Report Viewer is not already running.", "Alert", 6000)
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(TimelineVideoButton_Click))
        End Try
    End Sub

    ''' <summary>
    ''' Any failure while building the model or opening the window goes to HandleException instead
    ''' of escaping to the click handler.
    ''' </summary>
    Private Sub SetupVideoReportViewer()
        Try
            'Create viewmodel
            PopulateVideoReportViewModel()

            'Create the viewer window
            _VideoReportViewer = New VideoReportViewer
            ' The data model must be handed over before Show and Start, because Start plays using
            ' the video path and series already filled in.
            _VideoReportViewer.InitializeDataModel(_VideoReportDataModel)
            _VideoReportViewer.Show()
            _VideoReportViewer.Start()
        Catch ex As Exception
            HandleException(ex, NameOf(SetupVideoReportViewer))
        End Try
    End Sub

    ''' <summary>
    ''' Looks up a slide by its SlideOrdinal property, not by list position, and returns Nothing
    ''' when no slide matches.
    ''' </summary>
    Private Function GetSpecifiedSlide(TargetSession As PollModels.Session, SpecificSlideOrdinal As Integer) As PollModels.Slide
        Return TargetSession.Slides.FirstOrDefault(Function(s) s.SlideOrdinal = SpecificSlideOrdinal)
    End Function

    ''' <summary>
    ''' Builds four parts of the model: the video path, one series per demographic answer plus a
    ''' white "Average" series, the per-participant ResponseInfo lists keyed by VideoTime, and the
    ''' DataPoints lists keyed by VideoTime.
    ''' </summary>
    Private Sub PopulateVideoReportViewModel()
        Try
            'Populate the viewmodel for the viewer
            _VideoReportDataModel = New VideoReportViewerDataModel()
            ' The video is located through the template session key, while responses below are
            ' read using the polling session's own SessionKey.
            _VideoReportDataModel.VideoPath = MyLocalPollService.GetSlideVideoPath(TimelineQuestionCombobox.SelectedItem.SlideOrdinal, PollingSessionToExport.TemplateSessionKey, CommonComponents.MyLocalCredential, ".mp4")
            Dim DemoGraphicSlide As PollModels.Slide = Nothing
            ' Indexes Slides by position (ordinal minus one). Any failure, such as no demographic
            ' item being selected, leaves DemoGraphicSlide as Nothing, and the report then falls
            ' back to the single "NA" group.
            Try
                'Using ordinal based search
                DemoGraphicSlide = PollingSessionToExport.Slides(DemographicQuestionCombobox.SelectedItem.SlideOrdinal - 1)
            Catch
                'DO NOTHING
            End Try

            Dim dataSeriesColorName As String = String.Empty
            Dim counter As Integer = 1
            Dim converter As System.Windows.Media.BrushConverter = New System.Windows.Media.BrushConverter
            Dim SeriesInfoObj As SeriesInfo = Nothing
            If DemoGraphicSlide IsNot Nothing Then
                Dim sortedAnswers As List(Of PollModels.Answer) = DemoGraphicSlide.Question.Answers.ToList
                ' Answers are ordered by AnswerOrdinal so the counter lines up with the template
                ' colours: the answer with the lowest ordinal gets ChartOption1Color, the next
                ' gets ChartOption2Color, and so on.
                sortedAnswers.Sort(Function(c1 As PollModels.Answer, c2 As PollModels.Answer) c1.AnswerOrdinal.CompareTo(c2.AnswerOrdinal))
                For Each ans In sortedAnswers
                    SeriesInfoObj = New SeriesInfo
                    dataSeriesColorName = "ChartOption" & counter & "Color"
                    SeriesInfoObj.SeriesTitle = ans.AnswerText
                    ' The template setting is read by property name as a colour string and turned
                    ' into a Brush by BrushConverter.
                    SeriesInfoObj.SeriesColor = DirectCast(converter.ConvertFromString(CommonComponents.GetPropertyValue(PollingSessionToExport.TemplateSettings, dataSeriesColorName)), System.Windows.Media.Brush)
                    _VideoReportDataModel.Series.Add(SeriesInfoObj)
                    counter = counter + 1
                Next
            End If
            'Default series for Average series/datapoints
            SeriesInfoObj = New SeriesInfo
            ' Always appended last, even when there is no demographic slide, so the chart always
            ' has an average line.
            SeriesInfoObj.SeriesTitle = "Average"
            SeriesInfoObj.SeriesColor = System.Windows.Media.Brushes.White
            _VideoReportDataModel.Series.Add(SeriesInfoObj)

            ' Maps a participant key with leading zeros stripped to a group name. It is filled
            ' once and then used to tag every timeline response.
            Dim DemographicResponsesDictionary As New Dictionary(Of String, String)

            'Now to populate the individual response viewmodel doc
            'First get all the responses for the main timeline question
            Dim Responses As BindingList(Of PollModels.Response) = MyLocalPollService.GetPollResponsesFromDataStore(CommonComponents.MyLocalCredential.SubscriptionKey, CommonComponents.MyLocalCredential.WebAppID, PollingSessionToExport.SessionKey, TimelineQuestionCombobox.SelectedItem.PollOrdinal, PollModels.Slide.ResponseCollectionTypeEnumeration.Timeline, False)
            'Now for the Demographic question
            Dim DemographicResponses As BindingList(Of PollModels.Response) = Nothing
            Dim kp As String = String.Empty
            ' With a demographic slide, each participant's group is the text of the answer they
            ' chose there. Only the first response per participant is kept, because later
            ' duplicates are skipped.
            If DemoGraphicSlide Is Nothing = False Then
                DemographicResponses = MyLocalPollService.GetPollResponsesFromDataStore(CommonComponents.MyLocalCredential.SubscriptionKey, CommonComponents.MyLocalCredential.WebAppID, PollingSessionToExport.SessionKey, DemographicQuestionCombobox.SelectedItem.PollOrdinal, PollModels.Slide.ResponseCollectionTypeEnumeration.Reponse, False)
                For Each di In DemographicResponses
                    ' Leading zeros are trimmed so that keys such as "007" and "7" match between
                    ' demographic and timeline responses.
                    kp = di.ParticipantKey.TrimStart(New Char() {"0"c})
                    If DemographicResponsesDictionary.ContainsKey(kp) = False Then
                        DemographicResponsesDictionary.Add(kp, CommonComponents.GetAnswerText(DemoGraphicSlide.Question.Answers, di.SelectedAnswerOrdinal))
                    End If
                Next
            Else
                ' Without a demographic slide, the timeline responses are read again only to list
                ' the participants, and each of them is mapped to "NA".
                DemographicResponses = MyLocalPollService.GetPollResponsesFromDataStore(CommonComponents.MyLocalCredential.SubscriptionKey, CommonComponents.MyLocalCredential.WebAppID, PollingSessionToExport.SessionKey, TimelineQuestionCombobox.SelectedItem.PollOrdinal, PollModels.Slide.ResponseCollectionTypeEnumeration.Timeline, False)
                For Each di In DemographicResponses
                    kp = di.ParticipantKey.TrimStart(New Char() {"0"c})
                    If DemographicResponsesDictionary.ContainsKey(kp) = False Then
                        DemographicResponsesDictionary.Add(kp, "NA")
                    End If
                Next
            End If
            'Now to start processing the raw responses inorder to get the data points to draw the graph
            Dim SingleResponseVideoTimeTickViewModelForThisResponseList As List(Of ResponseInfo) = Nothing
            ' Groups raw responses by VideoTime into ResponseInfo lists. The first response at a
            ' given time creates the list, and later responses at that time are appended to it.
            For Each r In Responses
                SingleResponseVideoTimeTickViewModelForThisResponseList = Nothing
                kp = r.ParticipantKey.TrimStart(New Char() {"0"c})
                If _VideoReportDataModel.ResponseInfo.TryGetValue(r.VideoTime, SingleResponseVideoTimeTickViewModelForThisResponseList) Then
                    ' Participants who never answered the demographic question are placed in the
                    ' "NA" group.
                    If DemographicResponsesDictionary.ContainsKey(kp) = True Then
                        SingleResponseVideoTimeTickViewModelForThisResponseList.Add(New ResponseInfo With {.KeypadId = kp, .GroupName = DemographicResponsesDictionary(kp), .SelectedOption = r.SelectedAnswerOrdinal})
                    Else
                        SingleResponseVideoTimeTickViewModelForThisResponseList.Add(New ResponseInfo With {.KeypadId = kp, .GroupName = "NA", .SelectedOption = r.SelectedAnswerOrdinal})
                    End If
                Else
                    SingleResponseVideoTimeTickViewModelForThisResponseList = New List(Of ResponseInfo)
                    If DemographicResponsesDictionary.ContainsKey(kp) = True Then
                        SingleResponseVideoTimeTickViewModelForThisResponseList.Add(New ResponseInfo With {.KeypadId = kp, .GroupName = DemographicResponsesDictionary(kp), .SelectedOption = r.SelectedAnswerOrdinal})
                    Else
                        SingleResponseVideoTimeTickViewModelForThisResponseList.Add(New ResponseInfo With {.KeypadId = kp, .GroupName = "NA", .SelectedOption = r.SelectedAnswerOrdinal})
                    End If
                    _VideoReportDataModel.ResponseInfo.TryAdd(r.VideoTime, SingleResponseVideoTimeTickViewModelForThisResponseList)
                End If
            Next

            ' Each timeline response is tagged with its group name here, so the grouping queries
            ' below can use GroupName directly.
            Dim FinalFullRowDetailForWrite As List(Of PollModels.Response) = New List(Of PollModels.Response)
            For Each timelineResponse In Responses
                kp = timelineResponse.ParticipantKey.TrimStart(New Char() {"0"c})
                ' GroupName is passed ByRef, so VB writes the result back into the property. A
                ' missed lookup writes Nothing, which the next line turns into "NA".
                DemographicResponsesDictionary.TryGetValue(kp, timelineResponse.GroupName)
                If String.IsNullOrWhiteSpace(timelineResponse.GroupName) Then timelineResponse.GroupName = "NA"
                FinalFullRowDetailForWrite.Add(timelineResponse)
            Next

            ' One row per (group, VideoTime) pair, holding the mean of SelectedAnswerOrdinal. For
            ' example, group "A" answering 2 and 4 at time 10 gives a point of 3 titled "A".
            Dim filteredResponsesGroupedByGroupCodeAndVideoTime = From filRspsGrp In FinalFullRowDetailForWrite
                                                                  Group filRspsGrp By Grp = filRspsGrp.GroupName, filRspsGrp.VideoTime Into inGrp = Group, Average(filRspsGrp.SelectedAnswerOrdinal)
            Dim DataPointInfoForAVideoTimeTickForAllResponses As List(Of DataPointInfo) = Nothing
            For Each grp In filteredResponsesGroupedByGroupCodeAndVideoTime
                'For a selected timetick from the videobar, we are adding an entry for every unique group value
                'So, based on say the selection of a 3rd position(just as an example)course, we might have a page
                'and table with rows for each entry based on the first set of logic leading upto the selection box
                'We could do it this way too, but for the viewer, we need to produce a single entry(with an
                'overall average value) for each group combination.
                DataPointInfoForAVideoTimeTickForAllResponses = Nothing
                ' Points for the same VideoTime are collected into one list, one entry per group.
                If _VideoReportDataModel.DataPoints.TryGetValue(grp.VideoTime, DataPointInfoForAVideoTimeTickForAllResponses) Then
                    DataPointInfoForAVideoTimeTickForAllResponses.Add(New DataPointInfo With {.PointValue = grp.Average, .SeriesTitle = grp.Grp})
                Else
                    DataPointInfoForAVideoTimeTickForAllResponses = New List(Of DataPointInfo)
                    DataPointInfoForAVideoTimeTickForAllResponses.Add(New DataPointInfo With {.PointValue = grp.Average, .SeriesTitle = grp.Grp})
                    _VideoReportDataModel.DataPoints.TryAdd(grp.VideoTime, DataPointInfoForAVideoTimeTickForAllResponses)
                End If
            Next

            ' Groups the tagged responses by VideoTime alone, to add the Average point for each
            ' time tick.
            Dim filteredResponsesGroupedByVideoTime = From filRspsGrp In FinalFullRowDetailForWrite
                                                      Group filRspsGrp By Grp = filRspsGrp.VideoTime, filRspsGrp.VideoTime Into inGrp = Group
            For Each grp In filteredResponsesGroupedByVideoTime
                'For a selected timetick from the videobar, if Average needs to drawn on the chart,
                'the value has to be recalculated on these selections
                If _VideoReportDataModel.DataPoints.TryGetValue(grp.VideoTime, DataPointInfoForAVideoTimeTickForAllResponses) Then
                    ' The Average is the mean of the group means, not of the individual responses.
                    ' For example, group A with answers 2 and 4 (mean 3) and group B with 5 (mean
                    ' 5) gives 4, where the pooled mean would be 11/3.
                    Dim qry = From avgTimeTickVal In grp.inGrp
                              Group avgTimeTickVal By grp2 = avgTimeTickVal.GroupName Into inAvgGrp = Group, Average(avgTimeTickVal.SelectedAnswerOrdinal)
                    DataPointInfoForAVideoTimeTickForAllResponses.Add(New DataPointInfo With {
                        .PointValue = qry.Average(Function(x) x.Average),
                        .SeriesTitle = "Average"
                    })
                End If
            Next
            ' Copies the current player choice, which WindowsMediaPlayer_CheckBox_Click keeps up
            ' to date.
            _VideoReportDataModel.UseWindowsMediaPlayer = CommonComponents.UseWindowsMediaPlayer
        Catch ex As Exception
            HandleException(ex, NameOf(PopulateVideoReportViewModel))
        End Try
    End Sub

#End Region

#Region "Mail To Support - Support Click"
    ''' <summary>
    ''' Opens the system's default mail handler and marks the event handled so the hyperlink does
    ''' not process it further.
    ''' </summary>
    Sub MailtoSupportHyperLinkButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            Process.Start(New ProcessStartInfo("mailto:" & "support@product-help.example"))
            e.Handled = True
        Catch ex As Exception
            HandleException(ex, NameOf(MailtoSupportHyperLinkButton_Click))
        End Try
    End Sub


#End Region 'Support Section Changes

#Region "New Design Item Sliding Panel"
    ''' <summary>
    ''' Errors from the view model's connection attempt are reported through HandleException rather
    ''' than thrown.
    ''' </summary>
    Private Sub EstablishNotificationSystemConnection()
        Try
            _MainWindowViewModelObj.EstablishNotificationSystemConnection()
        Catch ex As Exception
            HandleException(ex, NameOf(EstablishNotificationSystemConnection))
        End Try
    End Sub

    ''' <summary>
    ''' Only the two listed notification actions do anything; any other value is ignored.
    ''' </summary>
    Private Sub TakeAction(action As DorravoCloudVoteEnums.NotificationAction)
        Try
            Select Case action
                Case DorravoCloudVoteEnums.NotificationAction.RetryConnection
                    _MainWindowViewModelObj.RetryNotificationSystemConnection()
                Case DorravoCloudVoteEnums.NotificationAction.SyncTemplates
                    ' Reuses the sync button's handler, passing Nothing as the event arguments.
                    SyncTemplatesButton_Click(Me, Nothing)
            End Select
        Catch ex As Exception
            HandleException(ex, NameOf(TakeAction))
        End Try
    End Sub


    ''' <summary>
    ''' Reads the view model's current flag, persists the choice as "Windows" or "FFmpeg" in the
    ''' lockbox, and then updates the shared flag that the video report reads.
    ''' </summary>
    Private Sub WindowsMediaPlayer_CheckBox_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs)
        Try
            If _MainWindowViewModelObj.UseWindowsMediaPlayer = True Then
                CommonComponents.MyLockboxManager.PutString(LockboxKey_MediaPlayer, "Windows")
            Else
                CommonComponents.MyLockboxManager.PutString(LockboxKey_MediaPlayer, "FFmpeg")
            End If
            CommonComponents.UseWindowsMediaPlayer = _MainWindowViewModelObj.UseWindowsMediaPlayer
        Catch ex As Exception
            HandleException(ex, NameOf(WindowsMediaPlayer_CheckBox_Click))
        End Try
    End Sub
#End Region 'New Design Item Sliding Panel

#Region "Reports only view"
    ''' <summary>
    ''' True while the window is in the presenter's reports-only layout. It is set and cleared only
    ''' by the two methods below.
    ''' </summary>
    Private _ReportsOnlyView As Boolean

    ''' <summary>
    ''' Hides the header, user, logo, dashboard, store area and notifications, and shows the
    ''' back-to-presenter controls. ResetReportsView sets each of these values back.
    ''' </summary>
    Friend Sub SetupReportsViewForPresenter()
        _MainWindowViewModelObj.ShowMainHeaderWithTabs = False
        _MainWindowViewModelObj.ShowLoggedInUser = False
        _MainWindowViewModelObj.ShowBrandLogo = False
        _MainWindowViewModelObj.ShowBackToPresenterBtn = True
        _MainWindowViewModelObj.ShowGoBackOnExit = True
        _MainWindowViewModelObj.IsDashboardVisible = False
        OnlineStoreLaunchArea.Visibility = System.Windows.Visibility.Collapsed
        NotificationPanel.Visibility = System.Windows.Visibility.Collapsed
        _ReportsOnlyView = True
    End Sub

    ''' <summary>
    ''' The exact inverse of SetupReportsViewForPresenter, value for value.
    ''' </summary>
    Public Sub ResetReportsView()
        _MainWindowViewModelObj.ShowMainHeaderWithTabs = True
        _MainWindowViewModelObj.ShowLoggedInUser = True
        _MainWindowViewModelObj.ShowBrandLogo = True
        _MainWindowViewModelObj.ShowBackToPresenterBtn = False
        _MainWindowViewModelObj.ShowGoBackOnExit = False
        _MainWindowViewModelObj.IsDashboardVisible = True
        OnlineStoreLaunchArea.Visibility = System.Windows.Visibility.Visible
        NotificationPanel.Visibility = System.Windows.Visibility.Visible
        _ReportsOnlyView = False
    End Sub
#End Region

#Region "Back to presenter"
    ''' <summary>
    ''' Must be assigned before the back button is used, because the handler below calls into it
    ''' without a null check or Try block.
    ''' </summary>
    Private presenterAppObj As MelvoZa.AppScreen

    ''' <summary>
    ''' The order is: notify listeners, restore the full layout so the window is normal the next
    ''' time it opens, then show the presenter screen, save its screenshot settings, and finally
    ''' hide this window.
    ''' </summary>
    Private Sub btnBackToPresenter_Click(sender As Object, e As RoutedEventArgs) Handles btnGoBack.Click
        RaiseEvent BackToAgendaEvent()
        ResetReportsView()
        ShowTabSelectedIndicator("Software")
        presenterAppObj.Show()
        presenterAppObj.SaveScreenShotSettings()
        HideLongOperationPopup()
        Me.Hide()
    End Sub
#End Region 'Back to presenter

#Region "Online subscription"
    ''' <summary>
    ''' Opens the renewal page with the system's default handler for the URL.
    ''' </summary>
    Private Sub RenewSubscriptionBtn_Click(sender As Object, e As RoutedEventArgs)
        Try
            Process.Start(CommonComponents.GetSubscriptionExpiredWebPageURL())
        Catch ex As Exception
            HandleException(ex, NameOf(RenewSubscriptionBtn_Click))
        End Try
    End Sub

    ''' <summary>
    ''' Opens the web app's URL with the system's default handler.
    ''' </summary>
    Private Sub UpgradeSubscriptionBtn_Click(sender As Object, e As RoutedEventArgs)
        Try
            Process.Start(CommonComponents.GetWebAppURL())
        Catch ex As Exception
            HandleException(ex, NameOf(UpgradeSubscriptionBtn_Click))
        End Try
    End Sub
#End Region

#Region "Delete Polls"
    ''' <summary>
    ''' Only opens the confirmation popup; the polls are deleted after the user confirms the
    ''' DeletePolls action.
    ''' </summary>
    Private Sub btnDeletePolls_Click(sender As Object, e As RoutedEventArgs) Handles btnDeletePolls.Click
        SetConfirmationPopup(DorravoCloudVoteEnums.ConfirmAction.DeletePolls)
    End Sub
#End Region

#Region "Restore Deleted Polls View"
    ''' <summary>
    ''' Like deletion, the restore runs only after the user confirms in the popup.
    ''' </summary>
    Private Sub btnRestoreDeletedPolls_Click(sender As Object, e As RoutedEventArgs) Handles btnRestoreDeletedPolls.Click
        SetConfirmationPopup(DorravoCloudVoteEnums.ConfirmAction.RestoreDeletedPolls)
    End Sub
#End Region

#Region "TwoFA caret adjust"
    ''' <summary>
    ''' Moves the custom caret Border named "Caret" to the pixel position of the real caret inside
    ''' the template TextBox named "Box".
    ''' </summary>
    Private Sub CustomTextBox_SelectionChanged(sender As Object, e As RoutedEventArgs)
        Dim textBox As TextBox = CommonComponents.FindChild(Of TextBox)(TryCast(sender, DependencyObject), "Box")
        If textBox IsNot Nothing Then
            Dim rectFromCharacterIndex As Point = textBox.GetRectFromCharacterIndex(textBox.CaretIndex).Location
            Dim caret As Border = CommonComponents.FindChild(Of Border)(TryCast(sender, DependencyObject), "Caret")
            ' GetRectFromCharacterIndex can return infinite coordinates, for instance before
            ' layout has run, and in that case the caret keeps its previous position on that axis.
            If Not Double.IsInfinity(rectFromCharacterIndex.X) Then Canvas.SetLeft(caret, rectFromCharacterIndex.X)
            If Not Double.IsInfinity(rectFromCharacterIndex.Y) Then Canvas.SetTop(caret, rectFromCharacterIndex.Y)
        End If
    End Sub

    ''' <summary>
    ''' The custom caret is visible only while the box has focus; LostFocus below collapses it
    ''' again.
    ''' </summary>
    Private Sub CustomTextBox_GotFocus(sender As Object, e As RoutedEventArgs)
        Dim caret As Border = CommonComponents.FindChild(Of Border)(TryCast(sender, DependencyObject), "Caret")
        If caret IsNot Nothing Then caret.Visibility = Visibility.Visible
    End Sub

    Private Sub CustomTextBox_LostFocus(sender As Object, e As RoutedEventArgs)
        Dim caret As Border = CommonComponents.FindChild(Of Border)(TryCast(sender, DependencyObject), "Caret")
        If caret IsNot Nothing Then caret.Visibility = Visibility.Collapsed
    End Sub
#End Region

#Region "Import Offline License"
    ''' <summary>
    ''' Name under which an imported licence is copied into the configuration folder.
    ''' </summary>
    Private Const LICENSE_FILE_NAME As String = "Common.xml"

    ''' <summary>
    ''' A cancelled file dialog returns no path, so nothing happens. A valid licence switches the
    ''' indicator to disconnected, because the app then runs offline.
    ''' </summary>
    Private Sub LoadOfflineLicense_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim filePath As String = ImportExportFileHelper.PromptUserToImportFile("xml", "XML File | *.xml")
            If Not String.IsNullOrEmpty(filePath) Then
                If LoadLicense(filePath) Then
                    MarkIndicatorAsDisconnected()
                Else
                    ShowToastMessage("Invalid license file.", "Activation Failed", 3000)
                End If
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(LoadOfflineLicense_Click))
        End Try
    End Sub

    ''' <summary>
    ''' The function-name assignment sets the return value. Any exception is passed to
    ''' HandleException and the function returns False.
    ''' </summary>
    Private Function LoadLicense(filePath As String) As Boolean
        Try
            Dim myOfflineLicenseManager As New OfflineLicenseManager(CommonComponents.MyLockboxManager)
            LoadLicense = myOfflineLicenseManager.LoadLicense(filePath)
            If LoadLicense Then
                ' After a successful load, the app is forced offline and logs in locally before
                ' the file is published.
                ForceOffline = True
                CommonComponents.LocalAuthenticate("")
                LoginThroughLocal()
                Dim configFolder As String = CloudVotePathsLocator.PathsLocator.GetFolderPath(CloudVotePathsLocator.PathsLocator.LocationNames.Configuration)
                Dim publishedFilePath As String = Path.Combine(configFolder, LICENSE_FILE_NAME)
                ' The file is not copied onto itself when the user picked the already published
                ' file. The comparison ignores case, and an existing file is overwritten.
                If Not filePath.Equals(publishedFilePath, StringComparison.CurrentCultureIgnoreCase) Then
                    If Not Directory.Exists(configFolder) Then Directory.CreateDirectory(configFolder)
                    IO.File.Copy(filePath, publishedFilePath, True)
                End If
            End If
        Catch ex As Exception
            HandleException(ex, NameOf(LoadLicense))
            Return False
        End Try
    End Function
#End Region

#Region "2FA popup handlers"
    ''' <summary>
    ''' Clears all three two-factor error messages so a reopened popup starts clean, then hides the
    ''' long-operation popup.
    ''' </summary>
    Private Sub HideAuthPopUpHandler(sender As Object, e As RoutedEventArgs)
        TwoFAErrorMsg.Visibility = System.Windows.Visibility.Collapsed
        ConfigureTwoFAErrorMsg.Visibility = System.Windows.Visibility.Collapsed
        RecoveryCodErrorMsg.Visibility = System.Windows.Visibility.Collapsed
        HideLongOperationPopup()
    End Sub

#End Region

End Class
