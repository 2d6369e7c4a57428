' Gives change-notification plumbing only: PropertyChanged and a public OnPropertyChanged that
' raises it. No member here calls OnPropertyChanged itself.
Imports System.ComponentModel

Public Class WordHelper
    Implements INotifyPropertyChanged

#Region "Events"
    Public Event PropertyChanged(
    ByVal sender As Object,
    ByVal e As PropertyChangedEventArgs) _
        Implements INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Event Calls"
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
#End Region

End Class
