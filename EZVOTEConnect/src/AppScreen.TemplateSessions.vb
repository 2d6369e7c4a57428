' Builds poll sessions from slide-deck files and drives the download and display of template
' sessions for the main window. CreateSessionFromPptx walks every slide through the parser,
' turning recognised slides into questions with answers and filling in placeholder questions for
' the rest. For discussion sessions, DeckSlidePoll also records the keypad votes stored in the
' deck. The download path takes one template header per call and starts it on a worker thread, and
' DownloadTemplateSessionCompleteAsync starts the next pass. Once no headers are left, the
' template list view models are rebuilt in the background and shown along with the playlists.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows
Imports Microsoft.Win32
Imports PollDataStore
Imports PollModels
Imports PollModels.Extensions

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits Window
    Implements IDisposable

#Region "Methods"

#Region "Session Methods"

#Region "Create"

#Region "From PowerPoint"
    Private Async Function CreateSessionFromPptx(targetSessionType As Session.SessionTypeEnumeration, targetPptxFilePath As String) As Task(Of Session)

        ' The session is created before the Try so that a partly filled session is still returned
        ' if parsing fails partway through.
        Dim targetPollSession As New Session(True)

        Try

            Dim targetPPTXParser As New EZVotePPTXParser.EZVoteParser(targetPptxFilePath, "Aspose License\\Aspose.Slides.lic")

            ' The parser must finish loading before any of its Presentation_, Slide_ or Response_
            ' getters are used below.
            Await targetPPTXParser.InitializeData()

            targetPollSession.SessionName = targetPPTXParser.Presentation_GetPresentationName
            targetPollSession.SessionType = targetSessionType

            ''Get last write time for use as poll datetime 
            Dim newPollDatetime As Date = My.Computer.FileSystem.GetFileInfo(targetPptxFilePath).LastWriteTime

            'For each slide in the pptx of EZType=slideVote11
            For slideIndex1 As Integer = 1 To targetPPTXParser.Presentation_GetSlideCount

                'Create a new slide object
                Dim newSlide As New Slide
                ' Slide ordinals are 1-based and match the parser's slide index, so poll
                ' SlideOrdinal values line up with Slides.
                newSlide.SlideOrdinal = slideIndex1
                Dim isEzVoteOrTitleAndContent As Boolean = False
                Select Case targetPPTXParser.Slide_GetSlideType(slideIndex1)
                    Case "EZVoteBasicPolling"
                        ' A polling slide with no items at index 0 is not marked as handled, so it
                        ' falls through to the placeholder block below.
                        If targetPPTXParser.Slide_GetItemsCount(slideIndex1, 0) > 0 Then
                            newSlide.Question.QuestionText = targetPPTXParser.Slide_GetTitleText(slideIndex1)
                            'For each shape in the shapes collection of the slide get the shape text and ordinal number
                            Dim slideShapeCount As Integer = targetPPTXParser.Slide_GetItemsCount(slideIndex1, 0)
                            'Get slide shapes
                            For ordinal As Integer = 1 To slideShapeCount

                                Dim newAnswer As New Answer
                                newAnswer.AnswerText = targetPPTXParser.Slide_GetItemText(slideIndex1, ordinal, 0)
                                If targetPPTXParser.Slide_IsAlphaBullets(slideIndex1) Then
                                    newAnswer.OrdinalLabelType = Answer.OrdinalLabelTypeEnumeration.Alpha
                                Else
                                    newAnswer.OrdinalLabelType = Answer.OrdinalLabelTypeEnumeration.Digits
                                End If
                                newAnswer.AnswerOrdinal = ordinal
                                ' Only polling slides take points and correctness from the deck;
                                ' the other branches hard-code 1 point and not correct.
                                newAnswer.AnswerPoints = targetPPTXParser.Slide_GetAnswerPoints(slideIndex1, ordinal)
                                newAnswer.AnswerIsCorrect = targetPPTXParser.Slide_GetAnswerIsCorrect(slideIndex1, ordinal)

                                'Add the shape to the shapes collection of this slide
                                newSlide.Question.Answers.Add(newAnswer)

                            Next

                            isEzVoteOrTitleAndContent = True

                        End If

                    Case "PowerPointTitleAndContent"
                        'Get the slide key
                        newSlide.MasterSlideKey = targetPPTXParser.Slide_GetDorravoSlideID(slideIndex1)
                        ' Only a slide whose key comes back empty and which has more than one item
                        ' becomes a question; every other title-and-content slide gets the
                        ' placeholder question.
                        If (newSlide.MasterSlideKey = "") AndAlso (targetPPTXParser.Slide_GetItemsCount(slideIndex1, 0) > 1) Then
                            newSlide.MasterSlideKey = targetPPTXParser.Slide_GetDorravoSlideID(slideIndex1)
                            newSlide.Question.QuestionText = targetPPTXParser.Slide_GetTitleText(slideIndex1)
                            For ordinal As Integer = 1 To targetPPTXParser.Slide_GetItemsCount(slideIndex1, 0)

                                Dim newAnswer As New Answer
                                newAnswer.AnswerText = targetPPTXParser.Slide_GetItemText(slideIndex1, ordinal, 0)
                                If targetPPTXParser.Slide_IsAlphaBullets(slideIndex1) Then
                                    newAnswer.OrdinalLabelType = Answer.OrdinalLabelTypeEnumeration.Alpha
                                Else
                                    newAnswer.OrdinalLabelType = Answer.OrdinalLabelTypeEnumeration.Digits
                                End If
                                newAnswer.AnswerOrdinal = ordinal
                                newAnswer.AnswerPoints = 1
                                newAnswer.AnswerIsCorrect = False

                                'Add the shape to the shapes collection of this slide
                                newSlide.Question.Answers.Add(newAnswer)

                            Next

                            isEzVoteOrTitleAndContent = True

                        End If
                End Select

                ' Every slide that was not turned into a question still gets a question, so Slides
                ' always has one entry per deck slide. For example, slide 4 becomes "Slide 4" with
                ' answers "Answer 1" to "Answer 10", each worth 1 point.
                If Not isEzVoteOrTitleAndContent Then
                    newSlide.Question.QuestionText = "Slide " & slideIndex1
                    For ordinal As Integer = 1 To 10
                        Dim newAnswer As New Answer()
                        newAnswer.AnswerText = "Answer " & ordinal
                        newAnswer.OrdinalLabelType = Answer.OrdinalLabelTypeEnumeration.Digits
                        newAnswer.AnswerOrdinal = ordinal
                        newAnswer.AnswerPoints = 1
                        newAnswer.AnswerIsCorrect = False

                        'Add the shape to the shapes collection of this slide
                        newSlide.Question.Answers.Add(newAnswer)

                    Next
                End If

                targetPollSession.Slides.Add(newSlide)

                'If Session type discussion then create poll here
                If targetSessionType = Session.SessionTypeEnumeration.Discussion _
                AndAlso targetPPTXParser.Slide_GetSlideType(slideIndex1) = "EZVoteBasicPolling" _
                AndAlso targetPPTXParser.Response_GetResponseCount(slideIndex1) > 0 Then

                    ' The poll ordinal is the count before adding plus one, so polls are numbered
                    ' 1, 2, 3 in slide order. A slide with no recorded responses is skipped and
                    ' uses up no number.
                    targetPollSession.Polls.Add(DeckSlidePoll(targetPPTXParser, slideIndex1, targetPollSession.Polls.Count + 1, newPollDatetime))

                End If

            Next

            ' A graph type name that matches none of these cases leaves the AudienceView graph
            ' type unchanged.
            Select Case targetPPTXParser.Response_GetGraphType(-1)
                Case "Horizontal", "HorizontalBar", "HorizontalStack"
                    targetPollSession.AudienceView.GraphType = AudienceView.GraphTypeEnumeration.HorizontalBar
                Case "Vertical", "VerticalBar", "VerticalStack"
                    targetPollSession.AudienceView.GraphType = AudienceView.GraphTypeEnumeration.VerticalBar
                Case "Pie", "Doughnut"
                    targetPollSession.AudienceView.GraphType = AudienceView.GraphTypeEnumeration.PieDoughnut
                Case "None"
                    targetPollSession.AudienceView.GraphType = AudienceView.GraphTypeEnumeration.None
            End Select

        Catch ex As Exception
            ' The exception is handled here rather than rethrown, so the caller cannot tell a
            ' failed import from a complete one except by the session's contents.
            HandleException(ex, "CreateSessionFromPPTX")
        End Try

        Return targetPollSession

    End Function

    ''' <summary>
    ''' The poll of a deck slide the keypads voted on, numbered pollOrdinal.
    ''' </summary>
    Friend Shared Function DeckSlidePoll(targetPPTXParser As EZVotePPTXParser.EZVoteParser, slideIndex1 As Integer, pollOrdinal As Integer, newPollDatetime As Date) As Poll
        ' Every poll of the deck gets the file's last write time as PollDateTime, but
        ' StartPollDateTime is the moment of import.
        Dim newPoll As New Poll(pollOrdinal, False)
        newPoll.SlideOrdinal = slideIndex1
        newPoll.PollDateTime = newPollDatetime
        newPoll.StartPollDateTime = Now()
        newPoll.PollAnswerCount = targetPPTXParser.Slide_GetItemsCount(slideIndex1, 0)
        For ordinal As Integer = 1 To targetPPTXParser.Slide_GetItemsCount(slideIndex1, 0)
            Dim serials As List(Of String) = targetPPTXParser.Response_GetKeypadSerialNumbers(slideIndex1, ordinal)
            ' ResponsesPerAnswer is zero-based while answer ordinals start at 1. For example,
            ' three keypad serials on answer 2 store 3 at index 1.
            newPoll.ResponsesPerAnswer(ordinal - 1) = serials.Count
        Next
        Return newPoll
    End Function
#End Region
#End Region

#End Region

#Region "Template Session Methods"

#Region "Download"
    ''' <summary>
    ''' Each call handles only the first pending header. The rest are picked up by later calls, such
    ''' as the one made by DownloadTemplateSessionCompleteAsync, until the header list comes back
    ''' empty and the template list is shown.
    ''' </summary>
    Private Async Function DownloadNextTemplateSessionAsync() As Task
        Dim methodName As String = ""
        Try
            Dim sessionHeaders As New BindingList(Of String)
            ' Computed inside the Try, so a failure before this line is logged with an empty
            ' method name.
            methodName = MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name
            VerifyUserAuthenticated()
            sessionHeaders = DownloadTemplateSessionHeaders()
            If sessionHeaders.Count = 0 Then
                _Loger.LogInformation(methodName, "DownloadSessionHeaders count = 0")
                HideLongOperationPopup()

                Await PopulateTemplateListItemViewModelAndShowAsync()
            Else
                _Loger.LogInformation(methodName, "DownloadSessionHeaders count <> 0")
                DownloadTemplatesStatusTextBlock.Text = sessionHeaders.Count & " presentation(s) to download"
                _Loger.LogInformation(methodName, "start download session headers for session key: " & sessionHeaders(0))
                ' The download runs on a dedicated thread that receives the session key as its
                ' start argument. This method returns as soon as the thread starts, without
                ' waiting for the download.
                Dim downloadNextSessionsThread As New System.Threading.Thread(AddressOf DownloadTemplateSession)
                downloadNextSessionsThread.Start(sessionHeaders(0))
            End If
        Catch ex As Exception
            HandleException(ex, "DownloadNextTemplateSession")
            ' Wrapping and rethrowing lets the async caller report the failure to the user after
            ' it has been logged here.
            Throw New Exception("Problem starting next presentation download.", ex)
        End Try
    End Function

    ''' <summary>
    ''' As an Async Sub, nothing can await this or catch its errors, so it catches and reports
    ''' everything itself.
    ''' </summary>
    Private Async Sub DownloadTemplateSessionCompleteAsync()
        Try
            Await DownloadNextTemplateSessionAsync()
        Catch ex As Exception
            HandleException(ex, "DownloadTemplateSessionComplete")
            MsgBox("Problem encountered starting next presentation download.")
        End Try
    End Sub
