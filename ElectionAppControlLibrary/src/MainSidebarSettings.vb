' Holds sidebar-level options with their defaults: a session voting rule of simple majority at 51
' percent that ignores non-voters, display and confirmation toggles, export format choices, motion
' lists, monitoring flags and a countdown timer. Every property is initialized, including the
' nested objects and the lists, so a freshly created instance can be read without null checks.
Imports System.Collections.Generic

Public Class MainSidebarSettings
    ''' <summary>
    ''' Each new instance builds its own VotingRule, so changing the rule on one settings object
    ''' does not affect another's.
    ''' </summary>
    Public Property SessionVotingRule As VotingRule = New VotingRule With {.DefinedPassPercentag = 51, .Rule = ElectionAppUserControl.VotingRuleEnum.SimpleMajority, .IgnoreNonVoters = True}

    Public Property SeperateVotingGrid As Boolean = False
    Public Property AutoPreview As Boolean = True
    Public Property StayOnTop As Boolean = False
    Public Property StayOnTopForOperatorPanel As Boolean = False
    Public Property MoveItemstoBottom As Boolean = False

    Public Property ShowSummary As Boolean = True
    Public Property ConfirmClearResponse As Boolean = True
    Public Property ShowOperatorPanelOnPoll As Boolean = True
    Public Property AutoSave As Boolean = True
    Public Property ShowTips As Boolean = True
    Public Property TipsCount As Long = 2

    Public Property SessionAnonymousMode As Boolean = False

    Public Property TopicActions As TopicActionsViewModel = New TopicActionsViewModel()
    ''' <summary>
    ''' The export type and orientation are plain strings ("Json", "portrait"), so nothing here
    ''' rejects an unrecognized value.
    ''' </summary>
    Public Property TopicExportType As String = "Json"
    Public Property TopicExportOrientationType As String = "portrait" ' Default to portrait

    Public Property MotionList As List(Of String) = New List(Of String)()
    Public Property SecondList As List(Of String) = New List(Of String)()
    Public Property ConfirmVote As Boolean = False

    Public Property MonitorCI As Boolean = False
    Public Property MonitorThreshold As Boolean = False
    Public Property MonitorConflict As Boolean = False
    Public Property AllowVoteChange As Boolean = False
    Public Property RemoveLeastVoteGetter As Boolean = False

    Public Property WebProjectorView As Boolean = False
    ''' <summary>
    ''' ChannelChangeKey is also a free string, defaulting to "Never".
    ''' </summary>
    Public Property ChannelChangeKey As String = "Never"

    Public Property IsCountdownTimer As Boolean = False
    Public Property CountdownTimer As CountdownModel = New CountdownModel
End Class
