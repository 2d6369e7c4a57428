' Holds the state of a polling summary view as bindable properties. Each setter stores its value
' and then raises PropertyChanged so bound controls refresh. Most counts are kept as text.
' RegisteredVoters is built from the online and offline counts, so those two setters also announce
' RegisteredVoters. The ThresholdValue setter derives ThresholdWarning, and setBaseIndicator keeps
' the indicator color and text in step.
Imports System.ComponentModel

Public Class PollingSummaryViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' The name is passed as a literal string, so it must match the property name exactly or
    ''' bindings will not update. Renaming a property means changing its string too.
    ''' </summary>
    Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _RegisteredVoters As String = "0"
    Public Property RegisteredVoters() As String
        Get
            ' The result is computed on each read from the two component counts. For example,
            ' Online "120" and Offline "30" give "150 - Online(120), Offline(30)". Both values
            ' must hold integer text: Convert.ToInt32 throws FormatException on non-numeric text.
            Return (Convert.ToInt32(OnlineRegisteredVoters) + Convert.ToInt32(OfflineRegisteredVoters)).ToString & " - Online(" & OnlineRegisteredVoters & "), Offline(" & OfflineRegisteredVoters & ")"
        End Get
        Set(value As String)
            ' The getter does not read this field, so the displayed value always comes from the
            ' online and offline counts.
            _RegisteredVoters = value
            OnPropertyChanged("RegisteredVoters")
        End Set
    End Property

    Private _OnlineRegisteredVoters As String = "0"
    Public Property OnlineRegisteredVoters() As String
        Get
            Return _OnlineRegisteredVoters
        End Get
        Set(value As String)
            _OnlineRegisteredVoters = value
            ' RegisteredVoters is raised as well because its getter depends on this value; without
            ' it the combined total on screen would stay stale.
            OnPropertyChanged("RegisteredVoters")
            OnPropertyChanged("OnlineRegisteredVoters")
        End Set
    End Property

    Private _OfflineRegisteredVoters As String = "0"
    Public Property OfflineRegisteredVoters() As String
        Get
            Return _OfflineRegisteredVoters
        End Get
        Set(value As String)
            _OfflineRegisteredVoters = value
            ' Same as the online setter: the combined RegisteredVoters text must be refreshed
            ' whenever this part changes.
            OnPropertyChanged("RegisteredVoters")
            OnPropertyChanged("OfflineRegisteredVoters")
        End Set
    End Property


    Private _TotalVotesReceived As String = "0"
    Public Property TotalVotesReceived() As String
        Get
            Return _TotalVotesReceived
        End Get
        Set(value As String)
            _TotalVotesReceived = value
            OnPropertyChanged("TotalVotesReceived")
        End Set
    End Property

    ''' <summary>
    ''' The yes, no and abstain counts are set independently of TotalVotesReceived. Nothing in this
    ''' class keeps their sum equal to the total.
    ''' </summary>
    Private _YesVoteCount As String = "0"
    Public Property YesVoteCount() As String
        Get
            Return _YesVoteCount
        End Get
        Set(value As String)
            _YesVoteCount = value
            OnPropertyChanged("YesVoteCount")
        End Set
    End Property

    Private _NoVoteCount As String = "0"
    Public Property NoVoteCount() As String
        Get
            Return _NoVoteCount
        End Get
        Set(value As String)
            _NoVoteCount = value
            OnPropertyChanged("NoVoteCount")
        End Set
    End Property

    Private _AbstainVoteCount As String = "0"
    Public Property AbstainVoteCount() As String
        Get
            Return _AbstainVoteCount
        End Get
        Set(value As String)
            _AbstainVoteCount = value
            OnPropertyChanged("AbstainVoteCount")
        End Set
    End Property


    ''' <summary>
    ''' The answer labels default to Yes, No and Abs. Changing a label changes only the displayed
    ''' text, not any count.
    ''' </summary>
    Private _CustomAnswer1Text As String = "Yes"
    Public Property CustomAnswer1Text() As String
        Get
            Return _CustomAnswer1Text
        End Get
        Set(value As String)
            _CustomAnswer1Text = value
            OnPropertyChanged("CustomAnswer1Text")
        End Set
    End Property

    Private _CustomAnswer2Text As String = "No"
    Public Property CustomAnswer2Text() As String
        Get
            Return _CustomAnswer2Text
        End Get
        Set(value As String)
            _CustomAnswer2Text = value
            OnPropertyChanged("CustomAnswer2Text")
        End Set
    End Property

    Private _CustomAnswer3Text As String = "Abs"
    Public Property CustomAnswer3Text() As String
        Get
            Return _CustomAnswer3Text
        End Get
        Set(value As String)
            _CustomAnswer3Text = value
            OnPropertyChanged("CustomAnswer3Text")
        End Set
    End Property

    ''' <summary>
    ''' This is only a flag for the view. Turning it off does not clear AbstainVoteCount or
    ''' CustomAnswer3Text.
    ''' </summary>
    Private _ThirdAnswerOptionEnabled As Boolean = True
    Public Property ThirdAnswerOptionEnabled() As Boolean
        Get
            Return _ThirdAnswerOptionEnabled
        End Get
        Set(value As Boolean)
            _ThirdAnswerOptionEnabled = value
            OnPropertyChanged("ThirdAnswerOptionEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Replacing the whole collection raises AnswersList. Adding or removing items is reported by
    ''' the ObservableCollection's own CollectionChanged event instead.
    ''' </summary>
    Private _AnswersList As New ObjectModel.ObservableCollection(Of ElectionAnswer)
    Public Property AnswersList() As ObjectModel.ObservableCollection(Of ElectionAnswer)
        Get
            Return _AnswersList
        End Get
        Set(value As ObjectModel.ObservableCollection(Of ElectionAnswer))
            _AnswersList = value
            OnPropertyChanged("AnswersList")
        End Set
    End Property

    ''' <summary>
    ''' Starts on the participants grid until a caller switches it.
    ''' </summary>
    Private _CurrentGridType As ElectionAppEnums.VotingGridTypeEnum = ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid
    Public Property CurrentGridType() As ElectionAppEnums.VotingGridTypeEnum
        Get
            Return _CurrentGridType
        End Get
        Set(value As ElectionAppEnums.VotingGridTypeEnum)
            _CurrentGridType = value
            OnPropertyChanged("CurrentGridType")
        End Set
    End Property

    Private _VotingRule As String = "Simple Majority (More than 50% needed)"
    Public Property VotingRule() As String
        Get
            Return _VotingRule
        End Get
        Set(value As String)
            _VotingRule = value
            OnPropertyChanged("VotingRule")
        End Set
    End Property

    ''' <summary>
    ''' There is no initializer, so StatusText starts as Nothing, unlike the other text properties
    ''' here.
    ''' </summary>
    Private _StatusText As String
    Public Property StatusText() As String
        Get
            Return _StatusText
        End Get
        Set(value As String)
            _StatusText = value
            OnPropertyChanged("StatusText")
        End Set
    End Property

    Private _ResultDisplay As String = "Raw Absolute"
    Public Property ResultDisplay() As String
        Get
            Return _ResultDisplay
        End Get
        Set(value As String)
            _ResultDisplay = value
            OnPropertyChanged("ResultDisplay")
        End Set
    End Property

    ''' <summary>
    ''' Polling starts in the NotYetPolled state.
    ''' </summary>
    Private _PollingStatus As ElectionAppEnums.VotingStatus = ElectionAppEnums.VotingStatus.NotYetPolled
    Public Property PollingStatus() As ElectionAppEnums.VotingStatus
        Get
            Return _PollingStatus
        End Get
        Set(value As ElectionAppEnums.VotingStatus)
            _PollingStatus = value
            OnPropertyChanged("PollingStatus")
        End Set
    End Property

    Private _BaseIndicatorColor As String = "red"
    Public Property BaseIndicatorColor() As String
        Get
            Return _BaseIndicatorColor
        End Get
        Set(value As String)
            _BaseIndicatorColor = value
            OnPropertyChanged("BaseIndicatorColor")
        End Set
    End Property

    Private _BaseIndicatorText As String = "Disconnected"
    Public Property BaseIndicatorText() As String
        Get
            Return _BaseIndicatorText
        End Get
        Set(value As String)
            _BaseIndicatorText = value
            OnPropertyChanged("BaseIndicatorText")
        End Set
    End Property

    ''' <summary>
    ''' Only the exact string "red" yields "Disconnected"; any other value, including "green", empty
    ''' or Nothing, yields "Connected". The color is set first, so two notifications fire in that
    ''' order. Setting BaseIndicatorColor directly leaves the text unchanged, so use this method to
    ''' keep both in step.
    ''' </summary>
    Public Sub setBaseIndicator(color As String)
        BaseIndicatorColor = color
        If color = "red" Then
            BaseIndicatorText = "Disconnected"
        Else
            BaseIndicatorText = "Connected"
        End If
    End Sub


    Private _IsConflictsMonitorEnable As Boolean
    ''' <summary>
    ''' Property to Enable/Disable the Conflicts Monitoring For both Conflicting Voters and Conflicting Votes
    ''' </summary>
    Public Property IsConflictsMonitorEnable() As Boolean
        Get
            Return _IsConflictsMonitorEnable
        End Get
        Set(value As Boolean)
            _IsConflictsMonitorEnable = value
            OnPropertyChanged("IsConflictsMonitorEnable")
        End Set
    End Property


    ''' <summary>
    ''' Both conflict counts are plain integers that start at 0. Callers set them; this class does
    ''' not compute them.
    ''' </summary>
    Private _ConflictingVoters As Integer
    Public Property ConflictingVoters() As Integer
        Get
            Return _ConflictingVoters
        End Get
        Set(value As Integer)
            _ConflictingVoters = value
            OnPropertyChanged("ConflictingVoters")
        End Set
    End Property


    Private _ConflictingVotes As Integer
    Public Property ConflictingVotes() As Integer
        Get
            Return _ConflictingVotes
        End Get
        Set(value As Integer)
            _ConflictingVotes = value
            OnPropertyChanged("ConflictingVotes")
        End Set
    End Property


    ''' <summary>
    ''' Percentage of conflicts Flagged Voters in total 'Online Registered Voters Count'. Example: 2.5% conflicting voters.
    ''' </summary>
    Private _ThresholdValue As String = "0"
    ''' <summary>
    ''' The raw value is stored without the percent sign, and the getter appends "%", so "2.5" reads
    ''' back as "2.5%".
    ''' </summary>
    Public Property ThresholdValue() As String
        Get
            Return _ThresholdValue & "%"
        End Get
        Set(value As String)
            _ThresholdValue = value
            If Not String.IsNullOrEmpty(ThresholdValue) Then
                ' The value is read back through the getter, the trailing percent signs are
                ' trimmed, and Val parses the leading number with "." as the decimal mark. Val
                ' gives 0 for text with no leading number, so "abc" yields level 0. A caller
                ' passing "2.5%" gets "2.5%%", which trims to 2.5 and gives the same level.
                Dim thresholdPercent As Double = Val(ThresholdValue.TrimEnd("%"c))
                ' The levels work like this: 3 or more gives 2, 1 up to below 3 gives 1, and
                ' anything lower gives 0. For example, 2.5 gives 1, 3 gives 2 and 0.4 gives 0.
                If thresholdPercent >= 3 Then
                    ThresholdWarning = 2
                ElseIf thresholdPercent >= 1 Then
                    ThresholdWarning = 1
                Else
                    ThresholdWarning = 0
                End If
            Else
                ThresholdWarning = 0
            End If
            ' ThresholdWarning is updated and notified before ThresholdValue, so listeners see the
            ' new level first.
            OnPropertyChanged("ThresholdValue")
        End Set
    End Property

    ''' <summary>
    ''' The levels are 0, 1 and 2 as set by the ThresholdValue setter. A direct assignment here is
    ''' overwritten the next time ThresholdValue is set.
    ''' </summary>
    Private _ThresholdWarning As Integer = 0
    Public Property ThresholdWarning() As Integer
        Get
            Return _ThresholdWarning
        End Get
        Set(value As Integer)
            _ThresholdWarning = value
            OnPropertyChanged("ThresholdWarning")
        End Set
    End Property

End Class
