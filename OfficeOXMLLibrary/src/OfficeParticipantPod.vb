Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports System.ComponentModel

''' <summary>
''' This class holds a group of participant records that are imported from a spreadsheet
''' </summary>
''' <remarks></remarks>
Public Class OfficeParticipantPod : Implements INotifyPropertyChanged 'implement lets this class raise a property changed event
    ''' <summary>
    ''' Default Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
    End Sub

#Region "PropertyChanged" 'Override PropertyChanged Event Method
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' This is the spreadsheet helper object
    ''' </summary>
    ''' <remarks></remarks>
    Private MyExcelHelper As New ExcelHelper

    ''' <summary>
    ''' This is the list of participants imported
    ''' </summary>
    ''' <remarks></remarks>
    Private _ImportedParticipants As New BindingList(Of ImportedParticipant)
    Public Property ImportedParticipants As BindingList(Of ImportedParticipant)
        Get
            Return _ImportedParticipants
        End Get
        Set(value As BindingList(Of ImportedParticipant))
            ' Replacing the list raises one change for the whole property. Clear and Add elsewhere
            ' notify through the list's own events instead.
            _ImportedParticipants = value
            OnPropertyChanged("ImportedParticipants")
        End Set
    End Property

#End Region

#Region "Functions"
    ''' <summary>
    ''' This function loads participant information from a spreadsheet into this objects ImportedParticipants property
    ''' </summary>
    ''' <param name="ExcelFileFullPathName"></param>
    ''' <param name="WorkSheetName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ImportFromExcel(ByVal ExcelFileFullPathName As String, ByVal WorkSheetName As String) As BindingList(Of ImportedParticipant)
        Dim KeypadSerialNumberColumnRoot As String = "A"
        Dim LastNameColumnRoot As String = "B"
        Dim FirstNameColumnRoot As String = "C"
        Dim TempString As String = String.Empty

        ' Open a the spreadsheet and connect it to a work book part
        Using SpreadSheetDoc As SpreadsheetDocument = SpreadsheetDocument.Open(ExcelFileFullPathName, False)
            Dim ExcelWorkbookPart As WorkbookPart = SpreadSheetDoc.WorkbookPart

            ' Find the desired sheet and connect it to A worksheet part
            Dim SheetToImport As DocumentFormat.OpenXml.Spreadsheet.Sheet = (From s In ExcelWorkbookPart.Workbook.Descendants(Of DocumentFormat.OpenXml.Spreadsheet.Sheet)() Where s.Name = WorkSheetName).FirstOrDefault
            ' Takes the first sheet whose name equals WorkSheetName. With no match it throws
            ' before anything is read.
            If SheetToImport Is Nothing Then Throw New ArgumentException("WorkSheetName")
            Dim ExcelWorkSheetPart As WorksheetPart = ExcelWorkbookPart.GetPartById(SheetToImport.Id)

            ' The list is cleared only after the file opens and the sheet is found. If either step
            ' throws, the previous list is kept. A non-hex value in column A makes the setter
            ' throw midway, leaving the list partly filled.
            ImportedParticipants.Clear()

            '  Cycle thru rows in target worksheet
            ' We have to organize the participants into a dictionary so we can use the Excel row number as the Key for that participant officially it is the row after the header row
            For CurrentRowNumber As Integer = 2 To 501
                Dim TempImportedParticipant As ImportedParticipant = New ImportedParticipant

                '  Get the values of interest as text
                TempImportedParticipant.KeypadSerialNumberHex = MyExcelHelper.GetCellValueAsText(ExcelWorkbookPart, ExcelWorkSheetPart, KeypadSerialNumberColumnRoot & CurrentRowNumber)
                TempImportedParticipant.LastName = MyExcelHelper.GetCellValueAsText(ExcelWorkbookPart, ExcelWorkSheetPart, LastNameColumnRoot & CurrentRowNumber)
                TempImportedParticipant.FirstName = MyExcelHelper.GetCellValueAsText(ExcelWorkbookPart, ExcelWorkSheetPart, FirstNameColumnRoot & CurrentRowNumber)

                '  If the keypad ID and both names are blank then don't add this line as it is not data
                If TempImportedParticipant.KeypadSerialNumberHex = "" And TempImportedParticipant.LastName = "" And TempImportedParticipant.FirstName = "" Then
                Else
                    ImportedParticipants.Add(TempImportedParticipant)
                End If
            Next
        End Using

        ' Returns the same list instance the property exposes, so the caller and any bindings
        ' share it.
        Return ImportedParticipants
    End Function
#End Region

End Class
