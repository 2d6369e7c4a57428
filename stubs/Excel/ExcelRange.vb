' A stand-in for Microsoft.Office.Interop.Excel.Range (Excel, a host program that is not here). This
' is not the real thing: a rectangle of cells on one sheet whose values are kept in memory; the
' formatting members only hold what is set.
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Excel

    Public Class Range
        Friend Const MaxRows As Integer = 1048576
        Friend Const MaxColumns As Integer = 16384
        Private Const ClipboardDataName As String = "StandIn.Clipboard"

        Private ReadOnly _Sheet As Worksheet
        Friend ReadOnly FirstRow, FirstColumn, LastRow, LastColumn As Integer

        Friend Sub New(ByVal sheet As Worksheet, ByVal row1 As Integer, ByVal column1 As Integer, ByVal row2 As Integer, ByVal column2 As Integer)
            _Sheet = sheet
            FirstRow = row1
            FirstColumn = column1
            LastRow = row2
            LastColumn = column2
        End Sub

        ''' <summary>
        ''' A1, $A$1, A1:D4, or whole columns such as A:I.
        ''' </summary>
        Friend Shared Function FromAddress(ByVal sheet As Worksheet, ByVal address As String) As Range
            ' Only cell, range and whole-column or whole-row addresses parse; Excel also accepts
            ' defined names and comma-separated unions, which throw here.
            Dim corners = address.Replace("$", "").Split(":"c).Select(Function(part) Regex.Match(part.Trim().ToUpperInvariant(), "^([A-Z]*)(\d*)$")).ToList()
            If corners.Any(Function(m) Not m.Success) Then Throw New ArgumentException("Not a cell address: " & address)
            Dim lastCorner = corners.Last()
            Dim columnOf = Function(m As Match, whole As Integer) If(m.Groups(1).Value = "", whole, ColumnNumber(m.Groups(1).Value))
            Dim rowOf = Function(m As Match, whole As Integer) If(m.Groups(2).Value = "", whole, CInt(m.Groups(2).Value))
            Return New Range(sheet, rowOf(corners(0), 1), columnOf(corners(0), 1), rowOf(lastCorner, MaxRows), columnOf(lastCorner, MaxColumns))
        End Function

        Private Shared Function ColumnNumber(ByVal letters As String) As Integer
            Dim number As Integer = 0
            For Each letter As Char In letters
                number = number * 26 + (AscW(letter) - AscW("A"c) + 1)
            Next
            Return number
        End Function

        Public ReadOnly Property Worksheet As Worksheet
            Get
                Return _Sheet
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return _Sheet.Application
            End Get
        End Property

        ''' <summary>
        ''' Cells(row, column) relative to this range; setting it sets that cell's value.
        ''' </summary>
        Default Public Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Object
            Get
                ' Both indexes must be numbers here; Excel also takes a column letter such as B
                ' for ColumnIndex, which CInt rejects.
                Dim row As Integer = FirstRow + CInt(RowIndex) - 1
                Dim column As Integer = FirstColumn + If(ColumnIndex Is Nothing, 1, CInt(ColumnIndex)) - 1
                Return New Range(_Sheet, row, column, row, column)
            End Get
            Set(ByVal value As Object)
                CType(Item(RowIndex, ColumnIndex), Range).Value = value
            End Set
        End Property

        ''' <summary>
        ''' One cell gives its value; several give a 2-D array (1-based like Excel's). Setting a
        ''' 2-D array fills the range from it, any other value fills every cell.
        ''' </summary>
        Public Property Value As Object
            Get
                If FirstRow = LastRow AndAlso FirstColumn = LastColumn Then
                    Dim cellValue As Object = Nothing
                    _Sheet.CellValues.TryGetValue((FirstRow, FirstColumn), cellValue)
                    Return cellValue
                End If
                Dim values = CType(Array.CreateInstance(GetType(Object), {LastRow - FirstRow + 1, LastColumn - FirstColumn + 1}, {1, 1}), Object(,))
                For Each cell In _Sheet.CellValues.Where(Function(c) Contains(c.Key.Row, c.Key.Column))
                    values(cell.Key.Row - FirstRow + 1, cell.Key.Column - FirstColumn + 1) = cell.Value
                Next
                Return values
            End Get
            Set(ByVal value As Object)
                Dim values = TryCast(value, Array)
                If values IsNot Nothing AndAlso values.Rank = 2 Then
                    Dim rowBase = values.GetLowerBound(0), columnBase = values.GetLowerBound(1)
                    ' An array smaller than the range leaves the extra cells as they were, where
                    ' Excel fills them with #N/A.
                    For row As Integer = 0 To Math.Min(LastRow - FirstRow, values.GetUpperBound(0) - rowBase)
                        For column As Integer = 0 To Math.Min(LastColumn - FirstColumn, values.GetUpperBound(1) - columnBase)
                            SetCell(FirstRow + row, FirstColumn + column, values.GetValue(rowBase + row, columnBase + column))
                        Next
                    Next
                Else
                    For row As Integer = FirstRow To LastRow
                        For column As Integer = FirstColumn To LastColumn
                            SetCell(row, column, value)
                        Next
                    Next
                End If
            End Set
        End Property

        Public Property Value2 As Object
            Get
                ' This returns the same as Value, while Excel's Value2 gives dates and currency as
                ' plain Doubles.
                Return Value
            End Get
            Set(ByVal value As Object)
                Me.Value = value
            End Set
        End Property

        Public ReadOnly Property Text As Object
            Get
                ' This ignores NumberFormat and, for several cells, gives the array's type name,
                ' where Excel gives formatted display text.
                Return If(Value, "").ToString()
            End Get
        End Property

        Private Sub SetCell(ByVal row As Integer, ByVal column As Integer, ByVal cellValue As Object)
            If cellValue Is Nothing OrElse (TypeOf cellValue Is String AndAlso CStr(cellValue) = "") Then
                _Sheet.CellValues.Remove((row, column))
            Else
                _Sheet.CellValues((row, column)) = cellValue
            End If
        End Sub

        Private Function Contains(ByVal row As Integer, ByVal column As Integer) As Boolean
            Return row >= FirstRow AndAlso row <= LastRow AndAlso column >= FirstColumn AndAlso column <= LastColumn
        End Function

        Public ReadOnly Property Row As Integer
            Get
                Return FirstRow
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return FirstColumn
            End Get
        End Property

        Public Overridable ReadOnly Property Count As Integer
            Get
                Return (LastRow - FirstRow + 1) * (LastColumn - FirstColumn + 1)
            End Get
        End Property

        Public ReadOnly Property Rows(Optional ByVal Index As Object = Nothing) As Range
            Get
                If Index Is Nothing Then Return New RowsOrColumns(_Sheet, FirstRow, FirstColumn, LastRow, LastColumn, True)
                Dim row As Integer = FirstRow + CInt(Index) - 1
                Return New Range(_Sheet, row, FirstColumn, row, LastColumn)
            End Get
        End Property

        Public ReadOnly Property Columns(Optional ByVal Index As Object = Nothing) As Range
            Get
                If Index Is Nothing Then Return New RowsOrColumns(_Sheet, FirstRow, FirstColumn, LastRow, LastColumn, False)
                ' A letter index is read against the whole sheet, not this range, unlike Excel,
                ' which counts it from the range's first column.
                If TypeOf Index Is String Then Return FromAddress(_Sheet, CStr(Index))
                Dim column As Integer = FirstColumn + CInt(Index) - 1
                Return New Range(_Sheet, FirstRow, column, LastRow, column)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(_Sheet, 1, FirstColumn, MaxRows, LastColumn)
            End Get
        End Property

        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(_Sheet, FirstRow, 1, LastRow, MaxColumns)
            End Get
        End Property

        Public Function Resize(Optional ByVal RowSize As Object = Nothing, Optional ByVal ColumnSize As Object = Nothing) As Range
            Dim rowCount As Integer = If(RowSize Is Nothing, LastRow - FirstRow + 1, CInt(RowSize))
            Dim columnCount As Integer = If(ColumnSize Is Nothing, LastColumn - FirstColumn + 1, CInt(ColumnSize))
            Return New Range(_Sheet, FirstRow, FirstColumn, FirstRow + rowCount - 1, FirstColumn + columnCount - 1)
        End Function

        ' Geometry in points, with Excel's default cell size.
        Public ReadOnly Property Left As Double
            Get
                ' Fixed sizes of 48 by 15 points ignore any ColumnWidth set, where Excel measures
                ' the real column widths and row heights.
                Return (FirstColumn - 1) * 48.0
            End Get
        End Property

        Public ReadOnly Property Top As Double
            Get
                Return (FirstRow - 1) * 15.0
            End Get
        End Property

        Public ReadOnly Property Width As Double
            Get
                Return (LastColumn - FirstColumn + 1) * 48.0
            End Get
        End Property

        Public ReadOnly Property Height As Double
            Get
                Return (LastRow - FirstRow + 1) * 15.0
            End Get
        End Property

        ' Formatting is held, not rendered.
        Public ReadOnly Property Font As New Font
        ''' <summary>
        ''' Each Range object holds its own Font, Interior and Borders, so formatting is not seen
        ''' through another Range on the same cells, unlike Excel.
        ''' </summary>
        Public ReadOnly Property Interior As New Interior
        Public Property HorizontalAlignment As Object
        Public Property VerticalAlignment As Object
        Public Property NumberFormat As Object
        Public Property ColumnWidth As Object
        Public Property WrapText As Object
        Public Property MergeCells As Boolean

        Private ReadOnly _Borders As New Borders
        Public ReadOnly Property Borders(Optional ByVal Index As Object = Nothing) As Object
            Get
                If Index Is Nothing Then Return _Borders
                Return _Borders(CType(Index, XlBordersIndex))
            End Get
        End Property

        Public Function BorderAround(Optional ByVal LineStyle As Object = Nothing, Optional ByVal Weight As Object = Nothing,
                                     Optional ByVal ColorIndex As Object = Nothing, Optional ByVal Color As Object = Nothing) As Object
            ' This draws and stores nothing, unlike Excel, which puts a border around the range.
            Return True
        End Function

        Public Sub Merge(Optional ByVal Across As Object = Nothing)
            MergeCells = True
        End Sub

        Public Function AutoFit() As Object
            ' This leaves ColumnWidth as it was; Excel resizes the columns to fit their contents.
            Return True
        End Function

        Public Function [Select]() As Object
            Return True
        End Function

        ''' <summary>
        ''' Puts the cells' text on the stand-in clipboard (shared by the Office stand-ins in this
        ''' process), one tab-separated line a row.
        ''' </summary>
        Public Function Copy(Optional ByVal Destination As Object = Nothing) As Object
            ' Destination is ignored; Excel copies straight into it.
            Dim used As Range = _Sheet.UsedRange
            Dim lines As New List(Of String)
            For row As Integer = FirstRow To Math.Min(LastRow, used.LastRow)
                Dim cells As New List(Of String)
                For column As Integer = FirstColumn To Math.Min(LastColumn, used.LastColumn)
                    Dim cellValue As Object = Nothing
                    _Sheet.CellValues.TryGetValue((row, column), cellValue)
                    cells.Add(If(cellValue, "").ToString())
                Next
                lines.Add(String.Join(vbTab, cells))
            Next
            AppDomain.CurrentDomain.SetData(ClipboardDataName, String.Join(vbCrLf, lines))
            Return True
        End Function
    End Class

    ''' <summary>
    ''' The Rows or Columns of a range: Count counts rows or columns, not cells.
    ''' </summary>
    Friend Class RowsOrColumns
        Inherits Range

        Private ReadOnly _IsRows As Boolean

        Friend Sub New(ByVal sheet As Worksheet, ByVal row1 As Integer, ByVal column1 As Integer, ByVal row2 As Integer, ByVal column2 As Integer, ByVal isRows As Boolean)
            MyBase.New(sheet, row1, column1, row2, column2)
            _IsRows = isRows
        End Sub

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return If(_IsRows, LastRow - FirstRow + 1, LastColumn - FirstColumn + 1)
            End Get
        End Property
    End Class

    Public Class Font
        Public Property Bold As Object
        Public Property Color As Object
        Public Property Size As Object
        Public Property Italic As Object
    End Class

    Public Class Interior
        Public Property Color As Object
    End Class

    Public Class Border
        Public Property LineStyle As Object
        Public Property Weight As Object
        Public Property Color As Object
    End Class

    Public Class Borders
        Private ReadOnly _Edges As New Dictionary(Of XlBordersIndex, Border)

        Default Public ReadOnly Property Item(ByVal Index As XlBordersIndex) As Border
            Get
                If Not _Edges.ContainsKey(Index) Then _Edges(Index) = New Border
                Return _Edges(Index)
            End Get
        End Property

        Public Property LineStyle As Object
        Public Property Weight As Object
        Public Property Color As Object
    End Class

End Namespace
