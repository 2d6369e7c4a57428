' Keeps a bindable list of text item counts and updates it one item at a time.
' AddTextItemToSummary matches the item without regard to case, raises its count or adds a new
' entry, then recomputes every share from the new total. TopTextItemOccurences returns a requested
' number of entries ordered by count, highest first. Errors in either method are passed to
' Common.HandleException.
Imports System.ComponentModel

<Serializable()> _
Public Class TextItemOccurenceSummary
    Implements INotifyPropertyChanged

    <NonSerialized()>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Property TextItemOccurences() As BindingList(Of TextItemOccurence)
        Get
            Return _TextItemOccurences
        End Get
        Set(ByVal value As BindingList(Of TextItemOccurence))
            _TextItemOccurences = value
            OnPropertyChanged("TextItemOccurences")
        End Set
    End Property
    Private _TextItemOccurences As New BindingList(Of TextItemOccurence)

    Public Sub AddTextItemToSummary(ByVal TargetTextItem As String)
        Try

            Dim isTextItemInList As Boolean = False
            Dim targetTextItemIndex As Integer = -1 'Initialized to invalid index so will generate error if not set
            Dim totTextItemOccurences As Integer = 0
            ' One pass both sums the existing counts and looks for the item. If several entries
            ' match, the last matching index is the one used.
            For i As Integer = 0 To Me.TextItemOccurences.Count - 1
                totTextItemOccurences += Me.TextItemOccurences(i).AbsoluteOccurrences
                ' UCase makes the match case-insensitive, so "Yes" and "yes" share one entry, and
                ' its TextItem keeps the spelling that was added first.
                If UCase(Me.TextItemOccurences(i).TextItem) = UCase(TargetTextItem) Then
                    isTextItemInList = True
                    targetTextItemIndex = i
                End If
            Next
            'So far this processing includes the current text message text item so add this to the total
            totTextItemOccurences += 1

            If isTextItemInList Then
                Me.TextItemOccurences(targetTextItemIndex).AbsoluteOccurrences += 1
            Else
                Dim NewTextItemOccurence As New TextItemOccurence
                NewTextItemOccurence.TextItem = TargetTextItem
                NewTextItemOccurence.AbsoluteOccurrences += 1
                Me.TextItemOccurences.Add(NewTextItemOccurence)
            End If
            For i As Integer = 0 To Me.TextItemOccurences.Count - 1
                ' VB's / on integers yields a Double, which is stored as Single. Example: with
                ' counts A=3 and B=1, adding "a" makes the total 5 and A 4, so the shares become
                ' 0.8 and 0.2. The total is at least 1 here, so there is no division by zero.
                Me.TextItemOccurences(i).PercentOccurences = Me.TextItemOccurences(i).AbsoluteOccurrences / (totTextItemOccurences)
            Next

        Catch ex As Exception
            Common.HandleException("AddToSummary()", ex)
        End Try

    End Sub

    Public Function TopTextItemOccurences(ByVal NumberOfTextItemOccurencesToReturn As Integer) As BindingList(Of TextItemOccurence)

        Dim ReturnTextItemOccurencesList As New BindingList(Of TextItemOccurence)


        Try
            ' OrderByDescending is stable, so items with equal counts keep their list order.
            Dim TextItemOccurenceList As IOrderedEnumerable(Of TextItemOccurence) = Me._TextItemOccurences.Select(Function(MyTextItemOccurence) MyTextItemOccurence).OrderByDescending(Function(MyTextItemOccurence) MyTextItemOccurence.AbsoluteOccurrences)
            ' A count of zero or less skips the loop and returns an empty list. Asking for more
            ' entries than exist pads the result with Nothing from ElementAtOrDefault.
            For TextItemOccurenceCounter As Integer = 1 To NumberOfTextItemOccurencesToReturn
                ReturnTextItemOccurencesList.Add(TextItemOccurenceList.ElementAtOrDefault(TextItemOccurenceCounter - 1))
            Next
        Catch ex As Exception
            Common.HandleException("TopTextItemOccurences()", ex)
        End Try

        Return ReturnTextItemOccurencesList

    End Function

End Class
