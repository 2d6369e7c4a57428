''' <summary>
''' Plain record pairing participant and list IDs with one key-value entry and an
''' operator-visibility flag.
''' </summary>
Public Class GetPLJoinSessionDataViewModel
    Public Property ParticipantListId As Integer
    Public Property PollingParticipantId As Integer
    Public Property ParticipantUniqueId As String
    Public Property Key As String
    Public Property Value As String
    Public Property IsOperatorVisible As Boolean
End Class