#End Region

#Region "Template List Item View Models Populate"
    Private Async Function PopulateTemplateListItemViewModelAndShowAsync() As Task
        Dim templateSessionHeaders As New BindingList(Of SessionHeader)
        Dim presentationSessionHeaders As New BindingList(Of SessionHeader)
        Dim maxTemplatesToDisplay As Integer = 1
        Try
            ShowView("SlideDeckSourceTypeView")
            TemplateListViewerControl.ShowLoadingMessage("Loading Templates")
            ' The view models are built on a thread-pool thread. After the Await, execution
            ' returns to the window's thread, where the control can safely be loaded.
            Await Task.Run(Sub() PopulateTemplateListItemViewModels(_TemplateListItemViewModels))
            TemplateListViewerControl.LoadItems(_TemplateListItemViewModels, True)
            ApplyListViewersDefaultSettings()
            TemplateListViewerControl.HideLoadingMessage()
            TemplateListViewerControl.SetTitle("")
            ' Playlist failures are only logged, so the template list stays visible even when
            ' playlists cannot be loaded.
            Try
                'if load playlist was called from popup's CreateNewCallback then the global playlist variable was already set so it shouldn't be reloaded again
                If _LstPlaylists Is Nothing Then
                    Await Task.Run(Sub() LoadPlaylistsData())
                End If

                PopulatePlaylistListViewModel()
            Catch ex As Exception
                _Loger.LogInformation("Presenter.PopulateTemplateListItemViewModelAndShow", ex.Message)
            End Try
        Catch ex As Exception
            HandleException(ex, "PopulateTemplateListItemViewModelAndShow")
            TemplateListViewerControl.HideLoadingMessage()
            MsgBox("Problem encountered loading the templates.")
        End Try
    End Function

    'this method populates template list same way as ShowTemplateView does
    Private Async Function PopulateTimelineTemplateSessionsAsync() As Task
        Try
            TemplateListViewerControl.ShowLoadingMessage("Loading Templates")
            Await Task.Run(Sub() PopulateTemplateListItemViewModels(_TemplateListItemViewModels))
            TemplateListViewerControl.LoadItems(_TemplateListItemViewModels, True)
            ApplyListViewersDefaultSettings()
            TemplateListViewerControl.HideLoadingMessage()
            TemplateListViewerControl.SetTitle("")
        Catch ex As Exception
            HandleException(ex, "PopulateTimelineTemplateSessionsAsync")
            TemplateListViewerControl.HideLoadingMessage()
            MsgBox("Problem encountered loading the templates.")
        End Try
    End Function

    ''' <summary>
    ''' Any exception from showing the templates is handled here and not passed on to the caller.
    ''' </summary>
    Private Async Function DisplayTemplateSessionsAsync() As Task
        Try
            Await PopulateTemplateListItemViewModelAndShowAsync()
        Catch ex As Exception
            HandleException(ex, "DisplayTemplateSessions")
        End Try
    End Function
#End Region

#End Region


#End Region

End Class
End Namespace
