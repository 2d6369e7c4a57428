''' <summary>
''' Archival of a chart
''' </summary>
<Serializable()> Public Class WeightedCorrectPerSlideBySlideGroupReport
    Implements ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Key used to uniquely identify this object.  Foreign key in other tables that too are linked to this Report.
    ''' </summary>
    Public Property ReportKey() As String
        Get
            Return _ReportKey
        End Get
        Set(value As String)
            _ReportKey = value
            OnPropertyChanged("ReportKey")
        End Set
    End Property
    ''' <summary>
    ''' The key remains empty unless the GenerateKey constructor succeeds or a caller sets one.
    ''' </summary>
    Dim _ReportKey As String = String.Empty

    ''' <summary>
    ''' Identifies the ViewModel this Report is mapped to.
    ''' </summary>
    Public Property ReportViewModelID() As ReportHeader.ReportViewModelIDEnumeration
        Get
            Return _ReportViewModelID
        End Get
        Set(value As ReportHeader.ReportViewModelIDEnumeration)
            _ReportViewModelID = value
            OnPropertyChanged("ReportViewModelID")
        End Set
    End Property
    ''' <summary>
    ''' This default is the only thing that identifies the view model when the parameterless
    ''' constructor is used. ToReportHeader copies it as is.
    ''' </summary>
    Dim _ReportViewModelID As ReportHeader.ReportViewModelIDEnumeration = ReportHeader.ReportViewModelIDEnumeration.WeightedCorrectPerSlideBySlideGroup

    ''' <summary>
    ''' Report title.  This will show up on the physical report near the top.
    ''' </summary>
    Public Property ReportTitle() As String
        Get
            Return _ReportTitle
        End Get
        Set(value As String)
            _ReportTitle = value
            OnPropertyChanged("ReportTitle")
        End Set
    End Property
    ''' <summary>
    ''' The default title is carried into the header unless replaced.
    ''' </summary>
    Dim _ReportTitle As String = "Weighted Correct Per Slide By Slide Group"

    ''' <summary>
    ''' Report sub-title.  This will show up on the physical report near the top, beneath the ReportTitle.
    ''' </summary>
    Public Property ReportSubtitle() As String
        Get
            Return _ReportSubtitle
        End Get
        Set(value As String)
            _ReportSubtitle = value
            OnPropertyChanged("ReportSubtitle")
        End Set
    End Property
    Dim _ReportSubtitle As String = String.Empty

    ''' <summary>
    ''' Used by the printing function.  Not yet implemented.  Will show meaningful information
    ''' describing the chart data that this Report contains.
    ''' </summary>
    Public Property ReportDescriptor() As String
        Get
            Return _ReportDescriptor
        End Get
        Set(value As String)
            _ReportDescriptor = value
            OnPropertyChanged("ReportDescriptor")
        End Set
    End Property
    Private _ReportDescriptor As String = String.Empty

    ''' <summary>
    ''' Notes applicable to this report
    ''' </summary>
    Public Property ReportNote() As String
        Get
            Return _ReportNote
        End Get
        Set(value As String)
            _ReportNote = value
            OnPropertyChanged("ReportNote")
        End Set
    End Property
    Private _ReportNote As String = String.Empty

#Region "Report-Specific Properties"

    ''' <summary>
    ''' One Poll Response Summary per group for each Answer
    ''' </summary>
    Public Property PollResponseSummaryGroups() As System.ComponentModel.BindingList(Of PollResponseSummaryGroup)
        Get
            Return _PollResponseSummaryGroups
        End Get
        Set(value As System.ComponentModel.BindingList(Of PollResponseSummaryGroup))
            ' Assigning replaces the whole collection, and Nothing is accepted and stored.
            ' Changes inside the list raise ListChanged on the BindingList, not
            ' PropertyChanged here.
            _PollResponseSummaryGroups = value
            Me.OnPropertyChanged("PollResponseSummaryGroups")
        End Set
    End Property
    ''' <summary>
    ''' The collection exists from construction, so a new report holds zero groups, not Nothing.
    ''' </summary>
    Private _PollResponseSummaryGroups As New ComponentModel.BindingList(Of PollResponseSummaryGroup)

#End Region

#Region "Property Changed Event"

    ''' <summary>
    ''' Implementation of the INotifyPropertyChanged interface
    ''' </summary>
    <NonSerialized()> _
    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' This is the routine invoking the actual PropertyChanged event when a property has
    ''' the opportunity to signal it has been changed.  PropertyChanged is part of the
    ''' .Net framework.
    ''' </summary>
    ''' <param name="PropertyName">Name of Property to be processed by .Net framework</param>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        ' Handlers run synchronously before the setter returns. With no subscribers,
        ' RaiseEvent is a no-op.
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

#End Region

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Constructor that allows generation of an unique identifier
    ''' </summary>
    ''' <param name="GenerateKey">Indicates if report key should be generated upon instantiation</param>
    Public Sub New(ByVal GenerateKey As Boolean)

        ' When False, the key stays empty and must be assigned before the header is useful as
        ' a key.
        If GenerateKey Then
            Try
                'Initialize Report Data Key (primary key)
                Me.ReportKey = Common.GenerateNewKey()
            Catch ex As System.Exception
                ' If GenerateNewKey fails, ReportKey is still empty, so the message label is
                ' "New()".
                HandleException("New(" + Me.ReportKey + ")", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Create a ReportHeader object to associate with this 
    ''' WeightedCorrectPerSlideBySlideGroupReport
    ''' object.
    ''' </summary>
    Public Function ToReportHeader() As ReportHeader
        ' The header is built before the Try, so it is still returned with whatever was copied
        ' before a failure, as long as HandleException returns.
        Dim tmpReportHeader As New ReportHeader

        Try
            tmpReportHeader.ReportKey = Me.ReportKey
            tmpReportHeader.ReportViewModelID = Me.ReportViewModelID
            ' The file type is fixed at BinaryXML for this report.
            tmpReportHeader.ReportFileType = ReportHeader.ReportFileTypeEnumeration.BinaryXML
            tmpReportHeader.ReportTitle = Me.ReportTitle
            ' Subtitle, descriptor and note are read from their backing fields. The getters
            ' return the same values.
            tmpReportHeader.ReportSubtitle = Me._ReportSubtitle
            tmpReportHeader.ReportDescriptor = Me._ReportDescriptor
            tmpReportHeader.ReportNote = Me._ReportNote
        Catch ex As System.Exception
            HandleException("ToReportHeader()", ex)
        End Try

        Return tmpReportHeader

    End Function

End Class
