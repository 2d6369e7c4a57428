' Adds per-state vote lookups and small data-holder types to the election user control. Each
' lookup takes a state key and returns a Decimal from one of the control's count, weighted or
' total sources, while the nested classes only carry values between other members.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Diagnostics.Eventing
Imports System.IO.Packaging
Imports System.Net.NetworkInformation
Imports System.Reflection.Emit
Imports System.Windows
Imports System.Windows.Automation.Peers
Imports System.Windows.Automation.Provider
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels
Imports CloudVotePathsLocator
Imports CSVLibrary
Imports ElectionAppControlLibrary.ElectionAppUserControl
Imports HardwarePollingManager
Imports LoggingLibrary
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Bson
Imports PollDataStore
Imports PollHubProxyForWPF
Imports PollModels
Imports PollModels.ModelsEnumsAndInterfaces
Imports PollServiceLibrary
Imports Xceed.Wpf.Toolkit
Imports Xceed.Wpf.Toolkit.Primitives
Partial Public Class ElectionAppUserControl
    Inherits UserControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Indexes the _VotesAsCount field directly with the state key; the result is whatever that
    ''' collection holds for the key.
    ''' </summary>
    Private ReadOnly Property StateVoteCount(state As String) As Decimal
        Get
            Return _VotesAsCount(state)
        End Get
    End Property

    Private ReadOnly Property StateWeightedVoteCount(state As String) As Decimal
        Get
            Return _VotesAsWeighted(state)
        End Get
    End Property

    ''' <summary>
    ''' Goes through the control's own default indexer, so its value follows whatever Me(state)
    ''' returns for the key.
    ''' </summary>
    Private ReadOnly Property StateVoteTotal(state As String) As Decimal
        Get
            Return Me(state)
        End Get
    End Property

    ''' <summary>
    ''' Unlike StateWeightedVoteCount, this reads the VotesAsWeighted member instead of the
    ''' _VotesAsWeighted field.
    ''' </summary>
    Private ReadOnly Property StateWeightedVoteTotal(state As String) As Decimal
        Get
            Return VotesAsWeighted(state)
        End Get
    End Property

    ''' <summary>
    ''' Decimal fields can hold fractional weighted tallies as well as whole counts.
    ''' </summary>
    Private Class CanonicalVoteSummary
        Public Property Total As Decimal
        Public Property Yes As Decimal
        Public Property No As Decimal
        Public Property Abstain As Decimal
    End Class

    ''' <summary>
    ''' Pairs a summary with how many responses were mapped onto it and how many were not.
    ''' </summary>
    Private Class VoteProjectionReconciliationResult
        Public Property CanonicalSummary As CanonicalVoteSummary
        Public Property MappedResponses As Integer
        Public Property UnmappedResponses As Integer
    End Class

    Private Class OfflineKeypadVoteUiUpdate
        Public Property KeypadSerialNumber As String
        Public Property KeypadID As Integer
        Public Property SelectedAnswerOrdinal As Integer
    End Class

    ''' <summary>
    ''' Public, unlike the other nested types, so code outside this control can use it; each
    ''' instance describes one participant's response action.
    ''' </summary>
    Public Class OnlineResponseOperation
        Public Property OperationType As OnlineResponseOperationType
        Public Property ParticipantKey As String
        Public Property AnswerOrdinal As Integer
        Public Property TimeStamp As Date
        Public Property LogSuffix As String
    End Class
End Class
