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

Partial Public Class u
    Inherits System.Windows.Window

    ''' <summary>
    ''' Hybrid sessions hand off to OpenPollHybridTownvote, which sets VotingClicked and shows the
    ''' popup itself, so this branch does neither.
    ''' </summary>
    Private Async Sub OpenPollOnlineTownvote(ByVal blockedParticipants As List(Of String))
        Try
            If MyElectionMainAppUserControl.QuestionViewModel.HybridSession Then
                OpenPollHybridTownvote(blockedParticipants)
            Else
                OperatorPanel.VotingClicked = True
                ShowLongOperationPopup("OpenPoll")
                LongOperationPopupSubtitle.Text = "Creating slide for poll..."
                Await Task.Run(
                    Async Sub()
                        Await CreateSlideFromPollOnlineTv(blockedParticipants)
                    End Sub)
                ' Town-vote settings go to participants only after the slide-creation step has
                ' returned.
                TransferTownVoteSettingsToParticipant()
            End If
        Catch ex As Exception
            HandleException(ex, "OpenPollOnlineTownvote")
        End Try
    End Sub

    Private Async Sub OpenPollHybridTownvote(ByVal blockedParticipants As List(Of String))
        Try
            OperatorPanel.VotingClicked = True
            ShowLongOperationPopup("OpenPoll")
            LongOperationPopupSubtitle.Text = "Creating slide for poll..."
            Await Task.Run(
             Async Sub()
                 Await CreateSlideFromPresenterOnlineTV(blockedParticipants)
             End Sub)
            TransferTownVoteSettingsToParticipant()
        Catch ex As Exception
            HandleException(ex, "OpenPollHybridTownvote")
        End Try
    End Sub

    ''' <summary>
    ''' Pre-vote polls build their slide the same way as hybrid polls.
    ''' </summary>
    Private Async Sub OpenPollPreVoteTownvote(blockedParticipants As List(Of String))
        Try
            OperatorPanel.VotingClicked = True
            ShowLongOperationPopup("OpenPoll")
            LongOperationPopupSubtitle.Text = "Creating slide for poll..."
            Await Task.Run(
             Async Sub()
                 Await CreateSlideFromPresenterOnlineTV(blockedParticipants)
             End Sub)
            TransferTownVoteSettingsToParticipant()
        Catch ex As Exception
            HandleException(ex, "OpenPollPreVoteTownvote")
        End Try
    End Sub

    Private Async Sub StartTownvoteOnlineSession(ByVal participantListId As String, ByVal msimv As CloudVoteAPIViewModels.ViewModels.ModeratorList.ModeratorsSendInvitationViewModel, ByVal IsWebProjectorAllowed As Boolean)
        Try
            ' Connectivity is checked before any popup is shown, so offline the toast is the only
            ' feedback.
            If IsConnectedToInternet() Then
                ShowLongOperationPopup("CreatePoll")
                CreatePollStatusTextBlock.Text = "Creating template for poll..."
                Await Task.Run(Async Sub()
                                   Await CreateQuestionTypeSlide(SlideShowTypeEnum.Question, msimv, IsWebProjectorAllowed, ParticipantListNames.ActiveParticipantListId) 'questions are added to active list
                               End Sub)
                ' Reset only on the online path; offline leaves IsHybridClicked as it was.
                IsHybridClicked = False
            Else
                ShowToastMessage("No internet, please check your connection and try again.", "Error")
            End If
        Catch ex As Exception
            HandleException(ex, "StartTownvoteOnlineSession")
        End Try
    End Sub

    ''' <summary>
    ''' Async Sub cannot be awaited by callers, so every failure is routed to HandleException here.
    ''' </summary>
    Async Sub AddParticipantToGlobalList(ByVal vpvm As PollHubProxyForWPF.ValidateParticipantViewModel)
        Try
            Await Task.Run(
                Async Sub()
                    Await PresenterService.AddParticipantToGlobalList(vpvm)
                End Sub
            )
        Catch ex As Exception
            HandleException(ex, "AddParticipantToGlobalList")
        End Try
    End Sub

    Async Sub RejectLateParticipants(ByVal hashString As String)
        Try
            Await Task.Run(
                Async Sub()
                    Await PollHubApi.RejectLateParticipants(hashString)
                End Sub)
        Catch ex As Exception
            HandleException(ex, "RejectLateParticipants")
        End Try
    End Sub

    Private Async Sub SyncOnlineParticipants(ByVal participantGroupId As Integer, ByVal participantsToSync As List(Of Dictionary(Of String, String)))
        Try
            ' An id of zero or less means no group is selected; the API is not called and no popup
            ' is shown.
            If participantGroupId > 0 Then
                ShowLongOperationPopup("SyncParticipants")
                Dim gpavm As New DorravoCoreAPI.ViewModels.ParticipantManagement.GroupParticipantAddViewModel
                gpavm.ParticipantGroupId = participantGroupId
                Await Task.Run(
                    Async Sub()
                        Await ParticipantGroupApi.AddParticipants(gpavm)
                    End Sub)
            Else
                ShowToastMessage("Please select/create a participant group first.", "Error")
            End If
        Catch ex As Exception
            HandleException(ex, "SyncOnlineParticipants")
        End Try
        ' Outside the Try, so this runs after success, failure and the no-group path alike.
        HideLongOperationPopup()
    End Sub

    Private Async Sub CreateParticipantGroup(name As String)
        Try
            Dim pgavm As New DorravoCoreAPI.ViewModels.ParticipantManagement.ParticipantGroupAddViewModel
            pgavm.Name = name
            ' The group starts with an empty member list.
            pgavm.ParticipantUniqueIds = New List(Of String)
            Await Task.Run(
                Sub()
                    ParticipantGroupApi.CreateParticipantGroup(pgavm)
                End Sub)
        Catch ex As Exception
            HandleException(ex, "CreateParticipantGroup")
        End Try
    End Sub

    Private Async Sub GetParticipantGroup(participantGroupId As Integer)
        Try
            ' The "End" entry is logged only when no exception reached the Catch.
            _LogerTest.LogInformation("Presenter - GetParticipantGroup()", "Start")
            Await Task.Run(
                Async Sub()
                    Await ParticipantGroupApi.GetParticipantgroup(participantGroupId)
                End Sub)
            _LogerTest.LogInformation("Presenter - GetParticipantGroup()", "End")
        Catch ex As Exception
            HandleException(ex, "GetParticipantGroup")
        End Try
    End Sub

End Class
