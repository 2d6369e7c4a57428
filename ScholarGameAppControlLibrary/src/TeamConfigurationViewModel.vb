' Bindable description of one team in session setup: its position, its name, whether its row is
' enabled and whether it is checked. Each setter raises PropertyChanged under the property's own
' name.
Imports System.ComponentModel

Public Class TeamConfigurationViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Public, so other code can raise a change notification for this item by name.
    ''' </summary>
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Public Property Ordinal() As Integer
        Get
            Return _Ordinal
        End Get
        Set(ByVal value As Integer)
            _Ordinal = value
            OnPropertyChanged("Ordinal")
        End Set
    End Property
    Private _Ordinal As Integer

    Public Property TeamName() As String
        Get
            Return _TeamName
        End Get
        Set(ByVal value As String)
            _TeamName = value
            OnPropertyChanged("TeamName")
        End Set
    End Property
    Private _TeamName As String

    Public Property IsEnabled() As Boolean
        Get
            Return _IsEnabled
        End Get
        Set(ByVal value As Boolean)
            _IsEnabled = value
            OnPropertyChanged("IsEnabled")
        End Set
    End Property
    ''' <summary>
    ''' Defaults to True. SessionSettingsViewModel overrides it for each team, leaving only the
    ''' first two enabled.
    ''' </summary>
    Private _IsEnabled As Boolean = True

    Public Property IsChecked() As Boolean
        Get
            Return _IsChecked
        End Get
        Set(ByVal value As Boolean)
            _IsChecked = value
            OnPropertyChanged("IsChecked")
        End Set
    End Property
    Private _IsChecked As Boolean = False
End Class
