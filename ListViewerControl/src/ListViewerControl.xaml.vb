' A WPF list control that shows ListItemViewModel items one page at a time, with sorting, layout
' switching, tag filtering and multi-selection that remembers the order items were picked in.
' LoadItems stores the full list in _items and computes the page count. Unless display is delayed,
' it then re-applies the sort, and the sort handlers call ReNavigate and NavigateTo to copy the
' current page's slice into ItemsSource. FilterList swaps _items for a tag-filtered subset, keeps
' the original in _unFilteredItems and returns to page one. List box selection changes pass
' through GetSelectedItems, which numbers the selected items and limits plain clicks to one item,
' before SelectionChanged is raised. Most state changes raise PropertyChanged so that XAML
' bindings refresh.
Imports WpfChosenControl
Imports PollModels
Imports ListViewerControl.Enums
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data


Partial Public Class ListViewerControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' The property is registered under the wrapper's name, SelectionModeDP, so bindings and the
    ''' CLR wrapper below read and write the same stored value.
    ''' </summary>
    Public Shared SelectionModeProperty As DependencyProperty = DependencyProperty.Register("SelectionModeDP", GetType(SelectionMode), GetType(ListViewerControl))
    Public Shared EnableFilteringProperty As DependencyProperty = DependencyProperty.Register("EnableFiltering", GetType(Boolean), GetType(ListViewerControl))
    ' Private Variables
    Private _lastSelectedItemsCount As Integer = 0
    ''' <summary>
    ''' Holds the order currently applied to _items. Each sort handler returns early when its order
    ''' is already set, so ReSortListItems clears this field to force a re-sort.
    ''' </summary>
    Private _SortOrder As SortOrderEnumeration = SortOrderEnumeration.NotSorted
    ''' <summary>
    ''' Holds the list that pages are sliced from, which is the filtered subset while a tag filter
    ''' is active. It stays Nothing until LoadItems runs.
    ''' </summary>
    Private _items As List(Of ListItemViewModel)
    ''' <summary>
    ''' Holds the full list while a filter is active. An empty list here means no original is
    ''' stored.
    ''' </summary>
    Private _unFilteredItems As New List(Of ListItemViewModel)
    ''' <summary>
    ''' Sets the items per page. For example, 100 items give Ceiling(100/48) = 3 pages of 48, 48 and
    ''' 4 items.
    ''' </summary>
    Private _pageSize As Integer = 48
    Private _totalPages As Integer
    ''' <summary>
    ''' LoadItems and FilterList set this flag so that the next ReNavigate jumps to page 1 once and
    ''' then clears it.
    ''' </summary>
    Private _LoadFirstPage As Boolean

    Private _showToolbar As Boolean = False
    Private _showTitleInToolbar As Boolean = False
    Private _showLayoutOptionsInToolbar As Boolean = False
    Private _showSortOptionsInToolbar As Boolean = False

    ''' <summary>
    ''' Holds the last selection ordinal handed out. lbxMain_SelectionChanged increments it for
    ''' newly selected items, and UpdateSelectionOrder resets it to the renumbered count.
    ''' </summary>
    Private SelectedItemsCount As Integer = 0
    Private UnfilteredItemsSource As ObservableCollection(Of ListItemViewModel)

    ' Public Variables
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' The argument is the result of GetSelectedItems. It is Nothing when a plain click leaves no
    ''' item selected.
    ''' </summary>
    Public Event SelectionChanged(ByVal SelectedItems As ObservableCollection(Of ListItemViewModel))
    Public Event ProcessingEnable(ByVal sessionKey As String)
    Public Event SetFilters(ByVal sessionKey As String)
    Public Event EditItem(ByVal sessionKey As String, ByVal sessionName As String)
    Public Event ItemSourceChanged()

    ''' <summary>
    ''' Holds only the current page's items. NavigateTo replaces the whole collection instead of
    ''' editing it.
    ''' </summary>
    Private _itemSource As New ObservableCollection(Of ListItemViewModel)
    Private _layoutType As LayoutTypeEnumeration = LayoutTypeEnumeration.VerticalDetails
    Private _PageNumbers As List(Of Integer)
    Private _CurrentPageNumber As Integer
    Private _isNotPlaylist As Boolean = True

    Public Property LayoutType As LayoutTypeEnumeration
        Get
            Return _layoutType
        End Get
        Set(ByVal value As LayoutTypeEnumeration)
            ' The setter goes through the click handlers so that the selection is cleared and
            ' LayoutType is notified. A value equal to the current layout, or outside these four
            ' cases, changes nothing.
            Select Case value
                Case LayoutTypeEnumeration.Grid3x3
                    btn3x3Layout_Click(Nothing, Nothing)
                Case LayoutTypeEnumeration.Grid4x6
                    btn4x6Layout_Click(Nothing, Nothing)
                Case LayoutTypeEnumeration.Grid6x8
                    btn6x8Layout_Click(Nothing, Nothing)
                Case LayoutTypeEnumeration.VerticalDetails
                    btnDtlLayout_Click(Nothing, Nothing)
            End Select
        End Set
    End Property

    Public Property ItemsSource As ObservableCollection(Of ListItemViewModel)
        Get
            Return _itemSource
        End Get
        Set(value As ObservableCollection(Of ListItemViewModel))
            ' A new collection replaces the old one, so bindings are told through PropertyChanged
            ' before ItemSourceChanged is raised.
            _itemSource = value
            NotifyPropertyChanged("ItemsSource")
            RaiseEvent ItemSourceChanged()
        End Set
    End Property

    ''' <summary>
    ''' Sets and gets the Sort Order value for the List.
    ''' </summary>
    Public Property SortOrder As SortOrderEnumeration
        Get
            Return _SortOrder
        End Get
        Set(value As SortOrderEnumeration)
            ' Caption and date orders reorder _items in place and then re-slice the current page.
            ' NotSorted leaves both the items and the page as they are.
            Select Case value
                Case SortOrderEnumeration.Caption
                    btnCaptionAsc_Click(Nothing, Nothing)
                Case SortOrderEnumeration.CaptionDesc
                    btnCaptionDesc_Click(Nothing, Nothing)
                Case SortOrderEnumeration.DateModified
                    btnDateAsc_Click(Nothing, Nothing)
                Case SortOrderEnumeration.DateModifiedDesc
                    btnDateDesc_Click(Nothing, Nothing)
                Case SortOrderEnumeration.NotSorted
                    ' Do nothing
                Case SortOrderEnumeration.Ordinal
                    ' ReNavigate rebuilds the page from _items first. The Ordinal sort then orders
                    ' only that page's view, not the whole list.
                    ReNavigate()
                    btnOrdinalAsc_Click(Nothing, Nothing)
                Case Else
                    btnDateDesc_Click(Nothing, Nothing)
            End Select
            ' The field is stored after the handler runs, so the value passed in is what SortOrder
            ' reports afterwards.
            _SortOrder = value
            NotifyPropertyChanged("SortOrder")
        End Set
    End Property

    Public Property SelectionModeDP As SelectionMode
        Get
            ' GetValue returns Object, which is converted implicitly to the property type.
            Return GetValue(SelectionModeProperty)
        End Get
        Set(value As SelectionMode)
            SetValue(SelectionModeProperty, value)
            ' PropertyChanged is raised only when the value goes through this wrapper. A binding
            ' that writes the dependency property directly skips this line.
            NotifyPropertyChanged("SelectionModeDP")
        End Set
    End Property

    Public Property EnableFiltering As Boolean
        Get
            Return GetValue(EnableFilteringProperty)
        End Get
        Set(value As Boolean)
            SetValue(EnableFilteringProperty, value)
            NotifyPropertyChanged("EnableFiltering")
        End Set
    End Property


#Region "TOOLBAR properties"

    Public Property ShowToolbar As Boolean
        Get
            Return _showToolbar
        End Get
        Set(value As Boolean)
            _showToolbar = value
            NotifyPropertyChanged("ShowToolbar")
        End Set
    End Property
    Public Property ShowTitleInToolbar As Boolean
        Get
            Return _showTitleInToolbar
        End Get
        Set(value As Boolean)
            _showTitleInToolbar = value
            NotifyPropertyChanged("ShowTitleInToolbar")
        End Set
    End Property
    Public Property ShowLayoutOptionsInToolbar As Boolean
        Get
            Return _showLayoutOptionsInToolbar
        End Get
        Set(value As Boolean)
            _showLayoutOptionsInToolbar = value
            NotifyPropertyChanged("ShowLayoutOptionsInToolbar")
        End Set
    End Property
    Public Property ShowSortOptionsInToolbar As Boolean
        Get
            Return _showSortOptionsInToolbar
        End Get
        Set(value As Boolean)
            _showSortOptionsInToolbar = value
            NotifyPropertyChanged("ShowSortOptionsInToolbar")
        End Set
    End Property
#End Region


#Region "PAGINATION properties"
    Public Property PageNumbers As List(Of Integer)
        Get
            Return _PageNumbers
        End Get
        Set(value As List(Of Integer))
            _PageNumbers = value
            NotifyPropertyChanged("PageNumbers")
        End Set
    End Property
    Public Property CurrentPageNumber As Integer
        Get
            Return _CurrentPageNumber
        End Get
        Set(value As Integer)
            _CurrentPageNumber = value
            NotifyPropertyChanged("CurrentPageNumber")
        End Set
    End Property
#End Region



    Public Property IsNotPlaylist As Boolean
        Get
            Return _isNotPlaylist
        End Get
        Set(value As Boolean)
            _isNotPlaylist = value
            NotifyPropertyChanged("IsNotPlaylist")
        End Set
    End Property

    Private _IsLoading As Boolean = False
    Public Property IsLoading As Boolean
        Get
            Return _IsLoading
        End Get
        Set(value As Boolean)
            _IsLoading = value
            NotifyPropertyChanged("IsLoading")
        End Set
    End Property
    Private _ShowPagination As Boolean = True
    Public Property ShowPagination As Boolean
        Get
            Return _ShowPagination
        End Get
        Set(value As Boolean)
            _ShowPagination = value
            NotifyPropertyChanged("ShowPagination")
        End Set
    End Property

    Private _NoDataMessage As String = "There is no data to show. Create/Save your content locally, or synchronize it from your AlnoVan account and it will apear here."
    Public Property NoDataMessage As String
        Get
            Return _NoDataMessage
        End Get
        Set(value As String)
            _NoDataMessage = value
            NotifyPropertyChanged("NoDataMessage")
        End Set
    End Property
    Private _LoadingMessage As String = "Please wait"
    Public Property LoadingMessage As String
        Get
            Return _LoadingMessage
        End Get
        Set(value As String)
            _LoadingMessage = value
            NotifyPropertyChanged("LoadingMessage")
        End Set
    End Property
    Private _SelectedItems As New ObservableCollection(Of ListItemViewModel)
    Public ReadOnly Property SelectedItems As ObservableCollection(Of ListItemViewModel)
        Get
            Return _SelectedItems
        End Get
    End Property

    ''' <summary>
    ''' Removing each handler before adding it keeps a single subscription, because removing a
    ''' handler that was never attached does nothing.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        RemoveHandler Me.lbxMain.SelectionChanged, AddressOf Me.lbxMain_SelectionChanged
        AddHandler Me.lbxMain.SelectionChanged, AddressOf Me.lbxMain_SelectionChanged
        RemoveHandler Me.PageNumber.SelectionChanged, AddressOf Me.PageNumber_SelectionChanged
        AddHandler Me.PageNumber.SelectionChanged, AddressOf Me.PageNumber_SelectionChanged
    End Sub

    ''' <summary>
    ''' LoadItems rebuilds this from the distinct tags of the loaded items.
    ''' </summary>
    Private _AllTags As New ObservableCollection(Of Tag)
    ''' <summary>
    ''' Gets a collection of unique tags in the current item's list
    ''' </summary>
    ''' <returns>The tags</returns>
    Public Property AllTags As ObservableCollection(Of Tag)
        Get
            Return _AllTags
        End Get
        Set(value As ObservableCollection(Of Tag))
            _AllTags = value
            NotifyPropertyChanged("AllTags")
        End Set
    End Property
    Private _SelectedTags As List(Of Tag) = New List(Of Tag)
    ''' <summary>
    ''' Currently selected tags
    ''' </summary>
    Public Property SelectedTags As List(Of Tag)
        Get
            Return _SelectedTags
        End Get
        Set(value As List(Of Tag))
            _SelectedTags = value
            NotifyPropertyChanged("SelectedTags")
        End Set
    End Property

    ''' <summary>
    ''' Returns the currently selected items
    ''' </summary>
    ''' <returns>The collection of selected items</returns>
    Public Function GetSelectedItems() As ObservableCollection(Of ListItemViewModel)
        ' The old collection is kept so the new selection can be compared against it by ID.
        Dim previousSelection As ObservableCollection(Of ListItemViewModel) = _SelectedItems
        ' Selection is rebuilt from the IsSelected flags across all of _items, not only the
        ' visible page. It is ordered by SelectionOrdinal, so items come back in the order they
        ' were picked.
        _SelectedItems = New ObservableCollection(Of ListItemViewModel)(From item As ListItemViewModel In _items Where item.IsSelected Order By item.SelectionOrdinal)
        ' if not in multiselection mode, make sure no more than one item can be selected if holding down SHIFT or CONTROL keys
        If Not Keyboard.IsKeyDown(Key.LeftCtrl) AndAlso Not Keyboard.IsKeyDown(Key.RightCtrl) AndAlso
            Not Keyboard.IsKeyDown(Key.LeftShift) AndAlso Not Keyboard.IsKeyDown(Key.RightShift) Then
            ' This block runs only when no Ctrl or Shift key is held. An empty selection resets
            ' the count and returns Nothing rather than an empty collection.
            If _SelectedItems.Count = 0 Then
                _lastSelectedItemsCount = 0
                Return Nothing
            End If
            ' When the count and the set of IDs match the previous call, the multi-selection is
            ' kept as it is. Both sides are ordered by ID, so only membership matters.
            If _lastSelectedItemsCount = _SelectedItems.Count AndAlso
                Enumerable.SequenceEqual((From item As ListItemViewModel In _SelectedItems Order By item.ID), From item As ListItemViewModel In previousSelection Order By item.ID) Then
                ' yeah, they are the same
            Else
                ' Otherwise the selection collapses to the list box's primary SelectedItem.
                Dim item As ListItemViewModel = lbxMain.SelectedItem
                If item Is Nothing Then
                    _lastSelectedItemsCount = 0
                    _SelectedItems.Clear()
                    Return Nothing
                ElseIf _SelectedItems.Count > 1 Then
                    ' The handler is detached while the flags are cleared, so any list box
                    ' selection changes this causes do not re-enter lbxMain_SelectionChanged.
                    RemoveHandler lbxMain.SelectionChanged, AddressOf lbxMain_SelectionChanged
                    For Each itm As ListItemViewModel In _SelectedItems
                        itm.IsSelected = False
                    Next
                    item.IsSelected = True
                    AddHandler lbxMain.SelectionChanged, AddressOf lbxMain_SelectionChanged
                End If
                ' The result is a new collection holding only the primary item, even when exactly
                ' one item was already selected.
                _SelectedItems = New ObservableCollection(Of ListItemViewModel)
                _SelectedItems.Add(item)
            End If
        End If
        ' Ordinals are renumbered when the selection shrank or holds a single item, which closes
        ' gaps. For example, ordinals 1 and 3 left after item 2 is deselected become 1 and 2, and
        ' the next new item then gets 3.
        If (_lastSelectedItemsCount > _SelectedItems.Count) OrElse (_SelectedItems.Count = 1) Then
            UpdateSelectionOrder()
        End If
        ' The count is remembered for the comparisons on the next call.
        _lastSelectedItemsCount = _SelectedItems.Count
        Return _SelectedItems
    End Function

    ''' <summary>
    ''' Clears the list box selection and the IsSelected flags of items in _SelectedItems. It leaves
    ''' their SelectionOrdinal values and the _SelectedItems collection unchanged.
    ''' </summary>
    Public Sub UnselectAll()
        lbxMain.UnselectAll()
        For Each item As ListItemViewModel In _SelectedItems
            item.IsSelected = False
        Next
    End Sub

    Private Sub btnOrdinalAsc_Click(sender As Object, e As RoutedEventArgs) Handles btnOrdinalAsc.Click
        ' Unlike the other sorts, this one orders the default view of the current page collection
        ' and leaves _items unchanged. It has no early return, so it re-applies on every call.
        Dim view As ICollectionView = CollectionViewSource.GetDefaultView(ItemsSource)
        view.SortDescriptions.Clear()
        view.SortDescriptions.Add(New SortDescription("Ordinal", ListSortDirection.Ascending))
        view.Refresh()
        _SortOrder = SortOrderEnumeration.Ordinal
        NotifyPropertyChanged("SortOrder")
    End Sub
    Private Sub btnCaptionAsc_Click(sender As Object, e As RoutedEventArgs) Handles btnCaptionAsc.Click
        ' This early return is what ReSortListItems gets around by clearing _SortOrder first.
        If _SortOrder = SortOrderEnumeration.Caption Then Return
        If Not _items Is Nothing Then
            ' The comparison uses culture-sensitive String.CompareTo on Caption. The sort reorders
            ' the list that LoadItems received.
            _items.Sort(Function(itemA As ListItemViewModel, itemB As ListItemViewModel) itemA.Caption.CompareTo(itemB.Caption))
        End If
        ' ReNavigate re-slices the current page from the newly ordered list.
        ReNavigate()
        _SortOrder = SortOrderEnumeration.Caption
        NotifyPropertyChanged("SortOrder")
    End Sub
    Private Sub btnCaptionDesc_Click(sender As Object, e As RoutedEventArgs) Handles btnCaptionDesc.Click
        If _SortOrder = SortOrderEnumeration.CaptionDesc Then Return
        If Not _items Is Nothing Then
            ' Swapping the operands gives descending order.
            _items.Sort(Function(itemA As ListItemViewModel, itemB As ListItemViewModel) itemB.Caption.CompareTo(itemA.Caption))
        End If
        ReNavigate()
        _SortOrder = SortOrderEnumeration.CaptionDesc
        NotifyPropertyChanged("SortOrder")
    End Sub
    Private Sub btnDateAsc_Click(sender As Object, e As RoutedEventArgs) Handles btnDateAsc.Click
        If _SortOrder = SortOrderEnumeration.DateModified Then Return
        If Not _items Is Nothing Then
            ' Orders by DisplayDate, oldest first.
            _items.Sort(Function(itemA As ListItemViewModel, itemB As ListItemViewModel) itemA.DisplayDate.CompareTo(itemB.DisplayDate))
        End If
        ReNavigate()
        _SortOrder = SortOrderEnumeration.DateModified
        NotifyPropertyChanged("SortOrder")
    End Sub
    Private Sub btnDateDesc_Click(sender As Object, e As RoutedEventArgs) Handles btnDateDesc.Click
        If _SortOrder = SortOrderEnumeration.DateModifiedDesc Then Return
        If Not _items Is Nothing Then
            ' Orders by DisplayDate, newest first. SortOrder also falls back to this order for
            ' unlisted values.
            _items.Sort(Function(itemA As ListItemViewModel, itemB As ListItemViewModel) itemB.DisplayDate.CompareTo(itemA.DisplayDate))
        End If
        ReNavigate()
        _SortOrder = SortOrderEnumeration.DateModifiedDesc
        NotifyPropertyChanged("SortOrder")
    End Sub
    Private Sub btn3x3Layout_Click(sender As Object, e As RoutedEventArgs) Handles btn3x3Layout.Click
        ' Each layout handler skips a repeat of the current layout and clears the selection before
        ' switching.
        If _layoutType = LayoutTypeEnumeration.Grid3x3 Then Return
        UnselectAll()
        _layoutType = LayoutTypeEnumeration.Grid3x3
        NotifyPropertyChanged("LayoutType")
    End Sub
    Private Sub btn4x6Layout_Click(sender As Object, e As RoutedEventArgs) Handles btn4x6Layout.Click
        If _layoutType = LayoutTypeEnumeration.Grid4x6 Then Return
        UnselectAll()
        _layoutType = LayoutTypeEnumeration.Grid4x6
        NotifyPropertyChanged("LayoutType")
    End Sub
    Private Sub btn6x8Layout_Click(sender As Object, e As RoutedEventArgs) Handles btn6x8Layout.Click
        If _layoutType = LayoutTypeEnumeration.Grid6x8 Then Return
        UnselectAll()
        _layoutType = LayoutTypeEnumeration.Grid6x8
        NotifyPropertyChanged("LayoutType")
    End Sub
    Private Sub btnDtlLayout_Click(sender As Object, e As RoutedEventArgs) Handles btnDtlLayout.Click
        If _layoutType = LayoutTypeEnumeration.VerticalDetails Then Return
        UnselectAll()
        _layoutType = LayoutTypeEnumeration.VerticalDetails
        NotifyPropertyChanged("LayoutType")
    End Sub
    ''' <summary>
    ''' Maps the list box's selected objects back to entries in _items by ID, marks them selected
    ''' and numbers the new ones, then reports the selection.
    ''' </summary>
    Private Sub lbxMain_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            Dim currentItem As ListItemViewModel = Nothing
            ' Enumerating lbxMain.SelectedItems can throw if the selection changes during the
            ' loop, which the Catch below handles.
            For Each item In lbxMain.SelectedItems
                currentItem = _items.FirstOrDefault(Function(_item) _item.ID = item.ID)
                If Not currentItem Is Nothing Then
                    currentItem.IsSelected = True
                    ' An ordinal of 0 means the item has not been numbered yet, so
                    ' already-numbered items keep their place in the order.
                    If currentItem.SelectionOrdinal = 0 Then
                        SelectedItemsCount += 1
                        currentItem.SelectionOrdinal = SelectedItemsCount
                    End If
                End If
            Next
        Catch ioe As InvalidOperationException
            ' selected items collection is being modified
            If ioe.Message.IndexOf("Collection was modified", StringComparison.OrdinalIgnoreCase) >= 0 Then
                ' When the enumeration was interrupted by a change, the selection is cleared. Any
                ' other InvalidOperationException is rethrown.
                UnselectAll()
            Else
                Throw ioe
            End If
        End Try
        ' The event is raised even after the catch path cleared the selection.
        RaiseEvent SelectionChanged(GetSelectedItems())
    End Sub
    ''' <summary>
    ''' The page buttons only change CurrentPageNumber. The page content is rebuilt by NavigateTo,
    ''' which is called from PageNumber_SelectionChanged and ReNavigate.
    ''' </summary>
    Private Sub FirstPage_Click(sender As Object, e As RoutedEventArgs)
        If CurrentPageNumber = 1 Then Return
        CurrentPageNumber = 1
    End Sub
    Private Sub PrevPage_Click(sender As Object, e As RoutedEventArgs)
        ' Keeps the page at or above 1.
        If CurrentPageNumber <= 1 Then Return
        CurrentPageNumber -= 1
    End Sub
    Private Sub NextPage_Click(sender As Object, e As RoutedEventArgs)
        ' Keeps the page at or below _totalPages. With 0 pages the check already holds, so nothing
        ' changes.
        If CurrentPageNumber >= _totalPages Then Return
        CurrentPageNumber += 1
    End Sub
    Private Sub LastPage_Click(sender As Object, e As RoutedEventArgs)
        If CurrentPageNumber = _totalPages Then Return
        CurrentPageNumber = _totalPages
    End Sub
    Private Sub PageNumber_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' Navigates to CurrentPageNumber instead of reading the event arguments.
        NavigateTo(CurrentPageNumber)
    End Sub
    ''' <summary>
    ''' Each sort handler returns early when the order is already set. Resetting to NotSorted first
    ''' forces the sort and ReNavigate to run again. If the saved order is NotSorted, the current
    ''' page is shown without sorting.
    ''' </summary>
    Private Sub ReSortListItems()
        Dim oldSort As SortOrderEnumeration = _SortOrder
        _SortOrder = SortOrderEnumeration.NotSorted
        ' Going through the property, not the field, runs the matching handler. Because the field
        ' was just reset, that handler's early return is skipped.
        SortOrder = oldSort
        If oldSort = SortOrderEnumeration.NotSorted Then ReNavigate()
    End Sub
    Private Sub ReNavigate()
        ' The page selector's handler is detached so that any selector change caused by resetting
        ' CurrentPageNumber does not run NavigateTo a second time.
        RemoveHandler Me.PageNumber.SelectionChanged, AddressOf Me.PageNumber_SelectionChanged
        If _LoadFirstPage Then
            _LoadFirstPage = False
            CurrentPageNumber = 1
        End If
        NavigateTo(CurrentPageNumber)
        AddHandler Me.PageNumber.SelectionChanged, AddressOf Me.PageNumber_SelectionChanged
    End Sub
    Private Sub UpdateSelectionOrder()
        ' Renumbers 1 to n in the current _SelectedItems order, which is already ordered by
        ' ordinal.
        Dim selectedItems As List(Of ListItemViewModel) = _SelectedItems.ToList
        Dim ordinal As Integer = 0
        For Each item As ListItemViewModel In selectedItems
            ordinal += 1
            item.SelectionOrdinal = ordinal
        Next
        SelectedItemsCount = ordinal
    End Sub

    Private Sub FilterList(filterTags As List(Of Tag))
        ' An empty tag list restores the stored full list and clears the storage. If no full list
        ' is stored, no filter is active and nothing is done.
        If filterTags.Count = 0 Then
            If _unFilteredItems.Count > 0 Then
                _items = _unFilteredItems
                _unFilteredItems = New List(Of ListItemViewModel)
            Else
                Return
            End If
        Else
            ' Nothing is loaded, so there is nothing to filter.
            If _items Is Nothing OrElse (_items.Count = 0 AndAlso _unFilteredItems.Count = 0) Then Return
            ' The full list is stored only on the first filter, so later filters always start from
            ' all items, not from the previous subset.
            If _unFilteredItems.Count = 0 Then _unFilteredItems = _items
            ' An item is kept if any of its tags matches any filter tag by Name. For filter {A,
            ' B}, an item tagged [B, C] is kept and one tagged [C] is dropped.
            _items = (From item As ListItemViewModel In _unFilteredItems Where item.Tags.Any(Function(tag As Tag) filterTags.Any(Function(ftag As Tag) tag.Name.Equals(ftag.Name)))).ToList
        End If
        ' Pages are recomputed for the subset. For example, 10 matches give 1 page with pagination
        ' hidden, and 0 matches give 0 pages and an empty PageNumbers list.
        _totalPages = Math.Ceiling(_items.Count / _pageSize)
        PageNumbers = Enumerable.Range(1, _totalPages).ToList
        ShowPagination = _totalPages > 1
        ' Page 1 is flagged and the current order is re-applied, which also displays the page.
        _LoadFirstPage = True
        ReSortListItems()
    End Sub

    ''' <summary>
    ''' Gets the list of all Tags available in the current item's list 
    ''' </summary>
    Private Function GetAllAvailableTags() As List(Of Tag)
        ' Flattens every item's tags and keeps the first Tag of each Name, so tags are unique by
        ' name.
        Return _items.SelectMany(Function(item) item.Tags).GroupBy(Function(tag) tag.Name).Select(Function(tags) tags.First).ToList
    End Function

    Public Sub SetTitle(ByVal Title As String)
        Try
            lblTitle.Text = Title
        Catch ex As Exception
            HandleException("ListViewerControl.SetTitle", ex)
        End Try
    End Sub
    Private Sub HandleException(ByVal MethodName As String, ByVal TargetException As Exception)
        ' Wraps the error with the method name as its message and the original as InnerException,
        ' so callers still see the failure.
        Throw New Exception(MethodName, TargetException)
    End Sub
    Private Sub NotifyPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private Sub IsProcessedImage_MouseUp(sender As Object, e As MouseButtonEventArgs)
        ' The image's Tag holds the session key and is converted implicitly to String.
        RaiseEvent ProcessingEnable(CType(sender, Image).Tag)
    End Sub

    Private Sub SetFilter_MouseUp(sender As Object, e As MouseButtonEventArgs)
        ' Marking the event handled stops the mouse-up from bubbling on to the containing item.
        e.Handled = True
        RaiseEvent SetFilters(CType(sender, Image).Tag)
    End Sub

    ''' <summary>
    ''' Loads items in the ListViewerControl
    ''' </summary>
    ''' <param name="items">The list of ListItemViewModel items</param>
    ''' <param name="delayDisplayingItems">if set to <c>true</c> the navigation to the current page will be set to the first page and the sort order will not be set for the collection or pages.</param>
    Public Sub LoadItems(ByVal items As List(Of ListItemViewModel), Optional ByVal delayDisplayingItems As Boolean = True)
        Try
            ' Stores the caller's list itself, so later sorts reorder that same list.
            _items = items
            ' Loading new items discards any stored full list, so no earlier filter carries over.
            _unFilteredItems = New List(Of ListItemViewModel)
            AllTags = New ObservableCollection(Of Tag)(GetAllAvailableTags)
            UnselectAll()
            ' Math.Ceiling returns Double, which is converted to Integer. For example, 49 items
            ' give 2 pages.
            _totalPages = Math.Ceiling(items.Count / _pageSize)
            ' With delayed display, the order is cleared so that the next SortOrder assignment
            ' really sorts and shows the first page.
            If delayDisplayingItems Then _SortOrder = SortOrderEnumeration.NotSorted
            If _totalPages > 0 Then
                PageNumbers = Enumerable.Range(1, _totalPages).ToList
                _LoadFirstPage = True
                If Not delayDisplayingItems Then
                    ' Immediate display re-applies the current order, which navigates to page 1.
                    ReSortListItems()
                End If
                If _totalPages > 1 Then
                    ShowPagination = True
                Else
                    ShowPagination = False
                End If
            Else
                ' An empty list clears the page numbers and the current page, and empties the
                ' visible collection.
                ShowPagination = False
                PageNumbers = Enumerable.Range(0, 0).ToList
                CurrentPageNumber = 0
                If Not ItemsSource Is Nothing Then ItemsSource.Clear()
            End If
        Catch ex As Exception
            HandleException("ListViewerControl.LoadItems", ex)
        End Try
    End Sub

    Private Sub NavigateTo(ByVal PageNumber As Integer)
        Try
            ' Nothing loaded means no change. An empty list shows an empty collection. A page
            ' outside 1 to _totalPages leaves the current page as it is.
            If _items Is Nothing Then
                Return
            ElseIf _items.Count = 0 Then
                ItemsSource = New ObservableCollection(Of ListItemViewModel)(_items)
            ElseIf PageNumber <= 0 OrElse PageNumber > _totalPages Then
                Return
            Else
                ' The selection handler is detached while ItemsSource is replaced, so selection
                ' changes caused by the new collection do not run the selection logic.
                RemoveHandler lbxMain.SelectionChanged, AddressOf lbxMain_SelectionChanged
                ' For example, page 3 of 100 items starts at index 96. Since 96 + 48 exceeds 100,
                ' Skip(96) returns the last 4 items. A full page uses GetRange instead.
                Dim startIndex As Integer = (_pageSize * (PageNumber - 1))
                If _pageSize + startIndex > _items.Count Then
                    ItemsSource = New ObservableCollection(Of ListItemViewModel)(_items.Skip(startIndex))
                Else
                    ItemsSource = New ObservableCollection(Of ListItemViewModel)(_items.GetRange(startIndex, _pageSize))
                End If
                AddHandler lbxMain.SelectionChanged, AddressOf lbxMain_SelectionChanged
            End If
        Catch ex As Exception
            HandleException("ListViewerControl.NavigateTo", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Forces showing of the loading screen with the message being passed to the method.
    ''' </summary>
    ''' <param name="message">The message to be displayed</param>
    Public Sub ShowLoadingMessage(Optional ByVal message As String = "Please wait")
        ' Sets the message before IsLoading so that the loading state appears with the new text.
        LoadingMessage = message
        IsLoading = True
    End Sub
    ''' <summary>
    ''' Dismisses the loading screen
    ''' </summary>
    Public Sub HideLoadingMessage()
        IsLoading = False
    End Sub

    Private Sub ChosenControl_SelectionChanged(selectedItems As List(Of Object))
        ' The tag picker reports its selection as objects, which are cast to Tag. A non-Tag entry
        ' would throw InvalidCastException.
        FilterList(selectedItems.Cast(Of Tag).ToList)
    End Sub
    Private Sub ItemRightClick_Handler(sender As Object, e As MouseButtonEventArgs)
        ' sender is typed Object, so selectedItem is resolved by late binding at run time.
        Dim selectedItem = sender.selectedItem
        If Not selectedItem Is Nothing Then
            ' Id and Descriptor are also resolved late-bound on the selected item and passed on as
            ' the session key and name.
            RaiseEvent EditItem(selectedItem.Id, selectedItem.Descriptor)
        End If
    End Sub

End Class
