Imports System.Collections
Imports System.Windows.Controls

''' <summary>
''' A participants list of the voting grid (ElectionAppUserControl's ParticipantsgridControl and
''' ParticipantAnswers): one ParticipantGridListBox that shows the page of participants handed to it.
''' </summary>
Public Class ParticipantGridPanel
    Inherits UserControl

    Public Sub New()
        ParticipantListBox = New ParticipantGridListBox()
        Content = ParticipantListBox
    End Sub

    Public ReadOnly Property ParticipantListBox As ParticipantGridListBox
End Class

''' <summary>
''' The list box of a ParticipantGridPanel; ItemsSourceData is the participants it shows.
''' </summary>
Public Class ParticipantGridListBox
    Inherits ListBox

    Public Property ItemsSourceData As IEnumerable
        Get
            Return ItemsSource
        End Get
        Set(value As IEnumerable)
            ItemsSource = value
        End Set
    End Property
End Class
