Imports System.ComponentModel

''' <summary>
''' This Class Represents an INDIVIDUAL Score Entry for a Specific Participant. 
''' </summary>
''' <remarks>Is administered to The Main DataGrid for the TriviaGameScore, CategoryGameScore, and ScholarGameScore. This Grid is Called: Score from the UserControl-Module:The TriviaGameScoreBoard     </remarks>
Public Class ParticipantScoreViewModel
    Implements INotifyPropertyChanged

#Region "Property"

    ''' <summary>
    ''' Each setter raises PropertyChanged with a literal name. That name must match the property
    ''' exactly, or the bound score grid will not refresh that cell.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _ParticipantKey As String = String.Empty
    Public Property ParticipantKey As String
        Get
            Return _ParticipantKey
        End Get
        Set(value As String)
            _ParticipantKey = value
            OnPropertyChanged("ParticipantKey")
        End Set
    End Property


    Private _KeypadID As Integer
    ''' <summary>
    ''' This is an Integer here but a String in ParticipantPollResponsesViewModel, so copying
    ''' between the two needs a conversion.
    ''' </summary>
    Public Property KeypadID As Integer
        Get
            Return _KeypadID
        End Get
        Set(value As Integer)
            _KeypadID = value
            OnPropertyChanged("KeypadID")
        End Set
    End Property

    Private _Score As Integer
    ''' <summary>
    ''' A whole-number score, unlike the fractional team score.
    ''' </summary>
    Public Property Score As Integer
        Get
            Return _Score
        End Get
        Set(value As Integer)
            _Score = value
            OnPropertyChanged("Score")
        End Set
    End Property

#End Region

#Region "Methods"
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
#End Region

End Class
