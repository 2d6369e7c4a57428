' Holds one imported text message: a recorded time and its text. Each setter stores the new value
' and then raises PropertyChanged with the property's name, so bound views refresh.
Imports System.ComponentModel

Public Class ImportedTextMessage
    Implements INotifyPropertyChanged

#Region "Events"
    Public Event PropertyChanged(
    ByVal sender As Object,
    ByVal e As PropertyChangedEventArgs) _
        Implements INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Event Calls"
    ''' <summary>
    ''' Public, so outside code can also raise the event; the name passed must match a property name
    ''' exactly, or bindings ignore it.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
#End Region

#Region "Property Defs"
    ''' <summary>
    ''' Defaults to DateTime.MinValue until assigned.
    ''' </summary>
    Private _RecordedDateTime As DateTime = DateTime.MinValue

    Public Property RecordedDateTime() As DateTime
        Get
            Return _RecordedDateTime
        End Get
        Set(ByVal value As DateTime)
            _RecordedDateTime = value
            ' Raised on every assignment, even when the new value equals the old one.
            OnPropertyChanged("RecordedDateTime")
        End Set
    End Property

    Private _Text As String = String.Empty

    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
            OnPropertyChanged("Text")
        End Set
    End Property
#End Region

End Class
