' A WPF popup that lets the user assign colors to the values of a grouping column, in either an
' online or an offline mode. In online mode, InitializeControl and UpdateParticipantData build one
' ColorDataVM per column in ParticipantData, and UpdateCategoryList fills the combobox. Choosing a
' column then builds per-value rows, and the Add or Update button writes them into the
' CategoryColors dictionary it shares with the caller before raising PostAddEditCategoryWork. In
' offline mode, DoOflineTask copies Pcolor into participantOfflineColorData, and Save hands that
' copy back through SaveCategory. The button's Content text picks the branch AddCategory_Click
' takes, and ClearControl uses OfflineFlag to pick which reset to perform.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports PollModels
Public Class AddEditCategoryPopup

    Public participantList As ObservableCollection(Of PollModels.GridParticipant) = New ObservableCollection(Of PollModels.GridParticipant)
    ''' <summary>
    ''' Cloned brushes keyed by group value; while the offline view is open, the empty key is stored
    ''' as "Default".
    ''' </summary>
    Public participantOfflineColorData As New Dictionary(Of String, SolidColorBrush)
    ''' <summary>
    ''' Nothing in this class sets it to True; ClearControl reads it to choose the offline reset and
    ''' then sets it back to False.
    ''' </summary>
    Public OfflineFlag As Boolean = False
    ''' <summary>
    ''' Per-value rows for the selected column; replaced on every selection and read back by
    ''' AddCategory_Click.
    ''' </summary>
    Private CategoryData As New ObservableCollection(Of ColorDataVM)
    ''' <summary>
    ''' One entry per column, keyed by column name; Values may hold duplicates, which
    ''' UpdateCategoryValuesColorList removes with Distinct.
    ''' </summary>
    Private ParticipantData As New ObservableCollection(Of ColorDataVM)
    ''' <summary>
    ''' Column name to (value to color string); it is the caller's dictionary reference, so Add or
    ''' Update changes the caller's data in place.
    ''' </summary>
    Private CategoryColors As Dictionary(Of String, Dictionary(Of String, String))
    Private CategoryList As New List(Of String)
    ''' <summary>
    ''' Must be assigned before DoOflineTask, whose For Each would throw on Nothing.
    ''' </summary>
    Public Pcolor As Dictionary(Of String, SolidColorBrush)
    Public Event HidePopup()
    Public Event ShowToastMessage(message As String, header As String, toastVisibilityTime As Double)
    Public Event PostAddEditCategoryWork()
    Public Event SaveCategory(d As Dictionary(Of String, SolidColorBrush))
    Private Sub Cancel_Click(sender As Object, e As RoutedEventArgs)
        ClearControl()
        RaiseEvent HidePopup()
    End Sub

    ''' <summary>
    ''' Rebuilds ParticipantData from scratch; a column missing from colValues gets an empty value
    ''' list.
    ''' </summary>
    Public Sub InitializeControl(cols As List(Of String), colValues As Dictionary(Of String, IEnumerable(Of String)), categryColors As Dictionary(Of String, Dictionary(Of String, String)))
        CategoryColors = categryColors
        ParticipantData.Clear()

        Dim participantDBColor As Dictionary(Of String, String) = Nothing
        For Each col As String In cols
            Dim values As ObservableCollection(Of String)
            If colValues.ContainsKey(col) Then
                values = New ObservableCollection(Of String)(colValues(col))
            Else
                values = New ObservableCollection(Of String)
            End If

            ' TryGetValue resets participantDBColor to Nothing on a miss, so no column inherits
            ' the previous column's map, and the next line substitutes an empty one.
            categryColors.TryGetValue(col, participantDBColor)
            participantDBColor = If(participantDBColor, New Dictionary(Of String, String))
            ParticipantData.Add(New ColorDataVM(col, "", values, participantDBColor))
        Next
    End Sub
    Public Sub CategorySelected(sender As Object, e As SelectionChangedEventArgs)
        ' Clearing ItemsSource in ClearControl also raises this handler with no selection, which
        ' this guard ignores.
        If (GroupsCombobox.SelectedItem <> Nothing) Then
            Dim headerSelected As String = GroupsCombobox.SelectedValue.ToString()
            'Update the categoryview colors here and change the ItemSource of categoryview
            UpdateCategoryValuesColorList(headerSelected)
        End If
    End Sub
    Public Sub UpdateCategoryValuesColorList(selectedValue As String)
        Try
            ' First throws when no entry matches the column; the Catch shows it as a toast.
            Dim values As List(Of String) = ParticipantData.Where(Function(x) x.Key = selectedValue).First().Values.Distinct.ToList()

            CategoryData = New ObservableCollection(Of ColorDataVM)
            ' For example, values {"B","A","B"} become ["A","B"], giving two rows that each carry
            ' the full value list and the column's color map.
            values.Sort()
            For Each value As String In values
                If CategoryColors.ContainsKey(selectedValue) Then
                    CategoryData.Add(New ColorDataVM(selectedValue, value, New ObservableCollection(Of String)(values), CategoryColors(selectedValue)))
                Else
                    CategoryData.Add(New ColorDataVM(selectedValue, value, New ObservableCollection(Of String)(values), New Dictionary(Of String, String)))
                End If
            Next
            Ofline.Visibility = Visibility.Collapsed
            Online.Visibility = Visibility.Visible
            CategoryDataControl.ItemsSource = CategoryData
        Catch ex As Exception
            RaiseEvent ShowToastMessage(ex.Message, "Error", 4000)
        End Try
    End Sub
    Public Sub AddCategory_Click(sender As Object, e As RoutedEventArgs)
        Dim defaultColor As SolidColorBrush
        Try
            ' "Save" is set by DoOflineTask, "Update" by UpdateCategoryList or the offline reset,
            ' and "Add" by the online reset.
            If AddEditCategoryBtn.Content = "Save" Then
                'Save Case
                If (participantOfflineColorData.ContainsKey("Default")) Then
                    defaultColor = participantOfflineColorData("Default")
                    participantOfflineColorData.Add("", defaultColor)
                    participantOfflineColorData.Remove("Default")
                End If
                CategoryColorChange()
                ClearControl()
                RaiseEvent HidePopup()
            Else
                If (String.IsNullOrEmpty(GroupsCombobox.SelectedValue)) Then
                    RaiseEvent ShowToastMessage("Please select a category.", "Error", 4000)
                    Return
                End If
                Dim selectedCategory = GroupsCombobox.SelectedValue.ToString()
                Dim categoryNew = New Dictionary(Of String, String)()
                For Each categoryVariable In CategoryData
                    ' Add throws on a repeated Value, but the rows come from a Distinct list.
                    categoryNew.Add(categoryVariable.Value, categoryVariable.Color.ToString())
                Next
                ' With no rows, the stored colors for the column stay unchanged.
                If categoryNew.Count <> 0 Then
                    If Not CategoryColors.ContainsKey(selectedCategory) Then
                        CategoryColors.Add(selectedCategory, categoryNew)
                    Else
                        CategoryColors(selectedCategory) = categoryNew
                    End If
                End If
                ' Resetting first means PostAddEditCategoryWork handlers see a cleared popup.
                ClearControl()
                RaiseEvent PostAddEditCategoryWork()
                RaiseEvent HidePopup()
            End If
        Catch ex As Exception
            RaiseEvent ShowToastMessage(ex.Message, "Error", 4000)
        End Try
    End Sub
    Public Sub ClearControl()
        ' The offline reset restores the online panel and controls, leaving the button as
        ' "Update".
        If OfflineFlag Then
            CategoryDataControlOffline.ItemsSource = Nothing
            GroupsCombobox.Visibility = Visibility.Visible
            lbl.Visibility = Visibility.Visible
            Online.Visibility = Visibility.Visible
            Ofline.Visibility = Visibility.Collapsed
            AddEditCategoryBtn.Visibility = Visibility.Visible
            AddEditCategoryBtn.Content = "Update"
            OfflineFlag = False
        Else
            GroupsCombobox.SelectedIndex = -1
            GroupsCombobox.ItemsSource = Nothing
            CategoryDataControl.ItemsSource = Nothing
            CategoryList.Clear()
            AddEditCategoryBtn.Content = "Add"
        End If

    End Sub
    Public Sub DoOflineTask()
        'Get the pcolor dictionary and build it to pass to DB.
        participantOfflineColorData.Clear()
        For Each kv As KeyValuePair(Of String, SolidColorBrush) In Pcolor
            ' CloneCurrentValue gives independent copies, so editing colors in the popup leaves
            ' the Pcolor brushes untouched until SaveCategory.
            participantOfflineColorData.Add(kv.Key, kv.Value.CloneCurrentValue)
        Next
        'Replace the grouping value of "" with Default and bind it to UI
        If (participantOfflineColorData.ContainsKey("")) Then
            ' Add throws if Pcolor already has a "Default" key; the Catch-free method would pass
            ' that exception to the caller.
            participantOfflineColorData.Add("Default", participantOfflineColorData(""))
            participantOfflineColorData.Remove("")
        End If

        CategoryDataControlOffline.ItemsSource = participantOfflineColorData
        GroupsCombobox.Visibility = Visibility.Collapsed
        lbl.Visibility = Visibility.Collapsed
        Online.Visibility = Visibility.Collapsed
        Ofline.Visibility = Visibility.Visible
        AddEditCategoryBtn.Content = "Save"

    End Sub
    Private Sub CategoryColorChange()
        RaiseEvent SaveCategory(participantOfflineColorData)
    End Sub
    ''' <summary>
    ''' Appends each non-empty, non-"Weight" value to its column's list, duplicates included, and
    ''' creates an entry for an unseen column.
    ''' </summary>
    Public Sub UpdateParticipantData(participant As Dictionary(Of String, String))
        Try

            For Each key In participant.Keys
                If Not key.Equals("Weight") Then  'Ignore weight columns
                    Dim value As String = Nothing
                    'first find the ones with same key
                    participant.TryGetValue(key, value)
                    If (Not String.IsNullOrEmpty(value)) Then
                        If ParticipantData.Any(Function(x) x.Key = key) Then
                            'take the values
                            ParticipantData.Where(Function(x) x.Key = key).First().Values.Add(value)
                        Else
                            'create a new entry 
                            Dim values As New ObservableCollection(Of String)
                            values.Add(value)
                            ParticipantData.Add(New ColorDataVM(key, "", values, New Dictionary(Of String, String)))
                        End If
                    End If


                End If
            Next
        Catch ex As Exception
            RaiseEvent ShowToastMessage(ex.Message, "Error", 4000)
        End Try
    End Sub
    ''' <summary>
    ''' In edit mode, all columns are listed and the first is preselected, which fires
    ''' CategorySelected; in add mode, only columns without stored colors are listed.
    ''' </summary>
    Public Sub UpdateCategoryList(allCols As List(Of String), editCategory As Boolean)
        Try
            If (editCategory = True) Then
                GroupsCombobox.ItemsSource = allCols
                GroupsCombobox.SelectedItem = allCols.FirstOrDefault()
                AddEditCategoryBtn.Content = "Update"

            Else
                ' CategoryList is only emptied by the online reset in ClearControl, so calling
                ' this twice without a reset adds the columns twice.
                For Each col In allCols
                    CategoryList.Add(col)
                Next
                'populate the list of category to be displayed in combobox.
                For Each key In CategoryColors.Keys
                    CategoryList.Remove(key)
                    CategoryList.Remove(key)
                Next
                GroupsCombobox.ItemsSource = CategoryList
            End If
        Catch ex As Exception
            RaiseEvent ShowToastMessage(ex.Message, "Error", 4000)
        End Try
    End Sub
End Class
