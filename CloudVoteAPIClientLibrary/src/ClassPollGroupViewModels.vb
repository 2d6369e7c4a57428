''' <summary>
''' Data classes for a template-processing request: credentials, a JSON-return flag and a list of
''' per-file entries, each holding a session name and key/value pairs that default to empty strings.
''' </summary>
Public Class ProcessTemplateViewModel
    Public Property Metadata As List(Of UploadTemplateMetadataViewModel)
    Public Property ReturnJSON As Boolean
    Public Property AccessKey As String
    Public Property Password As String
End Class

Public Class UploadTemplateMetadataViewModel
    Public Property FileId As String
    Public Property SessionName As String
    Public Property KVP As ICollection(Of MetadataKeyValuePairBasic)
End Class

Public Class MetadataKeyValuePairBasic
    Public Property Key As String = String.Empty
    Public Property Value As String = String.Empty
End Class
