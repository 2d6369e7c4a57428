' Exposes the presenter screen's display state as bindable properties: headings, button captions,
' visibility and enable flags, validation strings, list selection modes and two collections. Every
' setter stores the value and then calls NotifyPropertyChanged, which fills in the calling
' property's name, so views bound to those names refresh. No setter compares the new value with
' the old one, so assigning the same value still raises the event. Four setters also drive another
' property: the templates flag picks the start caption, the last-saved time toggles its label, the
' step-by-step flag sets the home button, and the save-enabled flag sets the process-later flag to
' its inverse. In each of these cases the dependent property's event is raised before the event of
' the property that was assigned.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Controls
Imports PollModels

Public Class PresenterViewModel
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' CallerMemberName makes the compiler pass the calling member's name, so a call with no
    ''' argument from the TimelineFilters setter raises "TimelineFilters". Renaming a property
    ''' therefore renames its notification, and bindings must follow. A call from a method instead
    ''' of a setter would carry that method's name.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional PropertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Starts True, with StartPresentationText starting as "Start Presentation", which matches what
    ''' the setter's True branch produces, so the defaults agree before any assignment.
    ''' </summary>
    Private _TemplatesListViewVisibility As Boolean = True
    Public Property TemplatesListViewVisibility() As Boolean
        Get
            Return _TemplatesListViewVisibility
        End Get
        Set(ByVal value As Boolean)
            ' Setting False switches the caption to "Start Playlist" and setting True restores
            ' "Start Presentation". The caption's own setter runs first, so its change event comes
            ' before this property's. A later direct assignment to StartPresentationText keeps its
            ' text only until this property is set again.
            _TemplatesListViewVisibility = value
            If Not value Then
                StartPresentationText = "Start Playlist"
            Else
                StartPresentationText = "Start Presentation"
            End If

            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Not linked to TemplatesListViewVisibility: neither setter touches the other, so switching
    ''' between the two lists means assigning both.
    ''' </summary>
    Private _PlaylistsListViewVisibility As Boolean = False
    Public Property PlaylistsListViewVisibility() As Boolean
        Get
            Return _PlaylistsListViewVisibility
        End Get
        Set(ByVal value As Boolean)
            _PlaylistsListViewVisibility = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Extended lets a WPF list select several items with Shift or Ctrl; both lists start in that
    ''' mode and change only by assignment.
    ''' </summary>
    Private _TemplatesListViewSelectionMode As SelectionMode = SelectionMode.Extended
    Public Property TemplatesListViewSelectionMode() As SelectionMode
        Get
            Return _TemplatesListViewSelectionMode
        End Get
        Set(ByVal value As SelectionMode)
            _TemplatesListViewSelectionMode = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _PlaylistListViewSelectionMode As SelectionMode = SelectionMode.Extended
    Public Property PlaylistListViewSelectionMode() As SelectionMode
        Get
            Return _PlaylistListViewSelectionMode
        End Get
        Set(ByVal value As SelectionMode)
            _PlaylistListViewSelectionMode = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _StartPresentationText As String = "Start Presentation"
    Public Property StartPresentationText() As String
        Get
            Return _StartPresentationText
        End Get
        Set(ByVal value As String)
            _StartPresentationText = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _PresentationsUIHeadingText As String = "Present Content"
    Public Property PresentationsUIHeadingText() As String
        Get
            Return _PresentationsUIHeadingText
        End Get
        Set(ByVal value As String)
            _PresentationsUIHeadingText = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' PlaylistName, PlaylistDescription and SavePlaylistErrorMessage have no initializer, so they
    ''' read as Nothing rather than an empty string until first assigned.
    ''' </summary>
    Private _PlaylistName As String
    Public Property PlaylistName() As String
        Get
            Return _PlaylistName
        End Get
        Set(ByVal value As String)
            _PlaylistName = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _PlaylistDescription As String
    Public Property PlaylistDescription() As String
        Get
            Return _PlaylistDescription
        End Get
        Set(ByVal value As String)
            _PlaylistDescription = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _SavePlaylistErrorMessage As String
    Public Property SavePlaylistErrorMessage() As String
        Get
            Return _SavePlaylistErrorMessage
        End Get
        Set(ByVal value As String)
            _SavePlaylistErrorMessage = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' As WPF content, the underscore marks the following letter as the access key and is not
    ''' displayed itself.
    ''' </summary>
    Private _StartNextPresentationButtonText As String = "_Next"
    Public Property StartNextPresentationButtonText() As String
        Get
            Return _StartNextPresentationButtonText
        End Get
        Set(ByVal value As String)
            _StartNextPresentationButtonText = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' The field name differs from the public name; notifications carry the property name, so
    ''' bindings must use ShowNextPresentationBtn. It starts False because Boolean fields default to
    ''' False.
    ''' </summary>
    Private _NextPresentationButtonVisibility As Boolean
    Public Property ShowNextPresentationBtn() As Boolean
        Get
            Return _NextPresentationButtonVisibility
        End Get
        Set(ByVal value As Boolean)
            _NextPresentationButtonVisibility = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowSaveSessionButton As Boolean
    Public Property ShowSaveSessionButton() As Boolean
        Get
            Return _ShowSaveSessionButton
        End Get
        Set(ByVal value As Boolean)
            _ShowSaveSessionButton = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowEndDemoSessionButton As Boolean
    Public Property ShowEndDemoSessionButton() As Boolean
        Get
            Return _ShowEndDemoSessionButton
        End Get
        Set(ByVal value As Boolean)
            _ShowEndDemoSessionButton = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Starts as "Demo"; the getter below substitutes another value only when the field is blank.
    ''' </summary>
    Private _LoggedInUserAccessKey As String = "Demo"
    Public Property LoggedInUserAccessKey() As String
        Get
            ' A null, empty or whitespace field is replaced with "Login" and written back. For
            ' example, after assigning "  " the next read returns "Login" and the field now holds
            ' "Login". That write-back happens in the getter and raises no PropertyChanged.
            If String.IsNullOrWhiteSpace(_LoggedInUserAccessKey) Then
                _LoggedInUserAccessKey = "Login"
            End If
            Return _LoggedInUserAccessKey
        End Get
        Set(ByVal value As String)
            _LoggedInUserAccessKey = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Only stored and announced here; no matching against this pattern happens in this class.
    ''' </summary>
    Private _KeypadValidationExpression As String = "MER$*4*$"
    Public Property KeypadValidationExpression() As String
        Get
            Return _KeypadValidationExpression
        End Get
        Set(ByVal value As String)
            _KeypadValidationExpression = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _TagValidationExpression As String = String.Empty
    Public Property TagValidationExpression() As String
        Get
            Return _TagValidationExpression
        End Get
        Set(ByVal value As String)
            _TagValidationExpression = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' AllowedCharactersInTag starts as Nothing, while TagValidationExpression starts empty, so
    ''' code reading both must handle the two kinds of blank differently.
    ''' </summary>
    Private _AllowedCharactersInTag As String
    Public Property AllowedCharactersInTag() As String
        Get
            Return _AllowedCharactersInTag
        End Get
        Set(ByVal value As String)
            _AllowedCharactersInTag = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Default texts for the participant screen (heading, subtitle and the keypad and employee
    ''' labels); each can be replaced independently.
    ''' </summary>
    Private _ParticipantsUIHeading As String = "Assign Keypads to Employees"
    Public Property ParticipantsUIHeading() As String
        Get
            Return _ParticipantsUIHeading
        End Get
        Set(ByVal value As String)
            _ParticipantsUIHeading = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ParticipantsUISubTitle As String = "Scan keypad, then employee"
    Public Property ParticipantsUISubTitle() As String
        Get
            Return _ParticipantsUISubTitle
        End Get
        Set(ByVal value As String)
            _ParticipantsUISubTitle = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _KeypadSNLabelText As String = "Keypad"
    Public Property KeypadSNLabelText() As String
        Get
            Return _KeypadSNLabelText
        End Get
        Set(ByVal value As String)
            _KeypadSNLabelText = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _EmployeeTagLabelText As String = "Employee"
    Public Property EmployeeTagLabelText() As String
        Get
            Return _EmployeeTagLabelText
        End Get
        Set(ByVal value As String)
            _EmployeeTagLabelText = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowManualEntryLabel As Boolean = True
    Public Property ShowManualEntryLabel() As Boolean
        Get
            Return _ShowManualEntryLabel
        End Get
        Set(ByVal value As Boolean)
            _ShowManualEntryLabel = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' The public name ShowTrashIcon differs from the field name, and notifications use the public
    ''' name.
    ''' </summary>
    Private _ShowTrashCanButton As Boolean = False
    Public Property ShowTrashIcon() As Boolean
        Get
            Return _ShowTrashCanButton
        End Get
        Set(ByVal value As Boolean)
            _ShowTrashCanButton = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowPLViewPrevBtn As Boolean = False
    Public Property ShowPLViewPrevBtn() As Boolean
        Get
            Return _ShowPLViewPrevBtn
        End Get
        Set(ByVal value As Boolean)
            _ShowPLViewPrevBtn = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowPLViewImportBtn As Boolean = False
    Public Property ShowPLViewImportBtn() As Boolean
        Get
            Return _ShowPLViewImportBtn
        End Get
        Set(ByVal value As Boolean)
            _ShowPLViewImportBtn = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ExportPLBtnText As String = "Save/Export List"
    Public Property ExportPLBtnText() As String
        Get
            Return _ExportPLBtnText
        End Get
        Set(ByVal value As String)
            _ExportPLBtnText = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _PLViewNextBtnText As String = "Use List"
    Public Property PLViewNextBtnText() As String
        Get
            Return _PLViewNextBtnText
        End Get
        Set(ByVal value As String)
            _PLViewNextBtnText = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowLastSavePLLabel As Boolean = False
    Public Property ShowLastSavePLLabel() As Boolean
        Get
            Return _ShowLastSavePLLabel
        End Get
        Set(ByVal value As Boolean)
            _ShowLastSavePLLabel = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Date.MinValue serves as the "not saved yet" marker that the setter checks to hide the label.
    ''' </summary>
    Private _LastSavedPLTime As Date = Date.MinValue
    Public Property LastSavedPLTime() As Date
        Get
            Return _LastSavedPLTime
        End Get
        Set(ByVal value As Date)
            'if date is default then hide the last saved label until we assign a date to it
            'otherwise bind it for display
            If (value = Date.MinValue) Then
                ShowLastSavePLLabel = False
            Else
                ShowLastSavePLLabel = True
            End If
            ' The value is stored after the label flag, so ShowLastSavePLLabel's event is raised
            ' first. A direct assignment to ShowLastSavePLLabel is overwritten by the next
            ' assignment here; for example, assigning Date.MinValue after a save hides the label
            ' again.
            _LastSavedPLTime = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _RestrictiveListChecked As Boolean = False
    Public Property RestrictiveListChecked() As Boolean
        Get
            Return _RestrictiveListChecked
        End Get
        Set(ByVal value As Boolean)
            _RestrictiveListChecked = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _SlideDeckViewSubTitle As String = "Choose Presentations"
    Public Property SlideDeckViewSubTitle() As String
        Get
            Return _SlideDeckViewSubTitle
        End Get
        Set(ByVal value As String)
            _SlideDeckViewSubTitle = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowPlaylistTabItems As Boolean = True
    Public Property ShowPlaylistTabItems() As Boolean
        Get
            Return _ShowPlaylistTabItems
        End Get
        Set(ByVal value As Boolean)
            _ShowPlaylistTabItems = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Starts True, as does ShowGoToHomeBtn, so the pair agrees before any assignment.
    ''' </summary>
    Private _ShowStepByStepView As Boolean = True
    Public Property ShowStepByStepView() As Boolean
        Get
            Return _ShowStepByStepView
        End Get
        Set(ByVal value As Boolean)
            ' Copies the new value into ShowGoToHomeBtn, whose event is raised before this
            ' property's own. ShowGoToHomeBtn can still be set on its own afterwards, but the next
            ' assignment here overwrites it.
            If value = True Then
                ShowGoToHomeBtn = True
            Else
                ShowGoToHomeBtn = False
            End If
            _ShowStepByStepView = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowSlideDeckPrevBtn As Boolean = False
    Public Property ShowSlideDeckPrevBtn() As Boolean
        Get
            Return _ShowSlideDeckPrevBtn
        End Get
        Set(ByVal value As Boolean)
            _ShowSlideDeckPrevBtn = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowSlideDeckJoinPollBtn As Boolean = False
    Public Property ShowSlideDeckJoinPollBtn() As Boolean
        Get
            Return _ShowSlideDeckJoinPollBtn
        End Get
        Set(ByVal value As Boolean)
            _ShowSlideDeckJoinPollBtn = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' The start button on the slide deck view is shown by default, while its previous and
    ''' join-poll buttons are hidden.
    ''' </summary>
    Private _ShowSlideDeckStartPresBtn As Boolean = True
    Public Property ShowSlideDeckStartPresBtn() As Boolean
        Get
            Return _ShowSlideDeckStartPresBtn
        End Get
        Set(ByVal value As Boolean)
            _ShowSlideDeckStartPresBtn = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowCreatePlaylistButton As Boolean = False
    Public Property ShowCreatePlaylistButton() As Boolean
        Get
            Return _ShowCreatePlaylistButton
        End Get
        Set(ByVal value As Boolean)
            _ShowCreatePlaylistButton = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowGoToHomeBtn As Boolean = True
    Public Property ShowGoToHomeBtn() As Boolean
        Get
            Return _ShowGoToHomeBtn
        End Get
        Set(ByVal value As Boolean)
            _ShowGoToHomeBtn = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowBrandLogo As Boolean = False
    Public Property ShowBrandLogo() As Boolean
        Get
            Return _ShowBrandLogo
        End Get
        Set(ByVal value As Boolean)
            _ShowBrandLogo = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _BrandLogo As String = String.Empty
    Public Property BrandLogo() As String
        Get
            Return _BrandLogo
        End Get
        Set(ByVal value As String)
            _BrandLogo = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' The two header flags are independent: neither setter updates the other, so callers set both
    ''' to avoid showing two headers or none. By default only the header without tabs is shown.
    ''' </summary>
    Private _ShowMainHeaderWithTabs As Boolean = False
    Public Property ShowMainHeaderWithTabs() As Boolean
        Get
            Return _ShowMainHeaderWithTabs
        End Get
        Set(ByVal value As Boolean)
            _ShowMainHeaderWithTabs = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowMainHeaderWithoutTabs As Boolean = True
    Public Property ShowMainHeaderWithoutTabs() As Boolean
        Get
            Return _ShowMainHeaderWithoutTabs
        End Get
        Set(ByVal value As Boolean)
            _ShowMainHeaderWithoutTabs = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _MainHeaderWithoutTabText As String = String.Empty
    Public Property MainHeaderWithoutTabText() As String
        Get
            Return _MainHeaderWithoutTabText
        End Get
        Set(ByVal value As String)
            _MainHeaderWithoutTabText = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' The toast flag, message and header are three separate properties, each raising its own event
    ''' when assigned.
    ''' </summary>
    Private _ShowToastMessage As Boolean
    Public Property ShowToastMessage() As Boolean
        Get
            Return _ShowToastMessage
        End Get
        Set(ByVal value As Boolean)
            _ShowToastMessage = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ToastMessage As String = String.Empty
    Public Property ToastMessage() As String
        Get
            Return _ToastMessage
        End Get
        Set(ByVal value As String)
            _ToastMessage = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ToastHeaderMessage As String = String.Empty
    Public Property ToastHeaderMessage() As String
        Get
            Return _ToastHeaderMessage
        End Get
        Set(ByVal value As String)
            _ToastHeaderMessage = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowDontSaveButton As Boolean = False
    Public Property ShowDontSaveButton() As Boolean
        Get
            Return _ShowDontSaveButton
        End Get
        Set(ByVal value As Boolean)
            _ShowDontSaveButton = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowReviewPlButton As Boolean = False
    Public Property ShowReviewPlButton() As Boolean
        Get
            Return _ShowReviewPlButton
        End Get
        Set(ByVal value As Boolean)
            _ShowReviewPlButton = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowLateComersButton As Boolean = False
    Public Property ShowLateComersButton() As Boolean
        Get
            Return _ShowLateComersButton
        End Get
        Set(ByVal value As Boolean)
            _ShowLateComersButton = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowImportPlButton As Boolean = False
    Public Property ShowImportPlButton() As Boolean
        Get
            Return _ShowImportPlButton
        End Get
        Set(ByVal value As Boolean)
            _ShowImportPlButton = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowSaveCurrentPl As Boolean = False
    Public Property ShowSaveCurrentPl() As Boolean
        Get
            Return _ShowSaveCurrentPl
        End Get
        Set(ByVal value As Boolean)
            _ShowSaveCurrentPl = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' The public name ShowMobilePollingSettings differs from the field name; bindings and
    ''' notifications use the public name.
    ''' </summary>
    Private _ShowSlideShowSettingsControls As Boolean = False
    Public Property ShowMobilePollingSettings() As Boolean
        Get
            Return _ShowSlideShowSettingsControls
        End Get
        Set(ByVal value As Boolean)
            _ShowSlideShowSettingsControls = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowAnywherePollingSettings As Boolean = False
    Public Property ShowAnywherePollingSettings() As Boolean
        Get
            Return _ShowAnywherePollingSettings
        End Get
        Set(ByVal value As Boolean)
            _ShowAnywherePollingSettings = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Starts empty and is only stored here; LoggedInUserAccessKey is a separate property with its
    ''' own blank handling.
    ''' </summary>
    Private _SessionAccessKey As String = String.Empty
    Public Property SessionAccessKey() As String
        Get
            Return _SessionAccessKey
        End Get
        Set(ByVal value As String)
            _SessionAccessKey = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _AllowLateComerDeletion As Boolean = False
    Public Property AllowLateComerDeletion() As Boolean
        Get
            Return _AllowLateComerDeletion
        End Get
        Set(ByVal value As Boolean)
            _AllowLateComerDeletion = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ICertifiedCheckboxChecked As Boolean = False
    Public Property ICertifiedCheckboxChecked() As Boolean
        Get
            Return _ICertifiedCheckboxChecked
        End Get
        Set(ByVal value As Boolean)
            _ICertifiedCheckboxChecked = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' The process-later button is visible by default, and its enabled state is held separately in
    ''' ProcessLaterButtonIsEnabled.
    ''' </summary>
    Private _ShowProcessLaterButton As Boolean = True
    Public Property ShowProcessLaterButton() As Boolean
        Get
            Return _ShowProcessLaterButton
        End Get
        Set(ByVal value As Boolean)
            _ShowProcessLaterButton = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _SaveSessionButtonText As String = "Save"
    Public Property SaveSessionButtonText() As String
        Get
            Return _SaveSessionButtonText
        End Get
        Set(ByVal value As String)
            _SaveSessionButtonText = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' This field and ProcessLaterButtonIsEnabled both start True; the inverse link between them
    ''' takes effect only once this setter runs.
    ''' </summary>
    Private _SaveSessionButtonIsEnabled As Boolean = True
    Public Property SaveSessionButtonIsEnabled() As Boolean
        Get
            Return _SaveSessionButtonIsEnabled
        End Get
        Set(ByVal value As Boolean)
            _SaveSessionButtonIsEnabled = value
            ' Keeps the process-later button's state opposite to the save button's. Setting True
            ' makes ProcessLaterButtonIsEnabled False, and setting False makes it True. That
            ' property's event is raised before this one's. A direct assignment to it holds only
            ' until this setter runs again.
            ProcessLaterButtonIsEnabled = Not _SaveSessionButtonIsEnabled
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ProcessLaterButtonIsEnabled As Boolean = True
    Public Property ProcessLaterButtonIsEnabled() As Boolean
        Get
            Return _ProcessLaterButtonIsEnabled
        End Get
        Set(ByVal value As Boolean)
            _ProcessLaterButtonIsEnabled = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' ProcessPlLaterEnabled and ProcessLaterFeatureEnabled are separate flags that this class does
    ''' not link to either button flag.
    ''' </summary>
    Private _ProcessPlLaterEnabled As Boolean = True
    Public Property ProcessPlLaterEnabled() As Boolean
        Get
            Return _ProcessPlLaterEnabled
        End Get
        Set(ByVal value As Boolean)
            _ProcessPlLaterEnabled = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' The certify checkbox has three independent flags: hidden by default, enabled by default and
    ''' unchecked by default.
    ''' </summary>
    Private _ShowICertifyPlCheckbox As Boolean = False
    Public Property ShowICertifyPlCheckbox() As Boolean
        Get
            Return _ShowICertifyPlCheckbox
        End Get
        Set(ByVal value As Boolean)
            _ShowICertifyPlCheckbox = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ICertifiedCheckboxEnabled As Boolean = True
    Public Property ICertifiedCheckboxEnabled() As Boolean
        Get
            Return _ICertifiedCheckboxEnabled
        End Get
        Set(ByVal value As Boolean)
            _ICertifiedCheckboxEnabled = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowDeletePlaylistButton As Boolean = False
    Public Property ShowDeletePlaylistButton() As Boolean
        Get
            Return _ShowDeletePlaylistButton
        End Get
        Set(ByVal value As Boolean)
            _ShowDeletePlaylistButton = value
            NotifyPropertyChanged()
        End Set
    End Property



    ''' <summary>
    ''' The start, create-playlist and delete-playlist buttons all start disabled and change only by
    ''' assignment.
    ''' </summary>
    Private _EnableStartPresentationButton As Boolean = False
    Public Property EnableStartPresentationButton() As Boolean
        Get
            Return _EnableStartPresentationButton
        End Get
        Set(ByVal value As Boolean)
            _EnableStartPresentationButton = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _EnableCreatePlaylistButton As Boolean = False
    Public Property EnableCreatePlaylistButton() As Boolean
        Get
            Return _EnableCreatePlaylistButton
        End Get
        Set(ByVal value As Boolean)
            _EnableCreatePlaylistButton = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _EnableDeletePlaylistButton As Boolean = False
    Public Property EnableDeletePlaylistButton() As Boolean
        Get
            Return _EnableDeletePlaylistButton
        End Get
        Set(ByVal value As Boolean)
            _EnableDeletePlaylistButton = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ProcessLaterFeatureEnabled As Boolean = False
    Public Property ProcessLaterFeatureEnabled() As Boolean
        Get
            Return _ProcessLaterFeatureEnabled
        End Get
        Set(ByVal value As Boolean)
            _ProcessLaterFeatureEnabled = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowLateComersGrid As Boolean = False
    Public Property ShowLateComersGrid() As Boolean
        Get
            Return _ShowLateComersGrid
        End Get
        Set(ByVal value As Boolean)
            _ShowLateComersGrid = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowParticipantsGrid As Boolean = False
    Public Property ShowParticipantsGrid() As Boolean
        Get
            Return _ShowParticipantsGrid
        End Get
        Set(ByVal value As Boolean)
            _ShowParticipantsGrid = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowSettingsView As Boolean = False

    Public Property ShowSettingsView() As Boolean
        Get
            Return _ShowSettingsView
        End Get
        Set(ByVal value As Boolean)
            _ShowSettingsView = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowJoinSessionInfoText As Boolean = False

    Public Property ShowJoinSessionInfoText() As Boolean
        Get
            Return _ShowJoinSessionInfoText
        End Get
        Set(ByVal value As Boolean)
            _ShowJoinSessionInfoText = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' A plain List: adding or removing items raises no notification. Only assigning a new list
    ''' through this property raises PropertyChanged.
    ''' </summary>
    Private _ConnectedBases As New List(Of String)
    Public Property ConnectedBases() As List(Of String)
        Get
            Return _ConnectedBases
        End Get
        Set(ByVal value As List(Of String))
            _ConnectedBases = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Starts True and is only stored and announced here.
    ''' </summary>
    Private _AllowReconnect As Boolean = True
    Public Property AllowReconnect() As Boolean
        Get
            Return _AllowReconnect
        End Get
        Set(ByVal value As Boolean)
            _AllowReconnect = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' An ObservableCollection raises CollectionChanged on its own when items are added or removed.
    ''' Replacing the whole collection goes through this setter, which raises PropertyChanged so
    ''' bindings attach to the new instance.
    ''' </summary>
    Private _TimelineFilters As New ObservableCollection(Of TimelineFilter)
    Public Property TimelineFilters() As ObservableCollection(Of TimelineFilter)
        Get
            Return _TimelineFilters
        End Get
        Set(ByVal value As ObservableCollection(Of TimelineFilter))
            _TimelineFilters = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Separate from ShowToastMessage; setting one does not change the other.
    ''' </summary>
    Private _ShowToastMessageWithHyperlink As Boolean = False
    Public Property ShowToastMessageWithHyperlink() As Boolean
        Get
            Return _ShowToastMessageWithHyperlink
        End Get
        Set(ByVal value As Boolean)
            _ShowToastMessageWithHyperlink = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' The banner flag and TopBannerMsgText are independent, so showing the banner does not clear
    ''' or set its text.
    ''' </summary>
    Private _ShowTopBannerMsg As Boolean = False
    Public Property ShowTopBannerMsg() As Boolean
        Get
            Return _ShowTopBannerMsg
        End Get
        Set(ByVal value As Boolean)
            _ShowTopBannerMsg = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _TopBannerMsgText As String = String.Empty
    Public Property TopBannerMsgText() As String
        Get
            Return _TopBannerMsgText
        End Get
        Set(ByVal value As String)
            _TopBannerMsgText = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _ShowFullHeightTutorialSetting As Boolean = False
    Public Property ShowFullHeightTutorialSetting() As Boolean
        Get
            Return _ShowFullHeightTutorialSetting
        End Get
        Set(ByVal value As Boolean)
            _ShowFullHeightTutorialSetting = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Independent of ShowFullHeightTutorialSetting; both start False and neither setter changes
    ''' the other.
    ''' </summary>
    Private _ShowTutorialPopup As Boolean = False

    Public Property ShowTutorialPopup() As Boolean
        Get
            Return _ShowTutorialPopup
        End Get
        Set(ByVal value As Boolean)
            _ShowTutorialPopup = value
            NotifyPropertyChanged()
        End Set
    End Property
End Class
