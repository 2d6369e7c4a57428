' Turns a Boolean into a GridLength chosen from a "max;initial" parameter, so a column can switch
' between two widths. Text ending in "*" becomes a star size and other numbers become pixel sizes.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converters
Public Class ColumnWidthConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Only a Boolean source bound to a GridLength target is converted. Every other case
        ' returns Binding.DoNothing, which leaves the current width unchanged.
        If TypeOf value Is Boolean AndAlso targetType Is GetType(GridLength) Then
            Dim isMax = CBool(value)
            If TypeOf parameter Is String Then
                Dim parts = parameter.ToString().Split(";"c)
                Dim maxWidth = parts(0).Trim()
                ' With no ";" the False width is 0, e.g. parameter "3*" gives 3 star for True and
                ' 0 pixels for False.
                Dim initialWidth = If(parts.Length > 1, parts(1).Trim(), "0") ' 默认 0

                Dim widthString = If(isMax, maxWidth, initialWidth)

                Dim starValue As Double
                If widthString.EndsWith("*") Then
                    ' A bare "*" leaves an empty number, which fails to parse and falls through to
                    ' DoNothing rather than meaning 1 star.
                    If Double.TryParse(widthString.Substring(0, widthString.Length - 1), starValue) Then
                        Return New GridLength(starValue, GridUnitType.Star)
                    End If
                Else
                    Dim pixelValue As Double
                    If Double.TryParse(widthString, pixelValue) Then
                        Return New GridLength(pixelValue, GridUnitType.Pixel)
                    End If
                End If
            End If
        End If
        Return Binding.DoNothing
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
