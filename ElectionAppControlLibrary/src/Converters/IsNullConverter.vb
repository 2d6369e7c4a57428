' Returns True only when the bound value is Nothing. Any other value, including an empty string or
' zero, gives False, and converting back is not supported.
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters
Friend Class IsNullConverter
    Implements IValueConverter

    Public Function Convert(values As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        If values Is Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
