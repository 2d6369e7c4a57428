Imports System.IO
Imports CloudVotePathsLocator.PathsLocator
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.Word

''' <summary>
''' Base for poll reports. It holds the report options and one Excel instance, whose first workbook
''' ShowReport either shows or exports. Every export path quits that instance, so ExcelApplication
''' cannot be used after an export.
''' </summary>
Public MustInherit Class ReportClass

#Region " Enumerations "

    Public Enum TextingResponseOrder
        Alpha
        Chrono
    End Enum

#End Region

#Region " Class Data Members "

    Private _ExportFileOrientation As IExportManager.ExportFileOrientationEnumeration = IExportManager.ExportFileOrientationEnumeration.Vertical
    Private _ExportFileFormat As IExportManager.ExportFileTypeEnumeration
    Protected _isTeamChecked As Boolean = True
    Protected _selectedCloseEndedDescriptor As Object = String.Empty
    Protected _FilteringQuestionSlideIDString As Object = String.Empty
    Protected _allowedDescriptors As Generic.List(Of String) = New Generic.List(Of String)
    Private _decimalPlaceSetting As Integer = 0
    ''' <summary>
    ''' This is an Excel number format, so 0.256 shows as "26%". It is not updated when
    ''' DecimalPlaceSetting changes.
    ''' </summary>
    Private _decimalPlaceSettingString As String = "0%"
    Private _MultipleResponseDevisorTypeString As String = "# of Responses"
    Private _ComparingResponses_BreakDown As Boolean = False
    Private _ComparingResponses_IgnoreSingleVoters As Boolean = False
    Private _ComparingResponses_PerceptionChange As Boolean = False
    ''' <summary>
    ''' Kept as text. Assigning the enum stores its number, so Chrono becomes "1", and the getter
    ''' converts that number back to the enum.
    ''' </summary>
    Private _Texting_ResponseOrder As String = TextingResponseOrder.Alpha
    ''' <summary>
    ''' Kept as text ("20") although the property is Integer. Since the setter only takes an
    ''' Integer, the getter always converts a numeric string.
    ''' </summary>
    Private _numberOfCharacters As String = 20
    Private _Texting_ShowTimeStamp As Boolean = False
    Protected PowerPointApplicationObject As PowerPoint.Application = Nothing
    Protected WithEvents ExcelApplication As Excel.Application = Nothing
    Protected WithEvents NewExcelApp As Excel.Application = Nothing
    Protected WithEvents WordApplicationObject As Word.Application = Nothing
    Protected ReportsDocObject As Word.Document = Nothing
    Protected ExcelSheet As Excel.Worksheet = Nothing
    Protected TeamScoringStructureObject() As TeamScoringStructure = Nothing
    Protected TempTeamScoreDataTable As New System.Data.DataTable
    Protected TempScoreDataTable As New System.Data.DataTable
    Protected FromInsertSlide As Boolean = False
    Protected ClassName As String = String.Empty
    Protected _waitMessage As String = String.Empty
    Protected ReportTitle As String = String.Empty
    ' This is added for the filtering purpose.  Need to keep all the teams who have submitted their answers for a question.
    Protected Structure TeamScoringStructure
        Public TeamNameString As String
    End Structure

#End Region

#Region " Exposed Properties "
    Public PresentationNameString As String = String.Empty
    Public MetaDataString As String = String.Empty
    Private _PollStarted As Date = Nothing

    Public Property IsTeamChecked() As Boolean
        Get
            Return _isTeamChecked
        End Get
        Set(ByVal value As Boolean)
            _isTeamChecked = value
        End Set
    End Property

    Public Property SelectedCloseEndedDescriptor() As String
        Get
            Return _selectedCloseEndedDescriptor
        End Get
        Set(ByVal value As String)
            _selectedCloseEndedDescriptor = value
        End Set
    End Property

    Public Property FilteringQuestionSlideIDString() As String
        Get
            Return _FilteringQuestionSlideIDString
        End Get
        Set(ByVal value As String)
            _FilteringQuestionSlideIDString = value
        End Set
    End Property

    Public Property DecimalPlaceSetting() As Integer
        Get
            Return _decimalPlaceSetting
        End Get
        Set(ByVal value As Integer)
            _decimalPlaceSetting = value
        End Set
    End Property

    Public Property MultipleResponseDevisorTypeString() As String
        Get
            Return _MultipleResponseDevisorTypeString
        End Get
        Set(ByVal value As String)
            _MultipleResponseDevisorTypeString = value
        End Set
    End Property

    Public Property DecimalPlaceSettingString() As String
        Get
            Return _decimalPlaceSettingString
        End Get
        Set(ByVal value As String)
            _decimalPlaceSettingString = value
        End Set
    End Property

    Public Property PollStarted() As Date
        Get
            Return _PollStarted
        End Get
        Set(ByVal value As Date)
            _PollStarted = value
        End Set
    End Property

    Protected Property WaitMessage() As String
        Get
            Return _waitMessage
        End Get
        Set(ByVal value As String)
            _waitMessage = value
        End Set
    End Property

#End Region

#Region "All types of Reports + Options"

    Public Property Texting_ResponseOrder() As TextingResponseOrder
        Get
            Return CType(_Texting_ResponseOrder, TextingResponseOrder)
        End Get
        Set(ByVal value As TextingResponseOrder)
            _Texting_ResponseOrder = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the data value indicating the type of file] to which report results must be exported to
    ''' </summary>
    ''' <value>The data value, expressed as a member of the ExportFileTypeEnumeration enumeration</value>
    ''' <returns>The data value, expressed as a member of the ExportFileTypeEnumeration enumeration</returns>
    ''' <remarks>This property was introduced in support of Phase 2</remarks>
    Public Property ExportFileFormat() As IExportManager.ExportFileTypeEnumeration
        Get
            Return _ExportFileFormat
        End Get
        Set(ByVal Value As IExportManager.ExportFileTypeEnumeration)
            _ExportFileFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the data value indicating the orientation of the file to which report results must be exported to
    ''' </summary>
    ''' <value>The data value, expressed as a member of the ExportFileOrientationEnumeration enumeration</value>
    ''' <returns>The data value, expressed as a member of the ExportFileOrientationEnumeration enumeration</returns>
    ''' <remarks>This property was introduced in support of Phase 2</remarks>
    Public Property ExportFileOrientation() As IExportManager.ExportFileOrientationEnumeration
        Get
            Return _ExportFileOrientation
        End Get
        Set(ByVal Value As IExportManager.ExportFileOrientationEnumeration)
            _ExportFileOrientation = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or set the data value indicating whether single voters should be ignored or not
    ''' </summary>
    ''' <value>True if single voters should be ignored, False otherwise</value>
    ''' <returns>True if single voters should be ignored, False otherwise</returns>
    Public Property ComparingResponses_IgnoreSingleVoters() As Boolean
        Get
            Return _ComparingResponses_IgnoreSingleVoters
        End Get
        Set(ByVal value As Boolean)
            _ComparingResponses_IgnoreSingleVoters = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the data value indicating whether report results should be presented in terms of perception change or not
    ''' </summary>
    ''' <value>True if perception changes should be highlighted in the report results, False otherwise</value>
    ''' <returns>True if perception changes should be highlighted in the report results, False otherwise</returns>
    ''' <remarks>This property is used to generate Perception Change Type reports</remarks>
    Public Property ComparingResponses_PerceptionChange() As Boolean
        Get
            Return _ComparingResponses_PerceptionChange
        End Get
        Set(ByVal value As Boolean)
            _ComparingResponses_PerceptionChange = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value that equals True if the contributing teams of the previous answers are to be shown and presented
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <returns>Boolean</returns>
    ''' <remarks>This property is used to generate Answer Breakdown Reports and Perception Change Reports</remarks>
    Public Property ComparingResponses_BreakDown() As Boolean
        Get
            Return _ComparingResponses_BreakDown
        End Get
        Set(ByVal value As Boolean)
            _ComparingResponses_BreakDown = value
        End Set
    End Property

    ''' <summary>
    ''' The property gets or sets the report characters count criteria to truncate the answers
    ''' </summary>
    ''' <value>an integer that defines the number of characters to show</value>
    ''' <returns>an integer that defines the number of characters to show</returns>
    ''' <remarks>The value of -1 is the max no of characters otherwise any positive value greater than 0</remarks>
    Public Property NumberOfCharacters() As Integer
        Get
            Return _numberOfCharacters
        End Get
        Set(ByVal value As Integer)
            _numberOfCharacters = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the boolean value indicating if the time stamp is to be shown for the texting report or not
    ''' </summary>
    ''' <value>boolean value</value>
    ''' <returns>Boolean value indicating either True or False</returns>
    ''' <remarks>Added time stamp feature in texting report</remarks>
    Public Property Texting_ShowTimeStamp() As Boolean
        Get
            Return _Texting_ShowTimeStamp
        End Get
        Set(ByVal value As Boolean)
            _Texting_ShowTimeStamp = value
        End Set
    End Property

    Public MustOverride Sub CreateReport()

    ''' <summary>
    ''' Routes report to correct object based on user selection of report format
    ''' </summary>
    Protected Sub ShowReport()
        EndWaitMessage()
        ' Xlsx is not saved. Excel is only made visible for the user. A format not listed here
        ' produces no output.
        If (_ExportFileFormat.Equals(IExportManager.ExportFileTypeEnumeration.Xlsx)) Then
            ExcelApplication.Visible = True
            ExcelApplication.WindowState = XlWindowState.xlMaximized
        ElseIf (_ExportFileFormat.Equals(IExportManager.ExportFileTypeEnumeration.Html)) Then
            GenerateHTMLReport()
        ElseIf (_ExportFileFormat.Equals(IExportManager.ExportFileTypeEnumeration.Docx)) Then
            GenerateWordReport()
        ElseIf (_ExportFileFormat.Equals(IExportManager.ExportFileTypeEnumeration.Csv)) Then
            GenerateCSVReport()
        End If
    End Sub
