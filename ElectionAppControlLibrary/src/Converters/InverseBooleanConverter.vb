Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converters
''' <summary>
''' Maps a Boolean to TrueValue or FalseValue, which are Collapsed and Visible by default and can be
''' set in XAML.
''' </summary>
Public Class InverseBooleanConverter
    Implements IValueConverter

    Public Property TrueValue As System.Windows.Visibility = System.Windows.Visibility.Collapsed

    Public Property FalseValue As System.Windows.Visibility = System.Windows.Visibility.Visible

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Non-Boolean input, including null, gives Nothing.
        If Not TypeOf value Is Boolean Then
            Return Nothing
        End If

        Return If(CBool(value), TrueValue, FalseValue)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Only a value equal to TrueValue or FalseValue converts back. If both are set to the same
        ' value, True wins.
        If Object.Equals(value, TrueValue) Then
            Return True
        ElseIf Object.Equals(value, FalseValue) Then
            Return False
        End If
        Return Nothing
    End Function
End Class
End Namespace
