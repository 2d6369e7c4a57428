' Scales the bound value to 15 percent, e.g. 200 becomes 30, and ConvertBack multiplies by 1.15.
' Both use late-bound Object arithmetic, so numeric strings work too.
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters
Public Class Point15Converter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return (value * 0.15)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return (value * 1.15)
    End Function
End Class
End Namespace
