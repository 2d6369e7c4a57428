' Wraps a Color in a new SolidColorBrush on every Convert call. Nothing passes through as Nothing,
' any other type throws, and converting back is not supported.
Imports System
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media

Namespace Converters
Public Class ColorToSolidColorBrushValueConverter
    Implements IValueConverter

    Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        If (value Is Nothing) Then
            Return Nothing
        End If

        ' Select Case True runs the first Case whose expression is True, so more TypeOf checks can
        ' be added as Cases ahead of Case Else.
        Select Case True

            Case (TypeOf value Is Color)
                Return New SolidColorBrush(CType(value, Color))

            Case Else
                Dim type As Type = value.[GetType]()
                ' The message names the runtime type, e.g. "Unsupported type [String]" when text
                ' is bound instead of a Color.
                Throw New InvalidOperationException("Unsupported type [" & type.Name & "]")
        End Select

    End Function

    Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        Throw New NotImplementedException()

    End Function

End Class
End Namespace
