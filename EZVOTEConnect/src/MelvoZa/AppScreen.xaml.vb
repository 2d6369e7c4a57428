Imports EZVOTEConnect
Imports System.Windows

Namespace MelvoZa
    Partial Public Class AppScreen
        Inherits Window

        ''' <summary>
        ''' Fills the list with the local store's active templates as list items, in the order the
        ''' store gives them; it stays empty without a local sign-in.
        ''' </summary>
        Private Sub PopulateTemplateListItemViewModels(ByRef templateListItemViewModels As List(Of ListViewerControl.ListItemViewModel))
            Dim items As New List(Of ListViewerControl.ListItemViewModel)
            Try
                If CommonComponents.MyLocalCredential IsNot Nothing AndAlso CommonComponents.MyLocalCredential.IsAuthenticated Then
                    Dim ordinal As Integer = 1
                    For Each sessionHeader In _MyLocalPollService.GetSessionHeaders(CommonComponents.MyLocalCredential, PollModels.Session.SessionTypeEnumeration.TemplateSession, PollModels.Session.SessionState.Active)
                        items.Add(New ListViewerControl.ListItemViewModel() With {.ID = sessionHeader.SessionKey, .Ordinal = ordinal, .Caption = sessionHeader.GetTrimmedSessionName, .Descriptor = sessionHeader.SessionName, .DisplayDate = sessionHeader.LastModifiedDate, .ImageSourcePath = _MyLocalPollService.GetFirstSlideImagePath(CommonComponents.MyLocalCredential, sessionHeader.SessionKey), .LastModifiedDate = sessionHeader.LastModifiedDate, .IsSynced = sessionHeader.IsSynced, .Tags = sessionHeader.Tags})
                        ordinal += 1
                    Next
                End If
            Catch ex As Exception
                HandleException(ex, "PopulateTemplateListItemViewModels")
            End Try
            templateListItemViewModels = items
        End Sub

        ''' <summary>
        ''' The election participant list asks for the subscription's participant groups: they are
        ''' read from the cloud and handed to its view model on the UI thread.
        ''' </summary>
        Private Sub SetParticipantGroupsText()
            Try
                Dim groups = CommonComponents.CloudVoteApiClientObj.GetParticipantGroups()
                Me.Dispatcher.Invoke(Sub() ElectionParticipantListViewModel.SetParticipantGroups(groups))
            Catch ex As Exception
                HandleExceptionOnUiThread(ex, "SetParticipantGroupsText")
            End Try
        End Sub

        ''' <summary>
        ''' The cloud poll a resumed online or hybrid TownVote session continues on.
        ''' </summary>
        Private _CloudPollingSession As PollModels.Session

        ''' <summary>
        ''' Resuming a saved online session: its participant group (and columns) is selected again;
        ''' once the group is set, ResumeOngoingSession resumes the hub session on the cloud poll.
        ''' </summary>
        Private Sub StartOnlinePollSession(previousPollState As ElectionAppControlLibrary.PollingSessionState)
            Me.Dispatcher.Invoke(Sub() SetParticipantGroup(CStr(previousPollState.ParticipantGroupId), previousPollState.SelectedColumns))
        End Sub

        ''' <summary>
        ''' A hybrid session resumes as an online one; IsHybridSessionInProgress is already set.
        ''' </summary>
        Private Sub StartHybridSession(previousPollState As ElectionAppControlLibrary.PollingSessionState)
            StartOnlinePollSession(previousPollState)
        End Sub

        ''' <summary>
        ''' A keypad answered after the demo's attendee limit was reached: its response is ignored
        ''' and the operator is told.
        ''' </summary>
        Private Sub NewKeypadAlertToast()
            ShowToastMessage("The maximum number of attendees has been reached; this keypad's response was ignored.", "Attendee limit")
        End Sub

    End Class
End Namespace
