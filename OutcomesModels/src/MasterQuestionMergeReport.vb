''' <summary>
''' The responses to each question of a master session, merged over the polling sessions that
''' were run from it.
''' </summary>
<Serializable()> _
Public Class MasterQuestionMergeReport

    Inherits ReportBase

    Private _MergedResponseSummaries As New System.ComponentModel.BindingList(Of MergedResponseSummary)
    Property MergedResponseSummaries() As System.ComponentModel.BindingList(Of MergedResponseSummary)
        Get
            Return _MergedResponseSummaries
        End Get
        Set(ByVal Value As System.ComponentModel.BindingList(Of MergedResponseSummary))
            _MergedResponseSummaries = Value
            OnPropertyChanged("MergedResponseSummaries")
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal GenerateKey As Boolean)
        MyBase.New(GenerateKey)
    End Sub

    Friend Overrides Sub ReportDescendentProvidedConstructor()
        Me.ReportViewModelID = ReportHeader.ReportViewModelIDEnumeration.MasterQuestionMerge
    End Sub

End Class
