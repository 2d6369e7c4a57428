Module MyExtensions
    '''<summary>
    ''' Replaces a substring with another string when the original string starts with it.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function ReplaceFirstOccurrance(original As String, oldValue As String, newValue As String) As String
        ' Null or empty input gives an empty string, never Nothing.
        If String.IsNullOrEmpty(original) Then Return String.Empty
        If String.IsNullOrEmpty(oldValue) Then Return original
        If String.IsNullOrEmpty(newValue) Then newValue = String.Empty

        Dim loc As Integer = original.IndexOf(oldValue, StringComparison.Ordinal)
        ' Replaces only at position 0, using an ordinal, case-sensitive match. For example,
        ' "abcabc" with "abc" and "x" gives "xabc".
        Return If(loc <> 0, original, original.Remove(loc, oldValue.Length).Insert(loc, newValue))
    End Function
End Module
