' Turns the XML and delimited text parts of a presentation package into records on a shared
' InMemoryData object passed in at construction. Each Get...Data method parses one content string
' into one list or value on that object: some replace the target list, others append to it. The
' bullet and title functions read a single slide's PresentationML markup and return counts or
' text. GetSlidesData must run before GetQuestionData, GetAnswerData and GetSlideTagsData, because
' they index into or search lstSlides. SetSlideType changes which placeholders
' IsNodeContainAttribute treats as typed, and so which shapes the non-EZVote bullet functions
' read.
Imports System.Xml
Friend Class EZVoteTextParser

    ''' <summary>
    ''' Layout name set through SetSlideType. It starts empty, so until it is set
    ''' IsNodeContainAttribute never applies its body-placeholder exception.
    ''' </summary>
    Private Property _SlideType As String = String.Empty
    ''' <summary>
    ''' The instance from the initializer is replaced in the constructor, so every list this parser
    ''' fills lives on the caller's InMemoryData object.
    ''' </summary>
    Private _InMemoryData As InMemoryData = New InMemoryData

    ''' <summary>
    ''' Keeps the caller's reference, so results reach the caller through the shared object instead
    ''' of through return values.
    ''' </summary>
    Public Sub New(ByRef inMemoryDataObj As InMemoryData)
        _InMemoryData = inMemoryDataObj
    End Sub

    ''' <summary>
    ''' Call this before the non-EZVote bullet methods when the layout matters, since
    ''' IsNodeContainAttribute compares this value with the title-and-text and title-and-content
    ''' layout names.
    ''' </summary>
    Public Sub SetSlideType(ByVal SlideType As String)
        _SlideType = SlideType
    End Sub

    ''' <summary>
    ''' Extracts data for questions slides
    ''' </summary>
    ''' <param name="contentString"></param>
    ''' <remarks> </remarks>

    Public Sub GetQuestionDataFromEzVotePresentation(ByVal contentString As String)


        ' The question list is replaced on each call, so questions from an earlier call are
        ' dropped. GetQuestionData appends to whatever list this leaves.
        _InMemoryData.lstQuestions = New List(Of Question)

        Dim lstQuestions As New List(Of Question)
        Dim oXMLDoc As XmlDocument = New XmlDocument

        Try

            ' Empty content returns after the list was already cleared, so lstQuestions ends up
            ' empty rather than unchanged.
            If Not String.IsNullOrEmpty(contentString) Then
                ' Assigning InnerXml parses the string. Malformed XML raises an exception that the
                ' Catch passes back to the caller.
                oXMLDoc.InnerXml = contentString
            Else
                Return
            End If

            'Assign Question Data
            Dim xmlQuestionNodes As XmlNodeList = oXMLDoc.SelectNodes("/AllQuestions/Question")
            Dim oQuestion As Question

            'Create list for preventing duplicate question ids
            Dim idList As ArrayList = New ArrayList

            ' Each Question element is read by child position, not by name. Children 0 to 5 must
            ' be, in order: slide ID, slide type, text, team scoring flag, correct value and
            ' incorrect value. Whitespace is not preserved here, so indentation between children
            ' does not shift these positions.
            For Each item As XmlNode In xmlQuestionNodes

                oQuestion = New Question()

                ' If question id is already added, skip from list
                If idList.Contains(item.ChildNodes.Item(0).InnerText.ToString()) Then Continue For
                ' The first Question for a slide ID wins and later ones with the same ID are
                ' skipped. For slide IDs 5, 7, 5 only the first two questions are kept.
                idList.Add(item.ChildNodes.Item(0).InnerText.ToString())

                oQuestion.slideID = item.ChildNodes.Item(0).InnerText
                oQuestion.slideType = item.ChildNodes.Item(1).InnerText
                oQuestion.questionText = item.ChildNodes.Item(2).InnerText
                oQuestion.teamScoringFlag = item.ChildNodes.Item(3).InnerText
                oQuestion.correctValue = item.ChildNodes.Item(4).InnerText
                oQuestion.incorrectValue = item.ChildNodes.Item(5).InnerText

                _InMemoryData.lstQuestions.Add(oQuestion)
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Extracts data for Answer slides 
    ''' </summary>
    ''' <param name="contentString"></param>
    ''' <remarks></remarks>

    Public Sub GetAnswerDataFromEzVotePresentation(ByVal contentString As String)

        Dim oXMLDoc As XmlDocument = New XmlDocument
        ' The answer list is replaced on each call, even when the content is empty. GetAnswerData
        ' later appends to the list this leaves.
        _InMemoryData.lstAnswers = New List(Of Answer)

        Try

            If Not String.IsNullOrEmpty(contentString) Then
                oXMLDoc.InnerXml = contentString
            Else
                Return
            End If

            'Assign Answers Data
            Dim xmlAnswerNodes As XmlNodeList = oXMLDoc.SelectNodes("/AllAnswers/Answers")
            Dim oAnswer As Answer

            ' Answers elements are read by child position: slide ID, answer ID, text, correct flag
            ' and point value at positions 0 to 4. Unlike questions, repeated IDs are all kept.
            For Each item As XmlNode In xmlAnswerNodes
                oAnswer = New Answer()
                oAnswer.slideID = item.ChildNodes.Item(0).InnerText
                oAnswer.answerID = item.ChildNodes.Item(1).InnerText
                oAnswer.answerText = item.ChildNodes.Item(2).InnerText
                oAnswer.isCorrect = item.ChildNodes.Item(3).InnerText
                oAnswer.pointValue = item.ChildNodes.Item(4).InnerText
                _InMemoryData.lstAnswers.Add(oAnswer)
            Next

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Extracts question data for non EZVote slides
    ''' </summary>
    ''' <param name="contentString"></param>
    ''' <remarks></remarks>

    Public Sub GetQuestionData(ByVal contentString As String, ByVal slideOrdinal As Integer)

        Dim lstQuestions As New List(Of Question)
        Dim oXMLDoc As XmlDocument = New XmlDocument


        Dim xmlQNodes As XmlNode
        Dim nsNameTable As XmlNameTable
        Dim nsMgr As XmlNamespaceManager

        Try
            ' Empty content adds no question for this slide, so lstQuestions can hold fewer
            ' entries than there are slides.
            If Not String.IsNullOrEmpty(contentString) Then
                ' Whitespace is preserved so that whitespace-only text, such as a run holding a
                ' single space, survives loading and reaches GetParagraphInnerText.
                oXMLDoc.PreserveWhitespace = True
                oXMLDoc.InnerXml = contentString
            Else
                Return
            End If

            nsNameTable = New NameTable()
            nsMgr = New XmlNamespaceManager(nsNameTable)
            ' SelectSingleNode can only match namespaced slide elements through a prefix bound in
            ' a namespace manager. The a prefix is not registered here, so paragraphs below are
            ' found by comparing the qualified name a:p as plain text.
            nsMgr.AddNamespace("p", "http://schemas.openxmlformats.org/presentationml/2006/main")


            ' This query only checks that a title or centered-title placeholder exists. The
            ' question text is read by a separate query below.
            xmlQNodes = oXMLDoc.SelectSingleNode("//p:sp//p:ph[@type='title' or @type='ctrTitle']", nsMgr)


            Dim oQuestion As New Question
            ' slideOrdinal is 1-based and maps onto lstSlides, which GetSlidesData fills in
            ' presentation order, so ordinal 1 gives the first slide ID. lstSlides must be filled
            ' and must contain that position.
            oQuestion.slideID = _InMemoryData.lstSlides(slideOrdinal - 1)
            oQuestion.slideType = String.Empty
            If xmlQNodes Is Nothing Then
                oQuestion.questionText = String.Empty
            Else

                Dim objxmlNod As XmlNode
                Dim paraNode As XmlNode = Nothing

                ' Reads the first txBody in document order anywhere in the slide, whichever shape
                ' holds it.
                xmlQNodes = oXMLDoc.SelectSingleNode("//p:txBody", nsMgr)
                ' Each a:p child overwrites paraNode, so the last paragraph of that text body
                ' becomes the question text. With paragraphs 'What is' and 'the answer?' only 'the
                ' answer?' is kept, and with no paragraph the text is empty.
                For Each objxmlNod In xmlQNodes.ChildNodes
                    If objxmlNod.Name.Equals("a:p") Then
                        paraNode = objxmlNod

                    End If
                Next

                oQuestion.questionText = GetParagraphInnerText(paraNode)


            End If
            ' Questions from plain slides carry no scoring data, so these fields are set to empty
            ' strings.
            oQuestion.teamScoringFlag = String.Empty
            oQuestion.correctValue = String.Empty
            oQuestion.incorrectValue = String.Empty

            ' The question is appended, not replaced, so a caller builds the list one slide at a
            ' time.
            _InMemoryData.lstQuestions.Add(oQuestion)


        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Extracts Answer data for non EZVote slides
    ''' </summary>
    ''' <param name="contentString"></param>
    ''' <remarks></remarks>

    Public Sub GetAnswerData(ByVal contentString As String, ByVal slideOrdinal As UInt32)
        Dim lstQuestions As New List(Of Question)
        Dim oXMLDoc As XmlDocument = New XmlDocument


        Dim xmlQNodes As XmlNode
        Dim nsNameTable As XmlNameTable
        Dim nsMgr As XmlNamespaceManager

        Try
            If Not String.IsNullOrEmpty(contentString) Then
                oXMLDoc.PreserveWhitespace = True
                oXMLDoc.InnerXml = contentString
            Else
                Return
            End If

            nsNameTable = New NameTable()
            nsMgr = New XmlNamespaceManager(nsNameTable)
            nsMgr.AddNamespace("p", "http://schemas.openxmlformats.org/presentationml/2006/main")


            ' Finds the non-visual properties of the answers shape under any of its three accepted
            ' names. The first match in document order is used, and no match adds no answers.
            xmlQNodes = oXMLDoc.SelectSingleNode("//p:sp//p:cNvPr[@name='Content Placeholder 2' or @name='Answers' or @name='Q&A_answers']", nsMgr)
            If xmlQNodes IsNot Nothing Then
                Dim iCount As Integer = 0
                ' ParentNode climbs from cNvPr to the shape's non-visual properties, and two
                ' NextSibling steps are expected to reach the text body. Because whitespace is
                ' preserved, this path assumes there are no whitespace nodes between those
                ' elements.
                For Each objxmlNod As XmlNode In xmlQNodes.ParentNode.NextSibling.NextSibling.ChildNodes
                    ' Body-properties and list-style children have no text and empty paragraphs
                    ' are skipped, so only paragraphs with text become answers.
                    If Not String.IsNullOrEmpty(objxmlNod.InnerText) Then
                        Dim oAnswer As New Answer
                        oAnswer.slideID = _InMemoryData.lstSlides(slideOrdinal - 1)
                        ' answerID counts only the kept paragraphs, starting at zero. For
                        ' paragraphs 'Yes', '' and 'No' the IDs are 0 and 1.
                        oAnswer.answerID = iCount
                        oAnswer.answerText = objxmlNod.InnerText
                        oAnswer.isCorrect = String.Empty
                        ' Plain slides carry no scoring, so the point value is the string zero and
                        ' isCorrect is empty.
                        oAnswer.pointValue = "0"
                        ' This appends, so lstAnswers must already exist, for example from
                        ' GetAnswerDataFromEzVotePresentation.
                        _InMemoryData.lstAnswers.Add(oAnswer)
                        iCount = iCount + 1
                    End If
                Next
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Counts text paragraphs at one indent level in the shape named Content Placeholder 2 or
    ''' Answers. A bulletLevel of zero equals Nothing for a UInt32, so zero counts paragraphs whose
    ''' markup has no lvl at all. Any other level counts paragraphs whose markup contains lvl="n".
    ''' </summary>
    Public Function GetSlideBulletCount(ByRef contentString As String, ByVal bulletLevel As UInt32) As Integer
        Dim oXMLDoc As XmlDocument = New XmlDocument
        Dim bulletCount As Integer = 0
        Try
            If Not String.IsNullOrEmpty(contentString) Then
                oXMLDoc.PreserveWhitespace = True
                oXMLDoc.InnerXml = contentString
            Else
                Return bulletCount
            End If

            Dim xmlQNodes As XmlNode
            Dim nsNameTable As XmlNameTable = New NameTable()
            'XmlNamespaceManager manages namespace scope and provides a table for storing prefixes. This class cannot be inherited.
            Dim nsMgr As XmlNamespaceManager = New XmlNamespaceManager(nsNameTable)
            nsMgr.AddNamespace("p", "http://schemas.openxmlformats.org/presentationml/2006/main")
            ' Unlike GetAnswerData, this query does not accept the Q&A_answers name, and the loop
            ' below expects the shape to exist.
            xmlQNodes = oXMLDoc.SelectSingleNode("//p:sp//p:cNvPr[@name='Content Placeholder 2' or @name='Answers']", nsMgr)
            For Each objxmlNod As XmlNode In xmlQNodes.ParentNode.NextSibling.NextSibling.ChildNodes
                If Not String.IsNullOrEmpty(objxmlNod.InnerText) Then
                    If bulletLevel = Nothing Then
                        ' A paragraph whose pPr has lvl="1" is excluded at level zero. A paragraph
                        ' with no pPr, or with a pPr that has no lvl, is counted.
                        If Not objxmlNod.InnerXml.Contains("lvl") Then
                            bulletCount = bulletCount + 1
                        End If
                    Else
                        ' For bulletLevel 2 the search string becomes lvl="2", so only paragraphs
                        ' with that exact attribute text count.
                        If objxmlNod.InnerXml.Contains("lvl=""" & bulletLevel & """") Then
                            bulletCount = bulletCount + 1
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            Throw ex
        End Try


        Return bulletCount
    End Function


    ''' <summary>
    ''' Joins the text of a paragraph's children in order, turning each a:br into a carriage return.
    ''' For runs 'Line', a break and 'two' the result is 'Line' &amp; vbCr &amp; 'two'.
    ''' </summary>
    Private Function GetParagraphInnerText(ByRef xmlNode As XmlNode) As String
        ' Callers pass Nothing when they found no paragraph, and get an empty string back.
        If xmlNode Is Nothing Then Return String.Empty

        Dim innerText As String = String.Empty
        For Each objxmlNod As XmlNode In xmlNode.ChildNodes

            '14th Aug 2013 Break line
            If objxmlNod.Name.Equals("a:br") Then
                ' A line break becomes vbCr alone, the same character FormatTextToXML produces
                ' for "&amp;#xB;".
                innerText += vbCr
            Else
                innerText += objxmlNod.InnerText
            End If

        Next

        Return innerText
    End Function


    ''' <summary>
    ''' Looks for the aspect ratio anywhere in the text, testing in this order, so a value such as
    ''' 'Show (16:9)' gives 16x9. Text containing none of 4:3, 16:9 or 16:10 gives other.
    ''' </summary>
    Private Function GetFormatedSlideSize(ByVal slideSizeType As String) As String
        If slideSizeType.Contains("4:3") Then
            Return "4x3"
        ElseIf slideSizeType.Contains("16:9") Then
            Return "16x9"
        ElseIf slideSizeType.Contains("16:10") Then
            Return "16x10"
        Else
            Return "other"
        End If
    End Function

    'retrieves a paragraph text based on the bullet ordinal and slide lvl.
    Public Function GetSlideBulletText(ByRef contentString As String, ByVal bulletLevel As Integer, ByVal bulletOrdinal As Integer) As String
        Dim oXMLDoc As XmlDocument = New XmlDocument
        ' paraCount is the 1-based position among paragraphs at the requested level, so
        ' bulletOrdinal 1 selects the first such paragraph.
        Dim paraCount As Integer = 1
        Dim paraText As String = String.Empty
        Try
            If Not String.IsNullOrEmpty(contentString) Then
                oXMLDoc.PreserveWhitespace = True
                oXMLDoc.InnerXml = contentString
            Else
                Return paraText
            End If

            Dim xmlQNodes As XmlNode
            Dim nsNameTable As XmlNameTable = New NameTable()
            Dim nsMgr As XmlNamespaceManager = New XmlNamespaceManager(nsNameTable)
            nsMgr.AddNamespace("p", "http://schemas.openxmlformats.org/presentationml/2006/main")
            xmlQNodes = oXMLDoc.SelectSingleNode("//p:sp//p:cNvPr[@name='Content Placeholder 2' or @name='Answers']", nsMgr)
            For Each objxmlNod As XmlNode In xmlQNodes.ParentNode.NextSibling.NextSibling.ChildNodes
                If Not String.IsNullOrEmpty(objxmlNod.InnerText) Then
                    ' Zero equals Nothing for an Integer, so level zero selects paragraphs with no
                    ' lvl in their markup, matching GetSlideBulletCount.
                    If bulletLevel = Nothing Then
                        If Not objxmlNod.InnerXml.Contains("lvl") Then
                            If paraCount = bulletOrdinal Then
                                ' The loop runs to the end instead of returning, but only one
                                ' position can equal the ordinal. The result is that paragraph's
                                ' text, or empty when the ordinal is higher than the count.
                                paraText = GetParagraphInnerText(objxmlNod)
                            End If
                            paraCount = paraCount + 1
                        End If
                    Else
                        If objxmlNod.InnerXml.Contains("lvl=""" & bulletLevel & """") Then
                            If paraCount = bulletOrdinal Then
                                paraText = GetParagraphInnerText(objxmlNod)
                            End If
                            paraCount = paraCount + 1
                        End If
                    End If
                End If

            Next

        Catch ex As Exception
            Throw ex
        End Try
        Return paraText
    End Function

    ''' <summary>
    ''' Normalizes chart names from settings to one spelling. 'Vertical Bars' and 'Vbars' both give
    ''' VerticalBars; 'Vertical', 'Horizontal', 'Pie' and 'Doughnut' pass through unchanged; any
    ''' unlisted value gives None.
    ''' </summary>
    Private Function MapGraphTypeText(ByVal graphType As String) As String
        Dim chartType As String = ("None")
        Select Case graphType
            Case "Vertical"
                chartType = graphType
            Case "Vertical Bars", "Vbars"
                chartType = "VerticalBars"
            Case "Vertical Stack"
                chartType = "VerticalStack"
            Case "Horizontal"
                chartType = graphType
            Case "Horizontal Bars", "Hbars"
                chartType = "HorizontalBars"
            Case "Horizontal Stack"
                chartType = "HorizontalStack"
            Case "Pie"
                chartType = "Pie"
            Case "Doughnut"
                chartType = "Doughnut"
        End Select
        Return chartType
    End Function


    ''' <summary>
    ''' Extracts response data
    ''' </summary>
    ''' <param name="contentString"></param>
    ''' <remarks> </remarks>
    Public Sub GetResponseData(ByVal contentString As String)

        Dim oXMLDoc As XmlDocument = New XmlDocument
        ' The response list is replaced on each call, so short or empty content leaves it empty.
        _InMemoryData.lstReponceSlide = New List(Of ResponceSlide)

        Try
            ' Content of six characters or fewer is ignored without error.
            If Not (contentString Is Nothing) AndAlso contentString.Length > 6 Then

                ' The format is chosen by whether the first six characters contain the XML
                ' declaration opening. Anything else is read as the older delimited text.
                If contentString.Substring(0, 6).Contains("<?xml") Then
                    'New XmlData
                    oXMLDoc.InnerXml = contentString

                    'Assign Response Data
                    Dim xmlResponseNodes As XmlNodeList = oXMLDoc.SelectNodes("/AllResponses/Response")
                    Dim oResponce As ResponceSlide

                    ' Response children are read by position 0 to 6: keypad ID, keypad serial
                    ' number, slide ID, score, team, response time and answer.
                    For Each item As XmlNode In xmlResponseNodes
                        oResponce = New ResponceSlide()

                        oResponce.keypadID = item.ChildNodes.Item(0).InnerText
                        oResponce.keyPadSerialNumber = item.ChildNodes.Item(1).InnerText
                        oResponce.slideID = item.ChildNodes.Item(2).InnerText
                        oResponce.score = item.ChildNodes.Item(3).InnerText
                        oResponce.Team = item.ChildNodes.Item(4).InnerText
                        oResponce.responseTime = item.ChildNodes.Item(5).InnerText
                        oResponce.responseAnswer = item.ChildNodes.Item(6).InnerText
                        _InMemoryData.lstReponceSlide.Add(oResponce)
                    Next

                Else
                    'Old XmlData
                    Dim responseLines As String() = contentString.Split("~"c)
                    ' Older data holds one response per tilde-separated record, each with seven
                    ' pipe-separated fields in the XML order. For 'k1|s1|5|10|A|2.5|B' the slide
                    ' ID is 5 and the answer is B. A record with fewer than seven fields,
                    ' including an empty one, raises an index error that is passed back to the
                    ' caller.
                    For Each item As String In responseLines
                        Dim responseFields As String() = item.Split("|"c)
                        Dim oResponce As ResponceSlide = New ResponceSlide()
                        oResponce.keypadID = responseFields(0)
                        oResponce.keyPadSerialNumber = responseFields(1)
                        oResponce.slideID = responseFields(2)
                        oResponce.score = responseFields(3)
                        oResponce.Team = responseFields(4)
                        oResponce.responseTime = responseFields(5)
                        oResponce.responseAnswer = responseFields(6)
                        _InMemoryData.lstReponceSlide.Add(oResponce)
                    Next
                End If

            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub GetPresentationSettingsData(ByVal contentString As String)

        Dim oXMLDoc As XmlDocument = New XmlDocument
        ' Unlike most lists here, this one is created only when missing, so repeated calls add to
        ' the settings already collected.
        If _InMemoryData.lstPresentationSetting Is Nothing Then
            _InMemoryData.lstPresentationSetting = New List(Of PresentationSetting)
        End If

        Try
            ' Only content with an XML declaration in its first six characters is read; anything
            ' else is ignored without error.
            If Not (contentString Is Nothing) AndAlso contentString.Length > 6 AndAlso contentString.Substring(0, 6).Contains("<?xml") Then

                oXMLDoc.InnerXml = contentString
                Dim xmlSettingsNodes As XmlNodeList = oXMLDoc.SelectNodes("/Settings")
                For Each xmlNode As XmlNode In xmlSettingsNodes
                    ' Each child of the Settings root becomes one name-value pair named after its
                    ' element. For <chartType>Vbars</chartType> the stored value is VerticalBars.
                    For Each objxmlNode As XmlNode In xmlNode.ChildNodes
                        Dim settingData As New PresentationSetting
                        settingData.SettingName = objxmlNode.Name
                        If objxmlNode.Name.Equals("chartType", StringComparison.InvariantCultureIgnoreCase) Then
                            settingData.SettingValue = MapGraphTypeText(objxmlNode.InnerText)
                        Else
                            settingData.SettingValue = objxmlNode.InnerText
                        End If
                        _InMemoryData.lstPresentationSetting.Add(settingData)
                    Next
                Next
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub GetSlideSettingsData(ByVal contentString As String)

        Dim oXMLDoc As XmlDocument = New XmlDocument
        ' Created only when missing, so settings from several calls accumulate in one list.
        If _InMemoryData.lstSlideSetting Is Nothing Then
            _InMemoryData.lstSlideSetting = New List(Of SlideSetting)
        End If
        Try
            If Not (contentString Is Nothing) AndAlso contentString.Length > 6 AndAlso contentString.Substring(0, 6).Contains("<?xml") Then

                oXMLDoc.InnerXml = contentString
                Dim xmlSettingsNodes As XmlNodeList = oXMLDoc.SelectNodes("/Settings")
                For Each xmlNode As XmlNode In xmlSettingsNodes
                    ' Each child of Settings is one slide setting whose own children give, by
                    ' position, the slide ID, the setting name and the value. The chart type is
                    ' therefore recognized from the name text rather than from an element name.
                    For Each objxmlNode As XmlNode In xmlNode.ChildNodes
                        Dim slideSettingdata As New SlideSetting
                        slideSettingdata.SlideID = objxmlNode.ChildNodes(0).InnerText
                        slideSettingdata.SettingName = objxmlNode.ChildNodes(1).InnerText
                        If slideSettingdata.SettingName.Equals("chartType", StringComparison.InvariantCultureIgnoreCase) Then
                            slideSettingdata.SettingValue = MapGraphTypeText(objxmlNode.ChildNodes(2).InnerText)
                        Else
                            slideSettingdata.SettingValue = objxmlNode.ChildNodes(2).InnerText
                        End If
                        _InMemoryData.lstSlideSetting.Add(slideSettingdata)
                    Next
                Next
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Extracts slides data
    ''' </summary>
    ''' <param name="contentString"></param>
    ''' <remarks> </remarks>
    Public Sub GetSlidesData(ByVal contentString As String)

        Dim oXMLDoc As XmlDocument = New XmlDocument
        ' The slide ID list is rebuilt on each call. Its order is the presentation's slide order,
        ' and other methods use index plus one as the slide ordinal.
        _InMemoryData.lstSlides = New List(Of Integer)

        Try

            If Not String.IsNullOrEmpty(contentString) Then
                ' Removing every occurrence of the text p: strips the element prefix, so the plain
                ' XPath below matches without a namespace manager.
                oXMLDoc.InnerXml = contentString.Replace("p:", "")
            Else
                Return
            End If

            'Assign Slides Data
            Dim xmlSlidesNodes As XmlNodeList = oXMLDoc.SelectNodes("presentation/sldIdLst/sldId")

            For Each item As XmlNode In xmlSlidesNodes
                ' Attributes(0) is taken by position, so the numeric id must be the first
                ' attribute of each sldId. A non-numeric value fails the conversion and is passed
                ' back to the caller.
                _InMemoryData.lstSlides.Add(CType(item.Attributes(0).Value, Integer))
            Next

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub GetAppData(ByVal contentString As String)
        Dim oXMLDoc As XmlDocument = New XmlDocument

        Try
            If Not String.IsNullOrEmpty(contentString) Then
                ' Strips p: as GetSlidesData does. The children below are compared by qualified
                ' name, which matches PresentationFormat only when the element has no prefix.
                oXMLDoc.InnerXml = contentString.Replace("p:", "")
            Else
                Return
            End If

            Dim xmlPropertiesNode As XmlNode = oXMLDoc.DocumentElement
            ' Stops at the first PresentationFormat child. If there is none, slideSize keeps
            ' whatever value it already had.
            For Each item As XmlNode In xmlPropertiesNode.ChildNodes
                If item.Name.Equals("PresentationFormat", StringComparison.InvariantCultureIgnoreCase) Then
                    _InMemoryData.slideSize = GetFormatedSlideSize(item.InnerText)
                    Exit For
                End If
            Next

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub GetSlideTagsData(ByVal contentString As String)
        Dim oXMLDoc As XmlDocument = New XmlDocument
        Dim nsNameTable As XmlNameTable
        Dim nsMgr As XmlNamespaceManager
        Dim selectXmlPath As String
        Dim xmlTagsNodes As XmlNodeList
        Dim slideOrdinal As Integer
        Try

            If Not String.IsNullOrEmpty(contentString) Then
                oXMLDoc.InnerXml = contentString
            Else
                Return
            End If

            nsNameTable = New NameTable()
            nsMgr = New XmlNamespaceManager(nsNameTable)
            nsMgr.AddNamespace("p", "http://schemas.openxmlformats.org/presentationml/2006/main")

            ' This XPath is relative to the document node, so it matches only when tagLst is the
            ' root element of the content.
            selectXmlPath = "p:tagLst/p:tag[@name='SLIDEID']"

            'We need to loop through all tags, find SLIDEID and find value
            xmlTagsNodes = oXMLDoc.SelectNodes(selectXmlPath, nsMgr)

            ' Content without a SLIDEID tag adds no Slide.
            If xmlTagsNodes.Count > 0 Then
                Dim slideIdAttrVal As String = xmlTagsNodes(0).Attributes("val").Value
                ' The tag value is looked up in lstSlides to get a 1-based ordinal. With lstSlides
                ' 256, 257, 260 and SLIDEID 257 the ordinal is 2, and an ID not in the list gives
                ' 0.
                slideOrdinal = _InMemoryData.lstSlides.IndexOf(CInt(slideIdAttrVal)) + 1

                Dim oSlide As New Slide
                oSlide.SlideOrdinal = slideOrdinal

                selectXmlPath = "p:tagLst/p:tag"

                'Collect all tags of the slide
                xmlTagsNodes = oXMLDoc.SelectNodes(selectXmlPath, nsMgr)

                For Each node As XmlNode In xmlTagsNodes
                    ' Every tag, SLIDEID included, is copied as a name-value pair.
                    oSlide.SlideTags.Add(node.Attributes("name").Value, node.Attributes("val").Value)
                Next

                ' lstSlidesObj is appended to and never replaced here, so it must already exist.
                _InMemoryData.lstSlidesObj.Add(oSlide)
            End If
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    Public Sub GetMSIData(ByVal contentString As String)
        Dim oGeneratorsSlide As GeneratorsSlide
        Try
            ' The whole content string is stored unparsed as one identifier, and each call adds
            ' one entry, even for an empty string.
            oGeneratorsSlide = New GeneratorsSlide()
            oGeneratorsSlide.DorravoSlideIdentifier = contentString
            _InMemoryData.lstGeneratorsSlide.Add(oGeneratorsSlide)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Decodes the entity-escaped text of a stored payload so it can be parsed as XML; for
    ''' '&amp;lt;Q&amp;gt;' the result is '&lt;Q&gt;'. Empty or Nothing input gives an empty string.
    ''' </summary>
    Public Function FormatTextToXML(ByVal encodedContent As String) As String
        Dim formatedDataString As String = String.Empty
        ''For new version of fusion data format
        If Not String.IsNullOrEmpty(encodedContent) Then
            ' "&amp;#xB;" becomes a carriage return before the general "&amp;" replacement
            ' runs; otherwise it would first turn into "&#xB;" and no longer match. "&amp;"
            ' goes last so each entity is decoded only once: "&amp;lt;" yields "&lt;", not
            ' "<".
            formatedDataString = encodedContent.Replace("&lt;", "<").Replace("&gt;", ">").Replace("&quot;", """").Replace("&amp;#xB;", vbCr).Replace("&amp;", "&")
        End If
        Return formatedDataString
    End Function

    'Retrieves a paragraph string based on the bullet ordinal and bullet lvl for Non EzVote slides
    Public Function GetBulletTextForNonEzVoteSlides(ByRef contentString As String, ByVal bulletOrdinal As Integer, ByVal bulletLevel As Integer) As String
        Dim oXMLDoc As XmlDocument = New XmlDocument
        ' The ordinal counts matching paragraphs across all qualifying shapes in document order.
        ' If the first shape holds two matching paragraphs, bulletOrdinal 3 lands in the second
        ' shape.
        Dim paraCount As Integer = 1
        Dim paraText As String = String.Empty
        Try
            If Not String.IsNullOrEmpty(contentString) Then
                oXMLDoc.PreserveWhitespace = True
                oXMLDoc.InnerXml = contentString
            Else
                Return paraText
            End If

            Dim xmlQNodes As XmlNodeList
            Dim nsNameTable As XmlNameTable = New NameTable()
            Dim nsMgr As XmlNamespaceManager = New XmlNamespaceManager(nsNameTable)
            nsMgr.AddNamespace("p", "http://schemas.openxmlformats.org/presentationml/2006/main")
            nsMgr.AddNamespace("a", "http://schemas.openxmlformats.org/drawingml/2006/main")
            'select all ph nodes.
            xmlQNodes = oXMLDoc.SelectNodes("//p:sp//p:nvPr//p:ph", nsMgr)

            ' Only placeholders without a type attribute are read, plus body placeholders on the
            ' title-and-text and title-and-content layouts. Titles and other typed placeholders
            ' are skipped through IsNodeContainAttribute.
            For Each objxmlNod As XmlNode In xmlQNodes

                If Not IsNodeContainAttribute(objxmlNod, "type") Then
                    ' Two ParentNode steps reach the shape's non-visual properties, and the
                    ' following siblings are scanned until txBody is found, so spPr or whitespace
                    ' nodes in between do not matter. A shape without a text body contributes
                    ' nothing.
                    Dim node As XmlNode = objxmlNod.ParentNode.ParentNode.NextSibling
                    While node IsNot Nothing AndAlso node.Name <> "p:txBody"
                        node = node.NextSibling
                    End While
                    If node IsNot Nothing Then
                        For Each objxmlParaNode As XmlNode In node.ChildNodes
                            If objxmlParaNode.Name.Equals("a:p", StringComparison.InvariantCultureIgnoreCase) Then
                                Dim xmlPAttributeNode As XmlNode = objxmlParaNode.SelectSingleNode("a:pPr", nsMgr)
                                ' Paragraphs without run text, such as empty lines or paragraphs
                                ' holding only fields, are neither returned nor counted.
                                Dim xmlRAttributeNode As XmlNode = objxmlParaNode.SelectSingleNode("a:r//a:t", nsMgr)
                                If (xmlRAttributeNode IsNot Nothing) Then
                                    If xmlPAttributeNode IsNot Nothing Then
                                        ' A paragraph counts at level n when its pPr has lvl equal
                                        ' to n. A paragraph with no pPr or no lvl counts as level
                                        ' 0. The string value is compared numerically with the
                                        ' Integer.
                                        Dim lvlAttribute As XmlAttribute = xmlPAttributeNode.Attributes("lvl")
                                        If lvlAttribute IsNot Nothing Then
                                            If lvlAttribute.Value = bulletLevel Then
                                                If bulletOrdinal = paraCount Then
                                                    ' Returns as soon as the requested paragraph is
                                                    ' reached. If it is never reached, the empty
                                                    ' paraText is returned after all shapes.
                                                    Return GetParagraphInnerText(objxmlParaNode)
                                                End If
                                                paraCount = paraCount + 1
                                            End If
                                        Else
                                            If bulletLevel = 0 Then
                                                If bulletOrdinal = paraCount Then
                                                    Return GetParagraphInnerText(objxmlParaNode)
                                                End If
                                                paraCount = paraCount + 1
                                            End If
                                        End If
                                    Else
                                        If bulletLevel = 0 Then
                                            If bulletOrdinal = paraCount Then
                                                Return GetParagraphInnerText(objxmlParaNode)
                                            End If
                                            paraCount = paraCount + 1
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next
        Catch ex As Exception
            Throw ex
        End Try
        Return paraText
    End Function

    ''' <summary>
    ''' Counts the paragraphs that GetBulletTextForNonEzVoteSlides can select, using the same shape
    ''' and paragraph filters, so the result is the highest valid bulletOrdinal for the level. Any
    ''' level below 1, not only 0, counts the paragraphs that have no lvl.
    ''' </summary>
    Public Function GetBulletCountForNonEzVoteSlide(ByVal slideXML As String, ByVal slideOrdinal As Integer, bulletlevel As Integer) As Integer
        Dim iCount As Integer = 0
        Dim oXMLDoc As XmlDocument = New XmlDocument
        Dim paraCount As Integer = 0

        Try
            If Not String.IsNullOrEmpty(slideXML) Then
                oXMLDoc.PreserveWhitespace = True
                oXMLDoc.InnerXml = slideXML
            Else
                Return paraCount
            End If

            Dim xmlQNodes As XmlNodeList = Nothing

            Dim nsNameTable As XmlNameTable = New NameTable()
            Dim nsMgr As XmlNamespaceManager = New XmlNamespaceManager(nsNameTable)
            nsMgr.AddNamespace("p", "http://schemas.openxmlformats.org/presentationml/2006/main")
            nsMgr.AddNamespace("a", "http://schemas.openxmlformats.org/drawingml/2006/main")
            'select all the ph nodes.
            xmlQNodes = oXMLDoc.SelectNodes("//p:sp//p:nvPr//p:ph", nsMgr)
            For Each objxmlNod As XmlNode In xmlQNodes
                'only ph nodes with out type attribute, is required. 
                If Not IsNodeContainAttribute(objxmlNod, "type") Then
                    Dim node As XmlNode = objxmlNod.ParentNode.ParentNode.NextSibling
                    While node IsNot Nothing AndAlso node.Name <> "p:txBody"
                        node = node.NextSibling
                    End While
                    If node IsNot Nothing Then
                        For Each objxmlParaNode As XmlNode In node.ChildNodes
                            If objxmlParaNode.Name.Equals("a:p", StringComparison.InvariantCultureIgnoreCase) Then
                                'get the paragraph attributes node.
                                Dim xmlPAttributeNode As XmlNode = objxmlParaNode.SelectSingleNode("a:pPr", nsMgr)
                                Dim xmlRAttributeNode As XmlNode = objxmlParaNode.SelectSingleNode("a:r//a:t", nsMgr)
                                If (xmlRAttributeNode IsNot Nothing) Then
                                    If xmlPAttributeNode IsNot Nothing Then
                                        Dim lvlAttribute As XmlAttribute = xmlPAttributeNode.Attributes("lvl")
                                        If lvlAttribute IsNot Nothing Then
                                            If lvlAttribute.Value = bulletlevel Then
                                                iCount = iCount + 1
                                            End If
                                        Else
                                            If (bulletlevel < 1) Then
                                                iCount = iCount + 1
                                            End If
                                        End If
                                    Else
                                        If (bulletlevel < 1) Then
                                            iCount = iCount + 1
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next
            paraCount = iCount
        Catch ex As Exception
            Throw ex
        End Try
        Return paraCount
    End Function


    ''' <summary>
    ''' Returns True when the node has the attribute. On the title-and-text or title-and-content
    ''' layouts, however, a value of body counts as absent, so those body placeholders are read like
    ''' untyped content placeholders. Any exception, such as from a node that has no attribute
    ''' collection, yields False.
    ''' </summary>
    Function IsNodeContainAttribute(ByVal xmlNod As XmlNode, ByVal attributeName As String) As Boolean
        Dim blnIsFound As Boolean = False
        Try
            Dim oattributeNode As XmlAttribute = xmlNod.Attributes(attributeName)

            If oattributeNode Is Nothing Then
                blnIsFound = False
            Else
                If (_SlideType.Equals(CommonVariables.powerPointTitleAndText, StringComparison.CurrentCultureIgnoreCase) OrElse _SlideType.Equals(CommonVariables.powerPointTitleAndContent, StringComparison.CurrentCultureIgnoreCase)) Then
                    If (oattributeNode.Value.Equals("body", StringComparison.CurrentCultureIgnoreCase)) Then
                        Return False
                    End If
                End If
                blnIsFound = True
            End If
        Catch ex As Exception
            blnIsFound = False
        End Try

        Return blnIsFound
    End Function

    ''get the title of a slide.
    Public Function GetTitleText(ByRef contentString As String) As String
        Dim oXMLDoc As XmlDocument = New XmlDocument
        Dim titleText As String = String.Empty
        Try
            If Not String.IsNullOrEmpty(contentString) Then
                oXMLDoc.PreserveWhitespace = True
                oXMLDoc.InnerXml = contentString
            Else
                Return titleText
            End If

            Dim xmlQNodes As XmlNodeList
            Dim nsNameTable As XmlNameTable = New NameTable()
            Dim nsMgr As XmlNamespaceManager = New XmlNamespaceManager(nsNameTable)
            nsMgr.AddNamespace("p", "http://schemas.openxmlformats.org/presentationml/2006/main")
            nsMgr.AddNamespace("a", "http://schemas.openxmlformats.org/drawingml/2006/main")
            'select all the ph nodes.
            xmlQNodes = oXMLDoc.SelectNodes("//p:sp//p:nvPr//p:ph[@type='title' ]", nsMgr)
            ' Only placeholders typed title are considered, not centered titles. The result is the
            ' first paragraph with run text from the first such shape that has one, or empty when
            ' none does.
            For Each xmlnode As XmlNode In xmlQNodes
                Dim sibNode As XmlNode = xmlnode.ParentNode.ParentNode.NextSibling
                While sibNode IsNot Nothing AndAlso sibNode.Name <> "p:txBody"
                    sibNode = sibNode.NextSibling
                End While
                If sibNode IsNot Nothing Then
                    For Each objxmlParaNode As XmlNode In sibNode.ChildNodes
                        If objxmlParaNode.Name.Equals("a:p", StringComparison.InvariantCultureIgnoreCase) Then
                            Dim xmlRAttributeNode As XmlNode = objxmlParaNode.SelectSingleNode("a:r//a:t", nsMgr)
                            If (xmlRAttributeNode IsNot Nothing) Then
                                Return GetParagraphInnerText(objxmlParaNode)
                            End If
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            Throw ex
        End Try
        Return titleText
    End Function

    ''retrieves Participants Data.
    Public Sub GetParticipantListData(ByVal contentString As String)
        ' The participant list is replaced on each call, so empty content leaves it empty.
        _InMemoryData.lstParticipentListData = New List(Of ParticipantData)
        Dim oXMLDoc As XmlDocument = New XmlDocument
        Dim participantData As ParticipantData
        Try
            If Not String.IsNullOrEmpty(contentString) Then
                oXMLDoc.InnerXml = contentString
            Else
                Return
            End If

            Dim xmlParticipantNodes As XmlNodeList = oXMLDoc.SelectNodes("/AllParticipant/Participant")

            For Each xmlNode As XmlNode In xmlParticipantNodes
                participantData = New ParticipantData

                ' Children are matched by name: _KeypadSerialNumber sets the serial, _RowId is
                ' ignored, and every other child becomes a descriptor named by its ColumnName
                ' attribute, which that child must therefore carry.
                For Each itemData As XmlNode In xmlNode.ChildNodes
                    If itemData.Name.Equals("_KeypadSerialNumber", StringComparison.InvariantCultureIgnoreCase) Then
                        participantData.keypadSerialNumber = itemData.InnerText
                    ElseIf itemData.Name.Equals("_RowId", StringComparison.InvariantCultureIgnoreCase) Then
                        'skipped
                    Else
                        participantData.Descriptors.Add(New Descriptor With {.DescriptorName = itemData.Attributes("ColumnName").Value, .DescriptorValue = itemData.InnerText})
                    End If
                Next
                _InMemoryData.lstParticipentListData.Add(participantData)
            Next

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    'retrieves team names
    Public Sub GetTeamNameOrdinal(ByVal contentString As String, ByVal customXml As Boolean)
        _InMemoryData.lstTeams = New List(Of String)
        Dim oXMLDoc As XmlDocument = New XmlDocument
        Try
            Dim xmlTeamNodes As XmlNode
            If Not String.IsNullOrEmpty(contentString) Then
                oXMLDoc.InnerXml = contentString
            Else
                Return
            End If

            Dim teamXPath As String
            ' customXml selects the element path. Custom XML uses Team1 to Team10 under a
            ' TeamNames root; otherwise the path is teamName1 to teamName10 under a Settings root,
            ' relative to the document node.
            If (customXml) Then
                teamXPath = "/TeamNames/Team"
            Else
                teamXPath = "Settings/teamName"
            End If

            ' Exactly ten numbered slots are probed, and a missing or blank slot is skipped
            ' without leaving a gap. Team1 'Red' and Team3 'Blue' give the list Red, Blue, so Blue
            ' sits at index 1 rather than 2.
            For index As Integer = 1 To 10
                Dim selectedTeamXPath As String = teamXPath & index

                xmlTeamNodes = oXMLDoc.SelectSingleNode(selectedTeamXPath)

                If (Not Object.Equals(xmlTeamNodes, Nothing)) Then
                    If (Not String.IsNullOrWhiteSpace(xmlTeamNodes.InnerText)) Then
                        _InMemoryData.lstTeams.Add(xmlTeamNodes.InnerText)
                    End If
                End If
            Next

        Catch ex As Exception
            Throw ex
        End Try

    End Sub
End Class
