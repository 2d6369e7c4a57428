' Backs a WPF participant-list screen that keeps two separate participant sets. One is an offline
' list of keypad participants, held as GridParticipant objects in an ObservableCollection. The
' other is an online group whose participants arrive as string dictionaries and are shown through
' a DataTable. Offline data comes in through the add form, keypad ranges and CSV import, and each
' change is re-sorted with the stored offline sort and announced with ParticipantsListUpdated.
' Online data is requested by raising events and comes back through SetParticipantGroups and
' SetParticipantGroup, which fill currentParticipantList, ParticipantsData and the column and
' colour maps. Consumers then read merged GridParticipant lists and colour-grouped views built
' from both sets.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Windows.Controls
Imports System.Windows.Media
Imports CloudVoteAPIViewModels.ViewModels.ParticipantList
Imports DorravoCoreAPI.ViewModels.ParticipantList
Imports PollHubProxyForWPF
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Threading
Imports CSVLibrary
Imports LoggingLibrary
Imports DorravoCoreAPI.Models.ParticipantListModels
Imports PollModels
Imports System.Windows

Public Class ElectionParticipantListViewModel
    Implements INotifyPropertyChanged
    Implements IRequestFocus

    ''' <summary>
    ''' Logger registered under the name SessionResumeLogs. The group-loading methods write a Start
    ''' and an End entry around each step, and LogExceptionOnly sends caught exceptions here.
    ''' </summary>
    Private _LogerTest As New Logging("SessionResumeLogs")
    ''' <summary>
    ''' The class raises these events instead of opening dialogs or calling services itself. Some
    ''' pair up with public methods here as request and reply: raising GetParticipantGroups sets
    ''' RefreshingGroups, which SetParticipantGroups clears. Likewise, raising GetParticipantGroup
    ''' sets LoadingOnlineParticipants, which SetParticipantGroup clears.
    ''' </summary>
    Public Event ShowToastMessage(message As String, header As String, toastVisibilityTime As Double)
    Public Event InitializeAddEditCategoryEvent(cols As List(Of String), colValues As Dictionary(Of String, IEnumerable(Of String)), categoryColors As Dictionary(Of String, Dictionary(Of String, String)))
    Public Event UpdateAddEditCategoryUserControl(participant As Dictionary(Of String, String))
    Public Event PopulateCategoryDropdown(ColNames As List(Of String), editCategory As Boolean)
    ''' <summary>
    ''' Implements IRequestFocus.Focusreguested through a private event. Only
    ''' onFocusreguestedParticipant raises it, wrapping the given name in a FocusRequestEventArgs.
    ''' </summary>
    Private Event FocusreguestedParticipant As EventHandler(Of FocusRequestEventArgs) Implements IRequestFocus.Focusreguested
    Public Event ClearParticipantsConfirmationEvent()
    Public Event DeleteParticipantConfirmationEvent(participantObj As GridParticipant)
    Public Event CreateParticipantGroupEvent()
    Public Event AddOnlineParticipantEvent()
    Public Event GetParticipantGroups()
    Public Event ParticipantGroupSet()
    Public Event ParticipantsListUpdated()
    Public Event SortOnlineParticipants(sortBy As String, sortDirection As ListSortDirection, isOnlineTab As Boolean)
    Public Event SortOfflineParticipants(sortBy As String, sortDirection As ListSortDirection)
    Public Event GetParticipantGroup(participantGroupId As Integer)
    Public Event InitializeAddParticipantEvent(cols As List(Of String), colValues As Dictionary(Of String, IEnumerable(Of String)), categoryColors As Dictionary(Of String, Dictionary(Of String, String)))
    Public Event SyncOnlineParticipants(participantGroupId As Integer, participantsToSync As List(Of Dictionary(Of String, String)))
    Public Event OfflineColor()
    Public Event SaveOflineCategory()
    Public Event SetOfflineSupportEvent(value As Boolean)
    ''' <summary>
    ''' Decides what EnterKeyCmd does: Add runs the add handler, and Edit saves the participant
    ''' loaded by EditParticipant_Handler. Nothing in this class ever assigns Delete.
    ''' </summary>
    Public Enum Operation
        Add
        Edit
        Delete
    End Enum
    ''' <summary>
    ''' ImportParticipantListFromFile puts these texts into ExceptionMessage. The first covers a row
    ''' whose key is blank after zeros are trimmed, and also any exception during import. The second
    ''' covers a non-empty row with fewer than two comma-separated fields.
    ''' </summary>
    Private Const EXCEPTION_MSG_MISSING_PL_INFO As String = "The file you're importing is missing some information. Please make sure the PL structure includes data in these fields. For example: KeypadID,Weight,First,Last"
    Private Const EXCEPTION_MSG_INVALID_PL As String = "Invalid Participant List Format"
    ''' <summary>
    ''' Compared to the result of Path.GetExtension with String.Equals, which is an ordinal,
    ''' case-sensitive comparison, so a file ending in .CSV is reported as an invalid file.
    ''' </summary>
    Private Const PL_FILE_EXT As String = ".csv"
    Private Const PL_FILE_FILTER As String = "Comma-separated Values (.csv) file|*.csv"
    ''' <summary>
    ''' Starts as Add. EditParticipant_Handler switches it to Edit, and both
    ''' SaveParticipantCommand_Handler and CancelSaveParticipantCommand_Handler switch it back.
    ''' </summary>
    Public Property OperationInProgress As Operation = Operation.Add
    Private _ExceptionMessage As String = String.Empty
    Public Property ExceptionMessage() As String
        Get
            Return _ExceptionMessage
        End Get
        Set(ByVal value As String)
            _ExceptionMessage = value
            NotifyPropertyChanged("ExceptionMessage")
        End Set
    End Property
    Private _ShowExceptionMsg As Boolean = False
    Public Property ShowExceptionMsg() As Boolean
        Get
            Return _ShowExceptionMsg
        End Get
        Set(ByVal Value As Boolean)
            _ShowExceptionMsg = Value
            NotifyPropertyChanged("ShowExceptionMsg")
        End Set
    End Property
    Private _ExportPlFilePath As String = String.Empty
    ''' <summary>
    ''' Seven characters, the width DisplaySN is zero-padded to: keypad 45 is shown as 0000045.
    ''' </summary>
    Private _LengthOfParticipantKey As Integer = "1234567".Length
    ''' <summary>
    ''' The participant loaded into the form for editing. UpdateItemToElectionParticipantList writes
    ''' the form fields straight into this object, which is the same instance held in
    ''' _participantList, so no re-insert is needed. clearAddControls resets it to Nothing.
    ''' </summary>
    Private _currentParticipant As GridParticipant
    Public Property KeypadSerialNumber() As String
        Get
            Return _KeypadSerialNumber
        End Get
        Set(ByVal Value As String)
            _KeypadSerialNumber = Value
            NotifyPropertyChanged("KeypadSerialNumber")
        End Set
    End Property
    Private _KeypadSerialNumber As String = String.Empty
    Public Property FirstName() As String
        Get
            Return _FirstName
        End Get
        Set(ByVal Value As String)
            _FirstName = Value
            NotifyPropertyChanged("FirstName")
        End Set
    End Property
    Private _FirstName As String = String.Empty
    Public Property LastName() As String
        Get
            Return _LastName
        End Get
        Set(ByVal Value As String)
            _LastName = Value
            NotifyPropertyChanged("LastName")
        End Set
    End Property
    Private _LastName As String = String.Empty
    Private _ShowParticipanEditButton As Boolean = False
    Public Property ShowParticipanEditButton() As Boolean
        Get
            Return _ShowParticipanEditButton
        End Get
        Set(ByVal Value As Boolean)
            _ShowParticipanEditButton = Value
            NotifyPropertyChanged("ShowParticipanEditButton")
        End Set
    End Property
    ''' <summary>
    ''' Stored as text. The initializer converts the number 1 to "1", and clearAddControls sets it
    ''' back the same way.
    ''' </summary>
    Private _Weight As String = 1
    Public Property Weight() As String
        Get
            Return _Weight
        End Get
        Set(ByVal Value As String)
            ' Empty or null input resets the value to "1". Text that Decimal.TryParse rejects
            ' leaves the old value in place, but PropertyChanged is still raised, so a bound box
            ' shows the old value again. Accepted text is trimmed and its fraction capped.
            If String.IsNullOrEmpty(Value) Then
                _Weight = 1
            Else
                Dim weightDec As Decimal
                If Decimal.TryParse(Value, weightDec) Then
                    _Weight = GetWeightWithValidFraction(Value.Trim())
                End If
            End If
            NotifyPropertyChanged("Weight")
        End Set
    End Property

    ''' <summary>
    ''' Cuts the digits after the first dot to at most fifteen, without rounding:
    ''' "2.12345678901234567" becomes "2.123456789012345". Text without a dot, or with fifteen or
    ''' fewer fraction digits, comes back unchanged.
    ''' </summary>
    Private Function GetWeightWithValidFraction(weight As String) As String
        If weight.Contains(".") Then
            Dim parts As String() = weight.Split(New Char() {"."c})
            If parts(1).Length > 15 Then
                parts(1) = parts(1).Substring(0, 15)
                weight = parts(0) & "." & parts(1)
            End If
        End If
        Return weight
    End Function

    ''' <summary>
    ''' Takes the column metadata list and the list id from the given view model. Both setters raise
    ''' PropertyChanged.
    ''' </summary>
    Public Sub setListItemSource(manageColumnsMetaData As GlobalListMetaDataGetViewModel)
        ManageColumnsData = manageColumnsMetaData.GlobalListMetaData
        GlobalListId = manageColumnsMetaData.GlobalListId
    End Sub

    Public Property ManageColumnsData() As List(Of GlobalListMetaDataGetHelperViewModel)
        Get
            Return _ManageColumnsData
        End Get
        Set(ByVal Value As List(Of GlobalListMetaDataGetHelperViewModel))
            _ManageColumnsData = Value
            NotifyPropertyChanged("ManageColumnsData")
        End Set
    End Property
    Private _ManageColumnsData As List(Of GlobalListMetaDataGetHelperViewModel)

    Public Property GlobalListId() As String
        Get
            Return _GlobalListId
        End Get
        Set(ByVal Value As String)
            _GlobalListId = Value
            NotifyPropertyChanged("GlobalListId")
        End Set
    End Property
    Private _GlobalListId As String
    Private _ShowLastSavePLLabel As Boolean = False
    Public Property ShowLastSavePLLabel() As Boolean
        Get
            Return _ShowLastSavePLLabel
        End Get
        Set(ByVal Value As Boolean)
            _ShowLastSavePLLabel = Value
            NotifyPropertyChanged("ShowLastSavePLLabel")
        End Set
    End Property


    ''' <summary>
    ''' DateTime.MinValue means no save time. The setter hides the last-save label for it and shows
    ''' the label for any other value. ExportPltoCsv sets this to the current time after writing.
    ''' </summary>
    Private _LastSavedPLTime As DateTime = DateTime.MinValue
    Public Property LastSavedPLTime() As DateTime
        Get
            Return _LastSavedPLTime
        End Get
        Set(ByVal Value As DateTime)
            If Value = DateTime.MinValue Then
                ShowLastSavePLLabel = False
            Else
                ShowLastSavePLLabel = True
            End If
            _LastSavedPLTime = Value
            NotifyPropertyChanged("LastSavedPLTime")
        End Set
    End Property

    ''' <summary>
    ''' Most offline methods change this collection in place, by Clear followed by Add, so the bound
    ''' view stays attached. SortOfflineParticipant instead replaces it through the ParticipantList
    ''' setter.
    ''' </summary>
    Private _participantList As New ObservableCollection(Of GridParticipant)()
    Public Property ParticipantList() As ObservableCollection(Of GridParticipant)
        Get
            Return _participantList
        End Get
        Set(ByVal Value As ObservableCollection(Of GridParticipant))
            _participantList = Value
            NotifyPropertyChanged("ParticipantList")
        End Set
    End Property

    ''' <summary>
    ''' Returns the default view of whichever collection ParticipantList holds at the moment.
    ''' Replacing the collection therefore yields a different view, and the filter has to be
    ''' assigned again, as the TextSearch setter and SortOfflineParticipant do.
    ''' </summary>
    Public ReadOnly Property FilteredParticipants As ICollectionView
        Get
            Return CollectionViewSource.GetDefaultView(ParticipantList)
        End Get
    End Property

    ''' <summary>
    ''' A participant passes when the search text occurs, ignoring case, in its DisplaySN, Weight
    ''' text, FirstName, LastName or Category. An empty search matches everyone because IndexOf of
    ''' an empty string returns 0. Searching 45 keeps keypad 0000045 and anyone whose weight or
    ''' names contain 45.
    ''' </summary>
    Private Function Filter(participant As GridParticipant) As Boolean
        If TextSearch IsNot Nothing Then
            If participant.DisplaySN.IndexOf(TextSearch, StringComparison.OrdinalIgnoreCase) = -1 Then
                If participant.Weight.ToString().IndexOf(TextSearch, StringComparison.OrdinalIgnoreCase) = -1 Then
                    If participant.FirstName.IndexOf(TextSearch, StringComparison.OrdinalIgnoreCase) = -1 Then
                        If participant.LastName.IndexOf(TextSearch, StringComparison.OrdinalIgnoreCase) = -1 Then
                            If participant.Category.IndexOf(TextSearch, StringComparison.OrdinalIgnoreCase) = -1 Then
                                Return False
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return True
    End Function

    Private _TextSearch As String = String.Empty
    Public Property TextSearch() As String
        Get
            Return _TextSearch
        End Get
        Set(ByVal Value As String)
            ' The filter is assigned again on every change, before Refresh, so it is in place even
            ' if the view was recreated since the last search.
            _TextSearch = Value
            FilteredParticipants.Filter = AddressOf Filter
            FilteredParticipants.Refresh()
            NotifyPropertyChanged("TextSearch")
        End Set
    End Property

    Private _FromKeypad As String
    Public Property FromKeypad() As String
        Get
            Return _FromKeypad
        End Get
        Set(ByVal Value As String)
            _FromKeypad = Value
            NotifyPropertyChanged("FromKeypad")
        End Set
    End Property

    Private _ToKeypad As String
    Public Property ToKeypad() As String
        Get
            Return _ToKeypad
        End Get
        Set(ByVal Value As String)
            _ToKeypad = Value
            NotifyPropertyChanged("ToKeypad")
        End Set
    End Property

    Private _OnlineParticipantsTab As Boolean
    Public Property OnlineParticipantsTab() As Boolean
        Get
            Return _OnlineParticipantsTab
        End Get
        Set(ByVal Value As Boolean)
            _OnlineParticipantsTab = Value
            NotifyPropertyChanged("OnlineParticipantsTab")
        End Set
    End Property

    Private _OnlineParticipantsTabEnable As Boolean
    Public Property OnlineParticipantsTabEnable() As Boolean
        Get
            Return _OnlineParticipantsTabEnable
        End Get
        Set(ByVal Value As Boolean)
            _OnlineParticipantsTabEnable = Value
            NotifyPropertyChanged("OnlineParticipantsTabEnable")
        End Set
    End Property
    Private _OnlineSession As Boolean
    Public Property OnlineSession() As Boolean
        Get
            Return _OnlineSession
        End Get
        Set(value As Boolean)
            _OnlineSession = value
            NotifyPropertyChanged("OnlineSession")
        End Set
    End Property

    ''' <summary>
    ''' The setter raises SetOfflineSupportEvent with the new value before PropertyChanged, and
    ''' after the field is stored, so handlers of that event read the updated property.
    ''' </summary>
    Private _OfflineSupport As Boolean = False
    Public Property OfflineSupport() As Boolean
        Get
            Return _OfflineSupport
        End Get
        Set(value As Boolean)
            _OfflineSupport = value
            RaiseEvent SetOfflineSupportEvent(value)
            NotifyPropertyChanged("OfflineSupport")
        End Set
    End Property

    Private _ShowOSTooltip As Boolean = False
    Public Property ShowOSTooltip() As Boolean
        Get
            Return _ShowOSTooltip
        End Get
        Set(value As Boolean)
            _ShowOSTooltip = value
            NotifyPropertyChanged("ShowOSTooltip")
        End Set
    End Property

    Private _StayOpenOSTooltip As Boolean = False
    Public Property StayOpenOSTooltip() As Boolean
        Get
            Return _StayOpenOSTooltip
        End Get
        Set(value As Boolean)
            _StayOpenOSTooltip = value
            NotifyPropertyChanged("StayOpenOSTooltip")
        End Set
    End Property

    Private _OfflineSupportColumn As String = String.Empty
    Public Property OfflineSupportColumn() As String
        Get
            Return _OfflineSupportColumn
        End Get
        Set(value As String)
            _OfflineSupportColumn = value
            NotifyPropertyChanged("OfflineSupportColumn")
        End Set
    End Property
    ''' <summary>
    ''' Names of columns whose whole-number values get zero-padded. AddParticipant pads them to five
    ''' digits in the table, while GetParticipantList and GetHybridParticipantList pad them to seven
    ''' in Descriptors. SetOfflineSupport sets it, and it starts as Nothing.
    ''' </summary>
    Public Property NumericColumns() As List(Of String)
        Get
            Return _NumericColumns
        End Get
        Set(value As List(Of String))
            _NumericColumns = value
            NotifyPropertyChanged("NumericColumns")
        End Set
    End Property
    Private _NumericColumns As List(Of String)
    ''' <summary>
    ''' The getter returns the negation of the stored value, so assigning True reads back False and
    ''' bindings receive the inverted value.
    ''' </summary>
    Private _IsPreviewOn As Boolean
    Public Property IsPreviewOn() As Boolean
        Get
            Return Not (_IsPreviewOn)
        End Get
        Set(value As Boolean)
            _IsPreviewOn = value
            NotifyPropertyChanged("IsPreviewOn")
        End Set
    End Property
    ' This property is distinct to ElectionParticipantListViewModel(in DarkMode)
    Public Property EnableDarkMode() As String
        Get
            Return _EnableDarkMode
        End Get
        Set(ByVal Value As String)
            _EnableDarkMode = Value
            NotifyPropertyChanged("EnableDarkMode")
        End Set
    End Property
    ''' <summary>
    ''' Assigning the Boolean literal True converts it to the string "True".
    ''' </summary>
    Private _EnableDarkMode As String = True

