Imports System.Collections.ObjectModel
Imports System.Text.RegularExpressions

''' <summary>
''' This class manages the various validations carried out on Participant's attributes such as tag/name, keypad etc
''' </summary>
Public Class ParticipantValidationManager

    ''' <summary>
    ''' False by default, so both validators reject a blank tag or SN.
    ''' </summary>
    Private _AllowEmptyKeypadTag As Boolean = False

    Public Sub New()

    End Sub

#Region "Parameters Passed from EZ Vote Connect"

    ''' <summary>
    ''' May be Nothing; it is consulted only when set.
    ''' </summary>
    Public Property LateComers As ObservableCollection(Of ParticipantViewModel)

    Public Property ProcessLaterFlag As Boolean = False

    Public Property Participants As ObservableCollection(Of ParticipantViewModel)

    ''' <summary>
    ''' Determines if Keypad Tag is mandatory or not. If false, the Participant Saving will fail if Keypad Tag is null or empty.
    ''' If true, ParticipantSerivce can save Participants with null or empty Keypad Tag
    ''' </summary>
    Public Property AllowEmptyKeypadTag() As Boolean
        Get
            Return _AllowEmptyKeypadTag
        End Get
        Set(value As Boolean)
            _AllowEmptyKeypadTag = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' One match in Participants is enough for a duplicate, two when includingCurrentParticipant
    ''' says the participant checked is one of them. In LateComers a single match is not
    ''' reported; only two or more are. Any exception, such as Participants being Nothing, leaves
    ''' retVal True, so the SN is reported as a duplicate.
    ''' </summary>
    Private Function IsKeypadAlreadyPresent(ByVal keypadSnStr As String, ByVal includingCurrentParticipant As Boolean) As Boolean
        Dim retVal As Boolean = True
        Try
            'This buisiness logic will work in all aspect for "Add Late Comers" or "Edit Participant" 
            If Participants.Where(Function(pvm) pvm.DisplayParticipantKey.Equals(keypadSnStr, StringComparison.OrdinalIgnoreCase)).Select(Function(pvm) pvm).Count > If(includingCurrentParticipant, 1, 0) Then
                Return retVal
            Else
                retVal = False
                'This is just to cater to the validations that occur in Add Late Comers screen
                If LateComers IsNot Nothing Then
                    If LateComers.Where(Function(pvm) pvm.DisplayParticipantKey.Equals(keypadSnStr, StringComparison.OrdinalIgnoreCase)).Select(Function(pvm) pvm).Count > 1 Then
                        retVal = True
                    Else
                        retVal = False
                    End If
                Else
                    retVal = False
                End If
            End If

        Catch
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' extraValue is how many matches are tolerated: 1 when the participant being checked is
    ''' already in Participants, otherwise 0. Matches in LateComers are added to those in
    ''' Participants, so one match in each with extraValue 1 gives 2 &gt; 1, which is a duplicate.
    ''' Any exception returns True.
    ''' </summary>
    Private Function IsKeypadTagAlreadyPresent(ByVal keypadTag As String, ByVal includingCurrentParticipant As Boolean) As Boolean
        Dim retVal As Boolean = True
        Try
            'This buisiness logic will work in all aspect for "Add Late Comers" or "Edit Participant" 
            Dim extraValue As Object = IIf(includingCurrentParticipant, 1, 0)
            Dim pvmOfCurrentTag As IEnumerable(Of ParticipantViewModel) = Participants.Where(Function(pvm) pvm.ParticipantTag.Equals(keypadTag, StringComparison.OrdinalIgnoreCase)).Select(Function(pvm) pvm)
            If pvmOfCurrentTag.Count > extraValue Then
                Return retVal
            Else
                retVal = False
                'This is just to cater to the validations that occur in Add Late Comers screen
                If LateComers IsNot Nothing Then
                    If LateComers.Where(Function(pvm) pvm.ParticipantTag.Equals(keypadTag, StringComparison.OrdinalIgnoreCase)).Select(Function(pvm) pvm).Count + pvmOfCurrentTag.Count > extraValue Then
                        retVal = True
                    Else
                        retVal = False
                    End If
                Else
                    retVal = False
                End If
            End If

        Catch ex As Exception
        End Try

        Return retVal
    End Function

    Private _TagValidationExpression As String = String.Empty

    ''' <remarks>SAMPLE STRING: 
    '''1. "TEST" + $*4*$ + "_END" ~ This means: The constant expression "TEST" will be prefixed and "_END" will be followed by 4 characters for Participant's Tag. So the final Tag length will be "TEST" + 4 + "_END" = 13 characters long 
    '''2. "SU" + $*3*$ + "_SEP" + $*4*$ + "_END" ~ This means: The constant expression "SU" will be prefixed, 3 characters of Participant's Tag will be followed by "_SEP", then the next 4 characters of Participant's Tag will be followed by "_END". 
    '''	So the final Tag length will be "SU" + 3 + "_SEP" + 4 + "_END" = 17 characters long</remarks>
    Public Property TagValidationExpression As String
        Get
            Return _TagValidationExpression
        End Get
        Set(value As String)
            _TagValidationExpression = value
            Try
                ' The prefix is the text before the first "$*" and the postfix is everything after
                ' the first "*$". "TEST$*4*$_END" gives "TEST" and "_END". "SU$*3*$_SEP$*4*$_END"
                ' gives the postfix "_SEP$*4*$_END". With no "$*", an empty value included,
                ' Substring throws and both keep their earlier values.
                _EmployeeTagPrefix = _TagValidationExpression.Substring(0, _TagValidationExpression.IndexOf("$*"))
                _EmployeeTagPostfix = _TagValidationExpression.Substring(_TagValidationExpression.IndexOf("*$") + 2)
            Catch
            End Try
        End Set
    End Property

    Private _KeypadValidationExpression As String = String.Empty

    ''' <remarks>SAMPLE STRING: 
    '''1. "TEST" + $*4*$ + "_END" ~ This means: The first constant expression "TEST" will be prefixed, and the other constant expression "_END" will follow a set of 4 characters for a Keypad SN. So the final SN length will be "TEST" + 4 + "_END" = 13 characters long 
    '''2. "SU" + $*3*$ + "_SEP" + $*4*$ + "_END" ~ This means: The first constant expression "SU" will be prefixed, 3 characters of Keypad SN will be followed by "_SEP", then the next 4 characters of Keypad SN will be followed by "_END". 
    '''	So the final SN length will be "SU" + 3 + "_SEP" + 4 + "_END" = 17 characters long</remarks>
    Public Property KeypadValidationExpression As String
        Get
            Return _KeypadValidationExpression
        End Get
        Set(value As String)
            _KeypadValidationExpression = value
            Try
                _KeypadSnPrefix = _KeypadValidationExpression.Substring(0, _KeypadValidationExpression.IndexOf("$*"))
                _KeypadSnPostfix = _KeypadValidationExpression.Substring(_KeypadValidationExpression.IndexOf("*$") + 2)
            Catch
            End Try
        End Set
    End Property

    Private _AllowedCharactersInTag As String

    Public Property AllowedCharactersInTag() As String
        Get
            Return _AllowedCharactersInTag
        End Get
        Set(value As String)
            _AllowedCharactersInTag = value
        End Set
    End Property

    Private _EmployeeTagPostfix As String = String.Empty
    Public Property EmployeeTagPostfix() As String
        Get
            Return _EmployeeTagPostfix
        End Get
        Set(value As String)
            _EmployeeTagPostfix = value
        End Set
    End Property

    Private _EmployeeTagPrefix As String = String.Empty
    Public Property EmployeeTagPrefix() As String
        Get
            Return _EmployeeTagPrefix
        End Get
        Set(value As String)
            _EmployeeTagPrefix = value
        End Set
    End Property

    Public Property KeypadSnPrefix() As String = String.Empty
    Public Property KeypadSnPostfix() As String = String.Empty

    ''' <summary>
    ''' True when the tag starts with the keypad prefix (case-insensitive) and the next 4 characters
    ''' are numeric. With prefix "TEST", "test1234x" is True. A shorter tag throws and gives False.
    ''' </summary>
    Private Function IsSimilarToKeypadId(ByVal keypadTag As String) As Boolean
        Dim retVal As Boolean = False
        Try
            If keypadTag.Substring(0, _KeypadSnPrefix.Length).Equals(_KeypadSnPrefix, StringComparison.InvariantCultureIgnoreCase) AndAlso IsNumeric(keypadTag.Substring(_KeypadSnPrefix.Length, 4)) Then
                retVal = True
            Else
                retVal = False
            End If
        Catch ex As Exception
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' The checks run in order: blank, duplicate, then format. errorMessage is set before each
    ''' early return and is emptied only on success. An exception returns False with the last
    ''' message set.
    ''' </summary>
    Public Function IsValidKeypadTag(ByVal keypadTag As String, Optional ByVal includingCurrentParticipant As Boolean = False, Optional ByRef errorMessage As String = "") As Boolean
        Dim retVal As Boolean = False
        Try

            If Not _AllowEmptyKeypadTag AndAlso String.IsNullOrWhiteSpace(keypadTag) Then
                errorMessage = "This field cannot be left blank"
                Return retVal
            End If
            ' ProcessLaterFlag makes the duplicate check tolerate one existing match of the same
            ' tag.
            If ProcessLaterFlag = True Then
                includingCurrentParticipant = True
            End If
            If IsKeypadTagAlreadyPresent(keypadTag, includingCurrentParticipant) Then
                errorMessage = "A duplicate value exists. Please enter a unique name/ID"
                Return retVal
            End If

            Dim tagContent As String = keypadTag

            Dim employeeTagPrefixLength As Integer = _EmployeeTagPrefix.Length
            Dim employeeTagPostfixLength As Integer = _EmployeeTagPostfix.Length
            ' With no tag expression, a non-blank tag must not look like a keypad SN when a keypad
            ' expression is set. A blank tag skips this block and is judged only by the final
            ' check.
            If String.IsNullOrWhiteSpace(_TagValidationExpression) Then
                errorMessage = "This value cannot be set similar to Keypad value"
                If Not String.IsNullOrWhiteSpace(keypadTag) Then
                    If String.IsNullOrWhiteSpace(_KeypadValidationExpression) Then
                        retVal = True
                        errorMessage = String.Empty
                    ElseIf Not IsSimilarToKeypadId(keypadTag) Then
                        retVal = True
                        errorMessage = String.Empty
                    Else
                        Return retVal
                    End If
                End If
            Else
                ' Only the first "$*n*$" is read as a width; the rest of the expression counts as
                ' literal text. For "TEST$*4*$_END" (13 characters), n is 4 and its digits take 1
                ' character, so totalExpressionLength is 13 - 4 + (4 - 1) = 12 and fieldLength is
                ' 12 - 4 - 4 = 4.
                Dim actualFieldLengthStartIndex As Integer = _TagValidationExpression.IndexOf("$*", StringComparison.Ordinal) + 2
                Dim actualFieldLengthEndIndex As Integer = _TagValidationExpression.IndexOf("*$", StringComparison.Ordinal)
                Dim actualFieldLength As Integer = CInt(_TagValidationExpression.Substring(actualFieldLengthStartIndex, actualFieldLengthEndIndex - actualFieldLengthStartIndex))
                Dim actualFieldLengthWithPlaceHolderLength As Integer = actualFieldLengthEndIndex - actualFieldLengthStartIndex
                Dim totalExpressionLength As Integer = _TagValidationExpression.Length - 4 + (actualFieldLength - actualFieldLengthWithPlaceHolderLength)
                Dim fieldLength As Integer = totalExpressionLength - employeeTagPostfixLength - employeeTagPrefixLength
                ' The hint shows the expected shape, e.g. "TESTXXXX_END".
                errorMessage = "Incorrect value for this field. Please scan again, or enter a value as '" & _EmployeeTagPrefix & "".PadRight(fieldLength, "X"c) & _EmployeeTagPostfix & "'"
                If totalExpressionLength = keypadTag.Length Then
                    ' Only the middle part, without prefix and postfix, is checked against the
                    ' allowed characters.
                    tagContent = keypadTag.Substring(employeeTagPrefixLength, actualFieldLength)
                Else
                    Return retVal
                End If
            End If
            ' With no tag expression, the prefix and postfix are empty, so only the content of the
            ' whole tag is checked.
            If keypadTag.Substring(0, employeeTagPrefixLength).Equals(_EmployeeTagPrefix, StringComparison.OrdinalIgnoreCase) AndAlso keypadTag.Substring(keypadTag.Length - employeeTagPostfixLength, employeeTagPostfixLength).Equals(_EmployeeTagPostfix, StringComparison.OrdinalIgnoreCase) AndAlso ((_AllowEmptyKeypadTag AndAlso tagContent.Length = 0) OrElse IsTagContentValid(tagContent, errorMessage)) Then
                retVal = True
                errorMessage = String.Empty
            Else
                retVal = False
            End If
        Catch
        End Try
        Return retVal
    End Function

    Public Function IsValidKeypadId(ByVal keypadId As String, Optional ByVal includingCurrentParticipant As Boolean = False, Optional ByRef errorMessage As String = "") As Boolean
        Dim retVal As Boolean = False
        Try
            If Not _AllowEmptyKeypadTag AndAlso String.IsNullOrWhiteSpace(keypadId) Then
                errorMessage = "This field cannot be left blank"
                Return retVal
            End If
            If IsKeypadAlreadyPresent(keypadId, includingCurrentParticipant) Then
                errorMessage = "A duplicate value exists. Please enter a unique Keypad SN"
                Return retVal
            End If
            ' With no keypad expression, any SN that passed the blank check and is not a duplicate passes.
            If String.IsNullOrWhiteSpace(_KeypadValidationExpression) Then
                retVal = True
                errorMessage = String.Empty
            Else
                Dim keypadSnPrefixLength As Integer = _KeypadSnPrefix.Length
                Dim keypadSnPostfixLength As Integer = _KeypadSnPostfix.Length
                Dim actualFieldLengthStartIndex As Integer = _KeypadValidationExpression.IndexOf("$*") + 2
                Dim actualFieldLengthEndIndex As Integer = _KeypadValidationExpression.IndexOf("*$")
                Dim actualFieldLength As Integer = CInt(_KeypadValidationExpression.Substring(actualFieldLengthStartIndex, actualFieldLengthEndIndex - actualFieldLengthStartIndex))
                Dim actualFieldLengthWithPlaceHolderLength As Integer = actualFieldLengthEndIndex - actualFieldLengthStartIndex
                Dim totalExpressionLength As Integer = _KeypadValidationExpression.Length - 4 + (actualFieldLength - actualFieldLengthWithPlaceHolderLength)
                Dim fieldLength As Integer = totalExpressionLength - keypadSnPostfixLength - keypadSnPrefixLength
                errorMessage = "Incorrect value for this field. Please scan again, or enter a value as '" & _KeypadSnPrefix & "".PadRight(fieldLength, "X"c) & _KeypadSnPostfix & "'"
                ' Only the length, prefix and postfix are compared; the characters in between are
                ' not checked.
                If totalExpressionLength = keypadId.Length AndAlso keypadId.Substring(0, keypadSnPrefixLength).Equals(_KeypadSnPrefix, StringComparison.OrdinalIgnoreCase) AndAlso keypadId.Substring(keypadId.Length - keypadSnPostfixLength, keypadSnPostfixLength).Equals(_KeypadSnPostfix, StringComparison.OrdinalIgnoreCase) Then
                    retVal = True
                    errorMessage = String.Empty
                Else
                    'Wrong SN based on different validation rules that have preceeded this
                End If
            End If
        Catch

        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' AllowedCharactersInTag holds codes: A/a for letters, N/n for digits, and S/s for the space
    ''' and ASCII punctuation. Any other characters are taken literally, but only when S is absent.
    ''' "AN-_" builds "([a-zA-Z0-9\-_]+)".
    ''' </summary>
    Private Function IsTagContentValid(ByVal keypadTagContent As String, Optional ByRef errorMessage As String = "")
        Dim retVal As Boolean = False

        Try
            Dim modifiedAllowedCharactersinTag As String = String.Empty
            If String.IsNullOrEmpty(AllowedCharactersInTag) OrElse String.IsNullOrEmpty(AllowedCharactersInTag) Then
                retVal = True
                errorMessage = String.Empty
            Else
                modifiedAllowedCharactersinTag = AllowedCharactersInTag
                Dim errorMessagesList As List(Of String) = New List(Of String)
                errorMessagesList.Add("Employee Tag can only contain")
                Dim errorString = String.Empty
                If modifiedAllowedCharactersinTag.Contains("A") OrElse modifiedAllowedCharactersinTag.Contains("a") Then
                    errorString += "a-zA-Z"
                    modifiedAllowedCharactersinTag = modifiedAllowedCharactersinTag.Replace("A", "")
                    modifiedAllowedCharactersinTag = modifiedAllowedCharactersinTag.Replace("a", "")
                    errorMessagesList.Add(" letters")
                End If
                If modifiedAllowedCharactersinTag.Contains("N") OrElse modifiedAllowedCharactersinTag.Contains("n") Then
                    errorString += "0-9"
                    modifiedAllowedCharactersinTag = modifiedAllowedCharactersinTag.Replace("N", "")
                    modifiedAllowedCharactersinTag = modifiedAllowedCharactersinTag.Replace("n", "")
                    errorMessagesList.Add(" numbers")
                End If
                If modifiedAllowedCharactersinTag.Contains("S") OrElse modifiedAllowedCharactersinTag.Contains("s") Then
                    errorString += " !""#$%&'()*+,\-./:;<=>?@[\\\]^_`{|}~"
                    modifiedAllowedCharactersinTag = modifiedAllowedCharactersinTag.Replace("S", "")
                    modifiedAllowedCharactersinTag = modifiedAllowedCharactersinTag.Replace("s", "")
                    errorMessagesList.Add(" special sharacters")
                Else
                    If Not String.IsNullOrEmpty(modifiedAllowedCharactersinTag) Then
                        If modifiedAllowedCharactersinTag.Length > 1 Then
                            errorMessagesList.Add(" these special characters """ & String.Join(" ", modifiedAllowedCharactersinTag.ToCharArray().Select(Function(c) c.ToString())) & """")
                        Else
                            errorMessagesList.Add(" this special character """ & modifiedAllowedCharactersinTag & """")
                        End If
                        ' Backslash is escaped first so the escapes added for "-" and "]" are not
                        ' doubled. These escapes keep the characters literal inside the character
                        ' class.
                        modifiedAllowedCharactersinTag = modifiedAllowedCharactersinTag.Replace("\", "\\")
                        modifiedAllowedCharactersinTag = modifiedAllowedCharactersinTag.Replace("-", "\-")
                        modifiedAllowedCharactersinTag = modifiedAllowedCharactersinTag.Replace("]", "\]")
                        errorString += modifiedAllowedCharactersinTag
                    End If
                End If

                Dim regex As New Regex("([" + errorString + "]+)")
                Dim match As Match = regex.Match(keypadTagContent)
                ' The pattern has no anchors, so the first run found must equal the whole content.
                ' With letters only, "ab!c" matches "ab" and fails.
                If match.Success AndAlso match.Value.Equals(keypadTagContent) Then
                    retVal = True
                    errorMessage = String.Empty
                Else
                    retVal = False
                    errorMessage = String.Empty
                    ' Item 0 is the lead phrase. From item 2 on, a comma goes before each item
                    ' except the last, which gets " and". Letters plus numbers give "Employee Tag
                    ' can only contain letters and numbers."
                    For i = 0 To errorMessagesList.Count - 1
                        If i > 1 Then
                            If i < errorMessagesList.Count - 1 Then
                                errorMessage += ","
                            ElseIf i = errorMessagesList.Count - 1 Then
                                errorMessage += " and"
                            End If
                        End If
                        errorMessage += errorMessagesList(i)
                    Next
                    errorMessage += "."
                End If
            End If
        Catch ex As Exception
            ' Any exception, such as Nothing content, makes the content invalid.
            retVal = False
        End Try
        Return retVal
    End Function

End Class
