' Handles two jobs for the main window: recording votes that arrive from hardware keypads, and
' turning a chosen PPTX file into a poll session. Every keypad response marks the session unsaved.
' For app types other than elections and games, an open poll then either records the vote in
' MultiVoteDataManagerObj and queues it to the poll hub (online slideshow), or stores it locally
' with its media timestamp (offline slideshow). Imports start in ImportNewTemplate, which branches
' on the audience device type. The cloud path goes through CreateCloudTemplateFromPptx and
' ImportSessionToDatastore, and both paths build and save the device copy through
' CreateDeviceSessionFromPptx.
Imports CloudVoteAPIClient
Imports System.IO
Imports System.Net.Mail
Imports System.Threading
Imports System.Windows.Input
Imports System.Windows.Threading
Imports EZVOTEConnect.ClickerViews
Imports System.Net.Http
Imports Microsoft.AspNetCore.SignalR.Client
Imports CloudVoteApiClientLibrary
Imports TriviaReport
Imports EZVOTEConnect.SampleDownload
Imports PollDataStore
Imports MelreTor
Imports HardwarePollingManager
Imports LoggingLibrary.Core
Imports MelreTor.ViewModels.PollingHub
Imports PollHubProxy
Imports CloudVoteAPIViewModels
Imports ExportDorravoDataLibrary
Imports System.IO.Compression
Imports ClassConverter
Imports QRCoder
Imports CloudVotePathsLocator
Imports System.Windows.Media
Imports SubscriptionModels
Imports System.Threading.Tasks
Imports System.Windows.Markup
Imports EZVOTEConnect.My.Resources


Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window

#Region "Globals"

#Region "CloudVote Services Class Settings"

#End Region

#End Region

#Region "Processing Boxes"

#End Region

#Region "Hardware Clicker Updates"