#Region "Dynamic Columns"
    ''' <summary>
    ''' Assigning a table also sets ParticipantsOnlineCount to its row count, or to 0 for Nothing.
    ''' The count therefore follows every reassignment, including the one at the end of
    ''' AddParticipant.
    ''' </summary>
    Public Property ParticipantsData As DataTable
        Get
            Return _ParticipantsData
        End Get
        Set(value As DataTable)
            _ParticipantsData = value
            If value IsNot Nothing Then
                ParticipantsOnlineCount = _ParticipantsData.Rows.Count
            Else
                ParticipantsOnlineCount = 0
            End If
            NotifyPropertyChanged("ParticipantsData")
        End Set
    End Property
    Dim _ParticipantsData As DataTable
    Public Property ParticipantsOnlineCount() As Integer
        Get
            Return _ParticipantsOnlineCount
        End Get
        Set(value As Integer)
            _ParticipantsOnlineCount = value
            NotifyPropertyChanged("ParticipantsOnlineCount")
        End Set
    End Property
    Private _ParticipantsOnlineCount As Integer

    Public Property CategoryData() As List(Of String)
        Get
            Return _CategoryData
        End Get
        Set(value As List(Of String))
            _CategoryData = value
            NotifyPropertyChanged("CategoryData")
        End Set
    End Property
    Private _CategoryData As List(Of String)
    Public Property AllColumns() As ObservableCollection(Of String)
        Get
            Return _AllColumns
        End Get
        Set(value As ObservableCollection(Of String))
            _AllColumns = value
            NotifyPropertyChanged("AllColumns")
        End Set
    End Property

    Private _AllColumns As New ObservableCollection(Of String)
    Public Property DropDownColumns() As ObservableCollection(Of String)
        Get
            Return _DropDownColumns
        End Get
        Set(value As ObservableCollection(Of String))
            _DropDownColumns = value
            NotifyPropertyChanged("DropDownColumns")
        End Set
    End Property
    Private _DropDownColumns As New ObservableCollection(Of String)
    Public Property SelectedColumns() As ObservableCollection(Of String)
        Get
            Return _SelectedColumns
        End Get
        Set(value As ObservableCollection(Of String))
            _SelectedColumns = value
            NotifyPropertyChanged("SelectedColumns")
        End Set
    End Property
    Private _SelectedColumns As New ObservableCollection(Of String)
    Public Property ParticipantGroups() As List(Of GetParticipantListInfoViewModel)
        Get
            Return _ParticipantGroups
        End Get
        Set(value As List(Of GetParticipantListInfoViewModel))
            _ParticipantGroups = value
            NotifyPropertyChanged("ParticipantGroups")
        End Set
    End Property
    Private _ParticipantGroups As List(Of GetParticipantListInfoViewModel)

    ''' <summary>
    ''' Every assignment, even of the current id, raises GetParticipantGroup through
    ''' LoadParticipantsOfGroup. Setting this property is how a group load starts.
    ''' </summary>
    Public Property ParticipantGroupId() As Integer
        Get
            Return _ParticipantGroupId
        End Get
        Set(value As Integer)
            _ParticipantGroupId = value
            NotifyPropertyChanged("ParticipantGroupId")
            LoadParticipantsOfGroup(value)
        End Set
    End Property
    Private _ParticipantGroupId As Integer
    ''' <summary>
    ''' Set by GetOnlineParticipantGroups so that the next SetParticipantGroups selects
    ''' ResumeSessionParticipantListId instead of the first or the latest group.
    ''' SetParticipantGroups clears the flag only when it receives a non-empty group list.
    ''' </summary>
    Private ResumingSession As Boolean = False
    Private ResumeSessionParticipantListId As Integer = 0
    Public Property RefreshingGroups() As Boolean
        Get
            Return _RefreshingGroups
        End Get
        Set(value As Boolean)
            _RefreshingGroups = value
            NotifyPropertyChanged("RefreshingGroups")
        End Set
    End Property
    Private _RefreshingGroups As Boolean
    Public Property LoadingOnlineParticipants() As Boolean
        Get
            Return _LoadingOnlineParticipants
        End Get
        Set(value As Boolean)
            _LoadingOnlineParticipants = value
            NotifyPropertyChanged("LoadingOnlineParticipants")
        End Set
    End Property
    Private _LoadingOnlineParticipants As Boolean
    Private _Category As String = String.Empty
    Public Property Category() As String
        Get
            Return _Category
        End Get
        Set(value As String)
            _Category = value
            NotifyPropertyChanged("Category")
        End Set
    End Property
    Public Property SortOnlineBy() As String
        Get
            Return _SortOnlineBy
        End Get
        Set(value As String)
            _SortOnlineBy = value
            NotifyPropertyChanged("SortOnlineBy")
        End Set
    End Property
    Private _SortOnlineBy As String = String.Empty

    Public Property SortOnlineDir() As ListSortDirection
        Get
            Return _SortOnlineDir
        End Get
        Set(value As ListSortDirection)
            _SortOnlineDir = value
            NotifyPropertyChanged("SortOnlineDir")
        End Set
    End Property
    Private _SortOnlineDir As ListSortDirection = System.ComponentModel.ListSortDirection.Ascending
    Public Property SortOfflineBy() As String
        Get
            Return _SortOfflineBy
        End Get
        Set(value As String)
            _SortOfflineBy = value
            NotifyPropertyChanged("SortOfflineBy")
        End Set
    End Property
    Private _SortOfflineBy As String = String.Empty

    Public Property SortOfflineDir() As ListSortDirection
        Get
            Return _SortOfflineDir
        End Get
        Set(value As ListSortDirection)
            _SortOfflineDir = value
            NotifyPropertyChanged("SortOfflineDir")
        End Set
    End Property
    Private _SortOfflineDir As ListSortDirection = System.ComponentModel.ListSortDirection.Ascending
    Private _IsAscending As Boolean
    Public Property IsAscending() As Boolean
        Get
            Return _IsAscending
        End Get
        Set(value As Boolean)
            _IsAscending = value
            NotifyPropertyChanged("IsAscending")
        End Set
    End Property
    ''' <summary>
    ''' Categories, ColumnValues, OnlineCategoryColors and isSyncInProgress store a new value
    ''' without raising PropertyChanged, so bindings are not told when these references are
    ''' replaced. Categories is an ObservableCollection and still reports its own adds and removes.
    ''' </summary>
    Public Property Categories() As ObservableCollection(Of String)
        Get
            Return _Categories
        End Get
        Set(value As ObservableCollection(Of String))
            _Categories = value
        End Set
    End Property
    Dim _Categories As New ObservableCollection(Of String)

    ''' <summary>
    ''' Maps each online column to its distinct non-empty values; UpdateColumnValues rebuilds it.
    ''' GetAllowedGroups and the add and edit category events read it.
    ''' </summary>
    Public Property ColumnValues() As Dictionary(Of String, IEnumerable(Of String))
        Get
            Return _ColumnValues
        End Get
        Set(value As Dictionary(Of String, IEnumerable(Of String)))
            _ColumnValues = value
        End Set
    End Property
    Private _ColumnValues As Dictionary(Of String, IEnumerable(Of String))

    ''' <summary>
    ''' Maps a column name to a second map of column value to colour string. SetParticipantGroup
    ''' fills it from the group metadata. The grouping methods read it and turn the colour strings
    ''' into brushes with ColorConverter.
    ''' </summary>
    Public Property OnlineCategoryColors() As Dictionary(Of String, Dictionary(Of String, String))
        Get
            Return _OnlineCategoryColors
        End Get
        Set(value As Dictionary(Of String, Dictionary(Of String, String)))
            _OnlineCategoryColors = value
        End Set
    End Property
    Private _OnlineCategoryColors As New Dictionary(Of String, Dictionary(Of String, String))

    ''' <summary>
    ''' ParticipantsSynced sets it. ResetOnlineParticipantData consumes it, keeping SelectedColumns
    ''' once instead of clearing them, and then resets the flag.
    ''' </summary>
    Public Property isSyncInProgress() As Boolean
        Get
            Return _isSyncInProgress
        End Get
        Set(value As Boolean)
            _isSyncInProgress = value
        End Set
    End Property
    Private _isSyncInProgress As Boolean = False