#End Region

#Region "Excel Functions"

    Protected Sub CreateExcelSheet()
        ' AddTitle runs here, so ReportTitle, PresentationNameString, PollStarted and
        ' MetaDataString must be set before this call.
        ExcelApplication = New Excel.ApplicationClass()
        ExcelApplication.Workbooks.Add()
        ExcelSheet = ExcelApplication.Worksheets(1)
        ExcelSheet.Name = "EZ-VOTE Reports"
        HideExtraSheets(ExcelApplication)
        AddTitle()
    End Sub

    ''' <summary>
    ''' Unlike the overload above, this one does not hide any extra sheets.
    ''' </summary>
    Protected Sub CreateExcelSheet(ByRef sheetName As String)
        ExcelApplication = New Excel.ApplicationClass()
        ExcelApplication.Workbooks.Add()
        ExcelSheet = ExcelApplication.Worksheets(1)
        ExcelSheet.Name = sheetName
        AddTitle()
    End Sub

    Protected Sub SwitchExcelSheet(ByRef sheetNumber As Integer)
        ' Worksheet indices start at 1. Later title, layout and export calls act on whichever
        ' sheet this selects.
        ExcelSheet = ExcelApplication.Worksheets(sheetNumber)
    End Sub

    Protected Sub SetSheetName(ByVal sheetName As String)
        ExcelSheet.Name = sheetName
    End Sub

    Protected Sub CreateSecondExcelSheetSlide()
        ' A sheet is added only when the workbook has exactly one, so repeated calls do not add
        ' more. It is placed after sheet 1, and ExcelSheet still points at sheet 1 until
        ' SwitchExcelSheet(2) is called.
        If (ExcelApplication.Worksheets.Count = 1) Then
            ExcelApplication.Worksheets.Add(, _
                ExcelApplication.Worksheets(1),,)
        End If
    End Sub

    Protected Sub ShowWaitMessage()
    End Sub

    Protected Sub EndWaitMessage()
    End Sub

    Protected Sub HideExtraSheets(ByRef excelApplicationObject As Excel.Application)
        If excelApplicationObject.Sheets.Count > 1 Then
            ' Sheet 1 is left visible because Excel does not allow every sheet to be hidden.
            For i As Integer = 2 To excelApplicationObject.Sheets.Count
                excelApplicationObject.Worksheets(i).Visible = XlSheetVisibility.xlSheetHidden
            Next
        End If
    End Sub

    Protected Sub AddTitle()
        Dim TempExcelSheetObject As Excel.Worksheet = ExcelSheet
        With TempExcelSheetObject
            ' Title rows span A:I, the same columns that GenerateWordReport copies. Row 2 is left
            ' empty.
            .Range("A1:I1").Merge()
            .Range("A1").Font.Bold = True
            .Range("A1").HorizontalAlignment = XlHAlign.xlHAlignCenter
            .Range("A1").Value = ReportTitle
            .Range("A3:I3").Merge()
            .Range("A3").Font.Bold = True
            .Range("A3").Value = "Custom Title"
            .Range("A4:I4").Merge()
            .Range("A4").Font.Bold = True
            .Range("A4").Value = "Presentation Name: " + Me.PresentationNameString

            .Range("A5:I5").Merge()
            .Range("A5").Font.Bold = True
            ' Only the time of day is written. If PollStarted was never set, it shows midnight.
            .Range("A5").Value = "Poll Started: " + Me.PollStarted.ToLongTimeString

            .Range("A6:I6").Merge()
            .Range("A6").Font.Bold = True
            .Range("A6").Value = "Metadata: " + Me.MetaDataString

        End With
    End Sub

#End Region

#Region "Excel Output Functions"
    ''' <summary>
    ''' Generates Output (Reports) as a HTML File in Subfolder of My Documents
    ''' </summary>
    Protected Sub GenerateHTMLReport()

        Dim FileName As String = String.Empty
        Dim myFilePath As String = String.Empty

        myFilePath = GetFolderPath(LocationNames.ExcelHTMLReportsDirectory)

        ' if the directory does not exit the CreateDirectory method will create it
        Directory.CreateDirectory(myFilePath)

        ' The name comes from the current time in the current culture. "/" and ":" are not allowed
        ' in Windows file names, so both become ".", e.g. "9:05:07" turns into "9.05.07". Two
        ' reports made within the same second get the same name.
        FileName = Date.Now.ToString()
        FileName += ".htm"

        FileName = FileName.Replace("/", ".")
        FileName = FileName.Replace(":", ".")
        ' The file name is appended with no separator, so the folder path must already end in one.
        myFilePath += FileName

        ExcelApplication.DefaultSaveFormat = Microsoft.Office.Interop.Excel.XlFileFormat.xlWorkbookNormal
        ExcelApplication.Workbooks(1).SaveAs(myFilePath, XlFileFormat.xlHtml)
        ' This is set after SaveAs, so it only silences the prompt raised by Quit.
        ExcelApplication.DisplayAlerts = False
        ExcelApplication.Quit()
        Process.Start(myFilePath)
    End Sub
    Protected Sub GenerateCSVReport(Optional ByVal exportPath As String = "")

        Dim FileName As String
        Dim myFilePath As String = exportPath

        If myFilePath.Equals(String.Empty) Then
            myFilePath = GetFolderPath(LocationNames.ExcelHTMLReportsDirectory)
            ' if the directory does not exit the CreateDirectory method will create it
            Directory.CreateDirectory(myFilePath)

            FileName = Date.Now.ToString()
            FileName += ".csv"

            FileName = FileName.Replace("/", ".")
            FileName = FileName.Replace(":", ".")
            myFilePath += FileName
        Else
            ' A caller-supplied path is taken without an extension. ".csv" is always appended to
            ' it.
            myFilePath += ".csv"
        End If

        ' CSV holds one sheet, so only the active sheet is written.
        ExcelApplication.Workbooks(1).SaveAs(myFilePath, XlFileFormat.xlCSVWindows)

        ExcelApplication.Workbooks(1).Save()
        ' This silences the prompt on Quit about features a CSV file cannot keep.
        ExcelApplication.DisplayAlerts = False
        ExcelApplication.Quit()

        ' Only the default-folder export is reopened for the user, in a separate visible Excel.
        ' NewExcelApp_WorkbookBeforeClose quits that instance.
        If (exportPath.Equals(String.Empty)) Then
            NewExcelApp = New Excel.ApplicationClass()
            NewExcelApp.Workbooks.Open(myFilePath)
            NewExcelApp.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Generates Output (Reports) to Microsoft Word and allow the User to save it as a Word File
    ''' </summary>
    Protected Sub GenerateWordReport()
        WordApplicationObject = New Word.ApplicationClass()
        WordApplicationObject.Visible = False
        ' The columns reach Word through the clipboard, so this copy replaces whatever the
        ' clipboard held. The paste has to produce a table, because Tables(1) is read right after
        ' it.
        CType(ExcelSheet.Columns("A:I"), Excel.Range).Copy()
        ReportsDocObject = WordApplicationObject.Documents.Add()
        ReportsDocObject.ActiveWindow.View.Type = WdViewType.wdWebView
        ReportsDocObject.Content.PasteAndFormat(WdRecoveryType.wdFormatOriginalFormatting)
        ReportsDocObject.Tables(1).AllowAutoFit = True
        ReportsDocObject.Tables(1).AutoFitBehavior(WdAutoFitBehavior.wdAutoFitContent)
        ' Added the condition of checking the MS Word version as border is formatted differently for word 2003 vs other versions
        If WordApplicationObject.Version.ToString = "11.0" Then 'Office 2003 =11.0, Office 2007 = 12.0, Office 2010 = 14.0, Office 2013 = 15.0
            With ReportsDocObject.Content.Tables(1).Columns
                ' These are Word border indices: -1 top, -2 left, -3 bottom, -4 right, -5 inside
                ' horizontal, -6 inside vertical. -7 and -8 are the two diagonals.
                With .Borders(-2)
                    .LineStyle = WdLineStyle.wdLineStyleSingle
                    .LineWidth = WdLineWidth.wdLineWidth050pt
                    .Color = WdColor.wdColorWhite
                End With
                With .Borders(-6)
                    .LineStyle = WdLineStyle.wdLineStyleSingle
                    .LineWidth = WdLineWidth.wdLineWidth050pt
                    .Color = WdColor.wdColorWhite
                End With
                With .Borders(-4)
                    .LineStyle = WdLineStyle.wdLineStyleSingle
                    .LineWidth = WdLineWidth.wdLineWidth050pt
                    .Color = WdColor.wdColorWhite
                End With
                With .Borders(-1)
                    .LineStyle = WdLineStyle.wdLineStyleSingle
                    .LineWidth = WdLineWidth.wdLineWidth050pt
                    .Color = WdColor.wdColorWhite
                End With
                With .Borders(-3)
                    .LineStyle = WdLineStyle.wdLineStyleSingle
                    .LineWidth = WdLineWidth.wdLineWidth050pt
                    .Color = WdColor.wdColorWhite
                End With
                With .Borders(-5)
                    .LineStyle = WdLineStyle.wdLineStyleSingle
                    .LineWidth = WdLineWidth.wdLineWidth050pt
                    .Color = WdColor.wdColorWhite
                End With
                .Borders(-7).LineStyle = WdLineStyle.wdLineStyleNone
                .Borders(-7).Color = WdColor.wdColorWhite
                .Borders(-8).LineStyle = WdLineStyle.wdLineStyleNone
                .Borders(-7).Color = WdColor.wdColorWhite
                .Borders.Shadow = False
            End With
        End If
        ReportsDocObject.ActiveWindow.Visible = True
        ' Excel is quit only after the paste has finished. DisplayAlerts is turned off so that
        ' quitting does not ask to save or to keep the clipboard.
        ExcelApplication.DisplayAlerts = False
        ExcelApplication.Quit()
        GC.Collect()
    End Sub
    ''' <summary>
    ''' The argument is ByRef, so the caller's own variable is left as Nothing.
    ''' </summary>
    Private Sub ReleaseComObject(ByRef Reference As Object)
        Try
            ' Since we do not know exactly how many times we need to decrease the reference count pointed 
            ' to the specified RCW, we are constantly decreasing it by one, until the reference count reached zero. 
            ' That’s the right moment to set the object to nothing. 
            While (System.Runtime.InteropServices.Marshal.ReleaseComObject(Reference) > 0)
            End While
        Finally
            ' Once the object is released, we set him/it/her to nothing as a good coding practice. 
            Reference = Nothing
            GC.Collect()
        End Try
    End Sub
