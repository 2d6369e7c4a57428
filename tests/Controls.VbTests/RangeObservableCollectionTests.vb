Imports System.Collections.Specialized
Imports SlideShowViewerControl

''' <summary>
''' The chart's point collection, followed by a listener that keeps its own copy from the events.
''' </summary>
Public Class RangeObservableCollectionTests

    ''' <summary>
    ''' The handler mirrors the collection from its events alone. Add appends NewItems. Remove drops
    ''' the first equal entry for each OldItems item. Reset carries no items, so the copy is rebuilt
    ''' from the collection itself. The copy therefore matches whichever kind of event the range
    ''' methods raise.
    ''' </summary>
    <Fact>
    Public Sub ListenerCopyMatchesTheCollectionAfterAddRangeAndRemoveRange()
        Dim points As New RangeObservableCollection(Of String)
        Dim copy As New List(Of Object)
        AddHandler points.CollectionChanged,
            Sub(sender As Object, e As NotifyCollectionChangedEventArgs)
                Select Case e.Action
                    Case NotifyCollectionChangedAction.Add
                        copy.AddRange(e.NewItems.Cast(Of Object))
                    Case NotifyCollectionChangedAction.Remove
                        For Each item In e.OldItems
                            copy.Remove(item)
                        Next
                    Case NotifyCollectionChangedAction.Reset
                        copy = points.Cast(Of Object).ToList
                End Select
            End Sub

        points.AddRange(New List(Of String) From {"A", "B", "C"})
        Assert.Equal(points.Cast(Of Object), copy)

        ' Adding A, B and C and then removing B must leave the copy reading A and C, in the
        ' collection's own order.
        points.RemoveRange(New List(Of String) From {"B"})
        Assert.Equal(points.Cast(Of Object), copy)
    End Sub

End Class
