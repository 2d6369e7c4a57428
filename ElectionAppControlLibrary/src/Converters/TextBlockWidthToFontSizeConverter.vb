' Derives a font size by dividing the bound width by 8.16, e.g. 408 gives 50. ConvertBack
' multiplies by 8.16 to recover the width.
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters
Public Class TextBlockWidthToFontSizeConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        ' Nothing, zero or negative widths give a default size of 40.
        If value Is Nothing OrElse value <= 0 Then
            Return 40
        End If

        Return (value / 8.16)

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return (value * 8.16)
    End Function
End Class
End Namespace
