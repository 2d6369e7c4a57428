' Hides the clear-all and back-to-list buttons when the control is shown as a speaker queue.
Imports System.Windows

Public Class SpeakerQueue
    Sub HideButtonsForSpeakerQueue
        ClearAll.Visibility = Visibility.Collapsed
        BackToList.Visibility = Visibility.Collapsed
    End Sub
End Class
