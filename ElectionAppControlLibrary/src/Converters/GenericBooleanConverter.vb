' Returns TrueValue or FalseValue according to a Boolean source, converted into the binding's
' target type through that type's TypeConverter. This lets XAML strings such as "Collapsed" serve
' as values.
Imports System.Globalization
Imports System.ComponentModel
Imports System.Windows.Data

Namespace Converters
Friend Class GenericBooleanConverter
    Implements IValueConverter

    Public Sub New()
    End Sub

    Private _TrueValue, _FalseValue As Object

    Public Property TrueValue As Object
        Set(value As Object)
            _TrueValue = value
        End Set
        Get
            Return _TrueValue
        End Get
    End Property

    Public Property FalseValue As Object
        Set(value As Object)
            _FalseValue = value
        End Set
        Get
            Return _FalseValue
        End Get
    End Property

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' CBool treats Nothing as False and throws on text that is not a Boolean. With target
        ' Visibility and TrueValue "Hidden", a True source yields Visibility.Hidden.
        Return TypeDescriptor.GetConverter(targetType).ConvertFrom(If(CBool(value), TrueValue, FalseValue))
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Converts TrueValue with the targetType's converter and reports whether it Equals the
        ' incoming value, so any other value maps to False.
        Return TypeDescriptor.GetConverter(targetType).ConvertFrom(TrueValue).Equals(value)
    End Function
End Class
End Namespace
