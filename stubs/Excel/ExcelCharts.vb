' A stand-in for the chart members of Microsoft.Office.Interop.Excel and the enums the program uses
' (Excel, a host program that is not here). This is not the real thing: a chart keeps what is set on
' it and draws nothing.
Namespace Microsoft.Office.Interop.Excel

    Public Class ChartObjects
        Inherits List(Of ChartObject)

        ''' <summary>
        ''' The position and size are ignored here; Excel places the chart at Left and Top with that
        ''' Width and Height.
        ''' </summary>
        Public Overloads Function Add(ByVal Left As Double, ByVal Top As Double, ByVal Width As Double, ByVal Height As Double) As ChartObject
            Dim newChartObject As New ChartObject
            MyBase.Add(newChartObject)
            Return newChartObject
        End Function
    End Class

    Public Class ChartObject
        Public ReadOnly Property Chart As New Chart
        Public Property RoundedCorners As Boolean
    End Class

    Public Class Chart
        ''' <summary>
        ''' Every chart starts with one series that SetSourceData never changes, while Excel builds
        ''' its series from the source range.
        ''' </summary>
        Private ReadOnly _Series As New List(Of Series) From {New Series}

        Public Property ChartType As XlChartType
        Public Property HasTitle As Boolean
        Public Property HasLegend As Boolean
        Public ReadOnly Property ChartTitle As New ChartTitle
        Public ReadOnly Property Legend As New Legend
        Public Property SourceData As Range

        Public Sub SetSourceData(ByVal Source As Range, Optional ByVal PlotBy As Object = Nothing)
            SourceData = Source
        End Sub

        Public Function SeriesCollection(Optional ByVal Index As Object = Nothing) As Object
            If Index Is Nothing Then Return _Series
            Return _Series(CInt(Index) - 1)
        End Function

        Public Sub ApplyDataLabels(Optional ByVal Type As Object = Nothing)
            _Series.ForEach(Sub(s) s.ApplyDataLabels(Type))
        End Sub
    End Class

    Public Class ChartTitle
        Public Property Text As String

        Public Function Delete() As Object
            Text = Nothing
            Return True
        End Function
    End Class

    Public Class Legend
        Public Property Position As XlLegendPosition
    End Class

    Public Class Series
        Public ReadOnly Property DataLabels As New DataLabels

        Public Sub ApplyDataLabels(Optional ByVal Type As Object = Nothing)
            DataLabels.Type = Type
        End Sub
    End Class

    Public Class DataLabels
        Public Property Type As Object
        Public Property Position As Object
    End Class

    Public Enum XlHAlign
        xlHAlignCenter = -4108
        xlHAlignLeft = -4131
        xlHAlignRight = -4152
    End Enum

    Public Enum XlVAlign
        xlVAlignCenter = -4108
        xlVAlignTop = -4160
    End Enum

    Public Enum XlBordersIndex
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
    End Enum

    Public Enum XlBorderWeight
        xlThin = 2
        xlMedium = -4138
    End Enum

    Public Enum XlLineStyle
        xlContinuous = 1
    End Enum

    Public Enum XlRgbColor
        rgbRed = 255
    End Enum

    Public Enum XlChartType
        xlPie = 5
        xlBarClustered = 57
    End Enum

    Public Enum XlRowCol
        xlRows = 1
        xlColumns = 2
    End Enum

    Public Enum XlLegendPosition
        xlLegendPositionLeft = -4131
        xlLegendPositionRight = -4152
    End Enum

    Public Enum XlDataLabelsType
        xlDataLabelsShowPercent = 3
    End Enum

    Public Enum XlWindowState
        xlMaximized = -4137
        xlNormal = -4143
    End Enum

    Public Enum XlSheetVisibility
        xlSheetVisible = -1
        xlSheetHidden = 0
    End Enum

    Public Enum XlFileFormat
        xlCSVWindows = 23
        xlHtml = 44
        xlOpenXMLWorkbook = 51
        xlWorkbookNormal = -4143
    End Enum

    Public Enum XlPageOrientation
        xlPortrait = 1
        xlLandscape = 2
    End Enum

End Namespace

Namespace Microsoft.Office.Interop.Graph
    ''' <summary>
    ''' A stand-in for the one enum the program takes from the Graph interop assembly.
    ''' </summary>
    Public Enum XlDataLabelPosition
        xlLabelPositionOutsideEnd = 2
    End Enum
End Namespace
