''' <summary>
''' Reports the cloud server update status shared through CommonComponents. It asks the cloud vote
''' API client only while that status is UpdateRequired, and switches it to Updated once the server
''' confirms. Failures are logged and the cached status is returned.
''' </summary>
Public Class CloudServerStatusManager
    Dim _Loger As New LoggingLibrary.Logging("CloudServerStatusManager")
    Public Sub New()

    End Sub

    Public Function GetServerUpdateStatus() As CloudServerUpdateStatusEnum
        Try
            If CommonComponents.CloudServerUpdateStatus = CloudServerUpdateStatusEnum.UpdateRequired Then
                If CommonComponents.CloudVoteApiClientObj.IsServerUpdated() Then
                    CommonComponents.CloudServerUpdateStatus = CloudServerUpdateStatusEnum.Updated
                End If
            End If
        Catch ex As Exception
            _Loger.LogException("GetServerUpdateStatus", ex)
        End Try
        Return CommonComponents.CloudServerUpdateStatus
    End Function
End Class
