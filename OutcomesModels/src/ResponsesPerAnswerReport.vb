''' <summary>
''' Archival of a chart
''' </summary>
<Serializable()> Public Class ResponsesPerAnswerReport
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
    ''' The key stays empty unless the GenerateKey constructor succeeds or a caller assigns a
    ''' key. The parameterless constructor leaves it empty.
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
    ''' The default is what makes the ID right even when the object comes from the parameterless
    ''' constructor. ToReportHeader copies this value into the header.
    ''' </summary>
    Dim _ReportViewModelID As ReportHeader.ReportViewModelIDEnumeration = ReportHeader.ReportViewModelIDEnumeration.ResponsesPerAnswer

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
    ''' The default title is copied into the header unless a caller replaces it.
    ''' </summary>
    Dim _ReportTitle As String = "Responses Per Answer"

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
    ''' One Poll Response Summary per Answer
    ''' </summary>
    Public Property PollResponseSummaries() As System.ComponentModel.BindingList(Of PollResponseSummary)
        Get
            Return _PollResponseSummaries
        End Get
        Set(value As System.ComponentModel.BindingList(Of PollResponseSummary))
            ' The setter replaces the whole list and accepts Nothing, in which case later
            ' readers get Nothing. Adding or removing items is reported through the
            ' BindingList's own ListChanged event, not through PropertyChanged.
            _PollResponseSummaries = value
            OnPropertyChanged("PollResponseSummaries")
        End Set
    End Property
    ''' <summary>
    ''' The list is created with the object, so a new report starts with zero summaries instead
    ''' of Nothing.
    ''' </summary>
    Private _PollResponseSummaries As New ComponentModel.BindingList(Of PollResponseSummary)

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
        ' The event is raised synchronously on the caller's thread. When nothing is
        ' subscribed, RaiseEvent does nothing.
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

        ' When False, ReportKey stays empty.
        If GenerateKey Then
            Try
                'Initialize Report Data Key (primary key)
                Me.ReportKey = Common.GenerateNewKey()
            Catch ex As System.Exception
                ' If GenerateNewKey throws, ReportKey has not been assigned yet, so the label
                ' reads "New()".
                HandleException("New(" + Me.ReportKey + ")", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Create a ReportHeader object to associate with this 
    ''' ResponsesPerAnswerReport
    ''' object.
    ''' </summary>
    Public Function ToReportHeader() As ReportHeader
        ' The header is created outside the Try, so a header is returned whenever
        ' HandleException returns. Fields after a failing copy step then keep ReportHeader's
        ' defaults.
        Dim tmpReportHeader As New ReportHeader

        Try
            tmpReportHeader.ReportKey = Me.ReportKey
            tmpReportHeader.ReportViewModelID = Me.ReportViewModelID
            ' This report is always recorded as BinaryXML, whatever a caller set elsewhere.
            tmpReportHeader.ReportFileType = ReportHeader.ReportFileTypeEnumeration.BinaryXML
            tmpReportHeader.ReportTitle = Me.ReportTitle
            tmpReportHeader.ReportSubtitle = Me.ReportSubtitle
            ' The backing fields are read directly. The getters only return these fields, so
            ' the values are the same.
            tmpReportHeader.ReportDescriptor = Me._ReportDescriptor
            tmpReportHeader.ReportNote = Me._ReportNote
        Catch ex As System.Exception
            HandleException("ToReportHeader()", ex)
        End Try

        Return tmpReportHeader

    End Function

End Class
