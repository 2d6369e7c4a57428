' Holds restore and sorting preferences and notifies bindings through INotifyPropertyChanged. Each
' setter compares the new value with its backing field and raises PropertyChanged, with the
' property's own name, only when the value actually differs, so assigning the current value
' produces no event. By default offline support is on and participant and topic restore are off.
' Online rows sort by "Last Name" and offline rows by "DisplaySN", both ascending.
Imports System.ComponentModel

Public Class RestoreSessionSettings
    Implements INotifyPropertyChanged
    Private _offlineSupport As Boolean = True

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' The event carries whatever name is passed in. The setters pass string literals, so renaming
    ''' a property also requires updating its literal, or bindings will not see the change.
    ''' </summary>
    Protected Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Property OfflineSupport() As Boolean
        Get
            Return _offlineSupport
        End Get
        Set(ByVal value As Boolean)
            ' A setter call with the current value leaves both the field and any listeners
            ' untouched.
            If Not _offlineSupport.Equals(value) Then
                _offlineSupport = value
                OnPropertyChanged("OfflineSupport")
            End If
        End Set

    End Property
    Private _restoreParticipants As Boolean = False

    Public Property RestoreParticipants() As Boolean
        Get
            Return _restoreParticipants
        End Get
        Set(ByVal value As Boolean)
            If Not _restoreParticipants.Equals(value) Then
                _restoreParticipants = value
                OnPropertyChanged("RestoreParticipants")
            End If
        End Set

    End Property

    Private _restoreTopicList As Boolean = False

    Public Property RestoreTopicList() As Boolean
        Get
            Return _restoreTopicList
        End Get
        Set(ByVal value As Boolean)
            If Not _restoreTopicList.Equals(value) Then
                _restoreTopicList = value
                OnPropertyChanged("RestoreTopicList")
            End If
        End Set

    End Property

    Private _sortingOnlineColumn As String = "Last Name"

    Public Property SortingOnlineColumn() As String
        Get
            Return _sortingOnlineColumn
        End Get
        Set(ByVal value As String)
            ' String.Equals compares ordinally and is case-sensitive, so changing only the letter
            ' case, such as "last name" for "Last Name", still counts as a change and raises the
            ' event.
            If Not _sortingOnlineColumn.Equals(value) Then
                _sortingOnlineColumn = value
                OnPropertyChanged("SortingOnlineColumn")
            End If
        End Set

    End Property
    Private _sortingOfflineColumn As String = "DisplaySN"

    Public Property SortingOfflineColumn() As String
        Get
            Return _sortingOfflineColumn
        End Get
        Set(ByVal value As String)
            If Not _sortingOfflineColumn.Equals(value) Then
                _sortingOfflineColumn = value
                OnPropertyChanged("SortingOfflineColumn")
            End If
        End Set

    End Property

    Private _sortOnlineDirection As ComponentModel.ListSortDirection = ComponentModel.ListSortDirection.Ascending

    Public Property SortOnlineDirection() As ComponentModel.ListSortDirection
        Get
            Return _sortOnlineDirection
        End Get
        Set(ByVal value As ComponentModel.ListSortDirection)
            ' For example, switching Ascending to Descending raises SortOnlineDirection once,
            ' while setting Ascending when it is already Ascending raises nothing.
            If Not _sortOnlineDirection.Equals(value) Then
                _sortOnlineDirection = value
                OnPropertyChanged("SortOnlineDirection")
            End If
        End Set

    End Property

    Private _sortOfflineDirection As ComponentModel.ListSortDirection = ComponentModel.ListSortDirection.Ascending

    Public Property SortOfflineDirection() As ComponentModel.ListSortDirection
        Get
            Return _sortOfflineDirection
        End Get
        Set(ByVal value As ComponentModel.ListSortDirection)
            If Not _sortOfflineDirection.Equals(value) Then
                _sortOfflineDirection = value
                OnPropertyChanged("SortOfflineDirection")
            End If
        End Set

    End Property
End Class
