' Subtracts the parameter from the bound width and floors the result at zero, e.g. 800 with "120"
' gives 680, while 100 with "120" gives 0.
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters
Public Class WidthAdditionConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        ' Missing input returns Integer 0. Late-bound subtraction turns a numeric string parameter
        ' into a number.
        If value Is Nothing OrElse parameter Is Nothing Then
            Return 0
        End If

        Dim remainingWidth = value - parameter
        Return If(remainingWidth >= 0, remainingWidth, 0)

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