#Region "Device Radio Events"

    ''' <summary>
    ''' Handle a response received from a keypad.
    ''' </summary>
    ''' <param name="HardwareResponse">Response returned from the hardware polling manager.</param>
    ''' <remarks></remarks>
    Private Async Sub OnKeypadResponseReceived(hardwareResponse As HardwarePollingManager.Response)
        ' The whole body is wrapped because this is an Async Sub, so an exception escaping it
        ' could not be observed by whoever raised the event; failures go to HandleException
        ' instead.
        Try
            _Loger.LogInformation("OnKeypadResponseReceived", "Vote received KeypadID:" & hardwareResponse.KeypadID & " BaseID:" & hardwareResponse.BaseID & " AnswerOrdinal:" & hardwareResponse.SelectedAnswerOrdinal)
            'New response(s) received.
            'Session Saving state is set to UnSave and flag for Automatic save session also set to true. 
            'As soon as votes are received this flag is changed to True
            AppStateModel.DataSavingState = DorravoCloudVoteEnums.DataSavingState.Unsaved
            ' Both unsaved markers are set before the app-type check, so every response flags the
            ' session, even when the poll is closed or the vote is later ignored.
            _PlaylistUnsavedSessionFlag = True


            ' The election branch and the three game branches are empty, so for those app types a
            ' response only changes the saved state here.
            Select Case AppStateModel.PollingAppType
                Case DorravoCloudVoteEnums.PollingAppType.ElectionsTownvote

                Case DorravoCloudVoteEnums.PollingAppType.GameTrivia

                    'Specific template handling of response 
                    '   is going into each template's control

                Case DorravoCloudVoteEnums.PollingAppType.GameCategories

                Case DorravoCloudVoteEnums.PollingAppType.GameScholar

                Case Else
                    ' When the active session is not open, the response is dropped after the log
                    ' entry and the unsaved flags above.
                    If _ActivePollingSessionHeader.PollingState = PollModels.Session.PollingStateEnumeration.Open Then
                        _Loger.LogInformation("OnKeypadResponseReceived", "PollingState is open ")

                        If _SlideShowType = SlideShowTypeEnumeration.Online Then
                            ' Capacity rule applied next: a keypad already in the dictionary is
                            ' always accepted, and a new one only while the count is below
                            ' ClickerParticipants. With a limit of 50 and 50 keypads stored, a
                            ' known keypad still votes, while a new one is ignored and
                            ' NewKeypadAlertToast is queued.
                            _Loger.LogInformation("OnKeypadResponseReceived", "Online mode activated")
                            ' send response to SignalR hub for processing by online clients

                            ' Accept the response if this keypad Id is already in the dictionary OR 
                            ' participant ids have not reached maximum allowed number
                            If _DictKeypadIdParticipantPollingId.ContainsKey(hardwareResponse.KeypadID.ToString) OrElse _
                            (_DictKeypadIdParticipantPollingId.Count < ClickerParticipants) Then
                                'send response 
                                Dim newHubResponse As New PollModels.Response
                                ' The keypad serial number becomes the participant key, while the
                                ' keypad ID is carried separately.
                                newHubResponse.SelectedAnswerOrdinal = hardwareResponse.SelectedAnswerOrdinal
                                newHubResponse.ParticipantKey = hardwareResponse.KeypadSerialNumber
                                newHubResponse.KeypadID = hardwareResponse.KeypadID


                                ' For slidetype Q&A, flag the response only if it is a new response
                                Dim isQandA As Boolean = _ActivePollingSessionHeader.ActivePollSlideType = PollModels.Slide.SlideTypeEnumeration.QuestionAnswer


                                ' AddResponse records the vote before the Q&A test below, so every
                                ' accepted response reaches the vote manager whatever the slide
                                ' type, using the current question's overwrite rule.
                                Dim isLegitimateNewVote As Boolean


                                ' Add the response...and then see if we'll continue
                                isLegitimateNewVote = MultiVoteDataManagerObj.AddResponse(_ActivePollingSessionHeader.ActivePollSlideOrdinal, newHubResponse _
                                                                                            , ElectionAppControlLibrary.QuestionViewModel.currentQuestion.VotingRule.VoteOverwrite _
                                                                                            , True _
                                                                                            , "")

                                ' On ordinary slides every accepted press is forwarded to the hub;
                                ' on Q&A slides only when AddResponse reports a new vote, so
                                ' repeated presses are not sent again.
                                If (Not isQandA OrElse isLegitimateNewVote) Then
                                    ' get/set participantPollingID


                                    _Loger.LogInformation("OnKeypadResponseReceived", "Get polling participant id")

                                    Dim newHubResponseVM As ParticipantPollingViewModel = PopulateResponseViewModel(newHubResponse)

                                    'Create proxy response for adding a signalR method to proxyHandlerWPF
                                    Dim proxyResponse As New PollHubProxyResponse(OperatorPollHubProxy,
                                                                                      MyCloudCredential, newHubResponseVM _
                                                                                      , _ActivePollingSessionHeader.ActivePollingToken)


                                    _Loger.LogInformation("OnKeypadResponseReceived", "About to invoke poll hub proxy method")
                                    ' RegisterVotingResponse is queued on the dispatcher instead
                                    ' of being called here, so this handler returns without
                                    ' waiting for the hub call, and any failure inside it happens
                                    ' outside this Try.
                                    Dim handlerMethod As New ThreadStart(AddressOf proxyResponse.RegisterVotingResponse)

                                    Dispatcher.BeginInvoke(handlerMethod, System.Windows.Threading.DispatcherPriority.Normal)

                                End If
                            Else
                                'max attendees; ignore response
                                Dispatcher.BeginInvoke(New VoidNoArgDelegate(AddressOf NewKeypadAlertToast))
                            End If
                        Else
                            ' Offline slideshow 
                            If _OfflineKeypadResponseManager IsNot Nothing Then


                                ' VideoTime is the player position in seconds times 1000,
                                ' converted to ULong. For example, 12.3456 s gives 12345.6, which
                                ' converts to 12346 ms. A negative position would overflow the
                                ' ULong conversion and end in HandleException.
                                Dim pollResponse As New PollModels.Response() With {.SelectedAnswerOrdinal = hardwareResponse.SelectedAnswerOrdinal _
                                                                        , .ParticipantKey = hardwareResponse.KeypadSerialNumber _
                                                                        , .KeypadID = hardwareResponse.KeypadID _
                                                                        , .RecordedDateTime = Now _
                                                                        , .VideoTime = CType(SlideShowViewerControlObj.MediaPlayer.GetCurrentTime() * 1000, ULong) _
                                                                            }


                                ' chk if respose is late. Won't save late responses
                                If pollResponse.VideoTime > 0 Then
                                    ' Only responses with a positive VideoTime are saved, logged
                                    ' and drawn on the timeline; a press whose position converts
                                    ' to 0 is discarded.
                                    _OfflineKeypadResponseManager.SaveResponseToLocalDatastore(pollResponse, _ActivePollingSession.SessionKey, GetActiveSlidePollOrdinal())
                                    _Loger.LogInformation("responseReceived", "keypadSN: " & pollResponse.ParticipantKey & " answer: " & pollResponse.SelectedAnswerOrdinal & " tick: " & CType(pollResponse.VideoTime, String))

                                    ' update from hardware radio response to the slideactivitytimeline
                                    UpdateTimelineOverlayWithResponse(pollResponse)
                                End If
                            End If
                        End If

                    End If
            End Select

        Catch ex As Exception

            ' Any failure in either slideshow path ends here, and the response is not retried.
            HandleException(ex, "OnKeypadResponseReceived()")
        End Try
    End Sub

#End Region

#Region "WPF Custom Boxes"

#End Region


#End Region


#Region "Menu and Menu Commands"


#Region "Import New Template"
    ' Import New Template
    Private Async Sub ImportNewTemplate()
        'Import a PPTX file into the device datastore
        '  And, option to export to a cloud datastore

        'Step 1: Select Audience Devices Type
        Try
            ' The import route depends on the audience device type chosen earlier.
            Select Case _AudienceDeviceType

                Case DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration.KeypadsOnly
                    'Step 2: Select a PPTX file 
                    Dim pptxFullPathName As String = PromptUserForPptxFile()
                    ' An empty path means no file was chosen; the template list is still refreshed
                    ' below.
                    If pptxFullPathName <> "" Then

                        ' Convert PPTX => EZVote Cloud session
                        Mouse.OverrideCursor = Cursors.Wait
                        Dim miscSession = Await CreateDeviceSessionFromPptx(PollModels.Session.SessionTypeEnumeration.Template, pptxFullPathName)
                        ' CreateDeviceSessionFromPptx catches its own exceptions, so this reset of
                        ' the wait cursor is reached even when conversion fails.
                        Mouse.OverrideCursor = Nothing
                    End If

                    Await DisplayTemplateSessionsAsync()

                Case DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration.WebpadsOnly, DorravoCloudVoteEnums.AudienceDeviceTypeEnumeration.BothKeypadsAndWebpads
                    'Step Online 2: Import Template pptx into Cloud 
                    Await CreateCloudTemplateFromPptx()

                    Await DisplayTemplateSessionsAsync()

                Case Else
                    ' Any other device type stops the import and sends the user to the device-type
                    ' view.
                    MsgBox("Please select type of device audience will use.")
                    ShowView("AudiencedeviceTypeView")

            End Select

        Catch ex As Exception
            HandleException(ex, "ImportNewTemplate")


        End Try
    End Sub

    Private Async Function CreateCloudTemplateFromPptx() As Task
        'Enter Online(Cloud) Template information
        'Accept pptx file
        'Convert and store
        Try
            ' The import view is shown before ImportSessionToDatastore prompts for the file.
            ShowView("PPTXImportView")

            Dim CloudCred As PollModels.Credential = MyCloudCredential

            Dim uploadedSessionKey As String
            ' An empty path makes ImportSessionToDatastore ask the user for the file, and True
            ' requests the cloud upload.
            uploadedSessionKey = Await ImportSessionToDatastore(PollModels.Session.SessionTypeEnumeration.Template, "", True)
            ' If the import failed, the awaited key is Nothing; if the user cancelled, it is an
            ' empty string. Either value is still written to SessionKey.
            CloudCred.SessionKey = uploadedSessionKey

            Await DisplayTemplateSessionsAsync()
        Catch ex As Exception
            HandleException(ex, "CreateTemplateFromPPTX()")

        End Try
    End Function

    Private Async Function ImportSessionToDatastore(targetSessionType As PollModels.Session.SessionTypeEnumeration, pptxFullPathName As String, uploadToCloudDatastore As Boolean) As Task(Of String)
        ' Starts as an empty string, so a cancelled file prompt returns an empty key.
        Dim sessionKey As String = "" 'session content remains on device, so set sessionkey to blank

        Try
            'Step 2: Select a PPTX file 
            If pptxFullPathName = "" Then
                ' The prompt appears only when the caller passes no path.
                pptxFullPathName = PromptUserForPptxFile()
            End If

            If pptxFullPathName <> "" Then

                ' Convert PPTX => EZVote Cloud session
                Mouse.OverrideCursor = Cursors.Wait
                ' The device copy is converted and saved locally first, whether or not it is
                ' uploaded afterwards.
                Dim newSession As PollModels.Session = Await CreateDeviceSessionFromPptx(targetSessionType, pptxFullPathName)
                Mouse.OverrideCursor = Nothing


                ' The returned session replaces the local one, and its key is written to
                ' MyCloudCredential before the slide images are uploaded.
                If uploadToCloudDatastore Then
                    ' *** Upload Template to EzVote Cloud ***
                    newSession = _MyCloudPollService.PutTemplateSession(MyCloudCredential, newSession.SessionKey, newSession)
                    MyCloudCredential.SessionKey = newSession.SessionKey

                    ' upload the session image files
                    UploadSlideImageFilesToCloudDataStore()


                End If

                ' The key comes from the cloud copy when uploaded, otherwise from the local
                ' conversion.
                sessionKey = newSession.SessionKey

            End If  'If the user selected a pptxFullPathName
            Return sessionKey
        Catch ex As Exception
            ' No Return follows the handler, so a failure yields Nothing rather than the empty
            ' string.
            HandleException(ex, "ImportSessionToDatastore")

        End Try
    End Function

    Private Async Function CreateDeviceSessionFromPptx(targetSessionType As PollModels.Session.SessionTypeEnumeration, targetPptxFilePath As String) As Task(Of PollModels.Session)
        Dim newSession As PollModels.Session = Nothing

        Try

            ' Conversion runs first; if it throws, newSession stays Nothing and the image and save
            ' steps are skipped.
            newSession = Await CreateSessionFromPptx(targetSessionType,
                                                            targetPptxFilePath
                                                            )

            ' Slide images are produced with the local credential before the session record is
            ' stored.
            CreateDeviceSessionSlideImageFilesFromPptx(MyLocalCredential, newSession, targetPptxFilePath)

            ' Save to the Device
            Select Case newSession.SessionType
                ' The session is stored under the put method that matches its type; any other type
                ' is returned without being saved.
                Case PollModels.Session.SessionTypeEnumeration.Master
                    _MyLocalPollService.PutMasterSession(MyLocalCredential,
                                                         newSession.SessionKey,
                                                         newSession)
                Case PollModels.Session.SessionTypeEnumeration.Template
                    _MyLocalPollService.PutTemplateSession(MyLocalCredential,
                                                         newSession.SessionKey,
                                                         newSession)
                Case PollModels.Session.SessionTypeEnumeration.Polling
                    _MyLocalPollService.PutPollingSession(MyLocalCredential,
                                                         newSession.SessionKey,
                                                         newSession)
            End Select


        Catch ex As Exception
            ' After a failure the return value is Nothing if conversion failed, or the converted
            ' but possibly unsaved session if a later step failed. ImportSessionToDatastore then
            ' reads SessionKey from a Nothing result, which raises an exception caught there.
            HandleException(ex, "CreateDeviceSessionFromPPTX")

        End Try

        Return newSession
    End Function

#End Region

#End Region


End Class
End Namespace
