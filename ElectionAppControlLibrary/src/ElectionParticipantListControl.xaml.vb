' Code-behind for a WPF user control that lists election participants. It keeps the keypad ID box
' focused, filters typed and pasted text in the numeric and decimal boxes, and forwards category,
' colour and edit actions to the DataContext or raises events for the host. It also sorts the
' offline participants grid on one column at a time. The DataContext is called late-bound, so its
' members are resolved at run time. The offline grid's sort state lives in currentSortDirection,
' SortDescriptions and the SortOffline dependency properties, and the grid's Loaded handler reads
' those properties back to redraw the sort icon.
Imports System
Imports System.ComponentModel
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports Xceed.Wpf.Toolkit
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Text.RegularExpressions
Imports System.Collections.ObjectModel

Partial Public Class ElectionParticipantListControl

    ''' <summary>
    ''' Holds one sort direction for every column of the offline grid, and is Nothing until the
    ''' first sort. Clicking a different column therefore keeps toggling from the last direction
    ''' instead of starting again at ascending.
    ''' </summary>
    Private currentSortDirection As ListSortDirection? = Nothing

    Private Sub UserControl_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Me.TextBoxKeypadID.Focus()
        Me.TextBoxKeypadID.SelectAll()
        ' The handler is removed before it is added so that a repeated Loaded event does not
        ' attach it twice. The DataContext must implement IRequestFocus, or the cast throws.
        RemoveHandler CType(Me.DataContext, IRequestFocus).Focusreguested, AddressOf onFocusreguestedParticipant
        AddHandler CType(Me.DataContext, IRequestFocus).Focusreguested, AddressOf onFocusreguestedParticipant
    End Sub

    ''' <summary>
    ''' Runs whenever the view model raises Focusreguested. Any exception is swallowed, so a failed
    ''' focus call leaves the UI unchanged.
    ''' </summary>
    Private Sub onFocusreguestedParticipant()


        Try
            Me.TextBoxKeypadID.Focus
            Me.TextBoxKeypadID.SelectAll
        Catch ex As Exception

        End Try
    End Sub
#Region "Range"

#Region "Validation for price textbox"
    ''' <summary>
    ''' Setting e.Handled to True rejects the typed character. A single digit or "." passes the
    ''' first test, and then the whole text must still be a non-negative decimal. The check appends
    ''' the character to the end of the text whatever the caret position: "1." plus "5" gives "1.5"
    ''' and is accepted, while "-" fails to parse and is rejected.
    ''' </summary>
    Private Sub DecimalValidationTextBox(sender As Object, e As System.Windows.Input.TextCompositionEventArgs)
        Dim textBox = CType(sender, TextBox)
        Dim d As Decimal
        If Decimal.TryParse(e.Text, d) OrElse e.Text.Equals(".") Then
            e.Handled = Not IsDeciamlText(textBox.Text + e.Text)
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Returns True only for text that parses as a decimal of zero or more, so an empty string or a
    ''' negative value returns False.
    ''' </summary>
    Private Function IsDeciamlText(text As String) As Boolean
        Try
            Dim values As Decimal
            Dim IsDecimal As Boolean
            IsDecimal = Decimal.TryParse(text, values)
            If IsDecimal Then
                IsDecimal = (values >= 0)
            End If

            Return IsDecimal
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the text as it would look after the paste by replacing the current selection with the
    ''' pasted string. Clipboard data that is not a string is always refused.
    ''' </summary>
    Private Sub DecimalTextBoxPasting(sender As Object, e As System.Windows.DataObjectPastingEventArgs)
        If e.DataObject.GetDataPresent(GetType(String)) Then
            Dim text = CType(e.DataObject.GetData(GetType(String)), String)

            Dim textBox = CType(sender, TextBox)
            Dim combined = textBox.Text.Remove(textBox.SelectionStart, textBox.SelectionLength).Insert(textBox.SelectionStart, text)
            ' The pasted text is checked together with the text it joins.
            If Not IsDeciamlText(combined) Then
                e.CancelCommand()
            End If
        Else
            e.CancelCommand()
        End If
    End Sub
#End Region

#Region "Validation for numeric textbox"
    ''' <summary>
    ''' Any character outside 0-9 rejects the input; empty text does not match the pattern, so
    ''' nothing is blocked.
    ''' </summary>
    Private Sub NumberValidationTextBox(sender As Object, e As System.Windows.Input.TextCompositionEventArgs)
        e.Handled = IsNonNumericText(e.Text)
    End Sub

    Private Function IsNonNumericText(text As String) As Boolean
        Try
            ' The regex is built again on every call.
            Dim unAllowedNonNumberRegex As New Regex("[^0-9]+")
            Return unAllowedNonNumberRegex.IsMatch(text)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only the pasted text is checked. Because typing is also limited to digits, the box can only
    ''' ever hold digits.
    ''' </summary>
    Private Sub NumericTextBoxPasting(sender As Object, e As System.Windows.DataObjectPastingEventArgs)
        If e.DataObject.GetDataPresent(GetType(String)) Then
            Dim text = CType(e.DataObject.GetData(GetType(String)), String)

            If IsNonNumericText(text) Then
                e.CancelCommand()
            End If
        Else
            e.CancelCommand()
        End If
    End Sub

#End Region

#End Region

#Region "Category"
    Public Event AddEditCategoryPopUp()
    Public Sub NewCategoryBtnClick(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Passes an empty string where the edit handler passes the button's Tag, so the view model
        ' prepares the popup for a new category before the host is told to show it.
        Me.DataContext.PopulateAddEditCategoryDropDown(String.Empty)
        RaiseEvent AddEditCategoryPopUp()
    End Sub
    Public Sub EditCategory_Handler(sender As Button, e As RoutedEventArgs)
        ' The category comes from the clicked button's Tag, which is typed Object and passed on as
        ' is.
        Dim category = sender.Tag
        Me.DataContext.PopulateAddEditCategoryDropDown(category)
        RaiseEvent AddEditCategoryPopUp()
    End Sub
    Public Event DeleteCategoryConfirmationPopUp(category As String)

    Public Sub DeleteCategory_Handler(sender As Button, e As RoutedEventArgs)
        Dim category = sender.Tag
        ' The control only reports which category to delete; confirming and deleting are left to
        ' whoever handles the event.
        RaiseEvent DeleteCategoryConfirmationPopUp(category)
    End Sub

    Private Sub UpdateColor_Click(sender As Object, e As RoutedEventArgs)
        Me.DataContext.UpdateColor_Handler()
    End Sub
    Public Event ShowManageColumns()
    Private Sub ShowManageColumns_Handler(sender As Object, e As RoutedEventArgs)
        RaiseEvent ShowManageColumns()
    End Sub

#End Region
    ''' <summary>
    ''' Moves the caret to the end of the keypad ID text when the box gets focus.
    ''' </summary>
    Private Sub KeypadIdBox_FocusHandler(sender As Object, e As RoutedEventArgs)
        Try
            Me.TextBoxKeypadID.CaretIndex = TextBoxKeypadID.Text.Length
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Opens the link's absolute URI as a new process. Marking the event handled stops any further
    ''' navigation handling.
    ''' </summary>
    Private Sub Hyperlink_RequestNavigate(sender As Object, e As Navigation.RequestNavigateEventArgs)
        Dim psi As New System.Diagnostics.ProcessStartInfo()
        psi.FileName = e.Uri.AbsoluteUri
        System.Diagnostics.Process.Start(psi)
        e.Handled = True
    End Sub
