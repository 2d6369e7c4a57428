''' <summary>
''' Plain data holder: ID and serial strings plus license, connection and enabled flags.
''' </summary>
Public Class Base
#Region " Properties "

    Public Property BaseID As String
    Public Property SerialNumber As String
    Public Property Licensed As Boolean
    Public Property IsConnected As Boolean
    Public Property IsEnabled As Boolean

#End Region
End Class
