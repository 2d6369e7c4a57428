' Reports whether every value in a multi-binding is equal, for example to tell whether a bound
' enum matches a reference enum. Boxed values are compared with Equals, so enums compare by value.
Imports System.Globalization
Imports System.Windows.Data


Namespace Converters

    Public Class MultiValueEqualityConverter
        Implements IMultiValueConverter

        Public Function Convert(ByVal values() As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            If values Is Nothing Then
                Return Nothing
            End If
            ' Every element must be non-null and equal to the first one. For example, {Red, Red}
            ' gives True. An empty array also passes, because All over no items returns True.
            If values.All(Function(o As Object) o IsNot Nothing AndAlso o.Equals(values(0))) Then ' for enums
                Return True
            End If
            ' A set made only of nulls, such as {Nothing, Nothing}, counts as equal. A mixed set
            ' such as {Red, Nothing} fails both checks and returns False.
            If values.All(Function(o As Object) o Is Nothing) Then ' for null elements
                Return True
            End If
            Return False
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Throw New NotImplementedException
        End Function
    End Class


End Namespace
