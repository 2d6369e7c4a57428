''' <summary>
''' Describes the pass rule for one question, picked by ordinal: a rule kind, a non-voter flag and,
''' for custom rules, a pass value that is either a percentage or a plain number. ToString turns the
''' rule into a short label.
''' </summary>
Public Class VotingRule

    ''' <summary>
    ''' The underlying values run 0 to 2 in declared order, so SimpleMajority is the default for a
    ''' new VotingRule.
    ''' </summary>
    Public Enum VotingRuleType
        SimpleMajority
        TwoByThreeMajority
        Custom
    End Enum
    Private _QuestionOrdinal As Integer
    Public Property QuestionOrdinal() As Integer
        Get
            Return _QuestionOrdinal
        End Get
        Set(value As Integer)
            _QuestionOrdinal = value
        End Set
    End Property
    Private _Rule As VotingRuleType
    Public Property Rule() As VotingRuleType
        Get
            Return _Rule
        End Get
        Set(value As VotingRuleType)
            _Rule = value
        End Set
    End Property
    Private _IgnoreNonVoters As Boolean
    Public Property IgnoreNonVoters() As Boolean
        Get
            Return _IgnoreNonVoters
        End Get
        Set(value As Boolean)
            _IgnoreNonVoters = value
        End Set
    End Property
    Private _IsCustomSubRulePercent As Boolean
    Public Property IsCustomSubRulePercent() As Boolean
        Get
            Return _IsCustomSubRulePercent
        End Get
        Set(value As Boolean)
            _IsCustomSubRulePercent = value
        End Set
    End Property
    Private _PassPercentag As Decimal
    Public Property PassPercentag() As Decimal
        Get
            Return _PassPercentag
        End Get
        Set(value As Decimal)
            _PassPercentag = value
        End Set
    End Property
    Public Overrides Function ToString() As String
        ' Stays empty only when Rule holds a value outside the three named members.
        Dim strRule As String = String.Empty
        Select Case Rule
            Case TorvaNex.VotingRule.VotingRuleType.SimpleMajority
                strRule = "SM"
            Case TorvaNex.VotingRule.VotingRuleType.TwoByThreeMajority
                strRule = "2/3"
            Case TorvaNex.VotingRule.VotingRuleType.Custom
                ' With IsCustomSubRulePercent True, a value of 60 becomes "60%"; otherwise the
                ' Decimal converts implicitly to "60" with no suffix.
                strRule = If(IsCustomSubRulePercent, String.Format("{0}%", PassPercentag), PassPercentag)
        End Select
        Return strRule
    End Function
End Class
