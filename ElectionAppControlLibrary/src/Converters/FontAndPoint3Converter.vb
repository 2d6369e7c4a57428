' Computes a width as 30 percent of the second bound value, after checking that exactly two values
' and a parameter were supplied.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converters
Public Class FontAndPoint3Converter
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        If values Is Nothing OrElse values.Length <> 2 OrElse parameter Is Nothing Then
            ' UnsetValue lets the binding fall back to its FallbackValue or to the property's
            ' default.
            Return DependencyProperty.UnsetValue
        End If

        ' values(0) must not be Nothing and the parameter must convert to an Integer, or these
        ' lines throw before the result is computed.
        Dim text = values(0).ToString()
        Dim fontSize = CInt(parameter)
        Dim maxWidth = CDbl(values(1))

        Dim lines = text.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries).Length

        ' For values(1) = 500 the result is 150.
        Return maxWidth * 0.3
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Return {value, DependencyProperty.UnsetValue}
    End Function
End Class
End Namespace
