' Holds the choices for an export: which file type and which page orientation to use. The
' constructor builds both option lists in a fixed order and preselects the first item of each. The
' two selected-index properties are what the view and JSON write to; each index setter looks up
' the item at that position and stores it as the selected object. Because only the indexes are
' serialized, restoring saved settings replays those setters against freshly built lists.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports TorvaNex
Imports Newtonsoft.Json


''' <summary>
''' OptIn means only the two members marked JsonProperty are written or read. The lists and the
''' selected objects come from the constructor and from the restored indexes.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class ExportSettingsViewModel
    Implements INotifyPropertyChanged

    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional PropertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Private _ExportFileTypeList As List(Of ExportFileType)
    Private _ExportFileOrientationList As List(Of ExportFileOrientation)
    Private _ExportFileTypeSelectedIndex As Integer
    Private _ExportFileOrientationSelectedIndex As Integer
    Private _SelectedExportFileType As ExportFileType
    Private _SelectedExportFileOrientation As ExportFileOrientation
    Private _DisableReportTypeDropdown As Boolean = False
    ''' <summary>
    ''' The lists must exist before the Initialize calls add to them. The index fields stay 0, which
    ''' matches the first-item preselection made there.
    ''' </summary>
    Public Sub New()
        ExportFileTypeList = New List(Of ExportFileType)
        ExportFileOrientationList = New List(Of ExportFileOrientation)
        InitializeExportFileTypeList()
        InitializeExportFileOrientationList()
    End Sub

    Public Property ExportFileTypeList As List(Of ExportFileType)
        Set(value As List(Of ExportFileType))
            _ExportFileTypeList = value
        End Set
        Get
            Return _ExportFileTypeList
        End Get
    End Property
    Public Property ExportFileOrientationList As List(Of ExportFileOrientation)
        Set(value As List(Of ExportFileOrientation))
            _ExportFileOrientationList = value
        End Set
        Get
            Return _ExportFileOrientationList
        End Get
    End Property

    ''' <summary>
    ''' Valid values run from 0 to count minus 1; for example, 2 selects the XLSX entry. A value at
    ''' or above the count makes the List indexer throw before notification happens. A negative
    ''' value, such as -1 from a selector with nothing chosen, is stored but keeps the previous
    ''' selected type.
    ''' </summary>
    <JsonProperty>
    Public Property ExportFileTypeSelectedIndex As Integer
        Set(value As Integer)
            _ExportFileTypeSelectedIndex = value
            If value >= 0 Then
                SelectedExportFileType = ExportFileTypeList(value)
            End If
            NotifyPropertyChanged("ExportFileTypeSelectedIndex")
        End Set
        Get
            Return _ExportFileTypeSelectedIndex
        End Get
    End Property


    ''' <summary>
    ''' Follows the same rule: 0 is Portrait and 1 is Landscape. A value of 2 or more throws, and a
    ''' negative value keeps the prior selection.
    ''' </summary>
    <JsonProperty>
    Public Property ExportFileOrientationSelectedIndex As Integer
        Set(value As Integer)
            _ExportFileOrientationSelectedIndex = value
            If value >= 0 Then
                SelectedExportFileOrientation = ExportFileOrientationList(value)
            End If
            NotifyPropertyChanged("ExportFileOrientationSelectedIndex")
        End Set
        Get
            Return _ExportFileOrientationSelectedIndex
        End Get
    End Property

    'Might be relevant for the future needs. 
    Public Property SelectedExportFileType As ExportFileType
        Set(value As ExportFileType)
            _SelectedExportFileType = value
        End Set
        Get
            Return _SelectedExportFileType
        End Get
    End Property
    ''' <summary>
    ''' Like SelectedExportFileType, this setter raises no PropertyChanged, so views bound to it
    ''' directly are not refreshed.
    ''' </summary>
    Public Property SelectedExportFileOrientation As ExportFileOrientation
        Set(value As ExportFileOrientation)
            _SelectedExportFileOrientation = value
        End Set
        Get
            Return _SelectedExportFileOrientation
        End Get
    End Property

    ''' <summary>
    ''' Raises PropertyChanged on every set, even when the value is unchanged.
    ''' </summary>
    Public Property DisableReportTypeDropdown As Boolean
        Set(value As Boolean)
            _DisableReportTypeDropdown = value
            NotifyPropertyChanged(NameOf(DisableReportTypeDropdown))
        End Set
        Get
            Return _DisableReportTypeDropdown
        End Get
    End Property


    ''' <summary>
    ''' The order of these Adds defines what each saved index means, so reordering changes which
    ''' type a stored settings file selects.
    ''' </summary>
    Private Sub InitializeExportFileTypeList()
        ExportFileTypeList.Add(New ExportFileType(IExportManager.ExportFileTypeEnumeration.PPTX))
        ExportFileTypeList.Add(New ExportFileType(IExportManager.ExportFileTypeEnumeration.PDF))
        ExportFileTypeList.Add(New ExportFileType(IExportManager.ExportFileTypeEnumeration.XLSX))
        ExportFileTypeList.Add(New ExportFileType(IExportManager.ExportFileTypeEnumeration.CSV))

        ' Yields PPTX here; FirstOrDefault would return Nothing only for an empty list.
        SelectedExportFileType = ExportFileTypeList.FirstOrDefault
    End Sub

    Private Sub InitializeExportFileOrientationList()
        ExportFileOrientationList.Add(New ExportFileOrientation(IExportManager.ExportFileOrientationEnumeration.Portrait))
        ExportFileOrientationList.Add(New ExportFileOrientation(IExportManager.ExportFileOrientationEnumeration.Landscape))
        SelectedExportFileOrientation = ExportFileOrientationList.FirstOrDefault
    End Sub
End Class
