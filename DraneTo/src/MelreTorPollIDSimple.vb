''' <summary>
''' Public class that declares no fields, properties or methods of its own.
''' </summary>
Public Class MelreTorPollIDSimple

End Class
