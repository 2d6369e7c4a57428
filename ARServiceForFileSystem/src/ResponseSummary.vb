''' <summary>
''' Models per-answer response tallies for a question. Each class raises PropertyChanged from its
''' setters so that data binding can follow changes. Small records pair an answer ordinal with a
''' count, a list of responses, or a list of participant keys. The Question classes hold
''' BindingLists of those records, sum them in ToString, and look up one answer by ordinal.
''' ResponseSummary instead stores counts by position, one slot per answer, and derives the total on
''' every read. It recomputes rounded percentages into its own fixed-length list when that list is
''' read, and its constructor seeds ten zero slots that this depends on.
''' </summary>
Public Class AnswerResponseCount
    Implements ComponentModel.INotifyPropertyChanged
    Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Setters pass the property name as a literal string, and a binding refreshes only if that
    ''' string matches the real property name.
    ''' </summary>
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub
    Private _AnswerOrdinal As Integer
    Public Property AnswerOrdinal As Integer
        Get
            Return _AnswerOrdinal
        End Get
        Set(value As Integer)
            _AnswerOrdinal = value
            ' The event fires after the field is stored, even when the new value equals the old
            ' one, because there is no equality check.
            OnPropertyChanged("AnswerOrdinal")
        End Set
    End Property
    Private _ResponseCount As Integer
    Public Property ResponseCount As Integer
        Get
            Return _ResponseCount
        End Get
        Set(value As Integer)
            _ResponseCount = value
            OnPropertyChanged("ResponseCount")
        End Set
    End Property
    Public Overrides Function ToString() As String
        ' For example, ordinal 2 with 5 responses gives "Answer 2.  5".
        Return "Answer " & _AnswerOrdinal & ".  " & ResponseCount
    End Function
End Class

Public Class AnswerResponses
    Implements ComponentModel.INotifyPropertyChanged
    Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub
    Private _AnswerOrdinal As Integer
    Public Property AnswerOrdinal As Integer
        Get
            Return _AnswerOrdinal
        End Get
        Set(value As Integer)
            _AnswerOrdinal = value
            OnPropertyChanged("AnswerOrdinal")
        End Set
    End Property
    ''' <summary>
    ''' Replacing the list raises PropertyChanged for Responses. Adding or removing items inside the
    ''' list is reported only through the BindingList's own ListChanged event.
    ''' </summary>
    Private _Responses As New ComponentModel.BindingList(Of ARModels.Response)
    Public Property Responses As ComponentModel.BindingList(Of ARModels.Response)
        Get
            Return _Responses
        End Get
        Set(value As ComponentModel.BindingList(Of ARModels.Response))
            _Responses = value
            OnPropertyChanged("Responses")
        End Set
    End Property
    Public Overrides Function ToString() As String
        ' For example, ordinal 3 with four responses gives "Answer 3(4)". If Responses has been
        ' set to Nothing, reading Count here throws.
        Return "Answer " & _AnswerOrdinal & "(" & _Responses.Count & ")"
    End Function
End Class

Public Class AnswerResponseParticipantKeys
    Implements ComponentModel.INotifyPropertyChanged
    Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub
    Private _AnswerOrdinal As Integer
    Public Property AnswerOrdinal As Integer
        Get
            Return _AnswerOrdinal
        End Get
        Set(value As Integer)
            _AnswerOrdinal = value
            OnPropertyChanged("AnswerOrdinal")
        End Set
    End Property
    Private _ParticipantKeys As New ComponentModel.BindingList(Of String)
    Public Property ParticipantKeys As ComponentModel.BindingList(Of String)
        Get
            Return _ParticipantKeys
        End Get
        Set(value As ComponentModel.BindingList(Of String))
            _ParticipantKeys = value
            OnPropertyChanged("ParticipantKeys")
        End Set
    End Property
    Public Overrides Function ToString() As String
        ' Uses the same "Answer n(count)" layout as AnswerResponses, counting keys instead of
        ' responses.
        Return "Answer " & _AnswerOrdinal & "(" & _ParticipantKeys.Count & ")"
    End Function
End Class

Public Class QuestionAnswerResponseCounts
    Implements ComponentModel.INotifyPropertyChanged
    Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub
    ''' <summary>
    ''' Holds one record per answer. Nothing here stops two records from sharing an ordinal.
    ''' </summary>
    Private _AnswerResponseCounts As New ComponentModel.BindingList(Of AnswerResponseCount)
    Public Property AnswerResponseCounts As ComponentModel.BindingList(Of AnswerResponseCount)
        Get
            Return _AnswerResponseCounts
        End Get
        Set(value As ComponentModel.BindingList(Of AnswerResponseCount))
            _AnswerResponseCounts = value
            OnPropertyChanged("AnswerResponseCounts")
        End Set
    End Property
    Public Overrides Function ToString() As String
        ' This local shadows the TotalResponseCount method within ToString, so the loop sums into
        ' the local.
        Dim TotalResponseCount As Integer = 0
        Dim AnswerResponseStr As String = String.Empty
        For Each AnswerResponseCount As AnswerResponseCount In AnswerResponseCounts
            AnswerResponseStr &= "A" & AnswerResponseCount.AnswerOrdinal & " (" & AnswerResponseCount.ResponseCount & ")  "
            TotalResponseCount += AnswerResponseCount.ResponseCount
        Next
        ' For example, A1 with 2 and A2 with 3 gives "Total (5)  A1 (2)  A2 (3)  ", including the
        ' two trailing spaces.
        Return "Total (" & TotalResponseCount.ToString & ")  " & AnswerResponseStr
    End Function

    Public Function TotalResponseCount() As Integer
        ' The function name serves as the accumulator, so an empty list returns 0.
        TotalResponseCount = 0
        Try
            For Each AnswerResponseCount As AnswerResponseCount In AnswerResponseCounts
                TotalResponseCount += AnswerResponseCount.ResponseCount
            Next
        Catch ex As Exception
            ' Any failure is rethrown with the method name as the message and the original
            ' exception kept as the inner exception.
            Throw New Exception("QuestionAnswerResponseCounts.TotalResponseCount", ex)
        End Try
        Return TotalResponseCount
    End Function

    Public Function AnswerResponseCount(ByVal TargetAnswerOrdinal As Integer) As Integer
        ' A missing ordinal leaves this at 0, which cannot be told apart from an answer that
        ' really has zero responses.
        AnswerResponseCount = 0
        Try
            ' The loop does not stop at a match, so if two records share an ordinal, the last
            ' one's count wins.
            For Each AnswerResponseCountObj As AnswerResponseCount In AnswerResponseCounts
                If AnswerResponseCountObj.AnswerOrdinal = TargetAnswerOrdinal Then
                    AnswerResponseCount = AnswerResponseCountObj.ResponseCount
                End If
            Next
        Catch ex As Exception
            Throw New Exception("AnswerResponsCount()", ex)
        End Try
        Return AnswerResponseCount
    End Function

