' Extends ObservableCollection with bulk add and remove that change the inner list directly. After
' each batch it raises one Reset notification plus Count and indexer property changes, instead of
' one event per item. Writing to Items bypasses the base class's per-item events, so the
' notifications raised after each loop are the only ones listeners receive for the batch.
Imports System.Collections.ObjectModel
Imports System.Collections.Generic

Public Class RangeObservableCollection(Of T)
    Inherits ObservableCollection(Of T)

    Private _suppressNotification As Boolean = False

    Private ReadOnly deferredEvents As List(Of Specialized.NotifyCollectionChangedEventArgs) =
        New List(Of Specialized.NotifyCollectionChangedEventArgs)()

    Private hasQueuedDispatcherUpdate As Boolean = False
    Private ReadOnly threshold As Integer = 10

    Private syncRoot As Object = New Object()

    Public Sub AddRange(list As IEnumerable(Of T))
        ' A Nothing sequence is ignored and raises no notification at all.
        If list IsNot Nothing Then
            ' Items are appended in enumeration order. An empty sequence still raises Reset and
            ' both property notifications.
            For Each item As T In list
                Me.Items.Add(item)
            Next

            OnCollectionChanged(New Specialized.NotifyCollectionChangedEventArgs(
                                Specialized.NotifyCollectionChangedAction.Reset))
            OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("Count"))
            ' "Item[]" is the property name WPF bindings use for the indexer, so raising it
            ' refreshes bindings to indexed elements.
            OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("Item[]"))
        End If
    End Sub

    Public Sub RemoveRange(list As IEnumerable(Of T))
        If list IsNot Nothing Then
            For Each item As T In list
                ' Remove drops only the first equal element for each entry, and entries not found
                ' are skipped silently. A duplicate in the argument removes one more match each
                ' time it appears.
                Me.Items.Remove(item)
            Next

            OnCollectionChanged(New Specialized.NotifyCollectionChangedEventArgs(
                                Specialized.NotifyCollectionChangedAction.Reset))
            OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("Count"))
            OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("Item[]"))
        End If
    End Sub

    Protected Overrides Sub ClearItems()
        ' The base clear already raises a Reset event. The Reset event below follows it, so
        ' handlers see both.
        MyBase.ClearItems()
        MyBase.OnCollectionChanged(New Specialized.NotifyCollectionChangedEventArgs(
                                   Specialized.NotifyCollectionChangedAction.Reset))
    End Sub

    Public Sub ReplaceWithRange(newItems As IEnumerable(Of T), oldItems As IEnumerable(Of T))
        OnCollectionChanged(New Specialized.NotifyCollectionChangedEventArgs(
                                   Specialized.NotifyCollectionChangedAction.Replace, newItems, oldItems))
    End Sub

    Private Sub SendNotifications()
        OnCollectionChanged(New Specialized.NotifyCollectionChangedEventArgs(
                                      Specialized.NotifyCollectionChangedAction.Reset))
        OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("Count"))
        OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("Item[]"))
    End Sub
End Class
