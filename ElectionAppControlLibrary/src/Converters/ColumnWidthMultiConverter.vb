' Picks one of two GridLength widths from a "max;initial" parameter, depending on whether every
' bound value is True. It parses "n*" as a star size and other numbers as pixels.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converters
Public Class ColumnWidthMultiConverter
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' A null or empty values array, or a missing parameter, leaves the target width unchanged
        ' through Binding.DoNothing.
        If values Is Nothing OrElse values.Length = 0 OrElse parameter Is Nothing Then
            Return Binding.DoNothing
        End If

        ' Check if all Booleans are True
        ' Assume all values are Boolean and parameter contains "12*"
        Dim allTrue = values.All(Function(v) If(v Is Nothing, False, If(TypeOf v Is Boolean, CBool(v), False)))

        Dim parts = parameter.ToString().Split(";"c)
        Dim maxWidth = parts(0).Trim()
        Dim initialWidth = If(parts.Length > 1, parts(1).Trim(), "0") ' 默认 0

        ' Nothing and non-Boolean entries count as False, e.g. {True, True} with "12*;1*" gives 12
        ' star, while {True, Nothing} gives 1 star.
        Dim widthString = If(allTrue, maxWidth, initialWidth)

        Dim starValue As Double
        If widthString.EndsWith("*") Then
            If Double.TryParse(widthString.Substring(0, widthString.Length - 1), starValue) Then
                Return New GridLength(starValue, GridUnitType.Star)
            End If
        Else
            Dim pixelValue As Double
            If Double.TryParse(widthString, pixelValue) Then
                Return New GridLength(pixelValue, GridUnitType.Pixel)
            End If
        End If

        ' Reached when the chosen text is not a number, such as "Auto" or a bare "*", and TryParse
        ' fails under the current culture.
        Return Binding.DoNothing
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
