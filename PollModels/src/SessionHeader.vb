Imports System.ComponentModel

''' <summary>
''' What a list of sessions shows of each session, and the live state of a polling session that
''' the presenter, audience and participant screens follow. Metadata and search pairs are held
''' as one line of text.
''' </summary>
<Serializable()>
Public Class SessionHeader
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Binary serialization of the header skips the event's subscribers, so the screens listening
    ''' to it are not serialized along with it.
    ''' </summary>
    <NonSerialized()>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Of the properties here, only ActivePollSlideOrdinal, PollingState and SlideShowState call
    ''' this, so a bound screen hears only about those three changes; the auto-properties change
    ''' silently.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Public Property SessionKey As String = String.Empty
    Public Property SessionType As Session.SessionTypeEnumeration = Session.SessionTypeEnumeration.Unknown
    Public Property SessionName As String = String.Empty
    Public Property LastModifiedDate As Date
    Public Property DatePollStarted As Date
    Public Property IsSynced As Boolean
    Public Property IsPartiallySynced As Boolean
    Public Property IsProcessed As Boolean
    Public Property Tags As New List(Of Tag)
    Public Property IsTemplateSession As Boolean
    Public Property IsRemoteControlEnabled As Boolean
    Public Property ResponseInputType As Session.ResponseInputTypeEnumeration
    ''' <summary>
    ''' Held as one line, "Key=Value, Key=Value", as Session.ToSessionHeader joins it, not as a list
    ''' of pairs.
    ''' </summary>
    Public Property MetadataKeyValuePairs As String = String.Empty
    Public Property SearchKeyValuePairs As String = String.Empty
    Public Property SlideCount As Integer
    Public Property PollCount As Integer
    Public Property WebParticipantCount As Integer
    ''' <summary>
    ''' The last poll's count per answer joined with commas, for example "3,0,5,0,0,0,0,0,0,0" for a
    ''' poll with its ten slots; it stays empty when the session has no polls.
    ''' </summary>
    Public Property MostRecentPollResponseCountPerAnswer As String = String.Empty
    ''' <summary>
    ''' Stays 0 unless ActivePollSlideOrdinal falls within the slides and that slide has a question.
    ''' </summary>
    Public Property ActivePollSlideAnswerCount As Integer
    Public Property ActivePollSlideType As Slide.SlideTypeEnumeration
    Public Property ActivePollSlideMediaAssetLocator As String = String.Empty
    Public Property ActivePollPollingDisposition As Slide.PollingDispositionEnumeration
    Public Property ActivePollResponseCollectionType As Slide.ResponseCollectionTypeEnumeration
    Public Property ActivePollSlideId As String = String.Empty
    Public Property ActivePollingDataId As String = String.Empty
    Public Property ActivePollingToken As String = String.Empty
    ''' <summary>
    ''' Session starts this at "0", but a header not filled from a session keeps an empty string.
    ''' </summary>
    Public Property PollingDataId As String = String.Empty
    Public Property AudienceView As New AudienceView
    Public Property PresenterView As New PresenterView
    Public Property ParticipantView As New ParticipantView

    ''' <summary>
    ''' The session name without leading or trailing blanks, for lists.
    ''' </summary>
    Public Function GetTrimmedSessionName() As String
        ' A Nothing name gives an empty string instead of failing on Trim.
        Return If(SessionName, String.Empty).Trim()
    End Function

    Private _ActivePollSlideOrdinal As Integer
    Public Property ActivePollSlideOrdinal As Integer
        Get
            Return _ActivePollSlideOrdinal
        End Get
        Set(ByVal value As Integer)
            ' Stores the value and then notifies, so listeners read the new value; this runs on
            ' every assignment, including one that repeats the current value.
            _ActivePollSlideOrdinal = value
            OnPropertyChanged("ActivePollSlideOrdinal")
        End Set
    End Property
    ''' <summary>
    ''' Idle is 0, the same start value Session uses.
    ''' </summary>
    Private _PollingState As Session.PollingStateEnumeration = Session.PollingStateEnumeration.Idle
    Public Property PollingState As Session.PollingStateEnumeration
        Get
            Return _PollingState
        End Get
        Set(ByVal value As Session.PollingStateEnumeration)
            _PollingState = value
            OnPropertyChanged("PollingState")
        End Set
    End Property
    ''' <summary>
    ''' Hidden matches Session's start value, not the enum's 0 (Unknown).
    ''' </summary>
    Private _SlideShowState As Session.SlideShowStateEnumeration = Session.SlideShowStateEnumeration.Hidden
    Public Property SlideShowState As Session.SlideShowStateEnumeration
        Get
            Return _SlideShowState
        End Get
        Set(ByVal value As Session.SlideShowStateEnumeration)
            _SlideShowState = value
            OnPropertyChanged("SlideShowState")
        End Set
    End Property
End Class
