' Holds four independent on/off display options for a voting report. Each raises PropertyChanged
' whenever it is set, so bound controls update. Percentage and weighted results start off, while
' full answer text and summary start on. Nothing keeps the options consistent with one another.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Public Class VotingReportViewModel
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' CallerMemberName fills in the caller's name only when no argument is given. The setters pass
    ''' literal names, so renaming a property means changing its string too, or bound views miss the
    ''' change.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional PropertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Private _ShowPercentageResult As Boolean = False
    Private _ShowWeightedResult As Boolean = False
    Private _ShowFullAnswerText As Boolean = True
    Private _ShowSummary As Boolean = True

    ''' <summary>
    ''' Notification fires even when the new value equals the old one.
    ''' </summary>
    Public Property ShowPercentageResult As Boolean
        Set(value As Boolean)
            _ShowPercentageResult = value
            NotifyPropertyChanged("ShowPercentageResult")
        End Set
        Get
            Return _ShowPercentageResult
        End Get
    End Property
    Public Property ShowWeightedResult As Boolean
        Set(value As Boolean)
            _ShowWeightedResult = value
            NotifyPropertyChanged("ShowWeightedResult")
        End Set
        Get
            Return _ShowWeightedResult
        End Get
    End Property

    Public Property ShowFullAnswerText As Boolean
        Set(value As Boolean)
            _ShowFullAnswerText = value
            NotifyPropertyChanged("ShowFullAnswerText")
        End Set
        Get
            Return _ShowFullAnswerText
        End Get
    End Property

    Public Property ShowSummary As Boolean
        Set(value As Boolean)
            _ShowSummary = value
            NotifyPropertyChanged("ShowSummary")
        End Set
        Get
            Return _ShowSummary
        End Get
    End Property

End Class
