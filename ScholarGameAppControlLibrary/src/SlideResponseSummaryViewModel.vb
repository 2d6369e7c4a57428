' Manages one slide's response summary: a bindable list of answer rows, the label and result modes
' that it pushes down to every row, and which row is highlighted. ResultsTypeEnum is declared here
' and also used by the rows. Setting a mode updates only the rows in the list at that moment, so
' rows added later keep the row defaults (Alpha, Percent) until the mode is set again.
Imports System.ComponentModel
Imports System.Windows

Public Class SlideResponseSummaryViewModel
    Implements INotifyPropertyChanged
    Public Sub New()

    End Sub
    Public Enum OrdinalLabelTypeEnumeration
        Alpha
        Numeric
    End Enum
    Public Enum ResultsTypeEnum
        Percent
        Numeric
    End Enum

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _Visibility As Visibility = Visibility.Collapsed
    Public Property Visibility As Visibility
        Get
            Return _Visibility
        End Get
        Set(value As Visibility)
            _Visibility = value
            OnPropertyChanged("Visibility")
        End Set
    End Property

    ''' <summary>
    ''' A BindingList tells bound views when rows are added or removed. Replacing the whole list
    ''' does not push the current modes or highlight onto the new rows.
    ''' </summary>
    Private _AnswerResponseSummaryViewModels As BindingList(Of AnswerResponseSummaryViewModel) = New BindingList(Of AnswerResponseSummaryViewModel)
    Public Property AnswerResponseSummaryViewModels As BindingList(Of AnswerResponseSummaryViewModel)
        Get
            Return _AnswerResponseSummaryViewModels
        End Get
        Set(value As BindingList(Of AnswerResponseSummaryViewModel))
            _AnswerResponseSummaryViewModels = value
            OnPropertyChanged("AnswerResponseSummaryViewModels")
        End Set
    End Property

    Private _OrdinalLabelType As OrdinalLabelTypeEnumeration = OrdinalLabelTypeEnumeration.Alpha
    Public Property OrdinalLabelType As OrdinalLabelTypeEnumeration
        Get
            Return _OrdinalLabelType
        End Get
        Set(value As OrdinalLabelTypeEnumeration)
            _OrdinalLabelType = value
            OnPropertyChanged("OrdinalLabelType")
            For Each Response In AnswerResponseSummaryViewModels
                ' This enum and the row's enum are separate types, so the value is converted by
                ' its underlying number. It depends on both enums keeping Alpha and Numeric in the
                ' same order.
                Response.OrdinalLabelType = _OrdinalLabelType
            Next
        End Set
    End Property

    Private _ResultsType As ResultsTypeEnum = ResultsTypeEnum.Percent
    Public Property ResultsType As ResultsTypeEnum
        Get
            Return _ResultsType
        End Get
        Set(value As ResultsTypeEnum)
            _ResultsType = value
            OnPropertyChanged("ResultsType")
            For Each Response In _AnswerResponseSummaryViewModels
                Response.ResultsType = _ResultsType
            Next

        End Set
    End Property

    Private _HighlightedAnswerOrdinal As Integer
    Public Property HighlightedAnswerOrdinal As Integer
        Get
            Return _HighlightedAnswerOrdinal
        End Get
        Set(value As Integer)
            ' Ordinals start at 1. An ordinal out of range, or a repeat of the current one, resets
            ' the value to 0 and sets every row's IsHighlighted to True. With 3 rows, setting 2
            ' makes rows 1 and 3 gray and row 2 gold; setting 2 again turns all three gold and
            ' stores 0. Setting 0 or 4 does the same reset.
            If value > _AnswerResponseSummaryViewModels.Count Or value < 1 Or value = _HighlightedAnswerOrdinal Then
                _HighlightedAnswerOrdinal = 0 'no highlighting
                For Each Response As AnswerResponseSummaryViewModel In _AnswerResponseSummaryViewModels
                    Response.IsHighlighted = True
                Next
            Else
                _HighlightedAnswerOrdinal = value
                For Each Response As AnswerResponseSummaryViewModel In _AnswerResponseSummaryViewModels
                    Response.IsHighlighted = False
                Next
                ' Safe to index by ordinal minus one because the range was checked above. The gold
                ' brush replaces any colour that IsCorrect set on that row.
                _AnswerResponseSummaryViewModels(_HighlightedAnswerOrdinal - 1).IsHighlighted = True
            End If
            OnPropertyChanged("HighlightedAnswerOrdinal")
        End Set
    End Property
End Class
