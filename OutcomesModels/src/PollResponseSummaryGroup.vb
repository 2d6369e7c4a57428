' Groups several PollResponseSummary objects under one caption as a serializable, bindable unit.
' Each setter stores its value and then raises PropertyChanged by name. Replacing the list
' notifies once, while edits to the list itself surface only through the BindingList's own
' ListChanged.
Imports System.ComponentModel

<Serializable()> Public Class PollResponseSummaryGroup
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub


    Private _Label As String = String.Empty
    Public Property Label() As String
        Get
            Return _Label
        End Get
        Set(ByVal value As String)
            _Label = value
            OnPropertyChanged("Label")
        End Set
    End Property

    Private _PollResponseSummaries As New BindingList(Of PollResponseSummary)
    Public Property PollResponseSummaries() As BindingList(Of PollResponseSummary)
        Get
            Return _PollResponseSummaries
        End Get
        Set(ByVal value As BindingList(Of PollResponseSummary))
            _PollResponseSummaries = value
            OnPropertyChanged("PollResponseSummaries")
        End Set
    End Property

End Class
