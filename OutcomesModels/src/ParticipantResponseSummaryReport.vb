''' <summary>
''' Standalone participant report, not derived from ReportBase, that keeps one
''' ParticipantResponseSummary per participant, each with its per-poll entries. Callers feed it one
''' participant-and-poll result at a time through UpdateOrInsertParticipantResponseSummary, which
''' merges by ParticipantKey and PollOrdinal or appends new entries. ToReportHeader copies the
''' identifying and descriptive fields into a ReportHeader. The header fields mirror ReportBase's,
''' but the title and view model ID start with this report's own values.
''' </summary>
<Serializable()> _
Public Class ParticipantResponseSummaryReport
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Applies to the event's backing delegate field, so attached handlers are left out of the
    ''' serialized report. A deserialized report therefore has no subscribers until views bind
    ''' again.
    ''' </summary>
    <NonSerialized()> _
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _ReportKey As String = String.Empty
    Property ReportKey() As String
        Get
            Return _ReportKey
        End Get
        Set(ByVal Value As String)
            _ReportKey = Value
            OnPropertyChanged("ReportKey")
        End Set
    End Property

    ''' <summary>
    ''' Starts with this report's own view model ID, whereas ReportBase starts at Undefined.
    ''' </summary>
    Private _ReportViewModelID As ReportHeader.ReportViewModelIDEnumeration = ReportHeader.ReportViewModelIDEnumeration.ParticipantResponseSummary
    Property ReportViewModelID() As ReportHeader.ReportViewModelIDEnumeration
        Get
            Return _ReportViewModelID
        End Get
        Set(ByVal Value As ReportHeader.ReportViewModelIDEnumeration)
            _ReportViewModelID = Value
            OnPropertyChanged("ReportViewModelID")
        End Set
    End Property

    Private _ReportTitle As String = "Participant Response Summary"
    Property ReportTitle() As String
        Get
            Return _ReportTitle
        End Get
        Set(ByVal Value As String)
            _ReportTitle = Value
            OnPropertyChanged("ReportTitle")
        End Set
    End Property

    Private _ReportSubtitle As String = String.Empty
    Property ReportSubtitle() As String
        Get
            Return _ReportSubtitle
        End Get
        Set(ByVal Value As String)
            _ReportSubtitle = Value
            OnPropertyChanged("ReportSubtitle")
        End Set
    End Property

    Private _ReportDescriptor As String = String.Empty
    Property ReportDescriptor() As String
        Get
            Return _ReportDescriptor
        End Get
        Set(ByVal Value As String)
            _ReportDescriptor = Value
            OnPropertyChanged("ReportDescriptor")
        End Set
    End Property

    Private _ReportNote As String = String.Empty
    Property ReportNote() As String
        Get
            Return _ReportNote
        End Get
        Set(ByVal Value As String)
            _ReportNote = Value
            OnPropertyChanged("ReportNote")
        End Set
    End Property


    Private _ParticipantResponseSummaries As New System.ComponentModel.BindingList(Of ParticipantResponseSummary)
    Public Property ParticipantResponseSummaries() As System.ComponentModel.BindingList(Of ParticipantResponseSummary)
        Get
            Return _ParticipantResponseSummaries
        End Get
        Set(ByVal value As System.ComponentModel.BindingList(Of ParticipantResponseSummary))
            _ParticipantResponseSummaries = value
            OnPropertyChanged("ParticipantResponseSummaries")
        End Set
    End Property


    ''' <summary>
    ''' Leaves ReportKey as String.Empty.
    ''' </summary>
    Sub New()
    End Sub

    ''' <summary>
    ''' Assigns a key from Common.GenerateNewKey.
    ''' </summary>
    Sub New(ByVal GenerateKey As Boolean)

        Try
            Me.ReportKey = Common.GenerateNewKey()
        Catch ex As Exception
            ' If key generation throws, the label built here contains the still-empty ReportKey.
            Common.HandleException("New(" & Me.ReportKey & ")", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a header from this report's fields, with ReportFileType always set to BinaryXML. If
    ''' any assignment throws, the exception goes to Common.HandleException and the partly filled
    ''' header is still returned.
    ''' </summary>
    Public Function ToReportHeader() As ReportHeader

        Dim RH As New ReportHeader
        Try
            RH.ReportKey = Me.ReportKey
            RH.ReportViewModelID = Me.ReportViewModelID
            RH.ReportFileType = ReportHeader.ReportFileTypeEnumeration.BinaryXML
            RH.ReportTitle = Me.ReportTitle
            RH.ReportSubtitle = Me.ReportSubtitle
            RH.ReportDescriptor = Me._ReportDescriptor
            RH.ReportNote = Me._ReportNote
        Catch ex As Exception
            Common.HandleException("ToReportHeader()", ex)
        End Try
        Return RH
    End Function

    ''' <summary>
    ''' Merges one poll result into the report. For each summary whose key matches, it looks for an
    ''' entry with the same PollOrdinal. If it finds one, it copies seven fields from the target
    ''' onto that entry; otherwise it adds the target itself. For example, if P1 has polls 1 and 2,
    ''' a call for poll 2 overwrites in place and the count stays 2, while a call for poll 3 appends
    ''' and the count becomes 3. The loops do not stop at the first match, so duplicate keys or
    ''' ordinals each get updated.
    ''' </summary>
    Public Sub UpdateOrInsertParticipantResponseSummary(ByVal TargetParticipantKey As String, ByVal TargetParticipantDescriptor As String, ByVal TargetParticipantQuestionResponseSummary As ParticipantQuestionResponseSummary)
        Try
            Dim HasParticipantResponseSummary As Boolean = False
            For Each PRS As ParticipantResponseSummary In Me.ParticipantResponseSummaries
                If TargetParticipantKey = PRS.ParticipantKey Then
                    HasParticipantResponseSummary = True
                    Dim HasPollQuestionResponseSummary As Boolean = False
                    For Each PQRS As ParticipantQuestionResponseSummary In PRS.ParticipantQuestionResponseSummaries
                        If PQRS.PollOrdinal = TargetParticipantQuestionResponseSummary.PollOrdinal Then
                            HasPollQuestionResponseSummary = True
                            PQRS.PollDescriptor = TargetParticipantQuestionResponseSummary.PollDescriptor
                            PQRS.IsResponseRecorded = TargetParticipantQuestionResponseSummary.IsResponseRecorded
                            PQRS.ParticipantResponseOrdinal = TargetParticipantQuestionResponseSummary.ParticipantResponseOrdinal
                            PQRS.ParticipantResponseLabel = TargetParticipantQuestionResponseSummary.ParticipantResponseLabel
                            PQRS.ParticipantResponseDescriptor = TargetParticipantQuestionResponseSummary.ParticipantResponseDescriptor
                            PQRS.PointsForResponse = TargetParticipantQuestionResponseSummary.PointsForResponse
                            PQRS.IsResponseCorrect = TargetParticipantQuestionResponseSummary.IsResponseCorrect
                        End If
                    Next
                    ' The append happens after the inner loop ends, because changing a BindingList
                    ' while For Each enumerates it would throw.
                    If HasPollQuestionResponseSummary = False Then
                        PRS.ParticipantQuestionResponseSummaries.Add(TargetParticipantQuestionResponseSummary)
                    End If
                End If
            Next
            ' Also runs after the outer loop has finished. The descriptor is used only here, when
            ' a new participant is created.
            If HasParticipantResponseSummary = False Then
                Dim NewPRS As New ParticipantResponseSummary
                NewPRS.ParticipantKey = TargetParticipantKey
                NewPRS.ParticipantDescriptor = TargetParticipantDescriptor
                NewPRS.ParticipantQuestionResponseSummaries.Add(TargetParticipantQuestionResponseSummary)
                Me.ParticipantResponseSummaries.Add(NewPRS)
            End If

        Catch ex As Exception
            ' On failure the report can be left part-way through a merge, for example with some
            ' fields copied and others not.
            Common.HandleException("UpdateOrInsertParticipantResponseSummary()", ex)
        End Try
    End Sub
End Class
