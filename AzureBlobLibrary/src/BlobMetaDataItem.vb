' Holds one metadata key/value pair for a blob, both starting as empty strings, and raises
' PropertyChanged with the property's name each time either one is set, so bound views refresh.
Imports System.ComponentModel

Public Class BlobMetaDataItem
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Public, so callers can raise a change notification for any name; nothing checks that the
    ''' name matches a real property.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _Key As String = String.Empty
    Public Property Key() As String
        Get
            Return _Key
        End Get
        Set(ByVal value As String)
            _Key = value
            OnPropertyChanged("Key")
        End Set
    End Property


    Private _Value As String = String.Empty
    Public Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal value As String)
            _Value = value
            OnPropertyChanged("Value")
        End Set
    End Property

End Class
