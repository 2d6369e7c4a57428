''' <summary>
''' Extends PresentationSetting with a slide ID, tying a setting to one slide; the ID starts empty.
''' </summary>
Public Class SlideSetting
    Inherits PresentationSetting

    Sub New()
        _slideID = String.Empty
    End Sub

    Private _slideID As String
    Public Property SlideID() As String
        Get
            Return _slideID
        End Get
        Set(ByVal value As String)
            _slideID = value
        End Set

    End Property
End Class
