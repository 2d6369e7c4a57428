' Returns a percentage of a bound Double height, with the percentage given as a string parameter,
' e.g. height 600 with "25" gives 150.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converters
Public Class HeightConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' A non-Double value, a non-string parameter or unparsable text returns UnsetValue.
        ' TryParse uses the current culture, so "12.5" may fail where the decimal separator is a
        ' comma.
        If TypeOf value Is Double AndAlso TypeOf parameter Is String Then
            Dim totalHeight As Double = DirectCast(value, Double)
            Dim percentage As Double
            If Double.TryParse(DirectCast(parameter, String), percentage) Then
                Return totalHeight * (percentage / 100.0)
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
