' Holds the enumerations that select how the list viewer orders its items and arranges them.
Option Strict On
Option Explicit On


Imports System

Public NotInheritable Class Enums

    ''' <summary>
    ''' Desc members sort descending; NotSorted keeps the incoming order.
    ''' </summary>
    Public Enum SortOrderEnumeration
        Ordinal
        Caption
        CaptionDesc
        DateModified
        DateModifiedDesc
        NotSorted
    End Enum

    Public Enum LayoutTypeEnumeration
        VerticalStrip
        HorizontalStrip
        Grid3x3
        Grid4x6
        Grid6x8
        VerticalDetails
    End Enum

End Class
