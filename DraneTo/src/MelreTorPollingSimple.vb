''' <summary>
''' Declares an empty public class whose instances carry only members inherited from Object.
''' </summary>
Public Class MelreTorPollingSimple
End Class
