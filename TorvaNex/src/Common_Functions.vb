' Answers lookups over the shared lists in CommonVariableDeclaration, which must be filled first
' because every function reads them at call time. The lookups cover responses by question, answer
' or keypad, answers and questions by ordinal, and keypad serials from participants, texting
' slides and responses. Keypad queries flatten the FilterKeypadSerialNumber list of each matching
' ResponseSlide. The remaining helpers release COM objects and split comma-separated colour
' strings.
Imports Microsoft.Office.Interop

Module Common_Functions

    Friend Function GetSlideResponses(questionID As String) As List(Of ResponseSlide)
        ' The String id is converted to a number for the comparison, so "3" selects question 3.
        Return CommonVariableDeclaration.lstResponseSlide.Where(Function(res) res.QuestionOrdinal = questionID).ToList()
    End Function

    ''' <summary>
    ''' Skips Nothing participants, then drops duplicate serials so that a shared keypad appears
    ''' once.
    ''' </summary>
    Friend Function GetListOfParticipantKeypadSerialNumbers()

        Dim lst As New List(Of String)

        For Each Participant As Participant In CommonVariableDeclaration.lstParticipant
            If Participant IsNot Nothing Then
                lst.Add(Participant.KeypadSerialNumber)
            End If
        Next

        lst = lst.Distinct.ToList

        Return lst
    End Function

    Friend Function GetListOfTextingSlideKeypadSerialNumbers()

        Dim lst As New List(Of String)
        Dim lstTextingSlideText As List(Of List(Of TextingResponse)) = CommonVariableDeclaration.lstTextingSlide.Select(Function(f) f.LstOFTextingSlideText).ToList
        For Each TextingSlideText As List(Of TextingResponse) In lstTextingSlideText
            If TextingSlideText IsNot Nothing Then
                For Each TextResponse In TextingSlideText
                    lst.Add(TextResponse.KeypadSerialNumber)
                Next

            End If
        Next

        lst = lst.Distinct.ToList

        Return lst
    End Function

    ''' <summary>
    ''' Answer 1 with {A,B} and answer 2 with {B,C} merge to {A,B,C}, so each keypad counts once per
    ''' question.
    ''' </summary>
    Friend Function GetQuestionResponses(questionID As String) As List(Of String)

        Dim lst As New List(Of String)

        Dim lstKeysList As IEnumerable(Of List(Of String)) = (From res In CommonVariableDeclaration.lstResponseSlide
                                                              Where res.QuestionOrdinal = questionID
                                                              Select res.FilterKeypadSerialNumber)

        For Each keyList In lstKeysList
            lst.AddRange(keyList)
        Next

        lst = lst.Distinct.ToList
        Return lst

    End Function

    ''' <summary>
    ''' This is a deferred query that reads lstAnswers each time it is enumerated, ordered by
    ''' AnswerOrdinal.
    ''' </summary>
    Friend Function GetAnswerList(questionID As Integer) As IEnumerable(Of Answer)

        Return (From ans In CommonVariableDeclaration.lstAnswers
                Where ans.QuestionOrdinal = questionID
                Order By ans.AnswerOrdinal
                Select ans).Distinct()

    End Function


    ''' <summary>
    ''' Returns distinct serials across all questions, sorted so that their order does not depend on
    ''' the order in which slides were loaded.
    ''' </summary>
    Friend Function GetAllResponseKeypadList() As List(Of String)
        Dim lstRes As New List(Of String)

        Dim lstKeysList As IEnumerable(Of List(Of String)) = (From res In CommonVariableDeclaration.lstResponseSlide
                                                              Select res.FilterKeypadSerialNumber)

        For Each keyList In lstKeysList
            lstRes.AddRange(keyList)
        Next

        lstRes = lstRes.Distinct.ToList
        lstRes.Sort()

        Return lstRes
    End Function

    ''' <summary>
    ''' Builds a new list of the same objects, so adding or removing items leaves the shared list
    ''' alone, but edits to the items are shared.
    ''' </summary>
    Friend Function GetResponseList() As List(Of ResponseSlide)

        Return (From _response In CommonVariableDeclaration.lstResponseSlide Select _response).ToList

    End Function

    Friend Function GetResponseList(QuestionId As Integer, AnswerId As Integer) As List(Of ResponseSlide)

        Return (From res In CommonVariableDeclaration.lstResponseSlide
                Where res.QuestionOrdinal = QuestionId And res.AnswerOrdinal = AnswerId).ToList()

    End Function

    ''' <summary>
    ''' Keeps duplicates, so {A,B} and {B,C} give A, B, B, C and the count is responses rather than
    ''' respondents.
    ''' </summary>
    Friend Function GetAllResponseOnQuestion(QuestionId As Integer) As List(Of String)
        Dim lstRes As New List(Of String)
        Dim lstKeysList As IEnumerable(Of List(Of String)) = (From res In CommonVariableDeclaration.lstResponseSlide
                                                              Where res.QuestionOrdinal = QuestionId
                                                              Select res.FilterKeypadSerialNumber)
        For Each keyList In lstKeysList
            lstRes.AddRange(keyList)
        Next
        Return lstRes
    End Function


    ''' <summary>
    ''' List.Contains matches exactly and case-sensitively, unlike the case-insensitive check in
    ''' GetDistinctAnswerListByKeypadSerialNumber.
    ''' </summary>
    Friend Function GetResponseList(keyPadSerial As String) As List(Of ResponseSlide)

        Return (From res In CommonVariableDeclaration.lstResponseSlide
                Where res.FilterKeypadSerialNumber.Contains(keyPadSerial)).ToList()

    End Function

    ''' <summary>
    ''' Returns Nothing when no question has this ordinal.
    ''' </summary>
    Friend Function GetQuestion(QuestionID As Integer) As Question
        Return CommonVariableDeclaration.lstQuestions.FirstOrDefault(Function(q) q.QuestionOrdinal = QuestionID)
    End Function

    ''' <summary>
    ''' Matches on AnswerOrdinal alone, so when ordinals are shared across questions the first such
    ''' answer in lstAnswers is returned.
    ''' </summary>
    Friend Function GetAnswer(answerId As String) As Answer
        Return CommonVariableDeclaration.lstAnswers.FirstOrDefault(Function(a) a.AnswerOrdinal = answerId)
    End Function

    ''' <summary>
    ''' ByRef lets the caller's variable be cleared, and only generic COM wrappers are passed to
    ''' ReleaseComObject.
    ''' </summary>
    Friend Sub ReleaseObject(ByRef releaseObject As Object)
        If releaseObject IsNot Nothing Then
            If releaseObject.GetType().ToString().ToLower = "system.__comobject" Then Runtime.InteropServices.Marshal.ReleaseComObject(releaseObject)
            releaseObject = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Red comes first, so "255,128,0" gives 255 here, 128 from GetGreen and 0 from GetBlue; a
    ''' missing part or non-numeric text throws.
    ''' </summary>
    Friend Function GetRed(Argb As String) As Integer
        Return CInt(Argb.Split(",")(0))
    End Function

    Friend Function GetGreen(Argb As String) As Integer
        Return CInt(Argb.Split(",")(1))
    End Function

    Friend Function GetBlue(Argb As String) As Integer
        Return CInt(Argb.Split(",")(2))
    End Function

    ''' <summary>
    ''' Matches the keypad ignoring case, then maps each slide to the answer with the same question
    ''' and answer ordinals, skipping slides that have none.
    ''' </summary>
    Friend Function GetDistinctAnswerListByKeypadSerialNumber(keypadSerialNumber As String) As List(Of Answer)
        Dim CurrentKeypadResponsesList As New List(Of Answer)
        Dim results As New List(Of ResponseSlide)
        results = (From f In CommonVariableDeclaration.lstResponseSlide
                    Where f.FilterKeypadSerialNumber.Any(Function(key) key.Equals(keypadSerialNumber, StringComparison.CurrentCultureIgnoreCase))).ToList
        If results.Count > 0 Then
            For Each iResponseSlide In results
                Dim answer As New Answer
                answer = CommonVariableDeclaration.lstAnswers.FirstOrDefault(Function(a) a.QuestionOrdinal = iResponseSlide.QuestionOrdinal AndAlso a.AnswerOrdinal = iResponseSlide.AnswerOrdinal)
                If answer IsNot Nothing Then
                    CurrentKeypadResponsesList.Add(answer)
                End If

            Next
        End If
        Return CurrentKeypadResponsesList
    End Function
End Module
