' Collects one new participant's values, one per column, and hands them to the host through
' events. InitializeControl must run first: it builds one ColorDataVM row per existing column,
' seeded with that column's known values and category colours, and binds the three item controls.
' The user can add extra columns, which become extra rows, and click one to remove it again.
' AddParticipant gathers the non-blank row values into a dictionary, raises AddParticipantEvent
' and clears the rows. Errors and results are reported only through ShowToastMessage, and closing
' goes through HidePopup, so the host decides how both are shown.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Public Class AddOnlineParticipantPopup
    ''' <summary>
    ''' Shared by every instance of the popup; ComboBox_PreviewKeyDown limits the row whose Key
    ''' equals this value to digit keys.
    ''' </summary>
    Public Shared OfflineSupportColumn As String = String.Empty
    Public Event AddParticipantEvent(ByVal participant As Dictionary(Of String, String))
    Public Event HidePopup()
    Public Event ShowToastMessage(ByVal message As String, ByVal header As String, ByVal toastVisibilityTime As Double)
    Private ExistingColumns As List(Of String)
    Private NewColumns As New ObservableCollection(Of String)
    ''' <summary>
    ''' Holds existing-column rows first, then rows for added columns; AddParticipant reads each
    ''' row's Key and Value.
    ''' </summary>
    Private ParticipantData As New ObservableCollection(Of ColorDataVM)
    Private ColumnValues As Dictionary(Of String, IEnumerable(Of String))
    Private CategoryColors As Dictionary(Of String, Dictionary(Of String, String))

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Until this runs, ExistingColumns and ColumnValues are Nothing, so the add-column and submit
    ''' paths depend on it. Calling it again clears all rows and added columns before rebuilding.
    ''' </summary>
    Public Sub InitializeControl(ByVal cols As List(Of String), ByVal colValues As Dictionary(Of String, IEnumerable(Of String)), ByVal categryColors As Dictionary(Of String, Dictionary(Of String, String)))

        Me.CategoryColors = categryColors
        Me.ColumnValues = colValues
        Me.ExistingColumns = cols
        Me.ParticipantData.Clear()
        Me.NewColumns.Clear()

        Dim coloursDic As Dictionary(Of String, String) = Nothing
        Dim colValueCollection As ObservableCollection(Of String)
        For Each col As String In cols
            If ColumnValues.ContainsKey(col) Then
                colValueCollection = New ObservableCollection(Of String)(ColumnValues(col))
            Else
                colValueCollection = New ObservableCollection(Of String)
            End If
            ' TryGetValue sets coloursDic to Nothing when the column has no colours, and the next
            ' line swaps in an empty dictionary, so every row gets a non-null map.
            categryColors.TryGetValue(col, coloursDic)
            coloursDic = If(coloursDic, New Dictionary(Of String, String))

            ParticipantData.Add(New ColorDataVM(col, "", colValueCollection, coloursDic))

        Next

        'setting a datasource
        Me.ExistingColumnsControl.ItemsSource = cols
        Me.NewColumnsControl.ItemsSource = Me.NewColumns
        Me.ParticipantDataControl.ItemsSource = Me.ParticipantData
    End Sub
    Private Sub AddNewColumn()

        Dim colmn As String = Me.NewColumnTextBox.Text

        If (String.IsNullOrWhiteSpace(colmn)) Then
            RaiseEvent ShowToastMessage("Column name is required.", "Error", 3500)
            Return
        End If
        'check column is already added
        If ExistingColumns.Contains(colmn, StringComparer.OrdinalIgnoreCase) OrElse _
         Me.NewColumns.Contains(colmn, StringComparer.OrdinalIgnoreCase) Then
            RaiseEvent ShowToastMessage("Column name already exists.", "Error", 3500)
            Return
        End If

        ' Weight is reserved; AddParticipant also drops any row keyed "Weight".
        If colmn.Equals("Weight", StringComparison.OrdinalIgnoreCase) Then
            RaiseEvent ShowToastMessage("Column name (Weight) is not allowed.", "Error", 3500)
            Return
        End If

        Me.NewColumns.Add(colmn)
        Me.ParticipantData.Add(New ColorDataVM(colmn, "", New ObservableCollection(Of String), New Dictionary(Of String, String)))
        Me.NewColumnTextBox.Text = String.Empty
        Me.NewColumnTextBox.Focus()
    End Sub
    Private Sub AddColumnClick(sender As Object, e As Windows.RoutedEventArgs)
        AddNewColumn()
    End Sub
    Private Sub NewColumn_MouseDown(sender As Object, e As Windows.Input.MouseButtonEventArgs)

        Dim clickedView = DirectCast(sender, Border)
        ' The clicked border's ToolTip carries the column name. Only names in NewColumns match,
        ' and the match is case-sensitive, so existing columns cannot be removed this way.
        Dim colmn As String = clickedView.ToolTip

        If Me.NewColumns.Contains(colmn) Then
            Dim colorData = Me.ParticipantData.First(Function(kv) kv.Key.Equals(colmn))
            Me.ParticipantData.Remove(colorData)
            Me.NewColumns.Remove(colmn)
        End If
    End Sub
    Private Sub NewColumnTextBox_KeyDown(sender As Object, e As Windows.Input.KeyEventArgs)
        If (e.Key = Key.Enter) Then
            AddNewColumn()
        End If
    End Sub
    Private Sub AddParticipantClick(sender As Object, e As Windows.RoutedEventArgs)
        AddParticipant()
    End Sub
    Private Sub AddParticipant()
        Try
            ' If every row is blank or whitespace, nothing is sent. The weighted response box is
            ' not a row and is not counted here.
            If Not ParticipantData.Any(Function(kv) Not String.IsNullOrWhiteSpace(kv.Value)) Then
                RaiseEvent ShowToastMessage("Please add at least one column with value other than Weighted Response.", "Error", 2000)
                Return
            End If

            Dim participant As New Dictionary(Of String, String)

            For Each kv In ParticipantData
                ' Blank values are skipped. When two rows share a key, the first one wins, so Add
                ' cannot throw on a duplicate key.
                If kv.Key <> "Weight" AndAlso Not String.IsNullOrWhiteSpace(kv.Value) AndAlso
                    Not participant.ContainsKey(kv.Key) Then
                    participant.Add(kv.Key, kv.Value)
                End If
            Next


            RaiseEvent AddParticipantEvent(participant)
            ' Reset controls after adding participant
            ResetControls()
            RaiseEvent ShowToastMessage("New Participant Added.", "Success", 1000)
        Catch ex As Exception
            RaiseEvent ShowToastMessage(ex.Message, "Error", 2000)
        End Try

    End Sub
    Private Sub ResetControls()
        For Each dataItem In ParticipantData
            dataItem.Value = String.Empty
        Next
        ' Setting the text raises WeightedResponseTextBox_TextChanged, which accepts "1".
        Me.WeightedResponseTextBox.Text = "1"
    End Sub
    Private Sub DecimalValidationTextBox(sender As Object, e As TextCompositionEventArgs)
        Dim inputTextBox = DirectCast(sender, TextBox)
        Dim text As String = inputTextBox.Text & e.Text
        Dim value As Decimal
        ' Only a keystroke that parses as a decimal, or a ".", gets past this point. The current
        ' text with the keystroke appended at its end must still pass IsDeciamlText.
        If Decimal.TryParse(e.Text, value) OrElse e.Text.Equals(".") Then
            e.Handled = Not NumericInputHelper.IsDeciamlText(text)
            Return
        End If
        e.Handled = True
    End Sub
    Private Sub DecimalTextBoxPasting(sender As Object, e As DataObjectPastingEventArgs)

        If (e.DataObject.GetDataPresent(GetType(String))) Then
            Dim text = CStr(e.DataObject.GetData(GetType(String)))
            Dim textBox = CType(sender, TextBox)
            Dim combined = textBox.Text.Remove(textBox.SelectionStart, textBox.SelectionLength).Insert(textBox.SelectionStart, text)
            ' Pasted text is checked together with the text it joins, and anything that is not
            ' text is refused.
            If Not NumericInputHelper.IsDeciamlText(combined) Then
                e.CancelCommand()
            End If
        Else
            e.CancelCommand()
        End If
    End Sub
    Private Sub WeightedResponseTextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' An empty box, "0" or invalid text falls back to "1". SelectAll lets the next keystroke
        ' replace that default.
        If String.IsNullOrEmpty(Me.WeightedResponseTextBox.Text) OrElse Me.WeightedResponseTextBox.Text.Equals("0") OrElse
            Not NumericInputHelper.IsDeciamlText(Me.WeightedResponseTextBox.Text) Then
            Me.WeightedResponseTextBox.Text = "1"
            Me.WeightedResponseTextBox.SelectAll()
            Return
        End If
        ' Example: "12345.6" is over 9999. Splitting gives "12345" and "6", the last integer digit
        ' is dropped, and the text becomes "1234.6". Setting Text runs this handler again on the
        ' shorter value.
        If CDbl(Me.WeightedResponseTextBox.Text) > 9999 Then
            Dim textNumbers = Split(Me.WeightedResponseTextBox.Text, ".")
            textNumbers(0) = textNumbers(0).Substring(0, textNumbers(0).Length - 1)
            Me.WeightedResponseTextBox.Text = Join(textNumbers, ".")
            Me.WeightedResponseTextBox.CaretIndex = Me.WeightedResponseTextBox.Text.Length
        End If
    End Sub
    Private Sub Cancel_Click(sender As Object, e As Windows.RoutedEventArgs)
        RaiseEvent HidePopup()
    End Sub
    Private Sub ComboBox_Loaded(sender As Object, e As Windows.RoutedEventArgs)
        Dim txtBox = DirectCast(sender, ComboBox)
        ' This expects the editable ComboBox template, which has PART_EditableTextBox. It caps
        ' typed values at 255 characters.
        Dim editableTextBox = DirectCast(txtBox.Template.FindName("PART_EditableTextBox", txtBox), TextBox)
        editableTextBox.MaxLength = 255
    End Sub
    Private Sub ParticipantTextBox_KeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Enter Then
            AddParticipant()
        End If
    End Sub
    Private Sub ComboBox_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        Dim combo As ComboBox = TryCast(sender, ComboBox)
        Dim colData = TryCast(combo.DataContext, ColorDataVM)
        ' For the offline support column, any key is blocked once the text is longer than 4
        ' characters. Before that, anything other than the top-row keys D0 to D9 is blocked.
        If colData.Key = OfflineSupportColumn Then
            If combo.Text.Length > 4 OrElse e.Key < Key.D0 OrElse e.Key > Key.D9 OrElse _
             (e.Key >= Key.NumPad0 AndAlso e.Key <= Key.NumPad9) Then
                e.Handled = True
            End If
        End If
        ' Backspace, Delete and Ctrl+A are re-enabled after the checks above, so the user can
        ' still shorten or select a value that has hit the limit.
        If (e.Key = Key.Back OrElse e.Key = Key.Delete OrElse (e.Key = Key.A AndAlso Keyboard.Modifiers = ModifierKeys.Control)) Then
            e.Handled = False
        End If
    End Sub
End Class
