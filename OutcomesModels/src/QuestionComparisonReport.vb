''' <summary>
''' Archival of a chart
''' </summary>
''' <remarks>Yes, I know this duplicates some code.  However, I am keeping these very very separate. Don't make fun of me.</remarks>
<Serializable()> Public Class QuestionComparisonReport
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
        ' The base class decides from this flag whether a ReportKey is generated.
        MyBase.New(GenerateKey)
    End Sub

    ''' <summary>
    ''' Set property specific to this report
    ''' </summary>
    Friend Overrides Sub ComparisonReportDescendentProvidedConstructor()

        ' This override is the only place that marks the report as a question comparison.
        Try

            'Make sure this property is set to correct value.  Default ctor will set incorrectly.
            Me.ReportViewModelID = ReportHeader.ReportViewModelIDEnumeration.QuestionComparison

        Catch ex As System.Exception
            ' Errors are reported under this fixed label, not the class name, so log searches
            ' must use this string.
            HandleException("GenericComparisonReport.SpecificConstructor()", ex)
        End Try

    End Sub

End Class
