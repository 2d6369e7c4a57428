' Holds a worksheet name and raises PropertyChanged whenever that name is assigned.
Imports System.ComponentModel

Public Class WorkSheetInfo

    Implements INotifyPropertyChanged 'implement lets this class raise a property changed event

#Region "PropertyChanged" 'Override PropertyChanged Event Method
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
#End Region

#Region "Properties"
    Private _Name As String
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            ' _Name starts as Nothing. The setter stores whatever it receives, including Nothing
            ' or an empty string, and still raises the notice.
            _Name = value
            OnPropertyChanged("Name")
        End Set
    End Property

#End Region

End Class
