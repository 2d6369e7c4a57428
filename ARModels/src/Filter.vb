Imports System.ComponentModel

''' <summary>
''' A named set of participants picked by their answers to one or more questions. A team is a
''' filter on the team slide: its participants are those that chose the team's answer.
''' </summary>
<Serializable()>
Public Class Filter
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Excluded from serialization so bound views are not saved with the session's filters.
    ''' </summary>
    <NonSerialized()>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _FilterName As String = String.Empty
    Public Property FilterName() As String
        Get
            Return _FilterName
        End Get
        Set(ByVal value As String)
            _FilterName = value
            OnPropertyChanged("FilterName")
        End Set
    End Property
    ''' <summary>
    ''' Session.TeamSlidePollOrdinal, LoadFilterTeamParticipantKeys, TeamFilters, DeleteTeams and
    ''' ResetTeamScores act only on filters with this flag set.
    ''' </summary>
    Private _IsTeam As Boolean
    Public Property IsTeam() As Boolean
        Get
            Return _IsTeam
        End Get
        Set(ByVal value As Boolean)
            _IsTeam = value
            OnPropertyChanged("IsTeam")
        End Set
    End Property
    Private _TeamName As String = String.Empty
    Public Property TeamName() As String
        Get
            Return _TeamName
        End Get
        Set(ByVal value As String)
            _TeamName = value
            OnPropertyChanged("TeamName")
        End Set
    End Property
    ''' <summary>
    ''' For a team filter, the Session team methods read only FilterQuestions(0), so a team filter
    ''' must have at least one entry. Otherwise indexing throws and that method's handler takes the
    ''' exception.
    ''' </summary>
    Private _FilterQuestions As New BindingList(Of FilterQuestion)
    Public Property FilterQuestions() As BindingList(Of FilterQuestion)
        Get
            Return _FilterQuestions
        End Get
        Set(ByVal value As BindingList(Of FilterQuestion))
            _FilterQuestions = value
            OnPropertyChanged("FilterQuestions")
        End Set
    End Property
    ''' <summary>
    ''' LoadFilterTeamParticipantKeys replaces this list with one shared by every matching team.
    ''' Adding or removing keys inside the list raises the list's own events, not PropertyChanged
    ''' here.
    ''' </summary>
    Private _ParticipantKeys As New BindingList(Of String)
    Public Property ParticipantKeys() As BindingList(Of String)
        Get
            Return _ParticipantKeys
        End Get
        Set(ByVal value As BindingList(Of String))
            _ParticipantKeys = value
            OnPropertyChanged("ParticipantKeys")
        End Set
    End Property
    ''' <summary>
    ''' ReCaclulateTeamScores adds each slide score to this, and ResetTeamScores sets it back to 0
    ''' first. Fractional points such as 7.5 are kept because the score is a Single.
    ''' </summary>
    Private _TeamTotalScore As Single
    Public Property TeamTotalScore() As Single
        Get
            Return _TeamTotalScore
        End Get
        Set(ByVal value As Single)
            _TeamTotalScore = value
            OnPropertyChanged("TeamTotalScore")
        End Set
    End Property
    ''' <summary>
    ''' Holds only the score from the session's most recent poll, replaced rather than added to.
    ''' </summary>
    Private _TeamLastScore As Single
    Public Property TeamLastScore() As Single
        Get
            Return _TeamLastScore
        End Get
        Set(ByVal value As Single)
            _TeamLastScore = value
            OnPropertyChanged("TeamLastScore")
        End Set
    End Property
End Class
