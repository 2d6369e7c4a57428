''' <summary>
''' Serializable playlist record: name, description, template IDs as text, creation date.
''' </summary>
<System.Serializable>
Public Class PlaylistModel
    Public Property Name As String
    Public Property Description As String
    Public Property TemplateIds As String
    Public Property DateCreated As DateTime
End Class
