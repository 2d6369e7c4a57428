Option Strict On
Imports System.Reflection

Public Class ReportFactory

    ''' <summary>
    ''' Maps each export type to the name of a report class in the TorvaNex namespace. Any value not
    ''' listed here returns an empty string.
    ''' </summary>
    Private Shared Function _GetReportFormatString(ByVal ExportType As IExportManager.ExportTypeEnumeration) As String
        Dim reportClassName As String = String.Empty

        If ExportType.Equals(IExportManager.ExportTypeEnumeration.ResultsByQuestion) Then
            reportClassName = "QuestionReport"
        Else
            If ExportType.Equals(IExportManager.ExportTypeEnumeration.AllData) Then
                reportClassName = "AllDataResultsReport"
            Else
                If ExportType.Equals(IExportManager.ExportTypeEnumeration.CompareResponses) Then
                    reportClassName = "CompareResponsesReport"
                Else
                    If ExportType.Equals(IExportManager.ExportTypeEnumeration.DataFiltering) Then
                        reportClassName = "DataFilteringReport"
                    Else
                        If ExportType.Equals(IExportManager.ExportTypeEnumeration.GradedResults) Then
                            reportClassName = "GradedReport"
                        Else
                            If ExportType.Equals(IExportManager.ExportTypeEnumeration.Texting) Then
                                reportClassName = "TextingReport"
                            Else
                                If ExportType.Equals(IExportManager.ExportTypeEnumeration.Timeline) Then
                                    reportClassName = "TimelineReport"
                                Else
                                    If ExportType.Equals(IExportManager.ExportTypeEnumeration.Voting) Then
                                        reportClassName = "VotingReport"
                                    Else
                                        If ExportType.Equals(IExportManager.ExportTypeEnumeration.Custom) Then
                                            reportClassName = "CustomReport"
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return reportClassName
    End Function


    ''' <summary>
    ''' Creates the report by reflection, so every mapped class must be in this assembly, be in the
    ''' TorvaNex namespace, have a public parameterless constructor and inherit ReportClass.
    ''' </summary>
    Public Shared Function GetReportObject(ByVal ExportType As IExportManager.ExportTypeEnumeration) As ReportClass
        Dim reportClassName As String = _GetReportFormatString(ExportType)
        Dim currentAssembly As [Assembly] = [Assembly].GetExecutingAssembly()
        Dim reportObject As Object
        ' Renaming a report class breaks this only at run time. An unmapped type asks for
        ' "TorvaNex.", GetType returns Nothing, and CreateInstance then throws
        ' ArgumentNullException.
        reportObject = Activator.CreateInstance(currentAssembly.GetType("TorvaNex." & reportClassName))
        Return CType(reportObject, ReportClass)
    End Function

End Class
