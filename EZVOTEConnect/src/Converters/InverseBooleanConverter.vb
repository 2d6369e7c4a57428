' Maps a Boolean to one of two configurable Visibility values, by default hiding the element when
' the flag is true. It also maps the Visibility back to a Boolean. The behaviour is the same as
' the hide converter's, with the defaults swapped, so only the property values decide the
' direction.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converters

    Public Class InverseBooleanConverter
        Implements IValueConverter

        ''' <summary>
        ''' The defaults are Collapsed for true and Visible for false. Collapsed, unlike Hidden,
        ''' frees the element's layout space.
        ''' </summary>
        Public Sub New()
            Me.TrueValue = Visibility.Collapsed
            Me.FalseValue = Visibility.Visible
        End Sub

        Public Property TrueValue As Visibility
        Public Property FalseValue As Visibility

        Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' A value that is not a Boolean, including Nothing, returns Nothing rather than a
            ' default Visibility.
            If Not TypeOf value Is Boolean Then
                Return Nothing
            End If

            Return If(CBool(value), Me.TrueValue, Me.FalseValue)
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Comparing against the properties rather than fixed values keeps ConvertBack
            ' consistent when XAML overrides the defaults. TrueValue wins if both properties are
            ' equal, and an unknown Visibility gives Nothing.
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
