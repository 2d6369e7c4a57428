Option Strict On
Imports System.Reflection

Public Class ReportFactory

    ''' <summary>
    ''' Maps each export type to the name of a report class in the TorvaNex namespace. Any value not
    ''' listed here returns an empty string.
    ''' </summary>
    Private Shared Function _GetReportFormatString(ByVal ExportType As IExportManager.ExportTypeEnumeration) As String
        Dim sReportOBject As String = String.Empty

        If ExportType.Equals(IExportManager.ExportTypeEnumeration.ResultsByQuestion) Then
            sReportOBject = "QuestionReport"
        Else
            If ExportType.Equals(IExportManager.ExportTypeEnumeration.AllData) Then
                sReportOBject = "AllDataResultsReport"
            Else
                If ExportType.Equals(IExportManager.ExportTypeEnumeration.CompareResponses) Then
                    sReportOBject = "CompareResponsesReport"
                Else
                    If ExportType.Equals(IExportManager.ExportTypeEnumeration.DataFiltering) Then
                        sReportOBject = "DataFilteringReport"
                    Else
                        If ExportType.Equals(IExportManager.ExportTypeEnumeration.GradedResults) Then
                            sReportOBject = "GradedReport"
                        Else
                            If ExportType.Equals(IExportManager.ExportTypeEnumeration.Texting) Then
                                sReportOBject = "TextingReport"
                            Else
                                If ExportType.Equals(IExportManager.ExportTypeEnumeration.Timeline) Then
                                    sReportOBject = "TimelineReport"
                                Else
                                    If ExportType.Equals(IExportManager.ExportTypeEnumeration.Voting) Then
                                        sReportOBject = "VotingReport"
                                    Else
                                        If ExportType.Equals(IExportManager.ExportTypeEnumeration.Custom) Then
                                            sReportOBject = "CustomReport"
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return sReportOBject
    End Function


    ''' <summary>
    ''' Creates the report by reflection, so every mapped class must be in this assembly, be in the
    ''' TorvaNex namespace, have a public parameterless constructor and inherit ReportClass.
    ''' </summary>
    Public Shared Function GetReportObject(ByVal ExportType As IExportManager.ExportTypeEnumeration) As ReportClass
        Dim sReportOBject As String = _GetReportFormatString(ExportType)
        Dim currentAssembly As [Assembly] = [Assembly].GetExecutingAssembly()
        Dim reportObject As Object
        ' Renaming a report class breaks this only at run time. An unmapped type asks for
        ' "TorvaNex.", GetType returns Nothing, and CreateInstance then throws
        ' ArgumentNullException.
        reportObject = Activator.CreateInstance(currentAssembly.GetType("TorvaNex." & sReportOBject))
        Return CType(reportObject, ReportClass)
    End Function

End Class
