' Compares the bound value with the converter parameter for a Boolean result. On the way back it
' returns the parameter when the incoming value is true, otherwise Nothing.
Imports System
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters
Friend Class ExpanderToBooleanConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' The comparison is late bound, so a String parameter "2" and an Integer value 2 compare
        ' as equal.
        Return value = parameter
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return If(System.Convert.ToBoolean(value), parameter, Nothing)
    End Function
End Class
End Namespace
