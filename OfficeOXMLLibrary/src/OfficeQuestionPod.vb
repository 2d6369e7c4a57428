Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml
Imports P = DocumentFormat.OpenXml.Presentation
Imports D = DocumentFormat.OpenXml.Drawing
Imports System.ComponentModel
Imports System.Text

''' <summary>
''' Turns slides into quiz questions and copies presentations with the answer stars removed. Both
''' import overloads fill and return the same ImportedQuestions list.
''' </summary>
Public Class OfficeQuestionPod
    Implements INotifyPropertyChanged
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private MyPowerPointHelper As New PowerPointHelper

    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Public Property ImportedQuestions As System.ComponentModel.BindingList(Of ImportedQuestion)
        Get
            Return _ImportedQuestions
        End Get
        Set(value As System.ComponentModel.BindingList(Of ImportedQuestion))
            _ImportedQuestions = value
            ' Raised only when the whole list is replaced. Clear and Add on the existing list
            ' raise the BindingList's own ListChanged instead.
            Call OnPropertyChanged("ImportedQuestions")
        End Set
    End Property

    ''' <summary>
    ''' SlideOrdinalList is 1-based, and each ordinal opens the file again, read-only.
    ''' </summary>
    Public Function ImportFromPowerPoint(ByVal PowerPointFileFullPathName As String, ByVal SlideOrdinalList As List(Of Integer)) As BindingList(Of ImportedQuestion)

        ' Clears the shared list, so running either overload discards the results of the last
        ' import. Bound views see the clear and each add.
        ImportedQuestions.Clear()

        Dim NewImportedQuestion As ImportedQuestion
        Dim NewImportedAnswer As ImportedAnswer
        For Each SlideOrdinal In SlideOrdinalList

            ' Converts the 1-based ordinal to the 0-based slide index. An index past the last
            ' slide returns Nothing, and that slide is skipped.
            Dim AllQuestionAndAnswerText() As String = GetAllTextInSlide(PowerPointFileFullPathName, SlideOrdinal - 1)

            'If we got anyd at all, then let's convert and add it
            'but only if it's really big
            If AllQuestionAndAnswerText IsNot Nothing AndAlso AllQuestionAndAnswerText.Count > 0 Then
                NewImportedQuestion = New ImportedQuestion
                ' The first non-empty paragraph is the question. A slide with one paragraph gives
                ' a question with no answers.
                NewImportedQuestion.QuestionText = AllQuestionAndAnswerText(0)
                For Ctr = 1 To AllQuestionAndAnswerText.Count - 1
                    NewImportedAnswer = New ImportedAnswer
                    NewImportedAnswer.AnswerText = AllQuestionAndAnswerText(Ctr)
                    ' Only one leading star is removed, so "**A" becomes a correct answer with
                    ' text "*A". An empty string gives "" here and is never marked.
                    If Left(NewImportedAnswer.AnswerText, 1) = "*" Then
                        NewImportedAnswer.IsCorrect = True
                        'Remove star
                        NewImportedAnswer.AnswerText = NewImportedAnswer.AnswerText.Remove(0, 1)
                    End If
                    NewImportedQuestion.ImportedAnswers.Add(NewImportedAnswer)
                Next
                ' Only this overload sets these fixed sizes.
                NewImportedQuestion.SlideHeight = 1000
                NewImportedQuestion.SlideWidth = 1600
                ImportedQuestions.Add(NewImportedQuestion)
            End If
        Next

        Return ImportedQuestions
    End Function

    ''' <summary>
    ''' NO POWERPOINT DEPDENDENCIES!
    ''' </summary>
    ''' <param name="PowerPointFileFullPathName"></param>
    ''' <param name="SlidesInfo"></param>
    ''' <returns></returns>
    Public Function ImportFromPowerPoint(ByVal PowerPointFileFullPathName As String, ByVal SlidesInfo As List(Of SlideInfo)) As BindingList(Of ImportedQuestion)

        ImportedQuestions.Clear()

        Dim NewImportedQuestion As ImportedQuestion
        Dim NewImportedAnswer As ImportedAnswer
        For Each SlideInfo In SlidesInfo

            Dim AllQuestionAndAnswerText() As String = GetAllTextInSlide(SlideInfo.SlidePart)

            'If we got anyd at all, then let's convert and add it
            'but only if it's really big
            If AllQuestionAndAnswerText IsNot Nothing AndAlso AllQuestionAndAnswerText.Count > 0 Then
                NewImportedQuestion = New ImportedQuestion
                NewImportedQuestion.QuestionText = AllQuestionAndAnswerText(0)
                For Ctr = 1 To AllQuestionAndAnswerText.Count - 1
                    NewImportedAnswer = New ImportedAnswer
                    NewImportedAnswer.AnswerText = AllQuestionAndAnswerText(Ctr)
                    If Left(NewImportedAnswer.AnswerText, 1) = "*" Then
                        NewImportedAnswer.IsCorrect = True
                        'Remove star
                        NewImportedAnswer.AnswerText = NewImportedAnswer.AnswerText.Remove(0, 1)
                    End If
                    NewImportedQuestion.ImportedAnswers.Add(NewImportedAnswer)
                Next
                ImportedQuestions.Add(NewImportedQuestion)
            End If
        Next

        Return ImportedQuestions
    End Function

    Public Function GetAllTextInSlide(ByVal presentationFile As String, ByVal slideIndex As Integer) As String()
        ' Open the presentation as read-only.
        Using presentationDocument As PresentationDocument = PresentationDocument.Open(presentationFile, False)
            ' Pass the presentation to the next GetAllTextInSlide method and
            ' return the list of strings that method returns.
            Return GetAllTextInSlide(presentationDocument, slideIndex)
        End Using
    End Function

    ''' <summary>
    ''' A negative index throws, but an index at or past the slide count returns Nothing.
    ''' </summary>
    Public Function GetAllTextInSlide(ByVal presentationDocument As PresentationDocument, ByVal slideIndex As Integer) As String()
        ' Verify that presentation document exists.
        If presentationDocument Is Nothing Then
            Throw New ArgumentNullException("presentationDocument")
        End If

        ' Verify that the slide index is not out of range.
        If slideIndex < 0 Then
            Throw New ArgumentOutOfRangeException("slideIndex")
        End If

        ' Get the presentation part of document.
        Dim presentationPart As PresentationPart = presentationDocument.PresentationPart
        ' Verify that the presentation part and presentation exist.
        If presentationPart IsNot Nothing AndAlso presentationPart.Presentation IsNot Nothing Then
            ' Get the Presentation object from the presentation part.
            Dim presentation As P.Presentation = presentationPart.Presentation
            ' Verify that the slide ID list exists.
            If presentation.SlideIdList IsNot Nothing Then
                ' Get the collection of slide IDs from the slide ID list.
                Dim slideIds As DocumentFormat.OpenXml.OpenXmlElementList = presentation.SlideIdList.ChildElements
                ' If the slide ID is in range...
                If slideIndex < slideIds.Count Then
                    ' Slides are taken in SlideIdList order, which is the presentation's slide
                    ' order.
                    Dim slidePartRelationshipId As String = (TryCast(slideIds(slideIndex), P.SlideId)).RelationshipId
                    ' Get the specified SlidePart from the presentation part.
                    Dim slidePart As SlidePart = CType(presentationPart.GetPartById(slidePartRelationshipId), SlidePart)
                    ' Pass the presentation to the next GetAllTextInSlide method
                    ' and return the list of strings that method returns.
                    Return GetAllTextInSlide(slidePart)
                End If
            End If
        End If
        ' Else return null.
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the non-empty paragraph texts in XML order across all shapes on the slide, which is
    ''' not necessarily their visual order. Returns Nothing rather than an empty array when there is
    ''' no text.
    ''' </summary>
    Public Function GetAllTextInSlide(ByVal slidePart As SlidePart) As String()
        ' Verify that the slide part exists.
        If slidePart Is Nothing Then
            Throw New ArgumentNullException("slidePart")
        End If

        ' Create an empty linked list of string.
        Dim texts As New LinkedList(Of String)()

        ' If the slide exists...
        If Not slidePart.Slide Is Nothing Then
            ' Iterate through all the paragraphs in the slide.
            For Each paragraph As D.Paragraph In slidePart.Slide.Descendants(Of D.Paragraph)()
                ' Create an empty string builder.
                ' (An Open XML paragraph is called a "run." For more
                ' information, see Structure of a WordprocessingML Document http://go.microsoft.com/fwlink/?LinkID=131380 [MS-DOCX].)
                Dim paragraphText As New StringBuilder()

                ' Iterate through the lines of the paragraph.
                For Each text As D.Text In paragraph.Descendants(Of D.Text)()
                    ' Append each line to the previous lines.
                    paragraphText.Append(text.Text)
                Next

                ' Dropping empty paragraphs keeps blank lines from becoming blank answers.
                If paragraphText.Length > 0 Then
                    ' Add the lines to the list.
                    texts.AddLast(paragraphText.ToString())
                End If
            Next
        End If

        If texts.Count > 0 Then
            ' Return an array of strings.
            Return texts.ToArray
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Always returns 0 when it does not throw, because Nothing converts to 0 for an Integer.
    ''' </summary>
    Public Function CreateCopyOfPPTXWithCorrectAnswerIndicatorsRemoved(ByVal SourcePPTXFileFullPathName As String, ByVal DestinationPPTXFileFullPathName As String) As Integer

        ' Works on a copy, so the source file is never changed. An existing destination is
        ' overwritten.
        My.Computer.FileSystem.CopyFile(SourcePPTXFileFullPathName, DestinationPPTXFileFullPathName, True)

        Using PresentationDocument As PresentationDocument = PresentationDocument.Open(DestinationPPTXFileFullPathName, True)

            If PresentationDocument Is Nothing Then
                Throw New ArgumentNullException("presentationDocument")
            End If

            Dim PresentationPart As PresentationPart = PresentationDocument.PresentationPart

            If PresentationPart Is Nothing Then
                Throw New InvalidOperationException("The presentation document is empty.")
            End If

            ' Verify that the presentation part and presentation exist.
            If PresentationPart IsNot Nothing AndAlso PresentationPart.Presentation IsNot Nothing Then
                ' Get the Presentation object from the presentation part.
                Dim presentation As P.Presentation = PresentationPart.Presentation
                ' Verify that the slide ID list exists.
                If presentation.SlideIdList IsNot Nothing Then
                    ' Get the collection of slide IDs from the slide ID list.
                    Dim slideIds As DocumentFormat.OpenXml.OpenXmlElementList = presentation.SlideIdList.ChildElements

                    For Ctr = 0 To slideIds.Count - 1

                        Dim slidePartRelationshipId As String = (TryCast(slideIds(Ctr), P.SlideId)).RelationshipId
                        ' Get the specified SlidePart from the presentation part.
                        Dim slidePart As SlidePart = CType(PresentationPart.GetPartById(slidePartRelationshipId), SlidePart)

                        'Get the text from the slide
                        If slidePart.Slide IsNot Nothing Then
                            For Each Text As D.Text In slidePart.Slide.Descendants(Of D.Text)()
                                ' This checks each text run, not each paragraph. A run that starts
                                ' with "*" in the middle of a paragraph also loses its star, which
                                ' the import would keep. A star in a paragraph's second run is
                                ' removed here, but the import would not have marked that answer
                                ' correct.
                                If Left(Text.Text, 1) = "*" Then
                                    Text.Text = Text.Text.Remove(0, 1)
                                End If
                            Next
                        End If

                    Next
                End If

            End If
            ' This saves only the presentation part. The edited slide parts are written when the
            ' document is disposed at End Using.
            PresentationPart.Presentation.Save()
            'If we get here, everything worked, otherwise an error would have been thrown.
        End Using

        'Temporary value
        Return Nothing
    End Function

    ''' <summary>
    ''' Created up front, so the Clear calls have a list to work on unless the setter has been given
    ''' Nothing.
    ''' </summary>
    Private _ImportedQuestions As New System.ComponentModel.BindingList(Of ImportedQuestion)
End Class
