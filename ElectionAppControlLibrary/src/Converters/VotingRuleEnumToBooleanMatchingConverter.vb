' Links an enum-valued source to a Boolean target. Convert is True when the value's text matches
' the parameter ignoring case, e.g. "Open" against "open", and ConvertBack returns that enum
' member for True.
Imports System
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters
Public Class VotingRuleEnumToBooleanMatchingConverter
    Implements IValueConverter

#Region "IValueConverter Members"

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        If value Is Nothing OrElse parameter Is Nothing Then
            Return False
        End If

        Dim stringValue = value.ToString()
        Dim stringParameter = parameter.ToString()
        Return stringValue.Equals(stringParameter, StringComparison.InvariantCultureIgnoreCase)

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        ' Without a value or a parameter, Nothing is returned and no enum member is produced.
        If value Is Nothing OrElse parameter Is Nothing Then
            Return Nothing
        End If

        Dim boolValue = CBool(value)
        Dim stringParameter = parameter.ToString()
        If boolValue Then
            ' Parse ignores case but throws ArgumentException when the parameter names no member
            ' of targetType. A False input returns Nothing.
            Return [Enum].Parse(targetType, stringParameter, True)
        End If

        Return Nothing

    End Function

#End Region

End Class
End Namespace
