Imports System.ComponentModel
Imports System.Linq
Imports System.Threading.Thread
Imports System.Globalization.CultureInfo

''' <summary>
''' Root of the model: it owns the slides, filters and polls and is serialized as a whole, while
''' views bind to its lists.
''' </summary>
<Serializable()>
Public Class Session
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Call this function any time you finish changing the value
    ''' of a property.
    ''' </summary>
    ''' <param name="PropertyName">Model property to flag as changed.</param>
    ''' <remarks></remarks>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _SessionKey As String = String.Empty
    Public Property SessionKey() As String
        Get
            Return _SessionKey
        End Get
        Set(ByVal value As String)
            _SessionKey = value
            OnPropertyChanged("SessionKey")
        End Set
    End Property

    Private _IsTemplateSession As Boolean = True
    Public Property IsTemplateSession() As Boolean
        Get
            Return _IsTemplateSession
        End Get
        Set(ByVal value As Boolean)
            _IsTemplateSession = value
            OnPropertyChanged("IsTemplateSession")
        End Set
    End Property

    Private _SessionName As String = String.Empty
    Public Property SessionName() As String
        Get
            Return _SessionName
        End Get
        Set(ByVal value As String)
            _SessionName = value
            OnPropertyChanged("SessionName")
        End Set
    End Property

    Private _Slides As New BindingList(Of Slide)
    Public Property Slides() As BindingList(Of Slide)
        Get
            Return _Slides
        End Get
        Set(ByVal value As BindingList(Of Slide))
            _Slides = value
            OnPropertyChanged("Slides")
        End Set
    End Property

    Private _IsPolling As Boolean
    Public Property IsPolling() As Boolean
        Get
            Return _IsPolling
        End Get
        Set(ByVal value As Boolean)
            _IsPolling = value
            OnPropertyChanged("IsPolling")
        End Set
    End Property

    Private _MostRecentPollOrdinal As Integer
    Public Property MostRecentPollOrdinal() As Integer
        Get
            Return _MostRecentPollOrdinal
        End Get
        Set(ByVal value As Integer)
            _MostRecentPollOrdinal = value
            OnPropertyChanged("MostRecentPollOrdinal")
        End Set
    End Property
    Private _Filters As New BindingList(Of Filter)
    Public Property Filters() As BindingList(Of Filter)
        Get
            Return _Filters
        End Get
        Set(ByVal value As BindingList(Of Filter))
            _Filters = value
            OnPropertyChanged("Filters")
        End Set
    End Property

    Private _Polls As New BindingList(Of Poll)
    Public Property Polls() As BindingList(Of Poll)
        Get
            Return _Polls
        End Get
        Set(ByVal value As BindingList(Of Poll))
            _Polls = value
            OnPropertyChanged("Polls")
        End Set
    End Property

    ''' <summary>
    ''' Leaves SessionKey empty. New(GenerateKey) is the overload that generates one.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' The argument only selects this overload and labels the error text, so a key is generated for
    ''' False as well. If generation fails, the exception is handled and SessionKey stays empty.
    ''' </summary>
    Public Sub New(GenerateKey As Boolean)
        Try
            SessionKey = Common.GenerateNewKey()
        Catch ex As Exception
            Common.HandleException("New(" & CType(GenerateKey, String) & ")", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebases every slide's background image onto SessionResourcesFolderFullPath, keeping only the
    ''' file name. A failure on one slide ends the loop, and later slides keep their old paths.
    ''' </summary>
    Public Sub UpdateSlideBackgroundImageFileFullPaths _
        (SessionResourcesFolderFullPath As String, PathDelimiter As String)
        Try
            For Each Slide In Slides
                If IsNothing(Slide.BackgroundImageFileName) Then
                    Slide.BackgroundImageFileName = ""
                End If
                ' The name must be taken from the old path before that path is overwritten below.
                ' For example, "C:\old\a.png" with delimiter "\" yields "a.png". If the delimiter
                ' is absent, LastIndexOf gives -1 and the whole path becomes the name.
                If Slide.BackgroundImageFileName = "" Then
                    Slide.BackgroundImageFileName =
                        Slide.BackgroundImageFileFullPath.Substring _
                        (Slide.BackgroundImageFileFullPath.LastIndexOf(PathDelimiter) + 1)
                End If
                Slide.BackgroundImageFileFullPath =
                    SessionResourcesFolderFullPath & PathDelimiter & Slide.BackgroundImageFileName
            Next
        Catch ex As Exception
            Common.HandleException("UpdateSlideBackgroundImageFileFullPaths()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Assume that one and only one slide will be designed as the team name slide we will look for in this function.
    ''' </summary>
    ''' <returns>The question/answer ordinal of the team name.</returns>
    ''' <remarks></remarks>
    Public Function TeamSlidePollOrdinal() As Integer
        Dim Result As Integer = 0 ' presume failure until polled slide found
        Try
            For Each Filter In Filters
                If Filter.IsTeam Then
                    ' QuestionID is 1-based into Slides, so QuestionID 3 reads Slides(2). Only the
                    ' first filter question is used, and with several team filters the last one
                    ' wins. Returns 0 when there is no team filter.
                    Result = Slides(Filter.FilterQuestions(0).QuestionID - 1).PollOrdinal
                End If
            Next
        Catch ex As Exception
            Common.HandleException("TeamSlidePollOrdinal()", ex)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Implemented as a session method because this function needs access to session level collections and 
    ''' types.
    ''' </summary>
    ''' <param name="TargetTeamSlideAnswerOrdinal"></param>
    ''' <param name="TargeParticipantKeys"></param>
    ''' <remarks></remarks>
    Public Sub LoadFilterTeamParticipantKeys(ByVal TargetTeamSlideAnswerOrdinal As Integer,
        ByVal TargeParticipantKeys As BindingList(Of String))
        Try
            For Each Filter In Filters
                If Filter.IsTeam Then
                    ' Every matching team filter receives the same list instance, so a later
                    ' change to that list shows in all of them.
                    If Filter.FilterQuestions(0).AnswerOrdinals.Contains(TargetTeamSlideAnswerOrdinal) Then
                        Filter.ParticipantKeys = TargeParticipantKeys
                    End If
                End If
            Next
        Catch ex As Exception
            Common.HandleException("LoadFilterTeamParticipantKeys()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Return all filters that are set up for teams.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TeamFilters() As BindingList(Of Filter)
        ' A new list holding the same Filter objects. Adding to or removing from it leaves Filters
        ' unchanged, but edits to a filter affect the session's filter.
        Dim Result As New BindingList(Of Filter)
        Try
            For Each Filter In Filters
                If Filter.IsTeam Then
                    Result.Add(Filter)
                End If
            Next
        Catch ex As Exception
            Common.HandleException("TeamFilters()", ex)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' This function will delete all team slides and assocaited filters and filter question and answer ordinals.
    ''' We expect that all floating participant answers have already been deleted.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeleteTeams()
        Try
            Dim TeamFilters As New List(Of Filter)
            If Not Filters Is Nothing Then
                For Each Filter In Filters
                    If Filter.IsTeam Then
                        TeamFilters.Add(Filter)
                    End If
                Next
                ' Removal happens in a second pass because removing from Filters while enumerating
                ' it would throw.
                For Each Filter In TeamFilters
                    Filters.Remove(Filter)
                Next
                'We only need to remove one polled slide no matter how many teams are being tracked.
                If TeamFilters.Count > 0 Then
                    ' Takes the team slide to be the last slide and removes it once, however many
                    ' team filters there were. If Slides is empty, Last throws after the filters
                    ' are already removed, and the exception is handled.
                    Slides.Remove(Slides.Last)
                End If


            End If ' no teams are defined so nothing to do
        Catch ex As Exception
            Common.HandleException("DeleteTeams()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reset all team scores in preparation for re-running polling.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ResetTeamScores()
        Try
            For Each Filter In Filters
                If Filter.IsTeam Then
                    Filter.TeamTotalScore = 0
                    Filter.TeamLastScore = 0
                End If
            Next
        Catch ex As Exception
            Common.HandleException("ResetTeamScores()", ex)
        End Try
    End Sub

    Public Function PolledSlidesInPollingOrder() As BindingList(Of Slide)
        Dim Result As New BindingList(Of Slide)
        Try
            ' A PollOrdinal of 0 or below marks an unpolled slide. Order By is stable, so equal
            ' ordinals keep slide order. Ordinals 0, 3, 1 give the slides with 1 then 3.
            Dim PolledSlides = From PolledSlide In Slides
                              Where PolledSlide.PollOrdinal > 0
                              Order By PolledSlide.PollOrdinal
            For Each PolledSlide In PolledSlides
                Result.Add(PolledSlide)
            Next
        Catch ex As Exception
            Common.HandleException("PolledSlidesInPollingOrder()", ex)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Excluded from serialization so subscribed views are not written out with the session.
    ''' </summary>
    <NonSerialized()>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
