''' <summary>
''' Defines log categories, each pinned to an explicit integer value.
''' </summary>
Public Module Enums
#Region " Enums "

    Public Enum LogType
        Errors = 12576
        Information = 96465
        Warnings = 9998
        Binary = 76423
    End Enum

#End Region
End Module
