''' <summary>
''' Carries one Boolean, isUpdated, reporting whether the server is updated.
''' </summary>
Public Class ServerStatus

    Public Property isUpdated As Boolean

End Class
