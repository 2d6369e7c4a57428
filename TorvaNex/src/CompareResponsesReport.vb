Imports System.Data.OleDb
Imports Microsoft.Office.Interop.Excel
Partial Public Class CompareResponsesReport
    Inherits ReportClass

    Dim ExcelSheet1 As Microsoft.Office.Interop.Excel.Worksheet
    ''' <summary>
    ''' Created with the instance, so the list starts empty rather than Nothing.
    ''' </summary>
    Private _questionList As New List(Of Question)

    Sub New()
        ' Fixes the report title each time an instance is constructed.
        ReportTitle = "Compare Responses"
    End Sub

End Class
