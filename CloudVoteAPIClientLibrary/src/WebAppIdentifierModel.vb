''' <summary>
''' Pairs a web-app identifier enum value with a display name and keeps the two in step. Assigning
''' WebAppID, directly or through the one-argument constructor, recomputes WebAppIDName by mapping
''' the value to a name.version string. A new instance starts as Unknown, named "?".
''' </summary>
Public Class WebAppIdentifierModel
    ''' <summary>
    ''' Matches the 21 enum members, Unknown (0) through CloudVotePro_v1 (20). It is a plain field,
    ''' so adding an enum member does not update it.
    ''' </summary>
    Public WebAppIDEnumerationCount As Integer = 21
    Private _WebAppID As WebAppIDEnumeration = WebAppIDEnumeration.Unknown
    Public Property WebAppID As WebAppIDEnumeration
        Set(value As WebAppIDEnumeration)
            _WebAppID = value
            WebAppIDName = WebAppIDEnumerationToString(_WebAppID)
        End Set
        Get
            Return _WebAppID
        End Get
    End Property

    ''' <summary>
    ''' The initializer runs before any constructor body, so New(x) first sets "?" and then replaces
    ''' it through the WebAppID setter.
    ''' </summary>
    Public Property WebAppIDName As String = WebAppIDEnumerationToString(WebAppIDEnumeration.Unknown)
    Public Enum WebAppIDEnumeration
        Unknown = 0
        EZPresenter_v1 = 1
        EZPollIt_v1 = 2
        EZEval_v1 = 3
        GetFeedback_v2 = 4
        EZVoteEssential_v1 = 5
        EZVotePro_v1 = 6
        EZCategories_v1 = 7
        EZTrivia_v1 = 8
        EZScholar_v1 = 9
        TownVote_v1 = 10
        EZVoteElection_v1 = 11
        EZVoteEssential_v2 = 12
        EZVotePro_v2 = 13
        CloudVoteGlass_v1 = 14
        EZVoteElection_v2 = 15
        TelveNex_v1 = 16
        Synelix_v1 = 17
        BrivoLor_v1 = 18
        CloudVote_v1 = 19
        CloudVotePro_v1 = 20
    End Enum

    Public Function WebAppIDEnumerationToString(TargetWebAppID As WebAppIDEnumeration) As String
        ' "?" is returned for Unknown, which has no Case, and for any integer cast to the enum
        ' outside 1 to 20. For example, EZVotePro_v2 (13) maps to EZVotePro.2.
        Dim RetVal As String = "?"
        Select Case TargetWebAppID
            Case WebAppIDEnumeration.EZPresenter_v1
                RetVal = "EZ-Presenter.1"
            Case WebAppIDEnumeration.EZPollIt_v1
                RetVal = "EZ-Poll-It.1"
            Case WebAppIDEnumeration.EZEval_v1
                RetVal = "EZ-Eval.1"
            Case WebAppIDEnumeration.GetFeedback_v2
                RetVal = "GetFeedback.2"
            Case WebAppIDEnumeration.EZVoteEssential_v1
                RetVal = "EZ-VoteEssential.1"
            Case WebAppIDEnumeration.EZVotePro_v1
                RetVal = "EZ-VotePro.1"
            Case WebAppIDEnumeration.EZCategories_v1
                RetVal = "EZ-Categories.1"
            Case WebAppIDEnumeration.EZTrivia_v1
                RetVal = "EZ-Trivia.1"
            Case WebAppIDEnumeration.EZScholar_v1
                RetVal = "EZ-Scholar.1"
            Case WebAppIDEnumeration.TownVote_v1
                RetVal = "TownVote.1"
            Case WebAppIDEnumeration.EZVoteElection_v1
                RetVal = "EZVoteElection.1"
            Case WebAppIDEnumeration.EZVoteEssential_v2
                RetVal = "EZVoteEssential.2"
            Case WebAppIDEnumeration.EZVotePro_v2
                RetVal = "EZVotePro.2"
            Case WebAppIDEnumeration.EZVoteElection_v2
                RetVal = "EZVoteElection.2"
            Case WebAppIDEnumeration.CloudVoteGlass_v1
                RetVal = "CloudVoteGlass.1"
            Case WebAppIDEnumeration.TelveNex_v1
                RetVal = "TelveNex.1"
            Case WebAppIDEnumeration.Synelix_v1
                RetVal = "Synelix.1"
            Case WebAppIDEnumeration.BrivoLor_v1
                RetVal = "BrivoLor.1"
            Case WebAppIDEnumeration.CloudVote_v1
                RetVal = "CloudVote.1"
            Case WebAppIDEnumeration.CloudVotePro_v1
                RetVal = "CloudVotePro.1"
        End Select
        Return RetVal
    End Function

    Public Sub New()
    End Sub

    Public Sub New(TargetWebAppIDEnumeration As WebAppIDEnumeration)
        ' Assigns through the property, not the field, so WebAppIDName is updated too.
        Me.WebAppID = TargetWebAppIDEnumeration
    End Sub
End Class
