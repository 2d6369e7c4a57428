' Shows the bound value as its ToString text, e.g. 42 becomes "42". A Nothing value throws
' NullReferenceException, and converting back is not supported.
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters
Friend Class TooltipConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return value.ToString
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
