' Models the tallied results of one poll question. PollResponseSummary carries the question's
' ordinals, text and image locations, plus two bindable lists: one of per-answer tallies and one
' of team score entries. AnswerResponseSummary is the per-answer tally. Data flows up from the
' answer items: TotalResponseCount reads each answer's ResponseCount, and each
' AnswerResponseSummary derives its letter label from its ordinal inside the AnswerOrdinal setter.
' Every setter raises PropertyChanged after storing, with no check for unchanged values.
Imports System.ComponentModel

<Serializable()> Public Class PollResponseSummary
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _PollOrdinal As Integer
    Public Property PollOrdinal() As Integer
        Get
            Return _PollOrdinal
        End Get
        Set(ByVal value As Integer)
            _PollOrdinal = value
            OnPropertyChanged("PollOrdinal")
        End Set
    End Property

    Private _QuestionOrdinal As Integer
    Public Property QuestionOrdinal() As Integer
        Get
            Return _QuestionOrdinal
        End Get
        Set(ByVal value As Integer)
            _QuestionOrdinal = value
            OnPropertyChanged("QuestionOrdinal")
        End Set
    End Property

    ''' <summary>
    ''' Unlike most text fields in these models, the question text and both image paths have no
    ''' initializer, so they start as Nothing until assigned.
    ''' </summary>
    Private _QuestionText As String
    Public Property QuestionText() As String
        Get
            Return _QuestionText
        End Get
        Set(ByVal value As String)
            _QuestionText = value
            OnPropertyChanged("QuestionText")
        End Set
    End Property

    Private _SlideImageURL As String
    Public Property SlideImageURL() As String
        Get
            Return _SlideImageURL
        End Get
        Set(ByVal value As String)
            _SlideImageURL = value
            OnPropertyChanged("SlideImageURL")
        End Set
    End Property

    Private _QuestionImageFilePath As String
    Public Property QuestionImageFilePath() As String
        Get
            Return _QuestionImageFilePath
        End Get
        Set(ByVal value As String)
            _QuestionImageFilePath = value
            OnPropertyChanged("QuestionImageFilePath")
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes go straight to this field, so TotalResponseCount sums whatever list is
    ''' current, including one swapped in through the setter.
    ''' </summary>
    Private _AnswerResponseSummaries As New ComponentModel.BindingList(Of AnswerResponseSummary)
    Public Property AnswerResponseSummaries() As ComponentModel.BindingList(Of AnswerResponseSummary)
        Get
            Return _AnswerResponseSummaries
        End Get
        Set(ByVal value As ComponentModel.BindingList(Of AnswerResponseSummary))
            _AnswerResponseSummaries = value
            OnPropertyChanged("AnswerResponseSummaries")
        End Set
    End Property

    Private _TeamScoreSummaries As New ComponentModel.BindingList(Of TeamScoreSummary)
    Public Property TeamScoreSummaries() As ComponentModel.BindingList(Of TeamScoreSummary)
        Get
            Return _TeamScoreSummaries
        End Get
        Set(ByVal value As ComponentModel.BindingList(Of TeamScoreSummary))
            _TeamScoreSummaries = value
            OnPropertyChanged("TeamScoreSummaries")
        End Set
    End Property

    ''' <summary>
    ''' Adds up ResponseCount across the answer list; for example, counts 3, 5 and 0 give 8, and an
    ''' empty list gives 0. If the loop throws, for instance on a Nothing entry or a Nothing list,
    ''' the exception goes to Common.HandleException and the sum built so far is returned. A failure
    ''' part-way therefore yields a partial total rather than an error.
    ''' </summary>
    Public Function TotalResponseCount() As Integer
        Dim ReturnValue As Integer = 0

        Try
            For Each s As AnswerResponseSummary In Me._AnswerResponseSummaries
                ReturnValue += s.ResponseCount
            Next
        Catch ex As Exception
            Common.HandleException("TotalResponseCount()", ex)
        End Try

        Return ReturnValue
    End Function

End Class

<Serializable()> Public Class AnswerResponseSummary
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Setting the ordinal also sets AnswerLabel by position: 1 gives A, 2 gives B, and so on up to
    ''' 10, which gives J.
    ''' </summary>
    Private _AnswerOrdinal As Integer
    Public Property AnswerOrdinal() As Integer
        Get
            Return _AnswerOrdinal
        End Get
        Set(ByVal value As Integer)
            _AnswerOrdinal = value
            ' PropertyChanged for AnswerOrdinal fires before the label is updated, so a handler
            ' reading AnswerLabel during that notification sees the old letter.
            OnPropertyChanged("AnswerOrdinal")

            Select Case _AnswerOrdinal

                Case 1
                    Me.AnswerLabel = "A"
                    Exit Select

                Case 2
                    Me.AnswerLabel = "B"
                    Exit Select

                Case 3
                    Me.AnswerLabel = "C"
                    Exit Select

                Case 4
                    Me.AnswerLabel = "D"
                    Exit Select

                Case 5
                    Me.AnswerLabel = "E"
                    Exit Select

                Case 6
                    Me.AnswerLabel = "F"
                    Exit Select

                Case 7
                    Me.AnswerLabel = "G"
                    Exit Select

                Case 8
                    Me.AnswerLabel = "H"
                    Exit Select

                Case 9
                    Me.AnswerLabel = "I"
                    Exit Select

                Case 10
                    Me.AnswerLabel = "J"
                    Exit Select

                ' Ordinals outside 1 to 10, including 0 and negatives, leave AnswerLabel
                ' untouched. Setting 3 and then 11 keeps label C, and a fresh instance keeps
                ' Nothing.
                Case Else

            End Select
        End Set
    End Property

    Private _AnswerLabel As String
    ''' <summary>
    ''' AnswerLabel can also be assigned directly, which overrides the derived letter until
    ''' AnswerOrdinal is next set within 1 to 10.
    ''' </summary>
    Public Property AnswerLabel() As String
        Get
            Return _AnswerLabel
        End Get
        Set(ByVal value As String)
            _AnswerLabel = value
            OnPropertyChanged("AnswerLabel")
        End Set
    End Property

    Private _AnswerText As String
    Public Property AnswerText() As String
        Get
            Return _AnswerText
        End Get
        Set(ByVal value As String)
            _AnswerText = value
            OnPropertyChanged("AnswerText")
        End Set
    End Property

    Private _ResponseCount As Integer
    Public Property ResponseCount() As Integer
        Get
            Return _ResponseCount
        End Get
        Set(ByVal value As Integer)
            _ResponseCount = value
            OnPropertyChanged("ResponseCount")
        End Set
    End Property

    ''' <summary>
    ''' Points start at 0 and weight at 1; no computation in this file reads either.
    ''' </summary>
    Private _AnswerPoints As Integer = 0
    Public Property AnswerPoints() As Integer
        Get
            Return _AnswerPoints
        End Get
        Set(ByVal value As Integer)
            _AnswerPoints = value
            OnPropertyChanged("AnswerPoints")
        End Set
    End Property

    Private _AnswerWeight As Integer = 1
    Public Property AnswerWeight() As Integer
        Get
            Return _AnswerWeight
        End Get
        Set(ByVal value As Integer)
            _AnswerWeight = value
            OnPropertyChanged("AnswerWeight")
        End Set
    End Property

    Private _AnswerIsCorrect As Boolean = False
    Public Property AnswerIsCorrect() As Boolean
        Get
            Return _AnswerIsCorrect
        End Get
        Set(ByVal value As Boolean)
            _AnswerIsCorrect = value
            OnPropertyChanged("AnswerIsCorrect")
        End Set
    End Property


End Class
