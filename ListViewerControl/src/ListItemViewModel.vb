Imports System.ComponentModel
Imports PollModels

''' <summary>
''' One entry of the list viewer: a poll, template or playlist with its thumbnail, dates, sync state and tags.
''' </summary>
Public Class ListItemViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Every setter calls this with its own property name as a string, so a renamed property must
    ''' get the matching string or bindings on it stop updating.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal PropertyName As String)
        ' The event fires on every set, even when the new value equals the old one, so listeners
        ' may see repeated notifications.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Unlike Caption, Descriptor and ImageSourcePath, the ID starts as Nothing rather than an
    ''' empty string until something assigns it.
    ''' </summary>
    Private _ID As String
    Public Property ID As String
        Get
            Return _ID
        End Get
        Set(value As String)
            _ID = value
            NotifyPropertyChanged("ID")
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 0 until set, so items that were never numbered all share ordinal 0.
    ''' </summary>
    Private _Ordinal As Integer
    Public Property Ordinal As Integer
        Get
            Return _Ordinal
        End Get
        Set(value As Integer)
            _Ordinal = value
            NotifyPropertyChanged("Ordinal")
        End Set
    End Property

    ''' <summary>
    ''' Starting as String.Empty means a binding reads an empty caption, not Nothing, before the
    ''' first assignment.
    ''' </summary>
    Private _Caption As String = String.Empty
    Public Property Caption As String
        Get
            Return _Caption
        End Get
        Set(value As String)
            _Caption = value
            NotifyPropertyChanged("Caption")
        End Set
    End Property

    Private _Descriptor As String = String.Empty
    Public Property Descriptor As String
        Get
            Return _Descriptor
        End Get
        Set(value As String)
            _Descriptor = value
            NotifyPropertyChanged("Descriptor")
        End Set
    End Property

    ''' <summary>
    ''' Until assigned, this holds Date's default value, midnight of 1 January of year 1, which a
    ''' view will show as a real date.
    ''' </summary>
    Private _DisplayDate As Date
    Public Property DisplayDate As Date
        Get
            Return _DisplayDate
        End Get
        Set(value As Date)
            _DisplayDate = value
            NotifyPropertyChanged("DisplayDate")
        End Set
    End Property

    Private _ImageSourcePath As String = String.Empty
    Public Property ImageSourcePath As String
        Get
            Return _ImageSourcePath
        End Get
        Set(value As String)
            _ImageSourcePath = value
            NotifyPropertyChanged("ImageSourcePath")
        End Set
    End Property

    Private _LastModifiedDate As Date
    Public Property LastModifiedDate As Date
        Get
            Return _LastModifiedDate
        End Get
        Set(value As Date)
            _LastModifiedDate = value
            NotifyPropertyChanged("LastModifiedDate")
        End Set
    End Property

    ''' <summary>
    ''' IsSynced and IsPartiallySynced are separate flags; no setter clears one when the other is
    ''' set, so both can be true together.
    ''' </summary>
    Private _IsSynced As Boolean
    Public Property IsSynced As Boolean
        Get
            Return _IsSynced
        End Get
        Set(value As Boolean)
            _IsSynced = value
            NotifyPropertyChanged("IsSynced")
        End Set
    End Property

    Private _IsPartiallySynced As Boolean
    Public Property IsPartiallySynced As Boolean
        Get
            Return _IsPartiallySynced
        End Get
        Set(value As Boolean)
            _IsPartiallySynced = value
            NotifyPropertyChanged("IsPartiallySynced")
        End Set
    End Property

    Private _IsProcessed As Boolean
    Public Property IsProcessed As Boolean
        Get
            Return _IsProcessed
        End Get
        Set(value As Boolean)
            _IsProcessed = value
            NotifyPropertyChanged("IsProcessed")
        End Set
    End Property

    Private _IsPlaylistItem As Boolean
    Public Property IsPlaylistItem As Boolean
        Get
            Return _IsPlaylistItem
        End Get
        Set(value As Boolean)
            _IsPlaylistItem = value
            NotifyPropertyChanged("IsPlaylistItem")
        End Set
    End Property

    ''' <summary>
    ''' Only assigning a whole new list raises a notification; adding or removing tags in the
    ''' existing list changes nothing a listener can see.
    ''' </summary>
    Private _Tags As List(Of Tag) = New List(Of Tag)
    Public Property Tags As List(Of Tag)
        Get
            Return _Tags
        End Get
        Set(value As List(Of Tag))
            _Tags = value
            NotifyPropertyChanged("Tags")
        End Set
    End Property

    ''' <summary>
    ''' Setting IsSelected does not touch SelectionOrdinal, so whoever changes selection must keep
    ''' the two consistent.
    ''' </summary>
    Private _IsSelected As Boolean
    Public Property IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            _IsSelected = value
            NotifyPropertyChanged("IsSelected")
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 0 and is not reset when IsSelected turns false, so a deselected item keeps its
    ''' last value.
    ''' </summary>
    Private _SelectionOrdinal As Integer
    Public Property SelectionOrdinal As Integer
        Get
            Return _SelectionOrdinal
        End Get
        Set(value As Integer)
            _SelectionOrdinal = value
            NotifyPropertyChanged("SelectionOrdinal")
        End Set
    End Property

End Class
