' Builds display text by passing all bound values to String.Format with the parameter as the
' format string, e.g. "{0} of {1}" with 3 and 10 gives "3 of 10".
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters
Public Class StringFormatConverter
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' A format item beyond the number of values throws FormatException. Formatting uses the
        ' current culture rather than the culture argument.
        Return String.Format(DirectCast(parameter, String), values)
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class
End Namespace
