' Serializable class that carries only the PropertyChanged event and its public raiser; it
' declares no data properties of its own.
Imports System.ComponentModel

<Serializable()> Public Class SeriesChartViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub


End Class
