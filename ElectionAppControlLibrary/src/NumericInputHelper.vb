Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Checks and filters what is typed into the number boxes (passing value, weights, max votes).
''' </summary>
Public NotInheritable Class NumericInputHelper

    Private Sub New()
    End Sub

    ''' <summary>
    ''' True when the text holds anything but the digits 0-9.
    ''' </summary>
    Public Shared Function IsNonNumericText(text As String) As Boolean
        Return Regex.IsMatch(If(text, String.Empty), "[^0-9]")
    End Function

    ''' <summary>
    ''' The digits of the text, in order; everything else is dropped.
    ''' </summary>
    Public Shared Function GetNumericLettersFrom(text As String) As String
        Return Regex.Replace(If(text, String.Empty), "[^0-9]", String.Empty)
    End Function

    ''' <summary>
    ''' True when the text is a plain decimal number as typed: digits with at most one point.
    ''' </summary>
    Public Shared Function IsDeciamlText(text As String) As Boolean
        Return Regex.IsMatch(If(text, String.Empty), "^[0-9]*\.?[0-9]*$")
    End Function

    ''' <summary>
    ''' The decimal number that the text begins with (digits and one point), cut to at most
    ''' maxLength characters.
    ''' </summary>
    Public Shared Function GetSpecifiedPartOfDecimal(text As String, maxLength As Integer) As String
        Dim number = Regex.Match(If(text, String.Empty), "[0-9]*\.?[0-9]*").Value
        If number.Length > maxLength Then number = number.Substring(0, maxLength)
        Return number
    End Function

    ''' <summary>
    ''' Reads the passing value of a custom rule: a percentage above 0 and up to 100, or a whole
    ''' number of votes above 0. On failure errorMessage says why.
    ''' </summary>
    Public Shared Function TryValidatePassingValue(text As String, isPercent As Boolean, ByRef value As Decimal, ByRef errorMessage As String) As Boolean
        errorMessage = String.Empty
        If Not Decimal.TryParse(text, NumberStyles.Number, CultureInfo.CurrentCulture, value) Then
            errorMessage = "Please enter a valid number."
            Return False
        End If
        If isPercent Then
            If value <= 0 OrElse value > 100 Then
                errorMessage = "Percentage must be greater than 0 and not more than 100."
                Return False
            End If
        ElseIf value < 1 OrElse value <> Decimal.Truncate(value) Then
            errorMessage = "Number of votes must be a whole number greater than 0."
            Return False
        End If
        Return True
    End Function
End Class
