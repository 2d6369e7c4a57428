''' <summary>
''' Archival of a chart
''' </summary>
''' <remarks>Yes, I know this duplicates some code.  However, I am keeping these very very separate. Don't make fun of me.</remarks>
<Serializable()> Public Class SessionComparisonReport
    Inherits ComparisonReportBase

    ''' <summary>
    ''' Constructor taking no arguments
    ''' </summary>
    Public Sub New()
        ' The base constructor does the shared setup. The value this class depends on is
        ' assigned afterwards, in ComparisonReportDescendentProvidedConstructor.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Constructor taking Boolean argument
    ''' </summary>
    ''' <param name="GenerateKey">When True, will generate new ReportKey</param>
    Public Sub New(ByVal GenerateKey As Boolean)
        ' The flag goes straight to the base class, and the base class decides whether a
        ' ReportKey is generated.
        MyBase.New(GenerateKey)
    End Sub

    ''' <summary>
    ''' Set property specific to this report
    ''' </summary>
    Friend Overrides Sub ComparisonReportDescendentProvidedConstructor()
        ' This override is the only place that marks the report as a session comparison.
        ' Without it, the report keeps the base class's ReportViewModelID.
        Try
            'Make sure this property is set to correct value.  Default ctor will set incorrectly.
            Me.ReportViewModelID = ReportHeader.ReportViewModelIDEnumeration.SessionComparison
        Catch ex As System.Exception
            ' The label is a fixed string, so renaming this method does not change what the
            ' errors are reported under.
            HandleException("SessionComparisonReport.SpecificConstructor()", ex)
        End Try
    End Sub
End Class
