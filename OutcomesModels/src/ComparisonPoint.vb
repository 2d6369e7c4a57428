''' <summary>
''' Defines a point used in reports.  In most cases a team will be the ComparisonPoint,
''' but other cases may be the Comparison Point depending on the report.
''' </summary>
<System.Serializable()> Public Class ComparisonPoint
    Implements ComponentModel.INotifyPropertyChanged

#Region "Properties"

    ''' <summary>
    ''' Displayed label for the comparison point.  Team name is one example. May contain "Team Name" 
    ''' and "Overall Score" (formatted nicely), or it may contain just the answer text.
    ''' </summary>
    Public Property ComparisonPointLabel() As String
        Get
            Return _ComparisonPointLabel
        End Get
        Set(value As String)
            _ComparisonPointLabel = value
            OnPropertyChanged("ComparisonPointLabel")
        End Set
    End Property
    ''' <summary>
    ''' Starts empty rather than Nothing, so a point without a label shows blank text.
    ''' </summary>
    Private _ComparisonPointLabel As String = String.Empty

    ''' <summary>
    ''' The list is created with the object, so SeriesPoints is never Nothing unless a caller
    ''' assigns Nothing.
    ''' </summary>
    Private _SeriesPoints As New ComponentModel.BindingList(Of SeriesPoint)

    ''' <summary>
    ''' One SeriesPoint per defined series, each series being a Team
    ''' </summary>
    Public Property SeriesPoints() As ComponentModel.BindingList(Of SeriesPoint)
        Get
            ' This returns the live list. Edits made through it change this point directly and
            ' raise ListChanged, not PropertyChanged.
            Return _SeriesPoints
        End Get
        Set(value As ComponentModel.BindingList(Of SeriesPoint))
            ' Replacing the list drops the old one. Callers still holding the old list no
            ' longer affect this point.
            _SeriesPoints = value
            OnPropertyChanged("SeriesPoints")
        End Set
    End Property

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
    ''' The tag stays empty until a caller sets it. No member of this class reads it.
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
        ' Raised synchronously on the caller's thread. No subscribers means no effect.
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

#End Region

End Class
