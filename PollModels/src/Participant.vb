Imports System.ComponentModel
Imports LiteDB

''' <summary>
''' A participant registered to a polling session. LiteDBRepository keeps one record per
''' participant and session.
''' </summary>
<Serializable()>
Public Class Participant
    <BsonId()>
    Public Property Id As Guid = Guid.NewGuid()
    Public Property ParticipantKey As String = String.Empty
    Public Property SessionKey As String = String.Empty
    Public Property KeypadSerialNumber As String = String.Empty
    Public Property DisplayParticipantKey As String = String.Empty
    Public Property FirstName As String = String.Empty
    Public Property LastName As String = String.Empty
    Public Property FN As String = String.Empty
    Public Property LN As String = String.Empty
    Public Property InvitationEmail As String = String.Empty
    Public Property Tag As String = String.Empty
    Public Property ParticipantTag As String = String.Empty
    ''' <summary>
    ''' 1 unless set, the weight the store also gives a participant saved without one.
    ''' </summary>
    Public Property Weight As Decimal? = 1D
    Public Property IsLatecomer As Boolean
    ''' <summary>
    ''' The participant list's other columns (column name, value), as the voting grid keeps them.
    ''' </summary>
    Public Property Descriptors As New Dictionary(Of String, String)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' GenerateKey gives the participant a new key.
    ''' </summary>
    Public Sub New(ByVal GenerateKey As Boolean)
        Try
            If GenerateKey Then Me.ParticipantKey = Common.GenerateNewKey()
        Catch ex As Exception
            Common.HandleException("New(" & GenerateKey & ")", ex)
        End Try
    End Sub
End Class

''' <summary>
''' A participant as a row of the voting grid: keypad, names, weight, category, and the state of
''' the keypad and of its vote on the open question.
''' </summary>
Public Class GridParticipant
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Names on one line are the same state.
    ''' </summary>
    Public Enum ActiveStateEnumeration
        None = 0
        Active = 1
        Inactive = 2
        LowBattery = 3
        Moved = 4
        Offline = 5
        Leave = 6
        Undefined = None
        Online = Active
        StatusOnline = Active
        NotActive = Inactive
    End Enum

    ''' <summary>
    ''' DidNotRespond, Yes, No and Abstain (the third answer, "present"); names on one line are
    ''' the same state.
    ''' </summary>
    Public Enum ResponseStateEnumeration
        DidNotRespond = 0
        Yes = 1
        No = 2
        Abstain = 3
        NotSet = DidNotRespond
        NotVoted = DidNotRespond
        HasNotVoted = DidNotRespond
        NotResponded = DidNotRespond
        NoResponse = DidNotRespond
        Undefined = DidNotRespond
        Unknown = DidNotRespond
        VotedFor = Yes
        voteYesState = Yes
        VotedAgainst = No
        voteNoState = No
        VotedAbstain = Abstain
        Present = Abstain
    End Enum

    ''' <summary>
    ''' The colour of each category, shared by every participant.
    ''' </summary>
    Public Shared Property Category_Color As New Dictionary(Of String, System.Windows.Media.SolidColorBrush)

    Public Property SortingIndex As Integer
    Public Property ParticipantUniqueId As String
    Public Property KeypadSerialNumber As String
    Public Property KeypadSerialNumberStr As String
    Public Property KeypadID As Integer
    Public Property DisplaySN As String
    Public Property Descriptors As New Dictionary(Of String, String)
    Public Property IsOnlineParticipant As Boolean
    Public Property IsHeader As Boolean
    Public Property FN As String
    Public Property LN As String
    Public Property BatteryLevel As Decimal
    Public Property SignalStrength As Integer
    ''' <summary>
    ''' Screen state only: not saved with the participant list.
    ''' </summary>
    <System.Runtime.Serialization.IgnoreDataMember()>
    Public Property ResponseStateColor As System.Windows.Media.SolidColorBrush

    Private _FirstName As String
    Public Property FirstName As String
        Get
            Return _FirstName
        End Get
        Set(ByVal value As String)
            _FirstName = value
            OnPropertyChanged("FirstName")
        End Set
    End Property
    Private _LastName As String
    Public Property LastName As String
        Get
            Return _LastName
        End Get
        Set(ByVal value As String)
            _LastName = value
            OnPropertyChanged("LastName")
        End Set
    End Property
    Private _Weight As Decimal
    Public Property Weight As Decimal
        Get
            Return _Weight
        End Get
        Set(ByVal value As Decimal)
            _Weight = value
            OnPropertyChanged("Weight")
        End Set
    End Property
    Private _Category As String
    Public Property Category As String
        Get
            Return _Category
        End Get
        Set(ByVal value As String)
            _Category = value
            OnPropertyChanged("Category")
        End Set
    End Property
    Private _SelectedAnswerOrdinal As Integer
    Public Property SelectedAnswerOrdinal As Integer
        Get
            Return _SelectedAnswerOrdinal
        End Get
        Set(ByVal value As Integer)
            _SelectedAnswerOrdinal = value
            OnPropertyChanged("SelectedAnswerOrdinal")
        End Set
    End Property
    Private _HasParticipantVoted As Boolean
    Public Property HasParticipantVoted As Boolean
        Get
            Return _HasParticipantVoted
        End Get
        Set(ByVal value As Boolean)
            _HasParticipantVoted = value
            OnPropertyChanged("HasParticipantVoted")
        End Set
    End Property

    ''' <summary>
    ''' Any state but DidNotRespond counts as a vote.
    ''' </summary>
    Private _ResponseState As ResponseStateEnumeration = ResponseStateEnumeration.DidNotRespond
    Public Property ResponseState As ResponseStateEnumeration
        Get
            Return _ResponseState
        End Get
        Set(ByVal value As ResponseStateEnumeration)
            _ResponseState = value
            HasParticipantVoted = (value <> ResponseStateEnumeration.DidNotRespond)
            OnPropertyChanged("ResponseState")
        End Set
    End Property
    Private _ActiveState As ActiveStateEnumeration = ActiveStateEnumeration.None
    Public Property ActiveState As ActiveStateEnumeration
        Get
            Return _ActiveState
        End Get
        Set(ByVal value As ActiveStateEnumeration)
            _ActiveState = value
            OnPropertyChanged("ActiveState")
        End Set
    End Property

    ''' <summary>
    ''' A copy with the keypad, names, weight, online flag and category; the vote and keypad state
    ''' start over. Leading zeros are stripped from the serial, so "000123" becomes "123".
    ''' </summary>
    Public Function Clone() As GridParticipant
        Return New GridParticipant With {.KeypadSerialNumber = If(Me.KeypadSerialNumber, "").TrimStart("0"c),
                                         .DisplaySN = Me.DisplaySN,
                                         .FirstName = Me.FirstName,
                                         .LastName = Me.LastName,
                                         .FN = Me.FN,
                                         .LN = Me.LN,
                                         .Weight = Me.Weight,
                                         .IsOnlineParticipant = Me.IsOnlineParticipant,
                                         .Category = Me.Category}
    End Function

    Public Shared Function CloneList(ByVal Participants As List(Of GridParticipant)) As List(Of GridParticipant)
        Return Participants.Select(Function(p) p.Clone()).ToList()
    End Function
End Class
