Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

' The converters that ElectionParticipantListControl.xaml declares.

''' <summary>
''' True to Visible, anything else to Collapsed.
''' </summary>
Public Class BooleanToVisibilityConverter
    Implements IValueConverter

    ''' <summary>
    ''' Only a boxed Boolean passes the TypeOf test, so Nothing, a string such as "True" or any
    ''' other type gives Collapsed.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return If(TypeOf value Is Boolean AndAlso CBool(value), Visibility.Visible, Visibility.Collapsed)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Only Visible maps back to True, while Hidden, Collapsed and Nothing all give False.
        Return Object.Equals(value, Visibility.Visible)
    End Function
End Class

''' <summary>
''' True to Collapsed, anything else to Visible.
''' </summary>
Public Class ReverseBooleanToVisibilityConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return If(TypeOf value Is Boolean AndAlso CBool(value), Visibility.Collapsed, Visibility.Visible)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Hidden and Collapsed both map back to True, because anything other than Visible counts
        ' as not shown.
        Return Not Object.Equals(value, Visibility.Visible)
    End Function
End Class

''' <summary>
''' The opposite Boolean, both ways.
''' </summary>
Public Class BooleanReversalConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' A value that is not a Boolean, including Nothing, counts as False, so the result is
        ' True.
        Return Not (TypeOf value Is Boolean AndAlso CBool(value))
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Applies the same rule as Convert to the value coming back from the target.
        Return Not (TypeOf value Is Boolean AndAlso CBool(value))
    End Function
End Class

Namespace Converter
    ''' <summary>
    ''' A whole number typed in a box: text that is no number gives Default, a number below Min
    ''' gives Min.
    ''' </summary>
    Public Class NumberConverter
        Implements IValueConverter

        ''' <summary>
        ''' With no Min set, Math.Max in ToNumber leaves every parsed number unchanged.
        ''' </summary>
        Public Property Min As Integer = Integer.MinValue
        ''' <summary>
        ''' Returned as is for Nothing or unparsable text and never raised to Min, so Min 1 with
        ''' Default 0 still turns "abc" into 0.
        ''' </summary>
        Public Property [Default] As Integer

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' The box shows the normalized number as text, so with Min 1 an input of "-5" is shown
            ' as "1".
            Return ToNumber(value).ToString(culture)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Gives an Integer to the source rather than text.
            Return ToNumber(value)
        End Function

        Private Function ToNumber(value As Object) As Integer
            Dim number As Integer
            ' Integer.TryParse rejects "3.5" and digit runs beyond Integer range, so both give
            ' Default.
            If value Is Nothing OrElse Not Integer.TryParse(value.ToString(), number) Then Return [Default]
            ' Example with Min 1: "0" gives 1 and "7" gives 7.
            Return Math.Max(number, Min)
        End Function
    End Class

    ''' <summary>
    ''' The width of one voter column: the width given, shared by the number of columns in the
    ''' parameter (one when there is none).
    ''' </summary>
    Public Class VoterColumnWidthConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim width As Double
            ' Unparsable width gives UnsetValue, which makes the binding use its fallback value.
            If value Is Nothing OrElse Not Double.TryParse(value.ToString(), NumberStyles.Float, culture, width) Then Return DependencyProperty.UnsetValue
            Dim columns As Integer
            ' A missing, non-numeric, zero or negative parameter becomes 1, so there is no
            ' division by zero. Width 300 with parameter "4" gives 75.
            If parameter Is Nothing OrElse Not Integer.TryParse(parameter.ToString(), columns) OrElse columns < 1 Then columns = 1
            Return width / columns
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' One-way only, so a binding that writes back through this converter throws.
            Throw New NotSupportedException()
        End Function
    End Class
End Namespace
