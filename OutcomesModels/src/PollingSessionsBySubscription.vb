' Associates one subscription key string with a bindable list of session key strings, raising
' PropertyChanged after each assignment. The key starts empty and the list starts as an empty
' BindingList, so neither is Nothing on a new instance.
Imports System.ComponentModel

''' <summary>
''' Has no Serializable attribute, so it cannot be part of an object graph saved with binary
''' serialization.
''' </summary>
Public Class PollingSessionsBySubscription
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _PollingSubscriptionKey As String = String.Empty
    Public Property PollingSubscriptionKey() As String
        Get
            Return _PollingSubscriptionKey
        End Get
        Set(ByVal value As String)
            _PollingSubscriptionKey = value
            OnPropertyChanged("PollingSubscriptionKey")
        End Set
    End Property

    Private _PollingSessionKeys As New BindingList(Of String)
    Public Property PollingSessionKeys() As BindingList(Of String)
        Get
            Return _PollingSessionKeys
        End Get
        Set(ByVal value As BindingList(Of String))
            _PollingSessionKeys = value
            OnPropertyChanged("PollingSessionKeys")
        End Set
    End Property

End Class
