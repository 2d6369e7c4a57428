' Tracks the current polling session: its type, its open status, whether polling has happened or
' is running, and which session type was polled. The three Start methods reset a session the same
' way. They clear the in-progress flag, reopen the status and record the polled type, and they
' differ only in the Type they set and in what else they store. The hybrid and online variants
' also store the participant group id and the selected columns. The offline variant leaves those
' two values from any earlier session untouched.
Imports System.Collections.ObjectModel

Public Class PollingSessionState
    Public Property Type As SessionTypeEnum = SessionTypeEnum.Offline ' Session Type 
    Public Property IsAdhocPollingSession As Boolean = False ' 1. For RestraintSession Notification
    Public Property Status As SessionStatus = SessionStatus.Open ' Session Status
    Public Property HasPolled As Boolean = False
    Public Property IsPollingProgress As Boolean = False ' To Know, if the Topic is Polling 
    Public Property PolledSessionType As SessionTypeEnum = SessionTypeEnum.Offline
    Public Property IsAnonymous As Boolean = False
    Public Property SelectedColumns As ObservableCollection(Of String) = Nothing
    Public Property ParticipantGroupId As Integer

    ''' <summary>
    ''' Type is always set to Hybrid here, whatever sessionType holds; sessionType only goes into
    ''' PolledSessionType.
    ''' </summary>
    Public Sub StartHybridSession(ParticipantGroupId As Integer, SelectedColumns As ObservableCollection(Of String), sessionType As SessionTypeEnum, hasPolled As Boolean, Optional IsAnonymous As Boolean = False)
        IsPollingProgress = False
        Status = SessionStatus.Open
        Type = SessionTypeEnum.Hybrid
        PolledSessionType = sessionType
        ' Me. is required because the parameter names match the property names regardless of case;
        ' without it the assignment would target the parameter itself.
        Me.HasPolled = hasPolled
        Me.IsAnonymous = IsAnonymous
        Me.SelectedColumns = SelectedColumns
        Me.ParticipantGroupId = ParticipantGroupId
    End Sub

    Public Sub StartOnlineSession(ParticipantGroupId As Integer, SelectedColumns As ObservableCollection(Of String), sessionType As SessionTypeEnum, hasPolled As Boolean, Optional IsAnonymous As Boolean = False)
        IsPollingProgress = False
        Status = SessionStatus.Open
        Type = SessionTypeEnum.Online
        PolledSessionType = sessionType
        Me.HasPolled = hasPolled
        Me.IsAnonymous = IsAnonymous
        Me.SelectedColumns = SelectedColumns
        Me.ParticipantGroupId = ParticipantGroupId
    End Sub

    ''' <summary>
    ''' A caller that needs a clean state must clear SelectedColumns and ParticipantGroupId
    ''' separately, because this method leaves them as they were.
    ''' </summary>
    Public Sub StartOfflineSession(sessionType As SessionTypeEnum, hasPolled As Boolean, Optional IsAnonymous As Boolean = False)
        IsPollingProgress = False
        Status = SessionStatus.Open
        Type = SessionTypeEnum.Offline
        PolledSessionType = sessionType
        Me.HasPolled = hasPolled
        Me.IsAnonymous = IsAnonymous
    End Sub
End Class
