' Represents one poll answer for binding: ordinal, letter label, text, raw and weighted vote
' totals, their percentages, and least-votes and winner flags. Setting AnswerOrdinal also derives
' the letter label. Each vote and percentage setter raises a LeastVotes notification as well,
' although _LeastVotes only changes through its own setter. Clone copies every stored value into a
' new instance, and CloneCollection builds a new observable list of such copies.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Public Class ElectionAnswer
    Implements INotifyPropertyChanged, ICloneable

    ''' <summary>
    ''' Whether the answer has received votes (its raw count is above zero).
    ''' </summary>
    Public ReadOnly Property AnswerState As AnswerStateEnumeration
        Get
            ' Computed from the raw count on each read. For example, 0 gives NoVotes and 0.5 gives
            ' HadVotes. Setting AbsoluteVotes raises no AnswerState notification, so bindings to
            ' this property do not refresh by themselves.
            Return If(_AbsoluteVotes > 0, AnswerStateEnumeration.HadVotes, AnswerStateEnumeration.NoVotes)
        End Get
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' When no name is passed, CallerMemberName supplies the calling property's name, so setters
    ''' can call this with no argument.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<CallerMemberName()> Optional ByVal PropertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
    Private _AnswerOrdinal As Integer
    Private _AnswerText As String
    Private _AnswerLabel As String
    Private _DisplayVotes As String
    Private _AbsoluteVotes As Decimal
    Private _WeightedVotes As Decimal
    Private _AbsolutePercentVotes As Decimal
    Private _WeightedPercentVotes As Decimal
    Private _LeastVotes As Boolean = False
    Private _IsWinner As Boolean

    Public Property AnswerOrdinal As Integer
        Get
            Return _AnswerOrdinal
        End Get
        Set(value As Integer)
            _AnswerOrdinal = value
            NotifyPropertyChanged()
            ' Ordinals 1 to 26 map to capital letters because value + 64 is the character code.
            ' For example, 1 gives 65 "A", 3 gives "C" and 26 gives "Z". Any other ordinal leaves
            ' the existing label unchanged.
            If value >= 1 AndAlso value <= 26 Then
                ' Set through the property rather than the field, so AnswerLabel raises its own
                ' notification too.
                AnswerLabel = Chr(value + 64)
            End If
        End Set
    End Property

    Public Property AnswerText As String
        Get
            Return _AnswerText
        End Get
        Set(value As String)
            _AnswerText = value
            NotifyPropertyChanged()

        End Set
    End Property
    Public Property AnswerLabel As String
        Get
            Return _AnswerLabel
        End Get
        Set(value As String)
            _AnswerLabel = value
            NotifyPropertyChanged()

        End Set
    End Property

    Public Property DisplayVotes As String
        Get
            Return _DisplayVotes
        End Get
        Set(value As String)
            _DisplayVotes = value
            NotifyPropertyChanged()
            ' Tells bindings to re-read LeastVotes. This setter does not change the flag, so
            ' whatever code sets LeastVotes decides its value.
            NotifyPropertyChanged("LeastVotes")

        End Set
    End Property

    Public Property AbsoluteVotes As Decimal
        Get
            Return _AbsoluteVotes
        End Get
        Set(value As Decimal)
            _AbsoluteVotes = value
            NotifyPropertyChanged()
            NotifyPropertyChanged("LeastVotes")

        End Set
    End Property

    Public Property WeightedVotes As Decimal
        Get
            Return _WeightedVotes
        End Get
        Set(value As Decimal)
            _WeightedVotes = value
            NotifyPropertyChanged()
            NotifyPropertyChanged("LeastVotes")

        End Set
    End Property

    Public Property AbsolutePercentVotes As Decimal
        Get
            Return _AbsolutePercentVotes
        End Get
        Set(value As Decimal)
            _AbsolutePercentVotes = value
            NotifyPropertyChanged()
            NotifyPropertyChanged("LeastVotes")
        End Set
    End Property

    Public Property WeightedPercentVotes As Decimal
        Get
            Return _WeightedPercentVotes
        End Get
        Set(value As Decimal)
            _WeightedPercentVotes = value
            NotifyPropertyChanged()
            NotifyPropertyChanged("LeastVotes")

        End Set
    End Property
    Public Property LeastVotes As Boolean
        Get
            Return _LeastVotes
        End Get
        Set(value As Boolean)
            _LeastVotes = value
            NotifyPropertyChanged()

        End Set
    End Property
    Public Property IsWinner As Boolean
        Get
            Return _IsWinner
        End Get
        Set(value As Boolean)
            _IsWinner = value
            NotifyPropertyChanged("IsWinner")

        End Set
    End Property
    Public Function Clone() As Object Implements ICloneable.Clone
        ' Initializers run in the order written. AnswerOrdinal first derives a label, and then
        ' AnswerLabel overwrites it, so the copy keeps the source's label even if it was set by
        ' hand. The new object has no handlers yet, so its setter notifications reach no one.
        Return New ElectionAnswer() With {.AnswerOrdinal = AnswerOrdinal, .AnswerText = AnswerText, .AnswerLabel = AnswerLabel,
                                          .DisplayVotes = DisplayVotes, .AbsoluteVotes = AbsoluteVotes, .WeightedVotes = WeightedVotes,
                                          .AbsolutePercentVotes = AbsolutePercentVotes, .WeightedPercentVotes = WeightedPercentVotes,
                                          .LeastVotes = LeastVotes, .IsWinner = IsWinner}
    End Function

    Public Shared Function CloneCollection(answers As IEnumerable(Of ElectionAnswer)) As ObservableCollection(Of ElectionAnswer)
        Dim res As New ObservableCollection(Of ElectionAnswer)
        ' A Nothing input yields an empty collection instead of an exception.
        If answers Is Nothing Then Return res
        For Each an In answers
            ' Nothing entries are skipped, so the result can have fewer items than the input.
            If an IsNot Nothing Then res.Add(CType(an.Clone, ElectionAnswer))
        Next
        Return res
    End Function

End Class

''' <summary>
''' Whether an answer has received votes (ElectionAnswer.AnswerState).
''' </summary>
Public Enum AnswerStateEnumeration
    NoVotes
    HadVotes
End Enum
