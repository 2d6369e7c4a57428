' A stand-in for Microsoft.Office.Interop.Excel (Excel, a host program that is not here). This is
' not the real thing: a workbook is cells in memory. Only the members that the program calls are
' here; formatting and charts are kept as plain values and do not render. SaveAs writes CSV, HTML
' or .xlsx; Open reads .csv and .xlsx.
Namespace Microsoft.Office.Interop.Excel

    Public Delegate Sub AppEvents_WorkbookBeforeCloseEventHandler(ByVal Wb As Workbook, ByRef Cancel As Boolean)

    Public Class Application
        Public Event WorkbookBeforeClose As AppEvents_WorkbookBeforeCloseEventHandler

        Public Sub New()
            _Workbooks = New Workbooks(Me)
        End Sub

        Private ReadOnly _Workbooks As Workbooks
        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return _Workbooks
            End Get
        End Property

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                ' The most recently added or opened workbook counts as active here; Excel takes
                ' the workbook of the active window instead.
                Return If(_Workbooks.Count = 0, Nothing, _Workbooks(_Workbooks.Count))
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return ActiveWorkbook.Worksheets
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return ActiveWorkbook.Worksheets
            End Get
        End Property

        Public Property ActiveWindow As New Window
        Public Property Visible As Boolean
        Public Property WindowState As XlWindowState = XlWindowState.xlNormal
        Public Property DisplayAlerts As Boolean = True
        Public Property DefaultSaveFormat As XlFileFormat = XlFileFormat.xlOpenXMLWorkbook
        Public Property ScreenUpdating As Boolean = True

        Public Function InchesToPoints(ByVal Inches As Double) As Double
            Return Inches * 72
        End Function

        ''' <summary>
        ''' There is no dialog here: the suggested name, with .xlsx, in the temp folder.
        ''' </summary>
        Public Function GetSaveAsFilename(Optional ByVal InitialFilename As Object = Nothing, Optional ByVal FileFilter As Object = Nothing) As Object
            ' This always returns a path, never the False that Excel gives when its dialog is
            ' cancelled.
            Return Path.Combine(Path.GetTempPath(), Path.ChangeExtension(CStr(If(InitialFilename, "Book1")), ".xlsx"))
        End Function

        ''' <summary>
        ''' Closes every workbook, raising WorkbookBeforeClose for each.
        ''' </summary>
        Public Sub Quit()
            For Each openWorkbook As Workbook In _Workbooks.ToList()
                Dim cancel As Boolean = False
                RaiseEvent WorkbookBeforeClose(openWorkbook, cancel)
                If Not cancel Then _Workbooks.Remove(openWorkbook)
            Next
        End Sub
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Window
        Public Property View As Object = 1
    End Class

    Public Class Workbooks
        Inherits List(Of Workbook)

        Private ReadOnly _Application As Application

        Friend Sub New(ByVal owner As Application)
            _Application = owner
        End Sub

        Default Public Shadows ReadOnly Property Item(ByVal Index As Object) As Workbook
            Get
                ' Only a 1-based number works here; Excel also accepts a workbook name, which CInt
                ' cannot convert.
                Return MyBase.Item(CInt(Index) - 1)
            End Get
        End Property

        Public Overloads Function Add(Optional ByVal Template As Object = Nothing) As Workbook
            Dim newWorkbook As New Workbook(_Application)
            ' Template is ignored and the workbook gets exactly one sheet, whereas Excel can build
            ' it from a template file.
            newWorkbook.Worksheets.Add()
            MyBase.Add(newWorkbook)
            Return newWorkbook
        End Function

        Public Function Open(ByVal Filename As String) As Workbook
            Dim openedWorkbook As New Workbook(_Application) With {.FullName = Filename}
            WorkbookFiles.Load(openedWorkbook, Filename)
            MyBase.Add(openedWorkbook)
            Return openedWorkbook
        End Function
    End Class

    Public Class Workbook
        Public Sub New(ByVal owner As Application)
            Application = owner
            Worksheets = New Sheets(Me)
        End Sub

        Public ReadOnly Property Application As Application
        Public ReadOnly Property Worksheets As Sheets
        Public ReadOnly Property Sheets As Sheets
            Get
                Return Worksheets
            End Get
        End Property
        Public Property FullName As String

        Public Sub SaveAs(ByVal Filename As Object, Optional ByVal FileFormat As Object = Nothing)
            FullName = CStr(Filename)
            _FileFormat = If(FileFormat Is Nothing, Application.DefaultSaveFormat, CType(FileFormat, XlFileFormat))
            Save()
        End Sub
        Private _FileFormat As XlFileFormat = XlFileFormat.xlOpenXMLWorkbook

        Public Sub Save()
            WorkbookFiles.Save(Me, FullName, _FileFormat)
        End Sub
    End Class

    Public Class Sheets
        Inherits List(Of Worksheet)

        Private ReadOnly _Workbook As Workbook

        Friend Sub New(ByVal owner As Workbook)
            _Workbook = owner
        End Sub

        Default Public Shadows ReadOnly Property Item(ByVal Index As Object) As Worksheet
            Get
                ' The name match is case-sensitive here, unlike Excel, where sheet names compare
                ' without regard to case.
                If TypeOf Index Is String Then Return Me.First(Function(s) s.Name = CStr(Index))
                Return MyBase.Item(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>
        ''' A new sheet goes before Before, after After, or first when neither is given.
        ''' </summary>
        Public Overloads Function Add(Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing,
                                      Optional ByVal Count As Object = Nothing, Optional ByVal Type As Object = Nothing) As Worksheet
            ' The name can repeat one already in use: a single sheet renamed Sheet2 makes this
            ' Sheet2 again. Excel never allows two sheets with one name.
            Dim newSheet As New Worksheet(_Workbook.Application) With {.Name = "Sheet" & (MyBase.Count + 1)}
            If After IsNot Nothing Then
                Insert(IndexOf(CType(After, Worksheet)) + 1, newSheet)
            ElseIf Before IsNot Nothing Then
                Insert(IndexOf(CType(Before, Worksheet)), newSheet)
            Else
                ' Excel puts a sheet given neither argument before the active sheet; Count and
                ' Type are ignored here, so only one worksheet is ever added.
                Insert(0, newSheet)
            End If
            Return newSheet
        End Function
    End Class

    Public Class Worksheet
        Public Sub New(ByVal owner As Application)
            Application = owner
        End Sub

        Friend ReadOnly CellValues As New Dictionary(Of (Row As Integer, Column As Integer), Object)

        Public ReadOnly Property Application As Application
        Public Property Name As String
        Public Property Visible As XlSheetVisibility = XlSheetVisibility.xlSheetVisible
        Public Property DisplayPageBreaks As Boolean
        Public ReadOnly Property PageSetup As New PageSetup
        Public ReadOnly Property HPageBreaks As New HPageBreaks
        Private ReadOnly _ChartObjects As New ChartObjects

        Public Function ChartObjects() As Object
            Return _ChartObjects
        End Function

        Public ReadOnly Property Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            Get
                Dim first As Range = If(TypeOf Cell1 Is Range, CType(Cell1, Range), Global.Microsoft.Office.Interop.Excel.Range.FromAddress(Me, CStr(Cell1)))
                If Cell2 Is Nothing Then Return first
                Dim last As Range = If(TypeOf Cell2 Is Range, CType(Cell2, Range), Global.Microsoft.Office.Interop.Excel.Range.FromAddress(Me, CStr(Cell2)))
                Return New Range(Me, Math.Min(first.FirstRow, last.FirstRow), Math.Min(first.FirstColumn, last.FirstColumn),
                                 Math.Max(first.LastRow, last.LastRow), Math.Max(first.LastColumn, last.LastColumn))
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, Global.Microsoft.Office.Interop.Excel.Range.MaxRows, Global.Microsoft.Office.Interop.Excel.Range.MaxColumns)
            End Get
        End Property

        Public ReadOnly Property Columns(Optional ByVal Index As Object = Nothing) As Range
            Get
                Return If(Index Is Nothing, Cells, Cells.Columns(Index))
            End Get
        End Property

        Public ReadOnly Property Rows(Optional ByVal Index As Object = Nothing) As Range
            Get
                Return If(Index Is Nothing, Cells, Cells.Rows(Index))
            End Get
        End Property

        ''' <summary>
        ''' From A1 to the last row and column that hold a value.
        ''' </summary>
        Public ReadOnly Property UsedRange As Range
            Get
                ' The range always starts at A1, while Excel's UsedRange starts at the first used
                ' cell.
                Dim lastRow As Integer = If(CellValues.Count = 0, 1, CellValues.Keys.Max(Function(k) k.Row))
                Dim lastColumn As Integer = If(CellValues.Count = 0, 1, CellValues.Keys.Max(Function(k) k.Column))
                Return New Range(Me, 1, 1, lastRow, lastColumn)
            End Get
        End Property

        ''' <summary>
        ''' This does nothing, whereas Excel makes the sheet active.
        ''' </summary>
        Public Sub [Select]()
        End Sub

        ''' <summary>
        ''' There is no print preview window here.
        ''' </summary>
        Public Sub PrintPreview(Optional ByVal EnableChanges As Object = Nothing)
        End Sub
    End Class

    Public Class HPageBreaks
        Inherits List(Of Range)

        Public Overloads Function Add(ByVal Before As Object) As Object
            MyBase.Add(CType(Before, Range))
            Return Before
        End Function
    End Class

    Public Class PageSetup
        Public Property LeftMargin As Double
        Public Property RightMargin As Double
        Public Property TopMargin As Double
        Public Property BottomMargin As Double
        Public Property HeaderMargin As Double
        Public Property FooterMargin As Double
        Public Property CenterVertically As Boolean
        Public Property CenterHorizontally As Boolean
        Public Property LeftHeader As String
        Public Property RightHeader As String
        Public Property LeftFooter As String
        Public Property CenterFooter As String
        Public Property RightFooter As String
        Public ReadOnly Property RightHeaderPicture As New Graphic
        Public Property Zoom As Object = 100
        Public Property Orientation As XlPageOrientation = XlPageOrientation.xlPortrait
        Public Property FitToPagesWide As Object = 1
        Public Property FitToPagesTall As Object = 1
    End Class

    Public Class Graphic
        Public Property Filename As String
        Public Property Height As Single
        Public Property Width As Single
    End Class

    Public Enum Constants
        xlCenter = -4108
        xlLeft = -4131
    End Enum

End Namespace