#End Region

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Each command field wraps one handler in a RelayCommand. The ones written as Sub(a) or
    ''' Sub(obj) pass the command parameter on as the handler's argument.
    ''' </summary>
    Public ReadOnly Property AddKeypadRangeCmd As ICommand
        Get
            Return _AddKeypadRangeCmd
        End Get
    End Property
    Private _AddKeypadRangeCmd As New RelayCommand(Sub() AddKeypadRange_Handler())

    Public ReadOnly Property AddParticipantCmd As ICommand
        Get
            Return _addParticipantCmd
        End Get
    End Property
    Private _addParticipantCmd As New RelayCommand(Sub() AddParticipant_Handler())

    Public ReadOnly Property ExportParticipantListCmd As ICommand
        Get
            Return _ExportParticipantListCmd
        End Get
    End Property
    Private _ExportParticipantListCmd As New RelayCommand(Sub() ExportParticipantList_Handler())

    Public ReadOnly Property ImportParticipantListCmd As ICommand
        Get
            Return _ImportParticipantListCmd
        End Get
    End Property
    Private _ImportParticipantListCmd As New RelayCommand(Sub() ImportParticipantList_Handler())

    Public ReadOnly Property ClearParticipantListCmd As ICommand
        Get
            Return _ClearParticipantListCmd
        End Get
    End Property
    Private _ClearParticipantListCmd As New RelayCommand(Sub() ClearElectionParticipantListButton_Handler())

    Public ReadOnly Property DeleteParticipantCommand As ICommand
        Get
            Return _DeleteParticipantCommand
        End Get
    End Property
    Private _DeleteParticipantCommand As New RelayCommand(Sub(a) DeleteParticipantConfirmation_Handler(a))

    Public ReadOnly Property EditParticipantCommand As ICommand
        Get
            Return _EditParticipantCommand
        End Get
    End Property
    Private _EditParticipantCommand As New RelayCommand(Sub(a) EditParticipant_Handler(a))

    Public ReadOnly Property SortOfflineParticipantsCmd As ICommand
        Get
            Return _SortOfflineParticipantsCmd
        End Get
    End Property
    Private _SortOfflineParticipantsCmd As New RelayCommand(Sub(a) SortOfflineParticipants_Handler(a))

    Public ReadOnly Property SortOnlineParticipantsCmd As ICommand
        Get
            Return _SortOnlineParticipantsCmd
        End Get
    End Property
    Private _SortOnlineParticipantsCmd As New RelayCommand(Sub(a) SortOnlineParticipants_Handler(a))

    Public ReadOnly Property SaveParticipantCommand As ICommand
        Get
            Return _SaveParticipantCommand
        End Get
    End Property
    Private _SaveParticipantCommand As New RelayCommand(Sub() SaveParticipantCommand_Handler())

    Public ReadOnly Property CancelSaveParticipantCommand As ICommand
        Get
            Return _CancelSaveParticipantCommand
        End Get
    End Property
    Private _CancelSaveParticipantCommand As New RelayCommand(Sub() CancelSaveParticipantCommand_Handler())

    Public ReadOnly Property EnterKeyCmd As ICommand
        Get
            Return _enterKeyCmd
        End Get
    End Property
    Private _enterKeyCmd As New RelayCommand(Sub() EnterKeyCmd_Handler())

    Public ReadOnly Property OnlineParticipantCmd As ICommand
        Get
            Return _OnlineParticipantCmd
        End Get
    End Property
    Private _OnlineParticipantCmd As New RelayCommand(Sub() OnlineParticipantCommand_Handler())

    Public ReadOnly Property OfflineParticipantCmd As ICommand
        Get
            Return _OfflineParticipantCmd
        End Get
    End Property
    Private _OfflineParticipantCmd As New RelayCommand(Sub() OfflineParticipantCommand_Handler())

    Public ReadOnly Property CreateGroupCmd As ICommand
        Get
            Return _CreateGroupCmd
        End Get
    End Property
    Private _CreateGroupCmd As New RelayCommand(Sub(obj) CreateGroupButton_Handler(obj))

    Public ReadOnly Property AddOnlineParticipantCmd As ICommand
        Get
            Return _AddOnlineParticipantCmd
        End Get
    End Property
    Private _AddOnlineParticipantCmd As New RelayCommand(Sub(obj) AddOnlineParticipantCmd_Handler(obj))

    Public ReadOnly Property GetOnlineParticipantGroupsCmd As ICommand
        Get
            Return _GetOnlineParticipantGroupsCmd
        End Get
    End Property
    Private _GetOnlineParticipantGroupsCmd As New RelayCommand(Sub() GetOnlineParticipantGroupsCmd_Handler())

    Public ReadOnly Property SyncOnlineParticipantsCmd As ICommand
        Get
            Return _SyncOnlineParticipantsCmd
        End Get
    End Property
    Private _SyncOnlineParticipantsCmd As New RelayCommand(Sub() SyncOnlineParticipantsCmd_Handler())

    Public ReadOnly Property SortingOnline As ICommand
        Get
            Return _SortingOnline
        End Get
    End Property
    Private _SortingOnline As New RelayCommand(Sub(a) SortingOnline_Hanlder(a))

    Public ReadOnly Property SortingOffline As ICommand
        Get
            Return _SortingOffline
        End Get
    End Property
    Private _SortingOffline As New RelayCommand(Sub(a) SortingOffline_Hanlder(a))

    ''' <summary>
    ''' Online participant dictionaries added here and not yet synced.
    ''' SyncOnlineParticipantsCmd_Handler passes this same list in its event, and ParticipantsSynced
    ''' clears it. SetParticipantGroup adds its entries back into the table after each reload.
    ''' </summary>
    Public participantsToSync As New List(Of Dictionary(Of String, String))
    ''' <summary>
    ''' Loaded online participants, keyed by ParticipantUniqueId. Each value maps column names to
    ''' cell text as received, before any padding. ResetOnlineParticipantData replaces it with an
    ''' empty dictionary.
    ''' </summary>
    Public currentParticipantList As New Dictionary(Of String, Dictionary(Of String, String))
    ''' <summary>
    ''' Set by SelectLatestGroup. The next SetParticipantGroups call reads and clears it, and while
    ''' it is set that call picks the group with the newest CreatedDate.
    ''' </summary>
    Private OnLoadSelectLatestGroup As Boolean

#Region "Participant List"

    ' ElectionParticipantListControl Event Handlers
