' A DataGrid user control that takes over the grid's built-in header sorting. A header click
' toggles one direction, passes the column's sort path and direction to the bound SortCommand as a
' SortDescriptionModel, and resets SortDescriptions to that single entry. The sort itself is left
' to the command. SortOnlineBy and SortOnlineDir let the host say which column shows the sort
' arrow, and the arrow is applied from them when the grid loads.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Input
Imports PartyModels

Partial Public Class CustomDataGridControl
    Inherits UserControl

    ''' <summary>
    ''' One direction is kept for all columns, so clicking a different column flips from the last
    ''' direction instead of starting over. It stays Nothing until the first header click.
    ''' </summary>
    Private currentSortDirection As ListSortDirection? = Nothing

    Public Shared ReadOnly SortCommandProperty As DependencyProperty =
        DependencyProperty.Register("SortCommand", GetType(ICommand), GetType(CustomDataGridControl), New PropertyMetadata(Nothing))
    Public Property SortCommand As ICommand
        Get
            Return DirectCast(GetValue(SortCommandProperty), ICommand)
        End Get
        Set(ByVal value As ICommand)
            SetValue(SortCommandProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SortOnlineByProperty As DependencyProperty =
        DependencyProperty.Register("SortOnlineBy", GetType(String), GetType(CustomDataGridControl), New PropertyMetadata(String.Empty))

    Public Property SortOnlineBy As String
        Get
            Return CStr(GetValue(SortOnlineByProperty))
        End Get
        Set(ByVal value As String)
            SetValue(SortOnlineByProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SortOnlineDirProperty As DependencyProperty =
        DependencyProperty.Register("SortOnlineDir", GetType(ListSortDirection), GetType(CustomDataGridControl),
        New PropertyMetadata(ListSortDirection.Ascending))

    Public Property SortOnlineDir As ListSortDirection
        Get
            Return CType(GetValue(SortOnlineDirProperty), ListSortDirection)
        End Get
        Set(ByVal value As ListSortDirection)
            SetValue(SortOnlineDirProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' A reference-type metadata default is one instance shared by every control of this type, so
    ''' the constructor gives each control its own collection.
    ''' </summary>
    Public Shared ReadOnly SortDescriptionsProperty As DependencyProperty =
        DependencyProperty.Register("SortDescriptions", GetType(ObservableCollection(Of SortDescription)), GetType(CustomDataGridControl), New PropertyMetadata(New ObservableCollection(Of SortDescription)))

    Public Property SortDescriptions As ObservableCollection(Of SortDescription)
        Get
            Return CType(GetValue(SortDescriptionsProperty), ObservableCollection(Of SortDescription))
        End Get
        Set(ByVal value As ObservableCollection(Of SortDescription))
            SetValue(SortDescriptionsProperty, value)
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
        SortDescriptions = New ObservableCollection(Of SortDescription)
    End Sub

    ''' <summary>
    ''' Setting Handled stops the DataGrid from sorting its own view, so the order depends on the
    ''' command.
    ''' </summary>
    Private Sub OnlineParticipantsGV_Sorting(sender As Object, e As DataGridSortingEventArgs)
        ' Prevent default sorting behavior
        e.Handled = True
        Dim dataGrid As DataGrid = TryCast(sender, DataGrid)

        ' Manually handle the sorting to maintain the sort in each column

        ' Determine the new sort direction
        If currentSortDirection Is Nothing Then
            currentSortDirection = ListSortDirection.Ascending
        Else
            ' Example: Ascending becomes Descending, and a later click on another column then
            ' gives Ascending.
            currentSortDirection = If(currentSortDirection = ListSortDirection.Ascending, ListSortDirection.Descending, ListSortDirection.Ascending)
        End If

        ' Clear existing sort descriptions and add the new one
        Dim sortProperty As String = e.Column.SortMemberPath
        Dim eventArgs As New SortDescriptionModel() With {
            .SortMemberPath = sortProperty,
            .SortDirection = currentSortDirection.Value
        }
        ' With no command bound, or when CanExecute is False, only SortDescriptions and the header
        ' arrows change.
        If SortCommand IsNot Nothing AndAlso SortCommand.CanExecute(eventArgs) Then
            SortCommand.Execute(eventArgs)
        End If

        ' Clearing before adding keeps exactly one SortDescription, so sorting never spans several
        ' columns.
        SortDescriptions.Clear()
        SortDescriptions.Add(New SortDescription(sortProperty, currentSortDirection.Value))

        ' Update the sort direction indicator in the UI
        For Each column As DataGridColumn In dataGrid.Columns
            If column IsNot e.Column Then
                column.SortDirection = Nothing
            End If
        Next

        e.Column.SortDirection = currentSortDirection
    End Sub

    ''' <summary>
    ''' Clears every column's arrow, then shows SortOnlineDir on the first bound column whose
    ''' binding path equals SortOnlineBy. Any exception is swallowed, and whatever arrows were
    ''' already cleared stay cleared.
    ''' </summary>
    Private Sub UpdateSortCaret_Handler()
        Try

            For Each gridColumn As DataGridColumn In OnlineParticipantsGV.Columns
                gridColumn.SortDirection = Nothing
            Next

            ' Find the first column whose binding path matches the sortProperty
            Dim column As DataGridBoundColumn =
                OnlineParticipantsGV.Columns.OfType(Of DataGridBoundColumn)() _
                .FirstOrDefault(Function(c)
                                    Return DirectCast(c.Binding, Binding).Path.Path = SortOnlineBy
                                End Function)

            ' If nothing matches, for example while SortOnlineBy is still its empty default, no
            ' column shows an arrow.
            If column IsNot Nothing Then
                column.SortDirection = SortOnlineDir
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Applies the host's sort properties to the header arrows once the grid's columns exist.
    ''' </summary>
    Private Sub OnlineParticipantsGV_Loaded(sender As Object, e As RoutedEventArgs)
        UpdateSortCaret_Handler()
    End Sub

End Class
