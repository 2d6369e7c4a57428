''' <summary>
''' Set of display switches for a voting report, each defaulting to True, so a new instance shows
''' everything until a caller turns parts off.
''' </summary>
Public Class VotingReportSettings
    Private _ShowPercentageResult As Boolean = True
    Public Property ShowPercentageResult() As Boolean
        Get
            Return _ShowPercentageResult
        End Get
        Set(value As Boolean)
            _ShowPercentageResult = value
        End Set
    End Property
    ''' <summary>
    ''' Independent of ShowPercentageResult; both can be on at once, and nothing here stops both
    ''' from being False.
    ''' </summary>
    Private _ShowWeightedResult As Boolean = True
    Public Property ShowWeightedResult() As Boolean
        Get
            Return _ShowWeightedResult
        End Get
        Set(value As Boolean)
            _ShowWeightedResult = value
        End Set
    End Property
    Private _ShowFullAnswerText As Boolean = True
    Public Property ShowFullAnswerText() As Boolean
        Get
            Return _ShowFullAnswerText
        End Get
        Set(value As Boolean)
            _ShowFullAnswerText = value
        End Set
    End Property
    ''' <summary>
    ''' No dependency on the other switches is enforced.
    ''' </summary>
    Private _ShowSummary As Boolean = True
    Public Property ShowSummary() As Boolean
        Get
            Return _ShowSummary
        End Get
        Set(value As Boolean)
            _ShowSummary = value
        End Set
    End Property

End Class
