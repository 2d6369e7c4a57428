' Lists two image file kinds, numbered from one.
Namespace Enums
    Public Enum ImageFileType
        ''' <summary>
        ''' Starting at 1 leaves the default value 0 matching no named member.
        ''' </summary>
        PNG = 1
        JPG = 2
    End Enum
End Namespace
