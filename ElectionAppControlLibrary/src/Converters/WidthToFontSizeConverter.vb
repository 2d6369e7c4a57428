' Returns a percentage of a bound Double width for use as a font size, taking the percentage as a
' string parameter, e.g. width 400 with "5" gives 20.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converters

Public Class WidthToFontSizeConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Other value types, a non-string parameter, or text that fails the current-culture
        ' TryParse give UnsetValue, so the property keeps its fallback or default value.
        If TypeOf value Is Double AndAlso TypeOf parameter Is String Then
            Dim totalWidth As Double = DirectCast(value, Double)
            Dim percentage As Double
            If Double.TryParse(DirectCast(parameter, String), percentage) Then
                Return totalWidth * (percentage / 100.0)
            End If
        End If

        ' Return UnsetValue if the conversion fails
        Return DependencyProperty.UnsetValue
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class
End Namespace
