' Maps a Boolean to one of two Visibility values, Collapsed for True and Visible for False unless
' TrueValue or FalseValue are set, and maps those values back to a Boolean.
Imports System.Windows
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters
Friend Class BooleanToInvertVisibilityConverter
    Implements IValueConverter

    Public Property TrueValue As Visibility = Visibility.Collapsed

    Public Property FalseValue As Visibility = Visibility.Visible

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Anything that is not a Boolean, including Nothing, yields Nothing instead of a
        ' Visibility.
        If Not TypeOf value Is Boolean Then
            Return Nothing
        End If

        Return If(CBool(value), TrueValue, FalseValue)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' With the default settings, Hidden matches neither property and comes back as Nothing.
        If Object.Equals(value, TrueValue) Then
            Return True
        ElseIf Object.Equals(value, FalseValue) Then
            Return False
        End If
        Return Nothing
    End Function
End Class
End Namespace
