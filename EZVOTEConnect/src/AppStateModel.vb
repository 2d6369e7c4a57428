''' <summary>
''' The program-wide state the home window and the presenter window share: which app is running,
''' whether a polling session runs, whether its data is saved, and whether the program is closing.
''' </summary>
Public NotInheritable Class AppStateModel

    Public Shared Property PollingAppType As DorravoCloudVoteEnums.PollingAppType = DorravoCloudVoteEnums.PollingAppType.Undefined

    Public Shared Property PollingSessionState As DorravoCloudVoteEnums.PollingSessionState = DorravoCloudVoteEnums.PollingSessionState.Idle

    Public Shared Property DataSavingState As DorravoCloudVoteEnums.DataSavingState = DorravoCloudVoteEnums.DataSavingState.Saved

    Public Shared Property CloseAppFlag As Boolean

    Private Sub New()
    End Sub

End Class
