' Converts a Boolean to Visibility with inverted defaults, so True gives Collapsed and False gives
' Visible, and converts back again; both mapped values are settable properties, and input that is
' not Boolean yields Nothing.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows

Namespace Converters
Class BooleanToInvertVisibilityConverter
    Implements IValueConverter

    Public Property TrueValue As Visibility = Visibility.Collapsed
    Public Property FalseValue As Visibility = Visibility.Visible

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If Not TypeOf value Is Boolean Then
            Return Nothing
        End If

        Return If(DirectCast(value, Boolean), TrueValue, FalseValue)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' A Visibility that matches neither property, such as Hidden with the defaults, converts
        ' back to Nothing.
        If Object.Equals(value, TrueValue) Then
            Return True
        ElseIf Object.Equals(value, FalseValue) Then
            Return False
        Else
            Return Nothing
        End If
    End Function
End Class
End Namespace
