''' <summary>
''' Abstract base for serializable reports. It holds a key, a view model ID, a title, a subtitle, a
''' descriptor, a note and a definition summary, and each setter raises PropertyChanged. Both
''' constructors call the descendant hook ReportDescendentProvidedConstructor; the keyed overload
''' can generate ReportKey first, so the hook sees it. ToReportHeader projects these fields into a
''' ReportHeader.
''' </summary>
<Serializable()> _
Public MustInherit Class ReportBase
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Keeps attached handlers out of the serialized graph by marking the backing delegate field,
    ''' so a deserialized report starts with no subscribers.
    ''' </summary>
    <NonSerialized()> _
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _ReportKey As String = String.Empty
    Property ReportKey() As String
        Get
            Return _ReportKey
        End Get
        Set(ByVal Value As String)
            _ReportKey = Value
            OnPropertyChanged("ReportKey")
        End Set
    End Property

    ''' <summary>
    ''' Stays Undefined unless a descendant assigns it.
    ''' </summary>
    Private _ReportViewModelID As ReportHeader.ReportViewModelIDEnumeration = ReportHeader.ReportViewModelIDEnumeration.Undefined
    Property ReportViewModelID() As ReportHeader.ReportViewModelIDEnumeration
        Get
            Return _ReportViewModelID
        End Get
        Set(ByVal Value As ReportHeader.ReportViewModelIDEnumeration)
            _ReportViewModelID = Value
            OnPropertyChanged("ReportViewModelID")
        End Set
    End Property

    Private _ReportTitle As String = String.Empty
    Property ReportTitle() As String
        Get
            Return _ReportTitle
        End Get
        Set(ByVal Value As String)
            _ReportTitle = Value
            OnPropertyChanged("ReportTitle")
        End Set
    End Property

    Private _ReportSubtitle As String = String.Empty
    Property ReportSubtitle() As String
        Get
            Return _ReportSubtitle
        End Get
        Set(ByVal Value As String)
            _ReportSubtitle = Value
            OnPropertyChanged("ReportSubtitle")
        End Set
    End Property

    Private _ReportDescriptor As String = String.Empty
    Property ReportDescriptor() As String
        Get
            Return _ReportDescriptor
        End Get
        Set(ByVal Value As String)
            _ReportDescriptor = Value
            OnPropertyChanged("ReportDescriptor")
        End Set
    End Property

    Private _ReportNote As String = String.Empty
    Property ReportNote() As String
        Get
            Return _ReportNote
        End Get
        Set(ByVal Value As String)
            _ReportNote = Value
            OnPropertyChanged("ReportNote")
        End Set
    End Property

    ''' <summary>
    ''' Not copied by ToReportHeader, so a header never carries this value.
    ''' </summary>
    Private _ReportDefinitionSummary As String = String.Empty
    Property ReportDefinitionSummary() As String
        Get
            Return _ReportDefinitionSummary
        End Get
        Set(ByVal Value As String)
            _ReportDefinitionSummary = Value
            OnPropertyChanged("ReportDefinitionSummary")
        End Set
    End Property

    ''' <summary>
    ''' Unlike the keyed overload, this constructor does not catch exceptions thrown by the hook.
    ''' </summary>
    Sub New()
        ' The hook runs before the derived class's field initializers and constructor body,
        ' because VB runs those only after MyBase.New returns.
        ReportDescendentProvidedConstructor()
    End Sub

    Sub New(ByVal GenerateKey As Boolean)

        Try
            ' The key is set before the hook so descendants can read it. When GenerateKey is
            ' False, ReportKey stays String.Empty.
            If GenerateKey Then Me.ReportKey = Common.GenerateNewKey()
            ReportDescendentProvidedConstructor()

        Catch ex As Exception
            ' If key generation throws, the hook is skipped and the object keeps an empty key.
            Common.HandleException("New(" & Me.ReportKey & ")", ex)
        End Try

    End Sub

    Friend MustOverride Sub ReportDescendentProvidedConstructor()
    ''' <summary>
    ''' Fixes ReportFileType to BinaryXML. On failure, the partly filled header is returned after
    ''' Common.HandleException.
    ''' </summary>
    Public Function ToReportHeader() As ReportHeader

        Dim RH As New ReportHeader
        Try
            RH.ReportKey = Me.ReportKey
            RH.ReportViewModelID = Me.ReportViewModelID
            RH.ReportFileType = ReportHeader.ReportFileTypeEnumeration.BinaryXML
            RH.ReportTitle = Me.ReportTitle
            RH.ReportSubtitle = Me.ReportSubtitle
            RH.ReportDescriptor = Me._ReportDescriptor
            RH.ReportNote = Me._ReportNote
        Catch ex As Exception
            Common.HandleException("ToReportHeader()", ex)
        End Try
        Return RH
    End Function


End Class
