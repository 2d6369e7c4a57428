Imports System.ComponentModel
''' <summary>
''' One named chart series with its data points.
''' </summary>
Public Class SeriesData
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' The display name and description start as empty strings rather than Nothing, so bindings to
    ''' them show blank text before any assignment.
    ''' </summary>
    Public Sub New()
        _seriesDisplayName = String.Empty
        _seriesDescription = String.Empty
        ' This matches the member name Enums.SerieDataValueMemberType.Number.
        _valueType = "Number"
    End Sub

#Region "Properties"
    Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Protected Sub NotifyPropertyChanged(name As String)

        ' Each setter passes its own property's name, and bindings match on that exact text, so a
        ' misspelled name leaves those bindings stale.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

    Public Property ValueType As String
        Get
            Return _valueType
        End Get
        Set
            ' The value is stored and the event raised even when it equals the current value, so
            ' listeners may see repeated notifications.
            _valueType = Value
            NotifyPropertyChanged("ValueType")
        End Set
    End Property

    Public Property SeriesDisplayName As String
        Get
            Return _seriesDisplayName
        End Get
        Set
            _seriesDisplayName = Value
            NotifyPropertyChanged("SeriesDisplayName")
        End Set
    End Property

    Public Property SeriesDescription As String
        Get
            Return _seriesDescription
        End Get
        Set
            _seriesDescription = Value
            NotifyPropertyChanged("SeriesDescription")
        End Set
    End Property

    ''' <summary>
    ''' Items stays Nothing until it is assigned. Replacing it raises PropertyChanged, so
    ''' bindings on it refresh.
    ''' </summary>
    Public Property Items As RangeObservableCollection(Of DataPoint)
        Get
            Return m_Items
        End Get
        Set
            m_Items = Value
            NotifyPropertyChanged("Items")
        End Set
    End Property
#End Region

#Region "Data members"
    Dim _seriesDisplayName As String
    Dim _seriesDescription As String
    Dim _valueType As String
    ''' <summary>
    ''' Writing this field directly bypasses the Items setter and raises no PropertyChanged, so
    ''' bound views keep showing the previous collection.
    ''' </summary>
    Private m_Items As RangeObservableCollection(Of DataPoint)
#End Region

End Class
