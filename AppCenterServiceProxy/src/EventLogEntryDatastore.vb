' Wraps a bindable list of EventLogEntry objects together with a flag chosen by the caller at
' construction. The flag is only stored and reported here.
Imports System.ComponentModel

<Serializable()> _
Public Class EventLogEntryDatastore
    Implements INotifyPropertyChanged
    Private _PersistOnThisComputer As Boolean = False
    ''' <summary>
    ''' Created empty with the instance. Changes inside the list are announced by BindingList's own
    ''' ListChanged event, while PropertyChanged fires only when the whole list is replaced.
    ''' </summary>
    Private _EventLogEntries As New BindingList(Of EventLogEntry)
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
    Public Property PersistOnThisComputer As Boolean
        Set(ByVal value As Boolean)
            _PersistOnThisComputer = value
            OnPropertyChanged("PersistOnThisComputer")
        End Set
        Get
            Return _PersistOnThisComputer
        End Get
    End Property
    Public Property EventLogEntries As BindingList(Of EventLogEntry)
        Set(ByVal value As BindingList(Of EventLogEntry))
            _EventLogEntries = value
            OnPropertyChanged("EventLogEntries")
        End Set
        Get
            Return _EventLogEntries
        End Get
    End Property
    ''' <summary>
    ''' This is the only constructor, so every instance must be given the flag.
    ''' </summary>
    Public Sub New(ByVal PersistOnThisComputerParameter As Boolean)
        PersistOnThisComputer = PersistOnThisComputerParameter
    End Sub
End Class
