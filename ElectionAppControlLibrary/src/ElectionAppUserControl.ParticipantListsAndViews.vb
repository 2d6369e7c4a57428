Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports PollModels

' Participant lists, grid type and countdown view of ElectionAppUserControl.
Partial Public Class ElectionAppUserControl

    ''' <summary>
    ''' The value every vote count and total starts from when the answers are reset.
    ''' </summary>
    Private Const VOTE_INIT_VALUE As Integer = 0

    ''' <summary>
    ''' The participants read from the last imported CSV file (LoadParticipantData), waiting to be
    ''' loaded while NeedToLoadParticipants is True.
    ''' </summary>
    Public Property ParticipantsFromCsvFileList As List(Of GridParticipant)
    Public Property NeedToLoadParticipants As Boolean

    ''' <summary>
    ''' Runs the change and then selects again the participant that was selected in the
    ''' participants list before it, when that participant is still listed.
    ''' </summary>
    Private Sub PreserveSelection(change As Action)
        Dim selectedParticipant = ParticipantListBox.SelectedItem
        change()
        If selectedParticipant IsNot Nothing AndAlso ParticipantListBox.Items.Contains(selectedParticipant) Then
            ParticipantListBox.SelectedItem = selectedParticipant
        End If
    End Sub

    ''' <summary>
    ''' Redraws the participants lists so each participant shows its current answer.
    ''' </summary>
    Private Sub UpdateParticipantsListboxAnswerSelection()
        ParticipantListBox.Items.Refresh()
        ParticipantsgridControl.ParticipantListBox.Items.Refresh()
        ParticipantAnswers.ParticipantListBox.Items.Refresh()
    End Sub

    ''' <summary>
    ''' Shows the grid of the given type; listeners hear of the change unless raiseEvent is False.
    ''' </summary>
    Private Sub SwitchGridType(gridType As ElectionAppEnums.VotingGridTypeEnum, Optional [raiseEvent] As Boolean = True)
        CurrentGridType = gridType
        If [raiseEvent] Then RaiseEvent VotingGridSettingsUpdated()
    End Sub

    ''' <summary>
    ''' The online participants are merged into the grid's participants (SetParticipants).
    ''' </summary>
    Public Sub UpdateOnlineParticipantList(participants As List(Of GridParticipant))
        SetParticipants(participants, False)
    End Sub

    ''' <summary>
    ''' Changed participants and new online joins are merged into the grid's participants.
    ''' </summary>
    Public Sub TopUpParticipants(participants As List(Of GridParticipant))
        SetParticipants(participants, False)
    End Sub

    Public Sub SetCountdownSettingsView(countdown As CountdownViewModel)
        CountdownVM = countdown
    End Sub
End Class
