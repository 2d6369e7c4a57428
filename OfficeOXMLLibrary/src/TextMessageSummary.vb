' Groups ImportedTextMessage items in a BindingList, which raises its own ListChanged when items
' are added or removed. PropertyChanged here fires only when the whole list is replaced.
Imports System.ComponentModel

Public Class TextMessageSummary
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

#Region "Property Defs"
    ''' <summary>
    ''' Starts as an empty list, so the getter returns Nothing only if the setter is given Nothing.
    ''' </summary>
    Private _TextMessages As New BindingList(Of ImportedTextMessage)

    Public Property TextMessages() As BindingList(Of ImportedTextMessage)
        Get
            Return _TextMessages
        End Get
        Set(ByVal value As BindingList(Of ImportedTextMessage))
            _TextMessages = value
            ' Adding or removing items does not reach this line.
            OnPropertyChanged("TextMessages")
        End Set
    End Property
#End Region

End Class