End Class

Public Class QuestionAnswerResponseParticipantKeys
    Implements ComponentModel.INotifyPropertyChanged
    Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub
    Private _AnswerResponseParticipantKeysList As New ComponentModel.BindingList(Of AnswerResponseParticipantKeys)
    Public Property AnswerResponseParticipantKeysList As ComponentModel.BindingList(Of AnswerResponseParticipantKeys)
        Get
            Return _AnswerResponseParticipantKeysList
        End Get
        Set(value As ComponentModel.BindingList(Of AnswerResponseParticipantKeys))
            _AnswerResponseParticipantKeysList = value
            OnPropertyChanged("AnswerResponseParticipantKeysList")
        End Set
    End Property
    Public Overrides Function ToString() As String
        Dim TotalResponseCount As Integer = 0
        Dim AnswerResponseStr As String = String.Empty
        For Each AnswerResponseParticipantKeys As AnswerResponseParticipantKeys In AnswerResponseParticipantKeysList
            AnswerResponseStr &= "A" & AnswerResponseParticipantKeys.AnswerOrdinal & " (" & AnswerResponseParticipantKeys.ParticipantKeys.Count & ")  "
            ' The total is the sum of key counts across all answers, with the same layout as
            ' QuestionAnswerResponseCounts.ToString.
            TotalResponseCount += AnswerResponseParticipantKeys.ParticipantKeys.Count
        Next
        Return "Total (" & TotalResponseCount.ToString & ")  " & AnswerResponseStr
    End Function

    Public Function AnswerResponseParticipantKeys(ByVal TargetAnswerOrdinal As Integer) As ComponentModel.BindingList(Of String)
        ' If no record matches, the caller gets this new empty list, which is not attached to the
        ' summary.
        Dim ParticipantKeys As New ComponentModel.BindingList(Of String)
        Try
            For Each AnswerResponseParticipantKeysObj As AnswerResponseParticipantKeys In AnswerResponseParticipantKeysList
                If AnswerResponseParticipantKeysObj.AnswerOrdinal = TargetAnswerOrdinal Then
                    ' This returns the stored list itself, so changes the caller makes show up in
                    ' the summary. The scan continues, so the last matching record wins.
                    ParticipantKeys = AnswerResponseParticipantKeysObj.ParticipantKeys
                End If
            Next
        Catch ex As Exception
            Throw New Exception("AnswerResponseParticipantKeys()", ex)
        End Try
        Return ParticipantKeys
    End Function

End Class

