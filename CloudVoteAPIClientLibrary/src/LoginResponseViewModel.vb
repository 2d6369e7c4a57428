''' <summary>
''' The two-factor flags of a sign-in answer, handed to TwoFactorEnabled listeners.
''' </summary>
Public Class LoginResponseViewModel
    Public Property TwoFactorEnabled As Boolean
    Public Property TwoFactorSetup As Boolean
End Class
