''' <summary>
''' Stores keypad responses through the local poll service. Its RecordResponse call gets the shared
''' local credential from CommonComponents along with the session key, poll ordinal and response.
''' </summary>
Public Class OfflineTimelineResponseManager
    Implements IOfflineKeypadResponseManager

    Private _LocalPollService As PollServiceLibrary.PollService = Nothing

    Sub New(ByRef localPollService As PollServiceLibrary.PollService)
        _LocalPollService = localPollService
    End Sub

    Public Sub SaveResponseToLocalDatastore(ByRef responseObj As PollModels.Response, sessionKey As String, pollOrdinal As Integer) Implements IOfflineKeypadResponseManager.SaveResponseToLocalDatastore
        _LocalPollService.RecordResponse(CommonComponents.MyLocalCredential, sessionKey, responseObj, pollOrdinal)
    End Sub
End Class
