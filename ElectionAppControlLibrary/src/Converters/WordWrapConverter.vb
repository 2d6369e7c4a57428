' Breaks a string into lines of at most ten words joined by Environment.NewLine. Non-string values
' pass through unchanged, and converting back is not supported.
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters
Public Class WordWrapConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is String Then
            Dim words = DirectCast(value, String).Split(" "c)
            Dim wordsPerLine As Integer = 10
            ' Integer division of each word's index by 10 forms the groups, so 23 words give lines
            ' of 10, 10 and 3. Consecutive spaces create empty words that still count.
            Dim groupedWords = words.Select(Function(word, index) New With {.word = word, .index = index}).GroupBy(Function(x) x.index \ wordsPerLine)
            Dim lines = groupedWords.Select(Function(group) String.Join(" ", group.Select(Function(x) x.word)))
            Return String.Join(Environment.NewLine, lines)
        End If
        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class
End Namespace
