' Holds one base's ID, channel, keypad range text and IP address as bindable values. Each setter
' stores the new value and then calls OnPropertyChanged with the property's name, so bound views
' refresh. The event fires on every assignment, even when the value is unchanged. Numbers start at
' 0 and strings start empty, so a new instance never returns Nothing.
Imports System.ComponentModel

Public Class BaseDetails
    Implements INotifyPropertyChanged
    Private _BaseId As Long = 0
    Private _Channel As Long = 0
    Private _KeypadRange As String = String.Empty
    Private _BaseIp As String = String.Empty

    Public Property BaseId As Long
        Get
            Return _BaseId
        End Get
        Set(ByVal value As Long)
            _BaseId = value
            OnPropertyChanged("BaseId")
        End Set
    End Property
    Public Property Channel As Long
        Get
            Return _Channel
        End Get
        Set(ByVal value As Long)
            _Channel = value
            OnPropertyChanged("Channel")
        End Set
    End Property
    Public Property KeypadRange As String
        Get
            Return _KeypadRange
        End Get
        Set(ByVal value As String)
            _KeypadRange = value
            OnPropertyChanged("KeypadRange")
        End Set
    End Property
    Public Property BaseIp As String
        Get
            Return _BaseIp
        End Get
        Set(ByVal value As String)
            _BaseIp = value
            OnPropertyChanged("BaseIp")
        End Set
    End Property
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Protected so subclasses can raise the same event. The names passed in are string literals,
    ''' so they must match the property names exactly or bindings will not update.
    ''' </summary>
    Protected Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
End Class
