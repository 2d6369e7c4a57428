' Runs the online town vote flow of the main window. Starting a session builds a cloud template
' and creates a hub polling session on it. Opening a poll adds that poll to the template as an ad
' hoc slide, then tells the hub to play it and open polling. The template id in
' _ActivePollingTemplateSessionKey links these two steps, so a session has to be started before a
' poll is opened. Helper handlers add or reject participants and create, fill or load participant
' groups through the cloud API client, with blocking calls run on the thread pool.
Imports System.Text.RegularExpressions
Imports System.Windows.Interop
Imports System.Windows.Resources
Imports LockboxManager
Imports SubscriptionModels
Imports QRCoder
Imports Microsoft.AspNetCore.SignalR.Client
Imports System.Windows.Media.Animation
Imports EZVOTEConnect.Logging
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports EasyEvent.WPF
Imports EasyEvent
Imports EasyEvent.Events
Imports RestSharp
Imports System.Net.Http
Imports System.Security.Cryptography
Imports EZVOTEConnect.PollSession.CloudVotePromptService

Namespace MelvoZa
Partial Public Class AppScreen
    Inherits System.Windows.Window

    ''' <summary>
    ''' Hybrid sessions go to the hybrid path, which is started without being awaited. The other
    ''' branch awaits slide creation before the town vote settings are passed to participants.
    ''' </summary>
    Private Async Sub OpenPollOnlineTownvote(ByVal blockedParticipants As List(Of String))
        Try
            If MyElectionMainAppUserControl.QuestionViewModel.HybridSession Then
                OpenPollHybridTownvote(blockedParticipants)
            Else
                OperatorPanel.VotingClicked = True
                ShowLongOperationPopup("OpenPoll")
                LongOperationPopupSubtitle.Text = "Creating slide for poll..."
                ' Slide creation errors are caught and reported inside
                ' CreateSlideFromPollOnlineTv, so the settings transfer below still runs once this
                ' task finishes.
                Await Task.Run(
                    Async Function()
                        Await CreateSlideFromPollOnlineTv(blockedParticipants)
                    End Function)
                TransferTownVoteSettingsToParticipant()
            End If
        Catch ex As Exception
            HandleException(ex, "OpenPollOnlineTownvote")
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as the online branch, except that the slide is created through
    ''' CreateSlideFromPresenterOnlineTV, which forwards to the same ad hoc slide code.
    ''' </summary>
    Private Async Sub OpenPollHybridTownvote(ByVal blockedParticipants As List(Of String))
        Try
            OperatorPanel.VotingClicked = True
            ShowLongOperationPopup("OpenPoll")
            LongOperationPopupSubtitle.Text = "Creating slide for poll..."
            Await Task.Run(
             Async Function()
                 Await CreateSlideFromPresenterOnlineTV(blockedParticipants)
             End Function)
            TransferTownVoteSettingsToParticipant()
        Catch ex As Exception
            HandleException(ex, "OpenPollHybridTownvote")
        End Try
    End Sub

    ''' <summary>
    ''' Identical to the hybrid path, kept as a separate entry point for pre-vote polls.
    ''' </summary>
    Private Async Sub OpenPollPreVoteTownvote(blockedParticipants As List(Of String))
        Try
            OperatorPanel.VotingClicked = True
            ShowLongOperationPopup("OpenPoll")
            LongOperationPopupSubtitle.Text = "Creating slide for poll..."
            Await Task.Run(
             Async Function()
                 Await CreateSlideFromPresenterOnlineTV(blockedParticipants)
             End Function)
            TransferTownVoteSettingsToParticipant()
        Catch ex As Exception
            HandleException(ex, "OpenPollPreVoteTownvote")
        End Try
    End Sub

    Private Async Sub StartTownvoteOnlineSession(ByVal participantListId As String, ByVal msimv As CloudVoteAPIViewModels.ViewModels.ModeratorList.ModeratorsSendInvitationViewModel, ByVal IsWebProjectorAllowed As Boolean)
        Try
            ' Without a connection only a toast is shown, and neither the popup nor the hub is
            ' touched.
            If IsConnectedToInternet() Then
                ShowLongOperationPopup("CreatePoll")
                CreatePollStatusTextBlock.Text = "Creating template for poll..."
                ' As a resumed session: template settings, then the hub connection the session is created on.
                _TownvoteTemplateSettings = CommonComponents.CloudVoteApiClientObj.GetSubscriptionTemplateSettingVM()
                SetTownvoteTemplateSettings()
                ' The hub proxy is set up here because CreateQuestionTypeSlide later calls
                ' HubCreatePollingSession on it.
                InitializeOperatorHubProxy()
                ' The lambda is an Async Sub, so Task.Run gets an Action that ends at the lambda's
                ' first await. The line after this therefore does not wait for the template and
                ' session to be created, and errors there are handled inside
                ' CreateQuestionTypeSlide.
                Await Task.Run(Async Sub()
                                   Await CreateQuestionTypeSlide(SlideShowTypeEnum.Question, msimv, IsWebProjectorAllowed, ParticipantListNames.ActiveParticipantListId) 'questions are added to active list
                               End Sub)
                IsHybridClicked = False
            Else
                ShowToastMessage("No internet, please check your connection and try again.", "Error")
            End If
        Catch ex As Exception
            HandleException(ex, "StartTownvoteOnlineSession")
            ' The popup is hidden here only when something fails; the success path leaves it open.
            HideLongOperationPopup()
        End Try
    End Sub

    Async Sub AddParticipantToGlobalList(ByVal vpvm As PollHubProxyForWPF.ValidateParticipantViewModel)
        Try
            ' The participant's data pairs are copied into a new dictionary and sent as a
            ' one-entry list, so each call adds one participant to the global list.
            Await Task.Run(
                Async Function()
                    Await Task.Run(Sub() CommonComponents.CloudVoteApiClientObj.CreateParticipantsInGlobalList(New List(Of Dictionary(Of String, String)) From {vpvm.ParticipantData.ToDictionary(Function(d) d.Key, Function(d) d.Value)}))
                End Function
            )
        Catch ex As Exception
            HandleException(ex, "AddParticipantToGlobalList")
        End Try
    End Sub

    Async Sub RejectLateParticipants(ByVal hashString As String)
        Try
            Await Task.Run(
                Async Function()
                    ' Removes the participant identified by the hash from the polling session,
                    ' using the current join access key.
                    Await Task.Run(Sub() OperatorPollHubProxy.RemovePollingParticipant(hashString, CommonComponents.MyCloudCredential.JoinAccessKey))
                End Function)
        Catch ex As Exception
            HandleException(ex, "RejectLateParticipants")
        End Try
    End Sub

    Private Async Sub SyncOnlineParticipants(ByVal participantGroupId As Integer, ByVal participantsToSync As List(Of Dictionary(Of String, String)))
        Try
            ' Only a positive id counts as a selected group; for 0 or a negative id a toast is
            ' shown instead.
            If participantGroupId > 0 Then
                ShowLongOperationPopup("SyncParticipants")
                Dim gpavm As New DorravoCoreAPI.ViewModels.ParticipantManagement.GroupParticipantAddViewModel
                gpavm.ParticipantGroupId = participantGroupId
                Await Task.Run(
                    Sub()
                        CommonComponents.CloudVoteApiClientObj.AddParticipantsToGroup(gpavm)
                    End Sub)
            Else
                ShowToastMessage("Please select/create a participant group first.", "Error")
            End If
        Catch ex As Exception
            HandleException(ex, "SyncOnlineParticipants")
        End Try
        ' Placed outside the Try, so the popup is hidden after success, after a handled error, and
        ' in the no-group branch, where no popup was shown.
        HideLongOperationPopup()
    End Sub

    Private Async Sub CreateParticipantGroup(name As String)
        Try
            Dim pgavm As New DorravoCoreAPI.ViewModels.ParticipantManagement.ParticipantGroupAddViewModel
            pgavm.Name = name
            ' The group is created with its name and an empty list of participant unique ids.
            pgavm.ParticipantUniqueIds = New List(Of String)
            Await Task.Run(
                Sub()
                    CommonComponents.CloudVoteApiClientObj.CreateParticipantGroup(pgavm)
                End Sub)
        Catch ex As Exception
            HandleException(ex, "CreateParticipantGroup")
        End Try
    End Sub

    Private Async Sub GetParticipantGroup(participantGroupId As Integer)
        Try
            _LogerTest.LogInformation("Presenter - GetParticipantGroup()", "Start")
            ' Both API calls block, so they run on the thread pool. Their results are then passed
            ' to the participant list view model on the UI thread through Dispatcher.Invoke.
            Await Task.Run(
                Sub()
                    Dim group = CommonComponents.CloudVoteApiClientObj.GetParticipantGroup(participantGroupId)
                    Dim groupMetadata = CommonComponents.CloudVoteApiClientObj.GetParticipantGroupMetaData(participantGroupId)
                    Me.Dispatcher.Invoke(Sub() ElectionParticipantListViewModel.SetParticipantGroup(group, groupMetadata, False))
                End Sub)
            _LogerTest.LogInformation("Presenter - GetParticipantGroup()", "End")
        Catch ex As Exception
            HandleException(ex, "GetParticipantGroup")
        End Try
    End Sub


#Region "Town vote online session: template and ad hoc slides"
    ''' <summary>
    ''' The type of the slides an online town vote session polls on.
    ''' </summary>
    Private Enum SlideShowTypeEnum
        ''' <summary>
        ''' ToString of this value, "Question", is used both as the prefix of the template name and
        ''' as the slide type string.
        ''' </summary>
        Question
    End Enum

    ''' <summary>
    ''' The participant list an online town vote session is started with.
    ''' </summary>
    Private Enum ParticipantListNames
        ActiveParticipantListId
    End Enum

    ''' <summary>
    ''' Creates the cloud template the online session's polls are added to, then the polling
    ''' session on it with the participant group selected in the participant list.
    ''' </summary>
    Private Async Function CreateQuestionTypeSlide(slideShowType As SlideShowTypeEnum, msimv As CloudVoteAPIViewModels.ViewModels.ModeratorList.ModeratorsSendInvitationViewModel, isWebProjectorAllowed As Boolean, participantList As ParticipantListNames) As Task
        Try
            ' The template starts with no slides. Its name is the slide type followed by the
            ' current time in yyyy-MM-dd HH:mm format.
            Dim tuvm As New MelreTor.ViewModels.Template.TemplateUploadViewModel With {
                .TemplateName = slideShowType.ToString & " " & Now.ToString("yyyy-MM-dd HH:mm"),
                .CreatedDate = Now,
                .LastModifiedDate = Now,
                .Slides = New List(Of MelreTor.ViewModels.Template.SlideViewModel)
            }
            Dim templateId As Integer = Await Task.Run(Function() CommonComponents.CloudVoteApiClientObj.UploadTemplate(tuvm))
            ' An upload result of 0 is treated as failure, so no polling session is created on a
            ' template that was not made.
            If templateId = 0 Then Throw New Exception("The template for the online session could not be created.")
            ' Stored as a string; CreateSlideFromPollOnlineTv turns it back into the template id
            ' with CInt.
            _ActivePollingTemplateSessionKey = templateId.ToString
            Dim participantListId As Integer = ElectionParticipantListViewModel.ParticipantGroupId
            ' This code runs on a worker thread, so the hub call is sent to the dispatcher and
            ' waits there until HubCreatePollingSession returns.
            Me.Dispatcher.Invoke(Sub() HubCreatePollingSession(_ActivePollingTemplateSessionKey, participantListId, msimv, isWebProjectorAllowed))
        Catch ex As Exception
            ' The exception is caught off the dispatcher, so the UI-thread handler is used, and
            ' the popup is hidden asynchronously through BeginInvoke.
            HandleExceptionOnUiThread(ex, "CreateQuestionTypeSlide")
            Me.Dispatcher.BeginInvoke(Sub() HideLongOperationPopup())
        End Try
    End Function

    ''' <summary>
    ''' Adds the poll being opened as an ad hoc slide of the session's template, moves the hub to
    ''' it and opens polling there for the participants who are not blocked.
    ''' </summary>
    Private Async Function CreateSlideFromPollOnlineTv(blockedParticipants As List(Of String)) As Task
        Try
            Dim electionControl = MyActiveElectionAppUserControl
            ' The question text is the election control's vote title. Each answer keeps its
            ' ordinal and text, and the answers stay in the order of MyAnswersList.
            Dim question As New MelreTor.ViewModels.Template.QuestionViewModel With {
                .Text = electionControl.VoteTitle,
                .Answers = electionControl.MyAnswersList.Select(Function(x) New MelreTor.ViewModels.Template.AnswerViewModel With {.AnswerOrdinal = x.AnswerOrdinal, .AnswerText = x.AnswerText}).ToList()
            }
            ' TemplateId ties the slide to the template created when the session started. The
            ' blocked participants are stored on the slide and are also sent to the hub below.
            Dim slide As New MelreTor.ViewModels.Template.SlideViewModel With {
                .TemplateId = CInt(_ActivePollingTemplateSessionKey),
                .SlideType = SlideShowTypeEnum.Question.ToString,
                .LastModifiedDate = Now,
                .Questions = New List(Of MelreTor.ViewModels.Template.QuestionViewModel) From {question},
                .BlockedParticipants = blockedParticipants
            }
            ' Awaited so the slide is added to the template before any of the hub state changes
            ' below.
            Await Task.Run(Sub() CommonComponents.CloudVoteApiClientObj.AdhocSlide(slide))
            ' The blocked list goes to the hub first, then the show is set to Play, then polling
            ' is opened. Each call carries the join access key.
            OperatorPollHubProxy.UpdateBlockedParticipants(blockedParticipants, CommonComponents.MyCloudCredential.JoinAccessKey)
            OperatorPollHubProxy.SetSlideShowState(PollModels.Session.SlideShowStateEnumeration.Play, True, Nothing, CommonComponents.MyCloudCredential.JoinAccessKey)
            OperatorPollHubProxy.SetSlideShowState(PollModels.Session.SlideShowStateEnumeration.OpenPolling, True, Nothing, CommonComponents.MyCloudCredential.JoinAccessKey)
        Catch ex As Exception
            HandleExceptionOnUiThread(ex, "CreateSlideFromPollOnlineTv")
        End Try
    End Function

    ''' <summary>
    ''' Hybrid and pre-vote polls: the keypads are opened by the election control itself, the
    ''' online participants through the same ad hoc slide.
    ''' </summary>
    Private Function CreateSlideFromPresenterOnlineTV(blockedParticipants As List(Of String)) As Task
        ' Returns the shared function's task unchanged, so callers await the same slide and hub
        ' sequence.
        Return CreateSlideFromPollOnlineTv(blockedParticipants)
    End Function
#End Region

End Class
End Namespace
