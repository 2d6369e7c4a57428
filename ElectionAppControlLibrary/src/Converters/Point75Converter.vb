' Scales the bound value to three quarters, e.g. 400 becomes 300, and ConvertBack multiplies by
' 1.75. Both rely on late-bound Object arithmetic.
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters
Public Class Point75Converter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return (value * 0.75)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return (value * 1.75)
    End Function
End Class
End Namespace
