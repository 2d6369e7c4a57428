' Holds a bindable list of client Login records together with a flag saying whether they should be
' kept on this machine. Both properties raise PropertyChanged on every assignment. The flag is
' only stored here, and nothing in this class reads it.
Imports System.ComponentModel

<Serializable()> _
Public Class LoginDataStore
    Implements INotifyPropertyChanged

    ' Property Changed Event
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler _
    Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _PersistOnThisComputer As Boolean = False
    Public Property PersistOnThisComputer As Boolean
        Get
            Return _PersistOnThisComputer
        End Get
        Set(ByVal value As Boolean)
            _PersistOnThisComputer = value
            OnPropertyChanged("PersistOnThisComputer")
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty list, never Nothing. Replacing it through the setter swaps the whole
    ''' list, and list-level handlers attached to the old instance do not follow.
    ''' </summary>
    Private _Logins As New BindingList(Of Login)
    Public Property Logins() As BindingList(Of Login)
        Get
            Return _Logins
        End Get
        Set(ByVal value As BindingList(Of Login))
            _Logins = value
            OnPropertyChanged("Logins")
        End Set
    End Property

    ''' <summary>
    ''' This is the only constructor, so every instance must be given the persistence flag.
    ''' </summary>
    Public Sub New(PersistOnThisComputerParameter As Boolean)
        PersistOnThisComputer = PersistOnThisComputerParameter
    End Sub

End Class
