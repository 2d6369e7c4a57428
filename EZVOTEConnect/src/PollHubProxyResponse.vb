' Wraps one voting response with its poll hub proxy and credential, so the response can later be
' sent through the hub by calling RegisterVotingResponse.
Imports MelreTor.ViewModels.PollingHub

Public Class PollHubProxyResponse

    Dim _PollHubProxy As PollHubProxyForWPF.PollHubProxy
    Dim _Credential As PollModels.Credential
    Dim _Response As ParticipantPollingViewModel

    ''' <summary>
    ''' The activePollingToken argument is not stored.
    ''' </summary>
    Sub New(TargetPollHubProxy As PollHubProxyForWPF.PollHubProxy,
            TargetCredential As PollModels.Credential,
            TargetResponse As ParticipantPollingViewModel, activePollingToken As String)
        _PollHubProxy = TargetPollHubProxy
        _Credential = TargetCredential
        _Response = TargetResponse
    End Sub

    Public Sub RegisterVotingResponse()
        ' Any exception from the hub call is caught and its message shown in a message box, so it
        ' does not reach the caller.
        Try
            _PollHubProxy.RegisterVotingResponse(_Credential, _Response)
        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
    End Sub

End Class
