''' <summary>
''' Abstract report base that adds a bindable list of Comparison items to ReportBase and passes
''' ReportBase's construction hook one level further down. ReportBase's constructors call
''' ReportDescendentProvidedConstructor, and this class forwards that call to
''' ComparisonReportDescendentProvidedConstructor so each concrete comparison report supplies its
''' own setup.
''' </summary>
<Serializable()> _
Public MustInherit Class ComparisonReportBase

    Inherits ReportBase

    Private _Comparisons As New System.ComponentModel.BindingList(Of Comparison)
    ''' <summary>
    ''' Assigning a new list raises PropertyChanged; adding or removing items only raises the
    ''' BindingList's own ListChanged.
    ''' </summary>
    Property Comparisons() As System.ComponentModel.BindingList(Of Comparison)
        Get
            Return _Comparisons
        End Get
        Set(ByVal Value As System.ComponentModel.BindingList(Of Comparison))
            _Comparisons = Value
            OnPropertyChanged("Comparisons")
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal GenerateKey As Boolean)
        MyBase.New(GenerateKey)
    End Sub

    ''' <summary>
    ''' Runs inside ReportBase's constructor, before this class's field initializers, so
    ''' _Comparisons is still Nothing while the descendant hook runs; hook exceptions go to
    ''' Common.HandleException.
    ''' </summary>
    Friend Overrides Sub ReportDescendentProvidedConstructor()
        Try
            ComparisonReportDescendentProvidedConstructor()
        Catch ex As Exception
            Common.HandleException("SessionComparisonReport.SpecificConstructor()", ex)
        End Try
    End Sub
    Friend MustOverride Sub ComparisonReportDescendentProvidedConstructor()

End Class
