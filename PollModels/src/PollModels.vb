' Holds the data types for poll text messages, timeline filters and participant grid snapshots.
' TextMessageHeader and TimelineFilter raise PropertyChanged so bound views can refresh, but only
' some of their setters do so. GridParticipantSnapshot copies a GridParticipant field by field,
' storing its two state enumerations as plain integers. ToGridParticipant rebuilds a new
' GridParticipant from that copy. ParticipantGroupSnapshot gathers such snapshots under a header
' text and a color.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports ARModels
Imports LiteDB

<Serializable()> _
Public Class TextMessageHeader
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' NonSerialized on the event keeps binary serialization from also serializing the handlers
    ''' subscribed to it.
    ''' </summary>
    <NonSerialized()> _
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Only the TextMessageKey and IsAvailableForDisplay setters call this, so changes to
    ''' ParticipantKey, KeypadID or RecordedDateTime reach no bound view unless a caller raises them
    ''' here by name.
    ''' </summary>
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
    Private _TextMessageKey As String
    Public Property TextMessageKey() As String
        Get
            Return _TextMessageKey
        End Get
        Set(ByVal value As String)
            _TextMessageKey = value
            OnPropertyChanged("TextMessageKey")
        End Set
    End Property
    Private _ParticipantKey As String
    Public Property ParticipantKey() As String
        Get
            Return _ParticipantKey
        End Get
        Set(ByVal value As String)
            _ParticipantKey = value
        End Set
    End Property
    Private _KeypadID As Integer
    Public Property KeypadID() As Integer
        Get
            Return _KeypadID
        End Get
        Set(ByVal value As Integer)
            _KeypadID = value
        End Set
    End Property
    ''' <summary>
    ''' Stays at DateTime.MinValue until assigned, and ToString prints that value as it is.
    ''' </summary>
    Private _RecordedDateTime As DateTime = DateTime.MinValue
    Public Property RecordedDateTime() As DateTime
        Get
            Return _RecordedDateTime
        End Get
        Set(ByVal value As DateTime)
            _RecordedDateTime = value
        End Set
    End Property
    ''' <summary>
    ''' New headers start out displayable.
    ''' </summary>
    Private _IsAvailableForDisplay As Boolean = True
    Public Property IsAvailableForDisplay() As Boolean
        Get
            Return _IsAvailableForDisplay
        End Get
        Set(ByVal value As Boolean)
            _IsAvailableForDisplay = value
            OnPropertyChanged("IsAvailableForDisplay")
        End Set
    End Property
    Public Overrides Function ToString() As String
        Try
            ' The date is formatted with the current culture, and a Nothing ParticipantKey
            ' concatenates as an empty string.
            Return "RecordedDateTime=" & RecordedDateTime & " : KeypadID=" & KeypadID & " : ParticipantKey=" & ParticipantKey
        Catch ex As Exception
            ' Any failure is rethrown wrapped, with the method name as the message and the
            ' original as the inner exception.
            Throw New Exception("TextMessage.ToString()", ex)
        End Try
    End Function
End Class

<Serializable()> _
Public Class TimelineFilter
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' May stay Nothing, in which case TimelineSlideOrdinal reports 0.
    ''' </summary>
    Private _TimelineSlide As PartialSlideInfo = Nothing
    Public Property TimelineSlide As PartialSlideInfo
        Get
            Return _TimelineSlide
        End Get
        Set
            _TimelineSlide = value
            ' CallerMemberName fills in "TimelineSlide" as the property name.
            NotifyPropertyChanged()
        End Set
    End Property
    Private _FilterSlideId As Integer = 0
    Public Property FilterSlideId As Integer
        Get
            Return _FilterSlideId
        End Get
        Set
            _FilterSlideId = value
            NotifyPropertyChanged()
        End Set
    End Property
    Public Property ID As Integer
    ''' <summary>
    ''' The ordinal of the timeline slide this filter belongs to.
    ''' </summary>
    Public ReadOnly Property TimelineSlideOrdinal As Integer
        Get
            ' With no slide this gives 0, and a slide whose SlideOrdinal is 3 gives 3. Setting
            ' TimelineSlide notifies only "TimelineSlide", so a binding to this property is not
            ' refreshed by that change.
            Return If(_TimelineSlide Is Nothing, 0, _TimelineSlide.SlideOrdinal)
        End Get
    End Property
    ''' <summary>
    ''' The collection raises its own events when items change, but replacing it through the setter
    ''' raises no PropertyChanged, so bindings keep the old instance.
    ''' </summary>
    Private _DemographicSlides As New ObservableCollection(Of PartialSlideInfo)
    Public Property DemographicSlides As ObservableCollection(Of PartialSlideInfo)
        Get
            Return _DemographicSlides
        End Get
        Set
            _DemographicSlides = value
        End Set
    End Property
    <NonSerialized()> _
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' With no argument, the compiler passes the name of the calling property.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional propertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Plain copy of a grid participant's fields with no change notification.
''' </summary>
Public Class GridParticipantSnapshot
    Public Property KeypadSerialNumber As String
    Public Property KeypadSerialNumberStr As String
    Public Property KeypadID As Integer
    Public Property DisplaySN As String
    Public Property FirstName As String
    Public Property LastName As String
    Public Property FN As String
    Public Property LN As String
    Public Property Weight As Decimal
    Public Property IsOnlineParticipant As Boolean
    Public Property Category As String
    ' Descriptor values
    Public Property Descriptors As Dictionary(Of String, String) = New Dictionary(Of String, String)
    ''' <summary>
    ''' ResponseState and ActiveState are held as Integer. ToGridParticipant casts them back without
    ''' a range check, so any integer passes through.
    ''' </summary>
    Public Property ResponseState As Integer
    Public Property ActiveState As Integer
    Public Property SelectedAnswerOrdinal As Integer
    Public Property SortingIndex As Integer
    Public Property HasParticipantVoted As Boolean
    Public Property IsHeader As Boolean
    Public Property BatteryLevel As Decimal
    Public Property SignalStrength As Integer

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Values are read straight from participant, and the descriptor dictionary is copied rather
    ''' than shared.
    ''' </summary>
    Public Sub New(ByVal participant As GridParticipant)
        Me.KeypadSerialNumber = participant.KeypadSerialNumber
        Me.KeypadSerialNumberStr = participant.KeypadSerialNumberStr
        Me.KeypadID = participant.KeypadID
        Me.DisplaySN = participant.DisplaySN
        Me.FirstName = participant.FirstName
        Me.LastName = participant.LastName
        Me.FN = participant.FN
        Me.LN = participant.LN
        Me.Weight = participant.Weight
        Me.IsOnlineParticipant = participant.IsOnlineParticipant
        Me.Category = participant.Category
        ' A fresh dictionary means later edits to the participant's descriptors do not reach the
        ' snapshot, and a Nothing source becomes empty.
        Me.Descriptors = If(participant.Descriptors Is Nothing, New Dictionary(Of String, String), New Dictionary(Of String, String)(participant.Descriptors))
        Me.ResponseState = participant.ResponseState
        Me.ActiveState = participant.ActiveState
        Me.SelectedAnswerOrdinal = participant.SelectedAnswerOrdinal
        Me.SortingIndex = participant.SortingIndex
        Me.HasParticipantVoted = participant.HasParticipantVoted
        Me.IsHeader = participant.IsHeader
        Me.BatteryLevel = participant.BatteryLevel
        Me.SignalStrength = participant.SignalStrength
    End Sub
    ''' <summary>
    ''' Returns a new GridParticipant each call and copies Descriptors again, so the snapshot and
    ''' the result never share one dictionary.
    ''' </summary>
    Public Function ToGridParticipant() As GridParticipant
        Return New GridParticipant With {
            .KeypadSerialNumber = Me.KeypadSerialNumber,
            .KeypadSerialNumberStr = Me.KeypadSerialNumberStr,
            .KeypadID = Me.KeypadID,
            .DisplaySN = Me.DisplaySN,
            .FirstName = Me.FirstName,
            .LastName = Me.LastName,
            .FN = Me.FN,
            .LN = Me.LN,
            .Weight = Me.Weight,
            .IsOnlineParticipant = Me.IsOnlineParticipant,
            .Category = Me.Category,
            .Descriptors = If(Me.Descriptors Is Nothing, New Dictionary(Of String, String), New Dictionary(Of String, String)(Me.Descriptors)),
            .ResponseState = CType(Me.ResponseState, GridParticipant.ResponseStateEnumeration),
            .ActiveState = CType(Me.ActiveState, GridParticipant.ActiveStateEnumeration),
            .SelectedAnswerOrdinal = Me.SelectedAnswerOrdinal,
            .SortingIndex = Me.SortingIndex,
            .HasParticipantVoted = Me.HasParticipantVoted,
            .IsHeader = Me.IsHeader,
            .BatteryLevel = Me.BatteryLevel,
            .SignalStrength = Me.SignalStrength
        }
    End Function


End Class

''' <summary>
''' GroupItems starts as an empty list that callers fill with snapshots.
''' </summary>
Public Class ParticipantGroupSnapshot
    Public Property HeaderText As String
    Public Property GroupColor As String
    Public Property GroupItems As New List(Of GridParticipantSnapshot)
    Public Sub New()

    End Sub
End Class
