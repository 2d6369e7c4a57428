''' <summary>
''' Declares a view model class with no members.
''' </summary>
Public Class MainLayoutViewModel

End Class
