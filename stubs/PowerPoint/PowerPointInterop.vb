' A stand-in for Microsoft.Office.Interop.PowerPoint.Application (PowerPoint, a host program that is
' not here). Not the real thing: the program only declares a variable of this type.
Namespace Global.Microsoft.Office.Interop.PowerPoint
    Public Class Application
    End Class
End Namespace
