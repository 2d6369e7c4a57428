' Holds one participant group for display and vote tallying: a header, a brush and the
' participants in the group. GroupVoteSummaryViewModel copies HeaderText into the summary's group
' name and GroupColor into its colour, and tallies GroupItems by response state and weight.
Imports PollModels
Imports System.Collections.ObjectModel
Imports System.Windows.Media

''' <summary>
''' Defines the ParticipantGroupModel
''' </summary>
Public Class ParticipantGroupModel
    Inherits BaseViewModel

#Region "Property"
    ''' <summary>
    ''' Header of group.
    ''' </summary>
    ''' <remarks></remarks>
    Private _HeaderText As String
    Public Property HeaderText() As String
        Get
            Return _HeaderText
        End Get
        Set
            _HeaderText = Value
            NotifyPropertyChanged("HeaderText")
        End Set
    End Property

    ''' <summary>
    ''' Group represented color.
    ''' </summary>
    ''' <remarks></remarks>
    Private _GroupColor As SolidColorBrush
    Public Property GroupColor() As SolidColorBrush
        Get
            Return _GroupColor
        End Get
        Set
            _GroupColor = Value
            NotifyPropertyChanged("GroupColor")
        End Set
    End Property

    ''' <summary>
    ''' It holds the list of the GridParticipant.
    ''' </summary>
    ''' <remarks></remarks>
    Private _GroupItems As ObservableCollection(Of GridParticipant)
    ''' <summary>
    ''' Unlike the other setters, assigning GroupItems raises no change notification; additions and
    ''' removals are reported by the ObservableCollection itself.
    ''' </summary>
    Public Property GroupItems() As ObservableCollection(Of GridParticipant)
        Get
            Return _GroupItems
        End Get
        Set
            _GroupItems = Value
        End Set
    End Property

#End Region

#Region "Constructor"
    Sub New()
        MyBase.new()

        ' Starting with an empty collection keeps GroupItems non-null unless a caller later
        ' assigns Nothing.
        GroupItems = New ObservableCollection(Of GridParticipant)
    End Sub
#End Region

End Class