#Region "Add Keypad Range Button Handler"
    ''' <summary>
    ''' Both fields are required and must be non-zero with From below To. If CInt cannot convert
    ''' either text, the Catch shows a message asking for a valid range.
    ''' </summary>
    Public Sub AddKeypadRange_Handler()
        Try

            ' Removes any message left from an earlier attempt before validating.
            ClearData()
            Dim blFromKeypad As Boolean = Not String.IsNullOrWhiteSpace(FromKeypad)
            Dim blToKeypad As Boolean = Not String.IsNullOrWhiteSpace(ToKeypad)
            Dim KeypadFrom, KeypadTo As Integer
            If blFromKeypad AndAlso blToKeypad Then

                ' CInt throws for text that is not a number, and that exception lands in the Catch
                ' below. It also rounds decimals, so 1.6 becomes 2.
                KeypadFrom = CInt(FromKeypad)
                KeypadTo = CInt(ToKeypad)
                ' Rejects a From that is not below To, and either end equal to zero. The pairs 100
                ' and 45, 5 and 5, and 0 and 10 all show the message.
                If KeypadFrom >= KeypadTo OrElse KeypadFrom = 0 OrElse KeypadTo = 0 Then
                    ExceptionMessage = "Please enter a valid range, e.g. 1 and 100, or 45 and 220."
                    ShowExceptionMsg = True
                Else
                    AddKeypadRange(CInt(FromKeypad), CInt(ToKeypad))
                End If
            Else
                ExceptionMessage = "Please fill out BOTH fields and try again."
                ShowExceptionMsg = True
            End If
        Catch ex As Exception
            ExceptionMessage = "Please enter a valid range, e.g. 1 and 100, or 45 and 220."
            ShowExceptionMsg = True
        End Try
    End Sub

    Public Sub AddKeypadRange(ByVal startingKeypadId As Integer, ByVal endingKeypadId As Integer)
        ' Category_Color is shared by every GridParticipant. It is cleared only when the list is
        ' empty, so colours already chosen are kept, and the blank category is seeded as white.
        If _participantList.Count = 0 Then
            GridParticipant.Category_Color.Clear()
        End If
        If Not GridParticipant.Category_Color.ContainsKey("") Then
            GridParticipant.Category_Color.Add("", New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFFFF"), Color)))
        End If
        ' The range is inclusive, so 1 to 3 tries keys 1, 2 and 3. Keys already in the list are
        ' skipped, compared as strings against KeypadSerialNumber, so a range can be added over
        ' existing participants without duplicating them.
        For i As Integer = startingKeypadId To endingKeypadId
            Dim keypadId As Integer = i

            If _participantList.FirstOrDefault(Function(p) p.KeypadSerialNumber.Equals(keypadId.ToString())) Is Nothing Then
                _participantList.Add(New GridParticipant With {
                                        .KeypadSerialNumber = keypadId,
                                        .FirstName = String.Empty,
                                        .LastName = String.Empty,
                                        .Category = String.Empty,
                                        .DisplaySN = keypadId.ToString().PadLeft(_LengthOfParticipantKey, "0"c)
                                    })
            End If
        Next

        ' The list is re-sorted with the stored offline column and direction. The same collection
        ' is then cleared and refilled rather than replaced, so the view and filter bound to it
        ' stay in place.
        Dim sortedList = GetSortedParticipants(SortOfflineBy, SortOfflineDir, _participantList)

        _participantList.Clear()
        For Each participant In sortedList
            _participantList.Add(participant)
        Next

        ' Announces the new order and the change. The same pair of events ends each offline add,
        ' edit and import.
        RaiseEvent SortOfflineParticipants(SortOfflineBy, SortOfflineDir)
        RaiseEvent ParticipantsListUpdated()
    End Sub

    ''' <summary>
    ''' Hides and empties the error message. Any exception from the setters or their PropertyChanged
    ''' handlers is swallowed.
    ''' </summary>
    Public Sub ClearData()
        Try
            ShowExceptionMsg = False
            ExceptionMessage = String.Empty
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Add Participant Button Handler"
    ''' <summary>
    ''' Only raises OfflineColor; whatever handles that event does the colour work.
    ''' </summary>
    Public Sub UpdateColor_Handler()
        RaiseEvent OfflineColor()
    End Sub
    ''' <summary>
    ''' Copies the current form fields into a new GridParticipant. AddItemToElectionParticipantList
    ''' validates it, stores a copy and clears the form only when the add succeeds. On a rejected or
    ''' duplicate key the entries stay in the form for correction.
    ''' </summary>
    Private Sub AddParticipant_Handler()
        Try
            ShowExceptionMsg = False
            AddItemToElectionParticipantList(New GridParticipant With {.KeypadSerialNumber = KeypadSerialNumber, .FirstName = FirstName, .LastName = LastName, .Weight = Weight, .Category = Category})

            Dim sortedList = GetSortedParticipants(SortOfflineBy, SortOfflineDir, _participantList)

            _participantList.Clear()
            For Each participant In sortedList
                _participantList.Add(participant)
            Next

            RaiseEvent SortOfflineParticipants(SortOfflineBy, SortOfflineDir)
            RaiseEvent ParticipantsListUpdated()
            ' Raises the focus request with the KeypadSerialNumber value the form holds at this
            ' point.
            onFocusreguestedParticipant(KeypadSerialNumber)
        Catch ex As Exception
            HandleException(ex, "OpenParticipantList", True)
        End Try
    End Sub
#End Region


#Region "Delete Participant Handler"
    ''' <summary>
    ''' Deletion takes two steps: this raises a confirmation event, and DeleteParticipant does the
    ''' removal when it is called with the same object.
    ''' </summary>
    Private Sub DeleteParticipantConfirmation_Handler(participantObj As GridParticipant)
        RaiseEvent DeleteParticipantConfirmationEvent(participantObj)
    End Sub

    ''' <summary>
    ''' Any edit in progress is cancelled first, so the form cannot keep pointing at a removed
    ''' participant. If the object is not in the list, IndexOf gives -1 and ElementAt throws;
    ''' HandleException then logs it and nothing is removed.
    ''' </summary>
    Public Sub DeleteParticipant(participantObj As GridParticipant)
        Dim blNotInCategory As Boolean = True
        Try
            CancelSaveParticipantCommand_Handler()
            ShowExceptionMsg = False
            Dim indexOfParticipant = _participantList.IndexOf(participantObj)

            Dim participantCategory As String = _participantList.ElementAt(indexOfParticipant).Category
            _participantList.RemoveAt(indexOfParticipant)
            ' The removed participant's category colour is dropped only when no remaining
            ' participant uses that category. For example, deleting the last Board member removes
            ' the Board entry from Category_Color.
            For Each item As GridParticipant In _participantList
                If item.Category = participantCategory Then
                    blNotInCategory = False
                    Exit For
                End If
            Next

            If blNotInCategory Then
                GridParticipant.Category_Color.Remove(participantCategory)
            End If
            RaiseEvent ParticipantsListUpdated()

        Catch ex As Exception
            HandleException(ex, "DeleteParticipant_Handler", True)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Runs the online sort with the stored SortOnlineBy and SortOnlineDir against
    ''' currentParticipantList and ParticipantsData.
    ''' </summary>
    Public Sub SortOnlineParticipantsOnStart()
        SortOnlineParticipant(currentParticipantList)
    End Sub
    ''' <summary>
    ''' Replaces ParticipantList with a copy ordered by the stored offline sort; see
    ''' SortOfflineParticipant.
    ''' </summary>
    Public Sub SortOfflineParticipantsOnStart()
        SortOfflineParticipant(ParticipantList)
    End Sub
    ''' <summary>
    ''' Only stores the four sort settings. Nothing is re-sorted until a sort handler or one of the
    ''' OnStart methods runs.
    ''' </summary>
    Public Sub SetSorting(sortOfflineColumn As String, sortOfflineDirection As ListSortDirection, sortOnlineColumn As String, sortOnlineDirection As ListSortDirection)
        Try
            SortOfflineBy = sortOfflineColumn
            SortOfflineDir = sortOfflineDirection
            SortOnlineBy = sortOnlineColumn
            SortOnlineDir = sortOnlineDirection

        Catch ex As Exception
            HandleException(ex, "SetSorting", False)
        End Try
    End Sub
    ''' <summary>
    ''' Stores the column and direction chosen in the grid and sorts the online data. It then raises
    ''' SortOnlineParticipants with True to mark the online tab as the source.
    ''' </summary>
    Public Sub SortOnlineParticipants_Handler(sort As SortDescriptionModel)
        Try
            SortOnlineBy = sort.SortMemberPath
            SortOnlineDir = sort.SortDirection

            SortOnlineParticipant(currentParticipantList)

            RaiseEvent SortOnlineParticipants(SortOnlineBy, SortOnlineDir, True)
        Catch ex As Exception
            HandleException(ex, "SortOnlineParticipants_Handler", True)
        End Try
    End Sub
    ''' <summary>
    ''' In an online session the offline grid's sort is reported through SortOnlineParticipants,
    ''' with isOnlineTab False, instead of through SortOfflineParticipants.
    ''' </summary>
    Public Sub SortOfflineParticipants_Handler(sort As SortDescriptionModel)
        Try
            SortOfflineBy = sort.SortMemberPath
            SortOfflineDir = sort.SortDirection
            SortOfflineParticipant(ParticipantList)
            If Not OnlineSession Then
                RaiseEvent SortOfflineParticipants(SortOfflineBy, SortOfflineDir)
            Else
                RaiseEvent SortOnlineParticipants(SortOfflineBy, SortOfflineDir, False)
            End If

        Catch ex As Exception
            HandleException(ex, "SortOfflineParticipants_Handler", True)
        End Try
    End Sub


#Region "Edit Participant Handler"
    ''' <summary>
    ''' Loads the chosen participant into the form fields and keeps a reference to it for the save.
    ''' Weight goes through its setter, so a value the setter rejects leaves the previous form
    ''' weight.
    ''' </summary>
    Public Sub EditParticipant_Handler(participantObj As GridParticipant)
        Try
            ShowExceptionMsg = False
            _currentParticipant = participantObj
            FirstName = participantObj.FirstName
            LastName = participantObj.LastName
            KeypadSerialNumber = participantObj.KeypadSerialNumber
            Weight = participantObj.Weight
            Category = participantObj.Category
            ShowParticipanEditButton = True
            OperationInProgress = Operation.Edit
        Catch ex As Exception
            HandleException(ex, "EditParticipant_Handler", True)
        End Try
    End Sub
    ''' <summary>
    ''' Gives every category used in the list a colour entry. Missing ones get white, and existing
    ''' colours are left untouched.
    ''' </summary>
    Public Sub UpdateCategories()
        For Each item As GridParticipant In _participantList
            If Not GridParticipant.Category_Color.ContainsKey(item.Category) Then
                GridParticipant.Category_Color.Add(item.Category, New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFFFF"), Color)))
            End If
        Next
    End Sub
    ''' <summary>
    ''' OperationInProgress returns to Add even when UpdateItemToElectionParticipantList turned the
    ''' input down, so a following Enter adds instead of saving.
    ''' </summary>
    Private Sub SaveParticipantCommand_Handler()
        Try
            ShowExceptionMsg = False
            UpdateItemToElectionParticipantList()
            OperationInProgress = Operation.Add
            Dim blAdd As Boolean = True
            'Add Category
            For Each participant As GridParticipant In _participantList
                If Not GridParticipant.Category_Color.ContainsKey(participant.Category) Then
                    GridParticipant.Category_Color.Add(participant.Category, New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFFFF"), Color)))
                    Exit For
                End If
            Next

            'Remove unused category
            For Each item As KeyValuePair(Of String, SolidColorBrush) In GridParticipant.Category_Color
                blAdd = True
                For Each participant As GridParticipant In _participantList
                    If participant.Category = item.Key Then
                        blAdd = False
                        Exit For
                    End If
                Next
                If blAdd Then
                    GridParticipant.Category_Color.Remove(item.Key)
                    Exit For
                End If
            Next


            ' Same re-sort and in-place refill as the other offline changes.
            Dim sortedList = GetSortedParticipants(SortOfflineBy, SortOfflineDir, _participantList)

            _participantList.Clear()
            For Each participant In sortedList
                _participantList.Add(participant)
            Next

            RaiseEvent SortOfflineParticipants(SortOfflineBy, SortOfflineDir)
            RaiseEvent ParticipantsListUpdated()
        Catch ex As Exception
            HandleException(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Leaves edit mode: hides the edit button, empties the form and drops the edit reference.
    ''' </summary>
    Public Sub CancelSaveParticipantCommand_Handler()
        Try
            ShowParticipanEditButton = False
            clearAddControls()
            OperationInProgress = Operation.Add
        Catch ex As Exception
            HandleException(ex, "", True)
        End Try
    End Sub

#End Region

#Region "EnterKeyCmd Handler"
    ''' <summary>
    ''' The Enter key acts on OperationInProgress. Exceptions are swallowed here, and both target
    ''' handlers catch their own.
    ''' </summary>
    Private Sub EnterKeyCmd_Handler()
        Try
            Select Case OperationInProgress
                Case Operation.Add
                    AddParticipant_Handler()
                Case Operation.Edit
                    SaveParticipantCommand_Handler()
            End Select
        Catch ex As Exception
        End Try
    End Sub
#End Region
#Region "Import Export Participant List"


    ''' <summary>
    ''' The message is cleared first so only this import's result shows.
    ''' ImportParticipantListFromFile sets ExceptionMessage, and this handler displays it when the
    ''' import reports failure.
    ''' </summary>
    Private Sub ImportParticipantList_Handler()
        Try
            ExceptionMessage = String.Empty
            ShowExceptionMsg = False
            Dim filename As String = ImportExportFileHelper.PromptUserToImportFile(PL_FILE_EXT, PL_FILE_FILTER)
            If Not ImportParticipantListFromFile(filename) Then
                ShowExceptionMsg = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the offline list with the rows of a CSV file whose fields run KeypadID, Weight,
    ''' First, Last, Category, and only the first two are required. It returns False with
    ''' ExceptionMessage set when any row was turned down or the file could not be used. Rows
    ''' already accepted stay in the list.
    ''' </summary>
    Public Function ImportParticipantListFromFile(targetCsvFile As String) As Boolean
        Dim IsImportParticipantListSuccessfully As Boolean = True
        Dim exceptionMsg As String = String.Empty
        Try
            Dim extension As String = Path.GetExtension(targetCsvFile)
            If Not String.IsNullOrEmpty(targetCsvFile) Then
                If extension.Equals(PL_FILE_EXT) Then
                    ' The path is split at its last backslash into folder and file name for
                    ' CSVFile: C:\data\pl.csv gives C:\data and pl.csv.
                    Dim filePath As String = targetCsvFile.Substring(0, targetCsvFile.LastIndexOf("\"))
                    Dim fileName As String = targetCsvFile.Substring(targetCsvFile.LastIndexOf("\") + 1)
                    If targetCsvFile <> "" Then
                        Dim records As List(Of String) = (New CSVFile With {
                            .Path = filePath,
                            .FileName = fileName
                            }).LoadRecordsFromFile(False)
                        ' The list is emptied before the rows are read, so an import replaces
                        ' rather than merges. Because the list is then empty, the first
                        ' AddItemToElectionParticipantList call also clears Category_Color.
                        ParticipantList.Clear()

                        For Each record In records
                            Dim splitString As String() = record.Split(","c)
                            If splitString.Count > 1 Then
                                ' Example row 0042,1.5,Ann,Lee,Board gives key 42, DisplaySN
                                ' 0000042 and Weight 1.5, and fields past the fifth are ignored.
                                ' CDec throws on a non-numeric weight. That ends the whole import
                                ' in the Catch below, with later rows unread and no sort or events
                                ' raised.
                                Dim newParticipant = New GridParticipant() With {
                                    .KeypadSerialNumber = splitString(0).TrimStart("0"c),
                                    .DisplaySN = splitString(0).PadLeft(_LengthOfParticipantKey, "0"c),
                                    .Weight = CDec(splitString(1)),
                                    .FirstName = If(splitString.Count > 2, splitString(2), String.Empty),
                                    .LastName = If(splitString.Count > 3, splitString(3), String.Empty),
                                    .Category = If(splitString.Count > 4, splitString(4), String.Empty)
                                    }
                                Dim participant As GridParticipant = newParticipant
                                ' A key made only of zeros or spaces, such as 000, becomes empty,
                                ' so the row is turned down with the missing-information message
                                ' and the loop goes on. Duplicate keys and the Default category
                                ' are handled inside AddItemToElectionParticipantList and do not
                                ' mark the import as failed.
                                If (Not String.IsNullOrWhiteSpace(participant.KeypadSerialNumber.Trim().TrimStart("0"c))) Then
                                    AddItemToElectionParticipantList(participant)
                                Else
                                    exceptionMsg = EXCEPTION_MSG_MISSING_PL_INFO
                                    IsImportParticipantListSuccessfully = False
                                End If
                            Else
                                ' exceptionMsg keeps only the latest rejection, so a later bad row
                                ' overwrites the message of an earlier one.
                                If record <> String.Empty Then 'Displays exception only when there's content in the row. Empty rows are not considered as exception
                                    exceptionMsg = EXCEPTION_MSG_INVALID_PL
                                    IsImportParticipantListSuccessfully = False
                                End If
                            End If
                        Next
                        Dim sortedList = GetSortedParticipants(SortOfflineBy, SortOfflineDir, _participantList)

                        _participantList.Clear()
                        For Each participant In sortedList
                            _participantList.Add(participant)
                        Next

                        RaiseEvent SortOfflineParticipants(SortOfflineBy, SortOfflineDir)
                        RaiseEvent ParticipantsListUpdated()
                    End If
                Else
                    ' Reached for any extension other than exactly .csv.
                    exceptionMsg = "Invalid File"
                    IsImportParticipantListSuccessfully = False
                End If
            Else
                exceptionMsg = "No File Imported"
                IsImportParticipantListSuccessfully = False
            End If
        Catch
            ' Any exception, including a bad weight or a failed read, is reported with the
            ' missing-information message.
            exceptionMsg = EXCEPTION_MSG_MISSING_PL_INFO
            IsImportParticipantListSuccessfully = False
        End Try
        ExceptionMessage = exceptionMsg
        Return IsImportParticipantListSuccessfully
    End Function

    ''' <summary>
    ''' Orders a snapshot of the participants by one known column name and direction, and any other
    ''' name, empty included, falls back to DisplaySN. Sorting DisplaySN as text keeps numeric order
    ''' because keys share one padded width: 0000009 comes before 0000010.
    ''' </summary>
    Private Function GetSortedParticipants(sortOfflineBy As String, sortOfflineDir As ListSortDirection, participants As ObservableCollection(Of GridParticipant)) As List(Of GridParticipant)
        Select Case sortOfflineBy
            Case "DisplaySN"
                If (sortOfflineDir = ListSortDirection.Ascending) Then
                    Return participants.OrderBy(Function(p) (p.DisplaySN)).ToList()
                Else
                    Return participants.OrderByDescending(Function(p) (p.DisplaySN)).ToList()
                End If
            Case "Weight"
                If (sortOfflineDir = ListSortDirection.Ascending) Then
                    Return participants.OrderBy(Function(p) (p.Weight)).ToList()
                Else
                    Return participants.OrderByDescending(Function(p) (p.Weight)).ToList()
                End If
            Case "FirstName"
                If (sortOfflineDir = ListSortDirection.Ascending) Then
                    Return participants.OrderBy(Function(p) (p.FirstName)).ToList()
                Else
                    Return participants.OrderByDescending(Function(p) (p.FirstName)).ToList()
                End If
            Case "LastName"
                If (sortOfflineDir = ListSortDirection.Ascending) Then
                    Return participants.OrderBy(Function(p) (p.LastName)).ToList()
                Else
                    Return participants.OrderByDescending(Function(p) (p.LastName)).ToList()
                End If
            Case "Category"
                If (sortOfflineDir = ListSortDirection.Ascending) Then
                    Return participants.OrderBy(Function(p) (p.Category)).ToList()
                Else
                    Return participants.OrderByDescending(Function(p) (p.Category)).ToList()
                End If
            Case Else
                If (sortOfflineDir = ListSortDirection.Ascending) Then
                    Return participants.OrderBy(Function(p) (p.DisplaySN)).ToList()
                Else
                    Return participants.OrderByDescending(Function(p) (p.DisplaySN)).ToList()
                End If
        End Select
    End Function

    ''' <summary>
    ''' Only raises the confirmation event; ClearParticipants does the clearing.
    ''' </summary>
    Private Sub ClearElectionParticipantListButton_Handler()
        RaiseEvent ClearParticipantsConfirmationEvent()
    End Sub
    ''' <summary>
    ''' Writes ParticipantList to a CSV the user picks, one row per participant as DisplaySN,
    ''' Weight, First, Last, Category, the same field order the import reads. Exported keys keep
    ''' their zero padding, and importing them again strips it, so a round trip keeps the same keys.
    ''' </summary>
    Private Sub ExportParticipantList_Handler()
        Try
            Dim filePath As String = ImportExportFileHelper.PromptUserToExportFile("Participants", PL_FILE_EXT, PL_FILE_FILTER)
            Dim directoryPath As String = filePath.Substring(0, filePath.LastIndexOf("\"))
            Dim fileName As String = filePath.Substring(filePath.LastIndexOf("\") + 1)

            If filePath <> "" Then
                Try
                If (File.Exists(filePath)) Then
                    File.Delete(filePath)
                End If

                Dim resultFile As New CSVFile With {
                    .Path = directoryPath,
                    .FileName = fileName
                }
                For Each item In ParticipantList
                    resultFile.Records.Add(item.DisplaySN & "," & item.Weight & "," & item.FirstName & "," & item.LastName & "," & item.Category)
                Next
                resultFile.SaveRecordsAsFile(True)
                Catch ex As Exception
                    HandleException(ex, "ExportParticipantList_Handler", False)
                    RaiseEvent ShowToastMessage("The participant list could not be exported.", "Error", 5000)
                End Try
            End If

        Catch ex As Exception
        End Try
    End Sub
#End Region

#End Region

#Region "Manage Online Participants"
    ''' <summary>
    ''' Switches tabs by setting OnlineParticipantsTab only; no data is loaded here.
    ''' </summary>
    Private Sub OnlineParticipantCommand_Handler()
        OnlineParticipantsTab = True
    End Sub

    Private Sub OfflineParticipantCommand_Handler()
        OnlineParticipantsTab = False
    End Sub

    Private Sub CreateGroupButton_Handler(obj As Object)
        RaiseEvent CreateParticipantGroupEvent()
    End Sub

    ''' <summary>
    ''' Raises AddOnlineParticipantEvent first and only then copies OfflineSupportColumn to
    ''' AddOnlineParticipantPopup, so handlers of the event run before that value is set.
    ''' </summary>
    Private Sub AddOnlineParticipantCmd_Handler(obj As Object)
        RaiseEvent AddOnlineParticipantEvent()
        AddOnlineParticipantPopup.OfflineSupportColumn = OfflineSupportColumn
    End Sub
    ''' <summary>
    ''' Starts a group refresh. RefreshingGroups stays True until SetParticipantGroups receives the
    ''' result.
    ''' </summary>
    Public Sub GetOnlineParticipantGroupsCmd_Handler()
        _LogerTest.LogInformation("GetOnlineParticipantGroupsCmd_Handler()", "Start")
        RefreshingGroups = True
        RaiseEvent GetParticipantGroups()
        _LogerTest.LogInformation("GetOnlineParticipantGroupsCmd_Handler()", "End")
    End Sub

    ''' <summary>
    ''' Resume variant: it records the list id to reselect, so SetParticipantGroups selects it
    ''' instead of the first or latest group.
    ''' </summary>
    Public Sub GetOnlineParticipantGroups(participantListId As Integer)
        _LogerTest.LogInformation("GetOnlineParticipantGroups()", "Start")
        RefreshingGroups = True
        ResumingSession = True
        ResumeSessionParticipantListId = participantListId
        RaiseEvent GetParticipantGroups()
        _LogerTest.LogInformation("GetOnlineParticipantGroups()", "End")
    End Sub

    ''' <summary>
    ''' Sends the selected group id and the live participantsToSync list. ParticipantsSynced clears
    ''' that list once the sync is reported done.
    ''' </summary>
    Private Sub SyncOnlineParticipantsCmd_Handler()
        RaiseEvent SyncOnlineParticipants(ParticipantGroupId, participantsToSync)
    End Sub

    ''' <summary>
    ''' Marks loading and asks for the group's participants. SetParticipantGroup clears the flag
    ''' when the data arrives.
    ''' </summary>
    Private Sub LoadParticipantsOfGroup(value As Integer)
        _LogerTest.LogInformation("LoadParticipantsOfGroup()", "Start")
        LoadingOnlineParticipants = True
        RaiseEvent GetParticipantGroup(value)
        _LogerTest.LogInformation("LoadParticipantsOfGroup()", "End")
    End Sub

#Region "Sorting Event Handler"
    ''' <summary>
    ''' Only the column is recorded from the grid event. Direction is set separately, through the
    ''' SortDescriptionModel handlers or SetSorting, and the offline handler below works the same
    ''' way.
    ''' </summary>
    Private Sub SortingOnline_Hanlder(args As DataGridSortingEventArgs)
        SortOnlineBy = args.Column.SortMemberPath
    End Sub
    Private Sub SortingOffline_Hanlder(args As DataGridSortingEventArgs)
        SortOfflineBy = args.Column.SortMemberPath
    End Sub
#End Region

#End Region

#Region "Backend Functionalities"
    Protected Overridable Sub onFocusreguestedParticipant(ByVal propertyname As String)
        RaiseEvent FocusreguestedParticipant(Me, New FocusRequestEventArgs(propertyname))
    End Sub

    ''' <summary>
    ''' Resets every form field, and Weight goes back to "1" through its setter. The message text is
    ''' emptied, but ShowExceptionMsg is left as it is.
    ''' </summary>
    Private Sub clearAddControls()
        Try
            FirstName = String.Empty
            LastName = String.Empty
            KeypadSerialNumber = String.Empty
            _currentParticipant = Nothing
            ExceptionMessage = String.Empty
            Weight = 1
            Category = String.Empty
        Catch ex As Exception
            HandleException(ex, "clearAddControls()", True)
        End Try
    End Sub

#End Region

#Region "Election Participant List"
    ''' <summary>
    ''' Adds a copy of the given participant, not the object itself, after normalising its key.
    ''' Surrounding spaces and leading zeros are removed: " 00123" is stored as 123 with DisplaySN
    ''' 0000123. A key already in the list is skipped without a message and the form stays filled.
    ''' </summary>
    Private Sub AddItemToElectionParticipantList(participant As GridParticipant)
        Try
            ' When the list is empty the shared colour map is cleared, so colours from a previous
            ' list do not carry over.
            If _participantList.Count = 0 Then
                GridParticipant.Category_Color.Clear()

            End If
            ' A category named Default is refused with a toast and nothing is added.
            If participant.Category = "Default" Then
                RaiseEvent ShowToastMessage("Default is not a valid category name.", "Error", 5000)
            Else
                Dim newKeypadSerialNumber As String = participant.KeypadSerialNumber.Trim().TrimStart("0"c)

                If (Not String.IsNullOrWhiteSpace(newKeypadSerialNumber)) Then
                    If Not _participantList.Any(Function(f) f.KeypadSerialNumber = newKeypadSerialNumber) Then
                        _participantList.Add(New GridParticipant() _
                                      With {.FirstName = participant.FirstName,
                                              .LastName = participant.LastName,
                                              .FN = participant.FN,
                                              .LN = participant.LN,
                                              .KeypadSerialNumber = newKeypadSerialNumber,
                                              .DisplaySN = newKeypadSerialNumber.PadLeft(_LengthOfParticipantKey, "0"c),
                                              .Weight = participant.Weight,
                                              .Category = participant.Category})
                        ' A new category starts white until a colour is chosen through
                        ' SaveCategory. It is also recorded in Categories.
                        If Not GridParticipant.Category_Color.ContainsKey(participant.Category) Then
                            GridParticipant.Category_Color.Add(participant.Category, New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFFFF"), Color)))
                        End If
                        AddCategory(participant.Category)
                        clearAddControls()
                    End If
                Else
                    ExceptionMessage = "Please enter valid participant"
                    ShowExceptionMsg = True
                End If
            End If

        Catch ex As Exception
            HandleException(ex, "AddItemToElectionParticipantList()", True)
        End Try
    End Sub
    ''' <summary>
    ''' Saves the form into _currentParticipant, so EditParticipant_Handler must have run first. The
    ''' key may stay the same or change to one no other participant has. If it clashes, nothing
    ''' changes and no message is shown, and an empty key restores the form from the participant and
    ''' shows an error.
    ''' </summary>
    Private Sub UpdateItemToElectionParticipantList()
        Try

            Dim newKeypadSerialNumber As String = KeypadSerialNumber.Trim().TrimStart("0"c)

            If (Not String.IsNullOrWhiteSpace(newKeypadSerialNumber)) Then
                If Not Category = "Default" Then
                    ' For example, when editing key 42, typing 0042 normalises back to 42 and
                    ' passes the first test. Typing 43 passes only if no participant already has
                    ' key 43.
                    If _currentParticipant.KeypadSerialNumber = newKeypadSerialNumber OrElse Not _participantList.Any(Function(f) f.KeypadSerialNumber = newKeypadSerialNumber) Then
                        _currentParticipant.FirstName = FirstName
                        _currentParticipant.KeypadSerialNumber = newKeypadSerialNumber
                        _currentParticipant.DisplaySN = newKeypadSerialNumber.PadLeft(_LengthOfParticipantKey, "0"c)
                        _currentParticipant.LastName = LastName
                        _currentParticipant.Weight = Weight
                        _currentParticipant.Category = Category
                        AddCategory(Category)
                        ShowParticipanEditButton = False
                        clearAddControls()
                    End If
                Else
                    RaiseEvent ShowToastMessage("Default is not a valid category", "Not Allowed Category", 5000)
                End If
            Else
                FirstName = _currentParticipant.FirstName
                KeypadSerialNumber = _currentParticipant.KeypadSerialNumber
                LastName = _currentParticipant.LastName
                Weight = _currentParticipant.Weight
                Category = _currentParticipant.Category
                ExceptionMessage = "Please enter valid participant"
                ShowExceptionMsg = True
            End If
        Catch ex As Exception
            HandleException(ex, "AddItemToElectionParticipantList()", True)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the whole colour map with the given one, so categories missing from it lose their
    ''' colour. It then raises the events for saving and for refreshing the list.
    ''' </summary>
    Public Sub SaveCategory(d As Dictionary(Of String, SolidColorBrush))
        GridParticipant.Category_Color.Clear()
        For Each item As KeyValuePair(Of String, SolidColorBrush) In d
            GridParticipant.Category_Color.Add(item.Key, item.Value)
        Next
        RaiseEvent SaveOflineCategory()
        RaiseEvent ParticipantsListUpdated()
    End Sub
    ''' <summary>
    ''' Categories feeds GetAllowedGroups for the offline list. Names are deduplicated ignoring
    ''' case, so with Board present, board is not added again, and empty names are skipped.
    ''' </summary>
    Private Sub AddCategory(categoryName As String)
        If Not String.IsNullOrEmpty(categoryName) Then
            ' Check if the category already exists in the list (case-insensitive)
            If Not _Categories.Contains(categoryName, StringComparer.OrdinalIgnoreCase) Then
                _Categories.Add(categoryName)
            End If
        End If
    End Sub
#Region "Logging and Exceptions handling"
    ''' <summary>
    ''' Raises PropertyChanged on the calling thread. The notifying setters in this class all go
    ''' through here.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Failures inside the logger are swallowed so that exception handling itself cannot throw.
    ''' </summary>
    Private Sub LogExceptionOnly(ByVal TargetException As Exception,
                         ByVal ContextMessage As String)
        Try
            _LogerTest.LogException(ContextMessage, TargetException)
        Catch e As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Resets any override cursor on the UI thread, then logs. Off the UI thread the reset is
    ''' queued with BeginInvoke. With no running Application there is no dispatcher, so only the
    ''' logging happens, and nothing is shown to the user.
    ''' </summary>
    Private Sub HandleException(ByVal TargetException As Exception,
                                ByVal ContextMessage As String,
                                ByVal IsFatal As Boolean)
        Try
            Dim uiAction As Action = Sub()
                                         Mouse.OverrideCursor = Nothing
                                     End Sub

            Dim dispatcher = Application.Current?.Dispatcher

            If dispatcher IsNot Nothing Then
                If dispatcher.CheckAccess() Then
                    uiAction.Invoke()
                Else
                    dispatcher.BeginInvoke(uiAction)
                End If
            End If


            LogExceptionOnly(TargetException, ContextMessage)
        Catch e As Exception
            'this should never happen... but not sure how to recover in this unlikely occasion
        End Try


    End Sub


    ''' <summary>
    ''' Writes KeypadSerialNumber, FirstName and LastName for each participant, without weight or
    ''' category, creating the folder first. Here the folder part keeps its trailing backslash. On
    ''' success LastSavedPLTime becomes now, which shows the last-save label.
    ''' </summary>
    Private Sub ExportPltoCsv(filePath As String)
        Try
            Dim directoryPath As String = filePath.Substring(0, filePath.LastIndexOf("\") + 1)
            Dim fileName As String = filePath.Substring(filePath.LastIndexOf("\") + 1)

            If Not String.IsNullOrWhiteSpace(filePath) Then
                Dim plCsv As New CSVFile() With {
                    .Path = directoryPath
                }
                ImportExportFileHelper.CreateDirectoryPath(directoryPath)
                plCsv.FileName = fileName
                For Each participant In _participantList
                    plCsv.Records.Add(participant.KeypadSerialNumber & "," & participant.FirstName & "," & participant.LastName)
                Next
                plCsv.SaveRecordsAsFile(False)
                LastSavedPLTime = Now()
            End If
        Catch ex As Exception
            HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try
    End Sub
#End Region
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Empties the offline list, its categories and the shared colour map, and hides the message.
    ''' Online data is left as it is.
    ''' </summary>
    Public Sub ClearParticipants()
        ParticipantList.Clear()
        Categories.Clear()
        GridParticipant.Category_Color.Clear()
        ClearData()
    End Sub


    ''' <summary>
    ''' Queues the participant for the next sync unless this same dictionary instance is already
    ''' queued. List.Contains falls back to reference equality for Dictionary, so an equal but
    ''' separate dictionary is queued again. The participant is then shown as a table row.
    ''' </summary>
    Public Sub AddOnlineParticipant(participant As Dictionary(Of String, String))
        If Not participantsToSync.Contains(participant) Then
            participantsToSync.Add(participant)
        End If
        AddParticipant(participant)
        RaiseEvent UpdateAddEditCategoryUserControl(participant)
    End Sub

    ''' <summary>
    ''' Adds one online participant as a row of ParticipantsData, adding columns as new keys appear.
    ''' ParticipantsData must not be Nothing, and ResetOnlineParticipantData provides a fresh table.
    ''' </summary>
    Public Sub AddParticipant(participant As Dictionary(Of String, String))
        If participant IsNot Nothing Then
            ' TempColumn is the scratch column SortDataTable fills with sort keys, so it has to
            ' exist before any sort. It is not added to AllColumns, so it is never offered as a
            ' column.
            If Not ParticipantsData.Columns.Contains("TempColumn") Then
                ParticipantsData.Columns.Add("TempColumn")
            End If 'For shuffle
            For Each keyvalue In participant
                Dim key As String = keyvalue.Key
                If Not ParticipantsData.Columns.Contains(key) Then
                    AllColumns.Add(key)
                    ParticipantsData.Columns.Add(key)
                End If
            Next
            ' Weight is moved back to index 0 after every add, so columns added later never push
            ' it aside.
            If ParticipantsData.Columns.Contains("Weight") Then
                ParticipantsData.Columns("Weight").SetOrdinal(0)
            End If

            ' With offline support, Keypad ID is moved to position AllColumns.Count - 1. The table
            ' also holds TempColumn, which AllColumns lacks, so that position counts one less than
            ' the table's columns.
            If OfflineSupport AndAlso ParticipantsData.Columns.Contains("Keypad ID") Then
                With ParticipantsData.Columns("Keypad ID")
                    .Caption = "Keypad ID"
                    .SetOrdinal(AllColumns.Count - 1)
                End With
            End If

            ' The dropdown offers every column except the two key columns.
            DropDownColumns = New ObservableCollection(Of String)(AllColumns.Except({"Keypad ID", "KeypadSerialNumber"}))

            Dim row As New List(Of String)
            For Each col As DataColumn In ParticipantsData.Columns
                Dim cellValue As String = String.Empty
                ' Whole-number text is zero-padded for display. In a numeric column or Keypad ID,
                ' 42 becomes 00042, and in Weight, 2 becomes 002. Text such as 1.5 or Ann stays as
                ' it is, keys this participant lacks give an empty cell, and
                ' currentParticipantList keeps the unpadded text.
                If participant.TryGetValue(col.ColumnName, cellValue) Then
                    Dim value As Integer
                    If Integer.TryParse(cellValue, value) Then
                        If NumericColumns.Contains(col.ColumnName) OrElse col.ColumnName = "Keypad ID" Then
                            cellValue = value.ToString("D5")
                        ElseIf col.ColumnName = "Weight" Then
                            cellValue = value.ToString("D3")
                        End If
                    End If
                    row.Add(cellValue)
                Else
                    row.Add(String.Empty)
                End If
            Next
            ' Cells are added in column order, so values line up with the reordered columns. The
            ' table is then copied in its DefaultView order and reassigned through the property,
            ' which updates ParticipantsOnlineCount and notifies bindings.
            ParticipantsData.Rows.Add(row.ToArray())
            ParticipantsData = ParticipantsData.DefaultView.ToTable()
        End If
    End Sub
    ''' <summary>
    ''' Setting OfflineSupport also raises SetOfflineSupportEvent. SetParticipantGroup renames the
    ''' column named here to Keypad ID.
    ''' </summary>
    Public Sub SetOfflineSupport(IsEnabled As Boolean, ColumnName As String, _NumericColumns As List(Of String))
        OfflineSupport = IsEnabled
        OfflineSupportColumn = ColumnName
        NumericColumns = _NumericColumns
    End Sub

    ''' <summary>
    ''' Receives the group list asked for by GetParticipantGroups. The group to load is chosen in
    ''' order: the resume id; else the newest by CreatedDate when SelectLatestGroup asked for it;
    ''' else the first group. Assigning ParticipantGroupId starts the load.
    ''' </summary>
    Public Sub SetParticipantGroups(groups As List(Of GetParticipantListInfoViewModel))
        _LogerTest.LogInformation("SetParticipantGroups()", "Start")
        RefreshingGroups = False
        ParticipantGroups = groups

        If ParticipantGroups IsNot Nothing AndAlso ParticipantGroups.Count > 0 Then
            If ResumingSession Then
                ParticipantGroupId = ResumeSessionParticipantListId
                ResumingSession = False
            ElseIf OnLoadSelectLatestGroup Then
                ParticipantGroupId = ParticipantGroups.OrderByDescending(Function(g) g.CreatedDate).First().ParticipantListId
            Else
                ParticipantGroupId = ParticipantGroups.First().ParticipantListId
            End If
        End If
        ' A latest-group request covers one reply only, even when that reply was an empty list.
        OnLoadSelectLatestGroup = False
        _LogerTest.LogInformation("SetParticipantGroups()", "End")
    End Sub

    ''' <summary>
    ''' Receives a loaded online group and rebuilds all online state from it: the table,
    ''' currentParticipantList, column values and colour maps. It then raises events so dependent
    ''' controls reinitialise.
    ''' </summary>
    Public Sub SetParticipantGroup(group As GetParticipantListViewModel, groupMetadata As List(Of ParticipantListMetaDataViewModel), clearSelectedName As Boolean)
        Try
            _LogerTest.LogInformation("SetParticipantGroup()", "Start")
            LoadingOnlineParticipants = False

            ' Clears the previous group's table, columns and loaded participants. SelectedColumns
            ' is cleared too when clearSelectedName is True, except right after a sync.
            ResetOnlineParticipantData(clearSelectedName)
            ' All rows that share a ParticipantUniqueId become one dictionary holding only the
            ' operator-visible keys. The key equal to OfflineSupportColumn is renamed "Keypad
            ' ID". If two keys end up as "Keypad ID", ToDictionary throws the duplicate-key
            ' ArgumentException handled below.
            Dim data = group.ParticipantListData.GroupBy(Function(p) p.ParticipantUniqueId).
                Select(Function(g)
                           Dim participantData As Dictionary(Of String, String) = g.Where(Function(i) i.IsOperatorVisible).
                               ToDictionary(Function(i) If(Not String.IsNullOrEmpty(OfflineSupportColumn) AndAlso i.Key = OfflineSupportColumn, "Keypad ID", i.Key), Function(i) i.Value)
                           ' Weight comes from the first row's WeightedResponse and
                           ' KeypadSerialNumber from ParticipantUniqueId, overwriting any visible
                           ' keys with those names.
                           participantData("Weight") = g.First().WeightedResponse
                           participantData("KeypadSerialNumber") = g.Key
                           Return New With {.Key = g.Key, .Data = participantData}
                       End Function)

            ' The query above runs lazily during this loop, so a duplicate-key error surfaces
            ' here, after earlier participants have already been added.
            For Each participant In data
                AddParticipant(participant.Data)
                currentParticipantList(participant.Key) = participant.Data
            Next
            ' Queued participants not yet synced are shown again after the reload. They go into
            ' the table only, not into currentParticipantList.
            For Each participant In participantsToSync
                AddParticipant(participant)
            Next
            ' Builds a map of column to a map of value to colour from the metadata. Two metadata
            ' entries with the same column and value make ToDictionary throw.
            OnlineCategoryColors = groupMetadata.GroupBy(Function(x) x.Key).ToDictionary(Function(x) x.Key, Function(x) x.ToDictionary(Function(y) y.Value, Function(y) y.CategoryColor))


            ' ColumnValues and CategoryData are rebuilt before the initialise events, which hand
            ' them to listeners.
            UpdateColumnValues()
            UpdateCategoryData()
            RaiseEvent ParticipantGroupSet()
            RaiseEvent InitializeAddEditCategoryEvent(AllColumns.ToList, ColumnValues, OnlineCategoryColors)
            RaiseEvent InitializeAddParticipantEvent(AllColumns.ToList, ColumnValues, OnlineCategoryColors)
            ' ParticipantsData is sorted last, once all rows, queued ones included, are in.
            SortDataTable(ParticipantsData)
            _LogerTest.LogInformation("SetParticipantGroup()", "End")
        Catch ex As Exception
            ' The test compares the message text, so any duplicate-key ArgumentException raised in
            ' this Try shows this toast. Other failures are logged.
            If ex.Message = "An item with the same key has already been added." Then
                RaiseEvent ShowToastMessage("Due to constraints, you cannot select another column for offline support" & vbNewLine & "when a column named 'Keypad ID' already exists.", "Validation Error!", 5000)
            Else
                HandleException(ex, "SetParticipantGroup", True)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Example: participants {Team: A}, {Team: A} and {Team: empty} give Team mapped to A only.
    ''' Queued and loaded participants both count, and values are taken as stored, without the
    ''' table's padding.
    ''' </summary>
    Public Sub UpdateColumnValues()
        ColumnValues = participantsToSync.Concat(currentParticipantList.Values).
            SelectMany(Function(dic) dic).
            GroupBy(Function(kv) kv.Key).
            ToDictionary(
                Function(g) g.Key,
                Function(g) g.Select(Function(kv) kv.Value).Where(Function(i) Not String.IsNullOrEmpty(i)).Distinct()
            )
    End Sub

    ''' <summary>
    ''' Lists the columns that have colour metadata, in OnlineCategoryColors key order.
    ''' </summary>
    Public Sub UpdateCategoryData()
        CategoryData = OnlineCategoryColors.Keys.ToList()
    End Sub

    ''' <summary>
    ''' Sync handshake: ParticipantsSynced sets isSyncInProgress, and the next reset with
    ''' clearSelectedName True keeps the selected name columns once and clears the flag. The new
    ''' DataTable goes through the property, so ParticipantsOnlineCount drops to 0.
    ''' </summary>
    Public Sub ResetOnlineParticipantData(clearSelectedName As Boolean)
        If clearSelectedName Then
            If Not isSyncInProgress Then
                SelectedColumns.Clear()
            Else
                isSyncInProgress = False
            End If
        End If
        currentParticipantList = New Dictionary(Of String, Dictionary(Of String, String))
        ParticipantsData = New DataTable
        AllColumns.Clear()
    End Sub

    ''' <summary>
    ''' Marks the next SetParticipantGroups call to pick the newest group, then starts the refresh.
    ''' </summary>
    Public Sub SelectLatestGroup()
        OnLoadSelectLatestGroup = True
        GetOnlineParticipantGroupsCmd_Handler()
    End Sub

    ''' <summary>
    ''' After a sync the queue is emptied and the current group reloaded, and isSyncInProgress makes
    ''' that reload keep SelectedColumns.
    ''' </summary>
    Public Sub ParticipantsSynced()
        participantsToSync.Clear()
        isSyncInProgress = True
        LoadParticipantsOfGroup(ParticipantGroupId)
    End Sub

    ''' <summary>
    ''' Builds GridParticipant objects for consumers. In an online session there is one per loaded
    ''' participant in currentParticipantList, and queued participants are not included. Otherwise
    ''' the offline list goes through GridParticipant.CloneList.
    ''' </summary>
    Public Function GetParticipantList() As List(Of GridParticipant)
        _LogerTest.LogInformation("GetParticipantList()", "Start")
        Dim participants As New List(Of GridParticipant)
        Dim cellValue As String = String.Empty
        If OnlineSession Then
            For Each TempParticipant In currentParticipantList
                Dim p = New GridParticipant
                p.IsOnlineParticipant = True
                p.KeypadSerialNumber = TempParticipant.Key
                Dim weightAsString As String = String.Empty
                Dim weight As Decimal
                ' Weight is parsed with the invariant culture, so 1.5 reads as one and a half
                ' whatever the machine's locale. A missing or unparseable weight leaves the new
                ' participant's default.
                If TempParticipant.Value.TryGetValue("Weight", weightAsString) AndAlso Decimal.TryParse(weightAsString, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, weight) Then
                    p.Weight = weight
                End If
                ' The display name joins the values of SelectedColumns, while FN and LN take the
                ' first two selected columns.
                p.FirstName = GetOnlineParticipantName(TempParticipant.Value)
                Dim FNLN = GetOnlineParticipantFNAndLN(TempParticipant.Value)
                p.FN = FNLN.Item1
                p.LN = FNLN.Item2
                p.KeypadSerialNumberStr = "Online"
                For Each col In AllColumns
                    cellValue = ""
                    ' Every column in AllColumns becomes a descriptor. Numeric and Keypad ID
                    ' values are left-padded to seven characters, so 42 becomes 0000042, and empty
                    ' stays empty.
                    If TempParticipant.Value.TryGetValue(col, cellValue) AndAlso (NumericColumns.Contains(col) OrElse col = "Keypad ID") Then
                        cellValue = If(String.IsNullOrEmpty(cellValue), "", cellValue.PadLeft(7, "0"))
                    End If
                    p.Descriptors(col) = cellValue
                Next
                participants.Add(p)
            Next
        Else
            participants = GridParticipant.CloneList(_participantList.ToList())
            ' Offline participants show their key as KeypadSerialNumberStr.
            participants.ForEach(Sub(participant) participant.KeypadSerialNumberStr = participant.KeypadSerialNumber)
        End If
        _LogerTest.LogInformation("GetParticipantList()", "End")
        Return participants
    End Function

    ''' <summary>
    ''' Returns the stored dictionary for a participant key, or Nothing when the key is blank or
    ''' unknown. With join-session data, each stored key takes the Value of the first entry whose
    ''' Key contains it. The update is written into the dictionary held in currentParticipantList,
    ''' so it persists.
    ''' </summary>
    Public Function GetOnlineParticipantData(participantKey As String, getPLJoinSessionDataVM As List(Of GetPLJoinSessionDataVM)) As Dictionary(Of String, String)
        Dim onlineParticipantData As Dictionary(Of String, String) = Nothing
        Try
            If (String.IsNullOrWhiteSpace(participantKey) OrElse currentParticipantList Is Nothing) Then
                Return onlineParticipantData
            End If

            If (Not currentParticipantList.TryGetValue(participantKey, onlineParticipantData) OrElse IsNothing(onlineParticipantData)) Then
                Return Nothing
            End If

            If Not (getPLJoinSessionDataVM Is Nothing) Then
                If getPLJoinSessionDataVM.Count = 0 Then Return onlineParticipantData

                Dim listOfKeysToUpdate = New Dictionary(Of String, String)

                For Each key As String In onlineParticipantData.Keys.ToList()
                    ' Containment, not equality: stored key Team also matches an entry keyed Team
                    ' Color, and the first such entry in the list wins.
                    Dim newParticipantAttribute = getPLJoinSessionDataVM.Find(Function(k) (Not IsNothing(k)) AndAlso (Not String.IsNullOrEmpty(k.Key)) AndAlso k.Key.Contains(key))
                    If Not IsNothing(newParticipantAttribute) Then
                        listOfKeysToUpdate(key) = newParticipantAttribute.Value
                    End If
                Next

                For Each item In listOfKeysToUpdate
                    onlineParticipantData(item.Key) = item.Value
                Next
            End If
        Catch ex As Exception
            ' Errors are logged, and whatever dictionary was found so far is still returned.
            LogExceptionOnly(ex, "GetOnlineParticipantData")
        End Try


        Return onlineParticipantData
    End Function
    ''' <summary>
    ''' Returns the online participants in key order, followed by the offline list when offline
    ''' support is off; with it on, offline participants are left out. Descriptors hold only the
    ''' required columns plus Weight. The caller's list is itself modified.
    ''' </summary>
    Public Function GetHybridParticipantList(requiredCols As List(Of String)) As List(Of GridParticipant)
        _LogerTest.LogInformation("GetHybridParticipantList()", "Start")
        Dim participants As New List(Of GridParticipant)
        Dim cellValue As String = String.Empty
        Try
            If (Not (requiredCols Is Nothing)) And requiredCols.Count > 0 Then
                ' Weight is appended only to a non-empty list, and again on every call.
                requiredCols.Add("Weight")
            End If
            For Each TempParticipant In SortOnlineParticipant(currentParticipantList)
                Dim p = New GridParticipant
                p.IsOnlineParticipant = True
                p.KeypadSerialNumber = TempParticipant.Key
                Dim weightAsString As String = String.Empty
                Dim weight As Decimal
                If TempParticipant.Value.TryGetValue("Weight", weightAsString) AndAlso Decimal.TryParse(weightAsString, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, weight) Then
                    p.Weight = weight
                End If
                p.FirstName = GetOnlineParticipantName(TempParticipant.Value)
                Dim FNLN = GetOnlineParticipantFNAndLN(TempParticipant.Value)
                p.FN = FNLN.Item1
                p.LN = FNLN.Item2
                ' With offline support the keypad shown is the participant's Keypad ID value, or
                ' Online when that value is empty or absent. GetOfflineSupportKeypadId returns
                ' Nothing when no key contains Keypad ID, and Nothing equals an empty string in a
                ' Visual Basic string comparison.
                If OfflineSupport AndAlso TempParticipant.Value.Keys.Contains("Keypad ID") Then
                    p.KeypadID = GetOfflineSupportKeypadId(TempParticipant.Value)
                    p.KeypadSerialNumberStr = If(GetOfflineSupportKeypadId(TempParticipant.Value) = String.Empty, "Online", GetOfflineSupportKeypadId(TempParticipant.Value))
                Else
                    p.KeypadSerialNumberStr = "Online"
                End If

                ' SetParticipantGroup stored the offline support column under Keypad ID, so the
                ' required name is swapped to match. After the first participant the swap no
                ' longer applies, because the original name is gone.
                If OfflineSupport AndAlso requiredCols.Contains(OfflineSupportColumn) Then
                    requiredCols.Remove(OfflineSupportColumn)
                    requiredCols.Add("Keypad ID")
                End If

                For Each col In requiredCols
                    cellValue = ""
                    ' Same seven-character padding as in GetParticipantList.
                    If TempParticipant.Value.TryGetValue(col, cellValue) AndAlso (NumericColumns.Contains(col) OrElse col = "Keypad ID") Then
                        cellValue = If(String.IsNullOrEmpty(cellValue), "", cellValue.PadLeft(7, "0"))
                    End If
                    p.Descriptors(col) = cellValue
                Next
                participants.Add(p)
            Next
            If Not OfflineSupport Then
                Dim partList = GridParticipant.CloneList(_participantList.ToList())
                partList.ForEach(Sub(participant) participant.KeypadSerialNumberStr = participant.KeypadSerialNumber)
                For Each participant In partList
                    participants.Add(participant)
                Next
            End If
            _LogerTest.LogInformation("GetHybridParticipantList()", "End")
        Catch ex As Exception
            _LogerTest.LogException("GetHybridParticipantList()", ex)
            HandleException(ex, "GetHybridParticipantList", True)
        End Try
        Return participants
    End Function
    ''' <summary>
    ''' Orders the given dictionary by participant key in SortOnlineDir and returns the result as a
    ''' new dictionary. The parameter shadows the field, so the field is not reassigned. It also
    ''' runs SortDataTable on ParticipantsData.
    ''' </summary>
    Private Function SortOnlineParticipant(currentParticipantList As Dictionary(Of String, Dictionary(Of String, String))) As Dictionary(Of String, Dictionary(Of String, String))
        If SortOnlineDir = ListSortDirection.Ascending Then
            currentParticipantList = currentParticipantList.OrderBy(Function(kvp) kvp.Key).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)
        Else
            currentParticipantList = currentParticipantList.OrderByDescending(Function(kvp) kvp.Key).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)
        End If
        SortDataTable(ParticipantsData)

        Return currentParticipantList
    End Function

    ''' <summary>
    ''' Sorts rows by SortOnlineBy through the table's DefaultView, first copying each value into
    ''' TempColumn with empty cells replaced by Char.MaxValue. Empty cells therefore come after all
    ''' text in ascending order and first in descending order, and ties fall back to
    ''' KeypadSerialNumber. A missing Last Name column falls back to Weight. Any other missing
    ''' column leaves the table unsorted.
    ''' </summary>
    Private Sub SortDataTable(dataTable As DataTable)
        If dataTable IsNot Nothing Then
            If SortOnlineBy = "Last Name" Then
                If Not dataTable.Columns.Cast(Of DataColumn).Any(Function(col) col.ColumnName.Equals("Last Name", StringComparison.OrdinalIgnoreCase)) Then
                    SortOnlineBy = "Weight"
                End If
            End If
            If dataTable IsNot Nothing AndAlso dataTable.Columns.Contains(SortOnlineBy) Then
                Dim tempColumnName = "TempColumn"

                For Each row As DataRow In dataTable.Rows
                    row(tempColumnName) = If(String.IsNullOrEmpty(row(SortOnlineBy).ToString()), Char.MaxValue.ToString(), row(SortOnlineBy).ToString())
                Next
                Dim sortDirection = If(SortOnlineDir = ListSortDirection.Ascending, "ASC", "DESC")
                dataTable.DefaultView.Sort = String.Format("{0} {1}, KeypadSerialNumber ASC", tempColumnName, sortDirection)
                dataTable = dataTable.DefaultView.ToTable()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Orders by the GridParticipant property named in SortOfflineBy, read through reflection, and
    ''' installs the result as a new ParticipantList. The filter is then attached to the new
    ''' collection's default view.
    ''' </summary>
    Private Function SortOfflineParticipant(participants As ObservableCollection(Of GridParticipant))
        If SortOfflineDir = ListSortDirection.Ascending Then
            ParticipantList = New ObservableCollection(Of GridParticipant)(participants.OrderBy(Function(t) t.GetType().GetProperty(SortOfflineBy).GetValue(t, Nothing)).ToList())
        Else
            ParticipantList = New ObservableCollection(Of GridParticipant)(participants.OrderByDescending(Function(t) t.GetType().GetProperty(SortOfflineBy).GetValue(t, Nothing)).ToList())
        End If
        FilteredParticipants.Filter = AddressOf Filter
    End Function

    ''' <summary>
    ''' Builds one group for each value of column col that has a colour, from GetParticipantList.
    ''' OnlineCategoryColors.Item throws KeyNotFoundException when col has no colour map. Groups
    ''' come back largest first, with ties keeping alphabetical order because OrderByDescending is
    ''' stable: counts A 2, B 5, C 2 give B, A, C. Participants whose value has no colour land in no
    ''' group.
    ''' </summary>
    Public Function GetParticipantGroupOnlineViewModels(col As String) As ObservableCollection(Of ParticipantGroupModel)
        Dim lst As List(Of GridParticipant) = GetParticipantList()
        Dim source As New ObservableCollection(Of ParticipantGroupModel)
        Dim dic = OnlineCategoryColors.Item(col)
        Dim colors = dic.OrderBy(Function(g) g.Key)
        For Each participant In lst
            ' KeypadSerialNumberStr is overwritten with the display key; see
            ' GetOfflineSupportKeypadId.
            participant.KeypadSerialNumberStr = GetOfflineSupportKeypadId(participant)
        Next
        For Each c In colors
            Dim group As New ParticipantGroupModel
            group.GroupColor = New SolidColorBrush(CType(ColorConverter.ConvertFromString(c.Value), Color))
            group.HeaderText = c.Key
            group.GroupItems = New ObservableCollection(Of GridParticipant)
            ' Membership is tested against the value of column col only.
            For Each t In lst.Where(Function(p) p.Descriptors.ContainsKey(col) AndAlso p.Descriptors(col) = c.Key)
                group.GroupItems.Add(t)
            Next
            source.Add(group)
        Next
        Return New ObservableCollection(Of ParticipantGroupModel)(source.OrderByDescending(Function(x) x.GroupItems.Count))
    End Function
    ''' <summary>
    ''' Groups a caller-supplied list by Category, one group per Category_Color entry, including
    ''' empty ones. Entries keep the dictionary's own order before the size ordering.
    ''' </summary>
    Public Function SetParticipantGroupOflineViewModels(categories As String, participantList As List(Of GridParticipant)) As ObservableCollection(Of ParticipantGroupModel)
        Dim source As New ObservableCollection(Of ParticipantGroupModel)
        Dim dic = GridParticipant.Category_Color
        For Each p In participantList
            p.KeypadSerialNumberStr = GetOfflineSupportKeypadId(p)
        Next
        For Each c In dic
            Dim group As New ParticipantGroupModel With {
                .GroupColor = c.Value,
                .HeaderText = c.Key,
                .GroupItems = New ObservableCollection(Of GridParticipant)
                }

            For Each t In participantList.Where(Function(p) p.Category = c.Key)
                group.GroupItems.Add(t)
            Next
            source.Add(group)
        Next
        Return New ObservableCollection(Of ParticipantGroupModel)(source.OrderByDescending(Function(x) x.GroupItems.Count))
    End Function

    ''' <summary>
    ''' Groups a caller-supplied online list like GetParticipantGroupOnlineViewModels, but without
    ''' the alphabetical ordering first, so ties keep the colour map's order.
    ''' </summary>
    Public Function SetParticipantGroupOnlineViewModels(col As String, participantList As List(Of GridParticipant)) As ObservableCollection(Of ParticipantGroupModel)
        Dim source As New ObservableCollection(Of ParticipantGroupModel)
        Dim tempDic = OnlineCategoryColors.Item(col)
        For Each p In participantList
            p.KeypadSerialNumberStr = GetOfflineSupportKeypadId(p)
        Next
        For Each c In tempDic
            Dim group As New ParticipantGroupModel()
            group.GroupColor = New SolidColorBrush(CType(ColorConverter.ConvertFromString(c.Value), Color))
            group.HeaderText = c.Key
            group.GroupItems = New ObservableCollection(Of GridParticipant)

            For Each t In participantList.Where(Function(p) p.Descriptors.ContainsKey(col) AndAlso p.Descriptors(col) = c.Key)
                group.GroupItems.Add(t)
            Next
            source.Add(group)
        Next
        Return New ObservableCollection(Of ParticipantGroupModel)(source.OrderByDescending(Function(x) x.GroupItems.Count))
    End Function

    ''' <summary>
    ''' Groups ParticipantList by Category, ordered alphabetically and then by size. Categories
    ''' nobody uses still get an empty group.
    ''' </summary>
    Public Function GetParticipantGroupOflineViewModels(categories As String) As ObservableCollection(Of ParticipantGroupModel)
        Dim participants As ObservableCollection(Of GridParticipant) = ParticipantList
        Dim source As New ObservableCollection(Of ParticipantGroupModel)
        Dim dic = GridParticipant.Category_Color
        Dim colors = dic.OrderBy(Function(g) g.Key)
        For Each participant In ParticipantList
            participant.KeypadSerialNumberStr = GetOfflineSupportKeypadId(participant)
        Next
        For Each c In colors
            Dim group As New ParticipantGroupModel With {
                .GroupColor = c.Value,
                .HeaderText = c.Key,
                .GroupItems = New ObservableCollection(Of GridParticipant)
                }

            For Each t In participants.Where(Function(p) p.Category = c.Key)
                group.GroupItems.Add(t)
            Next
            source.Add(group)
        Next
        Return New ObservableCollection(Of ParticipantGroupModel)(source.OrderByDescending(Function(x) x.GroupItems.Count))
    End Function

    Private Function GetOfflineParticipantFullName(participant As GridParticipant) As String
        Return participant.FirstName & " " & participant.LastName
    End Function


    ''' <summary>
    ''' Example: SelectedColumns First and Last with values Ann and Lee give Ann Lee. A column the
    ''' participant lacks is skipped, giving Ann.
    ''' </summary>
    Private Function GetOnlineParticipantName(Participant As Dictionary(Of String, String)) As String
        Dim Name = String.Empty
        Dim tempName As String
        For Each SelectedColumn In SelectedColumns
            tempName = String.Empty
            If Participant.TryGetValue(SelectedColumn, tempName) Then
                Name += tempName & " "
            End If
        Next
        Return Name.TrimEnd()
    End Function
    ''' <summary>
    ''' TryGetValue sets its output to Nothing when the key is missing, so FN or LN comes back as
    ''' Nothing rather than empty when the selected column is absent.
    ''' </summary>
    Private Function GetOnlineParticipantFNAndLN(participantInfo As Dictionary(Of String, String)) As (String, String)
        Dim fn = String.Empty
        Dim ln = String.Empty
        Dim fnCol = SelectedColumns.ElementAtOrDefault(0)
        Dim lnCol = SelectedColumns.ElementAtOrDefault(1)
        If Not String.IsNullOrEmpty(fnCol) Then
            participantInfo.TryGetValue(fnCol, fn)
        End If
        If Not String.IsNullOrEmpty(lnCol) Then
            participantInfo.TryGetValue(lnCol, ln)
        End If
        Return (fn, ln)
    End Function
    ''' <summary>
    ''' Takes the first key that contains Keypad ID, so a longer key such as Old Keypad ID also
    ''' matches. With no match it returns Nothing.
    ''' </summary>
    Private Function GetOfflineSupportKeypadId(Participant As Dictionary(Of String, String)) As String
        Return Participant.FirstOrDefault(Function(kv) kv.Key.Contains("Keypad ID")).Value
    End Function
    ''' <summary>
    ''' A Keypad ID descriptor goes through CInt, which removes the padding: 0000042 becomes 42.
    ''' Without one, a key longer than ten characters is shown as Online, and shorter keys are shown
    ''' as they are.
    ''' </summary>
    Private Function GetOfflineSupportKeypadId(Participant As GridParticipant) As String
        Dim result As String
        Dim tempID As String = Nothing
        If Participant.Descriptors.TryGetValue("Keypad ID", tempID) AndAlso Not String.IsNullOrWhiteSpace(tempID) Then
            result = CInt(tempID).ToString()
        ElseIf Participant.KeypadSerialNumber.Length > 10 Then
            result = "Online"
        Else
            result = Participant.KeypadSerialNumber
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns the keys of participants whose group is blocked, ignoring case. Without an online
    ''' field it tests the offline Category and returns KeypadSerialNumber. With one it tests that
    ''' column of each loaded online participant and returns its ParticipantUniqueId key. An empty
    ''' blocked list gives an empty result.
    ''' </summary>
    Public Function GetBlockedList(blockedGroups As List(Of String), Optional onlineField As String = "") As List(Of String)
        Dim blocked As New List(Of String)
        If blockedGroups.Count > 0 Then
            If String.IsNullOrEmpty(onlineField) Then
                For Each participant In ParticipantList
                    If blockedGroups.Contains(participant.Category, StringComparer.OrdinalIgnoreCase) Then
                        blocked.Add(participant.KeypadSerialNumber)
                    End If
                Next
            Else
                For Each participant In currentParticipantList
                    If participant.Value.ContainsKey(onlineField) AndAlso blockedGroups.Contains(participant.Value(onlineField), StringComparer.OrdinalIgnoreCase) Then
                        blocked.Add(participant.Key)
                    End If
                Next
            End If
        End If
        Return blocked
    End Function

    ''' <summary>
    ''' Returns the group names that are not blocked: the offline Categories, or the distinct values
    ''' of the online field. Except uses the default, case-sensitive string comparison. An online
    ''' field with no recorded values gives an empty list.
    ''' </summary>
    Public Function GetAllowedGroups(blockedGroups As List(Of String), Optional onlineField As String = "") As List(Of String)
        Dim allowed As New List(Of String)
        If String.IsNullOrEmpty(onlineField) Then
            allowed.AddRange(Categories.Except(blockedGroups))
        ElseIf ColumnValues.ContainsKey(onlineField) Then
            allowed.AddRange(ColumnValues(onlineField).Except(blockedGroups))
        End If
        Return allowed
    End Function

    ''' <summary>
    ''' After a category change, refreshes CategoryData and sends the current columns, values and
    ''' colours to the add-participant listener.
    ''' </summary>
    Public Sub PostAddEditCategoryWork()
        UpdateCategoryData()
        RaiseEvent InitializeAddParticipantEvent(AllColumns.ToList, ColumnValues, OnlineCategoryColors)
    End Sub
    ''' <summary>
    ''' With a category name the dropdown gets only that name, in edit mode. Without one,
    ''' ColumnValues is refreshed and every column except Weight and KeypadSerialNumber is offered,
    ''' alphabetically, in add mode.
    ''' </summary>
    Public Sub PopulateAddEditCategoryDropDown(category As String)
        If Not String.IsNullOrEmpty(category) Then
            Dim tempColNames As New List(Of String)
            tempColNames.Add(category)
            RaiseEvent PopulateCategoryDropdown(tempColNames, True)
        Else
            UpdateColumnValues()
            Dim tempColNames As List(Of String) = AllColumns.Where(Function(col) col <> "Weight" AndAlso col <> "KeypadSerialNumber").OrderBy(Function(col) col).ToList
            RaiseEvent PopulateCategoryDropdown(tempColNames, False)
        End If
    End Sub
#End Region

End Class
