''' <summary>
''' Where a voting session stands, from not started to closed (PollingSessionState.Status).
''' </summary>
Public Enum SessionStatus
    NotStarted
    Open
    OnGoing
    PollingStopped
    Closed
End Enum

''' <summary>
''' Why the session is being saved (MainLayout.SaveSessionReason).
''' </summary>
Public Enum SaveSessionReasonEnum
    None
    SessionClosed
    AppClosing
End Enum
