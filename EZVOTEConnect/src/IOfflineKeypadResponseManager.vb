Public Interface IOfflineKeypadResponseManager
    ''' <summary>
    ''' responseObj is ByRef, so an implementation may replace the caller's object.
    ''' </summary>
    Sub SaveResponseToLocalDatastore(ByRef responseObj As PollModels.Response, sessionKey As String, pollOrdinal As Integer)
End Interface