Public Class QuestionAnswerResponses
    Implements ComponentModel.INotifyPropertyChanged
    Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub
    Private _AnswerResponsesList As New ComponentModel.BindingList(Of AnswerResponses)
    Public Property AnswerResponsesList As ComponentModel.BindingList(Of AnswerResponses)
        Get
            Return _AnswerResponsesList
        End Get
        Set(value As ComponentModel.BindingList(Of AnswerResponses))
            _AnswerResponsesList = value
            OnPropertyChanged("AnswerResponsesList")
        End Set
    End Property
    Public Overrides Function ToString() As String
        Dim TotalResponses As Integer = 0
        Dim AnswerResponseStr As String = String.Empty
        For Each AnswerResponses As AnswerResponses In AnswerResponsesList
            AnswerResponseStr &= "A" & AnswerResponses.AnswerOrdinal & " (" & AnswerResponses.Responses.Count & ")  "
            TotalResponses += AnswerResponses.Responses.Count
        Next
        Return "Total (" & TotalResponses.ToString & ")  " & AnswerResponseStr
    End Function

    Public Function AnswerResponses(ByVal TargetAnswerOrdinal As Integer) As ComponentModel.BindingList(Of ARModels.Response)
        ' The fallback is an empty list that belongs to no record. A match instead returns the
        ' record's own list by reference, and the last match wins.
        AnswerResponses = New ComponentModel.BindingList(Of ARModels.Response)
        Try
            For Each AnswerResponsesObj As AnswerResponses In AnswerResponsesList
                If AnswerResponsesObj.AnswerOrdinal = TargetAnswerOrdinal Then
                    AnswerResponses = AnswerResponsesObj.Responses
                End If
            Next
        Catch ex As Exception
            Throw New Exception("AnswerResponses()", ex)
        End Try
        Return AnswerResponses
    End Function

End Class


<Serializable()>
Public Class ResponseSummary
    Implements ComponentModel.INotifyPropertyChanged
    ''' <summary>
    ''' Marks the event's backing delegate as non-serialized, so bound listeners are not written out
    ''' with the object.
    ''' </summary>
    <NonSerialized> Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' This field holds only the last computed total and is overwritten on every read.
    ''' </summary>
    Private _TotalResponses As Integer = 0
    Public ReadOnly Property TotalResponses As Integer
        Get
            ' The total is rebuilt from the counts on each read. For example, counts 3, 1 and
            ' eight zeros give 4.
            _TotalResponses = 0
            For Each ResponseCount As Integer In ResponseCountForAnswer
                _TotalResponses += ResponseCount
            Next
            Return _TotalResponses
        End Get
    End Property

    ''' <summary>
    ''' Position matters: index 0 holds the first answer's count. Replacing the list does not resize
    ''' the percentage list.
    ''' </summary>
    Private _ResponseCountForAnswer As New ComponentModel.BindingList(Of Integer)
    Public Property ResponseCountForAnswer As ComponentModel.BindingList(Of Integer)
        Get
            Return _ResponseCountForAnswer
        End Get
        Set(value As ComponentModel.BindingList(Of Integer))
            _ResponseCountForAnswer = value
            OnPropertyChanged("ResponseCountForAnswer")
        End Set
    End Property

    Private _ResponsePercentForAnswer As New ComponentModel.BindingList(Of Double)
    Public ReadOnly Property ResponsePercentForAnswer As ComponentModel.BindingList(Of Double)
        Get
            ' When the total is zero, the loop is skipped and the list comes back with its
            ' existing values, which on a new object are ten zeros.
            If TotalResponses > 0 Then
                ' The loop is bounded by the percentage list, not the count list, so the
                ' percentage list never grows. Counts beyond its length get no percentage.
                For Idx As Integer = 0 To _ResponsePercentForAnswer.Count - 1
                    If Idx < ResponseCountForAnswer.Count Then  'Count may be less than list if some responses aren't tabulated
                        ' Integer division in VB yields a Double. For example, counts 1 and 2 give
                        ' a total of 3. With one decimal place the percentages are 33.3 and 66.7,
                        ' and with zero places they are 33 and 67. Rounded values need not sum to
                        ' 100.
                        _ResponsePercentForAnswer(Idx) = CDbl(Decimal.Round(CDec(ResponseCountForAnswer(Idx) / TotalResponses * 100), NumberOfDecimalPlaces, MidpointRounding.AwayFromZero))
                    Else
                        ' A slot with no matching count is set to zero, rounded the same way as
                        ' the other slots.
                        _ResponsePercentForAnswer(Idx) = CDbl(Decimal.Round(Decimal.Zero, NumberOfDecimalPlaces, MidpointRounding.AwayFromZero))
                    End If
                Next
            End If
            Return _ResponsePercentForAnswer
        End Get
    End Property

    ''' <summary>
    ''' The default of 0 gives whole-number percentages. Decimal.Round throws for values outside 0
    ''' to 28.
    ''' </summary>
    Private _NumberOfDecimalPlaces As Integer = 0
    Public Property NumberOfDecimalPlaces As Integer
        Get
            Return _NumberOfDecimalPlaces
        End Get
        Set(value As Integer)
            _NumberOfDecimalPlaces = value
            OnPropertyChanged("NumberOfDecimalPlaces")
        End Set
    End Property
    Public Sub New()
        ' Ten slots are added to each list. The percentage getter only rewrites slots that already
        ' exist, so this fixes how many answers can get a percentage. While seeding, the total
        ' stays zero, so the getter does not recompute.
        For Ordinal As Integer = 1 To 10
            ResponseCountForAnswer.Add(0)
            ResponsePercentForAnswer.Add(0.0#)
        Next
    End Sub

End Class
