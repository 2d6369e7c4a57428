' Chooses between two configurable values based on a Boolean, then uses the type converter
' registered for the binding's target type to turn the chosen value into that type. This lets XAML
' supply plain strings for any target type.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters

    Friend Class GenericBooleanConverter
        Implements IValueConverter

        Public Property TrueValue As Object
        Public Property FalseValue As Object

        Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' CBool runs on the value before anything else, so a value it cannot convert throws.
            ' ConvertFrom then parses the chosen property, for example a string set in markup.
            Return TypeDescriptor.GetConverter(targetType).ConvertFrom(If(CBool(value), Me.TrueValue, Me.FalseValue))
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' TrueValue goes through the converter for targetType before the comparison. The
            ' result is True only when the incoming value equals that converted value, and False
            ' otherwise.
            Return (TypeDescriptor.GetConverter(targetType).ConvertFrom(Me.TrueValue).Equals(value))
        End Function
    End Class
End Namespace
