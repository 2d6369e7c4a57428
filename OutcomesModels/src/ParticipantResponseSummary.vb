''' <summary>
''' Holds one participant's results across polls: a key, a descriptor and a list of
''' ParticipantQuestionResponseSummary entries, one per poll. Each of the three totals walks that
''' list and skips entries whose IsResponseRecorded is False, so unanswered polls contribute
''' nothing. ParticipantResponseSummaryReport.UpdateOrInsertParticipantResponseSummary creates and
''' updates these objects and matches them by ParticipantKey.
''' </summary>
<Serializable()> _
Public Class ParticipantResponseSummary
    Implements System.ComponentModel.INotifyPropertyChanged


    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' ParticipantResponseSummaryReport.UpdateOrInsertParticipantResponseSummary compares against
    ''' this value to find the participant's existing entry.
    ''' </summary>
    Private _ParticipantKey As String = String.Empty
    Property ParticipantKey() As String
        Get
            Return _ParticipantKey
        End Get
        Set(ByVal Value As String)
            _ParticipantKey = Value
            OnPropertyChanged("ParticipantKey")
        End Set
    End Property

    ''' <summary>
    ''' Set only when the report first creates this summary; later merges for the same key leave it
    ''' unchanged.
    ''' </summary>
    Private _ParticipantDescriptor As String = String.Empty
    Property ParticipantDescriptor() As String
        Get
            Return _ParticipantDescriptor
        End Get
        Set(ByVal Value As String)
            _ParticipantDescriptor = Value
            OnPropertyChanged("ParticipantDescriptor")
        End Set
    End Property

    Private _ParticipantQuestionResponseSummaries As New System.ComponentModel.BindingList(Of ParticipantQuestionResponseSummary)
    Public Property ParticipantQuestionResponseSummaries() As System.ComponentModel.BindingList(Of ParticipantQuestionResponseSummary)
        Get
            Return _ParticipantQuestionResponseSummaries
        End Get
        Set(ByVal value As System.ComponentModel.BindingList(Of ParticipantQuestionResponseSummary))
            _ParticipantQuestionResponseSummaries = value
            OnPropertyChanged("ParticipantQuestionResponseSummaries")
        End Set
    End Property

    Sub New()
    End Sub

    ''' <summary>
    ''' Counts recorded entries, not answer values. For example, 5 entries with 3 recorded give 3.
    ''' </summary>
    Function TotalResponseCount() As Integer
        Dim total As Integer = 0

        Try
            For Each PQRS As ParticipantQuestionResponseSummary In _ParticipantQuestionResponseSummaries
                If PQRS.IsResponseRecorded Then
                    total += 1
                End If
            Next
        Catch ex As Exception
            ' In each of the three totals, any exception during the walk goes to
            ' Common.HandleException and the partial total is returned.
            Common.HandleException("TotalResponseCount()", ex)
        End Try
        Return total
    End Function


    ''' <summary>
    ''' Sums PointsForResponse over recorded entries only. For example, recorded entries worth 2 and
    ''' 3 plus an unrecorded entry worth 5 give 5.
    ''' </summary>
    Function TotalPoints() As Integer
        Dim total As Integer = 0

        Try
            For Each PQRS As ParticipantQuestionResponseSummary In _ParticipantQuestionResponseSummaries
                If PQRS.IsResponseRecorded Then
                    total += PQRS.PointsForResponse
                End If
            Next
        Catch ex As Exception
            Common.HandleException("TotalPoints()", ex)
        End Try
        Return total
    End Function


    ''' <summary>
    ''' An entry counts only when it is both recorded and correct. A correct flag on an unrecorded
    ''' entry is ignored.
    ''' </summary>
    Function TotalCorrect() As Integer
        Dim total As Integer = 0

        Try
            For Each PQRS As ParticipantQuestionResponseSummary In _ParticipantQuestionResponseSummaries
                If PQRS.IsResponseRecorded Then
                    If PQRS.IsResponseCorrect Then
                        total += 1
                    End If
                End If
            Next
        Catch ex As Exception
            Common.HandleException("TotalCorrect()", ex)
        End Try
        Return total
    End Function
End Class
