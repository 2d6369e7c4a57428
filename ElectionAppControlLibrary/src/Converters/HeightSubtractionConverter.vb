' Subtracts the parameter from the bound value and clamps the result at zero, e.g. 300 minus "50"
' gives 250 and 30 minus "50" gives 0.
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters
Public Class HeightSubtractionConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        ' Missing input returns Integer 0, not Double 0. Late-bound subtraction turns a numeric
        ' string parameter into a number.
        If value Is Nothing OrElse parameter Is Nothing Then
            Return 0
        End If

        Dim remainingHeight = value - parameter
        Return If(remainingHeight >= 0, remainingHeight, 0)

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
