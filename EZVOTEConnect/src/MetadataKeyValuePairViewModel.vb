' Holds one editable key and value pair of strings for data binding. Each setter stores the new
' text and then raises PropertyChanged under the property's name, so a bound view refreshes after
' every assignment, including one that repeats the current value.
Imports System.ComponentModel

Public Class MetadataKeyValuePairViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Public so code outside the class can raise a notification too. The name passed must match a
    ''' property name exactly, or bound views will not refresh.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Both fields start as empty strings rather than Nothing, so a new pair can be read and
    ''' displayed before anything is assigned.
    ''' </summary>
    Private _MetadataKey As String = String.Empty
    Public Property MetadataKey() As String
        Get
            Return _MetadataKey
        End Get
        Set(ByVal value As String)
            _MetadataKey = value : OnPropertyChanged("MetadataKey")
        End Set
    End Property

    Private _MetadataValue As String = String.Empty
    Public Property MetadataValue() As String
        Get
            Return _MetadataValue
        End Get
        Set(ByVal value As String)
            _MetadataValue = value : OnPropertyChanged("MetadataValue")
        End Set
    End Property

End Class
