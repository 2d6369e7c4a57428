' A stand-in for PowerPointAutomation.PowerPointAutomation, which opens a deck in PowerPoint (a host
' program that is not here) for the user to edit. This is not the real thing: it only checks that
' the deck is there.
Public Class PowerPointAutomation
    Public Sub OpenPresentation(ByVal PresentationFileName As String)
        If Not File.Exists(PresentationFileName) Then Throw New FileNotFoundException("No presentation: " & PresentationFileName, PresentationFileName)
    End Sub
End Class
