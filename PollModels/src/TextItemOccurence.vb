' Records how often one text item has been seen, both as a raw count and as a share of all items
' counted. Each set raises PropertyChanged so a bound list can refresh. TextItemOccurenceSummary
' fills and updates these values.
Imports System.ComponentModel

<Serializable()> _
Public Class TextItemOccurence
    Implements INotifyPropertyChanged

    <NonSerialized()>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _TextItem As String
    Public Property TextItem() As String
        Get
            Return _TextItem
        End Get
        Set
            _TextItem = Value
            OnPropertyChanged("TextItem")
        End Set
    End Property

    Private _AbsoluteOccurrences As Integer = 0
    Public Property AbsoluteOccurrences() As Integer
        Get
            Return _AbsoluteOccurrences
        End Get
        Set
            _AbsoluteOccurrences = Value
            OnPropertyChanged("AbsoluteOccurrences")
        End Set
    End Property

    ''' <summary>
    ''' The summary stores a fraction from 0 to 1 here, not a percent. For example, 1 item out of 4
    ''' gives 0.25.
    ''' </summary>
    Private _PercentOccurences As Single = 0
    Public Property PercentOccurences() As Single
        Get
            Return _PercentOccurences
        End Get
        Set
            _PercentOccurences = Value
            OnPropertyChanged("PercentOccurences")
        End Set
    End Property


End Class
