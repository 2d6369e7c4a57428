' Holds a serializable comparison record with two captions, a free-text note and two bindable
' lists, one of SeriesDefinition items and one of ComparisonPoint items. Each setter stores its
' value and then raises PropertyChanged under the property's name, with no check for an unchanged
' value, so assigning the same value still notifies.
Imports System.ComponentModel

<Serializable()> Public Class Comparison
    Implements INotifyPropertyChanged

#Region " INotifyPropertyChanged "

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises PropertyChanged with this object as sender; with no subscribers RaiseEvent does
    ''' nothing. Because it is Public, outside code can trigger a notification for any name it
    ''' passes.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

#End Region

#Region " Restore From Backup "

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

    Private _Tag As String = String.Empty
    Public Property Tag() As String
        Get
            Return _Tag
        End Get
        Set(ByVal value As String)
            _Tag = value
            OnPropertyChanged("Tag")
        End Set
    End Property

    Private _SeriesDefinitions As BindingList(Of SeriesDefinition) = New BindingList(Of SeriesDefinition)
    Public Property SeriesDefinitions() As BindingList(Of SeriesDefinition)
        Get
            Return _SeriesDefinitions
        End Get
        Set(ByVal value As BindingList(Of SeriesDefinition))
            ' Replacing the list swaps the reference, so code still holding or listening to the
            ' old BindingList keeps the old instance. Adding or removing items raises the list's
            ' own ListChanged, not this PropertyChanged.
            _SeriesDefinitions = value
            OnPropertyChanged("SeriesDefinitions")
        End Set
    End Property

    Private _ComparisonPoints As BindingList(Of ComparisonPoint) = New BindingList(Of ComparisonPoint)
    Public Property ComparisonPoints() As BindingList(Of ComparisonPoint)
        Get
            Return _ComparisonPoints
        End Get
        Set(ByVal value As BindingList(Of ComparisonPoint))
            _ComparisonPoints = value
            OnPropertyChanged("ComparisonPoints")
        End Set
    End Property

    Private _Note As String = String.Empty
    Public Property Note() As String
        Get
            Return _Note
        End Get
        Set(ByVal value As String)
            _Note = value
            OnPropertyChanged("Note")
        End Set
    End Property

#End Region

#Region " Computations "

    Public Sub CalculateCombinedComparisonPoint()
    End Sub

#End Region

End Class
