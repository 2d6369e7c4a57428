''' <summary>
''' Defines a series graphed in a report.  In most cases, or all probably at this time, Team is the series.
''' </summary>
<System.Serializable()> Public Class SeriesDefinition
    Implements ComponentModel.INotifyPropertyChanged

#Region "Properties"

    ''' <summary>
    ''' Default constructor preserves existing logic using default colors
    ''' </summary>
    Public Sub New()
        ' There is no constructor logic. The default color and empty strings come from the
        ' field initializers.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Indicates for a given data report the relative position of a series
    ''' </summary>
    Public Property SeriesOrdinal() As Integer
        Get
            Return _SeriesOrdinal
        End Get
        Set(value As Integer)
            _SeriesOrdinal = value
            OnPropertyChanged("SeriesOrdinal")
        End Set
    End Property
    ''' <summary>
    ''' Defaults to 0, so every new series shares ordinal 0 until a caller assigns distinct
    ''' values.
    ''' </summary>
    Dim _SeriesOrdinal As Integer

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
    ''' The tag is never read by this class, so any value is kept as is.
    ''' </summary>
    Private _Tag As String = String.Empty

    ''' <summary>
    ''' Label for the series, often a Team name
    ''' </summary>
    Public Property SeriesLabel() As String
        Get
            Return _SeriesLabel
        End Get
        Set(value As String)
            _SeriesLabel = value
            OnPropertyChanged("SeriesLabel")
        End Set
    End Property
    ''' <summary>
    ''' Starts empty rather than Nothing, so a series without a label still shows blank text.
    ''' </summary>
    Private _SeriesLabel As String = String.Empty

    Public Property SeriesColorRed() As Integer
        Get
            Return _SeriesColorRed
        End Get
        Set(value As Integer)
            ' The setter neither checks nor clamps the value, so numbers outside 0 to 255 are
            ' stored as given.
            _SeriesColorRed = value
            OnPropertyChanged("SeriesColorRed")
        End Set
    End Property
    ''' <summary>
    ''' Every new series starts with the same color (255, 215, 0). Series can only be told apart
    ''' after a caller assigns colors.
    ''' </summary>
    Dim _SeriesColorRed As Integer = 255

    Public Property SeriesColorGreen() As Integer
        Get
            Return _SeriesColorGreen
        End Get
        Set(value As Integer)
            _SeriesColorGreen = value
            OnPropertyChanged("SeriesColorGreen")
        End Set
    End Property
    Dim _SeriesColorGreen As Integer = 215

    Public Property SeriesColorBlue() As Integer
        Get
            Return _SeriesColorBlue
        End Get
        Set(value As Integer)
            _SeriesColorBlue = value
            OnPropertyChanged("SeriesColorBlue")
        End Set
    End Property
    Dim _SeriesColorBlue As Integer = 0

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
        ' Handlers run synchronously inside each setter. No subscribers means nothing happens.
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

#End Region

End Class
