''' <summary>
''' Defines Point information in a report.  In most cases, or all probably at this time, 
''' Point being, for example, number correct or percent correct.
''' </summary>
<System.Serializable()> Public Class SeriesPoint
    Implements ComponentModel.INotifyPropertyChanged

#Region "Properties"

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
        ' There is no constructor logic. Both values start at 0 and Tag starts empty.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Indicates for a given data report the number of points thus far awarded
    ''' </summary>
    Public Property SeriesPointValueAbsolute() As Single
        Get
            Return _SeriesPointValueAbsolute
        End Get
        Set(value As Single)
            ' The absolute and percent values are independent. Setting one never updates the
            ' other, so the caller must keep them consistent.
            _SeriesPointValueAbsolute = value
            OnPropertyChanged("SeriesPointValueAbsolute")
        End Set
    End Property
    ''' <summary>
    ''' Single holds about 7 significant digits, which is enough for point counts and
    ''' percentages but not for exact large totals.
    ''' </summary>
    Dim _SeriesPointValueAbsolute As Single

    ''' <summary>
    ''' Indicates for a given data report the percentage of points thus far awarded
    ''' </summary>
    Public Property SeriesPointValuePercent() As Single
        Get
            Return _SeriesPointValuePercent
        End Get
        Set(value As Single)
            _SeriesPointValuePercent = value
            OnPropertyChanged("SeriesPointValuePercent")
        End Set
    End Property
    Dim _SeriesPointValuePercent As Single

    ''' <summary>
    ''' May be used by whoever is generating the report.  Has no meaning in the report itself.
    ''' </summary>
    Public Property Tag() As String
        Get
            Return _Tag
        End Get
        Set(value As String)
            _Tag = value
            OnPropertyChanged("Tag")
        End Set
    End Property
    ''' <summary>
    ''' Starts empty rather than Nothing. The point's values are not affected by it.
    ''' </summary>
    Private _Tag As String = String.Empty

#End Region

#Region "Property Changed"

    ''' <summary>
    ''' Implementation of the INotifyPropertyChanged interface
    ''' </summary>
    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' This is the routine invoking the actual PropertyChanged event when a property has
    ''' the opportunity to signal it has been changed.  PropertyChanged is part of the
    ''' .Net framework.
    ''' </summary>
    ''' <param name="PropertyName">Name of Property to be processed by .Net framework</param>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        ' Handlers run synchronously inside each setter. With no subscribers, nothing is
        ' raised.
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

#End Region

End Class
