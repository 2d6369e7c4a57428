' Links an enum-valued source to a Boolean target. Convert reports whether the value's text equals
' the parameter ignoring case, and ConvertBack turns True back into the enum member named by the
' parameter.
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters
Public Class EnumToBooleanMatchingConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' A missing value or parameter counts as no match.
        If value Is Nothing OrElse parameter Is Nothing Then
            Return False
        End If

        Dim stringValue = value.ToString()
        Dim stringParameter = parameter.ToString()
        Return stringValue.Equals(stringParameter, StringComparison.InvariantCultureIgnoreCase)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        If value Is Nothing OrElse parameter Is Nothing Then
            Return Nothing
        End If

        Dim boolValue = CBool(value)
        Dim stringParameter = parameter.ToString()
        ' Enum.Parse ignores case here but throws when the parameter names no member of
        ' targetType. A False input returns Nothing.
        If boolValue Then Return [Enum].Parse(targetType, stringParameter, True)

        Return Nothing
    End Function
End Class
End Namespace
