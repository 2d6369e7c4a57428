' Scales a bound number by a fixed factor using late-bound multiplication on Object, so the
' operand type is decided at run time.
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters

    Friend Class Point5Converter
        Implements IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' Multiplies by 0.5, so 100 becomes 50.
            Return value * 0.5
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Multiplies by 1.5, so 50 becomes 75.
            Return value * 1.5
        End Function
    End Class

End Namespace
