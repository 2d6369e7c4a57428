' Holds the settings a new game session starts from: the board style, the session name and a
' bindable list of team entries. Each change is announced through PropertyChanged so bound views
' refresh. The constructor fills the list with ten teams, and only the first two start enabled.
Imports System.ComponentModel

Public Class SessionSettingsViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub


    Public Property GameBoardStyle() As GameBoardStyle.GameBoardStyleEnumeration
        Get
            Return _GameBoardStyle
        End Get
        Set(ByVal value As GameBoardStyle.GameBoardStyleEnumeration)
            _GameBoardStyle = value
            OnPropertyChanged("GameBoardStyle")
        End Set
    End Property
    ''' <summary>
    ''' Stores only the enum value, not a GameBoardStyle object, and defaults to 4x4.
    ''' </summary>
    Private _GameBoardStyle As GameBoardStyle.GameBoardStyleEnumeration = ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._4x4


    Public Property SessionName() As String
        Get
            Return _SessionName
        End Get
        Set(ByVal value As String)
            _SessionName = value
            OnPropertyChanged("SessionName")
        End Set
    End Property
    Private _SessionName As String = "New Game"


    Public Property TeamConfigurationViewModels() As BindingList(Of TeamConfigurationViewModel)
        Get
            Return _TeamConfigurationViewModels
        End Get
        Set(ByVal value As BindingList(Of TeamConfigurationViewModel))
            _TeamConfigurationViewModels = value
            OnPropertyChanged("TeamConfigurationViewModels")
        End Set
    End Property
    Private _TeamConfigurationViewModels As New BindingList(Of TeamConfigurationViewModel)


    Sub New()
        ' Ordinals run from 1 to 10, so the third entry is named "Team 3" and has Ordinal 3.
        For TeamOrdinal As Integer = 1 To 10
            Dim tvm As New TeamConfigurationViewModel
            tvm.TeamName = "Team " & CType(TeamOrdinal, String)
            tvm.Ordinal = TeamOrdinal
            TeamConfigurationViewModels.Add(tvm)

            ' IsEnabled is set after Add, so a BindingList item's change can also show up as a
            ' ListChanged event. Entries 1 and 2 end up enabled and entries 3 to 10 disabled.
            If TeamOrdinal <= 2 Then
                tvm.IsEnabled = True
            Else
                tvm.IsEnabled = False
            End If
        Next
    End Sub
End Class
