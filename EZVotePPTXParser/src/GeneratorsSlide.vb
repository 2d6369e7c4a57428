''' <summary>
''' Holds one slide identifier string; the constructor sets it to empty, so reading it before any
''' assignment returns "" rather than Nothing.
''' </summary>
Public Class GeneratorsSlide
    Public Sub New()
        _dorravoSlideIdentifier = String.Empty
    End Sub

    Private _dorravoSlideIdentifier As String
    Public Property DorravoSlideIdentifier() As String
        Get
            Return _dorravoSlideIdentifier
        End Get

        Set(ByVal value As String)
            _dorravoSlideIdentifier = value
        End Set

    End Property
End Class