#End Region

#Region " Generic Functions "
    ' avoid hard coding
    Protected Function GetNextCellString(ByVal CellString As String) As String
        Dim MyStr As String = String.Empty
        Try
            ' Turns a column name into the next one. "A" to "Y" step to the next letter and "Z"
            ' gives "AA". With more than one letter only the last letter is stepped, so "AB" gives
            ' "AC". Any character at or above "Z", lowercase included, counts as "Z". An empty
            ' string returns empty, and a Nothing argument is caught and also returns empty.
            ' A last letter at "Z" carries into the letters before it, so "AZ" gives "BA".
            For CharIndex As Integer = 0 To CellString.ToCharArray.Length - 1
                Dim MyChar As Char = CellString.ToCharArray(CharIndex, 1)(0)
                If (Asc(MyChar) >= Asc("Z")) Then
                    If (CellString.ToCharArray.Length = 1) Then
                        MyStr += "AA"
                    ElseIf (CharIndex = CellString.ToCharArray.Length - 1) Then
                        MyStr = GetNextCellString(MyStr) + "A"
                    Else
                        MyStr += MyChar
                    End If
                Else
                    If (CellString.ToCharArray.Length = 1) Then
                        MyStr = Chr(Asc(MyChar) + 1).ToString()
                    Else
                        If (CharIndex = CellString.ToCharArray.Length - 1) Then
                            MyStr += Chr(Asc(MyChar) + 1)
                        Else
                            MyStr += Chr(Asc(MyChar))
                        End If
                    End If

                End If
           Next CharIndex
        Catch be As Exception
            MyStr = String.Empty
        End Try

        Return MyStr
    End Function

    Protected Function CheckResponseCount() As Boolean
        CheckResponseCount = True

        ' This returns False only when lstResponseSlide is Nothing. An empty list still gives
        ' True.
        If (lstResponseSlide Is Nothing) Then
            CheckResponseCount = False
        End If
    End Function

    Protected Sub SetPageSetupProperties()
        ' Page setup is skipped entirely when no printer is found, including when the printer
        ' lookup throws.
        If Me.GetInstalledPrintersCount > 0 Then
            With ExcelSheet.PageSetup()
                ' With 72 points to an inch, 0.75 in is 54 pt and 1.25 in is 90 pt.
                .LeftMargin = ExcelApplication.InchesToPoints(0.75)
                .RightMargin = ExcelApplication.InchesToPoints(0.75)
                .TopMargin = ExcelApplication.InchesToPoints(1.25)
                .BottomMargin = ExcelApplication.InchesToPoints(0.75)
                .HeaderMargin = ExcelApplication.InchesToPoints(0.25)
                .FooterMargin = ExcelApplication.InchesToPoints(0.3)
                .CenterVertically = True
                .CenterHorizontally = True
                .LeftHeader = "Client: " + My.Resources.leftHeaderClient() + vbLf + _
                   "Event: " + My.Resources.leftHeaderEvent() + vbLf + _
                   "Location: " + My.Resources.leftHeaderLocation() + vbLf + "Date:"
                .LeftFooter = My.Resources.leftFooterPhone() + vbLf + My.Resources.leftFooterEmail()
                .CenterFooter = My.Resources.centerFooter()
                ' &P is the current page and &N the total page count.
                .RightFooter = "Page &P of &N"

                Dim rightHeaderPicture As Microsoft.Office.Interop.Excel.Graphic = .RightHeaderPicture

                ' Root images folder-path set in CommonVariableDeclaration Module
                rightHeaderPicture.Filename = GetRightHeaderImageFileName()
                rightHeaderPicture.Height = 120.0F
                rightHeaderPicture.Width = 230.0F
                ' &G draws the picture assigned to RightHeaderPicture above, so the Filename must
                ' be set first.
                .RightHeader = "&G"

                .Zoom = 100
                ' Any value other than exactly "VERTICAL" gives landscape.
                If (ExcelReportLayout = "VERTICAL") Then
                    .Orientation = XlPageOrientation.xlPortrait
                    .Zoom = False
                    .FitToPagesWide = 1
                    .FitToPagesTall = False
                Else
                    .Orientation = XlPageOrientation.xlLandscape
                End If
            End With
        End If
    End Sub

    Private Sub NewExcelApp_WorkbookBeforeClose(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByRef Cancel As Boolean) Handles NewExcelApp.WorkbookBeforeClose
        NewExcelApp.Quit()
        ReleaseComObject(NewExcelApp)
    End Sub

    ''' <summary>
    ''' When the user quits Word, this switches the report document back from the web view set in
    ''' GenerateWordReport.
    ''' </summary>
    Private Sub WordApplicationObject_Quit() Handles WordApplicationObject.Quit
        Try
            ReportsDocObject.ActiveWindow.View.Type = WdViewType.wdNormalView
        Catch ex As System.Runtime.InteropServices.COMException
            ' The document may already be closed when Word quits.
        End Try
    End Sub

    Private Function GetInstalledPrintersCount() As Integer
        Try
            GetInstalledPrintersCount = Drawing.Printing.PrinterSettings.InstalledPrinters.Count
        Catch ex As Exception
            ' A failed printer lookup counts as no printers.
            GetInstalledPrintersCount = 0
        End Try
    End Function

    Private Function GetRightHeaderImageFileName() As String
        Try
            ' ImagesPathString is expected without a trailing separator. The image is copied out
            ' of the resources only when the file is missing, and an existing file is reused
            ' unchanged.
            Dim rightHeaderFilePath As String = ImagesPathString + "\RightHeader.png"
            If File.Exists(rightHeaderFilePath) Then
                Return rightHeaderFilePath
            Else
                If Not Directory.Exists(ImagesPathString) Then Directory.CreateDirectory(ImagesPathString)
                My.Resources.RightHeader.Save(rightHeaderFilePath)
                Return rightHeaderFilePath
            End If
        Catch ex As Exception
            ' Any failure while finding or writing the image returns an empty name.
            Return String.Empty
        End Try
    End Function

#End Region

End Class
