' Describes the pass rule for a vote and keeps a bracketed display label in step with it. The
' setters for the threshold, rule, percent flag, IgnoreNonVoters and VoteOverwrite raise
' VotingRuleTypeUpdated. Each constructor wires that event to UpdateVotingRuleString, so the label
' is rebuilt from ToString after every such change. IsPercent drives the opposite pair
' IsCustomSubRulePercent and IsCustomSubRuleNumber, and changing Rule resyncs IsPercent from the
' percent flag.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Newtonsoft.Json
Imports System.Windows.Controls.Primitives
Imports ElectionAppUserControl
Public Class VotingRule
    Implements INotifyPropertyChanged


    Event VotingRuleTypeUpdated()
    Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub NotifyPropertyChanged(<CallerMemberName()>
                                     Optional ByVal PropertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
    ''' <summary>
    ''' The threshold is stored as raw text, default "51". The getter parses it with
    ''' Decimal.TryParse, so " 51 " reads back as "51" and unparseable text such as "abc" reads back
    ''' as "0". The setter notifies even when the value is unchanged.
    ''' </summary>
    Private _DefinedPassPercentag As String = "51"
    Public Property DefinedPassPercentag() As String
        Get
            Dim DefinedPassPercentagValue As Decimal
            If Decimal.TryParse(_DefinedPassPercentag, DefinedPassPercentagValue) Then
                Return CStr(DefinedPassPercentagValue)
            Else
                Return CStr(0)

            End If

        End Get
        Set(ByVal value As String)
            _DefinedPassPercentag = value
            NotifyPropertyChanged("DefinedPassPercentag")
            RaiseEvent VotingRuleTypeUpdated()
        End Set
    End Property
    Private _Rule As VotingRuleEnum
    Public Property Rule() As VotingRuleEnum
        Get
            Return _Rule
        End Get
        Set(ByVal value As VotingRuleEnum)
            If _Rule <> value Then
                _Rule = value
                ' Copies the percent flag into IsPercent. From the defaults (_isPercent False,
                ' percent flag True), the first change of Rule flips IsPercent to True and sets
                ' IsCustomSubRuleNumber to False.
                IsPercent = IsCustomSubRulePercent
                NotifyPropertyChanged("Rule")
                RaiseEvent VotingRuleTypeUpdated()
            End If
        End Set
    End Property
    Private _isPercent As Boolean
    Public Property IsPercent() As Boolean
        Get
            Return _isPercent
        End Get
        Set(ByVal value As Boolean)
            ' Only a real change propagates; the two sub-rule flags are then set to the value and
            ' its negation, which keeps them opposite.
            If _isPercent <> value Then

                _isPercent = value
                IsCustomSubRulePercent = value
                IsCustomSubRuleNumber = Not value
                NotifyPropertyChanged("IsPercent")
                RaiseEvent VotingRuleTypeUpdated()
            End If
        End Set
    End Property
    Private _IsCustomSubRulePercent As Boolean = True
    ''' <summary>
    ''' Setting this directly neither updates IsCustomSubRuleNumber nor raises
    ''' VotingRuleTypeUpdated, so the number flag must be set alongside it, as the second
    ''' constructor does.
    ''' </summary>
    Public Property IsCustomSubRulePercent() As Boolean
        Get
            Return _IsCustomSubRulePercent
        End Get
        Set(ByVal value As Boolean)
            If _IsCustomSubRulePercent <> value Then
                _IsCustomSubRulePercent = value
                NotifyPropertyChanged("IsCustomSubRulePercent")
            End If
        End Set
    End Property
    Private _IsCustomSubRuleNumber As Boolean = False
    Public Property IsCustomSubRuleNumber() As Boolean
        Get
            Return _IsCustomSubRuleNumber
        End Get
        Set(ByVal value As Boolean)
            If _IsCustomSubRuleNumber <> value Then
                _IsCustomSubRuleNumber = value
                NotifyPropertyChanged("IsCustomSubRuleNumber")
            End If
        End Set
    End Property

    Private _IgnoreNonVoters As Boolean = True
    Public Property IgnoreNonVoters() As Boolean
        Get
            Return _IgnoreNonVoters
        End Get
        Set(ByVal value As Boolean)
            _IgnoreNonVoters = value
            NotifyPropertyChanged("IgnoreNonVoters")
            RaiseEvent VotingRuleTypeUpdated()
        End Set
    End Property
    Private _VoteOverwrite As Boolean = True
    Public Property VoteOverwrite() As Boolean
        Get
            Return _VoteOverwrite
        End Get
        Set(ByVal value As Boolean)
            _VoteOverwrite = value
            NotifyPropertyChanged("VoteOverwrite")
            RaiseEvent VotingRuleTypeUpdated()
        End Set
    End Property

    Public Overrides Function ToString() As String
        Dim RuleString = String.Empty
        ' With Rule Custom and the percent flag set, a threshold of "66" gives "66% Majority";
        ' with the flag cleared the same text gives "66 Votes". Any Rule value not listed gives
        ' "Session Rule".
        Select Case Rule
            Case VotingRuleEnum.SimpleMajority
                RuleString = "Simple Majority"
            Case VotingRuleEnum.TwoByThreeMajority
                RuleString = "2/3 Majority"

            Case VotingRuleEnum.Custom
                If IsCustomSubRulePercent Then
                    RuleString = String.Format("{0}% Majority", DefinedPassPercentag)
                Else
                    RuleString = String.Format("{0} Votes", DefinedPassPercentag)
                End If
            Case Else
                RuleString = "Session Rule"
        End Select
        Return RuleString
    End Function

    Private _DefinedPassPercentageString As String

    ''' <summary>
    ''' Kept apart from DefinedPassPercentag: the setter stores whatever
    ''' NumericInputHelper.GetSpecifiedPartOfDecimal returns for the input and 7, and neither
    ''' ToString nor Clone reads it.
    ''' </summary>
    Public Property DefinedPassPercentageString() As String
        Get
            Return _DefinedPassPercentageString
        End Get
        Set(value As String)
            _DefinedPassPercentageString = NumericInputHelper.GetSpecifiedPartOfDecimal(value, 7)

            NotifyPropertyChanged("DefinedPassPercentageString")
        End Set
    End Property

    ' should not be duplicating as both ToString and VotingRuleString compute repeatedly but we should
    ' just raise notify property for ToString
    <JsonIgnore>
    Public Property VotingRuleString() As String
        Get
            ' Empty until the first VotingRuleTypeUpdated, since the constructors only subscribe
            ' and never build the label. After that it holds ToString wrapped in brackets, for
            ' example "[2/3 Majority]".
            Return _VotingRuleString
        End Get
        Private Set(value As String)
            _VotingRuleString = value
            NotifyPropertyChanged("VotingRuleString")
        End Set
    End Property
    <JsonIgnore>
    Private _VotingRuleString As String = String.Empty

    Public Sub New()
        ' A new instance has no subscribers yet, so the removal does nothing and exactly one
        ' handler ends up attached.
        RemoveHandler VotingRuleTypeUpdated, AddressOf UpdateVotingRuleString
        AddHandler VotingRuleTypeUpdated, AddressOf UpdateVotingRuleString
    End Sub

    Public Sub New(ByVal _IsCustomSubRulePercent As Boolean)

        ' Starts the two flags opposite; neither setter raises VotingRuleTypeUpdated, so
        ' VotingRuleString is still empty after this constructor.
        IsCustomSubRulePercent = _IsCustomSubRulePercent
        IsCustomSubRuleNumber = Not _IsCustomSubRulePercent
        RemoveHandler VotingRuleTypeUpdated, AddressOf UpdateVotingRuleString
        AddHandler VotingRuleTypeUpdated, AddressOf UpdateVotingRuleString
    End Sub

    Private Sub UpdateVotingRuleString()
        VotingRuleString = FormatAsTag(Me.ToString())
    End Sub

    Private Function FormatAsTag(ByVal str As String) As String
        Dim TagString = str
        If Not String.IsNullOrEmpty(str) Then

            TagString = "[" & str & "]"
        End If
        Return TagString
    End Function
    <JsonIgnore>
    Public Property ValidateCustomPassPercentageValue As Boolean = True


    ''' <summary>
    ''' Properties are assigned in the listed order after the parameterless constructor has
    ''' subscribed, so each setter that raises the event rebuilds the clone's label. Rule is set
    ''' last so its setter derives IsPercent from the already copied percent flag; if Rule is the
    ''' enum's zero value, IsPercent stays False. The threshold is copied through its getter, so
    ''' unparseable text becomes "0".
    ''' </summary>
    Public Function Clone() As VotingRule
        Return New VotingRule With {
            .IsCustomSubRulePercent = IsCustomSubRulePercent,
            .IsCustomSubRuleNumber = IsCustomSubRuleNumber,
            .DefinedPassPercentag = DefinedPassPercentag,
            .IgnoreNonVoters = IgnoreNonVoters,
            .VoteOverwrite = VoteOverwrite,
            .Rule = Rule
            }
    End Function
End Class
