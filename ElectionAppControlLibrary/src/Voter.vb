' Voter record for the voting grid that raises PropertyChanged when a name, keypad ID or speak-in
' choice is set, so bound views refresh. The keypad label is computed on each read and left out of
' JSON.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Newtonsoft.Json
Imports PollModels

Public Class Voter
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' The voter's speak-in stance; None is 0, so a new Voter starts with no stance.
    ''' </summary>
    Enum SpeakInType
        None = 0
        Favor = 1
        Oppose = 2
    End Enum
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub NotifyPropertyChanged(<CallerMemberName()>
                                     Optional ByVal PropertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _FirstName As String
    Public Property FirstName() As String
        Get
            Return _FirstName
        End Get
        Set(ByVal value As String)
            _FirstName = value
            NotifyPropertyChanged("FirstName")
        End Set
    End Property

    Public Property IsOnlineParticipant As Boolean



    ''' <summary>
    ''' Computed on each read from IsOnlineParticipant and the keypad field. An offline voter with
    ''' KeyPadId "12" shows "Keypad ID: 12", and a Nothing ID gives "Keypad ID: " because &amp;
    ''' treats Nothing as empty.
    ''' </summary>
    <JsonIgnore>
    Public ReadOnly Property KeypadSerialNumberStr() As String
        Get
            If IsOnlineParticipant <> True Then
                Return "Keypad ID: " & _KeyPadId
            Else
                Return "Online"
            End If

        End Get
    End Property

    Private _LastName As String
    Public Property LastName() As String
        Get
            Return _LastName
        End Get
        Set(ByVal value As String)
            _LastName = value
            NotifyPropertyChanged("LastName")
        End Set
    End Property


    Private _KeyPadId As String
    Public Property KeyPadId() As String
        Get
            Return _KeyPadId
        End Get
        Set(ByVal value As String)
            _KeyPadId = value
            NotifyPropertyChanged("KeyPadId")
        End Set
    End Property

    Private _SpeakIn As SpeakInType
    Public Property SpeakIn() As SpeakInType
        Get
            Return _SpeakIn
        End Get
        Set(ByVal value As SpeakInType)
            _SpeakIn = value
            NotifyPropertyChanged("SpeakIn")
        End Set
    End Property

    ''' <summary>
    ''' Unlike the name, keypad and speak-in properties, setting this raises no PropertyChanged.
    ''' </summary>
    Private _VoteTimeStamp As Long
    Public Property VoteTimeStamp() As Long
        Get
            Return _VoteTimeStamp
        End Get
        Set(ByVal value As Long)
            _VoteTimeStamp = value
        End Set
    End Property
End Class