#Region "Set Online Data Grid OS"
    ''' <summary>
    ''' OS tooltip state: hovering shows it, a click pins or unpins it, and leaving hides it unless
    ''' it is pinned. For example, one click pins it and it stays after leaving; a second click
    ''' unpins it and leaving hides it.
    ''' </summary>
    Private Sub Image_MouseEnter(sender As Object, e As MouseEventArgs)
        Me.DataContext.ShowOSTooltip = True
    End Sub

    Private Sub Image_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Me.DataContext.ShowOSTooltip = True
        Me.DataContext.StayOpenOSTooltip = Not Me.DataContext.StayOpenOSTooltip
    End Sub

    Private Sub Image_MouseLeave(sender As Object, e As RoutedEventArgs)
        Me.DataContext.ShowOSTooltip = Me.DataContext.StayOpenOSTooltip
    End Sub

    ''' <summary>
    ''' Entering the control itself hides the tooltip, whatever the pinned flag says.
    ''' </summary>
    Private Sub UserControl_MouseEnter(sender As System.Object, e As System.Windows.Input.MouseEventArgs)
        Me.DataContext.ShowOSTooltip = False
    End Sub
#End Region

#Region "Sort columns"

    ''' <summary>
    ''' Sort column and direction for the online grid; they default to an empty string and
    ''' ascending.
    ''' </summary>
    Public Shared ReadOnly SortOnlineByProperty As DependencyProperty = _
        DependencyProperty.Register("SortOnlineBy", _
                                    GetType(String), _
                                    GetType(ElectionParticipantListControl), _
                                    New PropertyMetadata(String.Empty))
    Public Shared ReadOnly SortOnlineDirProperty As DependencyProperty = _
        DependencyProperty.Register("SortOnlineDir", _
                                    GetType(ListSortDirection), _
                                    GetType(ElectionParticipantListControl), _
                                    New PropertyMetadata(ListSortDirection.Ascending))

    Public Property SortOnlineBy As String
        Get
            Return CType(GetValue(SortOnlineByProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(SortOnlineByProperty, value)
        End Set
    End Property

    Public Property SortOnlineDir As ListSortDirection
        Get
            Return CType(GetValue(SortOnlineDirProperty), ListSortDirection)
        End Get
        Set(ByVal value As ListSortDirection)
            SetValue(SortOnlineDirProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Sort column and direction for the offline grid. OfflineParticipantsGV_Loaded reads these to
    ''' restore the column's sort icon.
    ''' </summary>
    Public Shared ReadOnly SortOfflineByProperty As DependencyProperty = _
        DependencyProperty.Register("SortOfflineBy", _
                                    GetType(String), _
                                    GetType(ElectionParticipantListControl), _
                                    New PropertyMetadata(String.Empty))
    Public Shared ReadOnly SortOfflineDirProperty As DependencyProperty = _
        DependencyProperty.Register("SortOfflineDir", _
                                    GetType(ListSortDirection), _
                                    GetType(ElectionParticipantListControl), _
                                    New PropertyMetadata(ListSortDirection.Ascending))

    Public Property SortOfflineBy As String
        Get
            Return CType(GetValue(SortOfflineByProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(SortOfflineByProperty, value)
        End Set
    End Property

    Public Property SortOfflineDir As ListSortDirection
        Get
            Return CType(GetValue(SortOfflineDirProperty), ListSortDirection)
        End Get
        Set(ByVal value As ListSortDirection)
            SetValue(SortOfflineDirProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The default value is a single collection instance that every control of this type shares
    ''' through the metadata. This is why the sorting handler replaces it before clearing it.
    ''' </summary>
    Public Shared ReadOnly SortDescriptionsProperty As DependencyProperty = _
        DependencyProperty.Register("SortDescriptions", _
                                    GetType(ObservableCollection(Of SortDescription)), _
                                    GetType(ElectionParticipantListControl), _
                                    New PropertyMetadata(New ObservableCollection(Of SortDescription)))

    Public Property SortDescriptions As ObservableCollection(Of SortDescription)
        Get
            Return CType(GetValue(SortDescriptionsProperty), ObservableCollection(Of SortDescription))
        End Get
        Set(ByVal value As ObservableCollection(Of SortDescription))
            SetValue(SortDescriptionsProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Marking the event handled cancels the DataGrid's built-in sort. The view model command, the
    ''' SortDescriptions collection and the column icons take its place.
    ''' </summary>
    Private Sub OfflineParticipantsGV_Sorting(sender As Object, e As DataGridSortingEventArgs)

        e.Handled = True
        Dim dg As DataGrid = TryCast(sender, DataGrid)
        If IsNothing(currentSortDirection) Then
            'first time to Sort 
            currentSortDirection = ListSortDirection.Ascending
        Else
            'Already sorted, reverse sort order
            currentSortDirection = If(currentSortDirection.Value = ListSortDirection.Ascending, ListSortDirection.Descending, ListSortDirection.Ascending)
        End If
        Dim sortMemberPath As String = e.Column.SortMemberPath
        Dim sortingDesc As New SortDescriptionModel With {.SortMemberPath = sortMemberPath, .SortDirection = currentSortDirection.Value}

        Dim candidateViewModel = Me.DataContext

        'Update Offline participant SortOfflineBy and SortOfflineDir depends on current sort direction
        If candidateViewModel.SortOfflineParticipantsCmd IsNot Nothing AndAlso candidateViewModel.SortOfflineParticipantsCmd.CanExecute(sortingDesc) Then
            candidateViewModel.SortOfflineParticipantsCmd.Execute(sortingDesc)
        End If

        'Empty SortDescriptions everytime to prevent multiple sort description
        If SortDescriptions Is SortDescriptionsProperty.DefaultMetadata.DefaultValue Then
            SortDescriptions = New ObservableCollection(Of SortDescription)
        End If
        SortDescriptions.Clear()
        SortDescriptions.Add(New SortDescription(sortMemberPath, currentSortDirection.Value))
        ' Reset sort icon of other columns 
        For Each dataGridColumn As DataGridColumn In dg.Columns.Where(Function(c) Not c Is e.Column)
            dataGridColumn.SortDirection = Nothing
        Next
        ' Set sort direction to clicked column '
        e.Column.SortDirection = currentSortDirection
    End Sub
    ''' <summary>
    ''' A double-click on a row that is not being edited hands the row's item to the view model for
    ''' editing and then returns focus to the keypad ID box. Any exception is swallowed.
    ''' </summary>
    Private Sub OfflineParticipantsGV_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        Try
            Dim row = TryCast(sender, DataGridRow)
            If Not row Is Nothing AndAlso Not row.IsEditing Then
                If Not row.Item Is Nothing Then
                    Dim viewModel = Me.DataContext
                    Dim obj = row.Item
                    If obj IsNot Nothing Then
                        viewModel.EditParticipant_Handler(obj)
                        Me.TextBoxKeypadID.Focus
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Marking the double-click handled stops it from travelling further along the routed event
    ''' path.
    ''' </summary>
    Private Sub DataGridColumnHeader_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Handles every key before it reaches the element, so no keystroke gets through.
    ''' </summary>
    Private Sub ExecuteCommand_OnPreviewKeyDown(sender As Object, e As KeyEventArgs)
        Try
            e.Handled = True
        Catch ex As Exception
        End Try
    End Sub

    Private Sub OfflineParticipantsGV_Loaded(sender As Object, e As RoutedEventArgs)
        Try

            ' Reset all the sort icons 
            For Each dataGridColumn As DataGridColumn In OfflineParticipantsGV.Columns
                dataGridColumn.SortDirection = Nothing
            Next

            ' Picks the first bound column whose binding path equals SortOfflineBy. The cast to
            ' Binding throws for any other binding type, and the catch ends the method. If nothing
            ' matches, every column is left without an icon.
            Dim firstColumn As DataGridBoundColumn = OfflineParticipantsGV.Columns.OfType(Of DataGridBoundColumn)().FirstOrDefault(Function(c) CType(c.Binding, Binding).Path.Path = SortOfflineBy)
            If firstColumn IsNot Nothing Then
                firstColumn.SortDirection = New Nullable(Of ListSortDirection)(SortOfflineDir)
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region


End Class
