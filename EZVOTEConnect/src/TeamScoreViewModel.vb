' Holds one team's bindable score state for a game (name, display color, numeric score and the
' participant keys belonging to the team), with each property setter raising PropertyChanged
' through OnPropertyChanged so bound views refresh.
Imports System.ComponentModel
Imports System.Windows.Media

''' <summary>
''' This Class Represents the Scores of the Team(s) for a Specific Game.
''' </summary>
''' <remarks></remarks>
Public Class TeamScoreViewModel
    Implements INotifyPropertyChanged


#Region "Constructor"
    Public Sub New()

    End Sub
#End Region

#Region "Property"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _Name As String = String.Empty
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
            OnPropertyChanged("Name")
        End Set
    End Property


    ''' <summary>
    ''' New teams show in DarkCyan until a color is assigned.
    ''' </summary>
    Private _Color As Color = Colors.DarkCyan
    Public Property Color As Color
        Get
            Return _Color
        End Get
        Set(value As Color)
            _Color = value
            OnPropertyChanged("Color")
        End Set
    End Property




    ''' <summary>
    ''' Single rather than Integer, so fractional scores can be held without rounding.
    ''' </summary>
    Private _Score As Single
    Public Property Score As Single
        Get
            Return _Score
        End Get
        Set(value As Single)
            _Score = value
            OnPropertyChanged("Score")
        End Set
    End Property

    ''' <summary>
    ''' Starts empty per instance; adding keys raises the list's own change notification, while
    ''' PropertyChanged fires only when the whole list is replaced.
    ''' </summary>
    Private _ParticipantKeys As BindingList(Of String) = New BindingList(Of String)
    Public Property ParticipantKeys As BindingList(Of String)
        Get
            Return _ParticipantKeys
        End Get
        Set(value As BindingList(Of String))
            _ParticipantKeys = value
            OnPropertyChanged("ParticipantKeys")
        End Set
    End Property
#End Region

#Region "Method"
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

#End Region

End Class
