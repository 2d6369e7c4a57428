' Backs a moderator-invitation panel. It loads the moderator list from a CloudVoteAPIClient when
' constructed and again whenever QuestionViewModel is assigned, tracks which moderators are
' selected, and keeps IsEnabled in step with that selection. The invite command gathers the Ids of
' the selected moderators into a ModeratorsSendInvitationViewModel and hands it to the assigned
' QuestionViewModel, so QuestionViewModel must be set before the command runs.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports PollHubProxyForWPF
Imports PollModels
Imports CloudVoteAPIClientLibrary
Imports CloudVoteAPIViewModels.ViewModels.ModeratorList
Imports System.Windows.Input

Public Class ModeratorViewModel
    Implements INotifyPropertyChanged, IRequestFocus

    Private Event FocusreguestedQuestionText As EventHandler(Of FocusRequestEventArgs) Implements IRequestFocus.Focusreguested

    ''' <summary>
    ''' Raised when toast message is requested to be invoked
    ''' </summary>
    ''' <param name="message"></param>
    ''' <param name="header"></param>
    ''' <param name="toastVisibilityTime"></param>
    ''' <remarks></remarks>
    Public Event ShowToastMessage(ByVal message As String, ByVal header As String, ByVal toastVisibilityTime As Double)

    Private _ModeratorList As List(Of GetModeratorListDataViewModel)

    Public Property ModeratorList As List(Of GetModeratorListDataViewModel)
        Get
            Return _ModeratorList
        End Get
        Set(ByVal value As List(Of GetModeratorListDataViewModel))
            _ModeratorList = value
            NotifyPropertyChanged("ModeratorList")
        End Set
    End Property

    Private _Refreshing As Boolean = False

    Public Property Refreshing As Boolean
        Get
            Return _Refreshing
        End Get
        Set(ByVal value As Boolean)
            _Refreshing = value
            NotifyPropertyChanged("Refreshing")
        End Set
    End Property

    Private _QuestionViewModel As QuestionViewModel

    Public Property QuestionViewModel As QuestionViewModel
        Get
            Return _QuestionViewModel
        End Get
        Set(ByVal value As QuestionViewModel)
            _QuestionViewModel = value
            ' Refreshing goes False before the reload and True after it, so a binding on it sees a
            ' change on each assignment. The moderator list is fetched again every time
            ' QuestionViewModel is set, which replaces any current selection with the freshly
            ' fetched items.
            Refreshing = False
            ModeratorList = CloudVoteApiClientObj.GetModeratorList() ' as per bug-id =7568
            Refreshing = True
            NotifyPropertyChanged("QuestionViewModel")
        End Set
    End Property

    Private _IsEnabled As Boolean

    Public Property IsEnabled As Boolean
        Get
            Return _IsEnabled
        End Get
        Set(ByVal value As Boolean)
            _IsEnabled = value
            NotifyPropertyChanged("IsEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Command to send invitation to joint moderator 
    ''' </summary>
    ''' <remarks></remarks>
    Private _InviteModeratorCmd As New RelayCommand(AddressOf InviteModeratorCmd_Handler)
    Public ReadOnly Property InviteModeratorCmd As ICommand
        Get
            Return _InviteModeratorCmd
        End Get
    End Property

    ''' <summary>
    ''' Created in the constructor and used for every moderator list fetch.
    ''' </summary>
    Public CloudVoteApiClientObj As CloudVoteAPIClient

#Region "Constructor"
    ''' <summary>
    ''' The list is fetched during construction, before any QuestionViewModel is assigned.
    ''' </summary>
    Sub New()
        CloudVoteApiClientObj = New CloudVoteAPIClient
        ModeratorList = CloudVoteApiClientObj.GetModeratorList()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' IsEnabled is set inside the loop, so an empty list leaves it unchanged, while a non-empty
    ''' list leaves it True.
    ''' </summary>
    Friend Sub SelectAllModerators()
        If ModeratorList IsNot Nothing Then
            For Each moderator In _ModeratorList
                moderator.IsSelected = True
                IsEnabled = True
            Next
        End If
    End Sub

    ''' <summary>
    ''' As with selection, an empty list leaves IsEnabled unchanged, while a non-empty list leaves
    ''' it False.
    ''' </summary>
    Friend Sub UnselectAllModerators()
        If ModeratorList IsNot Nothing Then
            For Each moderator In _ModeratorList
                moderator.IsSelected = False
                IsEnabled = False
            Next
        End If
    End Sub

    ''' <summary>
    ''' Enables the action only while at least one moderator is selected. ModeratorList must be
    ''' non-null here, since Any is called on it directly.
    ''' </summary>
    Friend Sub EnableBtn()
        IsEnabled = ModeratorList.Any(Function(x) x.IsSelected)

    End Sub

    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional PropertyName As String = "")
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

#End Region

    ''' <summary>
    ''' Handler for invite moderator button.
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <remarks></remarks>
    Public Async Sub InviteModeratorCmd_Handler(obj As Object)
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim pollCredential As New Credential
        Dim pollHubService As New PollingHubService

        Dim invitationViewModel As ModeratorsSendInvitationViewModel = New ModeratorsSendInvitationViewModel()
        ' Only the Ids of selected moderators are sent, in list order; with none selected the list
        ' is empty. The call then uses the _QuestionViewModel field directly, so that field must
        ' already be assigned.
        invitationViewModel.ModeratorIdList = ModeratorList.Where(Function(x) x.IsSelected).Select(Function(t) t.Id).ToList()
        _QuestionViewModel.StartHybridSessionCmd_Handler(invitationViewModel)
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
