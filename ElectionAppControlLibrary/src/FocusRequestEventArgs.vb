''' <summary>
''' Event data carrying a property name, which is set once through the constructor and is read-only
''' to other code afterward.
''' </summary>
Public Class FocusRequestEventArgs
    Inherits EventArgs

    Private m_PropertyName As String
    Public Sub New(ProName As String)
        PropertyName = ProName
    End Sub

    Public Property PropertyName As String
        Get
            Return m_PropertyName
        End Get
        Private Set(ByVal value As String)
            m_PropertyName = value
        End Set
    End Property

End Class
