' Accumulates keypad poll responses per participant for binding to grids.
' SessionParticipantsViewModel holds a BindingList of ParticipantPollResponsesViewModel, each
' owning a BindingList of PollResponseViewModel, each of which holds the answer ordinals given to
' one poll. SaveParticipantPollResponse fills this tree by finding or creating the participant
' entry by ParticipantKey, then the poll entry by ordinal. PropertyChanged fires only when a whole
' property is replaced; additions inside the lists surface through BindingList's own list-change
' notifications.
Imports System.ComponentModel
Imports PollModels

Public Class SessionParticipantsViewModel
    Implements INotifyPropertyChanged

    Public Sub New()

    End Sub


#Region "Property"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Starts as an empty list so SaveParticipantPollResponse can enumerate and add to it without a
    ''' null check; replacing it through the property drops all accumulated responses.
    ''' </summary>
    Private _ParticipantPollResponsesViewModels As New BindingList(Of ParticipantPollResponsesViewModel)
#End Region

    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Represents the ParticipantPollResponsesViewModels instance MEMBER of the SessionParticipantsViewModels class
    ''' </summary>
    Public Property ParticipantPollResponsesViewModels As BindingList(Of ParticipantPollResponsesViewModel)
        Get
            Return _ParticipantPollResponsesViewModels
        End Get
        Set(value As BindingList(Of ParticipantPollResponsesViewModel))
            _ParticipantPollResponsesViewModels = value
            OnPropertyChanged("ParticipantPollResponsesViewModels")
        End Set
    End Property


    ''' <summary>
    ''' USED TO SAVE A Response of a Participant into the ParticipantPollResponsesViewModel SUBinstances (GRIDS IS B/E the same).
    ''' </summary>
    ''' <param name="TargetResponse"></param>
    ''' <param name="TargetPollOrdinal"></param>
    ''' <remarks></remarks>
    Public Sub SaveParticipantPollResponse(TargetResponse As Response, TargetPollOrdinal As Integer)

        Try

            ' Both flags are set inside the scan and read after it, to decide whether a new poll
            ' entry or a new participant entry must be created.
            Dim ParticipantFoundFlag As Boolean = False
            Dim NewParticipantPollResponsesViewModelObj As ParticipantPollResponsesViewModel
            Dim NewPollResponseViewModelObj As PollResponseViewModel
            Dim PollFoundFlag As Boolean = False

            'Step 1: Check if Participant Already Exists in the ParticipantPollResponsesViewModels
            For Each ParticipantPollResponsesVMObj In ParticipantPollResponsesViewModels
                ' Participants are matched only by ParticipantKey; KeypadID is copied once when
                ' the entry is created and never compared afterwards.
                If (ParticipantPollResponsesVMObj.ParticipantKey = TargetResponse.ParticipantKey) Then

                    ParticipantFoundFlag = True

                    For Each PollResponseVMObj In ParticipantPollResponsesVMObj.PollResponseViewModels
                        ' Every poll entry with a matching ordinal receives the answer, and
                        ' nothing removes earlier answers, so repeat presses accumulate: a
                        ' participant answering poll 2 with ordinal 1 and then ordinal 3 ends with
                        ' AnswerOrdinals holding both, in arrival order.
                        If (PollResponseVMObj.PollOrdinal = TargetPollOrdinal) Then
                            PollFoundFlag = True
                            PollResponseVMObj.AnswerOrdinals.Add(TargetResponse.SelectedAnswerOrdinal)
                        End If
                    Next

                    'Step2: If Participant Found but Poll not found
                    If (Not PollFoundFlag) Then
                        ' A known participant answering this poll for the first time gets a new
                        ' poll entry holding this single answer, appended after the participant's
                        ' existing polls.
                        NewPollResponseViewModelObj = New PollResponseViewModel()
                        NewPollResponseViewModelObj.PollOrdinal = TargetPollOrdinal
                        NewPollResponseViewModelObj.AnswerOrdinals.Add(TargetResponse.SelectedAnswerOrdinal)
                        ParticipantPollResponsesVMObj.PollResponseViewModels.Add(NewPollResponseViewModelObj)
                    End If


                End If
            Next

            'Step2: if Participant Not Found then Initialize new ParticipantPollResponsesViewModel and add it into My List<ParticipantPollResponsesViewModel>
            If (Not ParticipantFoundFlag) Then
                ' For a participant's first response, the entry is built with its first poll and
                ' answer before it is added to the bound list, so bound views see it already
                ' populated.
                NewParticipantPollResponsesViewModelObj = New ParticipantPollResponsesViewModel()
                'Set Participant Info
                NewParticipantPollResponsesViewModelObj.ParticipantKey = TargetResponse.ParticipantKey
                NewParticipantPollResponsesViewModelObj.KeypadID = TargetResponse.KeypadID

                'Set Response Info
                NewPollResponseViewModelObj = New PollResponseViewModel()
                NewPollResponseViewModelObj.PollOrdinal = TargetPollOrdinal
                NewPollResponseViewModelObj.AnswerOrdinals.Add(TargetResponse.SelectedAnswerOrdinal)

                'Append PollResponseViewModelObj into ParticipantPollResponsesViewModelObj
                NewParticipantPollResponsesViewModelObj.PollResponseViewModels.Add(NewPollResponseViewModelObj)

                ParticipantPollResponsesViewModels.Add(NewParticipantPollResponsesViewModelObj)
            End If


        Catch ex As Exception
            ' Any failure, including a missing TargetResponse, is replaced by this generic
            ' exception without the original attached as inner exception, so callers get only this
            ' message.
            Throw New Exception("Problem saving Participant Poll-Response.")
        End Try
    End Sub

End Class


#Region "Legacy"
Public Class ParticipantPollResponsesViewModel
    Implements INotifyPropertyChanged

#Region "Constructor"
    Public Sub New()

    End Sub
#End Region


    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub


#Region "Properties"

    Private _ParticipantKey As String = String.Empty
    Public Property ParticipantKey As String
        Get
            Return _ParticipantKey
        End Get
        Set(value As String)
            _ParticipantKey = value
            OnPropertyChanged("ParticipantKey")
        End Set
    End Property


    Private _KeypadID As Integer
    ''' <summary>
    ''' The value is stored as Integer but exposed as String, so each get and set relies on Visual
    ''' Basic's implicit conversion; a non-numeric string passed to the setter fails that conversion
    ''' at runtime.
    ''' </summary>
    Public Property KeypadID As String
        Get
            Return _KeypadID
        End Get
        Set(value As String)
            _KeypadID = value
            OnPropertyChanged("KeypadID")
        End Set
    End Property


    ''' <summary>
    ''' Created per instance so a new participant entry can receive its first poll entry
    ''' immediately.
    ''' </summary>
    Private _PollResponseViewModels As BindingList(Of PollResponseViewModel) = New BindingList(Of PollResponseViewModel)
    Public Property PollResponseViewModels As BindingList(Of PollResponseViewModel)
        Get
            Return _PollResponseViewModels
        End Get
        Set(value As BindingList(Of PollResponseViewModel))
            _PollResponseViewModels = value
            OnPropertyChanged("PollResponseViewModels")
        End Set
    End Property

#End Region

End Class



''' <summary>
''' Represents ONE Response of a Participant. Is put in a List(Of ParticipantPollResponse) from the SessionParticipantsViewModel.
''' </summary>
''' <remarks><see cref="SessionParticipantsViewModel"/></remarks>
Public Class PollResponseViewModel
    Implements INotifyPropertyChanged

#Region "Properties"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _PollOrdinal As Integer
    Public Property PollOrdinal As Integer
        Get
            Return _PollOrdinal
        End Get
        Set(value As Integer)
            _PollOrdinal = value
            OnPropertyChanged("PollOrdinal")
        End Set
    End Property


    ''' <summary>
    ''' Holds each answer ordinal in arrival order, duplicates included; adding to it raises the
    ''' list's own change notification rather than PropertyChanged.
    ''' </summary>
    Private _AnswerOrdinals As New BindingList(Of String)
    Public Property AnswerOrdinals As BindingList(Of String)
        Get
            Return _AnswerOrdinals
        End Get
        Set(value As BindingList(Of String))
            _AnswerOrdinals = value
            OnPropertyChanged("AnswerOrdinals")
        End Set
    End Property
#End Region

End Class
#End Region
