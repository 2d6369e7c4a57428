''' <summary>
''' Describes a generated report: a key, a view-model selector, title texts, a note, an output file
''' type and a location string, with each setter storing its value and then raising PropertyChanged
''' by name. Two nested enumerations fix the allowed file types and view-model kinds. Both of those
''' properties default to their first member, Unknown and Undefined, so an unset header is
''' recognizable. Enum values are saved by their underlying numbers, so the order of members matters
''' for saved headers. The title defaults to "(untitled)" and the other texts to empty strings,
''' except ReportKey, which starts as Nothing. The event is NonSerialized, so handlers are left out
''' of binary serialization and a deserialized header starts with no subscribers.
''' </summary>
<Serializable()> Public Class ReportHeader
    Implements ComponentModel.INotifyPropertyChanged

#Region " INotifyPropertyChanged "

    <NonSerialized()>
    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

#End Region

#Region " Restore From Backup "

    Public Enum ReportFileTypeEnumeration
        Unknown
        BinaryXML
        PDF
        DOCX
        XLSX
        CSV
    End Enum

    Public Enum ReportViewModelIDEnumeration
        Undefined
        ResponsesPerAnswer
        WeightedCorrectPerSlideBySlideGroup
        SessionComparison
        QuestionComparison
        MasterQuestionComparison
        MasterQuestionMerge
        ParticipantResponseSummary
    End Enum

    Private _ReportKey As String
    Public Property ReportKey() As String
        Get
            Return _ReportKey
        End Get
        Set(ByVal value As String)
            _ReportKey = value
            Me.OnPropertyChanged("ReportKey")
        End Set
    End Property

    Private _ReportViewModelID As ReportViewModelIDEnumeration = ReportViewModelIDEnumeration.Undefined
    Public Property ReportViewModelID() As ReportViewModelIDEnumeration
        Get
            Return _ReportViewModelID
        End Get
        Set(ByVal value As ReportViewModelIDEnumeration)
            _ReportViewModelID = value
            OnPropertyChanged("ReportViewModelID")
        End Set
    End Property

    Private _ReportTitle As String = "(untitled)"
    Public Property ReportTitle() As String
        Get
            Return _ReportTitle
        End Get
        Set(ByVal value As String)
            _ReportTitle = value
            OnPropertyChanged("ReportTitle")
        End Set
    End Property

    Private _ReportSubtitle As String = String.Empty
    Public Property ReportSubtitle() As String
        Get
            Return _ReportSubtitle
        End Get
        Set(ByVal value As String)
            _ReportSubtitle = value
            OnPropertyChanged("ReportSubtitle")
        End Set
    End Property

    Private _ReportDescriptor As String = String.Empty
    Public Property ReportDescriptor() As String
        Get
            Return _ReportDescriptor
        End Get
        Set(ByVal value As String)
            _ReportDescriptor = value
            OnPropertyChanged("ReportDescriptor")
        End Set
    End Property

    Private _ReportNote As String = String.Empty
    Public Property ReportNote() As String
        Get
            Return _ReportNote
        End Get
        Set(ByVal value As String)
            _ReportNote = value
            OnPropertyChanged("ReportNote")
        End Set
    End Property

    Private _ReportFileType As ReportFileTypeEnumeration = ReportFileTypeEnumeration.Unknown
    Public Property ReportFileType() As ReportFileTypeEnumeration
        Get
            Return _ReportFileType
        End Get
        Set(ByVal value As ReportFileTypeEnumeration)
            _ReportFileType = value
            OnPropertyChanged("ReportFileType")
        End Set
    End Property

    Private _ReportURL As String = String.Empty
    Public Property ReportURL() As String
        Get
            Return _ReportURL
        End Get
        Set(ByVal value As String)
            _ReportURL = value
            OnPropertyChanged("ReportURL")
        End Set
    End Property

#End Region

End Class
