''' <summary>
''' Holds which expander is selected as a string key, starting at "0", with no change notification.
''' </summary>
Public Class ExpanderListViewModel
    Private _SelectedExpander As String = "0"

    Property SelectedExpander As String
        Get
            Return _SelectedExpander
        End Get
        Set(value As String)
            Me._SelectedExpander = value
        End Set
    End Property

End Class
