' Models voters as WPF-bindable objects. Participant raises PropertyChanged through
' OnPropertyChanged from most setters. Assigning its ResponseState picks a shared brush from
' VoteColorsViewModel and an icon path, sets HasParticipantVoted, and then announces the derived
' values. ParticipantGroupItemViewModel repeats that response mapping with its own nested enum and
' notifies through the inherited NotifyPropertyChanged. Its EditResponseCmd turns a command
' parameter string into a response state. Clone and CloneList build fresh Participant objects
' carrying only identity, name, weight and category, so their response state starts at the
' defaults.
Imports System.ComponentModel

Public Enum SessionTypeEnum
    Online
    Offline
    Hybrid
End Enum


''' <summary>
''' SortingIndex, Descriptors, IsOnlineParticipant and the shared Category_Color change without
''' raising PropertyChanged, so bound views do not refresh when only these are assigned.
''' </summary>
Public Class Participant
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Enum ActiveStateEnumeration
        None
        Active
        Inactive
    End Enum

    Enum ResponseStateEnumeration
        DidNotRespond
        Yes
        No
        Abstain
    End Enum

    ''' <summary>
    ''' This is public, so code outside the class can also raise a notification for any property
    ''' name.
    ''' </summary>
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Starts at 1 rather than 0 and never notifies, so a view sorted on it does not re-sort when
    ''' it changes.
    ''' </summary>
    Private _SortingIndex As Integer = 1
    Public Property SortingIndex() As Integer
        Get
            Return _SortingIndex
        End Get
        Set(value As Integer)
            _SortingIndex = value
        End Set
    End Property

    Private _KeypadSerialNumber As String = String.Empty
    Public Property KeypadSerialNumber() As String
        Get
            Return _KeypadSerialNumber
        End Get
        Set(value As String)
            _KeypadSerialNumber = value
            OnPropertyChanged("KeypadSerialNumber")
        End Set
    End Property

    Private _KeypadID As String = String.Empty
    Public Property KeypadID() As String
        Get
            Return _KeypadID
        End Get
        Set(value As String)
            _KeypadID = value
            OnPropertyChanged("KeypadID")
        End Set
    End Property

    ''' <summary>
    ''' The setter replaces the whole dictionary reference, and adding or removing entries raises
    ''' nothing.
    ''' </summary>
    Private _Descriptors As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Public Property Descriptors() As Dictionary(Of String, String)
        Get
            Return _Descriptors
        End Get
        Set(value As Dictionary(Of String, String))
            _Descriptors = value
        End Set
    End Property

    Private _IsOnlineParticipant As Boolean
    Public Property IsOnlineParticipant() As Boolean
        Get
            Return _IsOnlineParticipant
        End Get
        Set(value As Boolean)
            _IsOnlineParticipant = value
        End Set
    End Property

    ''' <summary>
    ''' Stored separately from KeypadSerialNumber, and nothing in this class keeps the two in step.
    ''' </summary>
    Private _KeypadSerialNumberStr As String = String.Empty
    Public Property KeypadSerialNumberStr() As String
        Get
            Return _KeypadSerialNumberStr
        End Get
        Set(value As String)
            _KeypadSerialNumberStr = value
            OnPropertyChanged("KeypadSerialNumberStr")
        End Set
    End Property

    Private _DisplaySN As String = String.Empty
    Public Property DisplaySN() As String
        Get
            Return _DisplaySN
        End Get
        Set(value As String)
            _DisplaySN = value
            OnPropertyChanged("DisplaySN")
        End Set
    End Property

    Private _LastName As String = String.Empty
    Public Property LastName() As String
        Get
            Return _LastName
        End Get
        Set(value As String)
            _LastName = value
            OnPropertyChanged("LastName")
        End Set
    End Property

    Private _SelectedAnswerOrdinal As Integer
    Public Property SelectedAnswerOrdinal() As Integer
        Get
            Return _SelectedAnswerOrdinal
        End Get
        Set(value As Integer)
            _SelectedAnswerOrdinal = value
            OnPropertyChanged("SelectedAnswerOrdinal")
        End Set
    End Property

    Private _FirstName As String = String.Empty
    Public Property FirstName() As String
        Get
            Return _FirstName
        End Get
        Set(value As String)
            _FirstName = value
            OnPropertyChanged("FirstName")
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 1, so a participant whose weight is never assigned counts as one unit.
    ''' </summary>
    Private _Weight As Decimal = 1
    Public Property Weight() As Decimal
        Get
            Return _Weight
        End Get
        Set(value As Decimal)
            _Weight = value
            OnPropertyChanged("Weight")
        End Set
    End Property

    Private _BatteryLevel As Decimal = 1
    Public Property BatteryLevel() As Decimal
        Get
            Return _BatteryLevel
        End Get
        Set(value As Decimal)
            _BatteryLevel = value
            OnPropertyChanged("BatteryLevel")
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 20 while BatteryLevel defaults to 1, so a new participant shows those values
    ''' until real readings are assigned.
    ''' </summary>
    Private _SignalStrength As Integer = 20
    Public Property SignalStrength() As Integer
        Get
            Return _SignalStrength
        End Get
        Set(value As Integer)
            _SignalStrength = value
            OnPropertyChanged("SignalStrength")
        End Set
    End Property

    ''' <summary>
    ''' Shared across every Participant, so assigning or editing it affects all instances at once;
    ''' nothing in this file reads it.
    ''' </summary>
    Private Shared _Category_Color As Dictionary(Of String, System.Windows.Media.SolidColorBrush) = New Dictionary(Of String, System.Windows.Media.SolidColorBrush)
    Public Shared Property Category_Color() As Dictionary(Of String, System.Windows.Media.SolidColorBrush)
        Get
            Return _Category_Color
        End Get
        Set(value As Dictionary(Of String, System.Windows.Media.SolidColorBrush))
            _Category_Color = value
        End Set
    End Property

    Private _Category As String = String.Empty
    Public Property Category() As String
        Get
            Return _Category
        End Get
        Set(value As String)
            _Category = value
            OnPropertyChanged("Category")
        End Set
    End Property

    Private _HasParticipantVoted As Boolean = False
    Public Property HasParticipantVoted() As Boolean
        Get
            Return _HasParticipantVoted
        End Get
        Set(value As Boolean)
            _HasParticipantVoted = value
            OnPropertyChanged("HasParticipantVoted")
        End Set
    End Property

    ''' <summary>
    ''' Computed on each read, and no setter raises a notification for it, so bindings pick up name
    ''' changes only when they re-evaluate.
    ''' </summary>
    ReadOnly Property PreVoteParticipantDisplayName() As String
        Get
            Dim DisplayName As String

            ' Offline names join both parts, and the 14-character test excludes the separator:
            ' "Ann" + "Smith" is 8 and gives "Ann Smith", while "Alexandra" + "Robertson" is 18
            ' and is split over two lines.
            If Not IsOnlineParticipant Then
                If FirstName.Length + LastName.Length < 14 Then
                    DisplayName = FirstName + " " + LastName
                Else
                    DisplayName = FirstName + System.Environment.NewLine + LastName
                End If
            Else
                ' Online participants ignore LastName and use FirstName alone; a name without a
                ' space is returned whole whatever its length.
                Dim NameParts As String() = FirstName.Split(" "c)
                If (NameParts.Count < 2) Then
                    DisplayName = FirstName
                Else
                    If (FirstName.Length < 14) Then
                        DisplayName = FirstName
                    Else
                        ' Only the first two space-separated parts survive: "Maria Del Carmen
                        ' Lopez" (22 chars) becomes "Maria", a newline, then "Del".
                        DisplayName = NameParts(0) & System.Environment.NewLine & NameParts(1)
                    End If
                End If
            End If

            Return DisplayName
        End Get
    End Property


    Private _ResponseState As ResponseStateEnumeration = ResponseStateEnumeration.DidNotRespond
    Public Property ResponseState() As ResponseStateEnumeration
        Get
            Return _ResponseState
        End Get
        Set(value As ResponseStateEnumeration)
            _ResponseState = value

            ' There is no Case Else, so a value outside the four names leaves colour and image
            ' unchanged while HasParticipantVoted still becomes True.
            Select Case _ResponseState
                Case ResponseStateEnumeration.DidNotRespond
                    ' These are the shared brush instances, so every participant in the same state
                    ' holds the same object.
                    ResponseStateColor = VoteColorsViewModel.DidNotVoteSolidColorBrush
                    ResponseStateImage = ""
                Case ResponseStateEnumeration.Yes
                    ResponseStateColor = VoteColorsViewModel.YesSolidColorBrush
                    ResponseStateImage = "Resources\Thumbs_Up_Icon.png"
                Case ResponseStateEnumeration.No
                    ResponseStateColor = VoteColorsViewModel.NoSolidColorBrush
                    ResponseStateImage = "Resources\Thumbs_Down_Icon.png"
                Case ResponseStateEnumeration.Abstain
                    ResponseStateColor = VoteColorsViewModel.AbstainSolidColorBrush
                    ResponseStateImage = "Resources\Abstain_Icon.png"
            End Select

            ' Goes through the property so its own notification fires; any state other than
            ' DidNotRespond counts as voted.
            HasParticipantVoted = If(ResponseState = ResponseStateEnumeration.DidNotRespond, False, True)

            ' ResponseState is announced last, so a handler reacting to it already sees the new
            ' image, colour and voted flag.
            OnPropertyChanged("ResponseStateImage")
            OnPropertyChanged("ResponseStateColor")
            OnPropertyChanged("ResponseState")
        End Set
    End Property

    Private _ResponseStateImage As String
    Property ResponseStateImage() As String
        Get
            Return _ResponseStateImage
        End Get
        Set(value As String)
            _ResponseStateImage = value
            OnPropertyChanged("ResponseStateImage")
        End Set
    End Property

    ''' <summary>
    ''' A new participant starts with this grey, not the transparent did-not-vote brush, so it looks
    ''' different from one explicitly set to DidNotRespond.
    ''' </summary>
    Private _ResponseStateColor As System.Windows.Media.SolidColorBrush = New System.Windows.Media.SolidColorBrush(CType(System.Windows.Media.ColorConverter.ConvertFromString("#c0c0c0"), System.Windows.Media.Color))
    Public Property ResponseStateColor() As System.Windows.Media.SolidColorBrush
        Get
            Return _ResponseStateColor
        End Get
        Set(value As System.Windows.Media.SolidColorBrush)
            _ResponseStateColor = value
            OnPropertyChanged("ResponseStateColor")
            ' Also announces ResponseState, so bindings keyed on ResponseState re-read when only
            ' the colour changes.
            OnPropertyChanged("ResponseState")
        End Set
    End Property

    Private _ActiveState As ActiveStateEnumeration = ActiveStateEnumeration.None
    Public Property ActiveState() As ActiveStateEnumeration
        Get
            Return _ActiveState
        End Get
        Set(value As ActiveStateEnumeration)
            _ActiveState = value
            OnPropertyChanged("ActiveState")
        End Set
    End Property


    ''' <summary>
    ''' Leading zeros are stripped from the serial number, so "00123" becomes "123" and "000"
    ''' becomes empty. KeypadID, KeypadSerialNumberStr, Descriptors, SortingIndex, battery, signal
    ''' and all response fields are not copied and take their defaults.
    ''' </summary>
    Public Overloads Function Clone() As Participant
        Dim ClonedParticipant As Participant = New Participant With {.KeypadSerialNumber = Me.KeypadSerialNumber.TrimStart("0"c),
                                                         .DisplaySN = Me.DisplaySN,
                                                         .FirstName = Me.FirstName,
                                                         .LastName = Me.LastName,
                                                         .Weight = Me.Weight,
                                                         .IsOnlineParticipant = Me.IsOnlineParticipant,
                                                         .Category = Me.Category}

        Return ClonedParticipant
    End Function

    ''' <summary>
    ''' Returns a new list in the same order holding a clone of each item; an empty input gives an
    ''' empty list.
    ''' </summary>
    Public Shared Function CloneList(participants As List(Of Participant)) As List(Of Participant)
        Dim Clone As List(Of Participant) = New List(Of Participant)

        For Each ParticipantItem As Participant In participants
            Clone.Add(ParticipantItem.Clone())
        Next

        Return Clone
    End Function

End Class

''' <summary>
''' A group list row that can act as a header (IsHeader) and carries its own response state, colour
''' and an edit command; notifications go through the inherited NotifyPropertyChanged.
''' </summary>
Public Class ParticipantGroupItemViewModel
    Inherits BaseViewModel

    Public Sub New()
    End Sub

    ''' <summary>
    ''' A distinct type from Participant.ResponseStateEnumeration despite the identical names and
    ''' order, so moving a value between the two classes needs a conversion.
    ''' </summary>
    Enum ResponseStateEnumeration
        DidNotRespond
        Yes
        No
        Abstain
    End Enum

    ''' <summary>
    ''' Assigning Id raises no notification.
    ''' </summary>
    Private _Id As String
    Public Property Id() As String
        Get
            Return _Id
        End Get
        Set(value As String)
            _Id = value
        End Set
    End Property

    Private _IsHeader As Boolean
    Public Property IsHeader() As Boolean
        Get
            Return _IsHeader
        End Get
        Set(value As Boolean)
            _IsHeader = value
            NotifyPropertyChanged("IsHeader")
        End Set
    End Property

    Private _Title As String
    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
            NotifyPropertyChanged("Title")
        End Set
    End Property

    Private _HasParticipantVoted As Boolean = False
    Public Property HasParticipantVoted() As Boolean
        Get
            Return _HasParticipantVoted
        End Get
        Set(value As Boolean)
            _HasParticipantVoted = value
            NotifyPropertyChanged("HasParticipantVoted")
        End Set
    End Property

    Private _ResponseState As ResponseStateEnumeration = ResponseStateEnumeration.DidNotRespond
    Public Property ResponseState() As ResponseStateEnumeration
        Get
            Return _ResponseState
        End Get
        Set(value As ResponseStateEnumeration)
            _ResponseState = value

            ' DidNotRespond falls to Case Else, which clears the image and sets the did-not-vote
            ' colour.
            Select Case _ResponseState
                Case ResponseStateEnumeration.Yes
                    ResponseStateColor = VoteColorsViewModel.YesSolidColorBrush
                    ResponseStateImage = "Resources\Thumbs_Up_Icon.png"
                Case ResponseStateEnumeration.No
                    ResponseStateColor = VoteColorsViewModel.NoSolidColorBrush
                    ResponseStateImage = "Resources\Thumbs_Down_Icon.png"
                Case ResponseStateEnumeration.Abstain
                    ResponseStateColor = VoteColorsViewModel.AbstainSolidColorBrush
                    ResponseStateImage = "Resources\Abstain_Icon.png"
                Case Else
                    ResponseStateColor = VoteColorsViewModel.DidNotVoteSolidColorBrush
                    ResponseStateImage = ""
            End Select

            ' Same rule as Participant: every state except DidNotRespond marks the row as voted.
            HasParticipantVoted = If(ResponseState = ResponseStateEnumeration.DidNotRespond, False, True)

            ' Unlike Participant, only ResponseState is announced here; the colour and image
            ' setters above have already raised their own notifications.
            NotifyPropertyChanged("ResponseState")

        End Set
    End Property

    ''' <summary>
    ''' The field is typed Object but is only ever assigned from the String setter, and the getter
    ''' converts it back with CStr; it stays Nothing until ResponseState is first assigned.
    ''' </summary>
    Private _ResponseStateImage As Object = Nothing
    Property ResponseStateImage() As String
        Get
            Return CStr(_ResponseStateImage)
        End Get
        Set(value As String)
            _ResponseStateImage = value
            NotifyPropertyChanged("ResponseStateImage")
        End Set
    End Property

    Private _ResponseStateColor As System.Windows.Media.SolidColorBrush = New System.Windows.Media.SolidColorBrush(CType(System.Windows.Media.ColorConverter.ConvertFromString("#c0c0c0"), System.Windows.Media.Color))
    Property ResponseStateColor() As System.Windows.Media.SolidColorBrush
        Get
            Return _ResponseStateColor
        End Get
        Set(value As System.Windows.Media.SolidColorBrush)
            _ResponseStateColor = value
            NotifyPropertyChanged("ResponseStateColor")
            NotifyPropertyChanged("ResponseState")
        End Set
    End Property

    Private _GroupColor As System.Windows.Media.SolidColorBrush
    Public Property GroupColor() As System.Windows.Media.SolidColorBrush
        Get
            Return _GroupColor
        End Get
        Set(value As System.Windows.Media.SolidColorBrush)
            _GroupColor = value
            NotifyPropertyChanged("GroupColor")
        End Set
    End Property

    ''' <summary>
    ''' Created when the instance is constructed and bound to EditResponseCmd_Handler, so each row
    ''' owns its own command.
    ''' </summary>
    Private _EditResponseCmd As RelayCommand = New RelayCommand(AddressOf EditResponseCmd_Handler)
    ReadOnly Property EditResponseCmd As System.Windows.Input.ICommand
        Get
            Return _EditResponseCmd
        End Get
    End Property

    Public Sub EditResponseCmd_Handler(NewResponse As String)

        ' Enum.Parse with this overload is case-sensitive and accepts a name such as "Abstain" or
        ' a number such as "2" (giving No). An unknown name throws ArgumentException, while a
        ' number outside the enum such as "7" parses, reaches Case Else, and still sets
        ' HasParticipantVoted to True.
        ResponseState = CType(CInt(System.Enum.Parse(GetType(ResponseStateEnumeration), NewResponse)), ResponseStateEnumeration)

    End Sub


End Class
