' Converts a Boolean binding value to one of two Visibility values, and maps those values back to
' a Boolean. The defaults are Visible for true and Hidden for false, so an element bound to false
' keeps its layout space.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converters

    Friend Class BooleanToVisibilityHideConverter
        Implements IValueConverter

        Public Sub New()
            Me.TrueValue = Visibility.Visible
            Me.FalseValue = Visibility.Hidden
        End Sub

        Public Property TrueValue As Visibility
        Public Property FalseValue As Visibility

        Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' Nothing and any non-Boolean value give Nothing, so the binding gets no Visibility
            ' value from this converter.
            If Not TypeOf value Is Boolean Then
                Return Nothing
            End If

            Return If(CBool(value), Me.TrueValue, Me.FalseValue)
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' TrueValue is checked first, so if both properties hold the same Visibility, that
            ' value converts back to True. A value that matches neither property gives Nothing.
            If Object.Equals(value, Me.TrueValue) Then
                Return True
            End If

            If Object.Equals(value, Me.FalseValue) Then
                Return False
            End If

            Return Nothing
        End Function
    End Class

End Namespace
