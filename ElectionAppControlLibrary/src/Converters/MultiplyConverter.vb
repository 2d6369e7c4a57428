' Multiplies together every bound value that is a Double and returns the product.
Imports System
Imports System.Windows
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters
Friend Class MultiplyConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        ' Starting at 1.0 means non-Double entries such as Integers or strings are simply skipped,
        ' e.g. {200.0, 0.5, "x"} gives 100. With no Double entries the result is 1.0.
        Dim result As Double = 1.0
        ' values must not be Nothing, since its Length is read without a check.
        For i = 0 To values.Length - 1
            If TypeOf values(i) Is Double Then result *= CDbl(values(i))
        Next
        Return result
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class
End Namespace
