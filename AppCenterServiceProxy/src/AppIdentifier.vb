' Holds one application identifier as an enum value plus a display name. It reports each change
' through INotifyPropertyChanged so bound views can refresh. Setting AppID is the normal path: it
' stores the value, raises a change for AppID, then looks up the display string with
' AppIDEnumerationToString. It assigns that string through AppIDName, which raises a second
' change. AppIDName keeps whatever was last assigned to it, so it matches AppID only when it is
' set through that path.
Imports System.ComponentModel

<Serializable()> _
Public Class AppIdentifier
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Kept by hand to equal the number of enum members (Unknown plus 20 others, 21 in all). It is
    ''' not derived from the enum, so it must be changed whenever a member is added or removed.
    ''' </summary>
    Public AppIDEnumerationCount As Integer = 21
    Private _AppID As AppIDEnumeration = AppIDEnumeration.Unknown
    ''' <summary>
    ''' Initialised by calling the lookup on Unknown, which has no case there, so a new instance
    ''' starts with the name "?" even before AppID is ever set.
    ''' </summary>
    Private _AppIDName As String = AppIDEnumerationToString(AppIDEnumeration.Unknown)
    ''' <summary>
    ''' Members take consecutive numbers from 0 in the order listed. The license export writes these
    ''' numbers rather than names, so inserting or reordering members changes what it outputs.
    ''' </summary>
    Public Enum AppIDEnumeration
        Unknown
        EZPresenter_v1
        EZPollIt_v1
        EZEval_v1
        GetFeedback_v2
        EZVoteEssential_v1
        EZVotePro_v1
        EZCategories_v1
        EZTrivia_v1
        EZScholar_v1
        TownVote_v1
        EZVoteElection_v1
        EZVoteEssential_v2
        EZVotePro_v2
        CloudVoteGlass_v1
        EZVoteElection_v2
        TelveNex_v1
        Synelix_v1
        BrivoLor_v1
        CloudVote_v1
        CloudVotePro_v1
    End Enum
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
    Public Property AppID As AppIDEnumeration
        Set(ByVal value As AppIDEnumeration)
            _AppID = value
            OnPropertyChanged("AppID")
            AppIDName = AppIDEnumerationToString(_AppID)
        End Set
        Get
            Return _AppID
        End Get
    End Property
    Public Property AppIDName As String
        Set(ByVal value As String)
            _AppIDName = value
            OnPropertyChanged("AppIDName")
        End Set
        Get
            Return _AppIDName
        End Get
    End Property
    ''' <summary>
    ''' Maps each member except Unknown to a fixed display string; for example, EZEval_v1 gives
    ''' "EZ-Eval_1". Unknown and any value without a case fall through to the initial "?".
    ''' </summary>
    Public Function AppIDEnumerationToString(ByVal TargetAppID As AppIDEnumeration) As String
        Dim Result As String = "?"
        Select Case TargetAppID
        Case AppIDEnumeration.EZPresenter_v1
            Result = "EZ-Presenter_1"
        Case AppIDEnumeration.EZPollIt_v1
            Result = "EZ-Poll-It_1"
        Case AppIDEnumeration.EZEval_v1
            Result = "EZ-Eval_1"
        Case AppIDEnumeration.GetFeedback_v2
            Result = "GetFeedback_2"
        Case AppIDEnumeration.EZVoteEssential_v1
            Result = "EZ-VoteEssential_1"
        Case AppIDEnumeration.EZVotePro_v1
            Result = "EZ-VotePro_1"
        Case AppIDEnumeration.EZCategories_v1
            Result = "EZ-Categories_1"
        Case AppIDEnumeration.EZTrivia_v1
            Result = "EZ-Trivia_1"
        Case AppIDEnumeration.EZScholar_v1
            Result = "EZ-Scholar_1"
        Case AppIDEnumeration.TownVote_v1
            Result = "TownVote_1"
        Case AppIDEnumeration.EZVoteElection_v1
            Result = "EZVoteElection_1"
        Case AppIDEnumeration.EZVoteEssential_v2
            Result = "EZVoteEssential_2"
        Case AppIDEnumeration.EZVotePro_v2
            Result = "EZVotePro_2"
        Case AppIDEnumeration.EZVoteElection_v2
            Result = "EZVoteElection_2"
        Case AppIDEnumeration.CloudVoteGlass_v1
            Result = "CloudVoteGlass_1"
        Case AppIDEnumeration.TelveNex_v1
            Result = "TelveNex_1"
        Case AppIDEnumeration.Synelix_v1
            Result = "Synelix_1"
        Case AppIDEnumeration.BrivoLor_v1
            Result = "BrivoLor_1"
        Case AppIDEnumeration.CloudVote_v1
            Result = "CloudVote_1"
        Case AppIDEnumeration.CloudVotePro_v1
            Result = "CloudVotePro_1"
        End Select
        Return Result
    End Function
End Class
